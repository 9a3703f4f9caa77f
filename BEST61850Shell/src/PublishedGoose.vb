' Implements a dialog for adding, editing or viewing one published GOOSE control block of the
' current configuration. Initialize must run before the dialog is shown: it fills the dataset
' list, loads either default values or an existing entry, and sets whether fields can be edited.
' btnAdd_Click validates the entry and hands the result to the controller, and btnAddDataset_Click
' lets the user create a dataset and then reloads the list. The controller, the SCL manager, the
' file names and the row index are shared by all three.
Imports Basler.BEST61850.Logic

Public Class PublishedGoose

#Region "Constants"

    Private Const DEFAULT_MAC_ADDRESS As String = "01-0C-CD-01-00-01"
    Private Const DEFAULT_APP_ID As String = "0001"
    Private Const DEFAULT_GO_ID As String = "GOOSE_ID"
    Private Const DEFAULT_VLAN_ID As String = "0"
    Private Const DEFAULT_VLAN_PRIORITY As String = "4"
    ''' <summary>
    ''' Public, unlike the other defaults, so code outside the dialog can read it.
    ''' </summary>
    Public Const DEFAULT_MAX_TIME As String = "65536"
    Private Const DEFAULT_CONF_REV As String = "1"
    ''' <summary>
    ''' Format pattern whose {0} is replaced by a counter, so 1 gives "GCB1".
    ''' </summary>
    Private Const DEFAULT_GSE_CONTROL_NAME_PREFIX As String = "GCB{0}"

#End Region

#Region "Private Variables"

    Private _controller As MainFormController
    Private _isEdit As Boolean
    Private _cidName As String
    Private _scdName As String
    Private _sclManager As SCLManager
    ''' <summary>
    ''' Control block name when the dialog opened in edit mode. It is used to skip the
    ''' duplicate-name check for an unchanged name and to remove the old entry before saving.
    ''' </summary>
    Private _originalName As String
    ''' <summary>
    ''' Row position passed back to the controller on remove and add, so an edited entry is written
    ''' back to the same row.
    ''' </summary>
    Private _rowIndex As Integer

#End Region

#Region "Constructor"

    Public Sub New(ByVal cidName As String, ByVal scdName As String, ByVal sclManager As SCLManager)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _cidName = cidName
        _scdName = scdName
        _sclManager = sclManager

    End Sub

#End Region

#Region "Public Functions"

    ''' <summary>
    ''' A Nothing goosePublishData means add mode. Otherwise the entry's values are loaded, and
    ''' editable chooses between Save/Cancel buttons and a read-only view with one Close button.
    ''' </summary>
    Public Sub Initialize(ByVal controller As MainFormController, ByVal goosePublishData As GoosePublishData, ByVal editable As Boolean, ByVal rowIndex As Integer)
        _controller = controller
        _rowIndex = rowIndex

        For Each Dataset As String In _controller.GetAvailableDatasetsForCurrentCID()
            cboGSEControlDatSet.Properties.Items.Add(Dataset)
        Next

        ' Selects the first dataset so that a new entry starts with a dataset already chosen.
        cboGSEControlDatSet.SelectedIndex = 0

        If (goosePublishData Is Nothing) Then
            _isEdit = False
            ' Starts the counter at 1, giving the lowest free name from the pattern.
            txtGSEControlName.Text = GetGSEControlName(_controller.GetGSEControlNamesForCurrentCID(), 1)
            spnGSEControlConfRev.Text = DEFAULT_CONF_REV
            txtGSEControlAppID.Text = DEFAULT_APP_ID
            txtGSEControlGoID.Text = DEFAULT_GO_ID
            txtGSEMacAddress.Text = DEFAULT_MAC_ADDRESS
            txtGSEVLanID.Text = DEFAULT_VLAN_ID
            spnGSEVLanPriority.Text = DEFAULT_VLAN_PRIORITY
            spnGSEMaxTime.Text = DEFAULT_MAX_TIME
            Me.Text = "Add New Published GOOSE"
            btnAdd.Text = "Add"
        Else
            _isEdit = True
            txtGSEControlName.Text = goosePublishData.CBName
            _originalName = goosePublishData.CBName
            ' If the stored dataset name is not in the list, IndexOf returns -1 and nothing is
            ' selected. Saving then reports the dataset as blank.
            cboGSEControlDatSet.SelectedIndex = cboGSEControlDatSet.Properties.Items.IndexOf(goosePublishData.DataSetName)
            spnGSEControlConfRev.Text = goosePublishData.ConfRev
            txtGSEControlAppID.Text = goosePublishData.AppID
            txtGSEControlGoID.Text = goosePublishData.GooseID
            txtGSEMacAddress.Text = goosePublishData.MacAddress
            txtGSEVLanID.Text = goosePublishData.VLanID
            spnGSEVLanPriority.Text = goosePublishData.VLanPriority
            spnGSEMaxTime.Text = goosePublishData.MaxTime.ToString()

            If editable Then
                Me.Text = String.Format("Edit Published Goose - {0}", goosePublishData.CBName)
                btnAdd.Text = "Save"
                btnCancel.Text = "Cancel"
            Else
                Me.Text = String.Format("Published Goose - {0}", goosePublishData.CBName)
                btnAdd.Visible = False
                btnCancel.Text = "Close"
                ' Moves Close into the place of the hidden Add button.
                btnCancel.Location = btnAdd.Location
            End If
        End If

        ' Applies to all modes, so in add mode editable should be True or no field can be filled
        ' in.
        txtGSEControlName.Enabled = editable
        cboGSEControlDatSet.Enabled = editable
        spnGSEControlConfRev.Enabled = editable
        txtGSEControlAppID.Enabled = editable
        txtGSEControlGoID.Enabled = editable
        txtGSEMacAddress.Enabled = editable
        txtGSEVLanID.Enabled = editable
        spnGSEVLanPriority.Enabled = editable
        spnGSEMaxTime.Enabled = editable

        btnAddDataset.Visible = editable

    End Sub

#End Region

#Region "Private Functions"

    ''' <summary>
    ''' Builds the name for i and calls itself with i + 1 on each match, rescanning the whole list
    ''' each time. With GCB1 and GCB2 existing, i = 1 leads to GCB3. Order in the list does not
    ''' matter.
    ''' </summary>
    Private Function GetGSEControlName(ByVal existingGSEControlNames As List(Of String), ByVal i As Integer) As String
        Dim candidateName As String = String.Format(DEFAULT_GSE_CONTROL_NAME_PREFIX, i)

        For Each name As String In existingGSEControlNames
            If name = candidateName Then
                Return GetGSEControlName(existingGSEControlNames, i + 1)
            End If
        Next

        Return candidateName

    End Function

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Try
            Dim missingField As String = String.Empty
            If cboGSEControlDatSet.SelectedItem Is Nothing Then
                missingField = lblDataset.Text
            End If

            ' A new entry is always checked for a duplicate name. An edit is checked only when
            ' renamed, so that keeping the same name does not match the entry itself.
            Dim checkGooseNameExists As Boolean = Not _isEdit

            If _isEdit AndAlso txtGSEControlName.Text <> _originalName Then
                checkGooseNameExists = True
            End If

            If missingField.Length > 0 Then
                MessageBox.Show(String.Format("{0} cannot be blank.", missingField), "Missing Field", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' btnAdd sets no DialogResult; only an accepted entry closes the dialog with OK,
                ' so it stays open for correction.
                Me.DialogResult = System.Windows.Forms.DialogResult.None
            ElseIf checkGooseNameExists AndAlso _sclManager.CheckIfGoosePublishNameExists(_cidName, _scdName, txtGSEControlName.Text) Then
                MessageBox.Show(String.Format("GOOSE Control Name '{0}' is already in use.  Please select a new name.", txtGSEControlName.Text), "GOOSE Control Name Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.DialogResult = System.Windows.Forms.DialogResult.None
            Else
                ' The details list is passed as Nothing. A non-numeric max time makes
                ' Convert.ToDecimal throw, which is caught below and keeps the dialog open.
                Dim goosePublish As GoosePublishData = _
                    New GoosePublishData(txtGSEControlName.Text, _
                                         cboGSEControlDatSet.SelectedItem.ToString(), _
                                         spnGSEControlConfRev.Text, _
                                         txtGSEControlAppID.Text, _
                                         txtGSEControlGoID.Text, _
                                         txtGSEMacAddress.Text, _
                                         txtGSEVLanID.Text, _
                                         spnGSEVLanPriority.Text, _
                                         CType(Nothing, List(Of GoosePublishDataDetails)), _
                                         Convert.ToDecimal(spnGSEMaxTime.Text))

                If _isEdit Then
                    ' The old entry is removed under its original name before the new one is added
                    ' at the same row. This way a renamed edit replaces the old entry instead of
                    ' leaving both.
                    _controller.RemovePublishedGoose(_originalName, _rowIndex)
                End If

                _controller.AddGoosePublish(goosePublish, _rowIndex)
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            End If

        Catch ex As Exception
            _controller.HandleError("Error Adding GOOSE Publish.", ex)
            Me.DialogResult = System.Windows.Forms.DialogResult.None
        End Try
    End Sub

    Private Sub btnAddDataset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddDataset.Click
        ' Does nothing when the dataset count for the current IED type is already at its maximum.
        If Not _sclManager.DatasetCountAtMax(_cidName, _scdName, _controller.CurrentlyDisplayedTreeNode.IEDType) Then
            Using NewDatasetForm = New Dataset
                NewDatasetForm.Initialize(_controller, Nothing, True, True)

                ' Any result other than Cancel counts as a possible new dataset, so the list is
                ' rebuilt from the controller.
                If NewDatasetForm.ShowDialog() <> System.Windows.Forms.DialogResult.Cancel Then
                    cboGSEControlDatSet.Properties.Items.Clear()

                    For Each Dataset As String In _controller.GetAvailableDatasetsForCurrentCID()
                        cboGSEControlDatSet.Properties.Items.Add(Dataset)
                        ' Set on every pass, so the last dataset in the list ends up selected,
                        ' taken as the newly added one.
                        cboGSEControlDatSet.SelectedItem = Dataset
                    Next
                End If
            End Using
        End If

    End Sub

#End Region

End Class
