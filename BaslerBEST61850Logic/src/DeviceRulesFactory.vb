Imports System.Linq

''' <summary>
''' Class to get the the device rules for a given device.
''' </summary>
''' <remarks></remarks>
Public Class DeviceRulesFactory
    Private Shared ReadOnly log As TracerX.Logger = TracerX.Logger.GetLogger("Basler.BEST61850.Logic.DeviceRulesFactory")


    ''' <summary>
    ''' Returns a new device rule instance that is tied to a specific device to handle cases 
    ''' that are unique to that device or ways in which that device is special or different
    ''' from other devices.
    ''' </summary>
    ''' <param name="deviceName">The name of the device for which to get device rules.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetDeviceRules(ByVal deviceName As String) As IDeviceRules
        ' Returns Nothing for any name other than "BE1-11", so callers must handle a missing rule
        ' set.
        Dim deviceRules As IDeviceRules = Nothing

        ' The match is exact and case-sensitive. An unknown name only logs a warning and does not
        ' throw.
        Select Case deviceName
            Case "BE1-11"
                deviceRules = New BE1_11DeviceRules
            Case Else
                log.WarnFormat("GetDeviceRules: No device rules defined for '{0}'", deviceName)
        End Select

        Return deviceRules
    End Function

End Class
