''' <summary>
''' Store information needed to define a GCBs attributes
'''     including; name, description, goosedataset, confrev, and appid
''' </summary>
''' <remarks></remarks>
Public Class GooseControlData
    Private ReadOnly _name As String
    Private ReadOnly _description As String
    Private ReadOnly _gooseDataSet As String
    Private ReadOnly _confRev As String
    Private ReadOnly _appID As String

#Region " Constructors "

    ''' <summary>
    ''' Values are stored exactly as given, with no parsing or validation, so confRev and appID stay
    ''' as text.
    ''' </summary>
    Public Sub New(ByVal name As String, _
                   ByVal description As String, _
                   ByVal gooseDataSet As String, _
                   ByVal confRev As String, _
                   ByVal appID As String)
        _name = name
        _description = description
        _gooseDataSet = gooseDataSet
        _confRev = confRev
        _appID = appID
    End Sub
#End Region

#Region " Properties "

    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property Description() As String
        Get
            Return _description
        End Get
    End Property

    Public ReadOnly Property GooseDataSet() As String
        Get
            Return _gooseDataSet
        End Get
    End Property

    Public ReadOnly Property ConfRev() As String
        Get
            Return _confRev
        End Get
    End Property

    Public ReadOnly Property AppID() As String
        Get
            Return _appID
        End Get
    End Property

#End Region

End Class

''' <summary>
''' stores all of the information needed to configure the gse entry contained
'''     in the gse section of the communication section for a specific GCB/dataset.
''' It also has the GooseDataDetails list containing all of the data items
'''     that make up the dataset
''' </summary>
''' <remarks></remarks>
Public Class GoosePublishData
    Private ReadOnly _cBName As String
    Private ReadOnly _dataSetName As String
    Private ReadOnly _confRev As String
    Private ReadOnly _appID As String
    Private ReadOnly _gooseID As String
    Private ReadOnly _macAddress As String
    Private ReadOnly _vLanID As String
    Private ReadOnly _vLanPriority As String
    ''' <summary>
    ''' Held by reference. The property returns this same list, so callers that add or remove items
    ''' change this object even though the field is ReadOnly.
    ''' </summary>
    Private ReadOnly _goosePublishDataDetails As List(Of GoosePublishDataDetails)
    ''' <summary>
    ''' This is the only numeric setting; every other setting is kept as a string.
    ''' </summary>
    Private ReadOnly _maxTime As Decimal

#Region " Constructors "

    ''' <summary>
    ''' Most parameters are adjacent Strings, so passing them out of order still compiles. Check the
    ''' argument order at each call.
    ''' </summary>
    Public Sub New(ByVal cbName As String, _
                    ByVal dataSetName As String, _
                    ByVal confRev As String, _
                    ByVal appID As String, _
                    ByVal gooseID As String, _
                   ByVal macAddress As String, _
                   ByVal vLanID As String, _
                   ByVal vLanPriority As String, _
                   ByVal goosePublishDataDetails As List(Of GoosePublishDataDetails), _
                   ByVal maxTime As Decimal)
        _cBName = cbName
        _dataSetName = dataSetName
        _confRev = confRev
        _appID = appID
        _gooseID = gooseID
        _macAddress = macAddress
        _vLanID = vLanID
        _vLanPriority = vLanPriority
        _goosePublishDataDetails = goosePublishDataDetails
        _maxTime = maxTime
    End Sub

#End Region

#Region " Properties "

    Public ReadOnly Property CBName() As String
        Get
            Return _cBName
        End Get
    End Property

    Public ReadOnly Property DataSetName() As String
        Get
            Return _dataSetName
        End Get
    End Property

    Public ReadOnly Property ConfRev() As String
        Get
            Return _confRev
        End Get
    End Property

    Public ReadOnly Property AppID() As String
        Get
            Return _appID
        End Get
    End Property

    Public ReadOnly Property GooseID() As String
        Get
            Return _gooseID
        End Get
    End Property

    Public ReadOnly Property MacAddress() As String
        Get
            Return _macAddress
        End Get
    End Property

    Public ReadOnly Property VLanID() As String
        Get
            Return _vLanID
        End Get
    End Property

    Public ReadOnly Property VLanPriority() As String
        Get
            Return _vLanPriority
        End Get
    End Property

    Public ReadOnly Property GoosePublishDataDetails() As List(Of GoosePublishDataDetails)
        Get
            Return _goosePublishDataDetails
        End Get
    End Property

    Public ReadOnly Property MaxTime() As Decimal
        Get
            Return _maxTime
        End Get
    End Property

#End Region

End Class

''' <summary>
''' stores information related to data items contained in a dataset,
'''     this information is not stored seperate from  GooseData.  It is stored
'''     as part of GooseData
''' </summary>
''' <remarks></remarks>
Public Class GoosePublishDataDetails
    Private ReadOnly _dataSetName As String
    Private ReadOnly _ldInst As String
    Private ReadOnly _prefix As String
    Private ReadOnly _lnClass As String
    Private ReadOnly _lnInst As String
    Private ReadOnly _doName As String
    Private ReadOnly _daName As String
    Private ReadOnly _fc As String
#Region " Constructors "

    ''' <summary>
    ''' Every parameter is a String, so a swapped pair such as lnClass and lnInst compiles and goes
    ''' unnoticed until LogicalNode is read.
    ''' </summary>
    Public Sub New(ByVal dataSetName As String _
                   , ByVal ldInst As String _
                   , ByVal prefix As String _
                   , ByVal lnClass As String _
                   , ByVal lnInst As String _
                   , ByVal doName As String _
                   , ByVal daName As String _
                   , ByVal fc As String)
        _dataSetName = dataSetName
        _ldInst = ldInst
        _prefix = prefix
        _lnClass = lnClass
        _lnInst = lnInst
        _doName = doName
        _daName = daName
        _fc = fc
    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' Each detail carries its own dataset name, and nothing here checks it against the owning
    ''' GoosePublishData.
    ''' </summary>
    Public ReadOnly Property DataSetName() As String
        Get
            Return _dataSetName
        End Get
    End Property

    Public ReadOnly Property LDInst() As String
        Get
            Return _ldInst
        End Get
    End Property

    ''' <summary>
    ''' Joins prefix, class and instance with no separator, and a Nothing part formats as empty.
    ''' Example: "P", "CLS", "2" give "PCLS2", and "", "PCLS", "2" give the same text.
    ''' </summary>
    Public ReadOnly Property LogicalNode() As String
        Get
            Return String.Format("{0}{1}{2}", _prefix, _lnClass, _lnInst)
        End Get
    End Property

    Public ReadOnly Property DOName() As String
        Get
            Return _doName
        End Get
    End Property

    Public ReadOnly Property DAName() As String
        Get
            Return _daName
        End Get
    End Property

    Public ReadOnly Property FC() As String
        Get
            Return _fc
        End Get
    End Property

#End Region

End Class
