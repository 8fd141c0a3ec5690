' Displays a list of file names in a trial notice. The constructor joins the names into one
' string, and Load later copies it into the text box. The link label carries two links, and a
' click opens whichever link's data is set.
Imports System.Windows.Forms
Public Class trialVersionMessage

#Region "Member variable"
    Private fileList As String
#End Region

#Region "UI"
    Private Sub trialVersionMessage_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.FileListTextBox.Text = Me.fileList
    End Sub
#End Region

    Public Sub New(ByVal _fileList() As String)
        Me.New()
        Dim file As String
        For Each file In _fileList
            ' Each name is preceded by a newline, so {"a","b"} shows a blank first line, then a,
            ' then b.
            Me.fileList = Me.fileList + Environment.NewLine + file
        Next
        Me.LinkLabel1.Links(0).LinkData = "Register"
        ' Adds a second link that covers the whole label text.
        Me.LinkLabel1.Links.Add(0, Me.LinkLabel1.Text.Length, "http://archiver.cyrilio.example/Buy.aspx")
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Hide()
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Dim linkToVisit As String = CType(e.Link.LinkData, String)

        If Not linkToVisit Is Nothing Then
            System.Diagnostics.Process.Start(linkToVisit)
        End If
    End Sub
End Class
