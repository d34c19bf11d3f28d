Imports System.IO
Imports HostRunner
Imports Xunit

' Pellelix.IP (004, 006) and Pellelix.IP.Common (003, 005): the activities and their inline functions.
Public Class DataManipulationTests

    ''' <summary>
    ''' Runs the named activity from the assembly holding ReplaceText, each argument a "Name=value"
    ''' string; outputs are then read by name.
    ''' </summary>
    Private Shared Function Run(ByVal activity As String, ByVal ParamArray arguments() As String) As HostResult
        Return Host.Invoke(GetType(Pellelix.IP.ReplaceText).Assembly, activity, arguments)
    End Function

    ''' <summary>
    ''' Assert.ThrowsAny fails the test unless the run throws, and hands back the exception's
    ''' message.
    ''' </summary>
    Private Shared Function Fails(ByVal activity As String, ByVal ParamArray arguments() As String) As String
        Return Assert.ThrowsAny(Of Exception)(Sub() Run(activity, arguments)).Message
    End Function

    <Fact>
    Public Sub ReplaceTextAppliesInlineFunctions()
        Dim result = Run("Replace Text", "Input String=hello world", "Pattern=world", "Replacement Text=<@Upper(there)>")
        Assert.Equal("hello THERE", result("Output String"))
        Assert.Equal("Success", result("Replace Result"))
        ' The outer single quotes only group the argument: they are dropped while the apostrophe
        ' inside stays, so 'it's' gives IT'S.
        Assert.Equal("hello IT'S", Run("Replace Text", "Input String=hello world", "Pattern=world", "Replacement Text=<@Upper('it's')>")("Output String"))
    End Sub

    <Fact>
    Public Sub SplitFieldsSplitsOnDelimiter()
        Dim result = Run("Split Fields", "Input String=a;b;c")
        Assert.Equal("b", result("Field02"))
        Assert.Equal(3, result("Fields Used"))
    End Sub

    <Fact>
    Public Sub TransformDataAppliesTheConfiguredLists()
        ' Climbs five folders up from the test binaries to the sample configuration in
        ' 004_PellelixIP.
        Dim file = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../004_PellelixIP/TransformSample.xml"))
        ' Amount is an inline function, so the configured lists work on its value 42.5 (12.5 +
        ' 30).
        Dim result = Run("Transform Data", "Transform Configuration File=" & file, "Customer=  acme ltd ", "Order Date=2026-01-15", "Amount=<@Sum(12.5, 30)>", "Status=A")
        Assert.Equal("ACME LTD", result("Customer Name"))
        ' 2026-02-14 is 30 days after 2026-01-15: 16 days to the end of January, then 14.
        Assert.Equal("2026-02-14", result("Due Date"))
        ' 42.5 comes out with two decimals, zero-padded to ten characters.
        Assert.Equal("0000042.50", result("Amount"))
        Assert.Equal("Active", result("Status"))
    End Sub

    <Fact>
    Public Sub CompareMultipleValuesEvaluatesFormula()
        ' Value01 compares as numbers, 10 > 9; Value02 matches "abc" to ^A ignoring case; both are
        ' True, so the AND formula is True.
        Dim result = Run("Compare Multiple Values", "Comparison Formula=(Value01) AND (Value02)",
                         "Value01 Compare Type=Number", "Value01 Compare Operator=Greater Than", "Value01 Input1=10", "Value01 Input2=9",
                         "Value02 Compare Type=String (Case Insensitive)", "Value02 Compare Operator=Matches Pattern", "Value02 Input1=abc", "Value02 Input2=^A")
        Assert.Equal("True", result("Value01 Result"))
        Assert.Equal("True", result("Comparison Formula Result"))
    End Sub

    <Fact>
    Public Sub CompareMultipleValuesLogsPartialSetAsErrorUnderResultFailure()
        ' Value02 has only its first input; under Result Failure the run still completes and the
        ' formula result is True.
        Dim result = Run("Compare Multiple Values", "Comparison Errors Handled As=Result Failure", "Value01 Input1=a", "Value01 Input2=a", "Value02 Input1=b")
        Assert.Equal("True", result("Comparison Formula Result"))
        ' The incomplete set shows up as a log line with the "error: " prefix that names the set.
        Assert.Contains(result.Log, Function(l) l.StartsWith("error: ") AndAlso l.Contains("(Value Set = Value02)"))
    End Sub

    <Fact>
    Public Sub ExpandFieldsPublishesOneRowPerPiece()
        ' The fields split into 3 and 2 pieces; one row is published per piece of the longest
        ' field, and the shorter field gets "" in its missing row.
        Dim result = Run("Expand Fields", "Input Field 01=a;b;c", "Input Field 02=x;y")
        Assert.Equal(New Object() {"a", "b", "c"}, result.All("Output Field 01"))
        Assert.Equal(New Object() {"x", "y", ""}, result.All("Output Field 02"))
    End Sub

    <Fact>
    Public Sub JoinFieldsJoinsUpToHighestField()
        ' A blank Field02 still takes its place, leaving two delimiters together.
        Dim result = Run("Join Fields", "Join Delimiter=-", "Field01=a", "Field02=", "Field03=c")
        Assert.Equal("a--c", result("Joined String"))
        Assert.Equal(3, result("Fields Used"))
    End Sub

    <Fact>
    Public Sub JoinFieldsJoinsFieldsLeftOutAsBlank()
        ' Fields 03 and 04 are never passed but join as blanks up to Field05: a, b, "", "", e
        ' gives "a-b---e", 5 fields used.
        Dim result = Run("Join Fields", "Join Delimiter=-", "Field01=a", "Field02=b", "Field05=e")
        Assert.Equal("a-b---e", result("Joined String"))
        Assert.Equal(5, result("Fields Used"))
    End Sub

    <Fact>
    Public Sub MatchPatternUsesTheManipulatedMatchNumber()
        ' The match number <@Sum(1, 1)> evaluates to 2, so the second match of \d+, "456", is
        ' returned.
        Dim result = Run("Match Pattern", "Input String=abc123def456", "Pattern=\d+", "Return Match Number=<@Sum(1, 1)>")
        Assert.Equal("456", result("Match String"))
    End Sub

    ''' <summary>
    ''' Mid and InStr count from 1; Diff rounds 6.6667 to 2 decimals; quoted arguments keep their
    ''' spaces and commas; the last case nests calls and holds two in one string.
    ''' </summary>
    <Theory>
    <InlineData("<@Len(abc)>", "3")>
    <InlineData("<@Upper(abc)>", "ABC")>
    <InlineData("<@Lower(ABC)>", "abc")>
    <InlineData("[<@Trim(""  a b  "")>]", "[a b]")>
    <InlineData("[<@LTrim(""  a "")>]", "[a ]")>
    <InlineData("[<@RTrim("" a  "")>]", "[ a]")>
    <InlineData("<@Left(abcdef, 2)>", "ab")>
    <InlineData("<@Right(abcdef, 2)>", "ef")>
    <InlineData("<@Mid(abcdef, 2, 3)>", "bcd")>
    <InlineData("<@InStr(Hello, l)>", "3")>
    <InlineData("<@PadLeft(7, 3, 0)>", "007")>
    <InlineData("<@PadRight(ab, 4, .)>", "ab..")>
    <InlineData("<@Replace(""a, b"", "", "", +)>", "a+b")>
    <InlineData("<@Field(a;b;c, ;, 2)>", "b")>
    <InlineData("<@FindPattern(abc123def456, \d+, 2)>", "456")>
    <InlineData("<@Format(3.14159, 0.00)>", "3.14")>
    <InlineData("<@If(<, 9, 10, yes, no, number)>", "yes")>
    <InlineData("<@DateDiff(2026-01-01 08:00, 2026-01-01 09:30, Minutes)>", "90")>
    <InlineData("<@Sum(1, 2.5, 3)>", "6.5")>
    <InlineData("<@Mult(2, 3.5)>", "7")>
    <InlineData("<@Diff(10, 3.3333, 2)>", "6.67")>
    <InlineData("<@Div(1, 4)>", "0.25")>
    <InlineData("<@SortFields(b;c;a, ;, desc)>", "c;b;a")>
    <InlineData("<@Upper(<@Left(abc, 2)>)> and <@Len(xy)>", "AB and 2")>
    Public Sub InlineFunction(ByVal input As String, ByVal expected As String)
        ' Split Fields only carries the case: its "Input String" output is the input with inline
        ' functions evaluated, and the "|" delimiter appears in no case.
        Assert.Equal(expected, Run("Split Fields", "Input String=" & input, "Split Delimiter=|")("Input String"))
    End Sub

    <Theory>
    <InlineData("<@Left(abc, 0)>")>
    <InlineData("<@Right(abc, x)>")>
    <InlineData("<@Mid(abc, -1, 2)>")>
    <InlineData("<@Field(a;b, ;, 0)>")>
    <InlineData("<@FindPattern(abc, b, x)>")>
    Public Sub InlineFunctionRejectsNumberNotAboveZero(ByVal input As String)
        ' Each number argument here is zero, negative or not a number; all give the same message,
        ' 0 included.
        Assert.Contains("is invalid (value = ", Fails("Split Fields", "Input String=" & input))
    End Sub

    <Fact>
    Public Sub InlineIfChecksArgumentCountFirst()
        ' Two arguments fail on the count before the operator or values are looked at.
        Assert.StartsWith("Invalid number of arguments for ""If"" function", Fails("Split Fields", "Input String=<@If(=, a)>"))
    End Sub

End Class
