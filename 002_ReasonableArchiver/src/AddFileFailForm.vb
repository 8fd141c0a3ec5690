''' <summary>
''' Lists, one per line, the files that could not be added, and only hides the form when Close is
''' clicked.
''' </summary>
Public Class AddFileFailForm

    Public Sub New(ByVal _fileList() As String)
        Me.New()
        Me.FileListTextBox.Lines = _fileList
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub CloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Me.Hide()
    End Sub
End Class
