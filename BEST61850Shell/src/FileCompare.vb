' Builds a side-by-side comparison of two device configurations in a three-column tree list: the
' left value, a sign column holding "=" or "≠", and the right value. Init fills one top-level
' section per area (device info, datasets, published GOOSE, subscribed GOOSE, report controls,
' deadbands). Each section pairs items from the two lists by a key, first walking the left list
' for matched and left-only items, then the right list for right-only items. Every field row goes
' through AddAndCompareNode, which sets the sign and, on a difference, calls MarkAncestorsNotEqual
' so that every enclosing row up to the section header also reads "≠". Once the tree is built, a
' format condition paints "≠" rows yellow, the total and difference counts are taken with the tree
' expanded, and the radio buttons switch a filter on the sign column.
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraTreeList.StyleFormatConditions
Imports System.Reflection
Imports Basler.TracerX
Imports DevExpress.XtraTreeList

Friend Class FileCompare
    ''' <summary>
    ''' Receives the exception when any part of the comparison in Init throws, just before the stop
    ''' message is shown.
    ''' </summary>
    Private ReadOnly log As Logger = Logger.GetLogger("BEST61850Shell.FileCompare")

#Region "Private Declarations - Constants"
    ''' <summary>
    ''' Must stay "=" because ShowNonMatchingItems filters on this literal in the sign column, and
    ''' every row starts with it unless a difference is found.
    ''' </summary>
    Private Const EqualSign As String = "="
    ''' <summary>
    ''' SetBackColors highlights rows whose sign equals this value, and MarkAncestorsNotEqual writes
    ''' it into every ancestor of a difference.
    ''' </summary>
    Private Const NotEqualsign As String = "≠"
#End Region

#Region "Constructors"
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

    End Sub
#End Region

    Private Sub CloseBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles uiCloseBtn.Click
        Me.Close()
    End Sub

    Private Sub uiPrintBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles uiPrintBtn.Click
        uiCompareList.ShowPrintPreview()
    End Sub

    Private Sub uiCompareList_FocusedNodeChanged(ByVal sender As Object, ByVal e As DevExpress.XtraTreeList.FocusedNodeChangedEventArgs) Handles uiCompareList.FocusedNodeChanged
        ' The text boxes show the full cell text of the focused row across the whole dialog width.
        ' With no focused row, for example when the filter hides every row, both boxes are cleared.
        uiLeftTB.Text = If(uiCompareList.FocusedNode Is Nothing, "", Convert.ToString(uiCompareList.FocusedNode("Left")))
        uiRightTB.Text = If(uiCompareList.FocusedNode Is Nothing, "", Convert.ToString(uiCompareList.FocusedNode("Right")))

    End Sub

    ''' <summary>
    ''' Fills the tree and the count labels from the two sources. Nothing is cleared first, so a
    ''' second call appends another full set of sections and another highlight condition. A Nothing
    ''' source throws inside the Try and ends in the stop message, while Nothing in the sources'
    ''' individual properties and lists is replaced by empty placeholders further down.
    ''' </summary>
    Public Sub Init(ByVal LeftSourceTitle As String, ByVal LeftSource As Basler.BEST61850.Logic.EasyIED, ByVal RightSourceTitle As String, ByVal RightSource As Basler.BEST61850.Logic.EasyIED)
        With Me.uiCompareList
            ' Column 0 holds left values and column 2 holds right values; column 1 between them is
            ' the sign column that the filter and the highlight read.
            .Columns(0).Caption = LeftSourceTitle
            .Columns(2).Caption = RightSourceTitle

            ' When this changes the checked state, it raises the radio-button handler, which
            ' clears any filter so the tree is built and counted unfiltered.
            Me.uiShowAllRB.Checked = True

            'have a try function around all the comparisons because
            'if something fails after the first one, you will have
            'the info no matter what
            Try
                ' The style number is read only when the private data object exists; otherwise it
                ' is an empty string, which AddAndCompareNode treats as a missing value.
                AddAndCompareGeneralInfo(LeftSource.IEDProperties, If(LeftSource.PrivateData Is Nothing, "", LeftSource.PrivateData.BEST61850Data.styleNumber), RightSource.IEDProperties, If(RightSource.PrivateData Is Nothing, "", RightSource.PrivateData.BEST61850Data.styleNumber))
                ' Sections become top-level nodes in this call order, so a throw partway through
                ' leaves the earlier sections in the tree and skips the later ones.
                AddAndCompareDatasets(LeftSource.Datasets, RightSource.Datasets)
                AddAndCompareGOOSEPublishes(LeftSource.GoosePublishes, RightSource.GoosePublishes)
                AddAndCompareGOOSESubscribes(LeftSource.GooseSubscribes, RightSource.GooseSubscribes)
                AddAndCompareReportControls(LeftSource.ReportControls, RightSource.ReportControls)
                AddAndCompareDeadbands(LeftSource.LNwithDeadbands, RightSource.LNwithDeadbands)

                ' Because this sits inside the Try, the yellow highlight condition is never added
                ' if any comparison above throws.
                SetBackColors()
            Catch ex As Exception
                log.Warn(ex)
                ' The message appears over whatever sections were added before the failure; the
                ' expand, count and collapse steps below still run on that partial tree.
                MessageBox.Show("Failed to compare all settings.", "", MessageBoxButtons.OK, MessageBoxIcon.Stop)
            End Try

            ' VisibleNodesCount in SetLabels counts only rows reachable through expanded parents,
            ' so the whole tree is expanded for counting and collapsed again for display.
            .ExpandAll()
            SetLabels()
            .CollapseAll()
        End With

    End Sub

#Region "GeneralInfo"
    Private Sub AddAndCompareGeneralInfo(ByVal LeftSource As Basler.BEST61850.Logic.IEDPropertiesData, ByVal LeftStyleNumber As String, ByVal RightSource As Basler.BEST61850.Logic.IEDPropertiesData, ByVal RightStyleNumber As String)
        ' Section headers start as "=" and become "≠" only when some descendant difference calls
        ' MarkAncestorsNotEqual.
        Dim GeneralNode As DevExpress.XtraTreeList.Nodes.TreeListNode = uiCompareList.Nodes.Add(New Object() {"Device Info", EqualSign, "Device Info"})

        ' A missing properties object becomes all empty strings, so each field row shows only the
        ' other side's value and is marked different. If both are missing, every field row is
        ' skipped because AddAndCompareNode adds nothing when both sides are empty.
        If LeftSource Is Nothing Then LeftSource = New Basler.BEST61850.Logic.IEDPropertiesData("", "", "", "", "", "", "", "", "", False)
        If RightSource Is Nothing Then RightSource = New Basler.BEST61850.Logic.IEDPropertiesData("", "", "", "", "", "", "", "", "", False)

        AddAndCompareNode(GeneralNode, LeftSource.IEDName, RightSource.IEDName, "IED Name")
        AddAndCompareNode(GeneralNode, LeftSource.IEDManufacturer, RightSource.IEDManufacturer, "Manufacturer")
        AddAndCompareNode(GeneralNode, LeftSource.IEDType, RightSource.IEDType, "Type")
        AddAndCompareNode(GeneralNode, LeftSource.IEDDescription, RightSource.IEDDescription, "Description")
        AddAndCompareNode(GeneralNode, LeftStyleNumber, RightStyleNumber, "Model Number")
        AddAndCompareNode(GeneralNode, LeftSource.IPAddress, RightSource.IPAddress, "IP Address")
        AddAndCompareNode(GeneralNode, LeftSource.Subnet, RightSource.Subnet, "Subnet Mask")
        AddAndCompareNode(GeneralNode, LeftSource.Gateway, RightSource.Gateway, "Default Gateway")
        AddAndCompareNode(GeneralNode, LeftSource.ConfigRev, RightSource.ConfigRev, "Revision")

    End Sub

#End Region

#Region "Datasets"
    ''' <summary>
    ''' Datasets are paired by Name only. For example, with left [A, B] and right [B, C], the first
    ''' pass emits A with a blank right side and B against B, and the second pass emits C with a
    ''' blank left side. B is not emitted twice because the second pass only takes right items with
    ''' no left match. If the right list has two datasets of the same name, only the first is
    ''' compared.
    ''' </summary>
    Private Sub AddAndCompareDatasets(ByVal LeftSource As List(Of Basler.BEST61850.Logic.DatasetData), ByVal RightSource As List(Of Basler.BEST61850.Logic.DatasetData))
        Dim DatasetsNode As DevExpress.XtraTreeList.Nodes.TreeListNode = uiCompareList.Nodes.Add(New Object() {"Datasets", EqualSign, "Datasets"})

        If LeftSource Is Nothing Then LeftSource = New List(Of Basler.BEST61850.Logic.DatasetData)
        If RightSource Is Nothing Then RightSource = New List(Of Basler.BEST61850.Logic.DatasetData)

        For Each LeftDataset As Basler.BEST61850.Logic.DatasetData In LeftSource
            Dim FoundDataset As IEnumerable(Of Basler.BEST61850.Logic.DatasetData) = From dataset In RightSource Where dataset.Name = LeftDataset.Name Select dataset
            If FoundDataset.Count >= 1 Then
                AddAndCompareDataset(DatasetsNode, LeftDataset, FoundDataset(0))
            Else
                AddAndCompareDataset(DatasetsNode, LeftDataset, Nothing)
            End If
        Next

        'check right to left so that we don't duplicate information
        For Each RightDataset As Basler.BEST61850.Logic.DatasetData In RightSource
            Dim FoundDataset As IEnumerable(Of Basler.BEST61850.Logic.DatasetData) = From dataset In LeftSource Where dataset.Name = RightDataset.Name Select dataset
            If FoundDataset.Count = 0 Then
                AddAndCompareDataset(DatasetsNode, Nothing, RightDataset)
            End If
        Next

    End Sub
    Private Sub AddAndCompareDataset(ByVal Parent As DevExpress.XtraTreeList.Nodes.TreeListNode, ByVal LeftSource As Basler.BEST61850.Logic.DatasetData, ByVal RightSource As Basler.BEST61850.Logic.DatasetData)
        ' A missing dataset becomes an empty placeholder with no details, so every row below it
        ' shows only the present side.
        If LeftSource Is Nothing Then LeftSource = New Basler.BEST61850.Logic.DatasetData("", "", New List(Of Basler.BEST61850.Logic.DatasetDataDetails))
        If RightSource Is Nothing Then RightSource = New Basler.BEST61850.Logic.DatasetData("", "", New List(Of Basler.BEST61850.Logic.DatasetDataDetails))

        ' The name row becomes the parent of the description and attribute rows, so their
        ' differences propagate through it to the section header.
        Dim DatasetNode As DevExpress.XtraTreeList.Nodes.TreeListNode = AddAndCompareNode(Parent, LeftSource.Name, RightSource.Name, "Name")
        AddAndCompareNode(DatasetNode, LeftSource.Description, RightSource.Description, "Description")

        AddAndCompareDatasetDetails(DatasetNode, LeftSource.DatasetDataDetails, RightSource.DatasetDataDetails)
    End Sub
    ''' <summary>
    ''' Attributes are paired on all seven key fields, which are also the only fields shown. A
    ''' paired attribute therefore always has equal child rows, and differences appear only as
    ''' unpaired attributes.
    ''' </summary>
    Private Sub AddAndCompareDatasetDetails(ByVal node As DevExpress.XtraTreeList.Nodes.TreeListNode, ByVal LeftSource As List(Of Basler.BEST61850.Logic.DatasetDataDetails), ByVal RightSource As List(Of Basler.BEST61850.Logic.DatasetDataDetails))
        If LeftSource Is Nothing Then LeftSource = New List(Of Basler.BEST61850.Logic.DatasetDataDetails)
        If RightSource Is Nothing Then RightSource = New List(Of Basler.BEST61850.Logic.DatasetDataDetails)

        For Each LeftDetail As Basler.BEST61850.Logic.DatasetDataDetails In LeftSource
            Dim FoundDetail As IEnumerable(Of Basler.BEST61850.Logic.DatasetDataDetails) = From detail In RightSource Where _
                detail.LDInst = LeftDetail.LDInst AndAlso _
                detail.LogicalNode.Prefix = LeftDetail.LogicalNode.Prefix AndAlso _
                detail.LogicalNode.LogicalNodeClass = LeftDetail.LogicalNode.LogicalNodeClass AndAlso _
                detail.LogicalNode.Instance = LeftDetail.LogicalNode.Instance AndAlso _
                detail.FC = LeftDetail.FC AndAlso _
                detail.DOName = LeftDetail.DOName AndAlso _
                detail.DAName = LeftDetail.DAName Select detail

            Dim DetailNode As DevExpress.XtraTreeList.Nodes.TreeListNode
            If FoundDetail.Count >= 1 Then
                ' Paired attributes get an "=" header, and the child rows added under it are all
                ' equal because of how the match above was made.
                DetailNode = node.Nodes.Add(New Object() {"Attribute", EqualSign, "Attribute"})
                AddAndCompareDatasetDetial(DetailNode, LeftDetail, FoundDetail(0))
            Else
                ' The right cell is left blank so the row reads as present only on the left.
                DetailNode = node.Nodes.Add(New Object() {"Attribute", NotEqualsign, ""})
                AddAndCompareDatasetDetial(DetailNode, LeftDetail, Nothing)
                ' When every field of the unpaired attribute is empty, no child row is added, and
                ' this call is then the only thing that flags the dataset row and its ancestors.
                MarkAncestorsNotEqual(node)
            End If
        Next

        ' The second pass adds only right attributes that have no left partner, mirroring the
        ' first pass with the blank cell on the left.
        For Each RightDetail As Basler.BEST61850.Logic.DatasetDataDetails In RightSource
            Dim FoundDetail As IEnumerable(Of Basler.BEST61850.Logic.DatasetDataDetails) = From detail In LeftSource Where _
                detail.LDInst = RightDetail.LDInst AndAlso _
                detail.LogicalNode.Prefix = RightDetail.LogicalNode.Prefix AndAlso _
                detail.LogicalNode.LogicalNodeClass = RightDetail.LogicalNode.LogicalNodeClass AndAlso _
                detail.LogicalNode.Instance = RightDetail.LogicalNode.Instance AndAlso _
                detail.FC = RightDetail.FC AndAlso _
                detail.DOName = RightDetail.DOName AndAlso _
                detail.DAName = RightDetail.DAName Select detail
            If FoundDetail.Count = 0 Then
                Dim DetailNode As DevExpress.XtraTreeList.Nodes.TreeListNode = node.Nodes.Add(New Object() {"", NotEqualsign, "Attribute"})
                AddAndCompareDatasetDetial(DetailNode, Nothing, RightDetail)
                MarkAncestorsNotEqual(node)
            End If
        Next
    End Sub
    Private Sub AddAndCompareDatasetDetial(ByVal node As DevExpress.XtraTreeList.Nodes.TreeListNode, ByVal LeftSource As Basler.BEST61850.Logic.DatasetDataDetails, ByVal RightSource As Basler.BEST61850.Logic.DatasetDataDetails)
        ' The placeholder also needs an empty logical node, because the rows below read its
        ' prefix, class and instance.
        If LeftSource Is Nothing Then LeftSource = New Basler.BEST61850.Logic.DatasetDataDetails("", New Basler.BEST61850.Logic.LogicalNodeData("", "", "", ""), "", "", "")
        If RightSource Is Nothing Then RightSource = New Basler.BEST61850.Logic.DatasetDataDetails("", New Basler.BEST61850.Logic.LogicalNodeData("", "", "", ""), "", "", "")

        AddAndCompareNode(node, LeftSource.LDInst, RightSource.LDInst, "LD Inst")
        AddAndCompareNode(node, LeftSource.LogicalNode.Prefix, RightSource.LogicalNode.Prefix, "Prefix")
        AddAndCompareNode(node, LeftSource.LogicalNode.LogicalNodeClass, RightSource.LogicalNode.LogicalNodeClass, "LN Class")
        AddAndCompareNode(node, LeftSource.LogicalNode.Instance, RightSource.LogicalNode.Instance, "LN Instance")
        AddAndCompareNode(node, LeftSource.FC, RightSource.FC, "FC")
        AddAndCompareNode(node, LeftSource.DOName, RightSource.DOName, "DO Name")
        AddAndCompareNode(node, LeftSource.DAName, RightSource.DAName, "DA Name")

    End Sub
#End Region

#Region "GOOSE Publishes"
    Private Sub AddAndCompareGOOSEPublishes(ByVal LeftSource As List(Of Basler.BEST61850.Logic.GoosePublishData), ByVal RightSource As List(Of Basler.BEST61850.Logic.GoosePublishData))
        ' Control blocks are paired by CBName, and the first match wins; the same two-pass pattern
        ' as for datasets adds right-only blocks afterwards.
        Dim GOOSEPublishNode As DevExpress.XtraTreeList.Nodes.TreeListNode = uiCompareList.Nodes.Add(New Object() {"Published IED GOOSE", EqualSign, "Published IED GOOSE"})

        If LeftSource Is Nothing Then LeftSource = New List(Of Basler.BEST61850.Logic.GoosePublishData)
        If RightSource Is Nothing Then RightSource = New List(Of Basler.BEST61850.Logic.GoosePublishData)

        For Each LeftPublish As Basler.BEST61850.Logic.GoosePublishData In LeftSource
            Dim FoundPublish As IEnumerable(Of Basler.BEST61850.Logic.GoosePublishData) = From GoosePub In RightSource Where GoosePub.CBName = LeftPublish.CBName Select GoosePub
            If FoundPublish.Count > 0 Then
                AddAndCompareGOOSEPublish(GOOSEPublishNode, LeftPublish, FoundPublish(0))
            Else
                AddAndCompareGOOSEPublish(GOOSEPublishNode, LeftPublish, Nothing)
            End If
        Next
        'in case there were Publishes in RightSource but not in LeftSource
        For Each RightPublish As Basler.BEST61850.Logic.GoosePublishData In RightSource
            Dim FoundPublish As IEnumerable(Of Basler.BEST61850.Logic.GoosePublishData) = From GoosePub In LeftSource Where GoosePub.CBName = RightPublish.CBName Select GoosePub
            If FoundPublish.Count = 0 Then
                AddAndCompareGOOSEPublish(GOOSEPublishNode, Nothing, RightPublish)
            End If
        Next
    End Sub

    Private Sub AddAndCompareGOOSEPublish(ByVal node As DevExpress.XtraTreeList.Nodes.TreeListNode, ByVal LeftSource As Basler.BEST61850.Logic.GoosePublishData, ByVal RightSource As Basler.BEST61850.Logic.GoosePublishData)
        ' MaxTime becomes text only for a block that is present. A missing side therefore shows a
        ' blank cell instead of the placeholder's 0 printed as "0", and the row reads as
        ' one-sided.
        Dim LeftMaxTime As String
        If LeftSource Is Nothing Then
            LeftSource = New Basler.BEST61850.Logic.GoosePublishData("", "", "", "", "", "", "", "", New List(Of Basler.BEST61850.Logic.GoosePublishDataDetails), 0)
            LeftMaxTime = ""
        Else
            LeftMaxTime = LeftSource.MaxTime.ToString()
        End If

        Dim RightMaxTime As String
        If RightSource Is Nothing Then
            RightSource = New Basler.BEST61850.Logic.GoosePublishData("", "", "", "", "", "", "", "", New List(Of Basler.BEST61850.Logic.GoosePublishDataDetails), 0)
            RightMaxTime = ""
        Else
            RightMaxTime = RightSource.MaxTime.ToString()
        End If

        ' node is reassigned to the CB name row, so the dataset and property rows below nest under
        ' it rather than under the section header.
        node = AddAndCompareNode(node, LeftSource.CBName, RightSource.CBName, "CB Name")
        ' The dataset contents collapse into a single row. Its sign comes from comparing the
        ' members, not from the dataset names shown in it.
        AddAndCompareGoosePublishDatasetDetails(node, LeftSource.DataSetName, LeftSource.GoosePublishDataDetails, RightSource.DataSetName, RightSource.GoosePublishDataDetails)
        AddAndCompareNode(node, LeftSource.ConfRev, RightSource.ConfRev, "Conf Rev")
        AddAndCompareNode(node, LeftSource.AppID, RightSource.AppID, "App ID")
        AddAndCompareNode(node, LeftSource.GooseID, RightSource.GooseID, "Go ID")
        AddAndCompareNode(node, LeftSource.MacAddress, RightSource.MacAddress, "Mac Address")
        AddAndCompareNode(node, LeftSource.VLanID, RightSource.VLanID, "VLan ID")
        AddAndCompareNode(node, LeftSource.VLanPriority, RightSource.VLanPriority, "VLan Priority")
        AddAndCompareNode(node, LeftMaxTime, RightMaxTime, "Max Time")

    End Sub

    Private Sub AddAndCompareGoosePublishDatasetDetails(ByVal Parent As DevExpress.XtraTreeList.Nodes.TreeListNode, ByVal LeftDatasetName As String, ByVal LeftDetails As List(Of Basler.BEST61850.Logic.GoosePublishDataDetails), ByVal RightDatasetName As String, ByVal RightDetails As List(Of Basler.BEST61850.Logic.GoosePublishDataDetails))
        If LeftDetails Is Nothing Then LeftDetails = New List(Of Basler.BEST61850.Logic.GoosePublishDataDetails)
        If RightDetails Is Nothing Then RightDetails = New List(Of Basler.BEST61850.Logic.GoosePublishDataDetails)

        'compare both ways so that we know if something is in either set that isn't in the other set
        Dim leftMatches As Boolean = CompareGOOSEPublishDatasets(LeftDetails, RightDetails)
        Dim rightMatches As Boolean = CompareGOOSEPublishDatasets(RightDetails, LeftDetails)

        If leftMatches AndAlso rightMatches Then
            'everything matched, so "="
            Parent.Nodes.Add(New Object() {String.Format("Dataset: {0}", LeftDatasetName), EqualSign, String.Format("Dataset: {0}", RightDatasetName)})
        Else
            'one or both differ, so "≠"
            Parent.Nodes.Add(New Object() {String.Format("Dataset: {0}", LeftDatasetName), NotEqualsign, String.Format("Dataset: {0}", RightDatasetName)})
            MarkAncestorsNotEqual(Parent)
        End If

    End Sub

    ''' <summary>
    ''' Returns True when each entry of dataset1 has at least one entry in dataset2 that is equal on
    ''' all six fields, and stops at the first miss. An empty dataset1 returns True.
    ''' </summary>
    Private Function CompareGOOSEPublishDatasets(ByVal dataset1 As List(Of Basler.BEST61850.Logic.GoosePublishDataDetails), ByVal dataset2 As List(Of Basler.BEST61850.Logic.GoosePublishDataDetails)) As Boolean
        Dim match As Boolean = True
        For Each LeftDetail As Basler.BEST61850.Logic.GoosePublishDataDetails In dataset1
            Dim FoundDetail As IEnumerable(Of Basler.BEST61850.Logic.GoosePublishDataDetails) = From detail In dataset2 Where _
                detail.DAName = LeftDetail.DAName AndAlso _
                detail.DataSetName = LeftDetail.DataSetName AndAlso _
                detail.DOName = LeftDetail.DOName AndAlso _
                detail.FC = LeftDetail.FC AndAlso _
                detail.LDInst = LeftDetail.LDInst AndAlso _
                detail.LogicalNode = LeftDetail.LogicalNode Select detail

            If FoundDetail.Count = 0 Then
                match = False
                Exit For
            End If
        Next

        Return match
    End Function

#End Region

#Region "GOOSE Subscribes"
    Private Sub AddAndCompareGOOSESubscribes(ByVal LeftSource As List(Of Basler.BEST61850.Logic.GooseSubscribeData), ByVal RightSource As List(Of Basler.BEST61850.Logic.GooseSubscribeData))
        ' Subscriptions are paired only when both Source and Destination compare equal. A pair
        ' that differs in either therefore shows up as one left-only entry and one right-only
        ' entry rather than as a single differing pair.
        Dim GOOSESubscribeNode As DevExpress.XtraTreeList.Nodes.TreeListNode = uiCompareList.Nodes.Add(New Object() {"Subscribed IED GOOSE", EqualSign, "Subscribed IED GOOSE"})

        If LeftSource Is Nothing Then LeftSource = New List(Of Basler.BEST61850.Logic.GooseSubscribeData)
        If RightSource Is Nothing Then RightSource = New List(Of Basler.BEST61850.Logic.GooseSubscribeData)

        For Each LeftSubscribe As Basler.BEST61850.Logic.GooseSubscribeData In LeftSource
            Dim FoundSubscribes As IEnumerable(Of Basler.BEST61850.Logic.GooseSubscribeData) = From data In RightSource Where LeftSubscribe.Source = data.Source AndAlso LeftSubscribe.Destination = data.Destination Select data
            If FoundSubscribes.Count > 0 Then
                AddAndCompareGOOSESubscribe(GOOSESubscribeNode, LeftSubscribe, FoundSubscribes(0))
            Else
                AddAndCompareGOOSESubscribe(GOOSESubscribeNode, LeftSubscribe, Nothing)
            End If
        Next
        'in case there were Subscribes in RightSource but not in LeftSource
        For Each RightSubscribe As Basler.BEST61850.Logic.GooseSubscribeData In RightSource
            Dim FoundSubscribes As IEnumerable(Of Basler.BEST61850.Logic.GooseSubscribeData) = From data In LeftSource Where RightSubscribe.Source = data.Source AndAlso RightSubscribe.Destination = data.Destination Select data
            If FoundSubscribes.Count = 0 Then
                AddAndCompareGOOSESubscribe(GOOSESubscribeNode, Nothing, RightSubscribe)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds a Subscription row with Source and Mapped To child groups. The headings on a missing
    ''' side are blanked, so only the present side shows labels.
    ''' </summary>
    Private Sub AddAndCompareGOOSESubscribe(ByVal node As DevExpress.XtraTreeList.Nodes.TreeListNode, ByVal LeftData As Basler.BEST61850.Logic.GooseSubscribeData, ByVal rightData As Basler.BEST61850.Logic.GooseSubscribeData)

        Dim leftTitle As String = "Subscription"
        Dim leftAddress As String = "Mapped To"
        Dim leftSource As String = "Source"

        Dim rightTitle As String = "Subscription"
        Dim rightAddress As String = "Mapped To"
        Dim rightSource As String = "Source"

        If LeftData Is Nothing Then
            leftTitle = ""
            leftAddress = ""
            leftSource = ""
            LeftData = New Basler.BEST61850.Logic.GooseSubscribeData(New Basler.BEST61850.Logic.SubscribeSource("", "", "", "", New Basler.BEST61850.Logic.DataTags("")), New Basler.BEST61850.Logic.SubscribeDestination("", "", ""))
        End If
        If rightData Is Nothing Then
            rightTitle = ""
            rightAddress = ""
            rightSource = ""
            rightData = New Basler.BEST61850.Logic.GooseSubscribeData(New Basler.BEST61850.Logic.SubscribeSource("", "", "", "", New Basler.BEST61850.Logic.DataTags("")), New Basler.BEST61850.Logic.SubscribeDestination("", "", ""))
        End If

        'this is broken into two groups, Source and Destination
        'first a nodefor source & dest
        'then child nodes for subheadings
        node = node.Nodes.Add(New Object() {leftTitle, EqualSign, rightTitle})

        ' The group rows are added directly with "=" rather than through AddAndCompareNode; they
        ' turn "≠" only when a field row beneath them differs and marks its ancestors.
        Dim sourceNode As DevExpress.XtraTreeList.Nodes.TreeListNode = node.Nodes.Add(New Object() {leftSource, EqualSign, rightSource})
        AddAndCompareNode(sourceNode, LeftData.Source.IEDName, rightData.Source.IEDName, "IED Name")
        AddAndCompareNode(sourceNode, LeftData.Source.LDInst, rightData.Source.LDInst, "LDevice")
        AddAndCompareNode(sourceNode, LeftData.Source.GooseControlBlock, rightData.Source.GooseControlBlock, "Goose Control Block")
        AddAndCompareNode(sourceNode, LeftData.Source.Dataset, rightData.Source.Dataset, "Dataset")
        ' Data tags are compared by their ToString text, and the placeholder for a missing side is
        ' built from an empty tag.
        AddAndCompareNode(sourceNode, LeftData.Source.DataTags.ToString(), rightData.Source.DataTags.ToString(), "Data Tags")

        Dim destNode As DevExpress.XtraTreeList.Nodes.TreeListNode = node.Nodes.Add(New Object() {leftAddress, EqualSign, rightAddress})
        AddAndCompareNode(destNode, LeftData.Destination.IEDName, rightData.Destination.IEDName, "IED Name")
        AddAndCompareNode(destNode, LeftData.Destination.LDInst, rightData.Destination.LDInst, "LDevice")
        AddAndCompareNode(destNode, LeftData.Destination.InternalAddress, rightData.Destination.InternalAddress, "Internal Address")

    End Sub
#End Region

#Region "ReportControls"
    ''' <summary>
    ''' Report controls are paired by Name, and the first match wins; right-only controls are added
    ''' in the second pass.
    ''' </summary>
    Private Sub AddAndCompareReportControls(ByVal LeftSource As List(Of Basler.BEST61850.Logic.ReportControlData), ByVal RightSource As List(Of Basler.BEST61850.Logic.ReportControlData))
        Dim ReportControlsNode As DevExpress.XtraTreeList.Nodes.TreeListNode = uiCompareList.Nodes.Add(New Object() {"Report Controls", EqualSign, "Report Controls"})

        If LeftSource Is Nothing Then LeftSource = New List(Of Basler.BEST61850.Logic.ReportControlData)
        If RightSource Is Nothing Then RightSource = New List(Of Basler.BEST61850.Logic.ReportControlData)


        For Each LeftRC As Basler.BEST61850.Logic.ReportControlData In LeftSource
            Dim FoundRC As IEnumerable(Of Basler.BEST61850.Logic.ReportControlData) = From rc In RightSource Where rc.Name = LeftRC.Name Select rc
            If FoundRC.Count > 0 Then
                AddAndCompareReportControl(ReportControlsNode, LeftRC, FoundRC(0))
            Else
                AddAndCompareReportControl(ReportControlsNode, LeftRC, Nothing)
            End If
        Next
        'in case there were more RCs in RightSource than were in LeftSource
        For Each RightRC As Basler.BEST61850.Logic.ReportControlData In RightSource
            Dim FoundRC As IEnumerable(Of Basler.BEST61850.Logic.ReportControlData) = From rc In LeftSource Where rc.Name = RightRC.Name Select rc
            If FoundRC.Count = 0 Then
                AddAndCompareReportControl(ReportControlsNode, Nothing, RightRC)
            End If
        Next

    End Sub
    ''' <summary>
    ''' Shows every public property of the report control type as its own row, read through
    ''' reflection, so properties added to that type appear here without further changes.
    ''' </summary>
    Private Sub AddAndCompareReportControl(ByVal node As DevExpress.XtraTreeList.Nodes.TreeListNode, ByVal LeftReportControl As Basler.BEST61850.Logic.ReportControlData, ByVal RightReportControl As Basler.BEST61850.Logic.ReportControlData)
        Const NAME As String = "Name"

        Dim LeftName As String = ""
        Dim RightName As String = ""
        Dim oValue As Object
        Dim LeftoValue As String
        Dim RightoValue As String

        Dim rcInfo As Basler.BEST61850.Logic.ReportControlData = Nothing

        If LeftReportControl IsNot Nothing Then
            LeftName = LeftReportControl.Name
            rcInfo = LeftReportControl
        End If
        If RightReportControl IsNot Nothing Then
            RightName = RightReportControl.Name
            ' When both sides exist, the right control's type supplies the property list because
            ' it is assigned last.
            rcInfo = RightReportControl
        End If

        ' rcInfo is Nothing only when both inputs are Nothing, in which case no rows are added.
        If rcInfo IsNot Nothing Then
            node = AddAndCompareNode(node, LeftName, RightName, "Name")

            ' Row order follows GetProperties, which does not promise declaration order.
            For Each pi As PropertyInfo In rcInfo.GetType().GetProperties()
                ' Name is skipped because it already forms the parent row above.
                If pi.Name <> NAME Then

                    LeftoValue = ""
                    If LeftReportControl IsNot Nothing Then
                        oValue = pi.GetValue(LeftReportControl, Nothing)
                        ' A Nothing property value becomes an empty string. Values are compared as
                        ' ToString text through AddAndCompareNode, so case and surrounding spaces
                        ' are ignored.
                        If oValue IsNot Nothing Then LeftoValue = oValue.ToString()
                    End If

                    RightoValue = ""
                    If RightReportControl IsNot Nothing Then
                        oValue = pi.GetValue(RightReportControl, Nothing)
                        If oValue IsNot Nothing Then RightoValue = oValue.ToString()
                    End If

                    ' Builds the label by putting a space before every character after the first
                    ' whose upper-case form equals itself, which includes capitals, digits and
                    ' punctuation. For example, "BufTime" becomes "Buf Time", "RptID" becomes "Rpt
                    ' I D" and "Opt2" becomes "Opt 2".
                    Dim prefix As String = ""
                    prefix &= pi.Name(0)
                    For i As Integer = 1 To pi.Name.Length - 1
                        If pi.Name(i).ToString.ToUpper = pi.Name(i).ToString Then prefix &= " "
                        prefix &= pi.Name(i)
                    Next

                    AddAndCompareNode(node, LeftoValue, RightoValue, prefix)
                End If
            Next
        End If

    End Sub
#End Region


#Region "Deadbands"
    ''' <summary>
    ''' Deadband entries are paired on five fields (LN class, LN type, instance, prefix and
    ''' logical-device instance); the first match wins, and right-only entries are added in the
    ''' second pass.
    ''' </summary>
    Private Sub AddAndCompareDeadbands(ByVal LeftSource As List(Of Basler.BEST61850.Logic.DeadbandData), ByVal RightSource As List(Of Basler.BEST61850.Logic.DeadbandData))
        Dim deadbandsNode As DevExpress.XtraTreeList.Nodes.TreeListNode = uiCompareList.Nodes.Add(New Object() {"Deadbands", EqualSign, "Deadbands"})

        If LeftSource Is Nothing Then LeftSource = New List(Of Basler.BEST61850.Logic.DeadbandData)
        If RightSource Is Nothing Then RightSource = New List(Of Basler.BEST61850.Logic.DeadbandData)

        For Each LeftDB As Basler.BEST61850.Logic.DeadbandData In LeftSource
            Dim FoundDBs As IEnumerable(Of Basler.BEST61850.Logic.DeadbandData) = From db In RightSource Where db.LNClass = LeftDB.LNClass AndAlso db.LNType = LeftDB.LNType AndAlso db.Inst = LeftDB.Inst AndAlso db.Prefix = LeftDB.Prefix AndAlso db.LDeviceInst = LeftDB.LDeviceInst Select db
            If FoundDBs.Count > 0 Then
                AddAndCompareDeadband(deadbandsNode, LeftDB, FoundDBs(0))
            Else
                AddAndCompareDeadband(deadbandsNode, LeftDB, Nothing)
            End If
        Next

        For Each rightDB As Basler.BEST61850.Logic.DeadbandData In RightSource
            Dim FoundDBs As IEnumerable(Of Basler.BEST61850.Logic.DeadbandData) = From db In LeftSource Where db.LNClass = rightDB.LNClass AndAlso db.LNType = rightDB.LNType AndAlso db.Inst = rightDB.Inst AndAlso db.Prefix = rightDB.Prefix AndAlso db.LDeviceInst = rightDB.LDeviceInst Select db
            If FoundDBs.Count = 0 Then
                AddAndCompareDeadband(deadbandsNode, Nothing, rightDB)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The parent row label joins the logical-device instance and the LN type with a literal "$".
    ''' For example, LDeviceInst "A" and LNType "B" give "LN: A$B".
    ''' </summary>
    Private Sub AddAndCompareDeadband(ByVal Parent As DevExpress.XtraTreeList.Nodes.TreeListNode, ByVal LeftDeadband As Basler.BEST61850.Logic.DeadbandData, ByVal RightDeadBand As Basler.BEST61850.Logic.DeadbandData)
        Dim LeftID As String = ""
        Dim RightID As String = ""

        If LeftDeadband IsNot Nothing Then
            LeftID = $"{LeftDeadband.LDeviceInst}${LeftDeadband.LNType}"
        Else
            LeftDeadband = New Basler.BEST61850.Logic.DeadbandData("", "", "", "", "")
        End If

        If RightDeadBand IsNot Nothing Then
            RightID = $"{RightDeadBand.LDeviceInst}${RightDeadBand.LNType}"
        Else
            RightDeadBand = New Basler.BEST61850.Logic.DeadbandData("", "", "", "", "")
        End If

        ' For a one-sided entry the other ID stays empty, so this row is "≠" and every value row
        ' below it is one-sided.
        Dim node As DevExpress.XtraTreeList.Nodes.TreeListNode = AddAndCompareNode(Parent, LeftID, RightID, "LN")

        For Each LeftVal As Basler.BEST61850.Logic.DeadbandDetails In LeftDeadband.Items
            ' Values are paired by DOName and SDName. The row label joins those two with "$", and
            ' each Val is compared as text.
            Dim FoundDetails As IEnumerable(Of Basler.BEST61850.Logic.DeadbandDetails) = From val In RightDeadBand.Items Where val.DOName = LeftVal.DOName AndAlso val.SDName = LeftVal.SDName Select val
            If FoundDetails.Count > 0 Then
                AddAndCompareNode(node, LeftVal.Val.ToString(), FoundDetails(0).Val.ToString(), $"{LeftVal.DOName}${LeftVal.SDName}")
            Else
                ' A value missing on the right gets an empty right cell, which AddAndCompareNode
                ' marks as "≠".
                AddAndCompareNode(node, LeftVal.Val.ToString(), "", $"{LeftVal.DOName}${LeftVal.SDName}")
            End If
        Next

        For Each RightVal As Basler.BEST61850.Logic.DeadbandDetails In RightDeadBand.Items
            Dim FoundDetails As IEnumerable(Of Basler.BEST61850.Logic.DeadbandDetails) = From val In LeftDeadband.Items Where val.DOName = RightVal.DOName AndAlso val.SDName = RightVal.SDName Select val
            If FoundDetails.Count = 0 Then
                AddAndCompareNode(node, "", RightVal.Val.ToString(), $"{RightVal.DOName}${RightVal.SDName}")
            End If
        Next

    End Sub

#End Region
    ''' <summary>
    ''' Both radio buttons share this handler, and the filter applied depends on which button raised
    ''' the event.
    ''' </summary>
    Private Sub ShowRB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles uiShowDiffsRB.CheckedChanged, uiShowAllRB.CheckedChanged
        Dim rb As RadioButton = TryCast(sender, RadioButton)
        If TypeOf sender Is RadioButton AndAlso CType(sender, RadioButton) Is uiShowDiffsRB Then
            ShowNonMatchingItems()

        End If

        If rb Is uiShowAllRB Then
            ShowAllItems()
        End If
    End Sub

    Private Sub ShowAllItems()
        uiCompareList.ActiveFilterString = String.Empty
    End Sub

    Private Sub ShowNonMatchingItems()
        ' Keeps rows whose Sign column is not "=". Every row is created with either "=" or "≠", so
        ' these are the "≠" rows.
        uiCompareList.ActiveFilterString = "[Sign]<>'='"
    End Sub

    'Leave Prefix empty if the values don't need a tag at the beginning
    Private Function AddAndCompareNode(ByVal Parent As DevExpress.XtraTreeList.Nodes.TreeListNode, ByVal LeftItem As String, ByVal RightItem As String, ByVal Prefix As String) As DevExpress.XtraTreeList.Nodes.TreeListNode
        Dim node As DevExpress.XtraTreeList.Nodes.TreeListNode
        If LeftItem Is Nothing Then LeftItem = ""
        If RightItem Is Nothing Then RightItem = ""
        If LeftItem = "" AndAlso RightItem = "" Then
            node = Nothing
        Else
            If Not String.IsNullOrWhiteSpace(LeftItem) Then LeftItem = String.Format("{0}: {1}", Prefix, LeftItem)
            If Not String.IsNullOrWhiteSpace(RightItem) Then RightItem = String.Format("{0}: {1}", Prefix, RightItem)

            If LeftItem.ToUpper.Trim = RightItem.ToUpper.Trim Then
                node = Parent.Nodes.Add(New Object() {LeftItem, EqualSign, RightItem})
            Else
                ' Flags Parent and each of its ancestors; the new row itself carries "≠" in its
                ' own sign cell.
                MarkAncestorsNotEqual(Parent)
                node = Parent.Nodes.Add(New Object() {LeftItem, NotEqualsign, RightItem})
            End If
        End If
        Return node

    End Function
    ''' <summary>
    ''' Writes "≠" into column 1 of FirstNode and of each ancestor up to the root. Rows are never
    ''' set back to "=", so one difference anywhere below keeps the whole chain marked. A Nothing
    ''' node is ignored.
    ''' </summary>
    Private Sub MarkAncestorsNotEqual(ByVal FirstNode As DevExpress.XtraTreeList.Nodes.TreeListNode)
        If FirstNode IsNot Nothing Then
            FirstNode.SetValue(1, NotEqualsign)

            Dim MyParent As DevExpress.XtraTreeList.Nodes.TreeListNode = FirstNode
            Do While MyParent.ParentNode IsNot Nothing
                MyParent = MyParent.ParentNode
                MyParent.SetValue(1, NotEqualsign)
            Loop
        End If
    End Sub

    Private Sub SetBackColors()
        ' A single condition paints the whole row yellow when the sign column equals "≠". This
        ' covers both the differing field rows and the ancestors marked above them.
        Dim con As New StyleFormatCondition

        con.Appearance.BackColor = Color.Yellow
        con.ApplyToRow = True
        con.Value1 = NotEqualsign
        con.Condition = DevExpress.XtraGrid.FormatConditionEnum.Equal
        con.Column = uiCompareList.Columns(1)
        con.Appearance.Options.UseBackColor = True
        uiCompareList.FormatConditions.Add(con)
    End Sub

    ''' <summary>
    ''' Counts visible rows first with no filter and then with the difference filter, and clears the
    ''' filter at the end. Because ancestors are marked too, one differing field under a dataset
    ''' adds three to the difference count: the field row, the dataset name row and the Datasets
    ''' header.
    ''' </summary>
    Private Sub SetLabels()
        Dim NumItems As Integer = uiCompareList.VisibleNodesCount
        uiTotalLabel.Text = String.Format("Total Items: {0}", NumItems)

        ShowNonMatchingItems()
        Dim NumDiffs As Integer = uiCompareList.VisibleNodesCount
        uiDiffLabel.Text = String.Format("Differences: {0}", NumDiffs)
        ShowAllItems()

        'go to the top
        uiCompareList.SetFocusedNode(uiCompareList.Nodes.FirstNode)

    End Sub


End Class
