Imports System.Text

''' <summary>
''' Identifies one published message that a device subscribes to, down to the data item. Every field
''' is set once in a constructor, and equality compares all five by value.
''' </summary>
Public Class SubscribeSource
    Private ReadOnly _iEDName As String
    Private ReadOnly _ldInst As String
    Private ReadOnly _gooseControlBlock As String
    Private ReadOnly _dataset As String
    Private ReadOnly _dataTags As DataTags

    Public Sub New(ByVal iedName As String, ByVal ldInst As String, ByVal gooseControlBlock As String, ByVal dataset As String, ByVal dataTags As DataTags)
        _iEDName = iedName
        _ldInst = ldInst
        _gooseControlBlock = gooseControlBlock
        _dataset = dataset
        _dataTags = dataTags
    End Sub
    ''' <summary>
    ''' Wraps a ready-made tag string, so the resulting DataTags has no logical node, DO or DA
    ''' parts.
    ''' </summary>
    Public Sub New(ByVal iedName As String, ByVal ldInst As String, ByVal gooseControlBlock As String, ByVal dataset As String, ByVal dataTag As String)
        _iEDName = iedName
        _ldInst = ldInst
        _gooseControlBlock = gooseControlBlock
        _dataset = dataset
        _dataTags = New DataTags(dataTag)
    End Sub

    Public ReadOnly Property IEDName() As String
        Get
            Return _iEDName
        End Get
    End Property

    Public ReadOnly Property LDInst() As String
        Get
            Return _ldInst
        End Get
    End Property

    Public ReadOnly Property GooseControlBlock() As String
        Get
            Return _gooseControlBlock
        End Get
    End Property

    Public ReadOnly Property Dataset() As String
        Get
            Return _dataset
        End Get
    End Property

    Public ReadOnly Property DataTags() As DataTags
        Get
            Return _dataTags
        End Get
    End Property

    ''' <summary>
    ''' Both operands must be non-Nothing, because a property is read from each before anything is
    ''' compared. VB string comparison treats Nothing and an empty string as equal, so an unset name
    ''' matches "".
    ''' </summary>
    Public Overloads Shared Operator =(ByVal SubscribeSource1 As SubscribeSource, ByVal SubscribeSource2 As SubscribeSource) As Boolean
        If SubscribeSource1.Dataset <> SubscribeSource2.Dataset Then Return False
        If SubscribeSource1.GooseControlBlock <> SubscribeSource2.GooseControlBlock Then Return False
        If SubscribeSource1.IEDName <> SubscribeSource2.IEDName Then Return False
        If SubscribeSource1.LDInst <> SubscribeSource2.LDInst Then Return False
        ' Uses the DataTags operator, so tags are compared field by field rather than by
        ' reference.
        If SubscribeSource1.DataTags <> SubscribeSource2.DataTags Then Return False
        Return True
    End Operator

    Public Overloads Shared Operator <>(ByVal SubscribeSource1 As SubscribeSource, ByVal SubscribeSource2 As SubscribeSource) As Boolean
        Return Not (SubscribeSource1 = SubscribeSource2)
    End Operator

End Class

Public Class DataTags
    ''' <summary>
    ''' Starting at String.Empty keeps this field non-Nothing when the three-part constructor is
    ''' used, so ToString can read its Length.
    ''' </summary>
    Private ReadOnly _dataTag As String = String.Empty
    Private ReadOnly _logicalNode As LogicalNodeData
    Private ReadOnly _doName As String
    Private ReadOnly _daName As String

    Public Sub New(ByVal logicalNode As LogicalNodeData, ByVal doName As String, ByVal daName As String)
        _logicalNode = logicalNode
        _doName = doName
        _daName = daName
    End Sub

    ''' <summary>
    ''' dataTag must not be Nothing, because ToString reads its Length.
    ''' </summary>
    Public Sub New(ByVal dataTag As String)
        _dataTag = dataTag
    End Sub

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

    ''' <summary>
    ''' A stored tag string takes precedence; otherwise the name is built from the parts, with dots
    ''' turned into $. Example: DO "A.phsA" and DA "cVal" give "&lt;logical node&gt;$A$phsA$cVal".
    ''' With no tag and no DO name the result is empty, and a DA name on its own is ignored.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim ret As String = String.Empty
        If _dataTag.Length > 0 Then
            'a dataTag was passed, just return it
            ret = _dataTag
        ElseIf Not _doName Is Nothing AndAlso _doName.Length > 0 Then
            'a DO was passed, build it's name
            Dim name As New StringBuilder

            name.Append(String.Format("{0}${1}", LogicalNode, _doName.Replace(".", "$")))

            If Not _daName Is Nothing AndAlso _daName.Length > 0 Then
                'a DA was passed, add it's name
                name.Append(String.Format("${0}", _daName.Replace(".", "$")))
            End If
            ret = name.ToString()
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Both operands must be non-Nothing. LogicalNode is compared with the LogicalNodeData
    ''' operator.
    ''' </summary>
    Public Overloads Shared Operator =(ByVal datatags1 As DataTags, ByVal datatags2 As DataTags) As Boolean
        If datatags1._dataTag <> datatags2._dataTag Then Return False
        If datatags1.DOName <> datatags2.DOName Then Return False
        If datatags1.DAName <> datatags2.DAName Then Return False
        If datatags1.LogicalNode <> datatags2.LogicalNode Then Return False
        Return True
    End Operator

    Public Overloads Shared Operator <>(ByVal datatags1 As DataTags, ByVal datatags2 As DataTags) As Boolean
        Return Not (datatags1 = datatags2)
    End Operator

End Class

Public Class SubscribeDestination
    Private ReadOnly _iEDName As String
    Private ReadOnly _ldInst As String
    Private ReadOnly _intAddr As String

    Public Sub New(ByVal iedName As String, ByVal ldInst As String, ByVal intAddr As String)
        _iEDName = iedName
        _ldInst = ldInst
        ' intAddr must not be Nothing. The dots are converted here, so InternalAddress and
        ' equality always see the $ form: "Ind1.stVal" becomes "Ind1$stVal", and inputs "a.b" and
        ' "a$b" compare equal.
        _intAddr = intAddr.Replace(".", "$")
    End Sub

    Public ReadOnly Property IEDName() As String
        Get
            Return _iEDName
        End Get
    End Property

    Public ReadOnly Property LDInst() As String
        Get
            Return _ldInst
        End Get
    End Property

    Public ReadOnly Property InternalAddress() As String
        Get
            Return _intAddr
        End Get
    End Property

    ''' <summary>
    ''' Both operands must be non-Nothing, and an unset name equals "" under VB string comparison.
    ''' </summary>
    Public Overloads Shared Operator =(ByVal subscribeDestination1 As SubscribeDestination, ByVal subscribeDestination2 As SubscribeDestination) As Boolean
        If subscribeDestination1.IEDName <> subscribeDestination2.IEDName Then Return False
        If subscribeDestination1.LDInst <> subscribeDestination2.LDInst Then Return False
        If subscribeDestination1.InternalAddress <> subscribeDestination2.InternalAddress Then Return False
        Return True
    End Operator

    Public Overloads Shared Operator <>(ByVal subscribeDestination1 As SubscribeDestination, ByVal subscribeDestination2 As SubscribeDestination) As Boolean
        Return Not (subscribeDestination1 = subscribeDestination2)
    End Operator

End Class
