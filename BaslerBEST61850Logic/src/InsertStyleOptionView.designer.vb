Option Strict On
Option Explicit On

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InsertStyleOptionView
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
        Me.components = New System.ComponentModel.Container()
        Me.uiOptionText = New System.Windows.Forms.TextBox()
        Me.uiOptionLabel = New System.Windows.Forms.Label()
        Me.uiOK = New System.Windows.Forms.Button()
        Me.uiCancel = New System.Windows.Forms.Button()
        Me.ErrorProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        CType(Me.ErrorProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'uiOptionText
        '
        Me.uiOptionText.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.uiOptionText.Location = New System.Drawing.Point(55, 25)
        Me.uiOptionText.Name = "uiOptionText"
        Me.uiOptionText.Size = New System.Drawing.Size(76, 20)
        Me.uiOptionText.TabIndex = 5
        '
        'uiOptionLabel
        '
        Me.uiOptionLabel.AutoSize = True
        Me.uiOptionLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.uiOptionLabel.Location = New System.Drawing.Point(52, 9)
        Me.uiOptionLabel.Name = "uiOptionLabel"
        Me.uiOptionLabel.Size = New System.Drawing.Size(79, 13)
        Me.uiOptionLabel.TabIndex = 4
        Me.uiOptionLabel.Text = "Option to Insert"
        '
        'uiOK
        '
        Me.uiOK.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.uiOK.Location = New System.Drawing.Point(12, 55)
        Me.uiOK.Name = "uiOK"
        Me.uiOK.Size = New System.Drawing.Size(76, 24)
        Me.uiOK.TabIndex = 6
        Me.uiOK.Text = "OK"
        Me.uiOK.UseVisualStyleBackColor = True
        '
        'uiCancel
        '
        Me.uiCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.uiCancel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.uiCancel.Location = New System.Drawing.Point(98, 55)
        Me.uiCancel.Name = "uiCancel"
        Me.uiCancel.Size = New System.Drawing.Size(76, 24)
        Me.uiCancel.TabIndex = 7
        Me.uiCancel.Text = "Cancel"
        Me.uiCancel.UseVisualStyleBackColor = True
        '
        'ErrorProvider
        '
        Me.ErrorProvider.BlinkRate = 500
        Me.ErrorProvider.ContainerControl = Me
        '
        'InsertStyleOptionView
        '
        Me.AcceptButton = Me.uiOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.uiCancel
        Me.ClientSize = New System.Drawing.Size(186, 91)
        Me.ControlBox = False
        Me.Controls.Add(Me.uiOptionText)
        Me.Controls.Add(Me.uiOptionLabel)
        Me.Controls.Add(Me.uiOK)
        Me.Controls.Add(Me.uiCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "InsertStyleOptionView"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Insert Style Option"
        CType(Me.ErrorProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents uiOptionText As System.Windows.Forms.TextBox
    Friend WithEvents uiOptionLabel As System.Windows.Forms.Label
    Friend WithEvents uiOK As System.Windows.Forms.Button
    Friend WithEvents uiCancel As System.Windows.Forms.Button
    Friend WithEvents ErrorProvider As System.Windows.Forms.ErrorProvider
End Class
