''' <summary>
''' The window's jobs, run through MainForm's own handlers and workers; none reaches a message
''' box or a file dialog.
''' </summary>
Public Class MainFormTests

    <Fact>
    Public Sub FirstStartRecordsTheTrialWhichExpiresAfter31Days()
        Dim title As String = "ReasonableArchiver"
        ' The current Valid and Execute settings are read first, so the Finally block can restore
        ' them after the test overwrites them.
        Dim valid As String = GetSetting(title, "Reg", "Valid", "")
        Dim execute As String = GetSetting(title, "Reg", "Execute", "")
        Try
            ' With both settings blank, checkExpiryDate treats this as a first start and records
            ' today's ticks as Execute.
            SaveSetting(title, "Reg", "Valid", "")
            SaveSetting(title, "Reg", "Execute", "")
            Using w As New Window
                w.Invoke("checkExpiryDate")
                Assert.False(w.Field("isExpired"))
                Assert.Equal(Date.Today.Ticks.ToString, GetSetting(title, "Reg", "Execute", ""))

                ' An Execute 32 days back is past the trial. Reloading the form then marks it
                ' expired, adds (Expired) to the title and shows the register form.
                SaveSetting(title, "Reg", "Execute", Date.Today.AddDays(-32).Ticks.ToString)
                w.Invoke("MainForm_Load", w.Form, EventArgs.Empty)
                Assert.True(w.Field("isExpired"))
                Assert.Equal("Reasonable Archiver (Expired)", w.Field("FormTitle"))
                Dim register As RegisterForm = w.Field("registerDisplayForm")
                Assert.True(register.Visible)
                Assert.EndsWith("your 30-day trial period is expired.  If you are satified with the product, please purchase a license to activate full functionality.", register.messageTextBox.Text)
            End Using
        Finally
            SaveSetting(title, "Reg", "Valid", valid)
            SaveSetting(title, "Reg", "Execute", execute)
        End Try
    End Sub

    <Fact>
    Public Sub OpensAnArchiveAndListsItsFiles()
        Using w As New Window
            Dim a = w.Write("a.txt", "hello")
            Dim b = w.Write(Path.Combine("sub", "b.txt"), "hello world")
            ' Open stores both files in x.rz in the scratch folder and opens it. Listed reads
            ' column 2, the full paths, in list order.
            Dim archive = w.Open(a, b)
            Assert.Equal({a, b}, w.Listed)
            Dim item = w.Form.FileList.Items(1)
            ' Column 1 is the bare file name and column 3 the size in bytes: "hello world" is 11
            ' bytes.
            Assert.Equal({"b.txt", "11"}, {item.SubItems(1).Text, item.SubItems(3).Text})
            Assert.Equal("Archive openned successfully", w.Form.StatusLabel.Text)
            Assert.StartsWith("Total size: ", w.Form.FileInfoStripItem.Text)

            ' A file that is no archive leaves the shown one in use.
            w.Form.DoOpenArchive(w.Write("notes.zip", "my notes"))
            ' RZ still holds the first archive's path, so the failed open replaced nothing.
            Assert.Equal(archive, CType(w.Field("RZ"), RZ_Compression.Archiver).path)
        End Using
    End Sub

    <Fact>
    Public Sub MakesANewArchiveWithTheFilesAndListsThoseItCouldNotRead()
        Using w As New Window
            Dim a = w.Write("a.txt", "aaa")
            Dim b = w.Write(Path.Combine("dir", "b.txt"), "bbb")
            Dim held = w.Write("held.txt", "held")
            ' Setting addToFileList directly supplies the files that OK will add, without a file
            ' dialog.
            w.SetField("addToFileList", {a, b, held})
            Dim dialog As New NewArchiveForm(w.Form, NewArchiveForm.OpenMode.OpenArchive)
            dialog.NewArchiveTextBox.Text = Path.Combine(w.Folder, "new", "n.rz")
            ' held stays open with FileShare.None for the whole add, so only it fails to be read
            ' while a and b are stored.
            Using holder As New FileStream(held, FileMode.Open, FileAccess.Read, FileShare.None)
                Window.PressOk(dialog)
                ' Pump runs the worker's completion events on this thread, so the list and status
                ' are final before the asserts.
                Window.Pump(w.Form.RZAddFileBgWorker)
            End Using
            Assert.Equal({a, b}, w.Listed)
            ' A fresh Archiver reads the file on disk, which shows the files were saved as well as
            ' listed.
            Assert.Equal({a, b}, New RZ_Compression.Archiver(Path.Combine(w.Folder, "new", "n.rz")).list.Select(Function(f) f.fpaths))
            Assert.Equal("Added 2 file(s).", w.Form.StatusLabel.Text)
            Dim failed As AddFileFailForm = w.Field("addFileFailDisplayForm")
            Assert.Equal({held}, failed.FileListTextBox.Lines)
        End Using
    End Sub

    <Fact>
    Public Sub AddsDroppedFilesAndFolders()
        Using w As New Window
            Dim a = w.Write("a.txt", "aaa")
            w.Open(a)
            Dim b = w.Write("b.txt", "bbb")
            Dim c = w.Write(Path.Combine("dir", "sub", "c.txt"), "ccc")
            ' The drop carries one file and one folder. c.txt sits two levels inside that folder,
            ' so a dropped folder adds everything beneath it.
            Dim drop As New DragEventArgs(New DataObject(DataFormats.FileDrop, {b, Path.Combine(w.Folder, "dir")}), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)
            w.Invoke("FileList_DragDrop", w.Form.FileList, drop)
            Window.Pump(w.Form.RZAddFileBgWorker)
            Assert.Equal({a, b, c}, w.Listed)
        End Using
    End Sub

    <Fact>
    Public Sub DeletesTheSelectedFiles()
        Using w As New Window
            Dim a = w.Write("a.txt", "aaa")
            Dim b = w.Write("b.txt", "bbb")
            Dim archive = w.Open(a, b)
            ' The worker is started here directly with a copy of the first row, after threadOk is
            ' set true.
            w.SetField("threadOk", True)
            w.Form.RZDelFileBgWorker.RunWorkerAsync(New ListViewItem() {w.Form.FileList.Items(0).Clone})
            Window.Pump(w.Form.RZDelFileBgWorker)
            Assert.Equal({b}, w.Listed)
            Assert.Equal("Deleted 1 file(s).", w.Form.StatusLabel.Text)
            ' getfilenum on a fresh Archiver counts the saved list, so 1 shows that the deletion
            ' reached the file.
            Assert.Equal(1, New RZ_Compression.Archiver(archive).getfilenum)
        End Using
    End Sub

    <Fact>
    Public Sub ExtractsKeepingFoldersRelativeToTheirCommonRoot()
        Using w As New Window
            ' in/a1/x.txt, in/a2/y.txt and in/z.txt share the root in. Extraction therefore
            ' rebuilds a1 and a2 under out and puts z.txt directly in it.
            Dim files = {w.Write(Path.Combine("in", "a1", "x.txt"), "x"), w.Write(Path.Combine("in", "a2", "y.txt"), "y"), w.Write(Path.Combine("in", "z.txt"), "z")}
            w.Open(files)
            Dim target = Path.Combine(w.Folder, "out")
            Dim items = w.Form.FileList.Items.Cast(Of ListViewItem).Select(Function(i) CType(i.Clone, ListViewItem)).ToArray
            ' The extract worker's argument is an Object array: the target folder first, then the
            ' rows to extract.
            w.Form.RZExtractBgWorker.RunWorkerAsync(New Object() {target, items})
            Window.Pump(w.Form.RZExtractBgWorker)
            Assert.Equal("x", IO.File.ReadAllText(Path.Combine(target, "a1", "x.txt")))
            Assert.Equal("y", IO.File.ReadAllText(Path.Combine(target, "a2", "y.txt")))
            Assert.Equal("z", IO.File.ReadAllText(Path.Combine(target, "z.txt")))
            Assert.Equal("3 file(s) extracted.", w.Form.StatusLabel.Text)
        End Using
    End Sub

    <Fact>
    Public Sub PreviewExtractsIntoATempFolderThatGoesOnClose()
        Using w As New Window
            Dim a = w.Write("a.txt", "aaa")
            w.Open(a, w.Write("b.txt", "bbb"))
            Dim list As IntPtr = w.Form.FileList.Handle
            w.Form.FileList.Items(0).Selected = True
            Try
                w.Invoke("FileList_DoubleClick", w.Form.FileList, EventArgs.Empty)
            Catch ex As Reflection.TargetInvocationException When TypeOf ex.InnerException Is ComponentModel.Win32Exception
                ' Opening the file with its default program is the desktop's job.
            End Try
            ' archiveExtractPath is the temporary folder the preview used, and only the selected
            ' a.txt is in it.
            Dim temp As String = w.Field("archiveExtractPath")
            Assert.Equal({"a.txt"}, Directory.GetFiles(temp).Select(Function(f) Path.GetFileName(f)))
            ' Running the closing handler deletes that temporary folder.
            w.Invoke("MainForm_FormClosing", w.Form, New FormClosingEventArgs(CloseReason.UserClosing, False))
            Assert.False(Directory.Exists(temp))
        End Using
    End Sub

    <Fact>
    Public Sub MyArchiveIsMadeWhenMissingAndOpened()
        Using w As New Window
            Dim mine = Path.Combine(w.Folder, "My Archive", "MyArchive.rz")
            Directory.CreateDirectory(Path.GetDirectoryName(mine))
            w.SetField("myArchivePath", mine)
            ' myArchivePath points at a missing file, so checkExistenanceMyArchive creates it
            ' empty, with length 0.
            w.Form.checkExistenanceMyArchive()
            Assert.Equal(0, New FileInfo(mine).Length)
            Dim a = w.Write("a.txt", "aaa")
            ' Mode 2 adds the file as an exact duplicate, straight into the file the button opens.
            Call New RZ_Compression.Archiver(mine).Add(a, 2)
            w.Invoke("MyArchiveButton_Click", w.Form.MyArchiveButton, EventArgs.Empty)
            Assert.Equal({a}, w.Listed)
            Assert.Equal("Reasonable Archiver - MyArchive.rz", w.Form.Text)
        End Using
    End Sub

    <Fact>
    Public Sub AnErrorShowsItsDialogAndTheWindowWaitsUntilItCloses()
        Using w As New Window
            ' threadError and threadErrorMsg are the message and the details that DoShowErrorMsg
            ' shows in its dialog.
            w.SetField("threadError", "Disk full")
            w.SetField("threadErrorMsg", "at somewhere")
            w.Form.DoShowErrorMsg()
            ' The list stays disabled while the dialog is open. Closing the dialog runs its
            ' FormClosed handler, which re-enables the list.
            Assert.False(w.Form.FileList.Enabled)
            Dim dialog As ErrorDisplayForm = w.Field("errorMsgDisplayForm")
            Assert.Equal({"Disk full", "at somewhere"}, {dialog.MessageLabel.Text, dialog.DetailsTextBox.Text})
            dialog.Close()
            Assert.True(w.Form.FileList.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub AboutShowsTheProductAndVersion()
        Using about As New AboutForm
            about.Show()
            ' Both labels come from the assembly's product name and version.
            Assert.Equal({"Reasonable Archiver", "Version 1.0.0.0"}, {about.ProductLabel.Text, about.VersionLabel.Text})
        End Using
    End Sub

    <Fact>
    Public Sub FormatsFileSizesInTheirUnit()
        Using w As New Window
            ' 1572864 is 1.5 × 1048576 and shows as 1.5MB, while 1048576 stays 1024KB and 1024
            ' stays 1024Bytes. A unit is used only above 1024 of the unit below, and text that is
            ' not a number gives 0Bytes.
            Assert.Equal({"1.5MB", "1024KB", "1024Bytes", "0Bytes"}, {"1572864", "1048576", "1024", "x"}.Select(Function(s) CStr(w.Invoke("formatfileSize", s))))
        End Using
    End Sub

    <Fact>
    Public Sub FileStructureRootIsTheCommonFolder()
        Using w As New Window
            Dim s As Char = Path.DirectorySeparatorChar
            Dim root As String = s & "r" & s & "a"
            Dim paths = {root & s & "b1" & s & "x.txt", root & s & "b2" & s & "y.txt", root & s & "z.txt"}
            ' Wrapping paths in an Object array passes it as one argument instead of spreading it
            ' over the ParamArray. The deepest shared folder is /r/a, even though only one file
            ' lies directly in it.
            Assert.Equal(root, w.Invoke("getFileStructureRoot", New Object() {paths}))
        End Using
    End Sub
End Class
