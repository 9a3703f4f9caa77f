Imports Basler.TracerX

''' <summary>
''' Class encapsulating the Device Version Data, passing only the minimum necessary information to the front end.
''' </summary>
Public Class DeviceVersionData
    Private ReadOnly log As Logger = Logger.GetLogger("Basler.BEST61850.Interface.DeviceVersionData")
    Private _versionData As List(Of DeviceVersionDataItem)
    Private _versionList As List(Of String)

    ''' <summary>
    ''' This is the internal list itself, in database ID order and index-aligned with
    ''' _versionData. Changes made through it affect GetVersionStringIndex.
    ''' </summary>
    Public ReadOnly Property VersionList As IList(Of String)
        Get
            Return _versionList
        End Get
    End Property

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="database">Database containing desired information</param>
    ''' <param name="deviceName">Name of Device to get information for</param>
    Public Sub New(database As Best61850DB, ByVal deviceName As String)
        Using log.VerboseCall()
            ReadDataFromDatabase(database, deviceName)
        End Using
    End Sub

    Public Function GetAppVersionString(ByVal icdTemplateVersion As String) As String
        Dim tempVer As Integer = BaseDeviceRules.GetTemplateVersion(icdTemplateVersion)
        Return GetAppVersionString(tempVer)
    End Function

    ''' <summary>
    ''' Scans every item, so with duplicate template versions the last one wins. Returns "" when
    ''' none match.
    ''' </summary>
    Public Function GetAppVersionString(ByVal icdTemplateVersion As Integer) As String
        Dim result As String = String.Empty
        For Each item As DeviceVersionDataItem In _versionData
            If item.TemplateVersion = icdTemplateVersion Then
                result = item.VersionString
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Returns -1 when the string is not in the list. With duplicate strings the last index
    ''' wins.
    ''' </summary>
    Public Function GetVersionStringIndex(templateVersion As Integer) As Integer
        Dim value As String = GetAppVersionString(templateVersion)
        Dim result As Integer = -1
        For i As Integer = 0 To _versionList.Count - 1
            If _versionList(i) = value Then
                result = i
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Returns the template version of the version string selected by the user as
    ''' found in the database.
    ''' </summary>
    ''' <param name="versionString">The string selected by the user.</param>
    ''' <returns>The template version that matches, or -1 if none found.</returns>
    Public Function GetSelectedTemplateVersion(ByVal versionString As String) As Integer
        ' With duplicate strings the last matching row's version wins.
        Dim result As Integer = -1
        For Each item As DeviceVersionDataItem In _versionData
            If item.VersionString = versionString Then
                result = item.TemplateVersion
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Reads all the rows for the selected module and loads them into internal structures.
    ''' </summary>
    ''' <param name="database">Database containing desired information</param>
    ''' <param name="deviceName">Name of Device to get information for</param>
    Private Sub ReadDataFromDatabase(database As Best61850DB, ByVal deviceName As String)
        Using log.VerboseCall()
            ' Populate the version data and version lists.
            _versionData = New List(Of DeviceVersionDataItem)()
            _versionList = New List(Of String)()

            Using conn As SqlServerCe.SqlCeConnection = database.GetDatabaseConnection()
                Try
                    ' Get the reader for the new row data.
                    Using mostRecentRdr As IDataReader = GetDeviceVersionData(conn, deviceName)
                        ' Go through the most recent reader adding to the version data.
                        While mostRecentRdr.Read()
                            ' Create the item
                            Dim versionItem As New DeviceVersionDataItem()
                            ' A NULL or non-numeric TemplateVersion makes CInt throw and
                            ' aborts the whole load.
                            versionItem.TemplateVersion = CInt(mostRecentRdr("TemplateVersion").ToString())
                            versionItem.VersionString = mostRecentRdr("VersionText").ToString()

                            ' Add the item to the data
                            _versionData.Add(versionItem)
                            ' Add the string to the list
                            Dim verString As String = mostRecentRdr("VersionText").ToString()
                            ' Added in the same pass as the item so both lists keep the same
                            ' indexes.
                            _versionList.Add(verString)
                        End While
                        mostRecentRdr.Close()
                    End Using ' Using mostRecentRdr

                Catch ex As Exception
                    log.ErrorFormat("Error loading Device Version data for {0}", deviceName)
                    log.Error(ex)
                    If conn IsNot Nothing AndAlso conn.State = ConnectionState.Open Then
                        conn.Close()
                    End If
                    Throw New Exception("Error Loading Device Version Data", ex)
                End Try
                conn.Close()
            End Using ' Using conn
        End Using ' Using log.VerboseCall
    End Sub

    ''' <summary>
    ''' Returns a IDataReader that can be used to read the Device Version Data for a particular device.
    ''' </summary>
    ''' <param name="conn">the database connection to use</param>
    ''' <param name="deviceName">The name of the device for which the version data should be read.</param>
    Private Function GetDeviceVersionData(conn As SqlServerCe.SqlCeConnection, deviceName As String) As IDataReader
        Using log.VerboseCall
            ' Query with no joins for recent device rows
            Using mostRecentCmd As New SqlServerCe.SqlCeCommand("SELECT * FROM [DeviceVersionData] WITH(NOLOCK) WHERE [DeviceName]=@deviceName ORDER BY [ID]")
                mostRecentCmd.Parameters.AddWithValue("@deviceName", If(deviceName, String.Empty))
                mostRecentCmd.Connection = conn
                Dim mostRecentRdr As IDataReader = mostRecentCmd.ExecuteReader()
                Return mostRecentRdr
            End Using ' Using mostRecentCmd
        End Using
    End Function

    ''' <summary>
    ''' The setters are Friend, so only this assembly fills in items.
    ''' </summary>
    Public Class DeviceVersionDataItem
        Private _tempateVersion As Integer
        Private _versionString As String

        Public Property TemplateVersion As Integer
            Get
                Return _tempateVersion
            End Get
            Friend Set(value As Integer)
                _tempateVersion = value
            End Set
        End Property

        Public Property VersionString As String
            Get
                Return _versionString
            End Get
            Friend Set(value As String)
                _versionString = value
            End Set
        End Property
    End Class
End Class
