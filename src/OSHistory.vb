''' <summary>
''' Helper class to store history items with additional information
''' </summary>
''' <remarks></remarks>
Public Class OSHistoryEntry

    ''' <summary>
    ''' Starts as Nothing, so readers must check it before use.
    ''' </summary>
    Public ObjectInformation As OSObjectInformation = Nothing

End Class

''' <summary>
''' Helper class to store history information (table of entries)
''' </summary>
''' <remarks></remarks>
Public Class OSHistory
    Inherits CollectionBase

    ' Add a new entry
    ' =================================
    Public Sub Add(ByVal pNewEntry As OSHistoryEntry)
        ' No duplicate check, and CollectionBase rejects Nothing.
        Me.List.Add(pNewEntry)
    End Sub

    ' Access method (one-based)
    ' =================================
    Default Public Property Item(ByVal pIndex As Integer) As OSHistoryEntry
        Get
            ' One-based, so Item(1) is List(0) and loops run from 1 to Count.
            Return CType(Me.List(pIndex - 1), OSHistoryEntry)
        End Get
        Set(ByVal value As OSHistoryEntry)
            Me.List(pIndex - 1) = value
        End Set
    End Property
End Class
