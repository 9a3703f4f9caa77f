''' <summary>
''' Dialog for adding, editing or viewing one report control of the current CID, backed by a
''' MainFormController and an SCL manager. After construction, Initialize must run before the form
''' is shown. It fills the dataset list, loads either defaults with a generated free name or the
''' values of existing report control data, and enables or disables every field from the editable
''' flag. The report ID follows the name through the controller's path for the current node. On
''' Add/Save the input is validated and turned into new report control data; an edit removes the
''' original entry by its original name before adding the replacement at the same row, and the form
''' closes with OK only when this succeeds.
''' </summary>
Public Class ReportControl
    ''' <summary>
    ''' Composite format whose {0} takes the counter from GetReportControlName, so a counter of 3
    ''' gives "brcb3".
    ''' </summary>
    Private Const DEFAULT_REPORT_CONTROL_NAME_PREFIX As String = "brcb{0}"
    Private Const DEFAULT_CONF_REV As Integer = 1
    Private Const DEFAULT_INTEGRITY_PERIOD As Integer = 5000
    Private Const DEFAULT_BUFFERED As Boolean = True
    Private Const DEFAULT_BUFFER_TIME As Integer = 1000
    Private Const DEFAULT_DATA_CHANGE As Boolean = True
    Private Const DEFAULT_DATA_UPDATE As Boolean = True
    Private Const DEFAULT_QUALITY_CHANGE As Boolean = True
    Private Const DEFAULT_PERIOD As Boolean = False
    Private Const DEFAULT_SEQUENCE_NUMBER As Boolean = True
    Private Const DEFAULT_TIME_STAMP As Boolean = True
    Private Const DEFAULT_DATASET As Boolean = True
    Private Const DEFAULT_REASON_CODE As Boolean = True
    Private Const DEFAULT_DATA_REFERENCE As Boolean = False
    Private Const DEFAULT_ENTRY_ID As Boolean = True
    Private Const DEFAULT_CONFIGURATION_REVISION As Boolean = True
    Private Const DEFAULT_MAX As Integer = 1

    Private _controller As MainFormController
    ''' <summary>
    ''' True when Initialize received existing data; on save this decides whether the original entry
    ''' is removed first and whether the name must be unique.
    ''' </summary>
    Private _isEdit As Boolean
    Private _cidName As String
    Private _scdName As String
    Private _sclManager As Basler.BEST61850.Logic.SCLManager
    ''' <summary>
    ''' Set in Initialize when an existing report ID was replaced, and cleared by the first
    ''' Activated event after it shows the notice.
    ''' </summary>
    Private _reportIDUpdated As Boolean
    'Used to save off the original report control name in the event that the report control was renamed during the edit.
    Private _originalReportName As String
    ''' <summary>
    ''' Row position passed unchanged to the controller on both remove and add, so an edited control
    ''' keeps its place.
    ''' </summary>
    Private _rowIndex As Integer

    Public Sub New(ByVal cidName As String, ByVal scdName As String, ByVal sclManager As Basler.BEST61850.Logic.SCLManager)
        InitializeComponent()
        _cidName = cidName
        _scdName = scdName
        _sclManager = sclManager
    End Sub

    Public Sub Initialize(ByVal controller As MainFormController, ByVal reportControlData As Basler.BEST61850.Logic.ReportControlData, ByVal editable As Boolean, ByVal rowIndex As Integer)
        _controller = controller
        _rowIndex = rowIndex

        'Populate the datasets 
        For Each d As String In (_controller.GetAvailableDatasetsForCurrentCID())
            Me.cboDataSet.Properties.Items.Add(d)
        Next

        ' Preselects the first dataset for a new control; an edit overwrites this selection from
        ' the stored dataset name further down.
        cboDataSet.SelectedIndex = 0

        If reportControlData Is Nothing Then
            Me.Text = "Add New Report Control"
            btnAddReportControl.Text = "Add"
            _isEdit = False
            ' Counting from 1 gives the first unused default name: with brcb1 and brcb2 already
            ' present, the result is brcb3.
            txtName.Text = GetReportControlName(_controller.GetReportControlNamesForCurrentCID, 1)
            txtRptID.Text = _controller.GetReportControlPathForCurrentNode(txtName.Text)
            spnConfRev.Text = DEFAULT_CONF_REV.ToString
            spnIntegrityPeriod.Text = DEFAULT_INTEGRITY_PERIOD.ToString
            cboBuffered.Properties.Items.Add("True")
            cboBuffered.Properties.Items.Add("False")
            cboBuffered.SelectedItem = DEFAULT_BUFFERED.ToString
            txtBufferTime.Text = DEFAULT_BUFFER_TIME.ToString
            chkDChg.Checked = DEFAULT_DATA_CHANGE
            chkDUpd.Checked = DEFAULT_DATA_UPDATE
            chkQChg.Checked = DEFAULT_QUALITY_CHANGE
            chkPeriod.Checked = DEFAULT_PERIOD
            chkSeqNum.Checked = DEFAULT_SEQUENCE_NUMBER
            chkTimeStamp.Checked = DEFAULT_TIME_STAMP
            chkDataSet.Checked = DEFAULT_DATASET
            chkReasonCode.Checked = DEFAULT_REASON_CODE
            chkDataRef.Checked = DEFAULT_DATA_REFERENCE
            chkEntryID.Checked = DEFAULT_ENTRY_ID
            chkConfigRev.Checked = DEFAULT_CONFIGURATION_REVISION
            spnMax.Text = DEFAULT_MAX.ToString
        Else
            If editable = True Then
                Me.Text = String.Format("Edit Report Control - {0}", reportControlData.Name)
                btnAddReportControl.Text = "Save"
            Else
                Me.Text = String.Format("Report Control - {0}", reportControlData.Name)
                btnAddReportControl.Visible = False
                btnCancel.Text = "Close"
                ' In view-only mode the Close button takes the spot of the hidden Add/Save button.
                btnCancel.Location = btnAddReportControl.Location
            End If
            _isEdit = True
            txtName.Text = reportControlData.Name
            _originalReportName = reportControlData.Name
            txtRptID.Text = reportControlData.ReportID
            spnConfRev.Text = reportControlData.ConfRev.ToString
            ' IndexOf gives -1 when the stored dataset is not in the list, so nothing is selected
            ' and saving reports the dataset as blank.
            cboDataSet.SelectedIndex = cboDataSet.Properties.Items.IndexOf(reportControlData.DatasetName)
            spnIntegrityPeriod.Text = reportControlData.IntegretyPeriod.ToString
            cboBuffered.Properties.Items.Add("True")
            cboBuffered.Properties.Items.Add("False")
            cboBuffered.SelectedItem = reportControlData.Buffered.ToString
            txtBufferTime.Text = reportControlData.BufferTime.ToString
            chkDChg.Checked = reportControlData.DataChange
            chkDUpd.Checked = reportControlData.DataUpdate
            chkQChg.Checked = reportControlData.QualityChange
            chkPeriod.Checked = reportControlData.Period
            chkSeqNum.Checked = reportControlData.SequenceNumber
            chkTimeStamp.Checked = reportControlData.TimeStamp
            chkDataSet.Checked = reportControlData.DataSet
            chkReasonCode.Checked = reportControlData.ReasonCode
            chkDataRef.Checked = reportControlData.DataReference
            chkEntryID.Checked = reportControlData.EntryID
            chkConfigRev.Checked = reportControlData.ConfigurationReference
            spnMax.Text = reportControlData.MaxEnabledReport.ToString
        End If

        'Set the controls as enabled or read only depending on the editable argument.
        txtName.Enabled = editable
        txtRptID.Enabled = editable
        spnConfRev.Enabled = editable
        cboDataSet.Enabled = editable
        cboDataSet.Enabled = editable
        spnIntegrityPeriod.Enabled = editable
        cboBuffered.Enabled = editable
        txtBufferTime.Enabled = editable
        chkDChg.Enabled = editable
        chkDUpd.Enabled = editable
        chkQChg.Enabled = editable
        chkPeriod.Enabled = editable
        chkSeqNum.Enabled = editable
        chkTimeStamp.Enabled = editable
        chkDataSet.Enabled = editable
        chkReasonCode.Enabled = editable
        chkDataRef.Enabled = editable
        chkEntryID.Enabled = editable
        chkConfigRev.Enabled = editable
        spnMax.Enabled = editable
        btnAddDataset.Visible = editable

        If editable Then
            Dim controlBaseString As String = _controller.GetReportControlPathForCurrentNode("")

            ' A path built from an empty name is just the base prefix, so the name is limited to
            ' what fits 65 characters with it; a 20-character base allows 45.
            txtName.Properties.MaxLength = 65 - controlBaseString.Length

            ' Builds the full path from the current name so it can be compared with the stored
            ' report ID.
            controlBaseString = _controller.GetReportControlPathForCurrentNode(txtName.Text)

            ' Only existing controls are checked, because a new control already received this path
            ' as its ID; a differing stored ID is replaced and flagged for the Activated notice.
            If reportControlData IsNot Nothing AndAlso reportControlData.ReportID <> controlBaseString Then
                txtRptID.Text = controlBaseString
                _reportIDUpdated = True
            End If
        End If
    End Sub

    Private Sub ReportControl_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        If _reportIDUpdated Then
            ' The flag is cleared before the message box opens, so the notice appears once even
            ' though the form is activated again when the box closes.
            _reportIDUpdated = False
            MessageBox.Show("The Report ID was update with the current IED name.", "Report ID Updated", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Recursive search: on any match it retries with the next counter, and it returns the first
    ''' proposed name that matches no existing name.
    ''' </summary>
    Private Function GetReportControlName(ByVal existingReportControlNames As List(Of String), ByVal i As Integer) As String
        Dim proposedName As String = String.Format(DEFAULT_REPORT_CONTROL_NAME_PREFIX, i)

        For Each existingReportControlName In existingReportControlNames
            If existingReportControlName = proposedName Then
                Return GetReportControlName(existingReportControlNames, i + 1)
            End If
        Next

        Return proposedName
    End Function

    Private Sub btnAddReportControl_Click(sender As Object, e As EventArgs) Handles btnAddReportControl.Click
        Try
            Dim missingField As String = String.Empty

            'Validate that a dataset was selected.
            If cboDataSet.SelectedItem Is Nothing Then
                missingField = lblDataset.Text
            End If

            ' New controls are always checked for a duplicate name, and edits only when renamed,
            ' so saving an unchanged name does not collide with its own entry.
            Dim checkForUniqueName As Boolean = Not _isEdit

            If _isEdit AndAlso txtName.Text <> _originalReportName Then
                checkForUniqueName = True
            End If

            If (missingField.Length > 0) Then
                MessageBox.Show(String.Format("{0} cannot be blank.", missingField), "Missing Field", MessageBoxButtons.OK)
                ' The button sets no DialogResult; only an accepted entry closes the dialog with
                ' OK, so it stays open for the user to correct the input.
                Me.DialogResult = DialogResult.None
            ElseIf checkForUniqueName AndAlso _controller.CheckIfReportControlNameExists(txtName.Text) Then
                MessageBox.Show(String.Format("Report Control Name '{0}' is already in use.  Please select a new name.", txtName.Text), "Report Control Name Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Me.DialogResult = DialogResult.None
            Else
                ' The arguments are positional, so this order is what the data constructor
                ' receives: quality change comes before data update, and period and data reference
                ' come after configuration revision. Swapping them would silently move a flag into
                ' another field.
                Dim reportControlData As Basler.BEST61850.Logic.ReportControlData = New Basler.BEST61850.Logic.ReportControlData( _
                    txtName.Text, ConvertUint(spnConfRev.Text), cboDataSet.SelectedItem.ToString, ConvertUint(spnIntegrityPeriod.Text), txtRptID.Text, CBool(cboBuffered.SelectedItem), _
                    ConvertUint(txtBufferTime.Text), chkDChg.Checked, chkQChg.Checked, chkDUpd.Checked, chkSeqNum.Checked, chkTimeStamp.Checked, _
                    chkDataSet.Checked, chkReasonCode.Checked, chkEntryID.Checked, chkConfigRev.Checked, chkPeriod.Checked, chkDataRef.Checked, ConvertUint(spnMax.Text))

                'If this is an edit, then the old report control needs to be removed and the new report control needs to be passed to the controller to be added.
                If _isEdit = True Then _controller.RemoveReportControl(_originalReportName, _rowIndex)

                ' For an edit, the removal above and this add together make the rename, using the
                ' same row index.
                _controller.AddReportControl(reportControlData, _rowIndex)
                Me.DialogResult = DialogResult.OK
            End If
        Catch ex As Exception
            ' This also catches conversion failures from ConvertUint or CBool, such as non-numeric
            ' or negative text. The dialog stays open so the input can be corrected.
            _controller.HandleError("Error Adding Report Control.", ex)
            Me.DialogResult = DialogResult.None
        End Try
    End Sub

    Private Sub btnAddDataset_Click(sender As Object, e As EventArgs) Handles btnAddDataset.Click
        ' Returns without opening the dataset dialog when the SCL manager reports that the dataset
        ' count for this IED type is at its maximum.
        If _sclManager.DatasetCountAtMax(_cidName, _scdName, _controller.CurrentlyDisplayedTreeNode.IEDType) Then
            Exit Sub
        End If

        'Create the Dataset form while passing in a reference to the datasets and the mainform reference for this form.
        Using datasetScreen As New Dataset()
            datasetScreen.Initialize(_controller, Nothing, True, True)

            ' Any result other than Cancel causes a reload, because the dataset dialog may have
            ' added a dataset.
            If datasetScreen.ShowDialog() <> DialogResult.Cancel Then
                'After the dataset form has closed, the dialog result will indicate whether or not a dataset was added.
                'If the dialog result is anything other than cancel, then reload the datasets.
                cboDataSet.Properties.Items.Clear()
                ' The list is rebuilt from the controller, and the selection is set on each pass,
                ' so the last dataset returned ends up selected.
                For Each datasetName As String In _controller.GetAvailableDatasetsForCurrentCID()
                    cboDataSet.Properties.Items.Add(datasetName)
                    cboDataSet.SelectedItem = datasetName
                Next
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Empty text returns Nothing, which becomes 0 as a UInteger, so an empty field saves as 0.
    ''' Other text goes through CUInt, which throws on non-numeric or negative input, and the save
    ''' handler catches that.
    ''' </summary>
    Private Function ConvertUint(value As String) As UInteger
        If value Is Nothing Or value.Length = 0 Then
            Return Nothing
        Else
            Return CUInt(value)
        End If
    End Function

    Private Sub txtName_EditValueChanged(sender As Object, e As EventArgs) Handles txtName.EditValueChanged
        ' Each edit of the name rebuilds the report ID from the controller's path for the current
        ' node, so typing "rpt1" makes the ID that node's path for "rpt1".
        txtRptID.Text = _controller.GetReportControlPathForCurrentNode(txtName.Text)
    End Sub
End Class
