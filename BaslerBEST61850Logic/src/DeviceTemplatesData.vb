''' <summary>
''' Store information needed to define a TreeNode's attributes
''' </summary>
''' <remarks></remarks>
Public Class TreeNode
    Private ReadOnly _displayName As String
    Private ReadOnly _icon As LEDIcons
    Private ReadOnly _isBaslerNode As Boolean
    Private ReadOnly _editable As Boolean
    Private ReadOnly _hasMultipleTemplates As Boolean

    Private ReadOnly _subNodes As List(Of TreeNode)

#Region " Constructors "

    Public Sub New(ByVal displayName As String, _
                   ByVal icon As LEDIcons, _
                   ByVal isBaslerNode As Boolean, _
                   ByVal editable As Boolean, _
                   ByVal hasMultipleTemplates As Boolean, _
                   ByVal subNodes As List(Of TreeNode))
        _displayName = displayName
        _icon = icon
        _isBaslerNode = isBaslerNode
        _editable = editable
        _hasMultipleTemplates = hasMultipleTemplates
        ' Stored by reference, and Nothing is not replaced with an empty list, so a node built
        ' without children may return Nothing from SubNodes.
        _subNodes = subNodes
    End Sub

    ''' <summary>
    ''' In this shorter form the node is editable and has a single template.
    ''' </summary>
    Public Sub New(ByVal displayName As String, _
                   ByVal icon As LEDIcons, _
                   ByVal isBaslerNode As Boolean, _
                   ByVal subNodes As List(Of TreeNode))
        _displayName = displayName
        _icon = icon
        _isBaslerNode = isBaslerNode
        _editable = True
        _hasMultipleTemplates = False
        _subNodes = subNodes
    End Sub
#End Region

#Region " Properties "

    Public ReadOnly Property DisplayName() As String
        Get
            Return _displayName
        End Get
    End Property

    Public ReadOnly Property Icon() As LEDIcons
        Get
            Return _icon
        End Get
    End Property

    Public ReadOnly Property IsBaslerNode() As Boolean
        Get
            Return _isBaslerNode
        End Get
    End Property

    Public ReadOnly Property Editable() As Boolean
        Get
            Return _editable
        End Get
    End Property

    Public ReadOnly Property HasMultipleTemplates() As Boolean
        Get
            Return _hasMultipleTemplates
        End Get
    End Property

    Public ReadOnly Property SubNodes() As List(Of TreeNode)
        Get
            Return _subNodes
        End Get
    End Property

#End Region

End Class

''' <summary>
''' Records which template parts to remove for one logical node type, instance and prefix. All
''' values are fixed at construction.
''' </summary>
Public Class DeviceTemplateUpdate
    Private ReadOnly _lnType As String
    Public ReadOnly Property lnType() As String
        Get
            Return _lnType
        End Get
    End Property
    Private ReadOnly _inst As String
    Public ReadOnly Property inst() As String
        Get
            Return _inst
        End Get
    End Property
    Private ReadOnly _prefix As String
    Public ReadOnly Property prefix() As String
        Get
            Return _prefix
        End Get
    End Property
    Private ReadOnly _removeLogicNode As Boolean
    Public ReadOnly Property RemoveLogicNode() As Boolean
        Get
            Return _removeLogicNode
        End Get
    End Property
    Private ReadOnly _removeDataTemplate As Boolean
    Public ReadOnly Property RemoveDataTemplate() As Boolean
        Get
            Return _removeDataTemplate
        End Get
    End Property
    Private ReadOnly _removeEnum As Boolean
    Public ReadOnly Property RemoveEnum() As Boolean
        Get
            Return _removeEnum
        End Get
    End Property
    Private ReadOnly _removeDOType As Boolean
    Public ReadOnly Property RemoveDOType() As Boolean
        Get
            Return _removeDOType
        End Get
    End Property
    Private ReadOnly _removeDAType As Boolean
    Public ReadOnly Property RemoveDAType() As Boolean
        Get
            Return _removeDAType
        End Get
    End Property

    Public Sub New(ByVal lnType As String, ByVal inst As String, ByVal prefix As String, ByVal removeLogicNode As Boolean, _
                   ByVal removeDataTemplate As Boolean, ByVal removeEnum As Boolean, ByVal removeDOType As Boolean, ByVal removeDAType As Boolean)
        _lnType = lnType
        _inst = inst
        _prefix = prefix
        _removeLogicNode = removeLogicNode
        _removeDataTemplate = removeDataTemplate
        _removeEnum = removeEnum
        _removeDOType = removeDOType
        _removeDAType = removeDAType
    End Sub

    ''' <summary>
    ''' Produces comma-separated text of lnType, inst and prefix, followed by the RemoveLogicNode,
    ''' RemoveDataTemplate, RemoveEnum and RemoveDOType flags printed as True or False. A Nothing
    ''' prefix prints empty. Example: "T1", "1", Nothing, True, False, False, False gives "T1, 1, ,
    ''' True, False, False, False".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return String.Format("{0}, {1}, {2}, {3}, {4}, {5}, {6}", _lnType, _inst, _prefix, _removeLogicNode, _removeDataTemplate, _removeEnum, _removeDOType)
    End Function
End Class

''' <summary>
''' Store the position of the Templates in treeview, for importSCL
''' </summary>
''' <remarks></remarks>
Public Class TreeNodePosition
    Private ReadOnly _displayName As String
    Private ReadOnly _subNodes As List(Of TreeNodePosition)
    Private ReadOnly _treePosition As Integer

#Region " Constructors "

    ''' <summary>
    ''' treePosition is stored without any range check, and subNodes is kept by reference and may be
    ''' Nothing.
    ''' </summary>
    Public Sub New(ByVal displayName As String, _
                   ByVal treePosition As Integer, _
                   ByVal subNodes As List(Of TreeNodePosition))
        _displayName = displayName
        _treePosition = treePosition
        _subNodes = subNodes
    End Sub

#End Region

#Region " Properties "

    Public ReadOnly Property DisplayName() As String
        Get
            Return _displayName
        End Get
    End Property

    Public ReadOnly Property SubNodes() As List(Of TreeNodePosition)
        Get
            Return _subNodes
        End Get
    End Property

    Public ReadOnly Property TreePosition() As Integer
        Get
            Return _treePosition
        End Get
    End Property

#End Region

End Class
