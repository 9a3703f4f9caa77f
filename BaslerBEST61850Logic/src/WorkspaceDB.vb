' Reads and writes a workspace file held in a SQL Server Compact database. The file has SCD rows,
' CID rows that either belong to one SCD or stand alone (SCDID NULL), and a VersionInfo row.
' Construction opens the connection and reads the data version, which changes how version 1 files
' name their CIDs. Every query in the class shares one command object; a query run while one of
' its readers is still open uses its own command on the same connection. Dispose must be called to
' close the connection and remove any temp copy.
Imports System.IO
Imports Basler.Utilities
Imports System.Data.SqlServerCe
Imports System.ComponentModel

Friend Class WorkspaceDB
	Implements IDisposable

	''' <summary>
	''' Format template whose {0} takes the database file path; the constructor and CreateDatabase
	''' both use it.
	''' </summary>
	Private Const FILESAVE_CONNECTIONSTRING As String = "Data Source = {0}; Password = <DATABASE_PASSWORD>; Persist Security Info=False;"

	Private ReadOnly _conn As SqlCeConnection
	Private ReadOnly _cmd As SqlCeCommand
	Private ReadOnly _sclSerializer As Xml.Serialization.XmlSerializer
	Private ReadOnly _fileName As String
	Private ReadOnly _tempFileName As String
	''' <summary>
	''' Decides whether Dispose deletes the temp copy.
	''' </summary>
	Private ReadOnly _mode As DBMode

	Public Enum DBMode
		''' Opens the file in a temp location to prevent the file from being locked
		Open = 0
		''' Opens the file in place
		Save = 1
	End Enum

	''' <summary>
	''' Highest data version Open mode accepts. CreateDatabase writes VER=02, which GetVersion turns
	''' into 2.
	''' </summary>
	Public Const KNOWNWORKSPACEVERSION As Integer = 2
	Private _workSpaceVersion As Integer
	Public ReadOnly Property WorkSpaceVersion() As Integer
		Get
			Return _workSpaceVersion
		End Get
	End Property

	Public Sub New(ByVal mode As DBMode, ByVal fileName As String, ByVal sclSerializer As Xml.Serialization.XmlSerializer)
		_mode = mode
		_fileName = fileName
		_sclSerializer = sclSerializer
		If mode = DBMode.Open Then
			_tempFileName = Path.GetTempFileName()
			' GetTempFileName already creates an empty file, so the copy must overwrite it.
			' Working on the copy leaves the user's file unlocked while it is open.
			File.Copy(fileName, _tempFileName, True)

			Dim fa As FileAttributes = File.GetAttributes(_tempFileName)
			' A read-only source passes that attribute to the copy, and the database engine could
			' not then open it for writing.
			If (fa And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
				File.SetAttributes(_tempFileName, FileAttributes.Normal)
			End If

			_conn = New SqlCeConnection(String.Format(FILESAVE_CONNECTIONSTRING, _tempFileName))
		Else
			_conn = New SqlCeConnection(String.Format(FILESAVE_CONNECTIONSTRING, _fileName))
		End If
		_conn.Open()
		_cmd = New SqlCeCommand With {.Connection = _conn}

		ReadWorkSpaceVersion()

		' Only Open mode rejects newer files. Save mode writes into whatever file it is given.
		If mode = DBMode.Open AndAlso _workSpaceVersion > KNOWNWORKSPACEVERSION Then
			Throw New WorkspaceDBVersionException()
		End If
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		_cmd.Dispose()
		' Dispose skips the connection if it is already closed; the temp file is removed either
		' way.
		If _conn.State <> ConnectionState.Closed Then
			_conn.Close()
			_conn.Dispose()
		End If
		If _mode = DBMode.Open AndAlso File.Exists(_tempFileName) Then
			File.Delete(_tempFileName)
		End If
	End Sub

	''' <summary>
	''' Builds each SCD with its member CIDs by running one query per SCD row. CIDs whose blob does
	''' not deserialize to SCL are skipped.
	''' </summary>
	Public Function GetSCDs() As SCDs
		Dim scds As New SCDs()
		Using drSCD As SqlCeDataReader = ExecuteReader("SELECT * FROM SCD")
			While drSCD.Read()
				Dim cids As CIDs = New CIDs()
				' Its own command, because _cmd backs the outer reader that is still being read.
				Using cmd As New SqlCeCommand(String.Format("SELECT * FROM CID WHERE SCDID = '{0}'", drSCD("ID").ToString()), _conn), drCID As SqlCeDataReader = cmd.ExecuteReader()
					While drCID.Read()
						Using memStream As MemoryStream = Generic.GetXMLFromDataReader(drCID, "XML")
							Dim scl As SCL = TryCast(_sclSerializer.Deserialize(memStream), SCL)
							If (scl IsNot Nothing) Then
								cids.Add(drCID("Name").ToString, CBool(drCID("IsBasler")), CType(drCID("Icon"), LEDIcons), scl)
							End If
						End Using
					End While
				End Using
				scds.Add(drSCD("Name").ToString, cids)
			End While
		End Using


		Return scds
	End Function

	''' <summary>
	''' Loads only loose CIDs, those with SCDID NULL.
	''' </summary>
	Public Function GetCIDs() As CIDs
		Dim cids As New CIDs
		Using dr As SqlCeDataReader = ExecuteReader("SELECT * FROM CID WHERE SCDID IS NULL")
			While dr.Read()
				Using memStream As MemoryStream = Generic.GetXMLFromDataReader(dr, "XML")
					Dim scl As SCL = TryCast(_sclSerializer.Deserialize(memStream), SCL)
					If (scl IsNot Nothing) Then
						' Version 1 files take the CID's name from its first IED rather than the
						' Name column.
						If _workSpaceVersion = 1 Then
							cids.Add(scl.IED(0).name, CBool(dr("IsBasler")), CType(dr("Icon"), LEDIcons), scl)
						Else
							cids.Add(dr("Name").ToString(), CBool(dr("IsBasler")), CType(dr("Icon"), LEDIcons), scl)
						End If
					End If
				End Using
			End While
		End Using

		Return cids
	End Function

	''' <summary>
	''' Builds the ordered tree for display without deserializing XML, except in version 1 files,
	''' where names come from the XML. Loose CIDs become leaf nodes. SCDs become parent nodes whose
	''' children are their CIDs in TreePosition order.
	''' </summary>
	Friend Function GetAllWorkspaceNodes() As List(Of TreeNode)
		Dim nodes As New List(Of TreeNode)

		' The UNION gives SCD rows the same columns as CID rows. HasChildren is 1 to mark them,
		' SCDID carries the SCD's own ID for the child query, Icon is 0 and XML is an empty blob.
		' Both kinds are sorted together by TreePosition.
		Using dr As SqlCeDataReader = ExecuteReader("SELECT Name, SCDID, Icon, TreePosition, 0 AS HasChildren, IsBasler, XML FROM CID WHERE SCDID IS NULL UNION ALL SELECT Name, ID AS SCDID, 0 as Icon, TreePosition, 1 AS HasChildren, 1 AS IsBasler, 0x AS XML FROM SCD ORDER BY TreePosition")
			While dr.Read()
				Dim subNodes As List(Of TreeNode) = Nothing
				If Convert.ToBoolean(dr("HasChildren")) Then
					subNodes = New List(Of TreeNode)
					Using cmd As New SqlCeCommand With {.Connection = _conn, _
							.CommandText = String.Format("SELECT Name, Icon, IsBasler, XML, TreePosition FROM CID WHERE SCDID = '{0}' ORDER BY TreePosition", dr("SCDID").ToString)}
						Using innerDR As SqlCeDataReader = cmd.ExecuteReader()
							While innerDR.Read()
								If _workSpaceVersion = 1 Then
									Using memStream As MemoryStream = Generic.GetXMLFromDataReader(innerDR, "XML")
										Dim scl As SCL = TryCast(_sclSerializer.Deserialize(memStream), SCL)
										If (scl IsNot Nothing) Then
											subNodes.Add(New TreeNode(scl.IED(0).name, DirectCast(innerDR("Icon"), LEDIcons), CBool(innerDR("IsBasler")), Nothing))
										End If
									End Using
								Else
									subNodes.Add(New TreeNode(innerDR("Name").ToString(), DirectCast(innerDR("Icon"), LEDIcons), CBool(innerDR("IsBasler")), Nothing))
								End If
							End While
						End Using
					End Using
				End If

				' In version 1 a loose CID takes its name from its XML and is left out when that
				' is not SCL. An SCD row has no XML and keeps its Name, as GetSCDs reads it.
				If _workSpaceVersion = 1 AndAlso subNodes Is Nothing Then
					Using memStream As MemoryStream = Generic.GetXMLFromDataReader(dr, "XML")
						Dim scl As SCL = TryCast(_sclSerializer.Deserialize(memStream), SCL)
						If (scl IsNot Nothing) Then
							nodes.Add(New TreeNode(scl.IED(0).name, DirectCast(dr("Icon"), LEDIcons), CBool(dr("IsBasler")), subNodes))
						End If
					End Using
				Else
					nodes.Add(New TreeNode(dr("Name").ToString(), DirectCast(dr("Icon"), LEDIcons), CBool(dr("IsBasler")), subNodes))
				End If
			End While
		End Using


		Return nodes
	End Function

	''' <summary>
	''' Inserts each CID with TreePosition 0. It stops and returns False at the first insert that
	''' does not affect exactly one row, and earlier inserts remain.
	''' </summary>
	Public Function WriteCIDsToDatabase(ByVal cids As CIDs, Optional ByVal scdName As String = Nothing) As Boolean
		' Unquoted on purpose: it becomes the SQL NULL literal for loose CIDs. It also stays NULL
		' if no SCD has scdName.
		Dim scdID As String = "NULL"
		If scdName IsNot Nothing Then
			'need to get the scdID from scd name and save the cids that are part of that scd
			Using dr As SqlCeDataReader = ExecuteReader(String.Format("SELECT * FROM SCD WHERE [Name] = '{0}'", Generic.FixString(scdName)))
				If dr.Read() Then
					' The GUID is wrapped in quotes here so the INSERT can use {1} whether or not
					' it is NULL.
					scdID = "'" & dr("ID").ToString() & "'"
				End If
			End Using
		End If
		For Each cid As tCID In cids.CID
			Dim xmlLiteral As String = Generic.GetXMLForDBFromCID(cid.SCL)
			If ExecuteNonQuery(String.Format("INSERT INTO CID (ID, SCDID, Name, IsBasler, Icon, TreePosition, XML) " & _
			   "VALUES ('{0}', {1}, '{2}', {3}, {4}, 0, {5})", _
			   Guid.NewGuid.ToString(), scdID, Generic.FixString(cid.Name), Generic.FixBoolean(cid.IsBasler), CType(cid.Icon, Integer), xmlLiteral)) <> 1 Then
				Return False
			End If
		Next
		Return True
	End Function

	''' <summary>
	''' Each SCD row is inserted before its CIDs, because WriteCIDsToDatabase finds the parent ID by
	''' looking up the name just written. The unique Name constraint keeps that lookup unambiguous.
	''' </summary>
	Public Function WriteSCDsToDatabase(ByVal scds As SCDs) As Boolean
		For Each scd As tSCD In scds.SCD
			Dim newGuid As String = Guid.NewGuid.ToString()
			If ExecuteNonQuery(String.Format("INSERT INTO SCD (ID, Name, TreePosition) " & _
			   "VALUES ('{0}', '{1}', 0)", _
			   newGuid, Generic.FixString(scd.Name))) <> 1 Then
				Return False
			End If
			If Not WriteCIDsToDatabase(scd.CIDs, scd.Name) Then
				Return False
			End If
		Next
		Return True
	End Function

	''' <summary>
	''' Replaces any file at fileName with an empty workspace in the current schema. It creates the
	''' folder if needed.
	''' </summary>
	Public Shared Sub CreateDatabase(ByVal fileName As String)

		Dim dir As New DirectoryInfo(Path.GetDirectoryName(fileName))
		If Not dir.Exists Then dir.Create()

		If File.Exists(fileName) Then File.Delete(fileName)

		Dim connString As String = String.Format(FILESAVE_CONNECTIONSTRING, fileName)

		Using engine As New SqlCeEngine(connString)
			engine.CreateDatabase()
		End Using

		Using conn As New SqlCeConnection(connString)
			Using cmd As New SqlCeCommand With {.Connection = conn}
				conn.Open()
				cmd.CommandText = "CREATE TABLE SCD (ID uniqueidentifier NOT NULL, [Name] nvarchar(100) NOT NULL, TreePosition integer NOT NULL, " & _
				   "DateAdded datetime NOT NULL DEFAULT GetDate(), DateModified datetime NOT NULL DEFAULT GetDate(), " & _
				   "CONSTRAINT PK_SCD_ID PRIMARY KEY (ID), CONSTRAINT UK_SCD_Name UNIQUE ([Name]))"
				cmd.ExecuteNonQuery()

				' UK_CID_Name lets the same CID name appear under different SCDs. The FK ties
				' SCDID to an existing SCD or NULL.
				cmd.CommandText = "CREATE TABLE CID (ID uniqueidentifier NOT NULL, SCDID uniqueidentifier NULL, [Name] nvarchar(100) NOT NULL, IsBasler bit NOT NULL, Icon integer NOT NULL, " & _
				   "TreePosition integer NOT NULL, XML image NULL, DateAdded datetime NOT NULL DEFAULT GetDate(), DateModified datetime NOT NULL DEFAULT GetDate(), " & _
				   "CONSTRAINT PK_CID_ID PRIMARY KEY (ID), CONSTRAINT FK_CID_SCD FOREIGN KEY (SCDID) REFERENCES SCD(ID), CONSTRAINT UK_CID_Name UNIQUE (SCDID, [Name]))"
				cmd.ExecuteNonQuery()

				cmd.CommandText = "CREATE TABLE [VersionInfo] ([ID] int NOT NULL, [DataVersion] nvarchar(6) NOT NULL, CONSTRAINT PK_VERSIONINFO_ID PRIMARY KEY ([ID]))"
				cmd.ExecuteNonQuery()

				' Writes the version tag that ReadWorkSpaceVersion parses, so new files always
				' read as version 2.
				cmd.CommandText = String.Format("INSERT INTO VERSIONINFO ([ID], [DataVersion]) VALUES (1, '{0}')", "VER=02")
				cmd.ExecuteNonQuery()
			End Using
		End Using


	End Sub

	''' <summary>
	''' Applies display positions by name. A node with no sub-nodes is treated as a loose CID; a
	''' node with sub-nodes is treated as an SCD whose children are CIDs under it. It returns False
	''' at the first update that does not affect exactly one row, and earlier updates remain.
	''' </summary>
	Friend Function ReorderWorkspaceNodes(ByVal treeNodePosition As List(Of TreeNodePosition)) As Boolean
		For Each nodePosition As TreeNodePosition In treeNodePosition
			Dim affectedRows As Integer = 0
			If nodePosition.SubNodes Is Nothing OrElse nodePosition.SubNodes.Count = 0 Then
				affectedRows = ExecuteNonQuery(String.Format("UPDATE CID SET TreePosition = {0} WHERE Name = '{1}' AND SCDID IS NULL", nodePosition.TreePosition, Generic.FixString(nodePosition.DisplayName)))
			Else
				affectedRows = ExecuteNonQuery(String.Format("UPDATE SCD SET TreePosition = {0} WHERE Name = '{1}'", nodePosition.TreePosition, Generic.FixString(nodePosition.DisplayName)))
				' The SCD's ID is looked up only after its own update has matched exactly one row.
				If affectedRows = 1 Then
					' Its own command, because _cmd runs the updates while this reader is open.
					Using cmd As New SqlCeCommand(String.Format("SELECT ID FROM SCD WHERE Name = '{0}'", Generic.FixString(nodePosition.DisplayName)), _conn), dr As SqlCeDataReader = cmd.ExecuteReader()
						If dr.Read Then
							For Each scdNodePosition As TreeNodePosition In nodePosition.SubNodes
								affectedRows = ExecuteNonQuery(String.Format("UPDATE CID SET TreePosition = {0} WHERE Name = '{1}' AND SCDID = '{2}'", scdNodePosition.TreePosition, Generic.FixString(scdNodePosition.DisplayName), dr("ID").ToString()))
								If affectedRows <> 1 Then
									Exit For
								End If
							Next
						Else
							' A missing SCD row counts as a failed update.
							affectedRows = 0
						End If
					End Using
				End If
			End If
			' Also catches a failed child update, because Exit For leaves that row count in
			' affectedRows.
			If affectedRows <> 1 Then
				Return False
			End If
		Next
		Return True
	End Function

#Region "Database Helper Methods"

	''' <summary>
	''' These helpers all reuse _cmd. A reader returned by ExecuteReader keeps _cmd busy until it is
	''' disposed.
	''' </summary>
	Private Function ExecuteNonQuery(ByVal sql As String) As Integer
		_cmd.CommandText = sql
		Return _cmd.ExecuteNonQuery()
	End Function

	Private Function ExecuteReader(ByVal sql As String) As SqlCeDataReader
		_cmd.CommandText = sql
		Return _cmd.ExecuteReader()
	End Function

	Private Function ExecuteScalar(ByVal sql As String) As Integer
		_cmd.CommandText = sql
		Return CInt(_cmd.ExecuteScalar())
	End Function

#End Region
	''' <summary>
	''' Takes the text after the first equals sign, e.g. VER=02 gives 02, which converts to 2.
	''' </summary>
	Private Shared Function GetVersion(versionString As String) As Integer
		Return Convert.ToInt32(versionString.Split("="c)(1))
	End Function

	''' <summary>
	''' Falls back to version 1 when there is no VersionInfo table, when it holds anything other
	''' than exactly one row, or when any step throws, for example on a tag without an equals sign.
	''' </summary>
	Private Sub ReadWorkSpaceVersion()
		Try
			If DoesTableExist("VersionInfo") Then
				If ExecuteScalar("SELECT COUNT(*) FROM VersionInfo") <> 1 Then
					_workSpaceVersion = 1
				Else
					Dim dr As SqlCeDataReader = ExecuteReader("SELECT * FROM VersionInfo")
					Using dr
						dr.Read()
						_workSpaceVersion = GetVersion(dr("DataVersion").ToString())
					End Using
				End If
			Else
				_workSpaceVersion = 1
			End If
		Catch ex As Exception
			_workSpaceVersion = 1
		End Try
	End Sub

	Private Function DoesTableExist(ByVal tableName As String) As Boolean
		' Matches the table name in INFORMATION_SCHEMA.TABLES, so a count of exactly 1 means the
		' table is present.
		If ExecuteScalar(String.Format("SELECT COUNT(*) FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME='{0}'", tableName)) = 1 Then
			Return True
		End If
		Return False
	End Function

End Class
