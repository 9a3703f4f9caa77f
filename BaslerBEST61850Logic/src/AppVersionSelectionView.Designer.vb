<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AppVersionSelectionView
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
		Me.uiCancel = New System.Windows.Forms.Button()
		Me.uiOK = New System.Windows.Forms.Button()
		Me.uiApplicationVersionGroup = New Basler.BESTCOMS.CustomControls.BaslerGroupBox()
		Me.uiApplicationVersion = New System.Windows.Forms.ComboBox()
		Me.uiApplicationVersionLabel = New System.Windows.Forms.Label()
		Me.uiApplicationVersionGroup.SuspendLayout()
		Me.SuspendLayout()
		'
		'uiCancel
		'
		Me.uiCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.uiCancel.Location = New System.Drawing.Point(52, 101)
		Me.uiCancel.Name = "uiCancel"
		Me.uiCancel.Size = New System.Drawing.Size(75, 23)
		Me.uiCancel.TabIndex = 23
		Me.uiCancel.Text = "Cancel"
		Me.uiCancel.UseVisualStyleBackColor = True
		'
		'uiOK
		'
		Me.uiOK.Location = New System.Drawing.Point(139, 101)
		Me.uiOK.Name = "uiOK"
		Me.uiOK.Size = New System.Drawing.Size(75, 23)
		Me.uiOK.TabIndex = 22
		Me.uiOK.Text = "OK"
		Me.uiOK.UseVisualStyleBackColor = True
		'
		'uiApplicationVersionGroup
		'
		Me.uiApplicationVersionGroup.Controls.Add(Me.uiApplicationVersion)
		Me.uiApplicationVersionGroup.Controls.Add(Me.uiApplicationVersionLabel)
		Me.uiApplicationVersionGroup.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.uiApplicationVersionGroup.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
		Me.uiApplicationVersionGroup.Location = New System.Drawing.Point(12, 12)
		Me.uiApplicationVersionGroup.Name = "uiApplicationVersionGroup"
		Me.uiApplicationVersionGroup.Size = New System.Drawing.Size(240, 78)
		Me.uiApplicationVersionGroup.TabIndex = 24
		Me.uiApplicationVersionGroup.TabStop = False
		'
		'uiApplicationVersion
		'
		Me.uiApplicationVersion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.uiApplicationVersion.FormattingEnabled = True
		Me.uiApplicationVersion.Location = New System.Drawing.Point(9, 37)
		Me.uiApplicationVersion.Name = "uiApplicationVersion"
		Me.uiApplicationVersion.Size = New System.Drawing.Size(170, 24)
		Me.uiApplicationVersion.TabIndex = 0
		'
		'uiApplicationVersionLabel
		'
		Me.uiApplicationVersionLabel.AutoSize = True
		Me.uiApplicationVersionLabel.Location = New System.Drawing.Point(6, 18)
		Me.uiApplicationVersionLabel.Name = "uiApplicationVersionLabel"
		Me.uiApplicationVersionLabel.Size = New System.Drawing.Size(124, 16)
		Me.uiApplicationVersionLabel.TabIndex = 1
		Me.uiApplicationVersionLabel.Text = "Application Version"
		'
		'AppVersionSelectionView
		'
		Me.AcceptButton = Me.uiOK
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.CancelButton = Me.uiCancel
		Me.ClientSize = New System.Drawing.Size(266, 140)
		Me.ControlBox = False
		Me.Controls.Add(Me.uiCancel)
		Me.Controls.Add(Me.uiOK)
		Me.Controls.Add(Me.uiApplicationVersionGroup)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.Name = "AppVersionSelectionView"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "Select Application Version"
		Me.uiApplicationVersionGroup.ResumeLayout(False)
		Me.uiApplicationVersionGroup.PerformLayout()
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents uiCancel As System.Windows.Forms.Button
	Friend WithEvents uiOK As System.Windows.Forms.Button
	Public WithEvents uiApplicationVersionGroup As BESTCOMS.CustomControls.BaslerGroupBox
	Friend WithEvents uiApplicationVersion As System.Windows.Forms.ComboBox
	Friend WithEvents uiApplicationVersionLabel As System.Windows.Forms.Label
End Class
