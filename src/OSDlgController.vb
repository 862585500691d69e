Option Strict On
Option Explicit On

Imports System.Windows.Forms
Imports dramevel.bi.et.common
Imports dramevel.bi.et.common.BExRegistryServices
Imports dramevel.bi.et.common.BExObjects
Imports dramevel.bi.et.common.BExMsg
Imports dramevel.bi.et.communication

Friend NotInheritable Class OSDlgController

    ''' <summary>
    ''' Registry location for the persisted display mode: the value lives under this application
    ''' key, in an entry named from cRegKeyInitialDisplay plus the object type's server string (see
    ''' GetRegKeyInitialDisplay).
    ''' </summary>
    Private Const cRegAppKey As String = "OS70"
    Private Const cRegKeyInitialDisplay As String = "INITIALDISPLAY"

    Private mContext As OSContext

    ''' <summary>
    ''' Views of the context's object type for the context's mode; a view in this list gets a folder
    ''' path only if InitFoldersFromViews admits it.
    ''' </summary>
    Private mViews As OSViewInfoList

    ''' <summary>
    ''' FolderID -&gt; OSFolderInfo for every folder currently on some view path, dummy roots
    ''' included; entries are added alongside path appends and removed by DeletePathAfterPosition,
    ''' so keys must stay unique.
    ''' </summary>
    Private mFolders As Collection
    ''' <summary>
    ''' ViewID -&gt; Collection of OSFolderInfo forming that view's path; item 1 is the dummy root
    ''' and the last item is the deepest expanded folder.
    ''' </summary>
    Private mFolderPaths As Collection
    Private mDataProv As IOSDataProvider
    ''' <summary>
    ''' Holds read folder tables, property lists keyed by the "PR" pseudo view, per-view node data
    ''' and the last search; the Clear*Cache methods drop parts of it so the next read goes back to
    ''' the provider.
    ''' </summary>
    Private mCache As OSNodeCache
    ''' <summary>
    ''' Only grows; it makes each FolderID from CreatePathFolder unique within the controller, which
    ''' mFolders.Add relies on because Collection keys may not repeat.
    ''' </summary>
    Private mFolderCounter As Long

    ''' <summary>
    ''' Nothing when no node is selected; reset whenever the current folder changes.
    ''' </summary>
    Private mSelectedNode As OSNodeData

    ''' <summary>
    ''' All means all selectable subtypes.
    ''' </summary>
    Private mSelectedSubObjType As BExObjectType

    Private mShowProperties As Boolean

    ''' <summary>
    ''' Filled on first use by CommonSearchAttributes and kept for the controller's lifetime.
    ''' </summary>
    Private mCommonSearchAttributes As OSAttributeList

    Private mCurrentFolderInfo As OSFolderInfo

    Private mCurrentDisplay As OSDisplayType

    ''' <summary>
    ''' Changed only through CurrentDisplayWBRoles; the constructor does not assign it, so it holds
    ''' the enum's default value until the setter runs.
    ''' </summary>
    Private mCurrentDisplayWBRoles As OSDisplayType

    Private mExceptions As Exception

    Private mMessageHandler As OSMessageHandler

    ''' <summary>
    ''' Folders whose worker read has started but whose completion callback has not yet run; shared
    ''' between the UI thread and worker threads, so every access is inside SyncLock Me.
    ''' </summary>
    Private mPendingAsyncRequests As Collection

    Public Event PropertiesLoaded(ByVal sender As Object, ByVal e As OSCtrlEventArgsParamsLoaded)
    Public Event DisplayChanged(ByVal sender As Object)
    Public Event SelectedNodeChanged(ByVal sender As Object)
    Public Event SelectedSubObjTypeChanged(ByVal sender As Object)
    Public Event ShowPropertiesChanged(ByVal sender As Object)
    Public Event CurrentViewSortingChanged(ByVal sender As Object)
    Public Event FolderPathsUpdated(ByVal sender As Object)
    Public Event CurrentFolderChanged(ByVal sender As Object)
    Public Event CurrentFolderNodesUpdated(ByVal sender As Object)
    ''' <summary>
    ''' Raised only on the step from no pending worker read to one, and from the last pending read
    ''' to none, so overlapping reads produce a single Started/Finished pair.
    ''' </summary>
    Public Event AsyncReadStarted(ByVal sender As Object)
    Public Event AsyncReadFinished(ByVal sender As Object)
    ''' <summary>
    ''' Bracket each blocking provider call made on the caller's thread: clear history, search, the
    ''' checks, deletes, create and rename.
    ''' </summary>
    Public Event SyncReadStarted(ByVal sender As Object)
    Public Event SyncReadFinished(ByVal sender As Object)


    ''' <summary>
    ''' Construction order matters: type infos are prepared before the views are fetched, views
    ''' before folder paths are built from them, paths before the initial folder is picked from
    ''' mFolders, and the registry entry name for the display mode needs the object type info.
    ''' </summary>
    Sub New(ByVal pContext As OSContext, _
            ByVal piCallbackMessageHandler As OSAsyncMessageHandler, _
            ByVal piCallbackExceptionHandler As OSAsyncExceptionHandler)

        mContext = pContext

        mDataProv = pContext.DataProv

        mMessageHandler = New OSMessageHandler(piCallbackMessageHandler, piCallbackExceptionHandler)


        mCache = New OSNodeCache

        mFolders = New Collection
        mFolderPaths = New Collection

        mFolderCounter = 0

        InitObjTypeInfos(mContext.ObjectType, mContext.SelectableSubObjectTypes)

        mViews = ObjTypeInfo(mContext.ObjectType).Views(mContext.Mode)

        InitFoldersFromViews()

        ' At this point mFolders holds only dummy roots, so InitialFolder picks the history root
        ' if present; it is written to the field directly, bypassing the setter's path trimming
        ' and its CurrentFolderChanged event.
        mCurrentFolderInfo = InitialFolder

        ' A missing or unknown registry value yields TextOnly, see GetInitialDisplay.
        mCurrentDisplay = GetDisplayFromRegistry(mContext.ObjectType)

        mSelectedNode = Nothing

        ' With several selectable subtypes the selection starts at All, which
        ' SelectedSubObjTypeIsAll tests for. Otherwise the service object type is used.
        ' SelectableSubObjectTypes must not be Nothing here.
        If mContext.SelectableSubObjectTypes.Length > 1 Then
            mSelectedSubObjType = BExObjectType.All
        Else
            mSelectedSubObjType = mContext.ObjectType
        End If

        mShowProperties = False

        mPendingAsyncRequests = New Collection

    End Sub


    Private ReadOnly Property EnableFavorites() As Boolean
        Get
            Return mContext.EnableFavorites
        End Get
    End Property

    Private Sub InitObjTypeInfos(ByVal piServiceObjType As BExObjectType, _
                                 ByVal piSubObjTypes As BExObjectType())

        ' Open Dialog OCXes can be used with a service object type (unlikely) or 
        ' a subobject type (IQuery, IQueryview).
        ' In any case, the ObjTypeInfo for every service objtype must be initialized
        ' and bound to the attribute entity.
        ' This can not be done with the context, because lazy initialization is not 
        ' allowed in context classes
        ' For the later created subobjtype object data structures, the ObjTypeInfo
        ' must be initialized here
        ' The results are discarded. The calls are made only so that GetObjTypeInfo prepares
        ' each type.
        mDataProv.GetObjTypeInfo(piServiceObjType)

        ' A Nothing subtype array is accepted here; only the service type is prepared then.
        If piSubObjTypes Is Nothing Then
            Exit Sub
        End If

        For Each lObjType As BExObjectType In piSubObjTypes
            mDataProv.GetObjTypeInfo(lObjType)
        Next

    End Sub


    ' ********************************************************************
    ' *                                                                  *
    ' *  Folder Traversal                                                *
    ' *                                                                  *
    ' ********************************************************************

    '
    ' Current Folder
    '

    Public Property CurrentFolderInfo() As OSFolderInfo
        Get
            Return mCurrentFolderInfo
        End Get
        Set(ByVal pValue As OSFolderInfo)

            Dim lPath As Collection
            Dim lPosInPath As Integer = -1

            ' Reference comparison: assigning the folder that is already current changes nothing,
            ' raises no event and keeps the selection.
            If pValue Is CurrentFolderInfo Then
                Exit Property
            End If

            ' Stored before the path lookup because CurrentView derives the view from
            ' CurrentFolderInfo, so the trimmed path is the one belonging to the new folder's
            ' view.
            mCurrentFolderInfo = pValue

            lPath = Me.ViewPath(CurrentView.ViewID)

            ' Remove any folder from the path that was deeper in the hierarchy
            ' e.g if the user has expanded folder A and then clicked on 
            ' folder B, remove A from the path
            lPosInPath = FindFolderPositionInPath(lPath, CurrentFolderInfo)
            ' The target must already be on its view's path; ExpandFolderNode appends before
            ' assigning, and roots are placed there at construction.
            If lPosInPath = -1 Then
                Throw New OSInternalErrorException("Target Folder not in Path")
            End If
            ' Example: with path root, A, B and the user going back to A (position 2), B leaves
            ' the path and mFolders; choosing the root (position 1) leaves only the root.
            DeletePathAfterPosition(lPath, lPosInPath)

            ' The old selection belonged to the previous folder's list, so it is cleared, which
            ' raises SelectedNodeChanged if anything was selected.
            SelectedNode = Nothing

            RaiseEvent CurrentFolderChanged(Me)

        End Set
    End Property


    '
    ' Display
    '

    Public Property CurrentDisplay() As OSDisplayType
        Get
            Return mCurrentDisplay
        End Get
        Set(ByVal pValue As OSDisplayType)

            ' Only a real change is persisted and announced, so assigning the same value again
            ' does no registry write.
            If pValue <> CurrentDisplay Then
                mCurrentDisplay = pValue
                SaveDisplayToRegistry(pValue, Me.Context.ObjectType)
                RaiseEvent DisplayChanged(Me)
            End If

        End Set
    End Property

    Public Property CurrentDisplayWBRoles() As OSDisplayType
        Get
            Return mCurrentDisplayWBRoles
        End Get
        Set(ByVal pValue As OSDisplayType)
            ' Persisted and announced like CurrentDisplay, through the same SaveDisplayToRegistry
            ' call and the same DisplayChanged event.
            If pValue <> CurrentDisplayWBRoles Then
                mCurrentDisplayWBRoles = pValue
                SaveDisplayToRegistry(pValue, Me.Context.ObjectType)
                RaiseEvent DisplayChanged(Me)
            End If
        End Set
    End Property

    '
    ' Views
    '

    Public ReadOnly Property Views() As OSViewInfoList
        Get
            Return mViews
        End Get
    End Property

    ''' <summary>
    ''' Looks the view up by ID in the view list; an unknown ID behaves as OSViewInfoList.Item does.
    ''' </summary>
    Public ReadOnly Property Views(ByVal pViewID As String) As OSViewInfo
        Get
            Return mViews.Item(pViewID)
        End Get
    End Property


    '
    ' Folder Path
    '

    Public ReadOnly Property FolderPaths() As Collection
        Get
            Return mFolderPaths
        End Get
    End Property

    ' ViewID -> Path
    Public ReadOnly Property ViewPath(ByVal piViewID As String) As Collection
        Get
            ' Indexing a Visual Basic Collection with a key it lacks throws, so this only works
            ' for views that got a path in InitFoldersFromViews.
            Return CType(mFolderPaths(piViewID), Collection)
        End Get
    End Property

    Public ReadOnly Property SearchFolderInfo() As OSFolderInfo
        Get
            ' Search results hang off the dummy root of the "SE" view, the first item of its path
            ' rather than the deepest folder.
            Return Me.ViewPathRoot("SE")
        End Get
    End Property


    ' ViewID -> Folder info or Nothing
    Public ReadOnly Property ViewPathLeaf(ByVal piViewID As String) As OSFolderInfo
        Get
            Dim lPath As Collection

            lPath = ViewPath(piViewID)

            If lPath Is Nothing OrElse lPath.Count = 0 Then
                Return Nothing
            Else
                ' Collection indices start at 1, so Count addresses the deepest folder on the
                ' path.
                Return CType(lPath.Item(lPath.Count), OSFolderInfo)
            End If
        End Get
    End Property

    ' ViewID -> Folder info or Nothing
    Public ReadOnly Property ViewPathRoot(ByVal piViewID As String) As OSFolderInfo
        Get
            Dim lPath As Collection

            lPath = ViewPath(piViewID)

            If lPath Is Nothing OrElse lPath.Count = 0 Then
                Return Nothing
            Else
                Return CType(lPath.Item(1), OSFolderInfo)
            End If
        End Get
    End Property

    ' Returns the folder info for the given folder id
    ' or Nothing if the folder cannot be found
    Public ReadOnly Property FolderInfos(ByVal pFolderID As String) As OSFolderInfo
        Get
            ' A missing key makes the Collection lookup fail; On Error Resume Next swallows that
            ' and the property returns its default, Nothing.
            On Error Resume Next
            Return CType(mFolders(pFolderID), OSFolderInfo)
            On Error GoTo 0
        End Get
    End Property

    Public ReadOnly Property ParentFolderInfo(ByVal piFolderInfo As OSFolderInfo) As OSFolderInfo
        Get
            Dim lPath As Collection
            Dim lFolderInfo As OSFolderInfo
            Dim lParentFolderInfo As OSFolderInfo
            Dim lFound As Boolean

            lPath = ViewPath(piFolderInfo.ViewID)

            If lPath Is Nothing Then
                ' Internal Error
                Return Nothing
            End If

            lParentFolderInfo = Nothing

            ' Walks the path from the root keeping the previous item; when the target is found,
            ' that item is its parent, so the root's parent is Nothing. Example: path root, A, B
            ' asked for B yields A.
            For Each lFolderInfo In lPath
                If lFolderInfo Is piFolderInfo Then
                    lFound = True
                    Exit For
                End If
                lParentFolderInfo = lFolderInfo
            Next

            ' A folder that is not on its view's path also yields Nothing.
            If lFound Then
                Return lParentFolderInfo
            Else
                Return Nothing
            End If

        End Get
    End Property

    '
    ' Expanding Folders
    '

    Public Sub ExpandFolderNode(ByVal piFolderNode As OSNodeData)

        Dim lPath As Collection
        Dim lViewID As String
        Dim lNewFolderInfo As OSFolderInfo

        ' The new folder always joins the path of the current view.
        lViewID = CurrentView.ViewID

        lPath = ViewPath(lViewID)

        lNewFolderInfo = CreatePathFolder(lViewID, piFolderNode)

        ' Path append and mFolders registration must come before assigning CurrentFolderInfo,
        ' whose setter throws for a folder not on the path; the assignment then trims nothing
        ' because the new folder is the last item.
        lPath.Add(lNewFolderInfo)
        mFolders.Add(lNewFolderInfo, lNewFolderInfo.FolderID)

        CurrentFolderInfo = lNewFolderInfo

    End Sub

    '
    ' Clear History
    '

    Public ReadOnly Property SupportsClearHistory() As Boolean
        Get
            ' Asks the connection whether the server version meets the given version string;
            ' ClearHistory returns False without any server call when it does not.
            Return CommunicationFactory.SAPConnection.CheckServerVersion("70013")
        End Get
    End Property

    Public Function ClearHistory(ByRef peMsgList As BExMessages) As Boolean

        Dim lRetVal As Boolean

        If Not SupportsClearHistory Then
            Return False
        End If

        lRetVal = False

        RaiseEvent SyncReadStarted(Me)
        ' History is cleared for every selectable subtype, or for the service object type alone
        ' when the context lists no subtypes.
        If mContext.SelectableSubObjectTypes IsNot Nothing AndAlso _
           mContext.SelectableSubObjectTypes.Length > 0 Then
            lRetVal = mDataProv.ClearHistory(mContext.SelectableSubObjectTypes, peMsgList)
        Else
            lRetVal = mDataProv.ClearHistory(New BExObjectType() {mContext.ObjectType}, peMsgList)
        End If
        RaiseEvent SyncReadFinished(Me)

        Return lRetVal
    End Function

    '
    ' ObjTypes
    '

    Public ReadOnly Property CurrentView() As OSViewInfo
        Get
            ' Derived from the current folder on each call; there is no separate current-view
            ' field, so changing CurrentFolderInfo is what switches views.
            Return Views(CurrentFolderInfo.ViewID)
        End Get
    End Property

    Public ReadOnly Property ObjTypeInfo() As OSObjTypeInfo
        Get
            Return mDataProv.GetObjTypeInfo(mContext.ObjectType)
        End Get
    End Property

    Public ReadOnly Property ObjTypeInfo(ByVal piObjType As BExObjectType) As OSObjTypeInfo
        Get
            Return mDataProv.GetObjTypeInfo(piObjType)
        End Get
    End Property

    '
    ' Favorites
    '
    ReadOnly Property HasFavoritesView() As Boolean
        Get
            ' With favorites disabled the view counts as absent even when the view list contains
            ' "FA", matching InitFoldersFromViews, which then builds no "FA" path.
            If Not EnableFavorites Then
                Return False
            End If
            For Each lView As OSViewInfo In mViews
                If lView.ViewID = "FA" Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property

    '
    ' Roles
    '
    ReadOnly Property HasRolesView() As Boolean
        Get
            ' Scans the view list; unlike HasFavoritesView it applies no extra switch.
            For Each lView As OSViewInfo In mViews
                If lView.ViewID = "RO" Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property

    '
    ' Context
    '

    Public ReadOnly Property Context() As OSContext
        Get
            Return mContext
        End Get
    End Property


    ' ********************************************************************
    ' *                                                                  *
    ' *  Invalidate Caches                                               *
    ' *                                                                  *
    ' ********************************************************************

    Public Sub ClearFavoritesCache()

        Dim lPathForFavorites As Collection

        ' Without a favorites view there is no "FA" path to trim, and ViewPath("FA") would throw.
        If Not HasFavoritesView Then
            Exit Sub
        End If

        ' Remove the nodes from the node cache
        mCache.ClearViewData("FA")

        '  Make sure that all dynamically created folders are deleted from the path
        lPathForFavorites = Me.ViewPath("FA")
        ' Keeps only the dummy root: every folder expanded under favorites leaves the path and
        ' mFolders, since its cached contents were just discarded.
        Me.DeletePathAfterPosition(lPathForFavorites, 1)

        If CurrentView.ViewID = "FA" Then
            ' Current Folder is Favorites View - so leave to the root folder and
            ' deselect all nodes
            CurrentFolderInfo = Me.ViewPathRoot("FA")
            ' The explicit clear covers a current folder that was already the favorites root: the
            ' setter then exits early and would neither clear the selection nor raise
            ' CurrentFolderChanged.
            SelectedNode = Nothing
        Else
            ' Folders that were selected previously have been deleted 
            ' for the Favorites view
            RaiseEvent FolderPathsUpdated(Me)
        End If

    End Sub

    Public Sub ClearHistoryCache()
        ' Only node tables cached for the "HI" view are dropped; the history path stays as it is.
        mCache.ClearViewData("HI")
    End Sub

    Public Sub DeleteNodeFromSearchResult(ByVal piNode As OSNodeData)
        ' Before any successful search there is no stored result to remove from.
        If mCache.LastSearchResult IsNot Nothing Then
            mCache.LastSearchResult.Remove(piNode)
        End If
    End Sub

    Public Sub ClearCurrentViewCache()
        ' Drops cached tables of the view the current folder belongs to, so the next read of any
        ' of its folders goes back to the provider.
        mCache.ClearViewData(CurrentView.ViewID)
    End Sub

    '
    ' Reading Properties
    '

    Public Sub ReadCurrentProperties()
        ' SelectedNode may be Nothing; GetAndDisplayProperties then reports empty property lists.
        If mShowProperties Then
            GetAndDisplayProperties(SelectedNode)
        End If
    End Sub

    '
    ' Read Folder Nodes
    ' The Nodes are stored in an OSNodesTable
    ' The first entry in each table must be the OSNodesInfo entry for the 
    ' selected folder
    ' The others are the child folders and objects of the selected folder
    ' getting these nodes may be an sync or an async process, depending on the 
    ' folder implementation
    '

    Public Function ReadFolderNodesFromCache(Optional ByVal piFolderInfo As OSFolderInfo = Nothing) As OSNodesTable
        Dim lFolderInfo As OSFolderInfo
        Dim lIParams As OSGetNodesIParams
        Dim lEntry As OSGetNodesEParams

        If piFolderInfo Is Nothing Then
            lFolderInfo = CurrentFolderInfo
        Else
            lFolderInfo = piFolderInfo
        End If

        ' The request parameters are the cache key, and ReadFolderNodes stores under parameters
        ' built by the same function, so both match; Nothing means the folder has not been read
        ' yet or its view cache was cleared.
        lIParams = GetFolderReadParams(lFolderInfo)

        lEntry = mCache.GetEntry(lIParams)
        If lEntry Is Nothing Then
            Return Nothing
        Else
            Return lEntry.NodesTable
        End If

    End Function

    Public Sub StartReadFolderNodes(Optional ByVal piFolderInfo As OSFolderInfo = Nothing)

        Dim lFolderInfo As OSFolderInfo
        Dim lIsNewRequest, lIsFirstRequest As Boolean
        Dim lCall As OSCallReadFolderNodes
        Dim lAsync As OSRequestFolderNodes

        If piFolderInfo Is Nothing Then
            lFolderInfo = CurrentFolderInfo
        Else
            lFolderInfo = piFolderInfo
        End If

        ' Check if async read has already been started
        RegisterRequestFolderNodes(lFolderInfo, lIsNewRequest, lIsFirstRequest)

        ' A folder already pending is not read twice; the running read's callback will still
        ' announce the result.
        If lIsNewRequest Then
            ' AsyncReadStarted fires only when this request is the first pending one.
            If lIsFirstRequest Then
                RaiseEvent AsyncReadStarted(Me)
            End If
            ' ReadFolderNodes runs on a thread pool thread through the delegate's BeginInvoke, and
            ' EndReadFolderNodes is called from the completion callback on a worker thread, not
            ' the caller's thread.
            lCall = AddressOf ReadFolderNodes
            lAsync = New OSRequestFolderNodes(lCall, lFolderInfo, AddressOf EndReadFolderNodes)
            lAsync.ExecuteAsync()
        End If

    End Sub

    Public Sub EndReadFolderNodes(ByVal piFolderInfo As OSFolderInfo)

        Dim lIsLastRequest As Boolean

        ' Reference test: if the user moved to another folder meanwhile, the nodes stay cached and
        ' no update is announced; handlers of these events run on the worker thread.
        If piFolderInfo Is CurrentFolderInfo Then
            ' Notify the view only if the folder is still current
            RaiseEvent CurrentFolderNodesUpdated(Me)
        End If

        UnregisterRequestFolderNodes(piFolderInfo, lIsLastRequest)

        ' AsyncReadFinished fires once the pending list is empty, pairing with the
        ' AsyncReadStarted of the first request.
        If lIsLastRequest Then
            RaiseEvent AsyncReadFinished(Me)
        End If

    End Sub

    Public ReadOnly Property CanNotHandleTransportPopups() As Boolean
        Get
            Return mDataProv.CanNotHandleTransportPopups
        End Get
    End Property

    Private Function ReadFolderNodes(ByVal piFolderInfo As OSFolderInfo) As OSNodesTable

        Dim lIParams As OSGetNodesIParams
        Dim lEParams As OSGetNodesEParams
        Dim lViewNodeData As OSNodeData
        Dim lMessages As BExMessages
        ' Taken before GetNodes, so the selectable-folder check below uses the node as it was
        ' before UpdateViewNodeData can replace a root's NodeData.
        Dim lFolderNodeData As OSNodeData = piFolderInfo.NodeData

        lIParams = GetFolderReadParams(piFolderInfo)
        lEParams = Nothing
        lViewNodeData = Nothing
        lMessages = Nothing

        ' The lock object is reached through OSGlobal rather than this instance, so reads from
        ' several controllers and threads reach the provider one at a time; the cache updates
        ' below happen under the same lock.
        SyncLock OSGlobal.ConnectionSync
            Try
                mDataProv.GetNodes(lIParams, lEParams, lViewNodeData, lMessages)
            Catch ex As Exception
                ' Messages gathered before the failure are still forwarded, then the exception
                ' goes to the exception callback instead of propagating on the worker thread.
                mMessageHandler.AddMessages(lMessages, True)
                mMessageHandler.HandleException(ex)
                ' Nothing was read: the folder's nodes stay uncached and the callback still ends
                ' the request.
                Return Nothing
            End Try
            ' Passing True flushes them at once to the message callback, on the worker thread when
            ' the read was started asynchronously.
            mMessageHandler.AddMessages(lMessages, True)

            ' When the provider sends node data for the view itself, it replaces the view root's
            ' node data.
            If lViewNodeData IsNot Nothing Then
                UpdateViewNodeData(lIParams.ViewID, lViewNodeData)
            End If

            ' A folder whose object type is one of the selectable subtypes can itself be picked: a
            ' leaf copy of it goes to the top of its own contents, unless the provider's table
            ' already starts with one.
            If NodeIsSelectableFolderObjectType(lFolderNodeData) AndAlso _
               Not ContainsSelectableFolderAsLeaf(lEParams.NodesTable, lFolderNodeData) Then
                AddSelectableFolderAsLeaf(lFolderNodeData, lEParams.NodesTable)
            End If

            ' The table handed back comes from the entry AddAllNodes returns, not from the
            ' provider's original parameters.
            lEParams = mCache.AddAllNodes(lIParams, lEParams.NodesTable)
        End SyncLock

        Return lEParams.NodesTable

    End Function

    ' ********************************************************************
    ' *                                                                  *
    ' *  Search                                                          *
    ' *                                                                  *
    ' ********************************************************************

    Public Function SearchNodes(ByVal piSearchParams As OSSearchParams, ByRef peMsgList As BExMessages) As OSNodesTable

        Dim lSearchRes As OSNodesTable

        lSearchRes = Nothing

        ' Checked before SyncReadStarted, so a call without parameters raises no start or finish
        ' events.
        If piSearchParams Is Nothing Then
            Throw New OSInternalErrorException("FindObjects: Search parameters expected")
        End If

        RaiseEvent SyncReadStarted(Me)

        lSearchRes = mDataProv.SearchNodes(piSearchParams, peMsgList)

        ' A Nothing result leaves the previous search parameters and result in place for
        ' GetLastSearchParams and GetLastSearchResult.
        If lSearchRes IsNot Nothing Then
            mCache.LastSearchParams = piSearchParams
            mCache.LastSearchResult = lSearchRes
        End If

        RaiseEvent SyncReadFinished(Me)

        Return lSearchRes

    End Function


    ' ********************************************************************
    ' *                                                                  *
    ' *  Check                                                           *
    ' *                                                                  *
    ' ********************************************************************

    Public Function CheckSave(ByVal piObjType As BExObjectType, _
                              ByVal piObjKey As String, _
                              ByVal piObjTechName As String, _
                              ByRef peMessageList As BExMessages) As OSCheckResult

        ' With neither key nor technical name there is nothing on the server to check, so a fully
        ' positive result is built locally: no provider call, no SyncRead events, an empty
        ' where-used list.
        If piObjKey = "" AndAlso piObjTechName = "" Then
            Dim lExistingCheck As New OSCheckResult
            lExistingCheck.OverallOK = True
            lExistingCheck.TechNameOK = True
            lExistingCheck.Authorized = True
            lExistingCheck.ObjExists = False
            lExistingCheck.ObjLockedByUser = False
            lExistingCheck.LockUser = ""
            lExistingCheck.WhereUsedList = New OSWhereUsedList
            Return lExistingCheck
        End If

        Dim lCheckResult As OSCheckResult

        RaiseEvent SyncReadStarted(Me)
        lCheckResult = mDataProv.CheckSaveObject(piObjType, piObjKey, piObjTechName, peMessageList)
        RaiseEvent SyncReadFinished(Me)

        Return lCheckResult

    End Function

    Public Function CheckDeleteObject(ByVal piObjType As BExObjectType, _
                                      ByVal piObjKey As String, _
                                      ByVal piObjTechName As String, _
                                      ByRef peMessageList As BExMessages) As OSCheckResult

        Dim lCheckResult As OSCheckResult

        RaiseEvent SyncReadStarted(Me)
        lCheckResult = mDataProv.CheckDeleteObject(piObjType, piObjKey, piObjTechName, peMessageList)
        RaiseEvent SyncReadFinished(Me)

        Return lCheckResult

    End Function

    Public Function CheckOverwrite(ByVal piObjType As BExObjectType, _
                                   ByVal piObjKey As String, _
                                   ByVal piObjTechName As String, _
                                   ByRef peMessages As BExMessages) As OSCheckResult

        Dim lCheckResult As OSCheckResult

        RaiseEvent SyncReadStarted(Me)

        ' The save check decides first; if it fails on authorization, on the user's own lock or
        ' overall, its result is returned and no delete check runs.
        lCheckResult = mDataProv.CheckSaveObject(piObjType, piObjKey, piObjTechName, peMessages)

        If Not lCheckResult.Authorized OrElse lCheckResult.ObjLockedByUser OrElse Not lCheckResult.OverallOK Then
            RaiseEvent SyncReadFinished(Me)
            Return lCheckResult
        End If

        ' Otherwise the delete check's result replaces the save result; messages from both checks
        ' go into the same list.
        lCheckResult = mDataProv.CheckDeleteObject(piObjType, piObjKey, piObjTechName, peMessages)

        RaiseEvent SyncReadFinished(Me)
        Return lCheckResult

    End Function

    Public Function TextExistsInCurrentView(ByVal piObjText As String) As Boolean

        Dim lNodes As OSNodesTable

        ' Goes straight to the provider on the caller's thread instead of the cache, so each call
        ' costs a server read and refreshes the current folder's cached table; Nothing after a
        ' failure counts as no match.
        lNodes = ReadFolderNodes(CurrentFolderInfo)

        If lNodes Is Nothing Then
            Return False
        End If

        ' Compares against the Text of every node in the table, child folders included.
        For Each lNodeData As OSNodeData In lNodes
            If lNodeData.Text = piObjText Then
                Return True
            End If
        Next

        Return False

    End Function


    ' ********************************************************************
    ' *                                                                  *
    ' *  Search falls back if opening requires update                    *
    ' *                                                                  *
    ' ********************************************************************

    Public Function GetLastSearchParams() As OSSearchParams
        Return mCache.LastSearchParams
    End Function

    Public Function GetLastSearchResult() As OSNodesTable
        Return mCache.LastSearchResult
    End Function

    Public Function PostProcessOpen(ByVal pNodeData As OSNodeData, _
                                    ByRef peMessages As BExMessages) As Boolean
        If pNodeData Is Nothing Then
            Throw New OSInternalErrorException("PostProcessOpen: Selected Node is nothing")
        End If

        ' The node's object type and internal key identify the history entry the provider updates.
        Return mDataProv.UpdateHistoryEntry(pNodeData.ObjType, pNodeData.ObjKeyInt, peMessages)
    End Function


    ' ********************************************************************
    ' *                                                                  *
    ' *  Delete Objects/Folders                                          *
    ' *                                                                  *
    ' ********************************************************************

    Public Function DeleteFolder(ByVal piSelectedNode As OSNodeData, _
                                 ByRef peMsgList As BExMessages) As OSDeleteResult

        Dim lRetVal As OSDeleteResult
        Dim lViewID As String

        ' Only folder nodes are accepted; the server addresses them by the current view and the
        ' node's RoleKey.
        If piSelectedNode Is Nothing OrElse Not piSelectedNode.IsFolder Then
            Throw New OSInternalErrorException("Delete Folder: Folder expected")
        End If

        lViewID = CurrentFolderInfo.ViewID

        RaiseEvent SyncReadStarted(Me)
        lRetVal = mDataProv.DeleteFolder(lViewID, piSelectedNode.RoleKey, peMsgList)
        RaiseEvent SyncReadFinished(Me)

        ' On success the node is removed from the current folder's cached table, so the node has
        ' to be a child of the current folder for the cache to match the server.
        If lRetVal.Deleted Then
            Me.DeleteFromCache(CurrentFolderInfo, piSelectedNode)
        End If

        Return lRetVal
    End Function

    Public Function DeleteReference(ByVal piSelectedNode As OSNodeData, _
                                    ByRef peMsgList As BExMessages) As OSDeleteResult

        Dim lRetVal As OSDeleteResult
        Dim lViewID As String

        lViewID = CurrentFolderInfo.ViewID

        If piSelectedNode Is Nothing OrElse piSelectedNode.IsFolder Then
            Throw New OSInternalErrorException("Delete Folder Entry: Object expected")
        End If

        RaiseEvent SyncReadStarted(Me)
        ' In the history view a reference is a history entry: it is deleted directly and a check
        ' result is built from the outcome, with OverallOK mirroring whether the deletion
        ' happened.
        If lViewID = "HI" Then
            lRetVal = New OSDeleteResult
            lRetVal.Deleted = mDataProv.DeleteHistoryEntry(piSelectedNode.ObjType, _
                                                           piSelectedNode.ObjKeyInt, _
                                                           peMsgList)
            With lRetVal.CheckResult
                .ObjExists = True
                .TechNameOK = True
                .ObjLockedByUser = False
                .Authorized = True
                .OverallOK = lRetVal.Deleted
            End With
        Else
            ' Other views remove the folder entry addressed by the view, the object's internal key
            ' and the node's role key.
            lRetVal = mDataProv.DeleteFolderEntry(lViewID, _
                                                  piSelectedNode.ObjKeyInt, _
                                                  piSelectedNode.RoleKey, _
                                                  peMsgList)
        End If
        RaiseEvent SyncReadFinished(Me)

        If lRetVal.Deleted Then
            Me.DeleteFromCache(CurrentFolderInfo, piSelectedNode)
        End If

        Return lRetVal
    End Function

    Public Function DeleteObject(ByVal piSelectedNode As OSNodeData, _
                                 ByVal piCanDeleteIfLockedByThisUser As Boolean, _
                                 ByVal piCanDeleteIfUsed As Boolean, _
                                 ByRef peMsgList As BExMessages) As OSDeleteResult

        Dim lRetVal As OSDeleteResult

        If piSelectedNode Is Nothing OrElse piSelectedNode.IsFolder Then
            Throw New OSInternalErrorException("Delete Object: Object expected")
        End If

        RaiseEvent SyncReadStarted(Me)

        ' The two flags are passed through unchanged; whether a locked or used object is deleted
        ' is up to the provider.
        lRetVal = mDataProv.DeleteObject(piSelectedNode.ObjType, _
                                          piSelectedNode.ObjKeyInt, _
                                          piSelectedNode.TechName, _
                                          piCanDeleteIfLockedByThisUser, _
                                          piCanDeleteIfUsed, _
                                          peMsgList)
        RaiseEvent SyncReadFinished(Me)

        If lRetVal.Deleted Then
            Me.DeleteFromCache(CurrentFolderInfo, piSelectedNode)
        End If

        Return lRetVal
    End Function


    ' *******************************************************************************
    ' *                                                                             *
    ' *  Create Folders                                                             *
    ' *                                                                             *
    ' *******************************************************************************

    Public Function CreateSubFolder(ByVal piName As String, ByRef peMsgList As BExMessages) As OSNodeData

        Dim lNodeData As OSNodeData
        Dim lParentNodeData As OSNodeData
        Dim lViewID As String

        ' The new folder goes under the current folder, whose RoleKey addresses the parent on the
        ' server.
        lViewID = CurrentFolderInfo.ViewID
        lParentNodeData = CurrentFolderInfo.NodeData

        RaiseEvent SyncReadStarted(Me)
        lNodeData = mDataProv.CreateFolder(lViewID, lParentNodeData.RoleKey, piName, peMsgList)
        RaiseEvent SyncReadFinished(Me)

        ' A Nothing result means creation failed; details are in peMsgList and the cache is
        ' untouched.
        If lNodeData IsNot Nothing Then
            ' Folder was successfully created
            With lNodeData
                .ParentID = lParentNodeData.NodeID
            End With

            ' Inserting into the parent's cached table lets the next ReadFolderNodesFromCache show
            ' the folder without a server read.
            AddToCache(lParentNodeData, lNodeData)
        End If

        Return lNodeData

    End Function


    ' *******************************************************************************
    ' *                                                                             *
    ' *  Rename Folder                                                              *
    ' *                                                                             *
    ' *******************************************************************************

    Public Function RenameFolder(ByVal piNode As OSNodeData, _
                                 ByVal piNewName As String, _
                                 ByRef peMsgList As BExMessages) As Boolean

        Dim lViewID As String
        Dim lRetVal As Boolean

        lViewID = CurrentFolderInfo.ViewID

        RaiseEvent SyncReadStarted(Me)
        lRetVal = mDataProv.RenameFolder(lViewID, piNode.RoleKey, piNewName, peMsgList)
        RaiseEvent SyncReadFinished(Me)

        ' Only the given node object's Text changes locally; no cache entry is rebuilt.
        If lRetVal Then
            piNode.Text = piNewName
        End If

        Return lRetVal
    End Function


    ' ********************************************************************
    ' *                                                                  *
    ' *  Selected Node                                                   *
    ' *                                                                  *
    ' ********************************************************************

    ' List Selection
    Public Property SelectedNode() As OSNodeData
        Get
            Return mSelectedNode
        End Get
        Set(ByVal Value As OSNodeData)

            ' Reference comparison; reselecting the same node raises no event.
            If SelectedNode Is Value Then
                Exit Property
            End If

            mSelectedNode = Value

            RaiseEvent SelectedNodeChanged(Me)

        End Set
    End Property


    ' ********************************************************************
    ' *                                                                  *
    ' *  Selected Subobject Type                                         *
    ' *                                                                  *
    ' ********************************************************************
    ' Class Selection
    Public Property SelectedSubObjType() As BExObjectType
        Get
            Return mSelectedSubObjType
        End Get
        Set(ByVal Value As BExObjectType)

            ' Enum value comparison, so selecting the current subtype again raises nothing.
            If Value = SelectedSubObjType Then
                Exit Property
            End If
            mSelectedSubObjType = Value

            RaiseEvent SelectedSubObjTypeChanged(Me)

        End Set

    End Property

    Public ReadOnly Property SelectedSubObjTypeIsAll() As Boolean
        Get
            ' True only for the All marker, which the constructor sets when several subtypes are
            ' selectable.
            Return SelectedSubObjType = BExObjectType.All
        End Get
    End Property

    ' ********************************************************************
    ' *                                                                  *
    ' *  Search Attributes                                               *
    ' *                                                                  *
    ' ********************************************************************
    Public ReadOnly Property CurrentSearchAttributes() As OSAttributeList
        Get
            Dim lObjType As BExObjectType

            lObjType = SelectedSubObjType

            ' With All selected, the search uses only the attributes common to every
            ' selectable subtype.
            If lObjType = BExObjectType.All Then
                Return CommonSearchAttributes
            Else
                ' A concrete subtype gets its own attribute list from the provider's type info;
                ' the cached common list serves only All.
                Return Me.ObjTypeInfo(lObjType).SearchAttributes
            End If
        End Get
    End Property


    '
    ' Properties
    '
    Public Property ShowProperties() As Boolean
        Get
            Return mShowProperties
        End Get
        Set(ByVal Value As Boolean)
            If mShowProperties = Value Then
                Exit Property
            End If

            mShowProperties = Value
            RaiseEvent ShowPropertiesChanged(Me)

            ' Switching on reads and announces the current selection's properties at once;
            ' switching off only raises ShowPropertiesChanged.
            If mShowProperties Then
                ReadCurrentProperties()
            End If
        End Set
    End Property

    Public Sub ChangeCurrentViewSorting(ByVal piSortBy As OSNodeDataComponent, _
                                        ByVal piSortOrder As SortOrder)
        ' CurrentView resolves to the OSViewInfo held in mViews, so the sort settings are written
        ' into that shared object and stay with the view when the user leaves and returns.
        If CurrentView.SortBy <> piSortBy OrElse CurrentView.SortOrder <> piSortOrder Then
            CurrentView.SortBy = piSortBy
            CurrentView.SortOrder = piSortOrder
            RaiseEvent CurrentViewSortingChanged(Me)
        End If
    End Sub

    ' ********************************************************************
    ' *                                                                  *
    ' *  PRIVATE STUFF                                                   *
    ' *                                                                  *
    ' ********************************************************************

    Private Sub New()
    End Sub

    Private Function GetFolderReadParams(ByVal piFolder As OSFolderInfo) As OSGetNodesIParams

        Dim lIParams As OSGetNodesIParams

        ' These parameters are the cache key for a folder's contents: context, view ID and the
        ' folder's node ID, which is String.Empty for a dummy root.
        lIParams = New OSGetNodesIParams(mContext, _
                                         piFolder.ViewID, _
                                         piFolder.NodeData.NodeID)

        ' ReadFolderNodes, ReadFolderNodesFromCache and DeleteFromCache all build their parameters
        ' here, so they address the same cache entry for a folder.
        lIParams.SelectableSubObjectTypes = mContext.SelectableSubObjectTypes

        Return lIParams

    End Function


    ' ********************************************************************
    ' *                                                                  *
    ' *  Search Attributes                                               *
    ' *                                                                  *
    ' ********************************************************************
    Private ReadOnly Property CommonSearchAttributes() As OSAttributeList
        Get
            ' Built on first use and reused on every later call.
            If mCommonSearchAttributes Is Nothing Then
                mCommonSearchAttributes = CreateCommonSearchAttributes()
            End If
            Return mCommonSearchAttributes
        End Get
    End Property

    Private Function CreateCommonSearchAttributes() As OSAttributeList

        Dim lCommonAttrs As OSAttributeList
        Dim lObjTypeInfo As OSObjTypeInfo
        Dim lAttr1Present As Boolean
        Dim i As Integer

        lCommonAttrs = New OSAttributeList

        ' No selectable subtypes gives an empty list; with exactly one, the inner loop below runs
        ' zero times and all of that type's attributes are kept.
        If mContext.SelectableSubObjectTypes.Length <= 0 Then
            Return lCommonAttrs
        End If

        ' The first subtype's attributes are the candidates, so the result keeps their order.
        ' Example: first type x, y, z, second y, z, third z, x gives z only.
        lObjTypeInfo = Me.ObjTypeInfo(mContext.SelectableSubObjectTypes(0))

        For Each lAttr1 As OSAttribute In lObjTypeInfo.SearchAttributes
            Dim lObjTypeInfo2 As OSObjTypeInfo

            lAttr1Present = True
            ' Check if all other classes have a similar search attribute
            For i = 1 To mContext.SelectableSubObjectTypes.Length - 1
                Dim lAttr2Found As Boolean

                lObjTypeInfo2 = Me.ObjTypeInfo(mContext.SelectableSubObjectTypes(i))

                lAttr2Found = False
                For Each lAttr2 As OSAttribute In lObjTypeInfo2.SearchAttributes
                    ' Equality is decided by OSAttribute.IsEqual, not by reference; one match per
                    ' subtype suffices.
                    If lAttr1.IsEqual(lAttr2) Then
                        lAttr2Found = True
                        Exit For
                    End If
                Next
                If Not lAttr2Found Then
                    lAttr1Present = False
                    Exit For
                End If
            Next

            If lAttr1Present Then
                lCommonAttrs.Add(lAttr1)
            End If
        Next

        Return lCommonAttrs

    End Function


    ' ********************************************************************
    ' *                                                                  *
    ' *  Folder Path                                                     *
    ' *                                                                  *
    ' ********************************************************************

    Private Function FindFolderPositionInPath(ByVal piPath As Collection, _
                                              ByVal piFolderInfo As OSFolderInfo) As Integer

        Dim i As Integer

        ' Positions are 1-based and compared by reference; -1 means absent.
        For i = 1 To piPath.Count
            If CType(piPath(i), OSFolderInfo) Is piFolderInfo Then
                Return i
            End If
        Next i

        Return -1
    End Function

    Private Sub DeletePathAfterPosition(ByVal pPath As Collection, ByVal pPos As Integer)

        Dim i As Integer
        Dim lFolderInfo As OSFolderInfo

        ' Removes from the end pPath.Count - pPos times. Example: 4 items and pPos 2 removes items
        ' 4 then 3; pPos at or beyond Count removes nothing. Each removed folder also leaves
        ' mFolders, so FolderInfos no longer finds it.
        For i = 1 To pPath.Count - pPos
            lFolderInfo = CType(pPath(pPath.Count), OSFolderInfo)
            mFolders.Remove(lFolderInfo.FolderID)
            pPath.Remove(pPath.Count)
        Next

    End Sub

    Private Sub GetAndDisplayProperties(ByVal piNodeData As OSNodeData)

        Dim lIParams As OSGetNodesIParams
        Dim lEParams As OSGetNodesEParams
        Dim lMessages As BExMessages = Nothing
        Dim lGeneralProps As New OSParameterList
        Dim lObjTypeInfo As OSObjTypeInfo
        Dim lCustomProps As OSParameterList = Nothing
        Dim lStr As String

        ' Folders and an empty selection get no properties: both lists stay empty, but the event
        ' is still raised so the UI can clear its display.
        If piNodeData IsNot Nothing AndAlso _
           Not piNodeData.IsFolder Then
            '
            ' If node is an object, add some standard parameters
            ' which are displayed in every folder in the properties.  That means, that these 
            ' properties must not stored in the cache over folders
            '
            lObjTypeInfo = ObjTypeInfo(piNodeData.ObjType)

            lStr = OSGlobal.TextPool("069", "Type")
            lGeneralProps.Add(New OSParameter("#OBJ_TYPE", _
                              lStr, _
                              OSSearchAttrType.StringVal, _
                              lObjTypeInfo.ObjTypeText))

            lStr = OSGlobal.TextPool("002", "Description")
            lGeneralProps.Add(New OSParameter("#OBJ_TEXT", _
                               lStr, _
                               OSSearchAttrType.StringVal, _
                               piNodeData.Text))

            ' Objects with a technical name show it; the others show their internal key instead.
            If lObjTypeInfo.HasTechName Then
                lStr = OSGlobal.TextPool("003", "Technical Name")
                lGeneralProps.Add(New OSParameter("#OBJ_TECHNAME", _
                                   lStr, _
                                   OSSearchAttrType.StringVal, _
                                   piNodeData.TechName))
            Else
                lStr = OSGlobal.TextPool("088", "Key")
                lGeneralProps.Add(New OSParameter("#OBJ_KEY", _
                                    lStr, _
                                    OSSearchAttrType.StringVal, _
                                    piNodeData.ObjKeyInt))
            End If
            '
            ' Read additional custom properties
            '
            If lObjTypeInfo.HasProperties Then
                ' "PR" only separates property entries from folder entries in the cache; the entry
                ' is keyed by the node.
                lIParams = New OSGetNodesIParams(mContext, _
                                                 "PR", _
                                                 piNodeData)

                lEParams = mCache.GetEntry(lIParams)

                ' Properties are fetched once per object and then served from the cache until it
                ' is cleared; messages from the fetch travel in the event arguments rather than
                ' through the message handler.
                If lEParams Is Nothing Then
                    lEParams = New OSGetNodesEParams
                    lEParams.Properties = mDataProv.GetProperties(lIParams.ObjectType, lIParams.ObjectKey, lMessages)
                    lEParams = FillCacheWithProperties(lIParams, lEParams.Properties)
                End If

                lCustomProps = lEParams.Properties
            End If
        End If

        If lCustomProps Is Nothing Then
            lCustomProps = New OSParameterList
        End If

        ' No selection is reported with an empty key and as not a folder.
        If piNodeData Is Nothing Then
            NotifyUIPropertiesLoaded("", False, lGeneralProps, lCustomProps, lMessages)
        Else
            NotifyUIPropertiesLoaded(piNodeData.ObjKeyInt, piNodeData.IsFolder, lGeneralProps, lCustomProps, lMessages)
        End If

    End Sub

    '********************************************************************************
    '*                                                                              *
    '*  Selectable Folders                                                          *
    '*                                                                              *
    '********************************************************************************

    Private Sub AddSelectableFolderAsLeaf(ByVal piNodeData As OSNodeData, ByVal piNodesTable As OSNodesTable)

        Dim lLeaf As OSNodeData

        ' The changes below apply to the copy returned by Clone.
        lLeaf = piNodeData.Clone()
        ' The copy is a leaf, so it is listed as a selectable object inside the folder's own
        ' contents, with the folder as its parent.
        lLeaf.IsFolder = False
        ' The ID is the folder's NodeID with a leading underscore, e.g. folder 17 gives _17, which
        ' is how ContainsSelectableFolderAsLeaf recognizes it.
        lLeaf.NodeID = SelectableFolderAsLeafID(piNodeData)
        lLeaf.ParentID = piNodeData.NodeID
        ' Inserted at position 0, ahead of the provider's nodes.
        piNodesTable.Insert(0, lLeaf)

    End Sub

    Private Function SelectableFolderAsLeafID(ByVal piNodeData As OSNodeData) As String
        Return "_" & piNodeData.NodeID
    End Function

    Private Function ContainsSelectableFolderAsLeaf(ByVal piNodesTable As OSNodesTable, _
                                                    ByVal piNodeData As OSNodeData) As Boolean

        Dim lFirstNode As OSNodeData

        If piNodesTable.Count = 0 Then
            Return False
        End If

        ' Only the first entry is examined: it counts as the leaf if it is a non-folder of the
        ' same object type whose ID is the underscore form of the folder's NodeID.
        lFirstNode = piNodesTable.Item(1)

        If Not lFirstNode.IsFolder AndAlso _
           lFirstNode.ObjType = piNodeData.ObjType AndAlso _
           lFirstNode.NodeID = SelectableFolderAsLeafID(piNodeData) Then
            Return True
        Else
            Return False
        End If

    End Function

    Private Function NodeIsSelectableFolderObjectType(ByVal pNodeData As OSNodeData) As Boolean

        ' Only folders qualify, and their object type must be in the context's subtype list, which
        ' therefore must not be Nothing here.
        If Not pNodeData.IsFolder Then
            Return False
        End If

        For Each lObjType As BExObjectType In mContext.SelectableSubObjectTypes
            If pNodeData.ObjType = lObjType Then
                Return True
            End If
        Next

        Return False

    End Function

    Private Sub UpdateViewNodeData(ByVal pViewID As String, ByVal pViewNodeData As OSNodeData)

        Dim lRootFolder As OSFolderInfo
        Dim lText As String

        ' Replaces any earlier node data stored for the view.
        If mCache.ViewNodeData.Contains(pViewID) Then
            mCache.ViewNodeData.Remove(pViewID)
        End If
        mCache.ViewNodeData.Add(pViewID, pViewNodeData)

        ' Keep the caption of the root folder
        lRootFolder = CType(CType(mFolderPaths(pViewID), Collection)(1), OSFolderInfo)
        ' The root's caption is the view caption set in CreateDummyPathRoot; it is saved before
        ' the swap and written back onto the new node data, which modifies pViewNodeData itself.
        lText = lRootFolder.NodeData.Text
        lRootFolder.NodeData = pViewNodeData
        lRootFolder.NodeData.Text = lText

    End Sub


    '**************************************************************************
    '*  Asynchronous Read Folder Node Handling                                *
    '**************************************************************************

    Private Delegate Sub AsyncDataRead()
    Private Delegate Function OSCallReadFolderNodes(ByVal piFolderInfo As OSFolderInfo) As OSNodesTable
    Private Delegate Sub OSCallbackReadFolderNodes(ByVal piFolderInfo As OSFolderInfo)

    ''' <summary>
    ''' Pairs the folder with the read delegate and the completion callback so the folder can be
    ''' handed to the callback once the worker read completes.
    ''' </summary>
    Private Class OSRequestFolderNodes

        Private mCall As OSCallReadFolderNodes
        Private mFolderInfo As OSFolderInfo
        Private mCallback As OSCallbackReadFolderNodes

        Sub New(ByVal piCall As OSCallReadFolderNodes, _
                ByVal piFolderInfo As OSFolderInfo, _
                ByVal piCallback As OSCallbackReadFolderNodes)
            mCall = piCall
            mCallback = piCallback
            mFolderInfo = piFolderInfo
        End Sub

        Sub ExecuteAsync()
            ' Queues the read on the thread pool; no state object is passed because the folder is
            ' kept in this instance.
            mCall.BeginInvoke(mFolderInfo, New AsyncCallback(AddressOf Callback), Nothing)
        End Sub

        Sub Callback(ByVal ar As IAsyncResult)
            ' EndInvoke completes the asynchronous call; the returned table is not used because
            ' results are reached through the cache.
            mCall.EndInvoke(ar)
            mCallback.Invoke(mFolderInfo)
        End Sub
    End Class

    '********************************************************************************
    '*                                                                              *
    '*  ObjectProperties                                                            *
    '*                                                                              *
    '********************************************************************************

    ' Adds the custom properties into the object data structure OSObjProperties
    ' and the cache
    Private Function FillCacheWithProperties(ByVal pIParams As OSGetNodesIParams, _
                                             ByVal pProperties As OSParameterList) As OSGetNodesEParams

        Dim lEParams As OSGetNodesEParams
        ' Add new custom properties to cache
        lEParams = New OSGetNodesEParams
        lEParams.Properties = pProperties
        ' Stored under the "PR" parameters so GetAndDisplayProperties finds them on the next
        ' selection of the same object.
        mCache.Add(pIParams, lEParams)
        Return lEParams

    End Function

    '********************************************************************************
    '*                                                                              *
    '*  Updating the cache                                                          *
    '*                                                                              *
    '********************************************************************************

    Private Sub AddToCache(ByVal pParentFolder As OSNodeData, ByVal pNewNode As OSNodeData)

        Dim lIParams As OSGetNodesIParams
        ' Addresses the parent's cached table in the current view by the parent's NodeID.
        lIParams = New OSGetNodesIParams(mContext, _
                                         CurrentView.ViewID, _
                                         pParentFolder.NodeID)
        mCache.AddNodeToExistingEntry(lIParams, pNewNode)
    End Sub

    Private Sub DeleteFromCache(ByVal pParentFolder As OSFolderInfo, ByVal pNodeData As OSNodeData)

        Dim lIParams As OSGetNodesIParams
        ' Built with GetFolderReadParams, the same key ReadFolderNodes stored the table under.
        lIParams = GetFolderReadParams(pParentFolder)
        mCache.RemoveNodeFromExistingEntry(lIParams, pNodeData)
    End Sub

    '********************************************************************************
    '*                                                                              *
    '*  Send Parameters to UI Control                                               *
    '*                                                                              *
    '********************************************************************************

    Private Sub NotifyUIPropertiesLoaded(ByVal piObjKey As String, _
                                         ByVal piIsFolder As Boolean, _
                                         ByVal piGeneralProps As OSParameterList, _
                                         ByVal piCustomProps As OSParameterList, _
                                         ByRef peMsgList As BExMessages)

        Dim lEventArgs As OSCtrlEventArgsParamsLoaded

        lEventArgs = New OSCtrlEventArgsParamsLoaded
        lEventArgs.ObjKey = piObjKey
        lEventArgs.GeneralProperties = piGeneralProps
        lEventArgs.CustomProperties = piCustomProps
        lEventArgs.Messages = peMsgList
        ' Always False here; problems from the properties fetch travel only in Messages.
        lEventArgs.HasError = False

        RaiseEvent PropertiesLoaded(Me, lEventArgs)
    End Sub

    '********************************************************************************
    '*                                                                              *
    '*  Folders                                                                     *
    '*                                                                              *
    '********************************************************************************

    Private Function GetDummyFolderID(ByVal pViewID As String) As String
        ' Example: view HI gives #DUMMYROOT_HI.
        Return "#DUMMYROOT_" & pViewID
    End Function

    Private Function CreateDummyPathRoot(ByVal pView As OSViewInfo) As OSFolderInfo

        Dim lFolderInfo As OSFolderInfo

        lFolderInfo = New OSFolderInfo
        lFolderInfo.FolderID = GetDummyFolderID(pView.ViewID)
        lFolderInfo.ViewID = pView.ViewID
        lFolderInfo.IsRoot = True

        lFolderInfo.NodeData = New OSNodeData
        With lFolderInfo.NodeData
            ' A root starts without server node data; its empty NodeID goes into the read
            ' parameters, and UpdateViewNodeData may later replace this node data with the
            ' provider's.
            .NodeID = String.Empty
            ' The view caption labels the root and is kept when UpdateViewNodeData swaps the node
            ' data.
            .Text = pView.Caption
            .IsFolder = True
        End With

        Return lFolderInfo
    End Function

    Private Function CreatePathFolder(ByVal pViewID As String, ByVal pNodeData As OSNodeData) As OSFolderInfo

        Dim lFolderInfo As OSFolderInfo

        lFolderInfo = New OSFolderInfo
        With lFolderInfo
            ' Example: the third folder expanded overall, if expanded in view FA, gets FolderID
            ' FA3; the counter is shared by all views, so numbers within one view need not be
            ' consecutive.
            mFolderCounter += 1
            .FolderID = pViewID & mFolderCounter
            .ViewID = pViewID
            .IsRoot = False
            .NodeData = pNodeData
        End With

        Return lFolderInfo

    End Function

    Private Sub InitFoldersFromViews()
        Dim lPath As Collection
        Dim lRootFolder As OSFolderInfo

        For Each lView As OSViewInfo In Views
            ' AndAlso binds tighter than OrElse, so a view is taken if it is not "RO", or in Open
            ' mode, or in Save mode when UserCanSaveToPFCGRoles finds nodes; the Save case makes a
            ' provider call during construction.
            If lView.ViewID <> "RO" _
            OrElse (mContext.Mode = OSMode.Open AndAlso UserHasAssignedPFCGRoles() _
            OrElse mContext.Mode = OSMode.Save AndAlso UserHasAssignedPFCGRoles() AndAlso UserCanSaveToPFCGRoles(mContext.ObjectType)) Then
                ' The favorites view gets a path only when favorites are enabled.
                If EnableFavorites OrElse lView.ViewID <> "FA" Then
                    ' Create empty path and path root
                    lPath = New Collection

                    lRootFolder = CreateDummyPathRoot(lView)

                    ' Remember the first path root
                    If OSGlobal.FirstPathRoot Is Nothing Then
                        ' OSGlobal.FirstPathRoot is set only while it is Nothing, so it records
                        ' the first root created while unset, whichever controller creates it.
                        OSGlobal.FirstPathRoot = lRootFolder
                    End If
                    ' The root is keyed by its FolderID inside the path; later folders are
                    ' appended without a key.
                    lPath.Add(lRootFolder, lRootFolder.FolderID)

                    ' Paths are keyed by view ID, which ViewPath and the other path properties
                    ' rely on.
                    mFolderPaths.Add(lPath, lView.ViewID)

                    ' Add root to Folder collection
                    mFolders.Add(lRootFolder, lRootFolder.FolderID)
                End If
            End If
        Next
    End Sub

    Private ReadOnly Property InitialFolder() As OSFolderInfo

        Get

            ' Priority: history root, then favorites, then search, then the first folder in
            ' mFolders by insertion order; Nothing when no view got a path.
            For Each lFolderInfo As OSFolderInfo In mFolders
                If lFolderInfo.ViewID = "HI" Then
                    Return lFolderInfo
                End If
            Next

            For Each lFolderInfo As OSFolderInfo In mFolders
                If lFolderInfo.ViewID = "FA" Then
                    Return lFolderInfo
                End If
            Next

            For Each lFolderInfo As OSFolderInfo In mFolders
                If lFolderInfo.ViewID = "SE" Then
                    Return lFolderInfo
                End If
            Next

            If mFolders.Count = 0 Then
                Return Nothing
            Else
                Return CType(mFolders.Item(1), OSFolderInfo)
            End If

        End Get

    End Property

    Private Function UserHasAssignedPFCGRoles() As Boolean
        ' Returns True unconditionally, so the role conditions in InitFoldersFromViews depend only
        ' on the mode and, for Save, on UserCanSaveToPFCGRoles.
        Return True
    End Function

    Private Function UserCanSaveToPFCGRoles(ByVal piObjType As BExObjectType) As Boolean
        Dim lIParams As OSGetNodesIParams
        Dim lEParams As OSGetNodesEParams = Nothing
        Dim lNodeData As OSNodeData = Nothing
        Dim lMessages As BExMessages = Nothing
        ' Asks the provider for the top level of the "RO" view in Save mode; any returned node
        ' counts as yes.
        lIParams = New OSGetNodesIParams(piObjType, OSMode.Save, "RO", "")
        mDataProv.GetNodes(lIParams, lEParams, lNodeData, lMessages)
        Return lEParams.NodesTable.Count > 0
    End Function

    Private Function UserCanOpenFromPFCGRoles(ByVal piObjType As BExObjectType) As Boolean
        Dim lIParams As OSGetNodesIParams
        Dim lEParams As OSGetNodesEParams = Nothing
        Dim lNodeData As OSNodeData = Nothing
        Dim lMessages As BExMessages = Nothing
        lIParams = New OSGetNodesIParams(piObjType, OSMode.Open, "RO", "")
        mDataProv.GetNodes(lIParams, lEParams, lNodeData, lMessages)
        Return lEParams.NodesTable.Count > 0
    End Function

    '
    ' Registry Entries
    '

    Private Sub SaveDisplayToRegistry(ByVal piDisplay As OSDisplayType, _
                                      ByVal piObjType As BExObjectType)

        ' The entry name is built from the context's object type; the stored string comes from
        ' GetRegStringValueInitialDisplay.
        RegistrySet(cRegAppKey, GetRegKeyInitialDisplay(mContext.ObjectType), GetRegStringValueInitialDisplay(piDisplay))

    End Sub

    Private Function GetDisplayFromRegistry(ByVal piObjType As BExObjectType) As OSDisplayType

        Dim lRegString As String

        ' Empty default when the entry is missing, which GetInitialDisplay maps to TextOnly.
        lRegString = RegistryGet(cRegAppKey, GetRegKeyInitialDisplay(mContext.ObjectType), "")

        Return GetInitialDisplay(lRegString)

    End Function

    Private Function GetRegKeyInitialDisplay(ByVal piObjType As BExObjectType) As String
        ' Example: an object type whose server string is Q gives the entry name INITIALDISPLAY_Q.
        Return cRegKeyInitialDisplay & "_" & _
        Me.ObjTypeInfo(piObjType).ObjTypeServerString
    End Function

    Private Function GetRegStringValueInitialDisplay(ByVal piDisplay As OSDisplayType) As String
        Select Case piDisplay
            Case OSDisplayType.TextOnly
                Return "TEXT"
            Case OSDisplayType.KeyOnly
                Return "KEY"
            Case OSDisplayType.TextAndKey
                Return "TEXT_KEY"
            Case OSDisplayType.KeyAndText
                Return "KEY_TEXT"
            Case Else
                ' A display value without a mapping is written as "???", which reads back as
                ' TextOnly.
                Return "???"
        End Select
    End Function

    Private Function GetInitialDisplay(ByVal piRegStringVal As String) As OSDisplayType
        Select Case piRegStringVal
            Case "TEXT"
                Return OSDisplayType.TextOnly
            Case "KEY"
                Return OSDisplayType.KeyOnly
            Case "TEXT_KEY"
                Return OSDisplayType.TextAndKey
            Case "KEY_TEXT"
                Return OSDisplayType.KeyAndText
            Case Else
                Return OSDisplayType.TextOnly
        End Select
    End Function


    '
    ' Asynchronous Read Folder Node Infrastructure
    '
    Private Sub RegisterRequestFolderNodes(ByVal piFolderInfo As OSFolderInfo, _
                                           ByRef peIsNewRequest As Boolean, _
                                           ByRef peIsFirstRequest As Boolean)

        SyncLock Me

            ' Computed before the pending check and the add, so it is True only when nothing was
            ' pending.
            peIsFirstRequest = (mPendingAsyncRequests.Count = 0)

            peIsNewRequest = True
            '
            ' If the async request for the folder is already pending, return
            '
            For Each lFolderInfo As OSFolderInfo In mPendingAsyncRequests
                ' Reference match; leaving through Exit Sub still releases the lock.
                If lFolderInfo Is piFolderInfo Then
                    peIsNewRequest = False
                    Exit Sub
                End If
            Next
            mPendingAsyncRequests.Add(piFolderInfo)

        End SyncLock

    End Sub

    Private Sub UnregisterRequestFolderNodes(ByVal piFolderInfo As OSFolderInfo, _
                                              ByRef peIsLastRequest As Boolean)

        SyncLock Me

            Dim lIndex As Integer = -1

            For i As Integer = 1 To mPendingAsyncRequests.Count
                If CType(mPendingAsyncRequests(i), OSFolderInfo) Is piFolderInfo Then
                    lIndex = i
                    Exit For
                End If
            Next
            ' A folder not in the list is ignored, and the last-request flag still reflects the
            ' list.
            If lIndex <> -1 Then
                mPendingAsyncRequests.Remove(lIndex)
            End If

            ' Evaluated under the lock right after the removal, so the read that empties the list
            ' is the one that raises AsyncReadFinished.
            peIsLastRequest = (mPendingAsyncRequests.Count = 0)
        End SyncLock

    End Sub

    ReadOnly Property AsyncRequestIsPending() As Boolean
        Get
            SyncLock Me
                Return (mPendingAsyncRequests.Count > 0)
            End SyncLock
        End Get
    End Property

    ReadOnly Property AsyncRequestIsPending(ByVal piViewID As String) As Boolean
        Get
            SyncLock Me
                For Each lFolderInfo As OSFolderInfo In mPendingAsyncRequests
                    ' True while any folder of that view is still being read.
                    If lFolderInfo.ViewID = piViewID Then
                        Return True
                    End If
                Next
                Return False
            End SyncLock
        End Get
    End Property

    ''' <summary>
    ''' Collects messages from provider calls and forwards them, and exceptions, to the callbacks
    ''' given at construction; either callback may be Nothing.
    ''' </summary>
    Private Class OSMessageHandler

        Private mCallbackMessageHandler As OSAsyncMessageHandler
        Private mCallbackExceptionHandler As OSAsyncExceptionHandler
        ''' <summary>
        ''' Messages waiting for the message callback; they stay here while no callback exists or
        ''' when forwarding was deferred.
        ''' </summary>
        Private mMessages As BExMessages

        Sub New(ByVal piCallbackMessageHandler As OSAsyncMessageHandler, _
                ByVal piCallbackExceptionHandler As OSAsyncExceptionHandler)
            mCallbackMessageHandler = piCallbackMessageHandler
            mCallbackExceptionHandler = piCallbackExceptionHandler
            mMessages = New BExMessages
        End Sub

        Sub AddMessages(ByVal piMessages As BExMessages, _
                        Optional ByVal piDoHandle As Boolean = True)

            SyncLock Me
                If piMessages Is Nothing OrElse piMessages.Count = 0 Then
                    Exit Sub
                End If
                ' Appends under the lock; with piDoHandle False the messages wait for a later
                ' HandleMessages.
                mMessages.Append(piMessages)
                ' HandleMessages takes the same lock again; SyncLock is reentrant on one thread,
                ' so this does not block.
                If piDoHandle Then
                    HandleMessages()
                End If
            End SyncLock

        End Sub

        Sub HandleException(ByVal piException As Exception)
            ' Neither locked nor queued: the exception goes straight to the callback on the
            ' calling thread, or is dropped if no callback was given.
            If mCallbackExceptionHandler IsNot Nothing AndAlso piException IsNot Nothing Then
                mCallbackExceptionHandler.Invoke(piException)
            End If
        End Sub

        Sub HandleMessages()

            SyncLock Me
                If mCallbackMessageHandler Is Nothing OrElse _
                   mMessages.Count = 0 Then
                    Exit Sub
                End If
                ' The whole accumulated list goes out in one call and is cleared afterwards, so
                ' each message is delivered once; with no callback they keep accumulating.
                mCallbackMessageHandler.Invoke(mMessages)
                mMessages.Clear()
            End SyncLock

        End Sub

    End Class

End Class
