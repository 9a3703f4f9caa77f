<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class TemplateSelectionView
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
        Me.uiStyleNumberGroup = New Basler.BESTCOMS.CustomControls.BaslerGroupBox()
        Me.uiDeviceLabel = New Basler.BESTCOMS.CustomControls.BaslerLabel()
        Me.uiStyleOptionsGroup = New Basler.BESTCOMS.CustomControls.BaslerGroupBox()
        Me.uiStyleOptionsList = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.uiOK = New System.Windows.Forms.Button()
        Me.uiCancel = New System.Windows.Forms.Button()
        Me.uiApplicationVersionGroup = New Basler.BESTCOMS.CustomControls.BaslerGroupBox()
        Me.uiApplicationVersion = New System.Windows.Forms.ComboBox()
        Me.uiApplicationVersionLabel = New System.Windows.Forms.Label()
        Me.InsertOptionContextMenu = New System.Windows.Forms.ContextMenu()
        Me.InsertOptionMenuItem = New System.Windows.Forms.MenuItem()
        Me.uiStyleNumberGroup.SuspendLayout()
        Me.uiStyleOptionsGroup.SuspendLayout()
        Me.uiApplicationVersionGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'uiStyleNumberGroup
        '
        Me.uiStyleNumberGroup.Controls.Add(Me.uiDeviceLabel)
        Me.uiStyleNumberGroup.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.uiStyleNumberGroup.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.uiStyleNumberGroup.Location = New System.Drawing.Point(12, 12)
        Me.uiStyleNumberGroup.Name = "uiStyleNumberGroup"
        Me.uiStyleNumberGroup.Size = New System.Drawing.Size(674, 60)
        Me.uiStyleNumberGroup.TabIndex = 2
        Me.uiStyleNumberGroup.TabStop = False
        Me.uiStyleNumberGroup.Text = "{0} Style Number"
        '
        'uiDeviceLabel
        '
        Me.uiDeviceLabel.AutoSize = True
        Me.uiDeviceLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.uiDeviceLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.uiDeviceLabel.Location = New System.Drawing.Point(12, 28)
        Me.uiDeviceLabel.Name = "uiDeviceLabel"
        Me.uiDeviceLabel.Size = New System.Drawing.Size(134, 20)
        Me.uiDeviceLabel.TabIndex = 0
        Me.uiDeviceLabel.Text = "<Device Name>"
        '
        'uiStyleOptionsGroup
        '
        Me.uiStyleOptionsGroup.Controls.Add(Me.uiStyleOptionsList)
        Me.uiStyleOptionsGroup.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.uiStyleOptionsGroup.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.uiStyleOptionsGroup.Location = New System.Drawing.Point(12, 78)
        Me.uiStyleOptionsGroup.Name = "uiStyleOptionsGroup"
        Me.uiStyleOptionsGroup.Size = New System.Drawing.Size(376, 205)
        Me.uiStyleOptionsGroup.TabIndex = 3
        Me.uiStyleOptionsGroup.TabStop = False
        '
        'uiStyleOptionsList
        '
        Me.uiStyleOptionsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.uiStyleOptionsList.Location = New System.Drawing.Point(12, 24)
        Me.uiStyleOptionsList.MultiSelect = False
        Me.uiStyleOptionsList.Name = "uiStyleOptionsList"
        Me.uiStyleOptionsList.Size = New System.Drawing.Size(347, 170)
        Me.uiStyleOptionsList.TabIndex = 0
        Me.uiStyleOptionsList.TabStop = False
        Me.uiStyleOptionsList.UseCompatibleStateImageBehavior = False
        Me.uiStyleOptionsList.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = ""
        Me.ColumnHeader1.Width = 40
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Description"
        Me.ColumnHeader2.Width = 300
        '
        'uiOK
        '
        Me.uiOK.Location = New System.Drawing.Point(611, 249)
        Me.uiOK.Name = "uiOK"
        Me.uiOK.Size = New System.Drawing.Size(75, 23)
        Me.uiOK.TabIndex = 20
        Me.uiOK.Text = "OK"
        Me.uiOK.UseVisualStyleBackColor = True
        '
        'uiCancel
        '
        Me.uiCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.uiCancel.Location = New System.Drawing.Point(524, 249)
        Me.uiCancel.Name = "uiCancel"
        Me.uiCancel.Size = New System.Drawing.Size(75, 23)
        Me.uiCancel.TabIndex = 21
        Me.uiCancel.Text = "Cancel"
        Me.uiCancel.UseVisualStyleBackColor = True
        '
        'uiApplicationVersionGroup
        '
        Me.uiApplicationVersionGroup.Controls.Add(Me.uiApplicationVersion)
        Me.uiApplicationVersionGroup.Controls.Add(Me.uiApplicationVersionLabel)
        Me.uiApplicationVersionGroup.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.uiApplicationVersionGroup.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.uiApplicationVersionGroup.Location = New System.Drawing.Point(394, 78)
        Me.uiApplicationVersionGroup.Name = "uiApplicationVersionGroup"
        Me.uiApplicationVersionGroup.Size = New System.Drawing.Size(240, 142)
        Me.uiApplicationVersionGroup.TabIndex = 22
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
        'InsertOptionContextMenu
        '
        Me.InsertOptionContextMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.InsertOptionMenuItem})
        '
        'InsertOptionMenuItem
        '
        Me.InsertOptionMenuItem.Index = 0
        Me.InsertOptionMenuItem.Text = "Insert Style Option"
        '
        'TemplateSelectionView
        '
        Me.AcceptButton = Me.uiOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.uiCancel
        Me.ClientSize = New System.Drawing.Size(700, 312)
        Me.ControlBox = False
        Me.Controls.Add(Me.uiApplicationVersionGroup)
        Me.Controls.Add(Me.uiCancel)
        Me.Controls.Add(Me.uiOK)
        Me.Controls.Add(Me.uiStyleOptionsGroup)
        Me.Controls.Add(Me.uiStyleNumberGroup)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "TemplateSelectionView"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "{0} BEST61850™ Template Selection"
        Me.uiStyleNumberGroup.ResumeLayout(False)
        Me.uiStyleNumberGroup.PerformLayout()
        Me.uiStyleOptionsGroup.ResumeLayout(False)
        Me.uiApplicationVersionGroup.ResumeLayout(False)
        Me.uiApplicationVersionGroup.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents uiStyleNumberGroup As Basler.BESTCOMS.CustomControls.BaslerGroupBox
    Public WithEvents uiDeviceLabel As Basler.BESTCOMS.CustomControls.BaslerLabel
    Public WithEvents uiStyleOptionsGroup As Basler.BESTCOMS.CustomControls.BaslerGroupBox
    Friend WithEvents uiOK As System.Windows.Forms.Button
    Friend WithEvents uiStyleOptionsList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents uiCancel As System.Windows.Forms.Button
    Public WithEvents uiApplicationVersionGroup As Basler.BESTCOMS.CustomControls.BaslerGroupBox
    Friend WithEvents uiApplicationVersionLabel As System.Windows.Forms.Label
    Friend WithEvents uiApplicationVersion As System.Windows.Forms.ComboBox
    Friend WithEvents InsertOptionContextMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents InsertOptionMenuItem As System.Windows.Forms.MenuItem
End Class
