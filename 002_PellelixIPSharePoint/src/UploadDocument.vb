' Uploads one local file into a SharePoint list and publishes details of the result. Design builds
' an ObjectCommon from Config and registers the inputs and outputs. Execute rebuilds ObjectCommon
' with the request and response, then runs GetPropertyData, ValidateProperties,
' PublishPropertiesAsOutput, DoExecute and PublishOutput in that order. These steps share state
' through fields: the input maps, _sourceFile set by validation, and _document and _uploadResult
' set by DoExecute. Validation must come before DoExecute, because DoExecute and PublishOutput
' both read _sourceFile.
Imports Pellelix.QuickIntegrationKit, System.IO, Pellelix.IP.Common

<PellelixObjectAttribute("Upload Document", _
    Description:="Upload document to a SharePoint list.", _
    ShowFilters:=False)> _
Public Class UploadDocument
    Implements Pellelix.QuickIntegrationKit.IPellelixObject
    Dim log As New Pellelix.IP.Common.IPLogging("UploadDocument", "IP_SharePoint")

    <PellelixConfiguration()> _
    Public Property Config() As SharePointConfiguration
    ''' <summary>
    ''' Full target URL built in DoExecute and reused by PublishOutput to derive the name, folder,
    ''' relative paths and ID lookup.
    ''' </summary>
    Private _document As String = String.Empty
    Dim _designer As IPellelixDesigner = Nothing
    Dim _request As IPellelixRequest = Nothing
    Dim _response As IPellelixResponse = Nothing

    Dim _objCommon As ObjectCommon
    ''' <summary>
    ''' Input names in request order; PublishPropertiesAsOutput iterates this list, and DoExecute
    ''' checks it before indexing the dictionary.
    ''' </summary>
    Dim _propertyNames As New ArrayList
    Dim _properties As New Dictionary(Of String, String)
    Dim _sourceFile As FileInfo
    ''' <summary>
    ''' Stays False unless UploadFile reports success; it selects which branch PublishOutput takes.
    ''' </summary>
    Dim _uploadResult As Boolean = False

    Private Sub AddOutputs()
        log.StartMethod("AddOutputs")

        _designer.AddOutput("ID").AsNumber.WithDescription("ID of list item created by document upload.")
        _designer.AddOutput("SharePoint Site URL").AsString.WithDescription("SharePoint site url referenced.")
        _designer.AddOutput("Username").AsString.WithDescription("Username used to login to SharePoint.")
        _designer.AddOutput("Domain").AsString.WithDescription("Domain of username used to login to SharePoint.")
        _designer.AddOutput("List Name").AsString.WithDescription("Name of SharePoint List.")
        _designer.AddOutput("Document File Name").AsString.WithDescription("File name of the document.")
        _designer.AddOutput("Document Folder Url").AsString.WithDescription("Folder Url of the document.")
        _designer.AddOutput("Document Relative Folder").AsString.WithDescription("Relative folder of the document.")
        _designer.AddOutput("Document Relative File Path").AsString.WithDescription("Relative file path of the document.")
        _designer.AddOutput("Document Url").AsString.WithDescription("Url of the document.")
        _designer.AddOutput("Documents Added").AsNumber.WithDescription("Number of documents added to the selected item.")

        _designer.AddOutput("Source File Name").AsString.WithDescription("File name of document source.")
        _designer.AddOutput("Source File Path").AsString.WithDescription("File path of document source.")
        _designer.AddOutput("Source Folder").AsString.WithDescription("Folder of document source.")
        _designer.AddOutput("Source File Extension").AsString.WithDescription("Extension of document source.")
        _designer.AddOutput("Source File Size").AsNumber.WithDescription("Source file size in bytes.")

        log.EndMethod()
    End Sub

    Private Sub AddProperties()
        log.StartMethod("AddProperties")

        ' Only Source File Path is required; Destination Folder may be absent or empty, and
        ' DoExecute handles both cases.
        _designer.AddInput("Source File Path").WithFileBrowser()
        _designer.AddInput("Destination Folder").NotRequired()


        log.EndMethod()
    End Sub

    Public Sub Design(ByVal designer As Pellelix.QuickIntegrationKit.IPellelixDesigner) Implements Pellelix.QuickIntegrationKit.IPellelixObject.Design
        log.StartMethod("Design")

        _designer = designer

        ' At design time there is no request or response, so ObjectCommon is built from the
        ' configuration values alone.
        _objCommon = New ObjectCommon(_Config.SiteUrl, _Config.List, _Config.Username, _Config.Password, _Config.Domain)

        AddProperties()
        AddOutputs()

        log.EndMethod()
    End Sub

    Public Sub DoExecute()
        log.StartMethod("DoExecute")

        Dim _desitinationFolder As String = String.Empty

        ' Contains is checked first because indexing the dictionary with a missing key throws.
        ' Example: folder "Archive/Q1" and file "a.docx" give "Archive/Q1/a.docx"; "Archive/"
        ' gains no second slash. With no folder, or an empty one, the file goes to the list root.
        If _propertyNames.Contains("Destination Folder") AndAlso _properties("Destination Folder") <> String.Empty Then
            _desitinationFolder = _properties("Destination Folder")
            ' The string is known to be non-empty here, so reading its last character is in range.
            If _desitinationFolder(_desitinationFolder.Length - 1) <> "/" Then
                _desitinationFolder &= "/"
            End If
            _desitinationFolder &= _sourceFile.Name
        Else
            _desitinationFolder = _sourceFile.Name
        End If

        _document = _objCommon.SharePointDomain.SiteUrl & _objCommon.List & "/" & _desitinationFolder

        _uploadResult = _objCommon.SharePointDomain.UploadFile(_document, _sourceFile.FullName)

        log.EndMethod()
    End Sub

    Public Sub Execute(ByVal request As Pellelix.QuickIntegrationKit.IPellelixRequest, ByVal response As Pellelix.QuickIntegrationKit.IPellelixResponse) Implements Pellelix.QuickIntegrationKit.IPellelixObject.Execute
        log.QIKResponse = response
        log.StartMethod("Execute")

        _request = request
        _response = response

        ' Rebuilt on every run so that ObjectCommon has this run's request and response.
        _objCommon = New ObjectCommon(_Config.SiteUrl, _Config.List, _Config.Username, _Config.Password, _Config.Domain, _request, _response)

        GetPropertyData()
        ' Must run before publishing or uploading, since it throws on a bad path and sets
        ' _sourceFile.
        ValidateProperties()

        PublishPropertiesAsOutput()

        DoExecute()

        PublishOutput()
        log.EndMethod()
    End Sub

    Private Sub GetPropertyData()
        log.StartMethod("GetPropertyData")

        ' Every input is read as a string; a repeated name would make Dictionary.Add throw.
        For Each param As String In _request.Inputs.Names
            log.WriteLog("Capturing property data for property: " & param)
            Dim data As String = _request.Inputs(param).AsString
            _properties.Add(param, data)
            _propertyNames.Add(param)
            log.WriteLog("Property data = " & data)
        Next

        log.EndMethod()
    End Sub

    Private Sub PublishOutput()
        log.StartMethod("PublishOutput")

        ' The document details, source details and ID are published only after a successful
        ' upload.
        If _uploadResult Then
            log.WriteLog("Documents Added: 1")
            _response.Publish("Documents Added", 1)

            log.WriteLog("Publishing Output for Document: " & _document)

            Dim _filename As String = _objCommon.GetFilenameFromUrl(_document)
            log.WriteLog("     Document File Name: " & _filename)
            _response.Publish("Document File Name", _filename)
            Dim _folderUrl As String = _objCommon.GetFolderUrlFromUrl(_document)
            log.WriteLog("     Document Folder Url: " & _folderUrl)
            _response.Publish("Document Folder Url", _folderUrl)
            ' Derived from the folder URL computed above, not from the full document URL.
            Dim _relativeFolder As String = _objCommon.GetRelativeFolderFromUrl(_folderUrl)
            log.WriteLog("     Document Relative Folder: " & _relativeFolder)
            _response.Publish("Document Relative Folder", _relativeFolder)
            Dim _relativeFilePath As String = _objCommon.GetRelativeFilePathFromUrl(_document)
            log.WriteLog("     Document Relative File Path: " & _relativeFilePath)
            _response.Publish("Document Relative File Path", _relativeFilePath)
            log.WriteLog("     Document Url: " & _document)
            _response.Publish("Document Url", _document)

            log.WriteLog("     Source File Name: " & _sourceFile.Name)
            _response.Publish("Source File Name", _sourceFile.Name)
            log.WriteLog("     Source File Path: " & _sourceFile.FullName)
            _response.Publish("Source File Path", _sourceFile.FullName)
            log.WriteLog("     Source Folder: " & _sourceFile.DirectoryName)
            _response.Publish("Source Folder", _sourceFile.DirectoryName)
            log.WriteLog("     Source File Extension: " & _sourceFile.Extension)
            _response.Publish("Source File Extension", _sourceFile.Extension)
            log.WriteLog("     Source File Size: " & _sourceFile.Length)
            _response.Publish("Source File Size", _sourceFile.Length)

            'Publish the ID
            Dim camlQuery As String = "<Where><Eq><FieldRef Name='FileLeafRef' /><Value Type='File'>" & System.Security.SecurityElement.Escape(_filename) & "</Value></Eq></Where><OrderBy><FieldRef Name='Modified' Ascending='False' /></OrderBy>"
            ' Row limit 1 with recursive scope searches subfolders and returns the most recently
            ' modified match. Its ows_ID attribute becomes the published ID.
            Dim _ID As String = _objCommon.SharePointDomain.GetListRecords(_objCommon.List, String.Empty, camlQuery, String.Empty, 1, "<ViewAttributes Scope='Recursive' />")(0).Attributes("ows_ID").Value
            _response.Publish("ID", _ID)

        Else
            log.WriteLog("Documents Added: 0")
            ' On failure, only the count 0 is published; the document and source outputs stay
            ' unset.
            _response.Publish("Documents Added", 0)
        End If

        log.EndMethod()
    End Sub

    Private Sub PublishPropertiesAsOutput()
        log.StartMethod("PublishPropertiesAsOutput")
        For i As Integer = 0 To _propertyNames.Count - 1
            ' Lowercasing makes the match case-insensitive. Source File Path is skipped here
            ' because PublishOutput publishes it, only on success. Every other input, including
            ' Destination Folder, is echoed before the upload runs, so it appears even when the
            ' upload fails.
            Select Case _propertyNames(i).ToString.ToLower
                Case "source file path"
                Case Else
                    log.WriteLog(_propertyNames(i) & " = " & _properties(CStr(_propertyNames(i))))
                    _response.Publish(CStr(_propertyNames(i)), _properties(CStr(_propertyNames(i))))
            End Select
        Next
        log.EndMethod()
    End Sub

    Private Sub ValidateProperties()
        log.StartMethod("ValidateProperties")

        ValidateSourceFilePath()

        log.EndMethod()
    End Sub

    Private Sub ValidateSourceFilePath()
        log.StartMethod("ValidateSourceFilePath")
        ' Indexes the key directly, relying on the designer marking this input as required.
        If _properties("Source File Path") = String.Empty Then
            log.WriteLog("Invalid input for property ""Source File Path"".  Input cannot be blank.", IPLogging.LogLevelEnum.Error)
            Throw New System.Exception("Invalid input for property ""Source File Path"".  Input cannot be blank.")
        End If

        ' FileInfo.Exists is also False for a directory path, so a folder given as the source is
        ' rejected too.
        _sourceFile = New FileInfo(_properties("Source File Path"))

        If _sourceFile.Exists = False Then
            log.WriteLog("Invalid input for property ""Source File Path"".  Path does not exist.", IPLogging.LogLevelEnum.Error)
            Throw New System.Exception("Invalid input for property ""Source File Path"".  Path does not exist.")
        End If
        log.EndMethod()
    End Sub

End Class
