' Lets the user choose two EasyIED sources, one per side, and opens a modal FileCompare dialog on
' them. Each side takes an IED from the workspace list given to Init, from an SCL file picked on
' disk, or from a unit through the controller's DownloadCID. The radio-button handlers reset a
' side and set up its controls. The open-file, select-unit and combo-box handlers then fill in
' _LeftIED/_RightIED, keeping a parsed file in _LeftSCL/_RightSCL. Init must run first, because
' populating and indexing use _IEDs and the controller, and Compare only proceeds once both sides
' hold an IED.
Imports System.IO
Imports Basler.BEST61850.Logic
Imports Basler.TracerX

Public Class FileCompareSetup

    Private ReadOnly log As Logger = Logger.GetLogger("BEST61850Shell.FileCompareSetup")
    ''' <summary>
    ''' Workspace IEDs. In workspace mode the combo box's SelectedIndex is used directly as an index
    ''' into this list.
    ''' </summary>
    Private _IEDs As List(Of EasyIED)
    Private _LeftIED As EasyIED
    Private _RightIED As EasyIED
    Private _mainFormController As MainFormController
    ''' <summary>
    ''' Parsed file for a side in disk mode, kept so that each later combo selection can pull a
    ''' different IED out of the same SCL.
    ''' </summary>
    Private _LeftSCL As SCL
    Private _RightSCL As SCL

    ''' <summary>
    ''' Both boxes are filled from the workspace first. Setting Checked below raises the
    ''' CheckedChanged handlers, which repopulate or clear the boxes for the chosen source.
    ''' </summary>
    Public Sub Init(ByVal IEDs As List(Of EasyIED), ByVal MainFormController As MainFormController)
        _IEDs = IEDs
        _mainFormController = MainFormController
        PopulateComboBoxItems(Me.uiLeftSelectedFileComboBox)
        PopulateComboBoxItems(Me.uiRightSelectedFileComboBox)
        If _IEDs.Count > 0 Then
            Me.uiLeftFromWorkspace.Checked = True
            Me.uiRightFromWorkspace.Checked = True
            Exit Sub
        End If

        ' With an empty workspace, the workspace options are disabled so that both sides start
        ' from disk.
        Me.uiLeftFromWorkspace.Enabled = False
        Me.uiRightFromWorkspace.Enabled = False
        Me.uiLeftFromDisk.Checked = True
        Me.uiRightFromDisk.Checked = True
    End Sub

    ''' <summary>
    ''' Any change of source discards the side's earlier IED and SCL, so a stale selection cannot
    ''' reach Compare. The combo box stays visible for workspace and disk (disk lists the IEDs in
    ''' the file) and is hidden for a unit. The text box shows the file path or unit name.
    ''' </summary>
    Private Sub LeftSource_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles uiLeftFromWorkspace.CheckedChanged, uiLeftFromDisk.CheckedChanged, uiLeftFromUnit.CheckedChanged
        _LeftIED = Nothing
        _LeftSCL = Nothing
        Me.uiLeftOpenFileBtn.Enabled = uiLeftFromDisk.Checked
        Me.uiLeftSelectUnit.Enabled = uiLeftFromUnit.Checked
        Me.uiLeftSelectedFileComboBox.Visible = Not uiLeftFromUnit.Checked
        Me.uiLeftSelectedFileTextBox.Visible = uiLeftFromDisk.Checked Or uiLeftFromUnit.Checked
        Me.uiLeftSelectedFileTextBox.Text = ""
        Me.uiLeftSelectedFileComboBox.Enabled = uiLeftFromWorkspace.Checked
        Me.leftErrorProvider.SetError(uiLeftFlowLayoutPanel, String.Empty)
        If uiLeftFromWorkspace.Checked Then
            Me.PopulateComboBoxItems(Me.uiLeftSelectedFileComboBox)
        Else
            Me.uiLeftSelectedFileComboBox.Items.Clear()
        End If
    End Sub


    ''' <summary>
    ''' Mirrors LeftSource_CheckedChanged for the right-hand controls and fields.
    ''' </summary>
    Private Sub RightSource_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles uiRightFromWorkspace.CheckedChanged, uiRightFromDisk.CheckedChanged, uiRightFromUnit.CheckedChanged
        _RightIED = Nothing
        _RightSCL = Nothing
        Me.uiRightOpenFileBtn.Enabled = uiRightFromDisk.Checked
        Me.uiRightSelectUnit.Enabled = uiRightFromUnit.Checked
        Me.uiRightSelectedFileComboBox.Visible = Not uiRightFromUnit.Checked
        Me.uiRightSelectedFileTextBox.Visible = uiRightFromDisk.Checked Or uiRightFromUnit.Checked
        Me.uiRightSelectedFileTextBox.Text = ""
        Me.uiRightSelectedFileComboBox.Enabled = uiRightFromWorkspace.Checked
        Me.rightErrorProvider.SetError(uiRightFlowLayoutPanel, String.Empty)
        If uiRightFromWorkspace.Checked Then
            Me.PopulateComboBoxItems(Me.uiRightSelectedFileComboBox)
        Else
            Me.uiRightSelectedFileComboBox.Items.Clear()
        End If
    End Sub


    ''' <summary>
    ''' Shared by both open buttons, with the sender identifying the side. Cancelling the dialog
    ''' leaves that side unchanged. A file that fails to parse clears the side's IED and shows an
    ''' error on its panel.
    ''' </summary>
    Private Sub uiOpenFileBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles uiLeftOpenFileBtn.Click, uiRightOpenFileBtn.Click
        Dim senderButton As Button = TryCast(sender, System.Windows.Forms.Button)
        Dim fd As OpenFileDialog = New OpenFileDialog
        fd.Filter = "SCL Files (*.cid, *.icd, *.scd)|*.cid;*.icd;*.scd"
        If (fd.ShowDialog() = DialogResult.OK) Then
            If senderButton Is Me.uiLeftOpenFileBtn Then
                _LeftSCL = GetSCLFromFile(fd.FileName)
                Me.uiLeftSelectedFileTextBox.Text = fd.FileName
                If _LeftSCL IsNot Nothing Then
                    ' PopulateComboBoxItems selects index 0 when the file has IEDs. That raises
                    ' SelectedIndexChanged, which loads the file's first IED into _LeftIED.
                    PopulateComboBoxItems(Me.uiLeftSelectedFileComboBox, _LeftSCL)
                    Me.uiLeftSelectedFileComboBox.Enabled = True
                    Me.leftErrorProvider.SetError(uiLeftFlowLayoutPanel, String.Empty)
                Else
                    Me.uiLeftSelectedFileComboBox.Enabled = False
                    Me.uiLeftSelectedFileComboBox.Items.Clear()
                    _LeftIED = Nothing
                    Me.leftErrorProvider.SetError(uiLeftFlowLayoutPanel, "Invalid File Selected.")
                End If
            Else
                _RightSCL = GetSCLFromFile(fd.FileName)
                Me.uiRightSelectedFileTextBox.Text = fd.FileName
                If _RightSCL IsNot Nothing Then
                    PopulateComboBoxItems(Me.uiRightSelectedFileComboBox, _RightSCL)
                    Me.uiRightSelectedFileComboBox.Enabled = True
                    Me.rightErrorProvider.SetError(uiRightFlowLayoutPanel, String.Empty)
                Else
                    Me.uiRightSelectedFileComboBox.Enabled = False
                    Me.uiRightSelectedFileComboBox.Items.Clear()
                    _RightIED = Nothing
                    Me.rightErrorProvider.SetError(uiRightFlowLayoutPanel, "Invalid File Selected.")
                End If
            End If
        End If
        ' The dialog is disposed whether or not the user confirmed.
        fd.Dispose()
    End Sub

    ''' <summary>
    ''' Shared by both unit buttons. A download exception is logged and treated like no result, so
    ''' the side keeps whatever IED it had. A successful download takes the first IED in the CID
    ''' (index 0) and shows its name.
    ''' </summary>
    Private Sub uiSelectUnit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles uiLeftSelectUnit.Click, uiRightSelectUnit.Click
        Dim senderButton As System.Windows.Forms.Button = TryCast(sender, System.Windows.Forms.Button)
        Dim scl As SCL
        Try
            ' The download goes through the main form's controller, so this form does no
            ' communication of its own.
            scl = _mainFormController.DownloadCID()
        Catch ex As Exception
            log.Warn(ex)
            scl = Nothing
        End Try

        If scl IsNot Nothing Then
            If senderButton Is Me.uiLeftSelectUnit Then
                _LeftIED = GetIEDFromSCL(scl)
                If _LeftIED IsNot Nothing Then Me.uiLeftSelectedFileTextBox.Text = _LeftIED.Name
            Else
                _RightIED = GetIEDFromSCL(scl)
                If _RightIED IsNot Nothing Then Me.uiRightSelectedFileTextBox.Text = _RightIED.Name
            End If
        End If
    End Sub

    ''' <summary>
    ''' The index maps back into whichever list filled the box. Workspace mode uses _IEDs, and other
    ''' modes use the side's stored SCL through GetIEDFromSCL. A Nothing result flags the side's
    ''' panel with an error.
    ''' </summary>
    Private Sub uiSelectedFileComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles uiLeftSelectedFileComboBox.SelectedIndexChanged, uiRightSelectedFileComboBox.SelectedIndexChanged
        Dim senderComboBox As System.Windows.Forms.ComboBox = TryCast(sender, System.Windows.Forms.ComboBox)
        If senderComboBox Is Me.uiLeftSelectedFileComboBox Then
            If (uiLeftFromWorkspace.Checked) Then
                _LeftIED = Me._IEDs(senderComboBox.SelectedIndex)
            Else
                _LeftIED = GetIEDFromSCL(_LeftSCL, senderComboBox.SelectedIndex)
            End If

            If _LeftIED Is Nothing Then
                leftErrorProvider.SetError(uiLeftFlowLayoutPanel, "Invalid file selected.")
            Else
                Me.leftErrorProvider.SetError(uiLeftFlowLayoutPanel, String.Empty)
            End If
        Else
            If (uiRightFromWorkspace.Checked) Then
                _RightIED = Me._IEDs(senderComboBox.SelectedIndex)
            Else
                _RightIED = GetIEDFromSCL(_RightSCL, senderComboBox.SelectedIndex)
            End If

            If _RightIED Is Nothing Then
                Me.rightErrorProvider.SetError(Me.uiRightFlowLayoutPanel, "Invalid file selected.")
            Else
                Me.rightErrorProvider.SetError(Me.uiRightFlowLayoutPanel, String.Empty)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Blank names and parse exceptions both return Nothing, which the open-file handler reports as
    ''' an invalid file.
    ''' </summary>
    Private Function GetSCLFromFile(ByVal filename As String) As SCL
        If Not String.IsNullOrWhiteSpace(filename) Then
            Try
                Return _mainFormController.SCLManager.GetSCL(filename)
            Catch ex As Exception
                log.Warn(ex)
                Return Nothing
            End Try
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The index picks the IED within the SCL, in the same order PopulateComboBoxItems lists them.
    ''' A null scl or an exception gives Nothing.
    ''' </summary>
    Private Function GetIEDFromSCL(ByVal scl As SCL, Optional ByVal index As Integer = 0) As EasyIED
        If scl IsNot Nothing Then
            Try
                Return _mainFormController.SCLManager.GetEasyIEDFromSCL(scl, index)
            Catch ex As Exception
                log.Warn(ex)
                Return Nothing
            End Try
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Without an scl the box lists workspace IED names, and with one it lists the names of the
    ''' file's IED entries. Null entries are skipped.
    ''' </summary>
    Private Sub PopulateComboBoxItems(ByVal cb As System.Windows.Forms.ComboBox, Optional ByVal scl As SCL = Nothing)

        cb.Items.Clear()
        If scl Is Nothing Then
            For Each iedObj In _IEDs
                If iedObj IsNot Nothing Then cb.Items.Add(iedObj.Name)
            Next
        ElseIf scl.IED IsNot Nothing Then
            For i As Integer = 0 To scl.IED.Count - 1
                If scl.IED(i) IsNot Nothing Then cb.Items.Add(scl.IED(i).name)
            Next
        End If
        ' Selecting the first item raises SelectedIndexChanged, so filling a box also sets that
        ' side's IED.
        If cb.Items.Count > 0 Then cb.SelectedIndex = 0
    End Sub

    Private Sub uiCloseBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles uiCloseBtn.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Header format: a workspace side reads "Workspace: name". A disk or unit side shows the text
    ''' box contents, then the IED name on a new line. For example, file relay.cid with IED P1 gives
    ''' "relay.cid", CRLF, "P1", since {2} is vbCrLf.
    ''' </summary>
    Private Sub uiCompareBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles uiCompareBtn.Click
        If _LeftIED IsNot Nothing AndAlso _RightIED IsNot Nothing Then
            Dim LeftHeader As String = ""
            Dim RightHeader As String = ""
            Dim FileCompareControl As New FileCompare
            If Me.uiLeftFromWorkspace.Checked Then
                LeftHeader = String.Format("Workspace: {0}", _LeftIED.Name)
            Else
                LeftHeader = String.Format("{0}{2}{1}", Me.uiLeftSelectedFileTextBox.Text, _LeftIED.Name, vbCrLf)
            End If

            If Me.uiRightFromWorkspace.Checked Then
                RightHeader = String.Format("Workspace: {0}", _RightIED.Name)
            Else
                RightHeader = String.Format("{0}{2}{1}", Me.uiRightSelectedFileTextBox.Text, _RightIED.Name, vbCrLf)
            End If

            FileCompareControl.Init(LeftHeader, _LeftIED, RightHeader, _RightIED)
            ' Shown modally, so the dialog is disposed only after the user closes it.
            FileCompareControl.ShowDialog()
            FileCompareControl.Dispose()
        Else
            ' Reached when either side has no IED yet.
            MessageBox.Show("Please select sources for both sides.", "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
    End Sub
End Class
