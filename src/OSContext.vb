' Bundles a connection, mode, object type, favorites flag, selectable sub-types and a data
' provider into one context. The constructor fills these fields and pushes the HANA flag into the
' provider. Clone makes a shallow copy, and IsEqual decides whether two contexts match, comparing
' the connection and provider by identity and the rest by value.
#Region " OSContext Namespace "
Imports dramevel.bi.et.Communication
Imports System.Resources
Imports dramevel.bi.et.common.BExObjects
Imports dramevel.bi.et.common.BExLogger.ETIntNamespaces
#End Region

Friend Class OSContext

#Region " Member declarations "
    '*******************************
    Public Connection As BExSAPConnection
    Public Mode As OSMode
    Public ObjectType As BExObjectType
    Public EnableFavorites As Boolean
    Public SelectableSubObjectTypes As BExObjectType()
    Public DataProv As IOSDataProvider
    '*******************************
#End Region

    '-----------------------------

#Region "Constructor"

    Public Sub New(ByVal pConnection As BExSAPConnection, ByVal pMode As OSMode, _
                   ByVal pObjType As BExObjectType, ByVal pDataProv As IOSDataProvider, _
                   Optional ByVal pSelectableSubObjTypes As BExObjectType() = Nothing, _
                   Optional ByVal pEnableFavorites As Boolean = True, _
                   Optional ByVal pB4HANA As Boolean = False)
        Connection = pConnection
        Mode = pMode
        ObjectType = pObjType
        EnableFavorites = pEnableFavorites
        ' The flag is written onto the passed provider itself, so every holder of that provider
        ' sees it. A Nothing provider fails here, before DataProv is stored.
        pDataProv.B4HANA = pB4HANA
        DataProv = pDataProv

        ' A missing list becomes a zero-length array, so a newly built context holds an array here
        ' rather than Nothing.
        If pSelectableSubObjTypes Is Nothing Then
            ReDim SelectableSubObjectTypes(-1)
        Else
            SelectableSubObjectTypes = pSelectableSubObjTypes
        End If
    End Sub
#End Region

    '-----------------------------
    ''' <summary>
    ''' Clones current instance
    ''' </summary>
    Public Function Clone() As OSContext
        ' This is a shallow copy: the clone shares Connection, DataProv and the same sub-type
        ' array, so changing an element of that array through one context shows in the other.
        Return CType(MemberwiseClone(), OSContext)
    End Function

    '-----------------------------
    ''' <summary>
    ''' Compares two OS context objects for equality
    ''' </summary>
    Public Function IsEqual(ByVal pOther As OSContext) As Boolean
        If pOther Is Nothing Then
            Return False
        End If
        With pOther
            ' The connections must be the very same object; client, system, user and language are
            ' then compared by value.
            If (Connection Is .Connection) = False Then
                Return False
            ElseIf (Connection.BWClient = .Connection.BWClient) = False Then
                Return False
            ElseIf (Connection.BWSystem = .Connection.BWSystem) = False Then
                Return False
            ElseIf (Connection.BWUser = .Connection.BWUser) = False Then
                Return False
            ElseIf (Connection.BWLanguage = .Connection.BWLanguage) = False Then
                Return False
            ElseIf Mode <> .Mode Then
                Return False
            ElseIf (ObjectType) <> .ObjectType Then
                Return False
            ElseIf EnableFavorites <> .EnableFavorites Then
                Return False
            ElseIf (DataProv Is .DataProv) = False Then
                Return False
            ElseIf SelectableSubObjectTypes Is Nothing And Not .SelectableSubObjectTypes Is Nothing Then
                Return False
            ElseIf Not SelectableSubObjectTypes Is Nothing And .SelectableSubObjectTypes Is Nothing Then
                Return False
            ElseIf Not SelectableSubObjectTypes Is Nothing And Not .SelectableSubObjectTypes Is Nothing Then
                If SelectableSubObjectTypes.Length <> .SelectableSubObjectTypes.Length Then
                    Return False
                Else
                    ' Elements are compared pairwise in order, so {A, B} and {B, A} are unequal
                    ' even though they hold the same types.
                    For lIdx As Integer = 0 To .SelectableSubObjectTypes.Length - 1
                        If SelectableSubObjectTypes(lIdx) <> .SelectableSubObjectTypes(lIdx) Then Return False
                    Next
                End If
            End If
            Return True
        End With
    End Function
End Class
