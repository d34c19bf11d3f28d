' Defines a workflow step that reads items from one SharePoint list and publishes them as output
' rows. At design time, Design builds an ObjectCommon from the Config settings and declares the
' inputs, the filters per readable field and the outputs. At run time, Execute first copies the
' request inputs into _properties and _propertyNames and validates them, then echoes them back as
' outputs. It then builds a view name, a CAML query and query options for GetListRecords, stores
' the resulting nodes in _items, and publishes one row per item. Config must be assigned before
' Design or Execute is called, because both read it immediately.
Imports Pellelix.IP.Common
Imports Pellelix.QuickIntegrationKit
Imports System.Xml

<PellelixObjectAttribute("Get List Item", Description:="Get items from a defined SharePoint list")> _
Public Class GetListItem
    Implements IPellelixObject

    Private log As New IPLogging("GetListItem", "IP_SharePoint")
    ''' <summary>
    ''' Connection settings and defaults; both Design and Execute read it when they build the
    ''' ObjectCommon, and AddProperties takes the default item limit from it.
    ''' </summary>
    Private _Config As SharePointConfiguration
    ''' <summary>
    ''' Item nodes returned by the last DoExecute; PublishOutput publishes nothing while this is
    ''' still Nothing.
    ''' </summary>
    Private _items As XmlNodeList = Nothing

    Private _designer As IPellelixDesigner = Nothing
    Private _request As IPellelixRequest = Nothing
    Private _response As IPellelixResponse = Nothing
    ''' <summary>
    ''' Built separately by Design and Execute, so its list metadata is fetched once per entry
    ''' point.
    ''' </summary>
    Private _objCommon As ObjectCommon 'Contains Common functions for the SharePoint Object activities
    ''' <summary>
    ''' Input names in the order the request supplied them, so outputs are published in that order.
    ''' </summary>
    Private _propertyNames As New ArrayList()
    ''' <summary>
    ''' Input values keyed by input name, filled by GetPropertyData and read by every validation and
    ''' query step.
    ''' </summary>
    Private _properties As Dictionary(Of String, String) = New Dictionary(Of String, String)

#Region " Configuration Properties "

    <PellelixConfiguration()> _
    Public Property Config() As SharePointConfiguration
        Get
            Return _Config
        End Get
        Set(ByVal Value As SharePointConfiguration)
            _Config = Value
        End Set
    End Property

#End Region

#Region " Design Functions "

    ''' <summary>
    ''' Declares one designer filter per filterable field, with choices and relations chosen by the
    ''' field's SharePoint type.
    ''' </summary>
    Private Sub AddFilters()
        log.StartMethod("AddFilters")

        'Add possible filters based on all of the readable fields in the SharePoint list
        For Each listfield As XmlNode In _objCommon.FilterableListFields
            log.WriteLog("Adding Filter: " & listfield.Attributes("Name").Value & " (" & listfield.Attributes("DisplayName").Value & ")")
            ' Booleans offer Yes/No with equality relations only, choices offer their picklist,
            ' counters and dates get numeric relations, and every other type gets all relations.
            Select Case listfield.Attributes("Type").Value.ToLower
                Case "boolean"
                    _designer.AddFilter(listfield.Attributes("Name").Value).WithListBrowser("Yes", "No").WithRelations(Relation.EqualsNotEquals)
                Case "choice"
                    Dim choices As XmlNodeList = _objCommon.SharePointDomain.GetChoices(listfield)
                    Dim choicelist As New ArrayList
                    For Each choice As XmlNode In choices
                        ' Null choice nodes are skipped, so the picklist holds only real choice
                        ' texts.
                        If Not IsNothing(choice) Then
                            log.WriteLog("Adding Filter: " & listfield.Attributes("Name").Value & " (" & listfield.Attributes("DisplayName").Value & "), Picklist Value: " & choice.InnerText)
                            choicelist.Add(choice.InnerText)
                        End If
                    Next
                    _designer.AddFilter(listfield.Attributes("Name").Value).WithListBrowser(choicelist).WithRelations(Relation.All)
                Case "counter"
                    _designer.AddFilter(listfield.Attributes("Name").Value).WithRelations(Relation.SupportedNumericRelations)
                Case "datetime"
                    _designer.AddFilter(listfield.Attributes("Name").Value).WithDateTimeBrowser().WithRelations(Relation.SupportedNumericRelations)
                Case Else
                    _designer.AddFilter(listfield.Attributes("Name").Value).WithRelations(Relation.All)
            End Select

        Next

        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Declares one output per output field, typed by its SharePoint type, then the fixed outputs
    ''' that PublishPropertiesAsOutput and PublishOutput fill.
    ''' </summary>
    Private Sub AddOutputs()
        log.StartMethod("AddOutputs")

        'Add Outputs as defined by the list/library fields for the specified site/list/library
        For Each listfield As XmlNode In _objCommon.OutputListFields
            ' Counters become numbers and datetimes become dates; every other type, including
            ' boolean, is declared as a string because PublishOutput turns booleans into Yes/No
            ' text.
            Select Case listfield.Attributes("Type").Value.ToLower
                Case "counter"
                    _designer.AddOutput(listfield.Attributes("Name").Value).AsNumber().WithDescription(listfield.Attributes("DisplayName").Value)
                Case "datetime"
                    _designer.AddOutput(listfield.Attributes("Name").Value).AsDateTime().WithDescription(listfield.Attributes("DisplayName").Value)
                Case Else
                    _designer.AddOutput(listfield.Attributes("Name").Value).AsString().WithDescription(listfield.Attributes("DisplayName").Value)
            End Select
        Next

        'Add standard outputs
        _designer.AddOutput("Filter Method").AsString().WithDescription("Method used for filtering returned items.")
        _designer.AddOutput("Custom CAML Query").AsString().WithDescription("Custom CAML Query submitted (if applicable).")
        _designer.AddOutput("SharePoint Site URL").AsString().WithDescription("SharePoint site url referenced.")
        _designer.AddOutput("Username").AsString().WithDescription("Username used to login to SharePoint.")
        _designer.AddOutput("Domain").AsString().WithDescription("Domain of username used to login to SharePoint.")
        _designer.AddOutput("List Name").AsString().WithDescription("Name of SharePoint List.")
        _designer.AddOutput("Items Returned").AsNumber().WithDescription("The number of items returned.")
        _designer.AddOutput("Items Returned Limit").AsNumber().WithDescription("The maximum number of items to be returned (if applicable).")
        _designer.AddOutput("Sort By Field").AsString().WithDescription("Field by which to sort returned items (if applicable).")
        _designer.AddOutput("Sort Order").AsString().WithDescription("Order of which to sort items (if applicable).")
        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Declares the run-time inputs whose values GetPropertyData later captures and the Validate
    ''' methods check.
    ''' </summary>
    Private Sub AddProperties()
        log.StartMethod("AddProperties")

        Dim _cols As ArrayList
        Dim FilterProperties As New ArrayList
        ' The two fixed entries must match the lowercase cases in GetQuery and
        ' ValidateFilterMethod after ToLower.
        FilterProperties.Add("Object Filters")
        FilterProperties.Add("Custom CAML")
        For Each viewname As XmlNode In _objCommon.Views
            ' The "View: " prefix, with its single space, is the format GetView parses, so
            ' changing it here breaks view lookup.
            FilterProperties.Add("View: " & viewname.Attributes("DisplayName").Value)
        Next

        ' Xml Filters
        _designer.AddInput("Filter Method"). _
            WithListBrowser(FilterProperties). _
            WithDefaultValue("Object Filters")
        _designer.AddInput("Custom CAML Query"). _
            NotRequired()

        'Max Items
        _designer.AddInput("Items Returned Limit"). _
            WithDefaultValue(_Config.MaxItemsDefault). _
            NotRequired()

        'Sort order drop-down
        _cols = New ArrayList
        ' Only filterable fields are offered for sorting, the same set ValidateSortByField checks
        ' against.
        For Each listfield As XmlNode In _objCommon.FilterableListFields
            _cols.Add(listfield.Attributes("Name").Value)
        Next
        ' Sorting is alphabetical on internal field names, for the drop-down only.
        _cols.Sort()

        _designer.AddInput("Sort By Field"). _
            WithListBrowser(_cols). _
            NotRequired()
        _designer.AddInput("Sort Order"). _
            WithListBrowser("Ascending", "Descending"). _
            WithDefaultValue("Ascending"). _
            NotRequired()

        log.EndMethod()
    End Sub

    Public Sub Design(ByVal designer As Pellelix.QuickIntegrationKit.IPellelixDesigner) Implements Pellelix.QuickIntegrationKit.IPellelixObject.Design
        log.StartMethod("Design")

        _designer = designer
        ' No request or response is passed here, unlike in Execute, because design time has
        ' neither.
        _objCommon = New ObjectCommon(_Config.SiteUrl, _Config.List, _Config.Username, _Config.Password, _Config.Domain)

        AddProperties()
        AddFilters()
        AddOutputs()

        log.EndMethod()

    End Sub

#End Region

#Region " Execute Functions "

    ''' <summary>
    ''' Calls GetListRecords with the list name, view name, CAML query, an empty fourth argument,
    ''' the item limit and the query options, and keeps the result for PublishOutput.
    ''' </summary>
    Public Sub DoExecute()
        log.StartMethod("DoExecute")
        _items = _objCommon.SharePointDomain.GetListRecords(_Config.List, GetView(), GetQuery(), String.Empty, GetItemsReturnedLimit(), GetQueryOptions())
        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Binds the response to the log first so messages written by later steps can reach it.
    ''' </summary>
    Public Sub Execute(ByVal request As Pellelix.QuickIntegrationKit.IPellelixRequest, ByVal response As Pellelix.QuickIntegrationKit.IPellelixResponse) Implements Pellelix.QuickIntegrationKit.IPellelixObject.Execute
        log.QIKResponse = response
        log.StartMethod("Execute")

        _request = request
        _response = response

        _objCommon = New ObjectCommon(_Config.SiteUrl, _Config.List, _Config.Username, _Config.Password, _Config.Domain, _request, _response)

        ' The order matters: inputs must be captured before validation, and validation throws
        ' before anything is published or queried.
        GetPropertyData()
        ValidateProperties()
        PublishPropertiesAsOutput()
        DoExecute()
        PublishOutput()

        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Returns 0 when no limit input was supplied; otherwise it converts the value, e.g. "25"
    ''' becomes 25, which ValidateItemsReturnedLimit has already checked to be numeric.
    ''' </summary>
    Private Function GetItemsReturnedLimit() As Integer
        log.StartMethod("GetItemsReturnedLimit")
        Dim _limit As Integer = 0

        If _propertyNames.Contains("Items Returned Limit") Then
            _limit = CInt(_properties.Item("Items Returned Limit"))
        End If

        log.WriteLog("Result = " & _limit)
        log.EndMethod()
        Return _limit
    End Function

    ''' <summary>
    ''' Copies every input into both collections; Dictionary.Add throws ArgumentException if a name
    ''' is already present.
    ''' </summary>
    Private Sub GetPropertyData()
        log.StartMethod("GetPropertyData")

        For Each propertyname As String In _request.Inputs.Names
            log.WriteLog("Capturing property data for property: " & propertyname)
            Dim _pvalue As String = _request.Inputs(propertyname).AsString
            _properties.Add(propertyname, _pvalue)
            _propertyNames.Add(propertyname)
            log.WriteLog("Property data = " & _pvalue)
        Next

        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Gets a CAML statement based on the specified filter method
    ''' </summary>
    ''' <returns>CAML Statement</returns>
    Private Function GetQuery() As String
        log.StartMethod("GetQuery")
        Dim _query As String = String.Empty

        'Get query based on user inputs
        Select Case _properties.Item("Filter Method").ToLower()
            Case "object filters"
                ' The order-by clause is placed before the filter clause in the CAML string passed
                ' to GetListRecords.
                _query = _objCommon.GetCAMLOrderByFromProperties() + _objCommon.GetCAMLQueryFromFilters()
            Case "custom caml"
                _query = _properties.Item("Custom CAML Query")
        End Select

        log.WriteLog("Result = " & _query)
        log.EndMethod()
        Return _query
    End Function

    Private Function GetQueryOptions() As String
        log.StartMethod("GetQueryOptions")
        ' Recursive scope includes items inside folders, dates come back in UTC, and user fields
        ' are returned expanded; PublishOutput converts these UTC dates to local time.
        Dim _queryoptions As String = "<ViewAttributes Scope='Recursive' />" & _
            "<DateInUtc>True</DateInUtc>" & _
            "<ExpandUserField>True</ExpandUserField>"

        log.WriteLog("Result = " & _queryoptions)
        log.EndMethod()
        Return _queryoptions
    End Function

    ''' <summary>
    ''' Turns a "View: &lt;display name&gt;" filter method into the view's internal name, or returns
    ''' an empty string when the method names no view or no view matches.
    ''' </summary>
    Private Function GetView() As String
        log.StartMethod("GetView")
        Dim returnView As String = String.Empty
        Dim view As String

        ' InStr is 1-based, so a result of 1 means the lowercase method begins with "view:".
        If _propertyNames.Contains("Filter Method") AndAlso
            InStr(_properties.Item("Filter Method").ToLower(), "view:") = 1 Then
            ' Keeps everything after the first space; for "View: All Items", the length is 15 and
            ' the space is at 6, so the right 9 characters give "All Items".
            view = Microsoft.VisualBasic.Right(_properties.Item("Filter Method"), _
                                               Microsoft.VisualBasic.Len(_properties.Item("Filter Method")) - Microsoft.VisualBasic.InStr(_properties.Item("Filter Method"), " "))

            For Each listView As XmlNode In _objCommon.Views
                ' The comparison is case-sensitive, and if several views share the display name,
                ' the last one wins.
                If listView.Attributes("DisplayName").Value = view Then
                    returnView = listView.Attributes("Name").Value
                End If
            Next
        End If

        log.WriteLog("Result = " & returnView)
        log.EndMethod()
        Return returnView
    End Function


    ''' <summary>
    ''' Publishes the item count, then one row per item, with a value for each output field taken
    ''' from the matching item attribute.
    ''' </summary>
    Private Sub PublishOutput()
        log.StartMethod("PublishOutput")

        If Not IsNothing(_items) Then
            log.WriteLog("Publishing Items Returned (value = " & _items.Count & ")")
            _response.Publish("Items Returned", _items.Count)
            For Each listitem As XmlNode In _items
                ' Each item node is expected to carry an ows_ID attribute for this log line.
                log.WriteLog("Publishing Output for row ID: " & listitem.Attributes("ows_ID").Value)
                Dim returnrow As New Dictionary(Of String, Object)
                For Each objectfield As XmlNode In _objCommon.OutputListFields
                    Dim _retValue As String = String.Empty
                    Dim attr As XmlAttribute
                    For Each attr In listitem.Attributes
                        ' Item attributes are named "ows_" plus the internal field name; e.g.
                        ' field "Title" matches attribute "ows_Title" case-insensitively. If no
                        ' attribute matches, the field is published as an empty string.
                        If attr.Name.ToLower() = "ows_" & objectfield.Attributes("Name").Value.ToLower() Then
                            _retValue = attr.Value
                            Select Case objectfield.Attributes("Type").Value.ToLower
                                Case "boolean"
                                    ' Only "1" maps to Yes; any other value present, such as "0",
                                    ' becomes No.
                                    If _retValue = "1" Then
                                        _retValue = "Yes"
                                    Else
                                        _retValue = "No"
                                    End If
                                Case "datetime"
                                    ' The serialized date is first converted to a standard form,
                                    ' then shifted from UTC to local time, which matches the
                                    ' DateInUtc option sent with the query.
                                    Dim dateVal As Date = _objCommon.ConvertDateTimeUTCToLocal(_objCommon.ConvertDateTimeSerializedToStandard(_retValue))
                                    _retValue = dateVal.ToString
                                Case "file", "user", "lookup"
                                    ' File, user and lookup values go through
                                    ' StripFieldLookupReference before publishing.
                                    _retValue = _objCommon.StripFieldLookupReference(_retValue)
                            End Select
                        End If
                    Next
                    log.WriteLog("   Publishing Field: " & objectfield.Attributes("Name").Value & " (value = " & _retValue & ")")

                    ' If two output fields share a name, Add throws on the second one, which is
                    ' logged and skipped, so the row keeps the first value.
                    Try
                        returnrow.Add(objectfield.Attributes("Name").Value, _retValue)
                    Catch ex As Exception

                        log.WriteLog("Exception trapped: " & ex.Message & "(Name = " & objectfield.Attributes("Name").Value & ", DisplayName = " & objectfield.Attributes("DisplayName").Value & ")")
                    End Try
                Next
                _response.Publish(returnrow)
            Next
        End If

        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Echoes each captured input as an output of the same name, which fills outputs such as Filter
    ''' Method and Sort Order that AddOutputs declares.
    ''' </summary>
    Private Sub PublishPropertiesAsOutput()
        log.StartMethod("PublishPropertiesAsOutput")
        For _i As Integer = 0 To _propertyNames.Count() - 1
            log.WriteLog(_propertyNames(_i) & " = " & _properties.Item(CStr(_propertyNames(_i))))
            _response.Publish(CStr(_propertyNames(_i)), _properties.Item(CStr(_propertyNames(_i))))
        Next
        log.EndMethod()
    End Sub

#End Region

#Region " Validation "

    Private Sub ValidateFilterMethod()
        log.StartMethod("ValidateFilterMethod")
        ' "object filters" needs nothing more, "custom caml" needs a non-empty query, and anything
        ' else must start with "view:"; the view name itself is resolved only later by GetView.
        Select Case _properties.Item("Filter Method").ToLower()
            Case "object filters"
            Case "custom caml"
                If _properties.Item("Custom CAML Query") = String.Empty Then
                    log.WriteLog("Custom CAML Query must be populated when using 'Custom CAML' Filter Method", IPLogging.LogLevelEnum.Error)
                    Throw New Exception("Custom CAML Query must be populated when using 'Custom CAML' Filter Method.")
                End If
            Case Else
                If InStr(_properties.Item("Filter Method").ToLower(), "view:") <> 1 Then
                    log.WriteLog("Invalid Filter Method selected.  Filter Method must use Object Filters, Custom CAML or a defined List View", IPLogging.LogLevelEnum.Error)
                    Throw New Exception("Invalid Filter Method selected.  Filter Method must use Object Filters, Custom CAML or a defined List View.")
                End If
        End Select
        log.EndMethod()
    End Sub

    Private Sub ValidateItemsReturnedLimit()
        log.StartMethod("ValidateItemsReturnedLimit")
        ' An absent limit is allowed; a present one must pass IsNumeric, so that the CInt in
        ' GetItemsReturnedLimit receives a numeric string.
        If _propertyNames.Contains("Items Returned Limit") Then
            If Not IsNumeric(_properties.Item("Items Returned Limit")) Then
                log.WriteLog("Invalid input for Items Returned Limit.  Input must be numeric (value = " & _properties.Item("Items Returned Limit") & ")", IPLogging.LogLevelEnum.Error)
                Throw New Exception("Invalid input for Items Returned Limit.  Input must be numeric (value = " & _properties.Item("Items Returned Limit") & ")")
            End If
        End If

        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Each check throws on its first failure, so later checks do not run after an earlier one
    ''' fails.
    ''' </summary>
    Private Sub ValidateProperties()
        log.StartMethod("ValidateProperties")

        ValidateFilterMethod()
        ValidateItemsReturnedLimit()
        ValidateSortByField()
        ValidateSortOrder()

        log.EndMethod()
    End Sub

    Private Sub ValidateSortByField()
        log.StartMethod("ValidateSortByField")

        'If sort by field was option used, verify that the field is a valid existing field
        If _propertyNames.Contains("Sort By Field") Then
            Dim _fieldValid As Boolean = False
            For Each listfield As XmlNode In _objCommon.FilterableListFields
                ' The match is case-insensitive against the same filterable fields offered in the
                ' Sort By Field drop-down.
                If listfield.Attributes("Name").Value.ToLower() = _properties.Item("Sort By Field").ToLower() Then
                    _fieldValid = True
                End If
            Next
            If _fieldValid = False Then
                log.WriteLog("Invalid input for Sort By Field.  Input must match a valid field in the defined list (value = " & _properties.Item("Sort By Field") & ")", IPLogging.LogLevelEnum.Error)
                Throw New Exception("Invalid input for Sort By Field.  Input must match a valid field in the defined list (value = " & _properties.Item("Sort By Field") & ")")
            End If
        End If
        log.EndMethod()
    End Sub

    Private Sub ValidateSortOrder()
        log.StartMethod("ValidateSortOrder")

        If _propertyNames.Contains("Sort Order") Then
            ' Only "Ascending" or "Descending", in any letter case, is accepted; an absent Sort
            ' Order input is not checked.
            Select Case _properties.Item("Sort Order").ToLower()
                Case "ascending"
                Case "descending"
                Case Else
                    log.WriteLog("Invalid input for Sort Order.  Input must be ""Ascending"" or ""Descending"" (value = " & _properties.Item("Sort Order") & ")", IPLogging.LogLevelEnum.Error)
                    Throw New Exception("Invalid input for Sort Order.  Input must be ""Ascending"" or ""Descending"" (value = " & _properties.Item("Sort Order") & ")")
            End Select
        End If

        log.EndMethod()
    End Sub

#End Region

End Class
