' Deletes one document from the configured SharePoint list, picked either by list item ID or by
' document URL. Design declares the two inputs and the outputs. Execute builds an ObjectCommon
' from Config plus the request and response. It then captures the inputs into _properties,
' validates them, echoes them as outputs, runs DoExecute and publishes a deleted count of 0 or 1.
' DoExecute turns an ID into a URL through a one-row list query before calling DeleteFile, and
' PublishOutput reports the Boolean stored in _deleteResult. A failed validation throws before any
' output is published or any file is touched.
Imports Pellelix.QuickIntegrationKit
Imports System.Xml
Imports Pellelix.IP.Common
Imports Microsoft

<PellelixObject("Delete Document", ShowFilters:=False, Description:="Delete document from a SharePoint list.")> _
Public Class DeleteDocument
    Implements IPellelixObject

    'define log object
    Private log As New IPLogging("DeleteDocument", "IP_SharePoint")

    ''' <summary>
    ''' Both Design and Execute read SiteUrl, List, Username, Password and Domain from these
    ''' settings, so they must be assigned before either method runs.
    ''' </summary>
    Private _Config As SharePointConfiguration

    Private _items As XmlNodeList = Nothing

    Private _designer As IPellelixDesigner = Nothing
    Private _request As IPellelixRequest = Nothing
    Private _response As IPellelixResponse = Nothing
    Private _objCommon As ObjectCommon
    ''' <summary>
    ''' _propertyNames keeps the inputs in the order the request listed them, so
    ''' PublishPropertiesAsOutput echoes them in that order; _properties maps each name to its
    ''' string value.
    ''' </summary>
    Private _propertyNames As New ArrayList
    Private _properties As New Dictionary(Of String, String)
    ''' <summary>
    ''' Stays False unless DoExecute reaches DeleteFile, so a skipped lookup publishes a count of 0.
    ''' </summary>
    Private _deleteResult As Boolean = False
    Private _deleteUrl As String = String.Empty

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
        _designer.AddOutput("Document Url").AsString.WithDescription("Url of document deleted.")
        _designer.AddOutput("SharePoint Site URL").AsString.WithDescription("SharePoint site url referenced.")
        _designer.AddOutput("Username").AsString.WithDescription("Username used to login to SharePoint.")
        _designer.AddOutput("Domain").AsString.WithDescription("Domain of username used to login to SharePoint.")
        _designer.AddOutput("List Name").AsString.WithDescription("Name of SharePoint List.")
        _designer.AddOutput("Documents Deleted").AsNumber.WithDescription("Number of documents deleted.")
        _designer.AddOutput("Delete Based On").AsString.WithDescription("Application of criteria for document deletion.")
        _designer.AddOutput("Deletion Criteria").AsString.WithDescription("Criteria for deletion.")

        log.EndMethod()
    End Sub

    Private Sub AddProperties()
        log.StartMethod("AddProperties")

        ' The list offers exactly the two values ValidateDeleteBasedOn accepts, and that check
        ' ignores case.
        _designer.AddInput("Delete Based On").WithListBrowser("ID", "Document Url")
        _designer.AddInput("Deletion Criteria")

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
    ''' Execute must fill _properties and _objCommon before this runs. The mode match ignores case,
    ''' so 'ID' and 'id' both take the query path. The only other value that passes validation is
    ''' 'document url', and in that mode the criteria already is the URL.
    ''' </summary>
    Public Sub DoExecute()
        log.StartMethod("DoExecute")
        Dim query As String
        If _properties("Delete Based On").ToLower = "id" Then
            ' The criteria goes into the Value element of an equality test on the ID field, so
            ' criteria 42 selects the item whose ID is 42.
            query = "<Where><Eq><FieldRef Name='ID' /><Value Type='Counter'>" & _
                                _properties("Deletion Criteria") & _
                                "</Value></Eq></Where>"
            ' The row limit is 1, and only the EncodedAbsUrl attribute of the first returned
            ' record is used as the file to delete. No record leaves nothing to delete.
            Dim record As XmlNode = _objCommon.SharePointDomain.GetListRecords(_objCommon.List, _
                                                                    String.Empty, _
                                                                    query, _
                                                                    1)(0)
            If record IsNot Nothing Then _deleteUrl = record.Attributes("ows_EncodedAbsUrl").Value
        Else
            _deleteUrl = _properties("Deletion Criteria")
        End If
        ' An empty URL skips the call, leaving _deleteResult False.
        If _deleteUrl <> String.Empty Then _deleteResult = _objCommon.SharePointDomain.DeleteFile(_deleteUrl)
        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Inputs must be captured before validation reads them, and validation must pass before
    ''' anything is published or deleted, so a bad input ends the run with an exception and no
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
        ' Each run deletes at most one file, so the count is 1 when DeleteFile returned True and 0
        ' otherwise.
        If _deleteResult Then
            log.WriteLog("Documents Deleted: 1")
            _response.Publish("Documents Deleted", 1)
        Else
            log.WriteLog("Documents Deleted: 0")
            _response.Publish("Documents Deleted", 0)
        End If
        log.EndMethod()
    End Sub

    Private Sub PublishPropertiesAsOutput()
        log.StartMethod("PublishPropertiesAsOutput")

        ' Each input is published under its own name, which is how the 'Delete Based On' and
        ' 'Deletion Criteria' outputs get their values.
        For i As Integer = 0 To _propertyNames.Count - 1
            log.WriteLog(_propertyNames(i) & " = " & _properties(_propertyNames.Item(i)))
            _response.Publish(_propertyNames(i), _properties(_propertyNames.Item(i)))
        Next

        log.EndMethod()
    End Sub

    Private Sub ValidateDeletionCriteria()
        log.StartMethod("ValidateDeletionCriteria")

        ' This runs after ValidateDeleteBasedOn, so the Else branch is the 'document url' mode. In
        ' ID mode a blank value fails IsNumeric and gets the numeric message. For example, '17'
        ' passes and 'abc' throws.
        If _properties("Delete Based On").ToLower = "id" Then
            If Not IsNumeric(_properties("Deletion Criteria")) Then
                log.WriteLog("Invalid input for property ""Deletion Criteria"".  Input must be numeric (value = " & _properties("Deletion Criteria") & ")", IPLogging.LogLevelEnum.Error)
                Throw New System.Exception("Invalid input for property ""Deletion Criteria"".  Input must be numeric (value = " & _properties("Deletion Criteria") & ")")
            End If
        Else
            If _properties("Deletion Criteria") = String.Empty Then
                log.WriteLog("Invalid input for property ""Deletion Criteria"".  Input cannot be blank.", IPLogging.LogLevelEnum.Error)
                Throw New System.Exception("Invalid input for property ""Deletion Criteria"".  Input cannot be blank.")
            End If
        End If

        log.EndMethod()
    End Sub
    Private Sub ValidateDeleteBasedOn()
        log.StartMethod("ValidateDeleteBasedOn")

        ' The empty Case branches mark the accepted values; any other value, compared in lower
        ' case, throws with the original text in the message.
        Select Case _properties("Delete Based On").ToLower
            Case "id"
            Case "document url"
            Case Else
                log.WriteLog("Invalid input for property ""Delete Based On"".  Options are 'ID' and 'Document Url'  (value = " & _properties("Delete Based On") & ")", IPLogging.LogLevelEnum.Error)
                Throw New System.Exception("Invalid input for property ""Delete Based On"".  Options are 'ID' and 'Document Url' (value = " & _properties("Delete Based On") & ")")
        End Select

        log.EndMethod()
    End Sub
    ''' <summary>
    ''' The mode is checked first because the criteria rule depends on it.
    ''' </summary>
    Private Sub ValidateProperties()
        log.StartMethod("ValidateProperties")

        ValidateDeleteBasedOn()
        ValidateDeletionCriteria()

        log.EndMethod()
    End Sub
End Class
