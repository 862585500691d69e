' Declares the public contract for working with server objects: opening, saving as new, creating
' folder references, deleting, history and where-used lookups. Every function except
' UserHasAssignedPFCGRoles takes an optional ByRef BExMessages through which the implementation
' can hand back messages. The dialog-driven calls also take an optional parent form and dialog
' title. PostProcessSaveAsNew consumes the OSSaveAsNewResult of SaveObjectAsNew, so the two are
' called in that order.
Imports System.Windows.Forms
Imports dramevel.bi.et.common
Imports dramevel.bi.et.common.BExMsg
Imports System.Runtime.InteropServices
Imports dramevel.bi.et.common.BExObjects

Public Interface IOSServicesProvider

  Function OpenObject(ByVal pServiceObjType As BExObjectType, _
            Optional ByVal pSelectableSubObjTypes() As BExObjectType = Nothing, _
            Optional ByVal pParentForm As System.Windows.Forms.Form = Nothing, _
            Optional ByVal pDlgTitle As String = "", _
            Optional ByRef peMessages As BExMessages = Nothing) As OSOpenResult


  Function SaveObjectAsNew(ByVal pObjectType As BExObjectType, _
                         Optional ByVal pTechName As String = "", _
                         Optional ByVal pText As String = "", _
                         Optional ByVal pParentForm As System.Windows.Forms.Form = Nothing, _
                         Optional ByVal pDlgTitle As String = "", _
                         Optional ByRef peMessages As BExMessages = Nothing) As OSSaveAsNewResult

  ''' <summary>
  ''' Takes the OSSaveAsNewResult produced by SaveObjectAsNew, so it can only run after that call
  ''' has returned.
  ''' </summary>
  Function PostProcessSaveAsNew(ByVal pSaveResult As OSSaveAsNewResult, _
                  Optional ByRef peMessages As BExMessages = Nothing) As OSPostProcSaveAsNewResult

  Function CreateObjectRefInFolder(ByVal piObjType As BExObjectType, ByVal piObjKey As String, ByVal piObjText As String, _
                            ByVal piCreateIn As OSFolderView, _
                            Optional ByVal pParentForm As System.Windows.Forms.Form = Nothing, _
                            Optional ByVal pDlgTitle As String = "", _
                            Optional ByRef peMessages As BExMessages = Nothing) As OSCreateFolderRefResult

  ''' <summary>
  ''' Returns an OSDeleteResult, which carries both the Deleted flag and the OSCheckResult, so a
  ''' caller using pCheckOnly can still read the check outcome.
  ''' </summary>
  Function DeleteObject(ByVal pObjType As BExObjectType, _
                       ByVal pObjKey As String, _
                       ByVal pCheckOnly As Boolean, _
                       ByVal pSilent As Boolean, _
                       Optional ByVal pCanDeleteIfLockedBySameUser As Boolean = False, _
                       Optional ByVal pParentForm As System.Windows.Forms.Form = Nothing, _
                       Optional ByVal pDlgTitle As String = "", _
                       Optional ByRef peMessages As BExMessages = Nothing) As OSDeleteResult

  Function UpdateHistoryEntry(ByVal pObjType As BExObjectType, _
                              ByVal pObjKey As String, _
                              Optional ByRef peMessages As BExMessages = Nothing) As Boolean


  Function GetHistory(ByVal pObjType As BExObjectType, _
                      Optional ByRef peMessages As BExMessages = Nothing) As OSHistory

  Function GetWhereUsedList(ByVal pObjType As BExObjectType, ByVal pObjKey As String, _
                            Optional ByRef peMessages As BExMessages = Nothing) As OSWhereUsedList

  Function UserHasAssignedPFCGRoles() As Boolean

  ''' <summary>
  ''' The same B4HANA switch is also declared on IOSDataProvider.
  ''' </summary>
  Property B4HANA() As Boolean

  Property EnableFavorites() As Boolean

End Interface
