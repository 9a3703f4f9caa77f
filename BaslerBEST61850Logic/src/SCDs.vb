Option Strict On
Option Explicit On
Option Infer Off

''' <summary>
''' SCD entries of the workspace keyed by Name, each holding the CIDs made from its IEDs. The twin
''' of CIDs: Add keeps names unique, so Item and Remove treat the single match as the answer.
''' </summary>
Friend Class SCDs

    ''' <summary>
    ''' Clear swaps in a new list rather than emptying this one, so a list obtained earlier from SCD
    ''' keeps its old entries and stops tracking the collection.
    ''' </summary>
    Private _scd As New List(Of tSCD)

    ''' <summary>
    ''' Hands out the live list: entries added through it skip the name check in Add, and Item then
    ''' returns only the first of any duplicates.
    ''' </summary>
    Public ReadOnly Property SCD() As List(Of tSCD)
        Get
            Return _scd
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal name As String) As tSCD
        Get
            For Each entry As tSCD In _scd
                If entry.Name = name Then
                    Return entry
                End If
            Next
            ' A missing name throws instead of returning Nothing, so callers check Contains first
            ' when absence is expected.
            Throw New Exception(String.Format("{0} not found in list of SCDs.", name))
        End Get
    End Property

    Public ReadOnly Property Names() As List(Of String)
        Get
            Return _scd.ConvertAll(Function(entry As tSCD) entry.Name)
        End Get
    End Property

    Public Sub Add(ByVal name As String, ByVal cids As CIDs)
        If Contains(name) Then
            Throw New Exception(String.Format("Cannot add {0} to the list of SCDs.  An item with that name has already been added.", name))
        End If
        _scd.Add(New tSCD(name, cids))
    End Sub

    Public Sub Remove(ByVal name As String)
        ' RemoveAll reports how many entries matched; zero means the name was absent and becomes
        ' an exception.
        If _scd.RemoveAll(Function(entry As tSCD) entry.Name = name) = 0 Then
            Throw New Exception(String.Format("Could not remove {0} from list of SCDs, as it does not exist.", name))
        End If
    End Sub

    Public Function Contains(ByVal name As String) As Boolean
        Return _scd.Exists(Function(entry As tSCD) entry.Name = name)
    End Function

    Public Sub Clear()
        _scd = New List(Of tSCD)
    End Sub

    Public Function Count() As Int32
        Return _scd.Count
    End Function

End Class

''' <summary>
''' Name stays settable, so renaming an entry here bypasses the uniqueness that Add keeps.
''' </summary>
Friend Class tSCD
    Public Sub New(ByVal name As String, ByVal cids As CIDs)
        Me.Name = name
        Me.CIDs = cids
    End Sub

    Public Property Name As String

    Public Property CIDs As CIDs

End Class
