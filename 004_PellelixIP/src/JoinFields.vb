' Workflow object that joins up to 50 fields into one string with a chosen delimiter and reports
' how many field positions were used. Execute runs a fixed sequence: capture every input through
' ManipulateString into _properties, compute and check the highest non-empty field, build the list
' from Field01 up to that field and join it, then publish the inputs and the two results.
' _highestFieldPopulated and _joinedString carry results from the validation and join steps to the
' publish steps. For that reason ValidateProperties must run before DoExecute, and both must run
' before PublishOutput.
Imports Pellelix.QuickIntegrationKit
Imports Pellelix.IP.Common

<PellelixObject("Join Fields", Description:="Join a series of fields together using a specified delimiter.", ShowFilters:=False)> _
Public Class JoinFields
    Implements IPellelixObject
    'This integration pack will use up to 50 fields for the joining function

    Private log As New Common.IPLogging("JoinFields", "IP_DataManipulation")
    ''' <summary>
    ''' Bounds every numbered field loop: Design registers Field01 to Field50, and
    ''' DetermineHighestFieldPopulated reads all of them.
    ''' </summary>
    Private _maxFields As Integer = 50
    ''' <summary>
    ''' Set by ValidateProperties; it is both the length of the join list and the published Fields
    ''' Used value.
    ''' </summary>
    Private _highestFieldPopulated As Integer = 0
    ''' <summary>
    ''' Result of DoExecute, read later by PublishJoinedString.
    ''' </summary>
    Private _joinedString As String = String.Empty

    Private _designer As IPellelixDesigner
    Private _request As IPellelixRequest
    Private _response As IPellelixResponse

    Private _propertyNames As New ArrayList
    Private _properties As New Dictionary(Of String, String)

#Region "Workflow Object Design"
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
        '2 fields are required
        _designer.AddInput("Join Delimiter").WithDefaultValue(";")
        ' Field01 and Field02 are required; the loop below marks Field03 to Field50 as optional.
        _designer.AddInput("Field01")
        _designer.AddInput("Field02")
        For intField As Integer = 3 To _maxFields
            _designer.AddInput("Field" & intField.ToString.PadLeft(2, "0"c)).NotRequired()
        Next
        log.EndMethod()
    End Sub

    Private Sub AddOutputs()
        log.StartMethod("AddOutputs")
        _designer.AddOutput("Fields Used").AsNumber.WithDescription("Number of fields used by highest field populated.")
        log.WriteLog("Adding " & _maxFields & " FieldXX outputs")
        For intField As Integer = 1 To _maxFields
            _designer.AddOutput("Field" & intField.ToString.PadLeft(2, "0"c)).AsString.WithDescription("Field number " & intField.ToString.PadLeft(2, "0"c))
        Next
        ' The Join Delimiter and FieldNN outputs get their values from PublishPropertiesAsOutput,
        ' which republishes each input under its own name.
        _designer.AddOutput("Join Delimiter").AsString.WithDescription("String inserted between each field.")
        _designer.AddOutput("Joined String").AsString.WithDescription("String of fields joined by delimiter")
        log.EndMethod()
    End Sub
#End Region

#Region "Workflow Object Execution"
    Public Sub Execute(ByVal request As Pellelix.QuickIntegrationKit.IPellelixRequest, ByVal response As Pellelix.QuickIntegrationKit.IPellelixResponse) Implements IPellelixObject.Execute
        log.StartMethod("Execute")
        log.QIKResponse = response
        _request = request
        _response = response

        GetPropertyDataAndApplyInlineManipulation()
        ' Must follow property capture and come before DoExecute, because CreateFieldList sizes
        ' its list from _highestFieldPopulated.
        ValidateProperties()
        DoExecute()
        PublishPropertiesAsOutput()
        PublishOutput()

        _response = Nothing
        _request = Nothing
        log.EndMethod()
    End Sub

    Private Sub ValidateProperties()
        log.StartMethod("ValidateProperties")
        _highestFieldPopulated = DetermineHighestFieldPopulated()
        ValidateHighestFieldPopulated()
        log.EndMethod()
    End Sub

    Private Function DetermineHighestFieldPopulated() As Integer
        log.StartMethod("DetermineHighestFieldPopulated")
        ' Assigning to the function name sets the return value, which stays 0 if no field is
        ' non-empty.
        DetermineHighestFieldPopulated = 0
        For intField As Integer = 1 To _maxFields
            log.WriteLog("Field" & intField.ToString.PadLeft(2, "0"c) & " = " & _request.Inputs.Item("Field" & intField.ToString.PadLeft(2, "0"c)).AsString)
            ' Reads the raw request input rather than the manipulated value in _properties, and
            ' the last non-empty field wins. Example: Field01 = a, Field02 empty and Field03 = c
            ' give 3.
            If _request.Inputs.Item("Field" & intField.ToString.PadLeft(2, "0"c)).AsString <> String.Empty Then
                DetermineHighestFieldPopulated = intField
            End If
        Next
        log.EndMethod()
    End Function

    Private Sub ValidateHighestFieldPopulated()
        log.StartMethod("ValidateHighestFieldPopulated")
        ' Tests the highest index, not a count: only Field05 set gives 5 and passes, while only
        ' Field01 set gives 1 and throws.
        If _highestFieldPopulated > 1 Then
            log.WriteLog("Setting highest field populated to Field" & _highestFieldPopulated.ToString.PadLeft(2, "0"c))
        Else
            log.WriteLog("At least two fields must be populated to join them together", IPLogging.LogLevelEnum.Warning)
            ' Throwing here stops Execute before anything is joined or published.
            Throw New Exception("At least two FieldXX fields must be populated to join them together.")
        End If
        log.EndMethod()
    End Sub

    Private Sub DoExecute()
        Dim objDataManipulation As Common.AdvancedDataManipulation
        Dim strFieldList As ArrayList
        log.StartMethod("DoExecute")
        strFieldList = CreateFieldList()
        objDataManipulation = New Common.AdvancedDataManipulation
        ' The delimiter comes from the manipulated property value.
        _joinedString = objDataManipulation.JoinStringsByDelimiter(strFieldList, _properties.Item("Join Delimiter"))
        log.WriteLog("Result = " & _joinedString)
        log.EndMethod()
    End Sub
    Private Function CreateFieldList() As ArrayList
        log.StartMethod("CreateFieldList")
        Dim tempArrayList As New ArrayList
        ' Empty fields below the highest keep their slot as empty strings, so positions are
        ' preserved, and fields above it are dropped. Example: a, empty, c with highest 3 give the
        ' list [a, empty, c].
        For intField As Integer = 1 To _highestFieldPopulated
            Dim fieldName As String = "Field" & intField.ToString.PadLeft(2, "0"c)
            ' A name missing from _properties yields an empty string instead of a
            ' KeyNotFoundException.
            tempArrayList.Add(If(_properties.ContainsKey(fieldName), _properties.Item(fieldName), String.Empty))
        Next
        log.EndMethod()
        Return tempArrayList
    End Function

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
        PublishFieldsUsed()
        PublishJoinedString()
        log.EndMethod()
    End Sub

    Private Sub PublishFieldsUsed()
        log.StartMethod("PublishFieldsUsed")
        log.WriteLog("Result = " & _highestFieldPopulated)
        ' Fields Used reports the highest field index, which can exceed the number of non-empty
        ' fields.
        _response.Publish("Fields Used", _highestFieldPopulated)
        log.EndMethod()
    End Sub

    Private Sub PublishJoinedString()
        log.StartMethod("PublishJoinedString")
        log.WriteLog("Joined String = " & _joinedString)
        _response.Publish("Joined String", _joinedString)
        log.EndMethod()
    End Sub

    Private Sub GetPropertyDataAndApplyInlineManipulation()
        log.StartMethod("GetPropertyDataAndApplyInlineManipulation")
        Dim objDataManipulation As New Common.AdvancedDataManipulation
        For Each propertyName As String In _request.Inputs.Names
            log.WriteLog("Capturing property data for property: " & propertyName)
            ' Each value passes through ManipulateString before storage; every later step except
            ' DetermineHighestFieldPopulated uses these stored values.
            Dim propertyValue As String = objDataManipulation.ManipulateString(_request.Inputs(propertyName).AsString())
            ' Dictionary.Add throws if a name repeats.
            _properties.Add(propertyName, propertyValue)
            _propertyNames.Add(propertyName)
            log.WriteLog("Property data = " & propertyValue)
        Next
        log.EndMethod()
    End Sub

#End Region

End Class
