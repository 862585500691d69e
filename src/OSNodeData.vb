' Holds one node of an object tree: its own ID and parent ID, object identity, attribute,
' last-change data and a folder flag. Field-by-field equality is what OSNodesTable and the node
' cache use to match and remove nodes. Includes a one-line display string and a shallow copy.
Imports dramevel.bi.et.common
Imports dramevel.bi.et.common.BExObjects

Friend Class OSNodeData

  Public NodeID As String
  Public ParentID As String
  Public Text As String
  Public ObjType As BExObjectType
  Public SubObjType As BExObjectType
  Public ObjKeyInt As String
  Public TechName As String
  Public AttributeKey As String
  Public AttributeText As String
  Public LastChangedIsInitial As Boolean
  Public LastChanged As Date
  Public IsFolder As Boolean
  Public RoleKey As String

  ''' <summary>
  ''' Compares every field in turn. pOther must not be Nothing, because With dereferences it. VB
  ''' string comparison treats Nothing and "" as equal.
  ''' </summary>
  Public Function IsEqual(ByVal pOther As OSNodeData) As Boolean

    With pOther
      If Me.NodeID <> .NodeID Then Return False
      If Me.ParentID <> .ParentID Then Return False
      If Me.Text <> .Text Then Return False
      If Me.ObjType <> .ObjType Then Return False
      If Me.SubObjType <> .SubObjType Then Return False
      If Me.ObjKeyInt <> .ObjKeyInt Then Return False
      If Me.TechName <> .TechName Then Return False
      If Me.AttributeKey <> .AttributeKey Then Return False
      If Me.AttributeText <> .AttributeText Then Return False
      If Me.LastChangedIsInitial <> .LastChangedIsInitial Then Return False
      If Me.LastChanged <> .LastChanged Then Return False
      If Me.IsFolder <> .IsFolder Then Return False
      If Me.RoleKey <> .RoleKey Then Return False
    End With

    Return True

  End Function

  Public ReadOnly Property DisplayString() As String
    Get
      Return "Node: " & Me.NodeID & "/" & Me.ParentID & " Object: " & Me.ObjKeyInt & "/" & Me.Text
    End Get
  End Property

  ''' <summary>
  ''' MemberwiseClone gives a shallow copy: each field value or reference is copied as is.
  ''' </summary>
  Public Function Clone() As OSNodeData
    Return CType(MemberwiseClone(), OSNodeData)
  End Function

End Class
