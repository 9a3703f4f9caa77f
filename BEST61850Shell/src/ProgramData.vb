' Holds the shell's application-wide constants and a few shared settings. These cover product
' names, file-dialog filters, communication limits and defaults, the registry key used at startup,
' and names grouped as XML file strings. Const members are fixed at compile time, while the Shared
' fields can be changed at run time by any caller.
Imports Basler.BESTCOMS.Communications
Imports Basler.Utilities
Public Class ProgramData

    Public Const PROGRAM_NAME As String = "BEST61850"
    Public Const PROGRAM_DISPLAYNAME As String = "BEST61850™"
    Public Const PROGRAM_DESC As String = "Application for managing SCD and CID files for the IEC-61850."
    Public Const PROGRAM_SCHEMADESC As String = "Validation is done per IEC61850 SCL Schema Version 1.4."
    Public Const COPYRIGHT As String = "2010-2019"
    ''' <summary>
    ''' Filters follow the file-dialog format: a description, a bar, then semicolon-separated
    ''' patterns. Opening accepts .icd as well as .cid, while saving offers only .cid.
    ''' </summary>
    Public Const CID_FILTER_OPEN As String = "CID Files (*.cid, *.icd)|*.cid;*.icd"
    Public Const CID_FILTER_SAVE As String = "CID Files (*.cid)|*.cid"
    Public Const SCL_FILTER As String = "SCL Files (*.cid, *.icd, *.scd)|*.cid;*.icd;*.scd"
    Public Const MAX_TX_LIMIT As Integer = 4000
    ''' <summary>
    ''' In milliseconds, so 5000 is five seconds.
    ''' </summary>
    Public Const READ_TIMEOUT_MS As Integer = 5000

#Region "Connection Settings"
    ''' <summary>
    ''' Or combines the two enum flags, so both TCP/IP and serial connections are allowed.
    ''' </summary>
    Public Const ConnectionMethods As IConnection.ConnectionMethod = IConnection.ConnectionMethod.Tcpip Or IConnection.ConnectionMethod.Serial
    ''' <summary>
    ''' A single shared mutable instance, so changes made through it are seen by every user of
    ''' ProgramData. Its IP port string repeats CONNECTION_PORT but is an independent value.
    ''' </summary>
    Public Shared CommSettings As New Basler.BESTCOMS.Communications.CommSettings With {
        .AutoReconnectEnable = False, .ConnIPPort = "2102", .DownloadAfterInitConnect = False,
        .DownloadAfterReconnect = False, .HasAdvancedConnectProp = True, .InitConnectOptionEdit = True, .IsUsbViaSerial = False}
#End Region

#Region "Multi Device"
    Public Const BE1_11 As String = "BE1-11"
    ''' <summary>
    ''' A shared array whose elements can be reassigned at run time; it currently lists the one
    ''' device constant.
    ''' </summary>
    Public Shared DEVICES As String() = {BE1_11}
    Public Const CONNECTION_PORT As String = "2102"
#End Region

#Region "Registry"
    ''' <summary>
    ''' MainStartup uses this as the single-instance handler's registry key.
    ''' </summary>
    Public Const BASEREGISTRYKEY As String = "Software\Basler Electric\BEST61850"
#End Region

#Region "Workspace"
    Public Const WORKSPACE_FILTER As String = "Basler 61850 Workspace Files (*.b6w)|*.b6w"

    ''' <summary>
    ''' Const values are substituted into referencing code at compile time, so consumers must be
    ''' rebuilt after a change.
    ''' </summary>
    Public Const ENFORCE_LOGIN_USER_NAME As Boolean = True
#End Region

#Region "BE1-11"
    ''' <summary>
    ''' The default version carries a plus suffix, while the minimum is the bare number.
    ''' </summary>
    Public Const BE1_11_DEFAULT_CC_VERSION As String = "8+"
    Public Const BE1_11_MINIMUM_CC_VERSION As String = "8"
#End Region

#Region "Security"
    Public Const SECURITY_KEY As String = "<SECURITY_KEY>"
    Public Const SECURITY_IV As String = "<SECURITY_IV>"
#End Region

#Region "Features being worked on"

    ''' <summary>
    ''' Like the other Const flags, this is compiled into any code that reads it.
    ''' </summary>
    Public Const ALLOW_EDITING As Boolean = True

#End Region

#Region "XML File Strings"
    Public Const Login_Name As String = "Login"
    Public Const Logout_Name As String = "Logout"
    ''' <summary>
    ''' Login and Logout share this one data type.
    ''' </summary>
    Public Const Login_Logout_DataType As DeviceDataType = DeviceDataType.CHECKBOX

    Public Const PortAccess_Name As String = "Port Access"
    ''' <summary>
    ''' Port Access uses a combo box, unlike the checkbox used for login.
    ''' </summary>
    Public Const PortAccess_DataType As DeviceDataType = DeviceDataType.COMBO_BOX

    Public Const Save_Name As String = "Save"
    Public Const CID_File As String = "CID"

    Public Const IED_Name As String = "IED Name"
    Public Const Access_Point_Name As String = "Access Point"
    Public Const Reset_Device_name As String = "Reset Device"
    Public Const Style_Number As String = "Style Number"
    Public Const Version_Number As String = "Version Number"

    Public Const IpAddress_Name As String = "Ip Address"
    Public Const Gateway_Name As String = "Gateway"
    Public Const Subnet_Name As String = "Subnet"
    Public Const UseDhcp_Name As String = "Use DHCP"

#End Region

End Class
