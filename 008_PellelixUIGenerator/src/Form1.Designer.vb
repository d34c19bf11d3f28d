<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.QueryPolicies = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.OCSrvLabel = New System.Windows.Forms.Label
        Me.DBSrv = New System.Windows.Forms.TextBox
        Me.OCSrv = New System.Windows.Forms.TextBox
        Me.PellelixDBName = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.GetDetailsPolicy = New System.Windows.Forms.Button
        Me.DetailsNameLabel = New System.Windows.Forms.Label
        Me.DetailsName = New System.Windows.Forms.TextBox
        Me.DetailsGUID = New System.Windows.Forms.TextBox
        Me.DetailsGUIDLabel = New System.Windows.Forms.Label
        Me.DetailsParameters = New System.Windows.Forms.ListBox
        Me.DetailsParametersLabel = New System.Windows.Forms.Label
        Me.CreateXML = New System.Windows.Forms.Button
        Me.CreateHTML = New System.Windows.Forms.Button
        Me.OCPort = New System.Windows.Forms.TextBox
        Me.OCPortLabel = New System.Windows.Forms.Label
        Me.Button1 = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.Part2Label = New System.Windows.Forms.Label
        Me.Part3Label = New System.Windows.Forms.Label
        Me.DetailsDescription = New System.Windows.Forms.TextBox
        Me.DetailsDescriptionLabel = New System.Windows.Forms.Label
        Me.PolicyTree = New System.Windows.Forms.TreeView
        Me.SuspendLayout()
        '
        'QueryPolicies
        '
        Me.QueryPolicies.Location = New System.Drawing.Point(352, 38)
        Me.QueryPolicies.Name = "QueryPolicies"
        Me.QueryPolicies.Size = New System.Drawing.Size(146, 88)
        Me.QueryPolicies.TabIndex = 0
        Me.QueryPolicies.Text = "1 - Query policies with Custom Start activities"
        Me.QueryPolicies.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(22, 47)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(88, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Pellelix DB Server"
        '
        'OCSrvLabel
        '
        Me.OCSrvLabel.AutoSize = True
        Me.OCSrvLabel.Location = New System.Drawing.Point(21, 90)
        Me.OCSrvLabel.Name = "OCSrvLabel"
        Me.OCSrvLabel.Size = New System.Drawing.Size(155, 13)
        Me.OCSrvLabel.TabIndex = 3
        Me.OCSrvLabel.Text = "Pellelix Operator Console Server"
        '
        'DBSrv
        '
        Me.DBSrv.Location = New System.Drawing.Point(181, 43)
        Me.DBSrv.Name = "DBSrv"
        Me.DBSrv.Size = New System.Drawing.Size(146, 20)
        Me.DBSrv.TabIndex = 5
        Me.DBSrv.Text = "SC-PELLELIX"
        '
        'OCSrv
        '
        Me.OCSrv.Location = New System.Drawing.Point(181, 86)
        Me.OCSrv.Name = "OCSrv"
        Me.OCSrv.Size = New System.Drawing.Size(146, 20)
        Me.OCSrv.TabIndex = 6
        Me.OCSrv.Text = "SC-PELLELIX"
        '
        'PellelixDBName
        '
        Me.PellelixDBName.Location = New System.Drawing.Point(181, 65)
        Me.PellelixDBName.Name = "PellelixDBName"
        Me.PellelixDBName.Size = New System.Drawing.Size(146, 20)
        Me.PellelixDBName.TabIndex = 8
        Me.PellelixDBName.Text = "Pellelix"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(22, 68)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(84, 13)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Database Name"
        '
        'GetDetailsPolicy
        '
        Me.GetDetailsPolicy.Location = New System.Drawing.Point(25, 412)
        Me.GetDetailsPolicy.Name = "GetDetailsPolicy"
        Me.GetDetailsPolicy.Size = New System.Drawing.Size(216, 23)
        Me.GetDetailsPolicy.TabIndex = 10
        Me.GetDetailsPolicy.Text = "2 - Get details for select policy"
        Me.GetDetailsPolicy.UseVisualStyleBackColor = True
        '
        'DetailsNameLabel
        '
        Me.DetailsNameLabel.AutoSize = True
        Me.DetailsNameLabel.Enabled = False
        Me.DetailsNameLabel.Location = New System.Drawing.Point(254, 167)
        Me.DetailsNameLabel.Name = "DetailsNameLabel"
        Me.DetailsNameLabel.Size = New System.Drawing.Size(66, 13)
        Me.DetailsNameLabel.TabIndex = 14
        Me.DetailsNameLabel.Text = "Policy Name"
        '
        'DetailsName
        '
        Me.DetailsName.Enabled = False
        Me.DetailsName.Location = New System.Drawing.Point(352, 164)
        Me.DetailsName.Name = "DetailsName"
        Me.DetailsName.Size = New System.Drawing.Size(146, 20)
        Me.DetailsName.TabIndex = 13
        '
        'DetailsGUID
        '
        Me.DetailsGUID.Enabled = False
        Me.DetailsGUID.Location = New System.Drawing.Point(352, 186)
        Me.DetailsGUID.Name = "DetailsGUID"
        Me.DetailsGUID.Size = New System.Drawing.Size(146, 20)
        Me.DetailsGUID.TabIndex = 12
        '
        'DetailsGUIDLabel
        '
        Me.DetailsGUIDLabel.AutoSize = True
        Me.DetailsGUIDLabel.Enabled = False
        Me.DetailsGUIDLabel.Location = New System.Drawing.Point(254, 189)
        Me.DetailsGUIDLabel.Name = "DetailsGUIDLabel"
        Me.DetailsGUIDLabel.Size = New System.Drawing.Size(65, 13)
        Me.DetailsGUIDLabel.TabIndex = 11
        Me.DetailsGUIDLabel.Text = "Policy GUID"
        '
        'DetailsParameters
        '
        Me.DetailsParameters.Enabled = False
        Me.DetailsParameters.FormattingEnabled = True
        Me.DetailsParameters.Location = New System.Drawing.Point(352, 208)
        Me.DetailsParameters.Name = "DetailsParameters"
        Me.DetailsParameters.Size = New System.Drawing.Size(146, 82)
        Me.DetailsParameters.TabIndex = 15
        '
        'DetailsParametersLabel
        '
        Me.DetailsParametersLabel.AutoSize = True
        Me.DetailsParametersLabel.Enabled = False
        Me.DetailsParametersLabel.Location = New System.Drawing.Point(256, 208)
        Me.DetailsParametersLabel.Name = "DetailsParametersLabel"
        Me.DetailsParametersLabel.Size = New System.Drawing.Size(91, 13)
        Me.DetailsParametersLabel.TabIndex = 16
        Me.DetailsParametersLabel.Text = "Policy Parameters"
        '
        'CreateXML
        '
        Me.CreateXML.Location = New System.Drawing.Point(352, 375)
        Me.CreateXML.Name = "CreateXML"
        Me.CreateXML.Size = New System.Drawing.Size(72, 60)
        Me.CreateXML.TabIndex = 17
        Me.CreateXML.Text = "3a - Create XML for Console App"
        Me.CreateXML.UseVisualStyleBackColor = True
        '
        'CreateHTML
        '
        Me.CreateHTML.Location = New System.Drawing.Point(431, 375)
        Me.CreateHTML.Name = "CreateHTML"
        Me.CreateHTML.Size = New System.Drawing.Size(67, 60)
        Me.CreateHTML.TabIndex = 18
        Me.CreateHTML.Text = "3b - Create HTML"
        Me.CreateHTML.UseVisualStyleBackColor = True
        '
        'OCPort
        '
        Me.OCPort.Location = New System.Drawing.Point(182, 107)
        Me.OCPort.Name = "OCPort"
        Me.OCPort.Size = New System.Drawing.Size(146, 20)
        Me.OCPort.TabIndex = 20
        Me.OCPort.Text = "5314"
        '
        'OCPortLabel
        '
        Me.OCPortLabel.AutoSize = True
        Me.OCPortLabel.Location = New System.Drawing.Point(22, 111)
        Me.OCPortLabel.Name = "OCPortLabel"
        Me.OCPortLabel.Size = New System.Drawing.Size(142, 13)
        Me.OCPortLabel.TabIndex = 19
        Me.OCPortLabel.Text = "Pellelix Operator Port Number"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(423, 7)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 23
        Me.Button1.Text = "About..."
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(25, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(371, 13)
        Me.Label1.TabIndex = 24
        Me.Label1.Text = "Please fill in the fields below to query for existing custom start enabled polic" & _
            "ies"
        '
        'Part2Label
        '
        Me.Part2Label.AutoSize = True
        Me.Part2Label.Location = New System.Drawing.Point(22, 148)
        Me.Part2Label.Name = "Part2Label"
        Me.Part2Label.Size = New System.Drawing.Size(174, 13)
        Me.Part2Label.TabIndex = 25
        Me.Part2Label.Text = "List of custom start enabled policies"
        '
        'Part3Label
        '
        Me.Part3Label.AutoSize = True
        Me.Part3Label.Location = New System.Drawing.Point(256, 148)
        Me.Part3Label.Name = "Part3Label"
        Me.Part3Label.Size = New System.Drawing.Size(127, 13)
        Me.Part3Label.TabIndex = 26
        Me.Part3Label.Text = "Details for selected policy"
        '
        'DetailsDescription
        '
        Me.DetailsDescription.Location = New System.Drawing.Point(352, 293)
        Me.DetailsDescription.Multiline = True
        Me.DetailsDescription.Name = "DetailsDescription"
        Me.DetailsDescription.Size = New System.Drawing.Size(146, 67)
        Me.DetailsDescription.TabIndex = 27
        '
        'DetailsDescriptionLabel
        '
        Me.DetailsDescriptionLabel.Location = New System.Drawing.Point(256, 299)
        Me.DetailsDescriptionLabel.Name = "DetailsDescriptionLabel"
        Me.DetailsDescriptionLabel.Size = New System.Drawing.Size(72, 42)
        Me.DetailsDescriptionLabel.TabIndex = 28
        Me.DetailsDescriptionLabel.Text = "Optional description for operators"
        '
        'PolicyTree
        '
        Me.PolicyTree.Location = New System.Drawing.Point(24, 164)
        Me.PolicyTree.Name = "PolicyTree"
        Me.PolicyTree.Size = New System.Drawing.Size(217, 242)
        Me.PolicyTree.TabIndex = 29
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(521, 447)
        Me.Controls.Add(Me.PolicyTree)
        Me.Controls.Add(Me.DetailsDescriptionLabel)
        Me.Controls.Add(Me.DetailsDescription)
        Me.Controls.Add(Me.Part3Label)
        Me.Controls.Add(Me.Part2Label)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.OCPort)
        Me.Controls.Add(Me.OCPortLabel)
        Me.Controls.Add(Me.CreateHTML)
        Me.Controls.Add(Me.CreateXML)
        Me.Controls.Add(Me.DetailsParametersLabel)
        Me.Controls.Add(Me.DetailsParameters)
        Me.Controls.Add(Me.DetailsNameLabel)
        Me.Controls.Add(Me.DetailsName)
        Me.Controls.Add(Me.DetailsGUID)
        Me.Controls.Add(Me.DetailsGUIDLabel)
        Me.Controls.Add(Me.GetDetailsPolicy)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.PellelixDBName)
        Me.Controls.Add(Me.OCSrv)
        Me.Controls.Add(Me.DBSrv)
        Me.Controls.Add(Me.OCSrvLabel)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.QueryPolicies)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.Text = "Pellelix UI Generator v1.1"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents QueryPolicies As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents OCSrvLabel As System.Windows.Forms.Label
    Friend WithEvents DBSrv As System.Windows.Forms.TextBox
    Friend WithEvents OCSrv As System.Windows.Forms.TextBox
    Friend WithEvents PellelixDBName As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents GetDetailsPolicy As System.Windows.Forms.Button
    Friend WithEvents DetailsNameLabel As System.Windows.Forms.Label
    Friend WithEvents DetailsName As System.Windows.Forms.TextBox
    Friend WithEvents DetailsGUID As System.Windows.Forms.TextBox
    Friend WithEvents DetailsGUIDLabel As System.Windows.Forms.Label
    Friend WithEvents DetailsParameters As System.Windows.Forms.ListBox
    Friend WithEvents DetailsParametersLabel As System.Windows.Forms.Label
    Friend WithEvents CreateXML As System.Windows.Forms.Button
    Friend WithEvents CreateHTML As System.Windows.Forms.Button
    Friend WithEvents OCPort As System.Windows.Forms.TextBox
    Friend WithEvents OCPortLabel As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Part2Label As System.Windows.Forms.Label
    Friend WithEvents Part3Label As System.Windows.Forms.Label
    Friend WithEvents DetailsDescription As System.Windows.Forms.TextBox
    Friend WithEvents DetailsDescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents PolicyTree As System.Windows.Forms.TreeView

End Class
