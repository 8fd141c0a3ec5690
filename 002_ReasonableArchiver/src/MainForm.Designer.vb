<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.NewArchiveButton = New System.Windows.Forms.ToolStripButton()
        Me.OpenArchiveButton = New System.Windows.Forms.ToolStripButton()
        Me.AddFileButton = New System.Windows.Forms.ToolStripButton()
        Me.DeleteFileButton = New System.Windows.Forms.ToolStripButton()
        Me.DecompressButton = New System.Windows.Forms.ToolStripButton()
        Me.MenuDropDownButton = New System.Windows.Forms.ToolStripDropDownButton()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RegisterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MyArchiveButton = New System.Windows.Forms.ToolStripButton()
        Me.OpenArchiveDialog = New System.Windows.Forms.OpenFileDialog()
        Me.AddFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.NewArchiveDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.NewArchiveDialog = New System.Windows.Forms.SaveFileDialog()
        Me.FileList = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Filename = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.fullpath = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Original_size = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Modified_Date = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.compressed_size = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.MainStatus = New System.Windows.Forms.StatusStrip()
        Me.StatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.FileInfoStripItem = New System.Windows.Forms.ToolStripStatusLabel()
        Me.VersionTag = New System.Windows.Forms.ToolStripStatusLabel()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.RZAddFileBgWorker = New System.ComponentModel.BackgroundWorker()
        Me.RZNewArchiveBgWorker = New System.ComponentModel.BackgroundWorker()
        Me.RZDelFileBgWorker = New System.ComponentModel.BackgroundWorker()
        Me.RZExtractBgWorker = New System.ComponentModel.BackgroundWorker()
        Me.processingLabel = New System.Windows.Forms.Label()
        Me.ZipExtractBgWorker = New System.ComponentModel.BackgroundWorker()
        Me.WelcomeLabel = New System.Windows.Forms.Label()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.ToolStrip1.SuspendLayout()
        Me.MainStatus.SuspendLayout()
        Me.SuspendLayout()
        '
        'ListView1
        '
        Me.ListView1.BackColor = System.Drawing.Color.Black
        Me.ListView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListView1.Location = New System.Drawing.Point(0, 49)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(724, 365)
        Me.ListView1.TabIndex = 0
        Me.ListView1.UseCompatibleStateImageBehavior = False
        '
        'ToolStrip1
        '
        Me.ToolStrip1.AutoSize = False
        Me.ToolStrip1.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(15, Byte), Integer), CType(CType(36, Byte), Integer))
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewArchiveButton, Me.OpenArchiveButton, Me.AddFileButton, Me.DeleteFileButton, Me.DecompressButton, Me.MenuDropDownButton, Me.MyArchiveButton})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(724, 49)
        Me.ToolStrip1.TabIndex = 1
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'NewArchiveButton
        '
        Me.NewArchiveButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.NewArchiveButton.Image = CType(resources.GetObject("NewArchiveButton.Image"), System.Drawing.Image)
        Me.NewArchiveButton.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(15, Byte), Integer), CType(CType(36, Byte), Integer))
        Me.NewArchiveButton.Name = "NewArchiveButton"
        Me.NewArchiveButton.Size = New System.Drawing.Size(36, 46)
        Me.NewArchiveButton.Text = "NewArchive"
        Me.NewArchiveButton.ToolTipText = "Create new archive"
        '
        'OpenArchiveButton
        '
        Me.OpenArchiveButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.OpenArchiveButton.Image = CType(resources.GetObject("OpenArchiveButton.Image"), System.Drawing.Image)
        Me.OpenArchiveButton.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(15, Byte), Integer), CType(CType(36, Byte), Integer))
        Me.OpenArchiveButton.Name = "OpenArchiveButton"
        Me.OpenArchiveButton.Size = New System.Drawing.Size(36, 46)
        Me.OpenArchiveButton.Text = "OpenArchive"
        Me.OpenArchiveButton.ToolTipText = "Open existing archive"
        '
        'AddFileButton
        '
        Me.AddFileButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.AddFileButton.Image = CType(resources.GetObject("AddFileButton.Image"), System.Drawing.Image)
        Me.AddFileButton.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(15, Byte), Integer), CType(CType(36, Byte), Integer))
        Me.AddFileButton.Name = "AddFileButton"
        Me.AddFileButton.Size = New System.Drawing.Size(36, 46)
        Me.AddFileButton.Text = "AddFilesToArchive"
        Me.AddFileButton.ToolTipText = "Add files to archive"
        '
        'DeleteFileButton
        '
        Me.DeleteFileButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.DeleteFileButton.Image = CType(resources.GetObject("DeleteFileButton.Image"), System.Drawing.Image)
        Me.DeleteFileButton.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(15, Byte), Integer), CType(CType(36, Byte), Integer))
        Me.DeleteFileButton.Name = "DeleteFileButton"
        Me.DeleteFileButton.Size = New System.Drawing.Size(36, 46)
        Me.DeleteFileButton.Text = "DeleteFilesFromArchive"
        Me.DeleteFileButton.ToolTipText = "Delete files from archive"
        '
        'DecompressButton
        '
        Me.DecompressButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.DecompressButton.Image = CType(resources.GetObject("DecompressButton.Image"), System.Drawing.Image)
        Me.DecompressButton.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(15, Byte), Integer), CType(CType(36, Byte), Integer))
        Me.DecompressButton.Name = "DecompressButton"
        Me.DecompressButton.Size = New System.Drawing.Size(36, 46)
        Me.DecompressButton.Text = "Decompress"
        '
        'MenuDropDownButton
        '
        Me.MenuDropDownButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.MenuDropDownButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.MenuDropDownButton.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AboutToolStripMenuItem, Me.RegisterToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MenuDropDownButton.Image = CType(resources.GetObject("MenuDropDownButton.Image"), System.Drawing.Image)
        Me.MenuDropDownButton.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(15, Byte), Integer), CType(CType(36, Byte), Integer))
        Me.MenuDropDownButton.Name = "MenuDropDownButton"
        Me.MenuDropDownButton.Size = New System.Drawing.Size(45, 46)
        Me.MenuDropDownButton.Text = "ToolStripDropDownButton1"
        Me.MenuDropDownButton.ToolTipText = "Menu"
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(118, 22)
        Me.AboutToolStripMenuItem.Text = "About"
        '
        'RegisterToolStripMenuItem
        '
        Me.RegisterToolStripMenuItem.Name = "RegisterToolStripMenuItem"
        Me.RegisterToolStripMenuItem.Size = New System.Drawing.Size(118, 22)
        Me.RegisterToolStripMenuItem.Text = "Register"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.ShortcutKeys = System.Windows.Forms.Keys.F1
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(118, 22)
        Me.HelpToolStripMenuItem.Text = "Help"
        '
        'MyArchiveButton
        '
        Me.MyArchiveButton.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.MyArchiveButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.MyArchiveButton.Image = CType(resources.GetObject("MyArchiveButton.Image"), System.Drawing.Image)
        Me.MyArchiveButton.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(15, Byte), Integer), CType(CType(36, Byte), Integer))
        Me.MyArchiveButton.Name = "MyArchiveButton"
        Me.MyArchiveButton.Size = New System.Drawing.Size(36, 46)
        Me.MyArchiveButton.Text = "ToolStripButton1"
        Me.MyArchiveButton.ToolTipText = "Open My Archive"
        '
        'OpenArchiveDialog
        '
        Me.OpenArchiveDialog.Filter = "Reasonable Archiver (*.RZ)|*.rz|Zip Files (*.Zip)|*.zip|All Files (*.*)|*.*"
        Me.OpenArchiveDialog.Title = "Open Archive"
        '
        'AddFileDialog
        '
        Me.AddFileDialog.Filter = "All Files|*.*"
        Me.AddFileDialog.Multiselect = True
        Me.AddFileDialog.Title = "Add File(s)"
        '
        'NewArchiveDialog1
        '
        Me.NewArchiveDialog1.CheckFileExists = False
        Me.NewArchiveDialog1.Filter = "Reasonable Archiver(*.rz)|*.rz"
        Me.NewArchiveDialog1.Title = "New Archive"
        '
        'NewArchiveDialog
        '
        Me.NewArchiveDialog.Filter = "Reasonable Archiver(*.rz)|*.rz"
        '
        'FileList
        '
        Me.FileList.AllowColumnReorder = True
        Me.FileList.AllowDrop = True
        Me.FileList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.Filename, Me.fullpath, Me.Original_size, Me.Modified_Date, Me.compressed_size})
        Me.FileList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FileList.FullRowSelect = True
        Me.FileList.GridLines = True
        Me.FileList.Location = New System.Drawing.Point(0, 49)
        Me.FileList.Name = "FileList"
        Me.FileList.ShowItemToolTips = True
        Me.FileList.Size = New System.Drawing.Size(724, 343)
        Me.FileList.TabIndex = 2
        Me.FileList.UseCompatibleStateImageBehavior = False
        Me.FileList.View = System.Windows.Forms.View.List
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = ""
        Me.ColumnHeader1.Width = 1
        '
        'Filename
        '
        Me.Filename.Text = "File Name"
        Me.Filename.Width = 80
        '
        'fullpath
        '
        Me.fullpath.Text = "Full Path"
        Me.fullpath.Width = 300
        '
        'Original_size
        '
        Me.Original_size.Text = "Original Size"
        Me.Original_size.Width = 100
        '
        'Modified_Date
        '
        Me.Modified_Date.Text = "Modified Date"
        Me.Modified_Date.Width = 120
        '
        'compressed_size
        '
        Me.compressed_size.Text = "Compressed Size"
        Me.compressed_size.Width = 100
        '
        'MainStatus
        '
        Me.MainStatus.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusLabel, Me.FileInfoStripItem, Me.VersionTag})
        Me.MainStatus.Location = New System.Drawing.Point(0, 392)
        Me.MainStatus.Name = "MainStatus"
        Me.MainStatus.Size = New System.Drawing.Size(724, 22)
        Me.MainStatus.TabIndex = 3
        Me.MainStatus.Text = "StatusStrip1"
        '
        'StatusLabel
        '
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Size = New System.Drawing.Size(352, 17)
        Me.StatusLabel.Spring = True
        Me.StatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FileInfoStripItem
        '
        Me.FileInfoStripItem.Name = "FileInfoStripItem"
        Me.FileInfoStripItem.Size = New System.Drawing.Size(352, 17)
        Me.FileInfoStripItem.Spring = True
        Me.FileInfoStripItem.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'VersionTag
        '
        Me.VersionTag.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.VersionTag.BorderStyle = System.Windows.Forms.Border3DStyle.Sunken
        Me.VersionTag.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.VersionTag.Name = "VersionTag"
        Me.VersionTag.Size = New System.Drawing.Size(4, 17)
        '
        'FolderBrowserDialog1
        '
        Me.FolderBrowserDialog1.Description = "Please select the path to extract file(s)."
        Me.FolderBrowserDialog1.RootFolder = System.Environment.SpecialFolder.DesktopDirectory
        '
        'RZAddFileBgWorker
        '
        Me.RZAddFileBgWorker.WorkerReportsProgress = True
        '
        'RZNewArchiveBgWorker
        '
        Me.RZNewArchiveBgWorker.WorkerReportsProgress = True
        '
        'RZDelFileBgWorker
        '
        Me.RZDelFileBgWorker.WorkerReportsProgress = True
        '
        'RZExtractBgWorker
        '
        Me.RZExtractBgWorker.WorkerReportsProgress = True
        '
        'processingLabel
        '
        Me.processingLabel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.processingLabel.AutoSize = True
        Me.processingLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.processingLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.processingLabel.Location = New System.Drawing.Point(12, 49)
        Me.processingLabel.Name = "processingLabel"
        Me.processingLabel.Padding = New System.Windows.Forms.Padding(10)
        Me.processingLabel.Size = New System.Drawing.Size(90, 35)
        Me.processingLabel.TabIndex = 4
        Me.processingLabel.Text = "Processing..."
        Me.processingLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ZipExtractBgWorker
        '
        Me.ZipExtractBgWorker.WorkerReportsProgress = True
        '
        'WelcomeLabel
        '
        Me.WelcomeLabel.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.WelcomeLabel.ForeColor = System.Drawing.Color.White
        Me.WelcomeLabel.Location = New System.Drawing.Point(12, 93)
        Me.WelcomeLabel.Name = "WelcomeLabel"
        Me.WelcomeLabel.Size = New System.Drawing.Size(300, 80)
        Me.WelcomeLabel.TabIndex = 6
        Me.WelcomeLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'MainForm
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(724, 414)
        Me.Controls.Add(Me.WelcomeLabel)
        Me.Controls.Add(Me.processingLabel)
        Me.Controls.Add(Me.FileList)
        Me.Controls.Add(Me.MainStatus)
        Me.Controls.Add(Me.ListView1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(400, 200)
        Me.Name = "MainForm"
        Me.Text = "Reasonable Archiver"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.MainStatus.ResumeLayout(False)
        Me.MainStatus.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents AddFileButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents NewArchiveButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents OpenArchiveButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents DeleteFileButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents DecompressButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents OpenArchiveDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents AddFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents NewArchiveDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents NewArchiveDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents FileList As System.Windows.Forms.ListView
    Friend WithEvents Filename As System.Windows.Forms.ColumnHeader
    Friend WithEvents Original_size As System.Windows.Forms.ColumnHeader
    Friend WithEvents MainStatus As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents fullpath As System.Windows.Forms.ColumnHeader
    Friend WithEvents Modified_Date As System.Windows.Forms.ColumnHeader
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents compressed_size As System.Windows.Forms.ColumnHeader
    Friend WithEvents RZAddFileBgWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents RZNewArchiveBgWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents RZDelFileBgWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents RZExtractBgWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents processingLabel As System.Windows.Forms.Label
    Friend WithEvents ZipExtractBgWorker As System.ComponentModel.BackgroundWorker
    Friend WithEvents MyArchiveButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents MenuDropDownButton As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents RegisterToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FileInfoStripItem As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents WelcomeLabel As System.Windows.Forms.Label
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents VersionTag As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
