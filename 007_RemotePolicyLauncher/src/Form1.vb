''' <summary>
''' Loads a policy's name, ID, description, console host, port and parameter names from
''' policy_template.xml, then starts that policy through a GET request to a web service bridge. The
''' constructor fills the labels and shows a Param text and value pair for each parameter name,
''' numbered from 1. It hides the unused pairs up to 10 and keeps the count in NbParam.
''' TriggerPolicy_Click uses that count and the stored host, port and ID to build the query string
''' from the matching Param controls. It then shows the first line of the reply as the instance ID.
''' </summary>
Public Class Form1
    Private OperatorConsoleSrv
    Private OperatorConsolePort
    Private PolicyID
    Private URLToLaunch
    Private NbParam As Integer
    ''' <summary>
    ''' i and TmpControl are fields that both the constructor and the click handler reuse as loop
    ''' variables.
    ''' </summary>
    Private i As Integer
    Private TmpControl As Windows.Forms.Control

    Sub New()
        Dim xmlReader As Xml.XmlTextReader
        Dim TmpType, TmpName
        Dim TmpDesc = ""
        ' This call is required by the designer.
        InitializeComponent()
        UserValue.Text = Security.Principal.WindowsIdentity.GetCurrent.Name
        If System.IO.File.Exists("policy_template.xml") Then
            xmlReader = New Xml.XmlTextReader("policy_template.xml")
            ' The reader only moves forward, so the file must hold Name, ID, Description,
            ' OperatorConsoleSrv and OperatorConsolePort in that order, followed by one Name and
            ' Type pair per parameter.
            xmlReader.ReadToFollowing("Name")
            PNameValue.Text = xmlReader.ReadString
            xmlReader.ReadToFollowing("ID")
            PolicyID = xmlReader.ReadString
            xmlReader.ReadToFollowing("Description")
            TmpDesc = xmlReader.ReadString
            If TmpDesc = "" Then
                DescriptionLabel.Text = "No description was provided for this policy."
            Else
                DescriptionLabel.Text = "Description of this policy : " & TmpDesc
            End If
            xmlReader.ReadToFollowing("OperatorConsoleSrv")
            OperatorConsoleSrv = xmlReader.ReadString
            xmlReader.ReadToFollowing("OperatorConsolePort")
            OperatorConsolePort = xmlReader.ReadString
            NbParam = 0
            ' The loop ends when ReadString gives an empty string, either because no further Name
            ' element exists or because a Name is empty; for example, three parameter names leave
            ' NbParam at 3.
            xmlReader.ReadToFollowing("Name")
            TmpName = xmlReader.ReadString
            While TmpName <> ""
                NbParam = NbParam + 1
                ' The Type value is read only so that the reader moves past it.
                xmlReader.ReadToFollowing("Type")
                TmpType = xmlReader.ReadString
                For Each TmpControl In Me.Controls
                    If TmpControl.Name = "Param" & NbParam & "Text" Then
                        TmpControl.Text = TmpName
                        Exit For
                    End If
                Next
                xmlReader.ReadToFollowing("Name")
                TmpName = xmlReader.ReadString
            End While
            xmlReader.Close()
            ' With NbParam = 3, the Param4 through Param10 text and value controls are hidden;
            ' with 10 or more names this loop does not run.
            For i = NbParam + 1 To 10
                For Each TmpControl In Me.Controls
                    If TmpControl.Name = "Param" & i & "Text" Then
                        TmpControl.Visible = False
                        Exit For
                    End If
                Next
                For Each TmpControl In Me.Controls
                    If TmpControl.Name = "Param" & i & "Value" Then
                        TmpControl.Visible = False
                        Exit For
                    End If
                Next
            Next
        Else
            MsgBox("There is no policy template file in the folder, please use" & _
                " the Pellelix UI Generator to create such a file and restart this" & _
                " application")
            ' The form is closed from its Load event, once the constructor has finished.
            AddHandler Me.Load, Sub() Me.Close()
        End If
    End Sub

    Private Sub TriggerPolicy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TriggerPolicy.Click
        'this sub is the main event of the tool, its job is the following :
        ' get the parameters from the form
        ' call the web service 
        ' display the corresponding message in the form
        Dim targetUri As System.Uri
        Dim request As System.Net.WebRequest
        Dim response As System.Net.WebResponse
        Dim resStream As System.IO.StreamReader

        Dim resText As String
        Dim ex As Exception

        ' The credentials and parameters are URL-escaped so that characters such as & or = in them
        ' cannot split the query string.
        URLToLaunch = "http://" & OperatorConsoleSrv + ":" & OperatorConsolePort & "/OpConsoleWebServiceBridge-1.0/command/startpolicy/" & PolicyID & "?username=" & Uri.EscapeDataString(UserValue.Text) & "&password=" & Uri.EscapeDataString(PwdValue.Text)
        ' Each parameter adds &name=value, taking the name from ParamNText and the value from
        ' ParamNValue; for example, Host with value a b adds &Host=a%20b.
        For i = 1 To NbParam
            For Each TmpControl In Me.Controls
                If TmpControl.Name = "Param" & i & "Text" Then
                    URLToLaunch = URLToLaunch & "&" & Uri.EscapeDataString(TmpControl.Text)
                    Exit For
                End If
            Next
            For Each TmpControl In Me.Controls
                If TmpControl.Name = "Param" & i & "Value" Then
                    URLToLaunch = URLToLaunch & "=" & Uri.EscapeDataString(TmpControl.Text)
                    Exit For
                End If
            Next
        Next


        LinkLabel.Text = "Working..."
        Try
            targetUri = New Uri(URLToLaunch)
            request = System.Net.WebRequest.Create(targetUri)
            response = request.GetResponse()
            resStream = New System.IO.StreamReader(response.GetResponseStream())
            resText = ""
            ' Only the first line of the reply is used; ReadLine returns Nothing on an empty body,
            ' and Nothing equals "" in VB, so that case is reported as a failure.
            resText = resStream.ReadLine()
            response.Close()
            request = Nothing
            If resText = "" Then
                LinkLabel.Text = "Policy could not be started."
            Else
                LinkLabel.Text = "Policy was started. Instance ID is " & resText & "."
            End If
        Catch ex
            request = Nothing
            LinkLabel.Text = "Policy could not be started."
        End Try
    End Sub
End Class
