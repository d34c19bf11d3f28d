' Expands inline function tokens of the form <@Name(arguments)> inside a string and replaces each
' with its computed text, alongside standalone helpers for comparing values, evaluating OR/AND
' formulas, regex search, replace, split, join, XML escaping and XPath queries. ManipulateString
' finds each outermost token with a balancing-group regex and expands any nested tokens first by
' calling itself. It then passes the function text to ProcessManipulationFunction, which splits it
' into a name and a list of string arguments and dispatches to the matching ProcessFunction
' method. Each ProcessFunction method first calls its ValidateFunction counterpart, which throws
' on a bad argument count or value instead of returning False, and then builds its result using
' Visual Basic late-bound conversions from those strings. The instance carries two pieces of
' state: the latest input given to ManipulateString, quoted in validation errors, and a flag that
' controls whether Compare throws on non-numeric input.
Imports System.Data
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml

Public Class AdvancedDataManipulation
    ''' <summary>
    ''' Every method brackets its work with StartMethod and EndMethod on this logger and writes its
    ''' inputs and results through WriteLog in between.
    ''' </summary>
    Private log As New IPLogging("AdvancedDataManipulation", "IP_Common")
    ''' <summary>
    ''' Only Compare reads this flag, to decide whether a Number comparison on non-numeric input
    ''' throws or carries on; the validators and ProcessManipulationFunction throw whatever its
    ''' value.
    ''' </summary>
    Private _exceptionOnError As Boolean
    ''' <summary>
    ''' Set at the start of every ManipulateString call, including the recursive calls made for
    ''' nested tokens, and appended to each validator's error message; once a nested token has been
    ''' expanded it holds that inner function text for the rest of the outer call.
    ''' </summary>
    Private _originalInput As String = String.Empty


#Region "Enumerations"
    ''' <summary>
    ''' Selects how Compare prepares its two inputs: Number converts both to Double with CDbl,
    ''' StringCaseInsensitive lowercases both, and StringCaseSensitive leaves them as given.
    ''' </summary>
    Public Enum CompareTypeEnum
        Number
        StringCaseSensitive
        StringCaseInsensitive
    End Enum

    ''' <summary>
    ''' Operators understood by Compare; the two pattern operators treat the second input as a
    ''' regular expression searched for in the first.
    ''' </summary>
    Public Enum CompareOperatorEnum
        Equals
        DoesNotEqual
        LessThan
        LessThanOrEquals
        GreaterThan
        GreaterThanOrEquals
        MatchesPattern
        DoesNotMatchPattern
    End Enum
#End Region


#Region "Constructors"
    ''' <summary>
    ''' Without a response the logger's QIKResponse is left unset, and Compare logs a warning
    ''' instead of throwing when a Number comparison gets non-numeric input.
    ''' </summary>
    Public Sub New()
        _exceptionOnError = False
    End Sub

    ''' <summary>
    ''' Attaches the response to the logger only; Compare keeps its non-throwing default.
    ''' </summary>
    Public Sub New(ByRef response As Pellelix.QuickIntegrationKit.IPellelixResponse)
        log.QIKResponse = response
        _exceptionOnError = False
    End Sub

    ''' <summary>
    ''' Passing True for exceptionOnError makes Compare throw when a Number comparison receives
    ''' non-numeric input, instead of logging a warning and comparing the raw values.
    ''' </summary>
    Public Sub New(ByRef response As Pellelix.QuickIntegrationKit.IPellelixResponse, ByVal exceptionOnError As Boolean)
        log.QIKResponse = response
        _exceptionOnError = exceptionOnError
    End Sub
#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Prepares both inputs according to compareType and then applies the operator through the
    ''' private helpers, which use late-bound operators, so the runtime types left after preparation
    ''' decide between numeric and text comparison. Example: "9" and "10" with Number and LessThan
    ''' become 9.0 and 10.0 and give True; with StringCaseSensitive they stay strings, and "9" &lt;
    ''' "10" is False because the character 9 sorts after 1.
    ''' </summary>
    Public Function Compare(ByVal input1 As Object, ByVal input2 As Object, ByVal compareType As CompareTypeEnum, ByVal compareOperator As CompareOperatorEnum) As Boolean
        log.StartMethod("Compare")

        Dim result As Boolean = False
        log.WriteLog("Input1 = " & input1)
        log.WriteLog("Input2 = " & input2)
        log.WriteLog("Compare Type = " & compareType.ToString())
        log.WriteLog("Compare Operator = " & compareOperator.ToString())

        'Apply case sensitivity
        If compareType = CompareTypeEnum.StringCaseInsensitive Then
            log.WriteLog("Setting case sensitivity = False")
            input1 = input1.ToString().ToLower()
            input2 = input2.ToString().ToLower()
        End If

        'Validate input type is convertible to numeric value
        If compareType = CompareTypeEnum.Number Then
            ' Both values must pass IsNumeric before either is converted; if only one is numeric,
            ' neither is converted and the comparison below runs on the values as they came in.
            If IsNumeric(input1) And IsNumeric(input2) Then
                input1 = CDbl(input1)
                input2 = CDbl(input2)
            Else
                log.WriteLog("Comparison type selected is number but input is not numeric (Input 1 = " & input1 & ", Input 2 = " & input2 & ")", IPLogging.LogLevelEnum.Warning)
                ' With the flag off, the warning is the only effect and execution falls through to
                ' the comparison with the unconverted values.
                If _exceptionOnError Then
                    Throw New Exception("Comparison type selected is number but input is not numeric (Input 1 = " & input1 & ", Input 2 = " & input2 & ").")
                End If
            End If
        End If

        'Compare the input values
        Select Case compareOperator
            Case CompareOperatorEnum.Equals
                result = CompareEquals(input1, input2)
            Case CompareOperatorEnum.DoesNotEqual
                ' DoesNotEqual and DoesNotMatchPattern are the negation of the Equals and
                ' MatchesPattern helpers rather than separate comparisons.
                If CompareEquals(input1, input2) = False Then
                    result = True
                End If
            Case CompareOperatorEnum.LessThan
                result = CompareLessThan(input1, input2)
            Case CompareOperatorEnum.LessThanOrEquals
                result = CompareLessThan(input1, input2, True)
            Case CompareOperatorEnum.GreaterThan
                result = CompareGreaterThan(input1, input2)
            Case CompareOperatorEnum.GreaterThanOrEquals
                result = CompareGreaterThan(input1, input2, True)
            Case CompareOperatorEnum.MatchesPattern
                result = CompareMatchesPattern(input1, input2)
            Case CompareOperatorEnum.DoesNotMatchPattern
                If CompareMatchesPattern(input1, input2) = False Then
                    result = True
                End If
        End Select

        log.WriteLog("Result = " & result.ToString())
        log.EndMethod()
        Return result
    End Function

    Private Function CompareEquals(ByVal input1 As Object, ByVal input2 As Object) As Boolean
        log.StartMethod("CompareEquals")

        ' The second = is a late-bound comparison: two Doubles compare as numbers, two Strings
        ' compare as text, and mixed types follow Visual Basic's conversion rules.
        Dim result As Boolean = input1 = input2

        log.WriteLog("Result = " & result.ToString())
        log.EndMethod()
        Return result
    End Function

    ''' <summary>
    ''' orEqualTo switches the test from &gt; to &gt;=; both are late-bound, so the result depends
    ''' on the runtime types Compare left in place.
    ''' </summary>
    Private Function CompareGreaterThan(ByVal input1 As Object, ByVal input2 As Object, Optional ByVal orEqualTo As Boolean = False) As Boolean
        log.StartMethod("CompareGreaterThan")

        Dim result As Boolean = False
        If orEqualTo Then
            If input1 >= input2 Then
                result = True
            End If
        ElseIf input1 > input2 Then
            result = True
        End If

        log.WriteLog("Result = " & result.ToString())
        log.EndMethod()
        Return result
    End Function

    ''' <summary>
    ''' Mirrors CompareGreaterThan with &lt; and &lt;=; Compare passes True for LessThanOrEquals.
    ''' </summary>
    Private Function CompareLessThan(ByVal input1 As Object, ByVal input2 As Object, Optional ByVal orEqualTo As Boolean = False) As Boolean
        log.StartMethod("CompareLessThan")

        Dim result As Boolean = False
        If orEqualTo Then
            If input1 <= input2 Then
                result = True
            End If
        ElseIf input1 < input2 Then
            result = True
        End If

        log.WriteLog("Result = " & result.ToString())
        log.EndMethod()
        Return result
    End Function

    Private Function CompareMatchesPattern(ByVal input1 As Object, ByVal input2 As Object) As Boolean
        log.StartMethod("CompareMatchesPattern")

        ' input2 is the pattern and input1 the text; Multiline lets ^ and $ match at every line
        ' break, and without IgnoreCase any case-insensitivity comes only from Compare lowercasing
        ' both values beforehand.
        Dim result As Boolean = Regex.IsMatch(input1.ToString(), input2.ToString(), RegexOptions.Multiline)

        log.WriteLog("Result = " & result.ToString())
        log.EndMethod()
        Return result
    End Function

    ''' <summary>
    ''' Join a list of strings into a single string separated by the delimiter
    ''' </summary>
    ''' <param name="strings">The strings to be joined</param>
    ''' <param name="delimiter">The delimiter placed between the strings</param>
    ''' <returns>The joined string</returns>
    Public Function JoinStringsByDelimiter(ByVal strings As ArrayList, ByVal delimiter As String) As String
        log.StartMethod("JoinStringsByDelimiter")

        Dim result As New StringBuilder
        ' Both null checks run before the loop; an empty list passes them and yields an empty
        ' string.
        If IsNothing(strings) Then
            Throw New Exception("Array of strings cannot be null")
        End If

        If IsNothing(delimiter) Then
            Throw New Exception("Delimiter cannot be null")
        End If

        log.WriteLog("Number of strings = " & strings.Count)
        ' Each element goes through ToString, and the delimiter is appended only between elements,
        ' so the elements b and a with delimiter ; give b;a with no trailing delimiter; a null
        ' element makes ToString throw.
        For i As Integer = 0 To strings.Count - 1
            log.WriteLog("String " & (i + 1).ToString() & " = " & strings.Item(i).ToString())
            result.Append(strings.Item(i).ToString())
            If i <> strings.Count - 1 Then
                result.Append(delimiter)
            End If
        Next

        log.WriteLog("Result = " & result.ToString())
        log.EndMethod()
        Return result.ToString()
    End Function

    ''' <summary>
    ''' Copies the array into an ArrayList in the same order, because SortArrayList and
    ''' JoinStringsByDelimiter both take ArrayList.
    ''' </summary>
    Private Function ConvertStringArrayToArrayList(ByVal stringArray As String()) As ArrayList
        log.StartMethod("ConvertStringArrayToArrayList")
        log.WriteLog("Array Entries = " & stringArray.Length)

        Dim list As New ArrayList
        For i As Integer = 0 To stringArray.Length - 1
            list.Add(stringArray(i))
        Next

        log.WriteLog("ArrayList Entries = " & list.Count)
        log.EndMethod()
        Return list
    End Function

    ''' <summary>
    ''' Treats the formula as arithmetic on 0 and 1 values: OR becomes + and AND becomes *,
    ''' DataTable.Compute evaluates the expression, and any result above zero counts as True.
    ''' Example: 1 AND 0 OR 1 becomes 1 * 0 + 1, which computes to 1 and returns True, while 1 AND 0
    ''' becomes 1 * 0, computes to 0 and returns False.
    ''' </summary>
    Public Function EvaluateFormula(ByVal formula As String) As Boolean
        log.StartMethod("EvaluateFormula")
        log.WriteLog("Formula = " & formula.ToString())

        ' The empty DataTable is used only for its expression evaluator; the empty filter argument
        ' applies no row filter.
        Dim dt As DataTable = New DataTable
        ' Compute returns an Object, so the comparison with 0 is late-bound on whatever type the
        ' expression produced.
        Dim result As Boolean = dt.Compute(EvaluateFormulaReplaceOperators(formula), "") > 0
        log.WriteLog("Result = " & result.ToString())
        log.EndMethod()
        Return result
    End Function

    Private Function EvaluateFormulaReplaceOperators(ByVal formula As String) As String
        log.StartMethod("EvaluateFormulaReplaceOperators")
        log.WriteLog("Initial Formula = " & formula)

        ' String.Replace is ordinal and case-sensitive, so only uppercase OR and AND are
        ' converted, and each occurrence is replaced, including one inside a longer word.
        Dim result As String = formula.Replace("OR", "+")
        result = result.Replace("AND", "*")
        log.WriteLog("Updated Formula = " & result)
        log.EndMethod()
        Return result
    End Function

    ''' <summary>
    ''' Defaults to case-insensitive matching; ManipulateString, GetFunctionName,
    ''' GetFunctionDataArguments and ProcessFunctionFindPattern all call this overload.
    ''' </summary>
    Public Function FindPatternInString(ByVal inputString As String, ByVal pattern As String) As MatchCollection
        Return FindPatternInString(inputString, pattern, False)
    End Function

    ''' <summary>
    ''' Singleline is always set, so . also matches line breaks and a token spread over several
    ''' lines can still be found; caseSensitiveMatch only toggles IgnoreCase.
    ''' </summary>
    Public Function FindPatternInString(ByVal inputString As String, ByVal pattern As String, ByVal caseSensitiveMatch As Boolean) As MatchCollection
        log.StartMethod("FindPatternInString")
        log.WriteLog("Input String = " & inputString)
        log.WriteLog("Pattern = " & pattern)
        log.WriteLog("Case Sensitivity = " & caseSensitiveMatch.ToString())

        Dim matches As MatchCollection
        If caseSensitiveMatch Then
            matches = Regex.Matches(inputString, pattern, RegexOptions.Singleline)
        Else
            matches = Regex.Matches(inputString, pattern, RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        End If

        ' Reading Count and iterating the collection for the log evaluates every match before the
        ' collection is returned.
        log.WriteLog("Matches Found = " & matches.Count)
        For Each match As Match In matches
            log.WriteLog("Match = """ & match.Value & """ found at index " & match.Index & " with a length of " & match.Length)
        Next

        log.EndMethod()
        Return matches
    End Function

    ''' <summary>
    ''' Retrieve the data passed to a function (i.e. retrieve the DateDiff data from DateDiff(11/24/2010 10:00 AM, 11/24/2010 8:00 AM, Days) should return 11/24/2010 10:00 AM, 11/24/2010 8:00 AM, Days)
    ''' </summary>
    ''' <param name="functionString">The full function call and data passed to function</param>
    ''' <param name="functionName">The name of the function</param>
    ''' <returns>A string representing the data passed to the function</returns>
    Private Function GetFunctionData(ByVal functionString As String, ByVal functionName As String) As String
        log.StartMethod("GetFunctionData")
        log.WriteLog("Function String = " & functionString)
        log.WriteLog("Function Name   = " & functionName)

        ' Mid is 1-based: starting at Len(functionName) + 2 skips the name and the opening
        ' parenthesis, and the length leaves off the last character, which is the closing
        ' parenthesis. Example: Upper(abc) has length 10 and a name of length 5, so Mid starts at
        ' position 7 and takes 3 characters, giving abc; Trim then strips surrounding spaces.
        Dim functionData As String = Trim(Mid(functionString, Len(functionName) + 2, Len(functionString) - (Len(functionName) + 2)))

        log.WriteLog("Result = " & functionData)
        log.EndMethod()
        Return functionData
    End Function

    ''' <summary>
    ''' Retrieve the arguments passed to a function
    ''' </summary>
    ''' <param name="functionString">The full function call and data passed to the function</param>
    ''' <param name="functionName">The name of the function</param>
    ''' <remarks>Data is being passed by string so we only want to split the arguments where a separator is found if the point where the separator is found is not within an argument.  For example, DateDiff(11/24/2010 10:00 AM, 11/24/2010 8:00 AM, Days) would pass in 3 arguments (11/24/2010 10:00 AM, 11/24/2010 8:00 AM, and Days) whereas Replace("my name is, "Blah", "Bob") would only pass in 3 arguments (my name is, Blah, and Bob).  This function will parse through the string by character and build the appropriate arguments.</remarks>
    ''' <returns>An ArrayList containing the arguments passed to the function</returns>
    Private Function GetFunctionDataArguments(ByVal functionString As String, ByVal functionName As String) As ArrayList
        log.StartMethod("GetFunctionDataArguments")
        log.WriteLog("Function String = " & functionString)
        log.WriteLog("Function Name   = " & functionName)

        Dim arguments As New ArrayList

        'Return all text after the function name
        Dim data As String
        ' The data is trimmed, so its last character is the last character of the final argument,
        ' and the branches below that check for the final position rely on this.
        data = GetFunctionData(functionString, functionName)

        'Exclude double and single quotes
        Dim enclosingChar As String
        Dim currentArgument As String

        ' inArgument marks that characters are being collected; enclosingChar holds the opening
        ' quote of a quoted argument and stays empty for an unquoted one, and it is what lets a
        ' comma inside quotes be kept as text.
        Dim inArgument As Boolean = False
        enclosingChar = String.Empty
        currentArgument = String.Empty

        'Parse through the string character by character
        For i As Integer = 0 To data.Length - 1
            'If we are not inside an argument
            If inArgument = False Then
                'If we encounter a double quote or single quote, this will be the start of the word that we are looking for
                If data.Chars(i) = Chr(34) Or data.Chars(i) = Chr(39) Then
                    ' The opening quote itself is not stored, so a quoted value excludes its
                    ' quotes but keeps any spaces inside them.
                    inArgument = True
                    enclosingChar = data.Chars(i)
                ElseIf data.Chars(i) = "," Then
                    log.WriteLog("Adding Argument = " & currentArgument)
                    arguments.Add(currentArgument)
                    enclosingChar = String.Empty
                    currentArgument = String.Empty
                Else
                    ' Spaces before an unquoted argument are skipped; any other character starts
                    ' the argument and is kept.
                    If data.Chars(i) <> " " Then
                        inArgument = True
                        currentArgument = currentArgument & data.Chars(i)
                    End If
                End If
            Else
                ' Only a quoted argument can take this branch, because for an unquoted one
                ' enclosingChar is empty and no single character equals it.
                If data.Chars(i) = enclosingChar Then
                    'Here we will check if the quote found is actually part of the data being passed to the function (i.e. showTemplateName(DateDiff(Now(), #6/20/2010 11:44:44 AM#, Minutes) But Successful - ...) will show a " found midway but is really part of the data
                    If i < data.Length - 1 Then
                        ' Mid is 1-based, so position i + 1 is the quote itself and possibleEnd
                        ' runs from the quote to the end of the data.
                        Dim possibleEnd As String = Mid(data, i + 1, Len(data) - i)
                        log.WriteLog("(Index = " & i & "): End of argument qualifier identified (" & data.Chars(i) & "), verifying if really end of argument")


                        ' The bracketed class matches a literal comma, pipe or dollar sign after
                        ' optional whitespace, so the first match starts at index 1 only when such
                        ' a character, with nothing but whitespace in between, directly follows
                        ' the quote.
                        Dim qualifierMatches As MatchCollection = FindPatternInString(possibleEnd, "\s*[,|$]")

                        If (qualifierMatches.Count > 0) Then
                            ' Example: in the data "a"b", x the quote after a is followed by b, so
                            ' the first match is at index 3 and the quote is kept as text; the
                            ' next quote is followed directly by the comma, matches at index 1 and
                            ' closes the argument, giving a"b.
                            If (qualifierMatches(0).Index = 1) Then
                                log.WriteLog("(Index = " & i & "): End of argument qualifier verified")
                                ' enclosingChar stays set here; the comma that follows clears it
                                ' in the outer branch.
                                inArgument = False
                            Else
                                log.WriteLog("(Index = " & i & "): End of argument qualifier ignored and added to argument text")
                                currentArgument = currentArgument & data.Chars(i)
                            End If
                        Else
                            ' No comma, pipe or dollar sign anywhere after the quote, so it is
                            ' kept as text.
                            currentArgument = currentArgument & data.Chars(i)
                        End If

                    Else
                        ' A quote in the last position closes the argument, since GetFunctionData
                        ' has already removed the closing parenthesis that came after it.
                        inArgument = False
                    End If
                ElseIf data.Chars(i) = "," And enclosingChar = String.Empty Then
                    log.WriteLog("Adding Argument = " & currentArgument)
                    arguments.Add(currentArgument)
                    currentArgument = String.Empty
                    inArgument = False
                ElseIf data.Chars(i) = " " And enclosingChar = String.Empty Then
                    If i < data.Length - 1 Then
                        Dim possibleEnd As String = Mid(data, i + 1, Len(data) - i)
                        log.WriteLog("(Index = " & i & "): End of argument qualifier identified (" & data.Chars(i) & "), verifying if really end of argument")

                        Dim qualifierMatches As MatchCollection = FindPatternInString(possibleEnd, "\s*[,|$]")

                        If (qualifierMatches.Count > 0) Then
                            If (qualifierMatches(0).Index <> 0) Then
                                log.WriteLog("(Index = " & i & "): End of argument qualifier ignored and added to argument text")
                                currentArgument = currentArgument & data.Chars(i)
                            End If
                        Else
                            ' With no later separator the space is kept, so inner spaces of the
                            ' final unquoted argument survive.
                            currentArgument = currentArgument & data.Chars(i)
                        End If

                    Else
                        inArgument = False
                    End If
                Else
                    ' Any other character is kept as text, including a quote that does not begin
                    ' an argument and a comma inside a quoted one.
                    currentArgument = currentArgument & data.Chars(i)
                End If
            End If
        Next

        log.WriteLog("Adding Argument = " & currentArgument)
        ' The last argument is added unconditionally, so empty data yields one empty argument and
        ' a trailing comma yields an empty final argument; Len() therefore sees one empty string
        ' and returns 0.
        arguments.Add(currentArgument)

        For i As Integer = 0 To arguments.Count - 1
            log.WriteLog("Argument " & (i + 1).ToString() & " = " & arguments(i))
        Next

        log.EndMethod()
        Return arguments
    End Function

    ''' <summary>
    ''' Retrieve the function name from the function call (i.e. DateDiff from DateDiff(11/24/2010 10:00 AM, 11/24/2010 8:00 AM, Days))
    ''' </summary>
    ''' <param name="functionString">The full function call and data passed to function</param>
    ''' <returns>A string representing the function name that was called</returns>
    Private Function GetFunctionName(ByVal functionString As String) As String
        log.StartMethod("GetFunctionName")
        log.WriteLog("Function String = " & functionString)

        Dim functionName As String = String.Empty
        ' The lazy group with a lookahead for ( returns everything before the first opening
        ' parenthesis, so a name can never contain one; with no parenthesis the name stays empty
        ' and ProcessManipulationFunction rejects it as an invalid call.
        Dim matches As MatchCollection = FindPatternInString(functionString, "^(.*?)(?=\()")
        If (matches.Count > 0) Then
            functionName = matches.Item(0).Value
        End If

        log.WriteLog("Result = " & functionName)
        log.EndMethod()
        Return functionName
    End Function

    Public Function ManipulateString(ByVal inputString As String) As String
        log.StartMethod("ManipulateString")
        log.WriteLog("Input String = " & inputString)

        _originalInput = inputString

        Dim result As String = inputString
        ' Balancing-group pattern: after <@, a lazily matched name and (, the atomic group
        ' repeatedly takes either another <@name( opener, pushing a DEPTH capture, a )> closer,
        ' popping one, or a single character; the conditional fails while any nested opener is
        ' unclosed, so each match spans one outermost token together with all its nested tokens.
        Dim searchPattern As String = "\<\@.+?\((?>\.*?\<\@.+?\((?<DEPTH>)|\)\>(?<-DEPTH>)|.?)*(?(DEPTH)(?!))\)\>"
        Dim matches As MatchCollection = FindPatternInString(inputString, searchPattern)

        ' Matches were found in the original input but replacements go into result, so each later
        ' index is moved left by the total shrinkage so far; a replacement longer than its token
        ' makes this negative and moves later indexes right.
        Dim sizeDifferential As Integer = 0
        Dim manipulatedString As String

        For Each match As Match In matches
            log.WriteLog("Searching for nested data manipulation functions in " & match.Value)
            ' Mid is 1-based: starting at 3 drops <@, and a length of Len - 3 drops the trailing
            ' >, keeping Name(...) with its closing parenthesis. Example: <@Upper(x)> has length
            ' 11, so Mid takes 8 characters from position 3 and gives Upper(x).
            Dim unmanipulatedString As String = Mid(match.Value, 3, Len(match.Value) - 3)
            Dim nestedMatches As MatchCollection = FindPatternInString(unmanipulatedString, searchPattern)
            ' Nested tokens are expanded first, so the outer function sees their results as plain
            ' text in its argument list; a result containing a comma or a quote is then split or
            ' unquoted by GetFunctionDataArguments like any typed argument.
            If nestedMatches.Count > 0 Then
                log.WriteLog("Found nested data manipulation functions in " & match.Value)

                ' This recursive call also resets _originalInput to the inner text.
                Dim preprocessedString As String = Me.ManipulateString(unmanipulatedString)
                manipulatedString = ProcessManipulationFunction(preprocessedString)

            Else
                manipulatedString = ProcessManipulationFunction(unmanipulatedString)
            End If

            ' The range replace only touches the span where this token now sits, so identical
            ' token text elsewhere is handled by its own iteration. Example: in
            ' x<@Upper(a)>y<@Len(ab)> the first token, at index 1 with length 11, becomes A and
            ' sizeDifferential becomes 10; the second token at original index 13 is then replaced
            ' at 13 - 10 = 3 in xAy<@Len(ab)>.
            result = ReplaceString(result, match.Value, manipulatedString, match.Index - sizeDifferential, match.Length)
            sizeDifferential = sizeDifferential + (match.Length - manipulatedString.Length)
        Next

        log.WriteLog("Result = " & result)
        log.EndMethod()
        Return result
    End Function

    ''' <summary>
    ''' Processes the DateDiff function
    ''' </summary>
    ''' <param name="functionData">The arguments passed to the DateDiff function</param>
    ''' <returns>The result of the DateDiff function in the interval specified</returns>
    Private Function ProcessFunctionDateDiff(ByVal functionData As ArrayList) As String
        log.StartMethod("ProcessFunctionDateDiff")

        Dim result As String = String.Empty
        ' The validator throws on any problem instead of returning False, so this test either
        ' passes or never returns; the same holds for every ProcessFunction method below.
        If ValidateFunctionDateDiffArguments(functionData) Then
            ' Assigning the string arguments to DateTime relies on late-bound date conversion,
            ' which IsDate in the validator has already checked.
            Dim d1 As DateTime = functionData.Item(0)
            Dim d2 As DateTime = functionData.Item(1)
            ' The first argument is subtracted from the second, so a first value later than the
            ' second gives a negative result. Example: 10:00 AM then 11:30 AM with Minutes gives
            ' 90, and with Hours gives 1.5.
            Dim dateDiff As TimeSpan = d2 - d1
            Dim scale As String = functionData.Item(2).ToString().ToLower()
            ' Each plain name and its total counterpart read the same fractional Total property,
            ' so Days and TotalDays both give 1.5 for a 36-hour gap; the validator allows only
            ' these eight names, so one case always matches.
            Select Case scale
                Case "days", "totaldays"
                    result = dateDiff.TotalDays.ToString()
                Case "hours", "totalhours"
                    result = dateDiff.TotalHours.ToString()
                Case "minutes", "totalminutes"
                    result = dateDiff.TotalMinutes.ToString()
                Case "seconds", "totalseconds"
                    result = dateDiff.TotalSeconds.ToString()
            End Select
        End If

        log.WriteLog("Result = " & result)
        log.EndMethod()
        Return result
    End Function

    ''' <summary>
    ''' Processes the Diff function
    ''' </summary>
    ''' <param name="functionData">The arguments passed to the Diff function</param>
    ''' <returns>The result of the Diff function</returns>
    Private Function ProcessFunctionDiff(ByVal functionData As ArrayList) As String
        log.StartMethod("ProcessFunctionDiff")

        Dim result As String = String.Empty
        If ValidateFunctionDiffArguments(functionData) Then
            ' First argument minus second, each converted to Double after the validator's
            ' IsNumeric checks.
            Dim diff As Double = CType(functionData.Item(0), Double) - CType(functionData.Item(1), Double)
            If functionData.Count = 3 Then
                ' The third argument is the number of decimal places: that many zeros follow the
                ' point, and the # placeholders print no leading zero. Example: 7.456 with 2 gives
                ' 7.46 and 0.5 with 2 gives .50; without a third argument the full Double text is
                ' returned, and a negative count makes PadRight throw.
                result = Format(diff, "####################." & String.Empty.PadRight(CType(functionData.Item(2), Int32), "0"c))
                log.WriteLog("Result = " & diff.ToString() & ", Setting precision to " & functionData.Item(2).ToString() & " decimals")
            Else
                result = diff.ToString()
            End If
        End If

        log.WriteLog("Result = " & result)
        log.EndMethod()
        Return result
    End Function

    ''' <summary>
    ''' Processes the Div function
    ''' </summary>
    ''' <param name="functionData">The arguments passed to the Div function</param>
    ''' <returns>The result of the Div function</returns>
    Private Function ProcessFunctionDiv(ByVal functionData As ArrayList) As String
        log.StartMethod("ProcessFunctionDiv")

        Dim result As String = String.Empty
        If ValidateFunctionDivArguments(functionData) Then
            ' Dividing Doubles by zero does not throw; it yields infinity or NaN, which is then
            ' formatted like any other value. Decimal places work as in ProcessFunctionDiff.
            Dim quotient As Double = CType(functionData.Item(0), Double) / CType(functionData.Item(1), Double)
            If functionData.Count = 3 Then
                result = Format(quotient, "####################." & String.Empty.PadRight(CType(functionData.Item(2), Int32), "0"c))
                log.WriteLog("Result = " & quotient.ToString() & ", Setting precision to " & functionData.Item(2).ToString() & " decimals")
            Else
                result = quotient.ToString()
            End If
        End If

        log.WriteLog("Result = " & result)
        log.EndMethod()
        Return result
    End Function

    ''' <summary>
    ''' Processes the Field function
    ''' </summary>
    ''' <param name="functionData">The arguments passed to the Field function</param>
    ''' <returns>The result of the Field function</returns>
    Private Function ProcessFunctionField(ByVal functionData As ArrayList) As String
        log.StartMethod("ProcessFunctionField")

        Dim result As String = String.Empty
        If ValidateFunctionFieldArguments(functionData) Then

            Dim useRegex As Boolean = False
            ' Arguments are the text, the delimiter, a 1-based field number and an optional true
            ' or false flag that makes the delimiter a regular expression.
            If functionData.Count = 4 Then
                useRegex = functionData.Item(3).ToString().ToLower() = "true"
            End If

            ' An empty text makes SplitStringByDelimiter throw rather than return an empty field.
            Dim strings() As String = SplitStringByDelimiter(functionData.Item(0), functionData.Item(1), useRegex)
            ' The field number stays a string and is converted by the late-bound comparison and
            ' subtraction; a number past the last field gives an empty string. Example:
            ' Field("a,b,c", ",", 2) splits into a, b and c and returns b, with the comma quoted
            ' so the argument parser does not treat it as a separator.
            If strings.Length >= functionData.Item(2) Then
                result = strings(functionData.Item(2) - 1)
            End If
        End If

        log.WriteLog("Result = " & result)
        log.EndMethod()
        Return result
    End Function

    ''' <summary>
    ''' Processes the FindPattern function
    ''' </summary>
    ''' <param name="functionData">The arguments passed to the FindPattern function</param>
    ''' <returns>The result of the FindPattern function</returns>
    Private Function ProcessFunctionFindPattern(ByVal functionData As ArrayList) As String
        log.StartMethod("ProcessFunctionFindPattern")

        Dim result As String = String.Empty
        If ValidateFunctionFindPatternArguments(functionData) Then
            ' Uses the case-insensitive overload; the third argument picks the nth match, 1-based,
            ' and a missing match gives an empty string. Example: FindPattern(a1b22, \d+, 2) finds
            ' 1 and 22 and returns 22. A pattern containing a comma has to be quoted.
            Dim matches As MatchCollection = FindPatternInString(functionData.Item(0), functionData.Item(1))
            If matches.Count >= functionData.Item(2) Then
                result = matches(functionData.Item(2) - 1).ToString()
            End If
        End If

        log.WriteLog("Result = " & result)
        log.EndMethod()
        Return result
    End Function

    ''' <summary>
    ''' Processes the Format function
    ''' </summary>
    ''' <param name="functionData">The arguments passed to the Format function</param>
    ''' <returns>The result of the Format function</returns>
    Private Function ProcessFunctionFormat(ByVal functionData As ArrayList) As String
        log.StartMethod("ProcessFunctionFormat")

        Dim result As String = String.Empty
        If ValidateFunctionFormatArguments(functionData) Then
            ' Not applies to the whole comparison, so an empty value returns an empty string. The
            ' numeric test runs before the date test, so a value that passes both is formatted as
            ' a number. Example: Format(3.14159, 0.00) gives 3.14, and text that is neither
            ' numeric nor a date comes back unchanged.
            If Not functionData.Item(0) = String.Empty Then
                If IsNumeric(functionData.Item(0)) Then
                    log.WriteLog("Identified input as Numeric format")
                    result = Format(CType(functionData.Item(0), Double), functionData.Item(1).ToString())
                ElseIf IsDate(functionData.Item(0)) Then
                    log.WriteLog("Identified input as Date format")
                    result = Format(CType(functionData.Item(0), DateTime), functionData.Item(1).ToString())
                Else
                    log.WriteLog("Input is neither numeric or date, returning original input")
                    result = functionData.Item(0).ToString()
                End If
            End If
        End If

        log.WriteLog("Result = " & result)
        log.EndMethod()
        Return result
    End Function

    ''' <summary>
    ''' Processes the If function
    ''' </summary>
    ''' <param name="functionData">The arguments passed to the If function</param>
    ''' <returns>The result of the If function</returns>
    Private Function ProcessFunctionIf(ByVal functionData As ArrayList) As String
        log.StartMethod("ProcessFunctionIf")

        Dim result As String = String.Empty
        ' Arguments are the operator, the first value, the second value, the result when true, the
        ' result when false and an optional number or string type; without number the comparison
        ' is case-sensitive text.
        Dim compareType As AdvancedDataManipulation.CompareTypeEnum = CompareTypeEnum.StringCaseSensitive
        If ValidateFunctionIfArguments(functionData) Then
            Dim input1 As Object = functionData.Item(1)
            Dim input2 As Object = functionData.Item(2)

            ' When number is asked for but either value is not numeric, the comparison falls back
            ' to text, so Compare never meets non-numeric Number input from here. Example: If(<,
            ' 9, 10, yes, no, number) compares 9.0 with 10.0 and returns yes; without the sixth
            ' argument it compares the strings 9 and 10 and returns no.
            If functionData.Count = 6 Then
                If functionData.Item(5).ToString().ToLower() = "number" Then
                    log.WriteLog("Setting comparison type = Number")
                    If IsNumeric(input1.ToString()) And IsNumeric(input2.ToString()) Then
                        input1 = CDbl(input1)
                        input2 = CDbl(input2)
                        compareType = CompareTypeEnum.Number
                    Else
                        log.WriteLog("Values are not numeric, resetting comparison type = String")
                    End If
                End If
            End If

            ' Each symbol maps to one CompareOperatorEnum value, and the chosen result argument is
            ' returned as the text given.
            Dim compareSymbol As String = functionData.Item(0).ToString()
            If compareSymbol = "=" Then
                If Compare(input1, input2, compareType, CompareOperatorEnum.Equals) = True Then
                    result = functionData.Item(3).ToString()
                Else
                    result = functionData.Item(4).ToString()
                End If
            ElseIf compareSymbol = "<" Then
                If Compare(input1, input2, compareType, CompareOperatorEnum.LessThan) = True Then
                    result = functionData.Item(3).ToString()
                Else
                    result = functionData.Item(4).ToString()
                End If
            ElseIf compareSymbol = ">" Then
                If Compare(input1, input2, compareType, CompareOperatorEnum.GreaterThan) = True Then
                    result = functionData.Item(3).ToString()
                Else
                    result = functionData.Item(4).ToString()
                End If
            ElseIf compareSymbol = "<=" Then
                If Compare(input1, input2, compareType, CompareOperatorEnum.LessThanOrEquals) = True Then
                    result = functionData.Item(3).ToString()
                Else
                    result = functionData.Item(4).ToString()
                End If
            ElseIf compareSymbol = ">=" Then
                If Compare(input1, input2, compareType, CompareOperatorEnum.GreaterThanOrEquals) = True Then
                    result = functionData.Item(3).ToString()
                Else
                    result = functionData.Item(4).ToString()
                End If
            ElseIf compareSymbol = "<>" Then
                If Compare(input1, input2, compareType, CompareOperatorEnum.DoesNotEqual) = True Then
                    result = functionData.Item(3).ToString()
                Else
                    result = functionData.Item(4).ToString()
                End If
            Else
                log.WriteLog("Invalid operator provided for if function (value = " & functionData.Item(0).ToString() & ")")
                Throw New Exception("Invalid operator provided for if function (value = " & functionData.Item(0).ToString() & ").")
            End If
        End If

        log.WriteLog("Result = " & result)
        log.EndMethod()
        Return result
    End Function

    ''' <summary>
    ''' Processes the InStr function
    ''' </summary>
    ''' <param name="functionData">The arguments passed to the InStr function</param>
    ''' <returns>The result of the InStr function</returns>
    Private Function ProcessFunctionInStr(ByVal functionData As ArrayList) As String
        log.StartMethod("ProcessFunctionInStr")

        Dim result As String = String.Empty
        If ValidateFunctionInStrArguments(functionData) Then
            ' Returns the 1-based position of the second argument in the first, or 0 when absent;
            ' Binary makes the search case-sensitive. Example: InStr(hello, l) gives 3.
            result = InStr(functionData.Item(0), functionData.Item(1), CompareMethod.Binary).ToString()
        End If

        log.WriteLog("Result = " & result)
        log.EndMethod()
        Return result
    End Function

    ''' <summary>
    ''' Processes the Left function
    ''' </summary>
    ''' <param name="functionData">The arguments passed to the Left function</param>
    ''' <returns>The result of the Left function</returns>
    Private Function ProcessFunctionLeft(ByVal functionData As ArrayList) As String
        log.StartMethod("ProcessFunctionLeft")

        Dim result As String = String.Empty
        If ValidateFunctionLeftArguments(functionData) Then
            ' The validator demands at least two arguments and later ones are ignored; a count
            ' beyond the text's length returns the whole text. Example: Left(abcdef, 3) gives abc.
            result = Left(functionData.Item(0), CType(functionData.Item(1), Int32))
        End If

        log.WriteLog("Result = " & result)
        log.EndMethod()
        Return result
    End Function

    ''' <summary>
    ''' Processes the Len function
    ''' </summary>
    ''' <param name="functionData">The arguments passed to the Len function</param>
    ''' <returns>The result of the Len function</returns>
    Private Function ProcessFunctionLen(ByVal functionData As ArrayList) As String
        log.StartMethod("ProcessFunctionLen")

        Dim result As String = String.Empty
        If ValidateFunctionLenArguments(functionData) Then
            ' The Integer length is stored through implicit conversion to String; unquoted
            ' arguments have already lost their surrounding spaces, so only spaces inside quotes
            ' are counted.
            result = functionData.Item(0).ToString().Length
        End If

        log.WriteLog("Result = " & result)
        log.EndMethod()
        Return result
    End Function

    ''' <summary>
    ''' Processes the Lower function
    ''' </summary>
    ''' <param name="functionData">The arguments passed to the Lower function</param>
    ''' <returns>The result of the Lower function</returns>
    Private Function ProcessFunctionLower(ByVal functionData As ArrayList) As String
        log.StartMethod("ProcessFunctionLower")

        Dim result As String = String.Empty
        If ValidateFunctionLowerArguments(functionData) Then
            ' ToLower uses the current culture.
            result = functionData.Item(0).ToString().ToLower()
        End If

        log.WriteLog("Result = " & result)
        log.EndMethod()
        Return result
    End Function

    ''' <summary>
    ''' Processes the LTrim function
    ''' </summary>
    ''' <param name="functionData">The arguments passed to the LTrim function</param>
    ''' <returns>The result of the LTrim function</returns>
    Private Function ProcessFunctionLTrim(ByVal functionData As ArrayList) As String
        log.StartMethod("ProcessFunctionLTrim")

        Dim result As String = String.Empty
        If ValidateFunctionLTrimArguments(functionData) Then
            ' LTrim removes leading spaces; since the parser already drops spaces around unquoted
            ' arguments, this only changes quoted ones, turning " a " into "a ".
            result = LTrim(functionData.Item(0).ToString())
        End If

        log.WriteLog("Result = " & result)
        log.EndMethod()
        Return result
    End Function

    ''' <summary>
    ''' Processes the Mid function
    ''' </summary>
    ''' <param name="functionData">The arguments passed to the Mid function</param>
    ''' <returns>The result of the Mid function</returns>
    Private Function ProcessFunctionMid(ByVal functionData As ArrayList) As String
        log.StartMethod("ProcessFunctionMid")

        Dim result As String = String.Empty
        If ValidateFunctionMidArguments(functionData) Then
            ' Start and length are 1-based and both checked to be positive; a start past the end
            ' gives an empty string. Example: Mid(abcdef, 2, 3) gives bcd.
            result = Mid(functionData.Item(0), CType(functionData.Item(1), Int32), CType(functionData.Item(2), Int32))
        End If

        log.WriteLog("Result = " & result)
        log.EndMethod()
        Return result
    End Function

    ''' <summary>
    ''' Processes the Mult function
    ''' </summary>
    ''' <param name="functionData">The arguments passed to the Mult function</param>
    ''' <returns>The result of the Mult function</returns>
    Private Function ProcessFunctionMult(ByVal functionData As ArrayList) As String
        log.StartMethod("ProcessFunctionMult")

        Dim result As String = String.Empty
        If ValidateFunctionMultArguments(functionData) Then
            ' Starts from the first argument as a Double and multiplies in each later one, which
            ' the late-bound operator converts from string. Example: Mult(2, 3, 0.5) gives 3.
            Dim product As Double = CType(functionData.Item(0), Double)
            If functionData.Count > 1 Then
                For i As Integer = 1 To functionData.Count - 1
                    product = product * functionData.Item(i)
                Next
            End If
            result = product.ToString()
        End If

        log.WriteLog("Result = " & result)
        log.EndMethod()
        Return result
    End Function

    ''' <summary>
    ''' Processes the PadLeft function
    ''' </summary>
    ''' <param name="functionData">The arguments passed to the PadLeft function</param>
    ''' <returns>The result of the PadLeft function</returns>
    Private Function ProcessFunctionPadLeft(ByVal functionData As ArrayList) As String
        log.StartMethod("ProcessFunctionPadLeft")

        Dim result As String = String.Empty
        If ValidateFunctionPadLeftArguments(functionData) Then
            If functionData.Count = 3 Then
                ' The second argument is the total width and the optional third a single padding
                ' character, a space by default; a width not greater than the current length
                ' leaves the text unchanged. Example: PadLeft(7, 3, 0) gives 007.
                result = functionData.Item(0).ToString().PadLeft(CType(functionData.Item(1), Int32), CType(functionData.Item(2).ToString(), Char))
            Else
                result = functionData.Item(0).ToString().PadLeft(CType(functionData.Item(1), Int32))
            End If
        End If

        log.WriteLog("Result = " & result)
        log.EndMethod()
        Return result
    End Function

    ''' <summary>
    ''' Processes the PadRight function
    ''' </summary>
    ''' <param name="functionData">The arguments passed to the PadRight function</param>
    ''' <returns>The result of the PadRight function</returns>
    Private Function ProcessFunctionPadRight(ByVal functionData As ArrayList) As String
        log.StartMethod("ProcessFunctionPadRight")

        Dim result As String = String.Empty
        If ValidateFunctionPadRightArguments(functionData) Then
            If functionData.Count = 3 Then
                ' Same rules as PadLeft with padding added on the right. Example: PadRight(ab, 4,
                ' *) gives ab**.
                result = functionData.Item(0).ToString().PadRight(CType(functionData.Item(1), Int32), CType(functionData.Item(2).ToString(), Char))
            Else
                result = functionData.Item(0).ToString().PadRight(CType(functionData.Item(1), Int32))
            End If
        End If

        log.WriteLog("Result = " & result)
        log.EndMethod()
        Return result
    End Function

    ''' <summary>
    ''' Processes the Replace function
    ''' </summary>
    ''' <param name="functionData">The arguments passed to the Replace function</param>
    ''' <returns>The result of the Replace function</returns>
    Private Function ProcessFunctionReplace(ByVal functionData As ArrayList) As String
        log.StartMethod("ProcessFunctionReplace")

        Dim result As String = String.Empty
        If ValidateFunctionReplaceArguments(functionData) Then

            Dim useRegex As Boolean = False
            ' Arguments are the text, the pattern, the replacement and an optional true or false
            ' flag; without true every occurrence is replaced literally and case-sensitively.
            ' Example: Replace(a-b-c, -, +) gives a+b+c.
            If functionData.Count = 4 Then
                useRegex = functionData.Item(3).ToString().ToLower() = "true"
            End If

            result = ReplaceString(functionData.Item(0).ToString(), functionData.Item(1).ToString(), functionData.Item(2).ToString(), useRegex)
        End If

        log.WriteLog("Result = " & result)
        log.EndMethod()
        Return result
    End Function

    ''' <summary>
    ''' Processes the Right function
    ''' </summary>
    ''' <param name="functionData">The arguments passed to the Right function</param>
    ''' <returns>The result of the Right function</returns>
    Private Function ProcessFunctionRight(ByVal functionData As ArrayList) As String
        log.StartMethod("ProcessFunctionRight")

        Dim result As String = String.Empty
        If ValidateFunctionRightArguments(functionData) Then
            ' Example: Right(abcdef, 2) gives ef; as with Left, arguments after the second are
            ' ignored.
            result = Right(functionData.Item(0), CType(functionData.Item(1), Int32))
        End If

        log.WriteLog("Result = " & result)
        log.EndMethod()
        Return result
    End Function

    ''' <summary>
    ''' Processes the RTrim function
    ''' </summary>
    ''' <param name="functionData">The arguments passed to the RTrim function</param>
    ''' <returns>The result of the RTrim function</returns>
    Private Function ProcessFunctionRTrim(ByVal functionData As ArrayList) As String
        log.StartMethod("ProcessFunctionRTrim")

        Dim result As String = String.Empty
        If ValidateFunctionRTrimArguments(functionData) Then
            ' RTrim removes trailing spaces; like LTrim it only changes quoted arguments.
            result = RTrim(functionData.Item(0).ToString())
        End If

        log.WriteLog("Result = " & result)
        log.EndMethod()
        Return result
    End Function

    ''' <summary>
    ''' Processes the SortFields function
    ''' </summary>
    ''' <param name="functionData">The arguments passed to the SortFields function</param>
    ''' <returns>The result of the SortFields function</returns>
    Private Function ProcessFunctionSortFields(ByVal functionData As ArrayList) As String
        log.StartMethod("ProcessFunctionSortFields")

        Dim result As String = String.Empty
        Dim stringsReceived() As String
        Dim stringsToSort As New ArrayList
        If ValidateFunctionSortFieldsArguments(functionData) Then
            ' Splits with a plain delimiter, sorts, and rejoins with the same delimiter. Example:
            ' SortFields(c;a;b, ;) gives a;b;c, and SortFields(c;a;b, ;, desc) gives c;b;a.
            stringsReceived = SplitStringByDelimiter(functionData.Item(0), functionData.Item(1))
            stringsToSort = ConvertStringArrayToArrayList(stringsReceived)

            Dim descending As Boolean = False
            If functionData.Count = 3 Then
                ' asc and ascending pass the validator and leave descending False.
                Select Case functionData.Item(2).ToString().ToLower()
                    Case "desc", "descending"
                        descending = True
                End Select
            End If

            ' Fields are compared as strings, so 10 sorts before 9.
            stringsToSort = SortArrayList(stringsToSort, descending)

            result = JoinStringsByDelimiter(stringsToSort, functionData.Item(1))

        End If

        log.WriteLog("Result = " & result)
        log.EndMethod()
        Return result
    End Function

    ''' <summary>
    ''' Processes the Sum function
    ''' </summary>
    ''' <param name="functionData">The arguments passed to the Sum function</param>
    ''' <returns>The result of the Sum function</returns>
    Private Function ProcessFunctionSum(ByVal functionData As ArrayList) As String
        log.StartMethod("ProcessFunctionSum")

        Dim result As String = String.Empty
        If ValidateFunctionSumArguments(functionData) Then
            ' Starts from the first argument as a Double and adds each later one through
            ' late-bound conversion. Example: Sum(1, 2.5, 3) gives 6.5.
            Dim total As Double = CType(functionData.Item(0), Double)
            If functionData.Count > 1 Then
                For i As Integer = 1 To functionData.Count - 1
                    total = total + functionData.Item(i)
                Next
            End If
            result = total.ToString()
        End If

        log.WriteLog("Result = " & result)
        log.EndMethod()
        Return result
    End Function

    ''' <summary>
    ''' Processes the Trim function
    ''' </summary>
    ''' <param name="functionData">The arguments passed to the Trim function</param>
    ''' <returns>The result of the Trim function</returns>
    Private Function ProcessFunctionTrim(ByVal functionData As ArrayList) As String
        log.StartMethod("ProcessFunctionTrim")

        Dim result As String = String.Empty
        If ValidateFunctionTrimArguments(functionData) Then
            ' String.Trim removes all leading and trailing white space characters, not only
            ' spaces.
            result = functionData.Item(0).ToString().Trim()
        End If

        log.WriteLog("Result = " & result)
        log.EndMethod()
        Return result
    End Function

    ''' <summary>
    ''' Processes the Upper function
    ''' </summary>
    ''' <param name="functionData">The arguments passed to the Upper function</param>
    ''' <returns>The result of the Upper function</returns>
    Private Function ProcessFunctionUpper(ByVal functionData As ArrayList) As String
        log.StartMethod("ProcessFunctionUpper")

        Dim result As String = String.Empty
        If ValidateFunctionUpperArguments(functionData) Then
            ' ToUpper uses the current culture.
            result = functionData.Item(0).ToString().ToUpper()
        End If

        log.WriteLog("Result = " & result)
        log.EndMethod()
        Return result
    End Function

    ''' <summary>
    ''' Processes and calls the respective function
    ''' </summary>
    ''' <param name="functionString">The full function call and data passed to function</param>
    ''' <returns>The result of the data manipulation function</returns>
    Private Function ProcessManipulationFunction(ByVal functionString As String) As String
        log.StartMethod("ProcessManipulationFunction")
        log.WriteLog("Function String = " & functionString)

        Dim result As String = String.Empty
        Dim functionName As String = GetFunctionName(functionString)
        ' The arguments are parsed before the name is checked, so an unknown name still goes
        ' through parsing first.
        Dim functionData As ArrayList = GetFunctionDataArguments(functionString, functionName)

        ' Matching is on the lowercased name, so UPPER and upper reach the same handler; each
        ' handler returns text.
        Select Case functionName.ToLower()
            Case "datediff"
                result = ProcessFunctionDateDiff(functionData)
            Case "diff"
                result = ProcessFunctionDiff(functionData)
            Case "div"
                result = ProcessFunctionDiv(functionData)
            Case "field"
                result = ProcessFunctionField(functionData)
            Case "findpattern"
                result = ProcessFunctionFindPattern(functionData)
            Case "format"
                result = ProcessFunctionFormat(functionData)
            Case "if"
                result = ProcessFunctionIf(functionData)
            Case "instr"
                result = ProcessFunctionInStr(functionData)
            Case "left"
                result = ProcessFunctionLeft(functionData)
            Case "len"
                result = ProcessFunctionLen(functionData)
            Case "lower"
                result = ProcessFunctionLower(functionData)
            Case "ltrim"
                result = ProcessFunctionLTrim(functionData)
            Case "mid"
                result = ProcessFunctionMid(functionData)
            Case "mult"
                result = ProcessFunctionMult(functionData)
            Case "padleft"
                result = ProcessFunctionPadLeft(functionData)
            Case "padright"
                result = ProcessFunctionPadRight(functionData)
            Case "replace"
                result = ProcessFunctionReplace(functionData)
            Case "right"
                result = ProcessFunctionRight(functionData)
            Case "rtrim"
                result = ProcessFunctionRTrim(functionData)
            Case "sortfields"
                result = ProcessFunctionSortFields(functionData)
            Case "sum"
                result = ProcessFunctionSum(functionData)
            Case "trim"
                result = ProcessFunctionTrim(functionData)
            Case "upper"
                result = ProcessFunctionUpper(functionData)
            Case Else
                log.WriteLog("Invalid function call (value = " & functionName.ToLower() & ")")
                ' Thrown regardless of _exceptionOnError; ManipulateString does not catch it, so
                ' one unknown name stops the whole expansion.
                Throw New Exception("Invalid function call (value = " & functionName.ToLower() & ").")
        End Select

        log.EndMethod()
        Return result
    End Function

    ''' <summary>
    ''' Replace all instances of text in a string with the specified text (case sensitive and no RegEx)
    ''' </summary>
    ''' <param name="inputString">The string that will be searched</param>
    ''' <param name="pattern">The characters that will be replaced</param>
    ''' <param name="replacementText">The text that will be used to replace the pattern</param>
    ''' <returns>The string with text replaced</returns>
    Public Function ReplaceString(ByVal inputString As String, ByVal pattern As String, ByVal replacementText As String) As String
        ' Same as the four-argument overload with useRegEx False: a literal, case-sensitive
        ' replace of every occurrence.
        Return ReplaceString(inputString, pattern, replacementText, False)
    End Function

    ''' <summary>
    ''' Replace the first instance of text in a string with the specified text between the specified range (uses normal case sensitive replace)
    ''' </summary>
    ''' <param name="inputString">The string that will be searched</param>
    ''' <param name="pattern">The characters that will be replaced</param>
    ''' <param name="replacementText">The text that will be used to replace the pattern</param>
    ''' <param name="startIndex">The location in the base string where the replace action should begin</param>
    ''' <param name="count">The number of characters that should be modified</param>
    ''' <returns>The string with the text replaced</returns>
    Public Function ReplaceString(ByVal inputString As String, ByVal pattern As String, ByVal replacementText As String, ByVal startIndex As Integer, ByVal count As Integer) As String
        ' Delegates to the range overload of ReplaceStringStandard; ManipulateString uses this to
        ' put one token's result at its adjusted position.
        Return ReplaceStringStandard(inputString, pattern, replacementText, startIndex, count)
    End Function

    ''' <summary>
    ''' Replace all instances of text in a string with the specified text with the option of running a standard replace or regex replace
    ''' </summary>
    ''' <param name="inputString">The string that will be searched</param>
    ''' <param name="pattern">The characters that will be replaced</param>
    ''' <param name="replacementText">The text that will be used to replace the pattern</param>
    ''' <param name="useRegEx">Determines if the input pattern and replacement will be analyzed using RegEx or using standard string comparison</param>
    ''' <returns>The string with the text replaced</returns>
    Public Function ReplaceString(ByVal inputString As String, ByVal pattern As String, ByVal replacementText As String, ByVal useRegEx As Boolean) As String
        log.StartMethod("ReplaceString")
        ' A null inputString, pattern or replacementText throws at these ToString calls before any
        ' replacing happens.
        log.WriteLog("Input String = " & inputString.ToString())
        log.WriteLog("Pattern = " & pattern.ToString())
        log.WriteLog("Replacement Text = " & replacementText.ToString())
        log.WriteLog("Use RegEx = " & useRegEx.ToString())

        Dim result As String = String.Empty
        If useRegEx Then
            result = ReplaceStringUsingRegex(inputString, pattern, replacementText)
        Else
            result = ReplaceStringStandard(inputString, pattern, replacementText)
        End If

        log.EndMethod()
        Return result
    End Function

    ''' <summary>
    ''' Replace all instances of text in a string with the specified text with case sensitive and no RegEx
    ''' </summary>
    ''' <param name="inputString">The string that will be searched</param>
    ''' <param name="pattern">The characters that will be replaced</param>
    ''' <param name="replacementText">The text that will be used to replace the pattern</param>
    ''' <returns>The string with the text replaced</returns>
    Private Function ReplaceStringStandard(ByVal inputString As String, ByVal pattern As String, ByVal replacementText As String) As String
        log.StartMethod("ReplaceStringStandard")
        log.WriteLog("Input String = " & inputString)
        log.WriteLog("Pattern = " & pattern)
        log.WriteLog("Replacement Text = " & replacementText)

        Dim result As New StringBuilder(inputString)
        ' StringBuilder.Replace substitutes every non-overlapping ordinal occurrence; an empty
        ' pattern makes it throw.
        result.Replace(pattern, replacementText)

        log.WriteLog("Result = " & result.ToString())
        log.EndMethod()
        Return result.ToString()
    End Function

    ''' <summary>
    ''' Replace the first instance of text in a string with the specified text between the specified range (uses normal case sensitive replace)
    ''' </summary>
    ''' <param name="inputString">The string that will be searched</param>
    ''' <param name="pattern">The characters that will be replaced</param>
    ''' <param name="replacementText">The text that will be used to replace the pattern</param>
    ''' <param name="startIndex">The location in the base string where the replace action should begin</param>
    ''' <param name="count">The number of characters that should be modified</param>
    ''' <returns>The string with the text replaced</returns>
    Private Function ReplaceStringStandard(ByVal inputString As String, ByVal pattern As String, ByVal replacementText As String, ByVal startIndex As Integer, ByVal count As Integer) As String
        log.StartMethod("ReplaceStringStandard")
        log.WriteLog("Input String = " & inputString)
        log.WriteLog("Pattern = " & pattern)
        log.WriteLog("Replacement Text = " & replacementText)
        log.WriteLog("Start Index = " & startIndex)
        log.WriteLog("Count = " & count)

        Dim result As New StringBuilder(inputString)
        ' Only occurrences lying within the range from startIndex for count characters are
        ' replaced, and all of them are; a range outside the builder throws
        ' ArgumentOutOfRangeException.
        result.Replace(pattern, replacementText, startIndex, count)

        log.WriteLog("Result = " & result.ToString())
        log.EndMethod()
        Return result.ToString()
    End Function

    ''' <summary>
    ''' Replace all instances of text in a string with the specified text using RegEx
    ''' </summary>
    ''' <param name="inputString">The string that will be searched</param>
    ''' <param name="pattern">The regex pattern to search with</param>
    ''' <param name="replacementText">The text that will be used to replace the matched pattern</param>
    ''' <returns>The string with the text replaced</returns>
    Private Function ReplaceStringUsingRegex(ByVal inputString As String, ByVal pattern As String, ByVal replacementText As String) As String
        log.StartMethod("ReplaceStringUsingRegex")

        ' The replacement passes through Regex.Unescape first, so escapes such as \n or \t written
        ' in the argument become real characters, while $1-style group references still apply; no
        ' RegexOptions are given, so matching is case-sensitive.
        Dim result As String = Regex.Replace(inputString, pattern, Regex.Unescape(replacementText))

        log.WriteLog("Result = " & result)
        log.EndMethod()
        Return result
    End Function

    ''' <summary>
    ''' Replace all characters that are special XML characters with the escaped XML characters
    ''' </summary>
    ''' <param name="input">The string that will be escaped for special XML characters</param>
    ''' <returns>A string with the special characters escaped</returns>
    Public Function ReplaceXMLSpecialCharacters(ByVal input As String) As String
        log.StartMethod("ReplaceXMLSpecialCharacters")
        log.WriteLog("Input = " & input)

        ' Example: a<b & 'c' becomes a&lt;b &amp; &apos;c&apos;.
        Dim output As String = input
        ' The ampersand goes first so the "&" inside the entities added below is not escaped
        ' again; "<" becomes "&lt;", not "&amp;lt;".
        output = Replace(output, "&", "&amp;")
        output = Replace(output, "<", "&lt;")
        output = Replace(output, ">", "&gt;")
        output = Replace(output, """", "&quot;")
        output = Replace(output, "'", "&apos;")

        log.WriteLog("Result = " & output)
        log.EndMethod()
        Return output
    End Function

    ''' <summary>
    ''' Executes an XPath query on the passed XML node
    ''' </summary>
    ''' <param name="xmlNode">The input XML node to execute the XPath query against</param>
    ''' <param name="query">The XPath query</param>
    ''' <returns>Returns the XML nodes that are returned after executing the XPath query</returns>
    Public Function RunXPathQuery(ByVal xmlNode As XmlNode, ByVal query As String) As XmlNodeList
        log.StartMethod("RunXPathQuery")

        ' Returns Nothing, not an empty list, when xmlNode is Nothing, so callers must check
        ' before iterating.
        Dim nodes As XmlNodeList = Nothing
        If Not IsNothing(xmlNode) Then
            log.WriteLog("Node XML = " & xmlNode.OuterXml)
            log.WriteLog("XPath Query = " & query)
            ' The node is serialized and parsed into a new document, so the query runs against a
            ' copy whose document element is this node: absolute paths start from it, and the
            ' returned nodes belong to the copy, not to the caller's document. The OuterXml has to
            ' form a well-formed document on its own, such as a single element.
            Dim doc As New XmlDocument
            ' With no resolver, external DTDs or entities referenced by the XML are not fetched
            ' during LoadXml.
            doc.XmlResolver = Nothing
            doc.LoadXml(xmlNode.OuterXml)
            nodes = doc.SelectNodes(query)
            For Each node As XmlNode In nodes
                log.WriteLog("Node = " & node.OuterXml)
            Next
            log.WriteLog("Nodes Found = " & nodes.Count)
        End If

        log.EndMethod()
        Return nodes
    End Function

    Private Function SortArrayList(ByVal list As ArrayList, ByVal descending As Boolean) As ArrayList
        log.StartMethod("SortArrayList")

        For i As Integer = 0 To list.Count - 1
            log.WriteLog("Original Element " & (i + 1).ToString() & " = " & list.Item(i).ToString())
        Next

        Dim newList As New ArrayList
        ' newList then refers to the same ArrayList as list, so the sort and any reversal happen
        ' in place: the caller's list is reordered and that same instance is returned, which is
        ' why the logging loop over list below shows sorted order.
        newList = list
        ' ArrayList.Sort uses the default comparer, which compares strings by the current culture;
        ' descending order comes from reversing the ascending result.
        newList.Sort()
        If descending Then
            newList.Reverse()
        End If

        If descending Then
            log.WriteLog("Sort Direction = Descending")
        Else
            log.WriteLog("Sort Direction = Ascending")
        End If

        For i As Integer = 0 To list.Count - 1
            log.WriteLog("Sorted Element " & (i + 1).ToString() & " = " & list.Item(i).ToString())
        Next

        log.EndMethod()
        Return newList
    End Function

    ''' <summary>
    ''' Split a string into the components between the delimiter using regular string comparisons
    ''' </summary>
    ''' <param name="inputString">The string to be split</param>
    ''' <param name="delimiter">The delimiter to split the string by</param>
    ''' <returns>An array of string components</returns>
    Public Function SplitStringByDelimiter(ByVal inputString As String, ByVal delimiter As String) As String()
        ' Defaults to a plain split with no regular expression.
        Return SplitStringByDelimiter(inputString, delimiter, False)
    End Function

    ''' <summary>
    ''' Split a string into the components between the delimiter
    ''' </summary>
    ''' <param name="inputString">The string to be split</param>
    ''' <param name="delimiter">The regex expression to split the string by</param>
    ''' <param name="useRegEx">Determines if the input string will be split using RegEx or normally</param>
    ''' <returns>An array of string components</returns>
    Public Function SplitStringByDelimiter(ByVal inputString As String, ByVal delimiter As String, ByVal useRegEx As Boolean) As String()
        log.StartMethod("SplitStringByDelimiter")

        ' Null and empty values are rejected with exceptions before any split, so Field and
        ' SortFields on empty text throw instead of returning empty text.
        If IsNothing(inputString) Then
            Throw New Exception("Input String cannot be null")
        End If

        If IsNothing(delimiter) Then
            Throw New Exception("Delimiter cannot be null")
        End If

        If inputString = String.Empty Then
            Throw New Exception("Input String cannot be empty")
        End If

        If delimiter = String.Empty Then
            Throw New Exception("Delimiter cannot be empty")
        End If

        log.WriteLog("Input String = " & inputString)
        log.WriteLog("Delimiter = " & delimiter)
        log.WriteLog("Use RegEx = " & useRegEx.ToString())

        Dim splitStrings As String() = Nothing
        If useRegEx Then
            splitStrings = SplitStringByDelimiterUsingRegex(inputString, delimiter)
        Else
            splitStrings = SplitStringByDelimiterStandard(inputString, delimiter)
        End If

        log.EndMethod()
        Return splitStrings
    End Function

    ''' <summary>
    ''' Split a string into the components between the delimiter using regular string comparisons
    ''' </summary>
    ''' <param name="inputString">The string that will be split into components</param>
    ''' <param name="delimiter">The delimiter that will be used to identify the separators</param>
    ''' <returns>An array of string components</returns>
    Private Function SplitStringByDelimiterStandard(ByVal inputString As String, ByVal delimiter As String) As String()
        log.StartMethod("SplitStringByDelimiterStandard")

        Dim splitStrings As String() = Nothing
        ' StringSplitOptions.None keeps empty pieces, so a;;b gives three fields with an empty one
        ' in the middle, and a delimiter missing from the input gives one field holding the whole
        ' input.
        splitStrings = inputString.Split(New String() {delimiter}, StringSplitOptions.None)

        log.WriteLog("Number of strings returned = " & splitStrings.Length)
        For i As Integer = 0 To splitStrings.Length - 1
            log.WriteLog("Result String " & (i + 1).ToString() & " = " & splitStrings(i))
        Next

        log.EndMethod()
        Return splitStrings
    End Function

    ''' <summary>
    ''' Split a string into the components between the delimiter using RegEx
    ''' </summary>
    ''' <param name="inputString">The string that will be split into components</param>
    ''' <param name="delimiter">The regex expression that will be used to identify the separators</param>
    ''' <returns>An array of string components</returns>
    Private Function SplitStringByDelimiterUsingRegex(ByVal inputString As String, ByVal delimiter As String) As String()
        log.StartMethod("SplitStringByDelimiterUsingRegex")

        Dim splitStrings As String() = Nothing
        ' Regex.Split also returns the text of any capturing groups in the delimiter pattern as
        ' extra elements, which shifts the positions that Field counts.
        splitStrings = Regex.Split(inputString, delimiter)

        log.WriteLog("Number of strings returned = " & splitStrings.Length)
        For i As Integer = 0 To splitStrings.Length - 1
            log.WriteLog("Result String " & (i + 1).ToString() & " = " & splitStrings(i))
        Next

        log.EndMethod()
        Return splitStrings
    End Function

#End Region

#Region "Private Validation Methods"

    ''' <summary>
    ''' Requires exactly three arguments: the first two accepted by IsDate and the third one of
    ''' eight scale names in any letter case. Each failure is logged as a warning and thrown, so the
    ''' method only ever returns True.
    ''' </summary>
    Private Function ValidateFunctionDateDiffArguments(ByVal functionData As ArrayList) As Boolean
        log.StartMethod("ValidateFunctionDateDiffArguments")
        Dim isValid As Boolean = False

        If functionData.Count <> 3 Then
            log.WriteLog("Invalid number of arguments for ""DateDiff"" function.  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
            Throw (New System.Exception("Invalid number of arguments for ""DateDiff"" function.  Original Input String = " & _originalInput))
        End If

        ' Only the two date arguments go through IsDate; the scale is checked by name below.
        For i = 0 To 1 Step 1
            If Not IsDate(functionData.Item(i)) Then
                log.WriteLog("Argument " & (i + 1).ToString() & " is invalid (value = " & functionData.Item(i).ToString() & ").  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
                Throw (New System.Exception("Argument " & (i + 1).ToString() & " is invalid (value = " & functionData.Item(i).ToString() & ").  Original Input String = " & _originalInput))
            End If
        Next

        Dim scale As String = functionData.Item(2).ToString().ToLower()
        Select Case scale
            Case "days", "hours", "minutes", "seconds", "totaldays", "totalhours", "totalminutes", "totalseconds"
            Case Else
                log.WriteLog("Argument 3 is invalid (value = " & functionData.Item(2).ToString() & ").  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
                Throw (New System.Exception("Argument 3 is invalid (value = " & functionData.Item(2).ToString() & ").  Original Input String = " & _originalInput))
        End Select

        isValid = True

        log.WriteLog("Result = " & isValid.ToString())
        log.EndMethod()
        Return isValid
    End Function

    ''' <summary>
    ''' Two or three arguments, all numeric, including the optional decimal-place count.
    ''' </summary>
    Private Function ValidateFunctionDiffArguments(ByVal functionData As ArrayList) As Boolean
        log.StartMethod("ValidateFunctionDiffArguments")
        Dim isValid As Boolean = False

        If functionData.Count < 2 Or functionData.Count > 3 Then
            log.WriteLog("Invalid number of arguments for ""Diff"" function.  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
            Throw (New System.Exception("Invalid number of arguments for ""Diff"" function.  Original Input String = " & _originalInput))
        End If

        ' The decimal-place count is only checked for being numeric, so a fractional value passes
        ' and is rounded by the Int32 conversion in the processor.
        For i = 0 To functionData.Count - 1 Step 1
            If Not IsNumeric(functionData.Item(i)) Then
                log.WriteLog("Argument " & (i + 1).ToString() & " is invalid (value = " & functionData.Item(i).ToString() & ").  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
                Throw (New System.Exception("Argument " & (i + 1).ToString() & " is invalid (value = " & functionData.Item(i).ToString() & ").  Original Input String = " & _originalInput))
            End If
        Next

        isValid = True

        log.WriteLog("Result = " & isValid.ToString())
        log.EndMethod()
        Return isValid
    End Function

    ''' <summary>
    ''' Same rules as the Diff validator; a zero divisor is accepted.
    ''' </summary>
    Private Function ValidateFunctionDivArguments(ByVal functionData As ArrayList) As Boolean
        log.StartMethod("ValidateFunctionDivArguments")
        Dim isValid As Boolean = False

        If functionData.Count < 2 Or functionData.Count > 3 Then
            log.WriteLog("Invalid number of arguments for ""Div"" function.  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
            Throw (New System.Exception("Invalid number of arguments for ""Div"" function.  Original Input String = " & _originalInput))
        End If

        For i = 0 To functionData.Count - 1 Step 1
            If Not IsNumeric(functionData.Item(i)) Then
                log.WriteLog("Argument " & (i + 1).ToString() & " is invalid (value = " & functionData.Item(i).ToString() & ").  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
                Throw (New System.Exception("Argument " & (i + 1).ToString() & " is invalid (value = " & functionData.Item(i).ToString() & ").  Original Input String = " & _originalInput))
            End If
        Next

        isValid = True

        log.WriteLog("Result = " & isValid.ToString())
        log.EndMethod()
        Return isValid
    End Function

    ''' <summary>
    ''' Three or four arguments; the field number must be numeric and above zero, and a fourth
    ''' argument must be true or false in any case.
    ''' </summary>
    Private Function ValidateFunctionFieldArguments(ByVal functionData As ArrayList) As Boolean
        log.StartMethod("ValidateFunctionFieldArguments")
        Dim isValid As Boolean = False

        If functionData.Count < 3 Or functionData.Count > 4 Then
            log.WriteLog("Invalid number of arguments for ""Field"" function.  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
            Throw (New System.Exception("Invalid number of arguments for ""Field"" function.  Original Input String = " & _originalInput))
        End If

        ' OrElse keeps the late-bound > from running on a non-numeric value, and Not applies to
        ' the whole comparison.
        If Not IsNumeric(functionData.Item(2)) OrElse Not functionData.Item(2) > 0 Then
            log.WriteLog("Argument 3 is invalid (value = " & functionData.Item(2).ToString() & ").  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
            Throw (New System.Exception("Argument 3 is invalid (value = " & functionData.Item(2).ToString() & ").  Original Input String = " & _originalInput))
        End If

        If functionData.Count = 4 Then
            Select Case functionData.Item(3).ToString().ToLower()
                Case "true", "false"
                Case Else
                    log.WriteLog("Argument 4 is invalid (value = " & functionData.Item(3).ToString() & ").  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
                    Throw (New System.Exception("Argument 4 is invalid (value = " & functionData.Item(3).ToString() & ").  Original Input String = " & _originalInput))
            End Select
        End If

        isValid = True

        log.WriteLog("Result = " & isValid.ToString())
        log.EndMethod()
        Return isValid
    End Function

    ''' <summary>
    ''' Exactly three arguments with a numeric match number above zero; the pattern is not checked
    ''' here, so an invalid regular expression fails later in Regex.Matches.
    ''' </summary>
    Private Function ValidateFunctionFindPatternArguments(ByVal functionData As ArrayList) As Boolean
        log.StartMethod("ValidateFunctionFindPatternArguments")
        Dim isValid As Boolean = False

        If functionData.Count <> 3 Then
            log.WriteLog("Invalid number of arguments for ""FindPattern"" function.  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
            Throw (New System.Exception("Invalid number of arguments for ""FindPattern"" function.  Original Input String = " & _originalInput))
        End If

        If Not IsNumeric(functionData.Item(2)) OrElse Not functionData.Item(2) > 0 Then
            log.WriteLog("Argument 3 is invalid (value = " & functionData.Item(2).ToString() & ").  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
            Throw (New System.Exception("Argument 3 is invalid (value = " & functionData.Item(2).ToString() & ").  Original Input String = " & _originalInput))
        End If

        isValid = True

        log.WriteLog("Result = " & isValid.ToString())
        log.EndMethod()
        Return isValid
    End Function

    ''' <summary>
    ''' Exactly two arguments and a non-empty format string; the value to format may be empty.
    ''' </summary>
    Private Function ValidateFunctionFormatArguments(ByVal functionData As ArrayList) As Boolean
        log.StartMethod("ValidateFunctionFormatArguments")
        Dim isValid As Boolean = False

        If functionData.Count <> 2 Then
            log.WriteLog("Invalid number of arguments for ""Format"" function.  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
            Throw (New System.Exception("Invalid number of arguments for ""Format"" function.  Original Input String = " & _originalInput))
        End If

        If functionData.Item(1) = String.Empty Then
            log.WriteLog("Argument 2 is invalid (value = " & functionData.Item(1).ToString() & ").  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
            Throw (New System.Exception("Argument 2 is invalid (value = " & functionData.Item(1).ToString() & ").  Original Input String = " & _originalInput))
        End If

        isValid = True

        log.WriteLog("Result = " & isValid.ToString())
        log.EndMethod()
        Return isValid
    End Function

    ''' <summary>
    ''' Five or six arguments; the operator must be exactly one of =, &lt;, &gt;, &lt;=, &gt;= or
    ''' &lt;&gt;, and a sixth argument must be number or string in any case.
    ''' </summary>
    Private Function ValidateFunctionIfArguments(ByVal functionData As ArrayList) As Boolean
        log.StartMethod("ValidateFunctionIfArguments")
        Dim isValid As Boolean = False

        If functionData.Count < 5 Or functionData.Count > 6 Then
            log.WriteLog("Invalid number of arguments for ""If"" function.  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
            Throw (New System.Exception("Invalid number of arguments for ""If"" function.  Original Input String = " & _originalInput))
        End If

        Select Case functionData.Item(0).ToString()
            Case "=", "<", ">", "<=", ">=", "<>"
            Case Else
                log.WriteLog("Argument 1 is invalid (value = " & functionData.Item(0).ToString() & ").  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
                Throw (New System.Exception("Argument 1 is invalid (value = " & functionData.Item(0).ToString() & ").  Original Input String = " & _originalInput))
        End Select

        If functionData.Count = 6 Then
            Select Case functionData.Item(5).ToString().ToLower()
                Case "number", "string"
                Case Else
                    log.WriteLog("Argument 6 is invalid (value = " & functionData.Item(5).ToString() & ").  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
                    Throw (New System.Exception("Argument 6 is invalid (value = " & functionData.Item(5).ToString() & ").  Original Input String = " & _originalInput))
            End Select
        End If

        isValid = True

        log.WriteLog("Result = " & isValid.ToString())
        log.EndMethod()
        Return isValid
    End Function

    ''' <summary>
    ''' Only the count is checked, so either string may be empty; an empty search string makes InStr
    ''' return 1.
    ''' </summary>
    Private Function ValidateFunctionInStrArguments(ByVal functionData As ArrayList) As Boolean
        log.StartMethod("ValidateFunctionInStrArguments")
        Dim isValid As Boolean = False

        If functionData.Count <> 2 Then
            log.WriteLog("Invalid number of arguments for ""InStr"" function.  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
            Throw (New System.Exception("Invalid number of arguments for ""InStr"" function.  Original Input String = " & _originalInput))
        End If

        isValid = True

        log.WriteLog("Result = " & isValid.ToString())
        log.EndMethod()
        Return isValid
    End Function

    ''' <summary>
    ''' At least two arguments with a positive numeric length; more than two are accepted and the
    ''' processor ignores the rest.
    ''' </summary>
    Private Function ValidateFunctionLeftArguments(ByVal functionData As ArrayList) As Boolean
        log.StartMethod("ValidateFunctionLeftArguments")
        Dim isValid As Boolean = False

        If functionData.Count < 2 Then
            log.WriteLog("Invalid number of arguments for ""Left"" function.  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
            Throw (New System.Exception("Invalid number of arguments for ""Left"" function.  Original Input String = " & _originalInput))
        End If

        If Not IsNumeric(functionData.Item(1)) OrElse Not functionData.Item(1) > 0 Then
            log.WriteLog("Argument 2 is invalid (value = " & functionData.Item(1).ToString() & ").  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
            Throw (New System.Exception("Argument 2 is invalid (value = " & functionData.Item(1).ToString() & ").  Original Input String = " & _originalInput))
        End If

        isValid = True

        log.WriteLog("Result = " & isValid.ToString())
        log.EndMethod()
        Return isValid
    End Function

    ''' <summary>
    ''' Exactly one argument; since even empty data parses to one empty argument, Len() passes.
    ''' </summary>
    Private Function ValidateFunctionLenArguments(ByVal functionData As ArrayList) As Boolean
        log.StartMethod("ValidateFunctionLenArguments")
        Dim isValid As Boolean = False

        If functionData.Count <> 1 Then
            log.WriteLog("Invalid number of arguments for ""Len"" function.  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
            Throw (New System.Exception("Invalid number of arguments for ""Len"" function.  Original Input String = " & _originalInput))
        End If

        isValid = True

        log.WriteLog("Result = " & isValid.ToString())
        log.EndMethod()
        Return isValid
    End Function

    ''' <summary>
    ''' Exactly one argument, so a text containing a comma must be quoted to stay one argument; the
    ''' same applies to LTrim, RTrim, Trim and Upper.
    ''' </summary>
    Private Function ValidateFunctionLowerArguments(ByVal functionData As ArrayList) As Boolean
        log.StartMethod("ValidateFunctionLowerArguments")
        Dim isValid As Boolean = False

        If functionData.Count <> 1 Then
            log.WriteLog("Invalid number of arguments for ""Lower"" function.  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
            Throw (New System.Exception("Invalid number of arguments for ""Lower"" function.  Original Input String = " & _originalInput))
        End If

        isValid = True

        log.WriteLog("Result = " & isValid.ToString())
        log.EndMethod()
        Return isValid
    End Function

    Private Function ValidateFunctionLTrimArguments(ByVal functionData As ArrayList) As Boolean
        log.StartMethod("ValidateFunctionLTrimArguments")
        Dim isValid As Boolean = False

        If functionData.Count <> 1 Then
            log.WriteLog("Invalid number of arguments for ""LTrim"" function.  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
            Throw (New System.Exception("Invalid number of arguments for ""LTrim"" function.  Original Input String = " & _originalInput))
        End If

        isValid = True

        log.WriteLog("Result = " & isValid.ToString())
        log.EndMethod()
        Return isValid
    End Function

    ''' <summary>
    ''' Exactly three arguments, where start and length must both be numeric and above zero, so a
    ''' zero length is rejected.
    ''' </summary>
    Private Function ValidateFunctionMidArguments(ByVal functionData As ArrayList) As Boolean
        log.StartMethod("ValidateFunctionMidArguments")
        Dim isValid As Boolean = False

        If functionData.Count <> 3 Then
            log.WriteLog("Invalid number of arguments for ""Mid"" function.  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
            Throw (New System.Exception("Invalid number of arguments for ""Mid"" function.  Original Input String = " & _originalInput))
        End If

        For i = 1 To 2 Step 1
            If Not IsNumeric(functionData.Item(i)) OrElse Not functionData.Item(i) > 0 Then
                log.WriteLog("Argument " & (i + 1).ToString() & " is invalid (value = " & functionData.Item(i).ToString() & ").  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
                Throw (New System.Exception("Argument " & (i + 1).ToString() & " is invalid (value = " & functionData.Item(i).ToString() & ").  Original Input String = " & _originalInput))
            End If
        Next

        isValid = True

        log.WriteLog("Result = " & isValid.ToString())
        log.EndMethod()
        Return isValid
    End Function

    ''' <summary>
    ''' At least one argument, all numeric; parsing always yields at least one argument, so Mult()
    ''' arrives with one empty string, fails IsNumeric and throws for argument 1.
    ''' </summary>
    Private Function ValidateFunctionMultArguments(ByVal functionData As ArrayList) As Boolean
        log.StartMethod("ValidateFunctionMultArguments")
        Dim isValid As Boolean = False

        If functionData.Count < 1 Then
            log.WriteLog("Invalid number of arguments for ""Mult"" function.  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
            Throw (New System.Exception("Invalid number of arguments for ""Mult"" function.  Original Input String = " & _originalInput))
        End If

        For i = 0 To functionData.Count - 1 Step 1
            If Not IsNumeric(functionData.Item(i)) Then
                log.WriteLog("Argument " & (i + 1).ToString() & " is invalid (value = " & functionData.Item(i).ToString() & ").  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
                Throw (New System.Exception("Argument " & (i + 1).ToString() & " is invalid (value = " & functionData.Item(i).ToString() & ").  Original Input String = " & _originalInput))
            End If
        Next

        isValid = True

        log.WriteLog("Result = " & isValid.ToString())
        log.EndMethod()
        Return isValid
    End Function

    ''' <summary>
    ''' Two or three arguments; the width only needs to be numeric, so a negative width passes here
    ''' and is rejected by String.PadLeft, and the padding argument may be at most one character.
    ''' </summary>
    Private Function ValidateFunctionPadLeftArguments(ByVal functionData As ArrayList) As Boolean
        log.StartMethod("ValidateFunctionPadLeftArguments")
        Dim isValid As Boolean = False

        If functionData.Count < 2 Or functionData.Count > 3 Then
            log.WriteLog("Invalid number of arguments for ""PadLeft"" function.  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
            Throw (New System.Exception("Invalid number of arguments for ""PadLeft"" function.  Original Input String = " & _originalInput))
        End If

        If Not IsNumeric(functionData.Item(1)) Then
            log.WriteLog("Argument 2 is invalid (value = " & functionData.Item(1).ToString() & ").  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
            Throw (New System.Exception("Argument 2 is invalid (value = " & functionData.Item(1).ToString() & ").  Original Input String = " & _originalInput))
        End If

        If functionData.Count = 3 Then
            If functionData.Item(2).ToString().Length > 1 Then
                log.WriteLog("Argument 3 is invalid (value = " & functionData.Item(2).ToString() & ").  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
                Throw (New System.Exception("Argument 3 is invalid (value = " & functionData.Item(2).ToString() & ").  Original Input String = " & _originalInput))
            End If
        End If

        isValid = True

        log.WriteLog("Result = " & isValid.ToString())
        log.EndMethod()
        Return isValid
    End Function

    ''' <summary>
    ''' Same rules as the PadLeft validator.
    ''' </summary>
    Private Function ValidateFunctionPadRightArguments(ByVal functionData As ArrayList) As Boolean
        log.StartMethod("ValidateFunctionPadRightArguments")
        Dim isValid As Boolean = False

        If functionData.Count < 2 Or functionData.Count > 3 Then
            log.WriteLog("Invalid number of arguments for ""PadRight"" function.  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
            Throw (New System.Exception("Invalid number of arguments for ""PadRight"" function.  Original Input String = " & _originalInput))
        End If

        If Not IsNumeric(functionData.Item(1)) Then
            log.WriteLog("Argument 2 is invalid (value = " & functionData.Item(1).ToString() & ").  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
            Throw (New System.Exception("Argument 2 is invalid (value = " & functionData.Item(1).ToString() & ").  Original Input String = " & _originalInput))
        End If

        If functionData.Count = 3 Then
            If functionData.Item(2).ToString().Length > 1 Then
                log.WriteLog("Argument 3 is invalid (value = " & functionData.Item(2).ToString() & ").  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
                Throw (New System.Exception("Argument 3 is invalid (value = " & functionData.Item(2).ToString() & ").  Original Input String = " & _originalInput))
            End If
        End If

        isValid = True

        log.WriteLog("Result = " & isValid.ToString())
        log.EndMethod()
        Return isValid
    End Function

    ''' <summary>
    ''' Three or four arguments; a fourth must be true or false in any case, while the pattern and
    ''' replacement are not checked.
    ''' </summary>
    Private Function ValidateFunctionReplaceArguments(ByVal functionData As ArrayList) As Boolean
        log.StartMethod("ValidateFunctionReplaceArguments")
        Dim isValid As Boolean = False

        If functionData.Count < 3 Or functionData.Count > 4 Then
            log.WriteLog("Invalid number of arguments for ""Replace"" function.  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
            Throw (New System.Exception("Invalid number of arguments for ""Replace"" function.  Original Input String = " & _originalInput))
        End If

        If functionData.Count = 4 Then
            Select Case functionData.Item(3).ToString().ToLower()
                Case "true", "false"
                Case Else
                    log.WriteLog("Argument 4 is invalid (value = " & functionData.Item(3).ToString() & ").  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
                    Throw (New System.Exception("Argument 4 is invalid (value = " & functionData.Item(3).ToString() & ").  Original Input String = " & _originalInput))
            End Select
        End If

        isValid = True

        log.WriteLog("Result = " & isValid.ToString())
        log.EndMethod()
        Return isValid
    End Function

    ''' <summary>
    ''' Same rules as the Left validator.
    ''' </summary>
    Private Function ValidateFunctionRightArguments(ByVal functionData As ArrayList) As Boolean
        log.StartMethod("ValidateFunctionRightArguments")
        Dim isValid As Boolean = False

        If functionData.Count < 2 Then
            log.WriteLog("Invalid number of arguments for ""Right"" function.  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
            Throw (New System.Exception("Invalid number of arguments for ""Right"" function.  Original Input String = " & _originalInput))
        End If

        If Not IsNumeric(functionData.Item(1)) OrElse Not functionData.Item(1) > 0 Then
            log.WriteLog("Argument 2 is invalid (value = " & functionData.Item(1).ToString() & ").  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
            Throw (New System.Exception("Argument 2 is invalid (value = " & functionData.Item(1).ToString() & ").  Original Input String = " & _originalInput))
        End If

        isValid = True

        log.WriteLog("Result = " & isValid.ToString())
        log.EndMethod()
        Return isValid
    End Function

    Private Function ValidateFunctionRTrimArguments(ByVal functionData As ArrayList) As Boolean
        log.StartMethod("ValidateFunctionRTrimArguments")
        Dim isValid As Boolean = False

        If functionData.Count <> 1 Then
            log.WriteLog("Invalid number of arguments for ""RTrim"" function.  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
            Throw (New System.Exception("Invalid number of arguments for ""RTrim"" function.  Original Input String = " & _originalInput))
        End If

        isValid = True

        log.WriteLog("Result = " & isValid.ToString())
        log.EndMethod()
        Return isValid
    End Function

    ''' <summary>
    ''' Two or three arguments; a direction must be asc, ascending, desc or descending in any case.
    ''' </summary>
    Private Function ValidateFunctionSortFieldsArguments(ByVal functionData As ArrayList) As Boolean
        log.StartMethod("ValidateFunctionSortFieldsArguments")
        Dim isValid As Boolean = False

        If functionData.Count < 2 Or functionData.Count > 3 Then
            log.WriteLog("Invalid number of arguments for ""SortFields"" function.  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
            Throw (New System.Exception("Invalid number of arguments for ""SortFields"" function.  Original Input String = " & _originalInput))
        End If

        If functionData.Count = 3 Then
            Select Case functionData.Item(2).ToString().ToLower()
                Case "asc", "ascending", "desc", "descending"

                Case Else
                    log.WriteLog("Argument 3 is invalid (value = " & functionData.Item(2).ToString() & ").  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
                    Throw (New System.Exception("Argument 3 is invalid (value = " & functionData.Item(2).ToString() & ").  Original Input String = " & _originalInput))
            End Select
        End If

        isValid = True

        log.WriteLog("Result = " & isValid.ToString())
        log.EndMethod()
        Return isValid
    End Function

    ''' <summary>
    ''' Same checks as the Mult validator, so Sum() also fails on its single empty argument.
    ''' </summary>
    Private Function ValidateFunctionSumArguments(ByVal functionData As ArrayList) As Boolean
        log.StartMethod("ValidateFunctionSumArguments")
        Dim isValid As Boolean = False

        If functionData.Count < 1 Then
            log.WriteLog("Invalid number of arguments for ""Sum"" function.  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
            Throw (New System.Exception("Invalid number of arguments for ""Sum"" function.  Original Input String = " & _originalInput))
        End If

        For i = 0 To functionData.Count - 1 Step 1
            If Not IsNumeric(functionData.Item(i)) Then
                log.WriteLog("Argument " & (i + 1).ToString() & " is invalid (value = " & functionData.Item(i).ToString() & ").  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
                Throw (New System.Exception("Argument " & (i + 1).ToString() & " is invalid (value = " & functionData.Item(i).ToString() & ").  Original Input String = " & _originalInput))
            End If
        Next

        isValid = True

        log.WriteLog("Result = " & isValid.ToString())
        log.EndMethod()
        Return isValid
    End Function

    Private Function ValidateFunctionTrimArguments(ByVal functionData As ArrayList) As Boolean
        log.StartMethod("ValidateFunctionTrimArguments")
        Dim isValid As Boolean = False

        If functionData.Count <> 1 Then
            log.WriteLog("Invalid number of arguments for ""Trim"" function.  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
            Throw (New System.Exception("Invalid number of arguments for ""Trim"" function.  Original Input String = " & _originalInput))
        End If

        isValid = True

        log.WriteLog("Result = " & isValid.ToString())
        log.EndMethod()
        Return isValid
    End Function

    Private Function ValidateFunctionUpperArguments(ByVal functionData As ArrayList) As Boolean
        log.StartMethod("ValidateFunctionUpperArguments")
        Dim isValid As Boolean = False

        If functionData.Count <> 1 Then
            log.WriteLog("Invalid number of arguments for ""Upper"" function.  Original Input String = " & _originalInput, IPLogging.LogLevelEnum.Warning)
            Throw (New System.Exception("Invalid number of arguments for ""Upper"" function.  Original Input String = " & _originalInput))
        End If

        isValid = True

        log.WriteLog("Result = " & isValid.ToString())
        log.EndMethod()
        Return isValid
    End Function

#End Region

End Class
