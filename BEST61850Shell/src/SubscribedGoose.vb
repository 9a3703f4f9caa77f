' Dialog that chooses a GOOSE source on another test IED (IED, logical device, control block,
' dataset, data tags) and a control point on the current test IED, then adds or replaces a
' subscription through MainFormController. Initialize must run first: it fills the source boxes
' through SourceItemChanged and the destination boxes through MappedToItemChanged while
' _viewActive is False, so the SelectedIndexChanged handlers stay quiet. Each step method clears
' the next box, refills it from the controller and selects either the saved value (while
' _gooseSubscribeData is set) or a default. The Add/Save button checks every box, builds an
' internal address of the form LN$FC$DO$DA and, when editing, swaps the selected subscription for
' the new one, restoring the original if the add fails.
Imports Basler.BEST61850.Logic
Imports Basler.BEST61850.Logic.SCLManager

Public Class SubscribedGoose

    Private _controller As MainFormController
    ''' <summary>
    ''' Set only during Initialize. While it is not Nothing, every step method selects the saved
    ''' value instead of a default; it is cleared at the end of Initialize.
    ''' </summary>
    Private _gooseSubscribeData As GooseSubscribeData
    ''' <summary>
    ''' Gate for the SelectedIndexChanged handlers. It is False while Initialize and the cascade
    ''' methods fill boxes in code, so those changes do not start further refills.
    ''' </summary>
    Private _viewActive As Boolean
    ''' <summary>
    ''' True whenever existing data was passed to Initialize, including the read-only view, because
    ''' that is the only test made.
    ''' </summary>
    Private _inEditMode As Boolean
    ''' <summary>
    ''' Lets the Save path skip the availability test when the destination address has not changed.
    ''' </summary>
    Private _originalInternalAddress As String
    ''' <summary>
    ''' Kept so the original subscription can be added back if saving the edited one fails.
    ''' </summary>
    Private _originalGooseSubscribeData As GooseSubscribeData
    ''' <summary>
    ''' Set by SetFirstAvailableInternalAddress and used as a position in cboIntLN. It therefore
    ''' matches _logicNodeList only when the filtered CTL GGIO nodes appear in that same order. It
    ''' stays 0 if no address is found.
    ''' </summary>
    Private _initialLogicNodeIndex As Integer
    Private _initialDONameIndex As Integer

    ''' <summary>
    ''' Tried in order together with _doNameList, giving 4 × 16 = 64 candidate default addresses.
    ''' </summary>
    Private ReadOnly _logicNodeList As New List(Of String) From {"CTLGGIO1", "CTLGGIO2", "CTLGGIO3", "CTLGGIO4"}
    Private ReadOnly _doNameList As New List(Of String) From {"SPCSO1", "SPCSO2", "SPCSO3", "SPCSO4", "SPCSO5", "SPCSO6",
                                                                    "SPCSO7", "SPCSO8", "SPCSO9", "SPCSO10", "SPCSO11",
                                                                    "SPCSO12", "SPCSO13", "SPCSO14", "SPCSO15", "SPCSO16"}

    ''' <summary>
    ''' Initializes the form data.
    ''' </summary>
    Public Sub Initialize(ByVal controller As MainFormController, _
                            ByVal otherIEDNames As List(Of String), _
                            ByVal gooseSubscribeData As GooseSubscribeData, _
                            ByVal editable As Boolean)
        'save data and tell the user how to add the subscription
        _controller = controller
        ' Stored before the cascades run, because the step methods read it to pick the saved
        ' selections.
        _gooseSubscribeData = gooseSubscribeData

        ' Existing data means edit or view. editable chooses between a Save button and a read-only
        ' display.
        If gooseSubscribeData IsNot Nothing Then
            _inEditMode = True
            If editable Then
                Me.Text = $"Edit Subscribed GOOSE - {gooseSubscribeData.Source.IEDName}{gooseSubscribeData.Source.LDInst}{gooseSubscribeData.Source.DataTags}"
                Me.btnAddSubscribedGoose.Text = "Save"
            Else
                Me.Text = $"Subscribed GOOSE - {gooseSubscribeData.Source.IEDName}{gooseSubscribeData.Source.LDInst}{gooseSubscribeData.Source.DataTags}"
                Me.btnAddSubscribedGoose.Visible = False
                Me.btnCancel.Text = "Close"
                ' In read-only mode the Cancel button takes over the hidden Add button's position.
                Me.btnCancel.Location = Me.btnAddSubscribedGoose.Location
            End If
        Else
            _inEditMode = False
            Me.Text = "Add New Subscribed GOOSE"
            Me.btnAddSubscribedGoose.Text = "Add"
        End If

        ' cboIntIEDName is not in this set; it is filled below with the single current IED.
        Me.cboExtIEDName.Enabled = editable
        Me.cboExtLDeviceInst.Enabled = editable
        Me.cboExtGooseBlock.Enabled = editable
        Me.cboExtDataset.Enabled = editable
        Me.cboExtDataTags.Enabled = editable

        Me.cboIntLDeviceInst.Enabled = editable
        Me.cboIntLN.Enabled = editable
        Me.cboIntDOName.Enabled = editable
        Me.cboIntDAName.Enabled = editable
        Me.cboIntFC.Enabled = editable

        'Populate combo box with foreign IED names (i.e., Those IEDs in the project that are not the current IED and have a GSE Control Block)
        _viewActive = False
        ' An IED is offered only if at least one of its logical devices returns a non-empty
        ' control-block list. The flag is reset for each IED.
        Dim anyGSEPresent As Boolean
        For Each otherIEDName In otherIEDNames
            anyGSEPresent = False
            Dim tmpLDeviceList As List(Of String) = _controller.GetLDevicesForIED(otherIEDName, IEDType.TestIED, True)
            For Each LDevice As String In tmpLDeviceList
                Dim tmpGSEControlList As List(Of String) = _controller.GetGSEControlDataForLDevice(LDevice, IEDType.TestIED, otherIEDName)
                If tmpGSEControlList.Count > 0 Then
                    anyGSEPresent = True
                End If
            Next LDevice
            If anyGSEPresent Then
                Me.cboExtIEDName.Properties.Items.Add(otherIEDName)
            End If
        Next otherIEDName
        'Select the existing subscribed goose source or the first item
        If _gooseSubscribeData IsNot Nothing Then
            Me.cboExtIEDName.SelectedItem = _gooseSubscribeData.Source.IEDName
        Else
            ' For a new subscription, the first qualifying IED is picked. _viewActive is False
            ' here, so this selection does not cascade by itself, which is why SourceItemChanged
            ' is called explicitly next.
            Me.cboExtIEDName.SelectedIndex = 0
        End If
        SourceItemChanged(SourceItemChangedEnum.IEDName)


        ' The default address search runs only for new entries. It runs before the destination
        ' cascade so that IntLDeviceInstChanged and IntFCNameChanged can use the indices it finds.
        If _gooseSubscribeData Is Nothing Then
            SetFirstAvailableInternalAddress()
        End If

        'Populate combo box with this IED
        Me.cboIntIEDName.Properties.Items.Add(_controller.GetIEDNameForCurrentCID(IEDType.TestIED))
        Me.cboIntIEDName.SelectedIndex = 0
        MappedToItemChanged(MappedToItemChangedEnum.IEDName)
        ' Handlers are enabled only after both cascades have filled every box.
        _viewActive = True
        'store original internal address (if any)
        If _gooseSubscribeData IsNot Nothing Then
            ' Clearing _gooseSubscribeData makes later user changes select first or default items
            ' rather than the saved ones. The address and the data object are kept for the Save
            ' logic.
            _originalInternalAddress = _gooseSubscribeData.Destination.InternalAddress
            _originalGooseSubscribeData = _gooseSubscribeData
            _gooseSubscribeData = Nothing
        End If
    End Sub

#Region " External combo box selection changed events "

    ''' <summary>
    ''' Updates widget state when combobox is changed
    ''' </summary>
    Private Sub ExtIEDNameChanged()
        Try
            ' A cleared or empty IED box leaves the boxes below it untouched.
            If cboExtIEDName.SelectedItem Is Nothing Then Exit Sub
            'Just get the first LDevice that contains a GSE Control.  Since it is all one subscribe, it doesn't matter which LDevice is chosen
            Dim tmpLDeviceList As List(Of String) = _controller.GetLDevicesForIED(cboExtIEDName.SelectedItem.ToString, IEDType.TestIED, True)
            Me.cboExtLDeviceInst.Properties.Items.Clear()
            For Each LDevice As String In tmpLDeviceList
                Me.cboExtLDeviceInst.Properties.Items.Add(LDevice)
            Next LDevice
            'Determine index
            If _gooseSubscribeData IsNot Nothing Then
                ' In edit or view mode the saved logical device is chosen; for a new entry the
                ' first one is chosen.
                Me.cboExtLDeviceInst.SelectedItem = _gooseSubscribeData.Source.LDInst
            Else
                Me.cboExtLDeviceInst.SelectedIndex = 0
            End If

        Catch ex As Exception
            _controller.HandleError("Error Populating External IED Name Dropdown For Subscribed GOOSE.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Updates widget state when combobox is changed
    ''' </summary>
    Private Sub ExtLDeviceInstChanged()
        Try
            ' Or does not short-circuit, but both operands are plain Is Nothing tests, so
            ' evaluating both is harmless.
            If cboExtLDeviceInst.SelectedItem Is Nothing Or cboExtIEDName.SelectedItem Is Nothing Then Exit Sub
            Dim tmpGOOSEBlockList As List(Of String) = _controller.GetGSEControlDataForLDevice(cboExtLDeviceInst.SelectedItem.ToString, IEDType.TestIED, cboExtIEDName.SelectedItem.ToString)
            Me.cboExtGooseBlock.Properties.Items.Clear()
            For Each gooseBlock As String In tmpGOOSEBlockList
                Me.cboExtGooseBlock.Properties.Items.Add(gooseBlock)
                ' The saved control block is matched while the list is filled. For a new entry the
                ' first block is chosen after the loop.
                If _gooseSubscribeData IsNot Nothing Then
                    If _gooseSubscribeData.Source.GooseControlBlock = gooseBlock Then
                        Me.cboExtGooseBlock.SelectedItem = gooseBlock
                    End If
                End If
            Next gooseBlock
            If _gooseSubscribeData Is Nothing Then
                Me.cboExtGooseBlock.SelectedIndex = 0
            End If

        Catch ex As Exception
            _controller.HandleError("Error Populating External LDevice Dropdown For Subscribed GOOSE.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Updates widget state when combobox is changed
    ''' </summary>
    Private Sub ExtGooseBlockChanged()
        Try
            If cboExtLDeviceInst.SelectedItem Is Nothing Or cboExtGooseBlock.SelectedItem Is Nothing _
               Or cboExtIEDName.SelectedItem Is Nothing Then Exit Sub
            ' The datasets depend on the IED, the logical device and the control block together,
            ' so all three must be selected first.
            Dim tmpDatasetList As List(Of String) = _controller.GetDatasetsForGSEControl(cboExtLDeviceInst.SelectedItem.ToString, cboExtGooseBlock.SelectedItem.ToString, IEDType.TestIED, cboExtIEDName.SelectedItem.ToString)
            Me.cboExtDataset.Properties.Items.Clear()
            For Each dataset As String In tmpDatasetList
                Me.cboExtDataset.Properties.Items.Add(dataset)
            Next dataset
            If _gooseSubscribeData IsNot Nothing Then
                Me.cboExtDataset.SelectedItem = _gooseSubscribeData.Source.Dataset
            Else
                Me.cboExtDataset.SelectedIndex = 0
            End If

        Catch ex As Exception
            _controller.HandleError("Error Populating External Dataset Dropdown For Subscribed GOOSE.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Updates widget state when combobox is changed
    ''' </summary>
    Private Sub ExtDatasetChanged()
        Try
            If cboExtLDeviceInst.SelectedItem Is Nothing Or cboExtGooseBlock.SelectedItem Is Nothing _
               Or cboExtIEDName.SelectedItem Is Nothing Or cboExtDataset.SelectedItem Is Nothing Then Exit Sub
            Dim tmpDataTagsList As New List(Of DataTags)
            Me.cboExtDataTags.Properties.Items.Clear()
            tmpDataTagsList = _controller.GetDataTagsForSubscribedDataset(cboExtLDeviceInst.SelectedItem.ToString,
                                                                   cboExtGooseBlock.SelectedItem.ToString, cboExtDataset.SelectedItem.ToString, IEDType.TestIED, cboExtIEDName.SelectedItem.ToString)
            For Each dataTag As DataTags In tmpDataTagsList
                Me.cboExtDataTags.Properties.Items.Add(dataTag)
                If _gooseSubscribeData IsNot Nothing Then
                    ' Matched on ToString text, so a freshly fetched DataTags entry is selected
                    ' even though it is not the saved object.
                    If dataTag.ToString = _gooseSubscribeData.Source.DataTags.ToString Then
                        Me.cboExtDataTags.SelectedItem = dataTag
                    End If
                End If
            Next
            If _gooseSubscribeData Is Nothing Then
                Me.cboExtDataTags.SelectedIndex = 0
            End If

        Catch ex As Exception
            _controller.HandleError("Error Populating External Data Tag Dropdown For Subscribed GOOSE.", ex)
        End Try
    End Sub

#End Region

#Region " Internal combo box selection changed events "

    ''' <summary>
    ''' Updates widget state when combobox is changed
    ''' </summary>
    Private Sub IntIEDNameChanged()
        Try
            If cboIntIEDName.SelectedItem Is Nothing Then Exit Sub

            Dim tmpLDeviceList As List(Of String) = _controller.GetLDevicesForIED(cboIntIEDName.SelectedItem.ToString, IEDType.TestIED, False)
            Me.cboIntLDeviceInst.Properties.Items.Clear()

            For Each LDevice As String In tmpLDeviceList
                Me.cboIntLDeviceInst.Properties.Items.Add(LDevice)
            Next LDevice

            'Determine index
            If _gooseSubscribeData IsNot Nothing Then
                Me.cboIntLDeviceInst.SelectedItem = _gooseSubscribeData.Destination.LDInst
            Else
                Me.cboIntLDeviceInst.SelectedIndex = 0
            End If

        Catch ex As Exception
            _controller.HandleError("Error Populating Internal IED Name Dropdown For Subscribed GOOSE.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Updates widget state when combobox is changed
    ''' </summary>
    Private Sub IntLDeviceInstChanged()
        Try
            If cboIntLDeviceInst.SelectedItem Is Nothing Then Exit Sub

            ' The returned nodes are filtered to those with class GGIO and prefix CTL, compared
            ' case-insensitively. The Prefix null test sits in the outer If because And does not
            ' short-circuit.
            Dim nodes As List(Of LogicalNodeData) = _controller.GetLogicalNodeDataForLDevice(cboIntLDeviceInst.SelectedItem.ToString, IEDType.TestIED, Nothing)
            Me.cboIntLN.Properties.Items.Clear()
            For Each ln As LogicalNodeData In nodes
                If ln.LogicalNodeClass.ToUpper = "GGIO" And ln.Prefix IsNot Nothing Then
                    If ln.Prefix.ToUpper = "CTL" Then
                        Me.cboIntLN.Properties.Items.Add(ln)
                        If _gooseSubscribeData IsNot Nothing Then
                            ' The first "$" segment of the saved address is the node name. For
                            ' example, "CTLGGIO2$CO$SPCSO5$Oper$ctlVal" gives "CTLGGIO2", which is
                            ' compared with each node's ToString.
                            If _gooseSubscribeData.Destination.InternalAddress.Split("$"c)(0) = ln.ToString Then
                                Me.cboIntLN.SelectedItem = ln
                            End If
                        End If
                    End If
                End If
            Next ln
            If _gooseSubscribeData Is Nothing Then
                ' For a new entry this applies the node position found by
                ' SetFirstAvailableInternalAddress.
                Me.cboIntLN.SelectedIndex = Me._initialLogicNodeIndex
            End If

        Catch ex As Exception
            _controller.HandleError("Error Populating Internal LDevice Dropdown For Subscribed GOOSE.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Updates widget state when combobox is changed
    ''' </summary>
    Private Sub IntLNChanged()
        Try
            If cboIntLDeviceInst.SelectedItem Is Nothing Or cboIntLN.SelectedItem Is Nothing Then Exit Sub
            'First get FC
            Dim tmpFCList As New List(Of String)
            ' Collects the distinct FC names of every attribute ending in "ctlval" under data
            ' objects starting with "SPCSO". If all of those report the same FC, the box holds a
            ' single entry.
            Dim tmpDOList = _controller.GetDONamesForLogicalNode(cboIntLDeviceInst.SelectedItem.ToString, TryCast(cboIntLN.SelectedItem, LogicalNodeData), IEDType.TestIED)

            For Each tmpDOName As String In tmpDOList
                If tmpDOName.ToUpper.StartsWith("SPCSO") Then
                    Dim tmpDAList As List(Of String) = _controller.GetDANamesForDO(cboIntLDeviceInst.SelectedItem.ToString, TryCast(cboIntLN.SelectedItem, LogicalNodeData), tmpDOName, IEDType.TestIED)
                    For Each tmpDAName As String In tmpDAList
                        If tmpDAName.ToLower.EndsWith("ctlval") Then
                            Dim tmpfc As tFCEnum = _controller.GetFCForDA(TryCast(cboIntLN.SelectedItem, LogicalNodeData), tmpDOName, tmpDAName, IEDType.TestIED)
                            If Not tmpFCList.Contains(tmpfc.ToString) Then tmpFCList.Add(tmpfc.ToString)
                        End If
                    Next tmpDAName
                End If
            Next
            Me.cboIntFC.Properties.Items.Clear()
            For Each tmpFC As String In tmpFCList
                Me.cboIntFC.Properties.Items.Add(tmpFC)
            Next tmpFC

            If _gooseSubscribeData IsNot Nothing Then
                ' Segment 1 of the saved address is the FC, for example "CO" in
                ' "CTLGGIO1$CO$SPCSO3$Oper$ctlVal". Shorter addresses leave the FC unselected.
                If _gooseSubscribeData.Destination.InternalAddress.Split("$"c).Count >= 2 Then
                    Me.cboIntFC.SelectedItem = _gooseSubscribeData.Destination.InternalAddress.Split("$"c)(1)
                End If
            Else
                Me.cboIntFC.SelectedIndex = 0
            End If

        Catch ex As Exception
            _controller.HandleError("Error Populating Internal FC Dropdown For Subscribed GOOSE.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Updates widget state when combobox is changed
    ''' </summary>
    Private Sub IntFCNameChanged()
        Try
            If cboIntLDeviceInst.SelectedItem Is Nothing Or cboIntLN.SelectedItem Is Nothing Then Exit Sub
            Me.cboIntDOName.Properties.Items.Clear()

            'Populate the DO Name combo box based on the logical node and the FC combo box selection
            Dim tmpDOList = _controller.GetDONamesForLogicalNode(cboIntLDeviceInst.SelectedItem.ToString, TryCast(cboIntLN.SelectedItem, LogicalNodeData), IEDType.TestIED)

            ' Walks the same SPCSO/ctlval attributes as IntLNChanged, but keeps only data objects
            ' whose ctlVal FC equals the selected FC. If no FC is selected, the box stays empty.
            For Each tmpDOName As String In tmpDOList
                If tmpDOName.ToUpper.StartsWith("SPCSO") Then
                    Dim tmpDAList As List(Of String) = _controller.GetDANamesForDO(cboIntLDeviceInst.SelectedItem.ToString, TryCast(cboIntLN.SelectedItem, LogicalNodeData), tmpDOName, IEDType.TestIED)
                    For Each tmpDAName As String In tmpDAList
                        If tmpDAName.ToLower.EndsWith("ctlval") Then
                            Dim tmpfc As tFCEnum = _controller.GetFCForDA(TryCast(cboIntLN.SelectedItem, LogicalNodeData), tmpDOName, tmpDAName, IEDType.TestIED)
                            If cboIntFC.SelectedItem IsNot Nothing Then
                                If tmpfc.ToString = cboIntFC.SelectedItem.ToString Then
                                    Me.cboIntDOName.Properties.Items.Add(tmpDOName)
                                End If
                            End If
                        End If
                    Next
                End If
            Next tmpDOName

            If _gooseSubscribeData IsNot Nothing Then
                ' Segment 2 of the saved address is the data object name, for example "SPCSO3".
                If _gooseSubscribeData.Destination.InternalAddress.Split("$"c).Count >= 3 Then
                    Me.cboIntDOName.SelectedItem = _gooseSubscribeData.Destination.InternalAddress.Split("$"c)(2)
                End If
            Else
                ' For a new entry this applies the data object position found by
                ' SetFirstAvailableInternalAddress.
                Me.cboIntDOName.SelectedIndex = _initialDONameIndex
            End If

        Catch ex As Exception
            _controller.HandleError("Error Populating Internal DO Name Dropdown For Subscribed GOOSE.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Updates widget state when combobox is changed
    ''' </summary>
    Private Sub IntDONameChanged()
        Try
            If (cboIntLDeviceInst.SelectedItem Is Nothing Or cboIntLN.SelectedItem Is Nothing _
                Or cboIntDOName.SelectedItem Is Nothing) Then Exit Sub

            Dim tmpDAList As New List(Of String)
            Me.cboIntDAName.Properties.Items.Clear()

            ' Only attributes ending in "ctlval" whose FC matches the selected FC are listed.
            tmpDAList = _controller.GetDANamesForDO(cboIntLDeviceInst.SelectedItem.ToString, TryCast(cboIntLN.SelectedItem, LogicalNodeData), cboIntDOName.SelectedItem.ToString, IEDType.TestIED)
            For Each tmpDAName As String In tmpDAList
                If tmpDAName.ToLower.EndsWith("ctlval") Then
                    If _controller.GetFCForDA(TryCast(cboIntLN.SelectedItem, LogicalNodeData), cboIntDOName.SelectedItem.ToString, tmpDAName, IEDType.TestIED).ToString = cboIntFC.SelectedItem.ToString Then
                        Me.cboIntDAName.Properties.Items.Add(tmpDAName)
                        If _gooseSubscribeData IsNot Nothing Then
                            ' Segments 3 onward of the saved address are joined with "." to
                            ' rebuild a dotted attribute name. For example,
                            ' "CTLGGIO1$CO$SPCSO3$Oper$ctlVal" gives "Oper.ctlVal". This reverses
                            ' the Replace(".", "$") done when saving.
                            If _gooseSubscribeData.Destination.InternalAddress.Split("$"c).Count >= 4 Then
                                'Since ctlval may be a structure and not just a single field, must do progressive list and compare
                                Dim tmpDA As String = String.Empty
                                For i As Integer = 3 To _gooseSubscribeData.Destination.InternalAddress.Split("$"c).Count - 1
                                    If tmpDA.Length = 0 Then
                                        tmpDA = _gooseSubscribeData.Destination.InternalAddress.Split("$"c)(i)
                                    Else
                                        tmpDA = $"{tmpDA}.{_gooseSubscribeData.Destination.InternalAddress.Split("$"c)(i)}"
                                    End If
                                Next i
                                If tmpDAName = tmpDA Then Me.cboIntDAName.SelectedItem = tmpDAName
                            End If
                        End If
                    End If
                End If
            Next tmpDAName
            If _gooseSubscribeData Is Nothing Then
                ' For a new entry the first matching attribute is chosen.
                Me.cboIntDAName.SelectedIndex = 0
            End If

        Catch ex As Exception
            _controller.HandleError("Error Populating Internal DA Name Dropdown For Subscribed GOOSE.", ex)
        End Try
    End Sub


#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' Source boxes go through SourceItemChanged with their level, which turns _viewActive off and
    ''' refills every box below in one pass.
    ''' </summary>
    Private Sub cboExtIEDName_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboExtIEDName.SelectedIndexChanged
        If _viewActive Then SourceItemChanged(SourceItemChangedEnum.IEDName)
    End Sub

    Private Sub cboExtLDeviceInst_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboExtLDeviceInst.SelectedIndexChanged
        If _viewActive Then SourceItemChanged(SourceItemChangedEnum.LDevice)
    End Sub

    Private Sub cboExtGooseBlock_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboExtGooseBlock.SelectedIndexChanged
        If _viewActive Then SourceItemChanged(SourceItemChangedEnum.GOOSEBlock)
    End Sub

    Private Sub cboExtDataset_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboExtDataset.SelectedIndexChanged
        If _viewActive Then SourceItemChanged(SourceItemChangedEnum.DataSet)
    End Sub

    ''' <summary>
    ''' Destination handlers call a single step with _viewActive still True. The step's own
    ''' SelectedIndex assignment then fires the next box's handler, so the refill continues box by
    ''' box through the events. cboIntDAName and cboExtDataTags have no handlers because nothing
    ''' depends on them.
    ''' </summary>
    Private Sub cboIntIEDName_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboIntIEDName.SelectedIndexChanged
        If _viewActive Then IntIEDNameChanged()
    End Sub

    Private Sub cboIntLDeviceInst_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboIntLDeviceInst.SelectedIndexChanged
        If _viewActive Then IntLDeviceInstChanged()
    End Sub

    Private Sub cboIntLN_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboIntLN.SelectedIndexChanged
        If _viewActive Then IntLNChanged()
    End Sub

    Private Sub cboIntFC_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboIntFC.SelectedIndexChanged
        If _viewActive Then IntFCNameChanged()
    End Sub

    Private Sub cboIntDOName_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboIntDOName.SelectedIndexChanged
        If _viewActive Then IntDONameChanged()
    End Sub

    Private Sub btnAddSubscribedGoose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddSubscribedGoose.Click
        Try
            ' Boxes are checked in a fixed order, and only the first empty one is reported, by its
            ' label text.
            Dim boxWithoutItem As String = String.Empty
            If Me.cboExtIEDName.SelectedItem Is Nothing Then
                boxWithoutItem = lblExtIEDName.Text
            ElseIf Me.cboExtLDeviceInst.SelectedItem Is Nothing Then
                boxWithoutItem = lblExtLDeviceInst.Text
            ElseIf Me.cboExtGooseBlock.SelectedItem Is Nothing Then
                boxWithoutItem = lblExtGooseBlock.Text
            ElseIf Me.cboExtDataset.SelectedItem Is Nothing Then
                boxWithoutItem = lblExtDataset.Text
            ElseIf Me.cboExtDataTags.SelectedItem Is Nothing Then
                boxWithoutItem = lblExtDataTags.Text
            ElseIf Me.cboIntIEDName.SelectedItem Is Nothing Then
                boxWithoutItem = lblIntIEDName.Text
            ElseIf Me.cboIntLDeviceInst.SelectedItem Is Nothing Then
                boxWithoutItem = lblIntLDeviceInst.Text
            ElseIf Me.cboIntLN.SelectedItem Is Nothing Then
                boxWithoutItem = lblIntLogicalNode.Text
            ElseIf Me.cboIntDOName.SelectedItem Is Nothing Then
                boxWithoutItem = lblIntDOName.Text
            ElseIf Me.cboIntDAName.SelectedItem Is Nothing Then
                boxWithoutItem = lblIntDAName.Text
            ElseIf Me.cboIntFC.SelectedItem Is Nothing Then
                boxWithoutItem = lblIntFC.Text
            End If

            If boxWithoutItem.Length > 0 Then
                Windows.Forms.MessageBox.Show($"{boxWithoutItem} cannot be blank.", "Missing Field", MessageBoxButtons.OK)
                ' The Add button sets no DialogResult; only an accepted entry closes the dialog
                ' with OK, so it stays open after a validation or add failure.
                DialogResult = System.Windows.Forms.DialogResult.None
            Else
                'constuct GooseSubscribeData object
                Dim source As New SubscribeSource(Me.cboExtIEDName.SelectedItem.ToString, Me.cboExtLDeviceInst.SelectedItem.ToString,
                                                  Me.cboExtGooseBlock.SelectedItem.ToString, Me.cboExtDataset.SelectedItem.ToString,
                                                  TryCast(Me.cboExtDataTags.SelectedItem, DataTags))
                ' Dotted attribute names become "$" segments. For example, "Oper.ctlVal" with node
                ' CTLGGIO1, FC CO and DO SPCSO3 gives "CTLGGIO1$CO$SPCSO3$Oper$ctlVal".
                Dim tmpDA As String = Me.cboIntDAName.SelectedItem.ToString.Replace(".", "$")
                Dim tmpInternalAddress As String = $"{Me.cboIntLN.SelectedItem.ToString}${Me.cboIntFC.SelectedItem.ToString}${Me.cboIntDOName.SelectedItem.ToString}${tmpDA}"
                Dim subscribeDestination As New SubscribeDestination(Me.cboIntIEDName.SelectedItem.ToString, Me.cboIntLDeviceInst.SelectedItem.ToString,
                                                                     tmpInternalAddress)
                Dim gooseSubscribeData As New GooseSubscribeData(source, subscribeDestination)
                'Just add the goose subscription.  Whether or not the subcription is valid will be determined when the goose subscription notification is received
                If _inEditMode Then
                    ' A changed address is tested with AddGooseSubscribeTest(..., True) before
                    ' anything is removed. If the test fails, the existing subscription is left in
                    ' place and the dialog stays open. An unchanged address skips the test.
                    If _originalInternalAddress <> tmpInternalAddress AndAlso Not Me._controller.AddGooseSubscribeTest(tmpInternalAddress, True) Then
                        DialogResult = System.Windows.Forms.DialogResult.None
                        Return
                    Else
                        ' The currently selected subscription is removed before the edited one is
                        ' added, so the new entry takes its place.
                        _controller.RemoveSelectedSubscribedGoose()
                    End If
                End If

                If Not _controller.AddGooseSubscribe(gooseSubscribeData) Then
                    ' In edit mode the original is re-added, undoing the removal above when the
                    ' replacement cannot be added.
                    If _inEditMode Then _controller.AddGooseSubscribe(_originalGooseSubscribeData)
                    DialogResult = System.Windows.Forms.DialogResult.None
                Else
                    DialogResult = System.Windows.Forms.DialogResult.OK
                End If
            End If


        Catch ex As Exception
            _controller.HandleError("Error Adding GOOSE Subscription.", ex)
            ' Any exception keeps the dialog open, the same as a failed add.
            DialogResult = System.Windows.Forms.DialogResult.None
        End Try

    End Sub

#End Region

#Region " Cascading combobox logic "

    ''' <summary>
    ''' Runs every step at or below the changed level by comparing enum ordinals. For example,
    ''' LogicalNode (2) runs IntLNChanged, IntFCNameChanged and IntDONameChanged. FC is handled
    ''' before DOName because the data object list depends on the chosen FC.
    ''' </summary>
    Private Sub MappedToItemChanged(ByVal changedItem As MappedToItemChangedEnum)
        'Cascade selection changes to items lower in ballot
        Dim saveView As Boolean = Me._viewActive
        ' Handlers are silenced while steps assign selections, so each box is refilled only once.
        ' Saving and restoring the previous value keeps _viewActive False when this is called from
        ' Initialize.
        Me._viewActive = False

        If changedItem <= MappedToItemChangedEnum.IEDName Then
            IntIEDNameChanged()
        End If
        If changedItem <= MappedToItemChangedEnum.LDevice Then
            IntLDeviceInstChanged()
        End If
        If changedItem <= MappedToItemChangedEnum.LogicalNode Then
            IntLNChanged()
        End If
        If changedItem <= MappedToItemChangedEnum.FC Then
            IntFCNameChanged()
        End If
        If changedItem <= MappedToItemChangedEnum.DOName Then
            IntDONameChanged()
        End If

        Me._viewActive = saveView
    End Sub

    ''' <summary>
    ''' Same cascade for the source boxes. For example, LDevice (1) runs the logical device, control
    ''' block and dataset steps.
    ''' </summary>
    Private Sub SourceItemChanged(ByVal changedItem As SourceItemChangedEnum)
        'Cascade selection changes to items lower in ballot
        Dim saveView As Boolean = Me._viewActive
        Me._viewActive = False

        If changedItem <= SourceItemChangedEnum.IEDName Then
            ExtIEDNameChanged()
        End If
        If changedItem <= SourceItemChangedEnum.LDevice Then
            ExtLDeviceInstChanged()
        End If
        If changedItem <= SourceItemChangedEnum.GOOSEBlock Then
            ExtGooseBlockChanged()
        End If
        If changedItem <= SourceItemChangedEnum.DataSet Then
            ExtDatasetChanged()
        End If

        Me._viewActive = saveView
    End Sub

    ''' <summary>
    ''' Tries the 64 addresses in node-major order (CTLGGIO1 with SPCSO1, then SPCSO2, and so on)
    ''' using the form LN$CO$DO$Oper$ctlVal. The first one accepted by AddGooseSubscribeTest(...,
    ''' False) sets both default indices.
    ''' </summary>
    Private Sub SetFirstAvailableInternalAddress()
        Dim found As Boolean = False
        For logicalNodeIndex As Integer = 0 To _logicNodeList.Count - 1
            For doNameIndex As Integer = 0 To _doNameList.Count - 1
                Dim tmpInternalAddress = $"{_logicNodeList(logicalNodeIndex)}$CO${_doNameList(doNameIndex)}$Oper$ctlVal"
                If _controller.AddGooseSubscribeTest(tmpInternalAddress, False) Then
                    _initialLogicNodeIndex = logicalNodeIndex
                    _initialDONameIndex = doNameIndex
                    found = True
                    ' Exit For leaves only the inner loop; the found flag then ends the outer
                    ' loop.
                    Exit For
                End If
            Next
            If found Then
                Exit For
            End If
        Next

    End Sub

#End Region

#Region " Enums "

    ''' <summary>
    ''' The declaration order sets the cascade depth used by MappedToItemChanged, so it must follow
    ''' the order in which the destination boxes depend on each other.
    ''' </summary>
    Private Enum MappedToItemChangedEnum
        IEDName
        LDevice
        LogicalNode
        FC
        DOName
        DAName
    End Enum

    ''' <summary>
    ''' The ordinal order drives SourceItemChanged in the same way, from the IED down to the
    ''' dataset.
    ''' </summary>
    Private Enum SourceItemChangedEnum
        IEDName
        LDevice
        GOOSEBlock
        DataSet
        DataTags
    End Enum

#End Region

End Class
