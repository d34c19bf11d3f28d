''' <summary>
''' Builds a configurable comparison object: at design time it declares a comparison formula, an
''' error-handling choice and twenty numbered value sets, each with a compare type, an operator and
''' two inputs, plus matching outputs. At run time Execute runs each request input through inline
''' string manipulation, stores the results in _properties and republishes them as outputs. It then
''' walks value sets 1 to 20. Each set whose four inputs are present and whose type and operator
''' agree is compared, its result is published, and every "ValueNN" token in the formula is replaced
''' by 1 or 0. The rewritten formula is then evaluated and its Boolean result published. The
''' error-handling choice sets whether failed validations throw or only skip the affected set, and
''' it is also passed to the comparison helper.
''' </summary>
<Pellelix.QuickIntegrationKit.PellelixObject("Compare Multiple Values", Description:="Compare multiple value sets against a comparison formula.", ShowFilters:=False)> _
Public Class CompareMultipleValues
    Implements Pellelix.QuickIntegrationKit.IPellelixObject

    Dim log As New IP.Common.IPLogging("CompareMultipleValues", "IP_DataManipulation")
    ''' <summary>
    ''' Upper bound for value-set numbering; the design, processing and publishing loops all run
    ''' from 1 to this value, and names are padded to two digits, giving Value01 through Value20.
    ''' </summary>
    Dim _maxValueSets As Integer = 20
    ''' <summary>
    ''' Holds the designer only while Design runs; it is set on entry and cleared before Design
    ''' returns.
    ''' </summary>
    Private _designer As Pellelix.QuickIntegrationKit.IPellelixDesigner
    ''' <summary>
    ''' Set at the start of Execute and cleared at its end, so the execute-side helpers may only be
    ''' called from within Execute.
    ''' </summary>
    Private _request As Pellelix.QuickIntegrationKit.IPellelixRequest
    Private _response As Pellelix.QuickIntegrationKit.IPellelixResponse
    ''' <summary>
    ''' Starts as the user's formula text and is rewritten in place as each value set is processed,
    ''' so by evaluation time it holds 1 and 0 in place of tokens.
    ''' </summary>
    Dim _comparisonFormula As String
    ''' <summary>
    ''' Overwritten on every Execute from the "Comparison Errors Handled As" input; True makes
    ''' validation failures throw instead of only skipping the value set.
    ''' </summary>
    Dim _exceptionOnErrors As Boolean = True
    ''' <summary>
    ''' Keeps input names in the order the request listed them, so PublishPropertiesAsOutput can
    ''' publish in that order by index.
    ''' </summary>
    Dim _propertyNames As New System.Collections.ArrayList()
    ''' <summary>
    ''' Keyed by input name; each value is the manipulated text, not the raw input, and every getter
    ''' reads from here.
    ''' </summary>
    Dim _properties As New System.Collections.Generic.Dictionary(Of String, String)

#Region "Design Methods"

    ''' <summary>
    ''' Declares five outputs per value set, then the three summary outputs; these names must match
    ''' the names used by the Publish calls in Execute.
    ''' </summary>
    Private Sub AddOutputs()

        log.StartMethod("AddOutputs")

        For valueNum As Integer = 1 To _maxValueSets
            AddValueOutput(valueNum)
        Next

        _designer.AddOutput("Comparison Formula").AsString().WithDescription("Comparison Formula applied against value sets.")
        _designer.AddOutput("Comparison Formula Result").AsString().WithDescription("Result of comparison formula applied against value sets.")
        _designer.AddOutput("Comparison Errors Handled As").AsString().WithDescription("How errors with comparison functions were handled.")

        log.EndMethod()

    End Sub
    Private Sub AddProperties()

        log.StartMethod("AddProperties")

        ' The default formula refers only to the required first set, so after substitution it
        ' becomes "(1)" or "(0)".
        _designer.AddInput("Comparison Formula").WithDefaultValue("(Value01)")
        ' Execute lowercases this choice and compares it with "object failure"; any other value
        ' turns exceptions off.
        _designer.AddInput("Comparison Errors Handled As").WithListBrowser(New Object() {"Object Failure", "Result Failure"}).WithDefaultValue("Object Failure")

        ' Only the first value set is required, so at least one set is always available to the
        ' default formula.
        AddValueProperties(1, True)

        For valueNum As Integer = 2 To _maxValueSets
            AddValueProperties(valueNum)
        Next

        log.EndMethod()

    End Sub
    ''' <summary>
    ''' Declares the outputs for one value set; for valueNum 7 this adds "Value07 Compare Type"
    ''' through "Value07 Result".
    ''' </summary>
    Private Sub AddValueOutput(ByVal valueNum As Integer)

        log.StartMethod("AddValueOutput")

        ' Pads to two digits: 7 becomes "07", while 12 stays "12".
        Dim strValueNum As String = valueNum.ToString.PadLeft(2, "0")

        log.WriteLog("Adding outputs for Value" & strValueNum)

        _designer.AddOutput("Value" & strValueNum & " Compare Type").AsString().WithDescription("Compare type selected for Value" & strValueNum & ".")
        _designer.AddOutput("Value" & strValueNum & " Compare Operator").AsString().WithDescription("Compare operator selected for Value" & strValueNum & ".")
        _designer.AddOutput("Value" & strValueNum & " Input1").AsString().WithDescription("Value of Input1 entered for Value" & strValueNum & ".")
        _designer.AddOutput("Value" & strValueNum & " Input2").AsString().WithDescription("Value of Input2 entered for Value" & strValueNum & ".")
        _designer.AddOutput("Value" & strValueNum & " Result").AsString().WithDescription("Result of Value" & strValueNum & " comparison.")

        log.EndMethod()

    End Sub
    ''' <summary>
    ''' Declares one value set's four inputs, marking them NotRequired unless required is True.
    ''' </summary>
    Private Sub AddValueProperties(ByVal valueNum As Integer, Optional ByVal required As Boolean = False)

        log.StartMethod("AddValueProperties")

        Dim strValueNum As String = valueNum.ToString.PadLeft(2, "0")

        log.WriteLog("Adding properties for Value" & strValueNum)

        If required Then
            log.WriteLog("Setting required = True")

            ' The list texts here must match the lowercase strings tested in GetValueCompareType
            ' and GetValueCompareOperator, or a picked value maps to no enum member.
            _designer.AddInput("Value" & valueNum.ToString.PadLeft(2, "0") & " Compare Type").WithListBrowser(New Object() {"Number", "String (Case Insensitive)", "String (Case Sensitive)"}).WithDefaultValue("String (Case Insensitive)")
            _designer.AddInput("Value" & valueNum.ToString.PadLeft(2, "0") & " Compare Operator").WithListBrowser(New Object() {"Equals", "Does Not Equal", "Matches Pattern", "Does Not Match Pattern", "Less Than", "Less Than or Equals", "Greater Than", "Greater Than or Equals"}).WithDefaultValue("Equals")
            _designer.AddInput("Value" & valueNum.ToString.PadLeft(2, "0") & " Input1")
            _designer.AddInput("Value" & valueNum.ToString.PadLeft(2, "0") & " Input2")

        Else
            log.WriteLog("Setting required = False")

            ' Same four inputs as the required branch, but optional, so an unused set can be left
            ' out of the request entirely.
            _designer.AddInput("Value" & valueNum.ToString.PadLeft(2, "0") & " Compare Type").WithListBrowser(New Object() {"Number", "String (Case Insensitive)", "String (Case Sensitive)"}).WithDefaultValue("String (Case Insensitive)").NotRequired()
            _designer.AddInput("Value" & valueNum.ToString.PadLeft(2, "0") & " Compare Operator").WithListBrowser(New Object() {"Equals", "Does Not Equal", "Matches Pattern", "Does Not Match Pattern", "Less Than", "Less Than or Equals", "Greater Than", "Greater Than or Equals"}).WithDefaultValue("Equals").NotRequired()
            _designer.AddInput("Value" & valueNum.ToString.PadLeft(2, "0") & " Input1").NotRequired()
            _designer.AddInput("Value" & valueNum.ToString.PadLeft(2, "0") & " Input2").NotRequired()

        End If

        log.EndMethod()

    End Sub
    ''' <summary>
    ''' Inputs are declared before outputs, and the designer reference is dropped afterwards so it
    ''' is not held between calls.
    ''' </summary>
    Public Sub Design(ByVal designer As Pellelix.QuickIntegrationKit.IPellelixDesigner) Implements Pellelix.QuickIntegrationKit.IPellelixObject.Design

        log.StartMethod("Design")

        _designer = designer

        AddProperties()
        AddOutputs()

        _designer = Nothing

        log.EndMethod()

    End Sub

#End Region

#Region "Execute Specific Methods"

    ''' <summary>
    ''' Must run after ProcessValueSets, because only then have the ValueNN tokens been replaced
    ''' with 1 or 0.
    ''' </summary>
    Private Function EvaluateComparisonFormula() As Boolean

        log.StartMethod("EvaluateComparisonFormula")

        ' A separate helper built without the response or error flag, used only to evaluate the
        ' formula.
        Dim objADM As New Pellelix.IP.Common.AdvancedDataManipulation
        Dim formulaResult As Boolean

        formulaResult = objADM.EvaluateFormula(_comparisonFormula)

        log.EndMethod()

        Return formulaResult

    End Function
    ''' <summary>
    ''' The order of steps matters: properties must be loaded before any getter reads _properties,
    ''' and value sets must be processed before the formula is evaluated.
    ''' </summary>
    Public Sub Execute(ByVal request As Pellelix.QuickIntegrationKit.IPellelixRequest, ByVal response As Pellelix.QuickIntegrationKit.IPellelixResponse) Implements Pellelix.QuickIntegrationKit.IPellelixObject.Execute

        log.StartMethod("Execute")

        'set class level variables
        log.QIKResponse = response
        _request = request
        _response = response

        'get properties and set variables
        GetPropertyDataAndApplyInlineManipulation()
        ' Reads from _properties, so it must follow the property load; the Dictionary indexer
        ' throws KeyNotFoundException if the request has no "Comparison Formula" input.
        _comparisonFormula = GetComparisonFormula()
        ' Case-insensitive match, so "Object Failure" gives True and "Result Failure" or any other
        ' text gives False.
        _exceptionOnErrors = (GetComparisonErrorsHandledAs.ToLower = "object failure")

        ' Publishes every received input under its own name, which fills the formula,
        ' error-handling and per-set Compare Type, Operator and Input outputs; the formula
        ' published here is the text before substitution.
        PublishPropertiesAsOutput()

        'continue execution
        ProcessValueSets()
        ' The evaluated Boolean is published as "True" or "False".
        PublishComparisonFormulaResult(EvaluateComparisonFormula())

        'clean up
        _response = Nothing
        _request = Nothing

        log.EndMethod()

    End Sub
    ''' <summary>
    ''' Returns the stored, manipulated text; the Dictionary indexer throws if the input was not in
    ''' the request.
    ''' </summary>
    Private Function GetComparisonErrorsHandledAs() As String

        log.StartMethod("GetComparisonErrorsHandledAs")

        Dim comparisonErrorsHandledAs As String = _properties("Comparison Errors Handled As")
        log.WriteLog("Comparison Errors Handled As = " & comparisonErrorsHandledAs)

        log.EndMethod()

        Return comparisonErrorsHandledAs

    End Function
    Private Function GetComparisonFormula() As String

        log.StartMethod("GetComparisonFormula")

        Dim comparisonFormula As String = _properties("Comparison Formula")
        log.WriteLog("Comparison Formula = " & comparisonFormula)

        log.EndMethod()

        Return comparisonFormula

    End Function
    ''' <summary>
    ''' Maps the operator text to the enum by lowercase match; if no text matches, compareOperator
    ''' keeps its default zero value, which the validators then judge.
    ''' </summary>
    Private Function GetValueCompareOperator(ByVal valueNum As Integer) As IP.Common.AdvancedDataManipulation.CompareOperatorEnum

        log.StartMethod("GetValueCompareOperator")

        Dim strValueNum As String = valueNum.ToString.PadLeft(2, "0")

        Dim compareOperator As IP.Common.AdvancedDataManipulation.CompareOperatorEnum
        ' Lowercasing lets "Equals", "EQUALS" and "equals" all match; the text has already passed
        ' through ManipulateString.
        Dim valueCompareOperator As String = GetValueCompareOperatorAsString(valueNum).ToLower()

        If valueCompareOperator = "equals" Then
            compareOperator = Common.AdvancedDataManipulation.CompareOperatorEnum.Equals
        ElseIf valueCompareOperator = "does not equal" Then
            compareOperator = Common.AdvancedDataManipulation.CompareOperatorEnum.DoesNotEqual
        ElseIf valueCompareOperator = "less than" Then
            compareOperator = Common.AdvancedDataManipulation.CompareOperatorEnum.LessThan
        ElseIf valueCompareOperator = "less than or equals" Then
            compareOperator = Common.AdvancedDataManipulation.CompareOperatorEnum.LessThanOrEquals
        ElseIf valueCompareOperator = "greater than" Then
            compareOperator = Common.AdvancedDataManipulation.CompareOperatorEnum.GreaterThan
        ElseIf valueCompareOperator = "greater than or equals" Then
            compareOperator = Common.AdvancedDataManipulation.CompareOperatorEnum.GreaterThanOrEquals
        ElseIf valueCompareOperator = "matches pattern" Then
            compareOperator = Common.AdvancedDataManipulation.CompareOperatorEnum.MatchesPattern
        ElseIf valueCompareOperator = "does not match pattern" Then
            compareOperator = Common.AdvancedDataManipulation.CompareOperatorEnum.DoesNotMatchPattern
        End If

        log.WriteLog("Value" & strValueNum & " Compare Operator = " & compareOperator.ToString)

        log.EndMethod()

        Return compareOperator

    End Function
    ''' <summary>
    ''' Fills _properties and _propertyNames from every name in the request; Dictionary.Add throws
    ''' ArgumentException if a name is already a key.
    ''' </summary>
    Private Sub GetPropertyDataAndApplyInlineManipulation()

        log.StartMethod("GetPropertyDataAndApplyInlineManipulation")

        Dim objADM As New Pellelix.IP.Common.AdvancedDataManipulation
        Dim propertyName As String
        Dim propertyValue As String

        For Each propertyName In _request.Inputs.Names
            log.WriteLog("Capturing property data for property: " & propertyName)

            ' Manipulation is applied before storing, so all later reads, comparisons and
            ' published outputs see the manipulated text, not the raw input.
            propertyValue = objADM.ManipulateString(_request.Inputs(propertyName).AsString)
            _properties.Add(propertyName, propertyValue)
            _propertyNames.Add(propertyName)

            log.WriteLog("Property data = " & propertyValue)
        Next

        log.EndMethod()

    End Sub
    ''' <summary>
    ''' Returns the stored operator text unchanged; it serves both the enum mapping and the
    ''' published output.
    ''' </summary>
    Private Function GetValueCompareOperatorAsString(ByVal valueNum As Integer) As String

        log.StartMethod("GetValueCompareOperator")

        Dim strValueNum As String = valueNum.ToString.PadLeft(2, "0")

        Dim valueCompareOperator As String = _properties("Value" & strValueNum & " Compare Operator")
        log.WriteLog("Value" & strValueNum & " Compare Operator = " & valueCompareOperator)

        log.EndMethod()

        Return valueCompareOperator

    End Function
    ''' <summary>
    ''' Maps the type text to the enum by lowercase match; unmatched text leaves the default zero
    ''' value in compareType.
    ''' </summary>
    Private Function GetValueCompareType(ByVal valueNum As Integer) As IP.Common.AdvancedDataManipulation.CompareTypeEnum

        log.StartMethod("GetValueCompareType")

        Dim strValueNum As String = valueNum.ToString.PadLeft(2, "0")

        Dim compareType As IP.Common.AdvancedDataManipulation.CompareTypeEnum
        Dim valueCompareType As String = GetValueCompareTypeAsString(valueNum).ToLower()

        If valueCompareType = "number" Then
            compareType = Common.AdvancedDataManipulation.CompareTypeEnum.Number
        ElseIf valueCompareType = "string (case sensitive)" Then
            compareType = Common.AdvancedDataManipulation.CompareTypeEnum.StringCaseSensitive
        ElseIf valueCompareType = "string (case insensitive)" Then
            compareType = Common.AdvancedDataManipulation.CompareTypeEnum.StringCaseInsensitive
        End If

        log.WriteLog("Value" & strValueNum & " Compare Type = " & compareType.ToString)

        log.EndMethod()

        Return compareType

    End Function
    ''' <summary>
    ''' Returns the stored compare-type text; the Dictionary indexer throws if the input was not in
    ''' the request.
    ''' </summary>
    Private Function GetValueCompareTypeAsString(ByVal valueNum As Integer) As String

        log.StartMethod("GetValueCompareType")

        Dim strValueNum As String = valueNum.ToString.PadLeft(2, "0")

        Dim valueCompareType As String = _properties("Value" & strValueNum & " Compare Type")
        log.WriteLog("Value" & strValueNum & " Compare Type = " & valueCompareType)

        log.EndMethod()

        Return valueCompareType

    End Function
    ''' <summary>
    ''' Returns the first comparison operand as stored text; the comparison helper is given strings
    ''' even for Number type.
    ''' </summary>
    Private Function GetValueInput1(ByVal valueNum As Integer) As String

        log.StartMethod("GetValueInput1")

        Dim strValueNum As String = valueNum.ToString.PadLeft(2, "0")

        Dim valueInput1 As String = _properties("Value" & strValueNum & " Input1")
        log.WriteLog("Value" & strValueNum & " Input1 = " & valueInput1)

        log.EndMethod()

        Return valueInput1

    End Function
    ''' <summary>
    ''' Returns the second comparison operand as stored text, read the same way as Input1.
    ''' </summary>
    Private Function GetValueInput2(ByVal valueNum As Integer) As String

        log.StartMethod("GetValueInput2")

        Dim strValueNum As String = valueNum.ToString.PadLeft(2, "0")

        Dim valueInput2 As String = _properties("Value" & strValueNum & " Input2")
        log.WriteLog("Value" & strValueNum & " Input2 = " & valueInput2)

        log.EndMethod()

        Return valueInput2

    End Function
    ''' <summary>
    ''' Tests only whether the request contains the input, not its content, so a present but empty
    ''' input counts as selected.
    ''' </summary>
    Private Function GetValueSelected(ByVal value As String) As Boolean

        log.StartMethod("GetValueSelected")

        Dim valueSelected As Boolean = _request.Inputs.Contains(value)
        log.WriteLog("Determining if " & value & " is selected: Result = " & valueSelected.ToString)

        log.EndMethod()

        Return valueSelected

    End Function
    ''' <summary>
    ''' Compares each valid value set in ascending order, publishing its result and substituting it
    ''' into the formula before moving to the next set.
    ''' </summary>
    Private Sub ProcessValueSets()

        log.StartMethod("ProcessValueSets")

        Dim valueNum As Integer = 0

        Dim result As Boolean
        ' One helper serves all sets; it is given the response and the error flag rather than the
        ' plain constructor used elsewhere.
        Dim objADM As New Pellelix.IP.Common.AdvancedDataManipulation(_response, _exceptionOnErrors)

        For valueNum = 1 To _maxValueSets
            ' A set that fails validation publishes no result and leaves its ValueNN token
            ' unchanged in the formula.
            If ValidateValueSet(valueNum) = True Then
                ' Each getter re-reads _properties and logs; type and operator are mapped again
                ' even though validation already mapped them.
                result = objADM.Compare(GetValueInput1(valueNum), _
                                        GetValueInput2(valueNum), _
                                        GetValueCompareType(valueNum), _
                                        GetValueCompareOperator(valueNum))
                PublishValueResult(valueNum, result)
                ' Substitution happens right after the set's own comparison, so the formula is
                ' only complete after the loop ends.
                UpdateComparisonFormula(valueNum, result)
            End If
        Next

        log.EndMethod()

    End Sub
    ''' <summary>
    ''' Publishes the stored error-handling text under the output of the same name.
    ''' </summary>
    Private Sub PublishComparisonErrorsHandledAs()

        log.StartMethod("PublishComparisonErrorsHandledAs")

        Dim comparisonErrorsHandledAs As String = GetComparisonErrorsHandledAs()

        log.WriteLog("Publishing output: Comparison Errors Handled As (value = " & comparisonErrorsHandledAs & ")")
        _response.Publish("Comparison Errors Handled As", comparisonErrorsHandledAs)

        log.EndMethod()

    End Sub
    ''' <summary>
    ''' Publishes the formula as stored in _properties, which is the text before substitution.
    ''' </summary>
    Private Sub PublishComparisonFormula()

        log.StartMethod("PublishComparisonFormula")

        Dim comparisonFormula As String = GetComparisonFormula()

        log.WriteLog("Publishing output: Comparison Formula (value = " & comparisonFormula & ")")
        _response.Publish("Comparison Formula", comparisonFormula)

        log.EndMethod()

    End Sub
    ''' <summary>
    ''' Boolean.ToString gives "True" or "False".
    ''' </summary>
    Private Sub PublishComparisonFormulaResult(ByVal formulaResult As Boolean)

        log.StartMethod("PublishComparisonFormulaResult")

        Dim strComparisonFormulaResult As String = formulaResult.ToString

        log.WriteLog("Publishing output: Comparison Formula Result (value = " & strComparisonFormulaResult & ")")
        _response.Publish("Comparison Formula Result", strComparisonFormulaResult)

        log.EndMethod()

    End Sub
    ''' <summary>
    ''' Publishes by index over _propertyNames, so outputs follow the request's input order; each
    ''' name is also a key in _properties.
    ''' </summary>
    Private Sub PublishPropertiesAsOutput()

        log.StartMethod("PublishInputsAsOutput")

        For i As Integer = 0 To _propertyNames.Count - 1
            log.WriteLog(_propertyNames(i) & " = " & _properties(_propertyNames(i)))
            _response.Publish(_propertyNames(i), _properties(_propertyNames(i)))
        Next

        log.EndMethod()

    End Sub
    ''' <summary>
    ''' Publishes the stored operator text for one set, read through
    ''' GetValueCompareOperatorAsString.
    ''' </summary>
    Private Sub PublishValueCompareOperator(ByVal valueNum As Integer)

        log.StartMethod("PublishValueCompareOperator")

        Dim strValueNum As String = valueNum.ToString.PadLeft(2, "0")

        Dim valueCompareOperator As String = GetValueCompareOperatorAsString(valueNum)

        log.WriteLog("Publishing output: Value" & strValueNum & " Compare Operator (value = " & valueCompareOperator & ")")
        _response.Publish("Value" & strValueNum & " Compare Operator", valueCompareOperator)

        log.EndMethod()

    End Sub
    ''' <summary>
    ''' Publishes the stored compare-type text for one set, read through
    ''' GetValueCompareTypeAsString.
    ''' </summary>
    Private Sub PublishValueCompareType(ByVal valueNum As Integer)

        log.StartMethod("PublishValueCompareType")

        Dim strValueNum As String = valueNum.ToString.PadLeft(2, "0")

        Dim valueCompareType As String = GetValueCompareTypeAsString(valueNum)

        log.WriteLog("Publishing output: Value" & strValueNum & " Compare Type (value = " & valueCompareType & ")")
        _response.Publish("Value" & strValueNum & " Compare Type", valueCompareType)

        log.EndMethod()

    End Sub
    ''' <summary>
    ''' Publishes the stored Input1 text for one set under "ValueNN Input1".
    ''' </summary>
    Private Sub PublishValueInput1(ByVal valueNum As Integer)

        log.StartMethod("PublishValueInput1")

        Dim strValueNum As String = valueNum.ToString.PadLeft(2, "0")

        Dim valueInput1 As String = GetValueInput1(valueNum)

        log.WriteLog("Publishing output: Value" & strValueNum & " Input1 (value = " & valueInput1 & ")")
        _response.Publish("Value" & strValueNum & " Input1", valueInput1)

        log.EndMethod()

    End Sub
    ''' <summary>
    ''' Publishes the stored Input2 text for one set under "ValueNN Input2".
    ''' </summary>
    Private Sub PublishValueInput2(ByVal valueNum As Integer)

        log.StartMethod("PublishValueInput2")

        Dim strValueNum As String = valueNum.ToString.PadLeft(2, "0")

        Dim valueInput2 As String = GetValueInput2(valueNum)

        log.WriteLog("Publishing output: Value" & strValueNum & " Input2 (value = " & valueInput2 & ")")
        _response.Publish("Value" & strValueNum & " Input2", valueInput2)

        log.EndMethod()

    End Sub
    ''' <summary>
    ''' For each set, publishes its four inputs only when the request contains that set's Compare
    ''' Type.
    ''' </summary>
    Private Sub PublishValuePropertiesAsOutput()

        log.StartMethod("PublishValueInputsAsOutput")

        Dim valueNum As Integer = 0
        Dim strValueNum As String = String.Empty

        For valueNum = 1 To _maxValueSets
            strValueNum = valueNum.ToString.PadLeft(2, "0")

            If GetValueSelected("Value" & strValueNum & " Compare Type") Then
                PublishValueCompareType(valueNum)
                PublishValueCompareOperator(valueNum)
                PublishValueInput1(valueNum)
                PublishValueInput2(valueNum)
            End If
        Next

        log.EndMethod()

    End Sub
    ''' <summary>
    ''' Publishes one set's comparison result as "True" or "False" under "ValueNN Result".
    ''' </summary>
    Private Sub PublishValueResult(ByVal valueNum As Integer, ByVal result As Boolean)

        log.StartMethod("PublishValueResult")

        Dim strValueNum As String = valueNum.ToString.PadLeft(2, "0")
        Dim strResult As String = result.ToString()

        log.WriteLog("Publishing output: Value" & strValueNum & " Result (value = " & strResult & ")")
        _response.Publish("Value" & strValueNum & " Result", strResult)

        log.EndMethod()

    End Sub
    ''' <summary>
    ''' Replaces every occurrence of the set's token with 1 or 0; with formula "(Value01) AND
    ''' (Value02)", results True and False give "(1) AND (0)".
    ''' </summary>
    Private Sub UpdateComparisonFormula(ByVal valueNum As Integer, ByVal result As Boolean)

        log.StartMethod("UpdateComparisonFormula")

        Dim strValueNum As String = valueNum.ToString.PadLeft(2, "0")
        Dim updateValue As String = "0"
        If result Then
            updateValue = "1"
        End If

        ' String.Replace is ordinal and case-sensitive, so "value01" in the formula would not be
        ' replaced.
        _comparisonFormula = _comparisonFormula.Replace("Value" & strValueNum, updateValue)
        log.WriteLog("Updated Comparison Formula = " & _comparisonFormula)

        log.EndMethod()

    End Sub
    ''' <summary>
    ''' Checks that the operator suits the compare type; Number rejects the pattern operators, while
    ''' both string types accept all eight operators.
    ''' </summary>
    Private Function ValidateValueCompareOperator(ByVal valueNum As Integer) As Boolean

        log.StartMethod("ValidateValueCompareOperator")

        Dim strValueNum As String = valueNum.ToString.PadLeft(2, "0")
        Dim isValid As Boolean = False
        Dim compareOperator As Common.AdvancedDataManipulation.CompareOperatorEnum
        Dim compareType As Common.AdvancedDataManipulation.CompareTypeEnum

        compareType = GetValueCompareType(valueNum)
        compareOperator = GetValueCompareOperator(valueNum)

        Select Case compareType
            Case Pellelix.IP.Common.AdvancedDataManipulation.CompareTypeEnum.Number
                ' For Number, only the six ordering and equality operators are accepted. A pattern
                ' operator is a failure, as an invalid type is.
                Select Case compareOperator
                    Case Pellelix.IP.Common.AdvancedDataManipulation.CompareOperatorEnum.Equals, Pellelix.IP.Common.AdvancedDataManipulation.CompareOperatorEnum.GreaterThanOrEquals, Pellelix.IP.Common.AdvancedDataManipulation.CompareOperatorEnum.GreaterThan, Pellelix.IP.Common.AdvancedDataManipulation.CompareOperatorEnum.LessThanOrEquals, Pellelix.IP.Common.AdvancedDataManipulation.CompareOperatorEnum.LessThan, Pellelix.IP.Common.AdvancedDataManipulation.CompareOperatorEnum.DoesNotEqual
                        isValid = True
                    Case Else
                        log.WriteLog("Invalid value provided for Value" & strValueNum & " Compare Operator (value = " & CStr(compareOperator) & ")", IP.Common.IPLogging.LogLevelEnum.Error)
                        If _exceptionOnErrors Then
                            Throw New Exception("Invalid value provided for Value" & strValueNum & " Compare Operator (value = " & CStr(compareOperator) & ")")
                        End If
                End Select
            ' For string types an operator outside these eight leaves isValid False without
            ' logging or throwing.
            Case Pellelix.IP.Common.AdvancedDataManipulation.CompareTypeEnum.StringCaseInsensitive, Pellelix.IP.Common.AdvancedDataManipulation.CompareTypeEnum.StringCaseSensitive
                Select Case compareOperator
                    Case Pellelix.IP.Common.AdvancedDataManipulation.CompareOperatorEnum.Equals, Pellelix.IP.Common.AdvancedDataManipulation.CompareOperatorEnum.GreaterThanOrEquals, Pellelix.IP.Common.AdvancedDataManipulation.CompareOperatorEnum.GreaterThan, Pellelix.IP.Common.AdvancedDataManipulation.CompareOperatorEnum.LessThanOrEquals, Pellelix.IP.Common.AdvancedDataManipulation.CompareOperatorEnum.LessThan, Pellelix.IP.Common.AdvancedDataManipulation.CompareOperatorEnum.DoesNotEqual, Pellelix.IP.Common.AdvancedDataManipulation.CompareOperatorEnum.MatchesPattern, Pellelix.IP.Common.AdvancedDataManipulation.CompareOperatorEnum.DoesNotMatchPattern
                        isValid = True
                End Select
            ' Reached only when the type maps to none of the three members, for example when the
            ' type text matched nothing.
            Case Else
                log.WriteLog("Invalid value provided for Value" & strValueNum & " Compare Operator (value = " & CStr(compareOperator) & ")", IP.Common.IPLogging.LogLevelEnum.Error)
                If _exceptionOnErrors Then
                    Throw New Exception("Invalid value provided for Value" & strValueNum & " Compare Operator (value = " & CStr(compareOperator) & ")")
                End If
        End Select

        log.WriteLog("Value" & strValueNum & " Compare Operator = " & compareType & " (valid value = " & isValid.ToString & ")")

        log.EndMethod()

        Return isValid

    End Function
    ''' <summary>
    ''' Accepts only the three compare types; any other value is logged as an error and either
    ''' throws or returns False, depending on the flag.
    ''' </summary>
    Private Function ValidateValueCompareType(ByVal valueNum As Integer) As Boolean

        log.StartMethod("ValidateValueCompareType")

        Dim strValueNum As String = valueNum.ToString.PadLeft(2, "0")
        Dim isValid As Boolean = False

        Dim compareType As Common.AdvancedDataManipulation.CompareTypeEnum

        compareType = GetValueCompareType(valueNum)

        Select Case compareType
            Case Pellelix.IP.Common.AdvancedDataManipulation.CompareTypeEnum.Number, Pellelix.IP.Common.AdvancedDataManipulation.CompareTypeEnum.StringCaseInsensitive, Pellelix.IP.Common.AdvancedDataManipulation.CompareTypeEnum.StringCaseSensitive
                isValid = True
            Case Else
                log.WriteLog("Invalid value provided for Value" & strValueNum & " Compare Type (value = " & CStr(compareType) & ")", IP.Common.IPLogging.LogLevelEnum.Error)
                If _exceptionOnErrors Then
                    Throw New Exception("Invalid value provided for Value" & strValueNum & " Compare Type (value = " & CStr(compareType) & ")")
                End If
        End Select

        log.WriteLog("Value" & strValueNum & " Compare Type = " & compareType & " (valid value = " & isValid.ToString & ")")

        log.EndMethod()

        Return isValid

    End Function
    ''' <summary>
    ''' Enforces all-or-none for a set: e.g. Input1 and Input2 present without a Compare Type is an
    ''' error, while a set with none of the four is quietly skipped.
    ''' </summary>
    Private Function ValidateValuePropertiesAllSelected(ByVal valueNum As Integer) As Boolean

        log.StartMethod("ValidateValuePropertiesAllSelected")

        Dim strValueNum As String = valueNum.ToString.PadLeft(2, "0")
        Dim isValid As Boolean = False
        Dim blnCompareType As Boolean
        Dim blnCompareOperator As Boolean
        Dim blnInput1 As Boolean
        Dim blnInput2 As Boolean

        blnCompareType = GetValueSelected("Value" & strValueNum & " Compare Type")
        blnCompareOperator = GetValueSelected("Value" & strValueNum & " Compare Operator")
        blnInput1 = GetValueSelected("Value" & strValueNum & " Input1")
        blnInput2 = GetValueSelected("Value" & strValueNum & " Input2")

        ' None of the four present means the set is unused, so the method returns False with no
        ' error.
        If blnCompareType Or blnCompareOperator Or blnInput1 Or blnInput2 Then
            If blnCompareType And blnCompareOperator And blnInput1 And blnInput2 Then
                isValid = True
            Else
                log.WriteLog("To process a value set the Compare Type, Compare Operator, Input1 and Input2 fields must all be selected. (Value Set = Value" & strValueNum & ")", IP.Common.IPLogging.LogLevelEnum.Error)
                If _exceptionOnErrors Then
                    Throw New Exception("To process a value set the Compare Type, Compare Operator, Input1 and Input2 fields must all be selected. (Value Set = Value" & strValueNum & ")")
                End If
            End If
        End If

        log.WriteLog("Result = " & isValid.ToString)

        log.EndMethod()

        Return isValid

    End Function
    ''' <summary>
    ''' Checks run in order: presence first, because the type and operator checks index _properties
    ''' and would throw KeyNotFoundException for missing inputs; any check may throw when
    ''' _exceptionOnErrors is True.
    ''' </summary>
    Private Function ValidateValueSet(ByVal valueNum As Integer) As Boolean

        log.StartMethod("ValidateValueSet")

        Dim isValid As Boolean = False

        If ValidateValuePropertiesAllSelected(valueNum) Then
            If ValidateValueCompareType(valueNum) Then
                If ValidateValueCompareOperator(valueNum) Then
                    isValid = True
                End If
            End If
        End If

        log.EndMethod()

        Return isValid

    End Function

#End Region

End Class
