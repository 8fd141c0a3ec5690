<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RegisterForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.messageTextBox = New System.Windows.Forms.TextBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.registerButton = New System.Windows.Forms.Button
        Me.regCodeTextBox = New System.Windows.Forms.TextBox
        Me.registerMessageTextBox = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.tryButton = New System.Windows.Forms.Button
        Me.buyButton = New System.Windows.Forms.Button
        Me.homepageLinkLabel = New System.Windows.Forms.LinkLabel
        Me.contactUsLinkLabel = New System.Windows.Forms.LinkLabel
        Me.TrialLimitationTextBox = New System.Windows.Forms.TextBox
        Me.FreeTrialMessageTextBox = New System.Windows.Forms.TextBox
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'messageTextBox
        '
        Me.messageTextBox.AcceptsReturn = True
        Me.messageTextBox.BackColor = System.Drawing.SystemColors.Menu
        Me.messageTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.messageTextBox.Location = New System.Drawing.Point(12, 12)
        Me.messageTextBox.Multiline = True
        Me.messageTextBox.Name = "messageTextBox"
        Me.messageTextBox.ReadOnly = True
        Me.messageTextBox.Size = New System.Drawing.Size(360, 70)
        Me.messageTextBox.TabIndex = 0
        Me.messageTextBox.Text = "Archiver is a shareware which you can try before purchase."
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.registerButton)
        Me.GroupBox1.Controls.Add(Me.regCodeTextBox)
        Me.GroupBox1.Controls.Add(Me.registerMessageTextBox)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 183)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(360, 127)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Register"
        '
        'registerButton
        '
        Me.registerButton.Enabled = False
        Me.registerButton.Location = New System.Drawing.Point(279, 97)
        Me.registerButton.Name = "registerButton"
        Me.registerButton.Size = New System.Drawing.Size(75, 23)
        Me.registerButton.TabIndex = 1
        Me.registerButton.Text = "Register"
        Me.registerButton.UseVisualStyleBackColor = True
        '
        'regCodeTextBox
        '
        Me.regCodeTextBox.Location = New System.Drawing.Point(105, 71)
        Me.regCodeTextBox.Name = "regCodeTextBox"
        Me.regCodeTextBox.Size = New System.Drawing.Size(249, 20)
        Me.regCodeTextBox.TabIndex = 0
        '
        'registerMessageTextBox
        '
        Me.registerMessageTextBox.AcceptsReturn = True
        Me.registerMessageTextBox.BackColor = System.Drawing.SystemColors.Menu
        Me.registerMessageTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.registerMessageTextBox.Location = New System.Drawing.Point(9, 19)
        Me.registerMessageTextBox.Multiline = True
        Me.registerMessageTextBox.Name = "registerMessageTextBox"
        Me.registerMessageTextBox.ReadOnly = True
        Me.registerMessageTextBox.Size = New System.Drawing.Size(345, 52)
        Me.registerMessageTextBox.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 74)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(93, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Registration code:"
        '
        'tryButton
        '
        Me.tryButton.BackColor = System.Drawing.Color.SkyBlue
        Me.tryButton.ForeColor = System.Drawing.SystemColors.ButtonHighlight
        Me.tryButton.Location = New System.Drawing.Point(281, 316)
        Me.tryButton.Name = "tryButton"
        Me.tryButton.Size = New System.Drawing.Size(85, 23)
        Me.tryButton.TabIndex = 0
        Me.tryButton.Text = "Continue to try"
        Me.tryButton.UseVisualStyleBackColor = False
        '
        'buyButton
        '
        Me.buyButton.BackColor = System.Drawing.Color.Orange
        Me.buyButton.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.buyButton.Location = New System.Drawing.Point(200, 316)
        Me.buyButton.Name = "buyButton"
        Me.buyButton.Size = New System.Drawing.Size(75, 23)
        Me.buyButton.TabIndex = 1
        Me.buyButton.Text = "Buy"
        Me.buyButton.UseVisualStyleBackColor = False
        '
        'homepageLinkLabel
        '
        Me.homepageLinkLabel.AutoSize = True
        Me.homepageLinkLabel.LinkArea = New System.Windows.Forms.LinkArea(0, 23)
        Me.homepageLinkLabel.Location = New System.Drawing.Point(244, 342)
        Me.homepageLinkLabel.Name = "homepageLinkLabel"
        Me.homepageLinkLabel.Size = New System.Drawing.Size(128, 13)
        Me.homepageLinkLabel.TabIndex = 4
        Me.homepageLinkLabel.TabStop = True
        Me.homepageLinkLabel.Text = "Go to Archiver homepage"
        '
        'contactUsLinkLabel
        '
        Me.contactUsLinkLabel.AutoSize = True
        Me.contactUsLinkLabel.LinkArea = New System.Windows.Forms.LinkArea(0, 8)
        Me.contactUsLinkLabel.Location = New System.Drawing.Point(9, 342)
        Me.contactUsLinkLabel.Name = "contactUsLinkLabel"
        Me.contactUsLinkLabel.Size = New System.Drawing.Size(46, 13)
        Me.contactUsLinkLabel.TabIndex = 5
        Me.contactUsLinkLabel.TabStop = True
        Me.contactUsLinkLabel.Text = "Email us"
        '
        'TrialLimitationTextBox
        '
        Me.TrialLimitationTextBox.AcceptsReturn = True
        Me.TrialLimitationTextBox.BackColor = System.Drawing.SystemColors.Menu
        Me.TrialLimitationTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TrialLimitationTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.TrialLimitationTextBox.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TrialLimitationTextBox.Location = New System.Drawing.Point(12, 122)
        Me.TrialLimitationTextBox.Multiline = True
        Me.TrialLimitationTextBox.Name = "TrialLimitationTextBox"
        Me.TrialLimitationTextBox.ReadOnly = True
        Me.TrialLimitationTextBox.Size = New System.Drawing.Size(360, 55)
        Me.TrialLimitationTextBox.TabIndex = 6
        '
        'FreeTrialMessageTextBox
        '
        Me.FreeTrialMessageTextBox.AcceptsReturn = True
        Me.FreeTrialMessageTextBox.BackColor = System.Drawing.SystemColors.Menu
        Me.FreeTrialMessageTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.FreeTrialMessageTextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.FreeTrialMessageTextBox.ForeColor = System.Drawing.Color.Blue
        Me.FreeTrialMessageTextBox.Location = New System.Drawing.Point(12, 88)
        Me.FreeTrialMessageTextBox.Multiline = True
        Me.FreeTrialMessageTextBox.Name = "FreeTrialMessageTextBox"
        Me.FreeTrialMessageTextBox.ReadOnly = True
        Me.FreeTrialMessageTextBox.Size = New System.Drawing.Size(360, 35)
        Me.FreeTrialMessageTextBox.TabIndex = 7
        '
        'RegisterForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(384, 364)
        Me.ControlBox = False
        Me.Controls.Add(Me.FreeTrialMessageTextBox)
        Me.Controls.Add(Me.TrialLimitationTextBox)
        Me.Controls.Add(Me.contactUsLinkLabel)
        Me.Controls.Add(Me.homepageLinkLabel)
        Me.Controls.Add(Me.buyButton)
        Me.Controls.Add(Me.tryButton)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.messageTextBox)
        Me.Name = "RegisterForm"
        Me.ShowIcon = False
        Me.Text = "Registration"
        Me.TopMost = True
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents messageTextBox As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents registerButton As System.Windows.Forms.Button
    Friend WithEvents regCodeTextBox As System.Windows.Forms.TextBox
    Friend WithEvents registerMessageTextBox As System.Windows.Forms.TextBox
    Friend WithEvents tryButton As System.Windows.Forms.Button
    Friend WithEvents buyButton As System.Windows.Forms.Button
    Friend WithEvents homepageLinkLabel As System.Windows.Forms.LinkLabel
    Friend WithEvents contactUsLinkLabel As System.Windows.Forms.LinkLabel
    Friend WithEvents TrialLimitationTextBox As System.Windows.Forms.TextBox
    Friend WithEvents FreeTrialMessageTextBox As System.Windows.Forms.TextBox
End Class
