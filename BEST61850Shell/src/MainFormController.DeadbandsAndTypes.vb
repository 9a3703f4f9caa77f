' Fills the deadbands tab of the main form and opens the dialogs for deadband editing and file
' comparison. PopulateDeadbandsTab turns an IED's logical nodes with deadbands into a grid. It
' also records each node in _LNwithDeadbands under a dotted five-part key. PopulateDeadbandDetails
' and OpenFormForDeadbands later find the node through that key. The nested enums name the grid
' columns, and their declaration order sets the column index that the code reads back by number.
' The file also declares a tree-node selection structure and several callback delegate types.
Imports Basler.BEST61850.Logic
Imports DevExpress.Data
Imports DevExpress.XtraTreeList.Nodes

Partial Public Class MainFormController

    Private Sub PopulateDeadbandsTab(ied As EasyIED, iedType As Basler.BEST61850.Logic.SCLManager.IEDType, templateType As Basler.BEST61850.Logic.SCLManager.TemplateType, iedIsEditable As Boolean)
        Dim table As New DataTable()
        ' The columns follow the order in which DeadbandColumnNames is declared. Both the row
        ' arrays below and the numeric reads of the focused row depend on this order.
        For Each column As DeadbandColumnNames In [Enum].GetValues(GetType(DeadbandColumnNames))
            table.Columns.Add(column.ToString())
        Next

        If ied IsNot Nothing Then
            ' The map is rebuilt only when an IED is given. With Nothing, the grid is emptied but
            ' the old keys remain.
            _LNwithDeadbands.Clear()
            For Each deadband As DeadbandData In ied.LNwithDeadbands
                table.Rows.Add(New Object() {deadband.LNClass, deadband.LNType, deadband.Inst, deadband.Prefix, deadband.LDeviceInst})
                With deadband
                    Dim ldInst As String = .LDeviceInst
                    Dim lnType As String = .LNType
                    Dim lnClass As String = .LNClass
                    Dim inst As String = .Inst
                    Dim prefix As String = .Prefix
                    ' Example: LDeviceInst "LD0", LNType "T1", LNClass "MMXU", Inst "1" and an
                    ' empty Prefix give the key "LD0.T1.MMXU.1.".
                    Dim key As String = String.Format("{0}.{1}.{2}.{3}.{4}", ldInst, lnType, lnClass, inst, prefix)
                    _LNwithDeadbands.Add(key, deadband)
                End With
            Next
        End If

        _mainForm.dgvLNwithDeadbands.DataSource = table
        _mainForm.gvLNwithDeadbands.Columns(0).SortOrder = ColumnSortOrder.Ascending

        With _mainForm.gvLNwithDeadbands
            If ied Is Nothing OrElse .GetFocusedDataRow() Is Nothing Then
                ' With no IED or no focused row, the details grid is cleared and its caption is
                ' reset.
                PopulateDeadbandDetails()
            Else
                ' Reads the focused row by column index (4 LDeviceInst, 1 LNType, 0 LNClass, 2
                ' Inst, 3 Prefix) to rebuild the same key as the loop above.
                Dim ldInst As String = .GetFocusedDataRow()(4).ToString()
                Dim lnType As String = .GetFocusedDataRow()(1).ToString()
                Dim lnClass As String = .GetFocusedDataRow()(0).ToString()
                Dim inst As String = .GetFocusedDataRow()(2).ToString()
                Dim prefix As String = .GetFocusedDataRow()(3).ToString()
                Dim key As String = String.Format("{0}.{1}.{2}.{3}.{4}", ldInst, lnType, lnClass, inst, prefix)
                Dim data As DeadbandData = _LNwithDeadbands(key)
                PopulateDeadbandDetails(data)
            End If
        End With

        ' The edit button appears only for a Basler IED that the caller marks as editable.
        If ied IsNot Nothing AndAlso ied.IsBasler AndAlso iedIsEditable Then
            _mainForm.btnEditDeadbands.Visible = True
        Else
            _mainForm.btnEditDeadbands.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Builds a fresh details table every time, with one row per item (DO name, SD name, value).
    ''' With no data, it shows an empty grid.
    ''' </summary>
    Private Sub PopulateDeadbandDetails(Optional dbData As DeadbandData = Nothing)
        Dim table As New DataTable()
        Dim lnType As String = ""
        For Each column As DeadbadDetailsColumnNames In [Enum].GetValues(GetType(DeadbadDetailsColumnNames))
            table.Columns.Add(column.ToString())
        Next

        If dbData IsNot Nothing Then
            lnType = dbData.LNType
            For Each item As DeadbandDetails In dbData.Items
                table.Rows.Add(New Object() {item.DOName, item.SDName, item.Val})
            Next
        End If

        _mainForm.dgvDeadbandDetails.DataSource = table
        ' Example: LNType "MMXU1" gives "MMXU1 Details". With no data, the caption is " Details".
        _mainForm.lcDeadbandDetails.Text = String.Format("{0} Details", lnType)
    End Sub

    ''' <summary>
    ''' An unknown key is ignored, and the details grid keeps whatever it showed before.
    ''' </summary>
    Public Sub PopulateDeadbandDetails(key As String)
        If _LNwithDeadbands.ContainsKey(key) Then
            PopulateDeadbandDetails(_LNwithDeadbands(key))
        End If
    End Sub

    Public Sub OpenFormForDeadbands(key As String)
        Dim deadbandForm As New Deadband()
        ' Editing needs both the add/edit flag of the current node and a true value in column 2 of
        ' that tree node.
        Dim editable As Boolean = CurrentlyDisplayedTreeNode.ValidAddEditNode And CBool(CurrentlyDisplayedTreeNode.Node.GetValue(2))
        ' Direct lookup, so the key must be one that PopulateDeadbandsTab recorded.
        Dim data As DeadbandData = _LNwithDeadbands(key)
        deadbandForm.Initialize(Me, data, editable)
        ' Shows the form modally and disposes it only after the user closes it.
        deadbandForm.ShowDialog()
        deadbandForm.Dispose()
    End Sub

    Public Sub ShowFileCompare()
        Dim compareForm As New FileCompareSetup()
        Dim ieds As New List(Of EasyIED)
        ' Looks only at the children of the first root node in the workspace tree. Each child's
        ' name is passed to WorkspaceCID, and names that return Nothing are left out of the
        ' comparison.
        For Each node As TreeListNode In _mainForm.uiWorkSpaceTreeList.Nodes.FirstNode.Nodes
            Dim name As String = node.GetValue(0).ToString()
            Dim ied As EasyIED = _sclManager.WorkspaceCID(name, Nothing, True)
            If ied IsNot Nothing Then
                ieds.Add(ied)
            End If
        Next
        compareForm.Init(ieds, Me)
        compareForm.ShowDialog()
        compareForm.Dispose()
    End Sub

    ''' <summary>
    ''' Holds a tree node together with its IED type, its template type and whether adding or
    ''' editing is allowed there. OpenFormForDeadbands reads it through CurrentlyDisplayedTreeNode.
    ''' </summary>
    Public Structure SelectedTreeNode
        Public IEDType As Basler.BEST61850.Logic.SCLManager.IEDType
        Public TemplateType As Basler.BEST61850.Logic.SCLManager.TemplateType
        Public Node As TreeListNode
        Public ValidAddEditNode As Boolean

        Public Sub New(node As TreeListNode, iedType As Basler.BEST61850.Logic.SCLManager.IEDType, templateType As Basler.BEST61850.Logic.SCLManager.TemplateType, validAddEditNode As Boolean)
            Me.Node = node
            Me.IEDType = iedType
            Me.TemplateType = templateType
            Me.ValidAddEditNode = validAddEditNode
        End Sub
    End Structure

    Public Delegate Sub AddDevMessageDelegate(message As String)

    Public Enum AddEditMode
        Add
        Edit
    End Enum

    Public Delegate Sub AddExceptionToDEVLogDelegate(ex As Exception, addStackTrace As Boolean)

    Public Delegate Sub AddToLogDelegate(message As String, textColor As Color)

    ''' <summary>
    ''' The names in these column enums serve as DataTable column names, and their declaration order
    ''' sets the column positions.
    ''' </summary>
    Public Enum DatasetColumnNames
        Name
        Description
    End Enum

    Public Enum DatasetDetailColumnNames
        LDInst
        Prefix
        LNClass
        LNInstance
        FC
        DOName
        DAName
    End Enum

    Public Enum DeadbadDetailsColumnNames
        DOName
        SDName
        Value
    End Enum

    Public Enum DeadbandColumnNames
        LNClass
        LNType
        Inst
        Prefix
        LDeviceInst
    End Enum

    Public Enum FileTypes
        CID
        ICD
        SCD
        XML
        BWS
    End Enum

    Public Delegate Sub HandleErrorDelegate(message As String, ex As Exception)

    Public Delegate Sub HandleWarningDelegate(message As String)

    Public Enum PublishedGooseColumnNames
        CBName
        Size
        DataSetName
        ConfRev
        AppID
        GoID
        MacAddress
        VLanID
        VLanPriority
        MaxTime
    End Enum

    Public Enum PublishedGooseDetailColumnNames
        LDInst
        LogicalNode
        FC
        DOName
        DAName
    End Enum

    Public Enum ReportControlColumnNames
        ReportID
        Name
        ConfRev
        DataSetName
        IntegrityPeriod
        Buffered
        BufferTime
        DataChange
        DataUpdate
        QualityChange
        Period
        SequenceNumber
        TimeStamp
        DataSet
        ReasonCode
        DataReference
        EntryID
        ConfigRef
        MaxEnabled
    End Enum

    Public Enum SubscribedGooseDestinationColumnNames
        IEDName
        LDevice
        InternalAddress
    End Enum

    Public Enum SubscribedGooseSourceColumnNames
        IEDName
        LDevice
        GooseControlBlock
        Dataset
        DataTags
    End Enum

    ''' <summary>
    ''' Column 0 is read as the node name when building the file comparison list.
    ''' </summary>
    Public Enum TreeColumnNames
        NodeName
        Icon
        IsBaslerNode
        Editable
        HasMultipleTemplates
    End Enum

    Public Enum Validated
        Yes
        No
        NA
        Retry
    End Enum
End Class
