''' <summary>
''' Zip files in the window, and its Help.
''' </summary>
Public Class ZipAndHelpTests

    ''' <summary>
    ''' Builds photos.zip with a.txt, the folder entry sub/, sub/b.txt and ../outside.txt, whose
    ''' path climbs out of its folder.
    ''' </summary>
    Private Shared Function MakeZip(ByVal w As Window) As String
        Dim zip As String = Path.Combine(w.Folder, "photos.zip")
        Using s As New ZipOutputStream(IO.File.Create(zip))
            For Each entry In {"a.txt", "sub/", "sub/b.txt", "../outside.txt"}
                s.PutNextEntry(New ZipEntry(entry))
                ' Folder entries end in "/" and get no data.
                If Not entry.EndsWith("/") Then
                    ' Each file holds "data of " and then its entry name, so sub/b.txt is 8 + 9 =
                    ' 17 bytes.
                    Dim data = Text.Encoding.ASCII.GetBytes("data of " & entry)
                    s.Write(data, 0, data.Length)
                End If
            Next
        End Using
        Return zip
    End Function

    ''' <summary>
    ''' A zip whose one entry, c.txt, has a damaged byte: its checksum no longer matches.
    ''' </summary>
    Private Shared Function MakeDamagedZip(ByVal w As Window) As String
        Dim zip As String = Path.Combine(w.Folder, "damaged.zip")
        Using s As New ZipOutputStream(IO.File.Create(zip))
            ' Level 0 stores the data uncompressed, so its text can be found and altered in the
            ' file's bytes.
            s.SetLevel(0)
            s.PutNextEntry(New ZipEntry("c.txt"))
            Dim data = Text.Encoding.ASCII.GetBytes("data of c.txt")
            s.Write(data, 0, data.Length)
        End Using
        Dim bytes = IO.File.ReadAllBytes(zip)
        ' ASCII decoding gives one character per byte, so the string index is the byte position.
        ' Capitalising that byte changes the data but not its stored checksum.
        bytes(Text.Encoding.ASCII.GetString(bytes).IndexOf("data of")) = AscW("D")
        IO.File.WriteAllBytes(zip, bytes)
        Return zip
    End Function

    <Fact>
    Public Sub OpensAZipAndListsItsEntries()
        Using w As New Window
            Dim zip = MakeZip(w)
            w.Form.DoOpenArchive(zip)
            ' Entries are listed by their stored names, ../outside.txt included. The folder entry
            ' sub/ is not listed.
            Assert.Equal({"a.txt", "sub/b.txt", "../outside.txt"}, w.Listed)
            Assert.Equal({"b.txt", "17"}, {w.Form.FileList.Items(1).SubItems(1).Text, w.Form.FileList.Items(1).SubItems(3).Text})
            Assert.Equal("Zip archive opened successfully", w.Form.StatusLabel.Text)
            Assert.Equal("Reasonable Archiver - photos.zip", w.Form.Text)
        End Using
    End Sub

    <Fact>
    Public Sub ExtractsTheSelectedEntriesOrAllInsideTheTarget()
        Using w As New Window
            Dim zip = MakeZip(w)
            Dim all = Path.Combine(w.Folder, "out", "all")
            ' An empty name list extracts every entry.
            w.Invoke("DoExtractZipFile", zip, all, New String() {})
            Assert.Equal("data of sub/b.txt", IO.File.ReadAllText(Path.Combine(all, "sub", "b.txt")))
            Assert.Equal("data of a.txt", IO.File.ReadAllText(Path.Combine(all, "a.txt")))
            ' ../outside.txt must not be written into out, the parent of the target.
            Assert.False(IO.File.Exists(Path.Combine(w.Folder, "out", "outside.txt")))

            Dim some = Path.Combine(w.Folder, "some")
            w.Invoke("DoExtractZipFile", zip, some, New String() {"sub/b.txt"})
            ' Only the named entry is written, under its own folder inside the target.
            Assert.Equal({Path.Combine(some, "sub", "b.txt")}, Directory.GetFiles(some, "*", SearchOption.AllDirectories))

            ' A failed extraction lets the zip go.
            Directory.CreateDirectory(Path.Combine(w.Folder, "held", "a.txt"))
            ' A folder named a.txt blocks writing that file, so the extraction throws.
            Assert.ThrowsAny(Of Exception)(Sub() w.Invoke("DoExtractZipFile", zip, Path.Combine(w.Folder, "held"), New String() {"a.txt"}))
            ' Opening with FileShare.None succeeds only if the failed extraction closed the zip.
            Call New FileStream(zip, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Close()
        End Using
    End Sub

    <Fact>
    Public Sub ConvertsAZipToAnArchiveHoldingItsFiles()
        Using w As New Window
            Dim zip = MakeZip(w)
            w.Form.DoOpenArchive(zip)
            w.Invoke("DoConvertZipArchive", zip)
            Dim dialog As NewArchiveForm = w.Field("newArchiveSettingForm")
            Dim rz = Path.Combine(w.Folder, "photos.rz")
            ' The conversion proposes an .rz of the zip's name, placed beside the zip.
            Assert.Equal(rz, dialog.NewArchiveTextBox.Text)
            ' Stops before the add dialog that follows the conversion.
            w.SetField("AddAfterConvert", False)
            Window.PressOk(dialog)
            Window.Pump(w.Form.RZAddFileBgWorker)
            Dim temp As String = w.Field("archiveExtractPath")
            ' The new archive holds the extracted files by name. The list shows them at their
            ' paths in the temporary folder, with sub kept.
            Assert.Equal({"a.txt", "b.txt"}, New RZ_Compression.Archiver(rz).list.Select(Function(f) Path.GetFileName(f.fpaths)).OrderBy(Function(n) n))
            Assert.Equal(Path.Combine(temp, "sub", "b.txt"), w.Listed.Single(Function(p) p.EndsWith("b.txt")))
            Assert.True(w.Field("isRZ"))

            ' An entry that fails to extract stops the conversion and is shown.
            w.Invoke("DoConvertZipArchive", MakeDamagedZip(w))
            ' newArchiveSettingForm is still the first dialog, so no new dialog was opened for the
            ' damaged zip.
            Assert.Same(dialog, w.Field("newArchiveSettingForm"))
            Dim failed As ErrorDisplayForm = w.Field("errorMsgDisplayForm")
            ' The checksum error is shown as the message of the error dialog.
            Assert.Contains("CRC", failed.MessageLabel.Text)
        End Using
    End Sub

    <Fact>
    Public Sub HelpOpensArchiverChmBesideTheProgram()
        Using w As New Window
            Dim record = Path.Combine(w.Folder, "opened")
            ' The viewer is a shell script that writes its first argument to record. The test
            ' expects Help to pass the chm path to the program named in MONO_HELP_VIEWER.
            Dim viewer = w.Write("viewer", "#!/bin/sh" & vbLf & "echo ""$1"" > '" & record & "'" & vbLf)
            Process.Start("chmod", "+x '" & viewer & "'").WaitForExit()
            Environment.SetEnvironmentVariable("MONO_HELP_VIEWER", viewer)
            w.Invoke("HelpToolStripMenuItem_Click", w.Form.HelpToolStripMenuItem, EventArgs.Empty)
            Dim waited = Stopwatch.StartNew
            ' Help starts the viewer without waiting for it, so the test polls for up to 10
            ' seconds for the record to appear.
            While Not IO.File.Exists(record) AndAlso waited.Elapsed.TotalSeconds < 10
                Threading.Thread.Sleep(50)
            End While
            Dim chm = IO.File.ReadAllText(record).Trim
            Assert.Equal(Path.Combine(Path.GetDirectoryName(GetType(MainForm).Assembly.Location), "Archiver.chm"), chm)
            ' A compiled help file begins with the four bytes ITSF, so this checks that the file
            ' is a real chm.
            Assert.Equal("ITSF", Text.Encoding.ASCII.GetString(IO.File.ReadAllBytes(chm), 0, 4))
        End Using
    End Sub
End Class
