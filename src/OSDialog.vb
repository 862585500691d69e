' Implements IOSServicesProvider by delegating to the IOSDataProvider passed to the constructor.
' Most operations follow the same path: validate arguments, clear the provider's server message
' handler, then call the provider or show a modal form. Provider messages are then passed to
' OSGlobal.HandleMessages. Open and save share one lazily created OSDialogForm, which is
' reconfigured for the object type before each RunDialog and read for its result afterwards. The
' constructor also stores the provider in OSGlobal.DataProv, which is shared state that a later
' instance overwrites. Each form field is cleared when its form is disposed, so the next access
' builds a fresh form.
Imports System.Windows.Forms
Imports dramevel.bi.et.common

Friend Class OSDialog
    Implements IOSServicesProvider

    Private mController As OSDlgController
    Private mDataProv As IOSDataProvider

    ''' <summary>
    ''' Defaults to True. It is copied into every OSContext, and when it is False, SaveObjectAsNew
    ''' first requires that the user has at least one role node.
    ''' </summary>
    Private mEnableFavorites As Boolean
    ''' <summary>
    ''' Defaults to False and is passed unchanged into every OSContext that open and save create.
    ''' </summary>
    Private mB4HANA As Boolean
    ''' <summary>
    ''' Declared WithEvents so the Disposed handlers can reset these fields, letting the lazy
    ''' properties replace a form that was closed and disposed.
    ''' </summary>
    Private WithEvents mOpenSaveDialog As OSDialogForm
    Private WithEvents mCreateRefDialog As OSFormCreateReference

    Public Sub New(ByVal pDataProv As IOSDataProvider)
        mDataProv = pDataProv
        mEnableFavorites = True
        mB4HANA = False

        OSGlobal.DataProv = pDataProv
    End Sub

    Public Property B4HANA() As Boolean Implements IOSServicesProvider.B4HANA
        Get
            Return mB4HANA
        End Get
        Set(ByVal value As Boolean)
            mB4HANA = value
        End Set
    End Property

    Public Property EnableFavorites() As Boolean Implements IOSServicesProvider.EnableFavorites
        Get
            Return mEnableFavorites
        End Get
        Set(ByVal Value As Boolean)
            mEnableFavorites = Value
        End Set
    End Property

    Public Function OpenObject _
    (ByVal pServiceObjType As BExObjects.BExObjectType, _
     Optional ByVal pSelectableSubObjTypes() As BExObjects.BExObjectType = Nothing, _
     Optional ByVal pParentForm As Form = Nothing, _
     Optional ByVal pDlgTitle As String = "", _
     Optional ByRef peMessages As BExMsg.BExMessages = Nothing _
     ) As OSOpenResult Implements IOSServicesProvider.OpenObject

        ' The context is built on each call from the current connection and the current flag
        ' values, so a change to EnableFavorites or B4HANA affects the next dialog.
        Dim OSContextOpen As OSContext = New OSContext(Communication.CommunicationFactory.SAPConnection, OSMode.Open, pServiceObjType, mDataProv, pSelectableSubObjTypes, mEnableFavorites, mB4HANA)
        mDataProv.ClearServerMessageHandler()
        ' The form is shared between calls, so both branches must set these fields.
        ' InfoProviderStructure caps the description at 60 characters and locks the technical
        ' name. Without the Else branch, the next type would inherit those limits.
        If pServiceObjType = BExObjects.BExObjectType.InfoProviderStructure Then
            OpenSaveDialog.edtDescription.MaxLength = 60
            OpenSaveDialog.edtTechName.ReadOnly = True
        Else
            OpenSaveDialog.edtDescription.MaxLength = 32767
            OpenSaveDialog.edtTechName.ReadOnly = False
        End If
        ' Open passes empty technical name and text. After the modal dialog returns, the result is
        ' read from the form's OpenResult.
        OpenSaveDialog.RunDialog(OSContextOpen, pParentForm, "", "", pDlgTitle)
        Return OpenSaveDialog.OpenResult
    End Function

    Public Function SaveObjectAsNew _
        (ByVal pObjectType As BExObjects.BExObjectType, _
         Optional ByVal pTechName As String = "", _
         Optional ByVal pText As String = "", _
         Optional ByVal pParentForm As Form = Nothing, _
         Optional ByVal pDlgTitle As String = "", _
         Optional ByRef peMessages As BExMsg.BExMessages = Nothing _
         ) As OSSaveAsNewResult Implements IOSServicesProvider.SaveObjectAsNew
        ' The role check calls the server. When favorites are disabled and no role node exists,
        ' the user sees a message box and Nothing is returned without opening the dialog.
        If Not mEnableFavorites AndAlso Not UserHasAssignedPFCGRoles Then
            Dim szDialogTitle As String = OSGlobal.TextPool("015", "Save")
            Dim szInfoMsg As String = OSGlobal.TextPool("117", "No roles are assigned to you")
            MsgBox(szInfoMsg, MsgBoxStyle.OkOnly, szDialogTitle)
            Return Nothing
        End If

        Dim OSContextSave As OSContext = New OSContext(Communication.CommunicationFactory.SAPConnection, OSMode.Save, pObjectType, mDataProv, Nothing, mEnableFavorites, mB4HANA)
        mDataProv.ClearServerMessageHandler()

        If pObjectType = BExObjects.BExObjectType.InfoProviderStructure Then
            OpenSaveDialog.edtDescription.MaxLength = 60
            OpenSaveDialog.edtTechName.ReadOnly = True
        Else
            OpenSaveDialog.edtDescription.MaxLength = 32767
            OpenSaveDialog.edtTechName.ReadOnly = False
        End If

        ' Unlike open, save prefills the dialog with the caller's technical name and text, and the
        ' result comes from SaveResult.
        OpenSaveDialog.RunDialog(OSContextSave, pParentForm, pTechName, pText, pDlgTitle)
        Return OpenSaveDialog.SaveResult
    End Function

    Public Function PostProcessSaveAsNew _
      (ByVal pSaveResult As OSSaveAsNewResult, _
       Optional ByRef peMessages As BExMsg.BExMessages = Nothing _
       ) As OSPostProcSaveAsNewResult Implements IOSServicesProvider.PostProcessSaveAsNew

        If pSaveResult Is Nothing Then
            ' A missing save result is rejected before any server call, as are a missing type or
            ' key and a FolderID given without a FolderViewID.
            Throw New OSInvalidArgumentException("PostProcessSaveAsNew: Parameter 'pSaveResult' must not be nothing")
        End If

        CheckObjTypeAndKey(pSaveResult.ObjectInfo.ObjType, pSaveResult.ObjectInfo.ObjKey)

        If Not (pSaveResult.SelectedFolderInfo.FolderID = "") AndAlso (pSaveResult.SelectedFolderInfo.FolderViewID = "") Then
            Throw New OSInvalidArgumentException("PostProcessSaveAsNew: Parameter 'FolderViewID' must be specified when parameter 'FolderID' is specified.")
        End If

        mDataProv.ClearServerMessageHandler()

        Dim retData As OSPostProcSaveAsNewResult
        Dim messages As BExMsg.BExMessages
        Dim msgText As String

        With pSaveResult.ObjectInfo
            ' The history entry is always updated first, whether or not a folder was selected.
            retData.HistoryEntryUpdated = mDataProv.UpdateHistoryEntry(.ObjType, .ObjKey, messages)
        End With

        ' A summary text is set only on failure. On success an empty summary is passed, and the
        ' provider's own messages are still routed through HandleMessages.
        If Not retData.HistoryEntryUpdated Then
            msgText = OSGlobal.TextPool("121", "Error occurred while updating history")
        Else
            msgText = ""
        End If
        HandleMessages(messages, msgText)

        ' A folder entry is created only when both IDs are non-empty, and success means the
        ' provider returned a non-Nothing entry. For example, FolderID "X" with FolderViewID "FA"
        ' creates a favorites entry.
        If Not (pSaveResult.SelectedFolderInfo.FolderID = "") AndAlso Not (pSaveResult.SelectedFolderInfo.FolderViewID = "") Then
            retData.FolderEntryUpdated = (mDataProv.CreateFolderEntry(pSaveResult.SelectedFolderInfo.FolderViewID, pSaveResult.ObjectInfo.ObjType, pSaveResult.ObjectInfo.ObjKey, pSaveResult.ObjectInfo.ObjText, pSaveResult.SelectedFolderInfo.FolderID, messages) IsNot Nothing)
            If Not retData.FolderEntryUpdated Then
                ' The error summary depends on the view. "FA" reports a favorites error, "RO"
                ' reports a roles error, and any other view gets no summary.
                If pSaveResult.SelectedFolderInfo.FolderViewID = "FA" Then
                    msgText = OSGlobal.TextPool("099", "Error occurred while adding to favorites.")
                ElseIf pSaveResult.SelectedFolderInfo.FolderViewID = "RO" Then
                    msgText = OSGlobal.TextPool("120", "Error occurred while adding to roles.")
                Else
                    msgText = ""
                End If
            Else
                msgText = ""
            End If
            HandleMessages(messages, msgText)
        Else
            ' Skipping the folder also yields False, so callers cannot tell "no folder selected"
            ' apart from a failed insert.
            retData.FolderEntryUpdated = False
        End If

        Return retData
    End Function

    Public Function CreateObjectRefInFolder _
    (ByVal piObjType As BExObjects.BExObjectType, ByVal piObjKey As String, ByVal piObjText As String, ByVal piCreateIn As OSFolderView, _
     Optional ByVal piParentForm As Form = Nothing, _
     Optional ByVal piDlgTitle As String = "", _
     Optional ByRef peMessages As BExMsg.BExMessages = Nothing _
     ) As OSCreateFolderRefResult Implements IOSServicesProvider.CreateObjectRefInFolder

        CheckObjTypeAndKey(piObjType, piObjKey)
        ' Any folder view other than Favorites maps to "RO".
        Dim FolderView As String = If(piCreateIn = OSFolderView.Favorites, "FA", "RO")
        mDataProv.ClearServerMessageHandler()
        ' The reference dialog's result is returned as is. No messages are handled here.
        Return CreateReferenceDialog.RunDialog(piParentForm, mDataProv, piObjType, piObjKey, piObjText, FolderView, piDlgTitle)
    End Function

    Public Function DeleteObject _
    (ByVal piObjType As BExObjects.BExObjectType, ByVal piObjKey As String, ByVal piCheckOnly As Boolean, ByVal piSilent As Boolean, Optional ByVal piCanDeleteIfLockedBySameUser As Boolean = False, _
     Optional ByVal piParentForm As Form = Nothing, _
     Optional ByVal piDlgTitle As String = "", _
     Optional ByRef peMessages As BExMsg.BExMessages = Nothing _
     ) As OSDeleteResult Implements IOSServicesProvider.DeleteObject

        CheckObjTypeAndKey(piObjType, piObjKey)
        mDataProv.ClearServerMessageHandler()
        Dim msgs As BExMsg.BExMessages
        ' Check-only mode stores the provider's deletion check in CheckResult, sets Deleted to
        ' False and reports no messages.
        If piCheckOnly Then
            Dim retData As OSDeleteResult = New OSDeleteResult
            retData.CheckResult = mDataProv.CheckDeleteObject(piObjType, piObjKey, "", msgs)
            retData.Deleted = False
            Return retData
        Else
            Dim retData As OSDeleteResult = mDataProv.DeleteObject(piObjType, piObjKey, "", piCanDeleteIfLockedBySameUser, False, msgs)
            ' A non-silent call lets OSGlobal.HandleDeleteObjectResult report the outcome against
            ' the parent form. A silent call instead returns the provider's messages through
            ' peMessages.
            If Not piSilent Then
                OSGlobal.HandleDeleteObjectResult(piParentForm, retData, piCanDeleteIfLockedBySameUser, piObjKey, msgs)
            Else
                peMessages = msgs
            End If
            Return retData
        End If
    End Function

    Public Function UpdateHistoryEntry(ByVal pObjType As BExObjects.BExObjectType, ByVal pObjKey As String, Optional ByRef peMessages As BExMsg.BExMessages = Nothing) As Boolean Implements IOSServicesProvider.UpdateHistoryEntry
        CheckObjTypeAndKey(pObjType, pObjKey)
        mDataProv.ClearServerMessageHandler()
        Dim messages As BExMsg.BExMessages
        ' Mirrors the history step of PostProcessSaveAsNew. A False result adds the same summary
        ' text.
        Dim retData As Boolean = mDataProv.UpdateHistoryEntry(pObjType, pObjKey, messages)
        Dim msgText As String
        If Not retData Then
            msgText = OSGlobal.TextPool("121", "Error occurred while updating history")
        Else
            msgText = ""
        End If
        HandleMessages(messages, msgText)
        Return retData
    End Function

    Public Function GetHistory(ByVal pObjType As BExObjects.BExObjectType, Optional ByRef peMessages As BExMsg.BExMessages = Nothing) As OSHistory Implements IOSServicesProvider.GetHistory
        CheckObjType(pObjType)
        mDataProv.ClearServerMessageHandler()
        Dim messages As BExMsg.BExMessages

        Dim retData As OSHistory = mDataProv.GetHistory(pObjType, messages)
        Dim msgText As String
        ' The provider signals a read failure by returning Nothing. That Nothing is passed on to
        ' the caller after the messages are shown.
        If retData Is Nothing Then
            msgText = OSGlobal.TextPool("122", "Error reading history.")
        Else
            msgText = ""
        End If

        HandleMessages(messages, msgText)
        Return retData
    End Function

    Public Function GetWhereUsedList(ByVal pObjType As BExObjects.BExObjectType, ByVal pObjKey As String, Optional ByRef peMessages As BExMsg.BExMessages = Nothing) As OSWhereUsedList Implements IOSServicesProvider.GetWhereUsedList
        CheckObjTypeAndKey(pObjType, pObjKey)
        mDataProv.ClearServerMessageHandler()
        Dim messages As BExMsg.BExMessages
        ' The where-used list comes from the deletion check, so nothing is deleted. Messages are
        ' handled without a summary.
        Dim retData As OSWhereUsedList = mDataProv.CheckDeleteObject(pObjType, pObjKey, "", messages).WhereUsedList
        HandleMessages(messages, "")
        Return retData
    End Function

    Private ReadOnly Property OpenSaveDialog() As OSDialogForm
        Get
            ' Creates the form on first use or after disposal. Otherwise the same instance is
            ' reused across open and save calls.
            If mOpenSaveDialog Is Nothing Then
                mOpenSaveDialog = New OSDialogForm
            End If
            Return mOpenSaveDialog
        End Get
    End Property

    Private ReadOnly Property CreateReferenceDialog() As OSFormCreateReference
        Get
            If mCreateRefDialog Is Nothing Then
                mCreateRefDialog = New OSFormCreateReference
            End If
            Return mCreateRefDialog
        End Get
    End Property

    Private Sub CheckObjTypeAndKey(ByVal piObjType As BExObjects.BExObjectType, ByVal piObjKey As String)
        ' A type of 0 counts as undefined. In Visual Basic, a key of Nothing also compares equal
        ' to "", so it is rejected as well.
        If piObjType = 0 Then
            Throw New OSInvalidArgumentException("Object type must be defined")
        End If

        If piObjKey = "" Then
            Throw New OSInvalidArgumentException("Object key must be specified")
        End If
    End Sub

    Private Sub CheckObjType(ByVal piObjType As BExObjects.BExObjectType)
        If piObjType = 0 Then
            Throw New OSInvalidArgumentException("Object type must be defined")
        End If
    End Sub

    ''' <summary>
    ''' Only OSFatalServerMsgException is caught. Any other exception from OSGlobal.HandleMessages
    ''' reaches the caller of the public method.
    ''' </summary>
    Private Sub HandleMessages(ByVal piMessages As BExMsg.BExMessages, ByVal piSummaryMsgText As String)
        Try
            OSGlobal.HandleMessages(piMessages, piSummaryMsgText, "", Nothing)
        Catch ex As OSFatalServerMsgException
            'already handled
        End Try
    End Sub

    Private Sub mOpenSaveDialog_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles mOpenSaveDialog.Disposed
        ' Dropping the reference makes OpenSaveDialog build a new form on next access instead of
        ' returning a disposed one.
        mOpenSaveDialog = Nothing
    End Sub

    Private Sub mCreateRefDialog_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles mCreateRefDialog.Disposed
        mCreateRefDialog = Nothing
    End Sub

    Public Function UserHasAssignedPFCGRoles() As Boolean Implements IOSServicesProvider.UserHasAssignedPFCGRoles
        ' Requests the save-mode nodes of the "RO" view for the FavoritesNode type, which is the
        ' view PostProcessSaveAsNew treats as roles.
        Dim pars As New OSGetNodesIParams(BExObjects.BExObjectType.FavoritesNode, OSMode.Save, "RO", "")
        Dim retParams As OSGetNodesEParams = Nothing
        Dim retData As OSNodeData = Nothing
        Dim Messages As BExMsg.BExMessages = Nothing
        mDataProv.GetNodes(pars, retParams, retData, Messages)
        HandleMessages(Messages, "")
        ' Any returned node counts as an assigned role. An empty table makes SaveObjectAsNew
        ' refuse to save when favorites are disabled.
        Return retParams.NodesTable.Count > 0
    End Function
End Class
