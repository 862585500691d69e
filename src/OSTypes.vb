''' <summary>
''' Possible results of open/save dialogs
''' </summary>
Friend Enum OSDeleteDialogResult
  ''' <summary>
  ''' Cancel is 0, the default, so an unset result reads as Cancel.
  ''' </summary>
  Cancel = 0
  DeleteReference
  DeleteObject
End Enum

''' <summary>
''' List of possible data provider types
''' </summary>
Public Enum OSDataProvType
  ''' <summary>
  ''' The only member, so it is also the default.
  ''' </summary>
  System70 ' SAP System 7.00 and higher
End Enum

''' <summary>
''' Result of the DeleteObject check
''' </summary>
Public Structure OSCheckResult

  ''' <summary>
  ''' Is the techname (or id respectively) of the object ok
  ''' </summary>
  Public OverallOK As Boolean   ' is techname in general OK (e.g. right syntax)
  Public TechNameOK As Boolean  ' can object agv. techname be created (e.g. object exists)
  ''' <summary>
  ''' Object exists already on the server
  ''' </summary>
  Public ObjExists As Boolean
  ''' <summary>
  ''' Current user  has the right to create, delete etc. the object
  ''' </summary>
  Public Authorized As Boolean
  ''' <summary>
  ''' Object is locked by the same user (we allow overwriting your own locked objects for some types,
  ''' objects locked by other users can never be changed)
  ''' </summary>
  Public ObjLockedByUser As Boolean
  ''' <summary>
  ''' Name of the user that locks the object
  ''' </summary>
  Public LockUser As String
  ''' <summary>
  ''' Where used list giving details which other objects use the object
  ''' </summary>
  Public WhereUsedList As OSWhereUsedList

End Structure

''' <summary>
''' CheckSaveObject / CheckDeleteObject
''' </summary>
Friend Enum OSCheckType
  [Save]   ' Check if the object can be saved. If the object already exists, then overwriting will be checked.
  [Delete] ' Check if the object can be deleted.
End Enum

Friend Enum OSAlterAction
  Create
  Delete
  Rename
End Enum


''' <summary>
''' Result of the DeleteObject check
''' </summary>
Public Structure OSDeleteResult

  ''' <summary>
  ''' Indicates if the object could be deleted
  ''' </summary>
  Public Deleted As Boolean
  ''' <summary>
  ''' For details on the check results see structure OSCheckResults
  ''' </summary>
  Public CheckResult As OSCheckResult

End Structure

''' <summary>
''' Result of CreateObjectRefInFolder. The reference and the folder are reported separately.
''' </summary>
Public Structure OSCreateFolderRefResult

  Public ReferenceCreated As Boolean
  Public FolderCreated As Boolean

End Structure
