' Plain data describing one view of an object type: its ID, caption, folder and favorites
' abilities, sort settings and whether it can be used when saving.
Imports System.Windows.Forms

Friend Class OSViewInfo

  ''' <summary>
  ''' Short view-type codes exposed as constants.
  ''' </summary>
  Public Const CViewSearch As String = "SE" ' view type constants
  Public Const CViewHistory As String = "HI"
  Public Const CViewFavorites As String = "FA"
  Public Const CViewRoles As String = "RO"
  Public Const CViewInfoAreas As String = "FO"
  Public Const CViewProperties As String = "PR"

  Public ViewID As String
  Public Caption As String
  Public AllowsSubFolders As Boolean
  Public AllowsAddToFavos As Boolean
  Public AllowsMaintainLinks As Boolean
  Public SortBy As OSNodeDataComponent
  Public SortOrder As System.Windows.Forms.SortOrder
  ''' <summary>
  ''' Read by OSObjTypeInfo.Views(OSMode.Save) to filter the views offered when saving.
  ''' </summary>
  Public SupportsSave As Boolean

End Class
