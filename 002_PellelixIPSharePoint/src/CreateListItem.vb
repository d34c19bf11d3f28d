' Defines a designer-and-runtime action that adds one item to the configured SharePoint list. At
' design time, Design builds an ObjectCommon from Config and turns the list's creatable,
' non-read-only fields into inputs and its output fields into typed outputs. At run time, Execute
' rebuilds ObjectCommon with the request and response and captures every input into _propertyNames
' and _properties. It then rejects blank required fields, echoes inputs that are not list fields,
' creates the record through CreateListRecord, and publishes each returned row field by field.
' Config must be set before either entry point.
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections.Generic
Imports System.Xml
Imports Pellelix.QuickIntegrationKit
Imports Pellelix.IP.Common


'''<summary> 
'''Issue Package object.  
'''</summary> 
<PellelixObject("Create List Item", Description:="Create new list item for a defined SharePoint list", ShowFilters:=False)> _
Partial Public Class CreateListItem
    Implements IPellelixObject

    ''' <summary>
    ''' Logger whose StartMethod and EndMethod calls bracket each method in this class except the
    ''' Config property; Execute hands it the response through QIKResponse before its first log
    ''' call.
    ''' </summary>
    Private log As New IPLogging("CreateListItem", Common.IPLOGGING_APP_NAME)

    Private _Config As SharePointConfiguration

    ''' <summary>
    ''' Rows returned by CreateListRecord in DoExecute and read by PublishOutput; it stays Nothing
    ''' when that call returns nothing.
    ''' </summary>
    Private _items As XmlNodeList = Nothing

    ''' <summary>
    ''' Set only by Design, so AddProperties, AddProperty and AddOutputs work only after Design has
    ''' assigned it.
    ''' </summary>
    Private _designer As IPellelixDesigner = Nothing
    ''' <summary>
    ''' Request and response are set only by Execute, and the run-time methods GetPropertyData and
    ''' the publish methods read them.
    ''' </summary>
    Private _request As IPellelixRequest = Nothing
    Private _response As IPellelixResponse = Nothing


    ''' <summary>
    ''' Rebuilt on every Design and Execute from Config; supplies the list's field metadata
    ''' (CreateableListFields, OutputListFields), the SharePointDomain calls and the value
    ''' conversion helpers used below.
    ''' </summary>
    Private _objCommon As ObjectCommon

    ''' <summary>
    ''' Input names in the order the request lists them, kept beside _properties so later loops can
    ''' walk the inputs in that order and test membership with Contains.
    ''' </summary>
    Private _propertyNames As New ArrayList
    ''' <summary>
    ''' Input name to string value, filled by GetPropertyData; Dictionary.Add raises
    ''' ArgumentException on a repeated name, and nothing in this class clears the dictionary
    ''' between calls.
    ''' </summary>
    Private _properties As New Dictionary(Of String, String)


#Region "Public Properties"


    ''' <summary>
    ''' Connection settings supplied to the object; SiteUrl, List, Username, Password and Domain are
    ''' read by both Design and Execute, so this must be set before either runs.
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

        ' Each output field becomes an output named by its Name attribute and described by its
        ' DisplayName; counter maps to number, datetime to date/time, and every other type,
        ' boolean included, to string, which fits PublishOutput turning booleans into Yes or No
        ' text.
        For Each item As XmlNode In _objCommon.OutputListFields
            Select Case item.Attributes("Type").Value.ToLower
                Case "counter"
                    _designer.AddOutput(item.Attributes("Name").Value).AsNumber().WithDescription(item.Attributes("DisplayName").Value)
                Case "datetime"
                    _designer.AddOutput(item.Attributes("Name").Value).AsDateTime().WithDescription(item.Attributes("DisplayName").Value)
                Case Else
                    _designer.AddOutput(item.Attributes("Name").Value).AsString().WithDescription(item.Attributes("DisplayName").Value)
            End Select
        Next

        '  SearchResults
        _designer.AddOutput("ID").AsNumber.WithDescription("ID of list item created.")

        ' Connection and count outputs are declared after the list-field outputs; within this
        ' class only Items Created is published directly, by PublishOutput.
        _designer.AddOutput("SharePoint Site URL").AsString().WithDescription("SharePoint site url referenced.")
        _designer.AddOutput("Username").AsString().WithDescription("Username used to login to SharePoint.")
        _designer.AddOutput("Domain").AsString().WithDescription("Domain of username used to login to SharePoint.")
        _designer.AddOutput("List Name").AsString().WithDescription("Name of SharePoint List.")
        _designer.AddOutput("Items Created").AsNumber().WithDescription("Number of items created.")

        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Load properties.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AddProperties()
        log.StartMethod("AddProperties")

        'Add the "Required" field
        _designer.AddInput("Require New Item").AsBoolean.WithListBrowser("Yes", "No").NotRequired

        'Add the "Validation Field" field
        _designer.AddInput("Validation Field").NotRequired

        'Add the "Validation Value" field
        _designer.AddInput("Validation Value").NotRequired

        Dim list As New ArrayList

        ' A field is skipped when it carries ReadOnly="true" and is made required when it carries
        ' Required="true", both matched case-insensitively on attribute name and value; for
        ' example Required="TRUE" counts, while a field lacking the attribute stays optional.
        For Each item As XmlNode In _objCommon.CreateableListFields
            Dim isReadOnly As Boolean = False
            Dim isRequired As Boolean = False

            For Each attr As XmlAttribute In item.Attributes
                If attr.Name.ToLower = "readonly" And attr.Value.ToLower = "true" Then
                    isReadOnly = True
                End If

                If attr.Name.ToLower = "required" And attr.Value.ToLower = "true" Then
                    isRequired = True
                End If
            Next

            If Not isReadOnly Then
                Me.AddProperty(item, isRequired)
            End If
        Next

        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Add properties to Designer
    ''' </summary>
    ''' <param name="field">List of fields to load into designer</param>
    ''' <param name="required">True = property will be required</param>
    ''' <remarks></remarks>
    Private Sub AddProperty(ByVal field As XmlNode, ByVal required As Boolean)
        ' Chooses the designer input kind from the field's lowercased Type attribute; the required
        ' and optional branches build the same inputs, the optional one adding NotRequired.
        log.StartMethod("AddProperty")
        log.WriteLog("Field = " & field.OuterXml)
        log.WriteLog("Required = " & required.ToString)

        If required Then
            Select Case field.Attributes("Type").Value.ToLower
                ' Attachment fields get no input in either branch, so this action never receives a
                ' value for them.
                Case "attachments"
                    ' Do not provide an option to designer for "attachment" fields

                Case "boolean"
                    ' Boolean fields offer a Yes/No list browser rather than free text.
                    _designer.AddInput(field.Attributes("Name").Value).WithListBrowser("Yes", "No")

                Case "choice"

                    ' Loop through available items and add them to the list of choices in a listbrowser
                    Dim items As XmlNodeList = _objCommon.SharePointDomain.GetChoices(field)
                    Dim list As New ArrayList

                    ' Each non-null choice node contributes its InnerText as one option; for
                    ' example, choices High and Low yield a two-entry list browser.
                    For Each item As XmlNode In items
                        If Not IsNothing(item) Then
                            log.WriteLog("Adding Property: " & field.Attributes("Name").Value & " (" & field.Attributes("DisplayName").Value & "), Picklist Value: " & item.InnerText)
                            list.Add(item.InnerText)
                        End If
                    Next

                    _designer.AddInput(field.Attributes("Name").Value).WithListBrowser(list)

                Case "counter"
                    _designer.AddInput(field.Attributes("Name").Value)

                Case "datetime"
                    ' Date/time fields get a date-time browser; counter and all other types fall
                    ' through to a plain input.
                    _designer.AddInput(field.Attributes("Name").Value).WithDateTimeBrowser()

                Case Else
                    _designer.AddInput(field.Attributes("Name").Value)

            End Select

        Else
            Select Case field.Attributes("Type").Value.ToLower
                Case "attachments"
                    ' Do not provide an option to designer for "attachment" fields

                Case "boolean"
                    _designer.AddInput(field.Attributes("Name").Value).WithListBrowser("Yes", "No").NotRequired()

                Case "choice"

                    ' Loop through available items and add them to the list of choices in a listbrowser
                    Dim items As XmlNodeList = _objCommon.SharePointDomain.GetChoices(field)
                    Dim list As New ArrayList

                    For Each item As XmlNode In items
                        If Not IsNothing(item) Then
                            log.WriteLog("Adding Property: " & field.Attributes("Name").Value & " (" & field.Attributes("DisplayName").Value & "), Picklist Value: " & item.InnerText)
                            list.Add(item.InnerText)
                        End If
                    Next

                    _designer.AddInput(field.Attributes("Name").Value).WithListBrowser(list).NotRequired()

                Case "counter"
                    _designer.AddInput(field.Attributes("Name").Value).NotRequired()

                Case "datetime"
                    _designer.AddInput(field.Attributes("Name").Value).WithDateTimeBrowser().NotRequired()

                Case Else
                    _designer.AddInput(field.Attributes("Name").Value).NotRequired()

            End Select

        End If


        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Designer
    ''' </summary>
    ''' <param name="designer">IPellelixDesigner object</param>
    ''' <remarks></remarks>
    Public Sub Design(ByVal designer As IPellelixDesigner) Implements IPellelixObject.Design
        log.StartMethod("Design")

        ' Both fields must be set before AddProperties and AddOutputs, which read them;
        ' ObjectCommon is built here without request or response, unlike in Execute.
        _designer = designer
        _objCommon = New ObjectCommon(_Config.SiteUrl, _Config.List, _Config.Username, _Config.Password, _Config.Domain)

        ' Inputs are declared before outputs.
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

        ' Sends a batch built from the captured properties with the "New" command to the
        ' configured list; the returned rows, or Nothing, decide what PublishOutput publishes.
        _items = _objCommon.SharePointDomain.CreateListRecord(_Config.List, _objCommon.GetCAMLBatchFromProperties("New"))

        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Execute IpPackage object
    ''' </summary>
    ''' <param name="request">IPellelixRequest object</param>
    ''' <param name="response">IPellelixResonse object</param>
    ''' <remarks></remarks>
    Public Sub Execute(ByVal request As IPellelixRequest, ByVal response As IPellelixResponse) Implements IPellelixObject.Execute
        ' The logger receives the response before the first log call of this run.
        log.QIKResponse = response

        log.StartMethod("Execute")

        _request = request
        _response = response

        ' Rebuilt with request and response, replacing any instance left from Design.
        _objCommon = New ObjectCommon(_Config.SiteUrl, _Config.List, _Config.Username, _Config.Password, _Config.Domain, _request, _response)

        'get info from runtime
        Me.GetPropertyData()
        ' Validation runs after capture and before any publish or SharePoint call, so a blank
        ' required field throws with nothing published and no item created.
        Me.ValidateProperties()

        ' Inputs are echoed before the create call, so they are already published even if
        ' CreateListRecord throws.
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

        ' Every input the request carries is captured as a string, including Require New Item,
        ' Validation Field and Validation Value, not only list fields.
        For Each key As String In _request.Inputs.Names
            log.WriteLog("Capturing property data for property: " & key)

            Dim inputBuffer As String = _request.Inputs.Item(key).AsString()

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

        ' Without returned rows, a single zero count is published and no row outputs are produced.
        If Not IsNothing(_items) Then
            log.WriteLog("Publishing Items Created (value = " & _items.Count & ")")
            ' The created count equals the number of rows returned by CreateListRecord.
            _response.Publish("Items Created", _items.Count)

            For Each item As XmlNode In _items
                ' Each row is expected to carry an ows_ID attribute, which is read here only for
                ' the log line.
                log.WriteLog("Publishing Output for row ID: " & item.Attributes("ows_ID").Value)
                Dim output As New Dictionary(Of String, Object)

                ' Every output field gets a value per row: the row attribute named "ows_" plus the
                ' field name, matched case-insensitively, or an empty string when none matches.
                ' For example, field Title with ows_Title="Report" publishes Title = Report.
                For Each field As XmlNode In _objCommon.OutputListFields
                    Dim listValue As String = String.Empty
                    For Each attr As XmlAttribute In item.Attributes
                        If attr.Name.ToLower = "ows_" & field.Attributes("Name").Value.ToLower Then
                            listValue = attr.Value

                            Select Case field.Attributes("Type").Value.ToLower
                                Case "boolean"
                                    ' Only the text "1" maps to Yes; any other stored value, such
                                    ' as "0", maps to No.
                                    If listValue = "1" Then
                                        listValue = "Yes"
                                    Else
                                        listValue = "No"
                                    End If

                                Case "datetime"
                                    ' Serialized SharePoint date text is converted to standard
                                    ' form, then from UTC to local time, and rendered with
                                    ' DateTime.ToString, so the published text follows the current
                                    ' culture.
                                    Dim dateValue As DateTime = _objCommon.ConvertDateTimeUTCToLocal(_objCommon.ConvertDateTimeSerializedToStandard(listValue))
                                    listValue = dateValue.ToString()

                                Case "file", "user", "lookup"
                                    ' File, user and lookup values pass through
                                    ' StripFieldLookupReference before publishing.
                                    listValue = _objCommon.StripFieldLookupReference(listValue)

                                Case Else
                                    ' Do nothing with listValue

                            End Select
                        End If
                    Next

                    log.WriteLog("   Publishing Field: " & field.Attributes("Name").Value & " (value = " & listValue & ")")
                    output.Add(field.Attributes("Name").Value, listValue)
                Next

                ' One publish per row, carrying all of that row's output fields together.
                _response.Publish(output)
            Next
        Else
            _response.Publish("Items Updated", 0)
        End If

        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Publish input as output.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub PublishPropertiesAsOutput()
        log.StartMethod("PublishPropertiesAsOutput")

        For i As Integer = 0 To _propertyNames.Count - 1
            ' Inputs for which GetFieldByName returns Nothing are echoed under their own names;
            ' inputs naming list fields are not, and their values come instead from the rows
            ' PublishOutput handles.
            If IsNothing(_objCommon.GetFieldByName(_propertyNames(i))) Then
                log.WriteLog(_propertyNames(i) & " = " & _properties(_propertyNames(i)))
                _response.Publish(_propertyNames(i), _properties(_propertyNames(i)))
            End If
        Next

        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Validate inputs
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ValidateProperties()
        log.StartMethod("ValidateProperties")

        Me.ValidateRequiredPropertiesHaveValues()

        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Validate inputs.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ValidateRequiredPropertiesHaveValues()
        log.StartMethod("ValidateRequiredPropertiesHaveValues")

        Dim reqProperties As New ArrayList

        ' Only required fields that were supplied as inputs are checked, so a required field
        ' absent from the request is not reported here; a supplied required field counts as
        ' missing when its value equals String.Empty.
        For Each field As XmlNode In _objCommon.CreateableListFields
            If _propertyNames.Contains(field.Attributes("Name").Value) Then
                For Each attr As XmlAttribute In field.Attributes
                    If attr.Name.ToLower = "required" And attr.Value.ToLower = "true" Then
                        If _properties.Item(field.Attributes("Name").Value) = String.Empty Then
                            reqProperties.Add(field.Attributes("Name").Value)
                        End If
                    End If
                Next
            End If
        Next

        If reqProperties.Count > 0 Then
            Dim missingProperties As String = String.Empty

            ' Names are joined with ", " and the trailing separator is cut off; for example, Title
            ' and Status give "Title, Status, ", which is trimmed to "Title, Status".
            For i As Integer = 0 To reqProperties.Count - 1
                missingProperties &= reqProperties(i) & ", "
            Next

            missingProperties = Left(missingProperties, Len(missingProperties) - 2)

            log.WriteLog("One or more required fields was not populated: " & missingProperties, IPLogging.LogLevelEnum.Error)
            Throw New Exception("One or more required fields was not populated: " & missingProperties)
        End If

        log.EndMethod()
    End Sub

#End Region

End Class

Partial Public Class CreateListItem

    Private Sub AddProperty(ByVal field As XmlNode)
        log.StartMethod("AddProperty")
        log.WriteLog("Field = " & field.OuterXml)

        Select Case field.Attributes("Type").Value.ToLower
            Case "attachments"
                'Do Nothing
            Case "boolean"
                _designer.AddInput(field.Attributes("Name").Value).AsBoolean.WithListBrowser("Yes", "No").NotRequired
            Case "choice"
                Dim choices As System.Xml.XmlNodeList = _objCommon.SharePointDomain.GetChoices(field)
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

    Private Sub ValidateBooleanProperty(ByVal strPropertyField As String, ByVal propertyValue As String)
        log.StartMethod("ValidateBooleanProperty")
        Dim blnValidProperty As Boolean = False
        'Place Validation Code Here

        If blnValidProperty = False Then
            Dim strMessage As String = "Invalid input of value ("
            strMessage += _properties(strPropertyField) + ") for property field (" + strPropertyField + "), value must be boolean."
            log.WriteLog(strMessage, Common.IPLogging.LogLevelEnum.Error)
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
            log.WriteLog(strMessage, Common.IPLogging.LogLevelEnum.Error)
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
            log.WriteLog(strMessage, Common.IPLogging.LogLevelEnum.Error)
            Throw New Exception(strMessage)
        End If
        log.EndMethod()
    End Sub

End Class
