' Workflow object that splits up to 50 input strings on a delimiter, optionally treated as a
' regular expression, and emits the pieces as a series of data sets, one row per piece position.
' Design registers the inputs and outputs. Execute then runs four steps in a fixed order: capture
' and manipulate every supplied input into _properties and _propertyNames, split each present
' Input Field into an array in _records, echo the inputs back as outputs, and publish the rows.
' _request and _response are held only for the duration of Execute, and _designer only during
' Design.
Imports Pellelix.QuickIntegrationKit
Imports Pellelix.IP.Common

<PellelixObject("Expand Fields", Description:="Expand fields into data set based on delimiting character.", ShowFilters:=False)> _
Public Class ExpandFields
    Implements IPellelixObject

    Private log As New Common.IPLogging("ExpandFields", "IP_DataManipulation")
    ''' <summary>
    ''' Upper bound for the numbered field loops in both Design and execution; the two-digit names
    ''' built from it must match on both sides for lookups to find the inputs.
    ''' </summary>
    Private _maxFields As Integer = 50

    Private _outputStrings As New ArrayList
    Private _designer As IPellelixDesigner
    Private _request As IPellelixRequest
    Private _response As IPellelixResponse

    Private _outputString As String = String.Empty

    ''' <summary>
    ''' _propertyNames keeps input names in the order the request reports them, and
    ''' PublishPropertiesAsOutput follows that order; _properties maps each name to its manipulated
    ''' value.
    ''' </summary>
    Private _propertyNames As New ArrayList
    Private _properties As New Dictionary(Of String, String)
    ''' <summary>
    ''' Holds one split result array per present Input Field, in ascending field order;
    ''' PublishOutputFields uses these arrays to size and fill each row.
    ''' </summary>
    Private _records As New ArrayList


#Region "Workflow Object Design"
    Public Sub Design(ByVal designer As IPellelixDesigner) Implements IPellelixObject.Design
        log.StartMethod("Design")
        ' AddProperties and AddOutputs work through _designer, so it is set before them and
        ' cleared afterwards.
        _designer = designer
        AddProperties()
        AddOutputs()
        _designer = Nothing
        log.EndMethod()
    End Sub

    Private Sub AddProperties()
        'Both properties are required.
        log.StartMethod("AddProperties")
        _designer.AddInput("Split Delimiter").WithDefaultValue(";")
        _designer.AddInput("Use Regular Expression").WithBooleanBrowser.WithDefaultValue("False")
        _designer.AddInput("Input Field 01")
        For i As Integer = 2 To _maxFields
            ' PadLeft yields two-digit names, Input Field 02 through Input Field 50, which is the
            ' same form DoExecute looks up.
            _designer.AddInput("Input Field " & i.ToString.PadLeft(2, "0"c)).NotRequired()
        Next
        log.EndMethod()
    End Sub

    Private Sub AddOutputs()
        log.StartMethod("AddOutputs")
        _designer.AddOutput("Split Delimiter").AsString.WithDescription("Split Delimeter used against input.")
        _designer.AddOutput("Use Regular Expression").AsString.WithDescription("Whether or not regular expression was used.")
        For i As Integer = 1 To _maxFields
            _designer.AddOutput("Input Field " & i.ToString.PadLeft(2, "0"c))
            _designer.AddOutput("Output Field " & i.ToString.PadLeft(2, "0"c))
        Next
        log.EndMethod()
    End Sub
#End Region

#Region "Workflow Object Execution"
    Public Sub Execute(ByVal request As Pellelix.QuickIntegrationKit.IPellelixRequest, ByVal response As Pellelix.QuickIntegrationKit.IPellelixResponse) Implements IPellelixObject.Execute
        log.StartMethod("Execute")
        log.QIKResponse = response
        _request = request
        _response = response

        ' Order matters: DoExecute and both publish steps read _properties and _records, which
        ' only this call and DoExecute fill.
        GetPropertyDataAndApplyInlineManipulation()
        DoExecute()
        PublishPropertiesAsOutput()
        PublishOutput()

        _response = Nothing
        _request = Nothing
        log.EndMethod()
    End Sub

    Private Sub DoExecute()
        log.StartMethod("DoExecute")
        Dim objDataManipulation As New Common.AdvancedDataManipulation
        ' Case-insensitive match against true; any other value, including an empty one, means a
        ' plain delimiter split.
        Dim boolUseRegEx As Boolean = (_properties.Item("Use Regular Expression").ToLower = "true")

        For x As Integer = 0 To _maxFields - 1
            ' Fields absent from the request are skipped entirely, so they add no record.
            If _propertyNames.Contains("Input Field " & (x + 1).ToString.PadLeft(2, "0"c)) Then
                Dim strFields As String() = objDataManipulation.SplitStringByDelimiter(_properties.Item("Input Field " & (x + 1).ToString.PadLeft(2, "0"c)), _
                _properties.Item("Split Delimiter"), _
                boolUseRegEx)
                _records.Add(strFields)
            End If
        Next

        log.EndMethod()
    End Sub

    Private Sub PublishPropertiesAsOutput()
        log.StartMethod("PublishPropertiesAsOutput")
        For intOffset As Integer = 0 To _propertyNames.Count - 1
            log.WriteLog(_propertyNames(intOffset) & " = " & _properties.Item(_propertyNames(intOffset)))
            _response.Publish(_propertyNames(intOffset), _properties.Item(_propertyNames(intOffset)))
        Next
        log.EndMethod()
    End Sub

    Private Sub PublishOutput()
        log.StartMethod("PublishOutput")
        PublishOutputFields()
        log.EndMethod()
    End Sub

    Private Sub PublishOutputFields()
        log.StartMethod("PublishOutputFields")
        Dim x, y As Integer
        Dim elements As Integer = 0
        ' First pass finds the longest split array, which sets how many data sets are published.
        For x = 0 To _records.Count - 1
            Dim strFields() As Object = CType(_records.Item(x), Object())
            If strFields.Length > elements Then
                elements = strFields.Length
            End If
        Next
        ' Each y builds one row holding element y of every record, and shorter records contribute
        ' an empty string. Example: records [a,b,c] and [x] give elements = 3 and rows (a,x),
        ' (b,empty), (c,empty).
        For y = 0 To elements - 1
            log.WriteLog("Processing Data Set: " & (y + 1).ToString)
            Dim propertiesToPublish As New Dictionary(Of String, Object)
            For x = 0 To _records.Count - 1
                Dim strFields() As Object = CType(_records.Item(x), Object())
                If y > strFields.Length - 1 Then
                    log.WriteLog("   Publishing Output Field " & (x + 1).ToString.PadLeft(2, "0"c) & ": ")
                    ' The output number is taken from the record's position in _records plus one.
                    propertiesToPublish.Add("Output Field " & (x + 1).ToString.PadLeft(2, "0"c), String.Empty)
                Else
                    log.WriteLog("   Publishing Output Field " & (x + 1).ToString.PadLeft(2, "0"c) & ": " & strFields(y))
                    propertiesToPublish.Add("Output Field " & (x + 1).ToString.PadLeft(2, "0"c), strFields(y))
                End If
            Next
            ' Publishing the whole dictionary in one call emits one data set per value of y.
            _response.Publish(propertiesToPublish)
        Next
        log.EndMethod()
    End Sub

    Private Sub GetPropertyDataAndApplyInlineManipulation()
        log.StartMethod("GetPropertyDataAndApplyInlineManipulation")
        Dim objDataManipulation As New Common.AdvancedDataManipulation
        For Each propertyName As String In _request.Inputs.Names
            log.WriteLog("Capturing property data for property: " & propertyName)
            ' Every input passes through ManipulateString before it is stored, so later steps see
            ' the manipulated value, not the raw one.
            Dim propertyValue As String = objDataManipulation.ManipulateString(_request.Inputs(propertyName).AsString())
            _properties.Add(propertyName, propertyValue)
            _propertyNames.Add(propertyName)
            log.WriteLog("Property data = " & propertyValue)
        Next
        log.EndMethod()
    End Sub

#End Region

End Class
