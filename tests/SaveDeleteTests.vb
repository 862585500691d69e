Imports System.Data

Public Class SaveDeleteTests
    ''' <summary>
    ''' Gives the ObjKey of each FolderEntry row whose Folder column equals pFolder, in the order
    ''' DataTable.Select returns them. Callers compare whole arrays, so that order matters to the
    ''' assertions.
    ''' </summary>
    Private Shared Function EntriesOf(ByVal pFolder As String) As String()
        Return Session.Server.Tables("FolderEntry").Select("Folder = 'X'".Replace("X", pFolder)).Select(Function(r) r("ObjKey").ToString()).ToArray()
    End Function

    <Fact>
    Public Sub SaveDialogReturnsNameAndFolderAndPostProcessingFilesIt()
        Assert.True(Session.LogOn())
        Dim lWrapper As New SaveDialogCOMWrapper()
        lWrapper.ObjectType = "CR"
        ' Run is driven on the save form. Item 2 of the FA save listing is expanded through the
        ' form's private controller, so that the new name and description are filed in that folder
        ' when OK is clicked.
        Dim lRun As Boolean = Session.DriveDialog(Of OSDialogForm, Boolean)(AddressOf lWrapper.Run, _
            Sub(f)
                Dim lRoot As OSNodeData = Nothing
                Dim lFolder As OSNodeData = OpenTests.Nodes(New OSGetNodesIParams(BExObjectType.ConditionList, OSMode.Save, "FA", ""), lRoot).Item(2)
                Session.Field(Of OSDlgController)(f, "_mController").ExpandFolderNode(lFolder)
                f.edtDescription.Text = "Dashboard conditions"
                f.edtTechName.Text = "CR_DASH"
                f.btnOK.PerformClick()
            End Sub, True)
        Assert.True(lRun, lWrapper.Messages)
        Assert.Equal(0S, lWrapper.OKCode)
        Assert.Equal("CR_DASH", lWrapper.SavedObject.Node)
        ' The role of the saved object is the key of the folder picked above; Overwritten stays
        ' False because CR_DASH did not exist before.
        Assert.Equal("F_ANNA_2", lWrapper.SavedObject.Role)
        Assert.False(lWrapper.SavedObject.Overwritten)
        ' The object is stored on the server first, because PostProcessSaveAsNew updates history
        ' and folder entries for an object that already exists there.
        Session.Server.StoreObject("ConditionList", "CR_DASH", "CR_DASH", "Dashboard conditions", "ANNA")
        Assert.True(lWrapper.PostProcessSaveAsNew())
        Assert.True(lWrapper.PostProcSaveAsNewResult.HistoryEntryUpdated)
        Assert.True(lWrapper.PostProcSaveAsNewResult.FolderEntryUpdated)
        ' The new entry follows the folder's existing XC_DASH01 entry.
        Assert.Equal({"XC_DASH01", "CR_DASH"}, EntriesOf("F_ANNA_2"))
        ' The next dialog reuses the form and refreshes its listing first; it must open again.
        Dim lOpen As New OpenDialogCOMWrapper()
        lOpen.ObjectType = "CR"
        Session.DriveDialog(Of OSDialogForm, Boolean)(AddressOf lOpen.Run, _
            Sub(f)
                f.edtName.Text = "CR_DASH"
                f.btnOK.PerformClick()
            End Sub)
        Assert.Equal("CR_DASH", lOpen.SelectedItem.SapGuid)
    End Sub

    <Fact>
    Public Sub SaveCheckAppliesNamingRuleAuthorisationAndLocks()
        Assert.True(Session.LogOn())
        Dim lMessages As BExMessages = Nothing
        ' A technical name that starts with a digit fails the naming rule, fails the overall check
        ' and adds exactly one message.
        Dim lCheck As OSCheckResult = Session.Provider.CheckSaveObject(BExObjectType.ConditionList, "1CR", "1CR", lMessages)
        Assert.False(lCheck.TechNameOK)
        Assert.False(lCheck.OverallOK)
        Assert.Equal(1, lMessages.Count)
        ' "CR_" plus 28 X's makes 31 characters, which the naming rule refuses, while the
        ' 8-character CR_TOP10 passes.
        Assert.False(Session.Provider.CheckSaveObject(BExObjectType.ConditionList, "CR_" & New String("X"c, 28), Nothing, Nothing).TechNameOK)
        lCheck = Session.Provider.CheckSaveObject(BExObjectType.ConditionList, "CR_TOP10", "CR_TOP10", Nothing)
        Assert.True(lCheck.ObjExists)
        Assert.True(lCheck.OverallOK)
        ' A lock held by another user sets ObjLockedByUser, names CARL as LockUser and fails the
        ' overall check, although the object exists.
        lCheck = Session.Provider.CheckSaveObject(BExObjectType.ConditionList, "CR_LOCKED", "CR_LOCKED", Nothing)
        Assert.True(lCheck.ObjLockedByUser)
        Assert.Equal("CARL", lCheck.LockUser)
        Assert.False(lCheck.OverallOK)
        ' BEN is not authorised to save a new Xcelsius object.
        Assert.True(Session.LogOn("BEN"))
        Assert.False(Session.Provider.CheckSaveObject(BExObjectType.Xcelsius, "XC_NEW", "XC_NEW", Nothing).Authorized)
    End Sub

    <Fact>
    Public Sub AddReferenceDialogFilesTheObjectInTheChosenFolder()
        Assert.True(Session.LogOn())
        Dim lServices As IOSServicesProvider = OSServicesFactory.GetOpenSaveServicesProvider(OSDataProvType.System70)
        ' Clicking OK accepts the dialog's default folder, so the reference lands in F_ANNA_ROOT
        ' after its existing CR_TOP10 entry.
        Dim lResult As OSCreateFolderRefResult = Session.DriveDialog(Of OSFormCreateReference, OSCreateFolderRefResult)( _
            Function() lServices.CreateObjectRefInFolder(BExObjectType.Xcelsius, "XC_DASH02", "Finance Dashboard", OSFolderView.Favorites), _
            Sub(f) f.btnOK.PerformClick())
        Assert.True(lResult.ReferenceCreated)
        Assert.Equal({"CR_TOP10", "XC_DASH02"}, EntriesOf("F_ANNA_ROOT"))
        ' An empty key and text are rejected with OSInvalidArgumentException instead of opening
        ' the dialog.
        Assert.Throws(Of OSInvalidArgumentException)(Function() lServices.CreateObjectRefInFolder(BExObjectType.Xcelsius, "", "", OSFolderView.Roles))
    End Sub

    <Fact>
    Public Sub NewFolderJoinsTheUnreadSubfoldersOfItsParent()
        Assert.True(Session.LogOn())
        Dim lServices As IOSServicesProvider = OSServicesFactory.GetOpenSaveServicesProvider(OSDataProvType.System70)
        Dim lNames As String() = Nothing
        Dim lResult As OSCreateFolderRefResult = Session.DriveDialog(Of OSFormCreateReference, OSCreateFolderRefResult)( _
            Function() lServices.CreateObjectRefInFolder(BExObjectType.Xcelsius, "XC_DASH02", "Finance Dashboard", OSFolderView.Favorites), _
            Sub(f)
                ' The first child of the first root node is selected before New Folder is clicked.
                ' Its child names are read inside the dialog, so the unread subfolder Monthly
                ' appears before New Folder. FolderCreated stays True even though the dialog is
                ' then cancelled.
                Dim lReports As TreeNode = f.mTree.Nodes(0).Nodes(0)
                f.mTree.SelectedNode = lReports
                f.btnNewFolder.PerformClick()
                lNames = lReports.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray()
                f.btnCancel.PerformClick()
            End Sub)
        Assert.True(lResult.FolderCreated)
        Assert.Equal({"Monthly", "New Folder"}, lNames)
    End Sub

    <Fact>
    Public Sub DeleteChecksThenDeletesWithEntriesAndHistory()
        Assert.True(Session.LogOn())
        Dim lServices As IOSServicesProvider = OSServicesFactory.GetOpenSaveServicesProvider(OSDataProvType.System70)
        ' This call leaves QU0004 in place and returns only the check result, which lists the two
        ' objects that use it.
        Dim lCheck As OSDeleteResult = lServices.DeleteObject(BExObjectType.StdQuery, "QU0004", True, True)
        Assert.False(lCheck.Deleted)
        Assert.True(lCheck.CheckResult.ObjExists)
        Assert.Equal(2, lCheck.CheckResult.WhereUsedList.Count)
        Dim lMessages As BExMessages = Nothing
        ' Deleting QU0002 removes its entry from R_SALES_1 and its history entry, so only QU0001
        ' stays in the query history, and it reports a message naming the object.
        Assert.True(lServices.DeleteObject(BExObjectType.StdQuery, "QU0002", False, True, False, Nothing, "", lMessages).Deleted)
        Assert.Equal("Object QU0002 was deleted.", lMessages.LastMessage.Text)
        Assert.Empty(EntriesOf("R_SALES_1"))
        Assert.Equal({"QU0001"}, OpenTests.Keys(lServices.GetHistory(BExObjectType.StdQuery)))
        ' QU0004, which is still used, is refused by this overload.
        Assert.False(lServices.DeleteObject(BExObjectType.StdQuery, "QU0004", False, True).Deleted)
    End Sub

    <Fact>
    Public Sub WhereUsedListNamesTheUsingObjects()
        Assert.True(Session.LogOn())
        Dim lList As OSWhereUsedList = OSServicesFactory.GetOpenSaveServicesProvider(OSDataProvType.System70).GetWhereUsedList(BExObjectType.StdQuery, "QU0004")
        ' The where-used list is indexed from 1. A type string with no matching object type, here
        ' WBOOK, gives NotDefined while the raw string is kept in ObjTypeString.
        Assert.Equal(BExObjectType.QueryView, lList(1).ObjType)
        Assert.Equal("QV0002", lList(1).ObjKey)
        Assert.Equal(BExObjectType.NotDefined, lList(2).ObjType)
        Assert.Equal("WBOOK", lList(2).ObjTypeString)
    End Sub

    <Fact>
    Public Sub LockOfTheSameUserBlocksOnlyUnlessAllowedAndUseOnlyUnlessAllowed()
        Assert.True(Session.LogOn())
        Dim lMessages As BExMessages = Nothing
        ' For this overload, the fourth flag lets the user delete an object under their own lock,
        ' and the fifth lets them delete an object that is still used. ANNA is refused even with
        ' the fourth flag set, because the lock belongs to CARL.
        Dim lResult As OSDeleteResult = Session.Provider.DeleteObject(BExObjectType.ConditionList, "CR_LOCKED", "", True, True, lMessages)
        Assert.False(lResult.Deleted)
        Assert.Equal("Object CR_LOCKED is locked by user CARL.", lMessages.LastMessage.Text)
        ' QU0004 is used by two objects, so it is deleted only once the fifth flag is True.
        Assert.False(Session.Provider.DeleteObject(BExObjectType.StdQuery, "QU0004", "", False, False, Nothing).Deleted)
        Assert.True(Session.Provider.DeleteObject(BExObjectType.StdQuery, "QU0004", "", False, True, Nothing).Deleted)
        Assert.True(Session.LogOn("CARL"))
        ' CARL holds the lock, yet he is refused until the fourth flag allows deleting under his
        ' own lock.
        Assert.False(Session.Provider.DeleteObject(BExObjectType.ConditionList, "CR_LOCKED", "", False, True, Nothing).Deleted)
        Assert.True(Session.Provider.DeleteObject(BExObjectType.ConditionList, "CR_LOCKED", "", True, True, Nothing).Deleted)
    End Sub

    <Fact>
    Public Sub FolderChangesKeepToOwnFoldersAndChangeableRoles()
        Assert.True(Session.LogOn())
        ' A role folder created under R_SALES_1 can be renamed and given an entry through the
        ' RoleKey it returns.
        Dim lFolder As OSNodeData = Session.Provider.CreateFolder("RO", "R_SALES_1", "Quarterly", Nothing)
        Assert.True(Session.Provider.RenameFolder("RO", lFolder.RoleKey, "Quarterly Reports", Nothing))
        Assert.NotNull(Session.Provider.CreateFolderEntry("RO", BExObjectType.StdQuery, "QU0001", "Sales", lFolder.RoleKey, Nothing))
        Dim lMessages As BExMessages = Nothing
        ' Creating a folder under the role R_FIN_ROOT returns Nothing with one message, and
        ' deleting that role folder fails the authorisation check.
        Assert.Null(Session.Provider.CreateFolder("RO", "R_FIN_ROOT", "Mine", lMessages))
        Assert.Equal(1, lMessages.Count)
        Assert.False(Session.Provider.DeleteFolder("RO", "R_FIN_ROOT", Nothing).CheckResult.Authorized)
        ' The favourites root cannot be deleted. Deleting F_ANNA_1 also removes its child folders
        ' and the entries of its subfolder F_ANNA_1_1.
        Assert.False(Session.Provider.DeleteFolder("FA", "F_ANNA_ROOT", Nothing).Deleted)
        Assert.True(Session.Provider.DeleteFolder("FA", "F_ANNA_1", Nothing).Deleted)
        Assert.Empty(EntriesOf("F_ANNA_1_1"))
        Assert.Empty(Session.Server.Tables("Folder").Select("[Parent] = 'F_ANNA_1'"))
        Assert.True(Session.Provider.DeleteFolderEntry("FA", "CR_TOP10", "F_ANNA_ROOT", Nothing).Deleted)
        Assert.Empty(EntriesOf("F_ANNA_ROOT"))
        Assert.True(Session.LogOn("CARL"))
        ' CARL may not rename a favourite folder of ANNA's.
        Assert.False(Session.Provider.RenameFolder("FA", "F_ANNA_2", "Taken", Nothing))
    End Sub
End Class
