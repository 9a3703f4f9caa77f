' Declares plain data structures for name/value attribute lists and per-device communication keys,
' plus a delegate type that returns the key set for a given device name.
Imports Basler.Utilities
Friend Delegate Function GetCommunicationCommonKeys(deviceName As String) As CommunicationCommonKeys

Friend Structure Attributes
    Friend Attribute As List(Of Attribute)
End Structure

Friend Structure Attribute
    Friend Name As String
    Friend Value As String
End Structure

''' <summary>
''' The fields are Public, but the structure is Friend, so they are reachable only inside this
''' assembly.
''' </summary>
Friend Structure CommunicationCommonKeys
    Public Login As String
    Public Logout As String
    Public Login_Logout_DataType As DeviceDataType
    Public PortAccess As String
    Public PortAccess_DataType As DeviceDataType
    Public Save As String
    Public Style_Number As String
End Structure
