''' <summary>
''' Fills the product and version labels from the running assembly's information on load, and only
''' hides the form when Close is clicked.
''' </summary>
Public Class AboutForm

    Private Sub AboutForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.ProductLabel.Text = My.Application.Info.ProductName
        Me.VersionLabel.Text = "Version " + My.Application.Info.Version.ToString
    End Sub

    Private Sub CloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Me.Hide()
    End Sub
End Class
