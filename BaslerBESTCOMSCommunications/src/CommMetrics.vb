' Collects the statistics and link state for one connection in a single mutable object. Counters
' and info strings are plain get/set properties with no locking. Only State takes a lock: it
' records the previous value and raises StateChanged with the old and new values. Reset zeroes the
' counters and clears the strings, but it does not touch TotalRequests. It sets the state to Reset
' without raising StateChanged.
Option Explicit On
Option Strict On

Public Class CommMetrics
  Public Property TotalRequests As Integer
    Get
      Return _totalRequests
    End Get
    Set(ByVal value As Integer)
      _totalRequests = value
    End Set
  End Property

  ''' <summary>
  ''' Raised from the State setter after the lock is released, so a handler that blocks never holds
  ''' other threads out of the setter.
  ''' </summary>
  Public Event StateChanged(ByVal prevState As CommMetrics.CommState, ByVal newState As CommMetrics.CommState)
  ''' <summary>
  ''' Holds the same previous/new pair that StateChanged passes to its handlers.
  ''' </summary>
  Public Structure StateContainer
    Public PrevState As CommMetrics.CommState
    Public NewState As CommMetrics.CommState
  End Structure
  Public Enum CommState
    Unknown
    Exception
    Reset
    ResettingDevice
    Connecting
    Connected
    Disconnecting
    DisconnectRequested
    Disconnected
    InitializingConnection
    InitializingCommThreads
    StartingCommThreads
    StoppingCommThreads
    TimeOutOccurred
    ErrorOccurred
    SerialFraming_ReadUntilSize
    SerialFraming_WriteFrame
    HighLevelResetRequested
    ' The names the program (BEST61850Shell) uses; Open and Closed have no other name.
    eCommStateOpen
    eCommStateClosed
    ''' <summary>
    ''' Each alias shares the underlying value of the member it names, so eCommStateConnected and
    ''' Connected are both 5 and compare equal; ToString on such a value may return either name.
    ''' </summary>
    eCommStateInitializing = InitializingConnection
    eCommStateConnecting = Connecting
    eCommStateConnected = Connected
    eCommStateDisconnecting = Disconnecting
    eCommStateDisconnected = Disconnected
    eCommStateReinitializing = ResettingDevice
    eCommStateError = ErrorOccurred
  End Enum


  Private _commstate As CommState = CommMetrics.CommState.Unknown
  Private _prevState As CommState = CommMetrics.CommState.Unknown
  ''' <summary>
  ''' Serves as the lock target only in the State setter; the getter and every other property read
  ''' and write without it.
  ''' </summary>
  Private _syncCommStateChanged As New Object

  Private _implementsFraming As Boolean = False
  Private _maxTxLimit As UShort = 0
  Private _txInfo As String = String.Empty
  Private _rxInfo As String = String.Empty
  Private _errInfo As String = String.Empty
  Private _lastReadTime As Integer = 0
  Private _sizeOfLastRead As Integer = 0
  Private _sizeOfLastWrite As Integer = 0
  Private _peakReadTime As Integer = 0
  Private _waitTimeMs As Integer = 0
  Private _sizeOfLastPacket As Integer = 0
  Private _totalRequests As Integer = 0

  Public Sub New()

  End Sub

  Public Property LastReadTime As Integer
    Get
      Return _lastReadTime
    End Get
    Set(ByVal value As Integer)
      _lastReadTime = value
    End Set
  End Property
  Public Property PeakReadTime As Integer
    Get
      Return _peakReadTime
    End Get
    Set(ByVal value As Integer)
      _peakReadTime = value
    End Set
  End Property
  Public Property SizeOfLastRead As Integer
    Get
      Return _sizeOfLastRead
    End Get
    Set(ByVal value As Integer)
      _sizeOfLastRead = value
    End Set
  End Property
  Public Property SizeOfLastWrite As Integer
    Get
      Return _sizeOfLastWrite
    End Get
    Set(ByVal value As Integer)
      _sizeOfLastWrite = value
    End Set
  End Property

  Public Property SizeOfLastPacket As Integer
    Get
      Return _sizeOfLastPacket
    End Get
    Set(ByVal value As Integer)
      _sizeOfLastPacket = value
    End Set
  End Property
  Public Property State As CommMetrics.CommState
    Set(ByVal value As CommMetrics.CommState)
      Dim prev As CommMetrics.CommState
      SyncLock _syncCommStateChanged
        ' The shift of current into previous and the store of the new value happen inside the
        ' lock. This way two concurrent setters each record a consistent pair.
        _prevState = _commstate
        _commstate = value
        ' The previous value is copied to a local while still locked, so the event reports that
        ' pair even if another thread sets State again before the event runs.
        prev = _prevState
      End SyncLock
      ' Raised on every assignment, including one that sets the same state again.
      RaiseEvent StateChanged(prev, value)
    End Set
    Get
      Return _commstate
    End Get
  End Property

  Public Property MaxTxLimit As UShort
    Set(ByVal value As UShort)
      _maxTxLimit = value
    End Set
    Get
      Return _maxTxLimit
    End Get
  End Property
  Public Property WaitTimeMs As Integer
    Set(ByVal value As Integer)
      _waitTimeMs = value
    End Set
    Get
      Return _waitTimeMs
    End Get
  End Property

  ''' <summary>
  ''' Returns the counters and info strings to their field-initializer values; _totalRequests is
  ''' left as it is.
  ''' </summary>
  Public Sub Reset()
    _implementsFraming = False
    _maxTxLimit = 0
    _txInfo = String.Empty
    _rxInfo = String.Empty
    _errInfo = String.Empty
    _lastReadTime = 0
    _sizeOfLastRead = 0
    _sizeOfLastWrite = 0
    _peakReadTime = 0
    _waitTimeMs = 0
    _sizeOfLastPacket = 0

    ' This writes the field directly and bypasses the State setter, so no StateChanged event fires
    ' and _prevState keeps whatever it held before.
    _commstate = CommMetrics.CommState.Reset
  End Sub


  Public Property ImplementsFraming As Boolean
    Get
      Return _implementsFraming
    End Get
    Set(ByVal value As Boolean)
      _implementsFraming = value
    End Set
  End Property
  Public Property TXinfo As String
    Set(ByVal value As String)
      _txInfo = value
    End Set
    Get
      Return _txInfo
    End Get
  End Property
  Public Property RXinfo As String
    Set(ByVal value As String)
      _rxInfo = value
    End Set
    Get
      Return _rxInfo
    End Get
  End Property
  Public Property ERRinfo As String
    Set(ByVal value As String)
      _errInfo = value
    End Set
    Get
      Return _errInfo
    End Get
  End Property

End Class
