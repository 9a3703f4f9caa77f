' Provides a DevExpress tree-list traversal operation that records a node whose value in one
' column starts with a given text. Once a match is found, NeedsVisitChildren stops descent into
' children, and Node returns the match or Nothing.
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraTreeList.Nodes.Operations

''' <summary>
''' Finds a node whose text in the column starts with the given text.
''' </summary>
Public Class TreeListOperationFindNodeByText
    Inherits TreeListOperation
    Private foundNode As TreeListNode = Nothing
    Private ReadOnly column As TreeListColumn
    Private ReadOnly substr As String
    Public Sub New(ByVal column As TreeListColumn, ByVal substr As String)
        Me.column = column
        Me.substr = substr
    End Sub

    Public Overrides Sub Execute(ByVal node As TreeListNode)
        ' StartsWith here is case-sensitive and culture-sensitive, and a later matching node still
        ' passed to Execute overwrites the earlier one.
        If node(column).ToString.StartsWith(substr) Then foundNode = node
    End Sub

    Public Overrides Function NeedsVisitChildren(ByVal node As TreeListNode) As Boolean
        Return foundNode Is Nothing
    End Function

    Public ReadOnly Property Node() As TreeListNode
        Get
            Return foundNode
        End Get
    End Property
End Class
