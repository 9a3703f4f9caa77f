Imports System.Reflection
Imports Basler.BEST61850.Logic
Imports Basler.Utilities
Imports DevExpress.XtraBars

' Tools, View, Help and the Status panel. Windows need a display: run under xvfb-run.
Public Class ToolsJobTests

    ' The main menu item at the path of captions, as a user picks it.
    Private Shared Function MenuItem(form As Form, ParamArray path As String()) As ToolStripMenuItem
        ' Walks the captions one menu level at a time, ignoring "&" mnemonics. First throws if any
        ' caption along the path is missing.
        Dim items As ToolStripItemCollection = form.MainMenuStrip.Items
        Dim item As ToolStripMenuItem = Nothing
        For Each caption In path
            item = items.OfType(Of ToolStripMenuItem)().First(Function(i) i.Text.Replace("&", "") = caption)
            items = item.DropDownItems
        Next
        Return item
    End Function

    <Fact>
    Public Sub CompareDifferencesShowOnlyTheChangedRowsAndTheirParents()
        Dim mgr As New SCLManager(BEST61850Shell.App.Instance)
        Dim icd As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BE1-11.icd")
        Dim workspaceIED As EasyIED = mgr.SetWorkspaceCID(icd).Single()
        Dim changed As String = Path.GetTempFileName()
        ' Only the IP parameter's text changes in the temporary copy, so exactly one value differs
        ' between the two IEDs.
        File.WriteAllText(changed, File.ReadAllText(icd).Replace("<P type=""IP"">127.0.0.1</P>", "<P type=""IP"">127.0.0.2</P>"))
        Dim fileIED As EasyIED = mgr.GetEasyIEDFromSCL(mgr.GetSCL(changed))
        ' The file is deleted once it has been parsed. Only its path string is used after this.
        File.Delete(changed)
        OnStaThread(Sub()
                        Using compare As New BEST61850Shell.FileCompare()
                            compare.Init("Workspace", workspaceIED, changed, fileIED)
                            compare.uiCompareList.ExpandAll()
                            ' Counts the rows with everything expanded, so the count can be
                            ' checked again after switching back to Show All.
                            Dim all As Integer = compare.uiCompareList.VisibleNodesCount
                            compare.uiShowDiffsRB.Checked = True
                            ' Device Info and its IP Address row.
                            Assert.Equal(2, compare.uiCompareList.VisibleNodesCount)
                            Assert.Equal("Differences: 2", compare.uiDiffLabel.Text)
                            ' Visible row 1 is the changed child under Device Info. Column 2 holds
                            ' the value from the file side.
                            Assert.Equal("IP Address: 127.0.0.2", compare.uiCompareList.GetNodeByVisibleIndex(1).GetValue(2))
                            compare.uiShowAllRB.Checked = True
                            Assert.Equal(all, compare.uiCompareList.VisibleNodesCount)
                        End Using
                    End Sub)
    End Sub

    <Fact>
    Public Sub ClosingTheEventLogUnchecksItsMenuItem()
        WithMainForm(Sub(form, controller)
                         form.uiToolsViewEventLog.PerformClick()
                         ' Single requires exactly one event log viewer to be open after the
                         ' click.
                         Dim viewer As EventLogView = Application.OpenForms.OfType(Of EventLogView)().Single()
                         viewer.Close()
                         Assert.False(form.uiToolsViewEventLog.Checked)
                         Assert.Empty(Application.OpenForms.OfType(Of EventLogView)())
                     End Sub, close:=True)
    End Sub

    <Fact>
    Public Sub PanelCloseBoxUnchecksTheViewItemWhichShowsItAgainAsDefaultLayoutDoes()
        WithMainForm(Sub(form, controller)
                         form.uiStatusPanel.HideImmediately() ' what its close box does
                         Assert.False(form.uiViewStatus.Checked)
                         ' Picking View > Status is expected to both check the item and show the
                         ' panel again.
                         MenuItem(form, "View", "Status").PerformClick()
                         Assert.Equal(DevExpress.XtraBars.Docking.DockVisibility.Visible, form.uiStatusPanel.Visibility)
                         Assert.True(form.uiStatusPanel.Visible)

                         ' Default Layout shows and sizes the panels as its layout file says.
                         form.uiWorkSpacePanel.HideImmediately()
                         ' The panel sizes are changed away from the layout's values, so the {218,
                         ' 159} check can only pass if Default Layout resets them.
                         form.uiStatusPanel.Height = 40
                         MenuItem(form, "View", "Default Layout").PerformClick()
                         Assert.True(form.uiViewWorkSpace.Checked)
                         Assert.Equal({218, 159}, {form.uiWorkSpacePanel.Width, form.uiStatusPanel.Height})
                     End Sub, close:=True)
    End Sub

    <Fact>
    Public Sub UpdaterFindingANewerVersionShowsTheUpdateItem()
        WithMainForm(Sub(form, controller)
                         ' The update item starts hidden and only shows once the updater reports a
                         ' newer version.
                         Assert.Equal(BarItemVisibility.Never, form.uiInternalUpdateAvailable.Visibility)
                         ' What the updater calls when its feed names a newer version than the program's.
                         Basler.SparkleDotNET.SUUpdater.SharedUpdater().IntUpdateFoundDelegate.Invoke()
                         Assert.Equal(BarItemVisibility.Always, form.uiInternalUpdateAvailable.Visibility)
                     End Sub, close:=True)
    End Sub

    <Fact>
    Public Sub DevGestureShowsTheDevTabAndClearEmptiesBothLogs()
        WithMainForm(Sub(form, controller)
                         ' OnDragDrop is protected, so it is invoked through reflection on the
                         ' events tab with a chosen key state. In KeyState, 4 is Shift and 8 is
                         ' Ctrl, so only 12 should reveal the dev page.
                         Dim drop = Sub(keyState As Integer) GetType(Control).GetMethod("OnDragDrop", BindingFlags.NonPublic Or BindingFlags.Instance) _
                             .Invoke(form.tabEvents, {New DragEventArgs(New DataObject("Test"), keyState, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)})
                         drop(4) ' Shift alone
                         Assert.False(form.pgDev.PageVisible)
                         drop(12) ' Ctrl+Shift
                         Assert.True(form.pgDev.PageVisible)
                         form.txtLog.AppendText("log")
                         form.txtDev.AppendText("dev")
                         ' The first context-menu item of each log box is expected to clear it.
                         ' The concatenation is empty only if both boxes were cleared.
                         form.txtLog.ContextMenuStrip.Items(0).PerformClick()
                         form.txtDev.ContextMenuStrip.Items(0).PerformClick()
                         Assert.Equal("", form.txtLog.Text & form.txtDev.Text)
                     End Sub, close:=True)
    End Sub
End Class
