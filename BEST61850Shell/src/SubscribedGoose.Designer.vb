<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SubscribedGoose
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SubscribedGoose))
        Me.lblExtGooseBlock = New System.Windows.Forms.Label()
        Me.lblExtLDeviceInst = New System.Windows.Forms.Label()
        Me.cboExtGooseBlock = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.lblIntLogicalNode = New System.Windows.Forms.Label()
        Me.cboIntLDeviceInst = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.cboIntIEDName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.cboIntLN = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblIntFC = New System.Windows.Forms.Label()
        Me.lblIntDAName = New System.Windows.Forms.Label()
        Me.cboIntDOName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblIntIEDName = New System.Windows.Forms.Label()
        Me.lblIntDOName = New System.Windows.Forms.Label()
        Me.lblIntLDeviceInst = New System.Windows.Forms.Label()
        Me.cboIntFC = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.cboIntDAName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.lblExtDataset = New System.Windows.Forms.Label()
        Me.cboExtLDeviceInst = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.cboExtIEDName = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.cboExtDataset = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.cboExtDataTags = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblExtIEDName = New System.Windows.Forms.Label()
        Me.lblExtDataTags = New System.Windows.Forms.Label()
        Me.btnAddSubscribedGoose = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        CType(Me.cboExtGooseBlock.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.cboIntLDeviceInst.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboIntIEDName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboIntLN.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboIntDOName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboIntFC.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboIntDAName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox2.SuspendLayout()
        CType(Me.cboExtLDeviceInst.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboExtIEDName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboExtDataset.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboExtDataTags.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblExtGooseBlock
        '
        Me.lblExtGooseBlock.AutoSize = True
        Me.lblExtGooseBlock.Location = New System.Drawing.Point(6, 80)
        Me.lblExtGooseBlock.Name = "lblExtGooseBlock"
        Me.lblExtGooseBlock.Size = New System.Drawing.Size(75, 13)
        Me.lblExtGooseBlock.TabIndex = 4
        Me.lblExtGooseBlock.Text = "GOOSE Block"
        '
        'lblExtLDeviceInst
        '
        Me.lblExtLDeviceInst.AutoSize = True
        Me.lblExtLDeviceInst.Location = New System.Drawing.Point(6, 52)
        Me.lblExtLDeviceInst.Name = "lblExtLDeviceInst"
        Me.lblExtLDeviceInst.Size = New System.Drawing.Size(67, 13)
        Me.lblExtLDeviceInst.TabIndex = 2
        Me.lblExtLDeviceInst.Text = "LDevice Inst"
        '
        'cboExtGooseBlock
        '
        Me.cboExtGooseBlock.Location = New System.Drawing.Point(99, 76)
        Me.cboExtGooseBlock.Name = "cboExtGooseBlock"
        Me.cboExtGooseBlock.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboExtGooseBlock.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cboExtGooseBlock.Size = New System.Drawing.Size(172, 20)
        Me.cboExtGooseBlock.TabIndex = 5
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.GroupBox3)
        Me.GroupBox1.Controls.Add(Me.GroupBox2)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(583, 213)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Input Information"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.lblIntLogicalNode)
        Me.GroupBox3.Controls.Add(Me.cboIntLDeviceInst)
        Me.GroupBox3.Controls.Add(Me.cboIntIEDName)
        Me.GroupBox3.Controls.Add(Me.cboIntLN)
        Me.GroupBox3.Controls.Add(Me.lblIntFC)
        Me.GroupBox3.Controls.Add(Me.lblIntDAName)
        Me.GroupBox3.Controls.Add(Me.cboIntDOName)
        Me.GroupBox3.Controls.Add(Me.lblIntIEDName)
        Me.GroupBox3.Controls.Add(Me.lblIntDOName)
        Me.GroupBox3.Controls.Add(Me.lblIntLDeviceInst)
        Me.GroupBox3.Controls.Add(Me.cboIntFC)
        Me.GroupBox3.Controls.Add(Me.cboIntDAName)
        Me.GroupBox3.Location = New System.Drawing.Point(297, 18)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(279, 188)
        Me.GroupBox3.TabIndex = 1
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Mapped To"
        '
        'lblIntLogicalNode
        '
        Me.lblIntLogicalNode.AutoSize = True
        Me.lblIntLogicalNode.Location = New System.Drawing.Point(6, 80)
        Me.lblIntLogicalNode.Name = "lblIntLogicalNode"
        Me.lblIntLogicalNode.Size = New System.Drawing.Size(70, 13)
        Me.lblIntLogicalNode.TabIndex = 4
        Me.lblIntLogicalNode.Text = "Logical Node"
        '
        'cboIntLDeviceInst
        '
        Me.cboIntLDeviceInst.Location = New System.Drawing.Point(99, 48)
        Me.cboIntLDeviceInst.Name = "cboIntLDeviceInst"
        Me.cboIntLDeviceInst.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboIntLDeviceInst.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cboIntLDeviceInst.Size = New System.Drawing.Size(172, 20)
        Me.cboIntLDeviceInst.TabIndex = 3
        '
        'cboIntIEDName
        '
        Me.cboIntIEDName.Enabled = False
        Me.cboIntIEDName.Location = New System.Drawing.Point(99, 20)
        Me.cboIntIEDName.Name = "cboIntIEDName"
        Me.cboIntIEDName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboIntIEDName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cboIntIEDName.Size = New System.Drawing.Size(172, 20)
        Me.cboIntIEDName.TabIndex = 1
        '
        'cboIntLN
        '
        Me.cboIntLN.EditValue = ""
        Me.cboIntLN.Location = New System.Drawing.Point(99, 76)
        Me.cboIntLN.Name = "cboIntLN"
        Me.cboIntLN.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboIntLN.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cboIntLN.Size = New System.Drawing.Size(172, 20)
        Me.cboIntLN.TabIndex = 5
        '
        'lblIntFC
        '
        Me.lblIntFC.AutoSize = True
        Me.lblIntFC.Location = New System.Drawing.Point(6, 108)
        Me.lblIntFC.Name = "lblIntFC"
        Me.lblIntFC.Size = New System.Drawing.Size(20, 13)
        Me.lblIntFC.TabIndex = 6
        Me.lblIntFC.Text = "FC"
        '
        'lblIntDAName
        '
        Me.lblIntDAName.AutoSize = True
        Me.lblIntDAName.Location = New System.Drawing.Point(6, 164)
        Me.lblIntDAName.Name = "lblIntDAName"
        Me.lblIntDAName.Size = New System.Drawing.Size(53, 13)
        Me.lblIntDAName.TabIndex = 10
        Me.lblIntDAName.Text = "DA Name"
        '
        'cboIntDOName
        '
        Me.cboIntDOName.Location = New System.Drawing.Point(99, 132)
        Me.cboIntDOName.Name = "cboIntDOName"
        Me.cboIntDOName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboIntDOName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cboIntDOName.Size = New System.Drawing.Size(172, 20)
        Me.cboIntDOName.TabIndex = 9
        '
        'lblIntIEDName
        '
        Me.lblIntIEDName.AutoSize = True
        Me.lblIntIEDName.Location = New System.Drawing.Point(6, 24)
        Me.lblIntIEDName.Name = "lblIntIEDName"
        Me.lblIntIEDName.Size = New System.Drawing.Size(56, 13)
        Me.lblIntIEDName.TabIndex = 0
        Me.lblIntIEDName.Text = "IED Name"
        '
        'lblIntDOName
        '
        Me.lblIntDOName.AutoSize = True
        Me.lblIntDOName.Location = New System.Drawing.Point(6, 136)
        Me.lblIntDOName.Name = "lblIntDOName"
        Me.lblIntDOName.Size = New System.Drawing.Size(54, 13)
        Me.lblIntDOName.TabIndex = 8
        Me.lblIntDOName.Text = "DO Name"
        '
        'lblIntLDeviceInst
        '
        Me.lblIntLDeviceInst.AutoSize = True
        Me.lblIntLDeviceInst.Location = New System.Drawing.Point(6, 52)
        Me.lblIntLDeviceInst.Name = "lblIntLDeviceInst"
        Me.lblIntLDeviceInst.Size = New System.Drawing.Size(67, 13)
        Me.lblIntLDeviceInst.TabIndex = 2
        Me.lblIntLDeviceInst.Text = "LDevice Inst"
        '
        'cboIntFC
        '
        Me.cboIntFC.Location = New System.Drawing.Point(99, 104)
        Me.cboIntFC.Name = "cboIntFC"
        Me.cboIntFC.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboIntFC.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cboIntFC.Size = New System.Drawing.Size(172, 20)
        Me.cboIntFC.TabIndex = 7
        '
        'cboIntDAName
        '
        Me.cboIntDAName.Location = New System.Drawing.Point(99, 160)
        Me.cboIntDAName.Name = "cboIntDAName"
        Me.cboIntDAName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboIntDAName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cboIntDAName.Size = New System.Drawing.Size(172, 20)
        Me.cboIntDAName.TabIndex = 11
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.lblExtDataset)
        Me.GroupBox2.Controls.Add(Me.lblExtGooseBlock)
        Me.GroupBox2.Controls.Add(Me.cboExtLDeviceInst)
        Me.GroupBox2.Controls.Add(Me.cboExtIEDName)
        Me.GroupBox2.Controls.Add(Me.cboExtDataset)
        Me.GroupBox2.Controls.Add(Me.cboExtGooseBlock)
        Me.GroupBox2.Controls.Add(Me.cboExtDataTags)
        Me.GroupBox2.Controls.Add(Me.lblExtIEDName)
        Me.GroupBox2.Controls.Add(Me.lblExtDataTags)
        Me.GroupBox2.Controls.Add(Me.lblExtLDeviceInst)
        Me.GroupBox2.Location = New System.Drawing.Point(8, 18)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(279, 161)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Source"
        '
        'lblExtDataset
        '
        Me.lblExtDataset.AutoSize = True
        Me.lblExtDataset.Location = New System.Drawing.Point(6, 108)
        Me.lblExtDataset.Name = "lblExtDataset"
        Me.lblExtDataset.Size = New System.Drawing.Size(44, 13)
        Me.lblExtDataset.TabIndex = 6
        Me.lblExtDataset.Text = "Dataset"
        '
        'cboExtLDeviceInst
        '
        Me.cboExtLDeviceInst.Location = New System.Drawing.Point(99, 48)
        Me.cboExtLDeviceInst.Name = "cboExtLDeviceInst"
        Me.cboExtLDeviceInst.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboExtLDeviceInst.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cboExtLDeviceInst.Size = New System.Drawing.Size(172, 20)
        Me.cboExtLDeviceInst.TabIndex = 3
        '
        'cboExtIEDName
        '
        Me.cboExtIEDName.Location = New System.Drawing.Point(99, 20)
        Me.cboExtIEDName.Name = "cboExtIEDName"
        Me.cboExtIEDName.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboExtIEDName.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cboExtIEDName.Size = New System.Drawing.Size(172, 20)
        Me.cboExtIEDName.TabIndex = 1
        '
        'cboExtDataset
        '
        Me.cboExtDataset.Location = New System.Drawing.Point(99, 104)
        Me.cboExtDataset.Name = "cboExtDataset"
        Me.cboExtDataset.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboExtDataset.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cboExtDataset.Size = New System.Drawing.Size(172, 20)
        Me.cboExtDataset.TabIndex = 7
        '
        'cboExtDataTags
        '
        Me.cboExtDataTags.Location = New System.Drawing.Point(99, 132)
        Me.cboExtDataTags.Name = "cboExtDataTags"
        Me.cboExtDataTags.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboExtDataTags.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cboExtDataTags.Size = New System.Drawing.Size(172, 20)
        Me.cboExtDataTags.TabIndex = 9
        '
        'lblExtIEDName
        '
        Me.lblExtIEDName.AutoSize = True
        Me.lblExtIEDName.Location = New System.Drawing.Point(6, 24)
        Me.lblExtIEDName.Name = "lblExtIEDName"
        Me.lblExtIEDName.Size = New System.Drawing.Size(56, 13)
        Me.lblExtIEDName.TabIndex = 0
        Me.lblExtIEDName.Text = "IED Name"
        '
        'lblExtDataTags
        '
        Me.lblExtDataTags.AutoSize = True
        Me.lblExtDataTags.Location = New System.Drawing.Point(6, 136)
        Me.lblExtDataTags.Name = "lblExtDataTags"
        Me.lblExtDataTags.Size = New System.Drawing.Size(57, 13)
        Me.lblExtDataTags.TabIndex = 8
        Me.lblExtDataTags.Text = "Data Tags"
        '
        'btnAddSubscribedGoose
        '
        Me.btnAddSubscribedGoose.Location = New System.Drawing.Point(520, 232)
        Me.btnAddSubscribedGoose.Name = "btnAddSubscribedGoose"
        Me.btnAddSubscribedGoose.Size = New System.Drawing.Size(75, 24)
        Me.btnAddSubscribedGoose.TabIndex = 2
        Me.btnAddSubscribedGoose.Text = "Add"
        Me.btnAddSubscribedGoose.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(12, 232)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 24)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'SubscribedGoose
        '
        Me.AcceptButton = Me.btnAddSubscribedGoose
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(603, 262)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnAddSubscribedGoose)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SubscribedGoose"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Add New Subscribed GOOSE"
        CType(Me.cboExtGooseBlock.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        CType(Me.cboIntLDeviceInst.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboIntIEDName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboIntLN.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboIntDOName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboIntFC.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboIntDAName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.cboExtLDeviceInst.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboExtIEDName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboExtDataset.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboExtDataTags.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblExtGooseBlock As System.Windows.Forms.Label
    Friend WithEvents lblExtLDeviceInst As System.Windows.Forms.Label
    Friend WithEvents cboExtGooseBlock As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblExtDataTags As System.Windows.Forms.Label
    Friend WithEvents cboExtDataTags As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents cboExtLDeviceInst As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents btnAddSubscribedGoose As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblExtIEDName As System.Windows.Forms.Label
    Friend WithEvents cboExtIEDName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents lblIntLogicalNode As System.Windows.Forms.Label
    Friend WithEvents cboIntLDeviceInst As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents cboIntIEDName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents cboIntLN As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lblIntDAName As System.Windows.Forms.Label
    Friend WithEvents cboIntDOName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lblIntIEDName As System.Windows.Forms.Label
    Friend WithEvents lblIntDOName As System.Windows.Forms.Label
    Friend WithEvents lblIntLDeviceInst As System.Windows.Forms.Label
    Friend WithEvents cboIntDAName As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lblIntFC As System.Windows.Forms.Label
    Friend WithEvents cboIntFC As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lblExtDataset As System.Windows.Forms.Label
    Friend WithEvents cboExtDataset As DevExpress.XtraEditors.ComboBoxEdit

End Class
