''' <summary>
''' Stores data for the Report/GOOSE/... Control classes
''' </summary>
''' <remarks></remarks>
Public Class DatasetData

    Private ReadOnly _name As String
    Private ReadOnly _description As String
    ''' <summary>
    ''' Kept by reference, so changes made to the list elsewhere show up in this object.
    ''' </summary>
    Private ReadOnly _datasetDataDetails As List(Of DatasetDataDetails)

#Region " Constructors "

    Public Sub New(ByVal name As String, ByVal description As String, ByVal datasetDataDetails As List(Of DatasetDataDetails))
        _name = name
        _description = description
        _datasetDataDetails = datasetDataDetails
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

    Public ReadOnly Property DatasetDataDetails() As List(Of DatasetDataDetails)
        Get
            Return _datasetDataDetails
        End Get
    End Property

#End Region


End Class

''' <summary>
''' Stores data for the data details contained under DatasetData
''' </summary>
''' <remarks></remarks>
Public Class DatasetDataDetails

    Private ReadOnly _ldInst As String
    Private ReadOnly _logicalNode As LogicalNodeData
    Private ReadOnly _doName As String
    Private ReadOnly _daName As String
    Private ReadOnly _fc As String

#Region " Constructors "

    Public Sub New(ByVal ldInst As String, _
                   ByVal logicalNode As LogicalNodeData, _
                   ByVal doName As String, _
                   ByVal daName As String, _
                   ByVal fc As String)
        _ldInst = ldInst
        _logicalNode = logicalNode
        _doName = doName
        _daName = daName
        _fc = fc
    End Sub
#End Region
#Region " Properties "
    Public ReadOnly Property LDInst() As String
        Get
            Return _ldInst
        End Get
    End Property

    Public ReadOnly Property LogicalNode() As LogicalNodeData
        Get
            Return _logicalNode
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

    ''' <summary>
    ''' Builds the item reference with FC placed after the logical node and before the DO, with
    ''' dots replaced by $. Example: LDInst "LD1", FC "ST", DO "Pos", DA "stVal" give
    ''' "LD1$&lt;logical node&gt;$ST$Pos$stVal". Unlike DataTags, a DA name is appended even
    ''' when the DO name is empty, so it then follows FC directly.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim ret As New Text.StringBuilder
        ret.Append(String.Format("{0}${1}${2}", LDInst, LogicalNode, FC))

        If Not DOName Is Nothing AndAlso DOName.Length > 0 Then
            ret.Append(String.Format("${0}", DOName.Replace(".", "$")))
        End If

        If Not DAName Is Nothing AndAlso DAName.Length > 0 Then
            ret.Append(String.Format("${0}", DAName.Replace(".", "$")))
        End If

        Return ret.ToString
    End Function

    ''' <summary>
    ''' Both operands must be non-Nothing, and all five fields must match. For the string fields
    ''' Nothing and "" count as equal, and LogicalNode uses the LogicalNodeData operator. Once
    ''' one check fails, the remaining checks are skipped.
    ''' </summary>
    Public Overloads Shared Operator =(ByVal datasetDataDetails1 As DatasetDataDetails, ByVal datasetDataDetails2 As DatasetDataDetails) As Boolean
        Dim equal = True

        If datasetDataDetails1.DAName <> datasetDataDetails2.DAName Then
            equal = False
        End If

        If equal AndAlso datasetDataDetails1.DOName <> datasetDataDetails2.DOName Then
            equal = False
        End If

        If equal AndAlso datasetDataDetails1.FC <> datasetDataDetails2.FC Then
            equal = False
        End If
        If equal AndAlso datasetDataDetails1.LDInst <> datasetDataDetails2.LDInst Then
            equal = False
        End If

        If equal AndAlso datasetDataDetails1.LogicalNode <> datasetDataDetails2.LogicalNode Then
            equal = False
        End If

        Return equal
    End Operator

    Public Overloads Shared Operator <>(ByVal datasetDataDetails1 As DatasetDataDetails, ByVal datasetDataDetails2 As DatasetDataDetails) As Boolean
        Return Not (datasetDataDetails1 = datasetDataDetails2)
    End Operator

    ''' <summary>
    ''' Only Nothing or a DatasetDataDetails may be passed, because DirectCast throws
    ''' InvalidCastException for any other type. Since Equals is overridden, Contains, IndexOf
    ''' and Remove on a List(Of DatasetDataDetails) match on field values.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Nothing Then
            Return False
        End If
        Dim o As DatasetDataDetails = DirectCast(obj, DatasetDataDetails)
        Return Me = o
    End Function


#End Region

End Class

''' <summary>
''' Stores data for Report Control Blocks
''' </summary>
''' <remarks></remarks>
Public Class ReportControlData

    Private ReadOnly _name As String
    ''' <summary>
    ''' The UInteger settings cannot hold negative values.
    ''' </summary>
    Private ReadOnly _confRev As UInteger
    Private ReadOnly _datSet As String
    Private ReadOnly _intgPd As UInteger
    Private ReadOnly _rptID As String
    Private ReadOnly _buffered As Boolean
    Private ReadOnly _bufTime As UInteger
    Private ReadOnly _dchg As Boolean
    Private ReadOnly _qchg As Boolean
    Private ReadOnly _dupd As Boolean
    Private ReadOnly _seqNum As Boolean
    Private ReadOnly _timeStamp As Boolean
    Private ReadOnly _dataSet As Boolean
    Private ReadOnly _reasonCode As Boolean
    Private ReadOnly _entryID As Boolean
    Private ReadOnly _configRef As Boolean
    Private ReadOnly _period As Boolean
    Private ReadOnly _dataRef As Boolean
    Private ReadOnly _max As UInteger


#Region " Constructors "

    ''' <summary>
    ''' This is a long positional list with runs of adjacent Booleans: the trigger options, then
    ''' the optional fields from sequenceNumber to dataReference. A swapped pair compiles
    ''' without warning, so keep each call's argument order in step with this signature.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal confRev As UInteger, ByVal dataSetName As String, ByVal integretyPeriod As UInteger, _
                   ByVal reportID As String, ByVal buffered As Boolean, ByVal bufferTime As UInteger, ByVal dataChange As Boolean, _
                   ByVal qualityChange As Boolean, ByVal dataUpdate As Boolean, ByVal sequenceNumber As Boolean, ByVal timeStamp As Boolean, _
                   ByVal dataSet As Boolean, ByVal reasonCode As Boolean, ByVal entryID As Boolean, ByVal configurationReference As Boolean, _
                   ByVal period As Boolean, ByVal dataReference As Boolean, ByVal maxEnabledReport As UInteger)
        _name = name
        _confRev = confRev
        _datSet = dataSetName
        _intgPd = integretyPeriod
        _rptID = reportID
        _buffered = buffered
        _bufTime = bufferTime
        _dchg = dataChange
        _qchg = qualityChange
        _dupd = dataUpdate
        _seqNum = sequenceNumber
        _timeStamp = timeStamp
        _dataSet = dataSet
        _reasonCode = reasonCode
        _entryID = entryID
        _configRef = configurationReference
        _period = period
        _dataRef = dataReference
        _max = maxEnabledReport
    End Sub

#End Region

#Region " Properties "

    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property ConfRev() As UInteger
        Get
            Return _confRev
        End Get
    End Property

    Public ReadOnly Property DatasetName() As String
        Get
            Return _datSet
        End Get
    End Property

    Public ReadOnly Property IntegretyPeriod() As UInteger
        Get
            Return _intgPd
        End Get
    End Property

    Public ReadOnly Property ReportID() As String
        Get
            Return _rptID
        End Get
    End Property

    Public ReadOnly Property Buffered() As Boolean
        Get
            Return _buffered
        End Get
    End Property

    Public ReadOnly Property BufferTime() As UInteger
        Get
            Return _bufTime
        End Get
    End Property

    Public ReadOnly Property DataChange() As Boolean
        Get
            Return _dchg
        End Get
    End Property

    Public ReadOnly Property QualityChange() As Boolean
        Get
            Return _qchg
        End Get
    End Property

    Public ReadOnly Property DataUpdate() As Boolean
        Get
            Return _dupd
        End Get
    End Property

    Public ReadOnly Property SequenceNumber() As Boolean
        Get
            Return _seqNum
        End Get
    End Property

    Public ReadOnly Property TimeStamp() As Boolean
        Get
            Return _timeStamp
        End Get
    End Property

    Public ReadOnly Property DataSet() As Boolean
        Get
            Return _dataSet
        End Get
    End Property

    Public ReadOnly Property ReasonCode() As Boolean
        Get
            Return _reasonCode
        End Get
    End Property

    Public ReadOnly Property EntryID() As Boolean
        Get
            Return _entryID
        End Get
    End Property

    Public ReadOnly Property ConfigurationReference() As Boolean
        Get
            Return _configRef
        End Get
    End Property

    Public ReadOnly Property Period() As Boolean
        Get
            Return _period
        End Get
    End Property

    Public ReadOnly Property DataReference() As Boolean
        Get
            Return _dataRef
        End Get
    End Property

    Public ReadOnly Property MaxEnabledReport() As UInteger
        Get
            Return _max
        End Get
    End Property

#End Region

End Class

''' <summary>
''' Stores data for DeadbandDetails
''' </summary>
''' <remarks></remarks>
Public Class DeadbandData

    ''' <summary>
    ''' None of these fields has a setter, so everything except the contents of Items is fixed
    ''' by the constructor.
    ''' </summary>
    Private _LDeviceInst As String
    Private _LNType As String
    Private _LNClass As String
    Private _Items As List(Of DeadbandDetails)
    Private _Inst As String
    Private _Prefix As String

#Region " Properties "

    Public ReadOnly Property LDeviceInst As String
        Get
            Return _LDeviceInst
        End Get
    End Property

    Public ReadOnly Property LNType As String
        Get
            Return _LNType
        End Get
    End Property

    Public ReadOnly Property LNClass As String
        Get
            Return _LNClass
        End Get
    End Property

    Public ReadOnly Property Items As List(Of DeadbandDetails)
        Get
            ' Created on first read, so Items never returns Nothing and callers fill the
            ' returned list directly.
            If _Items Is Nothing Then _Items = New List(Of DeadbandDetails)
            Return _Items
        End Get
    End Property

    Public ReadOnly Property Inst As String
        Get
            Return _Inst
        End Get
    End Property

    Public ReadOnly Property Prefix As String
        Get
            Return _Prefix
        End Get
    End Property

#End Region
    ''' <summary>
    ''' The parameter order (LNClass, LNType, Inst, LDeviceInst, Prefix) differs from the
    ''' property order. All are strings, so a mix-up still compiles.
    ''' </summary>
    Public Sub New(ByVal LNClass As String, ByVal LNType As String, ByVal Inst As String, ByVal LDeviceInst As String, ByVal Prefix As String)
        _LNClass = LNClass
        _LNType = LNType
        _Inst = Inst
        _LDeviceInst = LDeviceInst
        _Prefix = Prefix
    End Sub
End Class
''' <summary>
''' Stores data for Deadband details
''' </summary>
''' <remarks></remarks>
Public Class DeadbandDetails
    ''' <summary>
    ''' Val is the only member that can change after construction; DOName, SDName and Inst stay
    ''' fixed.
    ''' </summary>
    Private _DOName As String
    Private _inst As UInteger
    Private _SDName As String
    Private _Val As Int32

#Region " Properties "

    Public ReadOnly Property DOName As String
        Get
            Return _DOName
        End Get
    End Property

    Public ReadOnly Property Inst As UInteger
        Get
            Return _inst
        End Get
    End Property

    Public ReadOnly Property SDName As String
        Get
            Return _SDName
        End Get
    End Property

    Public Property Val As Int32
        Get
            Return _Val
        End Get
        Set(ByVal value As Int32)
            _Val = value
        End Set
    End Property

#End Region
    Public Sub New(ByVal DOName As String, ByVal SDName As String, ByVal Value As Int32, ByVal inst As UInteger)
        _DOName = DOName
        _SDName = SDName
        Val = Value
        _inst = inst
    End Sub
End Class
