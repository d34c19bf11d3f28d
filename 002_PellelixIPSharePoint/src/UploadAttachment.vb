' Adds a local file as an attachment to an existing item in the configured SharePoint list. Design
' declares ID, Source File Path and an optional Attachment File Name as inputs, plus fixed outputs
' describing the attachment and its source file. Execute captures the inputs, validates them
' (which also sets _sourceFile), echoes every input except the two file ones, uploads through
' AddAttachment and publishes parts of the resulting URL. _attachment carries the upload result
' from DoExecute to PublishOutput. When it stays empty, only 'Attachments Added' = 0 is published.
Imports Pellelix.QuickIntegrationKit
Imports System.IO

<PellelixObject("Upload Attachment", Description:="Upload attachment to a SharePoint list item.", ShowFilters:=False)> _
Public Class UploadAttachment
    Implements IPellelixObject

    Private log As New Common.IPLogging("UploadAttachment", "IP_SharePoint")
    Private _Config As SharePointConfiguration
    Private _attachment As String = String.Empty
    Private _designer As IPellelixDesigner = Nothing
    Private _request As IPellelixRequest = Nothing
    Private _response As IPellelixResponse = Nothing
    Private _objCommon As ObjectCommon
    Private _propertyNames As New ArrayList
    Private _properties As New Dictionary(Of String, String)
    ''' <summary>
    ''' Assigned by ValidateSourceFilePath. DoExecute and PublishOutput both read it, so validation
    ''' must run before either of them.
    ''' </summary>
    Private _sourceFile As FileInfo

    <PellelixConfigurationAttribute()> _
    Public Property Config() As SharePointConfiguration
        Get
            Config = _Config
        End Get
        Set(ByVal Value As SharePointConfiguration)
            _Config = Value
        End Set
    End Property

    ''' <summary>
    ''' Declares a fixed set of outputs that does not depend on the list's fields. The declared
    ''' types match what PublishOutput sends; for example, Source File Size is a number taken from
    ''' FileInfo.Length.
    ''' </summary>
    Private Sub AddOutputs()
        log.StartMethod("AddOutputs")
        _designer.AddOutput("ID").AsNumber.WithDescription("ID of list item.")
        _designer.AddOutput("SharePoint Site URL").AsString.WithDescription("SharePoint site url referenced.")
        _designer.AddOutput("Username").AsString.WithDescription("Username used to login to SharePoint.")
        _designer.AddOutput("Domain").AsString.WithDescription("Domain of username used to login to SharePoint.")
        _designer.AddOutput("List Name").AsString.WithDescription("Name of SharePoint List.")

        '  Attachment URL
        _designer.AddOutput("Attachment File Name").AsString.WithDescription("File name of the attachment.")
        _designer.AddOutput("Attachment Folder Url").AsString.WithDescription("Folder Url of the attachment.")
        _designer.AddOutput("Attachment Relative Folder").AsString.WithDescription("Relative folder of the attachment.")
        _designer.AddOutput("Attachment Relative File Path").AsString.WithDescription("Relative file path of the attachment.")
        _designer.AddOutput("Attachment Url").AsString.WithDescription("Url of the attachment.")

        '   Attachments Added
        _designer.AddOutput("Attachments Added").AsNumber.WithDescription("Number of attachments added to the selected item.")

        '   Source File
        _designer.AddOutput("Source File Name").AsString.WithDescription("File name of attachment source.")
        _designer.AddOutput("Source File Path").AsString.WithDescription("File path of attachment source.")
        _designer.AddOutput("Source Folder").AsString.WithDescription("Folder of attachment source.")
        _designer.AddOutput("Source File Extension").AsString.WithDescription("Extension of attachment source.")
        _designer.AddOutput("Source File Size").AsNumber.WithDescription("Source file size in bytes.")
        log.EndMethod()
    End Sub

    ''' <summary>
    ''' ID and Source File Path are required. Attachment File Name is optional, and when it is
    ''' omitted DoExecute uses the source file's own name.
    ''' </summary>
    Private Sub AddProperties()
        log.StartMethod("AddProperties")
        _designer.AddInput("ID")
        _designer.AddInput("Source File Path").WithFileBrowser()
        _designer.AddInput("Attachment File Name").NotRequired
        log.EndMethod()
    End Sub

    ''' <summary>
    ''' _designer and _objCommon are set before the inputs and outputs are declared. ObjectCommon
    ''' gets no request or response at design time.
    ''' </summary>
    Public Sub Design(ByVal designer As IPellelixDesigner) Implements IPellelixObject.Design
        log.StartMethod("Design")

        _designer = designer

        'Instaniate an instance of the common SharePoint object code.
        _objCommon = New ObjectCommon(_Config.SiteUrl, _Config.List, _Config.Username, _Config.Password, _Config.Domain)

        AddProperties()
        AddOutputs()
        log.EndMethod()
    End Sub

    ''' <summary>
    ''' The attachment takes the 'Attachment File Name' input when that input exists, and otherwise
    ''' the source file's name. A source of C:\in\report.pdf with no name input uploads as
    ''' 'report.pdf'.
    ''' </summary>
    Public Sub DoExecute()
        log.StartMethod("DoExecute")
        'Get The Attachment Filename
        Dim strAttachmentFileName As String = String.Empty
        If _propertyNames.Contains("Attachment File Name") Then
            strAttachmentFileName = _properties("Attachment File Name")
        Else
            strAttachmentFileName = _sourceFile.Name
        End If

        ' The URL joins SiteUrl, the list name, "/" and AddAttachment's result with no other
        ' separator, so SiteUrl must end with "/". Site "S/", list "Docs" and result "a.txt"
        ' give "S/Docs/a.txt". An empty result leaves _attachment empty.
        Dim result As String = _objCommon.SharePointDomain.AddAttachment(_Config.List, _properties("ID"), strAttachmentFileName, _sourceFile.FullName)
        If result <> String.Empty Then _attachment = _objCommon.SharePointDomain.SiteUrl & _Config.List & "/" & result
        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Validation must come before DoExecute and PublishOutput because validation is what assigns
    ''' _sourceFile. Any exception thrown there stops the upload.
    ''' </summary>
    Public Sub Execute(ByVal request As IPellelixRequest, ByVal response As IPellelixResponse) Implements IPellelixObject.Execute
        log.QIKResponse = response
        log.StartMethod("Execute")
        _request = request
        _response = response

        'Instaniate an instance of the common SharePoint object code.
        _objCommon = New ObjectCommon(_Config.SiteUrl, _Config.List, _Config.Username, _Config.Password, _Config.Domain, _request, _response)

        GetPropertyData()
        ValidateProperties()
        PublishPropertiesAsOutput()
        DoExecute()
        PublishOutput()
        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Copies each request input, read as a string, into both collections and keeps request order
    ''' in _propertyNames.
    ''' </summary>
    Private Sub GetPropertyData()
        log.StartMethod("GetPropertyData")
        Dim name As String
        Dim value As String
        For Each name In _request.Inputs.Names
            log.WriteLog("Capturing property data for property: " & name)
            value = _request.Inputs(name).AsString
            _properties.Add(name, value)
            _propertyNames.Add(name)
            log.WriteLog("Property data = " & value)
        Next
        log.EndMethod()
    End Sub

    ''' <summary>
    ''' On success it publishes 1 as 'Attachments Added', then splits _attachment with
    ''' ObjectCommon's URL helpers and describes the source file from _sourceFile.
    ''' </summary>
    Private Sub PublishOutput()
        log.StartMethod("PublishOutput")

        If _attachment <> String.Empty Then
            '	Attachments Added
            _response.Publish("Attachments Added", 1)

            log.WriteLog("Publishing Output for Attachment: " & _attachment)
            'Attachment File Name
            Dim urlPart As String = _objCommon.GetFilenameFromUrl(_attachment)
            log.WriteLog("     Attachment File Name: " & urlPart)
            _response.Publish("Attachment File Name", urlPart)

            'Attachment Folder Url
            urlPart = _objCommon.GetFolderUrlFromUrl(_attachment)
            log.WriteLog("     Attachment Folder Url: " & urlPart)
            _response.Publish("Attachment Folder Url", urlPart)

            'Attachment Relative Folder
            Dim relativeFolder As String = _objCommon.GetRelativeFolderFromUrl(urlPart)
            log.WriteLog("     Attachment Relative Folder: " & relativeFolder)
            _response.Publish("Attachment Relative Folder", relativeFolder)

            'Attachment Relative File Path
            urlPart = _objCommon.GetRelativeFilePathFromUrl(_attachment)
            log.WriteLog("     Attachment Relative File Path: " & urlPart)
            _response.Publish("Attachment Relative File Path", urlPart)

            'Attachment Url
            log.WriteLog("     Attachment Url: " & _attachment)
            _response.Publish("Attachment Url", _attachment)

            ' Source File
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
        Else
            '	Item Not Updated or Not Found
            _response.Publish("Attachments Added", 0)

        End If
        log.EndMethod()
    End Sub

    Private Sub PublishPropertiesAsOutput()
        log.StartMethod("PublishPropertiesAsOutput")
        Dim x As Integer
        For x = 0 To _propertyNames.Count - 1
            Dim strPropertyName As String = _propertyNames(x).ToString.ToLower
            'Ignore the following input values
            Select Case strPropertyName
                Case "attachment file name"
                    Continue For
                Case "source file path"
                    Continue For
                Case Else
                    log.WriteLog(_propertyNames(x) & " = " & _properties(_propertyNames(x)))
                    _response.Publish(_propertyNames(x), _properties(_propertyNames(x)))
            End Select
        Next
        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Checked only when the input is present. An absent name is allowed and replaced by the source
    ''' file name, but an empty one is rejected.
    ''' </summary>
    Private Sub ValidateAttachmentFilename()
        log.StartMethod("ValidateAttachmentFilename")
        If _propertyNames.Contains("Attachment File Name") Then
            'Attachment File Name cannot be blank
            If _properties("Attachment File Name") = String.Empty Then
                'Throw an exception
                log.WriteLog("Invalid input for property ""Attachment File Name"".  Input cannot be blank.", Common.IPLogging.LogLevelEnum.Error)
                Throw New Exception("Invalid input for property ""Attachment File Name"".  Input cannot be blank.")
            End If
        End If
        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Rejects an empty ID first, then any text IsNumeric refuses. For example, '12' passes and
    ''' 'abc' throws with the value in the message.
    ''' </summary>
    Private Sub ValidateIDProperty()
        log.StartMethod("ValidateIDProperty")
        'ID field cannot be blank
        If _properties("ID") = String.Empty Then
            'Throw an exception
            log.WriteLog("Invalid input for property ""ID"".  Input cannot be blank.", Common.IPLogging.LogLevelEnum.Error)
            Throw New Exception("Invalid input for property ""ID"".  Input cannot be blank.")
        End If

        'ID field must be a number
        If Not IsNumeric(_properties("ID")) Then
            'Throw an exception
            log.WriteLog("Invalid input for property ""ID"".  Input must be numeric (value = " & _properties("ID") & ")", Common.IPLogging.LogLevelEnum.Error)
            Throw New Exception("Invalid input for property ""ID"".  Input must be numeric (value = " & _properties("ID") & ")")
        End If
        log.EndMethod()
    End Sub

    ''' <summary>
    ''' The source path check sets _sourceFile, and everything after validation reads it. The checks
    ''' stop at the first exception.
    ''' </summary>
    Private Sub ValidateProperties()
        log.StartMethod("ValidateProperties")
        'Ensure the "ID" property is valid
        ValidateIDProperty()

        'Ensure the "SourceFilePath" property is valid
        ValidateSourceFilePath()

        'Ensure the "Attachment File Name" property is valid
        ValidateAttachmentFilename()
        log.EndMethod()
    End Sub

    ''' <summary>
    ''' The FileInfo is built only after the empty check, because FileInfo's constructor throws
    ''' ArgumentException on an empty path.
    ''' </summary>
    Private Sub ValidateSourceFilePath()
        log.StartMethod("ValidateSourceFilePath")
        'SourceFile cannot be blank
        If _properties("Source File Path") = String.Empty Then
            'Throw an exception
            log.WriteLog("Invalid input for property ""Source File Path"".  Input cannot be blank.", Common.IPLogging.LogLevelEnum.Error)
            Throw New Exception("Invalid input for property ""Source File Path"".  Input cannot be blank.")
        End If

        'SourceFile must exist
        _sourceFile = New FileInfo(_properties("Source File Path"))
        ' Exists is false both for a missing file and for a path naming a directory, so either
        ' case is rejected here.
        If Not _sourceFile.Exists Then
            'Throw an exception
            log.WriteLog("Invalid input for property ""Source File Path"".  Path does not exist.", Common.IPLogging.LogLevelEnum.Error)
            Throw New Exception("Invalid input for property ""Source File Path"".  Path does not exist.")
        End If
        log.EndMethod()
    End Sub

End Class
