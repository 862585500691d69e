Imports dramevel.bi.et.common
Imports dramevel.bi.et.common.BExObjects
Imports dramevel.bi.et.common.BExMsg

''' <summary>
''' Shared helpers for the open and save dialogs: display texts, image indexes, server message boxes
''' and delete confirmations. All members are Shared; state kept here is shared by every dialog.
''' </summary>
Friend Class OSGlobal

    Private Shared mImageList As ImageList

    ''' <summary>
    ''' Builds the text shown for a node from its text and key, in the order set by pMode. The key
    ''' is always wrapped in brackets by KeyDisplay.
    ''' </summary>
    Public Shared Function DisplayText(ByVal pMode As OSDisplayType, ByVal pText As String, ByVal pKey As String) As String
        Select Case pMode
            ' Text "Sales" and key "Z1" give "Sales [Z1]"; KeyAndText gives "[Z1] Sales". If
            ' either part is empty, only the other part is returned, with no separating blank.
            Case OSDisplayType.TextAndKey
                If OSGlobal.IsEmpty(pText) Then
                    If IsEmpty(pKey) Then
                        Return ""
                    Else
                        Return OSGlobal.KeyDisplay(pKey)
                    End If
                Else
                    If IsEmpty(pKey) Then
                        Return pText
                    Else
                        Return (pText & " " & OSGlobal.KeyDisplay(pKey))
                    End If
                End If

            Case OSDisplayType.KeyAndText
                If OSGlobal.IsEmpty(pText) Then
                    If IsEmpty(pKey) Then
                        Return ""
                    Else
                        Return OSGlobal.KeyDisplay(pKey)
                    End If
                Else
                    If IsEmpty(pKey) Then
                        Return pText
                    Else
                        Return (OSGlobal.KeyDisplay(pKey) & " " & pText)
                    End If
                End If

            ' Returned as passed, so it may be Nothing; the callers' fallback relies on comparing
            ' the result with "".
            Case OSDisplayType.TextOnly
                Return pText

            ' A Nothing or empty key yields "" here, not "[]".
            Case OSDisplayType.KeyOnly
                Return (OSGlobal.KeyDisplay(pKey))

            ' Unknown modes show nothing rather than throwing.
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Text for one column (piComponent) of a tree node. Never returns Nothing for the attribute
    ''' and last-changed columns; for ObjectSelf it may when text and key are both Nothing.
    ''' </summary>
    Public Shared Function GetNodeDisplayText(ByVal piNodeData As OSNodeData, ByVal piComponent As OSNodeDataComponent, ByVal piDisplayType As OSDisplayType) As String
        Dim lResult As String

        With piNodeData
            ' Klaerung: Wieso wird hat der Folder eine Technic Name? Gibt es andere Objekte, ohne solche?
            ' BW-Folder es haben, andere Objekten aber nicht?
            ' Wenn ja, dann darf man nicht so einfach technischen Namen hier auch ohne weitere Ueberpruefung angeben,
            ' wenn doch, dann ist es gefaehrlich, ob Technic Name stimmt, da er immer gefuellt ist.
            Select Case piComponent
                Case OSNodeDataComponent.ObjectSelf
                    ' The display text follows the convention; web templates show their text only.

                    If OSGlobal.CheckServerFlag("OSD_SHOW_WB_TECHNAME", "X") Then
                        ' Flag set, or no server connection at all (CheckServerFlag then returns
                        ' True): every object type shows its key.
                        lResult = OSGlobal.DisplayText(piDisplayType, .Text, .TechName)
                    ElseIf piNodeData.ObjType = BExObjectType.eWebTemplate Then
                        ' Web templates drop their key only when the server flag is not set.
                        lResult = OSGlobal.DisplayText(piDisplayType, .Text, Nothing)
                    Else
                        lResult = OSGlobal.DisplayText(piDisplayType, .Text, .TechName) 'BEXCR HTMLCR071: HTML Commercial Workbooks.
                    End If
                    ' An empty result, e.g. KeyOnly with an empty key, falls back to the plain
                    ' text, then to the technical name, so the node never shows a blank label
                    ' while either exists.
                    If (lResult = "") Then
                        If (.Text <> "") Then
                            lResult = .Text
                        ElseIf (.TechName <> "") Then
                            lResult = .TechName
                        End If
                    ElseIf (lResult = "[SAP_BW__FAVORITES_]") Or (lResult = "[SAP_BW__USER_MENU_]") Then
                        ' Talking to OLAP yields strange names here
                        lResult = .Text
                    End If

                Case OSNodeDataComponent.Attribute
                    ' Folders have no attribute, so that column stays empty for them.
                    If .IsFolder Then
                        lResult = ""
                    Else
                        lResult = OSGlobal.DisplayText(piDisplayType, .AttributeText, .AttributeKey)
                    End If

                Case OSNodeDataComponent.LastChanged
                    ' An initial value shows an empty cell rather than a default date.
                    If (.LastChangedIsInitial) Then
                        lResult = ""
                    Else
                        lResult = .LastChanged.ToString("g") ' Includes localization of Date and Time. Is not handling calendar (which we do not use).
                    End If

                Case Else
                    lResult = ""

            End Select
        End With

        Return lResult
    End Function

    ''' <summary>
    ''' Tests a custom property of the server connection against iTargetValue. Without a connection
    ''' every flag counts as set, whatever value is asked for.
    ''' </summary>
    Public Shared Function CheckServerFlag(ByVal iFlag As String, Optional ByVal iTargetValue As String = "X") As Boolean
        If Communication.CommunicationFactory.SAPConnection Is Nothing Then
            Return True ' TO got to LocalFileSystem  
        Else
            Dim val As String = Communication.CommunicationFactory.SAPConnection.CustomPropertyGet(iFlag)
            ' A missing property comes back as Nothing and counts as not set. The comparison is
            ' ordinal and case-sensitive, so "x" does not match "X".
            Return iTargetValue.Equals(val)
        End If
    End Function

    Private Shared Function IsEmpty(ByVal pString As String) As Boolean
        Return (pString Is Nothing OrElse pString = "")
    End Function

    Private Shared Function KeyDisplay(ByVal pKey As String) As String
        ' In VB, Nothing = "" is True, so a Nothing key also yields "".
        If (pKey = "") Then
            Return ""
        Else
            Return "[" & pKey & "]"
        End If
    End Function

    ''' <summary>
    ''' System independent debugging support.
    ''' </summary>
    Public Shared Sub DebugMessage(ByVal pMsg As String)
        MsgBox(pMsg)
    End Sub

    ''' <summary>
    ''' Returns the index of the correct image in OSImageListLocal
    ''' </summary>
    ''' <param name="pObjType">An object in the Open- or Save-Dialog, identified by ObjectType and showing with mode OpenObject or SaveObject</param>
    ''' <returns>Image index in OSImageListLocal</returns>
    Public Shared Function GetObjectTypeLocalImageIndex(ByVal pObjType As BExObjectType) As Integer
        ' see also GetTemplateImageIndex in Layout UI Tree
        Select Case pObjType
            Case BExObjectType.eWebApplication
                Return ImageIndex.SAPBW_32x16
            Case BExObjectType.eReportingMap, _
            BExObjectType.eReportingMap_SP4
                Return ImageIndex.REPORTINGMAP_22X16
            Case BExObjectType.eWebTemplate
                Return ImageIndex.WT_20x20
            Case BExObjectType.eDocument
                Return ImageIndex.Document
            Case BExObjectType.eExternalLink, _
            BExObjectType.eCorporatePortalLink, _
            BExObjectType.eHyperlink
                Return ImageIndex.Hyperlink_20x20
            Case BExObjectType.eReportingLayout
                Return ImageIndex.EXCEL
            Case BExObjectType.eSelectionJump
                Return ImageIndex.ARROW_BLUE2RIGHT
            Case BExObjectType.eTextSymbol
                Return ImageIndex.LETTER_C_22x16
            Case BExObjectType.eDatasourceInfoProvider
                Return ImageIndex.POID_16X20
            Case BExObjectType.eDatasourceQuery
                Return ImageIndex.EBQ_32x16
            Case BExObjectType.eDatasourceMultiprovider
                Return ImageIndex.EBMP_25x12
            Case BExObjectType.eDatasourceBWATemplate, _
                 BExObjectType.eDatasourceWizardQuery, _
                 BExObjectType.eDatasourceQueryTemplate
                Return ImageIndex.WB_PageTemplate_16x20
            Case BExObjectType.eWorkbookTemplate
                Return ImageIndex.WBT_20x20
            Case BExObjectType.ePassThrough
                Return ImageIndex.Formula_22x16
            Case BExObjectType.eDatasourceTransientProvider
                Return ImageIndex.TS_16x20
            Case BExObjectType.eDatasourceBICSConnection
                Return ImageIndex.DatasourcesOlapBWConnection_16x20
            Case BExObjectType.eDatasourceBICSProviderConnection, _
                 BExObjectType.eDatasourceWebItemQ
                Return ImageIndex.DatasourcesOlapBWProviderConnection_16x20
            Case BExObjectType.eDatasourceBICSAProviderConnection
                Return ImageIndex.DatasourcesOlapBWAProviderConnection_16x20
            Case BExObjectType.eFilter
                Return ImageIndex.FILTER_22x16
            Case BExObjectType.eVariableContainer
                Return ImageIndex.Container
            Case BExObjectType.eDOC_CHM
                Return ImageIndex.CHM
            Case BExObjectType.eDatasourceDocLink
                Return ImageIndex.DocumentLink_16x20
            Case BExObjectType.eDatasourceDocAttachment
                Return ImageIndex.DocumentAttachment_16x20
            ' Object types not listed here, such as eWorkbook, get the placeholder image.
            Case Else
                Return ImageIndex.Placeholder
        End Select
    End Function

    ''' <summary>
    ''' Only three types get their own folder icon. eHyperlink, unlike the object icons, falls back
    ''' to the plain folder.
    ''' </summary>
    Public Shared Function GetFolderObjectLocalImageIndex(ByVal pObjType As BExObjectType) As Integer
        Select Case pObjType
            Case BExObjectType.eWebApplication
                Return ImageIndex.SAPBW_FOLDER
            Case BExObjectType.eExternalLink, BExObjectType.eCorporatePortalLink
                Return ImageIndex.Hyperlink_FOLDER
            Case BExObjectType.eWorkbook
                Return ImageIndex.WB_FOLDER
            Case Else
                Return ImageIndex.Folder_20x20
        End Select
    End Function

#Region " FormMessage "
    ''' <summary>
    ''' One provider for all dialogs; this class only stores it and never sets it itself.
    ''' </summary>
    Private Shared mDataProv As IOSDataProvider

    Public Shared Property DataProv() As IOSDataProvider
        Get
            Return mDataProv
        End Get
        Set(ByVal value As IOSDataProvider)
            mDataProv = value
        End Set
    End Property

    ''' <summary>
    ''' An empty title is replaced by the parent form's caption; with no parent the box has no
    ''' title.
    ''' </summary>
    Public Shared Sub MsgAuthorizationError(ByVal piParent As Form, _
                                      ByVal pDlgTitle As String, _
                                      ByVal piMessages As BExMessages)
        Dim lBoxText As String = OSGlobal.TextPool("103", "You have insufficient permissions to complete this operation.")
        If pDlgTitle = "" Then
            If Not piParent Is Nothing Then pDlgTitle = piParent.Text
        End If
        OSGlobal.HandleMessages(piMessages, lBoxText, pDlgTitle, piParent)
    End Sub

    Public Shared FirstPathRoot As OSFolderInfo

    ''' <summary>
    ''' Generates an error message that object is locked based on passed data.
    ''' </summary>
    ''' <param name="pLockUser">User ID of the user who has the object locked.</param>
    ''' <param name="piParent">Owner Forms.</param>
    ''' <param name="pDlgTitle">Message dialog title. If not assigned, then 
    ''' <paramref name="piParent"></paramref>.Text value will be used.</param>
    ''' <param name="piMessages">Message Log.</param>
    Public Shared Sub MsgLockError(ByVal piParent As Form, _
                                                    ByVal pLockUser As String, _
                                                    ByVal pDlgTitle As String, _
                                                    ByVal piMessages As BExMessages)
        ' Lock error message
        Dim lBoxText As String
        ' Without a lock user the generic text (101) is used, so no empty name appears in quotes.
        If pLockUser <> "" Then
            lBoxText = OSGlobal.TextPool("057", "The operation can not be completed because the object is locked by user '&1'.", pLockUser)
        Else
            lBoxText = OSGlobal.TextPool("101", "The operation can not be completed because the object is locked.")
        End If

        If pDlgTitle = String.Empty Then
            ' There is no passed title, possibly have parent form
            If Not piParent Is Nothing Then pDlgTitle = piParent.Text
        End If

        OSGlobal.HandleMessages(piMessages, lBoxText, pDlgTitle, piParent)
    End Sub

    ' Where-used-list
    ''' <param name="pWhereUsedList">The where used list to display in the dialog</param>
    ''' <param name="piObjectText">The name of the object the deletion is attempted for</param>
    ''' <param name="piOverwrite">If true, we display "can not be overwritten" requirements text. If false,
    ''' display "can not be deleted".</param>
    Public Shared Sub MsgErrorAndWhereUsedList(ByVal piParent As Form, _
                                         ByVal pWhereUsedList As OSWhereUsedList, _
                                         ByVal pDlgTitle As String, _
                                         ByVal piObjectText As String, _
                                         ByVal piOverwrite As Boolean)
        '  Show user where-used list.

        Dim lBoxTitle As String
        Dim lBoxText As String

        If pDlgTitle = String.Empty Then
            lBoxTitle = OSGlobal.TextPool("017", "Where-used-list")
        Else
            lBoxTitle = pDlgTitle
        End If

        If piOverwrite Then
            lBoxText = OSGlobal.TextPool("127", "'&1' is used by the following objects and can not be overwritten.", piObjectText)
        Else
            lBoxText = OSGlobal.TextPool("025", "'&1' is used by the following objects and can not be deleted.", piObjectText)
        End If

        ' Runs the shared dialog with the list only. Server messages are not shown here, so
        ' callers must show fatal ones before calling.
        OSGlobal.WhereUsedDialog.Run(piParent, lBoxTitle, lBoxText, pWhereUsedList)
    End Sub

    Public Shared Sub MsgObjectNotExistsError(ByVal piParent As Form, _
                                     ByVal piObjDisplayText As String, _
                                     ByVal piMessages As BExMessages)

        ' The empty title makes HandleMessages use the parent form's caption.
        Dim lBoxText As String = OSGlobal.TextPool("126", "Object '&1' does not exist in the server.", piObjDisplayText)
        OSGlobal.HandleMessages(piMessages, lBoxText, "", piParent)
    End Sub

    Public Shared ReadOnly Property WhereUsedDialog() As OSDialogWhereUsed
        Get
            ' Static local in a Shared property: one dialog instance, created on first access and
            ' reused by every caller.
            Static sDialog As OSDialogWhereUsed
            If sDialog Is Nothing Then
                sDialog = New OSDialogWhereUsed
            End If
            Return sDialog
        End Get
    End Property

    ''' <summary>
    ''' Shows the server messages, optionally under a summary text, then stops the caller if any
    ''' message is fatal. Passing no summary shows the server messages only when at least one must
    ''' be displayed.
    ''' </summary>
    Public Shared Sub HandleMessages(ByVal piMessages As BExMessages, Optional ByVal piSummaryErrorMsgText As String = "", Optional ByVal piTitle As String = "", Optional ByVal piOwnerForm As Form = Nothing)
        Dim lTitle As String = piTitle
        If lTitle = "" Then
            If Not piOwnerForm Is Nothing Then lTitle = piOwnerForm.Text
        End If

        ' 1. Summary Error Message
        If piSummaryErrorMsgText <> "" Then
            ' With nothing worth showing from the server, the summary appears alone in a plain
            ' box. Otherwise the summary heads the message list.
            If piMessages Is Nothing OrElse piMessages.Count = 0 OrElse piMessages.MaxMessageType.DisplayIsOptional Then
                MsgBox(piSummaryErrorMsgText, MsgBoxStyle.Exclamation, lTitle)
            Else
                BExMessageGlobal.BExMsgBox(piMessages, piSummaryErrorMsgText, lTitle, piOwnerForm)
            End If
        Else
            ' No summary error message: display the messages from the server
            If piMessages Is Nothing OrElse piMessages.MaxMessageType.DisplayIsOptional Then
                ' Returning here also skips the fatal check below.
                Exit Sub
            End If

            ' Heading used when the caller gave no summary text.
            piSummaryErrorMsgText = OSGlobal.TextPool("907", "Messages From Server:")
            ' Can not break BTX out of the form; their caption is the form's caption: lTitle = pOwnerForm.Text
            BExMessageGlobal.BExMsgBox(piMessages, piSummaryErrorMsgText, lTitle, piOwnerForm)
        End If

        ' 2. Fatal Error and Exception
        If Not piMessages Is Nothing AndAlso piMessages.MaxMessageType.IsFatalError Then
            ' The fatal check runs after the messages are shown, so the user sees the server's
            ' texts before the critical box.
            Dim lMsg As String = OSGlobal.TextPool("904", "Critical Server Error")
            MsgBox(OSGlobal.TextPool("908", "The server session may be terminated. Continuing work over this connection is unsafe or impossible.") _
                   & vbCrLf & OSGlobal.TextPool("909", "Logon to the server again to re-establish a valid connection."), MsgBoxStyle.Critical, lMsg)
            ' Always thrown after a fatal message, so every caller of this method and of the
            ' Handle*Result methods must expect OSFatalServerMsgException.
            Throw New OSFatalServerMsgException(piMessages)
        End If
    End Sub

    ''' <summary>
    ''' Handles errors return from DeleteReference and shows appropriate messages to the user
    ''' </summary>
    ''' <param name="piParent">Form to display the error</param>
    ''' <param name="piDelResult">Result data from DeleteReference</param>
    ''' <param name="piMessages">Output messages from the server</param>
    ''' <returns>True if the object was successfully deleted</returns>
    Public Shared Function HandleDeleteReferenceResult(ByVal piParent As Form, _
                                        ByVal piDelResult As OSDeleteResult, _
                                        ByVal piMessages As BExMessages) As Boolean

        ' Checked in this order: authorization, then lock, then the delete result. Only the first
        ' failing check is reported.
        If Not piDelResult.CheckResult.Authorized Then
            MsgAuthorizationError(piParent, "", piMessages)
            Return False

        ElseIf piDelResult.CheckResult.ObjLockedByUser Then
            MsgLockError(piParent, piDelResult.CheckResult.LockUser, "", piMessages)
            Return False

        ElseIf piDelResult.Deleted = False Then
            Dim lMsg As String = OSGlobal.TextPool("055", "Cannot Delete Entry")
            HandleMessages(piMessages, lMsg, "", piParent)
            Return False

        Else
            ' The delete has been performed but the server will show warnings if the object is in use
            HandleMessages(piMessages, , , piParent)
            ' Still called on success so server warnings and fatal errors reach the user.
            Return True
        End If
    End Function

    ''' <summary>
    ''' Handles errors return from DeleteFolder and shows appropriate messages to the user
    ''' </summary>
    ''' <param name="piParent">Form to display the error</param>
    ''' <param name="piDelResult">Result data from DeleteFolder</param>
    ''' <param name="piFolderDisplayText">Display string for the folder being deleted</param>
    ''' <returns>True if the folder was successfully deleted</returns>
    Public Shared Function HandleDeleteFolderResult(ByVal piParent As Form, _
                                         ByVal piDelResult As OSDeleteResult, _
                                         ByVal piFolderDisplayText As String, _
                                         ByVal piMessages As BExMessages) As Boolean

        If Not piDelResult.CheckResult.Authorized Then
            MsgAuthorizationError(piParent, "", piMessages)
            Return False

        ElseIf piDelResult.CheckResult.ObjLockedByUser Then
            MsgLockError(piParent, piDelResult.CheckResult.LockUser, "", piMessages)
            Return False

        ElseIf piDelResult.Deleted = False Then
            Dim lMsg As String = OSGlobal.TextPool("026", "Cannot Delete Folder")
            HandleMessages(piMessages, lMsg, , piParent)
            Return False
        Else
            ' The delete has been performed but the server will show warnings if the object is in use
            HandleMessages(piMessages, , , piParent)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Handles errors return from DeleteObject and shows appropriate messages to the user
    ''' </summary>
    ''' <param name="piParent">Form to display the error</param>
    ''' <param name="piDelResult">Result data from DeleteObject</param>
    ''' <param name="piMessages">Output messages from the server</param>
    ''' <returns>True if the object was successfully deleted</returns>
    Public Shared Function HandleDeleteObjectResult(ByVal piParent As Form, _
                                                            ByVal piDelResult As OSDeleteResult, _
                                                            ByVal piCanDeleteIfLockedBySameUser As Boolean, _
                                                            ByVal piObjDisplayText As String, _
                                                            ByVal piMessages As BExMessages) As Boolean

        ' Checked in this order: existence, authorization, lock, where-used list, delete result.
        ' Each failure shows its own message and returns False.
        If Not piDelResult.CheckResult.ObjExists Then
            ' Show message to the user Object '&1' Deleted already?', ' '&1' does not exist in the server
            MsgObjectNotExistsError(piParent, piObjDisplayText, piMessages)
            Return False
        End If

        If Not piDelResult.CheckResult.Authorized Then
            MsgAuthorizationError(piParent, "", piMessages)
            Return False
        End If

        If piDelResult.CheckResult.ObjLockedByUser Then
            ' Requires a live connection. The user name is upper-cased, and the match with
            ' LockUser is exact and case-sensitive.
            Dim lCurrentUser As String = Communication.CommunicationFactory.SAPConnection.BWUser.ToUpper
            Dim lLockedByCurrentUser As Boolean = piDelResult.CheckResult.LockUser = lCurrentUser
            ' A lock held by the current user is ignored only when the caller allows it; any other
            ' lock user blocks.
            If Not piCanDeleteIfLockedBySameUser OrElse Not lLockedByCurrentUser Then
                MsgLockError(piParent, piDelResult.CheckResult.LockUser, "", piMessages)
                Return False
            End If
        End If

        ' An object that is still in use is reported with its where-used list, even if the server
        ' also returned Deleted. Non-fatal server messages are not shown on this path.
        If piDelResult.CheckResult.WhereUsedList IsNot Nothing AndAlso piDelResult.CheckResult.WhereUsedList.Count > 0 Then
            ' The object is in use
            If Not piMessages Is Nothing AndAlso piMessages.MaxMessageType.IsFatalError Then
                ' Otherwise, the Server Fatal Error would not be shown
                HandleMessages(piMessages, , , piParent)
            End If
            MsgErrorAndWhereUsedList(piParent, piDelResult.CheckResult.WhereUsedList, "", piObjDisplayText, False)
            Return False
        End If

        ' Reached only when no where-used entries were returned.
        If Not piDelResult.Deleted Then
            Dim lMsg As String = OSGlobal.TextPool("059", "Cannot Delete Object")
            HandleMessages(piMessages, lMsg, , piParent)
            Return False

        Else
            ' The delete has been performed.
            HandleMessages(piMessages, , , piParent)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Handles errors return from ClearHistory and shows appropriate messages to the user
    ''' </summary>
    ''' <param name="piParent">Form to display the error</param>
    ''' <param name="piOK">Result of ClearHistory</param>
    ''' <param name="piMessages">Output messages from the server</param>
    ''' <returns>True if the objects were successfully removed from the history</returns>
    Public Shared Function HandleClearHistoryResult(ByVal piParent As Form, _
                                        ByVal piOK As Boolean, _
                                        ByVal piMessages As BExMessages) As Boolean

        ' The result is returned unchanged; this method only decides which messages to show.
        If piOK = False Then
            Dim lMsg As String = OSGlobal.TextPool("131", "History could not be cleared")
            HandleMessages(piMessages, lMsg, , piParent)
        Else
            HandleMessages(piMessages, , , piParent)
        End If
        Return piOK
    End Function

    ''' <summary>
    ''' Gets user confirmation to delete a folder
    ''' </summary>
    ''' <param name="pFolderText">The name of the folder</param>
    ''' <returns>True if the user selects Yes to the deletion request</returns>
    Public Shared Function QueryDeleteFolder(ByVal pFolderText As String) As Boolean
        Dim lText As String = OSGlobal.TextPool("023", "Do you want to delete folder '&1'?", pFolderText)
        Dim lCaption As String = OSGlobal.TextPool("054", "Delete Folder")
        Return MsgBox(lText, MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation, lCaption) = MsgBoxResult.Yes
    End Function

    ''' <summary>
    ''' Gets user confirmation to remove an entry from a folder
    ''' </summary>
    ''' <param name="pEntryText">The name of the object to remove</param>
    ''' <returns>True if the user selects Yes to the removal request</returns>
    Public Shared Function QueryDeleteFolderEntry(ByVal pEntryText As String) As Boolean
        Dim lText As String = OSGlobal.TextPool("024", "Do you want to remove entry '&1' from this view?", pEntryText)
        Dim lCaption As String = OSGlobal.TextPool("031", "Remove Entry")
        Return MsgBox(lText, MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation, lCaption) = MsgBoxResult.Yes
    End Function

    ''' <summary>
    ''' Gets user confirmation to delete an object
    ''' </summary>
    ''' <param name="pObjectText">The name of the object</param>
    ''' <returns>True if the user selects Yes to the deletion request</returns>
    Public Shared Function QueryDeleteObject(ByVal pObjectText As String) As Boolean
        Dim lText As String = OSGlobal.TextPool("119", "Do you want to delete '&1' permanently and with all references?", pObjectText)
        Dim lCaption As String = OSGlobal.TextPool("007", "Delete")
        Return MsgBox(lText, MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation, lCaption) = MsgBoxResult.Yes
    End Function

    ''' <summary>
    ''' Gets user confirmation to add a duplicate name to a folder
    ''' </summary>
    ''' <param name="pObjectText">The name of the object that's a duplicate</param>
    ''' <returns>True if the user selects Yes to the request</returns>
    Public Shared Function QueryAddDuplicateTextToFolder(ByVal pObjectText As String) As Boolean
        Dim lText As String = OSGlobal.TextPool("129", "There is already an entry '&1' in this folder. Do you want to create another one with the same text?", pObjectText)
        Dim lCaption As String = OSGlobal.TextPool("095", "Add to Folder")
        Return MsgBox(lText, MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation, lCaption) = MsgBoxResult.Yes
    End Function

    ''' <summary>
    ''' Gets user confirmation to overwrite an object
    ''' </summary>
    ''' <param name="piObjectText">The name of the object</param>
    ''' <returns>True if the user selects Yes to the overwrite request</returns>
    Public Shared Function QueryOverwriteObject(ByVal piParent As Form, ByVal piObjectText As String, Optional ByVal piWhereUsedList As OSWhereUsedList = Nothing) As Boolean
        Dim lText As String
        Dim lCaption As String
        ' The list is informational: the overwrite question follows whether or not it was shown. A
        ' non-Nothing empty list still opens the dialog.
        If piWhereUsedList IsNot Nothing Then
            lText = OSGlobal.TextPool("125", "The following objects are using '&1' and may become" & _
                                                               " unusable, if '&1' is deleted or overwritten.", piObjectText)
            lCaption = OSGlobal.TextPool("017", "Where-used-list")
            OSGlobal.WhereUsedDialog.Run(piParent, lCaption, lText, piWhereUsedList)
        End If
        ' piParent is required here; its caption titles the confirmation.
        lCaption = piParent.Text
        lText = OSGlobal.TextPool("124", "Are you sure to overwrite '&1'?", piObjectText)
        Return MsgBox(lText, MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.Exclamation, lCaption) = MsgBoxResult.Yes
    End Function

    ''' <summary>
    ''' Displays a warning that the current SAP GUI connection is using standalone-logon and will not work for the requested save-open action.
    ''' </summary>
    Public Shared Sub WarnGUINotAttached()
        Dim lText As String = OSGlobal.TextPool("132", "For this action you need to re-logon with option 'SAP GUI attached'.")
        MsgBox(lText, MsgBoxStyle.Exclamation)
    End Sub

    ''' <summary>
    ''' Reads a text by key from a server text report; iDefault is the text given for when the key
    ''' has no entry.
    ''' </summary>
    Private Shared Function TextPoolInt(ByVal iReportName As String, ByVal iKey As String, ByVal iDefault As String, ByVal ParamArray iArguments() As String) As String
        Return Communication.BExTextPool.BWTextReport(iReportName, iKey, iDefault, iArguments)
    End Function

    ''' <summary>
    ''' All dialog texts of this class are read from the RSOBJS_DIALOGTEXTS report. The key and the
    ''' English default must stay paired.
    ''' </summary>
    Public Shared Function TextPool(ByVal iKey As String, ByVal iDefault As String, ByVal ParamArray iArguments() As String) As String
        Return TextPoolInt("RSOBJS_DIALOGTEXTS", iKey, iDefault, iArguments)
    End Function
#End Region

#Region " Synchronization of connection access "
    ''' <summary>
    ''' Locking object to be used for thread-safe access to the connection (which is used asynchronously)
    ''' </summary>
    Friend Shared ReadOnly Property ConnectionSync() As Object
        Get
            ' Lock object for connection access. While connected this is the connection object
            ' itself, so every lock on the connection is serialized with this one.
            Static sDummy As New ArrayList
            If sDummy.Count = 0 Then sDummy.Add(42)
            ' The returned object changes when the connection state changes, so a lock taken
            ' before connecting does not exclude one taken after.
            If Communication.CommunicationFactory.Connected Then
                Return Communication.CommunicationFactory.SAPConnection
            Else
                Return sDummy
            End If
        End Get
    End Property
#End Region

End Class
