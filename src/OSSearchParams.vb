' Holds an immutable search request for a set of object types, either as a free-text search or as
' a search by attribute values. Each constructor fills every field, so the other mode's fields
' hold neutral values.
Imports dramevel.bi.et.common.BExObjects

Friend Class OSSearchParams

  Private mSearchString As String

  Private mSearchInText As Boolean

  Private mSearchInKey As Boolean

  Private mSearchOptions As OSAttributeValueList

  Private mSearchObjTypes As BExObjectType()

  ReadOnly Property SearchObjTypes() As BExObjectType()
    Get
      Return mSearchObjTypes
    End Get
  End Property

  Public ReadOnly Property SearchInText() As Boolean
    Get
      Return mSearchInText
    End Get

  End Property

  Public ReadOnly Property SearchInKey() As Boolean
    Get
      Return mSearchInKey
    End Get

  End Property

  ReadOnly Property SearchString() As String
    Get
      Return mSearchString
    End Get
  End Property

  ReadOnly Property SearchOptions() As OSAttributeValueList
    Get
      Return mSearchOptions
    End Get
  End Property

  ''' <summary>
  ''' Free-text search: note the argument order, with the key flag before the text flag. The options
  ''' are set to an empty list, not Nothing.
  ''' </summary>
  Sub New(ByVal piObjTypes() As BExObjectType, ByVal piSearchString As String, _
                                               ByVal piSearchKey As Boolean, _
                                               ByVal piSearchText As Boolean)
    mSearchObjTypes = piObjTypes
    mSearchString = piSearchString
    mSearchInKey = piSearchKey
    mSearchInText = piSearchText
    mSearchOptions = New OSAttributeValueList
  End Sub

  ''' <summary>
  ''' Attribute search: the search string is cleared, and both the key and text flags are off.
  ''' </summary>
  Sub New(ByVal piObjTypes() As BExObjectType, ByVal piSearchAttrValues As OSAttributeValueList)

    mSearchObjTypes = piObjTypes
    mSearchString = ""
    mSearchInKey = False
    mSearchInText = False
    mSearchOptions = piSearchAttrValues
  End Sub

End Class
