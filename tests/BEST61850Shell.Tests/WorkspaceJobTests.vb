Imports System.Reflection
Imports Basler.BEST61850.Logic
Imports DevExpress.XtraTreeList.Nodes

' The workspace jobs of the main window, run through its controller. Windows need a display:
' run under xvfb-run. Prompts and file dialogs are answered by clicking their own buttons.
Public Class WorkspaceJobTests

    Private Shared ReadOnly Data As String = AppDomain.CurrentDomain.BaseDirectory

    ''' <summary>
    ''' Arms the Open dialog with the file before calling OpenSCL, because OpenSCL only returns once
    ''' that dialog is closed. Returns the node OpenSCL gives back, which is Nothing when an
    ''' overwrite prompt is declined.
    ''' </summary>
    Private Shared Function AddSCL(controller As BEST61850Shell.MainFormController, name As String) As TreeListNode
        Answer("Open", "Open", Path.Combine(Data, name))
        Return controller.OpenSCL()
    End Function

    ''' <summary>
    ''' Joins the first-column values of the children of the workspace tree's first root node, in
    ''' tree order, so an empty workspace gives "".
    ''' </summary>
    Private Shared Function WorkspaceNames(form As BEST61850Shell.MainForm) As String
        Return String.Join(",", Names(form.uiWorkSpaceTreeList.Nodes(0).Nodes))
    End Function

    ' A point inside the row of the named node, in the tree's own coordinates.
    Private Shared Function RowOf(tree As DevExpress.XtraTreeList.TreeList, name As String) As Point
        ' Probes x = 40 at y = 0, 2, 4 … 198 and takes the first point whose hit test lands on a
        ' node whose first column equals name. First throws InvalidOperationException when no such
        ' row lies within those 200 pixels.
        Return Enumerable.Range(0, 100).Select(Function(i) New Point(40, i * 2)).First(Function(p) tree.CalcHitInfo(p).Node IsNot Nothing AndAlso tree.CalcHitInfo(p).Node.GetValue(0).ToString() = name)
    End Function

    ''' <summary>
    ''' Loose CIDs show under their IED name, so BE1-11.icd appears as TEMPLATE, and an SCD adds one
    ''' node for each IED it holds.
    ''' </summary>
    <Fact>
    Public Sub AddsCidIcdAndScdWithTheOverwritePrompts()
        WithMainForm(Sub(form, controller)
                         AddSCL(controller, "REL1.cid")
                         AddSCL(controller, "BE1-11.icd")
                         ' The SCD holds REL1 again and REL2: declining the overwrite adds neither.
                         Answer("Some CIDs Already Exist", "No")
                         AddSCL(controller, "Station.scd")
                         ' After No the workspace is exactly as before: the two loose files, in
                         ' the order they were added.
                         Assert.Equal("REL1,TEMPLATE", WorkspaceNames(form))
                         Answer("Some CIDs Already Exist", "Yes")
                         AddSCL(controller, "Station.scd")
                         ' With Yes the old REL1 node goes, and both IEDs of the SCD are appended
                         ' after TEMPLATE.
                         Assert.Equal("TEMPLATE,REL1,REL2", WorkspaceNames(form))
                         ' One CID of a name already there: a declined overwrite keeps the one there.
                         Answer("CID Name Already Exists", "No")
                         Assert.Null(AddSCL(controller, "REL1.cid"))
                         Assert.Equal("TEMPLATE,REL1,REL2", WorkspaceNames(form))
                         ' Still true from the earlier successful adds, not from the declined one.
                         Assert.True(controller.WorkspaceChanged)
                     End Sub)
    End Sub

    <Fact>
    Public Sub SavesOpensAndRenewsTheWorkspace()
        ' A fresh GUID name keeps runs from colliding. The file is deleted only after WithMainForm
        ' has returned.
        Dim saved As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".b6w")
        WithMainForm(Sub(form, controller)
                         AddSCL(controller, "Station.scd")
                         Answer("Save As", "Save", saved)
                         ' With True the Save As dialog is shown, which is why an answer is armed.
                         ' The reopen loop in the drag test passes False and arms nothing.
                         Assert.True(controller.SaveWorkspace(True))
                         ' The workspace tab takes the saved file's name.
                         Assert.Equal(Path.GetFileName(saved), form.tabWorkSpace.TabPages(0).Text)

                         ' Ctrl+S writes to the same file without a dialog.
                         controller.WorkspaceChanged = True
                         ' OnKeyDown is Protected on Control, so it is reached through reflection
                         ' to deliver Ctrl+S to the form's own key handling. The cleared
                         ' WorkspaceChanged flag is the proof that the save ran.
                         GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {New KeyEventArgs(Keys.Control Or Keys.S)})
                         Assert.False(controller.WorkspaceChanged)

                         ' New on a changed workspace asks first: Cancel keeps it, No drops it.
                         controller.WorkspaceChanged = True
                         Answer("Workspace Changed", "Cancel")
                         controller.CreateNewWorkspace(True)
                         ' Cancel aborts the New, so the two IEDs from Station.scd are still
                         ' listed.
                         Assert.Equal("REL1,REL2", WorkspaceNames(form))
                         Answer("Workspace Changed", "No")
                         controller.CreateNewWorkspace(True)
                         ' No discards without saving, leaving an empty root and an Untitled tab.
                         Assert.Equal("", WorkspaceNames(form))
                         Assert.Equal("Untitled", form.tabWorkSpace.TabPages(0).Text)

                         Answer("Open", "Open", saved)
                         controller.OpenWorkspaceDialog()
                         ' Reading the saved file back gives the same two IEDs, and the tab takes
                         ' the file name again.
                         Assert.Equal("REL1,REL2", WorkspaceNames(form))
                         Assert.Equal(Path.GetFileName(saved), form.tabWorkSpace.TabPages(0).Text)
                     End Sub)
        File.Delete(saved)
    End Sub

    <Fact>
    Public Sub MissingExternalReferencesAddsTheSubscribedIed()
        WithMainForm(Sub(form, controller)
                         ' The subscriber is addressed by the name in its node's first column,
                         ' which the refresh call takes as its key.
                         Dim subscriber As String = AddSCL(controller, "Sub1.cid").GetValue(0).ToString()
                         ' Cancel leaves the reference missing.
                         Answer("Missing External References", "Cancel")
                         ' NA is the outcome when the missing-reference prompt is cancelled. The
                         ' workspace gains nothing.
                         Assert.Equal(BEST61850Shell.MainFormController.Validated.NA, controller.RefreshPrivateSectionForCID(subscriber, Nothing))
                         Assert.DoesNotContain("REL1", WorkspaceNames(form))

                         ' Add SCL picks the publisher's CID, Continue adds it, and the pass is retried.
                         Dim timer As New System.Windows.Forms.Timer With {.Interval = 100}
                         ' RefreshPrivateSectionForCID blocks while the PrivateNotValidForm is
                         ' open. A Windows Forms timer still ticks on the UI thread during that
                         ' modal loop, so every 100 ms it checks whether the form is up. On the
                         ' first tick that finds the form, it disposes itself so it acts only
                         ' once.
                         AddHandler timer.Tick, Sub()
                                                    If Not Application.OpenForms.OfType(Of BEST61850Shell.PrivateNotValidForm)().Any() Then Return
                                                    timer.Dispose()
                                                    ' Both answers are armed before Add SCL is pressed,
                                                    ' because pressing it opens the Open dialog straight
                                                    ' away.
                                                    Answer("Open", "Open", Path.Combine(Data, "REL1.cid"))
                                                    Answer("Missing External References", "Continue")
                                                    Press(Application.OpenForms.OfType(Of BEST61850Shell.PrivateNotValidForm)().First(), "Add SCL")
                                                End Sub
                         timer.Start()
                         ' Retry means a CID was added and the caller should run the pass again.
                         Assert.Equal(BEST61850Shell.MainFormController.Validated.Retry, controller.RefreshPrivateSectionForCID(subscriber, Nothing))
                         ' The publisher REL1 is appended after the subscriber.
                         Assert.Equal(subscriber & ",REL1", WorkspaceNames(form))
                         ' The second pass finds the reference resolved and returns Yes.
                         Assert.Equal(BEST61850Shell.MainFormController.Validated.Yes, controller.RefreshPrivateSectionForCID(subscriber, Nothing))
                     End Sub)
    End Sub

    <Fact>
    Public Sub FileViewerShowsTheCidAndSaveCidWritesIt()
        Dim saved As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".cid")
        WithMainForm(Sub(form, controller)
                         Dim node As TreeListNode = AddSCL(controller, "REL1.cid")
                         ' Focusing a workspace node loads that CID's XML into tlstXmlFileView,
                         ' whose root row is the SCL element.
                         form.uiWorkSpaceTreeList.FocusedNode = node
                         Dim root As TreeListNode = form.tlstXmlFileView.Nodes(0)
                         Assert.Equal("SCL", root.GetValue("Name"))
                         ' Finds the IED element among the root's children by the Name column.
                         ' First throws if there is none.
                         Dim ied As TreeListNode = root.Nodes.Cast(Of TreeListNode)().First(Function(n) n.GetValue("Name").ToString() = "IED")
                         form.tlstXmlFileView.FocusedNode = ied
                         ' Focusing an XML row fills dgvAttributes with a DataTable, where column
                         ' 0 is the attribute name and column 1 its value.
                         Dim attributes As DataTable = CType(form.dgvAttributes.DataSource, DataTable)
                         Assert.Contains(attributes.Rows.Cast(Of DataRow)(), Function(r) r(0).ToString() = "name" AndAlso r(1).ToString() = "REL1")
                         ' Another IED shows its own tree, and the attributes of that tree's first node.
                         form.uiWorkSpaceTreeList.FocusedNode = AddSCL(controller, "BE1-11.icd")
                         ' Switching IEDs refocuses the first node of the new tree, so the grid
                         ' shows that node's attributes and not the IED row chosen before.
                         Assert.Same(form.tlstXmlFileView.Nodes(0), form.tlstXmlFileView.FocusedNode)
                         Assert.DoesNotContain(CType(form.dgvAttributes.DataSource, DataTable).Rows.Cast(Of DataRow)(), Function(r) r(1).ToString() = "REL1")
                         form.uiWorkSpaceTreeList.FocusedNode = node

                         Answer("Save As", "Save", saved)
                         ' Exports the focused workspace CID through the Save As dialog to the
                         ' temp file.
                         controller.ExportCurrentNode(node, SCLManager.IEDType.Workspace, SCLManager.TemplateType.None)
                         ' Single checks that the written file holds exactly one CID and that it
                         ' is REL1.
                         Assert.Equal("REL1", controller.SCLManager.GetCIDNamesFromFile(saved).Single())
                     End Sub)
        File.Delete(saved)
    End Sub

    <Fact>
    Public Sub RemovesCidAndScdAndRefreshesTheTree()
        Dim saved As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".b6w")
        ' Builds the workspace file directly through a standalone SCLManager, so the window only
        ' has to open it.
        Dim mgr As New SCLManager(BEST61850Shell.App.Instance)
        Assert.NotNull(mgr.SetWorkspaceSCD(Path.Combine(Data, "Station.scd")))
        mgr.SetWorkspaceCID(Path.Combine(Data, "REL1.cid"))
        ' An empty position list leaves the order to the manager. When opened, the loose REL1 is
        ' listed before the Station SCD.
        Assert.True(mgr.SaveWorkspace(saved, New List(Of TreeNodePosition)))
        WithMainForm(Sub(form, controller)
                         controller.OpenWorkspace(saved, False)
                         Assert.Equal("REL1,Station", WorkspaceNames(form))
                         ' The second root child is the SCD header, and its two children are the
                         ' IEDs it holds.
                         Dim scd As TreeListNode = form.uiWorkSpaceTreeList.Nodes(0).Nodes(1)
                         Assert.Equal(2, scd.Nodes.Count)

                         ' Delete on the SCD asks first; No keeps it.
                         Answer("Remove Workspace SCD", "No")
                         controller.RemoveWorkspaceNode(scd)
                         Assert.Equal("REL1,Station", WorkspaceNames(form))
                         ' A right click on the SCD opens the SCD menu, whose Remove asks again.
                         Dim at As Point = RowOf(form.uiWorkSpaceTreeList, "Station")
                         controller.WorkspaceMouseClick(New MouseEventArgs(MouseButtons.Right, 1, at.X, at.Y, 0))
                         ' cmWorkspaceSCD is not itself a ContextMenuStrip. Its non-public Strip
                         ' property is read through reflection to reach the strip that was shown.
                         Dim menu = CType(form.cmWorkspaceSCD.GetType().GetProperty("Strip", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form.cmWorkspaceSCD), ContextMenuStrip)
                         Assert.True(menu.Visible)
                         Answer("Remove Workspace SCD", "Yes")
                         ' The first item of the SCD menu is the Remove entry.
                         menu.Items(0).PerformClick()
                         Assert.Equal("REL1", WorkspaceNames(form))
                         Assert.False(controller.SCLManager.WorkspaceSCDExists("Station"))
                         Assert.True(controller.WorkspaceChanged)

                         ' Refresh Tree drops a node the workspace no longer holds and adds one it gained.
                         controller.SCLManager.RemoveCID("REL1", Nothing, SCLManager.IEDType.Workspace)
                         controller.SCLManager.SetWorkspaceCID(Path.Combine(Data, "BE1-11.icd"))
                         controller.RefreshWorkspaceNodes()
                         ' REL1 is dropped and BE1-11.icd shows up under its IED name, TEMPLATE.
                         Assert.Equal("TEMPLATE", WorkspaceNames(form))

                         Answer("Remove Workspace CID", "Yes")
                         ' With True the removal asks first, answered by the armed Yes.
                         controller.RemoveWorkspaceCID(form.uiWorkSpaceTreeList.Nodes(0).Nodes(0), True)
                         Assert.Equal("", WorkspaceNames(form))
                         ' The CID is gone from the manager, not only from the tree.
                         Assert.False(controller.SCLManager.CheckWorkspaceForCID("TEMPLATE"))
                     End Sub)
        File.Delete(saved)
    End Sub

    <Fact>
    Public Sub DraggingANodeMovesItAndTheSavedOrderFollows()
        Dim saved As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".b6w")
        WithMainForm(Sub(form, controller)
                         AddSCL(controller, "Station.scd")
                         Dim tree = form.uiWorkSpaceTreeList
                         ' The drag start stays in tree coordinates for MouseDown. The drop point
                         ' is converted to screen coordinates, because DragEventArgs carries
                         ' screen positions.
                         Dim from As Point = RowOf(tree, "REL2"), dropAt As Point = tree.PointToScreen(RowOf(tree, "REL1"))
                         ' MouseDown records which node is being dragged, so it must come before
                         ' MoveWorkspaceNode.
                         controller.WorkspaceMouseDown(New MouseEventArgs(MouseButtons.Left, 1, from.X, from.Y, 0))
                         controller.MoveWorkspaceNode(tree, New DragEventArgs(New DataObject("x"), 0, dropAt.X, dropAt.Y, DragDropEffects.All, DragDropEffects.Move))
                         ' REL2 dropped on REL1's row ends up just before it.
                         Assert.Equal("REL2,REL1", WorkspaceNames(form))
                         Assert.True(controller.WorkspaceChanged)

                         Answer("Save As", "Save", saved)
                         Assert.True(controller.SaveWorkspace(True))
                         controller.OpenWorkspace(saved, False)
                         ' The saved position list restores the moved order on reopen.
                         Assert.Equal("REL2,REL1", WorkspaceNames(form))

                         ' An SCD header moves with the CIDs under it.
                         Dim mgr As New SCLManager(BEST61850Shell.App.Instance)
                         mgr.SetWorkspaceCID(Path.Combine(Data, "REL1.cid"))
                         Assert.NotNull(mgr.SetWorkspaceSCD(Path.Combine(Data, "Station.scd")))
                         Assert.True(mgr.SaveWorkspace(saved, New List(Of TreeNodePosition)))
                         controller.OpenWorkspace(saved, False)
                         Assert.Equal("REL1,Station", WorkspaceNames(form))
                         Dim scdAt As Point = RowOf(tree, "Station")
                         controller.WorkspaceMouseDown(New MouseEventArgs(MouseButtons.Left, 1, scdAt.X, scdAt.Y, 0))
                         dropAt = tree.PointToScreen(RowOf(tree, "REL1"))
                         ' A header moved without its CIDs is read as a CID, and the error box says so.
                         Answer("Error", "OK")
                         controller.MoveWorkspaceNode(tree, New DragEventArgs(New DataObject("x"), 0, dropAt.X, dropAt.Y, DragDropEffects.All, DragDropEffects.Move))
                         ' The first pass checks the live tree. The second checks the tree after a
                         ' plain save to the same file and a reopen, covering the order of the
                         ' SCD's children as well.
                         For Each reopen As Boolean In {False, True}
                             If reopen Then
                                 Assert.True(controller.SaveWorkspace(False))
                                 controller.OpenWorkspace(saved, False)
                             End If
                             Assert.Equal("Station,REL1", WorkspaceNames(form))
                             Assert.Equal("REL1,REL2", String.Join(",", Names(tree.Nodes(0).Nodes(0).Nodes)))
                         Next
                     End Sub)
        File.Delete(saved)
    End Sub
End Class
