Imports dramevel.bi.et.common
Imports dramevel.bi.et.common.BExObjects
Imports dramevel.bi.et.common.BExMsg
Imports dramevel.bi.et.common.BExMethodResult
Imports dramevel.bi.et.BExCommunication


''' <summary>
''' Server operations behind the dialogs. Messages come back through the ByRef message list of
''' each call.
''' </summary>
Friend Interface IOSDataProvider

  'List methods
  Function GetNodes(ByVal pIParams As OSGetNodesIParams, _
                     ByRef pEParams As OSGetNodesEParams, _
                     ByRef pViewNodeData As OSNodeData, _
                     ByRef peMsgList As BExMessages) As Boolean
  ''' <summary>
  ''' Returns the matching nodes as a flat table. Details of the outcome come through peMsgList.
  ''' </summary>
  Function SearchNodes(ByVal piParams As OSSearchParams, _
                       ByRef peMsgList As BExMessages) As OSNodesTable

  ' Object type properties
  Function GetObjTypeInfo(ByVal piObjType As BExObjectType) As OSObjTypeInfo

  ''' <summary>
  ''' Drops the type descriptions, so the next GetObjTypeInfo call has to build them again.
  ''' </summary>
  Sub ClearObjTypeInfo()

  ' History methods
  Function UpdateHistoryEntry(ByVal piObjType As BExObjectType, _
                              ByVal piObjKey As String, _
                              ByRef peMsgList As BExMessages) As Boolean


  ' Favorites methods
  Function CreateFolder(ByVal piViewID As String, _
                         ByVal piParentFolderKey As String, _
                         ByVal piText As String, _
                         ByRef peMsgList As BExMessages) As OSNodeData
  Function CreateFolderEntry(ByVal piViewID As String, _
                             ByVal piObjType As BExObjectType, _
                             ByVal piObjKey As String, _
                             ByVal piText As String, _
                             ByVal piParentFolderKey As String, _
                             ByRef peMsgList As BExMessages) As OSNodeData
  Function DeleteHistoryEntry(ByVal piObjType As BExObjectType, _
                              ByVal piObjKey As String, _
                              ByRef peMsgList As BExMessages) As Boolean
  ''' <summary>
  ''' Deletes the specified folder in a user folder view
  ''' </summary>
  ''' <param name="piViewID">Name of the view (id returned by GetListTypeInfo())</param>
  ''' <param name="piFolderKey">specifies the user folder by its id</param>
  ''' <param name="peMsgList">buffer to get information about delete operation</param>
  ''' <returns>true : if the object has been deleted,false : if the object exists but could not be deleted, 
  ''' throws occurs exception if the object does not exists.</returns>
  ''' <remarks></remarks>
  Function DeleteFolder(ByVal piViewID As String, _
                       ByVal piFolderKey As String, _
                       ByRef peMsgList As BExMessages) As OSDeleteResult
  ''' <summary>
  ''' Deletes an entry from a user folder view
  ''' </summary>
  ''' <param name="piViewID">Name of the view (id returned by GetListTypeInfo())</param>
  ''' <param name="piObjKey">child object id of the folder to be deleted</param>
  ''' <param name="piFolderObjKey">folder id from where the folder need to be deleted</param>
  ''' <returns>true : if the object has been deleted,false : if the object exists but could not be deleted , 
  ''' throws occurred exception if the object does not exists.</returns>
  ''' <remarks></remarks>
  Function DeleteFolderEntry(ByVal piViewID As String, _
                       ByVal piObjKey As String, _
                        ByVal piFolderObjKey As String, _
                       ByRef peMsgList As BExMessages) As OSDeleteResult

  ''' <summary>
  ''' Renames the folder given by piParentFolderKey to piText.
  ''' </summary>
  Function RenameFolder(ByVal piViewID As String, _
                        ByVal piParentFolderKey As String, _
                        ByVal piText As String, _
                        ByRef peMsgList As BExMessages) As Boolean

  Function GetProperties(ByVal piObjType As BExObjectType, _
                         ByVal piObjKey As String, _
                         ByRef peMsgList As BExMessages) As OSParameterList

  ''' <summary>
  ''' Check only; the result reports existence, authorization, lock owner and where-used list.
  ''' </summary>
  Function CheckDeleteObject(ByVal piObjType As BExObjectType, _
                             ByVal piObjKey As String, _
                             ByVal piObjTechName As String, _
                             ByRef peMsgList As BExMessages) As OSCheckResult

  ''' <summary>
  ''' Check only; overwriting is checked when the object already exists.
  ''' </summary>
  Function CheckSaveObject(ByVal piObjType As BExObjectType, _
                           ByVal piObjKey As String, _
                           ByVal piObjTechName As String, _
                           ByRef peMsgList As BExMessages) As OSCheckResult

  ''' <summary>
  ''' The two flags are inputs from the caller and widen which objects may be deleted.
  ''' </summary>
  Function DeleteObject(ByVal piObjType As BExObjectType, _
                     ByVal piObjKey As String, _
                     ByVal piObjTechName As String, _
                     ByVal piCanDeleteIfLockedBySameUser As Boolean, _
                     ByVal piCanDeleteIfUsed As Boolean, _
                     ByRef peMsgList As BExMessages) As OSDeleteResult


  ' Method returns the history entries for the given object type
  ' If objType is initial, then all object types are returned
  ' ======================================================================
  Function GetHistory(ByVal piObjType As BExObjectType, _
                      ByRef peMsgList As BExMessages) As OSHistory


  'message list for cleaning up the message list
  Sub ClearServerMessageHandler()

  ''' <summary>
  ''' Takes an array, so several object types can be cleared in one call.
  ''' </summary>
  Function ClearHistory(ByVal piObjType() As BExObjectType, _
                        ByRef peMsgList As BExMessages) As Boolean


  'Property to check if B4HANA working is enables so that backend service can be called
  Property B4HANA() As Boolean

  'Does your backend system support the transports?
  ReadOnly Property CanNotHandleTransportPopups() As Boolean

End Interface
