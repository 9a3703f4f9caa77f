Imports System
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary

''' <summary>
''' Contains method(s) to assist in deep copying of objects.
''' </summary>
Public Module CloneUtils
	''' <summary>
	''' Creates a deep clone of the specified source object.
	''' </summary>
	''' <param name="source">The source object to be cloned.</param>
	''' <returns>A deep clone of the specified source object.</returns>
	<System.Runtime.CompilerServices.Extension()>
	Public Function Clone(Of T)(ByVal source As T) As T
		' Checked before the null test, so a non-serializable T throws even for Nothing.
		If Not GetType(T).IsSerializable Then
			Throw New ArgumentException("The type must be serializable.", "source")
		End If

		' Don't serialize a null object, simply return the default for that object
		If ReferenceEquals(source, Nothing) Then
			Return Nothing
		End If

		' Round trip through BinaryFormatter: everything reachable from source must be
		' serializable, and the copy shares no references with it.
		Dim formatter As IFormatter = New BinaryFormatter()
		Dim stream As Stream = New MemoryStream()
		Using stream
			formatter.Serialize(stream, source)
			stream.Seek(0, SeekOrigin.Begin)
			Return DirectCast(formatter.Deserialize(stream), T)
		End Using
	End Function
End Module
