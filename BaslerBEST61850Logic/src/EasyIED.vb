''' <summary>
''' One device of the substation configuration. Every field is set once in the constructor and never
''' reassigned, but the lists are the caller's own instances and stay mutable.
''' </summary>
Public Class EasyIED
    Private ReadOnly _name As String
    Private ReadOnly _logicalNodes As List(Of LogicalNodeData)
    Private ReadOnly _LNwithDeadBands As List(Of DeadbandData)
    Private ReadOnly _iEDProperties As IEDPropertiesData
    Private ReadOnly _gooseSubscribes As List(Of GooseSubscribeData)
    Private ReadOnly _goosePublishes As List(Of GoosePublishData)
    Private ReadOnly _gooseControls As List(Of GooseControlData)
    ''' <summary>
    ''' The Basler flag comes in as a constructor argument; it is not worked out from the IED
    ''' properties.
    ''' </summary>
    Private ReadOnly _isBasler As Boolean
    Private ReadOnly _privateData As BEST61850PrivateData
    Private ReadOnly _datasets As List(Of DatasetData)
    Private ReadOnly _reportControls As List(Of ReportControlData)

    ''' <summary>
    ''' Creates and returns an easyIED
    ''' </summary>
    ''' <param name="name">IED name</param>
    ''' <param name="logicalNodes">IED logical nodes</param>
    ''' <param name="iedProperties">IED properties</param>
    ''' <param name="gooseSubscribes">IED subscribes</param>
    ''' <param name="goosePublishes">IED publishes</param>
    ''' <param name="gooseControls">IED gooseControls for GSEControlBlocks</param>
    ''' <param name="isBasler">Is the IED a Basler device(needed for relay id and device type</param>
    ''' <param name="privateData">Private data in order to access AppID and Private Version</param>
    ''' <param name="datasets">Datasets in the IED</param>
    ''' <param name="reportControls">Report Controls in IED</param>
    Public Sub New(ByVal name As String, ByVal logicalNodes As List(Of LogicalNodeData), ByVal iedProperties As IEDPropertiesData, ByVal gooseSubscribes As List(Of GooseSubscribeData), ByVal goosePublishes As List(Of GoosePublishData), _
                   ByVal gooseControls As List(Of GooseControlData), ByVal isBasler As Boolean, ByVal privateData As BEST61850PrivateData, ByVal datasets As List(Of DatasetData), _
                   ByVal reportControls As List(Of ReportControlData), ByVal LNwithDeadbands As List(Of DeadbandData))
        ' No argument is checked here. Any of them may be Nothing, and the matching property then
        ' returns Nothing.
        _name = name
        _logicalNodes = logicalNodes
        _iEDProperties = iedProperties
        _gooseSubscribes = gooseSubscribes
        _goosePublishes = goosePublishes
        _gooseControls = gooseControls
        _isBasler = isBasler
        _privateData = privateData
        _datasets = datasets
        _reportControls = reportControls
        ' The deadband list is the last constructor parameter even though its field is declared
        ' near the top, so positional callers must pass it last.
        _LNwithDeadBands = LNwithDeadbands
    End Sub

    ''' <summary>
    ''' Gets the name of the IED
    ''' </summary>
    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    ''' <summary>
    ''' Gets all the logical nodes found in the IED
    ''' </summary>
    Public ReadOnly Property LogicalNodes() As List(Of LogicalNodeData)
        Get
            Return _logicalNodes
        End Get
    End Property
    ''' <summary>
    ''' Gets all logical nodes in the IED with analog inputs with vectors holding stRange values
    ''' </summary>
    Public ReadOnly Property LNwithDeadbands() As List(Of DeadbandData)
        Get
            Return _LNwithDeadBands
        End Get
    End Property

    ''' <summary>
    '''  Gets all the appliable properties for the IED
    ''' </summary>
    Public ReadOnly Property IEDProperties() As IEDPropertiesData
        Get
            Return _iEDProperties
        End Get
    End Property

    ''' <summary>
    ''' Gets all GOOSE subscribes for the IED
    ''' </summary>
    Public ReadOnly Property GooseSubscribes() As List(Of GooseSubscribeData)
        Get
            Return _gooseSubscribes
        End Get
    End Property

    ''' <summary>
    ''' Gets all GOOSE publishes for the IED
    ''' </summary>
    Public ReadOnly Property GoosePublishes() As List(Of GoosePublishData)
        Get
            Return _goosePublishes
        End Get
    End Property
    ''' <summary>
    ''' Gets all GOOSE gooseControls and holds relationships between LDs and the LN0's GSEControlBlock
    ''' </summary>
    Public ReadOnly Property GooseControls() As List(Of GooseControlData)
        Get
            Return _gooseControls
        End Get
    End Property

    ''' <summary>
    ''' Gets if the IED is a Basler IED or not
    ''' </summary>
    Public ReadOnly Property IsBasler() As Boolean
        Get
            Return _isBasler
        End Get
    End Property
    ''' <summary>
    ''' Gets the private data 
    ''' </summary>
    Public ReadOnly Property PrivateData() As BEST61850PrivateData
        Get
            Return _privateData
        End Get
    End Property

    ''' <summary>
    ''' Gets all datasets found in the IED
    ''' </summary>
    Public ReadOnly Property Datasets() As List(Of DatasetData)
        Get
            Return _datasets
        End Get
    End Property

    ''' <summary>
    ''' Gets all report controls found in the IED
    ''' </summary>
    Public ReadOnly Property ReportControls() As List(Of ReportControlData)
        Get
            Return _reportControls
        End Get
    End Property


End Class
