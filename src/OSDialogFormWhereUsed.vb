' Shows a where-used result as a two-level tree, with one folder node per object type and the
' using objects beneath it. SetWhereUsedList rebuilds the tree from a list, and AddEntryToDisplay
' places each entry under the type node that GetObjTypeRootNode finds or creates. Node Tags hold
' the lookup keys: the type string on root nodes and the object key on child nodes.
Imports System.Windows.Forms

Friend Class OSDialogFormWhereUsed
   Inherits System.Windows.Forms.Form

   Public Sub New()
      InitializeComponent()
   End Sub

#Region "Eigenschaften"

   Public Property Message() As String
      Get
         Return Me.lblMessage.Text
      End Get
      Set(ByVal Value As String)
         Me.lblMessage.Text = Value
      End Set
   End Property

#End Region

#Region "Öffentliche Methoden"

   Public Sub SetWhereUsedList(ByVal pWhereUsedList As OSWhereUsedList)
      Dim lEntry As OSWhereUsedEntry

      ' A Nothing list leaves the tree unchanged, so it still shows whatever an earlier call put
      ' there.
      If Not pWhereUsedList Is Nothing Then
         Me.mTree.BeginUpdate()

         Me.mTree.Nodes.Clear()
         Me.mTree.ImageList = dramevel.bi.et.common.BExSharedImageList.SmallImageList

         For Each lEntry In pWhereUsedList
            AddEntryToDisplay(lEntry)
         Next

         Me.mTree.EndUpdate()
      End If

   End Sub

#End Region

#Region "Private Methoden"

   Private Sub AddEntryToDisplay(ByVal pEntry As OSWhereUsedEntry)
      Dim lRoot As TreeNode
      Dim lNewNode As TreeNode
      Dim lImgIndex As Integer
      Dim lNodeLabel As String
      Dim lObjKey As String

      lRoot = GetObjTypeRootNode(pEntry)

      lImgIndex = OSGlobal.GetObjectTypeLocalImageIndex(pEntry.ObjType)
      ' For example, text "Order" with key "4711" gives the label "Order[4711]".
      If pEntry.ObjText <> "" Then
         lNodeLabel = pEntry.ObjText & "[" & pEntry.ObjKey & "]"
      Else
         lNodeLabel = pEntry.ObjKey
      End If

      ' All entries without a key share one Tag, so under a given type node only the first of them
      ' gets a node.
      If pEntry.ObjKey = "" Then
         lObjKey = "!INVALID_ENTRY!"
      Else
         lObjKey = pEntry.ObjKey
      End If

      ' An entry whose key already exists under its type node is dropped, so the first entry's
      ' label stays.
      If ChildExists(lRoot, lObjKey) = False Then
         lNewNode = New TreeNode(lNodeLabel, lImgIndex, lImgIndex)
         lNewNode.Tag = lObjKey
         lRoot.Nodes.Add(lNewNode)
         lRoot.Expand()
      End If

   End Sub

   Private Function ChildExists(ByVal piRoot As System.Windows.Forms.TreeNode, ByVal piObjKey As String) As Boolean
      Dim lNode As TreeNode

      For Each lNode In piRoot.Nodes
         If CStr(lNode.Tag) = piObjKey Then
            Return True
         End If
      Next

      Return False
   End Function
   Private Function GetObjTypeRootNode(ByVal pEntry As OSWhereUsedEntry) As TreeNode
      Dim lNode As TreeNode
      Dim lNewNode As TreeNode
      Dim lImgIndex As Integer
      Dim lNodeText As String

      ' Root nodes are matched by ObjTypeString, not by ObjType.
      For Each lNode In Me.mTree.Nodes
         If CStr(lNode.Tag) = pEntry.ObjTypeString Then
            Return lNode
         End If
      Next

      lImgIndex = dramevel.bi.et.common.BExSharedImageList.ImagePosition.Folder

      'must be new entry type (not fixed)
      If pEntry.ObjType = ObjectType.NotDefined Then
         lNodeText = pEntry.ObjTypeString
      Else
         Try
            lNodeText = OSGlobal.DataProv.GetObjTypeInfo(pEntry.ObjType).ObjTypeText
         Catch ex As Exception
            lNodeText = pEntry.ObjTypeString
         End Try
      End If

      lNewNode = New TreeNode(lNodeText, lImgIndex, lImgIndex)

      lNewNode.Tag = pEntry.ObjTypeString

      Me.mTree.Nodes.Add(lNewNode)

      Return lNewNode
   End Function

#End Region

#Region "Event-Handler"

   ''' <summary>
   ''' Hiding instead of closing keeps the form instance alive for reuse by the next Run.
   ''' </summary>
   Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
      Me.Hide()
   End Sub


#End Region

End Class
