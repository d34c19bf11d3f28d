' Exposes an update of an item in a configured SharePoint list as an object that a designer can
' lay out and a request can run. Design builds an ObjectCommon from the configuration, then
' declares ID plus one input per writable field, and one output per output field plus fixed
' connection outputs. Execute rebuilds ObjectCommon with the request and response and copies every
' input into _properties and _propertyNames. It then validates them, echoes inputs that are not
' list fields, sends an update batch and publishes one row per returned item. All helpers read
' _objCommon, so Design or Execute must set it first.
Imports System.Xml
Imports Pellelix.QuickIntegrationKit

<PellelixObject("Update List Item", Description:="Update existing list item for a defined SharePoint list", ShowFilters:=False)> _
Public Class UpdateListItem
    Implements IPellelixObject

    Private log As New Common.IPLogging("UpdateListItem", "IP_SharePoint")
    Private _Config As SharePointConfiguration
    ''' <summary>
    ''' Holds the nodes returned by the update call. It stays Nothing until DoExecute assigns it,
    ''' and PublishOutput publishes nothing at all while it is Nothing.
    ''' </summary>
    Private _items As System.Xml.XmlNodeList = Nothing
    Private _designer As IPellelixDesigner = Nothing
    Private _request As IPellelixRequest = Nothing
    Private _response As IPellelixResponse = Nothing
    Private _objCommon As ObjectCommon
    ''' <summary>
    ''' _propertyNames keeps input names in request order, while _properties maps each name to its
    ''' string value. GetPropertyData fills both, so a name arriving twice would make Dictionary.Add
    ''' throw.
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

    ''' <summary>
    ''' Output types follow the field's Type, compared in lower case: 'counter' becomes a number,
    ''' 'datetime' a date-time, and anything else a string. Each output is described by the field's
    ''' DisplayName. The fixed connection outputs and the 'Items Updated' count follow the field
    ''' outputs.
    ''' </summary>
    Private Sub AddOutputs()
        log.StartMethod("AddOutputs")

        'Add fields from source list
        For Each SourceField As XmlNode In _objCommon.OutputListFields
            ' Type, Name and DisplayName are read without a null check, so every output field node
            ' must carry all three attributes.
            Select Case SourceField.Attributes("Type").Value.ToLower
                Case "counter"
                    _designer.AddOutput(SourceField.Attributes("Name").Value).AsNumber.WithDescription(SourceField.Attributes("DisplayName").Value)
                Case "datetime"
                    _designer.AddOutput(SourceField.Attributes("Name").Value).AsDateTime.WithDescription(SourceField.Attributes("DisplayName").Value)
                Case Else
                    _designer.AddOutput(SourceField.Attributes("Name").Value).AsString.WithDescription(SourceField.Attributes("DisplayName").Value)
            End Select
        Next

        _designer.AddOutput("SharePoint Site URL").AsString.WithDescription("SharePoint site url referenced.")
        _designer.AddOutput("Username").AsString.WithDescription("Username used to login to SharePoint.")
        _designer.AddOutput("Domain").AsString.WithDescription("Domain of username used to login to SharePoint.")
        _designer.AddOutput("List Name").AsString.WithDescription("Name of SharePoint List.")

        '  Items Added / Updated
        _designer.AddOutput("Items Updated").AsNumber.WithDescription("Number of items updated.")
        log.EndMethod()
    End Sub

    ''' <summary>
    ''' ID is declared first and is the only input not marked NotRequired. Each updateable field
    ''' then goes to AddProperty unless its ReadOnly flag is set.
    ''' </summary>
    Private Sub AddProperties()
        log.StartMethod("AddProperties")

        'Add the primary ID field
        _designer.AddInput("ID")

        Dim listTypes As New ArrayList
        For Each sourceField As XmlNode In _objCommon.UpdateableListFields
            'We add all fields that are not defined as readonly
            Dim IsReadOnlyField As Boolean = False
            Dim IsRequiredField As Boolean = False
            ' Scanning the attributes lets a field with no readonly attribute count as writable.
            ' Name and value are both lowered, so 'ReadOnly="TRUE"' also excludes the field.
            For Each att As XmlAttribute In sourceField.Attributes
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

    ''' <summary>
    ''' Maps a field's Type to an optional designer input. Attachments get no input, booleans a
    ''' Yes/No picker, choices a picker filled from GetChoices, and dates a date browser. Counters
    ''' and every other type get a plain input.
    ''' </summary>
    Private Sub AddProperty(ByVal field As XmlNode)
        log.StartMethod("AddProperty")
        log.WriteLog("Field = " & field.OuterXml)

        Select Case field.Attributes("Type").Value.ToLower
            Case "attachments"
                'Do Nothing
            Case "boolean"
                _designer.AddInput(field.Attributes("Name").Value).WithListBrowser("Yes", "No").NotRequired
            Case "choice"
                Dim choices As System.Xml.XmlNodeList = _objCommon.SharePointDomain.GetChoices(field)
                Dim listTypes As New ArrayList
                ' Null entries are skipped. Each remaining choice's inner text becomes one picker
                ' entry, in the order GetChoices returned them.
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
    ''' _designer and _objCommon must be set before AddProperties and AddOutputs run, because both
    ''' use them. This ObjectCommon is built without a request or response, since none exist at
    ''' design time.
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
    ''' Asks ObjectCommon for an 'Update' batch built from the properties and sends it to
    ''' UpdateListRecord for the configured list. The returned node list is kept for PublishOutput
    ''' to count and walk.
    ''' </summary>
    Public Sub DoExecute()
        log.StartMethod("DoExecute")
        _items = _objCommon.SharePointDomain.UpdateListRecord(_Config.List, _objCommon.GetCAMLBatchFromProperties("Update"))
        log.EndMethod()
    End Sub

    ''' <summary>
    ''' The steps run in a fixed order. Inputs are captured before validation reads them, validation
    ''' can throw before anything is published or updated, and the update runs before its results
    ''' are published. An exception in any step stops all later steps.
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
    ''' Publishes the number of returned items as 'Items Updated', then one output row per item. For
    ''' each output field it looks for the item attribute named 'ows_' plus the field name, ignoring
    ''' case; field 'Title' matches attribute 'ows_Title'. A field with no matching attribute is
    ''' published as an empty string.
    ''' </summary>
    Private Sub PublishOutput()
        log.StartMethod("PublishOutput")

        If Not IsNothing(_items) Then
            log.WriteLog("Publishing Items Updated (value = " & _items.Count & ")")
            _response.Publish("Items Updated", _items.Count)

            For Each result As XmlNode In _items
                ' The ows_ID attribute is read only for this log line, but reading it fails if an
                ' item lacks it.
                log.WriteLog("Publishing Output for row ID: " & result.Attributes("ows_ID").Value)

                Dim prop As New Dictionary(Of String, System.Object)
                Dim value As String

                For Each sourceField As XmlNode In _objCommon.OutputListFields
                    value = String.Empty
                    For Each att As XmlAttribute In result.Attributes
                        If att.Name.ToLower = "ows_" & sourceField.Attributes("Name").Value.ToLower Then
                            value = att.Value
                            'Modify the value based upon the field type
                            Select Case sourceField.Attributes("Type").Value.ToLower
                                Case "boolean"
                                    ' Only the exact text '1' becomes 'Yes'. Any other value, such
                                    ' as '0' or 'True', becomes 'No'.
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
                    log.WriteLog("   Publishing Field: " & sourceField.Attributes("Name").Value & " (value = " & value & ")")
                    ' Keys come from the output field names, so two fields sharing a name would
                    ' make prop.Add throw.
                    prop.Add(sourceField.Attributes("Name").Value, value)
                Next
                _response.Publish(prop)
            Next
        End If

        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Echoes back only inputs whose name GetFieldByName does not resolve to a list field. Inputs
    ''' that are list fields reach the response through PublishOutput's per-item rows instead.
    ''' </summary>
    Private Sub PublishPropertiesAsOutput()
        log.StartMethod("PublishPropertiesAsOutput")
        Dim x As Integer
        For x = 0 To _propertyNames.Count - 1
            If IsNothing(_objCommon.GetFieldByName(_propertyNames(x))) Then
                log.WriteLog(_propertyNames(x) & " = " & _properties(_propertyNames(x)))
                _response.Publish(_propertyNames(x), _properties(_propertyNames(x)))
            End If
        Next
        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Rejects an empty ID first, then any text that IsNumeric does not accept. For example, '12'
    ''' passes and 'abc' throws with the value quoted in the message.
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
    ''' ID is checked before the required fields, so a bad ID is the error reported even when
    ''' required fields are also blank.
    ''' </summary>
    Private Sub ValidateProperties()
        log.StartMethod("ValidateProperties")

        'Ensure the "ID" property is valid
        ValidateIDProperty()

        ValidateRequiredPropertiesHaveValues()
        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Examines only fields that are both updateable and present among the inputs. A required field
    ''' that was left out entirely is not an error, but one supplied as an empty string is. Every
    ''' such field is collected so that one exception names them all.
    ''' </summary>
    Private Sub ValidateRequiredPropertiesHaveValues()
        log.StartMethod("ValidateRequiredPropertiesHaveValues")
        'Get the fields that have update permissions
        Dim RequiredAndUpdatedFields As New ArrayList
        For Each sourceField As XmlNode In _objCommon.UpdateableListFields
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
            ' Count is above zero here, so at least one ', ' exists to trim. With blanks in Title
            ' and Status, the text 'Title, Status, ' becomes 'Title, Status'.
            strBlankFields = Left(strBlankFields, Len(strBlankFields) - 2)
            log.WriteLog("One or more required fields was populated with a blank value: " & strBlankFields, Common.IPLogging.LogLevelEnum.Error)
            Throw New Exception("One or more required fields was populated with a blank value: " & strBlankFields)
        End If
        log.EndMethod()
    End Sub
End Class
