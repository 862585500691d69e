''' <summary>
''' Holds a search attribute as a key, a display text and a value type, all set once by the
''' three-argument constructor and then only read, and keeps such attributes in a list addressed
''' from one. ToString gives the label shown to users and falls back to the key. IsEqual compares
''' all three fields. The list wraps the inner CollectionBase list and lowers each index by one
''' before using it.
''' </summary>
Friend Class OSAttribute
    Public Sub New(ByVal pKey As String, ByVal pText As String, ByVal pType As [OSSearchAttrType])
        mKey = pKey
        mText = pText
        mValueType = pType

    End Sub

    Private Sub New()
    End Sub

    Public ReadOnly Property Key() As String
        Get
            Return mKey
        End Get
    End Property

    Public ReadOnly Property Text() As String
        Get
            Return mText
        End Get
    End Property

    Public ReadOnly Property ValueType() As OSSearchAttrType
        Get
            Return mValueType
        End Get
    End Property

    ''' <summary>
    ''' method to change the text into the printable form
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String
        ' An empty text falls back to the key, so an attribute with key "X" and text "" prints as
        ' "X". Visual Basic string comparison treats Nothing like an empty string, so a Nothing
        ' text falls back too.
        If Me.mText <> String.Empty Then
            Return Me.mText
        Else
            Return Me.mKey
        End If
    End Function

    ''' <summary>
    ''' Compares two OSAttribute objects
    ''' </summary>
    ''' <param name="piOther"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsEqual(ByVal piOther As OSAttribute) As Boolean
        Get
            ' A missing other object is never equal. Otherwise the fields are checked in the order
            ' key, text, type, and the first difference returns False; Nothing and empty strings
            ' count as the same here.
            If piOther Is Nothing Then
                Return False
            End If
            If Me.Key <> piOther.Key Then
                Return False
            End If
            If Me.Text <> piOther.Text Then
                Return False
            End If
            If Me.ValueType <> piOther.ValueType Then
                Return False
            End If
            Return True
        End Get
    End Property

    Private mKey As String
    Private mText As String
    Private mValueType As OSSearchAttrType
End Class

''' <summary>
''' Helper class to store a list of attributes
''' </summary>
''' <remarks></remarks>
Friend Class OSAttributeList
    Inherits CollectionBase

    ' Add a new entry
    ' =================================
    Public Sub Add(ByVal pNewEntry As OSAttribute)
        Me.List.Add(pNewEntry)
    End Sub

    ' Access method (one-based)
    ' =================================
    Default Public Property Item(ByVal pIndex As Integer) As OSAttribute
        Get
            ' Index 1 maps to the first stored element. Index 0 or Count+1 lies outside the inner
            ' list and raises ArgumentOutOfRangeException.
            Return CType(Me.List(pIndex - 1), OSAttribute)
        End Get
        Set(ByVal value As OSAttribute)
            Me.List(pIndex - 1) = value
        End Set
    End Property
End Class
