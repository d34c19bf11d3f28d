' Wraps a SharePoint site's lists and views SOAP services, plus plain HTTP file transfer, behind
' one object that is bound to a single site URL and identity at construction. The constructors
' normalise the URL and build one NetworkCredential, which goes to both service proxies and to
' each WebClient the file methods create. Fetch methods return raw service XML, and the filtering
' helpers (fields, views, choices, defaults) pick nodes out of it through RunXPathQuery, which
' holds the fixed prefix map. Write methods wrap caller-supplied batch XML in a Batch element,
' send it through UpdateListItems and check the first sp:Result code. Service methods catch
' SoapException and file methods catch any Exception; in both cases they log the failure and
' rethrow a plain Exception naming the method.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Web.Services.Protocols
Imports Pellelix.IP.Common.IPLogging
Imports System.Xml
Imports System.Text.RegularExpressions

''' <summary>
''' Site, user and credentials are set only by the private SetStartupValues, which only the
''' constructors call, so an instance cannot be re-pointed at another site afterwards.
''' </summary>
Public Class SharepointDomain

#Region "  Properties  "
    Private _Username As String = String.Empty
    Private _Password As String = String.Empty
    Private _Domain As String = String.Empty
    ''' <summary>
    ''' Holds the site URL with a trailing slash added by SetStartupValues, so the service paths and
    ''' the author.dll path can be appended directly without a separator.
    ''' </summary>
    Private _siteUrl As String = String.Empty
    ''' <summary>
    ''' Lists-service proxy; its Url and Credentials are set only in SetStartupValues, and every
    ''' list, item and attachment call goes through it.
    ''' </summary>
    Private _list As New GarriVia.DalraTra.Lists
    ''' <summary>
    ''' Views-service proxy, pointed at views.asmx under the site; it is used only by
    ''' GetViewCollection.
    ''' </summary>
    Private _view As New GarriVia.DalraTra.Views
    ''' <summary>
    ''' One credential shared by both proxies and by the WebClient instances in DeleteFile,
    ''' DownloadFile and UploadFile, so every request runs as the same identity.
    ''' </summary>
    Private _creds As System.Net.NetworkCredential
    ''' <summary>
    ''' Every public method brackets its work with StartMethod/EndMethod on this logger and writes
    ''' its inputs and the raw service XML through it.
    ''' </summary>
    Private log As New Pellelix.IP.Common.IPLogging("SharePointDomain", "IP_SharePoint")
    ''' <summary>
    ''' Prefix/namespace pairs that RunXPathQuery registers. The XPath strings in this class use the
    ''' sp and z prefixes (some as literals, e.g. "//z:row", "//sp:Attachment"), so changing a
    ''' prefix here means changing those queries too.
    ''' </summary>
    Private Const SP_NAMESPACE As String = "sp"
    Private Const NS_SP As String = "http://schemas.microsoft.com/sharepoint/soap/"
    Private Const Z_NAMESPACE As String = "z"
    Private Const NS_Z As String = "#RowsetSchema"
    Private Const RS_NAMESPACE As String = "y"
    Private Const NS_RS As String = "http://schemas.microsoft.com/sharepoint/soap/ois/"
    Private Const WP_NAMESPACE As String = "w"
    Private Const NS_WP As String = "http://schemas.microsoft.com/WebPart/v2"
    Private Const DS_NAMESPACE As String = "d"
    Private Const NS_DS As String = "http://schemas.microsoft.com/sharepoint/soap/directory/"
    ''' <summary>
    ''' Returns the normalised URL, so it always ends in "/" even if the caller passed it without
    ''' one.
    ''' </summary>
    Public ReadOnly Property SiteUrl() As String
        Get
            Return _siteUrl
        End Get
    End Property
#End Region

#Region "  New  "
    ''' <summary>
    ''' Without a domain, SetStartupValues builds a two-argument NetworkCredential.
    ''' </summary>
    Public Sub New(ByVal siteUrl As String, ByVal username As String, ByVal password As String)
        Me.SetStartupValues(siteUrl, username, password, String.Empty)
    End Sub
    Public Sub New(ByVal siteUrl As String, ByVal username As String, ByVal password As String, ByVal domain As String)
        Me.SetStartupValues(siteUrl, username, password, domain)
    End Sub
    ''' <summary>
    ''' The response object is given to the logger before SetStartupValues runs, so it is already
    ''' set when the startup values are logged.
    ''' </summary>
    Public Sub New(ByVal siteUrl As String, ByVal username As String, ByVal password As String, ByVal domain As String, ByRef response As Pellelix.QuickIntegrationKit.IPellelixResponse)
        log.QIKResponse = response
        Me.SetStartupValues(siteUrl, username, password, domain)
    End Sub
#End Region

#Region "  Startup Values  "
    Private Sub SetStartupValues(ByVal siteUrl As String, _
        ByVal username As String, ByVal password As String, ByVal domain As String)
        log.StartMethod("SetStartupValues")
        _siteUrl = siteUrl
        ' Reads the last character, so an empty siteUrl throws here. Otherwise ".../sites/team"
        ' becomes ".../sites/team/", and an URL that already ends in "/" is left alone.
        If Me._siteUrl(Me._siteUrl.Length - 1) <> "/" Then
            Me._siteUrl &= "/"
        End If
        ' Service endpoints are built from the normalised URL, e.g.
        ' ".../sites/team/_vti_bin/lists.asmx".
        Dim listSvcUrl As String = Me._siteUrl & "_vti_bin/lists.asmx"
        Dim viewSvcUrl As String = Me._siteUrl & "_vti_bin/views.asmx"
        _Username = username
        _Password = password

        ' An empty domain, which the three-argument constructor always passes, gives a credential
        ' without a domain part.
        If domain <> String.Empty Then
            _Domain = domain
            _creds = New NetworkCredential(_Username, _Password, _Domain)
        Else
            _creds = New NetworkCredential(_Username, _Password)
        End If

        log.WriteLog("Site Url  = " & _siteUrl)
        log.WriteLog("Lists Url = " & listSvcUrl)
        log.WriteLog("Views Url = " & viewSvcUrl)
        log.WriteLog("Username = " & _Username)
        ' The password is never written to the log; only a fixed mask is.
        log.WriteLog("Password = ********")
        log.WriteLog("Domain   = " & _Domain)

        ' The proxies are configured last, after the credential exists, so both use the same
        ' credential object.
        Me._list.Url = listSvcUrl
        Me._list.Credentials = _creds
        Me._view.Url = viewSvcUrl
        Me._view.Credentials = _creds
        log.EndMethod()
    End Sub
#End Region

#Region "  List Item Methods  "
    ''' <summary>
    ''' Loads the InnerXml of the given node, not its OuterXml. The node must therefore wrap exactly
    ''' one root element, an rs:data element. Several children would make LoadXml throw, and any
    ''' other root matches nothing. The result holds that root's z:row children.
    ''' </summary>
    Public Function ConvertListItemRowToXmlNodeList(ByVal node As XmlNode) As XmlNodeList
        log.StartMethod("ConvertListItemRowToXmlNodeList")
        Dim result As XmlNodeList = Nothing
        Dim doc As XmlDocument = New XmlDocument
        ' Removes doubled line feeds before parsing; single line feeds stay.
        doc.LoadXml(Replace(node.InnerXml, vbLf & vbLf, ""))
        Dim nsmgr As XmlNamespaceManager = New XmlNamespaceManager(doc.NameTable)
        nsmgr.AddNamespace(Z_NAMESPACE, NS_Z)
        ' Registers rs here because RunXPathQuery's prefix map has no rowset prefix, which is why
        ' this method builds its own document and namespace manager.
        nsmgr.AddNamespace("rs", "urn:schemas-microsoft-com:rowset")
        result = doc.SelectNodes("/rs:data/" & Z_NAMESPACE & ":row", nsmgr)
        log.WriteLog("Node Count = " & result.Count)
        log.EndMethod()
        Return result
    End Function
    ''' <summary>
    ''' Same flow as UpdateListRecord, but it returns the sp:Result nodes themselves rather than the
    ''' affected rows. The caller supplies the whole batch body, including its Method elements.
    ''' </summary>
    Public Function DeleteListRecord(ByVal list As String, ByVal updates As String) As XmlNodeList
        log.StartMethod("DeleteListRecord")
        Dim result As XmlNodeList = Nothing
        Dim dom As XmlDocument = New XmlDocument()
        Dim batch As XmlElement = dom.CreateElement("Batch")
        ' Marks the dates inside the batch as UTC for the service.
        batch.SetAttribute("DateInUtc", "TRUE")
        ' The updates string must be a well-formed XML fragment; the InnerXml setter parses it and
        ' throws if it is not.
        batch.InnerXml = updates
        log.WriteLog("List  = " & list)
        log.WriteLog("Batch = " & batch.OuterXml)
        Dim node As XmlNode = Me.UpdateListItems(list, batch)
        ' If the service returned no node, RunXPathQuery returns Nothing, the check below is
        ' skipped and Nothing is returned.
        result = Me.RunXPathQuery(node, "//" & SP_NAMESPACE & ":Result")
        If Not IsNothing(result) Then
            ' Only the first Result is inspected: its first child's text must equal "0x00000000"
            ' for the call to count as successful. Any other text causes a logged error and an
            ' exception that carries the batch XML.
            If result.Item(0).FirstChild.InnerText = "0x00000000" Then
                log.WriteLog("Operation completed successfully")
            Else
                log.WriteLog("Operation failed to complete successfully. (" & result.Item(0).OuterXml & ")" & vbCrLf & "Batch = " & batch.OuterXml, Common.IPLogging.LogLevelEnum.Error)
                Throw New Exception("Exception occurred in SharePointDomain::DeleteListRecord: Operation failed to complete successfully. (" & result.Item(0).OuterXml & ")" & vbCrLf & "Batch = " & batch.OuterXml)
            End If
        End If
        log.EndMethod()
        Return result
    End Function
    Public Function GetListRecords(ByVal list As String) As XmlNodeList
        ' The shorter overloads fill the missing arguments with empty strings and a rowLimit of 0.
        ' GetListItems sends that 0 as the string "0".
        Return Me.GetListRecords(list, String.Empty, String.Empty, String.Empty, 0, String.Empty)
    End Function
    Public Function GetListRecords(ByVal list As String, ByVal view As String) As XmlNodeList
        Return Me.GetListRecords(list, view, String.Empty, String.Empty, 0, String.Empty)
    End Function
    Public Function GetListRecords(ByVal list As String, ByVal view As String, ByVal query As String) As XmlNodeList
        Return Me.GetListRecords(list, view, query, String.Empty, 0, String.Empty)
    End Function
    Public Function GetListRecords(ByVal list As String, ByVal view As String, ByVal query As String, ByVal rowLimit As Integer) As XmlNodeList
        Return Me.GetListRecords(list, view, query, String.Empty, rowLimit, String.Empty)
    End Function
    ''' <summary>
    ''' The caller passes only the inner XML of Query, ViewFields and QueryOptions, e.g.
    ''' "&lt;Where&gt;…&lt;/Where&gt;" without a Query tag. This method wraps each one in its
    ''' element, even when it is empty.
    ''' </summary>
    Public Function GetListRecords(ByVal list As String, ByVal view As String, ByVal query As String, _
     ByVal viewFields As String, ByVal rowLimit As Integer, ByVal queryOptions As String) As XmlNodeList
        Me.log.StartMethod("GetListRecords")
        Dim result As XmlNodeList = Nothing
        Dim dom As XmlDocument = New XmlDocument()
        Dim xmlQuery As XmlElement = dom.CreateElement("Query")
        Dim xmlViewFields As XmlElement = dom.CreateElement("ViewFields")
        Dim xmlQueryOptions As XmlElement = dom.CreateElement("QueryOptions")
        xmlQuery.InnerXml = query
        xmlViewFields.InnerXml = viewFields
        xmlQueryOptions.InnerXml = queryOptions
        log.WriteLog("List         = " & list)
        log.WriteLog("View         = " & view)
        log.WriteLog("Query        = " & xmlQuery.OuterXml)
        log.WriteLog("ViewFields   = " & xmlViewFields.OuterXml)
        log.WriteLog("RowLimit     = " & rowLimit.ToString)
        log.WriteLog("QueryOptions = " & xmlQueryOptions.OuterXml)
        ' Only logs the case. Both view and query are still sent to the service unchanged.
        If view <> String.Empty And xmlQuery.InnerXml <> String.Empty Then log.WriteLog("View overridden by Query provided.")
        Dim node As XmlNode = Me.GetListItems(list, view, xmlQuery, xmlViewFields, rowLimit, xmlQueryOptions)
        ' Rows come back as z:row elements in the rowset schema namespace, which RunXPathQuery
        ' maps to the z prefix.
        result = Me.RunXPathQuery(node, "//" & Z_NAMESPACE & ":row")
        If Not IsNothing(result) Then
            If result.Count > 0 Then
                For Each item As XmlNode In result
                    ' Each returned row must carry an ows_ID attribute; a row without one makes
                    ' this line throw.
                    log.WriteLog("Item ID: " & item.Attributes("ows_ID").Value)
                    For Each attr As XmlAttribute In item.Attributes
                        log.WriteLog("     Attribute: " & attr.Name & " = " & attr.Value)
                    Next
                Next
            End If
        End If
        Me.log.EndMethod()
        Return result
    End Function
    ''' <summary>
    ''' Sends a "New" batch and returns the rows written, as UpdateListRecord does.
    ''' </summary>
    Public Function CreateListRecord(ByVal list As String, ByVal updates As String) As XmlNodeList
        ' No Method or Cmd is added here: the updates string is used verbatim as the Batch
        ' content, so the caller's XML decides what the server does.
        Return Me.UpdateListRecord(list, updates)
    End Function
    ''' <summary>
    ''' Sends an already-built Batch node and returns the service's raw response, which holds the
    ''' sp:Result elements. A SoapException is turned into a plain Exception that includes its
    ''' detail text.
    ''' </summary>
    Public Function UpdateListItems(ByVal list As String, ByVal updates As XmlNode) As XmlNode
        log.StartMethod("UpdateListItems")
        Dim node As XmlNode = Nothing
        Try
            node = Me._list.UpdateListItems(list, updates)
            log.WriteLog("Result = " & node.OuterXml)
        Catch e As SoapException
            log.WriteLog("Exception Trapped: " & e.Message & vbCrLf & "Detail: " & e.Detail.InnerText, Common.IPLogging.LogLevelEnum.Error)
            Throw New Exception("Exception occurred in SharePointDomain::UpdateListItems: " & e.Message & vbCrLf & "Detail: " & e.Detail.InnerText)
        End Try
        log.EndMethod()
        Return node
    End Function
    ''' <summary>
    ''' On success the returned list is replaced by the z:row nodes found in the response, so
    ''' callers get the written rows rather than the Result elements. If the response holds no rows,
    ''' an empty list is returned.
    ''' </summary>
    Public Function UpdateListRecord(ByVal list As String, ByVal updates As String) As XmlNodeList
        log.StartMethod("UpdateListRecord")
        Dim result As XmlNodeList = Nothing
        Dim dom As XmlDocument = New XmlDocument()
        Dim batch As XmlElement = dom.CreateElement("Batch")
        batch.SetAttribute("DateInUtc", "TRUE")
        batch.InnerXml = updates
        log.WriteLog("List  = " & list)
        log.WriteLog("Batch = " & batch.OuterXml)
        Dim node As XmlNode = Me.UpdateListItems(list, batch)
        ' As in DeleteListRecord, only the first Result's error code decides success or failure.
        result = Me.RunXPathQuery(node, "//" & SP_NAMESPACE & ":Result")
        If Not IsNothing(result) Then
            If result.Item(0).FirstChild.InnerText = "0x00000000" Then
                log.WriteLog("Operation completed successfully")
                ' Searches the same response node again, this time for the rows the service echoed
                ' back.
                result = Me.RunXPathQuery(node, "//z:row")
                If Not IsNothing(result) Then
                    If result.Count > 0 Then
                        log.WriteLog("Result = Success")
                        For Each item As XmlNode In result
                            log.WriteLog("Item ID: " & item.Attributes("ows_ID").Value)
                            For Each attr As XmlAttribute In item.Attributes
                                log.WriteLog("     Attribute: " & attr.Name & " = " & attr.Value)
                            Next
                        Next
                    End If
                End If
            Else
                log.WriteLog("Operation failed to complete successfully. (" & result.Item(0).OuterXml & ")" & vbCrLf & "Batch = " & batch.OuterXml, Common.IPLogging.LogLevelEnum.Error)
                Throw New Exception("Operation failed to complete successfully. (" & result.Item(0).OuterXml & ")" & vbCrLf & "Batch = " & batch.OuterXml)
            End If
        End If
        log.EndMethod()
        Return result
    End Function
#End Region

#Region "  Attachments  "
    ''' <summary>
    ''' Reads the whole local file into memory and sends the bytes as an attachment to item id. It
    ''' returns the URL string the service reports. Only SoapException is wrapped; file-open and
    ''' read errors propagate as they are.
    ''' </summary>
    Public Function AddAttachment(ByVal list As String, ByVal id As String, ByVal fileName As String, ByVal sourceFilePath As String) As String
        log.StartMethod("AddAttachment")
        log.WriteLog("List              = " & list)
        log.WriteLog("ID                = " & id)
        log.WriteLog("Filename          = " & fileName)
        log.WriteLog("Source File Path  = " & sourceFilePath)
        Dim url As String = String.Empty
        Try
            Dim fs As System.IO.FileStream = New System.IO.FileStream(sourceFilePath, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            Dim br As System.IO.BinaryReader = New System.IO.BinaryReader(fs)
            ' Converting the length to Integer throws an overflow for files larger than
            ' Integer.MaxValue bytes.
            Dim bin() As Byte = br.ReadBytes(CType(fs.Length, Integer))
            log.WriteLog("Source File Size  = " & bin.Length & " byte(s)")
            br.Close()
            fs.Close()
            ' The streams are closed before the upload, so the local file is not held open during
            ' the service call.
            url = Me._list.AddAttachment(list, id, fileName, bin)
            log.WriteLog("Result = " & url)
        Catch e As SoapException
            log.WriteLog("Exception Trapped: " & e.Message & vbCrLf & "Detail: " & e.Detail.InnerText & " (Attachment = '" & fileName & "').", Common.IPLogging.LogLevelEnum.Error)
            Throw New Exception("Exception occurred in SharePointDomain::AddAttachment: " & e.Message & vbCrLf & "Detail: " & e.Detail.InnerText & "(Attachment = '" & fileName & "').")
        End Try
        log.EndMethod()
        Return url
    End Function
    ''' <summary>
    ''' Returns True or throws: a SoapException is rethrown as an Exception, so False is never
    ''' returned to the caller.
    ''' </summary>
    Public Function DeleteAttachment(ByVal list As String, ByVal id As String, ByVal attachmentUrl As String) As Boolean
        log.StartMethod("DeleteAttachment")
        log.WriteLog("List = " & list)
        log.WriteLog("ID   = " & id)
        log.WriteLog("Url  = " & attachmentUrl)
        Dim result As Boolean = False
        Try
            Me._list.DeleteAttachment(list, id, attachmentUrl)
            result = True
            log.WriteLog("Result = " & result.ToString)
        Catch e As SoapException
            log.WriteLog("Exception Trapped: " & e.Message & vbCrLf & "Detail: " & e.Detail.InnerText & " (Attachment = '" & attachmentUrl & "').", Common.IPLogging.LogLevelEnum.Error)
            Throw New Exception("Exception occurred in SharePointDomain::DeleteAttachment: " & e.Message & vbCrLf & "Detail: " & e.Detail.InnerText & " (Attachment = '" & attachmentUrl & "').")
        End Try
        log.EndMethod()
        Return result
    End Function
    ''' <summary>
    ''' Returns the service's raw attachment list for one item; GetAttachmentRecords extracts the
    ''' individual entries from it.
    ''' </summary>
    Public Function GetAttachmentCollection(ByVal list As String, ByVal id As String) As XmlNode
        log.StartMethod("GetAttachmentCollection")
        Dim node As XmlNode = Nothing
        Try
            node = Me._list.GetAttachmentCollection(list, id)
            log.WriteLog("Result = " & node.OuterXml)
        Catch e As SoapException
            log.WriteLog("Exception Trapped: " & e.Message & vbCrLf & "Detail: " & e.Detail.InnerText, Common.IPLogging.LogLevelEnum.Error)
            Throw New Exception("Exception occurred in SharePointDomain::GetAttachmentCollection: " & e.Message & vbCrLf & "Detail: " & e.Detail.InnerText)
        End Try
        log.EndMethod()
        Return node
    End Function
    Public Function GetAttachmentRecords(ByVal list As String, ByVal id As String) As XmlNodeList
        log.StartMethod("GetAttachmentRecords")
        Dim result As XmlNodeList = Nothing
        Dim node As XmlNode = Me.GetAttachmentCollection(list, id)
        ' Each sp:Attachment element's text is one attachment entry; the list is Nothing only when
        ' the collection node is Nothing.
        result = Me.RunXPathQuery(node, "//sp:Attachment")
        If Not IsNothing(result) Then
            If result.Count > 0 Then
                For Each item As XmlNode In result
                    log.WriteLog("Attachment: " & item.InnerText)
                Next
            End If
        End If
        log.EndMethod()
        Return result
    End Function
#End Region

#Region "  List and View Methods  "
    ''' <summary>
    ''' Returns the list's raw schema node. GetListDetails and the GetListFields variants search
    ''' nodes like this for sp:List and sp:Field elements.
    ''' </summary>
    Public Function GetList(ByVal list As String) As XmlNode
        log.StartMethod("GetList")
        log.WriteLog("List = " & list)
        Dim node As XmlNode = Nothing
        Try
            node = Me._list.GetList(list)
            log.WriteLog("Result = " & node.OuterXml)
        Catch e As SoapException
            log.WriteLog("Exception Trapped: " & e.Message & vbCrLf & "Detail: " & e.Detail.InnerText, Common.IPLogging.LogLevelEnum.Error)
            Throw New Exception("Exception occurred in SharePointDomain::GetList: " & e.Message & vbCrLf & "Detail: " & e.Detail.InnerText)
        End Try
        log.EndMethod()
        Return node
    End Function
    ''' <summary>
    ''' Goes through the views proxy rather than the lists proxy; GetListViews filters the sp:View
    ''' elements this returns.
    ''' </summary>
    Public Function GetViewCollection(ByVal list As String) As XmlNode
        log.StartMethod("GetViewCollection")
        Dim node As XmlNode = Nothing
        Try
            node = Me._view.GetViewCollection(list)
            log.WriteLog("Result = " & node.OuterXml)
        Catch e As SoapException
            log.WriteLog("Exception Trapped: " & e.Message & vbCrLf & "Detail: " & e.Detail.InnerText, Common.IPLogging.LogLevelEnum.Error)
            Throw New Exception("Exception occurred in SharePointDomain::GetViewCollection: " & e.Message & vbCrLf & "Detail: " & e.Detail.InnerText)
        End Try
        log.EndMethod()
        Return node
    End Function
    Public Function GetListItems(ByVal list As String, ByVal view As String, ByVal query As XmlNode, _
     ByVal viewFields As XmlNode, ByVal rowLimit As Integer, ByVal queryOptions As XmlNode) As XmlNode
        log.StartMethod("GetListItems")
        Dim node As XmlNode = Nothing
        Try
            ' rowLimit is sent as its decimal string, and the last service argument is always
            ' passed as Nothing.
            node = Me._list.GetListItems(list, view, query, viewFields, rowLimit.ToString, queryOptions, Nothing)
            log.WriteLog("Result = " & node.OuterXml)
        Catch e As SoapException
            log.WriteLog("Exception Trapped: " & e.Message & vbCrLf & "Detail: " & e.Detail.InnerText, Common.IPLogging.LogLevelEnum.Error)
            Throw New Exception("Exception occurred in SharePointDomain::GetListItems: " & e.Message & vbCrLf & "Detail: " & e.Detail.InnerText)
        End Try
        log.EndMethod()
        Return node
    End Function

    ''' <summary>
    ''' Takes the first sp:List found. If there is none, or xmlNode is Nothing, the indexing throws,
    ''' and the element must have a Title attribute for the log line to work.
    ''' </summary>
    Public Function GetListDetails(ByVal xmlNode As XmlNode) As XmlNode
        log.StartMethod("GetListDetails")
        Dim result As XmlNode = Nothing
        result = Me.RunXPathQuery(xmlNode, "//" & SP_NAMESPACE & ":List")(0)
        log.WriteLog("List Details: " & result.Attributes("Title").Value)
        For Each attr As XmlAttribute In result.Attributes
            log.WriteLog("     Attribute: " & attr.Name & " = " & attr.Value)
        Next
        log.EndMethod()
        Return result
    End Function
    ''' <summary>
    ''' Keeps fields that have all three of Name, DisplayName and Type, whatever their values. A
    ''' Field that has only Name and Type is dropped.
    ''' </summary>
    Public Function GetListFields(ByVal xmlNode As XmlNode) As XmlNodeList
        log.StartMethod("GetListFields")
        Dim result As XmlNodeList = Nothing
        result = Me.RunXPathQuery(xmlNode, "//" & SP_NAMESPACE & ":Field" & "[((@Name) and (@DisplayName) and " _
            & "(@Type))]")
        ' Iterates the result directly, so passing Nothing as xmlNode throws here; RunXPathQuery
        ' returns Nothing for that input.
        For Each node As XmlNode In result
            log.WriteLog("Field: " & node.Attributes("Name").Value)
            For Each attr As XmlAttribute In node.Attributes
                log.WriteLog("     Attribute: " & attr.Name & " = " & attr.Value)
            Next
        Next
        log.WriteLog("List Fields Returned = " & result.Count)
        log.EndMethod()
        Return result
    End Function
    ''' <summary>
    ''' A Field with no Filterable attribute counts as filterable. Filterable="TRUE" is kept, and
    ''' "FALSE" or any other value, e.g. "True", is excluded because XPath string equality is
    ''' case-sensitive.
    ''' </summary>
    Public Function GetListFieldsForFilter(ByVal xmlNode As XmlNode) As XmlNodeList
        log.StartMethod("GetListFieldsForFilter")
        Dim result As XmlNodeList = Nothing
        result = Me.RunXPathQuery(xmlNode, "//" & SP_NAMESPACE & ":Field" & "[(not(@Filterable) or " _
            & "@Filterable='TRUE') and ((@Name) and (@DisplayName) and (@Type))]")
        For Each node As XmlNode In result
            log.WriteLog("Field: " & node.Attributes("Name").Value)
            For Each attr As XmlAttribute In node.Attributes
                log.WriteLog("     Attribute: " & attr.Name & " = " & attr.Value)
            Next
        Next
        log.WriteLog("List Fields Returned = " & result.Count)
        log.EndMethod()
        Return result
    End Function
    ''' <summary>
    ''' The predicate is the same as in GetListFields, only without the outer parentheses, so both
    ''' methods return the same fields.
    ''' </summary>
    Public Function GetListFieldsForOutput(ByVal xmlNode As XmlNode) As XmlNodeList
        log.StartMethod("GetListFieldsForOutput")
        Dim result As XmlNodeList = Nothing
        result = Me.RunXPathQuery(xmlNode, "//" & SP_NAMESPACE & ":Field" & "[(@Name) and (@DisplayName) " _
            & "and (@Type)]")
        For Each node As XmlNode In result
            log.WriteLog("Field: " & node.Attributes("Name").Value)
            For Each attr As XmlAttribute In node.Attributes
                log.WriteLog("     Attribute: " & attr.Name & " = " & attr.Value)
            Next
        Next
        log.WriteLog("List Fields Returned = " & result.Count)
        log.EndMethod()
        Return result
    End Function
    ''' <summary>
    ''' Beyond Name, DisplayName and Type, each of Hidden, ReadOnly and Computed must be absent or
    ''' exactly "FALSE". For example, a field with ReadOnly="TRUE" is excluded, while the same field
    ''' without ReadOnly is kept.
    ''' </summary>
    Public Function GetListFieldsForUpdate(ByVal xmlNode As XmlNode) As XmlNodeList
        log.StartMethod("GetListFieldsForUpdate")
        Dim result As XmlNodeList = Nothing
        result = Me.RunXPathQuery(xmlNode, "//" & SP_NAMESPACE & ":Field" & "[(@Name) and (@DisplayName) " _
            & "and (@Type) and (not(@Hidden) or @Hidden='FALSE') and (not(@ReadOnly) or @ReadOnly='FALSE') " _
            & "and (not(@Computed) or @Computed='FALSE')]")
        For Each node As XmlNode In result
            log.WriteLog("Field: " & node.Attributes("Name").Value)
            For Each attr As XmlAttribute In node.Attributes
                log.WriteLog("     Attribute: " & attr.Name & " = " & attr.Value)
            Next
        Next
        log.WriteLog("List Fields Returned = " & result.Count)
        log.EndMethod()
        Return result
    End Function
    ''' <summary>
    ''' Keeps views that are not hidden, treating a missing Hidden as visible, and whose
    ''' RequiresClientIntegration is not "TRUE". Each kept View must have a Name attribute or the
    ''' log line below throws.
    ''' </summary>
    Public Function GetListViews(ByVal xmlNode As XmlNode) As XmlNodeList
        log.StartMethod("GetListViews")
        Dim result As XmlNodeList = Nothing
        result = Me.RunXPathQuery(xmlNode, "//" & SP_NAMESPACE & ":View" & "[(not(@Hidden) or @Hidden='FALSE') " _
            & "and (not(@RequiresClientIntegration='TRUE'))]")
        For Each node As XmlNode In result
            log.WriteLog("View: " & node.Attributes("Name").Value)
            For Each attr As XmlAttribute In node.Attributes
                log.WriteLog("     Attribute: " & attr.Name & " = " & attr.Value)
            Next
        Next
        log.WriteLog("Views Returned = " & result.Count)
        log.EndMethod()
        Return result
    End Function
#End Region

#Region "  File Methods  "
    ''' <summary>
    ''' Deletes a document by posting a remove-documents RPC form to the site's author.dll rather
    ''' than calling a SOAP service. It returns True or throws.
    ''' </summary>
    Public Function DeleteFile(ByVal url As String) As Boolean
        log.StartMethod("DeleteFile")
        log.WriteLog("URL         = " & url)
        Dim result As Boolean = False
        ' Only spaces are percent-encoded and backslashes turned into slashes, e.g. "Docs\a b.txt"
        ' becomes "Docs/a%20b.txt"; other reserved characters pass through unchanged.
        Dim encodedUrl As String = Replace(url, " ", "%20")
        encodedUrl = Replace(encodedUrl, "\", "/")
        log.WriteLog("Remote File = " & encodedUrl)
        Dim postData As String = "method=remove+documents%3a12.0.4518.1016&service_name=%2f" _
            & "&url_list=[{0}]"
        ' Strips the site URL to leave a site-relative path. With site ".../team/" and url
        ' ".../team/Docs/a b.txt", url_list becomes "[Docs/a%20b.txt]".
        postData = String.Format(postData, Replace(encodedUrl, _siteUrl, String.Empty))
        log.WriteLog("Method      = " & postData)
        Try
            Dim wc As WebClient = New WebClient
            wc.Credentials = _creds
            ' Both content-type headers mark the body as the RPC form encoding that author.dll
            ' expects.
            wc.Headers.Add("Content-Type", "application/x-vermeer-urlencoded")
            wc.Headers.Add("X-Vermeer-Content-Type", "application/x-vermeer-urlencoded")
            Dim response As String = Encoding.UTF8.GetString( _
                wc.UploadData(_siteUrl & "_vti_bin/_vti_aut/author.dll", "POST", Encoding.UTF8.GetBytes(postData)))
            log.WriteLog("Result = " & response)
            ' Success is judged by matching the reply's HTML text, including the removed
            ' document's relative name. Regex.Escape makes characters such as "." match literally.
            If Regex.Matches(response, "<p>message=successfully removed documents\n" _
                    & "<p>removed_docs=\n<ul>\n<ul>\n" _
                    & "<li>document_name=" & Regex.Escape(Replace(encodedUrl, _siteUrl, String.Empty))).Count > 0 Then
                result = True
            Else
                ' This exception is caught by the handler below and rethrown again, so its text
                ' ends up inside the DeleteFile message.
                Throw New Exception("Error deleting file: " & encodedUrl & vbCrLf & response)
            End If
        Catch e As Exception
            log.WriteLog("Exception Trapped: " & e.Message, Common.IPLogging.LogLevelEnum.Error)
            Throw New Exception("Exception occurred in SharePointDomain::DeleteFile: " _
                & e.Message & vbCrLf & "Detail: Url = " & url)
        End Try
        log.WriteLog("Result = " & result.ToString)
        log.EndMethod()
        Return result
    End Function
    Public Function DownloadFile(ByVal url As String, ByVal destination As String) As FileInfo
        log.StartMethod("DownloadFile")
        log.WriteLog("URL         = " & url)
        log.WriteLog("Destination = " & destination)
        Dim result As FileInfo = Nothing
        Dim encodedUrl As String = Replace(url, " ", "%20")
        encodedUrl = Replace(encodedUrl, "\", "/")
        log.WriteLog("Remote File = " & encodedUrl)
        Try
            Dim wc As WebClient = New WebClient
            wc.Credentials = _creds
            ' The whole remote file is held in memory before anything is written to disk.
            Dim byteStream() As Byte = wc.DownloadData(encodedUrl)
            log.WriteLog("Download Result = " & byteStream.Length & " byte(s)")
            ' FileMode.Create overwrites an existing file at destination.
            Dim saveTo As FileStream = New FileStream(destination, FileMode.Create, FileAccess.Write)
            Dim br As BinaryWriter = New BinaryWriter(saveTo)
            br.Write(byteStream, 0, byteStream.Length)
            br.Close()
            saveTo.Close()
            result = New FileInfo(destination)
        Catch e As Exception
            log.WriteLog("Exception Trapped: " & e.Message, Common.IPLogging.LogLevelEnum.Error)
            Throw New Exception("Exception occurred in SharePointDomain::DownloadFile: " & e.Message & vbCrLf _
                & "Details: Url = " & url & ", Destination = " & destination)
        End Try
        ' Reached only on success, because the catch block always rethrows.
        If result.Exists Then
            log.WriteLog("Result = " & result.FullName & ", size = " & result.Length & " byte(s)")
        End If
        log.EndMethod()
        Return result
    End Function
    ''' <summary>
    ''' Reads the local file into memory and sends it with an HTTP PUT to the encoded URL. The URL
    ''' is encoded the same way as in DeleteFile, spaces and backslashes only.
    ''' </summary>
    Public Function UploadFile(ByVal url As String, ByVal filePath As String) As Boolean
        log.StartMethod("UploadFile")
        log.WriteLog("URL         = " & url)
        log.WriteLog("File Path   = " & filePath)
        Dim result As Boolean = False
        Dim encodedUrl As String = Replace(url, " ", "%20")
        encodedUrl = Replace(encodedUrl, "\", "/")
        log.WriteLog("Remote File = " & encodedUrl)
        Try
            Dim fs As FileStream = New FileStream(filePath, FileMode.Open, FileAccess.Read)
            Dim br As BinaryReader = New BinaryReader(fs)
            ' CInt throws an overflow for files larger than Integer.MaxValue bytes.
            Dim bin() As Byte = br.ReadBytes(CInt(fs.Length))
            br.Close()
            fs.Close()
            log.WriteLog("File Length = " & bin.Length & " byte(s)")
            Dim wc As WebClient = New WebClient
            wc.Credentials = _creds
            Dim response As Byte() = wc.UploadData(encodedUrl, "PUT", bin)
            ' The response bytes are decoded as ASCII only for the log; result is set whenever
            ' UploadData does not throw.
            log.WriteLog("Upload Result = " & Encoding.ASCII.GetString(response))
            result = True
        Catch e As Exception
            log.WriteLog("Exception Trapped: " & e.Message, Common.IPLogging.LogLevelEnum.Error)
            Throw New Exception("Exception occurred in SharePointDomain::UploadFile: " & e.Message & vbCrLf _
                & "Details: Url = " & url & ", File Path = " & filePath)
        End Try
        log.WriteLog("Result = " & result.ToString)
        log.EndMethod()
        Return result
    End Function
#End Region

#Region "  Choice Fields  "
    ''' <summary>
    ''' Returns every sp:CHOICE element beneath xmlNode, e.g. within a choice field's definition, in
    ''' document order.
    ''' </summary>
    Public Function GetChoices(ByVal xmlNode As XmlNode) As XmlNodeList
        log.StartMethod("GetChoices")
        Dim result As XmlNodeList = Nothing
        result = Me.RunXPathQuery(xmlNode, "//" & SP_NAMESPACE & ":CHOICE")
        For Each node As XmlNode In result
            log.WriteLog("Choice: " & node.InnerText)
        Next
        log.EndMethod()
        Return result
    End Function
    ''' <summary>
    ''' Returns the text of the first sp:Default element, or an empty string when there is none.
    ''' </summary>
    Public Function GetDefaultChoice(ByVal xmlNode As XmlNode) As String
        log.StartMethod("GetDefaultChoice")
        Dim result As String = String.Empty
        Dim list As XmlNodeList = Me.RunXPathQuery(xmlNode, "//" & SP_NAMESPACE & ":Default")
        If list.Count > 0 Then
            result = list(0).InnerText
        End If
        log.WriteLog("Result = " & result)
        log.EndMethod()
        Return result
    End Function
#End Region

#Region "  Xml Methods  "
    ''' <summary>
    ''' Serialises xmlNode and reloads it into a new XmlDocument. The returned nodes therefore
    ''' belong to that copy: changing them does not affect the caller's node. Nothing in, Nothing
    ''' out, and callers check for that.
    ''' </summary>
    Public Function RunXPathQuery(ByVal xmlNode As XmlNode, ByVal query As String) As XmlNodeList
        log.StartMethod("RunXPathQuery")
        Dim result As XmlNodeList = Nothing
        If Not IsNothing(xmlNode) Then
            log.WriteLog("Node XML = " & xmlNode.OuterXml)
            log.WriteLog("XPath Query = " & query)
            Dim document As New XmlDocument
            document.LoadXml(xmlNode.OuterXml)
            ' Queries must use these registered prefixes; the prefixes in the source XML play no
            ' part, since matching goes by namespace URI.
            Dim nsmgr As New XmlNamespaceManager(document.NameTable)
            With nsmgr
                .AddNamespace(SP_NAMESPACE, NS_SP)
                .AddNamespace(Z_NAMESPACE, NS_Z)
                .AddNamespace(RS_NAMESPACE, NS_RS)
                .AddNamespace(WP_NAMESPACE, NS_WP)
                .AddNamespace(DS_NAMESPACE, NS_DS)
            End With
            result = document.SelectNodes(query, nsmgr)
            For Each node As XmlNode In result
                log.WriteLog("Node = " & node.OuterXml)
            Next
            log.WriteLog("Nodes Found = " & result.Count)
        End If
        log.EndMethod()
        Return result
    End Function
#End Region

End Class
