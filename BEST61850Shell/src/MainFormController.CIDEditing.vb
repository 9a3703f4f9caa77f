' Controller methods that load SCL files into the workspace tree and add, check or validate GOOSE
' publish, report control, dataset and GOOSE subscribe entries on the CID currently shown. Files
' enter through OpenSCL, which hands each chosen path to AddCID; AddCID and the variant taking an
' in-memory SCL object both register CIDs through _sclManager.SetWorkspaceCID and append one tree
' node per returned IED. The OpenFormFor methods resolve the CID and SCD names from
' CurrentlyDisplayedTreeNode, check count limits before adds, and show a modal editor that
' receives this controller through Initialize. After a successful add, the IED info is
' repopulated, the node icon set to yellow and WorkspaceChanged raised. ValidateCID checks report
' IDs, then repeats RefreshPrivateSectionForCID and _sclManager.Validate while the refresh asks
' for a retry, with error dialogs held back until it ends.
Option Strict On
Option Explicit On

Imports System.Text
Imports Basler.BEST61850.Logic
Imports DevExpress.XtraTreeList.Nodes

Partial Public Class MainFormController

    ''' <summary>
    ''' Lets the user pick one or more .cid, .icd or .scd files and adds each one in the order the
    ''' dialog returns them. Cancelling, or any exception (reported through HandleError), gives
    ''' Nothing.
    ''' </summary>
    Public Function OpenSCL() As TreeListNode
        Try
            Dim lastAdded As TreeListNode = Nothing

            ' The Using block disposes the dialog even when AddCID throws before the loop
            ' finishes.
            Using dlg As New OpenFileDialog
                dlg.Filter = "SCL Files (*.cid, *.icd, *.scd)|*.cid;*.icd;*.scd"
                dlg.Multiselect = True

                If dlg.ShowDialog = DialogResult.OK AndAlso dlg.FileNames.Length > 0 Then
                    For Each fileName As String In dlg.FileNames
                        ' Each call overwrites lastAdded, so the result comes from the final file
                        ' only; if that file adds nothing, Nothing is returned even when earlier
                        ' files added nodes. AddCID catches its own errors, so one bad file does
                        ' not stop the rest.
                        lastAdded = AddCID(fileName)
                    Next
                End If
            End Using

            Return lastAdded

        Catch ex As Exception
            HandleError("Error Opening SCL.", ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Adds the CIDs found in fileName to the workspace and returns the tree node of the last IED
    ''' appended. scdName and isValidated pass straight through to SetWorkspaceCID and
    ''' AppendIEDToWorkspace. A missing file or a Nothing name list yields Nothing with no message.
    ''' </summary>
    Private Function AddCID(ByVal fileName As String, Optional ByVal scdName As String = Nothing, Optional ByVal isValidated As Boolean = False) As TreeListNode

        Try
            Dim lastAdded As TreeListNode = Nothing

            If System.IO.File.Exists(fileName) Then
                Dim cidNames As List(Of String) = _sclManager.GetCIDNamesFromFile(fileName)
                ' Exactly one name takes the single-CID path; any other non-null list, including
                ' an empty one, falls to the multi-CID branch below.
                If cidNames IsNot Nothing AndAlso cidNames.Count = 1 Then
                    ' On the single-CID path PrepCIDForAddToWorkspace decides whether the add goes
                    ' ahead; False leaves the workspace untouched and returns Nothing.
                    If PrepCIDForAddToWorkspace(cidNames(0), Nothing) Then
                        Dim cids As List(Of EasyIED) = _sclManager.SetWorkspaceCID(fileName, scdName, Nothing)
                        If cids IsNot Nothing Then
                            For Each cid As EasyIED In cids

                                ' Both name arguments receive cid.Name, and the 0 is passed as
                                ' given. Only the node from the last IED in the list is kept.
                                lastAdded = AppendIEDToWorkspace(cid.Name, cid.Name, cid.IsBasler, 0, isValidated)

                            Next
                        End If
                    End If
                ElseIf cidNames IsNot Nothing Then                                      'File contained multiple CIDs
                    ' Names already in the workspace are gathered first so the user can confirm
                    ' replacing all of them in one prompt; Nothing here means no clashes, and the
                    ' file is loaded without asking.
                    Dim existingCIDs As List(Of String) = CheckForExistingCIDs(cidNames)
                    Dim addCIDs As Boolean = True
                    If existingCIDs IsNot Nothing Then
                        Dim sb As New StringBuilder
                        ' The prompt lists each clashing name on its own line; for example,
                        ' clashes A and B give the header, a blank line, A, B, a blank line and
                        ' the closing question.
                        sb.Append(String.Format("The SCL File '{0}' contains multiple CIDs and the following IED Names already exist in your workspace.{1}{1}", fileName, vbCrLf))
                        For Each cid As String In existingCIDs
                            sb.Append(String.Format("{0}{1}", cid, vbCrLf))
                        Next
                        sb.Append(vbCrLf)
                        sb.Append("Do you want to continue opening the file and overwrite the existing CID files in your workspace with these new CID files?")

                        ' Yes removes every clashing CID before the new ones load; No sets addCIDs
                        ' to False, so nothing from the file is added and Nothing is returned.
                        If MessageBox.Show(sb.ToString, "Some CIDs Already Exist", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then

                            'delete the existing CIDs from the workspace

                            For Each cid As String In existingCIDs
                                ' The tree node is deleted only when RemoveCID reports success; a
                                ' name whose removal returns False keeps its node in the tree.
                                If _sclManager.RemoveCID(cid, Nothing, SCLManager.IEDType.Workspace) Then
                                    'Remove the CID from the Workspace TreeList
                                    Dim treeNodeFinder As New TreeListOperationFindNodeByText(_mainForm.FileName, cid)
                                    ' The finder is run over the workspace tree's nodes and its
                                    ' Node property is read afterwards; when no node matches, Node
                                    ' stays Nothing and the delete is skipped.
                                    _mainForm.uiWorkSpaceTreeList.NodesIterator.DoOperation(treeNodeFinder)

                                    If treeNodeFinder.Node IsNot Nothing Then
                                        _mainForm.uiWorkSpaceTreeList.DeleteNode(treeNodeFinder.Node)
                                    End If
                                End If
                            Next
                        Else
                            addCIDs = False
                        End If
                    End If

                    If addCIDs Then
                        ' Same load-and-append as the single-CID path, but without the
                        ' PrepCIDForAddToWorkspace step.
                        Dim cids As List(Of EasyIED) = _sclManager.SetWorkspaceCID(fileName, scdName, Nothing)
                        If cids IsNot Nothing Then
                            For Each cid As EasyIED In cids
                                lastAdded = AppendIEDToWorkspace(cid.Name, cid.Name, cid.IsBasler, 0, isValidated)
                            Next
                        End If
                    End If
                End If
            End If
            ' Nothing comes back when the file is missing, the user declines, or SetWorkspaceCID
            ' returns Nothing or an empty list.
            Return lastAdded

        Catch ex As Exception
            ' Any exception in the steps above is reported and turned into a Nothing result, which
            ' lets OpenSCL carry on with its next file.
            HandleError("Error Adding CID.", ex)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the names from cidNames that CheckWorkspaceForCID reports as present, in input
    ''' order. When none match, or the input is empty, it returns Nothing rather than an empty list,
    ''' which is what AddCID tests for.
    ''' </summary>
    Private Function CheckForExistingCIDs(ByVal cidNames As List(Of String)) As List(Of String)

        Dim existingCIDs As List(Of String) = Nothing

        For Each cidName As String In cidNames
            ' The list is created lazily on the first match, which is why a run with no matches
            ' leaves it Nothing.
            If _sclManager.CheckWorkspaceForCID(cidName) Then
                If existingCIDs Is Nothing Then
                    existingCIDs = New List(Of String)
                End If
                existingCIDs.Add(cidName)
            End If
        Next

        Return existingCIDs

    End Function

    ''' <summary>
    ''' Adds from an SCL object already in memory instead of a file path. Only the name of its first
    ''' IED goes to PrepCIDForAddToWorkspace, although SetWorkspaceCID may return several IEDs to
    ''' append. An SCL with no IED entries throws at IED(0), and the Catch turns that into Nothing.
    ''' </summary>
    Friend Function AddBaslerCID(ByVal cidSCL As SCL, Optional ByVal scdName As String = Nothing, Optional ByVal isValidated As Boolean = False) As TreeListNode
        Try
            Dim lastAdded As TreeListNode = Nothing


            If PrepCIDForAddToWorkspace(cidSCL.IED(0).name, Nothing) Then

                Dim cids As List(Of EasyIED) = _sclManager.SetWorkspaceCID(cidSCL, scdName, Nothing)
                If cids IsNot Nothing Then
                    For Each cid As EasyIED In cids
                        lastAdded = AppendIEDToWorkspace(cid.Name, cid.Name, cid.IsBasler, 0, isValidated)
                    Next
                End If
            End If

            Return lastAdded

        Catch ex As Exception
            HandleError("Error Adding CID.", ex)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Checks and rebuilds the private section of cidName. Returns NA when the user cancels the
    ''' repair form or an exception occurs, Retry after the form is confirmed so the caller can run
    ''' the check again, No when ReplacePrivateSectionForCID fails, and Yes otherwise.
    ''' </summary>
    Public Function RefreshPrivateSectionForCID(ByVal cidName As String, ByVal scdName As String) As Validated
        Try
            Dim result As Validated = Validated.Yes
            Dim cidNameList As New CIDNames(scdName)

            ' cidNameList starts from scdName only; these two manager calls are what it goes
            ' through before being checked entry by entry below.
            _sclManager.ValidateBEST61850PrivateSection(cidName, cidNameList, scdName, False)
            _sclManager.PopulateCIDDisplayNames(cidNameList, scdName)

            For Each item As CIDName In cidNameList.Items
                ' An entry whose display name has no workspace CID under this SCD opens
                ' PrivateNotValidForm. The method returns on the first such entry, so at most one
                ' form is shown per call.
                If _sclManager.WorkspaceCID(item.DisplayName, scdName, False) Is Nothing Then
                    Using frm As New PrivateNotValidForm
                        frm.Initialize(cidName, scdName, Me, cidNameList)
                        ' Cancel aborts with NA; otherwise the file viewer is refreshed and Retry
                        ' tells a caller such as ValidateCID to repeat the whole check with
                        ' whatever the form changed.
                        If frm.ShowDialog = DialogResult.Cancel Then
                            Return Validated.NA
                        End If
                        PopulateFileViewerTab(cidName, scdName, SCLManager.IEDType.Workspace, SCLManager.TemplateType.None)
                        Return Validated.Retry
                    End Using
                End If
            Next

            ' Once every reference resolves, the private section is regenerated from the CIDs that
            ' GetCIDList returns, each added under its CID name with its IED name.
            If result = Validated.Yes Then
                Dim cidsInProject As New CIDNames(scdName)
                For Each cid As EasyIED In _sclManager.GetCIDList(cidName, scdName, True)
                    cidsInProject.Add(cid.Name, cid.IEDProperties.IEDName)
                Next

                ' With no CIDs listed nothing is replaced and Yes is returned unchanged. Passing
                ' Nothing as the file list means ReplacePrivateSectionForCID loads no extra files.
                If cidsInProject.Items.Count > 0 Then
                    If ReplacePrivateSectionForCID(cidName, Nothing, cidsInProject, scdName) Then
                        PopulateFileViewerTab(cidName, scdName, SCLManager.IEDType.Workspace, SCLManager.TemplateType.None)
                    Else
                        result = Validated.No
                    End If
                End If
            End If

            Return result

        Catch ex As Exception
            HandleError("Error Refreshing External References.", ex)
            Return Validated.NA
        End Try
    End Function

    ''' <summary>
    ''' Delegates the replacement to _sclManager and, only when that succeeds, loads each file in
    ''' cidFileNames into the workspace under scdName as not validated. AddCID handles its own
    ''' errors, so a file that fails to load does not change the True result.
    ''' </summary>
    Public Function ReplacePrivateSectionForCID(ByVal cidName As String, ByVal cidFileNames As List(Of String), ByVal cidNamesInProject As CIDNames, Optional ByVal scdName As String = Nothing) As Boolean
        Try
            If _sclManager.ReplacePrivateSectionForCID(cidName, cidFileNames, cidNamesInProject, scdName) Then
                If cidFileNames IsNot Nothing Then
                    For Each fileName As String In cidFileNames
                        AddCID(fileName, scdName, False)
                    Next
                End If
                Return True
            End If
            Return False

        Catch ex As Exception
            HandleError("Error Replacing External References.", ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Opens the PublishedGoose editor for the current tree node; with no node, nothing happens.
    ''' </summary>
    Public Sub OpenFormForGoosePublish(ByVal mode As AddEditMode)
        If CurrentlyDisplayedTreeNode.Node IsNot Nothing Then
            Dim cidName As String = Nothing
            Dim scdName As String = Nothing
            PopulateCIDAndSCDVariables(cidName, scdName, CurrentlyDisplayedTreeNode.IEDType, Nothing)

            ' Adding is blocked while GoosePublishCountAtMax is True, and it also needs canEdit;
            ' editing opens regardless, with canEdit passed along to the form.
            If mode = AddEditMode.Edit OrElse Not _sclManager.GoosePublishCountAtMax(cidName, scdName, CurrentlyDisplayedTreeNode.IEDType) Then
                ' canEdit needs both ValidAddEditNode and a True value in column 2 of the node.
                ' And does not short-circuit, so GetValue(2) is always read and converted.
                Dim canEdit As Boolean = CurrentlyDisplayedTreeNode.ValidAddEditNode And CBool(CurrentlyDisplayedTreeNode.Node.GetValue(2))

                Using frm As New PublishedGoose(cidName, scdName, _sclManager)
                    Dim rowIndex As Integer
                    ' The first selected grid row, or -1 with no selection, goes to the form for
                    ' edits; adds always pass -1. AddGoosePublish later uses this index to restore
                    ' the focused row.
                    If _mainForm.gvPublishedGoose.GetSelectedRows().Length > 0 Then
                        rowIndex = _mainForm.gvPublishedGoose.GetSelectedRows()(0)
                    Else
                        rowIndex = -1
                    End If

                    If mode = AddEditMode.Add AndAlso canEdit Then
                        frm.Initialize(Me, Nothing, canEdit, -1)
                        frm.ShowDialog()
                    ElseIf mode = AddEditMode.Edit Then
                        frm.Initialize(Me, GetGoosePublishDataFromSelected(), canEdit, rowIndex)
                        frm.ShowDialog()
                    End If
                End Using
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same pattern for datasets, but adds are limited by DatasetCountAtMax, and the Dataset form
    ''' gets isValidNode on its own and no row index.
    ''' </summary>
    Public Sub OpenFormForDataset(ByVal mode As AddEditMode)
        If CurrentlyDisplayedTreeNode.Node IsNot Nothing Then
            Dim cidName As String = Nothing
            Dim scdName As String = Nothing
            PopulateCIDAndSCDVariables(cidName, scdName, CurrentlyDisplayedTreeNode.IEDType, Nothing)

            If mode = AddEditMode.Edit OrElse Not _sclManager.DatasetCountAtMax(cidName, scdName, CurrentlyDisplayedTreeNode.IEDType) Then
                Dim isValidNode As Boolean = CBool(CurrentlyDisplayedTreeNode.Node.GetValue(2))
                Dim canEdit As Boolean = CurrentlyDisplayedTreeNode.ValidAddEditNode And isValidNode

                Using frm As New Dataset
                    If mode = AddEditMode.Add AndAlso canEdit Then
                        frm.Initialize(Me, Nothing, canEdit, isValidNode)
                        frm.ShowDialog()
                    ElseIf mode = AddEditMode.Edit Then
                        frm.Initialize(Me, GetDatasetDataFromSelected(), canEdit, isValidNode)
                        frm.ShowDialog()
                    End If
                End Using
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors OpenFormForGoosePublish for report controls, using the ReportControlCountAtMax limit
    ''' and the gvReportControls selection as the edit row.
    ''' </summary>
    Public Sub OpenFormForReportControl(ByVal mode As AddEditMode)
        If CurrentlyDisplayedTreeNode.Node IsNot Nothing Then
            Dim cidName As String = Nothing
            Dim scdName As String = Nothing
            PopulateCIDAndSCDVariables(cidName, scdName, CurrentlyDisplayedTreeNode.IEDType, Nothing)

            If mode = AddEditMode.Edit OrElse Not _sclManager.ReportControlCountAtMax(cidName, scdName, CurrentlyDisplayedTreeNode.IEDType) Then
                Dim canEdit As Boolean = CurrentlyDisplayedTreeNode.ValidAddEditNode And CBool(CurrentlyDisplayedTreeNode.Node.GetValue(2))

                Using frm As New ReportControl(cidName, scdName, _sclManager)
                    Dim rowIndex As Integer
                    If _mainForm.gvReportControls.GetSelectedRows().Length > 0 Then
                        rowIndex = _mainForm.gvReportControls.GetSelectedRows()(0)
                    Else
                        rowIndex = -1
                    End If

                    If mode = AddEditMode.Add AndAlso canEdit Then
                        frm.Initialize(Me, Nothing, canEdit, -1)
                        frm.ShowDialog()
                    ElseIf mode = AddEditMode.Edit Then
                        frm.Initialize(Me, GetReportControlDataFromSelected(), canEdit, rowIndex)
                        frm.ShowDialog()
                    End If
                End Using
            End If
        End If
    End Sub

    ''' <summary>
    ''' The subscription limit comes from the rows currently shown in gvSubscribedGooseSourceView,
    ''' not from a manager count. At 20 or more rows it shows an error naming cidName and returns
    ''' True; with 19 rows it returns False and the add may proceed.
    ''' </summary>
    Private Function CheckAtMaxGooseSubscribe(ByVal cidName As String) As Boolean
        If _mainForm.gvSubscribedGooseSourceView.RowCount >= 20 Then
            MessageBox.Show(String.Format("{0} count for IED {1} is already at the maximum allowed ({2}).", "Goose Subscribe", cidName, "20"), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Only workspace nodes can open the SubscribedGoose editor.
    ''' </summary>
    Public Sub OpenFormForGooseSubscribe(ByVal mode As AddEditMode)
        If CurrentlyDisplayedTreeNode.Node IsNot Nothing AndAlso CurrentlyDisplayedTreeNode.IEDType = SCLManager.IEDType.Workspace Then
            Dim cidName As String = Nothing
            Dim scdName As String = Nothing
            PopulateCIDAndSCDVariables(cidName, scdName, CurrentlyDisplayedTreeNode.IEDType, Nothing)

            If mode = AddEditMode.Edit OrElse Not CheckAtMaxGooseSubscribe(cidName) Then
                Dim canEdit As Boolean = CurrentlyDisplayedTreeNode.ValidAddEditNode And CBool(CurrentlyDisplayedTreeNode.Node.GetValue(2))

                Using frm As New SubscribedGoose
                    ' The form needs the names from GetIEDNamesForAllNonCurrentCIDs; when that
                    ' returns Nothing, no form opens in either mode.
                    Dim iedNames As List(Of String) = GetIEDNamesForAllNonCurrentCIDs(CurrentlyDisplayedTreeNode.IEDType, False)
                    If iedNames IsNot Nothing Then
                        If mode = AddEditMode.Add AndAlso canEdit Then
                            frm.Initialize(Me, iedNames, Nothing, canEdit)
                            frm.ShowDialog()
                        ElseIf mode = AddEditMode.Edit Then
                            frm.Initialize(Me, iedNames, GetGooseSubscribedDataFromSelected(), canEdit)
                            frm.ShowDialog()
                        End If
                    End If
                End Using
            End If
        End If
    End Sub

    ''' <summary>
    ''' Always resolves names as a workspace CID, unlike the report-control and dataset lookups
    ''' below, which follow the current node's IED type.
    ''' </summary>
    Public Function GetGSEControlNamesForCurrentCID() As List(Of String)
        Try
            Dim cidName As String = Nothing
            Dim scdName As String = Nothing
            PopulateCIDAndSCDVariables(cidName, scdName, SCLManager.IEDType.Workspace, Nothing)
            Return _sclManager.GetGSEControlNames(cidName, scdName)

        Catch ex As Exception
            HandleError("Error Getting GSE Control Names.", ex)
            Return Nothing
        End Try
    End Function

    Public Function GetReportControlNamesForCurrentCID() As List(Of String)
        Try
            Dim cidName As String = Nothing
            Dim scdName As String = Nothing
            PopulateCIDAndSCDVariables(cidName, scdName, CurrentlyDisplayedTreeNode.IEDType, Nothing)
            Return _sclManager.GetReportControlNames(cidName, scdName, CurrentlyDisplayedTreeNode.IEDType, CurrentlyDisplayedTreeNode.TemplateType)

        Catch ex As Exception
            HandleError("Error Getting Report Control Names.", ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Template nodes look up the CID through TemplateCID with the node's template type, and all
    ''' others through WorkspaceCID. A CID that is not found makes cid.IEDProperties throw, and the
    ''' Catch turns that into Nothing.
    ''' </summary>
    Public Function GetReportControlPathForCurrentNode(ByVal reportControlName As String) As String
        Try
            Dim cidName As String = Nothing
            Dim scdName As String = Nothing
            PopulateCIDAndSCDVariables(cidName, scdName, CurrentlyDisplayedTreeNode.IEDType, Nothing)

            Dim cid As EasyIED
            If CurrentlyDisplayedTreeNode.IEDType = SCLManager.IEDType.Template Then
                cid = _sclManager.TemplateCID(CurrentlyDisplayedTreeNode.TemplateType, cidName)
            Else
                cid = _sclManager.WorkspaceCID(cidName, scdName, True)
            End If

            ' The path joins the IED name, "PRO", "/LLN0$" and the control name; for example, IED
            ' name X and control RC1 give "XPRO/LLN0$RC1".
            Return String.Format("{0}{1}/LLN0${2}", cid.IEDProperties.IEDName, "PRO", reportControlName)

        Catch ex As Exception
            HandleError("Error Getting Report Control Paths.", ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same path format as above, but for a named workspace CID rather than the node on display.
    ''' </summary>
    Public Function GetReportControlPathForCID(ByVal cidName As String, ByVal scdName As String, ByVal reportControlName As String) As String
        Try
            Dim cid As EasyIED = _sclManager.WorkspaceCID(cidName, scdName, True)
            Return String.Format("{0}{1}/LLN0${2}", cid.IEDProperties.IEDName, "PRO", reportControlName)

        Catch ex As Exception
            HandleError("Error Getting Report Control Paths.", ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Follows the current node's IED and template type, so template nodes are queried as
    ''' templates.
    ''' </summary>
    Public Function GetAvailableDatasetsForCurrentCID() As List(Of String)
        Try
            Dim cidName As String = Nothing
            Dim scdName As String = Nothing
            PopulateCIDAndSCDVariables(cidName, scdName, CurrentlyDisplayedTreeNode.IEDType, Nothing)
            Return _sclManager.GetAvailableDataSetsForCID(cidName, scdName, CurrentlyDisplayedTreeNode.IEDType, CurrentlyDisplayedTreeNode.TemplateType)

        Catch ex As Exception
            HandleError("Error Getting Available Datasets.", ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The CID name here is the text in the node's column 0, and the SCD comes from GetNodeSCD,
    ''' instead of PopulateCIDAndSCDVariables.
    ''' </summary>
    Public Sub AddGoosePublish(ByVal goosePublishData As GoosePublishData, ByVal rowIndex As Integer)
        Try
            Dim cidName As String = CurrentlyDisplayedTreeNode.Node(0).ToString()
            Dim scdName As String = GetNodeSCD(CurrentlyDisplayedTreeNode.Node)

            ' On success the IED info is repopulated, the node icon turns yellow and
            ' WorkspaceChanged is set. A False result changes nothing.
            If _sclManager.AddGoosePublish(cidName, scdName, goosePublishData) Then
                PopulateIEDInfo(cidName, SCLManager.IEDType.Workspace, SCLManager.TemplateType.None, True, scdName)
                UpdateCIDIcon(CurrentlyDisplayedTreeNode.Node, LEDIcons.Yellow)
                WorkspaceChanged = True
                ' Restores grid focus to the edited row after the info is repopulated; -1 marks an
                ' add, where there is no row to restore.
                If rowIndex <> -1 Then
                    _mainForm.gvPublishedGoose.FocusedRowHandle = rowIndex
                End If
            End If

        Catch ex As Exception
            HandleError("Error Adding GOOSE Publish.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Report-control counterpart of AddGoosePublish, restoring focus in gvReportControls instead.
    ''' </summary>
    Public Sub AddReportControl(ByVal reportControlData As ReportControlData, ByVal rowIndex As Integer)
        Try
            Dim cidName As String = CurrentlyDisplayedTreeNode.Node(0).ToString()
            Dim scdName As String = GetNodeSCD(CurrentlyDisplayedTreeNode.Node)

            If _sclManager.AddReportControl(cidName, scdName, reportControlData) Then
                PopulateIEDInfo(cidName, SCLManager.IEDType.Workspace, SCLManager.TemplateType.None, True, scdName)
                UpdateCIDIcon(CurrentlyDisplayedTreeNode.Node, LEDIcons.Yellow)
                WorkspaceChanged = True
                If rowIndex <> -1 Then
                    _mainForm.gvReportControls.FocusedRowHandle = rowIndex
                End If
            End If

        Catch ex As Exception
            HandleError("Error Adding Report Control.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the name is already used in the current CID. An exception also gives True,
    ''' so a caller that treats True as taken turns the name down when the check cannot run.
    ''' </summary>
    Public Function CheckIfReportControlNameExists(ByVal reportControlName As String) As Boolean
        Dim exists As Boolean = False
        Try
            Dim cidName As String = CurrentlyDisplayedTreeNode.Node(0).ToString()
            Dim scdName As String = GetNodeSCD(CurrentlyDisplayedTreeNode.Node)

            If _sclManager.CheckIfReportControlNameExists(cidName, scdName, reportControlName) Then
                exists = True
            End If

        Catch ex As Exception
            HandleError("Error checking if Report Control name exists.", ex)
            exists = True
        End Try
        Return exists
    End Function

    ''' <summary>
    ''' Resolves names as a workspace CID and returns True only when AddDataSetToCID succeeds, after
    ''' the same refresh, yellow icon and WorkspaceChanged steps as the other adds.
    ''' </summary>
    Public Function AddDataset(ByVal datasetData As DatasetData) As Boolean
        Try
            Dim cidName As String = Nothing
            Dim scdName As String = Nothing
            PopulateCIDAndSCDVariables(cidName, scdName, SCLManager.IEDType.Workspace, Nothing)

            If _sclManager.AddDataSetToCID(datasetData, cidName, scdName, SCLManager.IEDType.Workspace) Then
                PopulateIEDInfo(cidName, SCLManager.IEDType.Workspace, SCLManager.TemplateType.None, True, scdName)
                UpdateCIDIcon(CurrentlyDisplayedTreeNode.Node, LEDIcons.Yellow)
                WorkspaceChanged = True
                Return True
            End If
            Return False

        Catch ex As Exception
            HandleError("Error Adding Dataset to CID.", ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' As in CheckIfReportControlNameExists, an error counts as the name existing.
    ''' </summary>
    Public Function CheckIfDatasetNameExists(ByVal datasetName As String) As Boolean
        Dim exists As Boolean = False
        Try
            Dim cidName As String = Nothing
            Dim scdName As String = Nothing
            PopulateCIDAndSCDVariables(cidName, scdName, SCLManager.IEDType.Workspace, Nothing)

            If _sclManager.CheckIfDataSetExistsInCID(cidName, scdName, datasetName) Then
                exists = True
            End If

        Catch ex As Exception
            HandleError("Error Checking if Dataset name exists in CID.", ex)
            exists = True
        End Try
        Return exists
    End Function

    ''' <summary>
    ''' Runs _sclManager.AddGooseSubscribeTest for internalAddress on the current workspace CID and
    ''' passes showErrorMessage through. After an exception, result keeps its default of False.
    ''' </summary>
    Public Function AddGooseSubscribeTest(ByVal internalAddress As String, Optional ByVal showErrorMessage As Boolean = True) As Boolean
        Dim result As Boolean
        Try
            Dim cidName As String = Nothing
            Dim scdName As String = Nothing
            PopulateCIDAndSCDVariables(cidName, scdName, SCLManager.IEDType.Workspace, Nothing)
            result = _sclManager.AddGooseSubscribeTest(cidName, scdName, internalAddress, showErrorMessage)

        Catch ex As Exception
            HandleError("Error Testing Add GOOSE Subscribe.", ex)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Returns True only when AddGooseSubscribe succeeds. Exceptions are reported and fall through
    ''' to the final Return False.
    ''' </summary>
    Public Function AddGooseSubscribe(ByVal gooseSubscribeData As GooseSubscribeData) As Boolean
        Try
            Dim cidName As String = Nothing
            Dim scdName As String = Nothing
            PopulateCIDAndSCDVariables(cidName, scdName, SCLManager.IEDType.Workspace, Nothing)

            If _sclManager.AddGooseSubscribe(cidName, scdName, gooseSubscribeData) Then
                ' The private section is refreshed right after the add and before the IED info is
                ' repopulated; this can open PrivateNotValidForm, and its result does not affect
                ' the return value.
                RefreshPrivateSectionForCID(cidName, scdName)
                PopulateIEDInfo(cidName, SCLManager.IEDType.Workspace, SCLManager.TemplateType.None, True, scdName)
                UpdateCIDIcon(CurrentlyDisplayedTreeNode.Node, LEDIcons.Yellow)
                WorkspaceChanged = True
                Return True
            End If
            Return False

        Catch ex As Exception
            HandleError("Error Adding GOOSE Subscribe.", ex)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' ShowError is switched off and SuppressedErrorCount reset for the run. Finally, which runs on
    ''' every exit including the Returns, restores the previous ShowError, then shows one summary
    ''' message box when the count is above zero or logs completion otherwise.
    ''' </summary>
    Public Function ValidateCID(ByVal node As TreeListNode, ByVal cidName As String, Optional ByVal scdName As String = Nothing) As Validated
        Dim showErrorSetting As Boolean = ShowError
        Try
            ShowError = False
            SuppressedErrorCount = 0
            HandleMessages(String.Format("Validation of {0} started.", cidName))

            ' ValidateReportIDNames gates the rest; any result other than Yes skips the refresh
            ' and _sclManager.Validate and is returned as is.
            Dim result As Validated = ValidateReportIDNames(cidName, scdName)
            If result = Validated.Yes Then
                ' Retry from the refresh (after the user confirms PrivateNotValidForm) runs it
                ' again. Yes goes on to _sclManager.Validate, whose outcome becomes Yes or No and
                ' ends the loop; NA or No from the refresh also ends it unchanged.
                Do
                    result = RefreshPrivateSectionForCID(cidName, scdName)
                    If result = Validated.Yes Then
                        Dim isValid As Boolean = _sclManager.Validate(True, cidName, False, scdName)
                        ' Tabs are refreshed only when the node being validated is the one on
                        ' display, so validating other nodes leaves the current views as they are.
                        If node.Equals(CurrentlyDisplayedTreeNode.Node) Then
                            PopulateFileViewerTab(cidName, scdName, SCLManager.IEDType.Workspace, SCLManager.TemplateType.None)
                        End If
                        If isValid Then
                            If node.Equals(CurrentlyDisplayedTreeNode.Node) Then
                                PopulateSubscribedGooseTab(cidName, scdName, SCLManager.IEDType.Workspace, SCLManager.TemplateType.None, CurrentlyDisplayedTreeNode.ValidAddEditNode)
                            End If
                            result = Validated.Yes
                        Else
                            result = Validated.No
                        End If
                    End If
                Loop While result = Validated.Retry
            End If

            ' Runs whatever the outcome, so the displayed IED info reflects any changes the
            ' validation made.
            If node.Equals(CurrentlyDisplayedTreeNode.Node) Then
                PopulateIEDInfoForCurrentCID(CurrentlyDisplayedTreeNode.IEDType, CurrentlyDisplayedTreeNode.TemplateType)
            End If

            Return result

        Catch ex As Exception
            ' ShowError is restored before HandleError, so this exception is shown instead of
            ' being counted; NA is then returned and Finally still runs its summary.
            ShowError = showErrorSetting
            HandleError("Error Validating CID.", ex)
            Return Validated.NA
        Finally
            ShowError = showErrorSetting
            If SuppressedErrorCount > 0 Then
                ShowMessageBox("Error Validating CID.  See Log for details.")
            Else
                HandleMessages(String.Format("Validation of {0} complete.", cidName))
            End If
        End Try
    End Function

End Class
