''' <summary>
''' Forwards clicks on the uiOK and uiCancel controls as the OKButtonClicked and CancelButtonClicked
''' events, passing the original sender and arguments through unchanged, so subscribers can react
''' without handling the controls themselves.
''' </summary>
Public Class TemplateSelectionView
    Public Event OKButtonClicked(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event CancelButtonClicked(ByVal sender As Object, ByVal e As System.EventArgs)

    Private Sub uiOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles uiOK.Click
        RaiseEvent OKButtonClicked(sender, e)
    End Sub

    Private Sub uiCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles uiCancel.Click
        RaiseEvent CancelButtonClicked(sender, e)
    End Sub
End Class
