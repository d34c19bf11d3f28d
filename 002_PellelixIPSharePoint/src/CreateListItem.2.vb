Imports Microsoft.VisualBasic
Imports System
Imports System.Collections.Generic
Imports System.Xml
Imports Pellelix.QuickIntegrationKit

''' <summary>
''' Activity that adds one item to the configured list. Design builds an input for each writable
''' field and an output for each output field. Execute validates the inputs, creates the item
''' and publishes the row that comes back.
''' </summary>
<PellelixObject("Create List Item", Description:="Create a new item within a defined SharePoint List.", ShowFilters:=False)> _
Public Class CreateListItem
    Implements IPellelixObject

    Private log As New Common.IPLogging("CreateListItem", Common.IPLOGGING_APP_NAME)
    Private _Config As SharePointConfiguration
    Private _items As System.Xml.XmlNodeList = Nothing
    Private _designer As IPellelixDesigner = Nothing
    Private _request As IPellelixRequest = Nothing
    Private _response As IPellelixResponse = Nothing
    Private _objCommon As ObjectCommon
    ''' <summary>
    ''' Input names in the order they arrive, with their text values kept in _properties. Both
    ''' are filled with Add and never cleared, so Execute can run only once per instance; a
    ''' second run throws on the duplicate key.
    ''' </summary>
    Private _propertyNames As New ArrayList
    Private _properties As New Dictionary(Of String, String)

    <PellelixConfigurationAttribute()> _
    Public Property Config() As SharePointConfiguration
        Get
            Config = _Config
        End Get
        Set(ByVal Value As SharePointConfiguration)
            _Config = Value
        End Set
    End Property

    Private Sub AddOutputs()
        log.StartMethod("AddOutputs")

        'Add Fields
        For Each SourceField As XmlNode In _objCommon.OutputListFields
            ' Type is compared in lower case. Every field node must carry Type, Name and
            ' DisplayName attributes, or reading Value throws a NullReferenceException.
            Select Case SourceField.Attributes("Type").Value.ToLower
                Case "counter"
                    _designer.AddOutput(SourceField.Attributes("Name").Value).AsNumber.WithDescription(SourceField.Attributes("DisplayName").Value)
                Case "datetime"
                    _designer.AddOutput(SourceField.Attributes("Name").Value).AsDateTime.WithDescription(SourceField.Attributes("DisplayName").Value)
                Case Else
                    _designer.AddOutput(SourceField.Attributes("Name").Value).AsString.WithDescription(SourceField.Attributes("DisplayName").Value)
            End Select
        Next

        '  SearchResults
        _designer.AddOutput("ID").AsNumber.WithDescription("ID of list item created.")

        _designer.AddOutput("SharePoint Site URL").AsString.WithDescription("SharePoint site url referenced.")
        _designer.AddOutput("Username").AsString.WithDescription("Username used to login to SharePoint.")
        _designer.AddOutput("Domain").AsString.WithDescription("Domain of username used to login to SharePoint.")
        _designer.AddOutput("List Name").AsString.WithDescription("Name of SharePoint List.")

        '  Items Added / Updated
        _designer.AddOutput("Items Created").AsNumber.WithDescription("Number of items created.")

        log.EndMethod()
    End Sub

    Private Sub AddProperties()
        log.StartMethod("AddProperties")

        'Add the "Required" field
        _designer.AddInput("Require New Item").AsBoolean.WithListBrowser("Yes", "No").NotRequired

        'Add the "Validation Field" field
        _designer.AddInput("Validation Field").NotRequired

        'Add the "Validation Value" field
        _designer.AddInput("Validation Value").NotRequired

        Dim listTypes As New ArrayList
        For Each sourceField As XmlNode In _objCommon.CreateableListFields
            'We add all fields that are not defined as readonly
            Dim IsReadOnlyField As Boolean = False
            Dim IsRequiredField As Boolean = False
            For Each att As XmlAttribute In sourceField.Attributes
                ' Attribute name and value are compared in lower case, so "ReadOnly" and
                ' "TRUE" both count. A field with no such attribute is treated as writable and
                ' gets an input.
                If att.Name.ToLower = "readonly" And att.Value.ToLower = "true" Then
                    IsReadOnlyField = True
                End If
            Next

            If Not IsReadOnlyField Then
                Me.AddProperty(sourceField)
            End If
        Next

        log.EndMethod()
    End Sub

    Private Sub AddProperty(ByVal field As XmlNode)
        log.StartMethod("AddProperty")
        log.WriteLog("Field = " & field.OuterXml)

        Select Case field.Attributes("Type").value.ToLower
            Case "attachments"
                'Do Nothing
            Case "boolean"
                _designer.AddInput(field.Attributes("Name").Value).AsBoolean.WithListBrowser("Yes", "No").NotRequired
            Case "choice"
                ' Each non-null choice node's text becomes one picklist entry, in the order
                ' the choices are returned.
                Dim choices As System.Xml.XmlNodeList = _objCommon.SharePointDomain.getChoices(field)
                Dim listTypes As New ArrayList
                For Each member As XmlNode In choices
                    If Not IsNothing(member) Then
                        log.WriteLog("Adding Property: " & field.Attributes("Name").Value & " (" & field.Attributes("DisplayName").Value & "), Picklist Value: " & member.InnerText)
                        listTypes.Add(member.InnerText)
                    End If
                Next
                _designer.AddInput(field.Attributes("Name").Value).WithListBrowser(listTypes).NotRequired
            Case "counter"
                _designer.AddInput(field.Attributes("Name").Value).NotRequired
            Case "datetime"
                _designer.AddInput(field.Attributes("Name").Value).WithDateTimeBrowser.NotRequired
            Case Else
                _designer.AddInput(field.Attributes("Name").Value).NotRequired
        End Select

        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Runs at design time with no request or response, so ObjectCommon is built from the
    ''' configuration alone. Inputs are added before outputs.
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

    Public Sub DoExecute()
        log.StartMethod("DoExecute")

        ' Needs the _objCommon that Execute builds with the request. "New" asks for a created
        ' item, where UpdateListItem passes "Update".
        _items = _objCommon.SharePointDomain.CreateListRecord(_Config.List, _objCommon.GetCAMLBatchFromProperties("New"))

        log.EndMethod()
    End Sub

    Public Sub Execute(ByVal request As IPellelixRequest, ByVal response As IPellelixResponse) Implements IPellelixObject.Execute
        log.QIKResponse = response
        log.StartMethod("Execute")
        _request = request
        _response = response

        'Instaniate an instance of the common SharePoint object code.
        _objCommon = New ObjectCommon(_Config.SiteUrl, _Config.List, _Config.Username, _Config.Password, _Config.Domain, _request, _response)

        ' Inputs are read and validated before anything is published or sent, so a blank
        ' required field stops the run before the list is touched.
        GetPropertyData()
        ValidateProperties()
        PublishPropertiesAsOutput()
        DoExecute()
        PublishOutput()
        log.EndMethod()
    End Sub

    Private Sub GetPropertyData()
        log.StartMethod("GetPropertyData")
        Dim name As String
        Dim value As String
        For Each name In _request.Inputs.Names
            log.WriteLog("Capturing property data for property: " & name)
            ' Every input is read as text whatever its designer type, so Yes/No and date
            ' inputs arrive as their display strings.
            value = _request.Inputs(name).AsString
            _properties.Add(name, value)
            _propertyNames.Add(name)
            log.WriteLog("Property data = " & value)
        Next
        log.EndMethod()
    End Sub

    Private Sub PublishOutput()
        log.StartMethod("PublishOutput")

        If Not IsNothing(_items) Then
            log.WriteLog("Publishing Items Created (value = " & _items.Count & ")")
            _response.Publish("Items Created", _items.Count)

            For Each result As XmlNode In _items
                log.WriteLog("Publishing Output for row ID: " & result.Attributes("ows_ID").Value)

                Dim prop As New Dictionary(Of String, System.Object)
                Dim value As String

                For Each sourceField As XmlNode In _objCommon.OutputListFields
                    value = String.Empty
                    For Each att As XmlAttribute In result.Attributes
                        ' Returned row attributes carry an "ows_" prefix before the internal
                        ' name, matched in lower case; field "Title" matches attribute
                        ' "ows_Title". A field with no matching attribute is published as an
                        ' empty string and skips the type conversion below.
                        If att.Name.ToLower = "ows_" & sourceField.Attributes("Name").Value.ToLower Then
                            value = att.Value
                            'Modify the value based upon the field type
                            Select Case sourceField.Attributes("Type").Value.ToLower
                                Case "boolean"
                                    ' Only "1" becomes Yes; "0", "True" or any other present
                                    ' value becomes No.
                                    If value = "1" Then
                                        value = "Yes"
                                    Else
                                        value = "No"
                                    End If
                                Case "datetime"
                                    'Convert to Local Times
                                    value = _objCommon.ConvertDateTimeUTCToLocal(_objCommon.ConvertDateTimeSerializedToStandard(value)).ToString
                                Case "file", "user", "lookup"
                                    'Strip off the reference number from the front of the lookup value
                                    value = _objCommon.StripFieldLookupReference(value)
                            End Select
                        End If
                    Next
                    log.WriteLog("   Publishing Field: " & SourceField.Attributes("Name").Value & " (value = " & value & ")")
                    prop.Add(sourceField.Attributes("Name").Value, value)
                Next
                _response.Publish(prop)
            Next
        Else
            _response.Publish("Items Updated", 0)
        End If
        log.EndMethod()
    End Sub

    Private Sub PublishPropertiesAsOutput()
        log.StartMethod("PublishPropertiesAsOutput")
        Dim x As Integer
        For x = 0 To _propertyNames.Count - 1
            ' Inputs that name a list field are not republished here, since PublishOutput
            ' publishes those values from the created row. Inputs such as "Validation Value"
            ' pass through as entered.
            If IsNothing(_objCommon.GetFieldByName(_propertyNames(x))) Then
                log.WriteLog(_propertyNames(x) & " = " & _properties(_propertyNames(x)))
                _response.Publish(_propertyNames(x), _properties(_propertyNames(x)))
            End If
        Next
        log.EndMethod()
    End Sub

    Private Sub ValidateBooleanProperty(ByVal strPropertyField As String, ByVal propertyValue As String)
        log.StartMethod("ValidateBooleanProperty")
        Dim blnValidProperty As Boolean = False
        'Place Validation Code Here

        If blnValidProperty = False Then
            Dim strMessage As String = "Invalid input of value ("
            strMessage += _properties(strPropertyField) + ") for property field (" + strPropertyField + "), value must be boolean."
            log.WriteLog(strMessage, Common.IPLogging.LogLevelEnum.logError)
            Throw New Exception(strMessage)
        End If
        log.EndMethod()
    End Sub

    Private Sub ValidateDateTimeProperty(ByVal strPropertyField As String, ByVal propertyValue As String)
        log.StartMethod("ValidateDateTimeProperty")
        Dim blnValidProperty As Boolean = False
        'Place Validation Code Here

        If blnValidProperty = False Then
            Dim strMessage As String = "Invalid input of value ("
            strMessage += _properties(strPropertyField) + ") for property field (" + strPropertyField + "), value must be datetime."
            log.WriteLog(strMessage, Common.IPLogging.LogLevelEnum.logError)
            Throw New Exception(strMessage)
        End If
        log.EndMethod()
    End Sub

    Private Sub ValidateNumberProperty(ByVal strPropertyField As String, ByVal propertyValue As String)
        log.StartMethod("ValidateNumberProperty")
        Dim blnValidProperty As Boolean = False
        'Place Validation Code Here

        If blnValidProperty = False Then
            Dim strMessage As String = "Invalid input of value ("
            strMessage += _properties(strPropertyField) + ") for property field (" + strPropertyField + "), value must be number."
            log.WriteLog(strMessage, Common.IPLogging.LogLevelEnum.logError)
            Throw New Exception(strMessage)
        End If
        log.EndMethod()
    End Sub

    Private Sub ValidateProperties()
        log.StartMethod("ValidateProperties")
        ValidateRequiredPropertiesHaveValues()
        log.EndMethod()
    End Sub

    Private Sub ValidateRequiredPropertiesHaveValues()
        log.StartMethod("ValidateRequiredPropertiesHaveValues")
        'Get the fields that have update permissions
        Dim RequiredAndUpdatedFields As New ArrayList
        Dim NoInputFieldFound As Boolean = False
        For Each sourceField As XmlNode In _objCommon.CreateableListFields
            ' Only inputs that were passed are checked; a required field with no input at all
            ' is not reported here. Blank means an empty string only, so a value of spaces
            ' passes.
            If _propertyNames.Contains(sourceField.Attributes("Name").Value) Then
                For Each att As XmlAttribute In sourceField.Attributes
                    If att.Name.ToLower = "required" And att.Value.ToLower = "true" Then
                        If _properties(sourceField.Attributes("Name").Value) = String.Empty Then
                            RequiredAndUpdatedFields.Add(sourceField.Attributes("Name").Value)
                        End If
                    End If
                Next
            End If
        Next

        If RequiredAndUpdatedFields.Count > 0 Then
            'One or more required properties was passed but was not populated with values; blanks are not supported in CAML.  Throw an Exception.
            Dim strBlankFields As String = String.Empty
            Dim x As Integer
            For x = 0 To RequiredAndUpdatedFields.Count - 1
                strBlankFields += RequiredAndUpdatedFields(x) & ", "
            Next
            ' Drops the trailing ", "; "Title, Status, " becomes "Title, Status". Count > 0
            ' guarantees the string is at least two characters long.
            strBlankFields = Left(strBlankFields, Len(strBlankFields) - 2)
            log.WriteLog("One or more required fields was populated with a blank value: " & strBlankFields, Common.IPLogging.LogLevelEnum.logError)
            Throw New Exception("One or more required fields was populated with a blank value: " & strBlankFields)
        End If
        log.EndMethod()
    End Sub

End Class
