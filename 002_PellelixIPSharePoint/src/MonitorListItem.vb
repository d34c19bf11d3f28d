#Region " Imports "

Imports System.Threading
Imports Pellelix.QuickIntegrationKit
Imports Pellelix.IP.Common
Imports System.Xml

#End Region

''' <summary>
''' This object is used to monitor for new or updated records within a defined SharePoint list.
''' </summary>
<PellelixObjectAttribute("Monitor List Item", Description:="Monitor for new or updated items from a defined SharePoint list.")> _
<PellelixMonitorAttribute()> _
Public Class MonitorListItem
    Implements IPellelixObject

#Region " Member Variables "

    Private log As New IPLogging("MonitorListItem", "IP_SharePoint")
    Private _Config As SharePointConfiguration
    Private _items As XmlNodeList = Nothing
    Private _designer As IPellelixDesigner = Nothing
    Private _request As IPellelixRequest = Nothing
    Private _response As IPellelixResponse = Nothing
    Private _objCommon As ObjectCommon
    ''' <summary>
    ''' This holds the input names in received order alongside _properties. It is used for
    ''' ordered publishing and for presence checks.
    ''' </summary>
    Private _propertyNames As New ArrayList
    Private _properties As New Dictionary(Of String, String)
    Private _startDate As New Date
    ''' <summary>
    ''' This is set when the object is created, so the first poll window runs from object
    ''' creation to the first query. _startDate is overwritten from it before it is ever used.
    ''' </summary>
    Private _endDate As Date = Date.UtcNow

#End Region

#Region " Configuration "

    ''' <summary>
    ''' Gets or Sets the SharePoint Configuration for this QIK object in regards to
    ''' the selected SharePoint List.
    ''' </summary>
    <PellelixConfigurationAttribute()> _
    Public Property Config() As SharePointConfiguration
        Get
            Return Me._Config
        End Get
        Set(ByVal Config As SharePointConfiguration)
            Me._Config = Config
        End Set
    End Property

#End Region

#Region " Design Methods "

    ''' <summary>
    ''' Adds available SharePoint fields as Object Filters for this QIK object.
    ''' </summary>
    Private Sub AddFilters()
        log.StartMethod("AddFilters")

        For Each ListField As XmlNode In _objCommon.FilterableListFields
            log.WriteLog("Adding Filter: " & ListField.Attributes("Name").Value & " (" & ListField.Attributes("DisplayName").Value & ")")

            Select Case ListField.Attributes("Type").Value.ToLower
                Case "boolean"
                    ' "Yes" and "No" match what PublishOutput produces for boolean fields.
                    _designer.AddFilter(ListField.Attributes("Name").Value).WithListBrowser(New Object() {"Yes", "No"}).WithRelations(Relation.Equal)

                Case "choice"
                    'Collect available choices
                    Dim ListOfChoices As XmlNodeList = _objCommon.SharePointDomain.GetChoices(ListField)

                    Dim Choices As New ArrayList

                    For Each listofchoice As XmlNode In ListOfChoices
                        If Not IsNothing(listofchoice) Then
                            log.WriteLog("Adding Filter: " & ListField.Attributes("Name").Value & " (" & ListField.Attributes("DisplayName").Value & "), Picklist Value: " & listofchoice.InnerText)
                            Choices.Add(listofchoice.InnerText)
                        End If
                    Next

                    _designer.AddFilter(ListField.Attributes("Name").Value).WithListBrowser(Choices).WithRelations(Relation.Equal + Relation.NotEqual + Relation.StartsWith + Relation.DoesNotStartWith)

                Case "counter"
                    _designer.AddFilter(ListField.Attributes("Name").Value).WithRelations(Relation.Equal + Relation.GreaterThan + Relation.LessThan)

                Case "datetime"
                    _designer.AddFilter(ListField.Attributes("Name").Value).WithDateTimeBrowser.WithRelations(Relation.Equal + Relation.GreaterThan + Relation.LessThan)

                Case Else
                    _designer.AddFilter(ListField.Attributes("Name").Value).WithRelations(Relation.Equal + Relation.NotEqual + Relation.StartsWith + Relation.DoesNotStartWith)

            End Select
        Next

        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Adds available SharePoint fields as Outputs for this QIK object.
    ''' </summary>
    Private Sub AddOutputs()
        log.StartMethod("AddOutputs")

        ' Outputs are named by the field's internal Name, the same key PublishOutput uses in
        ' each row's dictionary.
        For Each ListField As XmlNode In _objCommon.OutputListFields
            Select Case ListField.Attributes("Type").Value.ToLower
                Case "counter"
                    _designer.AddOutput(ListField.Attributes("Name").Value).AsNumber.WithDescription(ListField.Attributes("DisplayName").Value)

                Case "datetime"
                    _designer.AddOutput(ListField.Attributes("Name").Value).AsDateTime.WithDescription(ListField.Attributes("DisplayName").Value)

                Case Else
                    _designer.AddOutput(ListField.Attributes("Name").Value).AsString.WithDescription(ListField.Attributes("DisplayName").Value)

            End Select
        Next

        'Add additional Outputs as items returned from input properties 
        _designer.AddOutput("Filter Method").AsString.WithDescription("Method used for filtering returned items.")
        _designer.AddOutput("Include New Items").AsString.WithDescription("Whether or not new items were included in query.")
        _designer.AddOutput("Include Updated Items").AsString.WithDescription("Whether or not updated items were included in query.")
        _designer.AddOutput("Polling Interval (in seconds)").AsNumber.WithDescription("Interval at which polling for records occurs.")
        _designer.AddOutput("Custom CAML Query").AsString.WithDescription("Custom CAML Query submitted (if applicable).")
        _designer.AddOutput("SharePoint Site URL").AsString.WithDescription("SharePoint site url referenced.")
        _designer.AddOutput("Username").AsString.WithDescription("Username used to login to SharePoint.")
        _designer.AddOutput("Domain").AsString.WithDescription("Domain of username used to login to SharePoint.")
        _designer.AddOutput("List Name").AsString.WithDescription("Name of SharePoint List.")
        ' Unlike the outputs around it, this one is published by PublishOutput rather than
        ' copied from an input.
        _designer.AddOutput("Items Returned").AsNumber.WithDescription("The number of items returned.")
        _designer.AddOutput("Items Returned Limit").AsNumber.WithDescription("The maximum number of items to be returned (if applicable).")
        _designer.AddOutput("Sort By Field").AsString.WithDescription("Field by which to sort returned items (if applicable).")
        _designer.AddOutput("Sort Order").AsString.WithDescription("Order of which to sort items (if applicable).")

        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Adds input properties for this QIK object.
    ''' </summary>
    Private Sub AddProperties()
        log.StartMethod("AddProperties")

        'Set Filter Method to Object Filters by default
        Dim ListOfFilterMethods As New ArrayList
        ListOfFilterMethods.Add("Object Filters")
        ListOfFilterMethods.Add("Custom CAML")

        'Add available list views to Filter Method List
        For Each ListView As XmlNode In _objCommon.Views
            ' The "View: " prefix is what GetView and ValidateFilterMethod detect. GetView
            ' takes the text after the first space as the display name.
            ListOfFilterMethods.Add("View: " & ListView.Attributes("DisplayName").Value)
        Next

        _designer.AddInput("Filter Method").WithListBrowser(ListOfFilterMethods).WithDefaultValue("Object Filters")

        _designer.AddInput("Include New Items").WithBooleanBrowser.WithDefaultValue("False")

        _designer.AddInput("Include Updated Items").WithBooleanBrowser.WithDefaultValue("False")

        _designer.AddInput("Polling Interval (in seconds)").WithDefaultValue(_Config.DefaultPollInterval)

        _designer.AddInput("Custom CAML Query").NotRequired()

        _designer.AddInput("Items Returned Limit").WithDefaultValue(_Config.MaxItemsDefault).NotRequired()

        'Add available list fields to Sort By field browser
        Dim ListOfSortByFields As New ArrayList
        For Each ListField As XmlNode In _objCommon.FilterableListFields
            ' This uses the same field set ValidateSortByField checks against, so any browser
            ' choice passes validation.
            ListOfSortByFields.Add(ListField.Attributes("Name").Value)
        Next
        ListOfSortByFields.Sort()

        _designer.AddInput("Sort By Field").WithListBrowser(ListOfSortByFields).NotRequired()
        _designer.AddInput("Sort Order").WithListBrowser(New Object() {"Ascending", "Descending"}).WithDefaultValue("Ascending").NotRequired()

        log.EndMethod()
    End Sub

    Public Sub Design(ByVal designer As IPellelixDesigner) Implements IPellelixObject.Design
        ' _objCommon must exist before the Add methods run, because they read its field and
        ' view lists.
        log.StartMethod("Design")

        'QIK designer
        _designer = designer

        'Set object common settings
        _objCommon = New ObjectCommon(_Config.SiteUrl, _Config.List, _Config.Username, _Config.Password, _Config.Domain)

        'Add QIK Inputs
        AddProperties()

        'Add QIK Filters
        AddFilters()

        'Add QIK Outputs
        AddOutputs()

        log.EndMethod()
    End Sub

#End Region

#Region " Execute Methods "

    Public Sub DoExecute()
        log.StartMethod("DoExecute")

        Dim PollingInterval As Integer = GetPollingInterval()

        Dim ItemFound As Boolean = False
        Dim MonitorWasFailing As Boolean = False
        Dim MonitorFailedCount As Integer = 0

        ' The loop ends only when a query returns at least one item. Empty results and
        ' failures keep it polling, with no limit on attempts.
        Do While ItemFound = False
            log.WriteLog("Sleeping for " & PollingInterval & " milliseconds", IPLogging.LogLevelEnum.NoLogging)

            ' The sleep comes before the query, so the first check happens one full interval
            ' after execution starts.
            Thread.Sleep(PollingInterval)

            log.WriteLog("Determining start and end timestamps", IPLogging.LogLevelEnum.NoLogging)

            ' If not restoring from a failure, start where the last end date was
            If MonitorWasFailing = False Then
                ' The window start only moves forward after a successful query. After a
                ' failure it stays at the start of the failed window, while the end keeps
                ' moving. The first successful query afterwards therefore covers the whole
                ' span since the last success, so items changed during an outage are still
                ' found.
                _startDate = _endDate
            End If

            ' End date should be re-assigned in case this is a new loop iteration
            _endDate = Date.UtcNow

            ' Errors from SharePoint are logged and not rethrown, so a temporary outage does
            ' not end the monitor.
            Try
                _items = _objCommon.SharePointDomain.GetListRecords(_Config.List, GetView(), GetQuery(), String.Empty, GetItemsReturnedLimit(), GetQueryOptions())

                If MonitorWasFailing Then
                    log.WriteEvent("SharePoint: Successful monitoring restored", "Monitoring restored after " & MonitorFailedCount & " failed attempt(s).", IPLogging.LogLevelEnum.NoLogging)
                    MonitorFailedCount = 0
                End If

                MonitorWasFailing = False
            Catch ex As Exception
                log.WriteLog("Exception trapped monitoring items (Attempt #" & (MonitorFailedCount + 1) & "): " & ex.Message, IPLogging.LogLevelEnum.Error)

                ' Only the first failure in a streak raises an event. Later failures are only
                ' logged, and the total count is reported once monitoring is restored.
                If MonitorWasFailing = False Then
                    log.WriteEvent("SharePoint: Error occurred monitoring items.", "Details: " & vbNewLine & ex.Message, IPLogging.LogLevelEnum.Error)
                End If

                MonitorWasFailing = True
                MonitorFailedCount += 1
            End Try

            ' A failed query leaves _items as it was before the attempt, so this check sees
            ' the previous result.
            If Not IsNothing(_items) Then
                If _items.Count > 0 Then
                    ItemFound = True
                    log.WriteLog("Trigger object completion", IPLogging.LogLevelEnum.NoLogging)
                End If
            End If

        Loop
        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Executes processes to monitor for SharePoint list records.
    ''' </summary>
    ''' <param name="request">QIK Request object.</param>
    ''' <param name="response">QIK Response object.</param>
    Public Sub Execute(ByVal request As Pellelix.QuickIntegrationKit.IPellelixRequest, ByVal response As Pellelix.QuickIntegrationKit.IPellelixResponse) Implements Pellelix.QuickIntegrationKit.IPellelixObject.Execute
        ' This is assigned first so that logging during the rest of Execute can use the
        ' response.
        log.QIKResponse = response
        log.StartMethod("Execute")

        'QIK Request & Response
        _request = request
        ' The steps below must run in this order. GetPropertyData fills _properties, which
        ' validation, property publishing, polling and output all read. Validation throws
        ' before any output is published or polling starts.
        _response = response

        'Set object common settings
        _objCommon = New ObjectCommon(_Config.SiteUrl, _Config.List, _Config.Username, _Config.Password, _Config.Domain, _request, _response)

        'Get Property data
        GetPropertyData()

        'Validate Property data
        ValidateProperties()

        'Publish Properties as Outputs
        PublishPropertiesAsOutput()

        'Execute
        DoExecute()

        'Publish Output
        PublishOutput()
        log.EndMethod()
    End Sub

#End Region

#Region " Output Methods "

    ''' <summary>
    ''' Publish list records as outputs
    ''' </summary>
    Private Sub PublishOutput()
        log.StartMethod("PublishOutput")

        If Not IsNothing(_items) Then
            log.WriteLog("Publishing Items Returned (value = " & _items.Count & ")")
            ' This is published once, ahead of the per-row data.
            _response.Publish("Items Returned", _items.Count)

            For Each item As XmlNode In _items
                ' ows_ID is read directly, so every returned row must carry that attribute.
                log.WriteLog("Publishing Output for row ID: " & item.Attributes("ows_ID").Value)

                Dim ParsedItem As New Dictionary(Of String, Object)

                'Parse out items into usable list
                For Each Field As XmlNode In _objCommon.OutputListFields
                    Dim ows_FieldValue As String = String.Empty

                    For Each att As XmlAttribute In item.Attributes
                        ' Each column comes back as an attribute named "ows_" plus the field
                        ' name, and matching ignores case. A field with no attribute on the
                        ' row is published as an empty string and skips the type adjustments
                        ' below.
                        If att.Name.ToLower = "ows_" & Field.Attributes("Name").Value.ToLower Then
                            'Set item value
                            ows_FieldValue = att.Value

                            'Make adjustments depending on field type
                            Select Case Field.Attributes("Type").Value.ToLower
                                ' Only "1" maps to "Yes"; every other value, including "0",
                                ' maps to "No". These are the same two values the boolean
                                ' filter offers.
                                Case "boolean"
                                    'Boolean types should convert to "Yes" or "No"
                                    If ows_FieldValue = "1" Then
                                        ows_FieldValue = "Yes"
                                    Else
                                        ows_FieldValue = "No"
                                    End If

                                Case "datetime"
                                    Dim temp_DateTime As DateTime

                                    'DateTimes should be converted from UTC to Local system time
                                    temp_DateTime = _objCommon.ConvertDateTimeUTCToLocal(_objCommon.ConvertDateTimeSerializedToStandard(ows_FieldValue))
                                    ' The date is published as text in the local culture's
                                    ' default DateTime format.
                                    ows_FieldValue = temp_DateTime.ToString

                                Case "file", "user", "lookup"
                                    'Trim out ;# references
                                    ows_FieldValue = _objCommon.StripFieldLookupReference(ows_FieldValue)
                            End Select
                        End If
                    Next

                    log.WriteLog("   Publishing Field: " & Field.Attributes("Name").Value & " (value = " & ows_FieldValue & ")")

                    'Save value to list
                    Try
                        ' A second field with the same Name makes Add throw. The error is
                        ' logged and the first value is kept, so the row still publishes.
                        ParsedItem.Add(Field.Attributes("Name").Value, ows_FieldValue)
                    Catch ex As Exception
                        log.WriteLog("Exception trapped: " & ex.Message & "(Name = " & Field.Attributes("Name").Value & ", DisplayName = " & Field.Attributes("DisplayName").Value & ")")
                    End Try
                Next

                'Publish list item
                _response.Publish(ParsedItem)
            Next
        End If

        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Publishes properties as Outputs
    ''' </summary>
    Private Sub PublishPropertiesAsOutput()
        log.StartMethod("PublishPropertiesAsOutput")

        ' Each input is published under its own name, which must match the extra outputs
        ' declared in AddOutputs. _propertyNames keeps the inputs in the order they were
        ' received.
        For i As Integer = 0 To _propertyNames.Count - 1
            log.WriteLog(_propertyNames(i) & " = " & _properties(_propertyNames(i)))
            _response.Publish(_propertyNames(i), _properties(_propertyNames(i)))
        Next

        log.EndMethod()
    End Sub


#End Region

#Region " Get Methods "

    ''' <summary>
    ''' Gets the number of items returned limit
    ''' </summary>
    Private Function GetItemsReturnedLimit() As Integer
        log.StartMethod("GetItemsReturnedLimit")

        Dim returnedLimit As Integer = 0

        If _propertyNames.Contains("Items Returned Limit") Then
            ' The stored string is converted implicitly to Integer, and
            ' ValidateItemsReturnedLimit has already ensured it is numeric. A fractional value
            ' is rounded, e.g. "2.5" gives 2. If the input is absent, the limit stays 0.
            returnedLimit = _properties("Items Returned Limit")
        End If

        log.WriteLog("Result = " & returnedLimit)
        GetItemsReturnedLimit = returnedLimit

        log.EndMethod()
    End Function

    ''' <summary>
    ''' Gets the specified polling CAML.  This filters records based on whether or not they are newly created
    ''' or updated.
    ''' </summary>
    Private Function GetPollingCAML() As String
        log.StartMethod("GetPollingCAML")

        Dim CAML As String = String.Empty
        Dim NewSelected As Boolean = False
        Dim UpdatedSelected As Boolean = False

        ' Each selected option adds an <And> of Geq start and Lt end on Created or Modified.
        ' The half-open range [start, end) lets consecutive windows meet without overlap, so
        ' an item stamped exactly on a boundary is returned by one poll only. With both
        ' options selected, the two ranges are wrapped in <Or>, which takes exactly two
        ' children. With neither selected, the result is empty.
        If _properties("Include New Items").ToLower = "true" Then
            ' Timestamps are serialized and XML-escaped because they are spliced into CAML
            ' markup.
            CAML = CAML & "<And>" & _
                            "<Geq>" & _
                                "<FieldRef Name='Created' />" & _
                                "<Value Type='DateTime' IncludeTimeValue='TRUE'>" & _objCommon.ReplaceXMLSpecialCharacters(_objCommon.ConvertDateTimeStandardToSerialized(_startDate)) & "</Value>" & _
                            "</Geq>" & _
                            "<Lt>" & _
                                "<FieldRef Name='Created' />" & _
                                "<Value Type='DateTime' IncludeTimeValue='TRUE'>" & _objCommon.ReplaceXMLSpecialCharacters(_objCommon.ConvertDateTimeStandardToSerialized(_endDate)) & "</Value>" & _
                            "</Lt>" & _
                        "</And>"

            NewSelected = True
        End If

        If _properties("Include Updated Items").ToLower = "true" Then
            CAML = CAML & "<And>" & _
                            "<Geq>" & _
                                "<FieldRef Name='Modified' />" & _
                                "<Value Type='DateTime' IncludeTimeValue='TRUE'>" & _objCommon.ReplaceXMLSpecialCharacters(_objCommon.ConvertDateTimeStandardToSerialized(_startDate)) & "</Value>" & _
                            "</Geq>" & _
                            "<Lt>" & _
                                "<FieldRef Name='Modified' />" & _
                                "<Value Type='DateTime' IncludeTimeValue='TRUE'>" & _objCommon.ReplaceXMLSpecialCharacters(_objCommon.ConvertDateTimeStandardToSerialized(_endDate)) & "</Value>" & _
                            "</Lt>" & _
                         "</And>"

            UpdatedSelected = True
        End If

        'Create New Or Updated results if both are checked
        If NewSelected And UpdatedSelected Then CAML = "<Or>" & CAML & "</Or>"

        log.WriteLog("Result = " & CAML)
        GetPollingCAML = CAML

        log.EndMethod()
    End Function

    ''' <summary>
    ''' Returns the polling interval in milliseconds.
    ''' </summary>
    Private Function GetPollingInterval() As Integer
        ' This reads _request directly rather than _properties, so it must run after Execute
        ' has set _request.
        log.StartMethod("GetPollingInterval")

        'Use input properties to determine Polling Interval (input is in seconds)
        Dim pollingInt As Integer = _request.Inputs("Polling Interval (in seconds)").AsInt32

        'If polling interval is less than 5 seconds [5000 milliseconds], then reduce pollingInt to 5 seconds
        If pollingInt < 5 Then
            log.WriteLog("Polling interval set to less than 5 seconds (" & pollingInt & "), correcting to 5 second minimum", IPLogging.LogLevelEnum.Warning)
            log.WriteEvent("SharePoint: Monitor Record polling interval less than 5 seconds.", "Monitor Record object polling interval set to less than 5 seconds has been corrected to 5 seconds.", IPLogging.LogLevelEnum.Warning)
            ' Values below 5 seconds, including zero and negatives, are raised to 5, so the
            ' wait is always at least 5000 ms. For example, 2 gives 5000 ms and 30 gives 30000
            ' ms.
            pollingInt = 5
        End If

        'convert polling interval to milliseconds
        pollingInt = pollingInt * 1000

        ' The millisecond value must fit an Integer, which limits the input to 2,147,483
        ' seconds.
        log.WriteLog("Polling interval set to " & pollingInt & " milliseconds", IPLogging.LogLevelEnum.NoLogging)
        GetPollingInterval = pollingInt

        log.EndMethod()
    End Function

    ''' <summary>
    ''' Gets the values from the input properties.
    ''' </summary>
    Private Sub GetPropertyData()
        log.StartMethod("GetPropertyData")

        _properties.Clear()
        _propertyNames.Clear()

        For Each Name As String In _request.Inputs.Names
            log.WriteLog("Capturing property data for property: " & Name)

            Dim value As String = _request.Inputs(Name).AsString
            _properties.Add(Name, value)
            _propertyNames.Add(Name)

            log.WriteLog("Property data = " & value)
        Next

        log.EndMethod()
    End Sub


    ''' <summary>
    ''' Return the CAML Query based on the user's input of the property and filter options.
    ''' </summary>
    Private Function GetQuery() As String
        log.StartMethod("GetQuery")

        Dim query As String = String.Empty

        ' A "View: …" selection matches no case here. The query stays empty, only the view ID
        ' from GetView narrows the request, and no polling window is added.
        Select Case _properties("Filter Method").ToLower
            Case "object filters"
                Dim Order As String = _objCommon.GetCAMLOrderByFromProperties
                Dim Filter As String = _objCommon.GetCAMLQueryFromFilters
                Dim Include As String = GetPollingCAML()

                ' This merges the object filter CAML with the polling window. If there is no
                ' <Where>, the window becomes the whole Where clause. Otherwise the window is
                ' inserted as the first child of a new <And>, e.g. "<Where><Eq>…</Eq></Where>"
                ' becomes "<Where><And>{window}<Eq>…</Eq></And></Where>". CAML <And> takes two
                ' children, so this relies on the filter's Where holding a single element.
                If InStr(Filter, "<Where>") <= 0 Then
                    Filter = "<Where>" & Include & "</Where>"
                Else
                    Filter = Replace(Filter, "<Where>", "<Where><And>" & Include)
                    Filter = Replace(Filter, "</Where>", "</And></Where>")
                End If

                ' The order clause comes before the Where clause in the query string.
                query = Order & Filter
            ' Custom CAML is sent as entered and no polling window is added. Any matching item
            ' is reported on every poll, regardless of when it was created or changed.
            Case "custom caml"
                query = _properties("Custom CAML Query")
        End Select

        log.WriteLog("Result = " & query)
        GetQuery = query

        log.EndMethod()
    End Function

    ''' <summary>
    ''' Specifies query options
    ''' </summary>
    Private Function GetQueryOptions() As String
        log.StartMethod("GetQueryOptions")

        Dim QueryOptions As String
        ' Scope='Recursive' includes items inside folders. DateInUtc returns dates in UTC,
        ' which PublishOutput converts to local time. ExpandUserField returns expanded user
        ' details rather than only the lookup value.
        QueryOptions = "<ViewAttributes Scope='Recursive' /><DateInUtc>True</DateInUtc><ExpandUserField>True</ExpandUserField>"

        log.WriteLog("Result = " & QueryOptions)
        GetQueryOptions = QueryOptions

        log.EndMethod()
    End Function

    ''' <summary>
    ''' Returns the selected list view ID based on the user's input (if selected).
    ''' </summary>
    Private Function GetView() As String
        log.StartMethod("GetView")

        'Determine if a view is specified
        Dim viewId As String = String.Empty
        Dim displayName As String

        If _propertyNames.Contains("Filter Method") Then
            ' InStr returning 1 means the value starts with "view:".
            If InStr(_properties("Filter Method").ToLower, "view:") = 1 Then
                'Parse out display name
                displayName = Right(_properties("Filter Method"), Len(_properties("Filter Method")) - InStr(_properties("Filter Method"), " "))

                ' The display name is everything after the first space. For example, "View:
                ' Open Items" is 16 characters with its first space at 6, so Right(…, 10)
                ' gives "Open Items". Matching is exact and case-sensitive. With duplicate
                ' display names the last match wins, and with no match the ID stays empty.
                For Each view As XmlNode In _objCommon.Views
                    If view.Attributes("DisplayName").Value = displayName Then viewId = view.Attributes("Name").Value
                Next
            End If
        End If

        log.WriteLog("Result = " & viewId)
        GetView = viewId

        log.EndMethod()
    End Function

#End Region

#Region " Validation Methods "

    ''' <summary>
    ''' Makes certain the Filter Method value is set to a valid option.
    ''' </summary>
    Private Sub ValidateFilterMethod()
        log.StartMethod("ValidateFilterMethod")

        Select Case _properties("Filter Method").ToLower
            Case "object filters"
                'Nothing to check

            Case "custom caml"
                'Custom CAML must be populated if using built in CAML query
                If _properties("Custom CAML Query") = String.Empty Then
                    log.WriteLog("Custom CAML Query must be populated when using 'Custom CAML' Filter Method", IPLogging.LogLevelEnum.Error)
                    Throw New Exception("Custom CAML Query must be populated when using 'Custom CAML' Filter Method.")
                End If

            Case Else
                ' Any value starting with "view:" passes here. Whether that view exists is not
                ' checked, and GetView then returns an empty ID.
                If InStr(_properties("Filter Method").ToLower, "view:") <> 1 Then
                    log.WriteLog("Invalid Filter Method selected.  Filter Method must use Object Filters, Custom CAML or a defined List View", IPLogging.LogLevelEnum.Error)
                    Throw New Exception("Invalid Filter Method selected.  Filter Method must use Object Filters, Custom CAML or a defined List View.")
                End If
        End Select

        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Validates set value for Items Returned Limit.
    ''' </summary>
    Private Sub ValidateItemsReturnedLimit()
        log.StartMethod("ValidateItemsReturnedLimit")

        If _propertyNames.Contains("Items Returned Limit") Then
            ' An empty value fails IsNumeric and throws here.
            If Not IsNumeric(_properties("Items Returned Limit")) Then
                log.WriteLog("Invalid input for Items Returned Limit.  Input must be numeric (value = " & _properties("Items Returned Limit") & ")", IPLogging.LogLevelEnum.Error)
                Throw New Exception("Invalid input for Items Returned Limit.  Input must be numeric (value = " & _properties("Items Returned Limit") & ")")
            End If
        End If

        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Perform property validation
    ''' </summary>
    Private Sub ValidateProperties()
        log.StartMethod("ValidateProperties")

        ' Make certain that the Filter Method is valid
        ValidateFilterMethod()

        ' Validate the Items Returned Limit value
        ValidateItemsReturnedLimit()

        ' Validate the Sort By Field value
        ValidateSortByField()

        ' Validate the Sort Order value
        ValidateSortOrder()

        ' Validate the Include New Items value
        ValidateIncludeNewItems()

        ' Validate the Include Updated Items value
        ValidateIncludeUpdatedItems()

        ' Make certain the combination of filter properties is valid
        ValidateNewOrUpdatedSelected()

        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Makes certain the Include New Items value is True or False
    ''' </summary>
    Private Sub ValidateIncludeNewItems()
        log.StartMethod("ValidateIncludeNewItems")

        If _propertyNames.Contains("Include New Items") Then
            ' The comparison ignores case, matching how GetPollingCAML reads the value.
            Select Case _properties("Include New Items").ToLower
                Case "true", "false"
                    'nothing to do here

                Case Else
                    log.WriteLog("Invalid input for Include New Items.  Input must be ""True"" or ""False"" (value = " & _properties("Include New Items") & ")", IPLogging.LogLevelEnum.Error)
                    Throw New Exception("Invalid input for Include New Items.  Input must be ""True"" or ""False"" (value = " & _properties("Include New Items") & ")")
            End Select
        End If

        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Makes certain either Include New Items or Include Updated Items is true
    ''' when Object Filters is used as the filter method.
    ''' </summary>
    Private Sub ValidateNewOrUpdatedSelected()
        log.StartMethod("ValidateNewOrUpdatedSelected")

        Dim NewOrUpdatedIsSelected As Boolean = False
        ' Only Object Filters needs this check, because only that method builds the
        ' Created/Modified window, and with neither option selected that window would be
        ' empty.
        Dim UsingOQF As Boolean = (_properties("Filter Method").ToLower = "object filters")

        ' If Object Queried Filters are used, verify at least one of new or updated is selected
        If UsingOQF Then
            ' Both inputs must be present. If either is missing, the check fails even when the
            ' other is "True".
            If _propertyNames.Contains("Include New Items") AndAlso _propertyNames.Contains("Include Updated Items") Then
                If _properties("Include New Items").ToLower = "true" Then NewOrUpdatedIsSelected = True
                If _properties("Include Updated Items").ToLower = "true" Then NewOrUpdatedIsSelected = True
            End If

            ' Object Filters are being used, but neither New or Updated were selected -- throw an exception
            If Not NewOrUpdatedIsSelected Then
                log.WriteLog("Either ""Include New Items"" or ""Include Updated Items"" must be set to ""True"".", IPLogging.LogLevelEnum.Error)
                Throw New Exception("Either ""Include New Items"" or ""Include Updated Items"" must be set to ""True"".")
            End If
        End If

        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Makes certain the Include Updated Items value is True or False
    ''' </summary>
    Private Sub ValidateIncludeUpdatedItems()
        log.StartMethod("ValidateIncludeUpdatedItems")

        If _propertyNames.Contains("Include Updated Items") Then
            Select Case _properties("Include Updated Items").ToLower
                Case "true", "false"
                    'nothing to do here

                Case Else
                    log.WriteLog("Invalid input for Include Updated Items.  Input must be ""True"" or ""False"" (value = " & _properties("Include Updated Items") & ")", IPLogging.LogLevelEnum.Error)
                    Throw New Exception("Invalid input for Include Updated Items.  Input must be ""True"" or ""False"" (value = " & _properties("Include Updated Items") & ")")
            End Select
        End If

        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Makes certain the value entered in Sort By Field is a valid field listed within the defined SharePoint list columns.
    ''' </summary>
    Private Sub ValidateSortByField()
        log.StartMethod("ValidateSortByField")

        If _propertyNames.Contains("Sort By Field") Then
            Dim isValid As Boolean = False

            For Each ListField As XmlNode In _objCommon.FilterableListFields
                ' This is a case-insensitive match against the same field list offered in the
                ' designer's Sort By browser.
                If ListField.Attributes("Name").Value.ToLower = _properties("Sort By Field").ToLower Then isValid = True
            Next

            If Not isValid Then
                log.WriteLog("Invalid input for Sort By Field.  Input must match a valid field in the defined list (value = " & _properties("Sort By Field") & ")", IPLogging.LogLevelEnum.Error)
                Throw New Exception("Invalid input for Sort By Field.  Input must match a valid field in the defined list (value = " & _properties("Sort By Field") & ")")
            End If
        End If

        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Verifies Sort Order is either Ascending or Descending
    ''' </summary>
    Private Sub ValidateSortOrder()
        log.StartMethod("ValidateSortOrder")

        If _propertyNames.Contains("Sort Order") Then
            Select Case _properties("Sort Order").ToLower
                Case "ascending", "descending"
                    'nothing to do here

                Case Else
                    log.WriteLog("Invalid input for Sort Order.  Input must be ""Ascending"" or ""Descending"" (value = " & _properties("Sort Order") & ")", IPLogging.LogLevelEnum.Error)
                    Throw New Exception("Invalid input for Sort Order.  Input must be ""Ascending"" or ""Descending"" (value = " & _properties("Sort Order") & ")")
            End Select
        End If

        log.EndMethod()
    End Sub

#End Region

End Class
