Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

' 008 UI Generator (on the SQL Server stand-in) and 007 Remote Policy Launcher (Trigger Policy on the
' operator console bridge stand-in), driven through their forms under a display. Each test runs in
' a new empty current folder, where the programs read and write their files.
Public Class PolicyFormsTests
    Implements IDisposable

    ''' <summary>
    ''' Kept so Dispose can return the process to the folder it started in.
    ''' </summary>
    Private ReadOnly home As String = Environment.CurrentDirectory
    ''' <summary>
    ''' xUnit builds a new instance per test, so each test gets its own randomly named folder.
    ''' </summary>
    Private ReadOnly folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName

    Public Sub New()
        ' The current folder is process-wide, and the file names used in these tests are relative
        ' to it.
        Environment.CurrentDirectory = folder
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Leaves the folder before deleting it with everything the forms wrote.
        Environment.CurrentDirectory = home
        Directory.Delete(folder, True)
    End Sub

    Private Shared Sub Click(ByVal form As Form, ByVal button As String)
        ' Finds the control by name among the form's own controls and raises its Click.
        CType(form.Controls(button), Button).PerformClick()
    End Sub

    ' Runs action, closing the message box it shows; returns that box's message.
    Private Shared Function Message(ByVal action As Action) As String
        Dim text As String = Nothing
        ' A Windows Forms timer ticks on the UI thread, and the modal box pumps messages, so the
        ' tick fires while action waits in it.
        Using timer As New Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       For Each box As Form In Application.OpenForms
                                           ' The box's type and text field are not public, so both
                                           ' are reached by name through reflection.
                                           If box.GetType().Name = "MessageBoxForm" Then
                                               text = CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
                                               box.Close()
                                               Exit For
                                           End If
                                       Next
                                   End Sub
            timer.Start()
            ' If action shows no box, text stays Nothing.
            action()
        End Using
        Return text
    End Function

    ' The generator shown, with both servers set to this machine, after Query Policies.
    Private Shared Function Queried() As PellelixUIGenerator.Form1
        Dim generator As New PellelixUIGenerator.Form1()
        generator.Show()
        generator.Controls("DBSrv").Text = "127.0.0.1"
        generator.Controls("OCSrv").Text = "127.0.0.1"
        Click(generator, "QueryPolicies")
        Return generator
    End Function

    ' Get Details on Policies\Operations\Maintenance\Restart Service.
    Private Shared Function DetailsOfRestartService() As PellelixUIGenerator.Form1
        Dim generator = Queried()
        Dim tree = CType(generator.Controls("PolicyTree"), TreeView)
        ' Relies on each node on the way to Restart Service being the first child at its level.
        tree.SelectedNode = tree.Nodes(0).Nodes(0).Nodes(0).Nodes(0)
        Click(generator, "GetDetailsPolicy")
        Return generator
    End Function

    Private Shared Function Paths(ByVal nodes As TreeNodeCollection) As IEnumerable(Of String)
        ' Depth-first, each node before its descendants; FullPath joins node texts with the
        ' default "\" separator.
        Return nodes.Cast(Of TreeNode).SelectMany(Function(n) {n.FullPath}.Concat(Paths(n.Nodes)))
    End Function

    <Fact>
    Public Sub QueryPoliciesFillsTheTreeWithFoldersAndPolicies()
        Using generator = Queried()
            Dim tree = Paths(CType(generator.Controls("PolicyTree"), TreeView).Nodes).ToList()
            Assert.Contains("Policies\Operations\Maintenance\Restart Service", tree)
            Assert.Contains("Policies\Operations\Clean Temp Files", tree)
            Assert.DoesNotContain(tree, Function(p) p.Contains("Old Folder") OrElse p.Contains("Retired Policy"))
        End Using
    End Sub

    <Fact>
    Public Sub GetDetailsShowsThePolicyParameters()
        Using generator = DetailsOfRestartService()
            Assert.Equal("AAAAAAAA-0000-0000-0000-000000000001", generator.Controls("DetailsGUID").Text)
            ' Compared in order: ServiceName, then ServerName.
            Assert.Equal({"ServiceName", "ServerName"}, CType(generator.Controls("DetailsParameters"), ListBox).Items.Cast(Of Object).Select(Function(i) i.ToString()))
        End Using
    End Sub

    <Fact>
    Public Sub GetDetailsWithNothingSelectedLeavesTheDetailsHidden()
        Using generator = Queried()
            ' With nothing selected, Get Details must not fail and leaves the details hidden.
            CType(generator.Controls("PolicyTree"), TreeView).SelectedNode = Nothing
            Click(generator, "GetDetailsPolicy")
            Assert.False(generator.Controls("DetailsName").Visible)
        End Using
    End Sub

    <Fact>
    Public Sub CreateXmlWritesTheTemplateTheLauncherShows()
        Using generator = DetailsOfRestartService()
            generator.Controls("DetailsDescription").Text = "Restarts a service"
            ' Writes policy_template.xml, including the description typed above, into the test's
            ' folder.
            Click(generator, "CreateXML")
        End Using
        ' The console server in the template is the one typed into OCSrv.
        Assert.Equal("127.0.0.1", XDocument.Load("policy_template.xml").Root.Element("OperatorConsoleSrv").Value)
        ' Its constructor reads the template from the current folder.
        Using launcher As New RemotePolicyLauncher.Form1()
            launcher.Show()
            Assert.Equal("Restart Service", launcher.Controls("PNameValue").Text)
            Assert.Equal("Description of this policy : Restarts a service", launcher.Controls("DescriptionLabel").Text)
            ' Param2Text names the second parameter; the third row stays hidden since the policy
            ' has two.
            Assert.Equal("ServerName", launcher.Controls("Param2Text").Text)
            Assert.False(launcher.Controls("Param3Value").Visible)
        End Using
    End Sub

    <Fact>
    Public Sub CreateHtmlWritesTheLaunchPage()
        Using generator = DetailsOfRestartService()
            Click(generator, "CreateHTML")
        End Using
        ' Checked: the start-policy address, each parameter sent as an escaped query value, and a
        ' text box per parameter.
        Dim page = File.ReadAllText("LaunchPolicy.aspx")
        Assert.Contains("""http://127.0.0.1:5314/OpConsoleWebServiceBridge-1.0/command/startpolicy/""", page)
        Assert.Contains("""&ServerName="" & System.Uri.EscapeDataString(Param2Field.Text)", page)
        Assert.Contains("<asp:TextBox id=""Param2Field""", page)
    End Sub

    <Fact>
    Public Sub AboutOpensTheAboutBox()
        Using generator As New PellelixUIGenerator.Form1()
            generator.Show()
            Click(generator, "Button1")
            ' The test holds no reference to the about box, so it is found among the open forms
            ' and closed by hand.
            Dim about = Application.OpenForms.Cast(Of Form).Single(Function(f) TypeOf f Is PellelixUIGenerator.AboutBox1)
            Assert.Equal("Version 1.1", about.Controls("LabelVersion").Text)
            about.Close()
        End Using
    End Sub

    <Fact>
    Public Sub TriggerPolicyShowsTheNewInstanceId()
        ' A hand-written template with one String parameter, so the launcher is tested without the
        ' generator.
        File.WriteAllText("policy_template.xml", "<Root><Name>Restart Service</Name><ID>AAAAAAAA-0000-0000-0000-000000000001</ID>" &
            "<Description/><OperatorConsoleSrv>127.0.0.1</OperatorConsoleSrv><OperatorConsolePort>5314</OperatorConsolePort>" &
            "<Params><Param><Name>ServiceName</Name><Type>String</Type></Param></Params></Root>")
        Using launcher As New RemotePolicyLauncher.Form1()
            launcher.Show()
            launcher.Controls("Param1Value").Text = "Spooler"
            Click(launcher, "TriggerPolicy")
            ' The new instance ID is 36 lower-case hex digits and hyphens.
            Assert.Matches("^Policy was started\. Instance ID is [0-9a-f-]{36}\.$", launcher.Controls("LinkLabel").Text)
        End Using
    End Sub

    <Fact>
    Public Sub LauncherWithoutTemplateSaysSoAndCloses()
        Dim launcher As RemotePolicyLauncher.Form1 = Nothing
        ' The constructor shows the box when no template is in the folder; Message closes it.
        Assert.StartsWith("There is no policy template file in the folder", Message(Sub() launcher = New RemotePolicyLauncher.Form1()))
        ' The form closes itself once shown; Run then returns and the closed form is disposed.
        Application.Run(launcher)
        Assert.True(launcher.IsDisposed)
    End Sub

End Class
