''' <summary>
''' Identifies a logical node by type, class, prefix and instance. The strings are kept exactly as
''' given.
''' </summary>
Public Class LogicalNodeData
    Private ReadOnly _logicalNodeType As String
    Private ReadOnly _logicalNodeClass As String
    Private ReadOnly _prefix As String
    Private ReadOnly _instance As String

    ''' <summary>
    ''' Creates and returns a logicalNodeData
    ''' </summary>
    ''' <param name="logicalNodeType">Logical node type</param>
    ''' <param name="logicalNodeClass">Logical node class</param>
    ''' <param name="prefix">Logical node prefix</param>
    ''' <param name="instance">Logical node instance</param>
    Public Sub New(ByVal logicalNodeType As String, ByVal logicalNodeClass As String, ByVal prefix As String, ByVal instance As String)
        _logicalNodeType = logicalNodeType
        _logicalNodeClass = logicalNodeClass
        _instance = instance
        _prefix = prefix
    End Sub

    ''' <summary>
    '''  Gets the logical node type
    ''' </summary>
    Public ReadOnly Property LogicalNodeType() As String
        Get
            Return _logicalNodeType
        End Get

    End Property
    ''' <summary>
    '''  Gets the logical node class
    ''' </summary>
    Public ReadOnly Property LogicalNodeClass() As String
        Get
            Return _logicalNodeClass
        End Get

    End Property

    ''' <summary>
    ''' Gets the logical node prefix
    ''' </summary>
    Public ReadOnly Property Prefix() As String
        Get
            Return _prefix
        End Get

    End Property

    ''' <summary>
    ''' Gets the logical node instance
    ''' </summary>
    Public ReadOnly Property Instance() As String
        Get
            Return _instance
        End Get

    End Property

    ''' <summary>
    ''' Builds out a LogicalNode's name
    ''' </summary>
    Public Overrides Function ToString() As String
        ' Joins prefix, class and instance in that order with no separator; "AB", "CDE", "2" gives
        ' "ABCDE2". Type is left out, so two nodes can print alike yet compare unequal.
        Return String.Format("{0}{1}{2}", _prefix, _logicalNodeClass, _instance)
    End Function

    ''' <summary>
    ''' Checks if the two log node data's are equal
    ''' </summary>
    ''' <param name="LogicalNodeData1">First log node data</param>
    ''' <param name="logicalNodeData2">Second log node data</param>
    Public Shared Operator =(ByVal LogicalNodeData1 As LogicalNodeData, ByVal logicalNodeData2 As LogicalNodeData) As Boolean

        ' All four fields must match. VB string comparison treats Nothing as "" and follows Option
        ' Compare. A Nothing operand throws NullReferenceException. Equals and GetHashCode are
        ' inherited, so collections still compare by reference.
        Dim isEqual As Boolean = True

        If LogicalNodeData1.LogicalNodeType <> logicalNodeData2.LogicalNodeType Then
            isEqual = False
        End If

        ' Once a field differs, the remaining comparisons are skipped.
        If isEqual AndAlso LogicalNodeData1.LogicalNodeClass <> logicalNodeData2.LogicalNodeClass Then
            isEqual = False
        End If

        If isEqual AndAlso LogicalNodeData1.Instance <> logicalNodeData2.Instance Then
            isEqual = False
        End If

        If isEqual AndAlso LogicalNodeData1.Prefix <> logicalNodeData2.Prefix Then
            isEqual = False
        End If

        Return isEqual

    End Operator
    ''' <summary>
    ''' Checks if the two log node data's are not equal
    ''' </summary>
    ''' <param name="LogicalNodeData1">First log node data</param>
    ''' <param name="logicalNodeData2">Second log node data</param>
    Public Shared Operator <>(ByVal LogicalNodeData1 As LogicalNodeData, ByVal logicalNodeData2 As LogicalNodeData) As Boolean

        ' Defined as the negation of =, so the two operators always agree.
        Return Not (LogicalNodeData1 = logicalNodeData2)

    End Operator

End Class
