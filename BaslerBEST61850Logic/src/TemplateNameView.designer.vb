Option Strict On
Option Explicit On
Option Infer Off

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TemplateNameView
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.uiTemplateNameLabel = New System.Windows.Forms.Label()
        Me.uiTemplateName = New System.Windows.Forms.TextBox()
        Me.uiOK = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'uiTemplateNameLabel
        '
        Me.uiTemplateNameLabel.AutoSize = True
        Me.uiTemplateNameLabel.Location = New System.Drawing.Point(12, 9)
        Me.uiTemplateNameLabel.Name = "uiTemplateNameLabel"
        Me.uiTemplateNameLabel.Size = New System.Drawing.Size(82, 13)
        Me.uiTemplateNameLabel.TabIndex = 0
        Me.uiTemplateNameLabel.Text = "Template Name"
        '
        'uiTemplateName
        '
        Me.uiTemplateName.Location = New System.Drawing.Point(15, 25)
        Me.uiTemplateName.MaxLength = 32
        Me.uiTemplateName.Name = "uiTemplateName"
        Me.uiTemplateName.Size = New System.Drawing.Size(233, 20)
        Me.uiTemplateName.TabIndex = 1
        '
        'uiOK
        '
        Me.uiOK.Location = New System.Drawing.Point(82, 61)
        Me.uiOK.Name = "uiOK"
        Me.uiOK.Size = New System.Drawing.Size(75, 23)
        Me.uiOK.TabIndex = 2
        Me.uiOK.Text = "OK"
        Me.uiOK.UseVisualStyleBackColor = True
        '
        'TemplateNameView
        '
        Me.AcceptButton = Me.uiOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(260, 93)
        Me.ControlBox = False
        Me.Controls.Add(Me.uiOK)
        Me.Controls.Add(Me.uiTemplateName)
        Me.Controls.Add(Me.uiTemplateNameLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "TemplateNameView"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Enter Template Name..."
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents uiTemplateNameLabel As System.Windows.Forms.Label
    Friend WithEvents uiTemplateName As System.Windows.Forms.TextBox
    Friend WithEvents uiOK As System.Windows.Forms.Button
End Class
