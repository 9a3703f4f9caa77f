Imports Basler.BEST61850.Interface

Public Class SCLManagerTests
    Implements IDisposable

    Private Class TestApp
        Implements IApplication

        Public ReadOnly Property ProgramName As String Implements IApplication.ProgramName
            Get
                Return "BEST61850"
            End Get
        End Property

        Public Property ProgramVersion As String = "1.0" Implements IApplication.ProgramVersion
    End Class

    ''' <summary>
    ''' The test SCL files are read from a Data folder under the test binaries.
    ''' </summary>
    Private Shared ReadOnly DataDir As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data")
    Private ReadOnly _errors As New List(Of String)
    ''' <summary>
    ''' Every manager is recorded so Dispose can destroy it, and every temp workspace file so it can
    ''' be deleted.
    ''' </summary>
    Private ReadOnly _managers As New List(Of SCLManager)
    Private ReadOnly _files As New List(Of String)

    Private Function NewManager() As SCLManager
        Dim mgr As New SCLManager(New TestApp())
        AddHandler mgr.SCLError, Sub(message) _errors.Add(message)
        AddHandler mgr.SCLErrorWithException, Sub(message, ex) _errors.Add(message & " " & ex.ToString())
        _managers.Add(mgr)
        Return mgr
    End Function

    ''' <summary>
    ''' Exports the workspace CID as a User template. With scdName Nothing the loose CID is
    ''' exported; otherwise the copy held in that SCD.
    ''' </summary>
    Private Function Export(mgr As SCLManager, name As String, Optional scdName As String = Nothing) As XDocument
        Return XDocument.Parse(mgr.ExportCID(name, scdName, SCLManager.IEDType.Workspace, SCLManager.TemplateType.User).OuterXml)
    End Function

    ''' <summary>
    ''' The element's content with attributes sorted, namespace declarations and whitespace left
    ''' out, so two writings of the same SCL compare equal.
    ''' </summary>
    Private Shared Function Canonical(e As XElement) As String
        ' Namespace declarations are dropped, but element and attribute names keep their namespace
        ' through XName.ToString. Attributes are ordered by name, so <P b="2" a="1"> text </P>
        ' becomes <P a="1" b="2">text</>.
        Dim attrs = e.Attributes().Where(Function(a) Not a.IsNamespaceDeclaration).
            OrderBy(Function(a) a.Name.ToString()).Select(Function(a) $" {a.Name}=""{a.Value}""")
        ' All direct text is joined and trimmed, then written ahead of the child elements, so the
        ' interleaving of text and elements is not compared.
        Dim text = String.Concat(e.Nodes().OfType(Of XText)().Select(Function(t) t.Value)).Trim()
        Return $"<{e.Name}{String.Concat(attrs)}>{text}{String.Concat(e.Elements().Select(AddressOf Canonical))}</>"
    End Function

    Private Shared Function Section(doc As XDocument, name As String) As String
        ' Single requires the section to appear exactly once under the root.
        Return Canonical(doc.Root.Elements().Single(Function(e) e.Name.LocalName = name))
    End Function

    <Fact>
    Public Sub CidReadAndExportedAgainKeepsItsSections()
        Dim fileName As String = Path.Combine(DataDir, "REL1.cid")
        Dim mgr As SCLManager = NewManager()

        Assert.NotNull(mgr.SetWorkspaceCID(fileName).Single())
        Dim exported As XDocument = Export(mgr, "REL1")

        Assert.Empty(_errors)
        Dim original As XDocument = XDocument.Load(fileName)
        ' Each top-level section is compared separately, so a failure names the section that
        ' differs.
        For Each name In {"Header", "Communication", "IED", "DataTypeTemplates"}
            Assert.Equal(Section(original, name), Section(exported, name))
        Next
        Assert.Contains("keep me", Section(exported, "IED"))
    End Sub

    <Fact>
    Public Sub WorkspaceWithCidsAndScdSurvivesSaveAndOpen()
        Dim scdFile As String = Path.Combine(DataDir, "Station.scd")
        Dim mgr As SCLManager = NewManager()
        ' The station's two IEDs as loose CIDs, and the station as an SCD holding both.
        Assert.Equal(2, mgr.SetWorkspaceCID(scdFile).Count)
        Assert.NotNull(mgr.SetWorkspaceSCD(scdFile))
        Dim before As New Dictionary(Of String, String)
        ' Each key is "CID|SCD", and an empty SCD part means the loose copy: "REL1|Station"
        ' exports REL1 as held in Station, "REL1|" exports the loose REL1.
        For Each key In {"REL1|", "REL2|", "REL1|Station", "REL2|Station"}
            Dim parts = key.Split("|"c)
            before(key) = Canonical(Export(mgr, parts(0), If(parts(1) = "", Nothing, parts(1))).Root)
        Next

        Dim wsFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".b6w")
        _files.Add(wsFile)
        ' The order covers both levels: REL2, Station and REL1 at the root, and Station's children
        ' reversed to REL2 then REL1.
        Dim order As New List(Of TreeNodePosition) From {
            New TreeNodePosition("REL2", 0, Nothing),
            New TreeNodePosition("Station", 1, New List(Of TreeNodePosition) From {
                New TreeNodePosition("REL2", 0, Nothing), New TreeNodePosition("REL1", 1, Nothing)}),
            New TreeNodePosition("REL1", 2, Nothing)}
        Assert.True(mgr.SaveWorkspace(wsFile, order))

        ' A separate manager ensures the comparison rests only on what the file holds.
        Dim reopened As SCLManager = NewManager()
        Dim tree As List(Of TreeNode) = reopened.OpenWorkspace(wsFile)

        Assert.Empty(_errors)
        Assert.Equal({"REL2", "Station", "REL1"}, tree.Select(Function(n) n.DisplayName))
        Assert.Equal({"REL2", "REL1"}, tree(1).SubNodes.Select(Function(n) n.DisplayName))
        For Each key In before.Keys
            Dim parts = key.Split("|"c)
            Assert.Equal(before(key), Canonical(Export(reopened, parts(0), If(parts(1) = "", Nothing, parts(1))).Root))
        Next
        Assert.Contains("ExtRef", before("REL2|Station"))

        ' A file without version information is read as version 1, SCD included.
        Using conn As New System.Data.SqlServerCe.SqlCeConnection("Data Source = " & wsFile), cmd As New System.Data.SqlServerCe.SqlCeCommand("DROP TABLE VersionInfo", conn)
            conn.Open()
            cmd.ExecuteNonQuery()
        End Using
        Assert.Equal({"REL2", "Station", "REL1"}, NewManager().OpenWorkspace(wsFile).Select(Function(n) n.DisplayName))
        Assert.Empty(_errors)
    End Sub

    <Fact>
    Public Sub SchemaValidationReportsACidThatBreaksTheSchema()
        Dim cid As SCL = NewManager().GetSCL(Path.Combine(DataDir, "REL1.cid"))
        Dim validation As New CIDValidation()
        Dim schemaErrors As New List(Of String)
        AddHandler validation.SchemaValidationError, Sub(message) schemaErrors.Add(message)

        ' The first validation of the untouched CID must raise no schema error, so the later
        ' failure can be attributed to the id change.
        validation.Validate(cid, cid, "REL1", True, New List(Of SCL) From {cid})
        Assert.Empty(schemaErrors)

        ' The logical node now names a node type that DataTypeTemplates does not hold.
        cid.DataTypeTemplates.LNodeType(1).id = "GGIO_Other"
        Assert.False(validation.Validate(cid, cid, "REL1", True, New List(Of SCL) From {cid}))
        ' The schema error must mention GGIO_T.
        Assert.Contains(schemaErrors, Function(message) message.Contains("GGIO_T"))
    End Sub

    ''' <summary>
    ''' Destroys every manager made during the test and deletes any temp workspace files that still
    ''' exist.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each mgr In _managers
            mgr.Destroy()
        Next
        For Each f In _files
            If File.Exists(f) Then File.Delete(f)
        Next
    End Sub
End Class
