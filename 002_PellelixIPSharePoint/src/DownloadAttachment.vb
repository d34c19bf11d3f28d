' Downloads one SharePoint list item attachment to a local file path, with a choice of what to do
' when that file already exists. Execute builds an ObjectCommon from Config plus the request and
' response, captures the inputs into _properties, validates them and echoes most of them as
' outputs. DoExecute then decides whether to download, and PublishOutput reports the result.
' DoExecute sets _performDownload and _destFile, and PublishOutput reads them to choose between a
' full description of the downloaded file and a short report of a skipped one. A failed validation
' throws before any output is published or any file is written.
Imports Pellelix.QuickIntegrationKit
Imports Pellelix.IP.Common
Imports System.IO
Imports Microsoft

<PellelixObject("Download Attachment", ShowFilters:=False, Description:="Download attachment from a SharePoint list item.")> _
Public Class DownloadAttachment
    Implements IPellelixObject

    'define log object
    Private log As New IPLogging("DownloadAttachment", "IP_SharePoint")

    ''' <summary>
    ''' Both Design and Execute read SiteUrl, List, Username, Password and Domain from these
    ''' settings, so they must be assigned before either method runs.
    ''' </summary>
    Private _Config As SharePointConfiguration

    ''' <summary>
    ''' PublishOutput fills this from the 'Attachment Url' input, and only when a destination file
    ''' is known.
    ''' </summary>
    Private _attachment As String = String.Empty

    Private _designer As IPellelixDesigner = Nothing
    Private _request As IPellelixRequest = Nothing
    Private _response As IPellelixResponse = Nothing
    Private _objCommon As ObjectCommon
    Private _propertyNames As New ArrayList
    Private _properties As New Dictionary(Of String, String)

    ''' <summary>
    ''' _destFile is the file the run ends with: the downloaded file, or the existing one when the
    ''' download is skipped. _performDownload stays False until DoExecute picks a branch that
    ''' downloads, so 'Skip' leaves it False.
    ''' </summary>
    Private _destFile As System.IO.FileInfo = Nothing
    Private _performDownload As Boolean = False

    <PellelixConfiguration()> _
    Public Property Config() As SharePointConfiguration
        Get
            Return _Config
        End Get
        Set(ByVal value As SharePointConfiguration)
            _Config = value
        End Set
    End Property


    Private Sub AddOutputs()
        log.StartMethod("AddOutputs")

        _designer.AddOutput("ID").AsNumber.WithDescription("ID of list item.")
        _designer.AddOutput("SharePoint Site URL").AsString.WithDescription("SharePoint site url referenced.")
        _designer.AddOutput("Username").AsString.WithDescription("Username used to login to SharePoint.")
        _designer.AddOutput("Domain").AsString.WithDescription("Domain of username used to login to SharePoint.")
        _designer.AddOutput("List Name").AsString.WithDescription("Name of SharePoint List.")
        _designer.AddOutput("Action If Exists").AsString.WithDescription("Action taken if destination file exists.")
        _designer.AddOutput("Attachment File Name").AsString.WithDescription("File name of the attachment.")
        _designer.AddOutput("Attachment Folder Url").AsString.WithDescription("Folder Url of the attachment.")
        _designer.AddOutput("Attachment Relative Folder").AsString.WithDescription("Relative folder of the attachment.")
        _designer.AddOutput("Attachment Relative File Path").AsString.WithDescription("Relative file path of the attachment.")
        _designer.AddOutput("Attachment Url").AsString.WithDescription("Url of the attachment.")
        _designer.AddOutput("Attachments Downloaded").AsNumber.WithDescription("Number of attachments downloaded from the selected item.")
        _designer.AddOutput("Destination File Name").AsString.WithDescription("File name of attachment destination.")
        _designer.AddOutput("Destination File Path").AsString.WithDescription("File path of attachment destination.")
        _designer.AddOutput("Destination Folder").AsString.WithDescription("Folder of attachment destination.")
        _designer.AddOutput("Destination File Extension").AsString.WithDescription("Extension of attachment destination.")
        _designer.AddOutput("Destination File Size").AsNumber.WithDescription("Destination file size in bytes.")

        log.EndMethod()
    End Sub

    Private Sub AddProperties()
        log.StartMethod("AddProperties")

        _designer.AddInput("ID")
        _designer.AddInput("Attachment Url")
        _designer.AddInput("Destination File Path").WithFileBrowser
        ' ValidateActionIfExists accepts only these three values; with the default, an existing
        ' destination file is replaced.
        _designer.AddInput("Action If Exists").WithListBrowser({"Create Unique", _
                                                         "Overwrite", _
                                                         "Skip"}).WithDefaultValue("Overwrite")

        log.EndMethod()
    End Sub

    Public Sub Design(ByVal designer As IPellelixDesigner) Implements IPellelixObject.Design
        log.StartMethod("Design")
        _designer = designer

        _objCommon = New ObjectCommon(_Config.SiteUrl, _
                                      _Config.List, _
                                      _Config.Username, _
                                      _Config.Password, _
                                      _Config.Domain)

        AddProperties()
        AddOutputs()

        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Execute must fill _properties and _objCommon before this runs. Validation has already run,
    ''' so the Select Case always reaches one of its three branches. With 'Create Unique' the
    ''' destination path in _properties is replaced by the path GetUniqueFilePath returns, so the
    ''' download writes to that new path.
    ''' </summary>
    Public Sub DoExecute()
        log.StartMethod("DoExecute")

        Dim destFi As New FileInfo(_properties("Destination File Path"))

        ' A missing destination always downloads; the action only matters when the file is already
        ' there.
        If destFi.Exists Then
            log.WriteLog("Destination file exists, determining action to take")
            Select Case _properties("Action If Exists").ToLower
                Case Is = "create unique"
                    log.WriteLog("Creating unique file path")
                    _properties("Destination File Path") = _objCommon.GetUniqueFilePath(destFi.FullName)
                    _performDownload = True
                Case Is = "overwrite"
                    log.WriteLog("Overwriting existing file path")
                    _performDownload = True
                Case Is = "skip"
                    log.WriteLog("Skipping download operation")
            End Select
        Else
            _performDownload = True
        End If

        ' On a skipped download _destFile is the existing local file, and PublishOutput reports it
        ' as the destination.
        If _performDownload Then
            _destFile = _objCommon.SharePointDomain.DownloadFile(_properties("Attachment Url"), _
                                                           _properties("Destination File Path"))
        Else
            _destFile = destFi
        End If

        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Inputs must be captured before validation reads them, and validation must pass before
    ''' anything is published or downloaded, so a bad input ends the run with an exception and no
    ''' outputs.
    ''' </summary>
    Public Sub Execute(ByVal request As IPellelixRequest, ByVal response As IPellelixResponse) Implements IPellelixObject.Execute
        log.QIKResponse = response
        log.StartMethod("Execute")
        _request = request
        _response = response
        _objCommon = New ObjectCommon(_Config.SiteUrl, _
                                      _Config.List, _
                                      _Config.Username, _
                                      _Config.Password, _
                                      _Config.Domain, _
                                      _request, _
                                      _response)

        GetPropertyData()
        ValidateProperties()
        PublishPropertiesAsOutput()

        DoExecute()

        PublishOutput()

        log.EndMethod()
    End Sub

    Private Sub GetPropertyData()
        log.StartMethod("GetPropertyData")
        Dim propertyName As String
        Dim propertyValue As String

        ' Dictionary.Add throws ArgumentException on a name already present, so the dictionary
        ' must start empty for each run on this instance.
        For Each propertyName In _request.Inputs.Names
            log.WriteLog("Capturing property data for property: " & propertyName)
            propertyValue = _request.Inputs.Item(propertyName).AsString
            _properties.Add(propertyName, propertyValue)
            _propertyNames.Add(propertyName)
            log.WriteLog("Property data = " & propertyValue)
        Next

        log.EndMethod()
    End Sub

    Private Sub PublishOutput()
        log.StartMethod("PublishOutput")
        ' When _destFile is Nothing nothing is published here, including the Attachment Url and
        ' Destination File Path outputs that PublishPropertiesAsOutput leaves out.
        If Not IsNothing(_destFile) Then
            _attachment = _properties("Attachment Url")
            If _performDownload Then
                log.WriteLog("Attachments Downloaded: 1")
                _response.Publish("Attachments Downloaded", 1)

                log.WriteLog("Publishing Output for Attachment: " & _attachment)

                Dim fileName As String = _objCommon.GetFilenameFromUrl(_attachment)
                log.WriteLog("     Attachment File Name: " & fileName)
                _response.Publish("Attachment File Name", fileName)

                Dim folderUrl As String = _objCommon.GetFolderUrlFromUrl(_attachment)
                log.WriteLog("     Attachment Folder Url: " & folderUrl)
                _response.Publish("Attachment Folder Url", folderUrl)

                ' The relative folder is derived from the folder URL computed just above, while
                ' the relative file path comes from the attachment URL itself.
                Dim relFolder As String = _objCommon.GetRelativeFolderFromUrl(folderUrl)
                log.WriteLog("     Attachment Relative Folder: " & relFolder)
                _response.Publish("Attachment Relative Folder", relFolder)

                Dim relFilePath As String = _objCommon.GetRelativeFilePathFromUrl(_attachment)
                log.WriteLog("     Attachment Relative File Path: " & relFilePath)
                _response.Publish("Attachment Relative File Path", relFilePath)

                log.WriteLog("     Attachment Url: " & _attachment)
                _response.Publish("Attachment Url", _attachment)

                ' These values come from the FileInfo that DownloadFile returned. With 'Create
                ' Unique' they therefore show the unique path rather than the input path, and
                ' Length is the size in bytes.
                log.WriteLog("     Destination File Name: " & _destFile.Name)
                _response.Publish("Destination File Name", _destFile.Name)

                log.WriteLog("     Destination File Path: " & _destFile.FullName)
                _response.Publish("Destination File Path", _destFile.FullName)

                log.WriteLog("     Destination Folder: " & _destFile.DirectoryName)
                _response.Publish("Destination Folder", _destFile.DirectoryName)

                log.WriteLog("     Destination File Extension: " & _destFile.Extension)
                _response.Publish("Destination File Extension", _destFile.Extension)

                log.WriteLog("     Destination File Size: " & _destFile.Length)
                _response.Publish("Destination File Size", _destFile.Length)
            Else
                ' In the skip case the run reports a count of 0 and the existing file's path, with
                ' none of the per-file details.
                log.WriteLog("Attachments Downloaded: 0")
                _response.Publish("Attachments Downloaded", 0)

                log.WriteLog("Attachment Url: " & _attachment)
                _response.Publish("Attachment Url", _attachment)

                log.WriteLog("Destination File Path: " & _destFile.FullName)
                _response.Publish("Destination File Path", _destFile.FullName)
            End If
        End If

        log.EndMethod()
    End Sub
    Private Sub PublishPropertiesAsOutput()
        log.StartMethod("PublishPropertiesAsOutput")

        For i As Integer = 0 To _propertyNames.Count - 1
            ' These two inputs are left out because PublishOutput publishes them itself. The
            ' destination path it publishes comes from _destFile, which can differ from the input
            ' after 'Create Unique'.
            Select Case _propertyNames(i).ToString.ToLower
                Case "attachment url"
                    'already published
                Case "destination file path"
                    'already published
                Case Else
                    log.WriteLog(_propertyNames(i) & " = " & _properties(_propertyNames.Item(i)))
                    _response.Publish(_propertyNames(i), _properties(_propertyNames.Item(i)))
            End Select
        Next

        log.EndMethod()
    End Sub

    Private Sub ValidateActionIfExists()
        log.StartMethod("ValidateActionIfExists")

        ' The values are compared in lower case, so 'SKIP' and 'Skip' both pass, and they match
        ' the branches of the Select Case in DoExecute.
        Select Case _properties("Action If Exists").ToLower
            Case "overwrite"
            Case "skip"
            Case "create unique"
            Case Else
                log.WriteLog("Invalid input for property ""Action If Exists"".  Options are 'Create Unique', 'Overwrite' and 'Skip'  (value = " & _properties("Action If Exists") & ")", IPLogging.LogLevelEnum.Error)
                Throw New System.Exception("Invalid input for property ""Action If Exists"".  Options are 'Create Unique', 'Overwrite' and 'Skip' (value = " & _properties("Action If Exists") & ")")
        End Select

        log.EndMethod()
    End Sub

    Private Sub ValidateAttachmentUrl()
        log.StartMethod("ValidateAttachmentUrl")

        If _properties("Attachment Url") = String.Empty Then
            log.WriteLog("Invalid input for property ""Attachment Url"".  Input cannot be blank.", IPLogging.LogLevelEnum.Error)
            Throw New System.Exception("Invalid input for property ""Attachment Url"".  Input cannot be blank.")
        End If

        log.EndMethod()
    End Sub

    Private Sub ValidateDestinationFilePath()
        log.StartMethod("ValidateDestinationFilePath")

        ' DoExecute builds a FileInfo from this path, and the FileInfo constructor throws
        ' ArgumentException on an empty string, so this check gives a clearer error first.
        If _properties("Destination File Path") = String.Empty Then
            log.WriteLog("Invalid input for property ""Destination File Path"".  Input cannot be blank.", IPLogging.LogLevelEnum.Error)
            Throw New System.Exception("Invalid input for property ""Destination File Path"".  Input cannot be blank.")
        End If

        log.EndMethod()
    End Sub
    ''' <summary>
    ''' The blank check comes first so that an empty ID gets its own message. For example, '15'
    ''' passes and 'x15' fails IsNumeric.
    ''' </summary>
    Private Sub ValidateIDProperty()
        log.StartMethod("ValidateIDProperty")

        If _properties("ID") = String.Empty Then
            log.WriteLog("Invalid input for property ""ID"".  Input cannot be blank.", IPLogging.LogLevelEnum.Error)
            Throw New System.Exception("Invalid input for property ""ID"".  Input cannot be blank.")
        End If

        If Not IsNumeric(_properties("ID")) Then
            log.WriteLog("Invalid input for property ""ID"".  Input must be numeric (value = " & _properties("ID") & ")", IPLogging.LogLevelEnum.Error)
            Throw New System.Exception("Invalid input for property ""ID"".  Input must be numeric (value = " & _properties("ID") & ")")
        End If

        log.EndMethod()
    End Sub
    ''' <summary>
    ''' The first failing check throws, so later inputs are not examined and nothing has been
    ''' published yet.
    ''' </summary>
    Private Sub ValidateProperties()
        log.StartMethod("ValidateProperties")

        ValidateIDProperty()
        ValidateAttachmentUrl()
        ValidateDestinationFilePath()
        ValidateActionIfExists()

        log.EndMethod()
    End Sub
End Class
