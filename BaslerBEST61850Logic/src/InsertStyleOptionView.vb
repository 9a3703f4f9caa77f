' Prompts for one option from a caller-supplied list: keystrokes are limited to letters, digits
' and control keys, the text length is capped, and only text that exactly equals a list entry
' closes the dialog with an OK result. The caller then reads EnteredOption.
Option Strict On
Option Explicit On
Option Infer On

Public Class InsertStyleOptionView
    Private ReadOnly _validOptions As List(Of String)

    Public ReadOnly Property EnteredOption As String
        Get
            Return uiOptionText.Text
        End Get
    End Property

    Public Sub New(ByVal validOptions As List(Of String))

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _validOptions = validOptions
    End Sub

    Private Sub InsertStyleOptionView_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' An empty list leaves MaxLength at its designer value; otherwise the first entry's length
        ' is the cap, e.g. "AB12" allows four characters.
        If _validOptions.Count > 0 Then
            uiOptionText.MaxLength = _validOptions(0).Length
        End If

    End Sub

    Private Sub uiOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles uiOK.Click

        ' List Contains uses case-sensitive equality, so "ab" does not match "AB".
        If _validOptions.Contains(uiOptionText.Text) Then
            ErrorProvider.SetError(uiOptionText, "")
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            ErrorProvider.SetError(uiOptionText, "")
            ErrorProvider.SetError(uiOptionText, "Invalid Option")
        End If

    End Sub

    Private Sub uiOptionText_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles uiOptionText.KeyPress

        If Not (e.KeyChar.ToString.ToUpper Like "[A-Z]") Then
            If (Char.IsDigit(e.KeyChar) Or Char.IsControl(e.KeyChar)) Then
                If e.KeyChar = Chr(Keys.Return) Then
                    e.Handled = True
                End If
            Else
                e.Handled = True
            End If
        End If

    End Sub

End Class
