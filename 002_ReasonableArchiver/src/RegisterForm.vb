' Shows the registration state and accepts a registration code. The two-argument constructor
' stores the registered and expired flags, then fills the message boxes and shows or hides
' controls to match. Typing a code enables the register button. A valid code is saved under the
' application title in the per-user settings store, and the form then switches to its registered
' look. The try button only hides the form, so the same instance can be shown again.
Imports System.Windows.Forms

Public Class RegisterForm

#Region "Members"
    ''' <summary>
    ''' Set only by the two-argument constructor. The parameterless one leaves both False and never
    ''' runs initailizeUI.
    ''' </summary>
    Private isRegistered As Boolean
    Private isExpired As Boolean
    Private Const expiredMessage As String = " However, your 30-day trial period is expired.  If you are satified with the product, please purchase a license to activate full functionality."
    Private Const tryMessage As String = " The trial period is 30 days counting from the first launch day. After this period, limitations on functionalities will be applied."
    Private Const registerMessage As String = "Your copy of Archiver has not been registered yet, please enter your registration information."
    Private Const registeredMessage As String = "Thank you very much for using Archiver."

    Private limitationMessage As String = "Limition on expiry:" + Environment.NewLine + "- Any single file in archive cannot exceed the size of 600MB" + Environment.NewLine + _
    "- Any single archive cannot contain more than 3000 files"

    Private freeTrialMessage As String = "30-day trial period:" + Environment.NewLine + _
    "- UNLIMITED functionality"

#End Region

#Region "User Interface related"
    Private Sub homepageLinkLabel_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles homepageLinkLabel.LinkClicked
        Process.Start("http://archiver.cyrilio.example/")
    End Sub

    Private Sub contactUsLinkLabel_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles contactUsLinkLabel.LinkClicked
        Process.Start("mailto:archiver@cyrilio.example")
    End Sub
    Private Sub setRegMessage()
        Me.registerMessageTextBox.Text = RegisterForm.registeredMessage
        Me.regCodeTextBox.Enabled = False
        Me.regCodeTextBox.Text = "Registered"
        ' This line must come after the Text assignment above. That assignment raises TextChanged,
        ' whose handler re-enables the button for non-empty text.
        Me.registerButton.Enabled = False
        Me.tryButton.Text = "Ok"
    End Sub
    ''' <summary>
    ''' Appends a sentence to the designer text of messageTextBox, so a second call would repeat it.
    ''' The expired case is tested first because the plain unregistered branch would also match it.
    ''' </summary>
    Private Sub initailizeUI()
        'set register messages
        If ((Not Me.isRegistered) And (Me.isExpired)) Then
            Me.messageTextBox.Text = Me.messageTextBox.Text + RegisterForm.expiredMessage
            Me.registerMessageTextBox.Text = RegisterForm.registerMessage
        ElseIf (Not Me.isRegistered) Then
            Me.messageTextBox.Text = Me.messageTextBox.Text + RegisterForm.tryMessage
            Me.registerMessageTextBox.Text = RegisterForm.registerMessage
        Else
            Me.setRegMessage()
        End If
        Me.FreeTrialMessageTextBox.Text = Me.freeTrialMessage
        Me.FreeTrialMessageTextBox.Visible = Not Me.isRegistered

        Me.TrialLimitationTextBox.Text = Me.limitationMessage
        Me.TrialLimitationTextBox.Visible = Not Me.isRegistered

    End Sub
#End Region

    Public Sub New(ByVal _isRegistered As Boolean, ByVal _isExpired As Boolean)
        ' Runs InitializeComponent first, so the controls exist before initailizeUI uses them.
        Me.New()
        Me.isRegistered = _isRegistered
        Me.isExpired = _isExpired
        Me.initailizeUI()
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub tryButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tryButton.Click
        Me.Hide()
    End Sub


    Private Sub registerButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles registerButton.Click
        Dim inputCode As String = Me.regCodeTextBox.Text

        Dim reg As New CRegCode
        ' The length check keeps Substring from throwing. For example, a 5-character entry goes
        ' straight to the error box. The code's first eight characters are passed along with the
        ' whole code.
        If inputCode.Length >= 8 AndAlso reg.isValRegCode(inputCode.Substring(0, 8), inputCode) Then
            ' Written only after validation passes, to section Reg, key RegCode.
            SaveSetting(My.Application.Info.Title, "Reg", "RegCode", inputCode)
            Me.setRegMessage()
        Else
            MsgBox("Invalid code is entered, please check again", MsgBoxStyle.Exclamation, "Invalid Code")
        End If
    End Sub



    Private Sub regCodeTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles regCodeTextBox.TextChanged
        If Me.regCodeTextBox.Text.Length > 0 Then
            Me.registerButton.Enabled = True
        Else
            Me.registerButton.Enabled = False
        End If

    End Sub

    Private Sub buyButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buyButton.Click
        Process.Start("http://archiver.cyrilio.example/Buy.aspx")
    End Sub


End Class
