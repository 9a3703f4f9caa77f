<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Deadband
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Deadband))
        Me.gbDBInfo = New System.Windows.Forms.GroupBox()
        Me.btnSetValue = New System.Windows.Forms.Button()
        Me.lblNewValue = New System.Windows.Forms.Label()
        Me.spnDBValue = New DevExpress.XtraEditors.SpinEdit()
        Me.lblSDName = New System.Windows.Forms.Label()
        Me.lstSelectedDB = New DevExpress.XtraEditors.ListBoxControl()
        Me.lblSelectedDB = New System.Windows.Forms.Label()
        Me.cboDO = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblDOName = New System.Windows.Forms.Label()
        Me.cboSD = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnUpdateDB = New System.Windows.Forms.Button()
        Me.gbFilter = New System.Windows.Forms.GroupBox()
        Me.lblLN = New System.Windows.Forms.Label()
        Me.lblLDeviceInst = New System.Windows.Forms.Label()
        Me.txtLDeviceInst = New DevExpress.XtraEditors.TextEdit()
        Me.txtLN = New DevExpress.XtraEditors.TextEdit()
        Me.gbDBInfo.SuspendLayout()
        CType(Me.spnDBValue.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lstSelectedDB, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboDO.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboSD.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbFilter.SuspendLayout()
        CType(Me.txtLDeviceInst.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLN.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbDBInfo
        '
        Me.gbDBInfo.Controls.Add(Me.gbFilter)
        Me.gbDBInfo.Controls.Add(Me.btnSetValue)
        Me.gbDBInfo.Controls.Add(Me.lblNewValue)
        Me.gbDBInfo.Controls.Add(Me.spnDBValue)
        Me.gbDBInfo.Controls.Add(Me.lstSelectedDB)
        Me.gbDBInfo.Controls.Add(Me.lblSelectedDB)
        Me.gbDBInfo.Location = New System.Drawing.Point(12, 54)
        Me.gbDBInfo.Name = "gbDBInfo"
        Me.gbDBInfo.Size = New System.Drawing.Size(599, 232)
        Me.gbDBInfo.TabIndex = 4
        Me.gbDBInfo.TabStop = False
        Me.gbDBInfo.Text = "Deadband Information"
        '
        'btnSetValue
        '
        Me.btnSetValue.Location = New System.Drawing.Point(518, 193)
        Me.btnSetValue.Name = "btnSetValue"
        Me.btnSetValue.Size = New System.Drawing.Size(75, 24)
        Me.btnSetValue.TabIndex = 5
        Me.btnSetValue.Text = "Apply"
        Me.btnSetValue.UseVisualStyleBackColor = True
        '
        'lblNewValue
        '
        Me.lblNewValue.AutoSize = True
        Me.lblNewValue.Location = New System.Drawing.Point(324, 170)
        Me.lblNewValue.Name = "lblNewValue"
        Me.lblNewValue.Size = New System.Drawing.Size(59, 13)
        Me.lblNewValue.TabIndex = 3
        Me.lblNewValue.Text = "New Value"
        '
        'spnDBValue
        '
        Me.spnDBValue.EditValue = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.spnDBValue.Location = New System.Drawing.Point(389, 167)
        Me.spnDBValue.Name = "spnDBValue"
        Me.spnDBValue.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.spnDBValue.Properties.IsFloatValue = False
        Me.spnDBValue.Properties.Mask.EditMask = "d"
        Me.spnDBValue.Properties.MaxValue = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.spnDBValue.Properties.MinValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.spnDBValue.Size = New System.Drawing.Size(204, 20)
        Me.spnDBValue.TabIndex = 4
        '
        'lblSDName
        '
        Me.lblSDName.AutoSize = True
        Me.lblSDName.Location = New System.Drawing.Point(6, 54)
        Me.lblSDName.Name = "lblSDName"
        Me.lblSDName.Size = New System.Drawing.Size(53, 13)
        Me.lblSDName.TabIndex = 1
        Me.lblSDName.Text = "SD Name"
        '
        'lstSelectedDB
        '
        Me.lstSelectedDB.HorizontalScrollbar = True
        Me.lstSelectedDB.Location = New System.Drawing.Point(345, 27)
        Me.lstSelectedDB.Name = "lstSelectedDB"
        Me.lstSelectedDB.SelectionMode = System.Windows.Forms.SelectionMode.None
        Me.lstSelectedDB.Size = New System.Drawing.Size(248, 133)
        Me.lstSelectedDB.TabIndex = 2
        '
        'lblSelectedDB
        '
        Me.lblSelectedDB.AutoSize = True
        Me.lblSelectedDB.Location = New System.Drawing.Point(348, 12)
        Me.lblSelectedDB.Name = "lblSelectedDB"
        Me.lblSelectedDB.Size = New System.Drawing.Size(107, 13)
        Me.lblSelectedDB.TabIndex = 1
        Me.lblSelectedDB.Text = "Selected Deadbands"
        '
        'cboDO
        '
        Me.cboDO.Location = New System.Drawing.Point(99, 23)
        Me.cboDO.Name = "cboDO"
        Me.cboDO.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboDO.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cboDO.Size = New System.Drawing.Size(172, 20)
        Me.cboDO.TabIndex = 2
        '
        'lblDOName
        '
        Me.lblDOName.AutoSize = True
        Me.lblDOName.Location = New System.Drawing.Point(6, 26)
        Me.lblDOName.Name = "lblDOName"
        Me.lblDOName.Size = New System.Drawing.Size(54, 13)
        Me.lblDOName.TabIndex = 0
        Me.lblDOName.Text = "DO Name"
        '
        'cboSD
        '
        Me.cboSD.Location = New System.Drawing.Point(99, 51)
        Me.cboSD.Name = "cboSD"
        Me.cboSD.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboSD.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cboSD.Size = New System.Drawing.Size(172, 20)
        Me.cboSD.TabIndex = 3
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(12, 292)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 24)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnUpdateDB
        '
        Me.btnUpdateDB.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnUpdateDB.Location = New System.Drawing.Point(496, 292)
        Me.btnUpdateDB.Name = "btnUpdateDB"
        Me.btnUpdateDB.Size = New System.Drawing.Size(115, 24)
        Me.btnUpdateDB.TabIndex = 6
        Me.btnUpdateDB.Text = "Update Deadbands"
        Me.btnUpdateDB.UseVisualStyleBackColor = True
        '
        'gbFilter
        '
        Me.gbFilter.Controls.Add(Me.lblDOName)
        Me.gbFilter.Controls.Add(Me.cboSD)
        Me.gbFilter.Controls.Add(Me.cboDO)
        Me.gbFilter.Controls.Add(Me.lblSDName)
        Me.gbFilter.Location = New System.Drawing.Point(6, 27)
        Me.gbFilter.Name = "gbFilter"
        Me.gbFilter.Size = New System.Drawing.Size(294, 100)
        Me.gbFilter.TabIndex = 0
        Me.gbFilter.TabStop = False
        Me.gbFilter.Text = "Filter Deadbands"
        '
        'lblLN
        '
        Me.lblLN.AutoSize = True
        Me.lblLN.Location = New System.Drawing.Point(172, 36)
        Me.lblLN.Name = "lblLN"
        Me.lblLN.Size = New System.Drawing.Size(70, 13)
        Me.lblLN.TabIndex = 2
        Me.lblLN.Text = "Logical Node"
        '
        'lblLDeviceInst
        '
        Me.lblLDeviceInst.AutoSize = True
        Me.lblLDeviceInst.Location = New System.Drawing.Point(172, 9)
        Me.lblLDeviceInst.Name = "lblLDeviceInst"
        Me.lblLDeviceInst.Size = New System.Drawing.Size(67, 13)
        Me.lblLDeviceInst.TabIndex = 0
        Me.lblLDeviceInst.Text = "LDevice Inst"
        '
        'txtLDeviceInst
        '
        Me.txtLDeviceInst.Location = New System.Drawing.Point(248, 5)
        Me.txtLDeviceInst.Name = "txtLDeviceInst"
        Me.txtLDeviceInst.Properties.ReadOnly = True
        Me.txtLDeviceInst.Size = New System.Drawing.Size(172, 20)
        Me.txtLDeviceInst.TabIndex = 1
        '
        'txtLN
        '
        Me.txtLN.Location = New System.Drawing.Point(248, 33)
        Me.txtLN.Name = "txtLN"
        Me.txtLN.Properties.ReadOnly = True
        Me.txtLN.Size = New System.Drawing.Size(172, 20)
        Me.txtLN.TabIndex = 3
        '
        'Deadband
        '
        Me.AcceptButton = Me.btnUpdateDB
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(623, 329)
        Me.Controls.Add(Me.lblLN)
        Me.Controls.Add(Me.lblLDeviceInst)
        Me.Controls.Add(Me.txtLDeviceInst)
        Me.Controls.Add(Me.txtLN)
        Me.Controls.Add(Me.gbDBInfo)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnUpdateDB)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Deadband"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Edit Deadband"
        Me.gbDBInfo.ResumeLayout(False)
        Me.gbDBInfo.PerformLayout()
        CType(Me.spnDBValue.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lstSelectedDB, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboDO.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboSD.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbFilter.ResumeLayout(False)
        Me.gbFilter.PerformLayout()
        CType(Me.txtLDeviceInst.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLN.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents gbDBInfo As System.Windows.Forms.GroupBox
    Friend WithEvents lstSelectedDB As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents lblSelectedDB As System.Windows.Forms.Label
    Friend WithEvents cboDO As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lblDOName As System.Windows.Forms.Label
    Friend WithEvents cboSD As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnUpdateDB As System.Windows.Forms.Button
    Friend WithEvents lblSDName As System.Windows.Forms.Label
    Friend WithEvents lblNewValue As System.Windows.Forms.Label
    Friend WithEvents spnDBValue As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents btnSetValue As System.Windows.Forms.Button
    Friend WithEvents gbFilter As System.Windows.Forms.GroupBox
    Friend WithEvents lblLN As System.Windows.Forms.Label
    Friend WithEvents lblLDeviceInst As System.Windows.Forms.Label
    Friend WithEvents txtLDeviceInst As DevExpress.XtraEditors.TextEdit
    Friend WithEvents txtLN As DevExpress.XtraEditors.TextEdit
End Class
