Option Strict On
Option Explicit On
Option Infer On

Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Windows.Forms
Imports System.Xml
Imports Basler
Imports Basler.BEST61850
Imports Basler.BEST61850.Logic
Imports Basler.BEST61850.Logic.SCLManager
Imports Basler.BESTCOMS.Communications
Imports Basler.BESTCOMS.Communications.Protocol.Iec61850
Imports Basler.BESTCOMS.CustomControls
Imports Basler.Utilities
Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes

Partial Public Class MainFormController
#Region "Fields"

#End Region

#Region "Methods"

#Region "Public - Method"
  ''' <summary>
  '''   Updates the deadband for the IED
  ''' </summary>
  Public Sub UpdateDeadbands(ByVal DeadbandInfo As DeadbandData)
    Dim iedName As String = ""
    Dim scdName As String = ""
    ' Get the IED name and the SCD name
    Me.PopulateCIDAndSCDVariables(iedName, scdName, Nothing, Nothing)

    ' Update the deadband for every deadband setting we got from the screen
    For Each Item As DeadbandDetails In DeadbandInfo.Items
      ' A Nothing or whitespace SDName is passed as an empty string, so the SCL manager never
      ' receives Nothing or blanks for it.
      If String.IsNullOrWhiteSpace(Item.SDName) Then
        _sclManager.UpdateDeadband(iedName, scdName, Nothing, DeadbandInfo.LDeviceInst, _
                                   Item.Val.ToString(), DeadbandInfo.LNType, Item.DOName, Item.Inst, "")
      Else
        _sclManager.UpdateDeadband(iedName, scdName, Nothing, DeadbandInfo.LDeviceInst, _
                                   Item.Val.ToString(), DeadbandInfo.LNType, Item.DOName, Item.Inst, Item.SDName)
      End If
    Next ' End For

    ' Display the settings back on the screen
    Me.PopulateIEDInfo(iedName, Nothing, TemplateType.NoTemplate, True, scdName)
    ' This runs after PopulateIEDInfo so the currently displayed node is marked modified.
    UpdateCIDIcon(CurrentlyDisplayedTreeNode.Node, LEDIcons.Modified)
    WorkspaceChanged = True
  End Sub

#End Region

#Region "Private - Method"

#Region "Error Handling"

  ''' <summary>
  '''   Adds an exception to the log as a debug message and to the in-form DEV log
  ''' </summary>
  ''' <param name="ex"> Exception to log. </param>
  ''' <remarks>
  '''   This used to be the main error handler but has been replaced with <see
  '''    cref="MainFormController.HandleError(String, Exception)" />
  ''' </remarks>
  Private Sub AddExceptionToDEVLog(ByVal ex As Exception, ByVal addStackTrace As Boolean)
    ' invoke onto the main form's thread
    If _mainForm.InvokeRequired Then
      ' BeginInvoke returns at once, so the text is appended later on the UI thread. Exit here so
      ' the control is never touched from the calling thread.
      _mainForm.txtDev.BeginInvoke(New AddExceptionToDEVLogDelegate(AddressOf AddExceptionToDEVLog), ex, addStackTrace)
      Exit Sub
    End If

    ' Without the stack trace only the message is written. With it, a Nothing InnerException
    ' formats as empty text.
    If Not addStackTrace Then
      _mainForm.txtDev.AppendText(String.Format("{0}Error Message: {1}{0}{0}", vbNewLine, ex.Message))
    Else
      _mainForm.txtDev.AppendText(String.Format("{0}Error Message: {1}{0}Inner Exception: {2}{0}Stack Trace: {3}{0}{0}", vbNewLine, ex.Message, ex.InnerException, ex.StackTrace))
    End If

    ' scroll to the caret
    _mainForm.txtDev.ScrollToCaret()

    ' add to the log
    log.Error(ex)
  End Sub


  ''' <summary>
  '''   Add to the log
  ''' </summary>
  ''' <param name="message"></param>
  ''' <remarks></remarks>
  Friend Sub HandleMessages(message As String) Handles _sclManager.AddMessageToLog
    AddToLog(message, Color.Green)
  End Sub


  ''' <summary>
  '''   For Every error we get write to the log, but don't popup a dialog. Since popping up a dialog can block other trhreads
  '''   that might be running.
  ''' </summary>
  ''' <param name="message">The message to write to the log</param>
  ''' <remarks>Every error we get need to log, but since widget that produce errors can run asyncronously causeing 5 error
  ''' dialogs we end up hangining. This will handle making sure we log them, but don't have 5 popup hang the MIO.</remarks>
  Private Sub HandleErrorNoMsgBox(message As String) Handles _sclManager.AddErrorMessageToLog
    AddToLog(message, Color.Red)
  End Sub

  ''' <summary>
  '''   Adds a colored line to the Log
  ''' </summary>
  ''' <param name="message">
  '''   Message to write to the log
  ''' </param>
  ''' <param name="textColor">
  '''   Color to set the text to
  ''' </param>
  ''' <remarks>
  '''   Use this to print messages on the log tab and to the TracerX log. This method
  '''   does not display a message box.
  ''' </remarks>
  Private Sub AddToLog(ByVal message As String, ByVal textColor As Color)

    ' invoke in case this was called from a different thread
    If _mainForm.InvokeRequired Then
      ' Re-enter on the UI thread with the same arguments; the caller does not wait for the text
      ' to be written.
      _mainForm.txtLog.BeginInvoke(New AddToLogDelegate(AddressOf AddToLog), message, textColor)
      Return
    End If

    ' Save the current color, then move the caret to the end so the appended line takes the new
    ' color. The old color is put back afterwards so later appends without a color are not tinted.
    Dim currentColor As Color = _mainForm.txtLog.SelectionColor
    _mainForm.txtLog.SelectionStart = _mainForm.txtLog.Text.Length
    _mainForm.txtLog.SelectionColor = textColor

    ' append to the textbox
    _mainForm.txtLog.AppendText(String.Format("{0}{1}: {2}", vbNewLine, Now, message))

    ' scroll to the caret
    _mainForm.txtLog.SelectionStart = _mainForm.txtLog.Text.Length
    ' This must come after the caret is moved back to the end, or the restored color would apply
    ' to the line just written instead of to what follows.
    _mainForm.txtLog.SelectionColor = currentColor
    _mainForm.txtLog.ScrollToCaret()

    ' log to file
    log.Info(message)
  End Sub

  ''' <summary>
  '''   Handles an error that should be reported to the user and logged.
  ''' </summary>
  ''' <param name="message">
  '''   Error message.
  ''' </param>
  ''' <param name="ex">
  '''   Optional exception object to include in the log. 
  '''   This should also be logged as an exception except in very specific cases
  '''   where it was explicitly caught and we can deduce why it happened and decided 
  '''   not to report it (but log it still).
  ''' </param>
  ''' <remarks>
  '''   <para>
  '''     This will put the message in three places: a popup message (if enabled), a red 
  '''     line in the Log textbox, and a debug logger call.
  '''   </para>
  '''   <para>
  '''     This method can be executed from a thread other than the main UI thread.
  '''   </para>
  ''' </remarks>
  Friend Sub HandleError(ByVal message As String, Optional ByVal ex As Exception = Nothing) Handles _commManager.DeviceError, _commManager.ConnectionError, _sclManager.ValidationError, _sclManager.SCLError, _sclManager.SCLErrorWithException
    ' Error events can be raised on communication or SCL threads. BeginInvoke queues the call on
    ' the UI thread and returns without waiting, so the raising thread is never blocked by the
    ' message box.
    If _mainForm.InvokeRequired Then
      _mainForm.BeginInvoke(New HandleErrorDelegate(AddressOf HandleError), message, ex)
      Return
    End If

    ' show a popup dialog if enabled
    If ShowError Then
      ' This blocks the UI-thread call until the user closes the box.
      Windows.Forms.MessageBox.Show(Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
    Else
      ' This counter only increases when popups are off, and nothing here resets it.
      SuppressedErrorCount += 1
    End If

    ' add the text to the log
    AddToLog(Message, System.Drawing.Color.Red)

    ' if an exception, add it
    If Not ex Is Nothing Then

      _mainForm.txtDev.SelectionStart = _mainForm.txtDev.Text.Length
      ' The header is bold and the font is set back to regular before the exception details are
      ' appended.
      Dim font As New Font(_mainForm.txtDev.Font, FontStyle.Bold)
      _mainForm.txtDev.SelectionFont = font
      ' The leading newline is added only when txtDev already has text, so the first entry does
      ' not start with a blank line.
      _mainForm.txtDev.AppendText(String.Format("{0}More information for {1}: {2}", If(_mainForm.txtDev.Text.Length > 0, vbNewLine, String.Empty), Now, message)) ' to remove empty line
      _mainForm.txtDev.SelectionStart = _mainForm.txtDev.Text.Length
      font = New Font(_mainForm.txtDev.Font, FontStyle.Regular)
      _mainForm.txtDev.SelectionFont = font

      ' This call is already on the UI thread, so the exception text is written at once, right
      ' after the bold header, instead of being queued behind other messages.
      AddExceptionToDEVLog(ex, True)
    End If
  End Sub

  ''' <summary>
  '''   Handles warning.
  ''' </summary>
  ''' <param name="message">
  '''   Message to display.
  ''' </param>
  ''' <remarks>
  '''   <para>
  '''     This will put the message in two places: an orange 
  '''     line in the Log textbox, and a debug logger call.
  '''   </para>
  '''   <para>
  '''     This method can be executed from a thread other than the main UI thread.
  '''   </para>
  ''' </remarks>
  Friend Sub HandleWarning(ByVal message As String) Handles _sclManager.ValidationWarning
    If _mainForm.InvokeRequired Then
      _mainForm.BeginInvoke(New HandleWarningDelegate(AddressOf HandleWarning), message)
      Return
    End If

    AddToLog(message, System.Drawing.Color.Orange)
  End Sub

  ''' <summary>
  '''   Adds a message to the DEV
  ''' </summary>
  ''' <param name="message"></param>
  ''' <remarks></remarks>
  Friend Sub AddDevMessage(message As String) Handles _commManager.AddEventToLog, _sclManager.DevMessage
    ' invoke in case this was called from a different thread
    If _mainForm.InvokeRequired Then
      _mainForm.txtDev.BeginInvoke(New AddDevMessageDelegate(AddressOf AddDevMessage), message)
      Return
    End If

    ' append to the textbox
    _mainForm.txtDev.AppendText(String.Format("{0}{1}: {2}", vbNewLine, Now, message))

    ' log to file
    log.Info(message)
  End Sub

  ''' <summary>
  ''' Displays a error message to the user.
  ''' </summary>
  ''' <param name="message">The error message to be displayed.</param>
  ''' <remarks>
  ''' This method differs to HandleError because it specifically handles BEST61850 errors.  The intent behind it is 
  ''' problems that should be handled alongside the code (ie expected response to user action) and not globally as an
  ''' event handler.
  ''' </remarks>
  Private Sub ShowMessageBox(ByVal message As String) Handles _sclManager.MessageBox
    If (_mainForm.InvokeRequired) Then
      ' If called on a non-UI thread, use BeginInvoke (async) to show the box on the UI thread
      _mainForm.BeginInvoke(New AddDevMessageDelegate(AddressOf ShowMessageBox), message)
    Else
      ' The title reads "BEST61850™ Error".
      Windows.Forms.MessageBox.Show(message, String.Format("{0} Error", "BEST61850™"), MessageBoxButtons.OK, MessageBoxIcon.Error)
    End If
  End Sub

  ''' <summary>
  '''   Connect device notification
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub DeviceConnected() Handles _commManager.DeviceConnected
    ' Connection changes are logged as green lines through the same path as SCL messages.
    HandleMessages("Device Connected")
  End Sub

  Private Sub DeviceDisconnected() Handles _commManager.DeviceDisconnected
    HandleMessages("Disconnected From Device")
  End Sub
#End Region

#Region "Tree Manipulation"

  Public Sub MoveWorkspaceNode(ByVal sender As Object, ByVal e As Windows.Forms.DragEventArgs)
    ' The workspace is marked changed for any drop, even one that leaves the node where it was.
    WorkspaceChanged = True
    Dim destinationNode As TreeListNode
    Dim treeL As TreeList = TryCast(sender, TreeList)

    Dim treePoint As Point = treeL.PointToClient(New Point(e.X, e.Y))
    destinationNode = treeL.CalcHitInfo(treePoint).Node

    ' Dropping on empty space targets the index of the last child of the first root node, so
    ' Nodes(0) must exist.
    Dim nodeIndex As Integer = If(destinationNode Is Nothing, treeL.GetNodeIndex(treeL.Nodes(0).Nodes.LastNode), treeL.GetNodeIndex(destinationNode))

    ' 1) Append new node with dragged node's data
    Dim newNode As TreeListNode = treeL.AppendNode("Temp", _currentDraggingNode.ParentNode)
    ' Only column values are copied to the new node, and to a copy of each child (the CIDs of
    ' an SCD header).
    For i As Integer = 0 To treeL.Columns.Count - 1
      newNode.SetValue(i, _currentDraggingNode.GetValue(i))
    Next
    CopyChildNodes(treeL, _currentDraggingNode, newNode)

    ' 2) Delete old node
    treeL.Nodes.Remove(_currentDraggingNode)

    ' 3) Move new node to the destination node's index
    treeL.SetNodeIndex(newNode, nodeIndex)

    e.Effect = DragDropEffects.None '<- Removes annoying '+' symbol on DragDrop
  End Sub

  Public Sub MoveTemplateNode(ByVal sender As Object, ByVal e As Windows.Forms.DragEventArgs)
    Dim destinationNode As TreeListNode
    Dim treeL As TreeList = TryCast(sender, TreeList)

    Dim treePoint As Point = treeL.PointToClient(New Point(e.X, e.Y))
    destinationNode = treeL.CalcHitInfo(treePoint).Node

    ' The template tree uses its second root node, Nodes(1), for drops on empty space, so that
    ' node must exist.
    Dim nodeIndex As Integer = If(destinationNode Is Nothing, treeL.GetNodeIndex(treeL.Nodes(1).Nodes.LastNode), treeL.GetNodeIndex(destinationNode))

    ' 1) Append new node with dragged node's data, and a copy of each child (the CIDs of an
    ' SCD template)
    Dim newNode As TreeListNode = treeL.AppendNode("Temp", _currentDraggingNode.ParentNode)
    For i As Integer = 0 To treeL.Columns.Count - 1
      newNode.SetValue(i, _currentDraggingNode.GetValue(i))
    Next
    CopyChildNodes(treeL, _currentDraggingNode, newNode)

    ' 2) Delete old node
    treeL.Nodes.Remove(_currentDraggingNode)

    ' 3) Move new node to the destination node's index
    treeL.SetNodeIndex(newNode, nodeIndex)

    e.Effect = DragDropEffects.None '<- Removes annoying '+' symbol on DragDrop

    'Update Templates Order information
    UpdateDBTemplateOrder()
  End Sub

  ' Gives toNode a child with the column values of each child of fromNode.
  Private Sub CopyChildNodes(treeL As TreeList, fromNode As TreeListNode, toNode As TreeListNode)
    For Each child As TreeListNode In fromNode.Nodes
      Dim newChild As TreeListNode = treeL.AppendNode("Temp", toNode)
      For i As Integer = 0 To treeL.Columns.Count - 1
        newChild.SetValue(i, child.GetValue(i))
      Next
    Next
  End Sub

#End Region

#Region "Mouse Down/Move"
  Public Sub TemplatesMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
    If e.Button = MouseButtons.Left Then
      Dim info As TreeListHitInfo = _mainForm.uiTemplatesTreeList.CalcHitInfo(New Point(e.X, e.Y))

      ' Level > 0 keeps top-level group nodes from being dragged.
      If (info.HitInfoType = HitInfoType.Cell Or info.HitInfoType = HitInfoType.Column) AndAlso info.Node.Level > 0 Then
        info.Node.Selected = True
        _currentDraggingNode = info.Node
      Else
        _currentDraggingNode = Nothing
      End If
    End If
  End Sub

  Public Sub TemplatesMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
    If e.Button = MouseButtons.Left AndAlso _currentDraggingNode IsNot Nothing AndAlso _currentDraggingNode.ParentNode IsNot Nothing AndAlso _currentDraggingNode.ParentNode.Level >= 0 Then
      ' Each drag start gets a new GUID placed before the type tag, for example
      ' "<guid>UserTemplate:<column 0 value>".
      _dragGUID = Guid.NewGuid().ToString()
      ' Children of the node with Id 0 are sent as BaslerTemplate, and children of any other
      ' parent are sent as UserTemplate.
      If (_currentDraggingNode.ParentNode.Id = 0) Then
        _mainForm.uiTemplatesTreeList.DoDragDrop(String.Format("{1}BaslerTemplate:{0}", _currentDraggingNode.GetValue(0), _dragGUID), DragDropEffects.All)
      Else
        _mainForm.uiTemplatesTreeList.DoDragDrop(String.Format("{1}UserTemplate:{0}", _currentDraggingNode.GetValue(0), _dragGUID), DragDropEffects.All)
      End If
    End If
  End Sub

  Public Sub WorkspaceMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
    If e.Button = MouseButtons.Left Then
      Dim info As TreeListHitInfo = _mainForm.uiWorkSpaceTreeList.CalcHitInfo(New Point(e.X, e.Y))

      If (info.HitInfoType = HitInfoType.Cell Or info.HitInfoType = HitInfoType.Column) AndAlso info.Node.Level > 0 Then
        info.Node.Selected = True
        _currentDraggingNode = info.Node
      Else
        _currentDraggingNode = Nothing
      End If
    End If
  End Sub

  Public Sub WorkspaceMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
    If e.Button = MouseButtons.Left AndAlso _currentDraggingNode IsNot Nothing AndAlso _currentDraggingNode.ParentNode IsNot Nothing AndAlso _currentDraggingNode.ParentNode.Level >= 0 Then
      _dragGUID = Guid.NewGuid().ToString()
      ' Under the node with Id 0, a node that has children is sent as an SCD header. Otherwise
      ' column 2 decides between a Basler and a non-Basler ICD.
      If (_currentDraggingNode.ParentNode.Id = 0) Then
        If _currentDraggingNode.HasChildren Then
          _mainForm.uiWorkSpaceTreeList.DoDragDrop(String.Format("{1}SCDHeaderWorkspace:{0}", _currentDraggingNode.GetValue(0), _dragGUID), DragDropEffects.All)
        ElseIf CBool(_currentDraggingNode.GetValue(2)) Then
          _mainForm.uiWorkSpaceTreeList.DoDragDrop(String.Format("{1}BaslerICDWorkspace:{0}", _currentDraggingNode.GetValue(0), _dragGUID), DragDropEffects.All)
        Else
          _mainForm.uiWorkSpaceTreeList.DoDragDrop(String.Format("{1}NonBaslerICDWorkspace:{0}", _currentDraggingNode.GetValue(0), _dragGUID), DragDropEffects.All)
        End If
      ElseIf _currentDraggingNode.ParentNode.Id > 0 Then
        If CBool(_currentDraggingNode.GetValue(2)) Then
          _mainForm.uiWorkSpaceTreeList.DoDragDrop(String.Format("{1}SCDBaslerICDWorkspace:{0}", _currentDraggingNode.GetValue(0), _dragGUID), DragDropEffects.All)
        End If
      End If
    End If

  End Sub
#End Region

#Region "Populate IED Parameter Tabs"
  ''' <summary>
  '''   Populate device's Dataset Tab
  ''' </summary>
  ''' <param name="ied"></param>
  ''' <param name="iedType"></param>
  ''' <param name="templateType"></param>
  ''' <param name="iedIsEditable"></param>
  ''' <remarks></remarks>
  Private Sub PopulateDatasetTab(ByVal ied As EasyIED, ByVal iedType As IEDType,
                                 ByVal templateType As TemplateType,
                                 ByVal iedIsEditable As Boolean)

    Dim datasetDt As New DataTable

    ' Add columns to datatable
    For Each colName As DatasetColumnNames In [Enum].GetValues(GetType(DatasetColumnNames))
      datasetDt.Columns.Add(colName.ToString)
    Next

    If ied IsNot Nothing Then

      ' Reset the member variable
      _datasetFCDA.Clear()

      ' populate Dataset Table
      For Each dataset_item As DatasetData In ied.Datasets
        ' Rows are added by position, so DatasetColumnNames must start with the name and then the
        ' description.
        datasetDt.Rows.Add(dataset_item.Name, dataset_item.Description)
        ' The grid row is added before this, so a duplicate name still shows twice. The dictionary
        ' keeps the first dataset with that name, and its details are shown for both rows.
        Try
          _datasetFCDA.Add(dataset_item.Name, dataset_item)
        Catch ex As ArgumentException
          HandleError(String.Format("Duplicate Dataset Name: {0}", dataset_item.Name), Nothing)
        End Try
      Next
    End If
    ' Bind data to datagrid
    _mainForm.dgvDataset.DataSource = datasetDt

    ' sort by dataset name
    _mainForm.gvDataset.Columns(0).SortOrder = ColumnSortOrder.Ascending

    ' Get first dataset. If there's no datasets, we won't have a DataRow to select
    If ied Is Nothing OrElse _mainForm.gvDataset.GetFocusedDataRow() Is Nothing Then
      PopulateDatasetFCDA(Nothing)
    Else
      PopulateDatasetFCDA(_mainForm.gvDataset.GetFocusedDataRow()(0).ToString())
    End If

    'Check if the IED is Not a Third Party Device
    If ((ied IsNot Nothing) AndAlso ied.IsBasler) Then
      ' Show the Add and Remove Datasets button if cid is editable
      If (iedIsEditable) Then
        ' The add and remove buttons show only for an editable Basler IED.
        _mainForm.btnAddDataset.Visible = True
        _mainForm.btnRemoveDataset.Visible = True
      Else
        _mainForm.btnAddDataset.Visible = False
        _mainForm.btnRemoveDataset.Visible = False
      End If
    Else
      ' Do not show button if it is third party device
      _mainForm.btnAddDataset.Visible = False
      _mainForm.btnRemoveDataset.Visible = False
    End If
  End Sub

  ''' <summary>
  '''   Populate IED reportControlGrid
  ''' </summary>
  ''' <param name="ied"></param>
  ''' <param name="iedType"></param>
  ''' <param name="templateType"></param>
  ''' <param name="iedIsEditable"></param>
  ''' <remarks></remarks>
  Private Sub PopulateReportControlTab(ByVal ied As EasyIED, ByVal iedType As IEDType,
                                       ByVal templateType As TemplateType,
                                       ByVal iedIsEditable As Boolean)


    ' Add columns to datatable
    Dim repControlsDt As New DataTable
    For Each colName As ReportControlColumnNames In [Enum].GetValues(GetType(ReportControlColumnNames))
      repControlsDt.Columns.Add(colName.ToString)
    Next

    If ied IsNot Nothing Then
      ' populate reportControls Table
      For Each report_item As ReportControlData In ied.ReportControls
        ' These 19 values fill the columns by position, so they must stay in the same order as
        ' ReportControlColumnNames. Rows.Add throws if more values than columns are given.
        repControlsDt.Rows.Add(report_item.ReportID, report_item.Name, report_item.ConfRev, report_item.DatasetName, report_item.IntegretyPeriod, report_item.Buffered, report_item.BufferTime, report_item.DataChange, report_item.DataUpdate, report_item.QualityChange, report_item.Period, report_item.SequenceNumber, report_item.TimeStamp, report_item.DataSet, report_item.ReasonCode, report_item.DataReference, report_item.EntryID, report_item.ConfigurationReference, report_item.MaxEnabledReport)
      Next
    End If
    ' Bind data to datagrid
    _mainForm.dgvReportControls.DataSource = repControlsDt
    ' sort by report control name
    _mainForm.gvReportControls.Columns(1).SortOrder = ColumnSortOrder.Ascending

    'Check if the IED is Not a Third Party Device
    If ((ied IsNot Nothing) AndAlso ied.IsBasler) Then
      'check if the current IED is editable
      If iedIsEditable Then
        _mainForm.btnAddReportControl.Visible = True
        _mainForm.btnRemoveReportControl.Visible = True
      Else
        _mainForm.btnAddReportControl.Visible = False
        _mainForm.btnRemoveReportControl.Visible = False
      End If
    Else
      ' Do not show button if it is third party device
      _mainForm.btnAddReportControl.Visible = False
      _mainForm.btnRemoveReportControl.Visible = False
    End If
  End Sub
#End Region

#Region "Populate File Viewer"

  Public Sub PopulateDatasetFCDA(Optional ByVal datasetName As String = Nothing)

    ' Add columns to datatable
    Dim datasetFCDADt As New DataTable
    For Each columnName As DatasetDetailColumnNames In [Enum].GetValues(GetType(DatasetDetailColumnNames))
      datasetFCDADt.Columns.Add(columnName.ToString)
    Next

    ' A Nothing or unknown name leaves the grid empty, and the heading falls back to "FCDA
    ' Details".
    If Not datasetName Is Nothing AndAlso _datasetFCDA.ContainsKey(datasetName) Then
      ' populate FCDA Table
      For Each data_item As DatasetDataDetails In _datasetFCDA(datasetName).DatasetDataDetails
        datasetFCDADt.Rows.Add(data_item.LDInst, data_item.LogicalNode.Prefix,
                               data_item.LogicalNode.LogicalNodeClass, data_item.LogicalNode.Instance,
                               data_item.FC, data_item.DOName, data_item.DAName)
        ' The heading uses the dataset's Name. An empty dataset keeps the passed key, which is the
        ' same name.
        datasetName = _datasetFCDA(datasetName).Name
      Next
    Else
      datasetName = "FCDA"
    End If

    ' Bind datatable to datagrid
    _mainForm.dgvFCDA.DataSource = datasetFCDADt
    ' For example, "Dataset1 Details".
    _mainForm.lcFCDA.Text = String.Format("{0} Details", datasetName)

  End Sub

#Region "Populate XMLFileView"
  ''' <summary>
  ''' Populates the XML file view tab.
  ''' </summary>
  ''' <param name="iedName">Name of the IED.</param>
  ''' <param name="scdName">Name of the SCD.</param>
  ''' <param name="iedType">Type of the IED.</param>
  ''' <param name="templateType">Type of the template.</param>
  Private Sub PopulateFileViewerTab(ByVal iedName As String, ByVal scdName As String, ByVal iedType As IEDType, ByVal templateType As TemplateType)
    ' The tree is cleared first so repeated calls do not stack documents. With no IED name the tab
    ' stays empty, but the attribute pane is still refreshed.
    _mainForm.tlstXmlFileView.ClearNodes()

    If iedName IsNot Nothing Then
      Dim cidDoc As XmlDocument = _sclManager.ExportCID(iedName, scdName, iedType, templateType)

      ' LastChild is taken as the root element, which follows any XML declaration. A root without
      ' children adds no node.
      If cidDoc.LastChild.ChildNodes.Count > 0 Then
        ' A parent of -1 adds the node at the top level.
        Dim mainNode As TreeListNode = _mainForm.tlstXmlFileView.AppendNode(Nothing, -1)
        mainNode.SetValue("Name", cidDoc.LastChild.Name)
        mainNode.SetValue("Attributes", GetAttributes(cidDoc.LastChild))
        PopulateAllSubNodes(mainNode, cidDoc.LastChild.ChildNodes)
        _mainForm.tlstXmlFileView.ExpandAll()
      End If
    End If

    'Populate Attributes
    _mainForm.PopulateNodeAttributes()
  End Sub

  ''' <summary>
  '''   Get all of the Xml node's attributes.
  ''' </summary>
  ''' <param name="node">The node whose attributes you want</param>
  ''' <returns>The node's attributes as an <see cref="Attributes"></see> object.</returns>
  Private Shared Function GetAttributes(ByVal node As XmlNode) As Attributes
    Dim attributes As New Attributes
    ' XmlNode.Attributes is Nothing for non-element nodes such as text. The list is created only
    ' for elements.
    If node.Attributes IsNot Nothing Then
      attributes.Attribute = New List(Of Attribute)
      For Each xmlAttr As XmlAttribute In node.Attributes
        Dim att As New Attribute
        att.Name = xmlAttr.Name
        att.Value = xmlAttr.Value
        attributes.Attribute.Add(att)
      Next
    End If
    Return attributes
  End Function

  ''' <summary>
  '''   Recursively populates all Xml nodes and the node's children with the appropriate data.
  ''' </summary>
  ''' <param name="mainNode">Parent node.</param>
  ''' <param name="childNodes">Child nodes of parent node.</param>
  Private Sub PopulateAllSubNodes(ByVal mainNode As TreeListNode, ByVal childNodes As XmlNodeList)
    Dim node As TreeListNode = Nothing
    ' Each recursion level opens and closes its own unbound-load pair, so the calls stay balanced.
    _mainForm.tlstXmlFileView.BeginUnboundLoad()
    For Each xNode As XmlNode In childNodes
      node = _mainForm.tlstXmlFileView.AppendNode(Nothing, mainNode)

      ' Set the value of the newly created node to Value if use and DataValue if DA node
      Dim val As String = xNode.Name
      ' Matching ignores case, but names must match exactly. For example, "LN0" lowercases to
      ' "ln0", not "ln", so it keeps its plain name.
      Select Case xNode.Name.ToLower
        ' Text nodes are named "#text", so their content is shown instead.
        Case "#text"
          val = xNode.Value
        Case "p"
          ' Happens for nodes where there is no replacement name
          If xNode.Attributes("type") Is Nothing Then
            Exit Select
          End If
          ' End if there is no type attribute

          val = String.Format("{0} ({1})", xNode.Name, xNode.Attributes("type").Value)

        Case "ln"
          Dim ln_prefix As String = If(xNode.Attributes("prefix") IsNot Nothing, String.Format("{0}_", xNode.Attributes("prefix").Value), String.Empty)
          Dim ln_lnClass As String = If(xNode.Attributes("lnClass").Value IsNot Nothing, xNode.Attributes("lnClass").Value, String.Empty)
          Dim ln_inst As String = If(xNode.Attributes("inst") IsNot Nothing, String.Format("_{0}", xNode.Attributes("inst").Value), String.Empty)
          ' For example, prefix "A", lnClass "XCBR" and inst "1" give "LN (A_XCBR_1)". A missing
          ' prefix or inst drops that part together with its underscore.
          val = String.Format("{0} ({1}{2}{3})", xNode.Name, ln_prefix, ln_lnClass, ln_inst)

        Case "fcda"
          ' This flag decides whether a comma goes before the next property. For example, fc "ST"
          ' and doName "Pos" give "FCDA (fc: ST,do: Pos)", with no space after the comma.
          Dim printedProperty As Boolean = False
          Dim sb As New System.Text.StringBuilder(xNode.Name)
          sb.Append(" (")
          If xNode.Attributes("fc") IsNot Nothing Then
            sb.Append(String.Format("fc: {0}", xNode.Attributes("fc").Value))
            printedProperty = True
          End If
          If xNode.Attributes("doName") IsNot Nothing Then
            If printedProperty Then
              sb.Append(",")
            Else
              printedProperty = True
            End If
            sb.Append(String.Format("do: {0}", xNode.Attributes("doName").Value))
          End If
          If xNode.Attributes("daName") IsNot Nothing Then
            ' daName is the last property, so the flag is not updated here.
            If printedProperty Then
              sb.Append(",")
            End If
            sb.Append(String.Format("da: {0}", xNode.Attributes("daName").Value))
          End If
          sb.Append(")")
          val = sb.ToString()

        Case "doi", "dai", "do", "da", "bda", "dataset", "sdi", "sdo", "gsecontrol"
          ' Without the key attribute the node keeps its plain element name.
          If xNode.Attributes("name") Is Nothing Then
            Exit Select
          End If
          ' End if there is no type name

          val = String.Format("{0} ({1})", xNode.Name, xNode.Attributes("name").Value)
        Case "lnodetype", "dotype", "datype", "enumtype"
          If xNode.Attributes("id") Is Nothing Then
            Exit Select
            ' End if there is no type name
          End If

          val = String.Format("{0} ({1})", xNode.Name, xNode.Attributes("id").Value)
        Case "enumval"
          If xNode.Attributes("ord") Is Nothing Then
            Exit Select
            ' End if there is no type name
          End If

          val = String.Format("{0} ({1})", xNode.Name, xNode.Attributes("ord").Value)
        Case "ldevice"
          If xNode.Attributes("inst") Is Nothing Then
            Exit Select
            ' End if there is no type name
          End If

          val = String.Format("{0} ({1})", xNode.Name, xNode.Attributes("inst").Value)

        Case "gse"
          If xNode.Attributes("cbName") IsNot Nothing Then
            val = String.Format("{0} ({1})", xNode.Name, xNode.Attributes("cbName").Value)
          End If
      End Select

      node.SetValue("Name", val)
      node.SetValue("Attributes", GetAttributes(xNode))

      'Recursively call PopulateAllSubNodes until each Node's childNodes is empty
      PopulateAllSubNodes(node, xNode.ChildNodes)
    Next
    _mainForm.tlstXmlFileView.EndUnboundLoad()
  End Sub

#End Region

#End Region

#End Region

#End Region
End Class
