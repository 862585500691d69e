' Typed CollectionBase of OSViewInfo, indexed either by 0-based position or by view ID.
Imports System.Collections

Friend Class OSViewInfoList
  Inherits System.Collections.CollectionBase

  Public Sub Add(ByVal piViewInfo As OSViewInfo)
    Me.List.Add(piViewInfo)
  End Sub 'Add

  ''' <summary>
  ''' Unlike OSNodesTable and OSParameterList, this indexer is 0-based.
  ''' </summary>
  Public Property Item(ByVal piIndex As Integer) As OSViewInfo
    Get
      Return CType(Me.List.Item(piIndex), OSViewInfo)
    End Get

    Set(ByVal Value As OSViewInfo)
      Me.List.Item(piIndex) = Value
    End Set
  End Property 'Item



  ''' <summary>
  ''' Overloaded by argument type: a String argument does a linear search and returns the first view
  ''' with that ID, or Nothing when none matches.
  ''' </summary>
  Public ReadOnly Property Item(ByVal piViewID As String) As OSViewInfo
    Get
      Dim lLoopViewInfo As OSViewInfo
      For Each lLoopViewInfo In Me.List
        If (lLoopViewInfo.ViewID = piViewID) Then Return lLoopViewInfo
      Next
      Return Nothing
    End Get
  End Property 'Item

End Class
