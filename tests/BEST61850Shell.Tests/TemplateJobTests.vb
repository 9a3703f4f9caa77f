Imports System.Xml
Imports Basler.BEST61850.Logic
Imports BEST61850Shell
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes

' The template, device info and validation jobs, run through the main form's controller and the
' program's own dialogs (answered as a user would). Windows need a display: run under xvfb-run.
Public Class TemplateJobTests

    ' Answers the modal dialogs opened on this thread: a dialog of a type given to Answer gets the
    ' next answer for that type; any other (a message box) gets Yes or OK.
    Private NotInheritable Class Dialogs
        Implements IDisposable
        ''' <summary>
        ''' A Windows Forms timer ticks on the thread that creates it. Dialogs must therefore be
        ''' made on the UI thread whose dialogs it answers.
        ''' </summary>
        Private ReadOnly _timer As New Windows.Forms.Timer With {.Interval = 100}
        ''' <summary>
        ''' Each dialog type has its own FIFO queue: the first dialog of a type gets the first
        ''' queued action, the next dialog the next action.
        ''' </summary>
        Private ReadOnly _answers As New Dictionary(Of Type, Queue(Of Action(Of Form)))
        ''' <summary>
        ''' Dialogs that already got an answer. A dialog that stays open after refusing an answer is
        ''' not answered twice by the timer; its own answer action must handle any retry.
        ''' </summary>
        Private ReadOnly _seen As New HashSet(Of Form)
        ''' <summary>
        ''' Holds the first exception thrown by any answer. WithMainForm rethrows it once the job
        ''' has finished.
        ''' </summary>
        Public Failure As Exception

        Public Sub New()
            AddHandler _timer.Tick, AddressOf Tick
            _timer.Start()
        End Sub

        ''' <summary>
        ''' Returns Me so calls can be chained. Queue an answer before the call that opens its
        ''' dialog, because the timer can fire as soon as the modal loop runs.
        ''' </summary>
        Public Function Answer(Of T As Form)(action As Action(Of Form)) As Dialogs
            If Not _answers.ContainsKey(GetType(T)) Then _answers(GetType(T)) = New Queue(Of Action(Of Form))
            _answers(GetType(T)).Enqueue(action)
            Return Me
        End Function

        Private Sub Tick(sender As Object, e As EventArgs)
            ' Picks the last listed modal, visible form of this thread that has not been answered
            ' yet, which is the innermost dialog when dialogs are nested. Forms of other threads
            ' are skipped through InvokeRequired.
            Dim dialog = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Modal AndAlso f.Visible AndAlso Not f.InvokeRequired AndAlso Not _seen.Contains(f))
            If dialog Is Nothing Then Return
            _seen.Add(dialog)
            Dim queue As Queue(Of Action(Of Form)) = Nothing
            ' A dialog with no queued answer, or whose queue is used up, gets Yes if it has that
            ' button, otherwise OK. Press clicks the first caption it finds.
            Dim act As Action(Of Form) = If(_answers.TryGetValue(dialog.GetType(), queue) AndAlso queue.Count > 0, queue.Dequeue(), Sub(f) Press(f, "Yes", "OK"))
            ' Run from the dialog's own loop, so a dialog the answer opens is answered too.
            dialog.BeginInvoke(Sub()
                                   Try
                                       act(dialog)
                                   Catch ex As Exception
                                       ' If(Failure, ex) keeps the earliest failure. Closing the
                                       ' dialog lets the blocked ShowDialog return, so the job can
                                       ' finish and the failure is rethrown.
                                       Failure = If(Failure, ex)
                                       dialog.Close()
                                   End Try
                               End Sub)
        End Sub

        ''' <summary>
        ''' Only the timer is stopped. Answers that were queued but never used are dropped without
        ''' error.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            _timer.Dispose()
        End Sub
    End Class

    ' Runs the job on a new STA thread with the main form shown and its controller.
    Private Shared Sub WithMainForm(job As Action(Of MainForm, MainFormController, Dialogs))
        UiTestHelpers.WithMainForm(Sub(form, controller)
                                       ' Dialogs is created inside the helper's STA thread so its
                                       ' timer ticks on the thread that shows the dialogs.
                                       Using dialogs As New Dialogs()
                                           job(form, controller, dialogs)
                                           ' The failure is rethrown on the UI thread so that
                                           ' OnStaThread carries it to the test thread.
                                           If dialogs.Failure IsNot Nothing Then Throw dialogs.Failure
                                       End Using
                                   End Sub)
    End Sub

    ' Where the node's text is drawn, in the tree's coordinates.
    Private Shared Function PointOf(tree As TreeList, node As TreeListNode) As Point
        ' Scans the tree every 3 px down and every 10 px across its first 200 px. It returns a
        ' point 5 px right of the first cell hit on the node and throws if the node is not drawn
        ' in that strip.
        For y = 0 To tree.Height Step 3
            For x = 0 To 200 Step 10
                Dim hit = tree.CalcHitInfo(New Point(x, y))
                If hit.Node Is node AndAlso hit.HitInfoType = HitInfoType.Cell Then Return New Point(x + 5, y)
            Next
        Next
        Throw New Exception("node not shown")
    End Function

    ' A new BE1-11 IED with the first style options, as Add To Workspace on the device template makes it.
    Private Shared Function NewIed(form As MainForm, controller As MainFormController, dialogs As Dialogs) As TreeListNode
        ' CopyCIDTemplateToWorkspace opens the template selection dialog modally, so its OK answer
        ' must be queued first.
        dialogs.Answer(Of TemplateSelectionView)(Sub(f) Press(f, "OK"))
        Return controller.CopyCIDTemplateToWorkspace(NodeNamed(form.uiTemplatesTreeList.Nodes(0).Nodes, "BE1-11"))
    End Function

    <Fact>
    Public Sub DoubleClickOnTheDeviceTemplateMakesTheChosenStyleAndVersion()
        WithMainForm(
            Sub(form, controller, dialogs)
                ' This answer runs inside the selection dialog's modal loop. It sets the style
                ' combos, adds an option through a nested dialog, picks version 3 and presses OK.
                dialogs.Answer(Of TemplateSelectionView)(
                    Sub(f)
                        Dim view = DirectCast(f, TemplateSelectionView)
                        Dim combo = Function(name As String) DirectCast(view.uiStyleNumberGroup.Controls(name), ComboBox)
                        combo("Application").SelectedItem = "M"
                        combo("Option1").SelectedItem = "E"
                        ' Insert Style Option on the phase CT combo; the dialog takes only a hidden option.
                        Dim insert = combo("PhaseCT").ContextMenu.MenuItems(0)
                        ' The Tag names the combo that the menu item inserts into. PerformClick
                        ' opens InsertStyleOptionView modally, and the Dialogs timer answers it
                        ' from that dialog's own loop.
                        insert.Tag = "PhaseCT"
                        insert.PerformClick()
                        Named(Of ComboBox)(f, "uiApplicationVersion").SelectedItem = "Version 3 (CC 11)"
                        Press(f, "OK")
                    End Sub)
                dialogs.Answer(Of InsertStyleOptionView)(
                    Sub(f)
                        Named(Of TextBox)(f, "uiOptionText").Text = "9"
                        Press(f, "OK")
                        ' The first OK, with "9", is expected to be refused, so the dialog stays
                        ' visible for the second try with "6".
                        Assert.True(f.Visible)
                        Named(Of TextBox)(f, "uiOptionText").Text = "6"
                        Press(f, "OK")
                    End Sub)
                Dim tree = form.uiTemplatesTreeList
                Dim p = PointOf(tree, NodeNamed(tree.Nodes(0).Nodes, "BE1-11"))
                ' PointOf supplies a point on the template's text, so the double-click's hit test
                ' lands on that node.
                controller.TemplateMouseDoubleClick(New MouseEventArgs(MouseButtons.Left, 2, p.X, p.Y, 0))

                ' The expected IED name reflects the chosen style. The version check reads back 3,
                ' the version picked in the dialog.
                Dim ied = NodeNamed(form.uiWorkSpaceTreeList.Nodes(0).Nodes, "BE1_11_M6xxx5xxExxxxx")
                Assert.NotNull(ied)
                Assert.Equal(3, controller.SCLManager.GetICDTemplateVersion(ied.GetValue(0).ToString(), Nothing))
                Assert.Equal("Motor Relay", controller.SCLManager.WorkspaceCID(ied.GetValue(0).ToString()).IEDProperties.IEDType)
            End Sub)
    End Sub

    <Fact>
    Public Sub UserTemplatesAreSavedMovedAddedAndRemoved()
        WithMainForm(
            Sub(form, controller, dialogs)
                Dim ied = NewIed(form, controller, dialogs)
                ' Eight random hex digits after "A" make the name unique per run. The second name
                ' only adds "b", so both names pass the StartsWith(first) filter used below.
                Dim first = "A" & Guid.NewGuid().ToString("N").Substring(0, 8), second = first & "b"
                ' Save As Template: the name dialog drops "-", "$", " " and the like, and refuses a name in use.
                Dim typeName = Function(name As String) CType(Sub(f As Form)
                                                                  Dim box = Named(Of TextBox)(f, "uiTemplateName"), ok = Named(Of Button)(f, "uiOK")
                                                                  box.Focus()
                                                                  box.Text = name
                                                                  ' A click on OK takes the focus first, which validates the name.
                                                                  If ok.Focus() AndAlso ok.Focused Then ok.PerformClick()
                                                              End Sub, Action(Of Form))
                ' "- $" is inserted after the first character. Because the dialog drops those
                ' characters, the template is saved under the name first.
                dialogs.Answer(Of TemplateNameView)(typeName(first.Insert(1, "- $")))
                Dim index As Integer = -1
                Assert.NotNull(controller.SaveCIDTemplate(ied, index))
                Assert.True(form.Enabled)
                ' On the second save, first is already in use, so the dialog stays visible; second
                ' is then typed and accepted.
                dialogs.Answer(Of TemplateNameView)(
                    Sub(f)
                        typeName(first)(f)
                        Assert.True(f.Visible)
                        typeName(second)(f)
                    End Sub)
                Assert.NotNull(controller.SaveCIDTemplate(ied, index))

                ' Move: drag the second template onto the first.
                Dim tree = form.uiTemplatesTreeList
                ' The user templates under the second root, filtered to this run's names, in tree
                ' order.
                Dim user = Function() Names(tree.Nodes(1).Nodes).Where(Function(n) n.StartsWith(first)).ToList()
                Assert.Equal({first, second}, user())
                Dim p = PointOf(tree, NodeNamed(tree.Nodes(1).Nodes, second))
                ' MouseDown records the dragged node. MoveTemplateNode reads the drop point in
                ' screen coordinates, so the tree point from PointOf is converted with
                ' PointToScreen.
                controller.TemplatesMouseDown(New MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y, 0))
                Dim target = tree.PointToScreen(PointOf(tree, NodeNamed(tree.Nodes(1).Nodes, first)))
                controller.MoveTemplateNode(tree, New DragEventArgs(New DataObject(), 0, target.X, target.Y, DragDropEffects.All, DragDropEffects.Move))
                ' The tree is rebuilt from storage, so the {second, first} order shows that the
                ' move was saved, not only drawn.
                controller.RefreshTemplateNodes()
                Assert.Equal({second, first}, user())
                ' An SCD template moves with the CIDs under it.
                Dim scd = first & "s"
                ' Loads a station SCD into the workspace and saves it as a template named scd,
                ' with its IEDs beneath it.
                Assert.NotNull(controller.SCLManager.SetWorkspaceSCD(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Station.scd")))
                Assert.True(controller.SCLManager.SaveSCDTemplate("Station", scd, True))
                controller.RefreshTemplateNodes()
                p = PointOf(tree, NodeNamed(tree.Nodes(1).Nodes, scd))
                controller.TemplatesMouseDown(New MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y, 0))
                target = tree.PointToScreen(PointOf(tree, NodeNamed(tree.Nodes(1).Nodes, second)))
                controller.MoveTemplateNode(tree, New DragEventArgs(New DataObject(), 0, target.X, target.Y, DragDropEffects.All, DragDropEffects.Move))
                ' After the SCD template is dragged onto second, it still holds its two IED
                ' children.
                Assert.Equal({"REL1", "REL2"}, Names(NodeNamed(tree.Nodes(1).Nodes, scd).Nodes))
                Dim moved = Names(tree.Nodes(1).Nodes)
                controller.RefreshTemplateNodes()
                ' The order after a rebuild equals the order right after the move, so the SCD move
                ' was stored.
                Assert.Equal(moved, Names(tree.Nodes(1).Nodes))
                ' Removes the SCD template so that only this run's two CID templates remain for
                ' the checks below.
                Assert.True(controller.SCLManager.RemoveSCD(scd, SCLManager.IEDType.Template))

                ' Add To Workspace from a user template.
                Dim added = controller.CopyCIDTemplateToWorkspace(NodeNamed(tree.Nodes(1).Nodes, second))
                ' The new workspace IED takes the user template's name.
                Assert.Equal(second, added.GetValue(0).ToString())

                ' Remove Template (menu), then the Delete key's path; both confirmed with Yes.
                controller.RemoveTemplateCID(NodeNamed(tree.Nodes(1).Nodes, second))
                controller.RemoveTemplateNode(NodeNamed(tree.Nodes(1).Nodes, first))
                controller.RefreshTemplateNodes()
                ' An empty filter result shows that both templates are gone from storage, not only
                ' from the tree.
                Assert.Empty(user())
            End Sub)
    End Sub

    <Fact>
    Public Sub DeviceInfoEditsAndTheApplicationVersionReachTheCid()
        WithMainForm(
            Sub(form, controller, dialogs)
                Dim ied = NewIed(form, controller, dialogs)
                ' With this IED focused, the device info fields edit it. The edits are expected to
                ' reach IEDProperties with no further call.
                form.uiWorkSpaceTreeList.FocusedNode = ied
                form.uiIEDDesc.Text = "Feeder bay 1"
                form.uiIPAddress.Text = "10.0.0.5"
                form.uiSubnet.Text = "255.255.255.0"
                form.uiGateway.Text = "10.0.0.1"
                form.uiConfigRev.Text = "Rev. 7"
                Dim name = ied.GetValue(0).ToString()
                Dim props = controller.SCLManager.WorkspaceCID(name).IEDProperties
                Assert.Equal({"Feeder bay 1", "10.0.0.5", "255.255.255.0", "10.0.0.1", "Rev. 7"}, {props.IEDDescription, props.IPAddress, props.Subnet, props.Gateway, props.ConfigRev})

                dialogs.Answer(Of AppVersionSelectionView)(
                    Sub(f)
                        Named(Of ComboBox)(f, "uiApplicationVersion").SelectedItem = "Version 4 (CC 12 to 17)"
                        Press(f, "OK")
                    End Sub)
                ' Opens AppVersionSelectionView modally, using the answer queued just above. Both
                ' the stored version and the form's label are then checked.
                controller.SelectDeviceApplicationVersion()
                Assert.Equal(4, controller.SCLManager.GetICDTemplateVersion(name, Nothing))
                Assert.Equal("Version 4 (CC 12 to 17)", form.uiIEDApplicationVersion.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub IedNameDropsBadCharactersAndRefusesEmptyAndDuplicateNames()
        WithMainForm(
            Sub(form, controller, dialogs)
                ' Two IEDs are made from the same template; the first one's name serves as the
                ' duplicate for the rename check.
                Dim other = NewIed(form, controller, dialogs).GetValue(0).ToString()
                Dim ied = NewIed(form, controller, dialogs)
                form.uiWorkSpaceTreeList.FocusedNode = ied
                ' As typed (or pasted) into IED Name, then Enter.
                Dim rename = Function(name As String)
                                 form.uiIEDName.Text = name
                                 ' The "Modified" tag marks the field as edited. DoValidate
                                 ' returns whether the new name was accepted.
                                 form.uiIEDName.Tag = "Modified"
                                 Return form.uiIEDName.DoValidate()
                             End Function
                Assert.True(rename("Bay-1 $A.x=<>/"))
                ' "Bay1Ax" shows that "-", space, "$", ".", "=", "<", ">" and "/" were dropped
                ' while letters and digits were kept.
                Assert.Equal("Bay1Ax", ied.GetValue(0).ToString())
                Assert.True(controller.SCLManager.WorkspaceCIDExists("Bay1Ax"))

                Assert.False(rename(""))
                Assert.False(rename(other))
                ' The refused renames left the name unchanged. The duplicate attempt is reported
                ' in the log.
                Assert.Equal("Bay1Ax", ied.GetValue(0).ToString())
                Assert.Contains($"IED Name {other} Already Exists.", form.txtLog.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub ValidateTurnsTheLedGreenAndRedForADatasetOfAMissingNode()
        WithMainForm(
            Sub(form, controller, dialogs)
                Dim ied = NewIed(form, controller, dialogs)
                Assert.Equal(MainFormController.Validated.Yes, controller.ValidateCurrentNode(ied))
                ' Column 1 of the IED node holds the validation LED.
                Assert.Equal(LEDIcons.Green, CType(ied.GetValue(1), LEDIcons))

                ' The same CID as another IED whose GOOSE dataset names a node the device lacks.
                Dim xml = controller.SCLManager.ExportCID(ied.GetValue(0).ToString(), Nothing, SCLManager.IEDType.Workspace, SCLManager.TemplateType.None)
                ' Replacing every occurrence of the IED name yields a second IED named "Broken",
                ' which can join the workspace without a name clash.
                xml.LoadXml(xml.OuterXml.Replace(ied.GetValue(0).ToString(), "Broken"))
                Dim ns As New XmlNamespaceManager(xml.NameTable)
                ns.AddNamespace("s", "http://www.iec.ch/61850/2003/SCL")
                ' Clones the first FCDA of the first DataSet, points the copy at lnClass XSWI
                ' instance 9 and appends it to that DataSet.
                Dim fcda = DirectCast(xml.SelectSingleNode("//s:DataSet/s:FCDA", ns).Clone(), XmlElement)
                fcda.SetAttribute("lnClass", "XSWI")
                fcda.SetAttribute("lnInst", "9")
                xml.SelectSingleNode("//s:DataSet", ns).AppendChild(fcda)
                ' Single requires that the edited document yields exactly one IED. That IED is
                ' then appended to the workspace tree.
                Dim cid = controller.SCLManager.SetWorkspaceCID(xml).Single()
                Dim broken = controller.AppendIEDToWorkspace(cid.Name, cid.Name, cid.IsBasler, 0, False)

                Assert.Equal(MainFormController.Validated.No, controller.ValidateCurrentNode(broken))
                Assert.Equal(LEDIcons.Red, CType(broken.GetValue(1), LEDIcons))
                Assert.Contains("contains items that are not part of the icd file.", form.txtLog.Text)
            End Sub)
    End Sub
End Class
