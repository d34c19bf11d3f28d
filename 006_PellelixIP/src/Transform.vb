Imports Pellelix.QuickIntegrationKit
Imports Pellelix.IP.Common
Imports System.IO
Imports System.Xml

''' <summary>
''' Holds a transform configuration of Field elements, each with Transform lists of text and
''' date changes. Every constructor loads and validates the whole configuration and throws if
''' any part is invalid, so an instance that exists has passed validation. ApplyTransformList
''' then applies one list to one value.
''' </summary>
Public Class Transform

#Region "Constructors"

    'New with mandatory TransformConfigurationFile parameter
    Public Sub New(ByVal transformConfigurationFile As String)

        'First, initialize logging

        'NOTE: No QIKRequest/Response objects are tied to the class log object

        log.StartMethod("New")

        log.WriteLog("Transform Configuration File = " & transformConfigurationFile)

        ' The document must be loaded before GetFields, and GetFields must run before both
        ' validations, which loop over _fields. Any load or validation failure throws out of
        ' the constructor, so no instance is created from an invalid configuration.
        LoadTransformConfigurationFile(transformConfigurationFile)

        GetFields()

        ValidateFieldAttributes()

        ValidateTransformLists()

        log.EndMethod()

    End Sub

    'This New method includes an optional IPellelixResponse object to use for logging
    Public Sub New(ByVal transformConfigurationFile As String, ByVal response As IPellelixResponse)

        'First, initialize logging

        If Not IsNothing(response) Then
            ' This is set before StartMethod so that every log entry from construction,
            ' including the validations, goes through the response. A Nothing response leaves
            ' the class log without a QIK context.
            log.QIKResponse = response
        End If

        log.StartMethod("New")

        log.WriteLog("Transform Configuration File = " & transformConfigurationFile)

        ' The document must be loaded before GetFields, and GetFields must run before both
        ' validations, which loop over _fields.
        LoadTransformConfigurationFile(transformConfigurationFile)

        GetFields()

        ValidateFieldAttributes()

        ValidateTransformLists()

        log.EndMethod()

    End Sub

    'This New method includes an optional transform configuration data
    Public Sub New(ByVal transformConfiguration As XmlDocument)

        'First, initialize logging

        'NOTE: No QIKRequest/Response objects are tied to the class log object

        log.StartMethod("New")

        ' A Nothing document throws here, before any field is read.
        log.WriteLog("Transform Configuration Data = " & transformConfiguration.OuterXml)

        ' The caller's document is kept by reference. Later changes to it do not alter Fields,
        ' which comes from the copy that GetFields makes through RunXPathQuery.
        _transformConfigurationFile = transformConfiguration

        GetFields()

        ValidateFieldAttributes()

        ValidateTransformLists()

        log.EndMethod()

    End Sub

    'This New method includes an optional transform configuration data and
    'includes an optional IPellelixResponse object to use for logging
    Public Sub New(ByVal transformConfiguration As XmlDocument, ByVal response As IPellelixResponse)

        'First, initialize logging

        If Not IsNothing(response) Then
            log.QIKResponse = response
        End If

        log.StartMethod("New")

        log.WriteLog("Transform Configuration Data = " & transformConfiguration.OuterXml)

        _transformConfigurationFile = transformConfiguration

        GetFields()

        ValidateFieldAttributes()

        ValidateTransformLists()

        log.EndMethod()

    End Sub

#End Region

#Region "Private Variables, Properties, and Constants"

#Region "Constants"
    ' ---------------------------------------------------------
    ' List of valid data transforms
    Private Const validTransforms As String = "DateAdd, Format, LowerCase, LTrim, PadLeft, PadRight, Replace, RTrim, Trim, UpperCase"
    ' ---------------------------------------------------------

    ' =========================================================
    ' DateAdd Transform - Attributes
    ' =========================================================
    ' ---------------------------------------------------------
    ' List of valid optional attribute for the DateAdd transform
    Private Const validDateAddTransformOptionalAttributes As String = "Days, Hours, Minutes, Seconds"
    ' ---------------------------------------------------------

    ' =========================================================
    ' Format Transform - Attributes
    ' =========================================================
    ' ---------------------------------------------------------
    ' List of valid required attribute for the Format transform
    Private Const validFormatTransformRequiredAttributes As String = "OutputFormat"
    ' ---------------------------------------------------------

    ' =========================================================
    ' PadLeft Transform - Attributes
    ' =========================================================
    ' ---------------------------------------------------------
    ' List of valid required attribute for the PadLeft transform
    Private Const validPadLeftTransformRequiredAttributes As String = "Size"

    ' List of valid optional attribute for the PadLeft transform
    Private Const validPadLeftTransformOptionalAttributes As String = "Character"
    ' ---------------------------------------------------------

    ' =========================================================
    ' PadRight Transform - Attributes
    ' =========================================================
    ' ---------------------------------------------------------
    ' List of valid required attribute for the PadRight transform
    Private Const validPadRightTransformRequiredAttributes As String = "Size"

    ' List of valid optional attribute for the PadRight transform
    Private Const validPadRightTransformOptionalAttributes As String = "Character"
    ' ---------------------------------------------------------

    ' =========================================================
    ' Replace Transform - Attributes
    ' =========================================================
    ' ---------------------------------------------------------
    ' List of valid required attribute for the Replace transform
    Private Const validReplaceTransformRequiredAttributes As String = "SearchString, Output"

    ' List of valid optional attribute for the Replace transform
    Private Const validReplaceTransformOptionalAttributes As String = "Method"
    ' ---------------------------------------------------------

    ' =========================================================
    ' Field - Attributes
    ' =========================================================
    ' ---------------------------------------------------------
    ' List of valid required attributes in a Field record
    Private Const validRequiredFieldAttributes As String = "InputName, OutputName, Type"

    ' List of valid optional attributes in a Field record
    Private Const validOptionalFieldAttributes As String = "OutputDescription, Required"
    ' ---------------------------------------------------------

#End Region

#Region "Class Level Variables"

    'Class log object

    'NOTE: The log object for this class does NOT have a QIKRequest/Response context.
    '      QIKRequest/Response objects can only be used when logging is invoked from
    '      one of the top level methods of the class.  If the top level methods and
    '      the subsequent methods are logged to one log file, then this log file is
    '      becoming the Response object for the log.  If the top level methods and
    '      the subsequent methods are logged to their own log files, then those log
    '      files have their own Request and Response objects (the Request is the
    '      method calling them, the Response is in the calling class' log object)
    Private log As New IPLogging("Transform", "IP_DataManipulation")

    'Private class variable for holding the transform configuration document
    Private _transformConfigurationFile As New XmlDocument

    'Private class variable to hold all valid fields in the transform configuration file
    Private _fields As XmlNodeList

    ' Purpose
    ' This property returns the contents of the _fields private variable, which is
    ' filled by the GetFields method.
    Public ReadOnly Property Fields() As XmlNodeList
        Get
            ' Every constructor fills this. The nodes belong to the copy made in
            ' RunXPathQuery, so changes to them do not reach the configuration document.
            Return _fields
        End Get
    End Property

#End Region

#End Region

#Region "Public Methods"

    'Purpose
    'This public method applies a table of transforms to the current field
    Public Function ApplyTransformList(ByVal currentValue As String, ByVal transformList As XmlNode) As String
        Dim transform As XmlNode

        log.StartMethod("ApplyTransformList")

        log.WriteLog("Current Value  = " & currentValue)
        ' A Nothing transformList throws here. A list with no children returns the value
        ' unchanged.
        log.WriteLog("Transform List = " & transformList.OuterXml)

        Dim currentInputValue As String
        currentInputValue = currentValue

        'Transform entries are contained under the next lower level node in the transform list
        If transformList.HasChildNodes Then

            log.WriteLog("Transform Entries: " & transformList.ChildNodes.Count)

            ' Transforms run in document order, and each one gets the previous one's output,
            ' so order changes the result. For " 7", PadLeft Size="3" Character="0" followed
            ' by Trim gives "0 7", while Trim followed by PadLeft gives "007".
            For Each transform In transformList.ChildNodes

                currentInputValue = ApplyTransform(currentInputValue, transform)

            Next

        End If

        log.WriteLog("New Value      = " & currentInputValue)

        ApplyTransformList = currentInputValue

        log.EndMethod()

    End Function

    'Purpose
    'This public method returns an XML field record by a specified attribute value
    Public Function GetFieldByInputName(ByVal InputName As String) As XmlNode
        log.StartMethod("GetFieldByInputName")

        log.WriteLog("Input Name = " & InputName)

        Dim returnValue As XmlNode = Nothing

        Try

            For Each field As XmlNode In _fields

                ' The loop does not stop at a match, so when several fields share an InputName
                ' in any letter case, the last one wins. A field without InputName, or a
                ' Nothing argument, raises inside the Try. Constructor validation makes every
                ' field carry InputName.
                If field.Attributes("InputName").Value.ToLower = InputName.ToLower Then

                    returnValue = field

                End If

            Next

        Catch ex As Exception

            log.WriteLog("Exception trapped while trying to acquire field record with InputName attribute of " & _
                         InputName & ".  Exception: " & ex.Message, IPLogging.LogLevelEnum.Error)

            ' The new exception keeps only the original message, not the original exception.
            Throw New Exception("Exception trapped while trying to acquire field record with InputName attribute of " & _
                                InputName & ".  Exception: " & ex.Message)

        End Try

        If Not IsNothing(returnValue) Then

            log.WriteLog("Result = " & returnValue.OuterXml)

            'Dump all of the attributes
            For Each attribute As XmlAttribute In returnValue.Attributes
                log.WriteLog("     Attribute: " & attribute.Name & " = " & attribute.Value)
            Next

        Else
            log.WriteLog("Result = ")
        End If

        ' This is Nothing when no field matches.
        GetFieldByInputName = returnValue

        log.EndMethod()

    End Function

    'Purpose
    'This public method returns a list of transform lists for a specified field
    Public Function GetTransformLists(ByVal field As XmlNode) As XmlNodeList
        log.StartMethod("GetTransformList")

        log.WriteLog("Field = " & field.OuterXml)

        ' RunXPathQuery parses the field again with the field as its root, so this query
        ' returns this field's Transform children and none from other fields.
        Dim transformLists As XmlNodeList = RunXPathQuery(field, "//Field/Transform")

        'Log the results
        For Each transformList As XmlNode In transformLists
            log.WriteLog("Transform List = " & transformList.OuterXml)
        Next

        log.WriteLog("Transform Lists Found = " & transformLists.Count)

        GetTransformLists = transformLists

        log.EndMethod()

    End Function

    'Purpose
    'This public method executed an XPath query on the XML data provided to the method
    Public Function RunXPathQuery(ByVal xmlNode As XmlNode, ByVal query As String) As XmlNodeList
        log.StartMethod("RunXPathQuery")

        ' This stays Nothing when xmlNode is Nothing, so callers must check for Nothing before
        ' looping over the result.
        Dim returnNodeList As XmlNodeList = Nothing

        If Not IsNothing(xmlNode) Then

            log.WriteLog("Node XML = " & xmlNode.OuterXml)
            log.WriteLog("XPath Query = " & query)

            ' The node is parsed again into a new document so that the query's "//" searches
            ' only inside this node, not the whole document that owns it. The nodes returned
            ' belong to that new document, so changing them never changes the source. XML
            ' comments are kept, and insignificant whitespace is dropped.
            Dim xmlDocument As New XmlDocument
            ' With no resolver, DTDs and external entities referenced in the text are not
            ' fetched while parsing.
            xmlDocument.XmlResolver = Nothing
            xmlDocument.LoadXml(xmlNode.OuterXml)

            returnNodeList = xmlDocument.SelectNodes(query)

            'Log the results
            For Each node As XmlNode In returnNodeList
                log.WriteLog("Node = " & node.OuterXml)
            Next

            log.WriteLog("Nodes Found = " & returnNodeList.Count)

        End If

        RunXPathQuery = returnNodeList

        log.EndMethod()

    End Function

    'Purpose
    'This public method validates field attributes for all fields contained in the schema document.
    'Each field node should contain the required InputName, OutputName, and Type attributes.  The
    'InputName attribute string is searchable, the OutputName attribute string is used when creating
    'the output file, and the Type attribute is used to map the output attribute type in the output
    'schema.
    Public Sub ValidateFieldAttributes()

        log.StartMethod("ValidateFieldAttributes")

        Dim errorMessages As String = String.Empty
        Dim errorsFound As Boolean = False

        For Each field As XmlNode In _fields

            Dim hasInputName As Boolean = False
            Dim hasOutputName As Boolean = False
            Dim hasType As Boolean = False

            log.WriteLog("Field = " & field.OuterXml)

            ' Every field's XML is added, valid or not, so the thrown message lists all fields
            ' with each one's problems below it.
            errorMessages += vbCrLf & "Field Data = " & field.OuterXml & vbCrLf

            For Each attribute As XmlAttribute In field.Attributes

                log.WriteLog("Attribute = " & attribute.OuterXml)

                'First, check for an invalid attribute
                If Not IsValidFieldAttribute(attribute) Then

                    ' IsValidFieldAttribute also fails a Type whose value, in any case, is not
                    ' string, datetime or number. hasType then stays False, so such a field is
                    ' reported both as having an invalid attribute and as missing required
                    ' attributes.
                    errorMessages += "Invalid attribute identified: " & attribute.Name & vbCrLf
                    errorsFound = True

                Else
                    Select Case attribute.Name
                        Case "InputName"
                            hasInputName = True
                        Case "OutputName"
                            hasOutputName = True
                        Case "Type"
                            hasType = True
                    End Select
                End If

            Next

            If Not (hasInputName And hasOutputName And hasType) Then
                errorMessages += "Field is missing required attributes.  Required attributes are: InputName, OutputName, Type." & field.OuterXml & vbCrLf
                errorsFound = True
            End If

        Next

        If errorsFound Then

            'Clean up the error messages
            errorMessages = Left(errorMessages, Len(errorMessages) - 2)

            ' When errorsFound is True, the text always ends with vbCrLf, so the Left call
            ' above removes exactly that trailing line break.
            log.WriteLog("Error validating field attributes." & vbCrLf & "Error messages:" & vbCrLf & errorMessages, IPLogging.LogLevelEnum.Error)

            Throw New Exception("Error validating field attributes." & vbCrLf & "Error messages:" & vbCrLf & errorMessages)

        End If

        log.EndMethod()

    End Sub

#End Region

#Region "Private Methods"

    'Purpose
    'This private method applies a DateAdd transform to to the current field
    Private Function ApplyDateAddTransform(ByVal currentValue As String, ByVal transform As XmlNode) As String
        Dim attribute As XmlAttribute

        log.StartMethod("ApplyDateAddTransform")

        log.WriteLog("Original Value = " & currentValue)

        Dim currentInputValue As String
        currentInputValue = currentValue

        'Check to see if input value is a valid date
        If IsDate(currentInputValue) Then

            log.WriteLog("Identified input as Date format")

            'Initialize variables to zero
            Dim TimeSpanDays As Integer = 0
            Dim TimeSpanHours As Integer = 0
            Dim TimeSpanMinutes As Integer = 0
            Dim TimeSpanSeconds As Integer = 0

            For Each attribute In transform.Attributes

                Select Case attribute.Name
                    Case "Days"
                        ' Each CDbl result is added to an Integer and converted back on
                        ' assignment, so fractions round to the nearest whole number, with
                        ' ties going to the even one. Days="1.5" adds 2 days, and Days="2.5"
                        ' also adds 2. Text that is not a number, or that is too large for an
                        ' Integer, throws here. Load-time validation checks only attribute
                        ' names.
                        TimeSpanDays += CDbl(attribute.Value)
                    Case "Hours"
                        TimeSpanHours += CDbl(attribute.Value)
                    Case "Minutes"
                        TimeSpanMinutes += CDbl(attribute.Value)
                    Case "Seconds"
                        TimeSpanSeconds += CDbl(attribute.Value)
                End Select

            Next

            'Create a time span object
            Dim dateOffset As TimeSpan = New TimeSpan(TimeSpanDays, TimeSpanHours, TimeSpanMinutes, TimeSpanSeconds)

            'Add the result to the input field
            currentInputValue = CDate(currentInputValue).Add(dateOffset).ToString

        Else
            log.WriteLog("Input is neither numeric or date, no transform made", IPLogging.LogLevelEnum.Warning)
        End If

        log.WriteLog("New Value      = " & currentInputValue)

        ApplyDateAddTransform = currentInputValue

        log.EndMethod()

    End Function

    'Purpose
    'This private method applies a Format transform to to the current field
    Private Function ApplyFormatTransform(ByVal currentValue As String, ByVal transform As XmlNode) As String
        log.StartMethod("ApplyFormatTransform")

        log.WriteLog("Original Value = " & currentValue)

        Dim currentInputValue As String
        currentInputValue = currentValue

        'Check to see if input value is a valid number
        If IsNumeric(currentInputValue) Then

            log.WriteLog("Identified input as Numeric format")

            ' validFormatTransformRequiredAttributes holds a single name, so it can double as
            ' the attribute key here and in ValidateFormatTransformRequiredAttributes. Adding
            ' a second name to that constant would break both lookups.
            currentInputValue = Format(CDbl(currentInputValue), transform.Attributes(validFormatTransformRequiredAttributes).Value)

        ElseIf IsDate(currentInputValue) Then

            log.WriteLog("Identified input as Date format")

            currentInputValue = Format(CDate(currentInputValue), transform.Attributes(validFormatTransformRequiredAttributes).Value)

        Else
            log.WriteLog("Input is neither numeric or date, no transform made", IPLogging.LogLevelEnum.Warning)
        End If

        log.WriteLog("New Value      = " & currentInputValue)

        ApplyFormatTransform = currentInputValue

        log.EndMethod()

    End Function

    'Purpose
    'This private method applies a Lowercase transform to to the current field
    Private Function ApplyLowerCaseTransform(ByVal currentValue As String, ByVal transform As XmlNode) As String
        log.StartMethod("ApplyLowerCaseTransform")

        log.WriteLog("Original Value = " & currentValue)

        Dim currentInputValue As String
        ' ToLower follows the current culture's casing rules, and a Nothing value throws here.
        currentInputValue = currentValue.ToLower

        log.WriteLog("New Value      = " & currentInputValue)

        ApplyLowerCaseTransform = currentInputValue

        log.EndMethod()

    End Function

    'Purpose
    'This private method applies a LTrim transform to to the current field
    Private Function ApplyLTrimTransform(ByVal currentValue As String, ByVal transform As XmlNode) As String

        log.StartMethod("ApplyLTrimTransform")

        log.WriteLog("Original Value = " & currentValue)

        ' LTrim, RTrim and Trim remove only space characters, so tabs and line breaks stay.
        ' They return an empty string for a Nothing value, whereas ToLower and ToUpper throw.
        Dim currentInputValue As String = LTrim(currentValue)

        log.WriteLog("New Value      = " & currentInputValue)

        ApplyLTrimTransform = currentInputValue

        log.EndMethod()

    End Function

    'Purpose
    'This private method applies a PadLeft transform to to the current field
    Private Function ApplyPadLeftTransform(ByVal currentValue As String, ByVal transform As XmlNode) As String
        Dim currentInputValue As String
        Dim paddingCharacter As String
        Dim attribute As XmlAttribute

        log.StartMethod("ApplyPadLeftTransform")

        log.WriteLog("Original Value = " & currentValue)

        currentInputValue = currentValue
        paddingCharacter = " "

        'Check for a padding character
        For Each attribute In transform.Attributes
            If attribute.Name = "Character" Then
                ' CChar below uses only the first character of this value, so Character="ab"
                ' pads with "a".
                paddingCharacter = attribute.Value
            End If
        Next

        ' Size goes through CInt, so "3.5" rounds to 4 and non-numeric text throws. A negative
        ' size makes PadLeft throw. A value that is already Size characters or longer is
        ' returned unchanged and never cut. With Size="5" and Character="0", "42" becomes
        ' "00042".
        currentInputValue = currentInputValue.PadLeft(CInt(transform.Attributes("Size").Value), CChar(paddingCharacter))

        log.WriteLog("New Value      = " & currentInputValue)

        ApplyPadLeftTransform = currentInputValue

        log.EndMethod()

    End Function

    'Purpose
    'This private method applies a PadRight transform to to the current field
    Private Function ApplyPadRightTransform(ByVal currentValue As String, ByVal transform As XmlNode) As String
        Dim currentInputValue As String
        Dim paddingCharacter As String
        Dim attribute As XmlAttribute

        log.StartMethod("ApplyPadRightTransform")

        log.WriteLog("Original Value = " & currentValue)

        currentInputValue = currentValue
        paddingCharacter = " "

        'Check for a padding character
        For Each attribute In transform.Attributes
            If attribute.Name = "Character" Then
                ' Only the first character of this value is used by CChar below.
                paddingCharacter = attribute.Value
            End If
        Next

        ' The same rules apply as for PadLeft. With Size="4" and Character="*", "ab" becomes
        ' "ab**".
        currentInputValue = currentInputValue.PadRight(CInt(transform.Attributes("Size").Value), CChar(paddingCharacter))

        log.WriteLog("New Value      = " & currentInputValue)

        ApplyPadRightTransform = currentInputValue

        log.EndMethod()

    End Function

    'Purpose
    'This private method applies a Replace transform to to the current field
    Private Function ApplyReplaceTransform(ByVal currentValue As String, ByVal transform As XmlNode) As String
        Dim attribute As XmlAttribute

        log.StartMethod("ApplyReplaceTransform")

        log.WriteLog("Original Value = " & currentValue)

        Dim currentInputValue As String = currentValue

        Dim advancedDataManipulation As New AdvancedDataManipulation
        Dim hasOptionalAttributes As Boolean

        'Set to default (no Regex)
        hasOptionalAttributes = False
        Dim useRegex As Boolean = False

        'Check to see if any optional attributes were present
        For Each attribute In transform.Attributes

            ' The constant is compared as one attribute name. It must keep holding exactly one
            ' name for this match, the lookup below, and
            ' ValidateReplaceTransformOptionalAttributes to work.
            If attribute.Name = validReplaceTransformOptionalAttributes Then
                hasOptionalAttributes = True
            End If

        Next

        'Check to see if any optional attributes were present
        'If the transform has only one optional attribute, no need to check
        'to see is that attribute is the Method attribute, since it is the
        'only option in the validReplaceTransformOptionalAttributes constant.
        If hasOptionalAttributes Then
            ' Method is compared without regard to case, so "Regex" and "REGEX" both turn on
            ' regular expressions. Any other value, including an empty one, keeps plain
            ' replacement.
            If transform.Attributes(validReplaceTransformOptionalAttributes).Value.ToLower = "regex" Then
                useRegex = True
            End If
        End If

        currentInputValue = advancedDataManipulation.ReplaceString(currentInputValue, _
                                                                   transform.Attributes("SearchString").Value, _
                                                                   transform.Attributes("Output").Value, _
                                                                   useRegex)

        log.WriteLog("New Value      = " & currentInputValue)

        ApplyReplaceTransform = currentInputValue

        log.EndMethod()

    End Function

    'Purpose
    'This private method applies a RTrim transform to to the current field
    Private Function ApplyRTrimTransform(ByVal currentValue As String, ByVal transform As XmlNode) As String

        log.StartMethod("ApplyRTrimTransform")

        log.WriteLog("Original Value = " & currentValue)

        Dim currentInputValue As String = RTrim(currentValue)

        log.WriteLog("New Value      = " & currentInputValue)

        ApplyRTrimTransform = currentInputValue

        log.EndMethod()

    End Function

    'Purpose
    'This private method applies a transform to the current field
    Private Function ApplyTransform(ByVal currentValue As String, ByVal transform As XmlNode) As String

        log.StartMethod("ApplyTransform")

        log.WriteLog("Current Value = " & currentValue)
        log.WriteLog("Transform     = " & transform.OuterXml)

        Dim currentInputValue As String = currentValue

        ' Element names must match exactly. Any other node, such as an XML comment or a
        ' misspelt name, leaves the value unchanged. The constructor rejects such names at
        ' load, but ApplyTransformList also accepts lists that were never validated.
        Select Case transform.Name
            Case "DateAdd"
                currentInputValue = ApplyDateAddTransform(currentValue, transform)
            Case "Format"
                currentInputValue = ApplyFormatTransform(currentValue, transform)
            Case "LowerCase"
                currentInputValue = ApplyLowerCaseTransform(currentValue, transform)
            Case "LTrim"
                currentInputValue = ApplyLTrimTransform(currentValue, transform)
            Case "PadLeft"
                currentInputValue = ApplyPadLeftTransform(currentValue, transform)
            Case "PadRight"
                currentInputValue = ApplyPadRightTransform(currentValue, transform)
            Case "Replace"
                currentInputValue = ApplyReplaceTransform(currentValue, transform)
            Case "RTrim"
                currentInputValue = ApplyRTrimTransform(currentValue, transform)
            Case "Trim"
                currentInputValue = ApplyTrimTransform(currentValue, transform)
            Case "UpperCase"
                currentInputValue = ApplyUpperCaseTransform(currentValue, transform)

        End Select

        log.WriteLog("New Value     = " & currentInputValue)

        ApplyTransform = currentInputValue

        log.EndMethod()

    End Function

    'Purpose
    'This private method applies a Trim transform to to the current field
    Private Function ApplyTrimTransform(ByVal currentValue As String, ByVal transform As XmlNode) As String

        log.StartMethod("ApplyTrimTransform")

        log.WriteLog("Original Value = " & currentValue)

        Dim currentInputValue As String = Trim(currentValue)

        log.WriteLog("New Value      = " & currentInputValue)

        ApplyTrimTransform = currentInputValue

        log.EndMethod()

    End Function

    'Purpose
    'This private method applies a UpperCase transform to to the current field
    Private Function ApplyUpperCaseTransform(ByVal currentValue As String, ByVal transform As XmlNode) As String
        log.StartMethod("ApplyUpperCaseTransform")

        log.WriteLog("Original Value = " & currentValue)

        Dim currentInputValue As String
        ' ToUpper follows the current culture's casing rules, and a Nothing value throws here.
        currentInputValue = currentValue.ToUpper

        log.WriteLog("New Value      = " & currentInputValue)

        ApplyUpperCaseTransform = currentInputValue

        log.EndMethod()

    End Function

    'Purpose
    'This private method reads the XML transform configuration file and stores the data in a global variable for future use
    Private Sub GetFields()

        log.StartMethod("GetFields")

        ' This matches Field elements anywhere in the document whose parent is a Fields
        ' element. A document with none gives an empty list, so all validation passes and the
        ' object loads with no fields.
        _fields = RunXPathQuery(_transformConfigurationFile, "//Fields/Field")

        'Log the results
        For Each field As XmlNode In _fields
            log.WriteLog("Node = " & field.OuterXml)

            'Dump all of the attributes
            For Each attribute As XmlAttribute In field.Attributes
                log.WriteLog("     Attribute: " & attribute.Name & " = " & attribute.Value)
            Next

        Next

        log.WriteLog("Fields Returned = " & _fields.Count)

        log.EndMethod()

    End Sub

    Private Function IsValidFieldAttribute(ByVal attribute As XmlAttribute) As Boolean
        Dim returnValue As Boolean

        log.StartMethod("IsValidFieldAttribute")

        log.WriteLog("Attribute = " & attribute.Name & " (value = " & attribute.Value & ")")

        returnValue = False

        Select Case attribute.Name
            Case "InputName", "OutputName", "OutputDescription", "Required"
                returnValue = True
            Case "Type"
                Select Case attribute.Value.ToLower
                    Case "string", "datetime", "number"
                        returnValue = True
                End Select
        End Select

        log.WriteLog("Result = " & returnValue.ToString)

        IsValidFieldAttribute = returnValue

        log.EndMethod()

    End Function

    Private Sub LoadTransformConfigurationFile(ByVal transformConfigurationFile As String)

        log.StartMethod("LoadTransformConfigurationFile")

        log.WriteLog("Transform Configuration File = " & transformConfigurationFile)

        _transformConfigurationFile.XmlResolver = Nothing
        ' Load throws if the file is missing or is not well-formed XML. The error is not
        ' caught, so it leaves the constructor. Clearing XmlResolver first stops DTDs and
        ' external entities in the file from being fetched.
        _transformConfigurationFile.Load(transformConfigurationFile)

        log.WriteLog("Result = " & _transformConfigurationFile.OuterXml)

        log.EndMethod()

    End Sub

    Private Sub ValidateDateAddTransformAttributes(ByVal transform As XmlNode)
        log.StartMethod("ValidateDateAddTransformAttributes")

        ValidateDateAddTransformOptionalAttributes(transform)

        log.EndMethod()

    End Sub

    Private Sub ValidateDateAddTransformOptionalAttributes(ByVal transform As XmlNode)
        log.StartMethod("ValidateDateAddTransformOptionalAttributes")

        Dim invalidOptionalAttributeFound As Boolean = False

        For Each attribute As XmlAttribute In transform.Attributes

            ' Only a name that equals an expected name apart from letter case, such as "days"
            ' or "HOURS", is rejected here, because the apply step looks for the exact
            ' spelling. Unrelated attribute names pass, and so does a DateAdd with no
            ' attributes at all.
            Select Case attribute.Name.ToLower
                Case "days"
                    If attribute.Name <> "Days" Then
                        invalidOptionalAttributeFound = True
                    End If
                Case "hours"
                    If attribute.Name <> "Hours" Then
                        invalidOptionalAttributeFound = True
                    End If
                Case "minutes"
                    If attribute.Name <> "Minutes" Then
                        invalidOptionalAttributeFound = True
                    End If
                Case "seconds"
                    If attribute.Name <> "Seconds" Then
                        invalidOptionalAttributeFound = True
                    End If
            End Select

        Next

        'If there's an invalid attribute name, don't check the rest of the attribute list (if any)
        If invalidOptionalAttributeFound Then

            log.WriteLog("Transform has invalid optional attributes.  Optional attributes are: Days, Hours, Minutes, Seconds." & vbCrLf & _
                         "Transform Data = " & transform.OuterXml, IPLogging.LogLevelEnum.Error)

            Throw New Exception("Transform has invalid optional attributes.  Optional attributes are: Days, Hours, Minutes, Seconds." & vbCrLf & _
                                "Transform Data = " & transform.OuterXml)

        End If

        log.EndMethod()
    End Sub

    Private Sub ValidateFormatTransformAttributes(ByVal transform As XmlNode)
        log.StartMethod("ValidateFormatTransformAttributes")

        ValidateFormatTransformRequiredAttributes(transform)

        log.EndMethod()

    End Sub

    Private Sub ValidateFormatTransformRequiredAttributes(ByVal transform As XmlNode)
        log.StartMethod("ValidateFormatTransformRequiredAttributes")

        Dim requiredAttributeFound As Boolean = False

        ' Only the presence of OutputFormat is checked. The pattern itself is first used when
        ' Format runs.
        For Each attribute As XmlAttribute In transform.Attributes

            Select Case attribute.Name
                Case validFormatTransformRequiredAttributes
                    requiredAttributeFound = True
            End Select
        Next

        If Not requiredAttributeFound Then

            log.WriteLog("Transform is missing required attributes.  Required attributes are: OutputFormat." & vbCrLf & _
                         "Transform Data = " & transform.OuterXml, IPLogging.LogLevelEnum.Error)

            Throw New Exception("Transform is missing required attributes.  Required attributes are: OutputFormat." & vbCrLf & _
                                "Transform Data = " & transform.OuterXml)
        End If

        log.EndMethod()
    End Sub

    Private Sub ValidateOptionalFieldAttributes()

        log.StartMethod("ValidateOptionalFieldAttributes")

        For Each field As XmlNode In _fields

            Dim invalidOptionalAttributeFound As Boolean = False

            log.WriteLog("Field = " & field.OuterXml)

            For Each attribute As XmlAttribute In field.Attributes

                Select Case attribute.Name.ToLower
                    Case "outputdescription"
                        If attribute.Name = "OutputDescription" Then
                            log.WriteLog("     Valid Attribute Found: " & attribute.Name)
                        Else
                            log.WriteLog("     Invalid Attribute Found: " & attribute.Name)
                            invalidOptionalAttributeFound = True
                        End If
                    Case "required"
                        If attribute.Name = "Required" Then
                            log.WriteLog("     Valid Attribute Found: " & attribute.Name)
                        Else
                            log.WriteLog("     Invalid Attribute Found: " & attribute.Name)
                            invalidOptionalAttributeFound = True
                        End If
                End Select

            Next

            'If there's an invalid attribute name, don't check the rest of the attribute list (if any)
            If invalidOptionalAttributeFound Then

                log.WriteLog("Field has invalid optional attributes.  Optional attributes are: OutputDescription, Required." & vbCrLf & _
                             "Field Data = " & field.OuterXml, IPLogging.LogLevelEnum.Error)

                Throw New Exception("Field has invalid optional attributes.  Optional attributes are: OutputDescription, Required." & vbCrLf & _
                                    "Field Data = " & field.OuterXml)
            End If

        Next

        log.EndMethod()
    End Sub

    Private Sub ValidateRequiredFieldAttributes()

        log.StartMethod("ValidateRequiredFieldAttributes")

        For Each field As XmlNode In _fields

            Dim hasInputName As Boolean = False
            Dim hasOutputName As Boolean = False
            Dim hasType As Boolean = False

            log.WriteLog("Field = " & field.OuterXml)

            For Each attribute As XmlAttribute In field.Attributes

                Select Case attribute.Name
                    Case "InputName"
                        log.WriteLog("     Valid Attribute Found: " & attribute.Name)
                        hasInputName = True
                    Case "OutputName"
                        log.WriteLog("     Valid Attribute Found: " & attribute.Name)
                        hasOutputName = True
                    Case "Type"
                        log.WriteLog("     Valid Attribute Found: " & attribute.Name)
                        hasType = True
                End Select
            Next


            If Not (hasInputName And hasOutputName And hasType) Then

                log.WriteLog("Field is missing required attributes.  Required attributes are: InputName, OutputName, Type." & vbCrLf & _
                             "Field Data = " & field.OuterXml, IPLogging.LogLevelEnum.Error)

                Throw New Exception("Field is missing required attributes.  Required attributes are: InputName, OutputName, Type." & vbCrLf & _
                                    "Field Data = " & field.OuterXml)
            End If
        Next

        log.EndMethod()

    End Sub

    Private Sub ValidatePadLeftTransformAttributes(ByVal transform As XmlNode)
        log.StartMethod("ValidatePadLeftTransformAttributes")

        ValidatePadLeftTransformRequiredAttributes(transform)
        ValidatePadLeftTransformOptionalAttributes(transform)

        log.EndMethod()

    End Sub

    Private Sub ValidatePadLeftTransformOptionalAttributes(ByVal transform As XmlNode)
        log.StartMethod("ValidatePadLeftTransformOptionalAttributes")

        Dim invalidOptionalAttributeFound As Boolean = False

        For Each attribute As XmlAttribute In transform.Attributes

            ' Only a miscased "Character" is rejected. Other unknown attribute names pass.
            Select Case attribute.Name.ToLower
                Case "character"
                    If attribute.Name <> "Character" Then
                        invalidOptionalAttributeFound = True
                    End If
            End Select

        Next

        'If there's an invalid attribute name, don't check the rest of the attribute list (if any)
        If invalidOptionalAttributeFound Then

            log.WriteLog("Transform has invalid optional attributes.  Optional attributes are: Character." & vbCrLf & _
                         "Transform Data = " & transform.OuterXml, IPLogging.LogLevelEnum.Error)

            Throw New Exception("Transform has invalid optional attributes.  Optional attributes are: Character." & vbCrLf & _
                                "Transform Data = " & transform.OuterXml)

        End If

        log.EndMethod()
    End Sub

    Private Sub ValidatePadLeftTransformRequiredAttributes(ByVal transform As XmlNode)
        log.StartMethod("ValidatePadLeftTransformRequiredAttributes")

        Dim requiredAttributeFound As Boolean = False

        ' Only the presence of Size is checked. Its value is read with CInt when the transform
        ' runs, so a bad value fails then rather than at load.
        For Each attribute As XmlAttribute In transform.Attributes

            Select Case attribute.Name
                Case "Size"
                    requiredAttributeFound = True
            End Select
        Next

        If Not requiredAttributeFound Then

            log.WriteLog("Transform is missing required attributes.  Required attributes are: Size." & vbCrLf & _
                         "Transform Data = " & transform.OuterXml, IPLogging.LogLevelEnum.Error)

            Throw New Exception("Transform is missing required attributes.  Required attributes are: Size." & vbCrLf & _
                                "Transform Data = " & transform.OuterXml)

        End If

        log.EndMethod()
    End Sub

    Private Sub ValidatePadRightTransformAttributes(ByVal transform As XmlNode)
        log.StartMethod("ValidatePadRightTransformAttributes")

        ValidatePadRightTransformRequiredAttributes(transform)
        ValidatePadRightTransformOptionalAttributes(transform)

        log.EndMethod()

    End Sub

    Private Sub ValidatePadRightTransformOptionalAttributes(ByVal transform As XmlNode)
        log.StartMethod("ValidatePadRightTransformOptionalAttributes")

        Dim invalidOptionalAttributeFound As Boolean = False

        For Each attribute As XmlAttribute In transform.Attributes

            ' Only a miscased "Character" is rejected. Other unknown attribute names pass.
            Select Case attribute.Name.ToLower
                Case "character"
                    If attribute.Name <> "Character" Then
                        invalidOptionalAttributeFound = True
                    End If
            End Select

        Next

        'If there's an invalid attribute name, don't check the rest of the attribute list (if any)
        If invalidOptionalAttributeFound Then

            log.WriteLog("Transform has invalid optional attributes.  Optional attributes are: Character." & vbCrLf & _
                         "Transform Data = " & transform.OuterXml, IPLogging.LogLevelEnum.Error)

            Throw New Exception("Transform has invalid optional attributes.  Optional attributes are: Character." & vbCrLf & _
                                "Transform Data = " & transform.OuterXml)

        End If

        log.EndMethod()
    End Sub

    Private Sub ValidatePadRightTransformRequiredAttributes(ByVal transform As XmlNode)
        log.StartMethod("ValidatePadRightTransformRequiredAttributes")

        Dim requiredAttributeFound As Boolean = False

        For Each attribute As XmlAttribute In transform.Attributes

            Select Case attribute.Name
                Case "Size"
                    requiredAttributeFound = True
            End Select
        Next

        If Not requiredAttributeFound Then

            log.WriteLog("Transform is missing required attributes.  Required attributes are: Size." & vbCrLf & _
                         "Transform Data = " & transform.OuterXml, IPLogging.LogLevelEnum.Error)

            Throw New Exception("Transform is missing required attributes.  Required attributes are: Size." & vbCrLf & _
                                "Transform Data = " & transform.OuterXml)

        End If

        log.EndMethod()

    End Sub

    Private Sub ValidateReplaceTransformAttributes(ByVal transform As XmlNode)
        log.StartMethod("ValidateReplaceTransformAttributes")

        ValidateReplaceTransformRequiredAttributes(transform)
        ValidateReplaceTransformOptionalAttributes(transform)

        log.EndMethod()

    End Sub

    Private Sub ValidateReplaceTransformOptionalAttributes(ByVal transform As XmlNode)
        log.StartMethod("ValidateReplaceTransformOptionalAttributes")

        Dim invalidOptionalAttributeFound As Boolean = False

        For Each attribute As XmlAttribute In transform.Attributes

            ' Only a miscased "Method" is rejected. Other unknown attribute names pass.
            Select Case attribute.Name.ToLower
                Case "method"
                    If attribute.Name <> validReplaceTransformOptionalAttributes Then
                        invalidOptionalAttributeFound = True
                    End If
            End Select

        Next

        'If there's an invalid attribute name, don't check the rest of the attribute list (if any)
        If invalidOptionalAttributeFound Then

            log.WriteLog("Transform has invalid optional attributes.  Optional attributes are: Method." & vbCrLf & _
                         "Transform Data = " & transform.OuterXml, IPLogging.LogLevelEnum.Error)

            Throw New Exception("Transform has invalid optional attributes.  Optional attributes are: Method." & vbCrLf & _
                                "Transform Data = " & transform.OuterXml)

        End If

        log.EndMethod()
    End Sub

    Private Sub ValidateReplaceTransformRequiredAttributes(ByVal transform As XmlNode)
        log.StartMethod("ValidateReplaceTransformRequiredAttributes")

        Dim hasOutput As Boolean
        Dim hasSearchString As Boolean = False
        hasOutput = False

        For Each attribute As XmlAttribute In transform.Attributes

            Select Case attribute.Name
                Case "Output"
                    hasOutput = True
                Case "SearchString"
                    hasSearchString = True
            End Select
        Next

        If Not (hasOutput And hasSearchString) Then

            log.WriteLog("Transform is missing required attributes.  Required attributes are: SearchString, Output." & vbCrLf & _
                         "Transform Data = " & transform.OuterXml, IPLogging.LogLevelEnum.Error)

            Throw New Exception("Transform is missing required attributes.  Required attributes are: SearchString, Output." & vbCrLf & _
                                "Transform Data = " & transform.OuterXml)

        End If

        log.EndMethod()
    End Sub

    Private Sub ValidateTransform(ByVal transform As XmlNode)
        log.StartMethod("ValidateTransform")

        log.WriteLog("Transform = " & transform.OuterXml)

        Select Case transform.Name
            ' This list must name the same transforms as the Select Case in ApplyTransform. A
            ' name accepted here but missing there would pass validation and then be ignored
            ' when applied.
            Case "DateAdd", "Format", "LowerCase", "LTrim", "PadLeft", "PadRight", "Replace", "RTrim", "Trim", "UpperCase"
                ValidateTransformAttributes(transform)
            Case Else
                log.WriteLog("Invalid transform provided.  Valid transforms are: DateAdd, Format, LowerCase, LTrim, PadLeft, PadRight, Replace, RTrim, Trim, UpperCase." & vbCrLf & _
                             "Transform Data = " & transform.OuterXml, IPLogging.LogLevelEnum.Error)

                Throw New Exception("Invalid transform provided.  Valid transforms are: DateAdd, Format, LowerCase, LTrim, PadLeft, PadRight, Replace, RTrim, Trim, UpperCase." & vbCrLf & _
                                    "Transform Data = " & transform.OuterXml)
        End Select

        log.EndMethod()
    End Sub

    Private Sub ValidateTransformAttributes(ByVal transform As XmlNode)
        log.StartMethod("ValidateTransformAttributes")

        log.WriteLog("Transform Type = " & transform.Name)

        ' LowerCase, LTrim, RTrim, Trim and UpperCase take no attributes, so any attributes on
        ' them go unchecked and are ignored when applied.
        Select Case transform.Name
            Case "DateAdd"
                ValidateDateAddTransformAttributes(transform)
            Case "Format"
                ValidateFormatTransformAttributes(transform)
            Case "PadLeft"
                ValidatePadLeftTransformAttributes(transform)
            Case "PadRight"
                ValidatePadRightTransformAttributes(transform)
            Case "Replace"
                ValidateReplaceTransformAttributes(transform)
        End Select

        log.EndMethod()
    End Sub

    Private Sub ValidateTransformLists()

        log.StartMethod("ValidateTransformLists")

        'Iterate through the defined fields for their transform lists
        For Each field As XmlNode In _fields

            log.WriteLog("Field = " & field.OuterXml)

            ' Each field's transform lists come from its own parsed copy, so Transform
            ' elements belonging to one field are never validated under another.
            Dim transformLists As XmlNodeList = GetTransformLists(field)

            If Not IsNothing(transformLists) Then

                'Iterate through the transform lists
                For Each transformList As XmlNode In transformLists

                    'If there are transforms in the list...
                    If transformList.HasChildNodes Then

                        log.WriteLog("Transform List = " & transformList.OuterXml)
                        log.WriteLog("Transform Entries = " & transformList.ChildNodes.Count)

                        'Iterate through the transforms in the list
                        For Each transform As XmlNode In transformList.ChildNodes

                            log.WriteLog("Transform = " & transform.OuterXml)

                            ValidateTransform(transform)

                        Next 'transform
                    End If

                Next 'transformList

            End If

        Next 'field

        log.EndMethod()

    End Sub

#End Region

End Class
