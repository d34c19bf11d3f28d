Imports System.IO
Imports System.Net
Imports HostRunner
Imports Xunit

' Pellelix.IP.SharePoint (002, with 013's proxies) against the SharePoint stand-in (stubs/SharePoint, started by test.sh).
Public Class SharePointTests

    Private Const Site As String = "http://127.0.0.1:8731/"

    ''' <summary>
    ''' Site URL and list name go first, ahead of the test's own arguments.
    ''' </summary>
    Private Shared Function Run(ByVal activity As String, ByVal list As String, ByVal ParamArray arguments() As String) As HostResult
        Return Host.Invoke(GetType(Pellelix.IP.SharePoint.SharepointDomain).Assembly, activity,
                           New String() {"SharePoint Site URL=" & Site, "List Name=" & list}.Concat(arguments).ToArray())
    End Function

    ''' <summary>
    ''' Creates a Tasks item titled title, with any extra "Field=value" arguments, and returns its
    ''' published ID as text.
    ''' </summary>
    Private Shared Function NewItem(ByVal title As String, ByVal ParamArray fields() As String) As String
        Return CStr(Run("Create List Item", "Tasks", New String() {"Title=" & title}.Concat(fields).ToArray())("ID"))
    End Function

    Private Shared Function TempFile(ByVal text As String) As String
        ' GetTempFileName creates the empty file under a unique name before the text is written.
        Dim path As String = IO.Path.GetTempFileName()
        File.WriteAllText(path, text)
        Return path
    End Function

    ''' <summary>
    ''' Any WebException, such as a 404 for a deleted file, becomes "missing", so removal is checked
    ''' with a plain string.
    ''' </summary>
    Private Shared Function Fetch(ByVal url As String) As String
        Try
            Return New WebClient().DownloadString(url)
        Catch e As WebException
            Return "missing"
        End Try
    End Function

    <Fact>
    Public Sub CreateListItemPublishesTheNewRow()
        ' Status is not passed, yet the published row carries "Open", so the row holds fields the
        ' call did not set.
        Dim result = Run("Create List Item", "Tasks", "Title=created", "Priority=4", "Done=Yes")
        Assert.Equal(1, result("Items Created"))
        Assert.Equal("Yes", result("Done"))
        Assert.Equal("Open", result("Status"))
    End Sub

    <Fact>
    Public Sub UpdateListItemChangesTheItem()
        Dim id As String = NewItem("to update")
        Dim result = Run("Update List Item", "Tasks", "ID=" & id, "Priority=8", "Status=Closed")
        ' Field values come back as text: Priority is "8", not 8.
        Assert.Equal("8", result("Priority"))
        Assert.Equal("Closed", result("Status"))
    End Sub

    <Fact>
    Public Sub DeleteListItemRemovesTheItem()
        Dim id As String = NewItem("to delete")
        Assert.Equal(1, Run("Delete List Item", "Tasks", "ID=" & id)("Items Deleted"))
        ' After the delete, an ID filter finds no item.
        Assert.Equal(0, Run("Get List Item", "Tasks", "filter:ID:Equal=" & id)("Items Returned"))
    End Sub

    <Fact>
    Public Sub GetListItemFiltersSortsAndLimits()
        ' Items stay in the shared Tasks list across tests; a fresh token in each title keeps
        ' earlier items out of the filter.
        Dim token As String = Guid.NewGuid().ToString("N")
        NewItem(token & " a", "Priority=2")
        NewItem(token & " b", "Priority=9")
        NewItem(token & " c", "Priority=5")
        ' Priorities 2, 9, 5 sorted descending are 9, 5, 2; the limit of 2 keeps 9 and 5.
        Dim result = Run("Get List Item", "Tasks", "filter:Title:StartsWith=" & token, "Sort By Field=Priority", "Sort Order=Descending", "Items Returned Limit=2")
        Assert.Equal(New Object() {"9", "5"}, result.All("Priority").ToArray())
    End Sub

    <Fact>
    Public Sub GetListItemLeavesOutADateFilterWithoutADate()
        Dim token As String = Guid.NewGuid().ToString("N")
        NewItem(token & " late", "DueDate=2026-03-01")
        NewItem(token & " early", "DueDate=2025-01-01")
        ' "soon" is not a date, so that filter is left out rather than matching nothing;
        ' GreaterThan 2026-01-01 keeps only the March item.
        Dim result = Run("Get List Item", "Tasks", "filter:Title:StartsWith=" & token, "filter:DueDate:GreaterThan=2026-01-01", "filter:DueDate:Equal=soon")
        Assert.Equal(New Object() {token & " late"}, result.All("Title").ToArray())
    End Sub

    <Fact>
    Public Sub GetListItemTakesCustomCamlAndAView()
        Dim token As String = Guid.NewGuid().ToString("N")
        NewItem(token, "Status=Closed")
        ' The query is a raw Where clause matching titles that contain the token.
        Dim caml = Run("Get List Item", "Tasks", "Filter Method=Custom CAML", "Custom CAML Query=<Where><Contains><FieldRef Name='Title' /><Value Type='Text'>" & token & "</Value></Contains></Where>")
        Assert.Equal("Closed", caml("Status"))
        ' A view filters by its own definition; none of the rows it returns may be Closed.
        Dim view = Run("Get List Item", "Tasks", "Filter Method=View: Open Items")
        Assert.False(view.All("Status").Contains("Closed"))
    End Sub

    <Fact>
    Public Sub GetListItemDoesNotStartWithExcludesThePrefix()
        Dim token As String = Guid.NewGuid().ToString("N")
        NewItem(token & "x keep", "Priority=1")
        NewItem(token & "Z drop", "Priority=1")
        ' Contains keeps both items; DoesNotStartWith token & "Z" drops the "Z drop" one.
        Dim result = Run("Get List Item", "Tasks", "filter:Title:Contains=" & token, "filter:Title:DoesNotStartWith=" & token & "Z")
        Assert.Equal(New Object() {token & "x keep"}, result.All("Title").ToArray())
    End Sub

    <Fact>
    Public Sub MonitorListItemReportsANewItem()
        Dim title As String = "watched " & Guid.NewGuid().ToString("N")
        ' The monitor blocks until an item matches, so it runs on another task, polling every 5
        ' seconds.
        Dim monitor = Task.Run(Function() Run("Monitor List Item", "Tasks", "Include New Items=True", "Polling Interval (in seconds)=5", "filter:Title:Equal=" & title))
        ' Gives the monitor time to start before the item is created.
        Threading.Thread.Sleep(1500)
        NewItem(title)
        ' Bounds the wait at 30 seconds so a missed item fails the test instead of hanging it.
        Assert.True(monitor.Wait(30000))
        Assert.Equal(title, monitor.Result("Title"))
    End Sub

    <Fact>
    Public Sub MonitorListItemWindowIsInUtcOutsideUtc()
        Dim id As String = NewItem("updated off UTC")
        ' The monitor runs in its own mono process so it can start with TZ set; each argument is
        ' double-quoted because several contain spaces.
        Dim runner As New ProcessStartInfo("mono", String.Join(" ", New String() {"HostRunner.exe", "Pellelix.IP.SharePoint.dll",
            "Monitor List Item", "SharePoint Site URL=" & Site, "List Name=Tasks", "Include Updated Items=True", "Polling Interval (in seconds)=5", "filter:ID:Equal=" & id}.Select(Function(a) """" & a & """")))
        runner.WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory
        runner.UseShellExecute = False
        runner.RedirectStandardOutput = True
        runner.RedirectStandardError = True
        runner.EnvironmentVariables("TZ") = "Asia/Tokyo"
        Using monitor As Process = Process.Start(runner)
            ' Both streams are drained asynchronously so neither pipe fills and stalls the child
            ' process.
            Dim output = monitor.StandardOutput.ReadToEndAsync()
            Dim errors = monitor.StandardError.ReadToEndAsync()
            Threading.Thread.Sleep(1500)
            Run("Update List Item", "Tasks", "ID=" & id, "Priority=6")
            ' A monitor that has not reported within 30 seconds is killed so the test can finish.
            If Not monitor.WaitForExit(30000) Then monitor.Kill()
            ' Output and error text are searched together for the updated field.
            Assert.Contains("Priority: 6", output.Result & errors.Result)
        End Using
    End Sub

    <Fact>
    Public Sub UploadAttachmentStoresTheFile()
        Dim id As String = NewItem("with attachment")
        Dim result = Run("Upload Attachment", "Tasks", "ID=" & id, "Source File Path=" & TempFile("attached"), "Attachment File Name=note.txt")
        Assert.Equal(Site & "Tasks/Attachments/" & id & "/note.txt", result("Attachment Url"))
        ' Downloading the URL returns the uploaded text unchanged.
        Assert.Equal("attached", Fetch(CStr(result("Attachment Url"))))
    End Sub

    <Fact>
    Public Sub DownloadAttachmentCreatesUniqueOrSkips()
        Dim id As String = NewItem("download")
        ' No Attachment File Name is passed, so the URL is taken from the result.
        Dim url = Run("Upload Attachment", "Tasks", "ID=" & id, "Source File Path=" & TempFile("remote"))("Attachment Url")
        Dim existing As String = TempFile("local")
        ' Create Unique leaves the existing file alone and writes the download to a new path,
        ' published as Destination File Path.
        Dim unique = Run("Download Attachment", "Tasks", "ID=" & id, "Attachment Url=" & url, "Destination File Path=" & existing, "Action If Exists=Create Unique")
        Assert.Equal("remote", File.ReadAllText(CStr(unique("Destination File Path"))))
        ' Skip downloads nothing and reports 0.
        Assert.Equal(0, Run("Download Attachment", "Tasks", "ID=" & id, "Attachment Url=" & url, "Destination File Path=" & existing, "Action If Exists=Skip")("Attachments Downloaded"))
        Assert.Equal("local", File.ReadAllText(existing))
    End Sub

    <Fact>
    Public Sub DeleteAttachmentRemovesTheFile()
        Dim id As String = NewItem("attachment to delete")
        Dim url = Run("Upload Attachment", "Tasks", "ID=" & id, "Source File Path=" & TempFile("gone"))("Attachment Url")
        Assert.Equal(1, Run("Delete Attachment", "Tasks", "ID=" & id, "Attachment Url=" & url)("Attachments Deleted"))
        ' Fetching the deleted attachment's URL fails, so "missing" comes back.
        Assert.Equal("missing", Fetch(CStr(url)))
    End Sub

    <Fact>
    Public Sub UploadDocumentPutsTheFileInTheFolder()
        Dim result = Run("Upload Document", "Documents", "Source File Path=" & TempFile("report"), "Destination Folder=Reports")
        ' The document lands under Documents/Reports/ and gets a non-empty ID.
        Assert.StartsWith(Site & "Documents/Reports/", CStr(result("Document Url")))
        Assert.Equal("report", Fetch(CStr(result("Document Url"))))
        Assert.NotEmpty(CStr(result("ID")))
    End Sub

    <Fact>
    Public Sub UploadDocumentWithBlankFolderGoesToTheLibraryRoot()
        Dim source As String = TempFile("root")
        Dim result = Run("Upload Document", "Documents", "Source File Path=" & source, "Destination Folder=")
        ' A blank folder puts the file at the library root, keeping the source file's name.
        Assert.Equal(Site & "Documents/" & Path.GetFileName(source), result("Document Url"))
    End Sub

    <Fact>
    Public Sub DeleteDocumentByIdAndByUrl()
        Dim byId = Run("Upload Document", "Documents", "Source File Path=" & TempFile("one"))
        Dim byUrl = Run("Upload Document", "Documents", "Source File Path=" & TempFile("two"))
        ' One document is deleted by its ID, the other by its URL; both are gone afterwards.
        Assert.Equal(1, Run("Delete Document", "Documents", "Delete Based On=ID", "Deletion Criteria=" & CStr(byId("ID")))("Documents Deleted"))
        Assert.Equal(1, Run("Delete Document", "Documents", "Delete Based On=Document Url", "Deletion Criteria=" & CStr(byUrl("Document Url")))("Documents Deleted"))
        Assert.Equal("missing", Fetch(CStr(byId("Document Url"))))
        Assert.Equal("missing", Fetch(CStr(byUrl("Document Url"))))
        ' An ID with no document deletes nothing and reports 0 instead of failing.
        Assert.Equal(0, Run("Delete Document", "Documents", "Delete Based On=ID", "Deletion Criteria=999999")("Documents Deleted"))
    End Sub

End Class
