''' <summary>
''' Shows an error message and its details at the main window's position. Closing the form
''' re-enables the main window's list and toolbar through SetUIStatus. Load and FormClosed both use
''' the parent form, so the form must be built with the three-argument constructor.
''' </summary>
Public Class ErrorDisplayForm

#Region "Member variable"
    Private parentForm As MainForm
#End Region

    Public Sub New(ByVal _parentForm As MainForm, ByVal _message As String, ByVal _details As String)
        Me.New()
        ' The parameterless constructor leaves this Nothing, and then Load and FormClosed would
        ' fail on it.
        Me.parentForm = _parentForm
        Me.MessageLabel.Text = _message
        Me.DetailsTextBox.Text = _details
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub ErrorDisplayForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Location = Me.parentForm.Location
    End Sub

    Private Sub CloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Me.Close()
    End Sub

    Private Sub ErrorDisplayForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' MainForm.DoShowErrorMsg disabled the list and toolbar until this form closes.
        Me.parentForm.SetUIStatus(True)
    End Sub
End Class
