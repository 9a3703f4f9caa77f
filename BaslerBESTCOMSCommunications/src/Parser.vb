''' <summary>
''' Turns a finished request's entries into SaveSetting events, one for each entry, carrying its key
''' and byte buffer. Nothing is raised when the response was flagged as an error. Exceptions from
''' handlers or the loop are logged and make the method return False.
''' </summary>
Public Class Parser

    Private ReadOnly log As TracerX.Logger = TracerX.Logger.GetLogger("Basler.BESTCOMS.Communications.Parser")

    Public Event SaveSetting(ByVal address As String, ByVal value() As Byte, ByVal isRealTimeSetting As Boolean)


    Public Function SaveFromParams(ByVal packet As RequestParameters, Optional ByVal saveAsRealTimeSettings As Boolean = False) As Boolean
        Dim retVal As Boolean = True
        Try
            If packet.ResponseHadError Then Return False
            For Each kvp As SendDataEventArgs.DeviceData In packet.KVPairs
                RaiseEvent SaveSetting(kvp.Key.ToString, kvp.Buffer, saveAsRealTimeSettings)
            Next
        Catch ex As Exception
            retVal = False
            log.Error(ex)
        End Try
        Return retVal
    End Function

End Class
