<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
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
        Me.PNameLabel = New System.Windows.Forms.Label
        Me.PNameValue = New System.Windows.Forms.TextBox
        Me.Param1Text = New System.Windows.Forms.Label
        Me.Param1Value = New System.Windows.Forms.TextBox
        Me.Param2Value = New System.Windows.Forms.TextBox
        Me.Param2Text = New System.Windows.Forms.Label
        Me.Param3Text = New System.Windows.Forms.Label
        Me.Param3Value = New System.Windows.Forms.TextBox
        Me.Param4Value = New System.Windows.Forms.TextBox
        Me.Param4Text = New System.Windows.Forms.Label
        Me.Param5Text = New System.Windows.Forms.Label
        Me.Param5Value = New System.Windows.Forms.TextBox
        Me.Param6Value = New System.Windows.Forms.TextBox
        Me.Param6Text = New System.Windows.Forms.Label
        Me.Param7Text = New System.Windows.Forms.Label
        Me.Param7Value = New System.Windows.Forms.TextBox
        Me.Param8Value = New System.Windows.Forms.TextBox
        Me.Param8Text = New System.Windows.Forms.Label
        Me.Param9Text = New System.Windows.Forms.Label
        Me.Param9Value = New System.Windows.Forms.TextBox
        Me.Param10Value = New System.Windows.Forms.TextBox
        Me.Param10Text = New System.Windows.Forms.Label
        Me.UserLabel = New System.Windows.Forms.Label
        Me.UserValue = New System.Windows.Forms.TextBox
        Me.PwdValue = New System.Windows.Forms.TextBox
        Me.PwdLabel = New System.Windows.Forms.Label
        Me.TriggerPolicy = New System.Windows.Forms.Button
        Me.LinkLabel = New System.Windows.Forms.Label
        Me.DescriptionLabel = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'PNameLabel
        '
        Me.PNameLabel.AutoSize = True
        Me.PNameLabel.Enabled = False
        Me.PNameLabel.Location = New System.Drawing.Point(20, 19)
        Me.PNameLabel.Name = "PNameLabel"
        Me.PNameLabel.Size = New System.Drawing.Size(66, 13)
        Me.PNameLabel.TabIndex = 18
        Me.PNameLabel.Text = "Policy Name"
        '
        'PNameValue
        '
        Me.PNameValue.Enabled = False
        Me.PNameValue.Location = New System.Drawing.Point(118, 16)
        Me.PNameValue.Name = "PNameValue"
        Me.PNameValue.Size = New System.Drawing.Size(146, 20)
        Me.PNameValue.TabIndex = 17
        '
        'Param1Text
        '
        Me.Param1Text.AutoSize = True
        Me.Param1Text.Location = New System.Drawing.Point(20, 98)
        Me.Param1Text.Name = "Param1Text"
        Me.Param1Text.Size = New System.Drawing.Size(64, 13)
        Me.Param1Text.TabIndex = 22
        Me.Param1Text.Text = "Param1Text"
        '
        'Param1Value
        '
        Me.Param1Value.Location = New System.Drawing.Point(118, 95)
        Me.Param1Value.Name = "Param1Value"
        Me.Param1Value.Size = New System.Drawing.Size(146, 20)
        Me.Param1Value.TabIndex = 21
        '
        'Param2Value
        '
        Me.Param2Value.Location = New System.Drawing.Point(118, 117)
        Me.Param2Value.Name = "Param2Value"
        Me.Param2Value.Size = New System.Drawing.Size(146, 20)
        Me.Param2Value.TabIndex = 20
        '
        'Param2Text
        '
        Me.Param2Text.AutoSize = True
        Me.Param2Text.Location = New System.Drawing.Point(20, 120)
        Me.Param2Text.Name = "Param2Text"
        Me.Param2Text.Size = New System.Drawing.Size(64, 13)
        Me.Param2Text.TabIndex = 19
        Me.Param2Text.Text = "Param2Text"
        '
        'Param3Text
        '
        Me.Param3Text.AutoSize = True
        Me.Param3Text.Location = New System.Drawing.Point(20, 142)
        Me.Param3Text.Name = "Param3Text"
        Me.Param3Text.Size = New System.Drawing.Size(64, 13)
        Me.Param3Text.TabIndex = 26
        Me.Param3Text.Text = "Param3Text"
        '
        'Param3Value
        '
        Me.Param3Value.Location = New System.Drawing.Point(118, 139)
        Me.Param3Value.Name = "Param3Value"
        Me.Param3Value.Size = New System.Drawing.Size(146, 20)
        Me.Param3Value.TabIndex = 25
        '
        'Param4Value
        '
        Me.Param4Value.Location = New System.Drawing.Point(118, 161)
        Me.Param4Value.Name = "Param4Value"
        Me.Param4Value.Size = New System.Drawing.Size(146, 20)
        Me.Param4Value.TabIndex = 24
        '
        'Param4Text
        '
        Me.Param4Text.AutoSize = True
        Me.Param4Text.Location = New System.Drawing.Point(20, 164)
        Me.Param4Text.Name = "Param4Text"
        Me.Param4Text.Size = New System.Drawing.Size(64, 13)
        Me.Param4Text.TabIndex = 23
        Me.Param4Text.Text = "Param4Text"
        '
        'Param5Text
        '
        Me.Param5Text.AutoSize = True
        Me.Param5Text.Location = New System.Drawing.Point(20, 186)
        Me.Param5Text.Name = "Param5Text"
        Me.Param5Text.Size = New System.Drawing.Size(64, 13)
        Me.Param5Text.TabIndex = 30
        Me.Param5Text.Text = "Param5Text"
        '
        'Param5Value
        '
        Me.Param5Value.Location = New System.Drawing.Point(118, 183)
        Me.Param5Value.Name = "Param5Value"
        Me.Param5Value.Size = New System.Drawing.Size(146, 20)
        Me.Param5Value.TabIndex = 29
        '
        'Param6Value
        '
        Me.Param6Value.Location = New System.Drawing.Point(118, 205)
        Me.Param6Value.Name = "Param6Value"
        Me.Param6Value.Size = New System.Drawing.Size(146, 20)
        Me.Param6Value.TabIndex = 28
        '
        'Param6Text
        '
        Me.Param6Text.AutoSize = True
        Me.Param6Text.Location = New System.Drawing.Point(20, 208)
        Me.Param6Text.Name = "Param6Text"
        Me.Param6Text.Size = New System.Drawing.Size(64, 13)
        Me.Param6Text.TabIndex = 27
        Me.Param6Text.Text = "Param6Text"
        '
        'Param7Text
        '
        Me.Param7Text.AutoSize = True
        Me.Param7Text.Location = New System.Drawing.Point(20, 230)
        Me.Param7Text.Name = "Param7Text"
        Me.Param7Text.Size = New System.Drawing.Size(64, 13)
        Me.Param7Text.TabIndex = 34
        Me.Param7Text.Text = "Param7Text"
        '
        'Param7Value
        '
        Me.Param7Value.Location = New System.Drawing.Point(118, 227)
        Me.Param7Value.Name = "Param7Value"
        Me.Param7Value.Size = New System.Drawing.Size(146, 20)
        Me.Param7Value.TabIndex = 33
        '
        'Param8Value
        '
        Me.Param8Value.Location = New System.Drawing.Point(118, 249)
        Me.Param8Value.Name = "Param8Value"
        Me.Param8Value.Size = New System.Drawing.Size(146, 20)
        Me.Param8Value.TabIndex = 32
        '
        'Param8Text
        '
        Me.Param8Text.AutoSize = True
        Me.Param8Text.Location = New System.Drawing.Point(20, 252)
        Me.Param8Text.Name = "Param8Text"
        Me.Param8Text.Size = New System.Drawing.Size(64, 13)
        Me.Param8Text.TabIndex = 31
        Me.Param8Text.Text = "Param8Text"
        '
        'Param9Text
        '
        Me.Param9Text.AutoSize = True
        Me.Param9Text.Location = New System.Drawing.Point(20, 275)
        Me.Param9Text.Name = "Param9Text"
        Me.Param9Text.Size = New System.Drawing.Size(64, 13)
        Me.Param9Text.TabIndex = 38
        Me.Param9Text.Text = "Param9Text"
        '
        'Param9Value
        '
        Me.Param9Value.Location = New System.Drawing.Point(118, 272)
        Me.Param9Value.Name = "Param9Value"
        Me.Param9Value.Size = New System.Drawing.Size(146, 20)
        Me.Param9Value.TabIndex = 37
        '
        'Param10Value
        '
        Me.Param10Value.Location = New System.Drawing.Point(118, 294)
        Me.Param10Value.Name = "Param10Value"
        Me.Param10Value.Size = New System.Drawing.Size(146, 20)
        Me.Param10Value.TabIndex = 36
        '
        'Param10Text
        '
        Me.Param10Text.AutoSize = True
        Me.Param10Text.Location = New System.Drawing.Point(20, 297)
        Me.Param10Text.Name = "Param10Text"
        Me.Param10Text.Size = New System.Drawing.Size(70, 13)
        Me.Param10Text.TabIndex = 35
        Me.Param10Text.Text = "Param10Text"
        '
        'UserLabel
        '
        Me.UserLabel.AutoSize = True
        Me.UserLabel.Location = New System.Drawing.Point(20, 41)
        Me.UserLabel.Name = "UserLabel"
        Me.UserLabel.Size = New System.Drawing.Size(60, 13)
        Me.UserLabel.TabIndex = 42
        Me.UserLabel.Text = "User Name"
        '
        'UserValue
        '
        Me.UserValue.Location = New System.Drawing.Point(118, 38)
        Me.UserValue.Name = "UserValue"
        Me.UserValue.Size = New System.Drawing.Size(146, 20)
        Me.UserValue.TabIndex = 41
        '
        'PwdValue
        '
        Me.PwdValue.Location = New System.Drawing.Point(118, 60)
        Me.PwdValue.Name = "PwdValue"
        Me.PwdValue.Size = New System.Drawing.Size(146, 20)
        Me.PwdValue.TabIndex = 40
        Me.PwdValue.UseSystemPasswordChar = True
        '
        'PwdLabel
        '
        Me.PwdLabel.AutoSize = True
        Me.PwdLabel.Location = New System.Drawing.Point(20, 63)
        Me.PwdLabel.Name = "PwdLabel"
        Me.PwdLabel.Size = New System.Drawing.Size(53, 13)
        Me.PwdLabel.TabIndex = 39
        Me.PwdLabel.Text = "Password"
        '
        'TriggerPolicy
        '
        Me.TriggerPolicy.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TriggerPolicy.Location = New System.Drawing.Point(286, 16)
        Me.TriggerPolicy.Name = "TriggerPolicy"
        Me.TriggerPolicy.Size = New System.Drawing.Size(75, 64)
        Me.TriggerPolicy.TabIndex = 43
        Me.TriggerPolicy.Text = "Trigger Policy"
        Me.TriggerPolicy.UseVisualStyleBackColor = True
        '
        'LinkLabel
        '
        Me.LinkLabel.Enabled = False
        Me.LinkLabel.Location = New System.Drawing.Point(283, 257)
        Me.LinkLabel.Name = "LinkLabel"
        Me.LinkLabel.Size = New System.Drawing.Size(150, 57)
        Me.LinkLabel.TabIndex = 44
        Me.LinkLabel.Text = "Please fill in the values and click on Trigger Policy. Status will be shown here." & _
            ""
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DescriptionLabel.Location = New System.Drawing.Point(283, 95)
        Me.DescriptionLabel.Name = "DescriptionLabel"
        Me.DescriptionLabel.Size = New System.Drawing.Size(150, 158)
        Me.DescriptionLabel.TabIndex = 45
        Me.DescriptionLabel.Text = "DescriptionText"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(445, 325)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.LinkLabel)
        Me.Controls.Add(Me.TriggerPolicy)
        Me.Controls.Add(Me.UserLabel)
        Me.Controls.Add(Me.UserValue)
        Me.Controls.Add(Me.PwdValue)
        Me.Controls.Add(Me.PwdLabel)
        Me.Controls.Add(Me.Param9Text)
        Me.Controls.Add(Me.Param9Value)
        Me.Controls.Add(Me.Param10Value)
        Me.Controls.Add(Me.Param10Text)
        Me.Controls.Add(Me.Param7Text)
        Me.Controls.Add(Me.Param7Value)
        Me.Controls.Add(Me.Param8Value)
        Me.Controls.Add(Me.Param8Text)
        Me.Controls.Add(Me.Param5Text)
        Me.Controls.Add(Me.Param5Value)
        Me.Controls.Add(Me.Param6Value)
        Me.Controls.Add(Me.Param6Text)
        Me.Controls.Add(Me.Param3Text)
        Me.Controls.Add(Me.Param3Value)
        Me.Controls.Add(Me.Param4Value)
        Me.Controls.Add(Me.Param4Text)
        Me.Controls.Add(Me.Param1Text)
        Me.Controls.Add(Me.Param1Value)
        Me.Controls.Add(Me.Param2Value)
        Me.Controls.Add(Me.Param2Text)
        Me.Controls.Add(Me.PNameLabel)
        Me.Controls.Add(Me.PNameValue)
        Me.Name = "Form1"
        Me.Text = "Pellelix Remote Policy Launcher v1.0"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PNameLabel As System.Windows.Forms.Label
    Friend WithEvents PNameValue As System.Windows.Forms.TextBox
    Friend WithEvents Param1Text As System.Windows.Forms.Label
    Friend WithEvents Param1Value As System.Windows.Forms.TextBox
    Friend WithEvents Param2Value As System.Windows.Forms.TextBox
    Friend WithEvents Param2Text As System.Windows.Forms.Label
    Friend WithEvents Param3Text As System.Windows.Forms.Label
    Friend WithEvents Param3Value As System.Windows.Forms.TextBox
    Friend WithEvents Param4Value As System.Windows.Forms.TextBox
    Friend WithEvents Param4Text As System.Windows.Forms.Label
    Friend WithEvents Param5Text As System.Windows.Forms.Label
    Friend WithEvents Param5Value As System.Windows.Forms.TextBox
    Friend WithEvents Param6Value As System.Windows.Forms.TextBox
    Friend WithEvents Param6Text As System.Windows.Forms.Label
    Friend WithEvents Param7Text As System.Windows.Forms.Label
    Friend WithEvents Param7Value As System.Windows.Forms.TextBox
    Friend WithEvents Param8Value As System.Windows.Forms.TextBox
    Friend WithEvents Param8Text As System.Windows.Forms.Label
    Friend WithEvents Param9Text As System.Windows.Forms.Label
    Friend WithEvents Param9Value As System.Windows.Forms.TextBox
    Friend WithEvents Param10Value As System.Windows.Forms.TextBox
    Friend WithEvents Param10Text As System.Windows.Forms.Label
    Friend WithEvents UserLabel As System.Windows.Forms.Label
    Friend WithEvents UserValue As System.Windows.Forms.TextBox
    Friend WithEvents PwdValue As System.Windows.Forms.TextBox
    Friend WithEvents PwdLabel As System.Windows.Forms.Label
    Friend WithEvents TriggerPolicy As System.Windows.Forms.Button
    Friend WithEvents LinkLabel As System.Windows.Forms.Label
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
End Class
