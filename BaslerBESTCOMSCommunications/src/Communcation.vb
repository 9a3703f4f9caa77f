' Describes one request to a device and the data it carries. RequestParameters holds a
' description, a wait time, a command, the key/value entries to send, and slots for received bytes
' and an error flag. SendDataEventArgs is event data that wraps a list of the same entries, with
' success, error text, read timeout and cancel fields. Each entry is a nested DeviceData that
' holds a key and a type, plus either a string value or a byte buffer. RequestParameters can be
' built from one entry, from an array of entries, or from three parallel ArrayLists.
Imports System.Text
Imports Basler.Utilities
Imports System.Diagnostics.CodeAnalysis

Public Class RequestParameters
    ''' <summary>
    ''' Used whenever a constructor is called without waitTimeMs, so a request waits 10 seconds by
    ''' default.
    ''' </summary>
    Private Const DEFAULT_WAIT_TIME_MS As Integer = 10000
    Private _description As String
    Private _waitTimeMs As Integer
    Private _kvPairs As SendDataEventArgs.DeviceData()
    ''' <summary>
    ''' Starts as an empty list rather than Nothing, so callers can append received bytes without a
    ''' null check.
    ''' </summary>
    Private _rxBuffers As New List(Of Byte)
    ''' <summary>
    ''' Parser.SaveFromParams checks this flag and skips saving when it is True.
    ''' </summary>
    Private _responseHadError As Boolean
    Private _showTxEvent As Boolean
    ''' <summary>
    ''' No constructor sets this, so it keeps the enum's default value until a caller assigns it.
    ''' </summary>
    Public Command As CommandPacket.Commands

    ''' <summary>
    ''' The single entry is wrapped in a one-element array, so KVPairs and GetKVP(0) work the same
    ''' as for the array constructor.
    ''' </summary>
    Public Sub New(ByVal description As String, ByVal data As SendDataEventArgs.DeviceData, Optional ByVal waitTimeMs As Integer = DEFAULT_WAIT_TIME_MS, Optional ByVal showTxEvent As Boolean = True)
        _description = description
        _waitTimeMs = waitTimeMs
        _showTxEvent = showTxEvent
        _kvPairs = New SendDataEventArgs.DeviceData() {data}
    End Sub

    ''' <summary>
    ''' The array reference is stored as given, so later changes to the caller's array elements show
    ''' up in KVPairs.
    ''' </summary>
    Public Sub New(ByVal description As String, ByVal data As SendDataEventArgs.DeviceData(), Optional ByVal waitTimeMs As Integer = DEFAULT_WAIT_TIME_MS, Optional ByVal showTxEvent As Boolean = True)
        _description = description
        _waitTimeMs = waitTimeMs
        _showTxEvent = showTxEvent
        _kvPairs = data
    End Sub

    ''' <summary>
    ''' Builds one DeviceData per index from the parallel lists, using keys(i) as the key,
    ''' values(i).ToString as the value, and dataTypes(i) converted by CInt and then cast to
    ''' DeviceDataType. For example, keys {"A"}, values {5} and types {2} give one entry ("A", "5",
    ''' type 2). If the three counts differ, no field is set: KVPairs stays Nothing, Description
    ''' stays Nothing, WaitTimeMs is 0 and ShowTxEvent is False.
    ''' </summary>
    <SuppressMessage("Basler.Security", "BCS41015:CheckForMagicNumbers")>
    Public Sub New(ByVal description As String, ByVal keys As ArrayList, ByVal values As ArrayList, ByVal dataTypes As ArrayList, Optional ByVal waitTimeMs As Integer = DEFAULT_WAIT_TIME_MS, Optional ByVal showTxEvent As Boolean = True)
        If keys.Count = values.Count And keys.Count = dataTypes.Count Then
            Dim dd As SendDataEventArgs.DeviceData
            ReDim _kvPairs(0 To keys.Count - 1)
            For i As Integer = 0 To keys.Count - 1
                dd = New SendDataEventArgs.DeviceData(values(i).ToString, keys(i).ToString, CType(CInt(dataTypes(i)), DeviceDataType))
                _kvPairs(i) = dd
                dd = Nothing
            Next
            _description = description
            _waitTimeMs = waitTimeMs
            _showTxEvent = showTxEvent
        End If
    End Sub


    Public Property Description As String
        Get
            Return _description
        End Get
        Set(ByVal value As String)
            _description = value
        End Set
    End Property
    Public Property WaitTimeMs As Integer
        Get
            Return _waitTimeMs
        End Get
        Set(ByVal value As Integer)
            _waitTimeMs = value
        End Set
    End Property
    Public Property ResponseHadError As Boolean
        Get
            Return _responseHadError
        End Get
        Set(ByVal value As Boolean)
            _responseHadError = value
        End Set
    End Property
    Public Property ShowTxEvent As Boolean
        Get
            Return _showTxEvent
        End Get
        Set(ByVal value As Boolean)
            _showTxEvent = value
        End Set
    End Property
    Public Property KVPairs As SendDataEventArgs.DeviceData()
        Get
            Return _kvPairs
        End Get
        Set(ByVal value As SendDataEventArgs.DeviceData())
            _kvPairs = value
        End Set
    End Property
    Public Property RxBuffers As List(Of Byte)
        Get
            Return _rxBuffers
        End Get
        Set(ByVal value As List(Of Byte))
            _rxBuffers = value
        End Set
    End Property
    ''' <summary>
    ''' Index 0 is the default, so single-entry requests can call GetKVP() with no argument. The
    ''' valid range is 0 to Length-1; for three entries, index 3 or -1 throws.
    ''' </summary>
    Public Function GetKVP(Optional ByVal index As Integer = 0) As SendDataEventArgs.DeviceData
        If index < 0 Or index > KVPairs.Length - 1 Then
            Throw New Exception(MLString.ml_string(116, "KVP Index Out Of Range"))
        End If
        Return KVPairs(index)
    End Function
End Class

Public Class SendDataEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Holds DeviceData objects only; every reader casts each item back to DeviceData.
    ''' </summary>
    Private _dataToSend As New ArrayList
    Private _errorMessage As String
    Private _success As Boolean
    ''' <summary>
    ''' Zero until a caller sets it; nothing in this class reads it.
    ''' </summary>
    Private _readTimeOutMs As Integer = 0
    Private _cancelled As Boolean = False

    Public Property ErrorMessage() As String
        Get
            Return _errorMessage
        End Get
        Set(ByVal value As String)
            _errorMessage = value
        End Set
    End Property
    Public Property Success() As Boolean
        Get
            Return _success
        End Get
        Set(ByVal value As Boolean)
            _success = value
        End Set
    End Property
    Public Property ReadTimeOutMs() As Integer
        Get
            Return _readTimeOutMs
        End Get
        Set(ByVal value As Integer)
            _readTimeOutMs = value
        End Set
    End Property
    Public Property Cancelled As Boolean
        Get
            Return _cancelled
        End Get
        Set(ByVal value As Boolean)
            _cancelled = value
        End Set
    End Property

    Public Sub New()
        _errorMessage = String.Empty
        _success = False
    End Sub
    ''' <summary>
    ''' Copies each element reference into the internal list in order; an empty array gives an
    ''' instance with Count 0.
    ''' </summary>
    Public Sub New(ByVal data As DeviceData())
        _errorMessage = String.Empty
        _success = False
        For i As Integer = 0 To data.Length - 1
            _dataToSend.Add(data(i))
        Next
    End Sub

    Public Sub AddDeviceData(ByVal data As String, ByVal key As String, ByVal type As DeviceDataType)
        _dataToSend.Add(New DeviceData(data, key, type))
    End Sub

    Public Sub AddDeviceData(ByVal buffer() As Byte, ByVal key As String, ByVal type As DeviceDataType)
        _dataToSend.Add(New DeviceData(buffer, key, type))
    End Sub


    Public Sub RemoveAllDeviceData()
        _dataToSend.Clear()
    End Sub

    ''' <summary>
    ''' Blanks only the string Value of each entry. Keys, types and byte buffers are left as they
    ''' are.
    ''' </summary>
    Public Sub ClearAllValues()
        Dim enu As System.Collections.IEnumerator = _dataToSend.GetEnumerator

        Do While enu.MoveNext
            CType(enu.Current, DeviceData).Value = ""
        Loop
    End Sub
    Public Function GetDeviceDataEnumerator() As System.Collections.IEnumerator
        Return _dataToSend.GetEnumerator
    End Function

    ''' <summary>
    ''' For entries (A,1) and (B,2) this returns "(A=1)(B=2)". With separateByLine it returns
    ''' "(A=1)" + CRLF + "(B=2)" + CRLF, so the text also ends with a line break.
    ''' </summary>
    Public Function AllKeysValuesToString(Optional ByVal separateByLine As Boolean = False) As String
        Dim enu As System.Collections.IEnumerator = _dataToSend.GetEnumerator
        Dim result As New System.Text.StringBuilder
        Dim dataItem As DeviceData
        Do While enu.MoveNext
            dataItem = CType(enu.Current, DeviceData)
            If separateByLine Then
                result.Append(dataItem.ToString)
                result.Append(vbCrLf)
            Else
                result.Append(dataItem.ToString)
            End If
        Loop
        Return result.ToString
    End Function

    ''' <summary>
    ''' Keys are left out, so the same entries give "(1)(2)". A byte-array entry has no string value
    ''' and adds "()".
    ''' </summary>
    Public Function AllValuesToString() As String
        Dim enu As IEnumerator = _dataToSend.GetEnumerator
        Dim result As New StringBuilder
        Dim dataItem As DeviceData

        Do While enu.MoveNext
            dataItem = CType(enu.Current, DeviceData)
            result.Append("(")
            result.Append(dataItem.Value)
            result.Append(")")
        Loop
        Return result.ToString
    End Function

    ''' <summary>
    ''' The result is sized from Count before the loop, so an empty list yields a zero-length array.
    ''' The elements are the same objects held in the list.
    ''' </summary>
    Public Function ToDeviceDataArray() As DeviceData()
        Dim enu As IEnumerator = _dataToSend.GetEnumerator
        Dim result(0 To _dataToSend.Count - 1) As DeviceData
        Dim dataItem As DeviceData
        Dim index As Integer = 0
        Do While enu.MoveNext
            dataItem = CType(enu.Current, DeviceData)
            result(index) = dataItem
            index += 1
        Loop
        Return result
    End Function

    Public Function Count() As Integer
        Return _dataToSend.Count()
    End Function

    ''' <summary>
    ''' A single keyed item. Which payload is filled depends on the constructor used: Value for the
    ''' string form and Buffer for the byte-array form. The other payload stays Nothing.
    ''' </summary>
    Public Class DeviceData
        Private _value As String
        Private _buffer As Byte()
        Private _key As String
        Private _type As DeviceDataType
        ''' <summary>
        ''' Set by each constructor so readers know whether Buffer or Value holds the payload.
        ''' </summary>
        Public Property DataIsByteArray As Boolean = False

        Public Sub New(ByVal data As String, ByVal key As String, ByVal type As DeviceDataType)
            _value = data
            _key = key
            _type = type
            DataIsByteArray = False
        End Sub

        Public Sub New(ByVal data As Byte(), ByVal key As String, ByVal type As DeviceDataType)
            _buffer = data
            _key = key
            _type = type
            DataIsByteArray = True
        End Sub

        Public Property Value() As String
            Get
                Return _value
            End Get
            Set(ByVal value As String)
                _value = value
            End Set
        End Property
        Public Property Buffer() As Byte()
            Get
                Return _buffer
            End Get
            Set(ByVal value As Byte())
                _buffer = value
            End Set
        End Property
        Public Property Key() As String
            Get
                Return _key
            End Get
            Set(ByVal value As String)
                _key = value
            End Set
        End Property

        Public Property Type() As DeviceDataType
            Get
                Return _type
            End Get
            Set(ByVal value As DeviceDataType)
                _type = value
            End Set
        End Property

        ''' <summary>
        ''' A byte-array entry prints as "(key=)", because its string value was never set.
        ''' </summary>
        Public Overrides Function ToString() As String
            'returns the key and message in the following format:
            '   ([key]=[value])
            Return String.Format("({0}={1})", _key, _value)
        End Function

    End Class

End Class
