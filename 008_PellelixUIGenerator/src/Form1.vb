' Lets a user connect to a SQL Server database with Windows authentication, load a tree of folders
' and policies, select a policy to read its custom start parameters, and then export either an XML
' template or an ASP.NET launch page for it. Controls are revealed in stages: querying shows the
' tree, and fetching details shows the parameter fields and the export buttons. The connection
' opened by the query button is kept in a field and reused by FillNode and GetDetailsPolicy_Click,
' so a query must run before either of them. Parameter names in the DetailsParameters list box and
' their types in ListParamsType are kept at matching positions, because both exporters read them
' by index.
Option Explicit Off

Imports System
Imports System.Data.SqlClient
Imports System.Xml
Imports System.IO

Public Class Form1
    ''' <summary>
    ''' Parameter types, kept in the same order as the names in DetailsParameters, so index i in one
    ''' always describes index i in the other.
    ''' </summary>
    Dim ListParamsType = New ArrayList()
    ''' <summary>
    ''' Set by QueryPolicies_Click and shared by every later query; the controls that use it stay
    ''' hidden until a query has run.
    ''' </summary>
    Dim myConnection As SqlConnection
    Dim SQLconnstr
    ''' <summary>
    ''' Hides the tree, the details fields and the export buttons, so the user has to query first
    ''' and fetch details second.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        PolicyTree.Visible = False
        DetailsName.Visible = False
        DetailsGUID.Visible = False
        DetailsNameLabel.Visible = False
        DetailsGUIDLabel.Visible = False
        DetailsParameters.Visible = False
        DetailsParametersLabel.Visible = False
        DetailsDescription.Visible = False
        DetailsDescriptionLabel.Visible = False
        GetDetailsPolicy.Visible = False
        CreateXML.Visible = False
        CreateHTML.Visible = False
        Part2Label.Visible = False
        Part3Label.Visible = False
    End Sub

    Private Sub QueryPolicies_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles QueryPolicies.Click
        'Clearing up the TreeView
        PolicyTree.Nodes.Clear()
        'Connecting to the database
        SQLconnstr = "server=" & DBSrv.Text & ";Integrated Security=SSPI;database=" & PellelixDBName.Text
        myConnection = New SqlConnection(SQLconnstr)
        myConnection.Open()
        'Filling the TreeView
        Dim nodP As TreeNode
        nodP = PolicyTree.Nodes.Add("Policies")
        ' The root's Tag becomes the @ParentID of FillNode's first two queries, which selects the
        ' top-level folders and policies.
        nodP.Tag = "00000000-0000-0000-0000-000000000000"
        FillNode(nodP)
        nodP.Expand()
    End Sub

    ''' <summary>
    ''' Adds a node's child folders and then its policies, and recurses depth first into folders
    ''' only. Each reader is closed before the next command runs and before recursion starts, since
    ''' a plain SqlConnection allows only one open reader at a time.
    ''' </summary>
    Private Sub FillNode(ByVal Node As TreeNode)
        PolicyTree.Visible = True 'Displaying treeview in form if it wasn't
        GetDetailsPolicy.Visible = True
        Part2Label.Visible = True
        Dim myReader As SqlDataReader
        Dim nod As TreeNode

        ' Rows whose deleted column is 'False' are kept, sorted by name; each folder's UniqueID
        ' goes into its node's Tag for the child lookup.
        Dim CMDGET As New SqlCommand("SELECT Name, UniqueID from FOLDERS WHERE ParentID=@ParentID AND deleted = 'False' ORDER BY Name", myConnection)
        CMDGET.Parameters.AddWithValue("@ParentID", Node.Tag.ToString)
        myReader = CMDGET.ExecuteReader()
        ' Get current Folders
        While myReader.Read()
            nod = Node.Nodes.Add(myReader("Name"))
            nod.Tag = myReader("UniqueID")
        End While
        myReader.Close()

        ' Get current Policies
        CMDGET = New SqlCommand("select DISTINCT POLICIES.Name, POLICIES.UniqueID, OBJECTS.UniqueID As CSGUID, FOLDERS.Name As PFName from POLICIES, OBJECTS, FOLDERS where POLICIES.UniqueID = OBJECTS.ParentID AND OBJECTS.ObjectType='6c576f3d-e927-417a-b145-5d3eff9c995f' AND FOLDERS.UniqueID = POLICIES.ParentID AND POLICIES.Deleted IS NULL AND POLICIES.ParentID = @ParentID ORDER BY POLICIES.NAME", myConnection)
        CMDGET.Parameters.AddWithValue("@ParentID", Node.Tag.ToString)
        myReader = CMDGET.ExecuteReader()
        While myReader.Read()
            nod = Node.Nodes.Add(myReader("Name"))
            nod.Tag = myReader("UniqueID")
            ' Blue is the only marker separating policy nodes from folder nodes; the recursion
            ' loop below depends on it.
            nod.ForeColor = Color.Blue
        End While
        myReader.Close()

        ' Loop for recursive population of TreeNodes
        Dim TN As TreeNode
        ' For Root > A > B, FillNode(Root) adds A, then FillNode(A) adds B, and so on; blue policy
        ' nodes are never expanded.
        For Each TN In Node.Nodes
            If TN.ForeColor <> Color.Blue Then
                FillNode(TN)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reuses the details handler, so a double-click acts like the details button on whatever node
    ''' is selected.
    ''' </summary>
    Private Sub PolicyTree_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PolicyTree.MouseDoubleClick
        ' Double clicking on TreeView will automatically display details for the selected policy
        GetDetailsPolicy_Click(sender, e)
    End Sub

    Private Sub GetDetailsPolicy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GetDetailsPolicy.Click
        ' Will retrieve the details for the selected policy
        If PolicyTree.SelectedNode Is Nothing Then Exit Sub

        'Clearing up the fields
        DetailsName.Text = PolicyTree.SelectedNode.Text
        ' Folder nodes also carry a Tag, so selecting a folder runs the query with a folder id,
        ' finds no rows and shows the message below.
        DetailsGUID.Text = PolicyTree.SelectedNode.Tag.ToString
        DetailsParameters.Items.Clear()
        ' Both lists are cleared together so their positions stay aligned.
        ListParamsType.Clear()

        ' Getting custom start parameters
        Dim myReader As SqlDataReader
        Dim CMDGET As New SqlCommand("select CUSTOM_START_PARAMETERS.Value, CUSTOM_START_PARAMETERS.Type from CUSTOM_START_PARAMETERS, CUSTOM_START, OBJECTS, POLICIES where CUSTOM_START_PARAMETERS.ParentID = CUSTOM_START.UniqueID AND CUSTOM_START.UniqueID=OBJECTS.UniqueID AND OBJECTS.ParentID=POLICIES.UniqueID AND POLICIES.UniqueID = @PolicyID", myConnection)
        CMDGET.Parameters.AddWithValue("@PolicyID", PolicyTree.SelectedNode.Tag.ToString)
        myReader = CMDGET.ExecuteReader()
        ' When there are no rows the message appears, but the details panel and export buttons are
        ' still shown.
        If myReader.HasRows Then
            While myReader.Read()
                DetailsParameters.Items.Add(myReader("Value"))
                ' Added in lockstep with the name above, which keeps the index pairing.
                ListParamsType.Add(myReader("Type"))
            End While
        Else
            MsgBox("No parameters were found for this custom start-enabled policy")
        End If
        myReader.Close()

        'Activating Labels & Texbox & Button
        DetailsName.Visible = True
        DetailsGUID.Visible = True
        DetailsNameLabel.Visible = True
        DetailsGUIDLabel.Visible = True
        DetailsParameters.Visible = True
        DetailsParametersLabel.Visible = True
        DetailsDescription.Visible = True
        DetailsDescriptionLabel.Visible = True
        CreateXML.Visible = True
        CreateHTML.Visible = True
        Part3Label.Visible = True
    End Sub

    Private Sub CreateXML_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CreateXML.Click
        ' Creating XML template for consumption in the console application

        Dim objTextWriter As New XmlTextWriter("policy_template.xml", Nothing)
        objTextWriter.WriteStartDocument()
        ' Set before any element is written, so the whole document is indented by three spaces.
        objTextWriter.Formatting = Formatting.Indented
        objTextWriter.Indentation = 3

        objTextWriter.WriteStartElement("Root")
        objTextWriter.WriteElementString("Name", DetailsName.Text)
        objTextWriter.WriteElementString("ID", DetailsGUID.Text)
        objTextWriter.WriteElementString("Description", DetailsDescription.Text)
        objTextWriter.WriteElementString("OperatorConsoleSrv", OCSrv.Text)
        objTextWriter.WriteElementString("OperatorConsolePort", OCPort.Text)

        ' The Params element is left out entirely when the policy has no parameters.
        If DetailsParameters.Items.Count <> 0 Then
            objTextWriter.WriteStartElement("Params")
            Dim ParamPos
            For ParamPos = 0 To DetailsParameters.Items.Count - 1
                objTextWriter.WriteStartElement("Param")
                objTextWriter.WriteElementString("Name", DetailsParameters.Items.Item(ParamPos).ToString)
                ' Reads the type at the same position as the name, relying on the alignment kept
                ' by GetDetailsPolicy_Click.
                objTextWriter.WriteElementString("Type", ListParamsType.Item(ParamPos).ToString)
                objTextWriter.WriteEndElement()
            Next
            objTextWriter.WriteEndElement()
        End If

        ' Closes Root; Close below flushes it to disk.
        objTextWriter.WriteEndElement()

        objTextWriter.Flush()
        objTextWriter.Close()

    End Sub

    Private Sub CreateHTML_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CreateHTML.Click
        ' Create HTML ASP page for policy launch

        Dim SW As StreamWriter
        ' Generates a page whose server handler builds a start-policy URL and calls it. Server,
        ' port, policy id and parameter names are fixed into the page now, so changing them later
        ' needs a new page.
        SW = File.CreateText("LaunchPolicy.aspx")

        'Writing the start of the page
        SW.WriteLine("<%@ Page Language=""VB"" %>")
        SW.WriteLine("<%@ Import Namespace=""System.Xml"" %>")
        SW.WriteLine("<%@ Import Namespace=""System.Text"" %>")
        SW.WriteLine("<%@ Import Namespace=""System.IO"" %>")
        SW.WriteLine("<script Language=""VB"" Option=""Explicit"" runat=""server"">")
        'Writing the script to launch the policy
        SW.WriteLine("    Sub btnLaunchPolicy_OnClick(ByVal Src As Object, ByVal E As EventArgs)")
        SW.WriteLine("        Dim URLToLaunch As String = ""http://" & OCSrv.Text & ":" & OCPort.Text & "/OpConsoleWebServiceBridge-1.0/command/startpolicy/""")
        SW.WriteLine("	      URLToLaunch = URLToLaunch  & """ & DetailsGUID.Text & """")
        ' The generated code escapes user name and password when the page runs, not when it is
        ' generated.
        SW.WriteLine("	      URLToLaunch = URLToLaunch  & ""?username="" & System.Uri.EscapeDataString(UserNameField.Text) & ""&password="" & System.Uri.EscapeDataString(PasswordField.Text)")
        If DetailsParameters.Items.Count <> 0 Then
            Dim ParamPos
            For ParamPos = 0 To DetailsParameters.Items.Count - 1
                ' The parameter name is escaped now and its value when the page runs, with 1-based
                ' control ids; names "Region","Year" give &Region= from Param1Field and &Year=
                ' from Param2Field, which must match the ids written for the form rows.
                SW.WriteLine("	      URLToLaunch = URLToLaunch  & ""&" & System.Uri.EscapeDataString(DetailsParameters.Items.Item(ParamPos).ToString) & "="" & System.Uri.EscapeDataString(Param" & ParamPos + 1 & "Field.Text)")
            Next
        End If
        SW.WriteLine("        Dim url As New System.Uri(URLToLaunch)")
        SW.WriteLine("        Dim req As System.Net.WebRequest")
        SW.WriteLine("        req = System.Net.WebRequest.Create(url)")
        SW.WriteLine("        Dim resp As System.Net.WebResponse")
        SW.WriteLine("        Try")
        SW.WriteLine("            resp = req.GetResponse()")
        SW.WriteLine("            'MsgBox(resp.GetResponseStream)")
        SW.WriteLine("            Dim reader As StreamReader = New StreamReader(resp.GetResponseStream())")
        SW.WriteLine("            Dim str As String = """"")
        ' Only the first response line is read; ReadLine returns Nothing on an empty stream, which
        ' VB treats as equal to "", so that case counts as failure and any other text is shown as
        ' the instance id.
        SW.WriteLine("            str = reader.ReadLine()")
        SW.WriteLine("            resp.Close()")
        SW.WriteLine("            req = Nothing")
        SW.WriteLine("            If str = """" Then")
        SW.WriteLine("                Response.Write(""Policy could not be started."")")
        SW.WriteLine("            Else")
        SW.WriteLine("                Response.Write(""Policy was started. Instance ID is "" & str & ""."")")
        SW.WriteLine("            End If")
        ' Any exception, including an HTTP error status, produces the same failure message.
        SW.WriteLine("        Catch ex As Exception")
        SW.WriteLine("            req = Nothing")
        SW.WriteLine("            Response.Write(""Policy could not be started."")")
        SW.WriteLine("        End Try")
        SW.WriteLine("    End Sub")
        SW.WriteLine("</script>")

        'Writing HTML Page
        SW.WriteLine("<html><head><title>Web interface to Launch policy named : " & DetailsName.Text & "</title></head>")
        SW.WriteLine("<body bgcolor=""#c6e2ff"" background=""Picture1.jpg"">")
        SW.WriteLine("<form runat=""server"" style=""padding: inherit; margin: auto""><br /><table border=""0"" style=""width: 621px"">")
        SW.WriteLine("<tr>")
        SW.WriteLine("	<td colspan=""2"" bgcolor=""#999999""><strong style=""line-height: normal; font-size=24""><font color = ""#FB9700""><i>Form to launch policy : " & DetailsName.Text & "</i></font></strong></td>")
        SW.WriteLine("</tr>")
        SW.WriteLine("<tr>")
        SW.WriteLine("	<td colspan=""2"" bgcolor=""#AAAAAA""><strong style=""line-height: normal; font-size=16"">" & DetailsDescription.Text & "</strong></td>")
        SW.WriteLine("</tr>")
        SW.WriteLine("<tr>")
        SW.WriteLine("	<td>User Name&nbsp;&nbsp;</td>")
        ' Pre-fills the user name with the Windows identity running this generator at generation
        ' time, not the visitor's identity.
        SW.WriteLine("	<td align=""left""><asp:TextBox id=""UserNameField"" maxlength=""30"" runat=""server"" Width=""157px"">" & System.Security.Principal.WindowsIdentity.GetCurrent.Name & "</asp:TextBox></td>")
        SW.WriteLine("</tr>")
        SW.WriteLine("<tr>")
        SW.WriteLine("	<td>Password&nbsp;&nbsp;</td>")
        SW.WriteLine("	<td align=""left""><asp:TextBox id=""PasswordField"" TextMode=""password"" maxlength=""30"" runat=""server"" Width=""157px""></asp:TextBox></td>")
        SW.WriteLine("</tr>")

        If DetailsParameters.Items.Count <> 0 Then
            Dim ParamPos
            For ParamPos = 0 To DetailsParameters.Items.Count - 1
                SW.WriteLine("<tr>")
                SW.WriteLine("	<td><strong>" & DetailsParameters.Items.Item(ParamPos).ToString & "&nbsp;&nbsp; </strong></td>")
                ' The ids Param1Field, Param2Field… are the ones the URL-building lines read.
                SW.WriteLine("	<td align=""left""><strong><asp:TextBox id=""Param" & ParamPos + 1 & "Field"" maxlength=""50"" runat=""server"" Width=""157px""></asp:TextBox></strong></td>")
                SW.WriteLine("</tr>")
            Next
        End If

        SW.WriteLine("<tr>")
        ' OnClick names the handler written in the script block above, so both names must stay in
        ' sync.
        SW.WriteLine("	<td colspan=""2""><asp:Button id=""btnLaunchPolicyL"" runat=""server"" OnClick=""btnLaunchPolicy_OnClick"" Text=""Launch Policy"" Width=""164px"" style=""font-weight: 700""/></td>")
        SW.WriteLine("</tr>")
        SW.WriteLine("</table></form>")
        SW.WriteLine("</body></html>")
        SW.WriteLine("")
        SW.WriteLine("")
        SW.WriteLine("")
        SW.WriteLine("")

        SW.WriteLine("")
        SW.WriteLine("")
        SW.WriteLine("")
        SW.WriteLine("")
        SW.WriteLine("")
        SW.WriteLine("")
        ' Close flushes the buffered writer; without it the page could be cut short. The blank
        ' lines above only pad the end of the file.
        SW.Close()

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Shown modelessly, so each click opens another about box.
        Dim AboutForm = New AboutBox1()
        AboutForm.Show()
    End Sub

End Class
