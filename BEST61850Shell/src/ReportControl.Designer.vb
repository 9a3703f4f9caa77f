<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ReportControl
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ReportControl))
        Me.btnAddReportControl = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.grpReportControl = New System.Windows.Forms.GroupBox()
        Me.btnAddDataset = New System.Windows.Forms.Button()
        Me.cboBuffered = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.LabelControl5 = New DevExpress.XtraEditors.LabelControl()
        Me.cboDataSet = New DevExpress.XtraEditors.ComboBoxEdit()
        Me.lblDataset = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl7 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl6 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl3 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl2 = New DevExpress.XtraEditors.LabelControl()
        Me.LabelControl1 = New DevExpress.XtraEditors.LabelControl()
        Me.txtRptID = New DevExpress.XtraEditors.TextEdit()
        Me.txtName = New DevExpress.XtraEditors.TextEdit()
        Me.spnConfRev = New DevExpress.XtraEditors.SpinEdit()
        Me.spnIntegrityPeriod = New DevExpress.XtraEditors.SpinEdit()
        Me.txtBufferTime = New DevExpress.XtraEditors.SpinEdit()
        Me.grpTriggerOptions = New System.Windows.Forms.GroupBox()
        Me.chkPeriod = New DevExpress.XtraEditors.CheckEdit()
        Me.chkDUpd = New DevExpress.XtraEditors.CheckEdit()
        Me.chkQChg = New DevExpress.XtraEditors.CheckEdit()
        Me.chkDChg = New DevExpress.XtraEditors.CheckEdit()
        Me.grpOptionalFields = New System.Windows.Forms.GroupBox()
        Me.chkConfigRev = New DevExpress.XtraEditors.CheckEdit()
        Me.chkEntryID = New DevExpress.XtraEditors.CheckEdit()
        Me.chkDataRef = New DevExpress.XtraEditors.CheckEdit()
        Me.chkReasonCode = New DevExpress.XtraEditors.CheckEdit()
        Me.chkDataSet = New DevExpress.XtraEditors.CheckEdit()
        Me.chkTimeStamp = New DevExpress.XtraEditors.CheckEdit()
        Me.chkSeqNum = New DevExpress.XtraEditors.CheckEdit()
        Me.grpReportEnabled = New System.Windows.Forms.GroupBox()
        Me.LabelControl8 = New DevExpress.XtraEditors.LabelControl()
        Me.spnMax = New DevExpress.XtraEditors.SpinEdit()
        Me.grpReportControl.SuspendLayout()
        CType(Me.cboBuffered.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cboDataSet.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRptID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtName.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spnConfRev.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.spnIntegrityPeriod.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBufferTime.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpTriggerOptions.SuspendLayout()
        CType(Me.chkPeriod.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkDUpd.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkQChg.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkDChg.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpOptionalFields.SuspendLayout()
        CType(Me.chkConfigRev.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkEntryID.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkDataRef.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkReasonCode.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkDataSet.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkTimeStamp.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.chkSeqNum.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpReportEnabled.SuspendLayout()
        CType(Me.spnMax.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnAddReportControl
        '
        Me.btnAddReportControl.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddReportControl.AutoSize = True
        Me.btnAddReportControl.Location = New System.Drawing.Point(542, 290)
        Me.btnAddReportControl.Name = "btnAddReportControl"
        Me.btnAddReportControl.Size = New System.Drawing.Size(81, 23)
        Me.btnAddReportControl.TabIndex = 5
        Me.btnAddReportControl.Text = "Add"
        Me.btnAddReportControl.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.AutoSize = True
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(13, 290)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'grpReportControl
        '
        Me.grpReportControl.Controls.Add(Me.btnAddDataset)
        Me.grpReportControl.Controls.Add(Me.cboBuffered)
        Me.grpReportControl.Controls.Add(Me.LabelControl5)
        Me.grpReportControl.Controls.Add(Me.cboDataSet)
        Me.grpReportControl.Controls.Add(Me.lblDataset)
        Me.grpReportControl.Controls.Add(Me.LabelControl7)
        Me.grpReportControl.Controls.Add(Me.LabelControl6)
        Me.grpReportControl.Controls.Add(Me.LabelControl3)
        Me.grpReportControl.Controls.Add(Me.LabelControl2)
        Me.grpReportControl.Controls.Add(Me.LabelControl1)
        Me.grpReportControl.Controls.Add(Me.txtRptID)
        Me.grpReportControl.Controls.Add(Me.txtName)
        Me.grpReportControl.Controls.Add(Me.spnConfRev)
        Me.grpReportControl.Controls.Add(Me.spnIntegrityPeriod)
        Me.grpReportControl.Controls.Add(Me.txtBufferTime)
        Me.grpReportControl.Location = New System.Drawing.Point(12, 12)
        Me.grpReportControl.Name = "grpReportControl"
        Me.grpReportControl.Size = New System.Drawing.Size(317, 216)
        Me.grpReportControl.TabIndex = 0
        Me.grpReportControl.TabStop = False
        Me.grpReportControl.Text = "Report Control Details"
        '
        'btnAddDataset
        '
        Me.btnAddDataset.Location = New System.Drawing.Point(224, 102)
        Me.btnAddDataset.Name = "btnAddDataset"
        Me.btnAddDataset.Size = New System.Drawing.Size(87, 24)
        Me.btnAddDataset.TabIndex = 8
        Me.btnAddDataset.Text = "New Dataset"
        Me.btnAddDataset.UseVisualStyleBackColor = True
        '
        'cboBuffered
        '
        Me.cboBuffered.Location = New System.Drawing.Point(123, 160)
        Me.cboBuffered.Name = "cboBuffered"
        Me.cboBuffered.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboBuffered.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cboBuffered.Size = New System.Drawing.Size(188, 20)
        Me.cboBuffered.TabIndex = 12
        '
        'LabelControl5
        '
        Me.LabelControl5.Location = New System.Drawing.Point(6, 164)
        Me.LabelControl5.Name = "LabelControl5"
        Me.LabelControl5.Size = New System.Drawing.Size(42, 13)
        Me.LabelControl5.TabIndex = 11
        Me.LabelControl5.Text = "Buffered"
        '
        'cboDataSet
        '
        Me.cboDataSet.Location = New System.Drawing.Point(123, 104)
        Me.cboDataSet.Name = "cboDataSet"
        Me.cboDataSet.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        Me.cboDataSet.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        Me.cboDataSet.Size = New System.Drawing.Size(95, 20)
        Me.cboDataSet.TabIndex = 7
        '
        'lblDataset
        '
        Me.lblDataset.Location = New System.Drawing.Point(6, 108)
        Me.lblDataset.Name = "lblDataset"
        Me.lblDataset.Size = New System.Drawing.Size(39, 13)
        Me.lblDataset.TabIndex = 6
        Me.lblDataset.Text = "DataSet"
        '
        'LabelControl7
        '
        Me.LabelControl7.Location = New System.Drawing.Point(6, 136)
        Me.LabelControl7.Name = "LabelControl7"
        Me.LabelControl7.Size = New System.Drawing.Size(99, 13)
        Me.LabelControl7.TabIndex = 9
        Me.LabelControl7.Text = "Integrity Period (ms)"
        '
        'LabelControl6
        '
        Me.LabelControl6.Location = New System.Drawing.Point(6, 192)
        Me.LabelControl6.Name = "LabelControl6"
        Me.LabelControl6.Size = New System.Drawing.Size(91, 13)
        Me.LabelControl6.TabIndex = 13
        Me.LabelControl6.Text = "Buffered Time (ms)"
        '
        'LabelControl3
        '
        Me.LabelControl3.Location = New System.Drawing.Point(6, 24)
        Me.LabelControl3.Name = "LabelControl3"
        Me.LabelControl3.Size = New System.Drawing.Size(47, 13)
        Me.LabelControl3.TabIndex = 0
        Me.LabelControl3.Text = "Report ID"
        '
        'LabelControl2
        '
        Me.LabelControl2.Location = New System.Drawing.Point(6, 80)
        Me.LabelControl2.Name = "LabelControl2"
        Me.LabelControl2.Size = New System.Drawing.Size(108, 13)
        Me.LabelControl2.TabIndex = 4
        Me.LabelControl2.Text = "Configuration Revision"
        '
        'LabelControl1
        '
        Me.LabelControl1.Location = New System.Drawing.Point(6, 52)
        Me.LabelControl1.Name = "LabelControl1"
        Me.LabelControl1.Size = New System.Drawing.Size(27, 13)
        Me.LabelControl1.TabIndex = 2
        Me.LabelControl1.Text = "Name"
        '
        'txtRptID
        '
        Me.txtRptID.Enabled = False
        Me.txtRptID.Location = New System.Drawing.Point(123, 20)
        Me.txtRptID.Name = "txtRptID"
        Me.txtRptID.Properties.ReadOnly = True
        Me.txtRptID.Size = New System.Drawing.Size(188, 20)
        Me.txtRptID.TabIndex = 1
        Me.txtRptID.TabStop = False
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(123, 48)
        Me.txtName.Name = "txtName"
        Me.txtName.Properties.Mask.EditMask = "\w{1,64}"
        Me.txtName.Properties.Mask.IgnoreMaskBlank = False
        Me.txtName.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.RegEx
        Me.txtName.Size = New System.Drawing.Size(188, 20)
        Me.txtName.TabIndex = 3
        '
        'spnConfRev
        '
        Me.spnConfRev.EditValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.spnConfRev.Location = New System.Drawing.Point(123, 76)
        Me.spnConfRev.Name = "spnConfRev"
        Me.spnConfRev.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.spnConfRev.Properties.EditValueChangedFiringMode = DevExpress.XtraEditors.Controls.EditValueChangedFiringMode.Default
        Me.spnConfRev.Properties.Mask.EditMask = "d"
        Me.spnConfRev.Properties.MaxValue = New Decimal(New Integer() {65536, 0, 0, 0})
        Me.spnConfRev.Properties.MinValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.spnConfRev.Size = New System.Drawing.Size(188, 20)
        Me.spnConfRev.TabIndex = 5
        '
        'spnIntegrityPeriod
        '
        Me.spnIntegrityPeriod.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.spnIntegrityPeriod.Location = New System.Drawing.Point(123, 132)
        Me.spnIntegrityPeriod.Name = "spnIntegrityPeriod"
        Me.spnIntegrityPeriod.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.spnIntegrityPeriod.Properties.EditValueChangedFiringMode = DevExpress.XtraEditors.Controls.EditValueChangedFiringMode.Default
        Me.spnIntegrityPeriod.Properties.Mask.EditMask = "d"
        Me.spnIntegrityPeriod.Properties.MaxValue = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.spnIntegrityPeriod.Size = New System.Drawing.Size(188, 20)
        Me.spnIntegrityPeriod.TabIndex = 10
        '
        'txtBufferTime
        '
        Me.txtBufferTime.EditValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.txtBufferTime.Location = New System.Drawing.Point(123, 188)
        Me.txtBufferTime.Name = "txtBufferTime"
        Me.txtBufferTime.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.txtBufferTime.Properties.EditValueChangedFiringMode = DevExpress.XtraEditors.Controls.EditValueChangedFiringMode.Default
        Me.txtBufferTime.Properties.Mask.EditMask = "d"
        Me.txtBufferTime.Properties.MaxValue = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.txtBufferTime.Size = New System.Drawing.Size(188, 20)
        Me.txtBufferTime.TabIndex = 14
        '
        'grpTriggerOptions
        '
        Me.grpTriggerOptions.Controls.Add(Me.chkPeriod)
        Me.grpTriggerOptions.Controls.Add(Me.chkDUpd)
        Me.grpTriggerOptions.Controls.Add(Me.chkQChg)
        Me.grpTriggerOptions.Controls.Add(Me.chkDChg)
        Me.grpTriggerOptions.Location = New System.Drawing.Point(351, 12)
        Me.grpTriggerOptions.Name = "grpTriggerOptions"
        Me.grpTriggerOptions.Size = New System.Drawing.Size(272, 74)
        Me.grpTriggerOptions.TabIndex = 2
        Me.grpTriggerOptions.TabStop = False
        Me.grpTriggerOptions.Text = "Trigger Options"
        '
        'chkPeriod
        '
        Me.chkPeriod.Location = New System.Drawing.Point(143, 48)
        Me.chkPeriod.Name = "chkPeriod"
        Me.chkPeriod.Properties.Caption = "Period"
        Me.chkPeriod.Size = New System.Drawing.Size(86, 19)
        Me.chkPeriod.TabIndex = 3
        '
        'chkDUpd
        '
        Me.chkDUpd.Location = New System.Drawing.Point(143, 20)
        Me.chkDUpd.Name = "chkDUpd"
        Me.chkDUpd.Properties.Caption = "Data Updated"
        Me.chkDUpd.Size = New System.Drawing.Size(86, 19)
        Me.chkDUpd.TabIndex = 2
        '
        'chkQChg
        '
        Me.chkQChg.Location = New System.Drawing.Point(7, 48)
        Me.chkQChg.Name = "chkQChg"
        Me.chkQChg.Properties.Caption = "Quality Change"
        Me.chkQChg.Size = New System.Drawing.Size(103, 19)
        Me.chkQChg.TabIndex = 1
        '
        'chkDChg
        '
        Me.chkDChg.Location = New System.Drawing.Point(7, 20)
        Me.chkDChg.Name = "chkDChg"
        Me.chkDChg.Properties.Caption = "Data Change"
        Me.chkDChg.Size = New System.Drawing.Size(86, 19)
        Me.chkDChg.TabIndex = 0
        '
        'grpOptionalFields
        '
        Me.grpOptionalFields.Controls.Add(Me.chkConfigRev)
        Me.grpOptionalFields.Controls.Add(Me.chkEntryID)
        Me.grpOptionalFields.Controls.Add(Me.chkDataRef)
        Me.grpOptionalFields.Controls.Add(Me.chkReasonCode)
        Me.grpOptionalFields.Controls.Add(Me.chkDataSet)
        Me.grpOptionalFields.Controls.Add(Me.chkTimeStamp)
        Me.grpOptionalFields.Controls.Add(Me.chkSeqNum)
        Me.grpOptionalFields.Location = New System.Drawing.Point(351, 93)
        Me.grpOptionalFields.Name = "grpOptionalFields"
        Me.grpOptionalFields.Size = New System.Drawing.Size(272, 131)
        Me.grpOptionalFields.TabIndex = 3
        Me.grpOptionalFields.TabStop = False
        Me.grpOptionalFields.Text = "Optional Fields"
        '
        'chkConfigRev
        '
        Me.chkConfigRev.Location = New System.Drawing.Point(143, 76)
        Me.chkConfigRev.Name = "chkConfigRev"
        Me.chkConfigRev.Properties.Caption = "Configuration Revision"
        Me.chkConfigRev.Size = New System.Drawing.Size(143, 19)
        Me.chkConfigRev.TabIndex = 6
        '
        'chkEntryID
        '
        Me.chkEntryID.Location = New System.Drawing.Point(143, 48)
        Me.chkEntryID.Name = "chkEntryID"
        Me.chkEntryID.Properties.Caption = "Entry ID"
        Me.chkEntryID.Size = New System.Drawing.Size(86, 19)
        Me.chkEntryID.TabIndex = 5
        '
        'chkDataRef
        '
        Me.chkDataRef.Location = New System.Drawing.Point(143, 20)
        Me.chkDataRef.Name = "chkDataRef"
        Me.chkDataRef.Properties.Caption = "Data Reference"
        Me.chkDataRef.Size = New System.Drawing.Size(114, 19)
        Me.chkDataRef.TabIndex = 4
        '
        'chkReasonCode
        '
        Me.chkReasonCode.Location = New System.Drawing.Point(7, 104)
        Me.chkReasonCode.Name = "chkReasonCode"
        Me.chkReasonCode.Properties.Caption = "Reason Code"
        Me.chkReasonCode.Size = New System.Drawing.Size(86, 19)
        Me.chkReasonCode.TabIndex = 3
        '
        'chkDataSet
        '
        Me.chkDataSet.Location = New System.Drawing.Point(7, 76)
        Me.chkDataSet.Name = "chkDataSet"
        Me.chkDataSet.Properties.Caption = "DataSet"
        Me.chkDataSet.Size = New System.Drawing.Size(86, 19)
        Me.chkDataSet.TabIndex = 2
        '
        'chkTimeStamp
        '
        Me.chkTimeStamp.Location = New System.Drawing.Point(7, 48)
        Me.chkTimeStamp.Name = "chkTimeStamp"
        Me.chkTimeStamp.Properties.Caption = "Time Stamp"
        Me.chkTimeStamp.Size = New System.Drawing.Size(86, 19)
        Me.chkTimeStamp.TabIndex = 1
        '
        'chkSeqNum
        '
        Me.chkSeqNum.Location = New System.Drawing.Point(7, 20)
        Me.chkSeqNum.Name = "chkSeqNum"
        Me.chkSeqNum.Properties.Caption = "Sequence Number"
        Me.chkSeqNum.Size = New System.Drawing.Size(114, 19)
        Me.chkSeqNum.TabIndex = 0
        '
        'grpReportEnabled
        '
        Me.grpReportEnabled.Controls.Add(Me.LabelControl8)
        Me.grpReportEnabled.Controls.Add(Me.spnMax)
        Me.grpReportEnabled.Location = New System.Drawing.Point(12, 235)
        Me.grpReportEnabled.Name = "grpReportEnabled"
        Me.grpReportEnabled.Size = New System.Drawing.Size(318, 49)
        Me.grpReportEnabled.TabIndex = 1
        Me.grpReportEnabled.TabStop = False
        Me.grpReportEnabled.Text = "Report Enabled"
        '
        'LabelControl8
        '
        Me.LabelControl8.Location = New System.Drawing.Point(7, 24)
        Me.LabelControl8.Name = "LabelControl8"
        Me.LabelControl8.Size = New System.Drawing.Size(20, 13)
        Me.LabelControl8.TabIndex = 0
        Me.LabelControl8.Text = "Max"
        '
        'spnMax
        '
        Me.spnMax.EditValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.spnMax.Location = New System.Drawing.Point(124, 20)
        Me.spnMax.Name = "spnMax"
        Me.spnMax.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton()})
        Me.spnMax.Properties.EditValueChangedFiringMode = DevExpress.XtraEditors.Controls.EditValueChangedFiringMode.Default
        Me.spnMax.Properties.Mask.EditMask = "d"
        Me.spnMax.Properties.MaxValue = New Decimal(New Integer() {4, 0, 0, 0})
        Me.spnMax.Properties.MinValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.spnMax.Size = New System.Drawing.Size(188, 20)
        Me.spnMax.TabIndex = 1
        '
        'ReportControl
        '
        Me.AcceptButton = Me.btnAddReportControl
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(635, 323)
        Me.Controls.Add(Me.grpReportEnabled)
        Me.Controls.Add(Me.grpOptionalFields)
        Me.Controls.Add(Me.grpTriggerOptions)
        Me.Controls.Add(Me.grpReportControl)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnAddReportControl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ReportControl"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "AddReportControl"
        Me.grpReportControl.ResumeLayout(False)
        Me.grpReportControl.PerformLayout()
        CType(Me.cboBuffered.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cboDataSet.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRptID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtName.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.spnConfRev.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.spnIntegrityPeriod.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBufferTime.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpTriggerOptions.ResumeLayout(False)
        CType(Me.chkPeriod.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkDUpd.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkQChg.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkDChg.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpOptionalFields.ResumeLayout(False)
        CType(Me.chkConfigRev.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkEntryID.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkDataRef.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkReasonCode.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkDataSet.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkTimeStamp.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.chkSeqNum.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpReportEnabled.ResumeLayout(False)
        Me.grpReportEnabled.PerformLayout()
        CType(Me.spnMax.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnAddReportControl As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents grpReportControl As System.Windows.Forms.GroupBox
    Friend WithEvents grpTriggerOptions As System.Windows.Forms.GroupBox
    Friend WithEvents grpOptionalFields As System.Windows.Forms.GroupBox
    Friend WithEvents grpReportEnabled As System.Windows.Forms.GroupBox
    Friend WithEvents txtName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents LabelControl1 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl3 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl2 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents txtRptID As DevExpress.XtraEditors.TextEdit
    Friend WithEvents cboBuffered As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents LabelControl5 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents cboDataSet As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents lblDataset As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl7 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl6 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents LabelControl8 As DevExpress.XtraEditors.LabelControl
    Friend WithEvents chkDUpd As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkQChg As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkDChg As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkConfigRev As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkEntryID As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkDataRef As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkReasonCode As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkDataSet As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkTimeStamp As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkSeqNum As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents chkPeriod As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents btnAddDataset As System.Windows.Forms.Button
    Friend WithEvents spnConfRev As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents spnIntegrityPeriod As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents txtBufferTime As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents spnMax As DevExpress.XtraEditors.SpinEdit
End Class
