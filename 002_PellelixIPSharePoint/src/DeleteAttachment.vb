' Defines a designer-and-runtime action that removes one attachment from an item in the configured
' SharePoint list. Design declares two inputs, ID and Attachment Url, plus fixed outputs. Execute
' captures the inputs and checks that ID is non-blank and numeric and that Attachment Url is
' non-blank. It then echoes every input as an output, calls DeleteAttachment, and publishes an
' Attachments Deleted count of 1 or 0 from the boolean that call returned. Config must be set
' before either entry point.
Imports System.Xml
Imports Pellelix.QuickIntegrationKit
Imports Pellelix.IP.Common


'''<summary> 
'''Issue Package object.  
'''</summary> 
<PellelixObject("Delete Attachment", Description:="Delete attachment from a SharePoint list item.", ShowFilters:=False)> _
Public Class DeleteAttachment
    Implements IPellelixObject

    Private log As New IPLogging("DeleteAttachment", "IP_SharePoint")

    Private _Config As SharePointConfiguration

    Private _items As XmlNodeList = Nothing

    Private _designer As IPellelixDesigner = Nothing
    Private _request As IPellelixRequest = Nothing
    Private _response As IPellelixResponse = Nothing


    Private _objCommon As ObjectCommon

    Private _propertyNames As New ArrayList
    Private _properties As New Dictionary(Of String, String)

    ''' <summary>
    ''' Outcome of DoExecute; it starts False, so PublishOutput reports 0 unless the delete call
    ''' returned True.
    ''' </summary>
    Private _deleteResult As Boolean = False

#Region "Public Properties"


    ''' <summary>
    ''' Connection settings read by both Design and Execute to build ObjectCommon, so this must be
    ''' set before either runs.
    ''' </summary>
    <PellelixConfiguration()> _
    Public Property Config() As SharePointConfiguration
        Get
            Return _Config
        End Get
        Set(ByVal value As SharePointConfiguration)
            _Config = value
        End Set
    End Property
#End Region

#Region "Private Subroutines"

    ''' <summary>
    ''' Adds output into Designer.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AddOutputs()
        log.StartMethod("AddOutputs")

        _designer.AddOutput("ID").AsNumber().WithDescription("ID of list item.")
        _designer.AddOutput("Attachment Url").AsString().WithDescription("Url of attachment deleted.")
        _designer.AddOutput("SharePoint Site URL").AsString().WithDescription("SharePoint site url referenced.")
        _designer.AddOutput("Username").AsString().WithDescription("Username used to login to SharePoint.")
        _designer.AddOutput("Domain").AsString().WithDescription("Domain of username used to login to SharePoint.")
        _designer.AddOutput("List Name").AsString().WithDescription("Name of SharePoint List.")
        _designer.AddOutput("Attachments Deleted").AsNumber().WithDescription("Number of attachments deleted.")

        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Load properties.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AddProperties()
        log.StartMethod("AddProperties")

        ' Both inputs are declared without NotRequired, and ValidateProperties rejects either one
        ' when it is blank.
        _designer.AddInput("ID")
        _designer.AddInput("Attachment Url")

        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Designer
    ''' </summary>
    ''' <param name="designer">IPellelixDesigner object</param>
    ''' <remarks></remarks>
    Public Sub Design(ByVal designer As IPellelixDesigner) Implements IPellelixObject.Design
        log.StartMethod("Design")

        _designer = designer
        ' Built without request or response, unlike in Execute.
        _objCommon = New ObjectCommon(_Config.SiteUrl, _Config.List, _Config.Username, _Config.Password, _Config.Domain)

        Me.AddProperties()
        Me.AddOutputs()

        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Execute
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub DoExecute()
        log.StartMethod("DoExecute")

        ' Reads ID and Attachment Url by name; validation has already confirmed both keys exist
        ' with non-blank values, so these lookups succeed.
        _deleteResult = _objCommon.SharePointDomain.DeleteAttachment(_Config.List, _properties("ID"), _properties("Attachment Url"))

        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Execute IpPackage object
    ''' </summary>
    ''' <param name="request">IPellelixRequest object</param>
    ''' <param name="response">IPellelixResonse object</param>
    ''' <remarks></remarks>
    Public Sub Execute(ByVal request As IPellelixRequest, ByVal response As IPellelixResponse) Implements IPellelixObject.Execute
        log.QIKResponse = response

        log.StartMethod("Execute")

        _request = request
        _response = response

        _objCommon = New ObjectCommon(_Config.SiteUrl, _Config.List, _Config.Username, _Config.Password, _Config.Domain, _request, _response)

        'get info from runtime
        Me.GetPropertyData()
        ' Validation precedes the echo and the delete, so a bad ID or a blank URL throws before
        ' anything is published or deleted.
        Me.ValidateProperties()

        Me.PublishPropertiesAsOutput()

        'execute logic
        Me.DoExecute()

        Me.PublishOutput()


        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Get input from runtime.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub GetPropertyData()
        log.StartMethod("GetPropertyData")

        For Each key As String In _request.Inputs.Names
            log.WriteLog("Capturing property data for property: " & key)

            Dim inputBuffer As String = _request.Inputs.Item(key).AsString()

            ' Dictionary.Add raises ArgumentException on a repeated name, and the collections are
            ' never cleared between calls.
            _properties.Add(key, inputBuffer)
            _propertyNames.Add(key)

            log.WriteLog("Property data = " & inputBuffer)
        Next

        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Publish output.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub PublishOutput()
        log.StartMethod("PublishOutput")

        ' Translates the delete result into a count: True publishes 1 and False publishes 0, since
        ' one attachment is targeted per run.
        If _deleteResult = True Then
            log.WriteLog("Attachments Deleted: 1")
            _response.Publish("Attachments Deleted", 1)

        Else
            log.WriteLog("Attachments Deleted: 0")
            _response.Publish("Attachments Deleted", 0)

        End If

        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Publish input as output.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub PublishPropertiesAsOutput()
        log.StartMethod("PublishPropertiesAsOutput")

        ' Every captured input is echoed without filtering, so the ID and Attachment Url outputs
        ' receive the request values.
        For i As Integer = 0 To _propertyNames.Count - 1
            log.WriteLog(_propertyNames(i) & " = " & _properties(_propertyNames(i)))
            _response.Publish(_propertyNames(i), _properties(_propertyNames(i)))
        Next

        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Validate inputs
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ValidateProperties()
        log.StartMethod("ValidateProperties")

        ' ID is checked before Attachment Url, so when both are blank the error names ID.
        Me.ValidateIDProperty()
        Me.ValidateAttachmentUrl()

        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Ensures Attachment Url property has a value.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ValidateAttachmentUrl()
        log.StartMethod("ValidateAttachmentUrl")

        ' Only an exact empty string is rejected; whitespace-only text passes on to
        ' DeleteAttachment.
        If _properties("Attachment Url") = String.Empty Then
            log.WriteLog("Invalid input for property ""Attachment Url"".  Input cannot be blank.", IPLogging.LogLevelEnum.Error)
            Throw New Exception("Invalid input for property ""Attachment Url"".  Input cannot be blank.")
        End If

        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Insure ID property is populated and a numeric value.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ValidateIDProperty()
        log.StartMethod("ValidateIDProperty")

        ' Indexing requires an ID input in the request; without one, the dictionary raises
        ' KeyNotFoundException before this blank check can report.
        If _properties("ID") = String.Empty Then
            log.WriteLog("Invalid input for property ""ID"".  Input cannot be blank.", IPLogging.LogLevelEnum.Error)
            Throw New Exception("Invalid input for property ""ID"".  Input cannot be blank.")
        End If

        ' IsNumeric accepts more than whole numbers: "42" passes, "abc" fails, and "4.5" also
        ' passes, reaching DeleteAttachment as text.
        If Not IsNumeric(_properties("ID")) Then
            log.WriteLog("Invalid input for property ""ID"".  Input must be numeric (value = " & _properties("ID") & ")", IPLogging.LogLevelEnum.Error)
            Throw New Exception("Invalid input for property ""ID"".  Input must be numeric (value = " & _properties("ID") & ")")
        End If

        log.EndMethod()
    End Sub

#End Region

End Class
