''' <summary>
''' Pairs an attribute with a value whose runtime type must follow the attribute's value type: a
''' string for StringVal, an OSDateSelection for DateVal. ValueIsInitial decides whether a value is
''' empty, and ValueAsString calls it first, so an empty value gives "" before any conversion is
''' tried. The list stores these pairs and is addressed from one.
''' </summary>
Friend Class OSAttributeValue
    Public Sub New(ByVal piAttribute As OSAttribute, ByVal piValue As Object)
        mAttribute = piAttribute
        mValue = piValue
    End Sub

    Public ReadOnly Property Value() As Object
        Get
            Return mValue
        End Get
    End Property

    Public ReadOnly Property Attribute() As OSAttribute
        Get
            Return mAttribute
        End Get
    End Property

    Public Function ValueAsString() As String
        If ValueIsInitial() Then
            Return ""
        Else
            If Me.Attribute.ValueType = OSSearchAttrType.StringVal Then
                Return CStr(Me.Value)
            Else
                ' Every value type other than StringVal is treated as a date here, so the stored
                ' value must be an OSDateSelection or the cast throws InvalidCastException.
                Return (CType(Me.Value, OSDateSelection)).ToString()
            End If
        End If
    End Function

    Public Function ValueIsInitial() As Boolean
        If Me.Value Is Nothing Then
            Return True
        End If
        ' A date counts as empty when its OSDateSelection reports IsInitial. Any other value is
        ' converted with CStr and counts as empty only if that gives "".
        If Me.Attribute.ValueType = [OSSearchAttrType].DateVal Then
            Return CType(Me.Value, OSDateSelection).IsInitial()
        Else
            Return (CStr(Me.Value) = "")
        End If
    End Function

    Private mAttribute As OSAttribute
    Private mValue As Object
End Class

''' <summary>
''' Helper class to store values provided for an attribute
''' </summary>
''' <remarks></remarks>
Friend Class OSAttributeValueList
    Inherits CollectionBase

    ' Add a new entry
    ' =================================
    Public Sub Add(ByVal pNewEntry As OSAttributeValue)
        Me.List.Add(pNewEntry)
    End Sub

    ' Access method (one-based)
    ' =================================
    Default Public Property Item(ByVal pIndex As Integer) As OSAttributeValue
        Get
            Return CType(Me.List(pIndex - 1), OSAttributeValue)
        End Get
        Set(ByVal value As OSAttributeValue)
            Me.List(pIndex - 1) = value
        End Set
    End Property
End Class
