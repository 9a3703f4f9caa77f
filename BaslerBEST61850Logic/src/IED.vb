' Holds in-memory lists that relate IED names to display names and to loaded SCL documents.
' CIDNames keeps display-name and IED-name pairs under an SCD name. CIDs keeps tCID entries keyed
' by a name that Add keeps unique. All lookups scan their list in order, and the indexers throw
' instead of returning Nothing.
Option Strict On
Option Explicit On
Option Infer Off

Imports Basler.BESTCOMS.CustomControls
Imports TracerX


Public Class CIDNames
    Private ReadOnly _scdName As String
    Private _cidNames As New List(Of CIDName)

    Public ReadOnly Property Items() As List(Of CIDName)
        Get
            Return _cidNames
        End Get
    End Property

    Public ReadOnly Property SCDName() As String
        Get
            Return _scdName
        End Get
    End Property

    ''' <summary>
    ''' Returns the first entry whose IEDName matches exactly, and throws when there is none. Call
    ''' ContainsIED first to avoid the exception.
    ''' </summary>
    Default Public ReadOnly Property CIDName(ByVal iedName As String) As CIDName
        Get
            For Each item As CIDName In _cidNames
                If item.IEDName = iedName Then
                    Return item
                End If
            Next
            Throw New Exception(String.Format("{0} not found in list of CID names.", iedName))

        End Get
    End Property

    Public Sub New(ByVal scdName As String)
        _scdName = scdName
    End Sub

    ''' <summary>
    ''' Clear swaps in a new list, so any list reference obtained earlier through Items still holds
    ''' the old entries.
    ''' </summary>
    Public Sub Clear()
        _cidNames = New List(Of CIDName)
    End Sub

    Public Function ContainsIED(ByVal iedName As String) As Boolean
        Dim found As Boolean = False
        For Each item As CIDName In _cidNames
            If item.IEDName = iedName Then
                found = True
            End If
        Next
        Return found
    End Function

    ''' <summary>
    ''' Add does not check for duplicates. If an IED name is added twice, the indexer returns the
    ''' earlier entry.
    ''' </summary>
    Public Sub Add(ByVal displayName As String, ByVal iedName As String)
        _cidNames.Add(New CIDName(displayName, iedName))
    End Sub
End Class

Public Class CIDName
    Private ReadOnly _iedName As String
    Private _DisplayName As String

    Public Sub New(ByVal displayName As String, ByVal iedName As String)
        Me.DisplayName = displayName
        _iedName = iedName
    End Sub

    Public Property DisplayName() As String
        Get
            Return _DisplayName
        End Get
        Set(ByVal value As String)
            _DisplayName = value
        End Set
    End Property


    Public ReadOnly Property IEDName() As String
        Get
            Return _iedName
        End Get
    End Property
End Class

Friend Class CIDs

    Private _cid As New List(Of tCID)

    Public ReadOnly Property CID() As List(Of tCID)
        Get
            Return _cid
        End Get
    End Property

    ''' <summary>
    ''' Throws when no entry has that name. Use Contains first to avoid the exception.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal name As String) As tCID
        Get
            For Each entry As tCID In _cid
                If entry.Name = name Then
                    Return entry
                End If
            Next
            Throw New Exception(String.Format("{0} not found in list of CIDs.", name))

        End Get
    End Property

    Public ReadOnly Property Names() As List(Of String)
        Get
            Dim nameList As New List(Of String)
            For Each entry As tCID In _cid
                nameList.Add(entry.Name)
            Next
            Return nameList
        End Get
    End Property

    ''' <summary>
    ''' Uniqueness of names is enforced here, so every lookup by name finds at most one entry.
    ''' </summary>
    Public Sub Add(ByVal name As String, ByVal isBasler As Boolean, ByVal icon As LEDIcons, ByVal scl As SCL)
        If Contains(name) = True Then
            Throw New Exception(String.Format("Cannot add {0} to the list of CIDs.  An item with that name has already been added.", name))
        Else
            _cid.Add(New tCID(name, isBasler, icon, scl))
        End If
    End Sub

    ''' <summary>
    ''' Throws when the name is absent. Because Add keeps names unique, at most one entry is
    ''' removed.
    ''' </summary>
    Public Sub Remove(ByVal name As String)
        Dim found As tCID = Nothing
        For Each entry As tCID In _cid
            If entry.Name = name Then
                found = entry
            End If
        Next
        If found Is Nothing Then
            Throw New Exception(String.Format("Could not remove {0} from list of CIDs, as it does not exist.", name))
        Else
            _cid.Remove(found)
        End If
    End Sub

    Public Function Contains(ByVal name As String) As Boolean
        Dim found As Boolean = False
        For Each entry As tCID In _cid
            If entry.Name = name Then
                found = True
            End If
        Next
        Return found
    End Function

    ''' <summary>
    ''' As with CIDNames, Clear replaces the list, so references taken earlier from CID keep the old
    ''' contents.
    ''' </summary>
    Public Sub Clear()
        _cid = New List(Of tCID)
    End Sub

    ''' <summary>
    ''' Counts by enumerating the list, which gives the same number as the list's Count.
    ''' </summary>
    Public Function Count() As Int32
        Dim total As Int32 = 0
        For Each entry As tCID In _cid
            total += 1
        Next
        Return total
    End Function


End Class

''' <summary>
''' Plain holder for one loaded SCL document with its name, Basler flag and LED icon, all set by the
''' constructor.
''' </summary>
Friend Class tCID
    Public Sub New(ByVal name As String, ByVal isBasler As Boolean, ByVal icon As LEDIcons, ByVal scl As SCL)
        Me.Name = name
        Me.IsBasler = isBasler
        Me.Icon = icon
        Me.SCL = scl
    End Sub

    Public Property Name As String

    Public Property IsBasler As Boolean

    Public Property Icon As LEDIcons

    Public Property SCL As SCL

End Class
