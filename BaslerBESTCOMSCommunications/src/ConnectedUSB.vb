' A dialog that lists USB devices that can be connected, lets the user pick one to connect to, or
' reports one or all of them to a listener. UpdateListView fills the list from an array of
' identifiers, optionally limited to one model name, and remembers that filter so Refresh can
' query BinaryProtocolConnection.GetConnectedUsb again and rebuild the list the same way.
' Selection changes turn the Connect and Add buttons on or off. Connect copies the chosen row into
' the public properties and ends the dialog with OK for the caller to read. The Add buttons raise
' AddDiscoveredDevice once per chosen row.
Imports Basler.Communication.BinaryProtocol


Public Class ConnectedUSB
    ''' <summary>
    ''' -1 means no column has been sorted yet, so the first sort on any column is ascending.
    ''' </summary>
    Private _sortColumn As Integer = -1
    Private _sortOrder As SortOrder = SortOrder.Ascending
    ''' <summary>
    ''' Set by UpdateListView and reused by uiRefresh_Click, so a refresh keeps the caller's model
    ''' filter.
    ''' </summary>
    Private _modelFilter As String
    Private _showAddButtons As Boolean = True
    Private _USBDeviceName As String = ""
    Private _USBModelName As String = ""
    Private _USBDeviceSerialNumber As String = ""
    ''' <summary>
    ''' Raised once for each row added with Add or Add All; this dialog does nothing else with the
    ''' device.
    ''' </summary>
    Public Event AddDiscoveredDevice(ByVal model As String, ByVal serialNumber As String)


    Public Property USBDeviceName As String
        Get
            Return _USBDeviceName
        End Get
        Set(value As String)
            _USBDeviceName = value
        End Set
    End Property

    Public Property USBModelName As String
        Get
            Return _USBModelName
        End Get
        Set(value As String)
            _USBModelName = value
        End Set
    End Property

    Public Property USBDeviceSerialNumber As String
        Get
            Return _USBDeviceSerialNumber
        End Get
        Set(value As String)
            _USBDeviceSerialNumber = value
        End Set
    End Property

    Public Property ShowAddButtons As Boolean
        Get
            Return _showAddButtons
        End Get
        Set(ByVal value As Boolean)
            _showAddButtons = value
            ' Both add buttons are shown or hidden together; their enabled state is handled
            ' separately by the selection logic.
            uiAddAllBtn.Visible = _showAddButtons
            uiAddBtn.Visible = _showAddButtons
        End Set
    End Property

    ''' <summary>
    ''' Only devices with CanConnect are listed. A blank or whitespace filter lists every model;
    ''' otherwise the model must match the filter, ignoring case. Each row holds the model and
    ''' serial number, and its Tag keeps the USB device name that Connect hands back.
    ''' </summary>
    Public Sub UpdateListView(ByVal devices As UsbDeviceIndentifier(), ByVal modelNameFilter As String)
        _modelFilter = modelNameFilter
        Using grafix As Drawing.Graphics = uiUSBDevices.CreateGraphics
            'determine each column text width
            Dim titleWidth(0 To uiUSBDevices.Columns.Count - 1) As Single
            For i As Integer = 0 To uiUSBDevices.Columns.Count - 1
                titleWidth(i) = grafix.MeasureString(uiUSBDevices.Columns(i).Text, uiUSBDevices.Font).Width
            Next
            With uiUSBDevices
                .AutoResizeColumns(ColumnHeaderAutoResizeStyle.None)
                .BeginUpdate()
                .Items.Clear()
                Dim colSize(0 To .Columns.Count - 1) As Single
                Dim itmWidth As Single
                For Each itm As UsbDeviceIndentifier In devices
                    If itm.CanConnect Then
                        If String.IsNullOrWhiteSpace(modelNameFilter) OrElse modelNameFilter.ToUpper = itm.ModelName.ToUpper Then
                            Dim li As New ListViewItem
                            li.SubItems(0).Text = itm.ModelName
                            li.SubItems.Add(itm.SerialNumber)
                            li.Tag = itm.USBDeviceName
                            .Items.Add(li)
                            'make all colums same width as widest column text (or item)
                            For i As Integer = 0 To .Columns.Count - 1
                                itmWidth = grafix.MeasureString(li.SubItems(i).Text, li.SubItems(i).Font).Width
                                If itmWidth > colSize(i) Then
                                    colSize(i) = itmWidth
                                End If
                            Next
                        End If
                    End If
                Next
                'size columns to longest item..
                For i As Integer = 0 To .Columns.Count - 1
                    ' Width is the larger of header and widest cell plus 10 pixels of padding. For
                    ' example, a header of 40 and a widest serial of 95 give a width of 105.
                    .Columns(i).Width = Math.Max(titleWidth(i), colSize(i)) + 10
                Next
                If .Items.Count = 0 Then
                    uiAddAllBtn.Enabled = False
                Else
                    uiAddAllBtn.Enabled = True
                End If
                ' After the list is rebuilt these buttons stay off until a selection change turns
                ' them back on.
                If .SelectedItems.Count = 0 Then
                    uiConnect.Enabled = False
                    uiAddBtn.Enabled = False
                End If
                .EndUpdate()
            End With
        End Using
    End Sub

    ''' <summary>
    ''' Setting DialogResult on a modal form closes it, so the caller reads USBModelName,
    ''' USBDeviceSerialNumber and USBDeviceName after ShowDialog returns OK.
    ''' </summary>
    Private Sub uiConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles uiConnect.Click
        If uiUSBDevices.SelectedItems.Count > 0 Then
            USBModelName = uiUSBDevices.SelectedItems(0).SubItems(0).Text
            USBDeviceSerialNumber = uiUSBDevices.SelectedItems(0).SubItems(1).Text
            USBDeviceName = uiUSBDevices.SelectedItems(0).Tag.ToString
            Me.DialogResult = DialogResult.OK
        End If
    End Sub
    Private Sub uiUSBDevices_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles uiUSBDevices.ColumnClick
        uiUSBDevices.BeginUpdate()
        SortListView(e.Column)
        uiUSBDevices.EndUpdate()
    End Sub
    Private Sub uiUSBDevices_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles uiUSBDevices.SelectedIndexChanged
        If uiUSBDevices.SelectedItems.Count > 0 Then
            uiConnect.Enabled = True
            uiAddBtn.Enabled = True
        Else
            uiConnect.Enabled = False
            uiAddBtn.Enabled = False
        End If
    End Sub

    Private Sub ConnectedUSB_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Because _sortColumn starts at -1, the first show sorts the model column in ascending
        ' order.
        SortListView(0)
    End Sub
    ''' <summary>
    ''' Clicking the column already sorted flips the order, and clicking a different column starts
    ''' ascending. For example, clicking column 1 twice gives ascending and then descending. The old
    ''' comparer is detached before a new one is built for the chosen column, and then an explicit
    ''' Sort is run.
    ''' </summary>
    Private Sub SortListView(ByVal columnIndex As Integer, Optional ByVal sortType As Utilities.ListViewItemComparer.SortType = Utilities.ListViewItemComparer.SortType.String)
        uiUSBDevices.ListViewItemSorter = Nothing
        If columnIndex = _sortColumn Then
            _sortOrder = If(_sortOrder = SortOrder.Ascending, SortOrder.Descending, SortOrder.Ascending)
        Else
            _sortColumn = columnIndex
            _sortOrder = SortOrder.Ascending
        End If
        uiUSBDevices.ListViewItemSorter = New Utilities.ListViewItemComparer(columnIndex, _sortOrder, sortType)
        uiUSBDevices.Sort()
    End Sub

    Private Sub uiAddBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles uiAddBtn.Click
        Dim model As String
        Dim serialNumber As String
        If uiUSBDevices.SelectedItems.Count > 0 Then
            model = uiUSBDevices.SelectedItems(0).SubItems(0).Text
            serialNumber = uiUSBDevices.SelectedItems(0).SubItems(1).Text
            AddItemToDirectory(model, serialNumber)
        End If
    End Sub
    ''' <summary>
    ''' Reports every listed row, in the current sort order, no matter what is selected.
    ''' </summary>
    Private Sub uiAddAllBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles uiAddAllBtn.Click
        Dim model As String
        Dim serialNumber As String
        For i As Integer = 0 To uiUSBDevices.Items.Count - 1
            model = uiUSBDevices.Items(i).SubItems(0).Text
            serialNumber = uiUSBDevices.Items(i).SubItems(1).Text
            AddItemToDirectory(model, serialNumber)
        Next
    End Sub

    Private Sub AddItemToDirectory(ByVal model As String, ByVal serialNumber As String)
        RaiseEvent AddDiscoveredDevice(model, serialNumber)
    End Sub


    ''' <summary>
    ''' Queries the bus again and rebuilds the list with the last model filter; the wait cursor is
    ''' shown only while this runs.
    ''' </summary>
    Private Sub uiRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles uiRefresh.Click
        Me.Cursor = Cursors.WaitCursor
        Dim devices As UsbDeviceIndentifier() = BinaryProtocolConnection.GetConnectedUsb
        UpdateListView(devices, _modelFilter)
        Me.Cursor = Cursors.Default
    End Sub
End Class
