Imports Basler.BEST61850.Logic
Imports Basler.Utilities

' Windows need a display: run under xvfb-run.
Public Class StartupTests

    <Fact>
    Public Sub MainFormShowsWorkspaceRootAndBaslerTemplate()
        ' The shared helper shows the main form on a new STA thread and closes it afterwards. The
        ' checks read the first root of each tree and the first workspace tab, so they depend on
        ' the order in which the form builds them.
        WithMainForm(Sub(form, controller)
                         Assert.Equal("Workspace", form.uiWorkSpaceTreeList.Nodes(0).GetValue(0).ToString())
                         Assert.Equal("Untitled", form.tabWorkSpace.TabPages(0).Text)
                         Dim baslerTemplates = form.uiTemplatesTreeList.Nodes(0)
                         Assert.Equal("Basler Templates", baslerTemplates.GetValue(0).ToString())
                         Assert.Contains("BE1-11", Names(baslerTemplates.Nodes))
                     End Sub, close:=True)
    End Sub

    <Fact>
    Public Sub SecondStartHandsItsCommandLineToTheFirst()
        ' A GUID-based name in the temp directory keeps runs from colliding. The file is deleted
        ' before the final assertion, so a failed title check still cleans up.
        Dim workspace As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".b6w")
        Dim mgr As New SCLManager(BEST61850Shell.App.Instance)
        ' Single fails the test unless the bundled ICD yields exactly one IED. That IED's name is
        ' the one saved as the workspace's only tree position.
        Dim ied As String = mgr.SetWorkspaceCID(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BE1-11.icd")).Single().Name
        Assert.True(mgr.SaveWorkspace(workspace, New List(Of TreeNodePosition) From {New TreeNodePosition(ied, 0, Nothing)}))

        ' The first start runs the program on its own UI thread until its window closes.
        Dim first As New Thread(Sub() BEST61850Shell.MainStartup.Main(New String() {}))
        first.SetApartmentState(ApartmentState.STA)
        first.Start()
        Dim form As Form = Nothing
        ' Polls every 100 ms for up to 30 s (300 × 100 ms) until the first instance's main form is
        ' visible. The second start must not begin before that.
        For i = 1 To 300
            form = Application.OpenForms.OfType(Of BEST61850Shell.MainForm)().FirstOrDefault()
            If form IsNot Nothing AndAlso form.Visible Then Exit For
            Thread.Sleep(100)
        Next
        Assert.NotNull(form)

        ' A second start, as another process makes it: the same handler identity, with a file to open.
        Dim second As New SingleInstanceHandler With {.UniqueIdentifier = "3cf3fba0-4878-47b7-8500-e516b1fcb689"}
        Dim secondRan As Boolean = False
        AddHandler second.StartUpEvent, Sub(s, e) secondRan = True
        second.Run(New ReadOnlyCollection(Of String)({"-f", workspace}))
        ' The test expects Run to hand the arguments to the running instance instead of raising
        ' StartUpEvent in this process.
        Assert.False(secondRan)

        Dim title As String = ""
        For i = 1 To 100
            ' The form belongs to the other thread, so its title is read through Invoke. The loop
            ' polls for up to 10 s for the opened workspace's name to appear.
            title = CStr(form.Invoke(Function() form.Text))
            If title.EndsWith(Path.GetFileName(workspace)) Then Exit For
            Thread.Sleep(100)
        Next
        ' Closing the form through Invoke ends the first thread's message loop. Join then waits at
        ' most 10 s for that thread to finish.
        form.Invoke(Sub() form.Close())
        first.Join(10000)
        File.Delete(workspace)
        Assert.EndsWith(Path.GetFileName(workspace), title)
    End Sub
End Class
