Imports System.Linq
Imports System

''' <summary>
''' Contains helper methods for <see cref="System.Array"/>.
''' </summary>
Public Module ArrayExtensions
	''' <summary>
	''' Adds an item to the items array.
	''' </summary>
	''' <param name="arr">The array.</param>
	''' <param name="item">The item to add.</param>
	''' <returns>The item that was added.</returns>
	<System.Runtime.CompilerServices.Extension()>
	Public Function Add(Of T)(ByRef arr As T(), ByVal item As T) As T
		' The stored item is a deep clone, so later changes to the caller's item do not reach
		' the array. T must be serializable.
		Dim len As Integer = arr.Count()

		' Upper bound len gives len + 1 slots, and the new item takes the last one.
		Dim newArr As T() = New T(len) {}
		Array.Copy(arr, 0, newArr, 0, len)
		newArr(arr.Count()) = CloneUtils.Clone(Of T)(item)
		arr = newArr

		Return newArr(arr.Count() - 1)
	End Function

	''' <summary>
	''' Inserts an item into the items array.
	''' </summary>
	''' <param name="arr">The array.</param>
	''' <param name="index">The index to insert at.</param>
	''' <param name="item">The item to insert.</param>
	''' <returns>The item that was inserted.</returns>
	<System.Runtime.CompilerServices.Extension()>
	Public Function InsertAt(Of T)(ByRef arr As T(), ByVal index As Integer, ByVal item As T) As T
		If index < 0 OrElse index > arr.Length Then
			Throw New ArgumentOutOfRangeException(String.Format("Index must be from {0} to {1}.", 0, arr.Length))
		End If

		' An index equal to Length appends at the end.
		Dim newArr As T() = New T(arr.Length) {}

		Array.Copy(arr, 0, newArr, 0, index)
		' Items from index onward move one slot right.
		Array.Copy(arr, index, newArr, index + 1, arr.Length - index)

		newArr(index) = CloneUtils.Clone(Of T)(item)
		arr = newArr

		Return newArr(index)
	End Function

	''' <summary>
	''' Removes an item from the items array.
	''' </summary>
	''' <param name="arr">The array.</param>
	''' <param name="index">The index to remove at.</param>
	<System.Runtime.CompilerServices.Extension()>
	Public Sub RemoveAt(Of T)(ByRef arr As T(), ByVal index As Integer)
		If index < 0 OrElse index > arr.Length - 1 Then
			Throw New ArgumentOutOfRangeException(String.Format("Index must be from {0} to {1}.", 0, arr.Length - 1))
		End If

		' Upper bound Length - 2 leaves one fewer slot. A one-element array becomes empty.
		Dim newArr() As T = New T(arr.Length - 2) {}

		Array.Copy(arr, 0, newArr, 0, index)
		Array.Copy(arr, index + 1, newArr, index, arr.Length - 1 - index)

		arr = newArr
	End Sub

End Module
