''' <summary>
''' Identity and network settings of one device. Every value is stored as a raw string; subnet, IP
''' address and gateway are not parsed or validated here.
''' </summary>
Public Class IEDPropertiesData
    Private ReadOnly _iEDName As String
    Private ReadOnly _iEDManufacturer As String
    Private ReadOnly _iEDType As String
    Private ReadOnly _iEDDescription As String
    Private ReadOnly _subnet As String
    Private ReadOnly _iPAddress As String
    Private ReadOnly _gateway As String
    Private ReadOnly _accessPoint As String
    Private ReadOnly _configRev As String
    Private ReadOnly _configAvailable As Boolean

    ''' <summary>
    ''' Creates and returns the IED Property
    ''' </summary>
    ''' <param name="iedName">IED name</param>
    ''' <param name="iedManufacturer">IED manufacturer</param>
    ''' <param name="iedType">IED type</param>
    ''' <param name="iedDescription">IED description</param>
    ''' <param name="subnet">Subnet</param>
    ''' <param name="ipAddress">IP Address</param>
    ''' <param name="gateway">IP gateway</param>
    ''' <param name="accessPoint">IED Access point</param>
    ''' <param name="configRev">Version number from SCD file</param>
    ''' <param name="configAvailable">Whether or not there was a configuration with the SCD file</param>
    Public Sub New(ByVal iedName As String, ByVal iedManufacturer As String, ByVal iedType As String, ByVal iedDescription As String, ByVal subnet As String, ByVal ipAddress As String, _
                   ByVal gateway As String, ByVal accessPoint As String, ByVal configRev As String, ByVal configAvailable As Boolean)

        ' No argument is checked, so empty or Nothing strings are kept as they are.
        _iEDName = iedName
        _iEDManufacturer = iedManufacturer
        _iEDType = iedType
        _iEDDescription = iedDescription
        _subnet = subnet
        _iPAddress = ipAddress
        _gateway = gateway
        _accessPoint = accessPoint
        _configRev = configRev
        ' ConfigAvailable is stored separately from ConfigRev, so a revision string may be present
        ' even when this flag is False.
        _configAvailable = configAvailable

    End Sub

    ''' <summary>
    ''' Gets the IED Name
    ''' </summary>
    Public ReadOnly Property IEDName() As String
        Get
            Return _iEDName
        End Get
    End Property
    ''' <summary>
    ''' Gets the IED Manufacturer
    ''' </summary>
    Public ReadOnly Property IEDManufacturer() As String
        Get
            Return _iEDManufacturer
        End Get
    End Property

    ''' <summary>
    ''' Gets the IED Type
    ''' </summary>
    Public ReadOnly Property IEDType() As String
        Get
            Return _iEDType
        End Get
    End Property

    ''' <summary>
    ''' Gets the IED Description
    ''' </summary>
    Public ReadOnly Property IEDDescription() As String
        Get
            Return _iEDDescription
        End Get
    End Property

    ''' <summary>
    ''' Gets the IED Subnet
    ''' </summary>
    Public ReadOnly Property Subnet() As String
        Get
            Return _subnet
        End Get
    End Property

    ''' <summary>
    ''' Gets the IED IP Address
    ''' </summary>
    Public ReadOnly Property IPAddress() As String
        Get
            Return _iPAddress
        End Get
    End Property

    ''' <summary>
    ''' Gets the IED Gateway
    ''' </summary>
    Public ReadOnly Property Gateway() As String
        Get
            Return _gateway
        End Get
    End Property

    ''' <summary>
    ''' Gets the IED Access Point
    ''' </summary>
    Public ReadOnly Property AccessPoint() As String
        Get
            Return _accessPoint
        End Get
    End Property

    ''' <summary>
    ''' Gets the version number from the SCD file
    ''' </summary>
    Public ReadOnly Property ConfigRev() As String
        Get
            ' The revision stays a string, so comparing two revisions is textual: "10" sorts
            ' before "9".
            Return _configRev
        End Get
    End Property

    ''' <summary>
    ''' Gets whether or not there was a configuration with the SCD file
    ''' </summary>
    Public ReadOnly Property ConfigAvailable() As Boolean
        Get
            Return _configAvailable
        End Get
    End Property
End Class
