' Modal dialog where the user picks a folder from a tree that loads level by level, then adds the
' object passed to RunDialog to it as a folder entry; folders can also be created, renamed and
' deleted from it. RunDialog stores the object and view, resets state and shows the form. The load
' timer reads the top level, and each expand of a node whose only child is the "being read"
' placeholder reads that node's children. mAllTreeNodes maps node IDs to tree nodes, so children
' find their parents and nodes that were already read are skipped. A fatal server message is
' stored in mException and cancels the dialog, and RunDialog rethrows it once ShowDialog returns.
Imports dramevel.bi.et.common.BExObjects
Imports dramevel.bi.et.common.BExMsg
Imports dramevel.bi.et.common
Imports dramevel.bi.et.Communication

Friend Class OSFormCreateReference

  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    ' do additionally required initialization here
    Init()

  End Sub

#Region "Members"

  ''' <summary>
  ''' Fixed ID for the synthesized favorites root. CmdGetFolders assigns it in view "FA", and
  ''' TextExistsInCurrentView turns it back into a top-level read.
  ''' </summary>
  Private Const gcFavoritesNodeID As String = "#DUMMYROOT_FAVORITES"

  Private mDataProv As IOSDataProvider
  Private mResult As OSCreateFolderRefResult

  Private mObjType As BExObjectType
  Private mObjKey As String
  Private mObjText As String
  Private mViewID As String

  ''' <summary>
  ''' Placeholder child text. Placeholders are found by comparing text, and AfterExpand recognises
  ''' one as a lone child with no Tag.
  ''' </summary>
  Private mDummyReadChildText As String
  ''' <summary>
  ''' NodeID to TreeNode for every folder shown. It is filled only by AddFolderToTree and emptied
  ''' whenever the tree is rebuilt.
  ''' </summary>
  Private mAllTreeNodes As New Hashtable
  ''' <summary>
  ''' True only while ExpandNodeByProgram expands a node, so that the synchronous AfterExpand does
  ''' not start a server read.
  ''' </summary>
  Private mNodeExpandedByProgram As Boolean

  ''' <summary>
  ''' Fatal exception caught inside an event handler, held until RunDialog can rethrow it.
  ''' </summary>
  Private mException As Exception

  ''' <summary>
  ''' Blocks until the dialog closes and returns the FolderCreated and ReferenceCreated flags; an
  ''' empty title falls back to the text pool caption.
  ''' </summary>
  Public Function RunDialog( _
      ByVal piParentForm As Form, _
      ByVal piDataProv As IOSDataProvider, _
      ByVal piObjType As BExObjectType, _
      ByVal piObjKey As String, _
      ByVal piObjText As String, _
      ByVal piViewID As String, _
      ByVal piDlgTitle As String) As OSCreateFolderRefResult

    mDataProv = piDataProv

    mObjType = piObjType
    mObjKey = piObjKey
    mObjText = piObjText
    mViewID = piViewID

    If piDlgTitle = "" Then
      Me.Text = OSGlobal.TextPool("095", "Add to Folder")
    Else
      Me.Text = piDlgTitle
    End If

    ' Runs before ShowDialog so that a reused form starts with an empty tree, cleared flags and
    ' every action button disabled until a folder is selected.
    Reset()

    Me.ShowDialog(piParentForm)

    ' Exceptions raised in event handlers are not passed out of ShowDialog, so they are rethrown
    ' here after the window has closed.
    If Not (mException Is Nothing) Then
      Trace.WriteLine("OSDialogForm caught Exception: " + mException.Message)
      Trace.Flush()
      Throw mException
    End If

    Return mResult
  End Function

  Private Sub Reset()
    mResult.FolderCreated = False
    mResult.ReferenceCreated = False
    mException = Nothing
    mAllTreeNodes.Clear()
    mTree.Nodes.Clear()
    btnOK.Enabled = False
    btnNewFolder.Enabled = False
    btnDeleteFolder.Enabled = False
  End Sub

#End Region


  ''' <summary>
  ''' Context menu items reuse the button captions, so both stay in step with the text pool.
  ''' </summary>
  Private Sub Init()
    btnNewFolder.ImageList = BExSharedImageList.SmallImageList
    btnNewFolder.ImageIndex = 194
    btnDeleteFolder.ImageList = BExSharedImageList.SmallImageList
    btnDeleteFolder.ImageIndex = 10
    mTree.ImageList = BExSharedImageList.SmallImageList
    mTree.ImageIndex = BExSharedImageList.ImagePosition.Folder

    mDummyReadChildText = OSGlobal.TextPool("018", "Data is being read...")

    lblHeading.Text = OSGlobal.TextPool("100", "Select a Folder")
    btnNewFolder.Text = OSGlobal.TextPool("027", "Create Folder")
    btnNewFolder.Tooltip = btnNewFolder.Text
    cmNewFolder.Text = btnNewFolder.Text
    btnDeleteFolder.Text = OSGlobal.TextPool("054", "Delete Folder")
    btnDeleteFolder.Tooltip = btnDeleteFolder.Text
    cmDeleteFolder.Text = btnDeleteFolder.Text
    cmRenameFolder.Text = OSGlobal.TextPool("028", "Rename Folder")
    btnOK.Text = OSGlobal.TextPool("004", "OK")
    btnCancel.Text = OSGlobal.TextPool("005", "Cancel")

    mTree.ContextMenu = mContextMenu
  End Sub

  ''' <summary>
  ''' A fatal server message is recorded and the dialog is closed through the cancel handler, which
  ''' also clears ReferenceCreated.
  ''' </summary>
  Private Sub HandleMessages(ByVal piMessages As BExMessages, _
                 ByVal piSummaryMsgText As String)
    Try
      OSGlobal.HandleMessages(piMessages, piSummaryMsgText, "", Nothing)
    Catch e As OSFatalServerMsgException
      mException = e
      btnCancel_Click(Nothing, Nothing)
    End Try
  End Sub

  ''' <summary>
  ''' When a fatal message is caught the function ends without a Return, so it yields False and the
  ''' caller keeps the node.
  ''' </summary>
  Private Function HandleDeleteFolderResult(ByVal piDeleteResult As OSDeleteResult, _
                    ByVal piMsgList As BExMessages) As Boolean
    Try
      Return OSGlobal.HandleDeleteFolderResult(Me, piDeleteResult, "", piMsgList)
    Catch e As OSFatalServerMsgException
      mException = e
      btnCancel_Click(Nothing, Nothing)
    End Try
  End Function

  Private Sub ReadAndDisplayFolders(ByVal piParentID As String, ByVal piInitialize As Boolean)

    Dim lMsgList As BExMessages = Nothing
    ' A top-level read in view "RO" without permission to change roles shows a single untagged
    ' text node. SelectedNode returns Nothing for it, so every action button stays disabled.
    If piInitialize AndAlso piParentID = "" AndAlso mViewID = "RO" AndAlso Not CommunicationFactory.SAPConnection.CanChangePFCGRoles Then
      mTree.Nodes.Clear()
      mAllTreeNodes.Clear()
      mTree.Nodes.Add(OSGlobal.TextPool("117", "You are not assigned to roles."))
      Return
    End If

    Me.Cursor = Cursors.WaitCursor
    ' Messages are shown before the tree changes, and the wait cursor stays on until they have
    ' been handled.
    Dim lNodes As OSNodesTable = CmdGetFolders(piParentID, lMsgList)
    HandleMessages(lMsgList, "")
    Me.Cursor = Cursors.Default

    Dim lParent As TreeNode
    ' A full read clears everything. A child read removes the parent's placeholder first, so a
    ' folder that has no subfolders ends up with no children and no expand glyph.
    If piInitialize Then
      mTree.Nodes.Clear()
      mAllTreeNodes.Clear()
    Else
      If piParentID <> "" AndAlso mAllTreeNodes.ContainsKey(piParentID) Then
        lParent = DirectCast(mAllTreeNodes(piParentID), TreeNode)
        RemoveDummyReadDataChild(lParent)
      End If
    End If

    Dim lNode As OSNodeData
    If Not (lNodes Is Nothing) Then

      ' IDs already in the map are skipped, so reading a level again adds nothing twice. A parent
      ' must come before its children in the table, because AddFolderToTree drops a node whose
      ' parent is not yet in the map.
      For Each lNode In lNodes
        If Not mAllTreeNodes.ContainsKey(lNode.NodeID) Then
          AddFolderToTree(lNode, Not piInitialize)
        End If
      Next

      ' The first root is selected and the buttons are refreshed explicitly, which also covers the
      ' empty tree where the selection becomes Nothing.
      If piInitialize Then
        If mTree.GetNodeCount(False) > 0 Then
          mTree.SelectedNode = mTree.Nodes(0)
        Else
          mTree.SelectedNode = Nothing
        End If
        OnSelectedNodeChanged()
      End If

    End If

  End Sub


  ''' <summary>
  ''' Only folders are added, each with a placeholder so it can be expanded. A node with an empty
  ''' ParentID becomes a root, and a node whose parent is unknown is silently dropped.
  ''' </summary>
  Private Sub AddFolderToTree(ByVal piFolder As OSNodeData, _
                ByVal piForceExpandParent As Boolean, _
                Optional ByVal piEditLabel As Boolean = False)
    Dim lParent As TreeNode = Nothing
    If Not (piFolder Is Nothing) AndAlso piFolder.IsFolder Then
      Dim lParentFolder As OSNodeData
      Dim lNewChild As New TreeNode(piFolder.Text, BExSharedImageList.ImagePosition.Folder, BExSharedImageList.ImagePosition.Folder)
      AddDummyReadDataChild(lNewChild)
      lNewChild.Tag = piFolder
      If mAllTreeNodes.ContainsKey(piFolder.ParentID) Then
        lParent = DirectCast(mAllTreeNodes(piFolder.ParentID), TreeNode)
      End If
      If lParent Is Nothing AndAlso piFolder.ParentID = "" Then
        mTree.Nodes.Add(lNewChild)
      ElseIf lParent Is Nothing AndAlso piFolder.ParentID <> "" Then
        Exit Sub
      Else
        RemoveDummyReadDataChild(lParent)
        lParent.Nodes.Add(lNewChild)
        lParentFolder = DirectCast(lParent.Tag, OSNodeData)
        If piForceExpandParent Then
          ExpandNodeByProgram(lParent)
        Else
          ' Without forcing, a parent is expanded only when its own parent is absent. Example:
          ' root R has ParentID "" and its child C has ParentID R. Adding C expands R, because ""
          ' is not a key in the map. A grandchild G of C leaves C collapsed, because R is in the
          ' map.
          If Not (lParentFolder Is Nothing) AndAlso Not mAllTreeNodes.ContainsKey(lParentFolder.ParentID) Then
            ExpandNodeByProgram(lParent)
          End If
        End If
      End If

      ' Registered only after the node is attached; Hashtable.Add throws if this NodeID is already
      ' a key.
      mAllTreeNodes.Add(piFolder.NodeID, lNewChild)

      If piEditLabel Then
        mTree.SelectedNode = lNewChild
        lNewChild.BeginEdit()
      End If
    End If
  End Sub


  ''' <summary>
  ''' Children are being added directly here, so the flag keeps this Expand from also triggering a
  ''' read.
  ''' </summary>
  Private Sub ExpandNodeByProgram(ByVal piNode As TreeNode)
    If Not (piNode Is Nothing) Then
      mNodeExpandedByProgram = True
      piNode.Expand()
      mNodeExpandedByProgram = False
    End If
  End Sub

  ''' <summary>
  ''' Adds at most one placeholder per node. The placeholder never gets a Tag, which the AfterExpand
  ''' check depends on.
  ''' </summary>
  Private Sub AddDummyReadDataChild(ByVal piNode As TreeNode)
    If Not (piNode Is Nothing) Then
      Dim lNode As TreeNode
      For Each lNode In piNode.Nodes
        If lNode.Text = mDummyReadChildText Then
          Exit Sub
        End If
      Next
      lNode = New TreeNode(mDummyReadChildText, 99, 99)
      piNode.Nodes.Add(lNode)
    End If
  End Sub

  ''' <summary>
  ''' Matches are collected first and removed afterwards, because removing items from Nodes while
  ''' enumerating it would break the loop.
  ''' </summary>
  Private Sub RemoveDummyReadDataChild(ByVal piParent As TreeNode)
    If Not (piParent Is Nothing) Then
      Dim lNode As TreeNode
      Dim lCol As New Collection
      For Each lNode In piParent.Nodes
        If lNode.Text = mDummyReadChildText Then
          lCol.Add(lNode)
        End If
      Next
      For Each lNode In lCol
        piParent.Nodes.Remove(lNode)
      Next
    End If
  End Sub

  ''' <summary>
  ''' Nothing when there is no selection, the node has no Tag, or the tagged node is not a folder.
  ''' </summary>
  Private ReadOnly Property SelectedFolder() As OSNodeData
    Get
      If SelectedNode Is Nothing OrElse Not SelectedNode.IsFolder Then
        Return Nothing
      Else
        Return DirectCast(mTree.SelectedNode.Tag, OSNodeData)
      End If
    End Get
  End Property

  Private Function SelectedFolderIsRoot() As Boolean
    Return Not (SelectedFolder Is Nothing) AndAlso SelectedFolder.ParentID = ""
  End Function

  Private ReadOnly Property SelectedNode() As OSNodeData
    Get
      If mTree.SelectedNode Is Nothing Then
        Return Nothing
      Else
        Return DirectCast(mTree.SelectedNode.Tag, OSNodeData)
      End If
    End Get
  End Property

  ''' <summary>
  ''' Rename and delete need a non-root folder, while create and OK accept any folder. A root is a
  ''' folder whose ParentID is "", and this includes the synthesized favorites root.
  ''' </summary>
  Private Sub OnSelectedNodeChanged()
    mTree.LabelEdit = (Not SelectedFolder Is Nothing) AndAlso (Not SelectedFolderIsRoot)

    cmRenameFolder.Enabled = mTree.LabelEdit

    btnNewFolder.Enabled = (Not (SelectedFolder Is Nothing))
    cmNewFolder.Enabled = btnNewFolder.Enabled

    btnDeleteFolder.Enabled = (Not SelectedFolder Is Nothing) AndAlso (Not SelectedFolderIsRoot)
    cmDeleteFolder.Enabled = btnDeleteFolder.Enabled

    btnOK.Enabled = Not SelectedFolder Is Nothing
  End Sub

  ''' <summary>
  ''' Skipped during programmatic expansion, whose children are already being supplied.
  ''' </summary>
  Private Sub OnFolderWithoutChildrenExpanded(ByVal piNode As OSNodeData)
    If Not mNodeExpandedByProgram AndAlso Not piNode Is Nothing Then
      ReadAndDisplayFolders(piNode.NodeID, False)
    End If
  End Sub


  ''' <summary>
  ''' The server creates the folder with a default name under the selected folder's RoleKey. The
  ''' result's ParentID is set locally so that AddFolderToTree can attach it, and label editing then
  ''' starts so the user's name goes through AfterLabelEdit.
  ''' </summary>
  Private Sub OnCreateFolder()

    Dim lNewFolderName As String

    Dim lMsgList As BExMessages = Nothing
    Dim lMsgText As String
    lNewFolderName = OSGlobal.TextPool("029", "New Folder")

    Dim lCurView As String = mViewID
    Dim lSelFolder As OSNodeData = SelectedFolder
    If lSelFolder Is Nothing Then
      Exit Sub
    End If

    ' Expanding reads the folder's children first if they are still unread, so the new folder
    ' joins them and does not take the place of the read.
    mTree.SelectedNode.Expand()

    Me.Cursor = Cursors.WaitCursor

    Dim lNewFolder As OSNodeData = mDataProv.CreateFolder(lCurView, lSelFolder.RoleKey, _
                                lNewFolderName, lMsgList)
    Me.Cursor = Cursors.Default

    If Not (lNewFolder Is Nothing) Then
      'Parent key not set
      lNewFolder.ParentID = lSelFolder.NodeID

      'Rebuild treeview at the current selection

      AddFolderToTree(lNewFolder, True, True)

      mResult.FolderCreated = True
      lMsgText = ""
    Else
      lMsgText = OSGlobal.TextPool("056", "Folder could not be created.")
    End If

    HandleMessages(lMsgList, lMsgText)
  End Sub

  ''' <summary>
  ''' Asks for confirmation, then removes the tree node and its map entry only when
  ''' HandleDeleteFolderResult reports success.
  ''' </summary>
  Private Sub OnDeleteFolder()

    Dim lCurView As String = mViewID
    Dim lNode As OSNodeData = SelectedFolder
    Dim lTreeNode As TreeNode = mTree.SelectedNode
    Dim lDeleteRC As OSDeleteResult

    Dim lMsgList As BExMessages = Nothing
    Dim lDeleted As Boolean

    If lTreeNode Is Nothing OrElse lNode Is Nothing OrElse Not OSGlobal.QueryDeleteFolder(lNode.Text) Then
      Exit Sub
    End If

    Me.Cursor = Cursors.WaitCursor
    lDeleteRC = mDataProv.DeleteFolder(lCurView, lNode.RoleKey, lMsgList)
    Me.Cursor = Cursors.Default

    lDeleted = HandleDeleteFolderResult(lDeleteRC, lMsgList)

    If lDeleted Then
      'delete was successful --> delete node from tree
      lTreeNode.Remove()
      If mAllTreeNodes.ContainsKey(lNode.NodeID) Then
        mAllTreeNodes.Remove(lNode.NodeID)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Only starts label editing; the server rename happens in mTree_AfterLabelEdit.
  ''' </summary>
  Private Sub OnRenameFolder()
    Dim lNode As OSNodeData = SelectedFolder
    Dim lTreeNode As TreeNode = mTree.SelectedNode
    If lTreeNode Is Nothing OrElse lNode Is Nothing Then
      Exit Sub
    End If
    lTreeNode.BeginEdit()
  End Sub

#Region "EventHandling"

  Private Sub OSFormCreateReference_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' Start the init timer, which will call the initial
    ' folder reading and building of tree. This is done
    ' so that the dialog window is shown immediately.
    mInitTimer.Start()
  End Sub

  ''' <summary>
  ''' Stopped first so that the initial read runs only once.
  ''' </summary>
  Private Sub mInitTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles mInitTimer.Tick
    mInitTimer.Stop()
    ReadAndDisplayFolders("", True)
  End Sub


  ''' <summary>
  ''' Checks for a duplicate, then creates the entry. The dialog closes only on success and stays
  ''' open after a failure or a declined duplicate.
  ''' </summary>
  Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
    If SelectedFolder Is Nothing Then
      Exit Sub
    End If

    Dim lParentKey As String = SelectedFolder.RoleKey

    ' The user is asked only when an entry with the same text already exists; declining leaves the
    ' dialog open so another folder can be chosen.
    If TextExistsInCurrentView(mObjText) AndAlso Not OSGlobal.QueryAddDuplicateTextToFolder(mObjText) Then
      'Entry with text already exists in current folder.
      Exit Sub
    End If

    Dim lRC As Boolean
    'Call API to create FolderEntry.
    Dim lMsgList As BExMessages = Nothing
    lRC = CmdCreateFolderEntry(lParentKey, lMsgList)

    Dim lMsgText As String
    If Not lRC Then
      lMsgText = OSGlobal.TextPool("096", "Object Could Not Be Added To Folder.")
      mResult.ReferenceCreated = False
    Else
      lMsgText = ""
      mResult.ReferenceCreated = True
    End If

    HandleMessages(lMsgList, lMsgText)

    If lRC Then
      CloseInt()
    End If
  End Sub

  Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
    mResult.ReferenceCreated = False
    CloseInt()
  End Sub

  Private Sub CloseInt()
    Me.Close()
  End Sub

  Private Sub mTree_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles mTree.AfterSelect
    OnSelectedNodeChanged()
  End Sub

  Private Sub mTree_AfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles mTree.AfterExpand
    ' A node holding exactly one untagged child still has only its placeholder. Real folder nodes
    ' always carry an OSNodeData Tag.
    If e.Node.Nodes.Count = 1 AndAlso e.Node.Nodes(0).Tag Is Nothing Then
      OnFolderWithoutChildrenExpanded(DirectCast(e.Node.Tag, OSNodeData))
    End If
  End Sub


  ''' <summary>
  ''' Label is Nothing when editing ends without a change, so that case and an unchanged text both
  ''' skip the server. After a failure CancelEdit restores the old text; after a success the tagged
  ''' data is updated to match.
  ''' </summary>
  Private Sub mTree_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles mTree.AfterLabelEdit
    If e.Label = "" OrElse e.Label = e.Node.Text Then
      Exit Sub
    End If

    Me.Cursor = Cursors.WaitCursor

    Dim lRC As Boolean
    'Call API to Rename Folder.
    Dim lMsgList As BExMessages = Nothing
    lRC = CmdRenameSelectedFolder(e.Label, lMsgList)
    Me.Cursor = Cursors.Default

    Dim lMsgText As String
    If Not lRC Then
      lMsgText = OSGlobal.TextPool("106", "Folder could not be renamed.")
      e.CancelEdit = True
    Else
      lMsgText = ""
      DirectCast(e.Node.Tag, OSNodeData).Text = e.Label
    End If

    HandleMessages(lMsgList, lMsgText)
  End Sub

  Private Sub mTree_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles mTree.MouseDown
    ' Right-click should select the node, so that the shortcut 
    ' menu can work correctly.
    If e.Button = MouseButtons.Right Then
      ' GetNodeAt returns Nothing on empty space, which clears the selection and disables the
      ' folder actions.
      mTree.SelectedNode = mTree.GetNodeAt(New System.Drawing.Point(e.X, e.Y))
    End If
  End Sub


  Private Sub btnNewFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewFolder.Click
    OnCreateFolder()
  End Sub

  Private Sub btnDeleteFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteFolder.Click
    OnDeleteFolder()
  End Sub

  Private Sub cmDeleteFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmDeleteFolder.Click
    OnDeleteFolder()
  End Sub


  Private Sub cmNewFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmNewFolder.Click
    OnCreateFolder()
  End Sub

  Private Sub cmRenameFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmRenameFolder.Click
    OnRenameFolder()
  End Sub

#End Region

  ''' <summary>
  ''' Reads one level under piParentID in Save mode. In view "FA" at the top level the returned
  ''' favorites root gets the fixed ID, and every node with an empty ParentID is moved under it. The
  ''' root is then inserted first, so AddFolderToTree sees it before its children. Example:
  ''' top-level A and B become children of the favorites root.
  ''' </summary>
  Private Function CmdGetFolders(ByVal piParentID As String, ByRef peMessages As BExMessages) As OSNodesTable
    Dim lParams As New OSGetNodesIParams(mObjType, OSMode.Save, mViewID, piParentID)
    Dim lFavRoot As OSNodeData = Nothing
    Dim lEParams As OSGetNodesEParams = Nothing
    mDataProv.GetNodes(lParams, lEParams, lFavRoot, peMessages)
    If mViewID = "FA" AndAlso piParentID = "" AndAlso Not lFavRoot Is Nothing Then
      lFavRoot.ParentID = ""
      lFavRoot.NodeID = gcFavoritesNodeID
      For Each lNode As OSNodeData In lEParams.NodesTable
        If lNode.ParentID = "" Then
          lNode.ParentID = lFavRoot.NodeID
        End If
      Next
      lEParams.NodesTable.Insert(0, lFavRoot)
    End If

    Return lEParams.NodesTable
  End Function

  ''' <summary>
  ''' Reads the selected folder's contents from the server again and compares the text of its
  ''' non-folder entries exactly. The favorites root is read as the top level, where the reparenting
  ''' gives its entries the matching ParentID.
  ''' </summary>
  Private Function TextExistsInCurrentView(ByVal piObjText As String) As Boolean
    If SelectedFolder Is Nothing Then
      Return False
    End If
    Dim lFolderNodeID As String = SelectedFolder.NodeID
    Dim lMsgList As BExMessages

    Me.Cursor = Cursors.WaitCursor
    Dim lNodeTable As OSNodesTable
    If lFolderNodeID = gcFavoritesNodeID Then
      lNodeTable = CmdGetFolders("", lMsgList)
    Else
      lNodeTable = CmdGetFolders(lFolderNodeID, lMsgList)
    End If
    Me.Cursor = Cursors.Default
    HandleMessages(lMsgList, "")

    If lNodeTable Is Nothing Then
      Return False
    End If

    For Each lNode As OSNodeData In lNodeTable
      If lNode.ParentID = lFolderNodeID AndAlso Not lNode.IsFolder Then
        If lNode.Text = piObjText Then
          Return True
        End If
      End If
    Next

    Return False
  End Function

  ''' <summary>
  ''' Success means that the data provider returned an object.
  ''' </summary>
  Private Function CmdCreateFolderEntry(ByVal piParentFolderKey As String, ByRef peMsgList As BExMessages) As Boolean
    Return Not mDataProv.CreateFolderEntry(mViewID, mObjType, mObjKey, mObjText, piParentFolderKey, peMsgList) Is Nothing
  End Function


  Private Function CmdRenameSelectedFolder(ByVal piNewName As String, _
                       ByRef peMsgList As BExMessages) As Boolean
    ' Uses the folder selected when the edit ended and identifies it by RoleKey, just as create
    ' and delete do.
    Return mDataProv.RenameFolder(mViewID, SelectedFolder.RoleKey, piNewName, peMsgList)
  End Function

End Class
