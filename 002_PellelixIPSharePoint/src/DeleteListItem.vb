Imports Pellelix.QuickIntegrationKit
Imports System.Xml
Imports Pellelix.IP.Common
Imports Microsoft

''' <summary>
''' Deletes the list item with the given ID and publishes Items Deleted as 1 or 0.
''' </summary>
<PellelixObject("Delete List Item", ShowFilters:=False, Description:="Delete existing list item for a defined SharePoint list")> _
Public Class DeleteListItem
    Implements IPellelixObject

    'define log object
    Private log As New IPLogging("DeleteListItem", "IP_SharePoint")

    ''' <summary>
    ''' Settings supplied through the Config property. Design and Execute each read its site URL,
    ''' list, username, password and domain to build an ObjectCommon, so it must be set before
    ''' either of them is called.
    ''' </summary>
    Private _Config As SharePointConfiguration

    ''' <summary>
    ''' Result of the delete call in DoExecute, which only PublishOutput reads. It stays Nothing
    ''' until DoExecute assigns it, and a Nothing result publishes Items Deleted as 0.
    ''' </summary>
    Private _items As XmlNodeList = Nothing

    Private _designer As IPellelixDesigner = Nothing
    Private _request As IPellelixRequest = Nothing
    Private _response As IPellelixResponse = Nothing
    ''' <summary>
    ''' Rebuilt on each call to Design and to Execute. Only the Execute copy holds the request and
    ''' response, and DoExecute uses whichever copy was built last.
    ''' </summary>
    Private _objCommon As ObjectCommon
    ''' <summary>
    ''' Input names in the order the request listed them. _properties holds the matching values
    ''' keyed by name, and GetPropertyData fills both together.
    ''' </summary>
    Private _propertyNames As New ArrayList
    Private _properties As New Dictionary(Of String, String)

    <PellelixConfiguration()> _
    Public Property Config() As SharePointConfiguration
        Get
            Return _Config
        End Get
        Set(ByVal value As SharePointConfiguration)
            _Config = value
        End Set
    End Property


    Private Sub AddOutputs()
        log.StartMethod("AddOutputs")

        ' Nothing in this class publishes ID directly. PublishPropertiesAsOutput publishes each
        ' input under its own name, so the ID input declared in AddProperties fills this output.
        ' PublishOutput fills Items Deleted.
        _designer.AddOutput("ID").AsNumber.WithDescription("ID of item deleted.")
        _designer.AddOutput("SharePoint Site URL").AsString.WithDescription("SharePoint site url referenced.")
        _designer.AddOutput("Username").AsString.WithDescription("Username used to login to SharePoint.")
        _designer.AddOutput("Domain").AsString.WithDescription("Domain of username used to login to SharePoint.")
        _designer.AddOutput("List Name").AsString.WithDescription("Name of SharePoint List.")
        _designer.AddOutput("Items Deleted").AsNumber.WithDescription("Number of items Deleted.")

        log.EndMethod()
    End Sub

    Private Sub AddProperties()
        log.StartMethod("AddProperties")

        ' This is the only input. ValidateIDProperty looks it up by this exact name, so renaming
        ' it here means changing it there too.
        _designer.AddInput("ID")

        log.EndMethod()
    End Sub

    Public Sub Design(ByVal designer As IPellelixDesigner) Implements IPellelixObject.Design
        log.StartMethod("Design")
        _designer = designer

        ' This copy is built without a request or response, so it serves only the designer.
        ' Execute replaces it before anything is deleted.
        _objCommon = New ObjectCommon(_Config.SiteUrl, _
                                      _Config.List, _
                                      _Config.Username, _
                                      _Config.Password, _
                                      _Config.Domain)

        AddProperties()
        AddOutputs()

        log.EndMethod()
    End Sub

    Public Sub DoExecute()
        log.StartMethod("DoExecute")
        ' This needs the ObjectCommon built in Execute with the request and response, because the
        ' Design instance is constructed without them. The batch uses the "Delete" command.
        _items = _objCommon.SharePointDomain.DeleteListRecord(_Config.List, _
                                                              _objCommon.GetCAMLBatchFromProperties("Delete"))
        log.EndMethod()
    End Sub

    Public Sub Execute(ByVal request As IPellelixRequest, ByVal response As IPellelixResponse) Implements IPellelixObject.Execute
        log.QIKResponse = response
        log.StartMethod("Execute")
        _request = request
        _response = response
        _objCommon = New ObjectCommon(_Config.SiteUrl, _
                                      _Config.List, _
                                      _Config.Username, _
                                      _Config.Password, _
                                      _Config.Domain, _
                                      _request, _
                                      _response)

        ' Validation runs before anything is published or deleted, so invalid input throws with no
        ' side effects here.
        GetPropertyData()
        ValidateProperties()
        PublishPropertiesAsOutput()

        ' DoExecute is reached only when validation passed. It sets _items, which PublishOutput
        ' then reads, so these two calls must stay in this order.
        DoExecute()

        PublishOutput()
        log.EndMethod()
    End Sub

    Private Sub GetPropertyData()
        log.StartMethod("GetPropertyData")
        Dim propertyName As String
        Dim propertyValue As String

        ' _propertyNames keeps the input order for publishing. Add throws if the same name appears
        ' twice.
        For Each propertyName In _request.Inputs.Names
            log.WriteLog("Capturing property data for property: " & propertyName)
            ' Every input is read as text whatever its declared type, so validation works on
            ' strings. For example, an ID of 42 is stored as "42".
            propertyValue = _request.Inputs.Item(propertyName).AsString
            _properties.Add(propertyName, propertyValue)
            _propertyNames.Add(propertyName)
            log.WriteLog("Property data = " & propertyValue)
        Next

        log.EndMethod()
    End Sub

    Private Sub PublishOutput()
        log.StartMethod("PublishOutput")
        ' Only the exact text "0x00000000" in the first child of the first returned node counts as
        ' one deletion. Any other text, or no result at all, publishes 0.
        If Not IsNothing(_items) Then
            ' Only the first returned node is examined, and each branch publishes either 1 or 0.
            ' Items Deleted therefore never exceeds 1, however many nodes come back.
            If _items(0).FirstChild.InnerText = "0x00000000" Then
                log.WriteLog("Publishing Items Deleted (value = 1)")
                _response.Publish("Items Deleted", 1)
            Else
                log.WriteLog("Publishing Items Deleted (value = 0)")
                _response.Publish("Items Deleted", 0)
            End If
        Else
            log.WriteLog("Publishing Items Deleted (value = 0)")
            _response.Publish("Items Deleted", 0)
        End If

        log.EndMethod()
    End Sub

    Private Sub PublishPropertiesAsOutput()
        log.StartMethod("PublishPropertiesAsOutput")

        ' Each input is published back as an output with the same name and value, in input order.
        ' Because this runs after validation, only input that passed is echoed. For example, input
        ' ID "42" becomes output ID "42".
        For i As Integer = 0 To _propertyNames.Count - 1
            log.WriteLog(_propertyNames(i) & " = " & _properties(_propertyNames.Item(i)))
            _response.Publish(_propertyNames(i), _properties(_propertyNames.Item(i)))
        Next

        log.EndMethod()
    End Sub

    Private Sub ValidateIDProperty()
        log.StartMethod("ValidateIDProperty")

        ' Blank is checked first to give a clearer message, since IsNumeric("") would also fail.
        If _properties("ID") = String.Empty Then
            log.WriteLog("Invalid input for property ""ID"".  Input cannot be blank.", IPLogging.LogLevelEnum.Error)
            Throw New System.Exception("Invalid input for property ""ID"".  Input cannot be blank.")
        End If

        ' IsNumeric accepts any text that converts to a number, so "42" and "3.5" both pass. An ID
        ' such as "abc" throws here, and its value appears in the message.
        If Not IsNumeric(_properties("ID")) Then
            log.WriteLog("Invalid input for property ""ID"".  Input must be numeric (value = " & _properties("ID") & ")", IPLogging.LogLevelEnum.Error)
            Throw New System.Exception("Invalid input for property ""ID"".  Input must be numeric (value = " & _properties("ID") & ")")
        End If

        log.EndMethod()
    End Sub

    ''' <summary>
    ''' This runs only the ID check, which throws on failure. The first invalid input therefore ends
    ''' Execute before anything is published.
    ''' </summary>
    Private Sub ValidateProperties()
        log.StartMethod("ValidateProperties")

        ' ID must be among the inputs that GetPropertyData gathered, since the check reads it from
        ' _properties by name.
        ValidateIDProperty()

        log.EndMethod()
    End Sub
End Class
