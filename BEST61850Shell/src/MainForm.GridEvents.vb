Imports Basler.BEST61850.Logic
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer

#Region "Controls' events"
#Region "Datasets"
    ''' <summary>
    ''' Display Dataset's FCDA members for user selected <see cref="Dataset"/> when selection on gvView <see cref="gvDataset"/> has been changed
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub gvDataset_FocusedRowChanged(ByVal sender As Object, ByVal e As FocusedRowChangedEventArgs) _
        Handles gvDataset.FocusedRowChanged
        If gvDataset.GetFocusedDataRow() IsNot Nothing Then
            ' Column 0 of the dataset grid holds the dataset name, which is the key the controller
            ' uses to look up FCDA members. GetFocusedDataRow returns Nothing when no data row is
            ' focused, so nothing is shown then.
            Dim datasetName As String = gvDataset.GetFocusedDataRow()(0).ToString()
            _controller.PopulateDatasetFCDA(datasetName)
        End If
    End Sub
#End Region

#Region "Deadbands"
    ''' <summary>
    ''' Display <see cref="Deadband"/> details for user selected <see cref="Deadband"/> when selection on gvView <see cref="gvLNwithDeadbands"/> has been changed
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub gvLNwithDeadbands_FocusedRowChanged(ByVal sender As Object, ByVal e As FocusedRowChangedEventArgs) _
        Handles gvLNwithDeadbands.FocusedRowChanged
        With gvLNwithDeadbands
            If gvLNwithDeadbands.GetFocusedDataRow() IsNot Nothing Then
                ' The key is built as ldInst.lnType.lnClass.inst.prefix, taken from columns 4, 1, 0, 2
                ' and 3 in that order. For example, "LD0.T1.MMXU.1.". This format must match the one in
                ' ShowDeadbandeditor, or details and editor will look up different entries.
                Dim ldInst As String = .GetFocusedDataRow()(4).ToString()
                Dim lnType As String = .GetFocusedDataRow()(1).ToString()
                Dim lnClass As String = .GetFocusedDataRow()(0).ToString()
                Dim inst As String = .GetFocusedDataRow()(2).ToString()
                Dim prefix As String = .GetFocusedDataRow()(3).ToString()
                Dim deadbandKey As String _
                    = String.Format("{0}.{1}.{2}.{3}.{4}", ldInst, lnType, lnClass, inst, prefix)
                _controller.PopulateDeadbandDetails(deadbandKey)
            End If
        End With
    End Sub
#End Region

#Region "Goose Publish"
    ''' <summary>
    ''' Display <see cref="GoosePublish"/> details for user selected <see cref="GoosePublish"/> when selection on gvView <see cref="gvPublishedGoose"/> has been changed
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub gvPublishedGoose_FocusedRowChanged(ByVal sender As Object, ByVal e As FocusedRowChangedEventArgs) _
        Handles gvPublishedGoose.FocusedRowChanged
        If gvPublishedGoose.GetFocusedDataRow() IsNot Nothing Then
            Dim gooseName As String = gvPublishedGoose.GetFocusedDataRow()(0).ToString()
            _controller.PopulatePublishedGooseDetails(gooseName)
        End If
    End Sub

#End Region

#Region "Goose Subscribe, Subscribed data"
    ''' <summary>
    ''' Focus the same row on the GooseSource view when clicking the GooseDestination view
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub gvSubscribedGooseDestinationView_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles gvSubscribedGooseDestinationView.Click

        ' Row handles are copied straight across to the other view. This assumes row N of the
        ' source view and row N of the destination view describe the same subscription. Only the
        ' first selected row is mirrored.
        If gvSubscribedGooseDestinationView.GetSelectedRows().Count > 0 Then
            gvSubscribedGooseSourceView.FocusedRowHandle = gvSubscribedGooseDestinationView.GetSelectedRows()(0)
        End If
    End Sub

    ''' <summary>
    ''' Focus the same row on the GooseDestination view when clicking the GooseSource view
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub gvSubscribedGooseSourceView_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles gvSubscribedGooseSourceView.Click

        If gvSubscribedGooseSourceView.GetSelectedRows().Count > 0 Then
            gvSubscribedGooseDestinationView.FocusedRowHandle = gvSubscribedGooseSourceView.GetSelectedRows()(0)
        End If
    End Sub
#End Region

#Region "Grid Double Click Events"
    Private Sub dgvPublishedGoose_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles dgvPublishedGoose.DoubleClick
        ' DoubleClick passes plain EventArgs. Only a DXMouseEventArgs carries the click position
        ' needed for hit testing, so any other kind of double click does nothing.
        Dim args As DXMouseEventArgs = TryCast(e, DXMouseEventArgs)
        If args IsNot Nothing Then
            Dim hitInfo As GridHitInfo = gvPublishedGoose.CalcHitInfo(New Drawing.Point(args.X, args.Y))
            ' A double click on a row edits the focused entry. A double click on empty grid space
            ' adds a new entry, but not on the column header panel, and only for an SCLIED node
            ' marked ValidAddEditNode.
            If hitInfo.InRow Then
                Me._controller.OpenFormForGoosePublish(MainFormController.AddEditMode.Edit)
            ElseIf (Not hitInfo.InColumnPanel AndAlso
                    Me._controller.CurrentlyDisplayedTreeNode.IEDType = SCLManager.IEDType.SCLIED AndAlso
                    Me._controller.CurrentlyDisplayedTreeNode.ValidAddEditNode) Then
                Me._controller.OpenFormForGoosePublish(MainFormController.AddEditMode.Add)
            End If
        End If
    End Sub
    Private Sub gvSubscribedGooseDestinationView_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) _
        Handles gvSubscribedGooseDestinationView.DoubleClick
        Dim args As DXMouseEventArgs = TryCast(e, DXMouseEventArgs)
        If args IsNot Nothing Then
            Dim hitInfo As GridHitInfo = gvSubscribedGooseDestinationView.CalcHitInfo(New Drawing.Point(args.X, args.Y))
            ' Same rule as the published goose grid: row means edit, empty space on an editable
            ' node means add.
            If hitInfo.InRow Then
                Me._controller.OpenFormForGooseSubscribe(MainFormController.AddEditMode.Edit)
            ElseIf (Not hitInfo.InColumnPanel AndAlso
                    Me._controller.CurrentlyDisplayedTreeNode.IEDType = SCLManager.IEDType.SCLIED AndAlso
                    Me._controller.CurrentlyDisplayedTreeNode.ValidAddEditNode) Then
                Me._controller.OpenFormForGooseSubscribe(MainFormController.AddEditMode.Add)
            End If
        End If
    End Sub
    Private Sub dgvDataset_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles dgvDataset.DoubleClick
        Dim args As DXMouseEventArgs = TryCast(e, DXMouseEventArgs)
        If args IsNot Nothing Then
            Dim hitInfo As GridHitInfo = gvDataset.CalcHitInfo(New Drawing.Point(args.X, args.Y))
            ' Same rule as the published goose grid: row means edit, empty space on an editable
            ' node means add.
            If hitInfo.InRow Then
                Me._controller.OpenFormForDataset(MainFormController.AddEditMode.Edit)
            ElseIf (Not hitInfo.InColumnPanel AndAlso
                    Me._controller.CurrentlyDisplayedTreeNode.IEDType = SCLManager.IEDType.SCLIED AndAlso
                    Me._controller.CurrentlyDisplayedTreeNode.ValidAddEditNode) Then
                Me._controller.OpenFormForDataset(MainFormController.AddEditMode.Add)
            End If
        End If
    End Sub
    Private Sub gvLNwithDeadbands_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) _
        Handles gvLNwithDeadbands.DoubleClick
        Dim args As DXMouseEventArgs = TryCast(e, DXMouseEventArgs)
        ' The deadband grid has no add branch. Only a double click on a row opens the editor, and
        ' anywhere else is ignored.
        If args IsNot Nothing AndAlso gvLNwithDeadbands.CalcHitInfo(New Drawing.Point(args.X, args.Y)).InRow Then
            Me.ShowDeadbandeditor()
        End If
    End Sub
    Private Sub gvReportControls_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) _
        Handles gvReportControls.DoubleClick
        Dim args As DXMouseEventArgs = TryCast(e, DXMouseEventArgs)
        If args IsNot Nothing Then
            Dim hitInfo As GridHitInfo = gvReportControls.CalcHitInfo(New Drawing.Point(args.X, args.Y))
            ' Same rule as the published goose grid: row means edit, empty space on an editable
            ' node means add.
            If hitInfo.InRow Then
                Me._controller.OpenFormForReportControl(MainFormController.AddEditMode.Edit)
            ElseIf (Not hitInfo.InColumnPanel AndAlso
                    Me._controller.CurrentlyDisplayedTreeNode.IEDType = SCLManager.IEDType.SCLIED AndAlso
                    Me._controller.CurrentlyDisplayedTreeNode.ValidAddEditNode) Then
                Me._controller.OpenFormForReportControl(MainFormController.AddEditMode.Add)
            End If
        End If
    End Sub
    Private Sub gvSubscribedGooseSourceView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles gvSubscribedGooseSourceView.DoubleClick
        Dim args As DXMouseEventArgs = TryCast(e, DXMouseEventArgs)
        If args IsNot Nothing Then
            Dim hitInfo As GridHitInfo = gvSubscribedGooseSourceView.CalcHitInfo(New Drawing.Point(args.X, args.Y))
            ' Same rule as the published goose grid: row means edit, empty space on an editable
            ' node means add.
            If hitInfo.InRow Then
                _controller.OpenFormForGooseSubscribe(MainFormController.AddEditMode.Edit)
            ElseIf (Not hitInfo.InColumnPanel AndAlso
                    _controller.CurrentlyDisplayedTreeNode.IEDType = SCLManager.IEDType.SCLIED AndAlso
                    _controller.CurrentlyDisplayedTreeNode.ValidAddEditNode) Then
                _controller.OpenFormForGooseSubscribe(MainFormController.AddEditMode.Add)
            End If
        End If
    End Sub
#End Region

    Private Sub gvSubscribedGooseDestinationView_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
        Handles gvSubscribedGooseDestinationView.KeyUp

        ' This runs on KeyUp, so the focused row has already moved when it is copied to the source
        ' view. KeyData includes modifiers, so Shift+arrow or Ctrl+arrow does not trigger the
        ' sync.
        If (e.KeyData = Keys.Down) Or (e.KeyData = Keys.Up) _
                Or (e.KeyData = Keys.Left) Or (e.KeyData = Keys.Right) Then
            gvSubscribedGooseSourceView.FocusedRowHandle = gvSubscribedGooseDestinationView.FocusedRowHandle
        End If
    End Sub
    Private Sub gvSubscribedGooseSourceView_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
        Handles gvSubscribedGooseSourceView.KeyUp

        ' This mirrors the destination handler so arrow navigation keeps both subscribed goose
        ' views on the same row.
        If (e.KeyData = Keys.Down) Or (e.KeyData = Keys.Up) _
                Or (e.KeyData = Keys.Left) Or (e.KeyData = Keys.Right) Then
            gvSubscribedGooseDestinationView.FocusedRowHandle = gvSubscribedGooseSourceView.FocusedRowHandle
        End If

    End Sub

    Private Sub gvSubscribedGooseDestinationView_TopRowChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles gvSubscribedGooseDestinationView.TopRowChanged
        ' Scrolling the destination view moves the source view to the same top row, so paired rows
        ' stay side by side.
        gvSubscribedGooseSourceView.TopRowIndex = gvSubscribedGooseDestinationView.TopRowIndex
    End Sub

    ''' <summary>
    ''' Save Workspace
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub MainForm_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) _
        Handles Me.KeyDown
        'Check the key pressed is ctrl+shift+s
        If ((e.Control And e.Shift) And e.KeyCode = Keys.S) Then
            'Save as
            _controller.SaveWorkspace(True)
        ElseIf (e.Control And (e.KeyCode = Keys.S)) Then
            'Save
            _controller.SaveWorkspace(False)
        End If
    End Sub

    Private Sub uiIEDApplicationVersion_ButtonClick(ByVal sender As Object, ByVal e As ButtonPressedEventArgs) _
        Handles uiIEDApplicationVersion.ButtonClick
        Me._controller.SelectDeviceApplicationVersion()
    End Sub
#End Region

#Region "Controls' actions: Datasets"
    ''' <summary>
    ''' Add a new dataset to selected device
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnAddDataset_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles btnAddDataset.Click
        _controller.OpenFormForDataset(MainFormController.AddEditMode.Add)
    End Sub
    ''' <summary>
    ''' Remove selected dataset from selected device
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnRemoveDataset_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles btnRemoveDataset.Click
        ' This button always passes False to RemoveSelectedDataset.
        _controller.RemoveSelectedDataset(False)
    End Sub
    ''' <summary>
    ''' Open Deadband editor form
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnEditDeadbands_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles btnEditDeadbands.Click
        ' ShowDeadbandeditor reads the focused row without checking it. Every caller must first
        ' make sure a data row is focused.
        If gvLNwithDeadbands.GetFocusedDataRow() IsNot Nothing Then
            ShowDeadbandeditor()
        End If
    End Sub
    ''' <summary>
    ''' Precondition: gvLNwithDeadbands has a focused data row. Otherwise GetFocusedDataRow returns
    ''' Nothing and the indexing below fails.
    ''' </summary>
    Private Sub ShowDeadbandeditor()
        With gvLNwithDeadbands
            Dim ldInst As String = .GetFocusedDataRow()(4).ToString()
            Dim lnType As String = .GetFocusedDataRow()(1).ToString()
            Dim lnClass As String = .GetFocusedDataRow()(0).ToString()
            Dim inst As String = .GetFocusedDataRow()(2).ToString()
            Dim prefix As String = .GetFocusedDataRow()(3).ToString()
            ' This must use the same ldInst.lnType.lnClass.inst.prefix format and column order as
            ' gvLNwithDeadbands_FocusedRowChanged.
            Dim deadbandKey As String _
                = String.Format("{0}.{1}.{2}.{3}.{4}", ldInst, lnType, lnClass, inst, prefix)
            _controller.OpenFormForDeadbands(deadbandKey)
        End With
    End Sub
#End Region

#Region "Controls' actions: Goose Subscribe/Source"
    ''' <summary>
    ''' Add a new subscribed goose to selected device
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnAddGooseSubscribe_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles btnAddGooseSubscribe.Click
        ' Unlike the double-click path, this button opens the add form without checking the node
        ' type here.
        _controller.OpenFormForGooseSubscribe(MainFormController.AddEditMode.Add)

    End Sub
    ''' <summary>
    ''' Remove selected goose publish from selected device
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnRemovePublishedGoose_Click(ByVal sender As Object, ByVal e As EventArgs) _
     Handles btnRemovePublishedGoose.Click
        _controller.RemoveSelectedPublishedGoose()
    End Sub
    ''' <summary>
    ''' Add a new goose publish to selected device
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnAddPublishedGoose_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles btnAddPublishedGoose.Click
        _controller.OpenFormForGoosePublish(MainFormController.AddEditMode.Add)
    End Sub

    ''' <summary>
    ''' Remove selected subscribed goose from selected device
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnRemoveGooseSubscribe_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles btnRemoveGooseSubscribe.Click

        _controller.RemoveSelectedSubscribedGoose()
    End Sub
#End Region

#Region "Controls' actions: ReportControls"
    ''' <summary>
    ''' Add a new report control block (brcb/urcb)
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnAddReportControl_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles btnAddReportControl.Click
        _controller.OpenFormForReportControl(MainFormController.AddEditMode.Add)
    End Sub

    ''' <summary>
    ''' Remove selected report control block (brcb/urcb)
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnRemoveReportControl_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles btnRemoveReportControl.Click
        _controller.RemoveSelectedReportControl()
    End Sub
#End Region

#Region "Custom Formating Handlers for Grid Views"

    ''' <summary>
    ''' Change the back color of "Size" cells exceeding the maximum goose packet size
    ''' in the "Published Goose" view when the displayed device is editable
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub gvPublishedGoose_RowCellStyle(ByVal sender As Object, ByVal e As RowCellStyleEventArgs) _
        Handles gvPublishedGoose.RowCellStyle
        ' Oversized packets are highlighted only when the displayed device can be edited.
        ' Read-only devices always keep their default colours.
        If _controller.DisplayedIEDIsEditable() Then
            With CType(sender, GridView)
                If e.Column.FieldName = "Size" Then
                    ' The shown Size text is parsed with Convert.ToInt32, so this column must
                    ' display a plain integer. The comparison is strictly greater, so a size equal
                    ' to MAX_GOOSE_PACKET_SIZE_BYTES is not flagged.
                    If Convert.ToInt32(.GetRowCellDisplayText(e.RowHandle, .Columns("Size"))) _
                        > SCLManager.MAX_GOOSE_PACKET_SIZE_BYTES Then e.Appearance.BackColor = Drawing.Color.Red
                End If
            End With
        End If
    End Sub
    ''' <summary>
    ''' Change the back color of empty cells (Columns: GooseControlBlock, Dataset)
    ''' in the "Subscribed Goose Source" view when the displayed device is editable
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub gvSubscribedGooseSourceView_RowCellStyle(ByVal sender As Object, ByVal e As RowCellStyleEventArgs) _
        Handles gvSubscribedGooseSourceView.RowCellStyle
        If _controller.DisplayedIEDIsEditable() Then
            With CType(sender, GridView)
                If e.Column.FieldName = "GooseControlBlock" Then
                    ' Only an exactly empty display text counts as missing. Text made of spaces is
                    ' not highlighted.
                    If .GetRowCellDisplayText(e.RowHandle, .Columns("GooseControlBlock")) = "" Then _
                        e.Appearance.BackColor = Drawing.Color.Red
                End If

                ' This is the same empty-text rule as for GooseControlBlock, applied to the
                ' Dataset column.
                If e.Column.FieldName = "Dataset" Then
                    If .GetRowCellDisplayText(e.RowHandle, .Columns("Dataset")) = "" Then _
                        e.Appearance.BackColor = Drawing.Color.Red
                End If
            End With
        End If
    End Sub
#End Region

    Private Sub GridViews_ShowGridMenu(sender As Object, e As PopupMenuShowingEventArgs) _
        Handles gvPublishedGoose.PopupMenuShowing, gvSubscribedGooseSourceView.PopupMenuShowing,
        gvAttributes.PopupMenuShowing, gvSubscribedGooseDestinationView.PopupMenuShowing,
        gvDatasetDetails.PopupMenuShowing, gvFCDA.PopupMenuShowing, gvDataset.PopupMenuShowing,
        gvReportControls.PopupMenuShowing, gvDeadbandDetails.PopupMenuShowing, gvLNwithDeadbands.PopupMenuShowing
        ' This turns off the built-in grid context menus for every view listed in the Handles
        ' clause. A view added to the form keeps its default menu until it is added to that list.
        e.Allow = False
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base form is disposed even if disposing the designer
        ' components throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
