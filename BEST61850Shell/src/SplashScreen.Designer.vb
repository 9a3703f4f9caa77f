<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SplashScreen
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

  Friend WithEvents uiCompanyImage As System.Windows.Forms.PictureBox
  Friend WithEvents uiWebsite As System.Windows.Forms.Label
  Friend WithEvents uiCopyright As System.Windows.Forms.Label
  Friend WithEvents uiVersion As System.Windows.Forms.Label
  Friend WithEvents BaslerLine1 As Basler.BESTCOMS.CustomControls.BaslerLine
  Friend WithEvents BaslerLine2 As Basler.BESTCOMS.CustomControls.BaslerLine
  Friend WithEvents BaslerLine3 As Basler.BESTCOMS.CustomControls.BaslerLine
  Friend WithEvents uiProduct As System.Windows.Forms.RichTextBox
  Friend WithEvents uiCompany As System.Windows.Forms.Label
  Friend WithEvents BaslerLine4 As Basler.BESTCOMS.CustomControls.BaslerLine
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SplashScreen))
    Me.uiCompanyImage = New System.Windows.Forms.PictureBox()
    Me.uiWebsite = New System.Windows.Forms.Label()
    Me.uiCopyright = New System.Windows.Forms.Label()
    Me.uiVersion = New System.Windows.Forms.Label()
    Me.BaslerLine1 = New Basler.BESTCOMS.CustomControls.BaslerLine()
    Me.BaslerLine2 = New Basler.BESTCOMS.CustomControls.BaslerLine()
    Me.BaslerLine3 = New Basler.BESTCOMS.CustomControls.BaslerLine()
    Me.BaslerLine4 = New Basler.BESTCOMS.CustomControls.BaslerLine()
    Me.uiProduct = New System.Windows.Forms.RichTextBox()
    Me.uiCompany = New System.Windows.Forms.Label()
    CType(Me.uiCompanyImage, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'uiCompanyImage
    '
    Me.uiCompanyImage.BackColor = System.Drawing.Color.FromArgb(CType(CType(15, Byte), Integer), CType(CType(55, Byte), Integer), CType(CType(168, Byte), Integer))
    resources.ApplyResources(Me.uiCompanyImage, "uiCompanyImage")
    Me.uiCompanyImage.Name = "uiCompanyImage"
    Me.uiCompanyImage.TabStop = False
    '
    'uiWebsite
    '
    resources.ApplyResources(Me.uiWebsite, "uiWebsite")
    Me.uiWebsite.ForeColor = System.Drawing.Color.White
    Me.uiWebsite.Name = "uiWebsite"
    '
    'uiCopyright
    '
    resources.ApplyResources(Me.uiCopyright, "uiCopyright")
    Me.uiCopyright.ForeColor = System.Drawing.Color.White
    Me.uiCopyright.Name = "uiCopyright"
    '
    'uiVersion
    '
    resources.ApplyResources(Me.uiVersion, "uiVersion")
    Me.uiVersion.ForeColor = System.Drawing.Color.White
    Me.uiVersion.Name = "uiVersion"
    '
    'BaslerLine1
    '
    Me.BaslerLine1.ForeColor = System.Drawing.Color.White
    Me.BaslerLine1.Length = 380
    resources.ApplyResources(Me.BaslerLine1, "BaslerLine1")
    Me.BaslerLine1.Name = "BaslerLine1"
    Me.BaslerLine1.PenWidth = 2.0!
    Me.BaslerLine1.TabStop = False
    '
    'BaslerLine2
    '
    Me.BaslerLine2.ForeColor = System.Drawing.Color.White
    Me.BaslerLine2.IsHorizontal = True
    Me.BaslerLine2.Length = 452
    resources.ApplyResources(Me.BaslerLine2, "BaslerLine2")
    Me.BaslerLine2.Name = "BaslerLine2"
    Me.BaslerLine2.PenWidth = 2.0!
    Me.BaslerLine2.TabStop = False
    '
    'BaslerLine3
    '
    Me.BaslerLine3.ForeColor = System.Drawing.Color.White
    Me.BaslerLine3.Length = 380
    resources.ApplyResources(Me.BaslerLine3, "BaslerLine3")
    Me.BaslerLine3.Name = "BaslerLine3"
    Me.BaslerLine3.PenWidth = 2.0!
    Me.BaslerLine3.TabStop = False
    '
    'BaslerLine4
    '
    Me.BaslerLine4.ForeColor = System.Drawing.Color.White
    Me.BaslerLine4.IsHorizontal = True
    Me.BaslerLine4.Length = 454
    resources.ApplyResources(Me.BaslerLine4, "BaslerLine4")
    Me.BaslerLine4.Name = "BaslerLine4"
    Me.BaslerLine4.PenWidth = 2.0!
    Me.BaslerLine4.TabStop = False
    '
    'uiProduct
    '
    Me.uiProduct.BackColor = System.Drawing.Color.FromArgb(CType(CType(15, Byte), Integer), CType(CType(55, Byte), Integer), CType(CType(168, Byte), Integer))
    Me.uiProduct.BorderStyle = System.Windows.Forms.BorderStyle.None
    resources.ApplyResources(Me.uiProduct, "uiProduct")
    Me.uiProduct.ForeColor = System.Drawing.Color.White
    Me.uiProduct.Name = "uiProduct"
    Me.uiProduct.ReadOnly = True
    Me.uiProduct.TabStop = False
    '
    'uiCompany
    '
    resources.ApplyResources(Me.uiCompany, "uiCompany")
    Me.uiCompany.ForeColor = System.Drawing.Color.White
    Me.uiCompany.Name = "uiCompany"
    '
    'SplashScreen
    '
    resources.ApplyResources(Me, "$this")
    Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(15, Byte), Integer), CType(CType(55, Byte), Integer), CType(CType(168, Byte), Integer))
    Me.Controls.Add(Me.uiProduct)
    Me.Controls.Add(Me.BaslerLine4)
    Me.Controls.Add(Me.BaslerLine3)
    Me.Controls.Add(Me.BaslerLine2)
    Me.Controls.Add(Me.BaslerLine1)
    Me.Controls.Add(Me.uiVersion)
    Me.Controls.Add(Me.uiCopyright)
    Me.Controls.Add(Me.uiWebsite)
    Me.Controls.Add(Me.uiCompany)
    Me.Controls.Add(Me.uiCompanyImage)
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
    Me.Name = "SplashScreen"
    Me.ShowInTaskbar = False
    Me.TopMost = True
    CType(Me.uiCompanyImage, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub
End Class
