Imports Basler.BEST61850.Logic

Public Class Deadband
    Private _controller As MainFormController
    Private _DeadbandInfo As DeadbandData
    Private _editable As Boolean
    ''' <summary>
    ''' Working copies that Apply edits. The caller's DeadbandData changes only when Update
    ''' Deadbands is clicked in editable mode, so Cancel discards the edits.
    ''' </summary>
    Private _values As New List(Of DeadbandDetails)

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub Initialize(controller As MainFormController, DeadbandInfo As DeadbandData, IsEditable As Boolean)

        ' Initialize private attributes
        _controller = controller
        _DeadbandInfo = DeadbandInfo
        _editable = IsEditable

        ' Populate screen
        txtLDeviceInst.Text = DeadbandInfo.LDeviceInst
        txtLN.Text = DeadbandInfo.LNType

        ' Set DO filters
        cboDO.Properties.Items.Add("ALL")
        For Each item In DeadbandInfo.Items
            If Not String.IsNullOrWhiteSpace(item.DOName) AndAlso
                    Not cboDO.Properties.Items.Contains(item.DOName) Then
                ' Add the DO
                cboDO.Properties.Items.Add(item.DOName)
            End If

            '  Create copy of the current data
            _values.Add(New DeadbandDetails(item.DOName, item.SDName, item.Val, item.Inst))
        Next

        ' Select first DO
        cboDO.SelectedIndex = 0

        ' Disable screen if view only is selected
        If Not IsEditable Then
            gbDBInfo.Enabled = False
            btnCancel.Visible = False
            btnUpdateDB.Text = "Close"


            Me.AcceptButton = Nothing
            ' In view-only mode Enter does nothing and Esc presses the Close button, which still
            ' returns DialogResult.OK but skips the write-back.
            Me.CancelButton = btnUpdateDB
        End If
    End Sub

    Private Sub cboDO_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboDO.SelectedIndexChanged

        ' Update SD List
        UpdateSDs()

        ' Select filtering values
        UpdateSelectedDeadBands()
    End Sub

    Private Sub cboSD_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboSD.SelectedIndexChanged

        ' Select filtering values
        UpdateSelectedDeadBands()
    End Sub

    Private Sub UpdateSelectedDeadBands()

        ' Clear the current list of selected deadbands
        lstSelectedDB.Items.Clear()

        ' Validate a DO and an SD are selected
        If cboDO.SelectedItem IsNot Nothing AndAlso cboSD.SelectedItem IsNot Nothing Then

            ' Add the items to display the selected list 
            For Each item In _values
                ' "ALL" is always the first entry of both combos and matches every item.
                If cboDO.SelectedItem.ToString = "ALL" OrElse
                    item.DOName = cboDO.SelectedItem.ToString Then
                    If cboSD.SelectedItem.ToString = "ALL" OrElse
                        item.SDName = cboSD.SelectedItem.ToString Then

                        ' Entries without an SD name show as the DO alone, others as DO$SD.
                        If String.IsNullOrWhiteSpace(item.SDName) Then
                            ' DO Only
                            lstSelectedDB.Items.Add($"{item.DOName} = {item.Val}")
                        Else
                            ' DO$SD
                            lstSelectedDB.Items.Add($"{item.DOName}${item.SDName} = {item.Val}")
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    Private Sub UpdateSDs()

        ' Clear the current list of sds on the combo box
        cboSD.Properties.Items.Clear()
        cboSD.Properties.Items.Add("ALL")

        ' Populate SD Combobox based on the information on the current selected DO
        If Not cboDO.SelectedItem.ToString = "ALL" Then
            For Each item In _values
                If item.DOName = cboDO.SelectedItem.ToString AndAlso
                Not String.IsNullOrWhiteSpace(item.SDName) Then
                    cboSD.Properties.Items.Add(item.SDName)
                End If
            Next
        End If

        cboSD.SelectedIndex = 0

    End Sub


    Private Sub btnUpdateDB_Click(sender As Object, e As EventArgs) Handles btnUpdateDB.Click

        'Retrieve current DB values
        If _editable Then
            For Each item In _DeadbandInfo.Items
                ' Retrieve the same deadband in the temporary objects
                For Each dbInfo In _values
                    ' Entries are paired by DOName, SDName and Inst, so each original entry takes
                    ' the value of its own copy.
                    If item.DOName = dbInfo.DOName AndAlso
                        item.SDName = dbInfo.SDName AndAlso
                        item.Inst = dbInfo.Inst Then
                        item.Val = dbInfo.Val
                    End If
                Next
            Next

            ' Update Deadbands
            _controller.UpdateDeadbands(_DeadbandInfo)
        End If
    End Sub

    ''' <summary>
    ''' The spin edit only takes whole numbers from 1 to 100000, so the CInt conversion always fits.
    ''' </summary>
    Private Sub btnSetValue_Click(sender As Object, e As EventArgs) Handles btnSetValue.Click

        ' Assign values to temporary value
        For Each item In _values
            If cboDO.SelectedItem.ToString = "ALL" OrElse
                item.DOName = cboDO.SelectedItem.ToString Then
                If cboSD.SelectedItem.ToString = "ALL" OrElse
                        item.SDName = cboSD.SelectedItem.ToString Then
                    ' Update Value 
                    item.Val = CInt(spnDBValue.Value)
                End If
            End If
        Next

        ' Redraws the list so the new values show.
        UpdateSelectedDeadBands()
    End Sub
End Class
