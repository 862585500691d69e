' Describes the capabilities of one object type: which flags it has for tech name, attribute,
' properties and deletion, given once at construction. The favorites flag is derived from the type
' alone. The search attribute list and the view list start empty, and callers fill them through
' the returned list references. Views(mode) returns either the full view list or only the views
' that support saving.
Imports dramevel.bi.et.common
Imports dramevel.bi.et.common.BExObjects

Friend Class OSObjTypeInfo

  ''' Membervariables
  '''==========================================================
  Private mObjType As BExObjectType
  Private mObjTypeServerString As String     ' Not yet supported!
  Private mObjTypeText As String
  Private mHasTechName As Boolean
  Private mTechNameIsKey As Boolean
  Private mHasProperties As Boolean
  Private mAllowDelete As Boolean
  Private mAllowDeleteIfUsed As Boolean
  Private mAllowAddToFavorites As Boolean
  Private mHasAttr As Boolean
  Private mAttrText As String
  Private mSearchAttributes As OSAttributeList
  Private mViews As OSViewInfoList 'views

  Public Sub New(ByVal pObjType As BExObjectType, _
                 ByVal pObjTypeServerString As String, _
                 ByVal pObjTypeText As String, _
                 ByVal pHasTechName As Boolean, _
                 ByVal pTechNameIsKey As Boolean, _
                 ByVal pHasAttr As Boolean, _
                 ByVal pAttrText As String, _
                 ByVal pHasProperties As Boolean, _
                 ByVal pAllowDelete As Boolean, _
                 ByVal pAllowDeleteIfUsed As Boolean)

    'create new instance
    mObjType = pObjType
    mObjTypeServerString = pObjTypeServerString
    mObjTypeText = pObjTypeText
    mHasTechName = pHasTechName
    mTechNameIsKey = pTechNameIsKey
    mHasAttr = pHasAttr
    mAttrText = pAttrText
    ' Starts empty; SearchAttributes returns this same instance, which is how entries get added.
    mSearchAttributes = New OSAttributeList
    mHasProperties = pHasProperties
    mAllowDelete = pAllowDelete
    mAllowDeleteIfUsed = pAllowDeleteIfUsed
    ' Favorites support is fixed by the object type; no constructor argument affects it.
    mAllowAddToFavorites = mObjType = BExObjectType.RKF_QUERY OrElse _
                           mObjType = BExObjectType.RKF_QUERYVIEW OrElse _
                           mObjType = BExObjectType.RKF_WORKBOOK OrElse _
                           mObjType = BExObjectType.RKF_WORKBOOKTEMPLATE OrElse _
                           mObjType = BExObjectType.RKF_WEBTEMPLATE OrElse _
                           mObjType = BExObjectType.MDP_CELLDEFINITION OrElse _
                           mObjType = BExObjectType.MDP_CONDITIONSET OrElse _
                           mObjType = BExObjectType.MDP_EXCEPTIONSET OrElse _
                           mObjType = BExObjectType.MDP_VARIABLESET OrElse _
                           mObjType = BExObjectType.MDP_PRODUCTIVEREPORT

    mViews = New OSViewInfoList

  End Sub

  '''Properties
  '''===========================================================
  Public ReadOnly Property ObjType() As BExObjectType
    Get
      Return mObjType
    End Get
  End Property

  Public ReadOnly Property ObjTypeServerString() As String
    Get
      Return mObjTypeServerString
    End Get
  End Property

  Public ReadOnly Property ObjTypeText() As String
    Get
      Return mObjTypeText
    End Get
  End Property

  Public ReadOnly Property HasTechName() As Boolean
    Get
      Return mHasTechName
    End Get
  End Property

  Public ReadOnly Property HasAttribute() As Boolean
    Get
      Return mHasAttr
    End Get
  End Property

  Public ReadOnly Property TechNameIsKey() As Boolean
    Get
      Return mTechNameIsKey
    End Get
  End Property

  ''' <summary>
  ''' The key is the string conversion of ObjType.
  ''' </summary>
  Public ReadOnly Property Key() As String
    Get
      Return CStr(Me.ObjType)
    End Get
  End Property

  Public ReadOnly Property SearchAttributes() As OSAttributeList
    Get
      Return Me.mSearchAttributes
    End Get
  End Property

  Public ReadOnly Property HasProperties() As Boolean
    Get
      Return mHasProperties
    End Get
  End Property

  'Returns True, if you can delete the object
  Public ReadOnly Property AllowDelete() As Boolean
    Get
      Return mAllowDelete
    End Get
  End Property

  'Returns True, if you can overwrite the given object with the same name
  Public ReadOnly Property AllowOverwrite() As Boolean
    Get
      ' Overwriting is allowed exactly when deleting is allowed.
      Return Me.AllowDelete
    End Get
  End Property

  'Returns True, if you an delete the object also if there are references to it
  Public ReadOnly Property AllowDeleteIfUsed() As Boolean
    Get
      Return mAllowDeleteIfUsed
    End Get
  End Property

  Public ReadOnly Property AllowAddToFavorites() As Boolean
    Get
      Return Me.mAllowAddToFavorites
    End Get
  End Property

  Public ReadOnly Property SupportsAdvancedSearch() As Boolean
    Get
      ' Advanced search is offered only when at least one search attribute has been added.
      Return Not Me.mSearchAttributes Is Nothing AndAlso _
             Me.mSearchAttributes.Count > 0
    End Get
  End Property

  Public ReadOnly Property Views(ByVal piMode As OSMode) As OSViewInfoList
    Get

      ' Open returns the live list itself. Save returns a new filtered list. Any other mode
      ' returns Nothing. Example: with two views where only the second has SupportsSave, Save
      ' yields a one-element list.
      Select Case piMode

        Case OSMode.Open

          Return Me.mViews

        Case OSMode.Save

          Dim lRetVal As New OSViewInfoList
          Dim lLoopView As OSViewInfo

          For Each lLoopView In Me.mViews
            If lLoopView.SupportsSave Then
              lRetVal.Add(lLoopView)
            End If
          Next

          Return lRetVal

        Case Else

          Return Nothing

      End Select

    End Get
  End Property

  Public ReadOnly Property Views() As OSViewInfoList
    Get
      Return Me.mViews
    End Get

  End Property

End Class
