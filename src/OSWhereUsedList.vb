Imports dramevel.bi.et.common.BExObjects

''' <summary>
''' Helper class to store a 'Where Used' information entry, needed for object deletion
''' </summary>
''' <remarks></remarks>
Public Class OSWhereUsedEntry
    Public ReadOnly Property ObjTypeString() As String
        Get
            Return mObjTypeString
        End Get
    End Property

    Public ReadOnly Property ObjType() As BExObjectType
        Get
            Return mObjType
        End Get
    End Property

    Public ReadOnly Property ObjKey() As String
        Get
            Return mObjKey
        End Get
    End Property

    Public ReadOnly Property ObjText() As String
        Get
            Return mObjText
        End Get
    End Property

    ''' <summary>
    ''' Default Constructur is disabled (private). All objects must be made with value (string, objtype, string)
    ''' </summary>
    ''' <remarks>private, not implemented</remarks>
    Private Sub New()

    End Sub

    ''' <summary>
    ''' All four values are fixed here, since the entry has no setters. To change an entry, replace
    ''' it through Item.
    ''' </summary>
    Public Sub New(ByVal piObjTypeString As String, ByVal pObjType As BExObjectType, ByVal pObjKey As String, ByVal pObjText As String)
        mObjTypeString = piObjTypeString
        mObjType = pObjType
        mObjKey = pObjKey
        mObjText = pObjText
    End Sub

    Private mObjTypeString As String
    Private mObjType As BExObjectType
    Private mObjKey As String
    Private mObjText As String
End Class

''' <summary>
''' Helper class to store 'Where Used' information (table of entries)
''' </summary>
''' <remarks></remarks>
Public Class OSWhereUsedList
    Inherits CollectionBase

    ' Add a new entry
    ' =================================
    Public Sub Add(ByVal piObjTypeString As String, ByVal pObjType As BExObjectType, ByVal pObjKey As String, ByVal pObjText As String)
        ' No duplicate check, so the same key can appear more than once.
        Dim NewEntry As OSWhereUsedEntry = New OSWhereUsedEntry(piObjTypeString, pObjType, pObjKey, pObjText)
        Me.List.Add(NewEntry)
    End Sub

    Public Sub Add(ByVal pNewEntry As OSWhereUsedEntry)
        ' CollectionBase rejects Nothing with an ArgumentNullException.
        Me.List.Add(pNewEntry)
    End Sub

    ' Access method (one-based)
    ' =================================
    Default Public Property Item(ByVal pIndex As Integer) As OSWhereUsedEntry
        Get
            ' Index 1 maps to List(0). An index of 0 or of Count + 1 throws an
            ' ArgumentOutOfRangeException.
            Return CType(Me.List(pIndex - 1), OSWhereUsedEntry)
        End Get
        Set(ByVal value As OSWhereUsedEntry)
            ' Uses the same one-based mapping. It replaces an existing entry and cannot append.
            Me.List(pIndex - 1) = value
        End Set
    End Property
End Class
