' Asks for a template name that contains none of the characters in INVALIDIEDNAMECHARACERS and
' differs from the names passed in. Typing those characters is blocked, and Enter forces
' validation. The Validating handler strips any that arrived another way, rejects empty or
' duplicate results, and only then stores the name that TemplateName returns. OK hides rather than
' closes the form, so the caller can still read TemplateName, which stays Nothing until a
' validation pass succeeds.
Option Strict On
Option Explicit On
Option Infer On

Imports System.ComponentModel

Public Class TemplateNameView
    Private Const INVALIDIEDNAMECHARACERS As String = "-$ /.=<>"
    Private ReadOnly _currentNames As List(Of String)
    Private _templateName As String

    Public ReadOnly Property TemplateName As String
        Get
            Return _templateName
        End Get
    End Property

    Public Sub New(ByVal name As String,
                   ByVal templateNames As List(Of String))

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        uiTemplateName.Text = name
        _currentNames = templateNames
    End Sub

    Private Sub uiOK_Click(ByVal sender As System.Object,
                           ByVal e As System.EventArgs) Handles uiOK.Click
        Me.DialogResult = DialogResult.OK
        Me.Hide()
    End Sub


    Private Sub uiTemplateName_KeyDown(ByVal sender As Object,
                                       ByVal e As KeyEventArgs) Handles uiTemplateName.KeyDown

        If e.KeyCode = Keys.Enter Then
            Me.Validate()
        End If
    End Sub

    Private Sub uiTemplateName_KeyPress(ByVal sender As Object,
                                        ByVal e As KeyPressEventArgs) Handles uiTemplateName.KeyPress

        If INVALIDIEDNAMECHARACERS.Contains(e.KeyChar) Then
            e.Handled = True
        End If
    End Sub

    Private Sub uiTemplateName_Validating(ByVal sender As Object,
                                          ByVal e As CancelEventArgs) Handles uiTemplateName.Validating

        Dim value As String = uiTemplateName.Text

        ' Every occurrence of each forbidden character is removed, so "my-temp 1.v" becomes
        ' "mytemp1v".
        For i = 0 To INVALIDIEDNAMECHARACERS.Length - 1
            If value.Contains(INVALIDIEDNAMECHARACERS(i)) Then
                value = value.Replace(INVALIDIEDNAMECHARACERS(i), "")
            End If
        Next

        uiTemplateName.Text = value

        If value = String.Empty Then
            ' Cancelling keeps focus in the text box and leaves _templateName unchanged.
            e.Cancel = True
            Return
        End If

        ' A Nothing list skips the duplicate check; otherwise matching uses the list's default
        ' case-sensitive string equality.
        If _currentNames IsNot Nothing AndAlso _currentNames.Contains(value) Then
            e.Cancel = True
            Dim promptFormat = "A User Template with the name '{0}' already exists in the template area.  Please select a new name."
            Dim prompt = String.Format(promptFormat, value)
            MessageBox.Show(prompt, "Template Name Already Exists", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        _templateName = value

    End Sub

End Class
