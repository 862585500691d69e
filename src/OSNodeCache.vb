' Caches node lists per view in two levels: an outer Hashtable keyed by view ID, created on
' demand, holds an inner Hashtable keyed by OSGetNodesIParams.Key. Each inner entry pairs the
' request params with the resulting OSGetNodesEParams. AddAllNodes splits a flat node list by
' ParentID and stores each parent's children as a separate entry through Add, so later GetEntry
' calls for child nodes are served from the cache. Every public method locks on the instance. The
' last-search fields and ViewNodeData are public and are not used by this class's own methods.
Imports System.Collections
Imports System.Windows.Forms
Imports dramevel.bi.et.common

Friend Class OSNodeCache

  ' Membervariables
  ' ===============
  Private mCache As Hashtable
  ''' <summary>
  ''' Public fields left for callers to manage; nothing in this class reads or writes
  ''' LastSearchParams or LastSearchResult.
  ''' </summary>
  Public LastSearchParams As OSSearchParams
  Public LastSearchResult As OSNodesTable
  ''' <summary>
  ''' Created in the constructor but otherwise only used by callers.
  ''' </summary>
  Public ViewNodeData As Hashtable

  Public Sub New()

    MyBase.New()

    mCache = New Hashtable
    ViewNodeData = New Hashtable

  End Sub

  Public Function Add(ByVal pIParams As OSGetNodesIParams, ByVal pEParams As OSGetNodesEParams) As Boolean

    SyncLock Me

      ' Rejects missing input before touching the cache, so no view bucket is created for it.
      If pIParams Is Nothing Or pEParams Is Nothing Then Return False

      Dim ViewCache As Hashtable = Me.ViewDataCache(pIParams.ViewID)

      If ViewCache.Contains(pIParams) Then

        Return False

      End If

      ' Copy of the params
      '--------------------
      Dim Entry As New OSNodeCacheEntry(pIParams, pEParams)

      ' An entry already stored under the same key is kept when IsEqual reports both params equal,
      ' and True is returned; otherwise the old entry is replaced by the new one.
      If ViewCache.ContainsKey(pIParams.Key) Then
        ' Vergleich rausfinden
        If CType(ViewCache.Item(pIParams.Key), OSNodeCacheEntry).IsEqual(Entry) Then

          Return True

        End If

        ViewCache.Remove(pIParams.Key)

      End If

      ' Add entry
      '----------
      ViewCache.Add(Entry.InParams.Key, Entry)

      Return True

    End SyncLock

  End Function

  ''' <summary>
  ''' Returns the direct children of pIParams.NodeID and caches every parent's children. Example:
  ''' nodes A(parent R), B(parent A) and C(parent A) requested for R give the cache entries R:[A]
  ''' and A:[B,C], and the return value [A].
  ''' </summary>
  Public Function AddAllNodes(ByVal pIParams As OSGetNodesIParams, _
  ByVal pAllNodes As OSNodesTable) As OSGetNodesEParams

    SyncLock Me

      Dim RetVal As OSGetNodesEParams
      Dim LoopIParams As OSGetNodesIParams
      Dim LoopEParams As OSGetNodesEParams
      Dim RetTable As OSNodesTable
      Dim LoopNode As OSNodeData
      Dim NodeID As String = pIParams.NodeID
      Dim LoopTable As OSNodesTable
      Dim ChildrenOfNode As Hashtable
      Dim LoopEnum As IDictionaryEnumerator

      ' Get all direct children and helper structure
      '=====================================================================

      RetTable = New OSNodesTable
      ChildrenOfNode = New Hashtable
      ' Groups every node under its ParentID in one pass while also collecting the requested
      ' node's direct children.
      For Each LoopNode In pAllNodes
        If ChildrenOfNode.ContainsKey(LoopNode.ParentID) = False Then
          LoopTable = New OSNodesTable
          ChildrenOfNode.Add(LoopNode.ParentID, LoopTable)
        Else
          LoopTable = CType(ChildrenOfNode.Item(LoopNode.ParentID), OSNodesTable)
        End If
        LoopTable.Add(LoopNode)
        ' Add to return value
        If LoopNode.ParentID = NodeID Then
          RetTable.Add(LoopNode)
        End If
      Next

      ' Add all nodes for all subsequent nodes
      '=====================================================================

      If ChildrenOfNode.Count > 0 Then
        LoopEnum = ChildrenOfNode.GetEnumerator()
        While LoopEnum.MoveNext()
          LoopTable = CType(LoopEnum.Value, OSNodesTable)
          ' Builds request params for each parent ID from the original request, so each cached
          ' entry is keyed under that parent.
          LoopIParams = New OSGetNodesIParams(pIParams, CStr(LoopEnum.Key))
          LoopEParams = New OSGetNodesEParams()
          LoopEParams.NodesTable = LoopTable
          ' Add takes the same lock again on this thread; Monitor locks are reentrant, so this
          ' does not block.
          Add(LoopIParams, LoopEParams)
        End While
      Else
        ' In Leaf nodes substitute empty nodes table
        '============================================================
        LoopEParams = New OSGetNodesEParams
        ' An empty node list is cached as an empty table, so the requested node reads as a leaf
        ' instead of a cache miss.
        LoopEParams.NodesTable = New OSNodesTable
        Add(pIParams, LoopEParams)
      End If

      ' Done
      '=====================================================================

      RetVal = New OSGetNodesEParams
      RetVal.NodesTable = RetTable

      Return RetVal

    End SyncLock

  End Function

  ''' <summary>
  ''' Changes the cached table in place; when no entry exists for the params, nothing happens.
  ''' </summary>
  Public Sub AddNodeToExistingEntry(ByVal piIParams As OSGetNodesIParams, ByVal piNewNode As OSNodeData)

    SyncLock Me

      Dim lEParams As OSGetNodesEParams
      lEParams = GetEntry(piIParams)
      If Not lEParams Is Nothing Then
        lEParams.NodesTable.Add(piNewNode)
      End If

    End SyncLock

  End Sub

  Public Sub RemoveNodeFromExistingEntry(ByVal piIParams As OSGetNodesIParams, ByVal piNode As OSNodeData)

    SyncLock Me

      Dim lEParams As OSGetNodesEParams
      lEParams = GetEntry(piIParams)
      If Not lEParams Is Nothing Then
        ' OSNodesTable.Remove matches by field equality, so only the first node equal to piNode is
        ' removed.
        lEParams.NodesTable.Remove(piNode)
      End If

    End SyncLock

  End Sub

  Public Function Contains(ByVal pIparams As OSGetNodesIParams) As Boolean
    SyncLock Me
      ' Going through ViewDataCache creates an empty bucket for an unknown view as a side effect.
      Return ViewDataCache(pIparams.ViewID).Contains(pIparams.Key)
    End SyncLock

  End Function

  Public Function GetEntry(ByVal pIParams As OSGetNodesIParams) As OSGetNodesEParams

    SyncLock Me

      Dim ViewCache As Hashtable = Me.ViewDataCache(pIParams.ViewID)

      If ViewCache.Contains(pIParams.Key) = False Then

        ' A cache miss returns Nothing, and callers must then fetch the nodes elsewhere.
        Return Nothing

      End If

      Return CType(ViewCache.Item(pIParams.Key), OSNodeCacheEntry).OutParams

    End SyncLock

  End Function

  Public Sub ClearViewData(ByVal piViewID As String)

    SyncLock Me

      ' Empties the view's inner table but keeps the bucket in mCache.
      ViewDataCache(piViewID).Clear()
    End SyncLock

  End Sub

  ''' <summary>
  ''' Creates the per-view table on first access; it takes no lock itself and relies on the caller's
  ''' SyncLock.
  ''' </summary>
  Private ReadOnly Property ViewDataCache(ByVal piViewID As String) As Hashtable

    Get

      If mCache.ContainsKey(piViewID) = False Then
        mCache.Add(piViewID, New Hashtable)
      End If

      Return CType(mCache.Item(piViewID), Hashtable)

    End Get

  End Property

  Private Class OSNodeCacheEntry

    ' Memberariables
    '==========================================================
    Public InParams As OSGetNodesIParams
    Public OutParams As OSGetNodesEParams

    Public Sub New(ByVal pIParams As OSGetNodesIParams, ByVal pEParams As OSGetNodesEParams)
      InParams = pIParams
      OutParams = pEParams
    End Sub

    ''' <summary>
    ''' Two entries are equal only when both their request params and their result params compare
    ''' equal.
    ''' </summary>
    Public Function IsEqual(ByVal pOther As OSNodeCacheEntry) As Boolean

      If pOther Is Nothing Then Return False

      With pOther

        If Me.InParams.IsEqual(.InParams) = False Then Return False

        If Me.OutParams.IsEqual(.OutParams) = False Then Return False

        Return True

      End With

    End Function

  End Class

End Class
