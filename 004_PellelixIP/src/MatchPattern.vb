Imports Pellelix.QuickIntegrationKit
Imports Pellelix.IP.Common
Imports System.Text.RegularExpressions

''' <summary>
''' Runs a regular expression against one string. It publishes the match count, and then either
''' every match or one chosen match with a success or failure result.
''' </summary>
<PellelixObject("Match Pattern", Description:="Parse a string for matches to a regular expression pattern.", ShowFilters:=False)> _
Public Class MatchPattern
    Implements IPellelixObject

    ''' <summary>
    ''' Logger shared by every method; Execute hands it the response first so that later log calls
    ''' during a run have it.
    ''' </summary>
    Private log As New Common.IPLogging("MatchPattern", "IP_DataManipulation")

    Private _designer As IPellelixDesigner
    Private _request As IPellelixRequest
    Private _response As IPellelixResponse
    ''' <summary>
    ''' Only DoExecute sets this. PublishOutput reads it, so both publishing steps require a
    ''' successful DoExecute.
    ''' </summary>
    Dim _matches As MatchCollection

    ''' <summary>
    ''' Input names in the order the request listed them, which is the order
    ''' PublishPropertiesAsOutput publishes them in.
    ''' </summary>
    Private _propertyNames As New ArrayList
    ''' <summary>
    ''' Maps each input name to its value after ManipulateString. Item on a name the request did not
    ''' send throws KeyNotFoundException, so a missing input fails in the first method that reads
    ''' it.
    ''' </summary>
    Private _properties As New Dictionary(Of String, String)

#Region "Workflow Object Design"
    ''' <summary>
    ''' _designer is set only while AddProperties and AddOutputs run, and both must run between the
    ''' assignment and the reset to Nothing.
    ''' </summary>
    Public Sub Design(ByVal designer As IPellelixDesigner) Implements IPellelixObject.Design
        log.StartMethod("Design")
        _designer = designer
        AddProperties()
        AddOutputs()
        _designer = Nothing
        log.EndMethod()
    End Sub

    Private Sub AddProperties()
        log.StartMethod("AddProperties")
        _designer.AddInput("Input String")
        _designer.AddInput("Pattern")
        ' The list offers "True" and "False", but DoExecute compares without regard to letter
        ' case, so "TRUE" also means case-sensitive.
        _designer.AddInput("Case Sensitive").WithListBrowser("True", "False").WithDefaultValue("True")
        ' 0 means all matches are published. Any other value is a 1-based match number.
        _designer.AddInput("Return Match Number").WithDefaultValue("0")
        log.EndMethod()
    End Sub

    Private Sub AddOutputs()
        log.StartMethod("AddOutputs")
        _designer.AddOutput("Input String").AsString.WithDescription("Complete string provided for matching.")
        _designer.AddOutput("Pattern").AsString.WithDescription("Pattern provided to match against Input String.")
        ' Declared as a number, but PublishPropertiesAsOutput publishes the manipulated input
        ' string under this name.
        _designer.AddOutput("Return Match Number").AsNumber.WithDescription("Match number returned (0=ALL).")
        _designer.AddOutput("Case Sensitive").AsString.WithDescription("Case sensitivity applied to matching.")
        _designer.AddOutput("Matches Found").AsNumber.WithDescription("Number of matches to the pattern in Input String.")
        _designer.AddOutput("Match String").AsString.WithDescription("Text of match to the pattern in Input String.")
        _designer.AddOutput("Match Result").AsString.WithDescription("Result of matching (success | failed).")
        log.EndMethod()
    End Sub
#End Region

#Region "Workflow Object Execution"
    ''' <summary>
    ''' Each step needs the one before it: manipulation fills _properties, validation checks those
    ''' values, DoExecute fills _matches, and publishing reads both. No step catches, so an
    ''' exception in manipulation, validation or matching publishes nothing.
    ''' </summary>
    Public Sub Execute(ByVal request As Pellelix.QuickIntegrationKit.IPellelixRequest, ByVal response As Pellelix.QuickIntegrationKit.IPellelixResponse) Implements IPellelixObject.Execute
        log.StartMethod("Execute")
        log.QIKResponse = response
        _request = request
        _response = response
        GetPropertyDataAndApplyInlineManipulation()
        ValidateProperties()
        DoExecute()
        PublishPropertiesAsOutput()
        PublishOutput()
        _response = Nothing
        _request = Nothing
        log.WriteLog("Exiting")
    End Sub

    ''' <summary>
    ''' Blank checks run on values after ManipulateString, so an input that manipulation empties is
    ''' rejected here.
    ''' </summary>
    Private Sub ValidateProperties()
        log.StartMethod("ValidateProperties")
        ValidateInputString()
        ValidatePattern()
        ValidateReturnMatchNumber()
        log.EndMethod()
    End Sub

    ''' <summary>
    ''' Runs first among the checks, so a request missing both strings reports only this one.
    ''' </summary>
    Private Sub ValidateInputString()
        log.StartMethod("ValidateInputString")
        If _properties.Item("Input String") = String.Empty Then
            log.WriteLog("Input String cannot be blank", IPLogging.LogLevelEnum.Warning)
            Throw New Exception("Input string cannot be blank.")
        End If
        log.EndMethod()
    End Sub

    Private Sub ValidatePattern()
        log.StartMethod("ValidatePattern")
        If _properties.Item("Pattern") = String.Empty Then
            log.WriteLog("Pattern cannot be blank", IPLogging.LogLevelEnum.Warning)
            Throw New Exception("Pattern cannot be blank.")
        End If
        log.EndMethod()
    End Sub

    Private Sub ValidateReturnMatchNumber()
        log.StartMethod("ValidateReturnMatchNumber")
        ' Reads the manipulated value, so the checks below apply to the text after
        ' ManipulateString.
        Dim strReturnMatchNumber As String = _properties.Item("Return Match Number")
        If strReturnMatchNumber = String.Empty Then
            log.WriteLog("Return Match Number cannot be blank", IPLogging.LogLevelEnum.Warning)
            Throw New Exception("Return match number cannot be blank.")
        End If
        ' IsNumeric also accepts decimals, and CInt rounds them to even, so "2.5" becomes 2. A
        ' value beyond the Integer range makes CInt throw.
        If Not IsNumeric(strReturnMatchNumber) Then
            ' The message shows the raw request value, which can differ from the manipulated value
            ' that was tested.
            log.WriteLog("Return Match Number must be a valid integer (value = " & _request.Inputs.Item("Return Match Number").AsString & ")", IPLogging.LogLevelEnum.Warning)
            Throw New Exception("Return match number must be a valid integer (value = " & _request.Inputs.Item("Return Match Number").AsString & ")")
        End If
        Dim intReturnMatchNumber As Integer = CInt(strReturnMatchNumber)
        ' Zero passes and selects all matches. For example, "-1" passes IsNumeric, CInt gives -1,
        ' and the check throws.
        If intReturnMatchNumber < 0 Then
            log.WriteLog("Return Match Number must be greater than or equal to 0 (value = " & _request.Inputs.Item("Return Match Number").AsString & ")", IPLogging.LogLevelEnum.Warning)
            Throw New Exception("Return match number must be greater than or equal to 0 (value = " & _request.Inputs.Item("Return Match Number").AsString & ")")
        End If
        log.EndMethod()
    End Sub

    Private Sub DoExecute()
        log.StartMethod("DoExecute")
        log.WriteLog("Input String = " & _properties.Item("Input String"))
        log.WriteLog("Pattern = " & _properties.Item("Pattern"))
        log.WriteLog("Return Match Number = " & _properties.Item("Return Match Number"))
        log.WriteLog("Case Sensitive = " & _properties.Item("Case Sensitive"))

        ' A new instance is created here and another in GetPropertyDataAndApplyInlineManipulation.
        ' Neither is shared.
        Dim objDataManipulation As New Common.AdvancedDataManipulation
        Try
            ' Any value other than "true", in any letter case, gives case-insensitive matching.
            Dim boolIsCaseSensitive As Boolean = (_properties.Item("Case Sensitive").ToLower = "true")
            ' The Try covers the case lookup as well, so a missing "Case Sensitive" input or any
            ' error from FindPatternInString comes out as a plain Exception that keeps only the
            ' original message, not its type or stack trace.
            _matches = objDataManipulation.FindPatternInString(_properties.Item("Input String"), _
            _properties.Item("Pattern"), _
            boolIsCaseSensitive)
        Catch ex As Exception
            log.WriteLog("Error occurred while performing RegEx matching: " & ex.Message, IPLogging.LogLevelEnum.Warning)
            Throw New Exception("Error occurred while performing RegEx matching: " & ex.Message)
        End Try
        log.EndMethod()
    End Sub

    Private Sub PublishPropertiesAsOutput()
        log.StartMethod("PublishPropertiesAsOutput")
        ' Each input is published again under its own name with its manipulated value. This is how
        ' the "Input String", "Pattern", "Case Sensitive" and "Return Match Number" outputs get
        ' their values.
        For intOffset As Integer = 0 To _propertyNames.Count - 1
            log.WriteLog(_propertyNames(intOffset) & " = " & _properties.Item(_propertyNames(intOffset)))
            _response.Publish(_propertyNames(intOffset), _properties.Item(_propertyNames(intOffset)))
        Next
        log.EndMethod()
    End Sub

    Private Sub PublishOutput()
        log.StartMethod("PublishOutput")
        ' Matches Found is published before the selection, so it appears even when the chosen
        ' match number is out of range.
        PublishMatchesFound()
        PublishMatches()
        log.EndMethod()
    End Sub

    Private Sub PublishMatchesFound()
        log.StartMethod("PublishMatchesFound")
        log.WriteLog("Matches Found = " & _matches.Count)
        ' Count is published as an Integer to the number output. With no matches it is 0, and
        ' PublishMatches still runs.
        _response.Publish("Matches Found", _matches.Count)
        log.EndMethod()
    End Sub

    Private Sub PublishMatches()
        log.StartMethod("PublishMatches")
        ' The string is converted again here rather than passing the value from validation, so
        ' both conversions must agree.
        Dim intMatchToPublish As Integer = GetMatchNumberToReturn()
        log.WriteLog("Match to publish = " & intMatchToPublish.ToString)
        ' The all-matches branch publishes every Match String as a range and never publishes Match
        ' Result.
        If intMatchToPublish = 0 Then
            For Each m As Match In _matches
                log.WriteLog("Match String = " & m.Value)
            Next
            ' The whole collection goes out as one range. With zero matches the range is empty and
            ' no Failed result is given.
            _response.PublishRange("Match String", _matches)
        ElseIf ((intMatchToPublish < 0) Or (intMatchToPublish > _matches.Count)) Then
            log.WriteLog("Attempted to return invalid match number (Match Count = " & _matches.Count.ToString & ", Return Match Number = " & intMatchToPublish.ToString & ")", IPLogging.LogLevelEnum.Warning)
            log.WriteLog("Match Result = Failed")
            _response.Publish("Match Result", "Failed")
        Else
            ' Match numbers are 1-based and the collection is 0-based, so a number of 3 reads
            ' Item(2).
            log.WriteLog("Match String = " & _matches.Item(intMatchToPublish - 1).Value)
            ' For example, number 2 with 3 matches publishes the second match's text and then
            ' "Success".
            _response.Publish("Match String", _matches.Item(intMatchToPublish - 1).Value)
            log.WriteLog("Match Result = Success")
            _response.Publish("Match Result", "Success")
        End If
        log.EndMethod()
    End Sub

    Private Function GetMatchNumberToReturn() As Integer
        log.StartMethod("GetMatchNumberToReturn")
        ' This reads the manipulated property that ValidateReturnMatchNumber checked.
        Dim intMatchNumber As Integer = CInt(_properties.Item("Return Match Number"))
        log.WriteLog("Result = " & intMatchNumber)
        log.EndMethod()
        Return intMatchNumber
    End Function

    ''' <summary>
    ''' Every value, including the match number and the case flag, passes through ManipulateString
    ''' before any validation. Manipulation can therefore turn a valid raw value into an invalid
    ''' one, or the reverse.
    ''' </summary>
    Private Sub GetPropertyDataAndApplyInlineManipulation()
        log.StartMethod("GetPropertyDataAndApplyInlineManipulation")
        Dim objDataManipulation As New Common.AdvancedDataManipulation
        For Each propertyName As String In _request.Inputs.Names
            log.WriteLog("Capturing property data for property: " & propertyName)
            Dim propertyValue As String = objDataManipulation.ManipulateString(_request.Inputs(propertyName).AsString())
            ' Dictionary.Add throws on a name already present, so each name may be added only once
            ' for each instance.
            _properties.Add(propertyName, propertyValue)
            _propertyNames.Add(propertyName)
            log.WriteLog("Property data = " & propertyValue)
        Next
        log.EndMethod()
    End Sub
#End Region

End Class
