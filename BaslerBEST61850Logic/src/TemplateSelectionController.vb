' Shows a modal dialog where the user builds a template name for a device by picking one option
' per style position, then exposes the chosen template and version. The constructor loads style
' chart and version data. ShowSelectionView creates the view, lets GenerateView lay out and fill
' one combo per style entry, and blocks in ShowDialog until OK or Cancel closes it. Combo events
' are passed to the injected rules object, and the shared _viewActive flag keeps combo changes
' made during setup or by the rules from re-running them. Dispose detaches the handlers and
' disposes the view.
Imports Basler.BESTCOMS.CustomControls

Friend Class TemplateSelectionController
    Implements IDisposable

#Region "Attributes"

    Private ReadOnly _deviceName As String
    Private _styleChartData As StyleChartData
    Private _deviceVersionData As DeviceVersionData

    Private ReadOnly _rules As IDeviceRules
    Private WithEvents _view As TemplateSelectionView
    ''' <summary>
    ''' Stays False until GenerateView finishes, so the SelectedIndexChanged events raised while
    ''' combos are filled are ignored; it is also cleared while the rules run.
    ''' </summary>
    Private _viewActive As Boolean
    ''' <summary>
    ''' One menu item is shared by every editable combo, so its Click handler is attached once, and
    ''' RemoveEventHandlers detaches it only if it was attached.
    ''' </summary>
    Private _optionEventHandlerAdded As Boolean
    ''' <summary>
    ''' Set to an empty string on Cancel and to the composed name on OK; it stays Nothing if the
    ''' dialog closes any other way.
    ''' </summary>
    Private _selectedTemplate As String
    Private _selectedTemplateVersion As Integer

#End Region

#Region "Properties"

    Public ReadOnly Property SelectedTemplate As String
        Get
            Return _selectedTemplate
        End Get
    End Property

    Public ReadOnly Property SelectedTemplateVersion As Integer
        Get
            Return _selectedTemplateVersion
        End Get
    End Property

#End Region

#Region "Constuctor"

    Public Sub New(database As Best61850DB, deviceName As String, rules As IDeviceRules)
        _deviceName = deviceName
        _rules = rules
        _styleChartData = New StyleChartData(database, deviceName)
        _deviceVersionData = New DeviceVersionData(database, deviceName)
    End Sub

#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Each call builds a new view, and ShowDialog blocks, so callers read SelectedTemplate and
    ''' SelectedTemplateVersion after this returns.
    ''' </summary>
    Public Sub ShowSelectionView()

        _view = New TemplateSelectionView
        GenerateView()

        AddHandler _view.InsertOptionContextMenu.Popup, AddressOf ContextMenuPopupEventHandler

        Me._view.ShowDialog()

    End Sub

#End Region

#Region "Private Methods"
    Private Sub Combo_Enter(sender As Object, e As EventArgs)
        Dim combo = DirectCast(sender, StyleOptionComboBox)
        ' Combos are named after their style option, so the name tells the rules which group to
        ' refresh.
        _rules.UpdateStyleOptionsGroup(combo.Name, _view, _styleChartData)
    End Sub

    Private Sub Combo_SelectedIndexChanged(sender As Object, e As EventArgs)

        ' The rules may change other combos' selections, which raises this event again; clearing
        ' the flag first turns those nested calls into no-ops.
        If _viewActive Then
            _viewActive = False
            _rules.UpdateStyleOptions(sender, _view, _styleChartData)
            _viewActive = True
        End If

    End Sub

    Private Sub ContextMenuPopupEventHandler(sender As Object, e As EventArgs)

        ' SourceControl is the combo that was right-clicked; only editable combos were given this
        ' shared menu.
        Dim control = DirectCast(DirectCast(sender, ContextMenu).SourceControl, StyleOptionComboBox)

        '   Remember which combo is to be used when the selection is made
        _view.InsertOptionMenuItem.Tag = control.Name

    End Sub


    ''' <summary>
    ''' The Tag read here was stored by ContextMenuPopupEventHandler when the menu opened, which is
    ''' how the shared item knows its target combo.
    ''' </summary>
    Private Sub InsertStyleOption_Click(sender As Object, e As EventArgs)
        Dim comboName = DirectCast(sender, MenuItem).Tag.ToString
        Dim combo = DirectCast(_view.uiStyleNumberGroup.Controls(comboName), StyleOptionComboBox)
        Dim styleItem = _styleChartData.StyleChart(comboName)

        '   There is almost always only one hidden item. To make future-proof, this is coded to handle multiple hidden items
        Dim hiddenOptions As New List(Of String)
        ' Hidden options were never added to the combo by GenerateView, so they are the only ones
        ' offered for insertion here.
        For Each optionItem In styleItem.Options
            If optionItem.HiddenOption Then hiddenOptions.Add(optionItem.OptionIdentifier)
        Next

        If hiddenOptions.Count > 0 Then
            Using insertDialog As New InsertStyleOptionView(hiddenOptions)
                '   Show dialog and comboBox.Items to my new option if OK was clicked
                If insertDialog.ShowDialog(_view) = DialogResult.OK Then
                    Dim enteredOption = insertDialog.EnteredOption
                    ' The Contains check keeps a repeated insertion from adding a duplicate entry.
                    If Not combo.Items.Contains(enteredOption) Then combo.Items.Add(enteredOption)
                    '   Select this item
                    For index = 0 To combo.Items.Count - 1
                        ' Setting SelectedIndex raises SelectedIndexChanged, so the rules react to
                        ' the inserted option as to any other selection.
                        If combo.Items(index).ToString = enteredOption Then combo.SelectedIndex = index
                    Next
                End If
            End Using
        End If
    End Sub


    Private Sub _view_OKButtonClicked(sender As Object, e As EventArgs) Handles _view.OKButtonClicked
        Dim builder As New Text.StringBuilder
        Dim combo As StyleOptionComboBox = Nothing

        ' The name is the device name, a dash, then each combo's selection in StyleOrder with no
        ' separator; for example device X with selections A, 1 and B gives X-A1B.
        builder.Append(_deviceName)
        builder.Append("-")
        For Each styleType In _styleChartData.StyleOrder
            combo = DirectCast(_view.uiStyleNumberGroup.Controls(styleType), StyleOptionComboBox)
            builder.Append(combo.SelectedItem.ToString)
        Next
        _selectedTemplate = builder.ToString

        ' The version group is hidden only when no versions were listed, in which case version 1
        ' is reported.
        If _view.uiApplicationVersionGroup.Visible = True Then
            _selectedTemplateVersion = _deviceVersionData.GetSelectedTemplateVersion(_view.uiApplicationVersion.Text)
        Else
            _selectedTemplateVersion = 1
        End If

        _view.Close()
    End Sub


    Private Sub _view_CancelButtonClicked(sender As Object, e As EventArgs) Handles _view.CancelButtonClicked
        _selectedTemplate = ""
        _view.Close()
    End Sub


    Private Sub GenerateView()
        Dim combo As StyleOptionComboBox = Nothing
        Dim styleItem As StyleChartData.StyleChartItem
        Dim leftNextCombo As Integer
        ' The designer texts carry a {0} placeholder that receives the device name.
        _view.Text = String.Format(_view.Text, _deviceName)
        _view.uiStyleNumberGroup.Text = String.Format(_view.uiStyleNumberGroup.Text, _deviceName)
        _view.uiDeviceLabel.Text = String.Format("{0}- ", _deviceName)
        ' Combos run left to right with a 4 pixel gap; with the label ending at 100, the first
        ' combo sits at 104, ends at 152, and the next starts at 156.
        leftNextCombo = _view.uiDeviceLabel.Right + 4

        For Each styleType In _styleChartData.StyleOrder
            styleItem = _styleChartData.StyleChart(styleType)
            combo = InsertStyleNumberCombo(styleItem, leftNextCombo)

            '   Add Items and select 1st Tem
            For Each optionItem In styleItem.Options
                If Not optionItem.HiddenOption Then combo.Items.Add(optionItem.OptionIdentifier)
            Next

            ' RemoveEventHandlers uses Enabled to decide which combos have handlers to detach.
            If styleItem.AlwaysDisabled Then
                combo.Enabled = False
            Else
                combo.Enabled = True
                AddHandler combo.Enter, AddressOf Combo_Enter
                AddHandler combo.SelectedIndexChanged, AddressOf Combo_SelectedIndexChanged
            End If
            ' This selection raises SelectedIndexChanged, but _viewActive is still False, so the
            ' rules are not called yet.
            combo.SelectedIndex = 0
            leftNextCombo = combo.Right + 4
        Next

        '   Adjust the widths to fit the combo boxes
        If combo IsNot Nothing Then
            ' The last combo sets the group width with a 12 pixel margin; the form is 40 wider, OK
            ' is right-aligned with the group, and Cancel sits 12 pixels to its left.
            _view.uiStyleNumberGroup.Width = combo.Right + 12
            _view.Width = _view.uiStyleNumberGroup.Width + 40
            _view.uiOK.Left = _view.uiStyleNumberGroup.Right - _view.uiOK.Width
            _view.uiCancel.Left = _view.uiOK.Left - _view.uiCancel.Width - 12
        End If

        '   Setup the "Application options based on the Application option"
        _rules.UpdateStyleOptionsGroup("Application", _view, _styleChartData)
        ' Because change events were suppressed during setup, the rules are applied to the
        ' Application combo explicitly here.
        _rules.UpdateStyleOptions(_view.uiStyleNumberGroup.Controls("Application"), _view, _styleChartData)

        '   Populate the combo box for the version list and select the first version number
        If _deviceVersionData.VersionList.Count > 0 Then
            ' Versions are listed in the order DeviceVersionData supplies them, and the first is
            ' preselected.
            _view.uiApplicationVersion.Items.AddRange(_deviceVersionData.VersionList.ToArray)
            _view.uiApplicationVersion.SelectedIndex = 0
        Else
            _view.uiApplicationVersionGroup.Visible = False
        End If

        ' From here on, user changes to any combo reach the rules.
        _viewActive = True
    End Sub

    ''' <summary>
    ''' Mirrors every AddHandler made in ShowSelectionView, GenerateView and InsertStyleNumberCombo
    ''' so the controller is no longer referenced by the view's controls.
    ''' </summary>
    Private Sub RemoveEventHandlers()
        RemoveHandler _view.InsertOptionContextMenu.Popup, AddressOf ContextMenuPopupEventHandler
        If _optionEventHandlerAdded Then RemoveHandler _view.InsertOptionMenuItem.Click, AddressOf InsertStyleOption_Click

        Dim combo As StyleOptionComboBox = Nothing
        For Each styleType In _styleChartData.StyleOrder
            combo = DirectCast(_view.uiStyleNumberGroup.Controls(styleType), StyleOptionComboBox)
            If combo.Enabled Then
                RemoveHandler combo.Enter, AddressOf Combo_Enter
                RemoveHandler combo.SelectedIndexChanged, AddressOf Combo_SelectedIndexChanged
            End If
        Next

    End Sub

    Private Function InsertStyleNumberCombo(styleItem As StyleChartData.StyleChartItem, left As Integer) As StyleOptionComboBox
        ' Name and Tag both hold the option name, the key used to look the combo up in the group's
        ' Controls and in StyleChart; every combo is 48 by 21 at a vertical offset of 28.
        Dim combo As New StyleOptionComboBox() With {.Name = styleItem.OptionName, .Location = New Point(left, 28), .Size = New Size(48, 21), .Tag = styleItem.OptionName}
        If styleItem.IsEditable Then
            combo.ContextMenu = _view.InsertOptionContextMenu
            If Not _optionEventHandlerAdded Then
                AddHandler _view.InsertOptionMenuItem.Click, AddressOf InsertStyleOption_Click
                _optionEventHandlerAdded = True
            End If
        End If
        _view.uiStyleNumberGroup.Controls.Add(combo)
        Return combo
    End Function

#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ''' <summary>
    ''' The view is disposed only when called through Dispose(); disposedValue makes later calls do
    ''' nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If _view IsNot Nothing Then
                    RemoveEventHandlers()
                    _view.Dispose()
                    _view = Nothing
                End If
            End If
            _styleChartData = Nothing
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
