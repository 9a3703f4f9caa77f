' A dialog for adding, editing or viewing a dataset, which is a named, ordered list of entries.
' Each entry pairs a logical device, a logical node, a data object, a data attribute and a
' functional constraint. Initialize sets the mode, fills the entry list and sets up the logical
' device dropdown. DataSetItemChanged then refills the dependent dropdowns in a fixed chain:
' logical node, FC, DO name, DA name. The _viewActive flag stops the selection-changed handlers
' from restarting that chain while it runs. Saving validates the form and hands the result to the
' controller, and drag and drop reorders the entry list.
Imports Basler.BEST61850.Logic
Imports Basler.BEST61850
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls

Public Class Dataset

    ''' <summary>
    ''' The declared order matters: DataSetItemChanged compares these values with &lt;=, so each
    ''' member refreshes its own dropdown and every dropdown after it.
    ''' </summary>
    Private Enum DataSetItemChangedEnum
        LDevice
        LogicalNode
        FC
        DOName
        DAName
    End Enum

    ''' <summary>
    ''' Put first in the DO and DA dropdowns. When an entry is added, this choice becomes an empty
    ''' DO or DA name.
    ''' </summary>
    Private Const NONE_OPTION_TEXT As String = "-none-"
    ''' <summary>
    ''' Pads the index to at least two digits: 1 gives "DataSet01" and 100 gives "DataSet100".
    ''' </summary>
    Private Const DATASET_NAME_FORMAT As String = "DataSet{0:d2}"


    Private _controller As MainFormController

    ''' <summary>
    ''' In add mode this is the counter used to search for a free dataset name. DatasetMatches reads
    ''' it as the candidate number.
    ''' </summary>
    Private _datasetIndex As Integer
    ''' <summary>
    ''' Stays Nothing in add mode. Save checks it to decide whether the edited dataset must be
    ''' removed before the new one is added.
    ''' </summary>
    Private _datasetData As DatasetData
    ''' <summary>
    ''' While False, the combo selection handlers do nothing, so setting SelectedIndex in code does
    ''' not start a second refresh chain.
    ''' </summary>
    Private _viewActive As Boolean

#Region " Drag And Drop Reorder "
    ''' <summary>
    ''' Where the mouse went down over an item. Point.Empty means no drag can start.
    ''' </summary>
    Dim _pnt As Point = Point.Empty
    ''' <summary>
    ''' Used to limit auto-scrolling during a drag to one step per 250 ms.
    ''' </summary>
    Dim _lastScrollTime As DateTime = DateTime.Now

#End Region

    ''' <summary>
    ''' The dataset argument picks the mode: Nothing means add, otherwise edit or view depending on
    ''' editable. Call this once before the form is shown, because it fills the dropdowns and the
    ''' entry list.
    ''' </summary>
    Public Sub Initialize(ByVal controller As MainFormController, ByVal datasetData As DatasetData, ByVal editable As Boolean, ByVal isBaslerDevice As Boolean)

        _controller = controller

        If datasetData Is Nothing Then 'Adding New
            Me.Text = "Add New Dataset"
            btnAddDataset.Text = "Add"

            txtDatasetName.Enabled = True
            _datasetData = Nothing

            ' The name search below checks candidates against every dataset name for the displayed
            ' IED type.
            Dim allDatasetNames As List(Of String) = _controller.GetAllDataSetNamesForCurrentCID(_controller.CurrentlyDisplayedTreeNode.IEDType)

            ' Start at the first dataset index and look for the next dataset name that is not already in use.
            _datasetIndex = 1

            ' Increment the index until we find the next dataset name that is not in the list of available dataset names for this CID file.
            Dim newDatasetName = String.Empty
            ' DatasetMatches reads _datasetIndex, so each pass tests the current index. For
            ' example, with "DataSet01" and "DataSet02" taken, indexes 1 and 2 match and index 3
            ' yields "DataSet03".
            While newDatasetName.Length = 0
                If allDatasetNames.Find(AddressOf DatasetMatches) Is Nothing Then 'Get the next available data set name
                    newDatasetName = String.Format(DATASET_NAME_FORMAT, _datasetIndex)
                Else
                    _datasetIndex += 1
                End If
            End While

            txtDatasetName.Text = newDatasetName
        Else  'Editing or viewing
            If editable Then 'editing
                Me.Text = String.Format("Edit Dataset - {0}", datasetData.Name)
                btnAddDataset.Text = "Save"
            Else 'Viewing
                Me.Text = String.Format("Dataset - {0}", datasetData.Name)
                btnAddDataset.Visible = False
                btnCancel.Text = "Close"
                ' In view mode Save is hidden and Close takes its place.
                btnCancel.Location = btnAddDataset.Location
            End If

            ' The name cannot be changed when editing. This is also why the duplicate-name check
            ' on save runs only in add mode.
            txtDatasetName.Enabled = False
            _datasetData = datasetData
            txtDatasetName.Text = datasetData.Name
            txtDatasetDescription.Text = datasetData.Description

            ' Each stored entry is rebuilt with a logical node type looked up from the device's
            ' current logical nodes, rather than copied as it is.
            For Each dSLine As DatasetDataDetails In datasetData.DatasetDataDetails
                Dim fcda As DatasetDataDetails = dSLine
                Dim currentLogicalNodes As List(Of LogicalNodeData) = _controller.GetLogicalNodeDataForLDevice(fcda.LDInst, _controller.CurrentlyDisplayedTreeNode.IEDType, Nothing)

                ' Check to see if there is only one logical node data for this combination of Prefix, Instance, and LNClass.
                Dim matchingLNs = From ln In currentLogicalNodes Where ln.Instance = fcda.LogicalNode.Instance AndAlso ln.Prefix = fcda.LogicalNode.Prefix AndAlso ln.LogicalNodeClass = fcda.LogicalNode.LogicalNodeClass Select ln

                ' If there is only 1 logical node that matches, then construct a LogicalNode data object with the proper LN_Type in the
                ' DatasetDataDetails that we display.  However if there is more than 1 LN that matches this combination, then keep the LN_type as blank since we don't 
                ' want to randomly guess.
                Dim newLN As LogicalNodeData
                ' Matches on prefix, instance and class. With zero or several matches, the type
                ' stays empty.
                If matchingLNs.Count = 1 Then
                    newLN = New LogicalNodeData(matchingLNs(0).LogicalNodeType, fcda.LogicalNode.LogicalNodeClass, fcda.LogicalNode.Prefix, fcda.LogicalNode.Instance)
                Else
                    newLN = New LogicalNodeData(String.Empty, fcda.LogicalNode.LogicalNodeClass, fcda.LogicalNode.Prefix, fcda.LogicalNode.Instance)
                End If

                lstItemsToAdd.Items.Add(New DatasetDataDetails(fcda.LDInst, newLN, fcda.DOName, fcda.DAName, fcda.FC))
            Next

        End If ' Adding new or editing or viewing

        ' Turned off so that the selections made below do not each start their own refresh. One
        ' explicit refresh follows.
        _viewActive = False

        For Each lDevice As String In _controller.GetAllLDevicesForCurrentCID(_controller.CurrentlyDisplayedTreeNode.IEDType)
            cboLDeviceInst.Properties.Items.Add(lDevice)
            ' When an existing dataset is opened, a logical device named "PRO" (any letter case)
            ' is preselected if the device list contains one.
            If Not datasetData Is Nothing AndAlso "PRO".ToLower = lDevice.ToLower Then
                cboLDeviceInst.SelectedItem = lDevice
            End If
        Next

        ' In add mode, or for a non-Basler device, the first logical device is selected, replacing
        ' any "PRO" preselection.
        If datasetData Is Nothing Or Not isBaslerDevice Then
            cboLDeviceInst.SelectedIndex = 0
        End If

        ' Fills every dependent dropdown once, now that a logical device is selected.
        DataSetItemChanged(DataSetItemChangedEnum.LDevice)
        _viewActive = True

        cboLDeviceInst.Enabled = editable
        cboLN.Enabled = editable
        cboDOName.Enabled = editable
        cboDAName.Enabled = editable
        cboFC.Enabled = editable
        txtDatasetDescription.Enabled = editable

        btnAddToList.Visible = editable
        btnRemoveFCDA.Visible = editable

        ' Enforces the 64-entry limit on the entries just loaded.
        If editable Then CheckDataSetMaxParamters()

    End Sub

    Private Sub LDeviceInstChanged()

        ' Lists the logical nodes of the selected device. Selecting index 0 afterwards assumes the
        ' list is not empty.
        Dim lns As List(Of LogicalNodeData) = _controller.GetLogicalNodeDataForLDevice(cboLDeviceInst.SelectedItem.ToString, _controller.CurrentlyDisplayedTreeNode.IEDType, Nothing)

        cboLN.Properties.Items.Clear()
        For Each ICDLN As LogicalNodeData In lns
            cboLN.Properties.Items.Add(ICDLN)
        Next
        ' Runs inside DataSetItemChanged while _viewActive is False, so this selection does not
        ' start the handler chain again.
        cboLN.SelectedIndex = 0

    End Sub

    Private Sub LNChanged()

        Try

            ' Gathers the distinct functional constraints across every DA of every DO in the
            ' selected logical node, in the order they are first seen.
            Dim fcs As New List(Of String)

            For Each doNameString As String In _controller.GetDONamesForLogicalNode(cboLDeviceInst.SelectedItem.ToString, TryCast(cboLN.SelectedItem, LogicalNodeData), _controller.CurrentlyDisplayedTreeNode.IEDType, Nothing)
                For Each daNameString As String In _controller.GetDANamesForDO(cboLDeviceInst.SelectedItem.ToString, TryCast(cboLN.SelectedItem, LogicalNodeData), doNameString, _controller.CurrentlyDisplayedTreeNode.IEDType, Nothing, False)
                    Dim curfc As tFCEnum = _controller.GetFCForDA(TryCast(cboLN.SelectedItem, LogicalNodeData), doNameString, daNameString, _controller.CurrentlyDisplayedTreeNode.IEDType, Nothing)
                    If Not fcs.Contains(curfc.ToString) Then
                        fcs.Add(curfc.ToString)
                    End If
                Next
            Next

            ' Add all FC values to dropdown.
            cboFC.Properties.Items.Clear()
            For Each fc As String In fcs
                cboFC.Properties.Items.Add(fc)
            Next

            ' Select the first value 
            cboFC.SelectedIndex = 0

        Catch ex As Exception
            ' Any failure, including an empty FC list when index 0 is selected, is sent to the
            ' controller's error handler instead of being thrown.
            _controller.HandleError("Error Populating FC Dropdown For DataSet.", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the DO list as "-none-" followed by each DO that has at least one DA with the
    ''' selected FC.
    ''' </summary>
    Private Sub FCNameChanged()

        Try

            Dim dos As New List(Of String)

            ' Clear all entries in the dropdown
            cboDOName.Properties.Items.Clear()

            ' Add -none- to the list.
            cboDOName.Properties.Items.Add(NONE_OPTION_TEXT)

            ' Loop through all DO names only adding those who's DA's have an FC value matching what is in the FC dropdown.
            For Each doname As String In _controller.GetDONamesForLogicalNode(cboLDeviceInst.SelectedItem.ToString, TryCast(cboLN.SelectedItem, LogicalNodeData), _controller.CurrentlyDisplayedTreeNode.IEDType, Nothing)
                For Each daNameString As String In _controller.GetDANamesForDO(cboLDeviceInst.SelectedItem.ToString, TryCast(cboLN.SelectedItem, LogicalNodeData), doname, _controller.CurrentlyDisplayedTreeNode.IEDType, Nothing, False)
                    If _controller.GetFCForDA(TryCast(cboLN.SelectedItem, LogicalNodeData), doname, daNameString, _controller.CurrentlyDisplayedTreeNode.IEDType, Nothing).ToString = cboFC.SelectedItem.ToString Then
                        ' One DO can have several DAs with the same FC, so a DO is added only
                        ' once.
                        If Not dos.Contains(doname) Then
                            dos.Add(doname)
                        End If
                    End If
                Next
            Next

            ' Add all DO names to dropdown.
            For Each doname As String In dos
                cboDOName.Properties.Items.Add(doname)
            Next

            ' Select the first value 
            cboDOName.SelectedIndex = 0

        Catch ex As Exception
            _controller.HandleError("Error Populating Internal DO Name Dropdown For DataSet.", ex)
        End Try


    End Sub

    ''' <summary>
    ''' Rebuilds the DA list for the selected DO, keeping only DAs whose FC matches the FC dropdown.
    ''' </summary>
    Private Sub DONameChanged()

        Try
            Dim das As New List(Of String)

            ' Clear all entries in the dropdown
            cboDAName.Properties.Items.Clear()

            ' Add -none- to the list
            cboDAName.Properties.Items.Add(NONE_OPTION_TEXT)

            ' Loop through all DA names only adding those who's FC value matches what is in the FC dropdown.
            If cboDOName.SelectedItem.ToString <> NONE_OPTION_TEXT Then
                For Each daNameString As String In _controller.GetDANamesForDO(cboLDeviceInst.SelectedItem.ToString, TryCast(cboLN.SelectedItem, LogicalNodeData), cboDOName.SelectedItem.ToString, _controller.CurrentlyDisplayedTreeNode.IEDType, Nothing, False)
                    If _controller.GetFCForDA(TryCast(cboLN.SelectedItem, LogicalNodeData), cboDOName.SelectedItem.ToString, daNameString, _controller.CurrentlyDisplayedTreeNode.IEDType, Nothing).ToString = cboFC.SelectedItem.ToString Then
                        If Not das.Contains(daNameString) Then
                            das.Add(daNameString)
                        End If
                    End If
                Next
            End If

            ' Add all DA names to dropdown.
            For Each daname As String In das
                cboDAName.Properties.Items.Add(daname)
            Next

            ' Select the first value 
            cboDAName.SelectedIndex = 0

        Catch ex As Exception
            _controller.HandleError("Error Populating DA Name Dropdown For DataSet.", ex)
        End Try

    End Sub

    ''' <summary>
    ''' The four combo handlers below pass the changed level to DataSetItemChanged. The DA dropdown
    ''' has no handler, since nothing depends on it.
    ''' </summary>
    Private Sub cboLDeviceInst_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboLDeviceInst.SelectedIndexChanged
        If _viewActive Then
            DataSetItemChanged(DataSetItemChangedEnum.LDevice)
        End If
    End Sub

    Private Sub cboLN_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboLN.SelectedIndexChanged
        If _viewActive Then
            DataSetItemChanged(DataSetItemChangedEnum.LogicalNode)
        End If
    End Sub

    Private Sub cboFC_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboFC.SelectedIndexChanged
        If _viewActive Then
            DataSetItemChanged(DataSetItemChangedEnum.FC)
        End If
    End Sub

    Private Sub cboDOName_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDOName.SelectedIndexChanged
        If _viewActive Then
            DataSetItemChanged(DataSetItemChangedEnum.DOName)
        End If
    End Sub

    ''' <summary>
    ''' Checks run in order: a name is required, at least one entry is required, and in add mode the
    ''' name must be unused. Only when all pass does the dialog return OK.
    ''' </summary>
    Private Sub btnAddDataset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddDataset.Click


        If txtDatasetName.Text.Length = 0 Then
            MessageBox.Show("Dataset name is required.", "Missing Dataset Name", MessageBoxButtons.OK)
            ' The button sets no DialogResult; only an accepted entry closes the dialog with OK, so
            ' it stays open after a validation message.
            Me.DialogResult = DialogResult.None
            Exit Sub
        End If

        If lstItemsToAdd.ItemCount = 0 Then
            MessageBox.Show("No new items have been added.  Add at least one item to continue.", "No Item Added", MessageBoxButtons.OK)
            Me.DialogResult = DialogResult.None
            Exit Sub
        End If

        ' Before adding the data set, lets make sure that the name isn't in use.
        If txtDatasetName.Enabled AndAlso _controller.CheckIfDatasetNameExists(txtDatasetName.Text) Then
            MessageBox.Show(String.Format("Dataset Name '{0}' is already in use.  Please select a new name.", txtDatasetName.Text), "Dataset Name Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.DialogResult = DialogResult.None
            Exit Sub
        End If

        Dim newDetails As New List(Of DatasetDataDetails)
        ' Copies the entries in their on-screen order, including any order set by drag and drop.
        For Each itemToAdd As DatasetDataDetails In lstItemsToAdd.Items
            newDetails.Add(itemToAdd)
        Next

        Dim newDataStructure As New DatasetData(txtDatasetName.Text, txtDatasetDescription.Text, newDetails)

        ' In edit mode the controller's selected dataset is removed before the rebuilt dataset,
        ' with the same unchangeable name, is added.
        If Not _datasetData Is Nothing Then
            _controller.RemoveSelectedDataset(True)
        End If

        _controller.AddDataset(newDataStructure)
        Me.DialogResult = DialogResult.OK

    End Sub

    ''' <summary>
    ''' Builds one entry from the current dropdown selections. A "-none-" DO or DA is stored as an
    ''' empty string.
    ''' </summary>
    Private Sub btnAddToList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddToList.Click

        Dim selLN As LogicalNodeData = TryCast(cboLN.SelectedItem, LogicalNodeData)

        Dim selDO As String = cboDOName.SelectedItem.ToString
        If selDO = NONE_OPTION_TEXT Then
            selDO = String.Empty
        End If

        Dim selDA As String = cboDAName.SelectedItem.ToString
        If selDA = NONE_OPTION_TEXT Then
            selDA = String.Empty
        End If

        Dim newRowForList As New DatasetDataDetails(cboLDeviceInst.SelectedItem.ToString, selLN, selDO, selDA, cboFC.SelectedItem.ToString)

        ' Only add data if it doesn't already exist.
        If lstItemsToAdd.Items.Contains(newRowForList) Then
            MessageBox.Show("The selected attribute currently exists in the dataset.", "BEST61850™", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            lstItemsToAdd.Items.Add(newRowForList)
        End If

        CheckDataSetMaxParamters()

    End Sub

    Private Sub btnRemoveFCDA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveFCDA.Click
        If Not lstItemsToAdd.SelectedItem Is Nothing Then
            lstItemsToAdd.Items.Remove(lstItemsToAdd.SelectedItem)
        End If

        CheckDataSetMaxParamters()

    End Sub

    ''' <summary>
    ''' Caps a dataset at 64 entries. Removing an entry turns the Add button back on, and loading a
    ''' full dataset in edit mode starts with it off.
    ''' </summary>
    Private Sub CheckDataSetMaxParamters()

        ' If we hit 64 items, disable the "Add" button
        If lstItemsToAdd.ItemCount >= 64 Then
            btnAddToList.Enabled = False
        Else
            btnAddToList.Enabled = True
        End If

    End Sub


    ''' <summary>
    ''' Runs the refresh steps from the changed level downward. For example, FC runs FCNameChanged
    ''' and then DONameChanged, while LDevice runs all four. _viewActive is saved, forced False,
    ''' then restored, so the SelectedIndex assignments inside the steps do not re-enter through the
    ''' handlers.
    ''' </summary>
    Private Sub DataSetItemChanged(ByVal changedItem As DataSetItemChangedEnum)

        Dim lastViewState As Boolean = _viewActive
        _viewActive = False

        If changedItem <= DataSetItemChangedEnum.LDevice Then
            LDeviceInstChanged()
        End If

        If changedItem <= DataSetItemChangedEnum.LogicalNode Then
            LNChanged()
        End If

        If changedItem <= DataSetItemChangedEnum.FC Then
            FCNameChanged()
        End If

        If changedItem <= DataSetItemChangedEnum.DOName Then
            DONameChanged()
        End If

        _viewActive = lastViewState

    End Sub

    ''' <summary>
    ''' A predicate for List.Find, which passes only the list element. The candidate number
    ''' therefore comes from the _datasetIndex field.
    ''' </summary>
    Private Function DatasetMatches(ByVal s As String) As Boolean
        Return s = String.Format(DATASET_NAME_FORMAT, _datasetIndex)
    End Function

#Region " Drag And Drop Reorder "


    ''' <summary>
    ''' Records the press point only when it is over an item, so pressing on empty space cannot
    ''' start a drag.
    ''' </summary>
    Private Sub lstItemsToAdd_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstItemsToAdd.MouseDown
        _pnt = New Point(e.X, e.Y)

        If lstItemsToAdd.IndexFromPoint(_pnt) < 0 Then
            _pnt = Point.Empty
        End If

    End Sub

    Private Sub lstItemsToAdd_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstItemsToAdd.MouseMove

        If e.Button = Windows.Forms.MouseButtons.Left AndAlso _
        _pnt <> Point.Empty Then

            ' A drag starts only after the mouse moves more than 5 pixels on either axis, so a
            ' plain click still just selects.
            If Math.Abs(e.X - _pnt.X) > 5 OrElse Math.Abs(e.Y - _pnt.Y) > 5 Then

                Dim dsDetails As DatasetDataDetails = DirectCast(lstItemsToAdd.Items(lstItemsToAdd.IndexFromPoint(_pnt)), DatasetDataDetails)
                lstItemsToAdd.DoDragDrop(dsDetails, DragDropEffects.Move)

            End If

        End If
    End Sub

    'Drop item
    Private Sub lstItemsToAdd_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lstItemsToAdd.DragDrop

        If e.Data.GetDataPresent(GetType(DatasetDataDetails)) Then

            ' DragEventArgs coordinates are in screen space and must be converted to list
            ' coordinates before IndexFromPoint.
            Dim pnt As Point = New Point(e.X, e.Y)
            pnt = lstItemsToAdd.PointToClient(pnt)

            Dim targetIndex As Integer = lstItemsToAdd.IndexFromPoint(pnt)

            ' A drop below the last item moves the entry to the end.
            If targetIndex < 0 Then
                targetIndex = lstItemsToAdd.Items.Count - 1
            End If

            Dim dsDetails As Object = e.Data.GetData(GetType(DatasetDataDetails))

            'Remove the item and insert it
            lstItemsToAdd.Items.Remove(dsDetails)
            lstItemsToAdd.Items.Insert(targetIndex, dsDetails)
            lstItemsToAdd.SelectedIndex = targetIndex

        End If

    End Sub

    ''' <summary>
    ''' Rejects drags that do not carry a dataset entry, such as data from other controls.
    ''' </summary>
    Private Sub lstItemsToAdd_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lstItemsToAdd.DragEnter

        If Not e.Data.GetDataPresent(GetType(DatasetDataDetails)) Then
            e.Effect = DragDropEffects.None
        End If

    End Sub

    'Must process drag over to get the scroll correct
    Private Sub lstItemsToAdd_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lstItemsToAdd.DragOver

        ' Check see if we have the required datatype in cargo
        If Not e.Data.GetDataPresent(GetType(DatasetDataDetails)) Then
            e.Effect = DragDropEffects.None
        Else
            ' Drop effect
            e.Effect = DragDropEffects.Move

            ' Drag scroll
            Dim currentTime As DateTime = DateTime.Now

            ' Scrolls at most once every 250 ms, so holding the cursor near an edge scrolls
            ' steadily instead of jumping.
            If (currentTime - _lastScrollTime).TotalMilliseconds > 250 Then
                _lastScrollTime = currentTime
                ' Within 10 pixels of the bottom edge the list scrolls down one row. Within 10
                ' pixels of the top, or above it, the list scrolls up one row.
                Const SCROLL_THRESHOLD As Integer = 10
                ' Scroll up or down...

                If Math.Abs(lstItemsToAdd.Height - lstItemsToAdd.PointToClient(Control.MousePosition).Y) <= SCROLL_THRESHOLD Then
                    lstItemsToAdd.TopIndex += 1
                End If

                If lstItemsToAdd.PointToClient(Control.MousePosition).Y <= SCROLL_THRESHOLD Then
                    lstItemsToAdd.TopIndex -= 1
                End If
            End If
        End If

    End Sub

#End Region

End Class
