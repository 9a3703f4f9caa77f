<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConnectedUSB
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ConnectedUSB))
        Me.uiCancel = New System.Windows.Forms.Button
        Me.uiConnect = New System.Windows.Forms.Button
        Me.uiUSBDevices = New System.Windows.Forms.ListView
        Me.ModelName = New System.Windows.Forms.ColumnHeader
        Me.SerialNumber = New System.Windows.Forms.ColumnHeader
        Me.uiAddBtn = New System.Windows.Forms.Button
        Me.uiAddAllBtn = New System.Windows.Forms.Button
        Me.uiRefresh = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'uiCancel
        '
        resources.ApplyResources(Me.uiCancel, "uiCancel")
        Me.uiCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.uiCancel.Name = "uiCancel"
        Me.uiCancel.UseVisualStyleBackColor = True
        '
        'uiConnect
        '
        resources.ApplyResources(Me.uiConnect, "uiConnect")
        Me.uiConnect.Name = "uiConnect"
        Me.uiConnect.UseVisualStyleBackColor = True
        '
        'uiUSBDevices
        '
        Me.uiUSBDevices.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ModelName, Me.SerialNumber})
        Me.uiUSBDevices.FullRowSelect = True
        Me.uiUSBDevices.HideSelection = False
        resources.ApplyResources(Me.uiUSBDevices, "uiUSBDevices")
        Me.uiUSBDevices.MultiSelect = False
        Me.uiUSBDevices.Name = "uiUSBDevices"
        Me.uiUSBDevices.UseCompatibleStateImageBehavior = False
        Me.uiUSBDevices.View = System.Windows.Forms.View.Details
        '
        'ModelName
        '
        resources.ApplyResources(Me.ModelName, "ModelName")
        '
        'SerialNumber
        '
        resources.ApplyResources(Me.SerialNumber, "SerialNumber")
        '
        'uiAddBtn
        '
        resources.ApplyResources(Me.uiAddBtn, "uiAddBtn")
        Me.uiAddBtn.Name = "uiAddBtn"
        Me.uiAddBtn.UseVisualStyleBackColor = True
        '
        'uiAddAllBtn
        '
        resources.ApplyResources(Me.uiAddAllBtn, "uiAddAllBtn")
        Me.uiAddAllBtn.Name = "uiAddAllBtn"
        Me.uiAddAllBtn.UseVisualStyleBackColor = True
        '
        'uiRefresh
        '
        resources.ApplyResources(Me.uiRefresh, "uiRefresh")
        Me.uiRefresh.Name = "uiRefresh"
        Me.uiRefresh.UseVisualStyleBackColor = True
        '
        'ConnectedUSB
        '
        Me.AcceptButton = Me.uiConnect
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.CancelButton = Me.uiCancel
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.uiRefresh)
        Me.Controls.Add(Me.uiAddAllBtn)
        Me.Controls.Add(Me.uiAddBtn)
        Me.Controls.Add(Me.uiUSBDevices)
        Me.Controls.Add(Me.uiCancel)
        Me.Controls.Add(Me.uiConnect)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ConnectedUSB"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents uiCancel As System.Windows.Forms.Button
    Private WithEvents uiConnect As System.Windows.Forms.Button
    Friend WithEvents uiUSBDevices As System.Windows.Forms.ListView
    Friend WithEvents ModelName As System.Windows.Forms.ColumnHeader
    Friend WithEvents SerialNumber As System.Windows.Forms.ColumnHeader
    Private WithEvents uiAddBtn As System.Windows.Forms.Button
    Private WithEvents uiAddAllBtn As System.Windows.Forms.Button
    Private WithEvents uiRefresh As System.Windows.Forms.Button
End Class
