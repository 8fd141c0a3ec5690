<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NewArchiveForm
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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.browseButton = New System.Windows.Forms.Button
        Me.NewArchiveTextBox = New System.Windows.Forms.TextBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.BestModeRadioButton = New System.Windows.Forms.RadioButton
        Me.QuickModeRadioButton = New System.Windows.Forms.RadioButton
        Me.OkButton = New System.Windows.Forms.Button
        Me.CancelButton = New System.Windows.Forms.Button
        Me.NewArchiveDialog = New System.Windows.Forms.OpenFileDialog
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.browseButton)
        Me.GroupBox1.Controls.Add(Me.NewArchiveTextBox)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(260, 72)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "&Archive Location"
        '
        'browseButton
        '
        Me.browseButton.Location = New System.Drawing.Point(179, 43)
        Me.browseButton.Name = "browseButton"
        Me.browseButton.Size = New System.Drawing.Size(75, 23)
        Me.browseButton.TabIndex = 1
        Me.browseButton.Text = "&Browse"
        Me.browseButton.UseVisualStyleBackColor = True
        '
        'NewArchiveTextBox
        '
        Me.NewArchiveTextBox.Location = New System.Drawing.Point(9, 19)
        Me.NewArchiveTextBox.Name = "NewArchiveTextBox"
        Me.NewArchiveTextBox.Size = New System.Drawing.Size(245, 20)
        Me.NewArchiveTextBox.TabIndex = 0
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.BestModeRadioButton)
        Me.GroupBox2.Controls.Add(Me.QuickModeRadioButton)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 90)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(114, 68)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Compression Mode"
        '
        'BestModeRadioButton
        '
        Me.BestModeRadioButton.AutoSize = True
        Me.BestModeRadioButton.Checked = True
        Me.BestModeRadioButton.Location = New System.Drawing.Point(9, 19)
        Me.BestModeRadioButton.Name = "BestModeRadioButton"
        Me.BestModeRadioButton.Size = New System.Drawing.Size(76, 17)
        Me.BestModeRadioButton.TabIndex = 1
        Me.BestModeRadioButton.TabStop = True
        Me.BestModeRadioButton.Text = "B&est Mode"
        Me.BestModeRadioButton.UseVisualStyleBackColor = True
        '
        'QuickModeRadioButton
        '
        Me.QuickModeRadioButton.AutoSize = True
        Me.QuickModeRadioButton.Location = New System.Drawing.Point(9, 42)
        Me.QuickModeRadioButton.Name = "QuickModeRadioButton"
        Me.QuickModeRadioButton.Size = New System.Drawing.Size(83, 17)
        Me.QuickModeRadioButton.TabIndex = 0
        Me.QuickModeRadioButton.TabStop = True
        Me.QuickModeRadioButton.Text = "&Quick Mode"
        Me.QuickModeRadioButton.UseVisualStyleBackColor = True
        '
        'OkButton
        '
        Me.OkButton.BackColor = System.Drawing.Color.SkyBlue
        Me.OkButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.OkButton.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.OkButton.Location = New System.Drawing.Point(191, 135)
        Me.OkButton.Name = "OkButton"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 3
        Me.OkButton.Text = "&OK"
        Me.OkButton.UseVisualStyleBackColor = False
        '
        'CancelButton
        '
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(191, 109)
        Me.CancelButton.Name = "CancelButton"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 2
        Me.CancelButton.Text = "&Cancel"
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'NewArchiveDialog
        '
        Me.NewArchiveDialog.CheckFileExists = False
        Me.NewArchiveDialog.Filter = "Reasonable Archiver(*.rz)|*.rz"
        Me.NewArchiveDialog.Title = "New Archiver"
        '
        'NewArchiveForm
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 164)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.OkButton)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(300, 200)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(300, 200)
        Me.Name = "NewArchiveForm"
        Me.ShowInTaskbar = False
        Me.Text = "Create new archive file"
        Me.TopMost = True
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents browseButton As System.Windows.Forms.Button
    Friend WithEvents NewArchiveTextBox As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents QuickModeRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents BestModeRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents NewArchiveDialog As System.Windows.Forms.OpenFileDialog
End Class
