<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FileCompare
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FileCompare))
        Me.uiCompareList = New DevExpress.XtraTreeList.TreeList()
        Me.uiLeftColumn = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.uiEqualsColumn = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.uiRightColumn = New DevExpress.XtraTreeList.Columns.TreeListColumn()
        Me.uiCloseBtn = New System.Windows.Forms.Button()
        Me.uiIncludeDiffsGB = New System.Windows.Forms.GroupBox()
        Me.uiShowDiffsRB = New System.Windows.Forms.RadioButton()
        Me.uiShowAllRB = New System.Windows.Forms.RadioButton()
        Me.uiPrintBtn = New System.Windows.Forms.Button()
        Me.uiLeftTB = New System.Windows.Forms.TextBox()
        Me.uiRightTB = New System.Windows.Forms.TextBox()
        Me.uiTotalLabel = New System.Windows.Forms.Label()
        Me.uiDiffLabel = New System.Windows.Forms.Label()
        CType(Me.uiCompareList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.uiIncludeDiffsGB.SuspendLayout()
        Me.SuspendLayout()
        '
        'uiCompareList
        '
        Me.uiCompareList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.uiCompareList.ColumnPanelRowHeight = 35
        Me.uiCompareList.Columns.AddRange(New DevExpress.XtraTreeList.Columns.TreeListColumn() {Me.uiLeftColumn, Me.uiEqualsColumn, Me.uiRightColumn})
        Me.uiCompareList.CustomizationFormBounds = New System.Drawing.Rectangle(839, 433, 216, 192)
        Me.uiCompareList.Location = New System.Drawing.Point(12, 58)
        Me.uiCompareList.Name = "uiCompareList"
        Me.uiCompareList.OptionsBehavior.Editable = False
        Me.uiCompareList.OptionsBehavior.EnableFiltering = True
        Me.uiCompareList.OptionsMenu.EnableColumnMenu = False
        Me.uiCompareList.OptionsView.ShowFilterPanelMode = DevExpress.XtraTreeList.ShowFilterPanelMode.Never
        Me.uiCompareList.OptionsView.ShowIndicator = False
        Me.uiCompareList.OptionsView.ShowVertLines = False
        Me.uiCompareList.Size = New System.Drawing.Size(680, 377)
        Me.uiCompareList.TabIndex = 0
        '
        'uiLeftColumn
        '
        Me.uiLeftColumn.AppearanceHeader.Options.UseTextOptions = True
        Me.uiLeftColumn.AppearanceHeader.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisPath
        Me.uiLeftColumn.Caption = "TreeListColumn1"
        Me.uiLeftColumn.FieldName = "Left"
        Me.uiLeftColumn.Name = "uiLeftColumn"
        Me.uiLeftColumn.OptionsColumn.AllowSort = False
        Me.uiLeftColumn.OptionsFilter.AllowFilter = False
        Me.uiLeftColumn.Visible = True
        Me.uiLeftColumn.VisibleIndex = 0
        Me.uiLeftColumn.Width = 278
        '
        'uiEqualsColumn
        '
        Me.uiEqualsColumn.AppearanceCell.Options.UseTextOptions = True
        Me.uiEqualsColumn.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Center
        Me.uiEqualsColumn.Caption = " "
        Me.uiEqualsColumn.FieldName = "Sign"
        Me.uiEqualsColumn.Name = "uiEqualsColumn"
        Me.uiEqualsColumn.OptionsColumn.AllowSize = False
        Me.uiEqualsColumn.OptionsColumn.AllowSort = False
        Me.uiEqualsColumn.OptionsColumn.FixedWidth = True
        Me.uiEqualsColumn.OptionsFilter.AllowFilter = False
        Me.uiEqualsColumn.Visible = True
        Me.uiEqualsColumn.VisibleIndex = 1
        Me.uiEqualsColumn.Width = 40
        '
        'uiRightColumn
        '
        Me.uiRightColumn.AppearanceHeader.Options.UseTextOptions = True
        Me.uiRightColumn.AppearanceHeader.TextOptions.Trimming = DevExpress.Utils.Trimming.EllipsisPath
        Me.uiRightColumn.Caption = "TreeListColumn3"
        Me.uiRightColumn.FieldName = "Right"
        Me.uiRightColumn.Name = "uiRightColumn"
        Me.uiRightColumn.OptionsColumn.AllowSort = False
        Me.uiRightColumn.OptionsFilter.AllowFilter = False
        Me.uiRightColumn.Visible = True
        Me.uiRightColumn.VisibleIndex = 2
        Me.uiRightColumn.Width = 278
        '
        'uiCloseBtn
        '
        Me.uiCloseBtn.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.uiCloseBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.uiCloseBtn.Location = New System.Drawing.Point(366, 514)
        Me.uiCloseBtn.Name = "uiCloseBtn"
        Me.uiCloseBtn.Size = New System.Drawing.Size(92, 36)
        Me.uiCloseBtn.TabIndex = 1
        Me.uiCloseBtn.Text = "Close"
        Me.uiCloseBtn.UseVisualStyleBackColor = True
        '
        'uiIncludeDiffsGB
        '
        Me.uiIncludeDiffsGB.Controls.Add(Me.uiShowDiffsRB)
        Me.uiIncludeDiffsGB.Controls.Add(Me.uiShowAllRB)
        Me.uiIncludeDiffsGB.Location = New System.Drawing.Point(12, 3)
        Me.uiIncludeDiffsGB.Name = "uiIncludeDiffsGB"
        Me.uiIncludeDiffsGB.Size = New System.Drawing.Size(240, 49)
        Me.uiIncludeDiffsGB.TabIndex = 2
        Me.uiIncludeDiffsGB.TabStop = False
        '
        'uiShowDiffsRB
        '
        Me.uiShowDiffsRB.AutoSize = True
        Me.uiShowDiffsRB.Location = New System.Drawing.Point(117, 19)
        Me.uiShowDiffsRB.Name = "uiShowDiffsRB"
        Me.uiShowDiffsRB.Size = New System.Drawing.Size(109, 17)
        Me.uiShowDiffsRB.TabIndex = 1
        Me.uiShowDiffsRB.TabStop = True
        Me.uiShowDiffsRB.Text = "Show Differences"
        Me.uiShowDiffsRB.UseVisualStyleBackColor = True
        '
        'uiShowAllRB
        '
        Me.uiShowAllRB.AutoSize = True
        Me.uiShowAllRB.Location = New System.Drawing.Point(6, 19)
        Me.uiShowAllRB.Name = "uiShowAllRB"
        Me.uiShowAllRB.Size = New System.Drawing.Size(101, 17)
        Me.uiShowAllRB.TabIndex = 0
        Me.uiShowAllRB.TabStop = True
        Me.uiShowAllRB.Text = "Show All Values"
        Me.uiShowAllRB.UseVisualStyleBackColor = True
        '
        'uiPrintBtn
        '
        Me.uiPrintBtn.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.uiPrintBtn.Location = New System.Drawing.Point(220, 514)
        Me.uiPrintBtn.Name = "uiPrintBtn"
        Me.uiPrintBtn.Size = New System.Drawing.Size(92, 36)
        Me.uiPrintBtn.TabIndex = 3
        Me.uiPrintBtn.Text = "Print"
        Me.uiPrintBtn.UseVisualStyleBackColor = True
        '
        'uiLeftTB
        '
        Me.uiLeftTB.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.uiLeftTB.Location = New System.Drawing.Point(12, 441)
        Me.uiLeftTB.Name = "uiLeftTB"
        Me.uiLeftTB.ReadOnly = True
        Me.uiLeftTB.Size = New System.Drawing.Size(680, 20)
        Me.uiLeftTB.TabIndex = 4
        '
        'uiRightTB
        '
        Me.uiRightTB.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.uiRightTB.Location = New System.Drawing.Point(12, 467)
        Me.uiRightTB.Name = "uiRightTB"
        Me.uiRightTB.ReadOnly = True
        Me.uiRightTB.Size = New System.Drawing.Size(680, 20)
        Me.uiRightTB.TabIndex = 5
        '
        'uiTotalLabel
        '
        Me.uiTotalLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.uiTotalLabel.AutoSize = True
        Me.uiTotalLabel.Location = New System.Drawing.Point(15, 503)
        Me.uiTotalLabel.Name = "uiTotalLabel"
        Me.uiTotalLabel.Size = New System.Drawing.Size(39, 13)
        Me.uiTotalLabel.TabIndex = 6
        Me.uiTotalLabel.Text = "Label1"
        '
        'uiDiffLabel
        '
        Me.uiDiffLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.uiDiffLabel.AutoSize = True
        Me.uiDiffLabel.Location = New System.Drawing.Point(15, 526)
        Me.uiDiffLabel.Name = "uiDiffLabel"
        Me.uiDiffLabel.Size = New System.Drawing.Size(39, 13)
        Me.uiDiffLabel.TabIndex = 7
        Me.uiDiffLabel.Text = "Label2"
        '
        'FileCompare
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.uiCloseBtn
        Me.ClientSize = New System.Drawing.Size(704, 562)
        Me.Controls.Add(Me.uiDiffLabel)
        Me.Controls.Add(Me.uiTotalLabel)
        Me.Controls.Add(Me.uiRightTB)
        Me.Controls.Add(Me.uiLeftTB)
        Me.Controls.Add(Me.uiPrintBtn)
        Me.Controls.Add(Me.uiIncludeDiffsGB)
        Me.Controls.Add(Me.uiCloseBtn)
        Me.Controls.Add(Me.uiCompareList)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(636, 550)
        Me.Name = "FileCompare"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "BEST61850™ File Compare"
        CType(Me.uiCompareList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.uiIncludeDiffsGB.ResumeLayout(False)
        Me.uiIncludeDiffsGB.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents uiCompareList As DevExpress.XtraTreeList.TreeList
    Friend WithEvents uiLeftColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents uiEqualsColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents uiRightColumn As DevExpress.XtraTreeList.Columns.TreeListColumn
    Friend WithEvents uiCloseBtn As System.Windows.Forms.Button
    Friend WithEvents uiIncludeDiffsGB As System.Windows.Forms.GroupBox
    Friend WithEvents uiShowDiffsRB As System.Windows.Forms.RadioButton
    Friend WithEvents uiShowAllRB As System.Windows.Forms.RadioButton
    Friend WithEvents uiPrintBtn As System.Windows.Forms.Button
    Friend WithEvents uiLeftTB As System.Windows.Forms.TextBox
    Friend WithEvents uiRightTB As System.Windows.Forms.TextBox
    Friend WithEvents uiTotalLabel As System.Windows.Forms.Label
    Friend WithEvents uiDiffLabel As System.Windows.Forms.Label
End Class
