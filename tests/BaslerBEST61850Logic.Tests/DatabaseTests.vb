Imports Basler.BEST61850.Interface

' Validate extracts its schema files to fixed names in the temp folder, so tests that validate
' must not run at the same time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The product database (Data\Best61850.dat) and the user-template database
''' (Data\Best61850User.dat) that the build makes, used through SCLManager.
''' </summary>
Public Class DatabaseTests
    Implements IDisposable

    ''' <summary>
    ''' A minimal IApplication that supplies the program name and version SCLManager is built with.
    ''' </summary>
    Private Class TestApp
        Implements IApplication

        Public ReadOnly Property ProgramName As String = "BEST61850" Implements IApplication.ProgramName
        Public Property ProgramVersion As String = "1.0" Implements IApplication.ProgramVersion
    End Class

    Private Const Device As String = "BE1-11"
    ''' <summary>Motor relay, two sets of phase CTs, option E: the style with most nodes.</summary>
    Private Const MotorStyle As String = "BE1-11-M2***5**E*****"

    ''' <summary>
    ''' xUnit makes a new instance of the class for each test, so every test gets its own manager
    ''' and message lists. Dispose then destroys that manager.
    ''' </summary>
    Private ReadOnly _mgr As New SCLManager(New TestApp())
    Private ReadOnly _errors As New List(Of String)
    Private ReadOnly _warnings As New List(Of String)

    ''' <summary>
    ''' Every error event goes into _errors, which tests join into assert messages. Validation
    ''' warnings are kept apart in _warnings so a test can look for one without failing on it.
    ''' </summary>
    Public Sub New()
        AddHandler _mgr.SCLError, Sub(message) _errors.Add(message)
        ' A missing exception adds only a trailing space to the message.
        AddHandler _mgr.SCLErrorWithException, Sub(message, ex) _errors.Add(message & " " & If(ex Is Nothing, "", ex.ToString()))
        AddHandler _mgr.ValidationError, Sub(message) _errors.Add(message)
        AddHandler _mgr.AddErrorMessageToLog, Sub(message) _errors.Add(message)
        AddHandler _mgr.ValidationWarning, Sub(message) _warnings.Add(message)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _mgr.Destroy()
    End Sub

    ''' <summary>
    ''' Reads only the first IED's first access point, whose first item must be a tServer
    ''' (DirectCast throws otherwise), and that server's first LDevice. Each LN name is prefix,
    ''' class and instance run together: an empty prefix, class MSQI and instance 2 give "MSQI2".
    ''' </summary>
    Private Shared Function LNs(scl As SCL) As List(Of String)
        Dim server = DirectCast(scl.IED(0).AccessPoint(0).Items(0), tServer)
        Return server.LDevice(0).LN.Select(Function(ln) $"{ln.prefix}{ln.lnClass}{ln.inst}").ToList()
    End Function

    <Fact>
    Public Sub GetAllTemplatesListsTheProduct()
        ' Single also checks that the product is listed only once.
        Dim product = _mgr.GetAllTemplates().Single(Function(node) node.DisplayName = Device)
        Assert.True(product.IsBaslerNode)
        Assert.True(product.HasMultipleTemplates)
    End Sub

    <Fact>
    Public Sub GenerateTemplateSCLMakesTheStyleAtEachVersion()
        Dim newest As SCL = _mgr.GenerateTemplateSCL(Device, MotorStyle, 5)
        ' The IED name is the style with '-' turned to '_' and '*' to 'x': BE1-11-M2***5**E*****
        ' becomes BE1_11_M2xxx5xxExxxxx.
        Assert.Equal("BE1_11_M2xxx5xxExxxxx", newest.IED(0).name)
        Assert.Equal("Motor Relay", newest.IED(0).type)
        ' Intersect keeps the order of the template's LN list, not the probe list, which is why
        ' the expected array is ordered differently. P87NPDIF2 is probed but must be absent.
        Assert.Equal({"MSQI2", "P40QPDUP1", "P49RTDPTTR14", "RDRE1"}, LNs(newest).Intersect({"P40QPDUP1", "MSQI2", "P49RTDPTTR14", "RDRE1", "P87NPDIF2"}))

        ' Version 1 lacks what versions 2 to 5 added, and the deadbands of version 4.
        Dim oldest As SCL = _mgr.GenerateTemplateSCL(Device, MotorStyle, 1)
        ' At version 1 the motor style lacks P40QPDUP1, RDRE1 and P49RTDPTTR7 but already has
        ' P49RTDPTTR6.
        Assert.Equal({"MSQI2", "P49RTDPTTR6"}, LNs(oldest).Intersect({"P40QPDUP1", "MSQI2", "P49RTDPTTR6", "P49RTDPTTR7", "RDRE1"}))
        Dim msqi = DirectCast(oldest.IED(0).AccessPoint(0).Items(0), tServer).LDevice(0).LN.First(Function(ln) ln.lnClass = "MSQI")
        ' At version 1 MSQI carries only the Mod DOI.
        Assert.Equal({"Mod"}, msqi.DOI.Select(Function(doi) doi.name))
        Dim privateData = New BEST61850PrivateDataBuilder().GetBEST61850PrivateData(oldest.IED(0))
        ' The private section records the version as VER=01 and the full style as the template
        ' name.
        Assert.Equal({"VER=01", MotorStyle}, {privateData.BEST61850Data.icdFileVersion, privateData.BEST61850Data.templateName})

        ' A version above what the rules know gives no template.
        Assert.Null(_mgr.GenerateTemplateSCL(Device, MotorStyle, 6))
    End Sub

    <Fact>
    Public Sub AnOldCidUpgradesToTheNewestVersionAndStillValidates()
        ' Returns the name the copy really received, which later calls use in place of "REL".
        Dim name As String = _mgr.CopyCIDTemplateToWorkspace(SCLManager.TemplateType.Basler, "REL", Device, MotorStyle, 1)
        ' Raises the workspace copy from version 1 to version 5 in place, which
        ' GetICDTemplateVersion then reports.
        Assert.True(_mgr.ModifyICDTemplateVersion(name, Nothing, 1, 5))
        Assert.Equal(5, _mgr.GetICDTemplateVersion(name, Nothing))
        Assert.True(_mgr.Validate(False, name), String.Join(vbLf, _errors))
    End Sub

    <Fact>
    Public Sub ValidatePassesAGeneratedCidAndReportsBrokenOnes()
        Dim scl As SCL = _mgr.GenerateTemplateSCL(Device, "BE1-11-T1***6**0*****", 5)
        ' Sets the first GSE address of the first connected access point. The warning check
        ' further down looks for this exact value.
        scl.Communication.SubNetwork(0).ConnectedAP(0).GSE(0).Address(0).Value = "01-0C-CD-04-00-01"
        ' Valid too: a subnetwork with no access points, and a BOOLEAN value written as "true".
        scl.Communication.SubNetwork = {New tSubNetwork With {.name = "Spare", .type = "8-MMS"}}.Concat(scl.Communication.SubNetwork).ToArray()
        Dim lphd = DirectCast(scl.IED(0).AccessPoint(0).Items(0), tServer).LDevice(0).LN.First(Function(ln) ln.lnClass = "LPHD")
        Dim proxy As New tDOI With {.name = "Proxy", .Items = {New tDAI With {.name = "stVal", .Val = {New tVal With {.Value = "true"}}}}}
        ' If handles an LPHD whose DOI array is Nothing.
        lphd.DOI = If(lphd.DOI, {}).Concat({proxy}).ToArray()
        Dim name As String = _mgr.SetWorkspaceCID(scl).Single().Name
        Assert.True(_mgr.Validate(False, name), String.Join(vbLf, _errors))
        Assert.Contains(_warnings, Function(message) message.Contains("01-0C-CD-04-00-01"))

        ' One FCDA on LPHD PhyHealth is reused for every dataset, so only the dataset count
        ' changes.
        Dim fcda As New DatasetDataDetails("PRO", New LogicalNodeData("LPHD_0", "LPHD", "", "1"), "PhyHealth", "", "ST")
        For i As Integer = 1 To 12
            Assert.True(_mgr.AddDataSetToCID(New DatasetData($"DS{i}", "", New List(Of DatasetDataDetails) From {fcda}), name, Nothing, SCLManager.IEDType.Workspace))
        Next
        Assert.False(_mgr.Validate(False, name))
        ' The reported count of 13 is one more than the 12 datasets added here.
        Assert.Contains(_errors, Function(message) message.Contains("Dataset count (13)"))
    End Sub

    ''' <summary>
    ''' Generates a version-5 motor template and rewrites its private configuration version. The
    ''' builder's output is written back over Private(0), which must exist. The change is applied
    ''' only after that, and the result goes into the workspace, whose assigned name is returned.
    ''' </summary>
    Private Function WorkspaceCidOfConfigurationVersion(ccVersion As String, change As Action(Of SCL)) As String
        Dim scl As SCL = _mgr.GenerateTemplateSCL(Device, MotorStyle, 5)
        Dim builder As New BEST61850PrivateDataBuilder()
        Dim privateData = builder.GetBEST61850PrivateData(scl.IED(0))
        privateData.BEST61850Data.BEST61850CCVersion = ccVersion
        scl.IED(0).Private(0) = builder.ConvertBEST61850PrivateDataToTPrivate(privateData)
        change(scl)
        Return _mgr.SetWorkspaceCID(scl).Single().Name
    End Function

    ''' <summary>
    ''' Validation upgrades a CID of an older configuration version: version 1 keeps the nameplate's
    ''' ldNs an EX attribute, and an RFLO_0 whose FltLoop was replaced by another DO is refused.
    ''' </summary>
    <Fact>
    Public Sub AnOldConfigurationVersionIsUpgradedOnValidationAndABrokenOneRefused()
        Dim name As String = WorkspaceCidOfConfigurationVersion("VER=01", Sub(scl) Return)
        Assert.True(_mgr.Validate(False, name), String.Join(vbLf, _errors))
        ' Exports as a User template and parses the XML so the DataTypeTemplates can be searched.
        Dim exported = XDocument.Parse(_mgr.ExportCID(name, Nothing, SCLManager.IEDType.Workspace, SCLManager.TemplateType.User).OuterXml)
        ' The ?. lets elements without an id attribute pass, and Single requires exactly one ldNs
        ' DA in LPL_LN0_NamPlt.
        Dim ldNs = exported.Descendants().Single(Function(e) e.Name.LocalName = "DA" AndAlso e.Parent.Attribute("id")?.Value = "LPL_LN0_NamPlt" AndAlso e.Attribute("name").Value = "ldNs")
        Assert.Equal("EX", ldNs.Attribute("fc").Value)

        ' Renames the last DO of the RFLO_0 node type to FltOther.
        Dim broken As String = WorkspaceCidOfConfigurationVersion("VER=02", Sub(scl) scl.DataTypeTemplates.LNodeType.Single(Function(t) t.id = "RFLO_0").DO.Last().name = "FltOther")
        ' Validation runs on a worker task with a 60-second wait, so a hang fails the test instead
        ' of blocking the run. Result is read only after the wait succeeds.
        Dim validation As Task(Of Boolean) = Task.Run(Function() _mgr.Validate(False, broken))
        Assert.True(validation.Wait(60000), "validation hangs")
        Assert.False(validation.Result)
        Assert.Contains(_errors, Function(message) message.Contains("to the latest version"))
    End Sub

    <Fact>
    Public Sub SubscribedDatasetOffersItsBooleanMembersAndLeavesStructuredOnesOut()
        Dim name As String = _mgr.CopyCIDTemplateToWorkspace(SCLManager.TemplateType.Basler, "REL", Device, MotorStyle, 5)
        Dim members As New List(Of DatasetDataDetails) From {
            New DatasetDataDetails("PRO", New LogicalNodeData("MSQI_0", "MSQI", "", "1"), "SeqA.c1", "cVal.mag", "MX"),
            New DatasetDataDetails("PRO", New LogicalNodeData("LPHD_0", "LPHD", "", "1"), "Proxy", "stVal", "ST")}
        ' The dataset mixes a structured measured value (SeqA.c1 cVal.mag, MX) with the BOOLEAN
        ' LPHD Proxy stVal.
        Assert.True(_mgr.AddDataSetToCID(New DatasetData("MeasDS", "", members), name, Nothing, SCLManager.IEDType.Workspace))
        ' A GOOSE control block GCB2 publishes MeasDS, which makes the dataset one that can be
        ' subscribed to.
        Assert.True(_mgr.AddGoosePublish(name, Nothing, New GoosePublishData("GCB2", "MeasDS", "1", "0002", "GCB2", "01-0C-CD-01-00-02", "0", "4", Nothing, 1000D)))

        Dim tags = _mgr.GetDataTagsForSubscribedDataset(name, Nothing, "PRO", "GCB2", "MeasDS", SCLManager.IEDType.Workspace)
        ' Only the Proxy member is offered, written as LN, DO and DA joined by '$'.
        Assert.Equal({"LPHD1$Proxy$stVal"}, tags.Select(Function(t) t.ToString()))
        Assert.Empty(_errors)
    End Sub

    <Fact>
    Public Sub UserTemplateSavedReadRenamedAndRemoved()
        Dim name As String = _mgr.CopyCIDTemplateToWorkspace(SCLManager.TemplateType.Basler, "REL", Device, MotorStyle, 5)
        ' Saves the workspace CID into the user-template database as MyRelay.
        Assert.True(_mgr.SaveCIDTemplate(name, "MyRelay", True, False, Nothing), String.Join(vbLf, _errors))
        Assert.Contains(_mgr.GetAllTemplates(), Function(node) node.DisplayName = "MyRelay" AndAlso node.IsBaslerNode)
        Dim template As EasyIED = _mgr.TemplateCID(SCLManager.TemplateType.User, "MyRelay")
        Assert.Equal("MyRelay", template.IEDProperties.IEDName)
        Assert.Contains("P40QPDUP1", template.LogicalNodes.Select(Function(ln) ln.Prefix & ln.LogicalNodeClass & ln.Instance))

        ' Renames through the Template IED type, which addresses the user-template database and
        ' not the workspace.
        Assert.True(_mgr.RenameCID("MyRelay", Nothing, "MyRelay2", SCLManager.IEDType.Template), String.Join(vbLf, _errors))
        Assert.True(_mgr.RemoveCID("MyRelay2", Nothing, SCLManager.IEDType.Template))
        Assert.Null(_mgr.TemplateCID(SCLManager.TemplateType.User, "MyRelay2"))
        ' A second removal of a name that is already gone returns False.
        Assert.False(_mgr.RemoveCID("MyRelay2", Nothing, SCLManager.IEDType.Template))
    End Sub

End Class
