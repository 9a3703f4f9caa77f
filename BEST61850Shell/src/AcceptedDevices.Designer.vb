<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AcceptedDevices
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
        Me.uiAcceptedCertsList = New System.Windows.Forms.DataGridView()
        Me.IPAddress = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SHA1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Signature = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FlowLayoutPanel1 = New System.Windows.Forms.FlowLayoutPanel()
        Me.uiDeleteSelected = New System.Windows.Forms.Button()
        Me.uiClearAllBtn = New System.Windows.Forms.Button()
        Me.uiCloseBtn = New System.Windows.Forms.Button()
        CType(Me.uiAcceptedCertsList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FlowLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'uiAcceptedCertsList
        '
        Me.uiAcceptedCertsList.AllowUserToAddRows = False
        Me.uiAcceptedCertsList.AllowUserToDeleteRows = False
        Me.uiAcceptedCertsList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.uiAcceptedCertsList.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.IPAddress, Me.SHA1, Me.Signature})
        Me.uiAcceptedCertsList.Location = New System.Drawing.Point(3, 3)
        Me.uiAcceptedCertsList.Name = "uiAcceptedCertsList"
        Me.uiAcceptedCertsList.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.uiAcceptedCertsList.Size = New System.Drawing.Size(536, 242)
        Me.uiAcceptedCertsList.TabIndex = 0
        '
        'IPAddress
        '
        Me.IPAddress.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.IPAddress.HeaderText = "IP Address"
        Me.IPAddress.Name = "IPAddress"
        Me.IPAddress.ReadOnly = True
        Me.IPAddress.Width = 83
        '
        'SHA1
        '
        Me.SHA1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.SHA1.HeaderText = "SHA1"
        Me.SHA1.Name = "SHA1"
        Me.SHA1.ReadOnly = True
        '
        'Signature
        '
        Me.Signature.HeaderText = "Signature"
        Me.Signature.Name = "Signature"
        Me.Signature.ReadOnly = True
        Me.Signature.Visible = False
        '
        'FlowLayoutPanel1
        '
        Me.FlowLayoutPanel1.AutoSize = True
        Me.FlowLayoutPanel1.Controls.Add(Me.uiAcceptedCertsList)
        Me.FlowLayoutPanel1.Controls.Add(Me.uiDeleteSelected)
        Me.FlowLayoutPanel1.Controls.Add(Me.uiClearAllBtn)
        Me.FlowLayoutPanel1.Controls.Add(Me.uiCloseBtn)
        Me.FlowLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FlowLayoutPanel1.FlowDirection = System.Windows.Forms.FlowDirection.TopDown
        Me.FlowLayoutPanel1.Location = New System.Drawing.Point(0, 0)
        Me.FlowLayoutPanel1.Name = "FlowLayoutPanel1"
        Me.FlowLayoutPanel1.Size = New System.Drawing.Size(635, 251)
        Me.FlowLayoutPanel1.TabIndex = 4
        '
        'uiDeleteSelected
        '
        Me.uiDeleteSelected.AutoSize = True
        Me.uiDeleteSelected.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.uiDeleteSelected.Location = New System.Drawing.Point(545, 3)
        Me.uiDeleteSelected.Name = "uiDeleteSelected"
        Me.uiDeleteSelected.Size = New System.Drawing.Size(62, 36)
        Me.uiDeleteSelected.TabIndex = 2
        Me.uiDeleteSelected.Text = "Delete" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Selected"
        Me.uiDeleteSelected.UseVisualStyleBackColor = True
        '
        'uiClearAllBtn
        '
        Me.uiClearAllBtn.AutoSize = True
        Me.uiClearAllBtn.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.uiClearAllBtn.Location = New System.Drawing.Point(545, 45)
        Me.uiClearAllBtn.Name = "uiClearAllBtn"
        Me.uiClearAllBtn.Size = New System.Drawing.Size(62, 23)
        Me.uiClearAllBtn.TabIndex = 1
        Me.uiClearAllBtn.Text = "Delete All"
        Me.uiClearAllBtn.UseVisualStyleBackColor = True
        '
        'uiCloseBtn
        '
        Me.uiCloseBtn.AutoSize = True
        Me.uiCloseBtn.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.uiCloseBtn.Location = New System.Drawing.Point(545, 74)
        Me.uiCloseBtn.Name = "uiCloseBtn"
        Me.uiCloseBtn.Size = New System.Drawing.Size(62, 23)
        Me.uiCloseBtn.TabIndex = 3
        Me.uiCloseBtn.Text = "Close"
        Me.uiCloseBtn.UseVisualStyleBackColor = True
        '
        'AcceptedDevices
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(635, 251)
        Me.Controls.Add(Me.FlowLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "AcceptedDevices"
        Me.Text = "Accepted Devices"
        CType(Me.uiAcceptedCertsList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FlowLayoutPanel1.ResumeLayout(False)
        Me.FlowLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents uiAcceptedCertsList As System.Windows.Forms.DataGridView
    Friend WithEvents IPAddress As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SHA1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Signature As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents uiDeleteSelected As System.Windows.Forms.Button
    Friend WithEvents uiClearAllBtn As System.Windows.Forms.Button
    Friend WithEvents uiCloseBtn As System.Windows.Forms.Button
End Class
