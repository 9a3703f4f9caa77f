<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ForwardConnectionLogon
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
    Friend WithEvents uiUserNameLbl As System.Windows.Forms.Label
    Friend WithEvents uiPasswordLbl As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ForwardConnectionLogon))
        Me.uiUserNameLbl = New System.Windows.Forms.Label()
        Me.uiPasswordLbl = New System.Windows.Forms.Label()
        Me.uiUsername = New System.Windows.Forms.TextBox()
        Me.uiPassword = New System.Windows.Forms.TextBox()
        Me.uiLogOn = New System.Windows.Forms.Button()
        Me.uiCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'uiUserNameLbl
        '
        resources.ApplyResources(Me.uiUserNameLbl, "uiUserNameLbl")
        Me.uiUserNameLbl.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.uiUserNameLbl.Name = "uiUserNameLbl"
        '
        'uiPasswordLbl
        '
        resources.ApplyResources(Me.uiPasswordLbl, "uiPasswordLbl")
        Me.uiPasswordLbl.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.uiPasswordLbl.Name = "uiPasswordLbl"
        '
        'uiUsername
        '
        resources.ApplyResources(Me.uiUsername, "uiUsername")
        Me.uiUsername.Name = "uiUsername"
        '
        'uiPassword
        '
        resources.ApplyResources(Me.uiPassword, "uiPassword")
        Me.uiPassword.Name = "uiPassword"
        '
        'uiLogOn
        '
        resources.ApplyResources(Me.uiLogOn, "uiLogOn")
        Me.uiLogOn.Name = "uiLogOn"
        Me.uiLogOn.UseVisualStyleBackColor = True
        '
        'uiCancel
        '
        Me.uiCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.uiCancel, "uiCancel")
        Me.uiCancel.Name = "uiCancel"
        Me.uiCancel.UseVisualStyleBackColor = True
        '
        'ForwardConnectionLogon
        '
        Me.AcceptButton = Me.uiLogOn
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.uiCancel
        Me.Controls.Add(Me.uiCancel)
        Me.Controls.Add(Me.uiLogOn)
        Me.Controls.Add(Me.uiPassword)
        Me.Controls.Add(Me.uiUsername)
        Me.Controls.Add(Me.uiPasswordLbl)
        Me.Controls.Add(Me.uiUserNameLbl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ForwardConnectionLogon"
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents uiUsername As System.Windows.Forms.TextBox
    Friend WithEvents uiPassword As System.Windows.Forms.TextBox
    Friend WithEvents uiLogOn As System.Windows.Forms.Button
    Friend WithEvents uiCancel As System.Windows.Forms.Button
End Class
