' Defines three workflow objects and the configuration data class used by one of them. Each object
' has two phases: Design registers inputs and outputs on a designer, and Execute reads the request
' inputs, runs each through ManipulateString, does its work and publishes values on the response.
' ReplaceText reports whether a replacement changed the text, SplitFields publishes up to fifty
' numbered fields, and TransformData takes its inputs, outputs and transform lists from field
' nodes in an XML configuration. The designer, request and response are kept in fields only while
' Design or Execute runs, so the private helpers must be called from within those two methods.
Imports Pellelix.QuickIntegrationKit
Imports Pellelix.IP.Common


''' <summary>
''' Workflow object that replaces matches of Pattern in Input String with Replacement Text,
''' optionally as a regular expression, and reports Success or Failed depending on whether the text
''' changed.
''' </summary>
<PellelixObject("Replace Text", ShowFilters:=False, Description:="Replace subset of text with new text.")> Public Class ReplaceText
    Implements IPellelixObject

    Private log As New IPLogging("ReplaceText", "IP_DataManipulation")

    Private _designer As IPellelixDesigner
    Private _request As IPellelixRequest
    Private _response As IPellelixResponse
    ''' <summary>
    ''' Result of DoExecute; PublishReplaceResult compares it with the captured Input String.
    ''' </summary>
    Private _outputString As String = String.Empty
    ''' <summary>
    ''' Input names in the order the request gave them, so inputs are echoed back in that order;
    ''' _properties maps each name to its manipulated value.
    ''' </summary>
    Private _propertyNames As New ArrayList
    Private _properties As New Dictionary(Of String, String)

#Region "Design Methods"

    ''' <summary>
    ''' The first four outputs share their names with the inputs, so PublishPropertiesAsOutput can
    ''' publish each captured input under its own name and fill them.
    ''' </summary>
    Private Sub AddOutputs()

        log.StartMethod("AddOutputs")

        'Static Outputs - Applies to all Data Manipulation Objects

        'Input String output
        _designer.AddOutput("Input String").AsString.WithDescription("Complete string provided for matching.")

        'Pattern output
        _designer.AddOutput("Pattern").AsString.WithDescription("Pattern provided to match against Input String.")

        'Replacement Text output
        _designer.AddOutput("Replacement Text").AsString.WithDescription("Text to replace pattern matches.")

        'Use Regular Expression output
        _designer.AddOutput("Use Regular Expression").AsString.WithDescription("Whether or not regular expression was used.")

        'Output String output
        _designer.AddOutput("Output String").AsString.WithDescription("Complete string with all pattern matches replaced by replacement text.")

        'Replace Result output
        _designer.AddOutput("Replace Result").AsString.WithDescription("Result of replacement operation.")

        log.EndMethod()

    End Sub

    Private Sub AddProperties()

        log.StartMethod("AddProperties")

        _designer.AddInput("Input String")

        _designer.AddInput("Pattern")

        _designer.AddInput("Replacement Text")

        ' The default "False" is the string DoExecute compares, case-insensitively, against
        ' "true".
        _designer.AddInput("Use Regular Expression").WithBooleanBrowser.WithDefaultValue("False")

        log.EndMethod()

    End Sub

    ''' <summary>
    ''' Inputs are registered before outputs, and _designer is cleared afterwards; the helpers
    ''' dereference _designer, so they only work inside this call.
    ''' </summary>
    Public Sub Design(ByVal designer As IPellelixDesigner) Implements IPellelixObject.Design

        log.StartMethod("Design")

        _designer = designer

        AddProperties()

        AddOutputs()

        _designer = Nothing

        log.EndMethod()

    End Sub

#End Region

#Region "Execute Methods"

    ''' <summary>
    ''' Requires _properties to be filled first; reading a key that was never captured throws
    ''' KeyNotFoundException from the dictionary.
    ''' </summary>
    Private Sub DoExecute()

        log.StartMethod("DoExecute")

        log.WriteLog("Input String = " & _properties("Input String"))
        log.WriteLog("Pattern = " & _properties("Pattern"))
        log.WriteLog("Replacement Text = " & _properties("Replacement Text"))
        log.WriteLog("Use Regular Expression = " & _properties("Use Regular Expression"))

        Dim advDM As New Common.AdvancedDataManipulation

        Dim useRegEx As Boolean
        ' Only "true" in any casing, such as "True" or "TRUE", turns regex mode on; "yes", "1" or
        ' an empty value all leave it off.
        If _properties("Use Regular Expression").ToLower = "true" Then useRegEx = True Else useRegEx = False

        _outputString = advDM.ReplaceString(_properties("Input String"), _properties("Pattern"), _properties("Replacement Text"), useRegEx)

        log.EndMethod()

    End Sub

    ''' <summary>
    ''' Runs capture, validation, work, input echo and output publishing in that order. A blank
    ''' input throws during validation, before anything is published. If any step throws, the
    ''' remaining steps and the clearing of the references are skipped.
    ''' </summary>
    Public Sub Execute(ByVal request As IPellelixRequest, ByVal response As IPellelixResponse) Implements IPellelixObject.Execute

        log.StartMethod("Execute")

        log.QIKResponse = response

        'setup module references for request and response
        _request = request
        _response = response

        'Gather properties data and apply Inline Manipulation to property data
        GetPropertyDataAndApplyInlineManipulation()

        'Ensure all properties are valid before continuing
        ValidateProperties()

        DoExecute()

        'Publish Properties data as output
        PublishPropertiesAsOutput()

        'publish output
        PublishOutput()

        'release module references
        _response = Nothing
        _request = Nothing

        log.EndMethod()

    End Sub

    ''' <summary>
    ''' Every value passes through ManipulateString before it is stored, so validation and all later
    ''' steps see the manipulated text, not the raw input. Add throws ArgumentException if a name is
    ''' already in the dictionary.
    ''' </summary>
    Private Sub GetPropertyDataAndApplyInlineManipulation()

        log.StartMethod("GetPropertyDataAndApplyInlineManipulation")

        Dim advDM As New Common.AdvancedDataManipulation
        Dim propertyName, propertyData As String

        For Each propertyName In _request.Inputs.Names
            log.WriteLog("Capturing property data for property: " & propertyName)
            propertyData = advDM.ManipulateString(_request.Inputs(propertyName).AsString())
            _properties.Add(propertyName, propertyData)
            _propertyNames.Add(propertyName)
            log.WriteLog("Property data = " & propertyData)
        Next

        log.EndMethod()

    End Sub

    ''' <summary>
    ''' The output string is published before the result flag.
    ''' </summary>
    Private Sub PublishOutput()

        log.StartMethod("PublishOutput")

        PublishOutputString()

        PublishReplaceResult()

        log.EndMethod()

    End Sub

    Private Sub PublishOutputString()

        log.StartMethod("PublishOutputString")

        log.WriteLog("Output String = " & _outputString)
        _response.Publish("Output String", _outputString)

        log.EndMethod()

    End Sub

    Private Sub PublishReplaceResult()

        log.StartMethod("PublishReplaceResult")

        ' The comparison is plain text equality, so any result identical to the input counts as
        ' Failed. For example, if input "a-b" comes back as "a-b", the result is Failed even when
        ' the pattern occurred in the text.
        If _outputString <> _properties("Input String") Then
            log.WriteLog("Replace Result = Success")
            _response.Publish("Replace Result", "Success")
        Else
            log.WriteLog("Replace Result = Failed")
            _response.Publish("Replace Result", "Failed")
        End If

        log.EndMethod()

    End Sub

    ''' <summary>
    ''' Publishes every captured input, not only the four declared ones, using the input name as the
    ''' output name.
    ''' </summary>
    Private Sub PublishPropertiesAsOutput()

        log.StartMethod("PublishPropertiesAsOutput")

        For i = 0 To _propertyNames.Count - 1
            log.WriteLog(_propertyNames(i) & " = " & _properties(_propertyNames(i)))
            _response.Publish(_propertyNames(i), _properties(_propertyNames(i)))
        Next

        log.EndMethod()

    End Sub

    Private Sub ValidateInputString()

        log.StartMethod("ValidateInputString")

        ' In Visual Basic a Nothing string compares equal to String.Empty, so a missing value is
        ' rejected too; a value of only spaces passes.
        If _properties("Input String") = String.Empty Then
            log.WriteLog("Input String cannot be blank", IPLogging.LogLevelEnum.Error)
            Throw New Exception("Input string cannot be blank.")
        End If

        log.EndMethod()

    End Sub

    Private Sub ValidatePattern()

        log.StartMethod("ValidatePattern")

        If _properties("Pattern") = String.Empty Then
            log.WriteLog("Pattern cannot be blank", IPLogging.LogLevelEnum.Error)
            Throw New Exception("Pattern cannot be blank.")
        End If

        log.EndMethod()

    End Sub

    ''' <summary>
    ''' Replacement Text is not validated, so an empty replacement is accepted.
    ''' </summary>
    Private Sub ValidateProperties()

        log.StartMethod("ValidateProperties")

        ValidateInputString()
        ValidatePattern()

        log.EndMethod()

    End Sub

#End Region

End Class

''' <summary>
''' Workflow object that splits Input String on a delimiter or regular expression and publishes the
''' pieces as Field01 to Field50, plus the total count.
''' </summary>
<PellelixObject("Split Fields", ShowFilters:=False, Description:="Split fields into defined number of fields based on delimiting character")> Public Class SplitFields
    Implements IPellelixObject

    Private log As New IPLogging("SplitFields", "IP_DataManipulation")

    ''' <summary>
    ''' Sets both the number of FieldNN outputs registered at design time and the number of fields
    ''' published at run time.
    ''' </summary>
    Private _maxFields As Integer = 50

    Private _designer As IPellelixDesigner
    Private _request As IPellelixRequest
    Private _response As IPellelixResponse
    ''' <summary>
    ''' Filled by DoExecute and read by both publishing methods.
    ''' </summary>
    Private _splitFields() As String
    Private _propertyNames As New ArrayList
    Private _properties As New Dictionary(Of String, String)

#Region "Design Methods"

    Private Sub AddOutputs()

        log.StartMethod("AddOutputs")

        'Static Outputs - Applies to all Data Manipulation Objects

        'Input String output
        _designer.AddOutput("Input String").AsString.WithDescription("Input String provided.")

        'Split Delimiter output
        _designer.AddOutput("Split Delimiter").AsString.WithDescription("Split Delimeter used against input.")

        'Use Regular Expression output
        _designer.AddOutput("Use Regular Expression").AsString.WithDescription("Whether or not regular expression was used.")

        For i = 1 To _maxFields
            ' PadLeft keeps names two digits wide: i = 7 gives "Field07", and i = 50 gives
            ' "Field50".
            _designer.AddOutput("Field" & i.ToString.PadLeft(2, "0")).AsString.WithDescription("Field number " & i.ToString.PadLeft(2, "0"))
        Next

        _designer.AddOutput("Fields Used").AsNumber.WithDescription("Number of fields populated.")

        log.EndMethod()

    End Sub

    Private Sub AddProperties()

        log.StartMethod("AddProperties")

        _designer.AddInput("Input String")

        ' The semicolon default means a blank designer value still splits on ";" unless the user
        ' clears it, which ValidateSplitDelimiter then rejects.
        _designer.AddInput("Split Delimiter").WithDefaultValue(";")

        _designer.AddInput("Use Regular Expression").WithBooleanBrowser.WithDefaultValue("False")

        log.EndMethod()

    End Sub

    Public Sub Design(ByVal designer As IPellelixDesigner) Implements IPellelixObject.Design

        log.StartMethod("Design")

        _designer = designer

        AddProperties()

        AddOutputs()

        _designer = Nothing

        log.EndMethod()

    End Sub

#End Region

#Region "Execute Methods"

    Private Sub DoExecute()

        log.StartMethod("DoExecute")

        log.WriteLog("Input String = " & _properties("Input String"))
        log.WriteLog("Split Delimiter = " & _properties("Split Delimiter"))
        log.WriteLog("Use Regular Expression = " & _properties("Use Regular Expression"))

        ' Any failure while splitting, including in the helper, is rethrown as a plain Exception
        ' whose message starts with "Error while splitting fields: " followed by the original
        ' message.
        Try
            Dim advDM As New Common.AdvancedDataManipulation

            Dim useRegEx As Boolean
            If _properties("Use Regular Expression").ToLower = "true" Then useRegEx = True Else useRegEx = False

            _splitFields = advDM.SplitStringByDelimiter(_properties("Input String"), _properties("Split Delimiter"), useRegEx)
        Catch ex As Exception
            log.WriteLog("Exception trapped: " & ex.Message, IPLogging.LogLevelEnum.Error)
            Throw New Exception("Error while splitting fields: " & ex.Message)
        End Try

        ' Only logs a warning here; the actual truncation happens in PublishFields.
        If _splitFields.Length > _maxFields Then
            log.WriteLog("More than " & _maxFields.ToString & " fields were included in Input String, output will only include first " & _maxFields.ToString, IPLogging.LogLevelEnum.Warning)
        End If

        log.EndMethod()

    End Sub

    Public Sub Execute(ByVal request As IPellelixRequest, ByVal response As IPellelixResponse) Implements IPellelixObject.Execute

        log.StartMethod("Execute")

        log.QIKResponse = response

        'setup module references for request and response
        _request = request
        _response = response

        'Gather properties data and apply Inline Manipulation to property data
        GetPropertyDataAndApplyInlineManipulation()

        'Ensure all properties are valid before continuing
        ValidateProperties()

        DoExecute()

        'Publish Properties data as output
        PublishPropertiesAsOutput()

        'publish output
        PublishOutput()

        'release module references
        _response = Nothing
        _request = Nothing

        log.EndMethod()

    End Sub

    Private Sub GetPropertyDataAndApplyInlineManipulation()

        log.StartMethod("GetPropertyDataAndApplyInlineManipulation")

        Dim advDM As New Common.AdvancedDataManipulation
        Dim propertyName, propertyData As String

        For Each propertyName In _request.Inputs.Names
            log.WriteLog("Capturing property data for property: " & propertyName)
            propertyData = advDM.ManipulateString(_request.Inputs(propertyName).AsString())
            _properties.Add(propertyName, propertyData)
            _propertyNames.Add(propertyName)
            log.WriteLog("Property data = " & propertyData)
        Next

        log.EndMethod()

    End Sub

    Private Sub PublishFields()

        log.StartMethod("PublishFields")

        ' Example: 60 pieces publish Field01 to Field50 and drop pieces 51 to 60. With 3 pieces,
        ' only Field01 to Field03 are published and the other field outputs receive no value.
        If _splitFields.Length > _maxFields Then

            log.WriteLog("Truncating to " & _maxFields & " field entries from total of " & _splitFields.Length, IPLogging.LogLevelEnum.Warning)

            For i = 0 To _maxFields - 1
                log.WriteLog("Field" & (i + 1).ToString.PadLeft(2, "0") & " = " & _splitFields(i))
                _response.Publish("Field" & (i + 1).ToString.PadLeft(2, "0"), _splitFields(i))
            Next

        Else

            For i = 0 To _splitFields.Length - 1
                log.WriteLog("Field" & (i + 1).ToString.PadLeft(2, "0") & " = " & _splitFields(i))
                _response.Publish("Field" & (i + 1).ToString.PadLeft(2, "0"), _splitFields(i))
            Next

        End If

        log.EndMethod()

    End Sub

    Private Sub PublishFieldsUsed()

        log.StartMethod("PublishFieldsUsed")

        log.WriteLog("Fields Used = " & _splitFields.Length)
        ' Reports the full count from the split, not the capped one, so 60 pieces give 60 even
        ' though only 50 fields were published.
        _response.Publish("Fields Used", _splitFields.Length)

        log.EndMethod()

    End Sub

    Private Sub PublishOutput()

        log.StartMethod("PublishOutput")

        PublishFields()

        PublishFieldsUsed()

        log.EndMethod()

    End Sub

    ''' <summary>
    ''' Echoes Input String, Split Delimiter and Use Regular Expression, plus any other input the
    ''' request carried.
    ''' </summary>
    Private Sub PublishPropertiesAsOutput()

        log.StartMethod("PublishPropertiesAsOutput")

        For i = 0 To _propertyNames.Count - 1
            log.WriteLog(_propertyNames(i) & " = " & _properties(_propertyNames(i)))
            _response.Publish(_propertyNames(i), _properties(_propertyNames(i)))
        Next

        log.EndMethod()

    End Sub

    Private Sub ValidateInputString()

        log.StartMethod("ValidateInputString")

        If _properties("Input String") = String.Empty Then
            log.WriteLog("Input String cannot be blank", IPLogging.LogLevelEnum.Error)
            Throw New Exception("Input string cannot be blank.")
        End If

        log.EndMethod()

    End Sub

    Private Sub ValidateProperties()

        log.StartMethod("ValidateProperties")

        ValidateInputString()
        ValidateSplitDelimiter()

        log.EndMethod()

    End Sub

    Private Sub ValidateSplitDelimiter()

        log.StartMethod("ValidateSplitDelimiter")

        ' Same Nothing-equals-empty rule as ValidateInputString; a single space is a valid
        ' delimiter.
        If _properties("Split Delimiter") = String.Empty Then
            log.WriteLog("String Delimiter cannot be blank", IPLogging.LogLevelEnum.Error)
            Throw New Exception("String Delimiter cannot be blank.")
        End If

        log.EndMethod()

    End Sub

#End Region

End Class

''' <summary>
''' Workflow object whose inputs and outputs are not fixed in code. Each field node in the
''' configured XML gives an InputName, OutputName and Type, with optional Required and
''' OutputDescription attributes, and may carry transform lists applied to the value.
''' </summary>
<PellelixObject("Transform Data", ShowFilters:=False, Description:="Provide data alignment and transformation between two disparate systems.")> _
Public Class TransformData
    Implements IPellelixObject

    Private log As New IPLogging("TransformData", "IP_DataManipulation")

    Private _designer As IPellelixDesigner
    Private _request As IPellelixRequest
    Private _response As IPellelixResponse

    Private _propertyNames As New ArrayList
    Private _properties As New Dictionary(Of String, String)
    ''' <summary>
    ''' Transformed values keyed by input name; only inputs that have a matching field node get an
    ''' entry.
    ''' </summary>
    Private _outputs As New Dictionary(Of String, String)

    Private _transformConfigurationFile As New Xml.XmlDocument

    Private _transform As Transform
    Private _transformConfiguration As TransformDataConfiguration
    ''' <summary>
    ''' Field nodes from the Transform, held only during Design or Execute and cleared afterwards.
    ''' </summary>
    Private _fields As Xml.XmlNodeList

    ''' <summary>
    ''' Filled by the host through the configuration attribute; Design and Execute both dereference
    ''' it, so it must be set before either runs.
    ''' </summary>
    <PellelixConfiguration()> Public Property TransformConfiguration() As TransformDataConfiguration
        Get
            Return _transformConfiguration
        End Get
        Set(ByVal Value As TransformDataConfiguration)
            _transformConfiguration = Value
        End Set
    End Property

#Region "Design Methods"

    Private Sub AddOutputs()

        log.StartMethod("AddOutputs")

        Dim fldOutputDescription As String
        Dim dataType As String

        For Each node As Xml.XmlNode In _fields

            fldOutputDescription = String.Empty

            ' Searches the attributes so that a missing OutputDescription leaves the text empty
            ' instead of failing on a Nothing attribute.
            For Each attr As Xml.XmlAttribute In node.Attributes
                If attr.Name = "OutputDescription" Then fldOutputDescription = attr.Value
            Next

            ' Type is read directly, so a field without it throws NullReferenceException. The
            ' lowercasing lets "DateTime" or "NUMBER" match, and any other type registers no
            ' output for that field.
            dataType = node.Attributes("Type").Value.ToLower

            If dataType = "datetime" Then

                ' Example: InputName "CustId" with OutputDescription "Customer id" produces the
                ' description "[Input Name: CustId] Customer id".
                _designer.AddOutput(node.Attributes("OutputName").Value).WithDescription("[Input Name: " & node.Attributes("InputName").Value & "] " & fldOutputDescription).AsDateTime()

            ElseIf dataType = "number" Then

                _designer.AddOutput(node.Attributes("OutputName").Value).WithDescription("[Input Name: " & node.Attributes("InputName").Value & "] " & fldOutputDescription).AsNumber()

            ElseIf dataType = "string" Then

                _designer.AddOutput(node.Attributes("OutputName").Value).WithDescription("[Input Name: " & node.Attributes("InputName").Value & "] " & fldOutputDescription).AsString()

            End If

        Next

        log.EndMethod()

    End Sub

    Private Sub AddProperties()

        log.StartMethod("AddProperties")

        Dim fldRequired As Boolean

        For Each node As Xml.XmlNode In _fields

            fldRequired = False

            For Each attr As Xml.XmlAttribute In node.Attributes
                ' Only Required="true", in any casing, makes the input required; when the
                ' attribute is absent or has any other value, the input is registered as
                ' NotRequired.
                If attr.Name = "Required" And attr.Value.ToLower = "true" Then fldRequired = True
            Next

            If fldRequired Then
                _designer.AddInput(node.Attributes("InputName").Value)
            Else
                _designer.AddInput(node.Attributes("InputName").Value).NotRequired
            End If

        Next

        log.EndMethod()

    End Sub

    Public Sub Design(ByVal designer As IPellelixDesigner) Implements IPellelixObject.Design

        log.StartMethod("Design")

        _designer = designer

        ' The Transform is built from the configured file before the helpers run, because both
        ' iterate _fields; it is discarded again at the end of Design.
        _transform = New Transform(_transformConfiguration.TransformConfigurationFile)

        _fields = _transform.Fields

        AddProperties()

        AddOutputs()

        _fields = Nothing

        _transform = Nothing

        _designer = Nothing

        log.EndMethod()

    End Sub

#End Region

#Region "Execute Methods"

    ''' <summary>
    ''' For each captured input that has a field node, the output starts as the manipulated input
    ''' value. Each transform list is then applied in document order to the previous result, so
    ''' lists L1 then L2 give L2(L1(v)). Inputs with no field node are skipped and never published.
    ''' </summary>
    Private Sub DoExecute()

        log.StartMethod("DoExecute")

        Dim xmlFieldNode As Xml.XmlNode
        Dim propertyName As String
        Dim xmlTransformLists As Xml.XmlNodeList
        Dim xmlTransformListNode As Xml.XmlNode

        'Gather all properties in property collection
        For Each propertyName In _propertyNames
            'For each property name get the field by its input name
            xmlFieldNode = _transform.GetFieldByInputName(propertyName)
            If Not IsNothing(xmlFieldNode) Then

                'Create output in output collection
                _outputs.Add(propertyName, _properties(propertyName))

                'Get Transform Lists
                xmlTransformLists = _transform.GetTransformLists(xmlFieldNode)

                'If Transform Lists is not Nothing
                If Not IsNothing(xmlTransformLists) Then

                    'Foreach transform list, apply transform
                    'Save output back to output collection
                    For Each xmlTransformListNode In xmlTransformLists
                        _outputs(propertyName) = _transform.ApplyTransformList(_outputs(propertyName), xmlTransformListNode)
                    Next

                End If

            End If

        Next

        log.EndMethod()

    End Sub

    Public Sub Execute(ByVal request As IPellelixRequest, ByVal response As IPellelixResponse) Implements IPellelixObject.Execute

        log.StartMethod("Execute")

        log.QIKResponse = response

        'setup module references for request and response
        _request = request
        _response = response

        ' Design released its Transform, so each Execute loads the configuration file again and
        ' sees its current contents.
        _transform = New Transform(_transformConfiguration.TransformConfigurationFile)

        _fields = _transform.Fields

        'Gather properties data and apply Inline Manipulation to property data
        GetPropertyDataAndApplyInlineManipulation()

        ' Unlike the other objects, there is no validation step; DoExecute runs on whatever values
        ' were captured.
        DoExecute()

        'publish output
        PublishOutput()

        _fields = Nothing

        _transform = Nothing

        'release module references
        _response = Nothing
        _request = Nothing

        log.EndMethod()

    End Sub

    Private Sub GetPropertyDataAndApplyInlineManipulation()

        log.StartMethod("GetPropertyDataAndApplyInlineManipulation")

        Dim advDM As New Common.AdvancedDataManipulation
        Dim propertyName, propertyData As String

        For Each propertyName In _request.Inputs.Names
            log.WriteLog("Capturing property data for property: " & propertyName)
            propertyData = advDM.ManipulateString(_request.Inputs(propertyName).AsString())
            _properties.Add(propertyName, propertyData)
            _propertyNames.Add(propertyName)
            log.WriteLog("Property data = " & propertyData)
        Next

        log.EndMethod()

    End Sub

    ''' <summary>
    ''' Publishes in request order under each field's OutputName rather than the input name, looking
    ''' the field node up again for every entry.
    ''' </summary>
    Private Sub PublishOutput()

        log.StartMethod("PublishOutput")

        Dim propertyName As String
        Dim fieldNode As Xml.XmlNode

        For Each propertyName In _propertyNames
            If _outputs.ContainsKey(propertyName) Then
                fieldNode = _transform.GetFieldByInputName(propertyName)
                log.WriteLog("Publishing Output: " & fieldNode.Attributes("OutputName").Value & " = " & _outputs(propertyName))
                ' The value is published as the transformed string, whatever Type the field
                ' declared at design time.
                _response.Publish(fieldNode.Attributes("OutputName").Value, _outputs(propertyName))
            End If
        Next

        log.EndMethod()

    End Sub

#End Region

End Class

''' <summary>
''' Holds the path of the XML transform configuration that TransformData passes to Transform on
''' every Design and Execute.
''' </summary>
<PellelixData("Transform Data Configuration")> Public Class TransformDataConfiguration

    ''' <summary>
    ''' Declared without a type, so the field is Object; the String property converts the value when
    ''' it is read.
    ''' </summary>
    Private _transformConfigurationFile

    <PellelixInput("Transform Configuration File")> Public Property TransformConfigurationFile() As String
        Get
            Return _transformConfigurationFile
        End Get
        Set(ByVal Value As String)
            _transformConfigurationFile = Value
        End Set
    End Property

End Class
