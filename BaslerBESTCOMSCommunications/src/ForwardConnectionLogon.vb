' Dialog that collects a password and, unless the constructor is told otherwise, a user name. When
' the user name is hidden, the constructor also hides its label and shrinks the form. The log-on
' handler trims and checks the input. If a required field is empty, it shows a localized warning
' and leaves the dialog open; otherwise it sets an OK result. Callers read UserName and Password
' after the dialog closes.
Imports Basler.BESTCOMS.Communications.MLString


Public Class ForwardConnectionLogon

    Private _userName As String = ""
    Private _password As String = ""
    Private _showUserName As Boolean = True
    Private _logOnButtonClicked As Boolean = False


    Sub New(Optional ByVal showUserName As Boolean = True)

        ' This call is required by the designer.
        InitializeComponent()


        ' Add any initialization after the InitializeComponent() call.
        _showUserName = showUserName
        uiUsername.CharacterCasing = CharacterCasing.Normal
        uiPassword.CharacterCasing = CharacterCasing.Normal
        uiUsername.Visible = showUserName
        uiUserNameLbl.Visible = showUserName
        ResizeForm()


    End Sub

    Public ReadOnly Property UserName() As String
        Get
            Return _userName
        End Get
    End Property

    Public ReadOnly Property Password() As String
        Get
            Return _password
        End Get
    End Property

    ''' <summary>Save user and password info and leave dialog if OK was clicked.</summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub uiLogOn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles uiLogOn.Click
        ' The trimmed values are stored before validation, so the properties can still hold this
        ' input even if the check below fails.
        _userName = uiUsername.Text.Trim
        _password = uiPassword.Text.Trim

        ' A user name is required only while its box is shown, but a password is always required.
        If (_showUserName AndAlso _userName.Length < 1) Then
            MessageBox.Show(ml_string(512, "Please enter a user name."), ml_string(512, "Please enter a user name."), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        ElseIf (_password.Length < 1) Then
            MessageBox.Show(ml_string(513, "Please enter a password."), ml_string(513, "Please enter a password."), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        ' Assigning a DialogResult closes a form that was shown with ShowDialog.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub uiCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles uiCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub ResizeForm()


        If (Not _showUserName) Then
            ' The form loses the combined height of the hidden box and label, and its width is
            ' kept. For example, a 200-high form with a 20-high box and a 13-high label becomes
            ' 167 high.
            Me.Size = New Drawing.Size(Me.Width, Me.Height - uiUsername.Height - uiUserNameLbl.Height)
        End If
    End Sub

    Private Sub ForwardConnectionLogon_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    Private Sub uiPassword_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles uiPassword.TextChanged

    End Sub
End Class
