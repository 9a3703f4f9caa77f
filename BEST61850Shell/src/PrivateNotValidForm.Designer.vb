<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PrivateNotValidForm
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PrivateNotValidForm))
        Me.lblExtRefNotFound = New System.Windows.Forms.Label
        Me.btnOpenFile = New System.Windows.Forms.Button
        Me.btnContinue = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.lstCIDToAdd = New DevExpress.XtraEditors.ListBoxControl
        Me.ToolTipController1 = New DevExpress.Utils.ToolTipController(Me.components)
        Me.lstCIDNeeded = New DevExpress.XtraEditors.ListBoxControl
        Me.btnRemove = New System.Windows.Forms.Button
        CType(Me.lstCIDToAdd, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lstCIDNeeded, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblExtRefNotFound
        '
        Me.lblExtRefNotFound.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblExtRefNotFound.Location = New System.Drawing.Point(0, 0)
        Me.lblExtRefNotFound.Name = "lblExtRefNotFound"
        Me.lblExtRefNotFound.Padding = New System.Windows.Forms.Padding(10, 0, 10, 0)
        Me.lblExtRefNotFound.Size = New System.Drawing.Size(432, 69)
        Me.lblExtRefNotFound.TabIndex = 0
        Me.lblExtRefNotFound.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnOpenFile
        '
        Me.btnOpenFile.Location = New System.Drawing.Point(343, 175)
        Me.btnOpenFile.Name = "btnOpenFile"
        Me.btnOpenFile.Size = New System.Drawing.Size(75, 23)
        Me.btnOpenFile.TabIndex = 4
        Me.btnOpenFile.Text = "Add SCL"
        Me.btnOpenFile.UseVisualStyleBackColor = True
        '
        'btnContinue
        '
        Me.btnContinue.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnContinue.Location = New System.Drawing.Point(343, 266)
        Me.btnContinue.Name = "btnContinue"
        Me.btnContinue.Size = New System.Drawing.Size(75, 23)
        Me.btnContinue.TabIndex = 6
        Me.btnContinue.Text = "Continue"
        Me.btnContinue.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(13, 266)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lstCIDToAdd
        '
        Me.lstCIDToAdd.HorizontalScrollbar = True
        Me.lstCIDToAdd.Location = New System.Drawing.Point(218, 74)
        Me.lstCIDToAdd.Name = "lstCIDToAdd"
        Me.lstCIDToAdd.Size = New System.Drawing.Size(200, 95)
        Me.lstCIDToAdd.SortOrder = System.Windows.Forms.SortOrder.Ascending
        Me.lstCIDToAdd.TabIndex = 2
        Me.lstCIDToAdd.ToolTipController = Me.ToolTipController1
        '
        'ToolTipController1
        '
        '
        'lstCIDNeeded
        '
        Me.lstCIDNeeded.Location = New System.Drawing.Point(12, 74)
        Me.lstCIDNeeded.Name = "lstCIDNeeded"
        Me.lstCIDNeeded.SelectionMode = System.Windows.Forms.SelectionMode.None
        Me.lstCIDNeeded.Size = New System.Drawing.Size(200, 95)
        Me.lstCIDNeeded.SortOrder = System.Windows.Forms.SortOrder.Ascending
        Me.lstCIDNeeded.TabIndex = 1
        '
        'btnRemove
        '
        Me.btnRemove.Location = New System.Drawing.Point(218, 175)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(102, 23)
        Me.btnRemove.TabIndex = 3
        Me.btnRemove.Text = "Remove Selected"
        Me.btnRemove.UseVisualStyleBackColor = True
        '
        'PrivateNotValidForm
        '
        Me.AcceptButton = Me.btnContinue
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(432, 312)
        Me.Controls.Add(Me.btnRemove)
        Me.Controls.Add(Me.lstCIDNeeded)
        Me.Controls.Add(Me.lstCIDToAdd)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnContinue)
        Me.Controls.Add(Me.btnOpenFile)
        Me.Controls.Add(Me.lblExtRefNotFound)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(438, 336)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(438, 336)
        Me.Name = "PrivateNotValidForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Missing External References"
        CType(Me.lstCIDToAdd, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lstCIDNeeded, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblExtRefNotFound As System.Windows.Forms.Label
    Friend WithEvents btnOpenFile As System.Windows.Forms.Button
    Friend WithEvents btnContinue As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lstCIDToAdd As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents lstCIDNeeded As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents ToolTipController1 As DevExpress.Utils.ToolTipController
End Class
