<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SecureConnectionMessage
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
        Me.uiCertificateInfo = New System.Windows.Forms.RichTextBox()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.uiErrorInfo = New System.Windows.Forms.RichTextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'uiCertificateInfo
        '
        Me.uiCertificateInfo.Location = New System.Drawing.Point(12, 155)
        Me.uiCertificateInfo.Name = "uiCertificateInfo"
        Me.uiCertificateInfo.Size = New System.Drawing.Size(349, 309)
        Me.uiCertificateInfo.TabIndex = 3
        Me.uiCertificateInfo.Text = ""
        '
        'TextBox1
        '
        Me.TextBox1.BackColor = System.Drawing.SystemColors.Control
        Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox1.Location = New System.Drawing.Point(12, 80)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(349, 13)
        Me.TextBox1.TabIndex = 4
        '
        'uiErrorInfo
        '
        Me.uiErrorInfo.BackColor = System.Drawing.SystemColors.Control
        Me.uiErrorInfo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.uiErrorInfo.Location = New System.Drawing.Point(12, 3)
        Me.uiErrorInfo.Name = "uiErrorInfo"
        Me.uiErrorInfo.Size = New System.Drawing.Size(349, 146)
        Me.uiErrorInfo.TabIndex = 5
        Me.uiErrorInfo.Text = ""
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(12, 470)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(82, 23)
        Me.Button1.TabIndex = 6
        Me.Button1.Text = "Temporarily"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(117, 470)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(81, 23)
        Me.Button2.TabIndex = 7
        Me.Button2.Text = "Permanently"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(220, 470)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(78, 23)
        Me.Button3.TabIndex = 8
        Me.Button3.Text = "Reject"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'SecureConnectionMessage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(396, 505)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.uiErrorInfo)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.uiCertificateInfo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "SecureConnectionMessage"
        Me.ShowIcon = False
        Me.Text = "SecurityMessage"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents uiCertificateInfo As System.Windows.Forms.RichTextBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents uiErrorInfo As System.Windows.Forms.RichTextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
End Class
