''' <summary>
''' Lets the user choose a path and a compression mode for an .rz archive, then hands both to the
''' owning MainForm. Use the constructor that takes a form and a mode, because Load reads parentForm
''' and mode. The mode decides which MainForm method OK calls and whether Cancel reports back.
''' Browse and several OK prompts share doBrowsing, which writes the chosen file into the text box.
''' OK validates the path, may rewrite it or ask again, creates the folder, hides the form and then
''' dispatches.
''' </summary>
Public Class NewArchiveForm

    ''' <summary>
    ''' Each radio button clears the other when it becomes checked, so at most one compression mode
    ''' is selected.
    ''' </summary>
    Private Sub BestModeRadioButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BestModeRadioButton.CheckedChanged
        If BestModeRadioButton.Checked Then QuickModeRadioButton.Checked = False
    End Sub


    Private Sub QuickModeRadioButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles QuickModeRadioButton.CheckedChanged
        If QuickModeRadioButton.Checked Then BestModeRadioButton.Checked = False
    End Sub

    Public parentForm As MainForm
    Private mode As Integer
    Enum OpenMode
        NewArchive
        OpenArchive
        ConvertArchive
    End Enum
    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Me.Hide()
        ' Only a cancelled open is reported to MainForm; in the new and convert modes Cancel just
        ' hides the form.
        If mode = OpenMode.OpenArchive Then parentForm.cancelledOpen()
    End Sub

    Private Sub browseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles browseButton.Click
        Try
            ' Starts the dialog in the typed path's folder, e.g. C:\data\ for C:\data\a.rz.
            ' GetDirectoryName throws ArgumentException on illegal characters, and that is
            ' swallowed so browsing still opens.
            If IO.Directory.Exists(IO.Path.GetDirectoryName(Me.NewArchiveTextBox.Text)) Then _
               Me.NewArchiveDialog.InitialDirectory = IO.Path.GetDirectoryName(Me.NewArchiveTextBox.Text) & IO.Path.DirectorySeparatorChar
        Catch ex As ArgumentException
            'do nothing
        End Try
        Me.doBrowsing()

    End Sub
    Private Sub doBrowsing()
        If Me.NewArchiveDialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            Me.NewArchiveTextBox.Text = Me.NewArchiveDialog.FileName
        End If
    End Sub

    ''' <summary>
    ''' _mode holds an OpenMode value as an Integer; Me.New() runs InitializeComponent before the
    ''' fields are set.
    ''' </summary>
    Public Sub New(ByRef _parentForm As MainForm, ByVal _mode As Integer)
        Me.New()
        parentForm = _parentForm
        mode = _mode
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub NewAchiveForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Location = parentForm.Location
        ' In convert mode the box is prefilled with the current archive's folder and stem plus
        ' .rz, so D:\old\box.zip becomes D:\old\box.rz.
        If mode = OpenMode.ConvertArchive Then _
            NewArchiveTextBox.Text = IO.Path.Combine( _
                    IO.Path.GetDirectoryName(parentForm.archivePath), _
                    IO.Path.GetFileNameWithoutExtension(parentForm.archivePath) & ".rz" _
                    )
    End Sub

    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Dim newpath = NewArchiveTextBox.Text
        Dim invalidpaths As New String(IO.Path.GetInvalidPathChars)
        Dim invalidChars As New String(IO.Path.GetInvalidFileNameChars)

        Dim PathVar = True

        Try

            ' Only the file-name part is scanned against the invalid file-name characters; an
            ' ArgumentException from GetFileName also marks the path invalid.
            Dim filename As String = IO.Path.GetFileName(newpath)

            For index As Integer = 0 To filename.Length - 1
                If (invalidChars.IndexOf(filename.Chars(index)) <> -1) Then
                    PathVar = False
                    Exit For
                End If
            Next
        Catch ex As ArgumentException
            PathVar = False
        End Try
        ' Rejects a path already found invalid, empty or relative paths and names with no stem,
        ' such as C:\data\.rz. A wrong extension is swapped for .rz and the handler returns so the
        ' user sees the new path before pressing OK again.
        If Not PathVar OrElse newpath Is Nothing OrElse newpath.Length <= 0 OrElse Not IO.Path.IsPathRooted(newpath) OrElse IO.Path.GetFileNameWithoutExtension(newpath).Length <= 0 Then
            PathVar = False
        ElseIf Not IO.Path.GetExtension(newpath).ToLower.CompareTo(".rz") = 0 Then
            Dim newpath2 = IO.Path.ChangeExtension(newpath, ".rz")
            Me.NewArchiveTextBox.Text = newpath2
            MsgBox("Path updated")
            Exit Sub
        End If
        If Not PathVar Then
            ' Answering No leaves the form open with the text unchanged for editing.
            If MsgBox("This is not a valid path to create archive, browse for new location?", MsgBoxStyle.YesNo Or MsgBoxStyle.Information, "Invalid path") = MsgBoxResult.Yes Then Me.doBrowsing()
        Else
            If IO.File.Exists(newpath) Then
                ' Declining to overwrite opens the browser and returns, so the user must press OK
                ' again to continue.
                If Not MsgBox("Overwrite existing archive?" & Environment.NewLine & "This could cause loss of original content.", MsgBoxStyle.YesNo Or MsgBoxStyle.Critical Or MsgBoxStyle.Question, "Archive already exists") = MsgBoxResult.Yes Then Me.doBrowsing() : Exit Sub
            End If
            Try
                ' The folder, e.g. C:\data for C:\data\new.rz, is created if missing.
                If Not IO.Directory.Exists(IO.Path.GetDirectoryName(newpath)) Then _
                    IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(newpath))
            Catch ex As Exception
                ' On failure the form stays visible and nothing is passed to MainForm.
                If MsgBox("Unable to access " & IO.Path.GetDirectoryName(newpath) & ". Browse for new location?", MsgBoxStyle.YesNo, "Invalid path") = MsgBoxResult.Yes Then Me.doBrowsing()
                Exit Sub
            End Try

            Me.Hide()

            ' Quick maps to CompressionMode.ExactDuplicate and Best to PartialDuplicate; the open
            ' mode then selects the new, add-to or convert method on MainForm.
            If Me.QuickModeRadioButton.Checked Then
                If mode = OpenMode.NewArchive Then
                    parentForm.DoAddArchive(newpath, MainForm.CompressionMode.ExactDuplicate)
                ElseIf mode = OpenMode.OpenArchive Then
                    parentForm.DoAddToArchive(newpath, MainForm.CompressionMode.ExactDuplicate)
                ElseIf mode = OpenMode.ConvertArchive Then
                    parentForm.DoAddToConvertedArchive(newpath, MainForm.CompressionMode.ExactDuplicate)
                End If
            ElseIf Me.BestModeRadioButton.Checked Then
                If mode = OpenMode.NewArchive Then
                    parentForm.DoAddArchive(newpath, MainForm.CompressionMode.PartialDuplicate)
                ElseIf mode = OpenMode.OpenArchive Then
                    parentForm.DoAddToArchive(newpath, MainForm.CompressionMode.PartialDuplicate)
                ElseIf mode = OpenMode.ConvertArchive Then
                    parentForm.DoAddToConvertedArchive(newpath, MainForm.CompressionMode.PartialDuplicate)
                End If
            End If
        End If
    End Sub
End Class
