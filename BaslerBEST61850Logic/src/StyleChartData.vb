Imports Basler.TracerX

''' <summary>
''' Class encapsulating the template names from a version-independent view, passing only the minimum necessary information to the front end.
''' </summary>
Public Class StyleChartData
    Private ReadOnly log As Logger = Logger.GetLogger("Basler.BEST61850.Interface.StyleChartData")

    ' Private member data
    Private _styleChart As Dictionary(Of String, StyleChartItem)
    ''' <summary>
    ''' Keeps the database ID order, because Dictionary enumeration order is not guaranteed.
    ''' </summary>
    Private _styleOrder As List(Of String)

    ' Public properties
    Public ReadOnly Property StyleChart As IDictionary(Of String, StyleChartItem)
        Get
            ' Returns the internal dictionary; changes made through it are seen by every
            ' caller.
            Return _styleChart
        End Get
    End Property

    Public ReadOnly Property StyleOrder As IList(Of String)
        Get
            Return _styleOrder
        End Get
    End Property

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="database">Database containing desired information</param>
    ''' <param name="deviceName">Name of Device to get information for</param>
    Public Sub New(database As Best61850DB, deviceName As String)
        Using log.VerboseCall()
            ReadDataFromDatabase(database, deviceName)
        End Using
    End Sub

    ''' <summary>
    ''' Reads all the rows for the selected module and loads them into internal structures.
    ''' </summary>
    ''' <param name="database">Database containing desired information</param>
    ''' <param name="deviceName">Name of Device to get information for</param>
    Private Sub ReadDataFromDatabase(database As Best61850DB, deviceName As String)
        Using log.VerboseCall()
            ' Populate the Style Chart and Sorted List objects
            _styleChart = New Dictionary(Of String, StyleChartItem)()
            _styleOrder = New List(Of String)()

            Using conn As SqlServerCe.SqlCeConnection = database.GetDatabaseConnection()
                Try
                    ' Get the reader for the new row data.
                    Using mostRecentRdr As IDataReader = GetStyleChartData(conn, deviceName)
                        ' Go through the most recent reader adding to the template name chart.
                        While mostRecentRdr.Read()
                            Dim newOptionName As String = mostRecentRdr("OptionName").ToString()
                            Dim newOptionText As String = mostRecentRdr("OptionText").ToString()
                            ' OptionTextID must still be numeric; a NULL or non-numeric value
                            ' makes CInt throw and aborts the load.
                            Dim newOptionResourceID As Integer = CInt(mostRecentRdr("OptionTextID").ToString())
                            Dim newStyleIndex As Integer = Convert.ToInt32(mostRecentRdr("StyleIndex").ToString())
                            Dim newPartLength As Integer = Convert.ToInt32(mostRecentRdr("PartLength").ToString())
                            Dim newAlwaysDisabled As Boolean = Convert.ToBoolean(mostRecentRdr("AlwaysDisabled").ToString())
                            Dim newIsEditable As Boolean = Convert.ToBoolean(mostRecentRdr("Editable").ToString())
                            Dim newItem As New StyleChartItem(newOptionName, newOptionText, newStyleIndex, newPartLength, newAlwaysDisabled, newIsEditable)
                            ' A duplicate OptionName for the same device makes Add throw and
                            ' aborts the whole load.
                            _styleChart.Add(newOptionName, newItem)
                            _styleOrder.Add(newOptionName)
                        End While
                        mostRecentRdr.Close()
                    End Using ' Using mostRecentRdr

                    ' Now pick up all of the Style Chart Options
                    Using optionsRdr As IDataReader = GetStyleChartOptionsData(conn, deviceName)
                        While optionsRdr.Read()
                            Dim linkOptionName As String = optionsRdr("OptionName").ToString()
                            Dim newOptionIdentifier As String = optionsRdr("OptionIdentifier").ToString()
                            Dim newHiddenOption As Boolean = Convert.ToBoolean(optionsRdr("HiddenOption").ToString())
                            Dim newApplicationField As String = optionsRdr("ApplicationField").ToString()
                            Dim newOptionText As String = optionsRdr("OptionText").ToString()
                            Dim newOptionResourceID As Integer = CInt(optionsRdr("OptionTextID").ToString())
                            Dim newStyleOption As New StyleChartOptionsItem(newOptionIdentifier, newOptionText, newHiddenOption, newApplicationField)
                            ' The indexer returns a copy of the structure, but Options is a
                            ' shared List reference, so the Add still reaches the stored item.
                            ' Any other field set on the copy would be lost. An OptionName
                            ' with no chart row throws KeyNotFoundException.
                            _styleChart(linkOptionName).Options.Add(newStyleOption)
                        End While
                        optionsRdr.Close()
                    End Using ' Using optionsRdr

                Catch ex As Exception
                    log.ErrorFormat("Error loading Style Chart data for {0}", deviceName)
                    log.Error(ex)
                    If conn IsNot Nothing AndAlso conn.State = ConnectionState.Open Then
                        conn.Close()
                    End If
                    Throw New Exception("Error Loading Style Chart Data", ex)
                End Try
                conn.Close()
            End Using ' Using conn
        End Using ' Using log.VerboseCall
    End Sub

    ''' <summary>
    ''' Returns a IDataReader that can be used to read the Style Chart for a particular device.
    ''' </summary>
    ''' <param name="conn">the database connection to use</param>
    ''' <param name="deviceName">The name of the device for which the style chart should be read.</param>
    Private Function GetStyleChartData(conn As SqlServerCe.SqlCeConnection, deviceName As String) As IDataReader
        Using log.VerboseCall
            ' Query with no joins for recent device rows
            Using mostRecentCmd As New SqlServerCe.SqlCeCommand("SELECT * FROM [StyleChart] WITH(NOLOCK) WHERE [DeviceName]=@deviceName ORDER BY [ID]")
                mostRecentCmd.Parameters.AddWithValue("@deviceName", If(deviceName, String.Empty))
                mostRecentCmd.Connection = conn
                Dim mostRecentRdr As IDataReader = mostRecentCmd.ExecuteReader()
                Return mostRecentRdr
            End Using ' Using mostRecentCmd
        End Using
    End Function

    ''' <summary>
    ''' Returns a IDataReader that can be used to read the Style Chart Options for a particular device.
    ''' </summary>
    ''' <param name="conn">the database connection to use</param>
    ''' <param name="deviceName">The name of the device for which the style chart options should be read.</param>
    Private Function GetStyleChartOptionsData(conn As SqlServerCe.SqlCeConnection, deviceName As String) As IDataReader
        Using log.VerboseCall
            ' Query with no joins for recent device rows
            Using mostRecentCmd As New SqlServerCe.SqlCeCommand("SELECT * FROM [StyleChartOptions] WITH(NOLOCK) WHERE [DeviceName]=@deviceName ORDER BY [ID]")
                mostRecentCmd.Parameters.AddWithValue("@deviceName", If(deviceName, String.Empty))
                mostRecentCmd.Connection = conn
                Dim mostRecentRdr As IDataReader = mostRecentCmd.ExecuteReader()
                Return mostRecentRdr
            End Using ' Using mostRecentCmd
        End Using
    End Function

    ''' <summary>
    ''' Value type: copies share the same Options list but not the other fields.
    ''' </summary>
    Public Structure StyleChartItem
        Public OptionName As String
        Public OptionText As String
        Public Options As List(Of StyleChartOptionsItem)
        Public StyleIndex As Integer
        Public PartLength As Integer
        Public AlwaysDisabled As Boolean
        Public IsEditable As Boolean

        Public Sub New(name As String, text As String, index As Integer, length As Integer, disabled As Boolean, editable As Boolean)
            OptionName = name
            OptionText = text
            StyleIndex = index
            PartLength = length
            AlwaysDisabled = disabled
            IsEditable = editable
            ' Options is non-null only for items built by this constructor; a default
            ' StyleChartItem has Nothing here.
            Options = New List(Of StyleChartOptionsItem)()
        End Sub
    End Structure

    Public Structure StyleChartOptionsItem
        Public OptionIdentifier As String
        Public OptionText As String
        Public HiddenOption As Boolean
        Public ApplicationField As String

        Public Sub New(identifier As String, text As String, hiddenOption As Boolean, applicationField As String)
            OptionIdentifier = identifier
            OptionText = text
            ' Me. is required because VB is case-insensitive and the parameters hide the
            ' fields. Without it the parameter would be assigned to itself.
            Me.HiddenOption = hiddenOption
            Me.ApplicationField = applicationField
        End Sub
    End Structure
End Class
