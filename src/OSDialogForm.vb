' Runs the modal open/save dialog for server objects: a form with view buttons, a path tree inside
' a drop-down, a node list with search, and name fields, all driven by an OSDlgController.
' RunDialog prepares or reuses the controller, initialises the controls and shows the form. The
' controller's events then push folder, selection, display and sorting changes back into the
' controls, while button and menu handlers call the controller and GotoFolder. Folder contents
' come either from the controller's cache or from an asynchronous read whose completion is
' marshalled onto the UI thread with Invoke. On OK the form runs server-side checks and builds an
' OSOpenResult or OSSaveAsNewResult; fatal server message exceptions are stored, the dialog is
' cancelled, and RunDialog rethrows them after ShowDialog returns.
Option Explicit On

Imports dramevel.bi.et.common.BExObjects
Imports dramevel.bi.et.common
Imports dramevel.bi.et.common.BExControls
Imports dramevel.bi.et.common.BExMsg

Partial Friend Class OSDialogForm

    ''' <summary>
    ''' Declared WithEvents, so every Handles mController.* method below is rewired automatically
    ''' whenever a new controller instance is assigned to this field, including the direct
    ''' assignment in InitController.
    ''' </summary>
    Private WithEvents mController As OSDlgController
    Private mWait As Boolean
    ''' <summary>
    ''' Filled by InitViewSelector with the view-selector position of each view root, keyed by that
    ''' root's FolderID.
    ''' </summary>
    Private mFolderIndex As Collection
    Private mLastSelectedViewIndex As Integer = -1
    Private mView As OSListView = OSListView.Details

    ''' <summary>
    ''' Maps each clickable Go to menu item to the OSFolderInfo it navigates to; rebuilt on every
    ''' UpdateGotoFolderContextMenu call, so the keys are always the current MenuItem instances.
    ''' </summary>
    Private mGotoFolderMenuItemTags As Hashtable
    Private mCurFolderID As String
    ''' <summary>
    ''' Technical name and text passed to RunDialog. In Save mode, for Role objects with technical
    ''' names, the technical name is put back into the field whenever a non-object node is selected.
    ''' </summary>
    Private mDefaultTechName As String
    Private mDefaultText As String
    ''' <summary>
    ''' Results read by the caller after RunDialog. Both are cleared at the start of each run and by
    ''' Cancel, so Nothing means no object was chosen.
    ''' </summary>
    Private mOpenResult As OSOpenResult
    Private mSaveResult As OSSaveAsNewResult
    ''' <summary>
    ''' Set after a successful save; the next InitWithoutData on this reused form then refreshes the
    ''' current view instead of relying on cached nodes.
    ''' </summary>
    Private mNeedsRefresh As Boolean
    ''' <summary>
    ''' Holds a fatal server-message exception or an asynchronous failure; RunDialog rethrows it
    ''' once the modal loop ends.
    ''' </summary>
    Private mException As Exception
    ''' <summary>
    ''' True while code fills the name fields itself, so their TextChanged handlers do not treat the
    ''' change as user typing and clear the selected node.
    ''' </summary>
    Private mSuppressNameChangeEvents As Boolean = False
    ''' <summary>
    ''' During a refresh the context mode is switched to Refresh. mChangedMode keeps the mode to
    ''' return to, and mChangeBackMode tells the next CurrentFolderNodesUpdated event to restore it.
    ''' </summary>
    Private mChangedMode As OSMode
    Private mChangeBackMode As Boolean = False

    ''' <summary>
    ''' Created lazily by the DeleteDialog property and reused for every later delete during this
    ''' form's lifetime.
    ''' </summary>
    Private mDeleteForm As OSFormDelete

    ''' <summary>
    ''' Delegate types for Control.Invoke, which needs a concrete delegate to run a method on the UI
    ''' thread from the controller's asynchronous callbacks.
    ''' </summary>
    Private Delegate Sub DelIndicateAsyncRequest(piPending As Boolean)

    Private Delegate Sub UIFatalErrorHandler(ex As Exception)
    Private Delegate Sub UIUpdateMethod()

    ''' <summary>
    ''' Setting through this property also hands the controller to mDialogCtrl. InitController
    ''' assigns the field directly, so InitWithoutData must run afterwards to connect the embedded
    ''' control.
    ''' </summary>
    Private Property Controller As OSDlgController
        Get
            Return mController
        End Get

        Set(Value As OSDlgController)
            mController = Value
            mDialogCtrl.Controller = mController
        End Set
    End Property

    ''' <summary>
    ''' Sets a wait cursor before InitializeComponent; the Cursor override tolerates mDialogCtrl
    ''' still being Nothing at that point. Load later resets the cursor to Default.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Cursor = Cursors.WaitCursor
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Init()
    End Sub

    ''' <summary>
    ''' Keeps every folder-dependent control in step with the controller's current folder: view
    ''' button, path text, accessibility names, path tree and the list's sort indicator. In Save
    ''' mode UpdateCommands also runs here.
    ''' </summary>
    Private Sub mController_CurrentFolderChanged(ByVal sender As Object) Handles mController.CurrentFolderChanged
        UpdateViewSelector()
        UpdatePathDropDown()
        UpdateAccessibleFolderDescription()
        UpdatePathTreeView()
        mDialogCtrl.UpdateSorting(mController.CurrentView.SortBy, mController.CurrentView.SortOrder)

        If Me.Mode = OSMode.Save Then
            UpdateCommands()
        End If
    End Sub

    ''' <summary>
    ''' Re-evaluates the sort menu check marks through UpdateCommands, then pushes the new sort
    ''' column and order into the list.
    ''' </summary>
    Private Sub mController_CurrentViewSortingChanged(ByVal sender As Object) Handles mController.CurrentViewSortingChanged
        UpdateCommands()
        mDialogCtrl.UpdateSorting(mController.CurrentView.SortBy, mController.CurrentView.SortOrder)
    End Sub

    ''' <summary>
    ''' When CheckServerFlag("OSD_SHOW_WB_TECHNAME", "X") returns False, a display mode chosen for
    ''' Role objects while at the root of view "RO" is remembered in CurrentDisplayWBRoles.
    ''' UpdateCommands forces TextOnly elsewhere and restores this remembered mode when that root is
    ''' shown again.
    ''' </summary>
    Private Sub mController_DisplayChanged(ByVal sender As Object) Handles mController.DisplayChanged
        If Not OSGlobal.CheckServerFlag("OSD_SHOW_WB_TECHNAME", "X") Then
            If mController.ObjTypeInfo.ObjType = BExObjectType.Role Then
                If mController.CurrentFolderInfo.ViewID = "RO" AndAlso mController.CurrentFolderInfo.IsRoot Then
                    mController.CurrentDisplayWBRoles = mController.CurrentDisplay
                End If
            End If
        End If

        ' Everything that depends on the display mode is then redrawn: button check marks, the
        ' path drop-down text, the tree node texts and the list.
        UpdateCommands()
        UpdatePathDropDown()
        UpdatePathTreeView()
        mDialogCtrl.UpdateDisplay()
    End Sub


    ''' <summary>
    ''' Mirrors the controller's selected node into the list and adjusts the Display button: it is
    ''' shown at the root of view "RO", hidden for object types without a technical name, and
    ''' otherwise left as it was. The context-menu Display entry copies that state.
    ''' </summary>
    Private Sub mController_SelectedNodeChanged(ByVal sender As Object) Handles mController.SelectedNodeChanged

        mDialogCtrl.SelectNode(mController.SelectedNode)

        If Not mController.CurrentFolderInfo Is Nothing Then
            If mController.CurrentFolderInfo.ViewID = "RO" AndAlso mController.CurrentFolderInfo.IsRoot Then
                btnDisplay.Visible = True
            ElseIf mController.ObjTypeInfo.HasTechName = False Then
                btnDisplay.Visible = False
            End If
        End If

        cmDisplay.Visible = btnDisplay.Visible

        UpdateCommands()
        UpdateButtons()

        ' In Save mode, picking an existing object pre-fills technical name and description from
        ' it. The suppression flag stops edtTechName_TextChanged and edtDescription_TextChanged
        ' from clearing the very selection being copied.
        If Me.Mode = OSMode.Save Then
            If SelectedNodeIsObject() Then
                mSuppressNameChangeEvents = True
                ' The technical-name check uses the selected node's own object type, which can
                ' differ from the dialog's object type when subtypes are listed.
                If mController.ObjTypeInfo(mController.SelectedNode.ObjType).HasTechName Then
                    edtTechName.Text = mController.SelectedNode.TechName
                Else
                    edtTechName.Text = ""
                End If
                edtDescription.Text = mController.SelectedNode.Text
                mSuppressNameChangeEvents = False

            ElseIf mController.ObjTypeInfo.HasTechName Then
                ' No object is selected: for Role objects with technical names the field is reset
                ' to the default passed to RunDialog.
                If mController.ObjTypeInfo.ObjType = BExObjectType.Role Then
                    edtTechName.Text = mDefaultTechName
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Syncs the type combo with the controller, then filters the list to the chosen subtype and
    ''' selects the first entry. Both steps are skipped while an asynchronous read for the current
    ''' view is pending; search attributes are updated in either case.
    ''' </summary>
    Private Sub mController_SelectedSubObjTypeChanged(ByVal sender As Object) Handles mController.SelectedSubObjTypeChanged
        UpdateTypeDropDown()

        Dim lPendingRequestInProgress As Boolean = mController.AsyncRequestIsPending(mController.CurrentView.ViewID)

        If Not lPendingRequestInProgress Then
            mDialogCtrl.FilterNodesByObjectType()
            mDialogCtrl.SelectFirstItem()
        End If

        mDialogCtrl.UpdateSearchAttributes()
    End Sub


    ''' <summary>
    ''' Shows or hides the properties pane and updates the check marks that reflect ShowProperties.
    ''' </summary>
    Private Sub mController_ShowPropertiesChanged(ByVal sender As Object) Handles mController.ShowPropertiesChanged
        UpdateCommands()
        mDialogCtrl.UpdatePropertiesPaneDisplay()
    End Sub


    ''' <summary>
    ''' The list update is marshalled to the UI thread with Invoke. The handle check runs under
    ''' SyncLock Me; if the form is disposing or has no handle the event is ignored, and any
    ''' exception from Invoke is discarded.
    ''' </summary>
    Private Sub mController_CurrentFolderNodesUpdated(ByVal sender As Object) Handles mController.CurrentFolderNodesUpdated
        Dim lCanNotInvoke As Boolean
        SyncLock Me
            lCanNotInvoke = Not CheckCanInvoke()
        End SyncLock
        If lCanNotInvoke Then Return

        Try
            Invoke(New UIUpdateMethod(AddressOf UpdateCurrentFolderNodesAsync))
        Catch e As Exception
        End Try

        ' Completes a refresh started by btnRefresh_Click or InitWithoutData by putting back the
        ' mode saved before switching to Refresh. Because this runs after the Invoke above,
        ' UpdateCurrentFolderNodes still sees Refresh mode and takes its non-Open branch.
        If mChangeBackMode Then
            mChangeBackMode = False
            mController.Context.Mode = mChangedMode
        End If

    End Sub


    ''' <summary>
    ''' Both path controls are rebuilt from the controller's new folder paths.
    ''' </summary>
    Private Sub mController_FolderPathsUpdated(ByVal sender As Object) Handles mController.FolderPathsUpdated
        UpdatePathTreeView()
        UpdatePathDropDown()
    End Sub


    ''' <summary>
    ''' Property results arrive asynchronously and may belong to an earlier selection. They are
    ''' dropped when nothing is selected but the event carries a key, or when the key differs from
    ''' the selected node's ObjKeyInt, so only matching results reach the properties pane.
    ''' </summary>
    Private Sub mController_PropertiesLoaded(ByVal sender As Object, ByVal e As dramevel.bi.et.BExOpenSaveServices.OSCtrlEventArgsParamsLoaded) Handles mController.PropertiesLoaded
        If mController.SelectedNode Is Nothing AndAlso e.ObjKey <> "" Then Return
        If Not mController.SelectedNode Is Nothing AndAlso e.ObjKey <> mController.SelectedNode.ObjKeyInt Then Return

        ' An error summary is passed to HandleMessages only when the read reported an error.
        Dim lErrMsgText As String
        If e.HasError Then
            lErrMsgText = OSGlobal.TextPool("123", "Error reading properties.")
        Else
            lErrMsgText = ""
        End If
        HandleMessages(e.Messages, lErrMsgText)

        mDialogCtrl.UpdatePropertiesDisplay(e.GeneralProperties, e.CustomProperties)
    End Sub


    ''' <summary>
    ''' Asynchronous read start and finish are marshalled with Invoke to IndicateAsyncRequest with
    ''' True or False, which switches the cursor and the Refresh enablement. Both are skipped once
    ''' the form can no longer accept Invoke.
    ''' </summary>
    Private Sub mController_AsyncReadStarted(ByVal sender As Object) Handles mController.AsyncReadStarted
        If Not CheckCanInvoke() Then Return

        Invoke(New DelIndicateAsyncRequest(AddressOf IndicateAsyncRequest), New Object() {True})
    End Sub

    Private Sub mController_AsyncReadFinished(ByVal sender As Object) Handles mController.AsyncReadFinished
        If Not CheckCanInvoke() Then Return
        Invoke(New DelIndicateAsyncRequest(AddressOf IndicateAsyncRequest), New Object() {False})
    End Sub

    ''' <summary>
    ''' Synchronous reads only change the cursor, and only while the form is visible.
    ''' </summary>
    Private Sub mController_SyncReadStarted(ByVal sender As Object) Handles mController.SyncReadStarted
        If Me.Visible Then
            Me.Cursor = Cursors.WaitCursor
        End If
    End Sub

    Private Sub mController_SyncReadFinished(ByVal sender As Object) Handles mController.SyncReadFinished
        If Me.Visible Then
            ' After a synchronous read the cursor falls back to AppStarting rather than Default if
            ' an asynchronous read is still running.
            If mController.AsyncRequestIsPending Then
                Me.Cursor = Cursors.AppStarting
            Else
                Me.Cursor = Cursors.Default
            End If
        End If
    End Sub

    ''' <summary>
    ''' Control.Invoke needs a created handle and a live form; callers use this to skip marshalling
    ''' during or after disposal.
    ''' </summary>
    Private Function CheckCanInvoke() As Boolean
        Return Not Me.Disposing AndAlso Not Me.IsDisposed AndAlso Me.IsHandleCreated
    End Function


    ''' <summary>
    ''' Keyboard navigation in the path drop-down. Alt+Down opens the popup and moves focus into the
    ''' tree. Down and Up move to the next or previous sibling of the selected tree node and
    ''' navigate there at once. UpdatePathTreeView builds each path as a single chain, so only
    ''' top-level view roots have siblings, and the arrow keys switch views only when a root is
    ''' selected.
    ''' </summary>
    Private Sub mPathDropDown_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles mPathDropDown.PreviewKeyDown
        If e.Alt AndAlso e.KeyCode = Keys.Down Then
            mPathDropDown.DroppedDown = True
            mPathTreeView.Focus()
        End If

        ' Text and tree selection are moved together so the closed drop-down shows the folder that
        ' GotoFolder is about to open. No navigation happens if that sibling is already the
        ' current folder.
        If e.KeyCode = Keys.Down AndAlso Not mPathTreeView.SelectedNode.NextNode Is Nothing Then
            mPathDropDown.Text = mPathTreeView.SelectedNode.NextNode.Text
            mPathTreeView.SelectedNode = mPathTreeView.SelectedNode.NextNode

            Dim lSelFolderInfo As OSFolderInfo = SelectedPathTreeFolder()
            If lSelFolderInfo Is Nothing Then
                Throw New OSInternalErrorException("Folder Info must not be nothing")
            End If
            If lSelFolderInfo Is mController.CurrentFolderInfo Then
                Return
            End If

            GotoFolder(lSelFolderInfo, False)
        End If

        If e.KeyCode = Keys.Up AndAlso Not mPathTreeView.SelectedNode.PrevNode Is Nothing Then
            mPathDropDown.Text = mPathTreeView.SelectedNode.PrevNode.Text
            mPathTreeView.SelectedNode = mPathTreeView.SelectedNode.PrevNode

            Dim lSelFolderInfo As OSFolderInfo = SelectedPathTreeFolder()
            If lSelFolderInfo Is Nothing Then
                Throw New OSInternalErrorException("Folder Info must not be nothing")
            End If
            If lSelFolderInfo Is mController.CurrentFolderInfo Then
                Return
            End If

            GotoFolder(lSelFolderInfo)
        End If
    End Sub

    ''' <summary>
    ''' Texts are loaded here, and the first folder read is deferred to mInitTimer so that it runs
    ''' after Load has returned.
    ''' </summary>
    Private Sub OSDialogForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        InitTexts()
        Me.Cursor = Cursors.Default
        mInitTimer.Start()
    End Sub

    ''' <summary>
    ''' Popup and CloseUp are wired in Init. Opening the popup hands focus to the path tree so it
    ''' can be used with the keyboard.
    ''' </summary>
    Private Sub AfterDropDownPopup(ByVal sender As System.Object, ByVal e As System.EventArgs)
        mPathTreeView.Focus()
    End Sub

    ''' <summary>
    ''' Navigation happens only when the popup closes with Done, which mPathTreeView_AfterSelect
    ''' requests for mouse selections. Closing any other way keeps the current folder.
    ''' </summary>
    Private Sub AfterDropDownCloseUp(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.PopupClosedEventArgs)
        If e.PopupCloseType = Syncfusion.Windows.Forms.PopupCloseType.Done Then
            Dim lSelFolderInfo As OSFolderInfo = SelectedPathTreeFolder()
            If lSelFolderInfo Is Nothing Then
                Throw New OSInternalErrorException("Folder Info must not be nothing")
            End If
            If lSelFolderInfo Is mController.CurrentFolderInfo Then
                Return
            End If

            GotoFolder(lSelFolderInfo)
        End If
    End Sub

    ''' <summary>
    ''' Every node built by CreateNewTreeNode carries its OSFolderInfo in Tag; the cast assumes a
    ''' node is selected.
    ''' </summary>
    Private Function SelectedPathTreeFolder() As OSFolderInfo
        Return CType(mPathTreeView.SelectedNode.Tag, OSFolderInfo)
    End Function

    ''' <summary>
    ''' A mouse click in the tree closes the popup with Done, which triggers AfterDropDownCloseUp
    ''' and the navigation. Keyboard selection does not close it.
    ''' </summary>
    Private Sub mPathTreeView_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles mPathTreeView.AfterSelect
        If e.Action = TreeViewAction.ByMouse Then
            mPathDropDown.PopupContainer.HidePopup(Syncfusion.Windows.Forms.PopupCloseType.Done)
        End If
    End Sub


    ''' <summary>
    ''' Cancel closes the dialog and clears both results, so RunDialog's caller sees Nothing. The
    ''' fatal-error handlers below call this as well.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        CloseInt()
        mOpenResult = Nothing
        mSaveResult = Nothing

    End Sub


    ''' <summary>
    ''' OK has three roles. With a folder selected it opens that folder and the dialog stays open.
    ''' In Open mode it returns either the unique match for the typed name or the selected node. In
    ''' Save mode it runs CheckSave and, if that passes, stores a save result. Results are stored
    ''' after CloseInt; RunDialog reads them once ShowDialog returns.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim lOverwrite As Boolean = False

        If SelectedNodeIsFolder() Then
            mController.ExpandFolderNode(mController.SelectedNode)
            RequestFolderNodes()
        Else
            ' SyncLock Me shares its lock object with the SyncLock in
            ' mController_CurrentFolderNodesUpdated.
            SyncLock Me
                If Me.Mode = OSMode.Open Then
                    Dim lNodeData As OSNodeData
                    ' A non-blank name in edtName takes priority over the list selection.
                    ' FindUniqueObjectByUserInput returns Nothing when there is no single exact
                    ' match, which leaves the dialog open on the search results.
                    If ManualInputForSearch() Then
                        lNodeData = FindUniqueObjectByUserInput()
                    Else
                        lNodeData = mController.SelectedNode
                    End If

                    If Not lNodeData Is Nothing Then
                        CloseInt()
                        ' DoEvents lets the closing window process its pending messages before
                        ' PostProcessOpen runs.
                        Application.DoEvents()
                        Dim lMessageText As String
                        Dim lMessages As BExMessages = Nothing
                        ' A failed history update is reported but does not stop the open; the
                        ' result is still created.
                        If Not mController.PostProcessOpen(lNodeData, lMessages) Then
                            lMessageText = OSGlobal.TextPool("121", "Error occurred while updating history")
                        Else
                            lMessageText = ""
                        End If
                        HandleMessages(lMessages, lMessageText)

                        mOpenResult = CreateOpenResult(lNodeData)
                        Return
                    End If
                ElseIf Me.Mode = OSMode.Save Then
                    ' Strips control characters from the description first, so CheckSave and
                    ' CreateSaveResult both work on the cleaned text. VB copies a ByRef property
                    ' argument back into edtDescription.Text.
                    DeleteControlCharacters(edtDescription.Text)
                    ' CheckSave sets lOverwrite, and it is passed on to CreateSaveResult.
                    If CheckSave(lOverwrite) Then
                        CloseInt()
                        Application.DoEvents()
                        mSaveResult = CreateSaveResult(lOverwrite)
                        ' Marks the cached view as stale; InitWithoutData checks this flag the
                        ' next time RunDialog reuses the form.
                        mNeedsRefresh = True
                    End If
                End If

            End SyncLock
        End If

    End Sub

    ''' <summary>
    ''' Removes every character below Chr(32), the ASCII control characters such as tab or line
    ''' feed, and leaves a string without any unchanged. Example: "Q1" &amp; vbTab &amp; "Plan"
    ''' becomes "Q1Plan".
    ''' </summary>
    Private Sub DeleteControlCharacters(ByRef piString As String)
        Dim lString As String
        Dim lChar As Char
        Dim lOmittedCharacter As Boolean = False

        For i As Integer = 1 To piString.Length
            lChar = piString.Chars(i - 1)
            If lChar >= Chr(32) Then
                lString &= lChar
            Else
                lOmittedCharacter = True
            End If
        Next

        If lOmittedCharacter Then
            piString = lString
        End If

    End Sub

    ''' <summary>
    ''' Single exit point used by OK, Cancel and the error handlers; Close ends the modal ShowDialog
    ''' loop in RunDialog.
    ''' </summary>
    Private Sub CloseInt()
        Me.Close()
    End Sub

    ''' <summary>
    ''' CheckDelete confirms and performs the deletion, and only on success is the node removed from
    ''' the list and from any cached search result. The favorites and history caches are cleared,
    ''' and when a favorites view exists the current folder is opened again so its list reflects the
    ''' deletion.
    ''' </summary>
    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        Dim lNodeData As OSNodeData = mController.SelectedNode

        If lNodeData Is Nothing Then Return
        If Not CheckDelete() Then Return

        mDialogCtrl.DeleteNode(lNodeData)
        mController.DeleteNodeFromSearchResult(lNodeData)
        If mController.HasFavoritesView Then
            mController.ClearFavoritesCache()
            GotoFolder(mController.CurrentFolderInfo)
        End If
        mController.ClearHistoryCache()
    End Sub


    ''' <summary>
    ''' Creates a server-side sub-folder named by the localized "New Folder" text and inserts it
    ''' into the list. A Nothing result means creation failed, and the messages are shown with an
    ''' error summary; otherwise any messages are shown without one.
    ''' </summary>
    Private Sub btnNewFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewFolder.Click
        Dim lNewFolderName As String = OSGlobal.TextPool("029", "New Folder")

        ' An empty localized name aborts before any server call.
        If lNewFolderName = String.Empty Then Return

        Dim lMessages As BExMessages = Nothing
        Dim lNewFolderNode As OSNodeData = mController.CreateSubFolder(lNewFolderName, lMessages)
        If lNewFolderNode Is Nothing Then
            Dim lErrorText As String = OSGlobal.TextPool("056", "Folder could not be created.")
            HandleMessages(lMessages, lErrorText)
            Return
        End If

        HandleMessages(lMessages, "")
        mDialogCtrl.InsertNode(lNewFolderNode, True)
    End Sub


    ''' <summary>
    ''' Each view button's Tag holds its ViewID, set in InitViewSelector; selecting the button opens
    ''' that view's ViewPathLeaf folder.
    ''' </summary>
    Private Sub mViewSelector_GroupViewItemSelected(ByVal sender As Object, ByVal e As System.EventArgs) Handles mViewSelector.GroupViewItemSelected
        Dim lSelViewID As String = CType(mViewSelector.GroupViewItems.Item(mViewSelector.SelectedItem).Tag, String)

        Dim lViewPathLeaf As OSFolderInfo = mController.ViewPathLeaf(lSelViewID)
        GotoFolder(lViewPathLeaf)
    End Sub


    ''' <summary>
    ''' Moves to the parent folder and then reselects the folder that was just left, so it is
    ''' highlighted in the parent's list. UpdateCommands disables btnUp at a root and in views "SE"
    ''' and "HI".
    ''' </summary>
    Private Sub btnUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUp.Click
        Dim lPrevRoot As OSNodeData = mController.CurrentFolderInfo.NodeData
        Dim lParentInfo As OSFolderInfo = mController.ParentFolderInfo(mController.CurrentFolderInfo)

        GotoFolder(lParentInfo)
        ' try to select prev root
        mController.SelectedNode = lPrevRoot
    End Sub


    ''' <summary>
    ''' Adds a reference to the selected object in the favorites view through the System70 services
    ''' provider, passing this form as owner. The wait cursor covers the call; afterwards the cursor
    ''' follows the pending-read state in the same way as mController_SyncReadFinished.
    ''' </summary>
    Private Sub btnAddToFavos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddToFavos.Click
        If Not SelectedNodeIsObject() Then Return

        Dim lTargetNode As OSNodeData = mController.SelectedNode
        Dim lTitle As String = OSGlobal.TextPool("070", "Add To Favorites")

        Dim lCreateResult As OSCreateFolderRefResult
        Me.Cursor = Cursors.WaitCursor
        Dim lMessages As BExMessages = Nothing
        lCreateResult = OSServicesFactory.GetOpenSaveServicesProvider(OSDataProvType.System70).CreateObjectRefInFolder(lTargetNode.ObjType, lTargetNode.ObjKeyInt, lTargetNode.Text, OSFolderView.Favorites, Me, lTitle, lMessages)
        If mController.AsyncRequestIsPending Then
            Me.Cursor = Cursors.AppStarting
        Else
            Me.Cursor = Cursors.Default
        End If
        lTargetNode = Nothing

        ' Any returned message is treated as failure here and ends the handler before the cache is
        ' touched.
        If Not lMessages Is Nothing AndAlso lMessages.Count > 0 Then
            Dim lMessageText As String = OSGlobal.TextPool("099", "An Error Occurred While Adding To Favorites.")
            HandleMessages(lMessages, lMessageText)
            Return
        End If

        ' When a reference or folder was created the favorites cache is dropped, and if view "FA"
        ' is the current view its nodes are requested again.
        If lCreateResult.ReferenceCreated Or lCreateResult.FolderCreated Then
            mController.ClearFavoritesCache()
            If mController.CurrentView.ViewID = "FA" Then
                RequestFolderNodes()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Refresh drops the current view's cache and reads it again with the context mode temporarily
    ''' set to Refresh. The original mode is saved first and restored by
    ''' mController_CurrentFolderNodesUpdated when the nodes arrive. The handler also clears
    ''' mNeedsRefresh.
    ''' </summary>
    Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
        mChangedMode = mController.Context.Mode
        mController.ClearCurrentViewCache()
        mController.Context.Mode = OSMode.Refresh
        RequestFolderNodes()
        mChangeBackMode = True
        mNeedsRefresh = False

    End Sub


    ''' <summary>
    ''' The ShowPropertiesChanged handler updates the pane and the check marks.
    ''' </summary>
    Private Sub btnToggleShowProps_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnToggleShowProps.Click
        mController.ShowProperties = Not mController.ShowProperties
    End Sub


    ''' <summary>
    ''' A double-click acts as selection followed by OK: a folder opens, and an object completes the
    ''' dialog.
    ''' </summary>
    Private Sub mDialogCtrl_DblClickOnNode(ByVal pNodeData As OSNodeData) Handles mDialogCtrl.DblClickOnNode
        mDialogCtrl_SelectionChanged(pNodeData)
        btnOK_Click(Nothing, Nothing)
    End Sub


    ''' <summary>
    ''' The property read is deferred to mPropGetTimer rather than done inside the selection event.
    ''' </summary>
    Private Sub mDialogCtrl_SelectionChanged(ByVal piNodeData As OSNodeData) Handles mDialogCtrl.SelectionChanged
        mController.SelectedNode = piNodeData

        If mController.ShowProperties Then
            mPropGetTimer.Start()
        End If
    End Sub


    ''' <summary>
    ''' Runs a synchronous search. The parameters and a busy state are shown first and DoEvents
    ''' paints them, then SearchNodes runs. A Nothing result is reported as an error; on success the
    ''' search folder opens with focus on the results, without redisplaying the parameters already
    ''' shown above.
    ''' </summary>
    Private Sub mDialogCtrl_StartSearch(ByVal piSearchParams As OSSearchParams) Handles mDialogCtrl.StartSearch
        Dim lMsgs As BExMessages = Nothing
        mDialogCtrl.DisplaySearchParams(piSearchParams)
        mDialogCtrl.DisplayBusyState()
        Application.DoEvents()
        Dim lSearchResult As OSNodesTable = mController.SearchNodes(piSearchParams, lMsgs)
        Dim lErrMsgText As String
        If lSearchResult Is Nothing Then
            lErrMsgText = OSGlobal.TextPool("098", "An Error Occurred While Searching.")
        Else
            lErrMsgText = ""
        End If
        HandleMessages(lMsgs, lErrMsgText)
        If Not lSearchResult Is Nothing Then
            GotoFolder(mController.SearchFolderInfo, True, False)
        End If
    End Sub

    ''' <summary>
    ''' A typed technical name no longer describes the selected object, so the selection is dropped,
    ''' the OK button is re-evaluated and any earlier invalid-name marker is cleared. Nothing
    ''' happens while the form fills the field itself.
    ''' </summary>
    Private Sub edtTechName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles edtTechName.TextChanged

        If Not mSuppressNameChangeEvents Then
            mController.SelectedNode = Nothing
            UpdateButtons()
            DisableTechNameInputError()
        End If

    End Sub


    Private Sub edtDescription_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles edtDescription.TextChanged

        If Not mSuppressNameChangeEvents Then
            mController.SelectedNode = Nothing
            UpdateButtons()
        End If

    End Sub


    ''' <summary>
    ''' The Open-mode name field has no suppression flag: any change drops the selection, and OK is
    ''' enabled while the trimmed text is non-empty.
    ''' </summary>
    Private Sub edtName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles edtName.TextChanged
        mController.SelectedNode = Nothing
        UpdateOKButtonEnabling()
    End Sub

    ''' <summary>
    ''' Cycles the display mode TextOnly → KeyAndText → TextAndKey → KeyOnly → TextOnly; an unknown
    ''' mode restarts at TextOnly.
    ''' </summary>
    Private Sub btnDisplay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDisplay.Click
        Dim lDisplayType As OSDisplayType
        Select Case mController.CurrentDisplay
            Case OSDisplayType.TextOnly
                lDisplayType = OSDisplayType.KeyAndText
            Case OSDisplayType.KeyAndText
                lDisplayType = OSDisplayType.TextAndKey
            Case OSDisplayType.TextAndKey
                lDisplayType = OSDisplayType.KeyOnly
            Case OSDisplayType.KeyOnly
                lDisplayType = OSDisplayType.TextOnly
            Case Else
                lDisplayType = OSDisplayType.TextOnly
        End Select
        mController.CurrentDisplay = lDisplayType
    End Sub

    ''' <summary>
    ''' Sets one display mode directly; the matching context-menu entries below forward to these
    ''' handlers.
    ''' </summary>
    Private Sub btnDisplayText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDisplayText.Click
        mController.CurrentDisplay = OSDisplayType.TextOnly
    End Sub

    Private Sub btnDisplayKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDisplayKey.Click
        mController.CurrentDisplay = OSDisplayType.KeyOnly
    End Sub

    Private Sub btnDisplayTextKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDisplayTextKey.Click
        mController.CurrentDisplay = OSDisplayType.TextAndKey
    End Sub

    Private Sub btnDisplayKeyText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDisplayKeyText.Click
        mController.CurrentDisplay = OSDisplayType.KeyAndText
    End Sub

    ''' <summary>
    ''' Context-menu entries reuse the toolbar handlers, so both routes run the same checks.
    ''' </summary>
    Private Sub cmAddToFavos_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmAddToFavos.Click
        btnAddToFavos_Click(sender, e)
    End Sub

    Private Sub cmDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmDelete.Click
        btnDelete_Click(sender, e)
    End Sub

    Private Sub cmNewFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmNewFolder.Click
        btnNewFolder_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Renaming is done in place in the list. UpdateCommands enables cmRenameFolder only for
    ''' folders in views that allow sub-folders, excluding those matched by SelectedNodeIsRole.
    ''' </summary>
    Private Sub cmRenameFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmRenameFolder.Click
        If SelectedNodeIsFolder() Then
            mDialogCtrl.StartNodeEdit(mController.SelectedNode)
        End If
    End Sub

    Private Sub cmFolderUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmFolderUp.Click
        btnUp_Click(sender, e)
    End Sub

    Private Sub cmRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmRefresh.Click
        btnRefresh_Click(sender, e)
    End Sub

    Private Sub cmDisplayTextOnly_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmDisplayTextOnly.Click
        btnDisplayText_Click(sender, e)
    End Sub

    Private Sub cmDisplayKeyOnly_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmDisplayKeyOnly.Click
        btnDisplayKey_Click(sender, e)
    End Sub

    Private Sub cmDisplayTextKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmDisplayTextKey.Click
        btnDisplayTextKey_Click(sender, e)
    End Sub

    Private Sub cmDisplayKeyText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmDisplayKeyText.Click
        btnDisplayKeyText_Click(sender, e)
    End Sub

    Private Sub cmShowProps_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmShowProps.Click
        btnToggleShowProps_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Clears the server history, reports the outcome, and refreshes the list when view "HI" is
    ''' current.
    ''' </summary>
    Private Sub cmClearHistory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmClearHistory.Click
        Dim lMsgs As BExMessages

        Dim lSuccess As Boolean = mController.ClearHistory(lMsgs)
        HandleClearHistoryResult(lSuccess, lMsgs)
        If mController.CurrentView.ViewID = "HI" Then
            btnRefresh_Click(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Translates the combo position to an object type (see GetSubTypeFromIndex) and hands it to
    ''' the controller.
    ''' </summary>
    Private Sub cbxType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbxType.SelectedIndexChanged
        mController.SelectedSubObjType = GetSubTypeFromIndex(cbxType.SelectedIndex)
    End Sub

    ''' <summary>
    ''' One-shot timer: stopped on its first tick, then opens the controller's current folder and,
    ''' if that is the search view, fills in the search parameters.
    ''' </summary>
    Private Sub mInitTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mInitTimer.Tick
        mInitTimer.Stop()
        GotoFolder(mController.CurrentFolderInfo, False, True) 'must be done delayed now
    End Sub

    ''' <summary>
    ''' Reads properties for whatever node is selected when the timer fires;
    ''' mController_PropertiesLoaded discards results that belong to a different node.
    ''' </summary>
    Private Sub mPropGetTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mPropGetTimer.Tick
        mPropGetTimer.Stop()
        mController.ReadCurrentProperties()

    End Sub


    ''' <summary>
    ''' Each sort entry passes one column and one order to the controller; UpdateCommands derives
    ''' the check marks from CurrentView.
    ''' </summary>
    Private Sub cmSortByNameAsc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmSortByNameAsc.Click
        mController.ChangeCurrentViewSorting(OSNodeDataComponent.ObjectSelf, SortOrder.Ascending)
    End Sub

    Private Sub cmSortByNameDesc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmSortByNameDesc.Click
        mController.ChangeCurrentViewSorting(OSNodeDataComponent.ObjectSelf, SortOrder.Descending)
    End Sub

    Private Sub cmSortByAttribAsc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmSortByAttribAsc.Click
        mController.ChangeCurrentViewSorting(OSNodeDataComponent.Attribute, SortOrder.Ascending)
    End Sub

    Private Sub cmSortByAttribDesc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmSortByAttribDesc.Click
        mController.ChangeCurrentViewSorting(OSNodeDataComponent.Attribute, SortOrder.Descending)
    End Sub

    Private Sub cmSortByLastChgAsc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmSortByLastChgAsc.Click
        mController.ChangeCurrentViewSorting(OSNodeDataComponent.LastChanged, SortOrder.Ascending)
    End Sub

    Private Sub cmSortByLastChgDesc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmSortByLastChgDesc.Click
        mController.ChangeCurrentViewSorting(OSNodeDataComponent.LastChanged, SortOrder.Descending)
    End Sub


    ''' <summary>
    ''' The controller is kept across runs of this form while its context IsEqual to the new one, so
    ''' its caches carry over between dialogs and only the history cache is cleared. For a different
    ''' context, the data provider's object-type info is cleared and a new controller is built with
    ''' this form's async message and exception handlers.
    ''' </summary>
    Private Sub InitController(ByVal piContext As OSContext)

        If mController Is Nothing OrElse Not mController.Context.IsEqual(piContext) Then
            piContext.DataProv.ClearObjTypeInfo()
            mController = New OSDlgController(piContext, AddressOf Me.AsyncMessageHandler, AddressOf Me.AsyncExceptionHandler)
        Else
            mController.ClearHistoryCache()
        End If


    End Sub


    ''' <summary>
    ''' Callback for messages from asynchronous work. A fatal server message raises
    ''' OSFatalServerMsgException, which is stored for RunDialog and cancels the dialog; all other
    ''' handling is left to OSGlobal.
    ''' </summary>
    Private Sub AsyncMessageHandler(ByVal piMessages As BExMsg.BExMessages)
        Try
            OSGlobal.HandleMessages(piMessages, "", "", Nothing)
        Catch e As OSFatalServerMsgException
            mException = e
            btnCancel_Click(Nothing, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Same fatal-message pattern as AsyncMessageHandler with an optional summary text; every
    ''' Handle* method below follows it.
    ''' </summary>
    Friend Sub HandleMessages(ByVal piMessages As BExMsg.BExMessages, ByVal piSummaryMsgText As String)
        Try
            OSGlobal.HandleMessages(piMessages, piSummaryMsgText, "", Nothing)
        Catch e As OSFatalServerMsgException
            mException = e
            btnCancel_Click(Nothing, Nothing)
        End Try
    End Sub

    Public Sub HandleAuthorizationError(ByVal piObjDisplayText As String, ByVal pDlgTitle As String, ByVal piMessages As BExMsg.BExMessages)
        Try
            OSGlobal.MsgAuthorizationError(Me, pDlgTitle, piMessages)
        Catch e As OSFatalServerMsgException
            mException = e
            btnCancel_Click(Nothing, Nothing)
        End Try

    End Sub


    Public Sub HandleLockError(ByVal piObjDisplayText As String, ByVal pLockUser As String, ByVal pDlgTitle As String, ByVal piMessages As BExMsg.BExMessages)
        Try
            OSGlobal.MsgLockError(Me, pLockUser, pDlgTitle, piMessages)
        Catch e As OSFatalServerMsgException
            mException = e
            btnCancel_Click(Nothing, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Shows the technical-name error, then marks edtTechName with an error icon, selects its whole
    ''' text and puts the caption into AccessibleName before focusing it. DisableTechNameInputError
    ''' removes the marker when the user types.
    ''' </summary>
    Private Sub HandleTechNameInputError(ByVal piObjTechName As String, ByVal piMessages As BExMsg.BExMessages)
        Dim lCaption As String = OSGlobal.TextPool("102", "Invalid Technical Name")
        Try
            OSGlobal.HandleMessages(piMessages, lCaption, "", Me)
        Catch e As OSFatalServerMsgException
            mException = e
            btnCancel_Click(Nothing, Nothing)
        End Try
        mErrorProvider.SetIconAlignment(edtTechName, ErrorIconAlignment.MiddleLeft)
        mErrorProvider.SetError(edtTechName, lCaption)
        edtTechName.SelectionStart = 0
        edtTechName.SelectionLength = edtTechName.Text.Length
        edtTechName.AccessibleName = lCaption
        edtTechName.Focus()
    End Sub

    ''' <summary>
    ''' The technical name fills the &amp;1 placeholder, followed by a second line asking for
    ''' another name. Unlike HandleTechNameInputError, this sets no error icon.
    ''' </summary>
    Private Sub HandleObjectExistsError(ByVal piObjTechName As String, ByVal piMessages As BExMsg.BExMessages)
        Dim lCaptionText As String = OSGlobal.TextPool("104", "There is Already An Object With The Technical Name '&1'.", piObjTechName) + vbCrLf + OSGlobal.TextPool("105", "Please Enter a Different Name.")

        Try
            OSGlobal.HandleMessages(piMessages, lCaptionText, "", Me)
        Catch e As OSFatalServerMsgException
            mException = e
            btnCancel_Click(Nothing, Nothing)
        End Try
        edtTechName.SelectionStart = 0
        edtTechName.SelectionLength = edtTechName.Text.Length
        edtTechName.AccessibleName = lCaptionText
        edtTechName.Focus()
    End Sub

    Private Sub HandleObjectNotExistsError(ByVal piObjDisplayText As String, ByVal piMessages As BExMsg.BExMessages)
        Try
            OSGlobal.MsgObjectNotExistsError(Me, piObjDisplayText, piMessages)
        Catch e As OSFatalServerMsgException
            mException = e
            btnCancel_Click(Nothing, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' If OSFatalServerMsgException is caught, the function ends without Return and yields False,
    ''' so callers treat it as a failed operation; the three functions below behave the same way.
    ''' </summary>
    Private Function HandleDeleteReferenceResult(ByVal piDelResult As OSDeleteResult, ByVal piMessages As BExMsg.BExMessages) As Boolean
        Try
            Return OSGlobal.HandleDeleteReferenceResult(Me, piDelResult, piMessages)
        Catch e As OSFatalServerMsgException
            mException = e
            btnCancel_Click(Nothing, Nothing)
        End Try
    End Function

    Private Function HandleDeleteFolderResult(ByVal piDelResult As OSDeleteResult, ByVal piFolderDisplayText As String, ByVal piMessages As BExMsg.BExMessages) As Boolean
        Try
            Return OSGlobal.HandleDeleteFolderResult(Me, piDelResult, piFolderDisplayText, piMessages)
        Catch e As OSFatalServerMsgException
            mException = e
            btnCancel_Click(Nothing, Nothing)
        End Try
    End Function

    Private Function HandleDeleteObjectResult(ByVal piDelResult As OSDeleteResult, ByVal piObjectDisplayText As String, ByVal piMessages As BExMsg.BExMessages) As Boolean
        Try
            Return OSGlobal.HandleDeleteObjectResult(Me, piDelResult, False, piObjectDisplayText, piMessages)
        Catch e As OSFatalServerMsgException
            mException = e
            btnCancel_Click(Nothing, Nothing)
        End Try
    End Function

    Private Function HandleClearHistoryResult(ByVal piOK As Boolean, ByVal piMessages As BExMsg.BExMessages) As Boolean
        Try
            Return OSGlobal.HandleClearHistoryResult(Me, piOK, piMessages)
        Catch e As OSFatalServerMsgException
            mException = e
            btnCancel_Click(Nothing, Nothing)
        End Try
    End Function

    ''' <summary>
    ''' Records an exception from asynchronous work and warns that the server session may be
    ''' unusable. The dialog stays open; RunDialog rethrows the stored exception after it closes.
    ''' </summary>
    Private Sub AsyncExceptionHandler(ByVal piException As System.Exception)
        mException = piException
        Dim lCaption As String
        lCaption = OSGlobal.TextPool("904", "Critical Server Error")
        MsgBox(OSGlobal.TextPool("908", "The server session may be terminated. Continuing work over this connection is unsafe or impossible.") + vbCrLf + OSGlobal.TextPool("909", "Logon to the server again to re-establish a valid connection.") + vbCrLf + piException.Message, MsgBoxStyle.Critical, lCaption)
    End Sub


    ''' <summary>
    ''' Prepares the form for one run: resets the session fields, connects the controller to the
    ''' embedded control, then builds views, menus, fields, commands and the list before the Update*
    ''' calls. With no folder paths it shows an error and returns before any control is initialised.
    ''' </summary>
    Private Sub InitWithoutData(ByVal pController As OSDlgController, ByVal pParentForm As Form, ByVal pTechName As String, ByVal pText As String, ByVal pDlgTitle As String)
        ResetSessionVariables()
        mDefaultTechName = pTechName
        mDefaultText = pText
        Me.Controller = pController

        If mController.FolderPaths.Count = 0 Then
            MsgBox("System error: No views defined on server for this object type. Exit application.", MsgBoxStyle.Critical, Nothing)
            Return
        End If

        InitViewSelector()

        InitContextMenu()

        InitFields()
        InitCommands()
        InitDataView()
        UpdatePathDropDown()
        UpdatePathTreeView()

        UpdateCommands()
        UpdateButtons()
        UpdateAccessibleFolderDescription()

        ' Owner ties the dialog to the calling form; a non-empty title overrides the mode-based
        ' default.
        Me.Owner = pParentForm
        If (pDlgTitle <> String.Empty) Then
            Me.Text = pDlgTitle
        Else
            Me.Text = GetDefaultTitle(mController.Context)
        End If

        ' The fields are pre-filled with the names passed to RunDialog under the suppression flag,
        ' so the fill does not count as user typing. The technical name is dropped for object
        ' types that have none.
        mSuppressNameChangeEvents = True

        edtDescription.Text = pText
        If mController.ObjTypeInfo.HasTechName Then
            edtTechName.Text = pTechName
        Else
            edtTechName.Text = String.Empty
        End If
        mSuppressNameChangeEvents = False

        UpdateButtons()

        ' A save in the previous run left mNeedsRefresh set, so this run first re-reads the
        ' current view from the server.
        If mNeedsRefresh Then
            mChangedMode = mController.Context.Mode
            btnRefresh_Click(Nothing, Nothing)
            mChangeBackMode = True
        End If


    End Sub

    ''' <summary>
    ''' Builds the save result from the fields and the current folder. The key is the technical name
    ''' when that name is the type's key, and otherwise empty, unless an existing object was chosen
    ''' for overwrite, whose ObjKeyInt is then used. Example: TechNameIsKey False, overwrite True,
    ''' selected key "4711" gives ObjKey "4711".
    ''' </summary>
    Private Function CreateSaveResult(ByVal piOverwrite As Boolean) As OSSaveAsNewResult
        Dim lSaveAsNewResult As New OSSaveAsNewResult
        lSaveAsNewResult.ObjectSelectedForOverwrite = piOverwrite

        With lSaveAsNewResult.ObjectInfo
            .ObjType = mController.Context.ObjectType
            .ObjTechName = edtTechName.Text
            .ObjText = edtDescription.Text
            If mController.ObjTypeInfo.TechNameIsKey Then
                .ObjKey = .ObjTechName
            Else
                .ObjKey = ""
            End If

            If piOverwrite And .ObjKey = "" AndAlso SelectedNodeIsObject() Then
                .ObjKey = mController.SelectedNode.ObjKeyInt
            End If
        End With
        ' FolderID always receives the current folder node's RoleKey; FolderObjID receives the
        ' same value only when an object node is selected, and is empty otherwise.
        Dim lFolderInfo As OSNodeData = mController.CurrentFolderInfo.NodeData
        With lSaveAsNewResult.SelectedFolderInfo
            .FolderID = lFolderInfo.RoleKey
            If SelectedNodeIsObject() Then
                .FolderObjID = lFolderInfo.RoleKey
            Else
                .FolderObjID = ""
            End If
            .FolderText = lFolderInfo.Text
            .FolderViewID = mController.CurrentFolderInfo.ViewID
        End With

        Return lSaveAsNewResult
    End Function

    ''' <summary>
    ''' Copies the chosen node's identity, texts, attribute and subtype into the open result; a
    ''' Nothing node raises OSInternalErrorException.
    ''' </summary>
    Private Function CreateOpenResult(ByVal piNode As OSNodeData) As OSOpenResult
        Dim lOpenResult As New OSOpenResult

        With lOpenResult.SelectedObjectInfo
            If Not piNode Is Nothing Then
                .ObjType = piNode.ObjType
                .ObjKey = piNode.ObjKeyInt
                .ObjTechName = piNode.TechName
                .ObjText = piNode.Text
                .AttributeKey = piNode.AttributeKey
                .AttributeText = piNode.AttributeText
                .SubObjType = piNode.SubObjType
            Else
                Throw New OSInternalErrorException("CreateOpenResult: No object selected")
            End If
        End With
        Return lOpenResult
    End Function


    ''' <summary>
    ''' Read from the controller's context, so it reports Refresh while a refresh is in progress.
    ''' </summary>
    Private ReadOnly Property Mode() As OSMode
        Get
            Return mController.Context.Mode
        End Get
    End Property


    ''' <summary>
    ''' Cleared at the start of every InitWithoutData so values from an earlier run of the reused
    ''' form do not carry into this one.
    ''' </summary>
    Private Sub ResetSessionVariables()
        mDefaultTechName = ""
        mDefaultText = ""
        mOpenResult = Nothing
        mSaveResult = Nothing
    End Sub


    ''' <summary>
    ''' One-time setup from the constructor: wires the path popup events, styles the view selector
    ''' and assigns shared images to the toolbar buttons.
    ''' </summary>
    Private Sub Init()
        AddHandler mPathDropDown.PopupContainer.Popup, AddressOf AfterDropDownPopup
        AddHandler mPathDropDown.PopupContainer.CloseUp, AddressOf AfterDropDownCloseUp

        mPathDropDown.AccessibleRole = AccessibleRole.ComboBox
        mPathTreeView.Indent = 10
        mPathTreeView.ImageList = BExSharedImageList.SmallImageList
        mPathTreeView.ImageIndex = BExSharedImageList.ImagePosition.Folder


        mViewSelector.SmallImageView = False
        mViewSelector.ButtonView = True
        mViewSelector.FlowView = False
        mViewSelector.FlatLook = True
        mViewSelector.BackColor = ControlPaint.Light(SystemColors.Control, 0.25)
        mViewSelector.ForeColor = SystemColors.ControlText


        mViewSelector.HighlightItemColor = System.Drawing.Color.FromArgb(182, 189, 210)
        mViewSelector.HighlightTextColor = System.Drawing.SystemColors.ControlText
        mViewSelector.SelectingItemColor = System.Drawing.Color.FromArgb(133, 146, 181)
        mViewSelector.SelectedItemColor = System.Drawing.Color.FromArgb(212, 213, 216)
        mViewSelector.SelectedTextColor = System.Drawing.SystemColors.ControlText
        mViewSelector.SelectedHighlightItemColor = System.Drawing.Color.FromArgb(133, 146, 181)
        If Not mViewSelector.ThemesEnabled Then
            mViewSelector.SelectingTextColor = System.Drawing.SystemColors.HighlightText
            mViewSelector.SelectedHighlightTextColor = System.Drawing.SystemColors.HighlightText
        Else
            mViewSelector.SelectingTextColor = SystemColors.ControlText
            mViewSelector.SelectedHighlightTextColor = SystemColors.ControlText
        End If

        mViewSelector.ImageSpacing = 5
        mViewSelector.ItemXSpacing = 8
        mViewSelector.ItemYSpacing = 1
        mViewSelector.ClipSelectionBounds = False
        mViewSelector.HighlightImage = True
        mViewSelector.HighlightText = True
        mViewSelector.TextUnderline = False
        mViewSelector.TextWrap = True

        mViewSelector.HighlightImageOffset = New System.Drawing.Point(-2, -2)
        mViewSelector.SelectingImageOffset = System.Drawing.Point.Empty
        mViewSelector.SelectingTextOffset = System.Drawing.Point.Empty

        ' edtType sits exactly over cbxType; InitFields shows one or the other depending on how
        ' many types are selectable.
        edtType.Location = cbxType.Location
        edtType.Width = cbxType.Width

        mViewSelector.LargeImageList = BExSharedImageList.LargeImageList

        btnUp.ImageList = BExSharedImageList.SmallImageList
        btnUp.ImageIndex = 195
        btnDelete.ImageList = BExSharedImageList.SmallImageList
        btnDelete.ImageIndex = 10
        btnNewFolder.ImageList = BExSharedImageList.SmallImageList
        btnNewFolder.ImageIndex = 194
        btnAddToFavos.ImageList = BExSharedImageList.SmallImageList
        btnAddToFavos.ImageIndex = 193
        btnRefresh.ImageList = BExSharedImageList.SmallImageList
        btnRefresh.ImageIndex = 23
        btnViews.ImageList = BExSharedImageList.SmallImageList
        btnViews.ImageIndex = 196
        btnViewList.ImageList = BExSharedImageList.SmallImageList
        btnViewList.ImageIndex = 198
        btnViewDetails.ImageList = BExSharedImageList.SmallImageList
        btnViewDetails.ImageIndex = 197
        btnViewProperties.ImageList = BExSharedImageList.SmallImageList
        btnViewProperties.ImageIndex = 199
        btnDisplay.ImageList = BExSharedImageList.SmallImageList
        btnDisplay.ImageIndex = 30
        btnToggleShowProps.ImageList = BExSharedImageList.SmallImageList
        btnToggleShowProps.ImageIndex = 199
    End Sub


    ''' <summary>
    ''' Finds the tree node whose Tag is this exact OSFolderInfo instance, compared by reference.
    ''' Each level is scanned completely before the search descends into the children, one sibling
    ''' at a time. Nothing is returned for a Nothing folder or when no node matches.
    ''' </summary>
    Private Function FindPathTreeViewNode(ByVal piNodes As TreeNodeCollection, _
                                          ByVal piFolderInfo As OSFolderInfo) As TreeNode

        If piFolderInfo Is Nothing Then Return Nothing

        Dim lNode As TreeNode
        For Each lNode In piNodes
            If lNode.Tag Is piFolderInfo Then
                Return lNode
            End If
        Next

        For Each lNode In piNodes
            Dim lChildNode As TreeNode = FindPathTreeViewNode(lNode.Nodes, piFolderInfo)
            If Not lChildNode Is Nothing Then
                Return lChildNode
            End If
        Next

        Return Nothing
    End Function


    ''' <summary>
    ''' Builds one view button per folder path. Each path is a 1-based Collection of OSFolderInfo
    ''' whose first item is the view root; the button shows the root's text and image and stores its
    ''' ViewID in Tag for GetViewIndex and the selection handler.
    ''' </summary>
    Private Sub InitViewSelector()
        mViewSelector.GroupViewItems.Clear()
        mFolderIndex = New Collection
        Dim lItemCount As Integer = 0
        Dim lFolderInfo As OSFolderInfo
        Dim lPath As Collection
        Dim lNewItem As Syncfusion.Windows.Forms.Tools.GroupViewItem

        For Each lPath In mController.FolderPaths
            lFolderInfo = CType(lPath.Item(1), OSFolderInfo)
            lNewItem = New Syncfusion.Windows.Forms.Tools.GroupViewItem
            lNewItem.Text = lFolderInfo.NodeData.Text
            lNewItem.ImageIndex = GetViewImageIndex(lFolderInfo.ViewID)
            lNewItem.Tag = lFolderInfo.ViewID
            mViewSelector.GroupViewItems.Add(lNewItem)
            'add items to index
            mFolderIndex.Add(lItemCount, lFolderInfo.FolderID)
            lItemCount = lItemCount + 1
        Next
        mLastSelectedViewIndex = -1 ' make sure that init works
        UpdateViewSelector()
    End Sub


    ''' <summary>
    ''' Handler for every clickable Go to entry; the sender is looked up in mGotoFolderMenuItemTags
    ''' to find its folder.
    ''' </summary>
    Private Sub OnGotoFolderMenuClick(ByVal sender As Object, ByVal e As System.EventArgs)
        If TypeOf sender Is MenuItem AndAlso mGotoFolderMenuItemTags.ContainsKey(sender) Then
            Dim lFolderInfo As OSFolderInfo = CType(mGotoFolderMenuItemTags.Item(sender), OSFolderInfo)
            GotoFolder(lFolderInfo)
        End If
    End Sub

    ''' <summary>
    ''' Attaches the shared context menu to the list and builds its Go to submenu; the attribute
    ''' sort entry is shown only for types that have an attribute.
    ''' </summary>
    Private Sub InitContextMenu()
        mDialogCtrl.SetContextMenu(mContextMenu)
        UpdateGotoFolderContextMenu()
        cmSortByAttrib.Visible = mController.ObjTypeInfo.HasAttribute
    End Sub

    ''' <summary>
    ''' Rebuilt from the controller's folder paths on every UpdateCommands call, so check marks
    ''' follow the current folder and the menu matches the current paths.
    ''' </summary>
    Private Sub UpdateGotoFolderContextMenu()
        mGotoFolderMenuItemTags = New Hashtable()
        cmGoto.MenuItems.Clear()
        For Each lPath As Collection In mController.FolderPaths
            AddPathToGotoMenu(lPath)
        Next
    End Sub

    ''' <summary>
    ''' A one-folder path becomes a single clickable entry. A longer path becomes a submenu named
    ''' after its root, without a click handler, that lists every folder of the path, root included,
    ''' as clickable entries. Each entry is checked when it is the current folder, and empty paths
    ''' add nothing.
    ''' </summary>
    Private Sub AddPathToGotoMenu(ByVal pPath As Collection)

        If pPath.Count = 0 Then Exit Sub

        If pPath.Count = 1 Then
            Dim lRootFolder As OSFolderInfo
            lRootFolder = CType(pPath.Item(1), OSFolderInfo)
            Dim lMenItem As New MenuItem(lRootFolder.NodeData.Text, _
                                    New EventHandler(AddressOf OnGotoFolderMenuClick))
            lMenItem.Checked = lRootFolder Is mController.CurrentFolderInfo
            cmGoto.MenuItems.Add(lMenItem)
            mGotoFolderMenuItemTags.Add(lMenItem, lRootFolder)
        Else
            Dim lRootFolder As OSFolderInfo
            lRootFolder = CType(pPath.Item(1), OSFolderInfo)
            Dim lRootMenItem As New MenuItem(lRootFolder.NodeData.Text)
            lRootMenItem.Checked = lRootFolder Is mController.CurrentFolderInfo
            cmGoto.MenuItems.Add(lRootMenItem)
            Dim lCurrent As OSFolderInfo
            For Each lCurrent In pPath
                Dim lMenItem As New MenuItem(lCurrent.NodeData.Text, _
                                        New EventHandler(AddressOf OnGotoFolderMenuClick))
                lMenItem.Checked = lCurrent Is mController.CurrentFolderInfo
                lRootMenItem.MenuItems.Add(lMenItem)
                mGotoFolderMenuItemTags.Add(lMenItem, lCurrent)
            Next
        End If

    End Sub


    ''' <summary>
    ''' Highlights the view button whose Tag equals the current ViewID; GetViewIndex returns -1 when
    ''' none matches.
    ''' </summary>
    Private Sub UpdateViewSelector()
        mViewSelector.SelectedItem = GetViewIndex(mController.CurrentView.ViewID)
    End Sub

    ''' <summary>
    ''' Recomputes enabled and checked states of all commands from the controller's current folder,
    ''' view, selection and display. For Role objects the display section may change CurrentDisplay
    ''' itself.
    ''' </summary>
    Private Sub UpdateCommands()
        ' Add to favorites needs a current folder, a view that allows it, an object selection and
        ' an object type that allows it; the toolbar button mirrors the menu entry.
        cmAddToFavos.Enabled = Not mController.CurrentFolderInfo Is Nothing AndAlso _
            mController.CurrentView.AllowsAddToFavos AndAlso _
            SelectedNodeIsObject() AndAlso _
            mController.ObjTypeInfo(mController.SelectedNode.ObjType).AllowAddToFavorites
        btnAddToFavos.Enabled = cmAddToFavos.Enabled

        ' Rename needs a folder selection in a view with sub-folders, excluding folders matched by
        ' SelectedNodeIsRole; the same result switches in-place editing in the list.
        cmRenameFolder.Enabled = mController.CurrentView.AllowsSubFolders AndAlso _
            SelectedNodeIsFolder() AndAlso Not SelectedNodeIsRole()

        mDialogCtrl.NodeEdit = cmRenameFolder.Enabled

        ' Delete is allowed for objects when the view maintains links or the object type allows
        ' deletion, and for folders in views with sub-folders except those matched by
        ' SelectedNodeIsRole.
        cmDelete.Enabled = (SelectedNodeIsObject() AndAlso _
                (mController.CurrentView.AllowsMaintainLinks OrElse _
                 mController.ObjTypeInfo(mController.SelectedNode.ObjType).AllowDelete)) OrElse _
            (SelectedNodeIsFolder() AndAlso _
                 (mController.CurrentView.AllowsSubFolders AndAlso _
                  Not SelectedNodeIsRole()))
        btnDelete.Enabled = cmDelete.Enabled


        'must be enabled also if no node selected
        btnUp.Enabled = Not mController.CurrentFolderInfo.IsRoot AndAlso _
            mController.CurrentView.ViewID <> "SE" AndAlso _
            mController.CurrentView.ViewID <> "HI"
        cmFolderUp.Enabled = btnUp.Enabled

        ' AndAlso binds tighter than OrElse, so this reads (view "RO" and not at its root) or (any
        ' other view that allows sub-folders).
        btnNewFolder.Enabled = (mController.CurrentView.ViewID = "RO" AndAlso Not mController.CurrentFolderInfo.IsRoot OrElse _
                                mController.CurrentView.ViewID <> "RO" AndAlso mController.CurrentView.AllowsSubFolders)
        cmNewFolder.Enabled = btnNewFolder.Enabled

        UpdateGotoFolderContextMenu()

        ' All four display marks are cleared, then the one for the current display mode is set;
        ' any other mode value leaves none set.
        btnDisplayText.Checked = False
        btnDisplayKey.Checked = False
        btnDisplayTextKey.Checked = False
        btnDisplayKeyText.Checked = False

        Select Case mController.CurrentDisplay
            Case OSDisplayType.TextOnly
                btnDisplayText.Checked = True
            Case OSDisplayType.KeyOnly
                btnDisplayKey.Checked = True
            Case OSDisplayType.TextAndKey
                btnDisplayTextKey.Checked = True
            Case OSDisplayType.KeyAndText
                btnDisplayKeyText.Checked = True
        End Select

        ' For Role objects, when the OSD_SHOW_WB_TECHNAME flag check returns False, the display is
        ' forced to TextOnly outside the root of view "RO", and at that root the mode remembered
        ' by mController_DisplayChanged is restored.
        If Not OSGlobal.CheckServerFlag("OSD_SHOW_WB_TECHNAME", "X") Then

            If mController.ObjTypeInfo.ObjType = BExObjectType.Role Then
                If mController.CurrentFolderInfo.ViewID <> "RO" OrElse _
                Not mController.CurrentFolderInfo.IsRoot Then
                    mController.CurrentDisplay = OSDisplayType.TextOnly
                    btnDisplayText.Checked = True
                End If
            End If

            If mController.ObjTypeInfo.ObjType = BExObjectType.Role Then
                If mController.CurrentFolderInfo.ViewID = "RO" AndAlso _
                mController.CurrentFolderInfo.IsRoot Then
                    mController.CurrentDisplay = mController.CurrentDisplayWBRoles
                End If
            End If
        End If


        cmDisplayTextOnly.Checked = btnDisplayText.Checked
        cmDisplayKeyText.Checked = btnDisplayKeyText.Checked
        cmDisplayTextKey.Checked = btnDisplayTextKey.Checked
        cmDisplayKeyOnly.Checked = btnDisplayKey.Checked

        btnToggleShowProps.Checked = mController.ShowProperties
        cmShowProps.Checked = btnToggleShowProps.Checked

        ' Each sort entry is checked only when both the current view's column and its order match
        ' it.
        cmSortByNameAsc.Checked = mController.CurrentView.SortBy = OSNodeDataComponent.ObjectSelf AndAlso _
                                  mController.CurrentView.SortOrder = SortOrder.Ascending
        cmSortByNameDesc.Checked = mController.CurrentView.SortBy = OSNodeDataComponent.ObjectSelf AndAlso _
                                  mController.CurrentView.SortOrder = SortOrder.Descending
        cmSortByAttribAsc.Checked = mController.CurrentView.SortBy = OSNodeDataComponent.Attribute AndAlso _
                                  mController.CurrentView.SortOrder = SortOrder.Ascending
        cmSortByAttribDesc.Checked = mController.CurrentView.SortBy = OSNodeDataComponent.Attribute AndAlso _
                                  mController.CurrentView.SortOrder = SortOrder.Descending
        cmSortByLastChgAsc.Checked = mController.CurrentView.SortBy = OSNodeDataComponent.LastChanged AndAlso _
                                 mController.CurrentView.SortOrder = SortOrder.Ascending
        cmSortByLastChgDesc.Checked = mController.CurrentView.SortBy = OSNodeDataComponent.LastChanged AndAlso _
                                  mController.CurrentView.SortOrder = SortOrder.Descending

        UpdateCommandRefresh()
        ' Clear History is shown only in view "HI" and only if the controller supports it; this
        ' overrides the visibility set in InitCommands.
        cmClearHistory.Visible = mController.SupportsClearHistory And (mController.CurrentView.ViewID = "HI")

    End Sub

    ''' <summary>
    ''' Refresh is unavailable while an asynchronous read is pending and in view "SE", the view
    ''' GotoFolder shows as search view.
    ''' </summary>
    Private Sub UpdateCommandRefresh()
        cmRefresh.Enabled = Not mController.AsyncRequestIsPending() AndAlso _
            mController.CurrentView.ViewID <> "SE"
        btnRefresh.Enabled = cmRefresh.Enabled
    End Sub


    ''' <summary>
    ''' Maps a view ID to an image in the shared large image list used by the view buttons; unlisted
    ''' IDs share one fallback image.
    ''' </summary>
    Private Function GetViewImageIndex(ByVal pViewID As String) As Integer
        Select Case pViewID
            Case "HI"
                Return 281
            Case "FA"
                Return 279
            Case "FO"
                Return 282
            Case "RO"
                Return 283
            Case "SE"
                Return 284
            Case Else
                Return 280
        End Select
    End Function


    ''' <summary>
    ''' The drop-down keeps the current folder in Tag and shows its name in the current display
    ''' mode.
    ''' </summary>
    Private Sub UpdatePathDropDown()
        Dim lFolderInfo As OSFolderInfo = mController.CurrentFolderInfo
        mPathDropDown.Tag = lFolderInfo
        mPathDropDown.Text = OSGlobal.GetNodeDisplayText(lFolderInfo.NodeData, OSNodeDataComponent.ObjectSelf, mController.CurrentDisplay)
    End Sub


    ''' <summary>
    ''' Tree nodes keep their OSFolderInfo in Tag, so selection and FindPathTreeViewNode work with
    ''' folder instances rather than texts.
    ''' </summary>
    Private Function CreateNewTreeNode(ByVal pFolderInfo As OSFolderInfo) As TreeNode
        Dim lTreeNode As New TreeNode
        lTreeNode.Tag = pFolderInfo
        lTreeNode.Text = OSGlobal.GetNodeDisplayText(pFolderInfo.NodeData, OSNodeDataComponent.ObjectSelf, mController.CurrentDisplay)
        lTreeNode.ImageIndex = BExSharedImageList.ImagePosition.Folder
        lTreeNode.SelectedImageIndex = lTreeNode.ImageIndex

        Return lTreeNode
    End Function

    ''' <summary>
    ''' Rebuilds the path tree from scratch. Each folder path becomes a chain in which every level
    ''' is the only child of the level before, and the chain's first node is added at top level. The
    ''' tree is then fully expanded and the current folder, if found, selected.
    ''' </summary>
    Private Sub UpdatePathTreeView()
        Dim lFolderInfo As OSFolderInfo
        Dim lPath As Collection
        Dim lRootNode As TreeNode = Nothing

        ' BeginUpdate and EndUpdate suspend repainting while all nodes are removed and re-added.
        mPathTreeView.BeginUpdate()

        mPathTreeView.SelectedNode = Nothing
        mPathTreeView.Nodes.Clear()

        For Each lPath In mController.FolderPaths
            Dim lCurNode As TreeNode = Nothing
            For lLevel As Integer = 1 To lPath.Count
                lFolderInfo = CType(lPath.Item(lLevel), OSFolderInfo)
                ' create new node data and attach new node to current node
                Dim lNewNode As TreeNode = CreateNewTreeNode(lFolderInfo)
                If Not (lCurNode Is Nothing) Then
                    lCurNode.Nodes.Add(lNewNode)
                End If
                lCurNode = lNewNode

                If lLevel = 1 Then
                    lRootNode = lNewNode
                End If
            Next
            mPathTreeView.Nodes.Add(lRootNode)
        Next


        mPathTreeView.ExpandAll()
        mPathTreeView.EndUpdate()

        Dim lFolderInfoNode As TreeNode = FindPathTreeViewNode(mPathTreeView.Nodes, _
                                                              mController.CurrentFolderInfo)
        If Not lFolderInfoNode Is Nothing Then
            mPathTreeView.SelectedNode = lFolderInfoNode
        End If

    End Sub

    ''' <summary>
    ''' Lays out and fills the bottom fields for the current mode: the save panel with description
    ''' and technical name, or the open panel with name and type.
    ''' </summary>
    Private Sub InitFields()
        pnlFieldsSave.Width = pnlBottom.Width - btnOK.Width - 14
        pnlFieldsOpen.Left = pnlFieldsSave.Left
        pnlFieldsOpen.Width = pnlFieldsSave.Width

        pnlFieldsSave.Visible = mController.Context.Mode = OSMode.Save
        pnlFieldsOpen.Visible = mController.Context.Mode = OSMode.Open

        edtType.Text = ""
        edtName.Text = ""
        edtDescription.Text = ""
        edtTechName.Text = ""
        ' Technical names are limited to 30 characters, or 25 for workbooks and for object type
        ' value 38; input is further restricted by the control's restriction flags, combined with
        ' Or.
        edtTechName.MaxLength = 30
        If (Controller.Context.ObjectType = CType(38, BExObjectType)) Or (Controller.Context.ObjectType = BExObjectType.Workbook) Then
            edtTechName.MaxLength = 25
        End If
        lblTechName.Visible = mController.ObjTypeInfo.HasTechName
        edtTechName.Visible = mController.ObjTypeInfo.HasTechName
        edtTechName.RestrictionMode = BExControls.IBExBCRestriction.BExBCRestrictionMode.BCStartingLetter Or _
                                      BExControls.IBExBCRestriction.BExBCRestrictionMode.BCNoSpaces Or _
                                      BExControls.IBExBCRestriction.BExBCRestrictionMode.BCSimpleSearchableName

        ' The type list is position-based: with selectable subtypes, item 0 is "(All)" and item i
        ' is SelectableSubObjectTypes(i - 1); otherwise it holds only the context's own type.
        ' Example: subtypes {A, B} give "(All)", A, B, and index 2 maps to B.
        cbxType.Items.Clear()

        If Controller.Context.SelectableSubObjectTypes.Length > 0 Then
            AddSubTypeItem(BExObjectType.All)
            Dim lSubObjType As BExObjectType
            For Each lSubObjType In Controller.Context.SelectableSubObjectTypes
                AddSubTypeItem(lSubObjType)
            Next
            cbxType.SelectedIndex = GetIndexFromSubType(mController.SelectedSubObjType)
        Else
            AddSubTypeItem(Controller.Context.ObjectType)
            cbxType.SelectedIndex = 0
        End If
        edtType.Text = cbxType.Text

        ' With a single entry there is nothing to choose, so edtType shows it in place of the
        ' combo.
        If cbxType.Items.Count > 1 Then
            cbxType.Visible = True
            edtType.Visible = False
        Else
            cbxType.Visible = False
            edtType.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Falls back to the type's Key when the type has no display text.
    ''' </summary>
    Private Sub AddSubTypeItem(ByVal piObjType As BExObjectType)
        ' All stands for the "(All)" entry, which takes list position 0.
        If piObjType = BExObjectType.All Then
            cbxType.Items.Add(OSGlobal.TextPool("074", "(All)"))
        Else
            Dim lObjTypeInfo As OSObjTypeInfo = mController.ObjTypeInfo(piObjType)
            Dim lObjTypeText As String = lObjTypeInfo.ObjTypeText
            If lObjTypeText = "" Then
                lObjTypeText = lObjTypeInfo.Key
            End If
            cbxType.Items.Add(lObjTypeText)
        End If
    End Sub

    ''' <summary>
    ''' Inverse of the list layout built in InitFields: All is 0, SelectableSubObjectTypes(k) is k +
    ''' 1, and an unknown type gives -1, which clears the combo selection.
    ''' </summary>
    Private Function GetIndexFromSubType(ByVal piObjType As BExObjectType) As Integer
        If piObjType = BExObjectType.All Then Return 0
        For lIndex As Integer = 1 To mController.Context.SelectableSubObjectTypes.Length
            If mController.Context.SelectableSubObjectTypes(lIndex - 1) = piObjType Then
                Return lIndex
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' With one combo entry the context's object type is returned whatever the index; otherwise
    ''' index 0 is All and each higher index maps one below into SelectableSubObjectTypes.
    ''' </summary>
    Private Function GetSubTypeFromIndex(ByVal piIndex As Integer) As BExObjectType
        If cbxType.Items.Count <= 1 Then
            Return mController.Context.ObjectType
        Else
            If piIndex = 0 Then
                Return BExObjectType.All
            Else
                Return mController.Context.SelectableSubObjectTypes(piIndex - 1)
            End If
        End If
    End Function


    Private Sub UpdateButtons()
        UpdateOKButtonText()
        UpdateOKButtonEnabling()
    End Sub


    ''' <summary>
    ''' Open mode: OK needs a selection or a non-blank typed name. Other modes in view "RO": never
    ''' at its root, otherwise a selection or the required fields. Other modes in other views: a
    ''' selection or the required fields.
    ''' </summary>
    Private Sub UpdateOKButtonEnabling()
        If Me.Mode = OSMode.Open Then
            btnOK.Enabled = (Not mController.SelectedNode Is Nothing) Or ManualInputForSearch()
        ElseIf mController.CurrentView.ViewID = "RO" Then
            btnOK.Enabled = Not mController.CurrentFolderInfo.IsRoot AndAlso (Not mController.SelectedNode Is Nothing OrElse RequiredInfoEntered())
        Else
            btnOK.Enabled = Not mController.SelectedNode Is Nothing OrElse RequiredInfoEntered()
        End If
    End Sub


    ''' <summary>
    ''' Whitespace-only input counts as empty.
    ''' </summary>
    Private Function ManualInputForSearch() As Boolean
        Return edtName.Text.Trim() <> String.Empty
    End Function


    Private Function SelectedNodeIsObject() As Boolean
        Return mController.SelectedNode IsNot Nothing AndAlso Not mController.SelectedNode.IsFolder
    End Function


    Private Function SelectedNodeIsFolder() As Boolean
        Return mController.SelectedNode IsNot Nothing AndAlso mController.SelectedNode.IsFolder
    End Function


    ''' <summary>
    ''' A folder selected while the current folder is the root of view "RO"; used to exclude such
    ''' folders from rename and delete.
    ''' </summary>
    Private Function SelectedNodeIsRole() As Boolean
        Return SelectedNodeIsFolder() AndAlso _
            mController.CurrentFolderInfo.ViewID = "RO" AndAlso _
            mController.CurrentFolderInfo.IsRoot
    End Function


    ''' <summary>
    ''' Uses the untrimmed texts, so a single space counts as entered. Types with a technical name
    ''' need both fields.
    ''' </summary>
    Private Function RequiredInfoEntered() As Boolean
        If mController.ObjTypeInfo.HasTechName Then
            RequiredInfoEntered = ((edtTechName.Text <> String.Empty) And (edtDescription.Text <> String.Empty))
        Else
            RequiredInfoEntered = (edtDescription.Text <> String.Empty)
        End If
    End Function


    ''' <summary>
    ''' Validates a save against the server before the dialog closes. The key sent to CheckSave is
    ''' the technical name when it is the key, otherwise the selected object's ObjKeyInt, or empty
    ''' for a new object. Each failure is reported through its Handle* method and returns False;
    ''' peOverwrite becomes True only when an existing object passes all delete checks and the user
    ''' confirms the overwrite.
    ''' </summary>
    Private Function CheckSave(ByRef peOverwrite As Boolean) As Boolean
        Dim lMessages As BExMsg.BExMessages = Nothing
        peOverwrite = False

        Dim lObjectType As BExObjects.BExObjectType = mController.Context.ObjectType
        Dim lObjTypeInfo As OSObjTypeInfo = Controller.ObjTypeInfo(lObjectType)
        Dim lAllowOverwrite As Boolean = lObjTypeInfo.AllowOverwrite
        Dim lHasTechName As Boolean = lObjTypeInfo.HasTechName
        Dim lTechNameIsKey As Boolean = lObjTypeInfo.TechNameIsKey

        Dim lKey As String, lTechName As String, lText As String
        If lHasTechName Then
            lTechName = edtTechName.Text
            lText = edtDescription.Text
            If lTechNameIsKey Then
                lKey = lTechName
            Else
                If SelectedNodeIsObject() Then
                    lKey = mController.SelectedNode.ObjKeyInt
                Else
                    lKey = ""
                End If
            End If
        Else
            lText = edtDescription.Text
            If SelectedNodeIsObject() Then
                lKey = mController.SelectedNode.ObjKeyInt
            Else
                lKey = ""
            End If
            ' Without technical names, the key stands in as technical name for the server check
            ' and the display text.
            lTechName = lKey
        End If
        ' Formats the names the way the list currently shows them, for use in every message below.
        Dim lDisplayText As String = OSGlobal.DisplayText(Controller.CurrentDisplay, lText, lTechName)

        ' Overwrite is possible only for types allowing it and when a key is known. Example: a
        ' type whose technical name is not the key, with no object selected, gives key "" and so
        ' no overwrite.
        Dim lOverwriteSelectedObject As Boolean = lAllowOverwrite AndAlso lKey <> ""
        Dim lCheckResult As OSCheckResult = mController.CheckSave(lObjectType, lKey, lTechName, lMessages)


        '1) technical name ok ?
        If Not lCheckResult.TechNameOK Then
            HandleTechNameInputError(lTechName, lMessages)
            Return False
        End If

        '2) authorized ?
        If Not lCheckResult.Authorized Then
            HandleAuthorizationError(lDisplayText, "", lMessages)
            Return False
        End If


        '4) locked ?
        If lCheckResult.ObjLockedByUser Then
            HandleLockError(lDisplayText, lCheckResult.LockUser, "", lMessages)
            Return False
        End If


        '6) no other errors
        If Not lCheckResult.OverallOK Then
            Dim lCaptionSave As String = OSGlobal.TextPool("067", "Cannot Save Object")
            HandleMessages(lMessages, lCaptionSave)
            Return False
        Else
            HandleMessages(lMessages, "")
        End If

        '7) does object exists ?
        If lCheckResult.ObjExists Then
            ' An existing object may only be replaced after the same authorisation, lock and
            ' where-used checks as a delete, run on the same key.
            If lOverwriteSelectedObject Then

                Dim lOverwriteConfirmed As Boolean = False

                '8) authorized ?
                lMessages = Nothing
                Dim lCheckDeleteResult As OSCheckResult = mController.CheckDeleteObject(lObjectType, lKey, lTechName, lMessages)
                If Not lCheckDeleteResult.Authorized Then
                    HandleAuthorizationError(lDisplayText, "", lMessages)
                    Return False
                End If

                '9) no conflicting locks ?
                If lCheckDeleteResult.ObjLockedByUser Then
                    HandleLockError(lDisplayText, lCheckDeleteResult.LockUser, "", lMessages)
                    Return False
                End If

                '10) check where used, if not overwrite allowed anyway
                If lCheckDeleteResult.WhereUsedList.Count > 0 Then
                    ' If deleting used objects is allowed, the user confirms with the where-used
                    ' list shown; otherwise the list is shown as an error and the save stops.
                    If (Controller.ObjTypeInfo(lObjectType).AllowDeleteIfUsed) Then
                        If Not OSGlobal.QueryOverwriteObject(Me, lDisplayText, lCheckDeleteResult.WhereUsedList) Then
                            Return False
                        End If
                        ' The user has already confirmed, so the second overwrite query is
                        ' skipped.
                        lOverwriteConfirmed = True
                    Else
                        OSGlobal.MsgErrorAndWhereUsedList(Me, lCheckDeleteResult.WhereUsedList, "", lDisplayText, True)
                        Return False
                    End If
                End If


                ' overall result, due to warnings or errors from check procedure
                If Not lCheckDeleteResult.OverallOK Then
                    Dim lCaptionDelete As String = OSGlobal.TextPool("128", "Cannot Overwrite Object")
                    HandleMessages(lMessages, lCaptionDelete)
                    Return False
                End If

                HandleMessages(lMessages, "")

                ' Without an earlier where-used confirmation the user is asked here; declining
                ' returns False with peOverwrite still False.
                If Not lOverwriteConfirmed AndAlso Not OSGlobal.QueryOverwriteObject(Me, lDisplayText, Nothing) Then
                    Return False
                Else
                    peOverwrite = True
                    Return True
                End If

            Else    'overwrite not allowed
                'error "tech-name already in use", "please enter other technical name"
                HandleObjectExistsError(lTechName, lMessages)
                Return False
            End If
        Else    'object does not exist yet
            'show warning, is there a second text in favorites
            If (mController.CurrentView.ViewID = "FA" OrElse mController.CurrentView.ViewID = "RO") Then
                ' For a new object in views "FA" or "RO", a description that already exists in the
                ' current view needs the user's consent to add a duplicate.
                If mController.TextExistsInCurrentView(lText) Then
                    ' ask user, whether ok to add duplicate text
                    If Not OSGlobal.QueryAddDuplicateTextToFolder(lText) Then
                        Return False
                    End If
                End If
            End If
            Return True

        End If ' check whether Obj already exists
    End Function

    ''' <summary>
    ''' Confirms and performs deletion of the selected node and returns whether it succeeded.
    ''' Folders are deleted after a folder query. Objects whose type allows deletion are deleted
    ''' after a query or, in views that maintain links, through the delete dialog, which can choose
    ''' reference or object. Other objects only lose their folder entry. Any other dialog result
    ''' returns False.
    ''' </summary>
    Private Function CheckDelete() As Boolean
        Dim lMsgs As BExMsg.BExMessages = Nothing
        Dim lNode As OSNodeData
        lNode = Controller.SelectedNode

        'distinguish between reference and object delete
        Dim lObjKey As String = lNode.ObjKeyInt
        Dim lTechName As String = lNode.TechName
        Dim lDisplayText As String = OSGlobal.GetNodeDisplayText(lNode, OSNodeDataComponent.ObjectSelf, mController.CurrentDisplay)

        Dim lDeleteDialogResult As OSDeleteDialogResult
        If lNode.IsFolder Then

            If Not OSGlobal.QueryDeleteFolder(lDisplayText) Then Return False
            lDeleteDialogResult = OSDeleteDialogResult.DeleteObject

        Else
            Dim lObjType As BExObjects.BExObjectType = lNode.ObjType
            ' check whether the obj type is refcounted
            If Controller.ObjTypeInfo(lObjType).AllowDelete Then
                If Not mController.CurrentView.AllowsMaintainLinks Then
                    If Not OSGlobal.QueryDeleteObject(lDisplayText) Then Return False
                    lDeleteDialogResult = OSDeleteDialogResult.DeleteObject
                Else
                    lDeleteDialogResult = DeleteDialog.Run(lDisplayText)
                End If
            Else
                If Not OSGlobal.QueryDeleteFolderEntry(lDisplayText) Then Return False
                lDeleteDialogResult = OSDeleteDialogResult.DeleteReference
            End If
        End If
        Dim lDeleteResult As OSDeleteResult
        Select Case lDeleteDialogResult
            Case OSDeleteDialogResult.DeleteReference
                lDeleteResult = mController.DeleteReference(lNode, lMsgs)
                Return HandleDeleteReferenceResult(lDeleteResult, lMsgs)
            Case OSDeleteDialogResult.DeleteObject
                If lNode.IsFolder Then
                    lDeleteResult = mController.DeleteFolder(lNode, lMsgs)
                    Return HandleDeleteFolderResult(lDeleteResult, lDisplayText, lMsgs)
                Else
                    ' Object deletion is refused with a warning when the controller reports it
                    ' cannot handle transport popups.
                    If (mController.CanNotHandleTransportPopups) Then
                        OSGlobal.WarnGUINotAttached()
                        Return False
                    End If
                    lDeleteResult = mController.DeleteObject(lNode, False, False, lMsgs)
                    Return HandleDeleteObjectResult(lDeleteResult, lDisplayText, lMsgs)
                End If
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Resolves the typed name to one object by searching for the trimmed name in the selected
    ''' subtype, or in all selectable subtypes when All is chosen. Only a single result whose text
    ''' or ObjKeyInt equals the input, ignoring case, counts. Otherwise the name is cleared, the
    ''' search view opens on the results with focus on the list, and Nothing is returned. Example:
    ''' "sales" with the one result "Sales" is accepted; two results are listed.
    ''' </summary>
    Private Function FindUniqueObjectByUserInput() As OSNodeData
        Dim lSearchParams As OSSearchParams
        Dim lSearchfound As Boolean = False

        If mController.SelectedSubObjType = BExObjectType.All Then
            lSearchParams = New OSSearchParams(mController.Context.SelectableSubObjectTypes, edtName.Text.Trim(), True, True)
        Else
            lSearchParams = New OSSearchParams(New BExObjectType() {mController.SelectedSubObjType}, edtName.Text.Trim(), True, True)
        End If

        ' The selection is cleared before searching, so a failed lookup leaves nothing selected.
        mController.SelectedNode = Nothing
        Dim lMessages As BExMessages = Nothing
        Dim lSearchResult As OSNodesTable = mController.SearchNodes(lSearchParams, lMessages)

        Dim lErrMessage As String
        If lSearchResult Is Nothing Then
            lErrMessage = OSGlobal.TextPool("098", "An Error Occurred While Searching.")
        Else
            lErrMessage = ""
        End If
        HandleMessages(lMessages, lErrMessage)

        If lSearchResult Is Nothing Then Return Nothing

        If lSearchResult.Count = 1 Then
            Dim lNode As OSNodeData = lSearchResult.Item(1)
            ' number still limited by max-packet size
            If lNode.Text.ToLower = lSearchParams.SearchString.ToLower OrElse lNode.ObjKeyInt.ToLower = lSearchParams.SearchString.ToLower Then
                lSearchfound = True
            End If
        End If
        If lSearchfound Then
            FindUniqueObjectByUserInput = lSearchResult.Item(1)
        Else
            edtName.Text = ""
            GotoFolder(mController.SearchFolderInfo, True)
            FindUniqueObjectByUserInput = Nothing
        End If
    End Function

    ''' <summary>
    ''' Sets command visibility once per run from the mode and the controller's views and type info;
    ''' UpdateCommands later handles enablement.
    ''' </summary>
    Private Sub InitCommands()
        ' New folder is offered only in Save mode, and only when HasFavoritesView or HasRolesView
        ' is True.
        btnNewFolder.Visible = (mController.Context.Mode = OSMode.Save AndAlso _
                                   (mController.HasFavoritesView OrElse mController.HasRolesView))

        btnViews.Visible = False

        cmNewFolder.Visible = btnNewFolder.Visible
        cmRenameFolder.Visible = mController.HasFavoritesView

        btnToggleShowProps.Visible = mController.ObjTypeInfo.HasProperties
        cmShowProps.Visible = btnToggleShowProps.Visible

        If Not mController.ObjTypeInfo.HasTechName Then
            btnDisplay.Visible = False
        Else
            btnDisplay.Visible = True
        End If
        cmDisplay.Visible = btnDisplay.Visible

        btnAddToFavos.Visible = mController.HasFavoritesView
        cmAddToFavos.Visible = btnAddToFavos.Visible

        cmClearHistory.Visible = mController.SupportsClearHistory
    End Sub

    ''' <summary>
    ''' Clears the list, shows the attribute column only for types with an attribute, and starts
    ''' outside the search view.
    ''' </summary>
    Private Sub InitDataView()
        mDialogCtrl.Reset()
        mDialogCtrl.ShowAttribute(mController.ObjTypeInfo.HasAttribute)
        mDialogCtrl.EnableSearchView(False)
    End Sub


    ''' <summary>
    ''' Every visible text comes from OSGlobal.TextPool by id with a default text. Menu entries
    ''' reuse the button texts so both stay identical, and buttons use their text as tooltip.
    ''' </summary>
    Private Sub InitTexts()
        lblLookIn.Text = OSGlobal.TextPool("001", "Search In")

        lblDescription.Text = OSGlobal.TextPool("002", "Description")
        lblTechName.Text = OSGlobal.TextPool("003", "Technical Name")

        lblName.Text = OSGlobal.TextPool("068", "Name")
        lblType.Text = OSGlobal.TextPool("069", "Type")

        edtType.AccessibleName = OSGlobal.TextPool("069", "Type")
        edtType.AccessibleDescription = OSGlobal.TextPool("069", "Type")
        edtName.AccessibleName = OSGlobal.TextPool("068", "Name")
        edtName.AccessibleDescription = OSGlobal.TextPool("068", "Name")
        cbxType.AccessibleName = OSGlobal.TextPool("069", "Type")
        cbxType.AccessibleDescription = OSGlobal.TextPool("069", "Type")

        btnOK.Text = OSGlobal.TextPool("004", "OK")
        btnCancel.Text = OSGlobal.TextPool("005", "Cancel")

        btnUp.Text = OSGlobal.TextPool("006", "Up one level")
        btnUp.Tooltip = btnUp.Text

        btnDelete.Text = OSGlobal.TextPool("007", "Delete")
        btnDelete.Tooltip = btnDelete.Text

        btnNewFolder.Text = OSGlobal.TextPool("008", "Create new folder")
        btnNewFolder.Tooltip = btnNewFolder.Text

        btnDisplay.Text = OSGlobal.TextPool("009", "Display Descriptions / Technical Names")
        btnDisplay.Tooltip = btnDisplay.Text

        btnDisplayKey.Text = OSGlobal.TextPool("010", "Technical Names only")
        btnDisplayKey.Tooltip = btnDisplayKey.Text

        btnDisplayText.Text = OSGlobal.TextPool("011", "Descriptions only")
        btnDisplayText.Tooltip = btnDisplayText.Text

        btnDisplayTextKey.Text = OSGlobal.TextPool("012", "Descriptions and Technical Names")
        btnDisplayTextKey.Tooltip = btnDisplayTextKey.Text

        btnDisplayKeyText.Text = OSGlobal.TextPool("013", "Technical Names and Descriptions")
        btnDisplayKeyText.Tooltip = btnDisplayKeyText.Text

        btnAddToFavos.Text = OSGlobal.TextPool("070", "Add to favorites")
        btnAddToFavos.Tooltip = btnAddToFavos.Text

        btnToggleShowProps.Text = OSGlobal.TextPool("079", "Display Properties")
        btnToggleShowProps.Tooltip = btnToggleShowProps.Text

        btnRefresh.Text = OSGlobal.TextPool("080", "Refresh")
        btnRefresh.Tooltip = btnRefresh.Text


        cmAddToFavos.Text = btnAddToFavos.Text
        cmDelete.Text = btnDelete.Text
        cmNewFolder.Text = btnNewFolder.Text
        cmRenameFolder.Text = OSGlobal.TextPool("028", "Rename Folder")
        cmFolderUp.Text = btnUp.Text
        cmGoto.Text = OSGlobal.TextPool("066", "Go to")
        cmDisplay.Text = btnDisplay.Text
        cmDisplayTextOnly.Text = btnDisplayText.Text
        cmDisplayKeyOnly.Text = btnDisplayKey.Text
        cmDisplayTextKey.Text = btnDisplayTextKey.Text
        cmDisplayKeyText.Text = btnDisplayKeyText.Text
        cmShowProps.Text = btnToggleShowProps.Text
        cmRefresh.Text = btnRefresh.Text

        cmSortBy.Text = OSGlobal.TextPool("092", "Sort By Column")
        cmSortByName.Text = OSGlobal.TextPool("068", "Name")
        cmSortByNameAsc.Text = OSGlobal.TextPool("093", "Ascending")
        cmSortByNameDesc.Text = OSGlobal.TextPool("094", "Descending")
        cmSortByAttrib.Text = OSGlobal.TextPool("020", "Info Provider")
        cmSortByAttribAsc.Text = OSGlobal.TextPool("093", "Ascending")
        cmSortByAttribDesc.Text = OSGlobal.TextPool("094", "Descending")
        cmSortByLastChg.Text = OSGlobal.TextPool("021", "Last Changed")
        cmSortByLastChgAsc.Text = OSGlobal.TextPool("093", "Ascending")
        cmSortByLastChgDesc.Text = OSGlobal.TextPool("094", "Descending")
        cmClearHistory.Text = OSGlobal.TextPool("130", "Clear History")

    End Sub


    ''' <summary>
    ''' Set when a fatal server message or an asynchronous error occurred during the last run;
    ''' RunDialog also rethrows it.
    ''' </summary>
    Public ReadOnly Property Exception() As Exception
        Get
            Return mException
        End Get
    End Property

    ''' <summary>
    ''' Nothing after Cancel, after a run in Save mode, or when no object was resolved.
    ''' </summary>
    Public ReadOnly Property OpenResult() As OSOpenResult
        Get
            Return mOpenResult
        End Get

    End Property
    Public ReadOnly Property SaveResult() As OSSaveAsNewResult
        Get
            Return mSaveResult
        End Get

    End Property

    ''' <summary>
    ''' Applies the cursor to the form and, while visible, to the embedded list control. The Nothing
    ''' check matters because the constructor sets Cursor before InitializeComponent creates
    ''' mDialogCtrl.
    ''' </summary>
    Public Overrides Property Cursor As Cursor
        Get
            Return MyBase.Cursor
        End Get
        Set(value As Cursor)
            MyBase.Cursor = value
            If Not mDialogCtrl Is Nothing AndAlso mDialogCtrl.Visible Then
                mDialogCtrl.Cursor = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Fallback title when RunDialog receives an empty one; modes other than Open and Save get
    ''' "???".
    ''' </summary>
    Private Function GetDefaultTitle(ByVal pContext As dramevel.bi.et.BExOpenSaveServices.OSContext) As String
        Select Case pContext.Mode
            Case OSMode.Open
                Return OSGlobal.TextPool("014", "Open")
            Case OSMode.Save
                Return OSGlobal.TextPool("015", "Save")
            Case Else
                Return "???"
        End Select
    End Function

    ''' <summary>
    ''' In Save mode the OK button reads "Open" while a folder is selected, matching btnOK_Click
    ''' opening the folder. Refresh mode leaves the label unchanged; any other mode stops in an
    ''' attached debugger.
    ''' </summary>
    Private Sub UpdateOKButtonText()
        Select Case mController.Context.Mode
            Case OSMode.Open
                btnOK.Text = OSGlobal.TextPool("014", "Open")
            Case OSMode.Save
                If SelectedNodeIsFolder() Then
                    btnOK.Text = OSGlobal.TextPool("014", "Open")
                Else
                    btnOK.Text = OSGlobal.TextPool("015", "Save")
                End If
            Case OSMode.Refresh
                'skip
            Case Else
                If Debugger.IsAttached Then Stop
        End Select
    End Sub


    ''' <summary>
    ''' Used by the SelectedSubObjTypeChanged handler so the combo reflects the controller's
    ''' subtype, including one set in code such as GotoFolder restoring the last search's type.
    ''' </summary>
    Private Sub UpdateTypeDropDown()
        cbxType.SelectedIndex = GetIndexFromSubType(mController.SelectedSubObjType)
    End Sub


    Private Sub DisableTechNameInputError()
        mErrorProvider.SetError(edtTechName, "")
        edtTechName.AccessibleName = String.Empty
    End Sub

    ''' <summary>
    ''' Creates the delete dialog on first use and reuses it afterwards.
    ''' </summary>
    Private ReadOnly Property DeleteDialog() As OSFormDelete
        Get
            If mDeleteForm Is Nothing Then
                mDeleteForm = New OSFormDelete
            End If
            Return mDeleteForm
        End Get
    End Property

    ''' <summary>
    ''' Cache first: cached nodes are shown at once; otherwise the list shows a busy state and an
    ''' asynchronous read starts, and its result is shown through
    ''' mController_CurrentFolderNodesUpdated.
    ''' </summary>
    Private Sub RequestFolderNodes(Optional ByVal piFolderInfo As OSFolderInfo = Nothing)

        Dim lNodesTable As OSNodesTable = mController.ReadFolderNodesFromCache(piFolderInfo)
        If Not lNodesTable Is Nothing Then
            UpdateCurrentFolderNodes(lNodesTable)
        Else
            mDialogCtrl.DisplayBusyState()
            mController.StartReadFolderNodes(Nothing)
        End If

    End Sub


    ''' <summary>
    ''' Central navigation: sets the controller's current folder, then either shows the search view
    ''' or loads folder nodes. For view "SE" the last search is restored and its result shown with
    ''' the first item selected. AcceptButton makes Enter run OK when focus is on the results, or
    ''' start the search when focus is on the input.
    ''' </summary>
    Private Sub GotoFolder(ByVal piFolderInfo As OSFolderInfo, _
                           Optional ByVal piFocusSearchResult As Boolean = False, _
                           Optional ByVal piUpdateSearchParams As Boolean = True)
        mController.CurrentFolderInfo = piFolderInfo

        If piFolderInfo.ViewID = "SE" Then
            mDialogCtrl.EnableSearchView(True)

            Dim lLastSearchParams As OSSearchParams = mController.GetLastSearchParams

            Dim lSearchResult As OSNodesTable = mController.GetLastSearchResult

            If Not lLastSearchParams Is Nothing Then
                ' Example: a last search over {A} selects A in the type combo; one over {A, B}
                ' selects All.
                If lLastSearchParams.SearchObjTypes.Length <> 1 Then
                    mController.SelectedSubObjType = BExObjectType.All
                Else
                    mController.SelectedSubObjType = lLastSearchParams.SearchObjTypes(0)
                End If
            End If

            ' False when the caller has just displayed the parameters, as mDialogCtrl_StartSearch
            ' does.
            If piUpdateSearchParams Then
                mDialogCtrl.DisplaySearchParams(lLastSearchParams)
            End If

            mDialogCtrl.DisplaySearchResult(lSearchResult)
            mDialogCtrl.SelectFirstItem()
            If piFocusSearchResult Then
                AcceptButton = Me.btnOK
                mDialogCtrl.FocusNodes()
            Else
                AcceptButton = Me.mDialogCtrl.btnStartSearch
                mDialogCtrl.FocusSearchInputField()
            End If
        Else
            mDialogCtrl.EnableSearchView(False)
            RequestFolderNodes(piFolderInfo)

            AcceptButton = Me.btnOK

        End If

        ' Moving focus is best effort; any exception while setting ActiveControl is ignored.
        Try
            Me.ActiveControl = mDialogCtrl
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Builds the accessible name shared by list, view selector and path drop-down: the view
    ''' caption alone at the view root, otherwise caption plus the localized "Folder:" label and
    ''' folder text, followed in both cases by the navigation hint.
    ''' </summary>
    Private Sub UpdateAccessibleFolderDescription()
        Dim lFolderInfo As OSFolderInfo
        Dim lName As String
        Dim lViewName As String


        lFolderInfo = mController.CurrentFolderInfo
        If lFolderInfo Is Nothing Then Return

        lViewName = mController.Views(lFolderInfo.ViewID).Caption
        If mController.ViewPathRoot(lFolderInfo.ViewID) Is lFolderInfo Then
            lName = lViewName
        Else
            lName = lViewName & " " + OSGlobal.TextPool("110", "Folder:") & " " & lFolderInfo.NodeData.Text
        End If
        lName &= OSGlobal.TextPool("111", "Use context menu to navigate")

        mDialogCtrl.mListView.AccessibleName = lName
        mViewSelector.AccessibleName = lName
        mPathDropDown.AccessibleName = lName

    End Sub

    ''' <summary>
    ''' Runs on the UI thread through Invoke. AppStarting marks a running background read, and
    ''' Refresh is re-evaluated because UpdateCommandRefresh disables it while a read is pending.
    ''' </summary>
    Private Sub IndicateAsyncRequest(ByVal piPending As Boolean)
        If piPending Then
            Me.Cursor = Cursors.AppStarting
        Else
            Me.Cursor = Cursors.Default
        End If
        UpdateCommandRefresh()
    End Sub

    ''' <summary>
    ''' Invoked after an asynchronous read; the nodes are taken from the controller's cache, passing
    ''' Nothing as the folder.
    ''' </summary>
    Private Sub UpdateCurrentFolderNodesAsync()
        Dim lNodesTable As OSNodesTable = mController.ReadFolderNodesFromCache(Nothing)
        UpdateCurrentFolderNodes(lNodesTable)
    End Sub

    ''' <summary>
    ''' Shows the nodes with the view's sorting. Open mode selects the first item. Every other mode,
    ''' Refresh included, clears the selection, updates OK, and shows the Display button at the "RO"
    ''' root when nothing is selected.
    ''' </summary>
    Private Sub UpdateCurrentFolderNodes(ByVal piNodes As OSNodesTable)
        mDialogCtrl.DisplayNodes(piNodes)
        mDialogCtrl.UpdateSorting(mController.CurrentView.SortBy, mController.CurrentView.SortOrder)

        If Me.Mode = OSMode.Open Then
            mDialogCtrl.SelectFirstItem()
        Else
            mDialogCtrl.UnselectAllItems()
            UpdateButtons()

            If mController.CurrentFolderInfo.ViewID = "RO" AndAlso _
                    mController.CurrentFolderInfo.IsRoot AndAlso _
                    mController.SelectedNode Is Nothing Then
                btnDisplay.Visible = True
            End If

        End If
    End Sub


    ''' <summary>
    ''' Linear search over the view buttons' Tag values; returns -1 when the view has no button.
    ''' </summary>
    Private Function GetViewIndex(ByVal piViewID As String) As Integer
        For lIndex As Integer = 0 To mViewSelector.GroupViewItems.Count - 1
            If CType(mViewSelector.GroupViewItems.Item(lIndex).Tag, String) = piViewID Then
                Return lIndex
            End If
        Next

        Return -1
    End Function


    ''' <summary>
    ''' Entry point for callers. Clears earlier results, prepares or reuses the controller,
    ''' initialises the form and shows it modally. After ShowDialog returns, a stored exception is
    ''' traced and rethrown; otherwise the caller reads OpenResult or SaveResult.
    ''' </summary>
    Public Sub RunDialog(ByVal pContext As OSContext, _
                          ByVal pParentForm As Form, _
                          ByVal pTechName As String, _
                          ByVal pText As String, _
                          ByVal pDlgTitle As String)

        mOpenResult = Nothing
        mSaveResult = Nothing

        InitController(pContext)
        ' Mono drops the window handle when a modal dialog closes. The refresh after a save
        ' marshals its result through that handle, so the hidden form gets it back first.
        If Not IsHandleCreated Then CreateHandle()
        InitWithoutData(mController, pParentForm, pTechName, pText, pDlgTitle)
        ' Cleared after InitWithoutData, so an exception stored during initialisation is not
        ' rethrown; only those from the modal run are.
        mException = Nothing

        Me.ShowDialog()

        If Not mException Is Nothing Then
            Trace.WriteLine("OSDialogForm caught Exception: " + mException.Message)
            Trace.Flush()
            Throw mException
        End If
    End Sub
End Class
