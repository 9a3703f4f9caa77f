<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PublishedGoose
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PublishedGoose))
        Me.txtGSEControlName = New DevExpress.XtraEditors.TextEdit()
        Me.spnGSEVLanPriority = New DevExpress.XtraEditors.SpinEdit()
        Me.txtGSEVLanID = New DevExpress.XtraEditors.TextEdit()
        Me.txtGSEMacAddress = New DevExpress.XtraEditors.TextEdit()
        Me.txtGSEControlAppID = New DevExpress.XtraEditors.TextEdit()
        Me.cboGSEControlDatSet = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.spnGSEMaxTime = New DevExpress.XtraEditors.SpinEdit()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.LayoutConverter1 = New DevExpress.XtraLayout.Converter.LayoutConverter(Me.components)
        Me.LayoutConverter2 = New DevExpress.XtraLayout.Converter.LayoutConverter(Me.components)
        Me.GroupControl1 = New DevExpress.XtraEditors.GroupControl()
        Me.spnGSEControlConfRev = New DevExpress.XtraEditors.SpinEdit()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.txtGSEControlGoID = New DevExpress.XtraEditors.TextEdit()
        Me.btnAddDataset = New System.Windows.Forms.Button()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.lblDataset = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl4 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        CType(Me.txtGSEControlName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spnGSEVLanPriority.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGSEVLanID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGSEMacAddress.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGSEControlAppID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboGSEControlDatSet.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spnGSEMaxTime.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupControl1.SuspendLayout()
        CType(Me.spnGSEControlConfRev.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGSEControlGoID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtGSEControlName
        '
        Me.txtGSEControlName.Location = New System.Drawing.Point(127, 12)
        Me.txtGSEControlName.Name = "txtGSEControlName"
        Me.txtGSEControlName.Properties.Mask.EditMask = "\w{1,64}"
        Me.txtGSEControlName.Properties.Mask.IgnoreMaskBlank = False
        Me.txtGSEControlName.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtGSEControlName.Size = New System.Drawing.Size(204, 20)
        Me.txtGSEControlName.TabIndex = 1
        '
        'spnGSEVLanPriority
        '
        Me.spnGSEVLanPriority.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.spnGSEVLanPriority.Location = New System.Drawing.Point(127, 208)
        Me.spnGSEVLanPriority.Name = "spnGSEVLanPriority"
        Me.spnGSEVLanPriority.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.spnGSEVLanPriority.Properties.IsFloatValue = False
        Me.spnGSEVLanPriority.Properties.Mask.EditMask = "d"
        Me.spnGSEVLanPriority.Properties.MaxValue = New Decimal(New Integer() {7, 0, 0, 0})
        Me.spnGSEVLanPriority.Size = New System.Drawing.Size(204, 20)
        Me.spnGSEVLanPriority.TabIndex = 16
        '
        'txtGSEVLanID
        '
        Me.txtGSEVLanID.Location = New System.Drawing.Point(127, 180)
        Me.txtGSEVLanID.Name = "txtGSEVLanID"
        Me.txtGSEVLanID.Properties.Mask.EditMask = "[0-9A-F]{1}|[1-9A-F]{1}[0-9A-F]{1}|[1-9A-F]{1}[0-9A-F]{1}[0-9A-F]{1}"
        Me.txtGSEVLanID.Properties.Mask.IgnoreMaskBlank = False
        Me.txtGSEVLanID.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtGSEVLanID.Size = New System.Drawing.Size(204, 20)
        Me.txtGSEVLanID.TabIndex = 14
        '
        'txtGSEMacAddress
        '
        Me.txtGSEMacAddress.Location = New System.Drawing.Point(127, 152)
        Me.txtGSEMacAddress.Name = "txtGSEMacAddress"
        Me.txtGSEMacAddress.Properties.Mask.EditMask = "01-0C-CD-01-0[01]-[0-9A-F]{2}"
        Me.txtGSEMacAddress.Properties.Mask.IgnoreMaskBlank = False
        Me.txtGSEMacAddress.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtGSEMacAddress.Size = New System.Drawing.Size(204, 20)
        Me.txtGSEMacAddress.TabIndex = 12
        '
        'txtGSEControlAppID
        '
        Me.txtGSEControlAppID.Location = New System.Drawing.Point(127, 96)
        Me.txtGSEControlAppID.Name = "txtGSEControlAppID"
        Me.txtGSEControlAppID.Properties.Mask.EditMask = "[0-3][0-9A-F]{3}"
        Me.txtGSEControlAppID.Properties.Mask.IgnoreMaskBlank = False
        Me.txtGSEControlAppID.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtGSEControlAppID.Size = New System.Drawing.Size(204, 20)
        Me.txtGSEControlAppID.TabIndex = 8
        '
        'cboGSEControlDatSet
        '
        Me.cboGSEControlDatSet.Location = New System.Drawing.Point(127, 40)
        Me.cboGSEControlDatSet.Name = "cboGSEControlDatSet"
        Me.cboGSEControlDatSet.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboGSEControlDatSet.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cboGSEControlDatSet.Size = New System.Drawing.Size(107, 20)
        Me.cboGSEControlDatSet.TabIndex = 3
        '
        'spnGSEMaxTime
        '
        Me.spnGSEMaxTime.EditValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.spnGSEMaxTime.Location = New System.Drawing.Point(127, 236)
        Me.spnGSEMaxTime.Name = "spnGSEMaxTime"
        Me.spnGSEMaxTime.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.spnGSEMaxTime.Properties.EditValueChangedFiringMode = DevExpress.XtraEditors.Controls.EditValueChangedFiringMode.Default
        Me.spnGSEMaxTime.Properties.Mask.EditMask = "d"
        Me.spnGSEMaxTime.Properties.MaxValue = New Decimal(New Integer() {65536, 0, 0, 0})
        Me.spnGSEMaxTime.Properties.MinValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.spnGSEMaxTime.Size = New System.Drawing.Size(204, 20)
        Me.spnGSEMaxTime.TabIndex = 18
        '
        'btnAdd
        '
        Me.btnAdd.Location = New System.Drawing.Point(274, 284)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(75, 24)
        Me.btnAdd.TabIndex = 2
        Me.btnAdd.Text = "Add"
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.CausesValidation = False
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(12, 284)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 24)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'GroupControl1
        '
        Me.GroupControl1.CaptionLocation = DevExpress.Utils.Locations.Top
        Me.GroupControl1.Controls.Add(Me.spnGSEControlConfRev)
        Me.GroupControl1.Controls.Add(Me.LabelControl2)
        Me.GroupControl1.Controls.Add(Me.txtGSEControlGoID)
        Me.GroupControl1.Controls.Add(Me.btnAddDataset)
        Me.GroupControl1.Controls.Add(Me.LabelControl1)
        Me.GroupControl1.Controls.Add(Me.lblDataset)
        Me.GroupControl1.Controls.Add(Me.cboGSEControlDatSet)
        Me.GroupControl1.Controls.Add(Me.LabelControl3)
        Me.GroupControl1.Controls.Add(Me.txtGSEControlName)
        Me.GroupControl1.Controls.Add(Me.LabelControl4)
        Me.GroupControl1.Controls.Add(Me.txtGSEControlAppID)
        Me.GroupControl1.Controls.Add(Me.LabelControl5)
        Me.GroupControl1.Controls.Add(Me.txtGSEMacAddress)
        Me.GroupControl1.Controls.Add(Me.LabelControl6)
        Me.GroupControl1.Controls.Add(Me.txtGSEVLanID)
        Me.GroupControl1.Controls.Add(Me.LabelControl7)
        Me.GroupControl1.Controls.Add(Me.spnGSEVLanPriority)
        Me.GroupControl1.Controls.Add(Me.LabelControl8)
        Me.GroupControl1.Controls.Add(Me.spnGSEMaxTime)
        Me.GroupControl1.Location = New System.Drawing.Point(12, 12)
        Me.GroupControl1.Name = "GroupControl1"
        Me.GroupControl1.ShowCaption = False
        Me.GroupControl1.Size = New System.Drawing.Size(336, 265)
        Me.GroupControl1.TabIndex = 0
        Me.GroupControl1.Text = "LayoutControlGroup1"
        '
        'spnGSEControlConfRev
        '
        Me.spnGSEControlConfRev.EditValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.spnGSEControlConfRev.Location = New System.Drawing.Point(127, 68)
        Me.spnGSEControlConfRev.Name = "spnGSEControlConfRev"
        Me.spnGSEControlConfRev.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.spnGSEControlConfRev.Properties.IsFloatValue = False
        Me.spnGSEControlConfRev.Properties.Mask.EditMask = "d"
        Me.spnGSEControlConfRev.Properties.MaxValue = New Decimal(New Integer() {65536, 0, 0, 0})
        Me.spnGSEControlConfRev.Properties.MinValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.spnGSEControlConfRev.Size = New System.Drawing.Size(204, 20)
        Me.spnGSEControlConfRev.TabIndex = 6
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(15, 128)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(24, 13)
        Me.LabelControl2.TabIndex = 9
        Me.LabelControl2.Text = "GoID"
        '
        'txtGSEControlGoID
        '
        Me.txtGSEControlGoID.Location = New System.Drawing.Point(127, 124)
        Me.txtGSEControlGoID.Name = "txtGSEControlGoID"
        Me.txtGSEControlGoID.Properties.Mask.EditMask = "\w{1,64}"
        Me.txtGSEControlGoID.Properties.Mask.IgnoreMaskBlank = False
        Me.txtGSEControlGoID.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtGSEControlGoID.Size = New System.Drawing.Size(204, 20)
        Me.txtGSEControlGoID.TabIndex = 10
        '
        'btnAddDataset
        '
        Me.btnAddDataset.Location = New System.Drawing.Point(240, 38)
        Me.btnAddDataset.Name = "btnAddDataset"
        Me.btnAddDataset.Size = New System.Drawing.Size(87, 24)
        Me.btnAddDataset.TabIndex = 4
        Me.btnAddDataset.Text = "New Dataset"
        Me.btnAddDataset.UseVisualStyleBackColor = True
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(15, 72)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(108, 13)
        Me.LabelControl1.TabIndex = 5
        Me.LabelControl1.Text = "Configuration Revision"
        '
        'lblDataset
        '
        Me.lblDataset.Location = New System.Drawing.Point(15, 44)
        Me.lblDataset.Name = "lblDataset"
        Me.lblDataset.Size = New System.Drawing.Size(38, 13)
        Me.lblDataset.TabIndex = 2
        Me.lblDataset.Text = "Dataset"
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(15, 16)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(103, 13)
        Me.LabelControl3.TabIndex = 0
        Me.LabelControl3.Text = "GOOSE Control Name"
        '
        'LabelControl4
        '
        Me.LabelControl4.Location = New System.Drawing.Point(15, 100)
        Me.LabelControl4.Name = "LabelControl4"
        Me.LabelControl4.Size = New System.Drawing.Size(30, 13)
        Me.LabelControl4.TabIndex = 7
        Me.LabelControl4.Text = "APPID"
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(15, 156)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(64, 13)
        Me.LabelControl5.TabIndex = 11
        Me.LabelControl5.Text = "MAC Address"
        '
        'LabelControl6
        '
        Me.LabelControl6.Location = New System.Drawing.Point(15, 184)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(39, 13)
        Me.LabelControl6.TabIndex = 13
        Me.LabelControl6.Text = "VLAN ID"
        '
        'LabelControl7
        '
        Me.LabelControl7.Location = New System.Drawing.Point(15, 212)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(62, 13)
        Me.LabelControl7.TabIndex = 15
        Me.LabelControl7.Text = "VLAN Priority"
        '
        'LabelControl8
        '
        Me.LabelControl8.Location = New System.Drawing.Point(15, 240)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Size = New System.Drawing.Size(69, 13)
        Me.LabelControl8.TabIndex = 17
        Me.LabelControl8.Text = "Max Time (ms)"
        '
        'PublishedGoose
        '
        Me.AcceptButton = Me.btnAdd
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(361, 315)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnAdd)
        Me.Controls.Add(Me.GroupControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PublishedGoose"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Add New Published GOOSE"
        CType(Me.txtGSEControlName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.spnGSEVLanPriority.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGSEVLanID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGSEMacAddress.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGSEControlAppID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboGSEControlDatSet.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.spnGSEMaxTime.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupControl1.ResumeLayout(False)
        Me.GroupControl1.PerformLayout()
        CType(Me.spnGSEControlConfRev.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGSEControlGoID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtGSEControlName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents cboGSEControlDatSet As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents txtGSEControlAppID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents spnGSEVLanPriority As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents txtGSEVLanID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents txtGSEMacAddress As DevExpress.XtraEditors.TextEdit
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents spnGSEMaxTime As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents LayoutConverter1 As DevExpress.XtraLayout.Converter.LayoutConverter
    Friend WithEvents LayoutConverter2 As DevExpress.XtraLayout.Converter.LayoutConverter
    Friend WithEvents GroupControl1 As DevExpress.XtraEditors.GroupControl
    Friend WithEvents btnAddDataset As System.Windows.Forms.Button
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents lblDataset As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl4 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtGSEControlGoID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents spnGSEControlConfRev As DevExpress.XtraEditors.SpinEdit
End Class
