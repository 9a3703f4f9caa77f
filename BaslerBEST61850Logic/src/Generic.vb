' Helpers for workspace database rows. They escape text and booleans for SQL literals built into
' command strings. They also convert SCL documents to and from the compressed blob in the XML
' column: writing serializes, compresses and renders a 0x hex literal, and reading decompresses
' the blob into a stream.
Imports System.IO
Imports System.Data
Imports Basler.Utilities
Imports System.Xml.Serialization

Friend Class Generic

	''' <summary>
	''' Doubles each single quote so the value can sit inside a quoted SQL literal, e.g. it's
	''' becomes it''s.
	''' </summary>
	Public Shared Function FixString(ByVal value As String) As String
		Return value.Replace("'", "''")
	End Function

	''' <summary>
	''' Maps to the 1/0 literal expected by the bit columns.
	''' </summary>
	Public Shared Function FixBoolean(ByVal value As Boolean) As Integer
		Return If(value, 1, 0)
	End Function

	Public Shared Function GetXMLFromDataReader(ByVal dr As IDataReader, ByVal columnName As String) As MemoryStream
		Dim index As Integer = dr.GetOrdinal(columnName)
		' A call to GetBytes with no buffer returns the field length. VB array syntax takes an
		' upper bound, so a 10-byte field gives size 9 and New Byte(9) holds exactly 10 bytes.
		Dim size As Integer = CInt(dr.GetBytes(index, 0, Nothing, 0, Int32.MaxValue) - 1)
		Dim data As Byte() = New Byte(size) {}
		dr.GetBytes(index, 0, data, 0, data.Length)
		Dim decompressedData() As Byte = ZipTools.DecompressByteArray(data)
		Return New System.IO.MemoryStream(decompressedData)
	End Function

	Public Shared Function GetXMLForDBFromCID(ByVal cid As SCL) As String
		Dim zippedData() As Byte = Nothing
		If cid IsNot Nothing Then
			Using memStream As New MemoryStream()
				Dim sclSerializer As New XmlSerializer(GetType(SCL))
				sclSerializer.Serialize(memStream, cid)
				memStream.Position = 0
				Dim data(CInt(memStream.Length - 1)) As Byte
				memStream.Read(data, 0, data.Length)
				zippedData = ZipTools.CompressByteArray(data)
			End Using
		End If
		If zippedData IsNot Nothing Then
			' BitConverter yields pairs such as 0A-1F. Dropping the dashes and adding 0x gives a
			' literal like 0x0A1F, which WorkspaceDB embeds unquoted in its INSERT.
			Return String.Format("0x{0}", BitConverter.ToString(zippedData).Replace("-", String.Empty))
		Else
			Return Nothing
		End If
	End Function

	''' <summary>
	''' Rewinds first, so the whole stream is compressed whatever its current position.
	''' </summary>
	Public Shared Function GetXMLForDBFromMemoryStream(ByVal stream As MemoryStream) As String
		stream.Position = 0
		Dim data(CInt(stream.Length - 1)) As Byte
		stream.Read(data, 0, data.Length)
		Return String.Format("0x{0}", BitConverter.ToString(ZipTools.CompressByteArray(data)).Replace("-", String.Empty))
	End Function

End Class

<Global.System.Serializable()> Public Class WorkspaceDBVersionException
	Inherits Exception

	''' <summary>
	''' Raised by WorkspaceDB when an opened file reports a data version above the one it knows.
	''' </summary>
	Private Const ERRORMESSAGE As String = "Workspace database was created by a newer version of BEST61850."

	Public Sub New()
		MyBase.New(ERRORMESSAGE)
	End Sub
	Public Sub New(ByVal innerException As Exception)
		MyBase.New(ERRORMESSAGE, innerException)
	End Sub
	<Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
		MyBase.New(info, context)
	End Sub
	<Security.Permissions.SecurityPermission(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
		If info Is Nothing Then
			Throw New ArgumentNullException("info")
		End If
		MyBase.GetObjectData(info, context)
	End Sub

End Class
