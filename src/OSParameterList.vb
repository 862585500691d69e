Imports System.Collections

''' <summary>
''' Typed CollectionBase of OSParameter with a 1-based Item indexer and a combined debug string.
''' </summary>
Public Class OSParameterList
	Inherits System.Collections.CollectionBase

	Public Sub Add(ByVal pNewEntry As OSParameter)

     Me.List.Add(pNewEntry)

	End Sub

	Public Property Item(ByVal pIndex As Integer) As OSParameter

		Get

       ' 1-based: Item(1) reads List(0).
       Return CType(Me.List.Item(pIndex - 1), OSParameter)

		End Get

		Set(ByVal Value As OSParameter)

       Me.List.Item(pIndex - 1) = Value

		End Set

	End Property

	Public Function DebugString() As String

		Dim lRetVal As String
		Dim lLoopParam As OSParameter

		For Each lLoopParam In Me.List

			' lRetVal starts as Nothing, and &= treats it as empty; each entry ends with "; ", and
			' an empty list returns Nothing.
			lRetVal &= lLoopParam.DebugString() & "; "

		Next

		Return lRetVal

	End Function

End Class
