' Records a folder's ID, view ID, root flag and node data, and stores these records in a hashtable
' keyed by folder ID. Add, Item and Remove signal failure by returning False or Nothing instead of
' throwing.
Option Explicit On

Imports System
Imports System.Collections

Friend Class OSFolderInfo

  Public FolderID As String

  Public ViewID As String

  Public IsRoot As Boolean

  Public NodeData As OSNodeData

End Class

Friend Class OSFolderList
  Private mFolders As Hashtable

  Public Sub New()
    mFolders = New Hashtable()
  End Sub

  Public Function Add(ByVal pFolder As OSFolderInfo) As Boolean
    If (pFolder Is Nothing) Then
      Return False
    End If
    ' In Visual Basic a Nothing string also equals String.Empty, so this check rejects a null ID
    ' before it becomes a key.
    If (pFolder.FolderID = String.Empty) Then
      Return False
    End If
    If (mFolders.ContainsKey(pFolder.FolderID)) Then
      Return False
    End If
    mFolders.Add(pFolder.FolderID, pFolder)
    Return True
  End Function

  Public Function Item(ByVal pFolderID As String) As OSFolderInfo
    If Not mFolders.ContainsKey(pFolderID) Then
      Return Nothing
    Else
      Return CType(mFolders(pFolderID), OSFolderInfo)
    End If
  End Function

  Public Function Remove(ByVal pFolderID As String) As Boolean
    If Not mFolders.ContainsKey(pFolderID) Then
      Return False
    Else
      mFolders.Remove(pFolderID)
      Return True
    End If
  End Function

End Class
