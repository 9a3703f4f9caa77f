<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Dataset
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Dataset))
        Me.btnAddDataset = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lblDatasetName = New System.Windows.Forms.Label()
        Me.lblDatasetDescription = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblLN = New System.Windows.Forms.Label()
        Me.lblDOName = New System.Windows.Forms.Label()
        Me.lblDAName = New System.Windows.Forms.Label()
        Me.lblFC = New System.Windows.Forms.Label()
        Me.cboLDeviceInst = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.cboLN = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.cboDOName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.cboDAName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.cboFC = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lstItemsToAdd = New DevExpress.XtraEditors.ListBoxControl()
        Me.btnRemoveFCDA = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnAddToList = New System.Windows.Forms.Button()
        Me.txtDatasetName = New DevExpress.XtraEditors.TextEdit()
        Me.txtDatasetDescription = New DevExpress.XtraEditors.TextEdit()
        CType(Me.cboLDeviceInst.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboLN.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboDOName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboDAName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboFC.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.lstItemsToAdd, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDatasetName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDatasetDescription.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnAddDataset
        '
        Me.btnAddDataset.Location = New System.Drawing.Point(536, 282)
        Me.btnAddDataset.Name = "btnAddDataset"
        Me.btnAddDataset.Size = New System.Drawing.Size(75, 24)
        Me.btnAddDataset.TabIndex = 6
        Me.btnAddDataset.Text = "Add Dataset"
        Me.btnAddDataset.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(12, 282)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 24)
        Me.btnCancel.TabIndex = 5
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lblDatasetName
        '
        Me.lblDatasetName.AutoSize = True
        Me.lblDatasetName.Location = New System.Drawing.Point(145, 16)
        Me.lblDatasetName.Name = "lblDatasetName"
        Me.lblDatasetName.Size = New System.Drawing.Size(75, 13)
        Me.lblDatasetName.TabIndex = 0
        Me.lblDatasetName.Text = "Dataset Name"
        '
        'lblDatasetDescription
        '
        Me.lblDatasetDescription.AutoSize = True
        Me.lblDatasetDescription.Location = New System.Drawing.Point(145, 44)
        Me.lblDatasetDescription.Name = "lblDatasetDescription"
        Me.lblDatasetDescription.Size = New System.Drawing.Size(100, 13)
        Me.lblDatasetDescription.TabIndex = 2
        Me.lblDatasetDescription.Text = "Dataset Description"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 28)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(67, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "LDevice Inst"
        '
        'lblLN
        '
        Me.lblLN.AutoSize = True
        Me.lblLN.Location = New System.Drawing.Point(7, 56)
        Me.lblLN.Name = "lblLN"
        Me.lblLN.Size = New System.Drawing.Size(70, 13)
        Me.lblLN.TabIndex = 2
        Me.lblLN.Text = "Logical Node"
        '
        'lblDOName
        '
        Me.lblDOName.AutoSize = True
        Me.lblDOName.Location = New System.Drawing.Point(7, 112)
        Me.lblDOName.Name = "lblDOName"
        Me.lblDOName.Size = New System.Drawing.Size(54, 13)
        Me.lblDOName.TabIndex = 6
        Me.lblDOName.Text = "DO Name"
        '
        'lblDAName
        '
        Me.lblDAName.AutoSize = True
        Me.lblDAName.Location = New System.Drawing.Point(7, 140)
        Me.lblDAName.Name = "lblDAName"
        Me.lblDAName.Size = New System.Drawing.Size(53, 13)
        Me.lblDAName.TabIndex = 8
        Me.lblDAName.Text = "DA Name"
        '
        'lblFC
        '
        Me.lblFC.AutoSize = True
        Me.lblFC.Location = New System.Drawing.Point(7, 84)
        Me.lblFC.Name = "lblFC"
        Me.lblFC.Size = New System.Drawing.Size(20, 13)
        Me.lblFC.TabIndex = 4
        Me.lblFC.Text = "FC"
        '
        'cboLDeviceInst
        '
        Me.cboLDeviceInst.Location = New System.Drawing.Point(100, 24)
        Me.cboLDeviceInst.Name = "cboLDeviceInst"
        Me.cboLDeviceInst.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboLDeviceInst.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cboLDeviceInst.Size = New System.Drawing.Size(172, 20)
        Me.cboLDeviceInst.TabIndex = 1
        '
        'cboLN
        '
        Me.cboLN.Location = New System.Drawing.Point(100, 52)
        Me.cboLN.Name = "cboLN"
        Me.cboLN.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboLN.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cboLN.Size = New System.Drawing.Size(172, 20)
        Me.cboLN.TabIndex = 3
        '
        'cboDOName
        '
        Me.cboDOName.Location = New System.Drawing.Point(100, 108)
        Me.cboDOName.Name = "cboDOName"
        Me.cboDOName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboDOName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cboDOName.Size = New System.Drawing.Size(172, 20)
        Me.cboDOName.TabIndex = 7
        '
        'cboDAName
        '
        Me.cboDAName.Location = New System.Drawing.Point(100, 136)
        Me.cboDAName.Name = "cboDAName"
        Me.cboDAName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboDAName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cboDAName.Size = New System.Drawing.Size(172, 20)
        Me.cboDAName.TabIndex = 9
        '
        'cboFC
        '
        Me.cboFC.Location = New System.Drawing.Point(100, 80)
        Me.cboFC.Name = "cboFC"
        Me.cboFC.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboFC.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cboFC.Size = New System.Drawing.Size(172, 20)
        Me.cboFC.TabIndex = 5
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.lstItemsToAdd)
        Me.GroupBox1.Controls.Add(Me.btnRemoveFCDA)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.btnAddToList)
        Me.GroupBox1.Controls.Add(Me.lblLN)
        Me.GroupBox1.Controls.Add(Me.cboFC)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.cboDAName)
        Me.GroupBox1.Controls.Add(Me.lblDOName)
        Me.GroupBox1.Controls.Add(Me.cboDOName)
        Me.GroupBox1.Controls.Add(Me.lblDAName)
        Me.GroupBox1.Controls.Add(Me.cboLN)
        Me.GroupBox1.Controls.Add(Me.lblFC)
        Me.GroupBox1.Controls.Add(Me.cboLDeviceInst)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 72)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(599, 202)
        Me.GroupBox1.TabIndex = 4
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "FCDA Information"
        '
        'lstItemsToAdd
        '
        Me.lstItemsToAdd.AllowDrop = True
        Me.lstItemsToAdd.HorizontalScrollbar = True
        Me.lstItemsToAdd.Location = New System.Drawing.Point(348, 28)
        Me.lstItemsToAdd.Name = "lstItemsToAdd"
        Me.lstItemsToAdd.Size = New System.Drawing.Size(248, 133)
        Me.lstItemsToAdd.TabIndex = 12
        '
        'btnRemoveFCDA
        '
        Me.btnRemoveFCDA.Location = New System.Drawing.Point(348, 170)
        Me.btnRemoveFCDA.Name = "btnRemoveFCDA"
        Me.btnRemoveFCDA.Size = New System.Drawing.Size(118, 24)
        Me.btnRemoveFCDA.TabIndex = 13
        Me.btnRemoveFCDA.Text = "Remove Selected"
        Me.btnRemoveFCDA.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(348, 12)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 13)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "Current FCDA"
        '
        'btnAddToList
        '
        Me.btnAddToList.Location = New System.Drawing.Point(283, 78)
        Me.btnAddToList.Name = "btnAddToList"
        Me.btnAddToList.Size = New System.Drawing.Size(56, 24)
        Me.btnAddToList.TabIndex = 10
        Me.btnAddToList.Text = "Add ->"
        Me.btnAddToList.UseVisualStyleBackColor = True
        '
        'txtDatasetName
        '
        Me.txtDatasetName.Location = New System.Drawing.Point(260, 12)
        Me.txtDatasetName.Name = "txtDatasetName"
        Me.txtDatasetName.Properties.Mask.EditMask = "\w{1,255}"
        Me.txtDatasetName.Properties.Mask.IgnoreMaskBlank = False
        Me.txtDatasetName.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtDatasetName.Size = New System.Drawing.Size(180, 20)
        Me.txtDatasetName.TabIndex = 1
        '
        'txtDatasetDescription
        '
        Me.txtDatasetDescription.Location = New System.Drawing.Point(260, 40)
        Me.txtDatasetDescription.Name = "txtDatasetDescription"
        Me.txtDatasetDescription.Properties.Mask.EditMask = "[a-zA-Z0-9_ ]{1,255}"
        Me.txtDatasetDescription.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtDatasetDescription.Size = New System.Drawing.Size(180, 20)
        Me.txtDatasetDescription.TabIndex = 3
        '
        'Dataset
        '
        Me.AcceptButton = Me.btnAddDataset
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(623, 314)
        Me.Controls.Add(Me.txtDatasetDescription)
        Me.Controls.Add(Me.txtDatasetName)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.lblDatasetDescription)
        Me.Controls.Add(Me.lblDatasetName)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnAddDataset)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Dataset"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Add New Dataset"
        CType(Me.cboLDeviceInst.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboLN.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboDOName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboDAName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboFC.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.lstItemsToAdd, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDatasetName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDatasetDescription.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnAddDataset As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblDatasetName As System.Windows.Forms.Label
    Friend WithEvents lblDatasetDescription As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblLN As System.Windows.Forms.Label
    Friend WithEvents lblDOName As System.Windows.Forms.Label
    Friend WithEvents lblDAName As System.Windows.Forms.Label
    Friend WithEvents lblFC As System.Windows.Forms.Label
    Friend WithEvents cboLDeviceInst As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents cboLN As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents cboDOName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents cboDAName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents cboFC As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lstItemsToAdd As DevExpress.XtraEditors.ListBoxControl
    Friend WithEvents btnAddToList As System.Windows.Forms.Button
    Friend WithEvents btnRemoveFCDA As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtDatasetName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents txtDatasetDescription As DevExpress.XtraEditors.TextEdit

End Class
