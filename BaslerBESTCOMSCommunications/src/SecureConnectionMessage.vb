''' <summary>
''' Each of the three buttons records a choice in buttonResult and sets DialogResult to OK. Callers
''' must read buttonResult to tell the choices apart. If the form closes without a button click,
''' buttonResult keeps its initial Reject value.
''' </summary>
Public Class SecureConnectionMessage

    Public Enum ButtonSelect
        Temporarily
        Permanently
        Reject
    End Enum

    Public buttonResult As ButtonSelect = ButtonSelect.Reject

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        buttonResult = ButtonSelect.Temporarily
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        buttonResult = ButtonSelect.Permanently
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub Button3_Click(sender As System.Object, e As System.EventArgs) Handles Button3.Click
        buttonResult = ButtonSelect.Reject
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub
End Class
