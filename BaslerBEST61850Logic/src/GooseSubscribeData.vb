''' <summary>
''' Pairs one GOOSE source with its destination. Both are fixed after construction and may be
''' Nothing, since the constructor does not check them.
''' </summary>
Public Class GooseSubscribeData
    Private ReadOnly _subscribeSource As SubscribeSource
    Private ReadOnly _subscribeDestination As SubscribeDestination

    ''' <summary>
    ''' Creates and returns a GooseSubscribeData
    ''' </summary>
    ''' <param name="subscribeSource">GOOSE source</param>
    ''' <param name="subscribeDestination">GOOSE destination</param>
    Public Sub New(ByVal subscribeSource As SubscribeSource, ByVal subscribeDestination As SubscribeDestination)
        _subscribeSource = subscribeSource
        _subscribeDestination = subscribeDestination
    End Sub

    ''' <summary>
    '''  Gets the goose source
    ''' </summary>
    Public ReadOnly Property Source() As SubscribeSource
        Get
            Return (_subscribeSource)
        End Get

    End Property
    ''' <summary>
    ''' Gets the goose destination
    ''' </summary>
    Public ReadOnly Property Destination() As SubscribeDestination
        Get
            Return (_subscribeDestination)
        End Get

    End Property
End Class
