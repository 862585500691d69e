' Typed collection of OSNodeData built on CollectionBase. Its Item indexer is 1-based, while
' Insert takes a 0-based position. IsEqual and Remove both rely on OSNodeData.IsEqual, so nodes
' are matched by content, not by reference.
Imports System.Collections
Imports dramevel.bi.et.common

Friend Class OSNodesTable
  Inherits System.Collections.CollectionBase

  Public Sub Add(ByVal pNodeData As OSNodeData)
    Me.List.Add(pNodeData)
  End Sub

  ''' <summary>
  ''' Index is 0-based, and an index outside 0..Count is ignored silently. Example: inserting X into
  ''' [A,B] at 1 gives [A,X,B], and at 2 gives [A,B,X].
  ''' </summary>
  Public Sub Insert(ByVal piIndex As Integer, ByVal piNodeData As OSNodeData)

    If (piIndex < 0) OrElse (piIndex > List.Count) Then
      Return
    End If

    Dim lProcessedEntries As Integer = 0 ' counter for processed entries
    Dim lTmpCollection As New Collection
    Dim lNodeData As OSNodeData

    If List.Count = 0 Then
      lTmpCollection.Add(piNodeData)
    Else
      For Each lNodeData In List
        If lProcessedEntries = piIndex Then
          lTmpCollection.Add(piNodeData)
        End If
        lTmpCollection.Add(lNodeData)
        lProcessedEntries += 1
      Next
      ' Covers appending at the end, where the loop never reaches a position equal to piIndex.
      If lProcessedEntries = piIndex Then
        lTmpCollection.Add(piNodeData)
      End If
    End If

    List.Clear()
    For Each lNodeData In lTmpCollection
      List.Add(lNodeData)
    Next

  End Sub 'Insert

  ''' <summary>
  ''' 1-based: Item(1) reads List(0).
  ''' </summary>
  Public Property Item(ByVal pIndex As Integer) As OSNodeData
    Get
      Return CType(List.Item(pIndex - 1), OSNodeData)
    End Get
    Set(ByVal Value As OSNodeData)
      List.Item(pIndex - 1) = Value
    End Set
  End Property

  Public Function IsEqual(ByVal pOther As OSNodesTable) As Boolean
    If pOther Is Nothing Then Return False
    If Me.Count <> pOther.Count Then Return False

    Dim LoopIndex As Integer

    ' The comparison is order-sensitive, so the same nodes in a different order are not equal.
    For LoopIndex = 1 To Me.Count
      With Me.Item(LoopIndex)
        If Not .IsEqual(pOther.Item(LoopIndex)) Then Return False
      End With
    Next

    Return True

  End Function

  Public ReadOnly Property DisplayString() As String
    Get
      Dim LoopIndex As Integer
      Dim RetVal As String = ""

      With Me
        For LoopIndex = 1 To .Count
          RetVal = RetVal & vbTab & .Item(LoopIndex).DisplayString & vbCrLf
        Next
      End With

      Return RetVal
    End Get
  End Property

  ' Removes the given node data
  ' ======================================================================
  Public Function Remove(ByVal pNodeData As OSNodeData) As Boolean

    Dim lCnt As Integer

    For lCnt = 1 To Me.Count
      If Me.Item(lCnt).IsEqual(pNodeData) Then
        Exit For
      End If
    Next

    ' Without a match the loop leaves lCnt at Count+1 (4 for three nodes), so this test tells
    ' found from not found.
    If lCnt <= Me.Count Then
      Me.RemoveAt(lCnt - 1)
      Return True
    End If

    Return False

  End Function

End Class
