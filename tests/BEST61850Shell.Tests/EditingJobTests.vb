Imports Basler.BEST61850.Logic
Imports BEST61850Shell
Imports DevExpress.XtraGrid.Views.Grid

' The editing tabs of the main window (datasets, GOOSE, reports, deadbands), on two IEDs made from
' the BE1-11 template. Windows need a display: run under xvfb-run.
Public Class EditingJobTests

    ' Opens the main window, makes two IEDs from the BE1-11 template as a double-click does (Template
    ' Selection, OK), shows the first and runs f on the UI thread.
    Private Shared Sub WithTwoIeds(f As Action(Of MainForm, MainFormController))
        ' close:=True is passed on to WithMainForm, and the body receives the form and its
        ' controller.
        WithMainForm(Sub(form, ctrl)
                         ' The template is looked up among the children of the first root node of
                         ' the templates tree; both IEDs come from this one node.
                         Dim template = NodeNamed(form.uiTemplatesTreeList.Nodes(0).Nodes, "BE1-11")
                         For i = 1 To 2
                             ' Each copy raises the selection dialog modally, so WhileOpen presses
                             ' its uiOK from inside that dialog's loop. Two passes leave two IEDs
                             ' in the workspace.
                             WhileOpen(Sub() ctrl.CopyCIDTemplateToWorkspace(template), Sub(w) Named(Of Button)(w, "uiOK").PerformClick())
                         Next
                         ' Focusing the first IED under the workspace root makes it the one the
                         ' tabs edit. DoEvents lets the queued focus messages run before f reads
                         ' the grids.
                         form.uiWorkSpaceTreeList.FocusedNode = form.uiWorkSpaceTreeList.Nodes(0).Nodes(0)
                         Application.DoEvents()
                         f(form, ctrl)
                         ' Cleared after f, so the edits f made do not leave the workspace flagged
                         ' as changed when the window is closed.
                         ctrl.WorkspaceChanged = False
                     End Sub, close:=True)
    End Sub

    ' Runs run; each window that opens over the main window meanwhile is handed once to handle,
    ' queued on its own modal loop. Message boxes are closed and their captions kept in shown.
    Private Shared Function WhileOpen(run As Action, Optional handle As Action(Of Form) = Nothing) As List(Of String)
        ' The timer ticks every 100 ms while a window stays open, so this set is what limits each
        ' window to one handling.
        Dim seen As New HashSet(Of Form)
        Dim shown As New List(Of String)
        ' A Windows Forms timer ticks through the UI thread's message loop, including the modal
        ' loops run() starts. That is how windows are reached while run() is still blocked.
        Using timer As New Windows.Forms.Timer With {.Interval = 100}
            AddHandler timer.Tick, Sub()
                                       ' Copied to a list first, since closing a window changes
                                       ' Application.OpenForms during the loop.
                                       For Each w In Application.OpenForms.Cast(Of Form)().ToList()
                                           If w.Visible AndAlso Not TypeOf w Is MainForm AndAlso seen.Add(w) Then
                                               shown.Add(w.Text)
                                               ' Windows whose type lies in the
                                               ' System.Windows.Forms namespace are closed
                                               ' unhandled, and so is every window when no handle
                                               ' is given. Only the program's own dialog types
                                               ' reach handle.
                                               If w.GetType().Namespace = "System.Windows.Forms" OrElse handle Is Nothing Then
                                                   ' BeginInvoke posts the call, so it runs after the
                                                   ' tick returns, on the window's own loop rather than
                                                   ' inside the timer callback.
                                                   w.BeginInvoke(New Action(AddressOf w.Close))
                                               Else
                                                   w.BeginInvoke(Sub() handle(w))
                                               End If
                                           End If
                                       Next
                                   End Sub
            timer.Start()
            ' run returns only after the modal windows it opened are closed; leaving Using then
            ' stops and disposes the timer.
            run()
        End Using
        ' Captions come in the order the windows were first seen, for example {"Error"} when an
        ' Add is refused with a single message.
        Return shown
    End Function

    ' A button is pressed as a user presses it: on its tab, brought to the front.
    Private Shared Sub Press(form As MainForm, tab As DevExpress.XtraLayout.LayoutControlGroup, button As Button)
        ' Selecting the tab page first matches what a user must do before the button can be
        ' clicked.
        form.tabIEDInfo.SelectedTabPage = tab
        button.PerformClick()
    End Sub

    Private Shared Function Cells(view As GridView, field As String) As List(Of String)
        ' Each row is read through GetRow as a DataRowView, in the view's row order; a view with
        ' no rows gives an empty list.
        Return Enumerable.Range(0, view.RowCount).Select(Function(i) CType(view.GetRow(i), DataRowView)(field).ToString()).ToList()
    End Function

    Private Shared Sub Pick(combo As DevExpress.XtraEditors.ComboBoxEdit, text As String)
        ' First throws when no item's text matches, which fails the test at this step.
        combo.SelectedItem = combo.Properties.Items.Cast(Of Object)().First(Function(o) o.ToString() = text)
    End Sub

    <Fact>
    Public Sub DatasetIsAddedThroughTheCascadeEditedAndRemoved()
        WithTwoIeds(Sub(form, ctrl)
                       ' The dialog's combos cascade: picking the logical node fills the data
                       ' objects, and picking Op fills the attributes. The assert checks the
                       ' attribute list before one is picked.
                       WhileOpen(Sub() Press(form, form.tabDataset, form.btnAddDataset),
                                 Sub(w)
                                     Dim d = CType(w, Dataset)
                                     Pick(d.cboLN, "P49RTDPTTR1")
                                     Pick(d.cboDOName, "Op")
                                     Assert.Contains("general", d.cboDAName.Properties.Items.Cast(Of Object)().Select(Function(o) o.ToString()))
                                     Pick(d.cboDAName, "general")
                                     ' The member is added to the list before the dataset itself
                                     ' is saved.
                                     d.btnAddToList.PerformClick()
                                     d.btnAddDataset.PerformClick()
                                 End Sub)
                       ' The new dataset is expected under the name DataSet01. Its row index is
                       ' looked up rather than assumed.
                       Dim row As Integer = Cells(form.gvDataset, "Name").IndexOf("DataSet01")
                       Assert.True(row >= 0)

                       ' The edit form works on the focused row, so the row is focused before the
                       ' form opens.
                       form.gvDataset.FocusedRowHandle = row
                       WhileOpen(Sub() ctrl.OpenFormForDataset(MainFormController.AddEditMode.Edit),
                                 Sub(w)
                                     Dim d = CType(w, Dataset)
                                     d.txtDatasetDescription.Text = "edited"
                                     d.btnAddDataset.PerformClick()
                                 End Sub)
                       ' Looked up again because saving the edit may rebuild the grid.
                       row = Cells(form.gvDataset, "Name").IndexOf("DataSet01")
                       Assert.Equal("edited", Cells(form.gvDataset, "Description")(row))
                       form.gvDataset.FocusedRowHandle = row
                       ' Focusing the dataset fills the member grid. Its single member carries the
                       ' prefix and attribute picked in the dialog.
                       Assert.Equal({"P49RTD"}, Cells(form.gvFCDA, "Prefix"))
                       Assert.Equal({"general"}, Cells(form.gvFCDA, "DAName"))

                       ' Remove acts on the focused row, which is still DataSet01.
                       Press(form, form.tabDataset, form.btnRemoveDataset)
                       Assert.DoesNotContain("DataSet01", Cells(form.gvDataset, "Name"))
                   End Sub)
    End Sub

    <Fact>
    Public Sub PublishedGooseIsAddedEditedToAnOversizedDatasetShownRedAndRemoved()
        WithTwoIeds(Sub(form, ctrl)
                       ' Pressing Add with no changes saves a control named GCB1.
                       WhileOpen(Sub() Press(form, form.tabPublishedIEDGoose, form.btnAddPublishedGoose), Sub(w) CType(w, PublishedGoose).btnAdd.PerformClick())
                       Dim row As Integer = Cells(form.gvPublishedGoose, "CBName").IndexOf("GCB1")
                       Assert.True(row >= 0)

                       ' Whole nodes (every RTD one, the control and the device node): more than one packet holds.
                       Dim lns = ctrl.GetLogicalNodeDataForLDevice("PRO", SCLManager.IEDType.Workspace, Nothing).Where(Function(ln) ln.Prefix = "P49RTD" OrElse ln.LogicalNodeClass = "GGIO" OrElse ln.LogicalNodeClass = "LPHD")
                       ' Each chosen node becomes one member with functional constraint ST, so
                       ' dataset BIG is built through the controller without the dialog.
                       Assert.True(ctrl.AddDataset(New DatasetData("BIG", "", lns.Select(Function(ln) New DatasetDataDetails("PRO", ln, "", "", "ST")).ToList())))
                       ' Adding BIG may have refreshed the grid, so GCB1's row is found again
                       ' before editing.
                       form.gvPublishedGoose.FocusedRowHandle = Cells(form.gvPublishedGoose, "CBName").IndexOf("GCB1")
                       WhileOpen(Sub() ctrl.OpenFormForGoosePublish(MainFormController.AddEditMode.Edit),
                                 Sub(w)
                                     Dim p = CType(w, PublishedGoose)
                                     Pick(p.cboGSEControlDatSet, "BIG")
                                     p.btnAdd.PerformClick()
                                 End Sub)
                       row = Cells(form.gvPublishedGoose, "CBName").IndexOf("GCB1")
                       Assert.Equal("BIG", Cells(form.gvPublishedGoose, "DataSetName")(row))
                       ' The bounds require Size to exceed SCLManager.MAX_GOOSE_PACKET_SIZE_BYTES
                       ' by at least one byte.
                       Assert.InRange(CInt(Cells(form.gvPublishedGoose, "Size")(row)), SCLManager.MAX_GOOSE_PACKET_SIZE_BYTES + 1, Integer.MaxValue)

                       Dim grid = form.gvPublishedGoose.GridControl
                       Dim colours As New Dictionary(Of Integer, Drawing.Color)
                       ' Each formatting of a Size cell stores that cell's back colour by row
                       ' index; a later formatting of the same row overwrites the entry.
                       AddHandler grid.CellFormatting, Sub(s, e) If grid.Columns(e.ColumnIndex).DataPropertyName = "Size" Then colours(e.RowIndex) = e.CellStyle.BackColor
                       ' Reading a cell's shown value formats it, as painting does.
                       For Each r As DataGridViewRow In grid.Rows
                           ' Every row is formatted once here, so colours holds an entry for each
                           ' row read below.
                           Assert.NotNull(r.Cells.Cast(Of DataGridViewCell)().First(Function(c) c.OwningColumn.DataPropertyName = "Size").FormattedValue)
                       Next
                       Assert.Equal(Drawing.Color.Red, colours(row))
                       ' The template's GOOSE1 control, on its smaller dataset, keeps a colour
                       ' other than red.
                       Assert.NotEqual(Drawing.Color.Red, colours(Cells(form.gvPublishedGoose, "CBName").IndexOf("GOOSE1")))

                       form.gvPublishedGoose.FocusedRowHandle = row
                       ' row still indexes GCB1, and Press removes the focused row.
                       Press(form, form.tabPublishedIEDGoose, form.btnRemovePublishedGoose)
                       Assert.DoesNotContain("GCB1", Cells(form.gvPublishedGoose, "CBName"))
                   End Sub)
    End Sub

    <Fact>
    Public Sub SubscribedGooseFromTheSecondIedIsAddedEditedAndRemoved()
        WithTwoIeds(Sub(form, ctrl)
                       WhileOpen(Sub() Press(form, form.tabSubscribedIEDGoose, form.btnAddGooseSubscribe),
                                 Sub(w)
                                     Dim s = CType(w, SubscribedGoose)
                                     ' The dialog must preselect the other workspace IED as the
                                     ' external source.
                                     Assert.Equal("BE1_11_F1xxx5xx0xxxxx_1", s.cboExtIEDName.SelectedItem.ToString())
                                     s.btnAddSubscribedGoose.PerformClick()
                                 End Sub)
                       Assert.Equal({"BE1_11_F1xxx5xx0xxxxx_1"}, Cells(form.gvSubscribedGooseSourceView, "IEDName"))
                       ' The first row's data tags are kept, to prove that the edit below changes
                       ' them.
                       Dim first As String = Cells(form.gvSubscribedGooseSourceView, "DataTags")(0)

                       form.gvSubscribedGooseSourceView.FocusedRowHandle = 0
                       WhileOpen(Sub() ctrl.OpenFormForGooseSubscribe(MainFormController.AddEditMode.Edit),
                                 Sub(w)
                                     Dim s = CType(w, SubscribedGoose)
                                     ' Choosing the second entry changes the subscribed tag, as
                                     ' the later assert checks.
                                     s.cboExtDataTags.SelectedIndex = 1
                                     s.btnAddSubscribedGoose.PerformClick()
                                 End Sub)
                       ' Still one row: the edit replaced the subscription rather than adding
                       ' another.
                       Assert.Equal(1, form.gvSubscribedGooseSourceView.RowCount)
                       Assert.NotEqual(first, Cells(form.gvSubscribedGooseSourceView, "DataTags")(0))

                       form.gvSubscribedGooseSourceView.FocusedRowHandle = 0
                       Press(form, form.tabSubscribedIEDGoose, form.btnRemoveGooseSubscribe)
                       Assert.Equal(0, form.gvSubscribedGooseSourceView.RowCount)
                   End Sub)
    End Sub

    <Fact>
    Public Sub ReportControlIsAddedRenamedAndRemoved()
        WithTwoIeds(Sub(form, ctrl)
                       WhileOpen(Sub() Press(form, form.tabReportControl, form.btnAddReportControl), Sub(w) CType(w, ReportControl).btnAddReportControl.PerformClick())
                       ' The report ID joins the IED name, the PRO device, "/LLN0$" and the
                       ' control name; the default control name is brcb1.
                       Assert.Equal({"BE1_11_F1xxx5xx0xxxxxPRO/LLN0$brcb1"}, Cells(form.gvReportControls, "ReportID"))

                       form.gvReportControls.FocusedRowHandle = 0
                       WhileOpen(Sub() ctrl.OpenFormForReportControl(MainFormController.AddEditMode.Edit),
                                 Sub(w)
                                     Dim r = CType(w, ReportControl)
                                     r.txtName.Text = "rpt7"
                                     r.btnAddReportControl.PerformClick()
                                 End Sub)
                       ' Renaming to rpt7 changes only the last part of the ID: $brcb1 becomes
                       ' $rpt7.
                       Assert.Equal({"BE1_11_F1xxx5xx0xxxxxPRO/LLN0$rpt7"}, Cells(form.gvReportControls, "ReportID"))

                       form.gvReportControls.FocusedRowHandle = 0
                       Press(form, form.tabReportControl, form.btnRemoveReportControl)
                       ' Removing the only report control empties the grid.
                       Assert.Equal(0, form.gvReportControls.RowCount)
                   End Sub)
    End Sub

    <Fact>
    Public Sub DeadbandsOfOneDoAreAppliedThenUpdated()
        WithTwoIeds(Sub(form, ctrl)
                       ' The first logical node with deadbands is focused, since the edit dialog
                       ' opens for the focused row.
                       form.gvLNwithDeadbands.FocusedRowHandle = 0
                       WhileOpen(Sub() Press(form, form.tabDeadbands, form.btnEditDeadbands),
                                 Sub(w)
                                     Dim d = CType(w, Deadband)
                                     ' Only data object SeqV gets 2500. btnSetValue assigns it in
                                     ' the dialog and btnUpdateDB writes it back.
                                     Pick(d.cboDO, "SeqV")
                                     d.spnDBValue.Value = 2500
                                     d.btnSetValue.PerformClick()
                                     d.btnUpdateDB.PerformClick()
                                 End Sub)
                       Dim values = Cells(form.gvDeadbandDetails, "Value")
                       Dim dos = Cells(form.gvDeadbandDetails, "DOName")
                       ' Every other data object must still show 1000, which proves the update
                       ' touched only the SeqV rows.
                       Assert.All(Enumerable.Range(0, dos.Count), Sub(i) Assert.Equal(If(dos(i) = "SeqV", "2500", "1000"), values(i)))
                   End Sub)
    End Sub

    <Fact>
    Public Sub AddTellsTheMaximumInsteadOfOpeningTheDialog()
        WithTwoIeds(Sub(form, ctrl)
                       Dim ln = ctrl.GetLogicalNodeDataForLDevice("PRO", SCLManager.IEDType.Workspace, Nothing).First(Function(l) l.Prefix = "P49RTD")
                       ' The count includes the datasets the template brings. Each new one is
                       ' named DS plus the current row count, so names do not repeat.
                       While Cells(form.gvDataset, "Name").Count < 12
                           ctrl.AddDataset(New DatasetData("DS" & form.gvDataset.RowCount, "", New List(Of DatasetDataDetails) From {New DatasetDataDetails("PRO", ln, "", "", "ST")}))
                       End While
                       ' At 12 datasets, Add shows a single window captioned "Error" instead of
                       ' the dataset dialog.
                       Assert.Equal({"Error"}, WhileOpen(Sub() Press(form, form.tabDataset, form.btnAddDataset)))

                       While form.gvPublishedGoose.RowCount < 4
                           ' Published controls go in through the controller, each named G plus
                           ' the current row count, until there are 4.
                           ctrl.AddGoosePublish(New GoosePublishData("G" & form.gvPublishedGoose.RowCount, "GOOSEDS", "1", "0001", "G", "01-0C-CD-01-00-01", "0", "4", Nothing, 1000D), -1)
                       End While
                       ' At 4 published controls, Add is refused the same way.
                       Assert.Equal({"Error"}, WhileOpen(Sub() Press(form, form.tabPublishedIEDGoose, form.btnAddPublishedGoose)))

                       While form.gvReportControls.RowCount < 8
                           ' Report controls go through the dialog, each accepted with its
                           ' defaults, until there are 8.
                           WhileOpen(Sub() Press(form, form.tabReportControl, form.btnAddReportControl), Sub(w) CType(w, ReportControl).btnAddReportControl.PerformClick())
                       End While
                       Assert.Equal({"Error"}, WhileOpen(Sub() Press(form, form.tabReportControl, form.btnAddReportControl)))

                       ' Twenty subscriptions, each to its own internal address (one address takes one).
                       Dim addresses = Enumerable.Range(1, 14).Select(Function(i) "P49RTDPTTR" & i & "$ST$Op$general").Concat(
                           {"CTLGGIO1$CO$SPCSO1$Oper$ctlVal", "CTLGGIO1$CO$SPCSO2$Oper$ctlVal", "CTLGGIO1$ST$SPCSO1$stVal", "CTLGGIO1$ST$SPCSO2$stVal", "LPHD1$ST$PhyHealth$stVal", "LPHD1$ST$Proxy$stVal"})
                       form.tabIEDInfo.SelectedTabPage = form.tabSubscribedIEDGoose
                       ' Every subscription uses this same source tag, SPCSO1 stVal of CTLGGIO1,
                       ' published by GOOSE1 of the other IED.
                       Dim tag As New DataTags(ctrl.GetLogicalNodeDataForLDevice("PRO", SCLManager.IEDType.Workspace, Nothing).First(Function(l) l.ToString() = "CTLGGIO1"), "SPCSO1", "stVal")
                       ' Wrapped in WhileOpen with no handle, so any window the additions raise is
                       ' closed at once.
                       WhileOpen(Sub()
                                     For Each address In addresses
                                         ctrl.AddGooseSubscribe(New GooseSubscribeData(New SubscribeSource("BE1_11_F1xxx5xx0xxxxx_1", "PRO", "GOOSE1", "GOOSEDS", tag),
                                                                                       New SubscribeDestination("BE1_11_F1xxx5xx0xxxxx", "PRO", address)))
                                     Next
                                 End Sub)
                       Assert.Equal(20, form.gvSubscribedGooseSourceView.RowCount)
                       ' At 20 subscriptions Add is refused with "Error", as on the other tabs.
                       Assert.Equal({"Error"}, WhileOpen(Sub() Press(form, form.tabSubscribedIEDGoose, form.btnAddGooseSubscribe)))
                   End Sub)
    End Sub

    <Fact>
    Public Sub DuplicateNamesAndBlankDatasetsAreRefusedAndTheDialogStaysOpen()
        WithTwoIeds(Sub(form, ctrl)
                       ' Once the refusal is answered and the dialog's loop has run on, it must still be open to be cancelled.
                       Dim stillOpen As New List(Of Boolean)
                       Dim cancelIfOpen = Sub(w As Form, cancel As Button)
                                              ' A fresh timer per dialog, started from the
                                              ' handler, so it first ticks after the refusal
                                              ' message has been shown and closed.
                                              Dim timer As New Windows.Forms.Timer With {.Interval = 100}
                                              AddHandler timer.Tick, Sub()
                                                                         ' Disposed on its first tick, so each dialog is
                                                                         ' checked exactly once.
                                                                         timer.Dispose()
                                                                         stillOpen.Add(w.Visible)
                                                                         ' Cancelling closes the dialog, so the WhileOpen
                                                                         ' around it can return.
                                                                         If w.Visible Then cancel.PerformClick()
                                                                     End Sub
                                              timer.Start()
                                          End Sub
                       Dim refusals = WhileOpen(Sub() Press(form, form.tabDataset, form.btnAddDataset),
                                                Sub(w)
                                                    Dim d = CType(w, Dataset)
                                                    ' GOOSEDS already names a dataset of this IED, so
                                                    ' the save below must be refused.
                                                    d.txtDatasetName.Text = "GOOSEDS"
                                                    d.btnAddToList.PerformClick()
                                                    d.btnAddDataset.PerformClick()
                                                    cancelIfOpen(d, d.btnCancel)
                                                End Sub)
                       refusals.AddRange(WhileOpen(Sub() Press(form, form.tabPublishedIEDGoose, form.btnAddPublishedGoose),
                                                   Sub(w)
                                                       Dim p = CType(w, PublishedGoose)
                                                       ' GOOSE1 is already a published control, so this
                                                       ' name collides.
                                                       p.txtGSEControlName.Text = "GOOSE1"
                                                       p.btnAdd.PerformClick()
                                                       cancelIfOpen(p, p.btnCancel)
                                                   End Sub))
                       ' A first report control is added under the default name brcb1, so the next
                       ' Add with that name collides.
                       WhileOpen(Sub() Press(form, form.tabReportControl, form.btnAddReportControl), Sub(w) CType(w, ReportControl).btnAddReportControl.PerformClick())
                       refusals.AddRange(WhileOpen(Sub() Press(form, form.tabReportControl, form.btnAddReportControl),
                                                   Sub(w)
                                                       Dim r = CType(w, ReportControl)
                                                       r.txtName.Text = "brcb1"
                                                       r.btnAddReportControl.PerformClick()
                                                       cancelIfOpen(r, r.btnCancel)
                                                   End Sub))
                       ' For each Add, the dialog's caption is seen first and then the refusal's;
                       ' WhileOpen records both.
                       Assert.Equal({"Add New Dataset", "Dataset Name Error", "Add New Published GOOSE", "GOOSE Control Name Error",
                                     "Add New Report Control", "Report Control Name Error"}, refusals)
                       Assert.Equal({True, True, True}, stillOpen)
                       ' There is still exactly one GOOSEDS, so the refused duplicate was not
                       ' saved.
                       Assert.Single(Cells(form.gvDataset, "Name").Where(Function(n) n = "GOOSEDS"))
                       Assert.Equal({"GOOSE1"}, Cells(form.gvPublishedGoose, "CBName"))
                       Assert.Equal({"brcb1"}, Cells(form.gvReportControls, "Name"))

                       ' With every dataset removed, both dialogs open with an empty Dataset and refuse Add as blank.
                       For Each removal In {(form.gvReportControls, form.tabReportControl, form.btnRemoveReportControl),
                                            (form.gvPublishedGoose, form.tabPublishedIEDGoose, form.btnRemovePublishedGoose),
                                            (form.gvDataset, form.tabDataset, form.btnRemoveDataset)}
                           ' Runs until the grid is empty; row 0 is focused each time, since the
                           ' previous row is gone.
                           While removal.Item1.RowCount > 0
                               removal.Item1.FocusedRowHandle = 0
                               Press(form, removal.Item2, removal.Item3)
                           End While
                       Next
                       ' With no dataset left, Add on either dialog must answer with a "Missing
                       ' Field" refusal.
                       refusals = WhileOpen(Sub() Press(form, form.tabPublishedIEDGoose, form.btnAddPublishedGoose),
                                            Sub(w)
                                                Dim p = CType(w, PublishedGoose)
                                                p.btnAdd.PerformClick()
                                                cancelIfOpen(p, p.btnCancel)
                                            End Sub)
                       refusals.AddRange(WhileOpen(Sub() Press(form, form.tabReportControl, form.btnAddReportControl),
                                                   Sub(w)
                                                       Dim r = CType(w, ReportControl)
                                                       r.btnAddReportControl.PerformClick()
                                                       cancelIfOpen(r, r.btnCancel)
                                                   End Sub))
                       Assert.Equal({"Add New Published GOOSE", "Missing Field", "Add New Report Control", "Missing Field"}, refusals)
                       ' stillOpen spans both rounds: three entries from before and two from here.
                       Assert.Equal({True, True, True, True, True}, stillOpen)
                   End Sub)
    End Sub
End Class
