''' <summary>
''' Collects a user name and password in a dialog, trims both, and closes with OK only once the
''' required fields are filled; callers then read them through the read-only properties. Constructor
''' options set upper-casing and whether the user name row is shown, and hiding that row shrinks the
''' form.
''' </summary>
Public Class LogonView
    Private _userName As String = ""
    Private _password As String = ""
    Private _showUserName As Boolean = True
    Private _enforceAllCaps As Boolean = False

    Public Sub New(Optional ByVal showUserName As Boolean = True, Optional ByVal enforceAllCaps As Boolean = False)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _showUserName = showUserName
        _enforceAllCaps = enforceAllCaps

        ' Upper casing converts characters as typed, so the returned password is upper case too.
        If _enforceAllCaps = True Then
            uiUsername.CharacterCasing = CharacterCasing.Upper
            uiPassword.CharacterCasing = CharacterCasing.Upper
        Else
            uiUsername.CharacterCasing = CharacterCasing.Normal
            uiPassword.CharacterCasing = CharacterCasing.Normal
        End If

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

    Private Sub uiLogOn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles uiLogOn.Click
        ' Both values are trimmed, so input of only spaces counts as empty below.
        _userName = uiUsername.Text.Trim
        _password = uiPassword.Text.Trim

        ' With the user name row hidden, an empty user name is accepted.
        If _showUserName AndAlso _userName.Length < 1 Then
            MessageBox.Show("Please enter a user name.", "Please enter a user name.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        If _password.Length < 1 Then
            MessageBox.Show("Please enter a password.", "Please enter a password.", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If

        ' After either failed check above, the dialog stays open.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub uiCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles uiCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub ResizeForm()
        If _showUserName = False Then
            ' Shrinks the height by the hidden text box and label heights, keeping the width.
            Me.Size = New System.Drawing.Size(Me.Width, Me.Height - uiUsername.Height - uiUserNameLbl.Height)
        End If
    End Sub
End Class
