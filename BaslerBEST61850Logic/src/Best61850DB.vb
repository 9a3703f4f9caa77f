' Gives data access to two SQL Server Compact databases: a product database, which is copied to a
' temporary file when the object is built and which this class only reads, and a user template
' database, which is opened in place and edited. Each data method opens its own short-lived
' connection. Most methods catch failures and raise DatabaseError or DatabaseErrorWithException
' instead of throwing, then return Nothing or False. User templates are SCD groups in TemplateSCD
' that own CID rows in TemplateCID through TemplateSCDID, and ungrouped CIDs keep that column
' NULL. Dispose deletes the temporary copy, so an instance should be disposed once its callers are
' done.
Imports System.Data.SqlServerCe
Imports System.IO
Imports Basler.BEST61850.Interface.Basler
Imports System.Xml
Imports System.Xml.Serialization
Imports Basler.BEST61850.Interface
Public Class Best61850DB
    Implements IDisposable


    ''' <summary>
    ''' Event thrown when there is a database error.
    ''' </summary>
    ''' <param name="message">Error description. Includes model number based on product key if there is an error reading from the database with a product key.</param>
    ''' <remarks></remarks>
    Public Event DatabaseError(ByVal message As String)
    ''' <summary>
    ''' Event thrown when there is a database error.
    ''' </summary>
    ''' <param name="message">Error description. Includes model number based on product key if there is an error reading from the database with a product key.</param>
    ''' <param name="ex">Exception that caused the error.</param>
    ''' <remarks></remarks>
    Public Event DatabaseErrorWithException(ByVal message As String, ByVal ex As Exception)

#Region " Local Memory DB Vars and Functions "

    ''' <summary>
    ''' {0} takes a file path. Both connection strings are built from this one format, so the
    ''' product copy and the user database are opened with the same password and encryption mode.
    ''' </summary>
    Public Const BEST61850CONNECTIONSTRING As String = "Data Source ={0}; Password =YOUR_DB_PASSWORD; Encryption Mode=PPC2003 Compatibility"

    ''' <summary>
    ''' The default is the Data folder beside the application. The constructor may replace it, which
    ''' a ReadOnly field allows inside New.
    ''' </summary>
    Private ReadOnly _mainDBLocation As String = IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "Data\Best61850.dat")
    Private ReadOnly _best61850ConnectionString As String
    ''' <summary>
    ''' This uses the same fallback as the product database. Edits go to this file directly because
    ''' no copy is made.
    ''' </summary>
    Private ReadOnly _userTemplatesLocation As String = IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "Data\Best61850User.dat")
    Private ReadOnly _userTemplateConnectionString As String
    ''' <summary>
    ''' This is the path of the temporary copy that the product connection string points to. Dispose
    ''' deletes it.
    ''' </summary>
    Private ReadOnly _tempfileName As String
    ''' <summary>
    ''' Set by Dispose so that the temporary file is only deleted on the first call.
    ''' </summary>
    Private disposedValue As Boolean

    Public Const PROGRAMNAME As String = "BEST61850"

    ''' <summary>
    ''' The product file is looked for beside the application and then under a fixed company folder
    ''' named after PROGRAMNAME in common application data. It is then copied to a new temporary
    ''' file. If neither location holds the file, File.Copy throws and the object is never built.
    ''' The fallback for the user database is not checked for existence here, so a missing user file
    ''' only shows up when a method opens it.
    ''' </summary>
    Public Sub New()
        If (IO.File.Exists(_mainDBLocation) = False) Then
            _mainDBLocation = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), String.Format("Basler Electric\{0}\Best61850.dat", PROGRAMNAME))
        End If

        ' GetTempFileName already creates an empty file at that path. That is why the copy below
        ' must overwrite it.
        _tempfileName = IO.Path.GetTempFileName()
        File.Copy(_mainDBLocation, _tempfileName, True)

        ' With a temp path such as C:\Temp\tmp1A.tmp, the Data Source part becomes "Data Source
        ' =C:\Temp\tmp1A.tmp".
        _best61850ConnectionString = String.Format(BEST61850CONNECTIONSTRING, _tempfileName)

        If (IO.File.Exists(_userTemplatesLocation) = False) Then
            _userTemplatesLocation = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), String.Format("Basler Electric\{0}\Best61850User.dat", PROGRAMNAME))
        End If
        _userTemplateConnectionString = String.Format(BEST61850CONNECTIONSTRING, _userTemplatesLocation)
    End Sub
#End Region

#Region " Template "

    ''' <summary>
    ''' User templates are added first and product templates after them, so user entries lead the
    ''' list. Nothing is returned instead of an empty list, so callers must check for it.
    ''' GetUserTemplates catches its own errors, so product nodes still come back if the user
    ''' database fails. GetICDTemplates has no Try, so its exceptions reach the caller.
    ''' </summary>
    Friend Function GetAllTemplates() As List(Of TreeNode)
        Dim nodes As New List(Of TreeNode)
        GetUserTemplates(nodes)
        GetICDTemplates(nodes)
        If nodes.Count > 0 Then
            Return nodes
        Else
            Return Nothing
        End If
    End Function


    ''' <summary>
    ''' BaseDirectory ends in a separator, so GetDirectoryName strips it and the check re-adds it.
    ''' For example, "C:\App\" becomes "C:\App", then "C:\App\" and finally "C:\App\Data\x.dat".
    ''' When that file is missing, the fallback path under common application data is returned
    ''' without checking that it exists.
    ''' </summary>
    Private Shared Function GetFilePathandName(ByVal filename As String) As String
        Dim Filepath As String = IO.Path.GetDirectoryName(System.AppDomain.CurrentDomain.BaseDirectory)
        If Microsoft.VisualBasic.Right(Filepath, 1) <> "\" Then
            Filepath = Filepath & "\"
        End If

        Dim finalFilePath = Filepath & "Data\" & filename
        If File.Exists(finalFilePath) = False Then
            Filepath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)

            If Microsoft.VisualBasic.Right(Filepath, 1) <> "\" Then
                Filepath = Filepath & "\"
            End If
            finalFilePath = Filepath & "Basler Electric\BESTCOMSPlus\" & filename
        End If

        Return finalFilePath
    End Function

    ''' <summary>
    ''' The connection is returned already open on the temporary product copy. The caller owns it
    ''' and has to close and dispose it.
    ''' </summary>
    Public Function GetDatabaseConnection() As SqlCeConnection
        Dim conn As New SqlCeConnection(_best61850ConnectionString)
        conn.Open()
        Return conn
    End Function

    ''' <summary>
    ''' One node is appended per Product row, in TreePosition order, onto the list the caller
    ''' supplied. This method has no Try, so a database failure propagates instead of raising an
    ''' event.
    ''' </summary>
    Friend Sub GetICDTemplates(ByVal nodes As List(Of TreeNode))
        Using conn As New SqlCeConnection(_best61850ConnectionString)
            conn.Open()

            Using templateCommand As New SqlCeCommand("SELECT Name, HasMultipleTemplates FROM Product ORDER BY TreePosition", conn)
                Using dat As SqlCeDataReader = templateCommand.ExecuteReader()

                    While dat.Read
                        ' Every product node gets the same green icon, whatever the row holds.
                        Dim LedIcon As LEDIcons = LEDIcons.Green
                        nodes.Add(New TreeNode(dat("Name").ToString, LedIcon, True, False, dat("HasMultipleTemplates"), Nothing))
                    End While
                End Using
            End Using
            conn.Close()
        End Using

    End Sub


    ''' <summary>
    ''' There are two queries: first the product ID is found by name, then the distinct style
    ''' numbers for that ID are read. If several products share the name, the loop keeps the last
    ''' ID. If none match, productID stays empty and the second query only matches rows whose
    ''' ProductID is the empty string. Nothing is returned only when an exception occurs.
    ''' </summary>
    Friend Function GetDeviceTemplateNames(ByVal deviceName As String) As List(Of String)
        Try

            Dim names As List(Of String) = New List(Of String)
            Using conn As New SqlCeConnection(_best61850ConnectionString)
                Dim productID As String = String.Empty

                conn.Open()

                Using productIDCommand As New SqlCeCommand("SELECT ID FROM PRODUCT WHERE Name = @deviceName", conn)
                    ' A Nothing name is sent as an empty string, so the parameter always carries a
                    ' value.
                    productIDCommand.Parameters.AddWithValue("@deviceName", If(deviceName, String.Empty))
                    Using dat As SqlCeDataReader = productIDCommand.ExecuteReader()
                        While dat.Read
                            productID = (dat("ID")).ToString
                        End While
                    End Using
                End Using
                ' The ID read in the first query is put into the query text. An unknown device
                ' therefore still runs this query, with an empty ID.
                Using templateCommand As New SqlCeCommand(String.Format("SELECT DISTINCT StyleNumber FROM DefaultICDUpdateTable WHERE ProductID = '{0}'", productID), conn)
                    Using dat As SqlCeDataReader = templateCommand.ExecuteReader()

                        While dat.Read
                            names.Add(dat("StyleNumber").ToString)
                        End While
                    End Using
                End Using
                conn.Close()
            End Using
            Return names
        Catch ex As Exception
            RaiseEvent DatabaseErrorWithException("Error Getting Basler Templates.", ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Only the first matching product row is read. Its DefaultICDXML column goes into a
    ''' MemoryStream through GetXMLFromDataReader, and the caller owns that stream. If no row
    ''' matches, DatabaseError is raised and Nothing is returned without an exception.
    ''' </summary>
    Friend Function GetTemplateICD(ByVal modelNumber As String) As MemoryStream
        Dim tempStream As MemoryStream = Nothing
        Try
            Using conn As New SqlCeConnection(_best61850ConnectionString)
                conn.Open()
                Using cmd As New SqlCeCommand(String.Format("SELECT DefaultICDXML FROM Product WHERE Name = '{0}'", FixString(modelNumber)), conn)
                    Using dat As SqlCeDataReader = cmd.ExecuteReader()
                        If dat.Read Then
                            tempStream = GetXMLFromDataReader(dat, "DefaultICDXML")
                        Else
                            RaiseEvent DatabaseError(String.Format("Error Getting Basler Template: No Basler Template found with model number {0}.", modelNumber))
                        End If

                    End Using
                End Using
                conn.Close()
            End Using
        Catch ex As Exception
            RaiseEvent DatabaseErrorWithException(String.Format("Error Getting Basler Template {0}.", modelNumber), ex)
            Return Nothing
        End Try
        Return tempStream
    End Function
#End Region

#Region " User Added Templates "
    ''' <summary>
    ''' This creates an SCD group row with a new GUID and TreePosition 0, and returns that GUID.
    ''' AddOrUpdateTemplateCID also calls it, on its own connection, when a CID names a missing
    ''' group. It returns Nothing, after raising DatabaseError, when a group with the same name
    ''' already exists. It also returns Nothing when an exception occurs.
    ''' </summary>
    Friend Function AddTemplateSCD(ByVal name As String) As String
        Try

            Using conn As New SqlCeConnection(_userTemplateConnectionString)
                conn.Open()
                Using cmd As New SqlCeCommand()
                    cmd.Connection = conn

                    cmd.CommandText = String.Format("SELECT * FROM TemplateSCD WHERE [Name] = '{0}'", FixString(name))
                    Dim dr As SqlCeDataReader = cmd.ExecuteReader()
                    ' The loop works as an If: the first matching row returns at once, so the loop
                    ' never runs twice.
                    Do While dr.Read
                        RaiseEvent DatabaseError(String.Format("Error Adding Template SCD {0}: SCD Already exists.", name))
                        conn.Close()
                        Return Nothing
                    Loop
                    ' The key is made here instead of by the database, so the value returned to
                    ' the caller is exactly the stored ID.
                    Dim id As String = Guid.NewGuid.ToString

                    cmd.CommandText = String.Format("INSERT INTO TemplateSCD (ID, [Name], TreePosition) VALUES ('{0}', '{1}', 0)", id, FixString(name))
                    cmd.ExecuteNonQuery()
                    Return id
                End Using
            End Using

        Catch ex As Exception
            RaiseEvent DatabaseErrorWithException(String.Format("Error Adding SCD Template {0}.", name), ex)
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Each top-level entry updates either an ungrouped CID or an SCD group, and a group's children
    ''' are then updated inside that group. Every update must change exactly one row. On the first
    ''' entry that fails, an event is raised and False is returned. Updates already run stay saved,
    ''' because no transaction is used. For example, [A pos 0, G pos 1 with x pos 0 and y pos 1]
    ''' sets CID A to 0, group G to 1, then x to 0 and y to 1 where TemplateSCDID is G's ID.
    ''' </summary>
    Friend Function ReorderTemplates(ByVal treeNodePosition As List(Of TreeNodePosition)) As Boolean
        Try
            Using conn As New SqlCeConnection(_userTemplateConnectionString)
                Using cmd As New SqlCeCommand()
                    cmd.Connection = conn
                    conn.Open()
                    For Each node As TreeNodePosition In treeNodePosition
                        Dim updatedRows As Integer = 0
                        ' An entry with no sub-nodes is looked up in TemplateCID among ungrouped
                        ' rows. This happens even if its name belongs to an SCD group with no
                        ' children listed.
                        If (node.SubNodes Is Nothing OrElse node.SubNodes.Count = 0) Then
                            cmd.CommandText = String.Format("UPDATE TemplateCID SET TreePosition = {0} WHERE Name = '{1}' AND TemplateSCDID IS NULL", node.TreePosition, FixString(node.DisplayName))
                            updatedRows = cmd.ExecuteNonQuery()
                        Else
                            cmd.CommandText = String.Format("UPDATE TemplateSCD SET TreePosition = {0} WHERE Name = '{1}'", node.TreePosition, FixString(node.DisplayName))
                            updatedRows = cmd.ExecuteNonQuery()
                            ' Children are only touched when the group update hit exactly one row.
                            ' A count of 0 or more than 1 falls straight to the check below and
                            ' fails the call.
                            If (updatedRows = 1) Then
                                ' Its own command, because cmd runs the updates while this reader is open.
                                Using idCmd As New SqlCeCommand(String.Format("SELECT ID FROM TemplateSCD WHERE Name = '{0}'", FixString(node.DisplayName)), conn), dr As SqlCeDataReader = idCmd.ExecuteReader()
                                    If dr.Read() Then
                                        For Each cidTemplate As TreeNodePosition In node.SubNodes
                                            cmd.CommandText = String.Format("UPDATE TemplateCID SET TreePosition = {0} WHERE Name = '{1}' AND TemplateSCDID = '{2}'", cidTemplate.TreePosition, FixString(cidTemplate.DisplayName), dr("ID").ToString())
                                            updatedRows = cmd.ExecuteNonQuery()
                                            ' When a child misses, the child loop stops, and its
                                            ' row count is carried to the check below, which fails
                                            ' the whole call.
                                            If (updatedRows <> 1) Then
                                                Exit For
                                            End If
                                        Next
                                    Else
                                        ' Forcing 0 makes the check below report this group as not
                                        ' updated.
                                        updatedRows = 0
                                    End If
                                End Using
                            End If

                        End If

                        ' This one check covers the CID update, the group update and the last
                        ' child update.
                        If updatedRows <> 1 Then
                            RaiseEvent DatabaseError(String.Format("Error Saving Template Order: {0} did not update correctly.", node.DisplayName))
                            Return False
                        End If
                    Next ' updates
                    conn.Close()
                End Using ' cmd
            End Using
            Return True
        Catch ex As Exception
            RaiseEvent DatabaseErrorWithException("Error Saving Template Order.", ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns True when at least one group has the name. It returns False both when none exists
    ''' and when an error occurs. Only the DatabaseErrorWithException event tells those two cases
    ''' apart.
    ''' </summary>
    Friend Function CheckTemplateSCDExists(ByVal name As String) As Boolean
        Try

            Dim found As Boolean = False
            Using conn As New SqlCeConnection(_userTemplateConnectionString)
                Using cmd As New SqlCeCommand()
                    cmd.Connection = conn
                    conn.Open()
                    cmd.CommandText = String.Format("SELECT * FROM TemplateSCD WHERE [Name] = '{0}'", FixString(name))
                    Dim dr As SqlCeDataReader = cmd.ExecuteReader()

                    If dr.Read Then
                        found = True
                    End If
                    conn.Close()
                End Using ' cmd
            End Using
            Return found
        Catch ex As Exception
            RaiseEvent DatabaseErrorWithException(String.Format("Error Checking Template SCD {0}.", name), ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The group is found by name, its CIDs are deleted, and then the group row is deleted by ID. A
    ''' name that is not found returns False without raising any event. In the Catch, Return Nothing
    ''' from a Boolean function gives False.
    ''' </summary>
    Friend Function DeleteTemplateSCD(ByVal scdName As String) As Boolean
        Try

            Dim deleted As Boolean = False
            Using conn As New SqlCeConnection(_userTemplateConnectionString)
                Using cmd As New SqlCeCommand()
                    cmd.Connection = conn
                    conn.Open()

                    cmd.CommandText = String.Format("SELECT * FROM TemplateSCD WHERE [Name] = '{0}'", FixString(scdName))
                    Dim dr As SqlCeDataReader = cmd.ExecuteReader()
                    If dr.Read Then
                        'delete the CIDs first
                        cmd.CommandText = String.Format("DELETE FROM TemplateCID WHERE TemplateSCDID = '{0}'", dr("ID").ToString)
                        cmd.ExecuteNonQuery()

                        'delete the SCD
                        cmd.CommandText = String.Format("DELETE FROM TemplateSCD WHERE ID = '{0}'", dr("ID").ToString)

                        ' The ID comes from the row just read, so any count other than one is
                        ' reported as an error.
                        Dim numDeleted As Integer = cmd.ExecuteNonQuery()
                        If numDeleted = 1 Then
                            deleted = True
                        Else
                            RaiseEvent DatabaseError(String.Format("Error Deleting Template SCD {0}: {1} SCDs were deleted when only 1 should have been deleted.", scdName, numDeleted))

                        End If
                    End If
                    conn.Close()
                End Using ' cmd
            End Using
            Return deleted
        Catch ex As Exception
            RaiseEvent DatabaseErrorWithException(String.Format("Error Deleting Template SCD {0}.", scdName), ex)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' With no scdName, only an ungrouped CID of that name is targeted. With a group name, the
    ''' group's ID is found first, and a missing group raises an event and returns False before
    ''' anything is deleted. Success needs exactly one deleted row. If several rows match, they are
    ''' all removed and the call still reports failure.
    ''' </summary>
    Friend Function DeleteTemplateCID(ByVal cidName As String, Optional ByVal scdName As String = Nothing) As Boolean
        Try

            Dim deleted As Boolean = False
            Using conn As New SqlCeConnection(_userTemplateConnectionString)
                Using cmd As New SqlCeCommand()
                    cmd.Connection = conn
                    conn.Open()

                    ' scdID holds a SQL fragment that goes after the column name. For example, a
                    ' group whose ID is g1 turns the filter into "TemplateSCDID = 'g1'".
                    Dim scdID As String = " IS NULL" 'IS null if no scd
                    If scdName Is Nothing = False Then
                        cmd.CommandText = String.Format("SELECT * FROM TemplateSCD WHERE [Name] = '{0}'", FixString(scdName))
                        Dim dr As SqlCeDataReader = cmd.ExecuteReader()
                        If dr.Read Then
                            scdID = String.Format(" = '{0}'", dr("ID").ToString)
                        Else
                            RaiseEvent DatabaseError(String.Format("Error Deleting Template {0}: SCD name requested, but it does not exist.", scdName))
                            Return False
                        End If
                    End If
                    cmd.CommandText = String.Format("DELETE FROM TemplateCID WHERE [Name] = '{0}' AND TemplateSCDID {1}", FixString(cidName), scdID)

                    Dim numDeleted As Integer = cmd.ExecuteNonQuery()
                    If numDeleted = 1 Then
                        deleted = True
                    Else
                        RaiseEvent DatabaseError(String.Format("Error Deleting Template {0}: {1} CIDs were deleted when 1 should have been deleted.", cidName, numDeleted))
                    End If

                    conn.Close()
                End Using ' cmd
            End Using
            Return deleted
        Catch ex As Exception
            RaiseEvent DatabaseErrorWithException(String.Format("Error Deleting Template {0}.", cidName), ex)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' The template is read from TemplateICD in the product database and deserialized with the
    ''' serializer the caller passes in. The resulting tCID is always marked True with the matching
    ''' icon. Nothing is returned when no row matches, when the XML is not an SCL, or on an error,
    ''' which also raises an event.
    ''' </summary>
    Friend Function GetBaslerTemplateCID(ByVal name As String, ByVal sclSerializer As XmlSerializer, Optional ByVal scdName As String = Nothing) As tCID
        Dim tempCID As tCID = Nothing
        Try
            Using conn As New SqlCeConnection(_best61850ConnectionString)
                Using cmd As New SqlCeCommand()
                    cmd.Connection = conn
                    conn.Open()

                    Dim cmdStr As String = String.Format("SELECT * FROM TemplateICD WHERE [Name] = '{0}'", FixString(name))
                    If scdName IsNot Nothing Then
                        ' Bundled templates belong to no group, so the name alone finds the row.
                        cmdStr = String.Format("SELECT TemplateICD.* FROM TemplateICD WHERE TemplateICD.Name = '{0}'", FixString(name))
                    End If
                    cmd.CommandText = cmdStr

                    Dim dr As SqlCeDataReader = cmd.ExecuteReader()

                    If dr.Read Then
                        Dim sclData As SCL = Nothing
                        Using memStream As MemoryStream = GetXMLFromDataReader(dr, "XML")
                            ' Because of TryCast, a document whose root is another type gives
                            ' Nothing instead of throwing. XML that cannot be read at all still
                            ' throws and is handled by the Catch.
                            sclData = TryCast(sclSerializer.Deserialize(memStream), SCL)
                        End Using
                        If sclData IsNot Nothing Then
                            tempCID = New tCID(dr("Name").ToString, True, SCLManager.GetTemplateCIDLEDIcon(True), sclData)
                        End If

                    End If
                    conn.Close()
                End Using ' cmd
            End Using
            Return tempCID
        Catch ex As Exception
            RaiseEvent DatabaseErrorWithException("Get Template Error: Error loading template.", ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Without scdName, only an ungrouped CID of that name matches. With scdName, the CID must
    ''' belong to the group of that name through the join. Unlike the product version, the IsBasler
    ''' flag and its icon come from the stored row.
    ''' </summary>
    Friend Function GetUserTemplateCID(ByVal name As String, ByVal sclSerializer As XmlSerializer, Optional ByVal scdName As String = Nothing) As tCID
        Dim tempCID As tCID = Nothing
        Try
            Using conn As New SqlCeConnection(_userTemplateConnectionString)
                Using cmd As New SqlCeCommand()
                    cmd.Connection = conn
                    conn.Open()

                    Dim cmdStr As String = String.Format("SELECT * FROM TemplateCID WHERE [Name] = '{0}' AND TemplateSCDID IS NULL", FixString(name))
                    If scdName IsNot Nothing Then
                        cmdStr = String.Format("SELECT TemplateCID.* FROM TemplateCID INNER JOIN TemplateSCD ON TemplateCID.TemplateSCDID = TemplateSCD.ID WHERE TemplateCID.Name = '{0}' AND TemplateSCD.Name = '{1}'", FixString(name), FixString(scdName))
                    End If
                    cmd.CommandText = cmdStr

                    Dim dr As SqlCeDataReader = cmd.ExecuteReader()

                    If dr.Read Then

                        Dim sclData As SCL = Nothing
                        Using memStream As MemoryStream = GetXMLFromDataReader(dr, "XML")
                            sclData = TryCast(sclSerializer.Deserialize(memStream), SCL)
                        End Using
                        If sclData IsNot Nothing Then
                            tempCID = New tCID(dr("Name").ToString, dr("IsBasler"), SCLManager.GetTemplateCIDLEDIcon(dr("IsBasler")), sclData)
                        End If

                    End If
                    conn.Close()
                End Using ' cmd
            End Using
            Return tempCID
        Catch ex As Exception
            RaiseEvent DatabaseErrorWithException("Get User Template Error: Error loading user template.", ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' cidXML is a hex binary literal and is stored as bytes through an Image parameter. First, a
    ''' CID already in the named group is looked up; if found, its XML is replaced and its
    ''' TreePosition reset to 0. If not found, the group ID is resolved, and AddTemplateSCD creates
    ''' the group when a named group is missing. After that, an ungrouped CID is updated in place,
    ''' or else a new row is inserted. The result is True on success and False, through Nothing, on
    ''' an error.
    ''' </summary>
    Friend Function AddOrUpdateTemplateCID(ByVal cidName As String, ByVal scdName As String, ByVal cidXML As String, ByVal isBasler As Boolean) As Boolean
        Try

            Using conn As New SqlCeConnection(_userTemplateConnectionString)
                Using cmd As New SqlCeCommand()
                    cmd.Connection = conn
                    conn.Open()
                    Dim scdID As String = " IS NULL" 'IS null if no scd
                    If scdName Is Nothing = False Then
                        scdID = String.Format(" = '{0}'", FixString(scdName))
                    End If
                    ' The conversion runs before any query, so a bad literal throws
                    ' FormatException while the database is still unchanged.
                    Dim xmlBytes As Byte() = BinaryLiteralToBytes(cidXML)

                    cmd.CommandText = String.Format("SELECT TemplateCID.ID AS ID FROM TemplateCID INNER JOIN TemplateSCD ON TemplateCID.TemplateSCDID = TemplateSCD.ID WHERE TemplateCID.Name = '{0}' AND TemplateSCD.Name{1}", FixString(cidName), scdID)
                    Dim isUpdate As Boolean = False
                    Using dr As SqlCeDataReader = cmd.ExecuteReader()
                        If dr.Read Then
                            ' Here TreePosition is reset to 0, while the ungrouped update further
                            ' down keeps the row's position.
                            [cmd].CommandText = String.Format("UPDATE TemplateCID SET XML = @xml, TreePosition = 0, DateModified = '{0}' WHERE ID = '{1}'", Now(), dr("ID").ToString)
                            [cmd].Parameters.Add("@xml", System.Data.SqlDbType.Image).Value = xmlBytes
                            [cmd].ExecuteNonQuery()
                            isUpdate = True
                        End If
                    End Using
                    If isUpdate = False Then
                        ' The same fragment is reused. When scdName is Nothing it reads "[Name] IS
                        ' NULL".
                        cmd.CommandText = String.Format("SELECT ID FROM TemplateSCD WHERE [Name]{0}", scdID)
                        Dim templateSCDID As String
                        Using sdr As SqlCeDataReader = cmd.ExecuteReader()

                            If sdr.Read Then
                                templateSCDID = String.Format("'{0}'", sdr("ID").ToString)
                            Else
                                If scdName Is Nothing = False Then
                                    ' AddTemplateSCD opens a separate connection to the same user
                                    ' database. Its returned GUID is quoted here for the insert.
                                    templateSCDID = String.Format("'{0}'", AddTemplateSCD(scdName))
                                Else
                                    ' This is left unquoted so that it reaches the INSERT as the
                                    ' SQL keyword and stores a database NULL.
                                    templateSCDID = "Null"
                                End If
                            End If
                        End Using

                        cmd.CommandText = String.Format("SELECT ID FROM TemplateCID WHERE [Name] = '{0}' AND TemplateSCDID IS NULL", FixString(cidName))
                        Using cdr As SqlCeDataReader = cmd.ExecuteReader()
                            ' An ungrouped row of that name is updated only for an ungrouped CID;
                            ' a CID for a group that was not found above gets a row of its own.
                            If cdr.Read AndAlso templateSCDID = "Null" Then
                                cmd.CommandText = String.Format("UPDATE TemplateCID SET XML = @xml, DateModified = '{0}' WHERE ID = '{1}'", Now(), cdr("ID").ToString)
                                cmd.Parameters.Add("@xml", System.Data.SqlDbType.Image).Value = xmlBytes
                                cmd.ExecuteNonQuery()
                            Else
                                ' The new row gets a fresh GUID and TreePosition 0, so it sorts
                                ' together with any other rows at position 0.
                                cmd.CommandText = String.Format("INSERT INTO TemplateCID (ID, TemplateSCDID, [Name], XML, TreePosition, IsBasler) VALUES ('{0}', {1}, '{2}', @xml, 0, {3})", Guid.NewGuid.ToString, templateSCDID, FixString(cidName), FixBoolean(isBasler))
                                cmd.Parameters.Add("@xml", System.Data.SqlDbType.Image).Value = xmlBytes
                                cmd.ExecuteNonQuery()
                            End If
                        End Using
                    End If
                    conn.Close()
                End Using ' cmd
            End Using
            Return True
        Catch ex As Exception
            RaiseEvent DatabaseErrorWithException(String.Format("Error Adding Or Updating CID Template {0}.", cidName), ex)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' For example, "0x3C41" is trimmed and loses its prefix to give "3C41", which becomes the
    ''' bytes 3C and 41. An odd digit count throws FormatException, and a character that is not hex
    ''' throws from Convert.ToByte. An empty literal or a bare "0x" declares bytes(-1), which is an
    ''' empty array.
    ''' </summary>
    Private Shared Function BinaryLiteralToBytes(ByVal literal As String) As Byte()
        Dim hex As String = literal.Trim()
        If hex.StartsWith("0x", StringComparison.OrdinalIgnoreCase) Then
            hex = hex.Substring(2)
        End If
        If hex.Length Mod 2 <> 0 Then
            Throw New FormatException("Invalid binary XML value.")
        End If
        Dim bytes(hex.Length \ 2 - 1) As Byte
        For i As Integer = 0 To bytes.Length - 1
            bytes(i) = Convert.ToByte(hex.Substring(i * 2, 2), 16)
        Next
        Return bytes
    End Function

    ''' <summary>
    ''' The LEFT JOIN gives an ungrouped CID a NULL group name, so the " IS NULL" fragment matches
    ''' it. A group name matches the group row instead. Only the first matching row is renamed, and
    ''' the new name is not checked against existing names. A CID that is not found raises
    ''' DatabaseError and returns False.
    ''' </summary>
    Friend Function RenameTemplateCID(ByVal oldCIDName As String, ByVal newCIDName As String, ByVal scdName As String) As Boolean
        Try

            Using conn As New SqlCeConnection(_userTemplateConnectionString)
                Using cmd As New SqlCeCommand()
                    cmd.Connection = conn
                    conn.Open()
                    Dim scdID As String = " IS NULL" 'IS null if no scd
                    If scdName Is Nothing = False Then
                        scdID = String.Format(" = '{0}'", FixString(scdName))
                    End If
                    cmd.CommandText = String.Format("SELECT TemplateCID.ID AS ID FROM TemplateCID LEFT JOIN TemplateSCD ON TemplateCID.TemplateSCDID = TemplateSCD.ID WHERE TemplateCID.Name = '{0}' AND TemplateSCD.Name{1}", FixString(oldCIDName), scdID)
                    Dim isUpdate As Boolean = False
                    Using dr As SqlCeDataReader = cmd.ExecuteReader()
                        If dr.Read Then
                            [cmd].CommandText = String.Format("UPDATE TemplateCID SET Name = @newName, DateModified = '{0}' WHERE ID = '{1}'", Now(), dr("ID").ToString)
                            [cmd].Parameters.AddWithValue("@newName", If(newCIDName, String.Empty))
                            [cmd].ExecuteNonQuery()
                            isUpdate = True
                        End If
                    End Using
                    ' The connection is closed before the not-found check, so the early return
                    ' leaves nothing open.
                    conn.Close()
                    If isUpdate = False Then
                        RaiseEvent DatabaseError(String.Format("Error Renaming CID Template {0}: CID not found.", oldCIDName))
                        Return Nothing
                    End If
                End Using
            End Using
            Return True
        Catch ex As Exception
            RaiseEvent DatabaseErrorWithException(String.Format("Error Renaming CID Template {0}.", oldCIDName), ex)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' CIDs point to their group by ID, not by name, so they stay attached after the rename. Only
    ''' the first matching group is renamed.
    ''' </summary>
    Friend Function RenameTemplateSCD(ByVal oldSCDName As String, ByVal newSCDName As String) As Boolean
        Try

            Using conn As New SqlCeConnection(_userTemplateConnectionString)
                Using cmd As New SqlCeCommand()
                    cmd.Connection = conn
                    conn.Open()
                    cmd.CommandText = String.Format("SELECT ID FROM TemplateSCD WHERE Name = '{0}'", FixString(oldSCDName))
                    Dim isUpdate As Boolean = False
                    Using dr As SqlCeDataReader = cmd.ExecuteReader()
                        If dr.Read Then
                            [cmd].CommandText = String.Format("UPDATE TemplateSCD SET Name = @newName, DateModified = '{0}' WHERE ID = '{1}'", Now(), dr("ID").ToString)
                            [cmd].Parameters.AddWithValue("@newName", If(newSCDName, String.Empty))
                            [cmd].ExecuteNonQuery()
                            isUpdate = True
                        End If
                    End Using
                    conn.Close()
                    If isUpdate = False Then
                        RaiseEvent DatabaseError(String.Format("Error Renaming SCD Template {0}: SCD not found.", oldSCDName))
                        Return Nothing
                    End If
                End Using
            End Using
            Return True
        Catch ex As Exception
            RaiseEvent DatabaseErrorWithException(String.Format("Error Renaming SCD Template {0}.", oldSCDName), ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' One UNION ALL query returns ungrouped CIDs and SCD groups together in a single TreePosition
    ''' order, and HasChildren tells them apart. For each group, a second reader on the same
    ''' connection loads its CIDs in order. Icons: rows with IsBasler false get NonBaslerLogo, and
    ''' other rows get BaslerLogo when they have children and Green when they do not. Errors raise
    ''' an event and can leave the list partly filled.
    ''' </summary>
    Friend Sub GetUserTemplates(ByVal nodes As List(Of TreeNode))
        Try
            Using conn As New SqlCeConnection(_userTemplateConnectionString)
                conn.Open()

                ' Group rows are given DevMode 0, IsBasler 1 and an empty binary XML so that their
                ' columns line up with the CID half. TemplateSCDID carries the group's own ID for
                ' the child query. For example, CID A at position 1 and group G at position 0 come
                ' back in the order G, then A.
                Using templateCommand As New SqlCeCommand("SELECT Name, DevMode, TemplateSCDID, TreePosition, 0 AS HasChildren, IsBasler, XML FROM TemplateCID WHERE TemplateSCDID IS NULL UNION ALL SELECT Name, 0 AS DevMode, ID AS TemplateSCDID, TreePosition, 1 AS HasChildren, 1 AS IsBasler, 0x AS XML FROM TemplateSCD ORDER BY TreePosition", conn)
                    Using dat As SqlCeDataReader = templateCommand.ExecuteReader()

                        While dat.Read
                            Dim subNodes As List(Of TreeNode) = Nothing
                            Dim LedIcon As LEDIcons
                            If Convert.ToBoolean(dat("HasChildren")) Then
                                subNodes = New List(Of TreeNode)

                                Using childernCmd As New SqlCeCommand()
                                    childernCmd.Connection = conn
                                    childernCmd.CommandText = String.Format("SELECT Name, IsBasler, XML, TreePosition FROM TemplateCID WHERE TemplateSCDID = '{0}' ORDER BY TreePosition", dat("TemplateSCDID").ToString)

                                    Using dr As SqlCeDataReader = childernCmd.ExecuteReader
                                        While dr.Read
                                            LedIcon = SCLManager.GetTemplateCIDLEDIcon(dr("IsBasler"))
                                            subNodes.Add(New TreeNode(dr("Name").ToString, LedIcon, dr("IsBasler"), True, False, Nothing))
                                        End While
                                    End Using
                                End Using

                            End If
                            ' A group with no children falls through to Green, the same icon as an
                            ' ungrouped CID whose IsBasler flag is set.
                            If dat("IsBasler") Then
                                If subNodes IsNot Nothing AndAlso subNodes.Count > 0 Then
                                    LedIcon = LEDIcons.BaslerLogo
                                Else
                                    LedIcon = LEDIcons.Green
                                End If
                            Else
                                LedIcon = LEDIcons.NonBaslerLogo
                            End If
                            nodes.Add(New TreeNode(dat("Name").ToString, LedIcon, dat("IsBasler"), True, dat("DevMode"), subNodes))
                        End While
                    End Using
                End Using
                conn.Close()
            End Using

        Catch ex As Exception
            RaiseEvent DatabaseErrorWithException("Error Getting ICDs.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns every group name with no ORDER BY, so the order is not defined. An empty database
    ''' gives an empty list, and an error gives Nothing.
    ''' </summary>
    Friend Function GetSCDNames() As List(Of String)
        Try


            Dim names As List(Of String) = New List(Of String)
            Using conn As New SqlCeConnection(_userTemplateConnectionString)
                Using cmd As New SqlCeCommand()
                    cmd.Connection = conn
                    conn.Open()
                    cmd.CommandText = "SELECT [Name] FROM TemplateSCD"
                    Using dr As SqlCeDataReader = cmd.ExecuteReader()
                        While dr.Read
                            names.Add(dr("Name").ToString)
                        End While
                    End Using


                    conn.Close()
                End Using
            End Using
            Return names

        Catch ex As Exception

            RaiseEvent DatabaseErrorWithException("Reading SCD Names Error.", ex)
            Return Nothing

        End Try

    End Function


    ''' <summary>
    ''' With no argument, it returns the names of ungrouped CIDs. Otherwise the given string is
    ''' matched against the TemplateSCDID column, and AddTemplateSCD fills that column with the
    ''' group's GUID.
    ''' </summary>
    Friend Function GetCIDNames(Optional ByVal scdName As String = Nothing) As List(Of String)
        Try


            Dim names As New List(Of String)
            Using conn As New SqlCeConnection(_userTemplateConnectionString)
                Using cmd As New SqlCeCommand()
                    cmd.Connection = conn
                    conn.Open()
                    Dim scdID As String = " IS NULL" 'IS null if no scd
                    If scdName Is Nothing = False Then
                        scdID = String.Format(" = '{0}'", FixString(scdName))
                    End If
                    cmd.CommandText = String.Format("SELECT [Name] FROM TemplateCID WHERE TemplateSCDID{0}", scdID)
                    Using dr As SqlCeDataReader = cmd.ExecuteReader()
                        While dr.Read
                            names.Add(dr("Name").ToString)
                        End While
                    End Using
                    conn.Close()
                End Using
            End Using
            Return names
        Catch ex As Exception
            ' When a group was given, one failure raises two events: this specific one first, then
            ' the general one below.
            If scdName IsNot Nothing Then
                RaiseEvent DatabaseErrorWithException(String.Format("Reading CID Names For SCD {0} Error.", scdName), ex)
            End If
            RaiseEvent DatabaseErrorWithException("Reading CID Names Error.", ex)

            Return Nothing

        End Try

    End Function

#End Region

#Region " Directly From Database "

    ''' <summary>
    ''' Joins ProductKey to Product, matching on the product name and the key name, and returns
    ''' DeviceKey from the first row. It returns Nothing both when nothing is found, after
    ''' DatabaseError, and when an error occurs, after DatabaseErrorWithException.
    ''' </summary>
    Public Function GetDeviceValueFromProductKey(ByVal productName As String, ByVal name As String) As String
        Dim retVal As String = Nothing
        Try
            Using conn As New SqlCeConnection(_best61850ConnectionString)
                Using cmd As New SqlCeCommand()
                    cmd.Connection = conn
                    conn.Open()
                    cmd.CommandText = String.Format("SELECT DeviceKey FROM ProductKey INNER JOIN Product ON Product.ID = ProductKey.ProductID WHERE Product.Name = '{0}' AND ProductKey.Name = '{1}'", FixString(productName), FixString(name))
                    Using dr As SqlCeDataReader = cmd.ExecuteReader()
                        If dr.Read Then
                            retVal = dr("DeviceKey").ToString
                        Else
                            RaiseEvent DatabaseError(String.Format("Error Getting Device Key: Could not find device key for {0}:{1}", productName, name))
                        End If
                    End Using
                    conn.Close()
                End Using
            End Using
        Catch ex As Exception
            RaiseEvent DatabaseErrorWithException(String.Format("Error Getting Device Key {0}:{1}", productName, name), ex)
        End Try
        Return retVal
    End Function

#End Region

#Region "IDisposable Support"

    ''' <summary>
    ''' The temporary product copy is only deleted when disposing is True. A failed delete is
    ''' ignored and the file stays behind. No finalizer is declared, so an instance that is never
    ''' disposed also leaves its temporary file.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If (disposing) Then
                ' Dispose managed stuff here
                If IO.File.Exists(_tempfileName) Then

                    Try
                        IO.File.Delete(_tempfileName)
                    Catch

                    End Try
                End If
            End If
        End If
        ' This is set even when disposing is False, so any later call skips the delete.
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        ' No finalizer is declared in this class, so this call only matters for a subclass that
        ' adds one.
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
