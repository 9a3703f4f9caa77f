''' <summary>
''' Holds a substation name and its devices; neither reference can be replaced after construction.
''' </summary>
Public Class EasySCD
    Private ReadOnly _name As String
    Private ReadOnly _easyIED As List(Of EasyIED)

    ''' <summary>
    ''' Constructor that creates an easySCD
    ''' </summary>
    ''' <param name="name">System name</param>
    ''' <param name="easyIED">EasyIED</param>
    Public Sub New(ByVal name As String, ByVal easyIED As List(Of EasyIED))
        _name = name
        ' The caller's list is kept, not copied, so later changes to it show through the EasyIED
        ' property.
        _easyIED = easyIED

    End Sub

    ''' <summary>
    ''' Gets the substation name
    ''' </summary>
    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    ''' <summary>
    ''' Gets the EasyIEDs list
    ''' </summary>
    Public ReadOnly Property EasyIED() As List(Of EasyIED)
        Get
            Return _easyIED
        End Get
    End Property
End Class
