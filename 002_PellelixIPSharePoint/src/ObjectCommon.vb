' Wraps one SharePoint list for a request. The constructors load the list's details, field sets
' and views through a SharepointDomain. The methods then turn the request's inputs, filters and
' sort settings into CAML text: a single-method Batch, a Where query and an OrderBy. Each input or
' filter is matched to a list field by internal name, and that field's Type decides how the value
' is written: yes/no as 1 or 0, dates in a serialized form, anything else XML-escaped. Smaller
' helpers convert date forms, split and relativize URLs, find a free file path and strip a lookup
' prefix. Every method brackets its work with StartMethod and EndMethod on one shared logger.
Imports Pellelix
Imports Pellelix.QuickIntegrationKit
Imports Pellelix.IP.Common
Imports System.xml
Imports System.Text.RegularExpressions


''' <summary>
''' All state is set by a constructor through GetSharePointListDetails. Only the second constructor
''' stores the request and response, and the CAML builders read _request without a check, so they
''' need that constructor.
''' </summary>
Public Class ObjectCommon
#Region " Sub-Routines and Functions "
#Region " Public Class-Level Variables "
    ''' <summary>
    ''' One logger serves the whole instance. Each method calls StartMethod first and EndMethod
    ''' last, so an exception in between means EndMethod is never called.
    ''' </summary>
    Private log As New Pellelix.IP.Common.IPLogging("ObjectCommon", "IP_SharePoint")
#End Region

#Region "Private Class-Level Variables "
    ''' <summary>
    ''' Stays Nothing after the first constructor.
    ''' </summary>
    Private _request As IPellelixRequest
    Private _response As IPellelixResponse
    Private _list As String
    Private _listDetails As Xml.XmlNode
    ''' <summary>
    ''' Holds every field of the list. GetFieldByName and GetFieldByDisplayName search only this
    ''' set, not the filterable, output or updateable subsets.
    ''' </summary>
    Private _listFields As Xml.XmlNodeList
    Private _filterableListFields As Xml.XmlNodeList
    Private _outputListFields As Xml.XmlNodeList
    Private _updateableListFields As Xml.XmlNodeList
    Private _views As Xml.XmlNodeList
    ''' <summary>
    ''' Besides loading the list, this supplies the SiteUrl that GetRelativeFilePathFromUrl and
    ''' GetRelativeFolderFromUrl remove from URLs.
    ''' </summary>
    Private _spDomain As SharepointDomain
#End Region

#Region "Class-Level Properties "
    Public Property List() As String
        Get
            Return _list
        End Get
        Set(ByVal value As String)
            _list = value
        End Set
    End Property
    Public Property ListDetails() As XmlNode
        Get
            Return _listDetails
        End Get
        Set(ByVal value As XmlNode)
            _listDetails = value
        End Set
    End Property
    Public Property ListFields() As XmlNodeList
        Get
            Return _listFields
        End Get
        Set(ByVal value As XmlNodeList)
            _listFields = value
        End Set
    End Property
    Public Property FilterableListFields() As XmlNodeList
        Get
            Return _filterableListFields
        End Get
        Set(ByVal value As XmlNodeList)
            _filterableListFields = value
        End Set
    End Property
    Public Property UpdateableListFields() As XmlNodeList
        Get
            Return _updateableListFields
        End Get
        Set(ByVal value As XmlNodeList)
            _updateableListFields = value
        End Set
    End Property
    ''' <summary>
    ''' Has no store of its own and returns the updateable set, so assigning UpdateableListFields
    ''' also changes what this returns.
    ''' </summary>
    Public ReadOnly Property CreateableListFields() As XmlNodeList
        Get
            Return _updateableListFields
        End Get
    End Property
    Public Property OutputListFields() As XmlNodeList
        Get
            Return _outputListFields
        End Get
        Set(ByVal value As XmlNodeList)
            _outputListFields = value
        End Set
    End Property
    Public Property SharePointDomain() As SharepointDomain
        Get
            Return _spDomain
        End Get
        Set(ByVal value As SharepointDomain)
            _spDomain = value
        End Set
    End Property
    Public Property Views() As XmlNodeList
        Get
            Return _views
        End Get
        Set(ByVal value As XmlNodeList)
            _views = value
        End Set
    End Property
#End Region

#Region " Class Instantiation/Destruction "
    ''' <summary>
    ''' Loads the list without a request or response. The logger gets no response, and the CAML
    ''' builders, which read _request, cannot be used on this instance.
    ''' </summary>
    Sub New(ByVal SiteUrl As String, ByVal List As String, ByVal Username As String, ByVal Password As String, _
    ByVal Domain As String)

        GetSharePointListDetails(SiteUrl, List, Username, Password, Domain)

    End Sub

    Sub New(ByVal SiteUrl As String, ByVal List As String, ByVal Username As String, ByVal Password As String, _
    ByVal Domain As String, ByVal request As Pellelix.QuickIntegrationKit.IPellelixRequest, _
    ByVal response As Pellelix.QuickIntegrationKit.IPellelixResponse)

        '-----
        'Store the request and response objeccts
        '-----
        _request = request
        _response = response
        '-----
        'Set the response on the logging object
        '-----
        log.QIKResponse = _response

        ' Runs after the logger has its response, so the loading steps log with the response
        ' already set.
        GetSharePointListDetails(SiteUrl, List, Username, Password, Domain)

    End Sub
#End Region

#Region " Class Methods "
    ''' <summary>
    ''' ToUniversalTime treats a value of unspecified kind as local time; a value already marked UTC
    ''' is returned unchanged.
    ''' </summary>
    Public Function ConvertDateTimeLocalToUTC(ByVal original As DateTime) As DateTime
        log.StartMethod("ConvertDateTimeLocalToUTC")

        Dim result As New DateTime
        log.WriteLog("Local DateTime = " & original.ToString)
        result = original.ToUniversalTime
        log.WriteLog("UTC DateTime = " & result.ToString)

        ConvertDateTimeLocalToUTC = result

        log.EndMethod()
    End Function
    Public Function ConvertDateTimeSerializedToStandard(ByVal original As String) As DateTime
        log.StartMethod("ConvertDateTimeSerializedToStandard")

        log.WriteLog("Serialized DateTime = " & original)
        ' Removes every Z and T, which turns the serialized form (T between date and time) into
        ' date, space, time. CDate then parses that under the current culture; no time-zone shift
        ' is applied and the result's kind is not UTC.
        Dim result As DateTime = CDate(Replace(Replace(original, "Z", String.Empty), "T", " "))
        log.WriteLog("Standard DateTime = " & result.ToString)

        ConvertDateTimeSerializedToStandard = result

        log.EndMethod()
    End Function
    ''' <summary>
    ''' Writes year-month-day, a literal T, 24-hour time and a literal Z without converting the
    ''' value. GetCAMLBatchFromProperties converts to UTC before calling, while
    ''' GetCAMLQueryFromFilters passes the filter date as parsed.
    ''' </summary>
    Public Function ConvertDateTimeStandardToSerialized(ByVal original As DateTime) As String
        log.StartMethod("ConvertDateTimeStandardToSerialized")

        Dim result As String = String.Empty
        log.WriteLog("Standard DateTime = " & original.ToString)
        ' T and Z are not custom format specifiers, so Format copies them as plain text.
        result = Format(original, "yyyy-MM-ddTHH:mm:ssZ")
        log.WriteLog("Serialized DateTime = " & result)

        ConvertDateTimeStandardToSerialized = result

        log.EndMethod()
    End Function
    ''' <summary>
    ''' ToLocalTime treats a value of unspecified kind as UTC; a value already marked local is
    ''' returned unchanged.
    ''' </summary>
    Public Function ConvertDateTimeUTCToLocal(ByVal original As DateTime) As DateTime
        log.StartMethod("ConvertDateTimeUTCToLocal")

        Dim result As New DateTime
        log.WriteLog("UTC DateTime = " & original.ToString)
        result = original.ToLocalTime
        log.WriteLog("Local DateTime = " & result.ToString)

        ConvertDateTimeUTCToLocal = result

        log.EndMethod()
    End Function
    ''' <summary>
    ''' Builds one CAML Method element, always with ID 1, from the operation and the request's
    ''' inputs. The operation is matched case-insensitively and must not be Nothing, since ToLower
    ''' is called on it.
    ''' </summary>
    Public Function GetCAMLBatchFromProperties(ByVal operation As String) As String
        log.StartMethod("GetCAMLBatchFromProperties")

        Dim result As String = String.Empty
        Dim fld As XmlNode
        Dim input As KeyValuePair(Of String, IRuntimeValue)
        Dim value As String

        '-----
        'Build CAML Batch based on provided Operation
        '-----
        Select Case operation.ToLower
            Case "delete"
                '-----
                'Build the Delete method
                '-----
                result = result + "<Method ID='1' Cmd='Delete'>"
            Case "new"
                '-----
                'Build the New method
                '-----
                result = result + "<Method ID='1' Cmd='New'>"
            Case "update"
                '-----
                'Build the Update method
                '-----
                result = result + "<Method ID='1' Cmd='Update'>"
        End Select
        '-----
        'Add fields for update operations
        '-----
        If _request.Inputs.Count > 0 Then
            ' Inputs are written in the order the request holds them. An input whose key matches
            ' no list field is skipped, and only GetFieldByName's Information log records that.
            For Each input In _request.Inputs
                fld = GetFieldByName(input.Key)
                value = input.Value.AsString
                If Not IsNothing(fld) Then
                    If value = String.Empty Then
                        'Provide Blank for provided but empty field
                        result = result & "<Field Name='" & fld.Attributes("Name").Value & "'></Field>"
                    Else
                        '-----
                        'Validate that value matches data type of field in SharePoint list
                        '-----
                        Select Case fld.Attributes("Type").Value.ToLower
                            Case "boolean"
                                result = result & "<Field Name='" & fld.Attributes("Name").Value & "'>"
                                ' Only "yes", in any case, becomes 1; every other text, including
                                ' "true", becomes 0.
                                If value.ToLower = "yes" Then
                                    result = result & "1"
                                Else
                                    result = result & "0"
                                End If
                                result = result & "</Field>"
                            Case "datetime"
                                ' The input is parsed by CDate, treated as local time, converted
                                ' to UTC, serialized and escaped. Text that CDate cannot parse
                                ' throws here, and the whole batch fails.
                                result = result & "<Field Name='" & fld.Attributes("Name").Value & "'>" _
                                & ReplaceXMLSpecialCharacters(ConvertDateTimeStandardToSerialized(ConvertDateTimeLocalToUTC( _
                                CDate(input.Value.AsString)))) & "</Field>"
                            Case Else
                                ' Any other field type is written as the escaped text, with no
                                ' check against the type.
                                result = result & "<Field Name='" & fld.Attributes("Name").Value & "'>" _
                                & ReplaceXMLSpecialCharacters(input.Value.AsString) & "</Field>"
                        End Select
                    End If
                End If
            Next
        End If

        ' The closing tag is added after all fields, whatever the operation was.
        result = result + "</Method>"

        log.WriteLog("Result = " & result)

        GetCAMLBatchFromProperties = result

        log.EndMethod()
    End Function
    ''' <summary>
    ''' Maps a filter's relation to the opening CAML element that GetCAMLQueryFromFilters wraps
    ''' around the field and value. A relation not listed here leaves the result empty.
    ''' </summary>
    Private Function GetCAMLOperatorFromFilterRelation(ByVal filter As IFilterCriteria) As String
        log.StartMethod("GetCAMLOperatorFromFilterRelation")

        Dim result As String = String.Empty

        '-----
        'Determine the base CAML Operator from the Relation property of the provided filter
        '-----
        Select Case filter.Relation
            Case Relation.Equal
                result = "<Eq>"
            Case Relation.NotEqual
                result = "<Neq>"
            Case Relation.Contains
                result = "<Contains>"
            Case Relation.StartsWith
                result = "<BeginsWith>"
            Case Relation.DoesNotStartWith
                ' CAML has no negated BeginsWith: below the value here, or from the next prefix
                ' up, added by GetCAMLQueryFromFilters.
                result = "<Lt>"
            Case Relation.GreaterThan
                result = "<Gt>"
            Case Relation.GreaterThanOrEqual
                result = "<Geq>"
            Case Relation.LessThan
                result = "<Lt>"
            Case Relation.LessThanOrEqual
                result = "<Leq>"
        End Select

        log.WriteLog("Result = " & result)

        GetCAMLOperatorFromFilterRelation = result

        log.EndMethod()
    End Function
    ''' <summary>
    ''' Returns an empty string when the request has no "Sort By Field" input, so callers get no
    ''' OrderBy element at all.
    ''' </summary>
    Public Function GetCAMLOrderByFromProperties() As String
        log.StartMethod("GetCAMLOrderByFromProperties")

        Dim result As String = String.Empty

        '-----
        'Determine CAML Order By statement and value from properties
        '-----
        If _request.Inputs.Contains("Sort By Field") Then
            ' The sort field's text is used as the FieldRef name exactly as given; it is not
            ' looked up among the list fields.
            result = result + "<OrderBy><FieldRef Name='" + _request.Inputs("Sort By Field").AsString + "'"
            If _request.Inputs.Contains("Sort Order") Then
                ' Only "descending", in any case, sorts descending; any other text, or a missing
                ' "Sort Order", sorts ascending.
                If _request.Inputs("Sort Order").AsString.ToLower = "descending" Then
                    result = result + " Ascending='False' /></OrderBy>"
                Else
                    result = result + " Ascending='True' /></OrderBy>"
                End If
            Else
                result = result + " Ascending='True' /></OrderBy>"
            End If
        End If

        log.WriteLog("Result = " & result)

        GetCAMLOrderByFromProperties = result

        log.EndMethod()
    End Function
    ''' <summary>
    ''' Turns every request filter into a CAML comparison on its list field and joins them with And
    ''' under one Where. With no filters the result is an empty string, not an empty Where.
    ''' </summary>
    Public Function GetCAMLQueryFromFilters() As String
        log.StartMethod("GetCAMLQueryFromFilters")

        Dim result As String = String.Empty
        Dim filterCount As Integer = 0
        Dim fld As Xml.XmlNode
        Dim filter As IFilterCriteria
        Dim filterCamlExp As String
        Dim filterOperator As String
        Dim filterCloser As String
        Dim filterValue As String

        If _request.Filters.Count > 0 Then
            For Each filter In _request.Filters
                ' filterCount counts only filters that add text. It is raised here and lowered
                ' again below when a filter adds nothing.
                filterCount = filterCount + 1
                log.WriteLog("Processing Filter: " & filter.Name & " (value = " & filter.Value.AsString & ")")
                ' The field's Type attribute selects the branch below, and its Name and Type are
                ' written into the CAML.
                fld = GetFieldByName(filter.Name)

                '-----
                'Derive the CAML operator from the filter Relation
                '-----
                filterOperator = GetCAMLOperatorFromFilterRelation(filter)
                '-----
                'Build a closing CAML operator by just adding a "/" character to the original opening CAML operator
                '-----
                filterCloser = filterOperator.Insert(1, "/")
                '-----
                'Initialize the Sub-CAML expression for the filter
                '-----
                filterValue = String.Empty
                ' The closer above is made by inserting "/" after the first character, so <Geq>
                ' gives </Geq>.
                filterCamlExp = String.Empty

                '-----
                'Validate that value matches data type of field in SharePoint list
                '-----
                Select Case fld.Attributes("Type").Value.ToLower
                    Case "boolean"
                        If filter.Value.AsString.ToLower = "yes" Then
                            filterCamlExp = filterOperator & "<FieldRef Name='" & fld.Attributes("Name").Value & "' /><Value Type='" & fld.Attributes("Type").Value & "'>1</Value>" & filterCloser
                        Else
                            filterCamlExp = filterOperator & "<FieldRef Name='" & fld.Attributes("Name").Value & "' /><Value Type='" & fld.Attributes("Type").Value & "'>0</Value>" & filterCloser
                        End If
                    Case "datetime"
                        ' A value that is not a date leaves filterCamlExp empty, so this filter
                        ' adds nothing to the query and is not counted.
                        If IsDate(filter.Value.AsString) Then
                            ' The date is serialized as parsed, with no conversion to UTC.
                            filterValue = ReplaceXMLSpecialCharacters(ConvertDateTimeStandardToSerialized(CDate(filter.Value.AsString)))
                            filterCamlExp = filterOperator & "<FieldRef Name='" & fld.Attributes("Name").Value & "' /><Value Type='DateTime' IncludeTimeValue='TRUE'>" & filterValue & "</Value>" & filterCloser
                        End If
                    Case Else
                        filterValue = ReplaceXMLSpecialCharacters(filter.Value.AsString)
                        filterCamlExp = filterOperator & "<FieldRef Name='" & fld.Attributes("Name").Value & "' /><Value Type='" & fld.Attributes("Type").Value & "'>" & filterValue & "</Value>" & filterCloser
                        If filter.Relation = Relation.DoesNotStartWith AndAlso filterValue <> String.Empty Then
                            ' Builds the next prefix by lowercasing the last character and raising
                            ' it by one code point. For example, "abc" gives "abd", so the result
                            ' is Or(Lt abc, Geq abd). Because the lowercasing happens first, "ABC"
                            ' gives "ABd".
                            filterValue = ReplaceXMLSpecialCharacters(Left(filter.Value.AsString, Len(filter.Value.AsString) - 1) & ChrW(AscW(LCase(Right(filter.Value.AsString, 1))) + 1))
                            filterCamlExp = "<Or>" & filterCamlExp & "<Geq><FieldRef Name='" & fld.Attributes("Name").Value & "' /><Value Type='" & fld.Attributes("Type").Value & "'>" & filterValue & "</Value></Geq></Or>"
                        End If
                End Select
                result = result + filterCamlExp
                ' Worked case: if the first filter is a date field whose value is not a date,
                ' filterCount falls back to 0. The next filter then counts as the first and is not
                ' wrapped in And.
                If filterCamlExp = String.Empty Then filterCount = filterCount - 1

                '-----
                'Check if more than one filter
                '-----
                If filterCount > 1 AndAlso filterCamlExp <> String.Empty Then
                    ' Each filter that adds to the query, from the second one on, wraps everything
                    ' built so far, so every And holds exactly two children. Three filters A, B, C
                    ' give <And><And>A B</And>C</And>.
                    result = "<And>" + result + "</And>"
                End If
            Next
            ' The Where wraps the whole And chain once, after the loop.
            result = "<Where>" + result + "</Where>"
        End If

        log.WriteLog("Result = " & result)

        GetCAMLQueryFromFilters = result

        log.EndMethod()
    End Function
    ''' <summary>
    ''' Compares display names case-insensitively and scans every field, so with duplicates the last
    ''' match wins. Returns Nothing when no field matches.
    ''' </summary>
    Public Function GetFieldByDisplayName(ByVal fieldDisplayName As String) As XmlNode
        log.StartMethod("GetFieldByDisplayName")

        log.WriteLog("Retrieving field based on 'DisplayName' attribute: " & fieldDisplayName)
        Dim result As Xml.XmlNode = Nothing
        For Each field As XmlNode In _listFields
            If field.Attributes("DisplayName").Value.ToLower = fieldDisplayName.ToLower Then
                result = field
            End If
        Next
        If Not IsNothing(result) Then
            log.WriteLog("Result = " & result.OuterXml)
        Else
            log.WriteLog("Result = Unable to identify field based on 'DisplayName' attribute", IPLogging.LogLevelEnum.Information)
        End If

        GetFieldByDisplayName = result

        log.EndMethod()
    End Function
    ''' <summary>
    ''' Same search as GetFieldByDisplayName, but on the internal Name attribute. Every field lookup
    ''' in the CAML builders goes through here.
    ''' </summary>
    Public Function GetFieldByName(ByVal fieldName As String) As XmlNode
        log.StartMethod("GetFieldByName")

        log.WriteLog("Retrieving field based on 'Name' attribute: " & fieldName)
        Dim result As Xml.XmlNode = Nothing
        For Each field As XmlNode In _listFields
            If field.Attributes("Name").Value.ToLower = fieldName.ToLower Then
                result = field
            End If
        Next
        If Not IsNothing(result) Then
            log.WriteLog("Result = " & result.OuterXml)
        Else
            log.WriteLog("Result = Unable to identify field based on 'Name' attribute", IPLogging.LogLevelEnum.Information)
        End If

        GetFieldByName = result

        log.EndMethod()
    End Function
    Public Function GetFilenameFromUrl(ByVal url As String) As String
        log.StartMethod("GetFilenameFromUrl")

        Dim result As String
        log.WriteLog("Url = " & url)
        ' InStrRev gives the position of the last "/", or 0 when there is none. For "a/b/c.txt"
        ' (length 9, slash at 4), Right keeps 5 characters, "c.txt"; a URL without a slash comes
        ' back whole.
        result = Right(url, Len(url) - InStrRev(url, "/"))
        log.WriteLog("Result = " & result)

        GetFilenameFromUrl = result


        log.EndMethod()
    End Function
    Public Function GetFolderUrlFromUrl(ByVal url As String) As String
        log.StartMethod("GetFolderUrlFromUrl")

        Dim result As String
        log.WriteLog("Url = " & url)
        ' Keeps everything up to and including the last "/": "a/b/c.txt" gives "a/b/", and a URL
        ' without a slash gives an empty string.
        result = Left(url, InStrRev(url, "/"))
        log.WriteLog("Result = " & result)

        GetFolderUrlFromUrl = result

        log.EndMethod()

    End Function
    Public Function GetRelativeFilePathFromUrl(ByVal url As String) As String
        log.StartMethod("GetRelativeFilePathFromUrl")

        log.WriteLog("Url = " & url)
        Dim result As String
        ' Replace removes every occurrence of SiteUrl, compared case-sensitively, which leaves the
        ' part after the site.
        result = Replace(url, _spDomain.SiteUrl, "")
        log.WriteLog("Result = " & result)

        GetRelativeFilePathFromUrl = result

        log.EndMethod()
    End Function
    ''' <summary>
    ''' Works exactly like GetRelativeFilePathFromUrl, on a folder URL.
    ''' </summary>
    Public Function GetRelativeFolderFromUrl(ByVal folderUrl As String) As String
        log.StartMethod("GetRelativeFolderFromUrl")

        Dim result As String
        log.WriteLog("Folder Url = " & folderUrl)
        result = Replace(folderUrl, _spDomain.SiteUrl, "")
        log.WriteLog("Result = " & result)

        GetRelativeFolderFromUrl = result

        log.EndMethod()
    End Function
    Private Sub GetSharePointListDetails(ByVal SiteUrl As String, ByVal List As String, ByVal Username As String, ByVal Password As String, _
        ByVal Domain As String)
        ' Order matters here. The SharepointDomain must exist before any lookup, and the list node
        ' from GetList feeds the details and the four field sets. Views are fetched separately by
        ' list name. Any failure here propagates out of the constructor.
        log.StartMethod("GetSharePointListDetails")

        '-----
        'Create an instance of the SharePointDomain class
        '-----
        _spDomain = New SharepointDomain(SiteUrl, Username, Password, Domain)
        '-----
        'Store the name of the list
        '-----
        _list = List
        '-----
        'Retrieve the specific list
        '-----
        Dim splist As XmlNode = _spDomain.GetList(_list)
        '-----
        'Retrieve the details of the list
        '-----
        _listDetails = _spDomain.GetListDetails(splist)
        '-----
        'Retrieve all fields from the list
        '-----
        _listFields = _spDomain.GetListFields(splist)
        '-----
        'Retrieve Filterable fields from the list
        '-----
        _filterableListFields = _spDomain.GetListFieldsForFilter(splist)
        '-----
        'Retrieve Output fields from the list
        '-----
        _outputListFields = _spDomain.GetListFieldsForOutput(splist)
        '-----
        'Retrieve Updateable fields from the list
        '-----
        _updateableListFields = _spDomain.GetListFieldsForUpdate(splist)
        '-----
        'Retrieve views for the specific list
        '-----
        _views = _spDomain.GetListViews(_spDomain.GetViewCollection(List))

        log.EndMethod()
    End Sub
    ''' <summary>
    ''' Returns the path unchanged when no file exists there. Otherwise it tries "name (2).ext",
    ''' "name (3).ext" and so on until one is free; for example, "report.pdf" becomes "report
    ''' (2).pdf" when only the original exists.
    ''' </summary>
    Public Function GetUniqueFilePath(ByVal filePath As String) As String
        log.StartMethod("GetUniqueFilePath")

        log.WriteLog("File Path = " & filePath)
        Dim result As String = filePath
        ' Numbering starts at 2, so the original counts as the first copy.
        Dim counter As Integer = 2
        Dim fi As New IO.FileInfo(filePath)
        Dim nfi As New IO.FileInfo(filePath)
        '-----
        'Update the file name until the file doesn't exist
        '-----
        While (nfi.Exists)
            log.WriteLog(nfi.FullName & " exists")
            ' Every candidate is built from the original fi, not from the previous candidate, so
            ' suffixes do not pile up. A file without an extension gets the suffix at the end of
            ' its name.
            nfi = New IO.FileInfo(Left(fi.FullName, Len(fi.FullName) - Len(fi.Extension)) & " (" & counter & ")" & fi.Extension)
            counter = counter + 1
        End While
        ' Only a changed candidate replaces the input, and then as nfi's full absolute path.
        If fi.FullName <> nfi.FullName Then
            result = nfi.FullName
        End If

        log.WriteLog("Result = " & result)

        GetUniqueFilePath = result

        log.EndMethod()
    End Function
    ''' <summary>
    ''' Escapes the five XML special characters, so the text can go inside element content or inside
    ''' attributes quoted with either quote sign.
    ''' </summary>
    Public Function ReplaceXMLSpecialCharacters(ByVal input As String) As String
        log.StartMethod("ReplaceXMLSpecialCharacters")

        Dim result As String = input
        log.WriteLog("Input = " & input)

        ' The ampersand must be escaped first. Otherwise the "&lt;" added below would become
        ' "&amp;lt;".
        result = Replace(result, "&", "&amp;")
        result = Replace(result, "<", "&lt;")
        result = Replace(result, ">", "&gt;")
        ' Chr(34) is the double quote.
        result = Replace(result, Chr(34), "&quot;")
        result = Replace(result, "'", "&apos;")
        log.WriteLog("Result = " & result)

        ReplaceXMLSpecialCharacters = result

        log.EndMethod()

    End Function
    ''' <summary>
    ''' Removes a run of digits followed by ";#", only at the start of the text. "12;#Alpha" gives
    ''' "Alpha", and ";#Alpha" also gives "Alpha" since no digit is required; "Alpha;#12" is left
    ''' unchanged.
    ''' </summary>
    Public Function StripFieldLookupReference(ByVal input As String) As String
        log.StartMethod("StripFieldLookupReference")

        log.WriteLog("Input = " & input)
        Dim result As String
        '-----
        'Remove leading digits and #; if any
        '-----
        result = Regex.Replace(input, "^\d*;#", String.Empty)

        log.WriteLog("Result = " & result)

        StripFieldLookupReference = result

        log.EndMethod()
    End Function
#End Region
#End Region
End Class
