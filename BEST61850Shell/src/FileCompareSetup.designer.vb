<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FileCompareSetup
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FileCompareSetup))
        Me.uiLeftSourceGroupBox = New System.Windows.Forms.GroupBox()
        Me.uiLeftFromUnit = New System.Windows.Forms.RadioButton()
        Me.uiLeftFromDisk = New System.Windows.Forms.RadioButton()
        Me.uiLeftFromWorkspace = New System.Windows.Forms.RadioButton()
        Me.uiRightSourceGroupBox = New System.Windows.Forms.GroupBox()
        Me.uiRightFromUnit = New System.Windows.Forms.RadioButton()
        Me.uiRightFromDisk = New System.Windows.Forms.RadioButton()
        Me.uiRightFromWorkspace = New System.Windows.Forms.RadioButton()
        Me.uiLeftLabel = New System.Windows.Forms.Label()
        Me.uiLeftDownload = New System.Windows.Forms.Label()
        Me.uiLeftSelectUnit = New System.Windows.Forms.Button()
        Me.uiLeftOpenFileBtn = New System.Windows.Forms.Button()
        Me.uiLeftSelectedFileTextBox = New System.Windows.Forms.TextBox()
        Me.uiLeftSelectedFileComboBox = New System.Windows.Forms.ComboBox()
        Me.uiRightSelectedFileComboBox = New System.Windows.Forms.ComboBox()
        Me.uiRightSelectedFileTextBox = New System.Windows.Forms.TextBox()
        Me.uiRightOpenFileBtn = New System.Windows.Forms.Button()
        Me.uiRightSelectUnit = New System.Windows.Forms.Button()
        Me.uiRightDownload = New System.Windows.Forms.Label()
        Me.uiRightLabel = New System.Windows.Forms.Label()
        Me.uiCompareBtn = New System.Windows.Forms.Button()
        Me.uiCloseBtn = New System.Windows.Forms.Button()
        Me.uiLeftFlowLayoutPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me.uiRightFlowLayoutPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me.leftErrorProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.rightErrorProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.uiLeftSourceGroupBox.SuspendLayout()
        Me.uiRightSourceGroupBox.SuspendLayout()
        Me.uiLeftFlowLayoutPanel.SuspendLayout()
        Me.uiRightFlowLayoutPanel.SuspendLayout()
        CType(Me.leftErrorProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.rightErrorProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'uiLeftSourceGroupBox
        '
        Me.uiLeftSourceGroupBox.Controls.Add(Me.uiLeftFromUnit)
        Me.uiLeftSourceGroupBox.Controls.Add(Me.uiLeftFromDisk)
        Me.uiLeftSourceGroupBox.Controls.Add(Me.uiLeftFromWorkspace)
        Me.uiLeftSourceGroupBox.Location = New System.Drawing.Point(22, 27)
        Me.uiLeftSourceGroupBox.Name = "uiLeftSourceGroupBox"
        Me.uiLeftSourceGroupBox.Size = New System.Drawing.Size(194, 92)
        Me.uiLeftSourceGroupBox.TabIndex = 0
        Me.uiLeftSourceGroupBox.TabStop = False
        Me.uiLeftSourceGroupBox.Text = "Left Source"
        '
        'uiLeftFromUnit
        '
        Me.uiLeftFromUnit.AutoSize = True
        Me.uiLeftFromUnit.Location = New System.Drawing.Point(6, 67)
        Me.uiLeftFromUnit.Name = "uiLeftFromUnit"
        Me.uiLeftFromUnit.Size = New System.Drawing.Size(132, 17)
        Me.uiLeftFromUnit.TabIndex = 2
        Me.uiLeftFromUnit.Text = "Download file from unit"
        Me.uiLeftFromUnit.UseVisualStyleBackColor = True
        '
        'uiLeftFromDisk
        '
        Me.uiLeftFromDisk.AutoSize = True
        Me.uiLeftFromDisk.Location = New System.Drawing.Point(6, 43)
        Me.uiLeftFromDisk.Name = "uiLeftFromDisk"
        Me.uiLeftFromDisk.Size = New System.Drawing.Size(86, 17)
        Me.uiLeftFromDisk.TabIndex = 1
        Me.uiLeftFromDisk.Text = "File from disk"
        Me.uiLeftFromDisk.UseVisualStyleBackColor = True
        '
        'uiLeftFromWorkspace
        '
        Me.uiLeftFromWorkspace.AutoSize = True
        Me.uiLeftFromWorkspace.Location = New System.Drawing.Point(6, 19)
        Me.uiLeftFromWorkspace.Name = "uiLeftFromWorkspace"
        Me.uiLeftFromWorkspace.Size = New System.Drawing.Size(122, 17)
        Me.uiLeftFromWorkspace.TabIndex = 0
        Me.uiLeftFromWorkspace.Text = "File from Workspace"
        Me.uiLeftFromWorkspace.UseVisualStyleBackColor = True
        '
        'uiRightSourceGroupBox
        '
        Me.uiRightSourceGroupBox.Controls.Add(Me.uiRightFromUnit)
        Me.uiRightSourceGroupBox.Controls.Add(Me.uiRightFromDisk)
        Me.uiRightSourceGroupBox.Controls.Add(Me.uiRightFromWorkspace)
        Me.uiRightSourceGroupBox.Location = New System.Drawing.Point(250, 27)
        Me.uiRightSourceGroupBox.Name = "uiRightSourceGroupBox"
        Me.uiRightSourceGroupBox.Size = New System.Drawing.Size(194, 92)
        Me.uiRightSourceGroupBox.TabIndex = 3
        Me.uiRightSourceGroupBox.TabStop = False
        Me.uiRightSourceGroupBox.Text = "Right Source"
        '
        'uiRightFromUnit
        '
        Me.uiRightFromUnit.AutoSize = True
        Me.uiRightFromUnit.Location = New System.Drawing.Point(6, 67)
        Me.uiRightFromUnit.Name = "uiRightFromUnit"
        Me.uiRightFromUnit.Size = New System.Drawing.Size(132, 17)
        Me.uiRightFromUnit.TabIndex = 2
        Me.uiRightFromUnit.Text = "Download file from unit"
        Me.uiRightFromUnit.UseVisualStyleBackColor = True
        '
        'uiRightFromDisk
        '
        Me.uiRightFromDisk.AutoSize = True
        Me.uiRightFromDisk.Location = New System.Drawing.Point(6, 43)
        Me.uiRightFromDisk.Name = "uiRightFromDisk"
        Me.uiRightFromDisk.Size = New System.Drawing.Size(86, 17)
        Me.uiRightFromDisk.TabIndex = 1
        Me.uiRightFromDisk.Text = "File from disk"
        Me.uiRightFromDisk.UseVisualStyleBackColor = True
        '
        'uiRightFromWorkspace
        '
        Me.uiRightFromWorkspace.AutoSize = True
        Me.uiRightFromWorkspace.Location = New System.Drawing.Point(6, 19)
        Me.uiRightFromWorkspace.Name = "uiRightFromWorkspace"
        Me.uiRightFromWorkspace.Size = New System.Drawing.Size(122, 17)
        Me.uiRightFromWorkspace.TabIndex = 0
        Me.uiRightFromWorkspace.Text = "File from Workspace"
        Me.uiRightFromWorkspace.UseVisualStyleBackColor = True
        '
        'uiLeftLabel
        '
        Me.uiLeftLabel.AutoSize = True
        Me.uiLeftLabel.Location = New System.Drawing.Point(25, 134)
        Me.uiLeftLabel.Name = "uiLeftLabel"
        Me.uiLeftLabel.Size = New System.Drawing.Size(62, 13)
        Me.uiLeftLabel.TabIndex = 4
        Me.uiLeftLabel.Text = "Left Source"
        '
        'uiLeftDownload
        '
        Me.uiLeftDownload.AutoSize = True
        Me.uiLeftDownload.Location = New System.Drawing.Point(231, 134)
        Me.uiLeftDownload.Name = "uiLeftDownload"
        Me.uiLeftDownload.Size = New System.Drawing.Size(55, 13)
        Me.uiLeftDownload.TabIndex = 5
        Me.uiLeftDownload.Text = "Download"
        '
        'uiLeftSelectUnit
        '
        Me.uiLeftSelectUnit.Location = New System.Drawing.Point(313, 129)
        Me.uiLeftSelectUnit.Name = "uiLeftSelectUnit"
        Me.uiLeftSelectUnit.Size = New System.Drawing.Size(98, 23)
        Me.uiLeftSelectUnit.TabIndex = 6
        Me.uiLeftSelectUnit.Text = "Select Unit"
        Me.uiLeftSelectUnit.UseVisualStyleBackColor = True
        '
        'uiLeftOpenFileBtn
        '
        Me.uiLeftOpenFileBtn.Image = CType(resources.GetObject("uiLeftOpenFileBtn.Image"), System.Drawing.Image)
        Me.uiLeftOpenFileBtn.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.uiLeftOpenFileBtn.Location = New System.Drawing.Point(127, 129)
        Me.uiLeftOpenFileBtn.Name = "uiLeftOpenFileBtn"
        Me.uiLeftOpenFileBtn.Size = New System.Drawing.Size(26, 24)
        Me.uiLeftOpenFileBtn.TabIndex = 7
        Me.uiLeftOpenFileBtn.UseVisualStyleBackColor = True
        '
        'uiLeftSelectedFileTextBox
        '
        Me.uiLeftSelectedFileTextBox.Location = New System.Drawing.Point(3, 3)
        Me.uiLeftSelectedFileTextBox.Name = "uiLeftSelectedFileTextBox"
        Me.uiLeftSelectedFileTextBox.ReadOnly = True
        Me.uiLeftSelectedFileTextBox.Size = New System.Drawing.Size(422, 20)
        Me.uiLeftSelectedFileTextBox.TabIndex = 8
        '
        'uiLeftSelectedFileComboBox
        '
        Me.uiLeftSelectedFileComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.uiLeftSelectedFileComboBox.FormattingEnabled = True
        Me.uiLeftSelectedFileComboBox.Location = New System.Drawing.Point(3, 29)
        Me.uiLeftSelectedFileComboBox.Name = "uiLeftSelectedFileComboBox"
        Me.uiLeftSelectedFileComboBox.Size = New System.Drawing.Size(422, 21)
        Me.uiLeftSelectedFileComboBox.TabIndex = 9
        '
        'uiRightSelectedFileComboBox
        '
        Me.uiRightSelectedFileComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.uiRightSelectedFileComboBox.FormattingEnabled = True
        Me.uiRightSelectedFileComboBox.Location = New System.Drawing.Point(3, 29)
        Me.uiRightSelectedFileComboBox.Name = "uiRightSelectedFileComboBox"
        Me.uiRightSelectedFileComboBox.Size = New System.Drawing.Size(422, 21)
        Me.uiRightSelectedFileComboBox.TabIndex = 15
        '
        'uiRightSelectedFileTextBox
        '
        Me.uiRightSelectedFileTextBox.Location = New System.Drawing.Point(3, 3)
        Me.uiRightSelectedFileTextBox.Name = "uiRightSelectedFileTextBox"
        Me.uiRightSelectedFileTextBox.ReadOnly = True
        Me.uiRightSelectedFileTextBox.Size = New System.Drawing.Size(422, 20)
        Me.uiRightSelectedFileTextBox.TabIndex = 14
        '
        'uiRightOpenFileBtn
        '
        Me.uiRightOpenFileBtn.Image = CType(resources.GetObject("uiRightOpenFileBtn.Image"), System.Drawing.Image)
        Me.uiRightOpenFileBtn.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.uiRightOpenFileBtn.Location = New System.Drawing.Point(127, 222)
        Me.uiRightOpenFileBtn.Name = "uiRightOpenFileBtn"
        Me.uiRightOpenFileBtn.Size = New System.Drawing.Size(26, 24)
        Me.uiRightOpenFileBtn.TabIndex = 13
        Me.uiRightOpenFileBtn.UseVisualStyleBackColor = True
        '
        'uiRightSelectUnit
        '
        Me.uiRightSelectUnit.Location = New System.Drawing.Point(313, 222)
        Me.uiRightSelectUnit.Name = "uiRightSelectUnit"
        Me.uiRightSelectUnit.Size = New System.Drawing.Size(98, 23)
        Me.uiRightSelectUnit.TabIndex = 12
        Me.uiRightSelectUnit.Text = "Select Unit"
        Me.uiRightSelectUnit.UseVisualStyleBackColor = True
        '
        'uiRightDownload
        '
        Me.uiRightDownload.AutoSize = True
        Me.uiRightDownload.Location = New System.Drawing.Point(231, 227)
        Me.uiRightDownload.Name = "uiRightDownload"
        Me.uiRightDownload.Size = New System.Drawing.Size(55, 13)
        Me.uiRightDownload.TabIndex = 11
        Me.uiRightDownload.Text = "Download"
        '
        'uiRightLabel
        '
        Me.uiRightLabel.AutoSize = True
        Me.uiRightLabel.Location = New System.Drawing.Point(25, 227)
        Me.uiRightLabel.Name = "uiRightLabel"
        Me.uiRightLabel.Size = New System.Drawing.Size(69, 13)
        Me.uiRightLabel.TabIndex = 10
        Me.uiRightLabel.Text = "Right Source"
        '
        'uiCompareBtn
        '
        Me.uiCompareBtn.Location = New System.Drawing.Point(129, 314)
        Me.uiCompareBtn.Name = "uiCompareBtn"
        Me.uiCompareBtn.Size = New System.Drawing.Size(75, 23)
        Me.uiCompareBtn.TabIndex = 16
        Me.uiCompareBtn.Text = "Compare"
        Me.uiCompareBtn.UseVisualStyleBackColor = True
        '
        'uiCloseBtn
        '
        Me.uiCloseBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.uiCloseBtn.Location = New System.Drawing.Point(223, 314)
        Me.uiCloseBtn.Name = "uiCloseBtn"
        Me.uiCloseBtn.Size = New System.Drawing.Size(75, 23)
        Me.uiCloseBtn.TabIndex = 17
        Me.uiCloseBtn.Text = "Close"
        Me.uiCloseBtn.UseVisualStyleBackColor = True
        '
        'uiLeftFlowLayoutPanel
        '
        Me.uiLeftFlowLayoutPanel.Controls.Add(Me.uiLeftSelectedFileTextBox)
        Me.uiLeftFlowLayoutPanel.Controls.Add(Me.uiLeftSelectedFileComboBox)
        Me.uiLeftFlowLayoutPanel.Location = New System.Drawing.Point(15, 158)
        Me.uiLeftFlowLayoutPanel.Name = "uiLeftFlowLayoutPanel"
        Me.uiLeftFlowLayoutPanel.Size = New System.Drawing.Size(431, 58)
        Me.uiLeftFlowLayoutPanel.TabIndex = 18
        '
        'uiRightFlowLayoutPanel
        '
        Me.uiRightFlowLayoutPanel.Controls.Add(Me.uiRightSelectedFileTextBox)
        Me.uiRightFlowLayoutPanel.Controls.Add(Me.uiRightSelectedFileComboBox)
        Me.uiRightFlowLayoutPanel.Location = New System.Drawing.Point(15, 252)
        Me.uiRightFlowLayoutPanel.Name = "uiRightFlowLayoutPanel"
        Me.uiRightFlowLayoutPanel.Size = New System.Drawing.Size(431, 56)
        Me.uiRightFlowLayoutPanel.TabIndex = 19
        '
        'leftErrorProvider
        '
        Me.leftErrorProvider.ContainerControl = Me
        '
        'rightErrorProvider
        '
        Me.rightErrorProvider.ContainerControl = Me
        '
        'FileCompareSetup
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.uiCloseBtn
        Me.ClientSize = New System.Drawing.Size(477, 343)
        Me.AutoSize = True
        Me.ControlBox = False
        Me.Controls.Add(Me.uiRightFlowLayoutPanel)
        Me.Controls.Add(Me.uiLeftFlowLayoutPanel)
        Me.Controls.Add(Me.uiCloseBtn)
        Me.Controls.Add(Me.uiCompareBtn)
        Me.Controls.Add(Me.uiRightOpenFileBtn)
        Me.Controls.Add(Me.uiRightSelectUnit)
        Me.Controls.Add(Me.uiRightDownload)
        Me.Controls.Add(Me.uiRightLabel)
        Me.Controls.Add(Me.uiLeftOpenFileBtn)
        Me.Controls.Add(Me.uiLeftSelectUnit)
        Me.Controls.Add(Me.uiLeftDownload)
        Me.Controls.Add(Me.uiLeftLabel)
        Me.Controls.Add(Me.uiRightSourceGroupBox)
        Me.Controls.Add(Me.uiLeftSourceGroupBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FileCompareSetup"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "BEST61850™ File Compare Setup"
        Me.uiLeftSourceGroupBox.ResumeLayout(False)
        Me.uiLeftSourceGroupBox.PerformLayout()
        Me.uiRightSourceGroupBox.ResumeLayout(False)
        Me.uiRightSourceGroupBox.PerformLayout()
        Me.uiLeftFlowLayoutPanel.ResumeLayout(False)
        Me.uiLeftFlowLayoutPanel.PerformLayout()
        Me.uiRightFlowLayoutPanel.ResumeLayout(False)
        Me.uiRightFlowLayoutPanel.PerformLayout()
        CType(Me.leftErrorProvider, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.rightErrorProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents uiLeftSourceGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents uiLeftFromUnit As System.Windows.Forms.RadioButton
    Friend WithEvents uiLeftFromDisk As System.Windows.Forms.RadioButton
    Friend WithEvents uiLeftFromWorkspace As System.Windows.Forms.RadioButton
    Friend WithEvents uiRightSourceGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents uiRightFromUnit As System.Windows.Forms.RadioButton
    Friend WithEvents uiRightFromDisk As System.Windows.Forms.RadioButton
    Friend WithEvents uiRightFromWorkspace As System.Windows.Forms.RadioButton
    Friend WithEvents uiLeftLabel As System.Windows.Forms.Label
    Friend WithEvents uiLeftDownload As System.Windows.Forms.Label
    Friend WithEvents uiLeftSelectUnit As System.Windows.Forms.Button
    Friend WithEvents uiLeftOpenFileBtn As System.Windows.Forms.Button
    Friend WithEvents uiLeftSelectedFileTextBox As System.Windows.Forms.TextBox
    Friend WithEvents uiLeftSelectedFileComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents uiRightSelectedFileComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents uiRightSelectedFileTextBox As System.Windows.Forms.TextBox
    Friend WithEvents uiRightOpenFileBtn As System.Windows.Forms.Button
    Friend WithEvents uiRightSelectUnit As System.Windows.Forms.Button
    Friend WithEvents uiRightDownload As System.Windows.Forms.Label
    Friend WithEvents uiRightLabel As System.Windows.Forms.Label
    Friend WithEvents uiCompareBtn As System.Windows.Forms.Button
    Friend WithEvents uiCloseBtn As System.Windows.Forms.Button
    Friend WithEvents uiLeftFlowLayoutPanel As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents uiRightFlowLayoutPanel As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents leftErrorProvider As System.Windows.Forms.ErrorProvider
    Friend WithEvents rightErrorProvider As System.Windows.Forms.ErrorProvider
End Class
