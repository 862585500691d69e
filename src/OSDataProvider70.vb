Imports System.Collections.Generic
Imports System.Data
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports dramevel.bi.et.Communication
Imports dramevel.bi.et.common.BExObjects
Imports dramevel.bi.et.common.BExMsg

''' <summary>
''' The dialogs' data on the server of the logged-on session (CommunicationFactory.SAPConnection):
''' object types and their views, listings, search, properties, history, favourite and role
''' folders, save and delete checks and deletes. Problems come back as messages with the server's
''' texts.
''' </summary>
Friend Class OSDataProvider70
    Implements IOSDataProvider

    ''' <summary>
    ''' The text format of the server's Time columns: UpdateHistoryEntry writes it, and ParseTime
    ''' reads it back with the invariant culture.
    ''' </summary>
    Private Const cTimeFormat As String = "yyyy-MM-ddTHH:mm:ss"

    ''' <summary>OSObjTypeInfo per object type, until ClearObjTypeInfo.</summary>
    Private mTypeInfos As New Hashtable
    Private mB4HANA As Boolean
    ''' <summary>
    ''' The public methods that read or change the server tables or the type cache take this lock,
    ''' so such calls from several threads run one after another.
    ''' </summary>
    Private mLock As New Object

#Region "Server access"

    ''' <summary>
    ''' Reads the session from CommunicationFactory on each access, so after a logoff the next call
    ''' throws OSServerErrorException instead of using an old session.
    ''' </summary>
    Private ReadOnly Property Connection() As BExSAPConnection
        Get
            If CommunicationFactory.SAPConnection Is Nothing Then
                Throw New OSServerErrorException("Not logged on to the server.")
            End If
            Return CommunicationFactory.SAPConnection
        End Get
    End Property

    Private ReadOnly Property User() As String
        Get
            ' Every per-user lookup in this class (history, favourites, role assignments, change
            ' rights) filters on this name.
            Return Connection.BWUser
        End Get
    End Property

    ''' <summary>The rows of a server table whose columns have the given values (column, value, ...).</summary>
    Private Function Rows(ByVal pTable As String, ByVal ParamArray pColumnValues() As String) As List(Of DataRow)
        ' Scans the whole table on each call. The arguments pair up as column and value, e.g.
        ' Rows("History", "User", "U1", "ObjType", "Workbook") keeps the rows where both columns
        ' match.
        Dim lResult As New List(Of DataRow)
        For Each lRow As DataRow In Connection.Server.Tables(pTable).Rows
            Dim lMatch As Boolean = True
            For lIndex As Integer = 0 To pColumnValues.Length - 1 Step 2
                ' Cells are compared as text through ToString, so a DBNull cell compares as "" and
                ' matches an empty value.
                If lRow(pColumnValues(lIndex)).ToString() <> pColumnValues(lIndex + 1) Then lMatch = False
            Next
            If lMatch Then lResult.Add(lRow)
        Next
        Return lResult
    End Function

    Private Function FirstRow(ByVal pTable As String, ByVal ParamArray pColumnValues() As String) As DataRow
        Dim lRows As List(Of DataRow) = Rows(pTable, pColumnValues)
        ' Returns the first match in table order; uniqueness is not checked.
        If lRows.Count = 0 Then Return Nothing
        Return lRows(0)
    End Function

    Private Sub AddRow(ByVal pTable As String, ByVal ParamArray pColumnValues() As String)
        Dim lTable As DataTable = Connection.Server.Tables(pTable)
        Dim lRow As DataRow = lTable.NewRow()
        For lIndex As Integer = 0 To pColumnValues.Length - 1 Step 2
            ' Only the named columns are set, and the other columns keep the table's defaults.
            lRow(pColumnValues(lIndex)) = pColumnValues(lIndex + 1)
        Next
        lTable.Rows.Add(lRow)
    End Sub

    Private Sub DeleteRows(ByVal pRows As List(Of DataRow))
        For Each lRow As DataRow In pRows
            ' Callers pass a list built by Rows, so removing from the table does not disturb an
            ' enumeration of that table.
            lRow.Table.Rows.Remove(lRow)
        Next
    End Sub

    Private Shared Function Flag(ByVal pRow As DataRow, ByVal pColumn As String) As Boolean
        ' Flags are stored as the text "X"; any other value, including "" and DBNull, reads as
        ' False.
        Return pRow(pColumn).ToString() = "X"
    End Function

    ''' <summary>Adds the server's message pKey, with &amp;1, &amp;2 ... replaced by the arguments.</summary>
    Private Function AddMessage(ByRef peMsgList As BExMessages, ByVal pKey As String, ByVal ParamArray pArguments() As String) As Boolean
        ' The message key must exist in the MessageText table, whose Type column chooses the
        ' severity below.
        Dim lRow As DataRow = FirstRow("MessageText", "Key", pKey)
        Dim lText As String = lRow("Text").ToString()
        ' Replaces from the highest index down so that &1 does not consume the start of &10; with
        ' ten arguments, &10 is replaced before &1.
        For lIndex As Integer = pArguments.Length To 1 Step -1
            lText = lText.Replace("&" & lIndex, pArguments(lIndex - 1))
        Next
        Dim lType As BExMessageType
        Select Case lRow("Type").ToString()
            Case "S" : lType = BExMessageType.Success
            Case "I" : lType = BExMessageType.Information
            Case "W" : lType = BExMessageType.Warning
            Case "A" : lType = BExMessageType.Fatal
            ' Any other code, "E" or empty included, becomes Error.
            Case Else : lType = BExMessageType.Error
        End Select
        ' The list is created on demand, so callers may pass Nothing and receive a list only when
        ' a message arises.
        If peMsgList Is Nothing Then peMsgList = New BExMessages
        peMsgList.Add(lType, lText)
        ' Always returns False, so failure paths can write Return AddMessage(...) in a Boolean
        ' function.
        Return False
    End Function

    Private Shared Function ParseTime(ByVal pValue As String) As Date
        Return Date.Parse(pValue, CultureInfo.InvariantCulture)
    End Function

    Private Shared Function TypeOfName(ByVal pName As String) As BExObjectType
        ' The parse is case-sensitive, so the type name stored on the server must spell a
        ' BExObjectType member exactly.
        Return CType([Enum].Parse(GetType(BExObjectType), pName), BExObjectType)
    End Function

    ''' <summary>The object of a type with the key, or else with the technical name; Nothing if none.</summary>
    Private Function FindObject(ByVal piObjType As BExObjectType, ByVal piObjKey As String, ByVal piObjTechName As String) As DataRow
        ' A non-empty key is compared exactly, and only when the key is "" is the technical name
        ' compared, ignoring case. In VB a Nothing key also equals "", so it takes the
        ' technical-name path.
        For Each lRow As DataRow In Rows("Object", "Type", piObjType.ToString())
            If piObjKey <> "" Then
                If lRow("Key").ToString() = piObjKey Then Return lRow
            ElseIf String.Equals(lRow("TechName").ToString(), piObjTechName, StringComparison.OrdinalIgnoreCase) Then
                Return lRow
            End If
        Next
        Return Nothing
    End Function

    Private Function UserMayChange(ByVal piObjType As BExObjectType) As Boolean
        ' ChangeTypes is "*" for all types or a comma-separated list of type names, matched
        ' exactly and without trimming, e.g. "Workbook,QueryView" authorises those two. The user
        ' must have a User row.
        Dim lTypes As String = FirstRow("User", "Name", User)("ChangeTypes").ToString()
        Return lTypes = "*" OrElse Array.IndexOf(lTypes.Split(","c), piObjType.ToString()) >= 0
    End Function

    ''' <summary>The object types a listing asks for: the selectable sub-types, else its type.</summary>
    Private Shared Function RequestTypes(ByVal pIParams As OSGetNodesIParams) As BExObjectType()
        ' An empty array counts as none given and falls back to the listing's own ObjectType.
        If pIParams.SelectableSubObjectTypes IsNot Nothing AndAlso pIParams.SelectableSubObjectTypes.Length > 0 Then
            Return pIParams.SelectableSubObjectTypes
        End If
        Return New BExObjectType() {pIParams.ObjectType}
    End Function

    Private Shared Function IsOneOf(ByVal pTypeName As String, ByVal pTypes As BExObjectType()) As Boolean
        For Each lType As BExObjectType In pTypes
            ' Compares names, so for an aliased value only the name that ToString returns can
            ' match.
            If lType.ToString() = pTypeName Then Return True
        Next
        Return False
    End Function

#End Region

#Region "Nodes"

    ''' <summary>
    ''' Object nodes carry the object's type as SubObjType as well, are never folders and have an
    ''' empty RoleKey.
    ''' </summary>
    Private Function ObjectNode(ByVal pObject As DataRow, ByVal pNodeID As String, ByVal pParentID As String) As OSNodeData
        Dim lNode As New OSNodeData
        With lNode
            .NodeID = pNodeID
            .ParentID = pParentID
            .Text = pObject("Text").ToString()
            .ObjType = TypeOfName(pObject("Type").ToString())
            .SubObjType = .ObjType
            .ObjKeyInt = pObject("Key").ToString()
            .TechName = pObject("TechName").ToString()
            .AttributeKey = pObject("AttributeKey").ToString()
            .AttributeText = pObject("AttributeText").ToString()
            ' An empty LastChanged marks the date as initial and leaves LastChanged unset; any
            ' other text is parsed with ParseTime.
            .LastChangedIsInitial = pObject("LastChanged").ToString() = ""
            If Not .LastChangedIsInitial Then .LastChanged = ParseTime(pObject("LastChanged").ToString())
            .IsFolder = False
            .RoleKey = ""
        End With
        Return lNode
    End Function

    ''' <summary>
    ''' A folder's key serves as NodeID, ObjKeyInt and RoleKey. Its type is ObjTypeUnknown, so no
    ''' type filter takes it for an object.
    ''' </summary>
    Private Shared Function FolderNode(ByVal pKey As String, ByVal pParentID As String, ByVal pText As String) As OSNodeData
        Dim lNode As New OSNodeData
        With lNode
            .NodeID = pKey
            .ParentID = pParentID
            .Text = pText
            .ObjType = BExObjectType.ObjTypeUnknown
            .SubObjType = BExObjectType.ObjTypeUnknown
            .ObjKeyInt = pKey
            .TechName = ""
            .AttributeKey = ""
            .AttributeText = ""
            .LastChangedIsInitial = True
            .IsFolder = True
            .RoleKey = pKey
        End With
        Return lNode
    End Function

    ''' <summary>An entry of a folder: the object it refers to under the entry's text; RoleKey is the folder.</summary>
    Private Function EntryNode(ByVal pEntry As DataRow, ByVal pParentID As String) As OSNodeData
        ' The object is looked up by key and type together. An entry whose object is gone gives
        ' Nothing, and the callers here skip it or return it as it is.
        Dim lObject As DataRow = FirstRow("Object", "Key", pEntry("ObjKey").ToString(), "Type", pEntry("ObjType").ToString())
        If lObject Is Nothing Then Return Nothing
        ' The node ID is the entry's key, not the object's, so the same object in two folders
        ' gives two distinct nodes.
        Dim lNode As OSNodeData = ObjectNode(lObject, pEntry("Key").ToString(), pParentID)
        lNode.Text = pEntry("Text").ToString()
        lNode.RoleKey = pEntry("Folder").ToString()
        Return lNode
    End Function

    ''' <summary>Sub-folders and the entries of the given types of a favourite or role folder.</summary>
    Private Sub AddFolderContents(ByVal pTable As OSNodesTable, ByVal pViewID As String, ByVal pFolderKey As String, ByVal pParentID As String, ByVal pTypes As BExObjectType())
        ' Sub-folders come first and are not filtered by type; entries follow in table order,
        ' filtered to the requested types.
        For Each lFolder As DataRow In Rows("Folder", "View", pViewID, "Parent", pFolderKey)
            pTable.Add(FolderNode(lFolder("Key").ToString(), pParentID, lFolder("Text").ToString()))
        Next
        For Each lEntry As DataRow In Rows("FolderEntry", "Folder", pFolderKey)
            If IsOneOf(lEntry("ObjType").ToString(), pTypes) Then
                Dim lNode As OSNodeData = EntryNode(lEntry, pParentID)
                If lNode IsNot Nothing Then pTable.Add(lNode)
            End If
        Next
    End Sub

    Private Function FavoritesRoot() As DataRow
        ' The user's favourites root is the parentless favourites folder that the user owns, or
        ' Nothing if there is none.
        Return FirstRow("Folder", "View", OSViewInfo.CViewFavorites, "Parent", "", "Owner", User)
    End Function

    Public Function GetNodes(ByVal pIParams As OSGetNodesIParams, ByRef pEParams As OSGetNodesEParams, ByRef pViewNodeData As OSNodeData, ByRef peMsgList As BExMessages) As Boolean Implements IOSDataProvider.GetNodes
        SyncLock mLock
            ' An empty NodeID asks for a view's top level; otherwise it is the folder or info area
            ' whose children are wanted.
            Dim lTypes As BExObjectType() = RequestTypes(pIParams)
            Dim lParent As String = If(pIParams.NodeID, "")
            Dim lTable As New OSNodesTable
            ' Every call gets a fresh empty table. An unknown view ID falls through the Select and
            ' returns True with that empty table.
            pEParams = New OSGetNodesEParams
            pEParams.NodesTable = lTable

            Select Case pIParams.ViewID
                Case OSViewInfo.CViewHistory
                    ' History is flat: only the top level has contents, newest first, and each
                    ' node ID is the object's key.
                    If lParent = "" Then
                        For Each lEntry As OSHistoryEntry In ReadHistory(lTypes)
                            lTable.Add(ObjectNode(FirstRow("Object", "Key", lEntry.ObjectInformation.ObjKey), lEntry.ObjectInformation.ObjKey, ""))
                        Next
                    End If

                Case OSViewInfo.CViewFavorites
                    Dim lRoot As DataRow = FavoritesRoot()
                    ' A user without a favourites root gets an empty table and no view node.
                    If lRoot Is Nothing Then Return True
                    If lParent = "" Then
                        ' The view node describes the root folder but has NodeID "", so the root's
                        ' children, whose ParentID is "", hang directly under it.
                        pViewNodeData = FolderNode(lRoot("Key").ToString(), "", lRoot("Text").ToString())
                        pViewNodeData.NodeID = ""
                        AddFolderContents(lTable, OSViewInfo.CViewFavorites, lRoot("Key").ToString(), "", lTypes)
                    Else
                        ' Below the top, the folder key also serves as the parent ID of its
                        ' children.
                        AddFolderContents(lTable, OSViewInfo.CViewFavorites, lParent, lParent, lTypes)
                    End If

                Case OSViewInfo.CViewRoles
                    If lParent = "" Then
                        ' The roles of the user; to save into, only those the user can change.
                        For Each lRole As DataRow In Rows("UserRole", "User", User)
                            ' Listings other than save show every role of the user. Save shows
                            ' only roles flagged CanChange, and only when the user may change
                            ' roles at all.
                            If pIParams.Mode <> OSMode.Save OrElse (Flag(lRole, "CanChange") AndAlso Connection.CanChangePFCGRoles) Then
                                ' A role's top folder is the parentless role-view folder owned by
                                ' the role; a role without one is skipped.
                                Dim lFolder As DataRow = FirstRow("Folder", "View", OSViewInfo.CViewRoles, "Parent", "", "Owner", lRole("Role").ToString())
                                If lFolder IsNot Nothing Then lTable.Add(FolderNode(lFolder("Key").ToString(), "", lFolder("Text").ToString()))
                            End If
                        Next
                    Else
                        AddFolderContents(lTable, OSViewInfo.CViewRoles, lParent, lParent, lTypes)
                    End If

                Case OSViewInfo.CViewInfoAreas
                    ' Child areas are listed at every level, but objects only inside an area,
                    ' never at the top.
                    For Each lArea As DataRow In Rows("InfoArea", "Parent", lParent)
                        lTable.Add(FolderNode(lArea("Key").ToString(), lParent, lArea("Text").ToString()))
                    Next
                    If lParent <> "" Then
                        For Each lObject As DataRow In Rows("Object", "InfoArea", lParent)
                            If IsOneOf(lObject("Type").ToString(), lTypes) Then lTable.Add(ObjectNode(lObject, lObject("Key").ToString(), lParent))
                        Next
                    End If
            End Select
            Return True
        End SyncLock
    End Function

    Public Function SearchNodes(ByVal piParams As OSSearchParams, ByRef peMsgList As BExMessages) As OSNodesTable Implements IOSDataProvider.SearchNodes
        SyncLock mLock
            Dim lResult As New OSNodesTable
            ' A Nothing search string becomes "", which Contains finds in any value, so "" with
            ' SearchInText set lists every object of the searched types.
            Dim lSearch As String = If(piParams.SearchString, "")
            For Each lObject As DataRow In Connection.Server.Tables("Object").Rows
                If Not IsOneOf(lObject("Type").ToString(), piParams.SearchObjTypes) Then Continue For
                Dim lMatch As Boolean
                ' When attribute options are present, they replace the key and text search
                ' entirely.
                If piParams.SearchOptions IsNot Nothing AndAlso piParams.SearchOptions.Count > 0 Then
                    lMatch = MatchesAttributes(lObject("Key").ToString(), piParams.SearchOptions)
                Else
                    ' The key search looks in both the technical name and the key, the text search
                    ' in the text; a match through either enabled flag is enough.
                    lMatch = (piParams.SearchInKey AndAlso (Contains(lObject("TechName").ToString(), lSearch) OrElse Contains(lObject("Key").ToString(), lSearch))) _
                      OrElse (piParams.SearchInText AndAlso Contains(lObject("Text").ToString(), lSearch))
                End If
                If lMatch Then lResult.Add(ObjectNode(lObject, lObject("Key").ToString(), ""))
            Next
            Return lResult
        End SyncLock
    End Function

    Private Shared Function Contains(ByVal pValue As String, ByVal pPart As String) As Boolean
        Return pValue.IndexOf(pPart, StringComparison.OrdinalIgnoreCase) >= 0
    End Function

    ''' <summary>Every given value must match: a string as text, a date inside the range.</summary>
    Private Function MatchesAttributes(ByVal pObjKey As String, ByVal pValues As OSAttributeValueList) As Boolean
        For Each lValue As OSAttributeValue In pValues
            ' Values left initial are skipped, so a list of only initial values matches every
            ' object.
            If lValue.ValueIsInitial() Then Continue For
            Dim lRow As DataRow = FirstRow("ObjectAttribute", "Object", pObjKey, "Key", lValue.Attribute.Key)
            ' An object with no stored value for a given attribute never matches.
            If lRow Is Nothing Then Return False
            Dim lStored As String = lRow("Value").ToString()
            If lValue.Attribute.ValueType = OSSearchAttrType.DateVal Then
                ' Only the date part counts, and each bound is optional and inclusive; with only
                ' DateFrom set, any date on or after it passes.
                Dim lDate As Date = ParseTime(lStored).Date
                Dim lRange As OSDateSelection = CType(lValue.Value, OSDateSelection)
                If Not lRange.DateFrom.IsInitial AndAlso lDate < lRange.DateFrom.Value.Date Then Return False
                If Not lRange.DateTo.IsInitial AndAlso lDate > lRange.DateTo.Value.Date Then Return False
            ElseIf Not Contains(lStored, CStr(lValue.Value)) Then
                Return False
            End If
        Next
        Return True
    End Function

#End Region

#Region "Object types and properties"

    Public Function GetObjTypeInfo(ByVal piObjType As BExObjectType) As OSObjTypeInfo Implements IOSDataProvider.GetObjTypeInfo
        SyncLock mLock
            ' Cached after the first successful build until ClearObjTypeInfo. A type without an
            ' ObjectType row returns Nothing uncached, so it is read again on the next call.
            If mTypeInfos.ContainsKey(piObjType) Then Return CType(mTypeInfos(piObjType), OSObjTypeInfo)

            Dim lRow As DataRow = FirstRow("ObjectType", "Type", piObjType.ToString())
            If lRow Is Nothing Then Return Nothing
            Dim lInfo As New OSObjTypeInfo(piObjType, lRow("ServerString").ToString(), lRow("Text").ToString(), _
                Flag(lRow, "HasTechName"), Flag(lRow, "TechNameIsKey"), Flag(lRow, "HasAttribute"), lRow("AttributeText").ToString(), _
                Flag(lRow, "HasProperties"), Flag(lRow, "AllowDelete"), Flag(lRow, "AllowDeleteIfUsed"))

            For Each lViewRow As DataRow In Rows("TypeView", "Type", piObjType.ToString())
                Dim lView As New OSViewInfo
                With lView
                    .ViewID = lViewRow("View").ToString()
                    ' The caption comes from OSGlobal.TextPool under TextKey, with the row's
                    ' Caption passed as the fallback.
                    .Caption = OSGlobal.TextPool(lViewRow("TextKey").ToString(), lViewRow("Caption").ToString())
                    .AllowsSubFolders = Flag(lViewRow, "AllowsSubFolders")
                    .AllowsAddToFavos = Flag(lViewRow, "AllowsAddToFavos")
                    .AllowsMaintainLinks = Flag(lViewRow, "AllowsMaintainLinks")
                    ' SortBy and SortOrder hold enum member names, parsed case-sensitively.
                    .SortBy = CType([Enum].Parse(GetType(OSNodeDataComponent), lViewRow("SortBy").ToString()), OSNodeDataComponent)
                    .SortOrder = CType([Enum].Parse(GetType(SortOrder), lViewRow("SortOrder").ToString()), SortOrder)
                    .SupportsSave = Flag(lViewRow, "SupportsSave")
                End With
                lInfo.Views.Add(lView)
            Next

            For Each lAttrRow As DataRow In Rows("SearchAttribute", "Type", piObjType.ToString())
                lInfo.SearchAttributes.Add(New OSAttribute(lAttrRow("Key").ToString(), lAttrRow("Text").ToString(), _
                    CType([Enum].Parse(GetType(OSSearchAttrType), lAttrRow("ValueType").ToString()), OSSearchAttrType)))
            Next

            ' Later calls for this type get this object from the cache without reading the tables.
            mTypeInfos(piObjType) = lInfo
            Return lInfo
        End SyncLock
    End Function

    Public Sub ClearObjTypeInfo() Implements IOSDataProvider.ClearObjTypeInfo
        SyncLock mLock
            ' Afterwards, each type's next GetObjTypeInfo reads the ObjectType, TypeView and
            ' SearchAttribute tables again.
            mTypeInfos.Clear()
        End SyncLock
    End Sub

    ''' <summary>The object's attribute values; dates as one-day OSDateSelection ranges.</summary>
    Public Function GetProperties(ByVal piObjType As BExObjectType, ByVal piObjKey As String, ByRef peMsgList As BExMessages) As OSParameterList Implements IOSDataProvider.GetProperties
        SyncLock mLock
            ' The lookup is by key only: an empty key is refused with NOT_FOUND, so FindObject's
            ' technical-name fallback does not apply.
            If FindObject(piObjType, piObjKey, Nothing) Is Nothing OrElse piObjKey = "" Then
                AddMessage(peMsgList, "NOT_FOUND", piObjKey, piObjType.ToString())
                Return Nothing
            End If
            Dim lResult As New OSParameterList
            For Each lRow As DataRow In Rows("ObjectAttribute", "Object", piObjKey)
                Dim lKey As String = lRow("Key").ToString()
                ' The definition for this type gives the display text and value type. An attribute
                ' without one shows its key as text and is returned as a string.
                Dim lDefinition As DataRow = FirstRow("SearchAttribute", "Type", piObjType.ToString(), "Key", lKey)
                Dim lText As String = If(lDefinition Is Nothing, lKey, lDefinition("Text").ToString())
                If lDefinition IsNot Nothing AndAlso lDefinition("ValueType").ToString() = OSSearchAttrType.DateVal.ToString() Then
                    Dim lDate As New OSDateSelection
                    ' A stored date becomes a range whose start and end are the same instant, so
                    ' it reads as a one-day value.
                    lDate.DateFrom.Value = ParseTime(lRow("Value").ToString())
                    lDate.DateTo.Value = lDate.DateFrom.Value
                    lResult.Add(New OSParameter(lKey, lText, OSSearchAttrType.DateVal, lDate))
                Else
                    lResult.Add(New OSParameter(lKey, lText, OSSearchAttrType.StringVal, lRow("Value").ToString()))
                End If
            Next
            Return lResult
        End SyncLock
    End Function

#End Region

#Region "History"

    ''' <summary>The user's history entries of the given types (all types for Nothing), newest first.</summary>
    Private Function ReadHistory(ByVal pTypes As BExObjectType()) As OSHistory
        Dim lRows As List(Of DataRow) = Rows("History", "User", User)
        ' Sorts newest first by the parsed Time; comparing b against a gives the descending order.
        lRows.Sort(Function(a, b) ParseTime(b("Time").ToString()).CompareTo(ParseTime(a("Time").ToString())))
        Dim lHistory As New OSHistory
        For Each lRow As DataRow In lRows
            ' Nothing for pTypes keeps every type, and entries whose object no longer exists are
            ' skipped.
            If pTypes IsNot Nothing AndAlso Not IsOneOf(lRow("ObjType").ToString(), pTypes) Then Continue For
            Dim lObject As DataRow = FirstRow("Object", "Key", lRow("ObjKey").ToString(), "Type", lRow("ObjType").ToString())
            If lObject Is Nothing Then Continue For
            Dim lEntry As New OSHistoryEntry
            With lEntry.ObjectInformation
                .ObjType = TypeOfName(lObject("Type").ToString())
                .SubObjType = .ObjType
                .ObjKey = lObject("Key").ToString()
                .ObjText = lObject("Text").ToString()
                .ObjTechName = lObject("TechName").ToString()
                .AttributeKey = lObject("AttributeKey").ToString()
                .AttributeText = lObject("AttributeText").ToString()
            End With
            lHistory.Add(lEntry)
        Next
        Return lHistory
    End Function

    Public Function GetHistory(ByVal piObjType As BExObjectType, ByRef peMsgList As BExMessages) As OSHistory Implements IOSDataProvider.GetHistory
        SyncLock mLock
            ' Type 0 (All) asks for every type; this call never fills peMsgList.
            Return ReadHistory(If(piObjType = 0, Nothing, New BExObjectType() {piObjType}))
        End SyncLock
    End Function

    ''' <summary>Puts the object at the top of the user's history, adding it if missing.</summary>
    Public Function UpdateHistoryEntry(ByVal piObjType As BExObjectType, ByVal piObjKey As String, ByRef peMsgList As BExMessages) As Boolean Implements IOSDataProvider.UpdateHistoryEntry
        SyncLock mLock
            If FindObject(piObjType, piObjKey, Nothing) Is Nothing OrElse piObjKey = "" Then
                Return AddMessage(peMsgList, "NOT_FOUND", piObjKey, piObjType.ToString())
            End If
            ' Removing the old row before adding one with the current time keeps one row per user,
            ' type and key, and moves that object to the top of the newest-first order.
            DeleteRows(Rows("History", "User", User, "ObjType", piObjType.ToString(), "ObjKey", piObjKey))
            ' Local time, written in cTimeFormat.
            AddRow("History", "User", User, "ObjType", piObjType.ToString(), "ObjKey", piObjKey, "Time", Date.Now.ToString(cTimeFormat, CultureInfo.InvariantCulture))
            ' The change is saved to the server before returning.
            Connection.Server.Save()
            Return True
        End SyncLock
    End Function

    Public Function DeleteHistoryEntry(ByVal piObjType As BExObjectType, ByVal piObjKey As String, ByRef peMsgList As BExMessages) As Boolean Implements IOSDataProvider.DeleteHistoryEntry
        SyncLock mLock
            Dim lRows As List(Of DataRow) = Rows("History", "User", User, "ObjType", piObjType.ToString(), "ObjKey", piObjKey)
            ' No matching row gives NOT_FOUND and False.
            If lRows.Count = 0 Then Return AddMessage(peMsgList, "NOT_FOUND", piObjKey, piObjType.ToString())
            DeleteRows(lRows)
            Connection.Server.Save()
            Return True
        End SyncLock
    End Function

    Public Function ClearHistory(ByVal piObjType() As BExObjectType, ByRef peMsgList As BExMessages) As Boolean Implements IOSDataProvider.ClearHistory
        SyncLock mLock
            ' Only the listed types are cleared; an empty array clears nothing but still saves.
            For Each lType As BExObjectType In piObjType
                DeleteRows(Rows("History", "User", User, "ObjType", lType.ToString()))
            Next
            Connection.Server.Save()
            Return True
        End SyncLock
    End Function

#End Region

#Region "Checks and deletes"

    Private Function CheckObject(ByVal piObjType As BExObjectType, ByVal piObjKey As String, ByVal piObjTechName As String, ByRef peObject As DataRow) As OSCheckResult
        Dim lResult As New OSCheckResult
        peObject = FindObject(piObjType, piObjKey, piObjTechName)
        ' Starts as OK; only CheckSaveObject tests the name syntax.
        lResult.TechNameOK = True
        lResult.ObjExists = peObject IsNot Nothing
        ' Authorisation is checked for the whole type, not for the single object.
        lResult.Authorized = UserMayChange(piObjType)
        lResult.LockUser = If(peObject Is Nothing, "", peObject("LockUser").ToString())
        ' Any non-empty LockUser counts as locked, whoever holds the lock, the current user
        ' included.
        lResult.ObjLockedByUser = lResult.LockUser <> ""
        lResult.WhereUsedList = New OSWhereUsedList
        If peObject IsNot Nothing Then
            For Each lRow As DataRow In Rows("WhereUsed", "Object", peObject("Key").ToString())
                Dim lTypeRow As DataRow = FirstRow("ObjectType", "ServerString", lRow("UsedByType").ToString())
                ' Where-used rows name the using type by its server string, which is mapped back
                ' through ObjectType; an unknown string becomes NotDefined.
                Dim lType As BExObjectType = If(lTypeRow Is Nothing, BExObjectType.NotDefined, TypeOfName(lTypeRow("Type").ToString()))
                lResult.WhereUsedList.Add(lRow("UsedByType").ToString(), lType, lRow("UsedByKey").ToString(), lRow("UsedByText").ToString())
            Next
        End If
        Return lResult
    End Function

    ''' <summary>
    ''' Whether an object of the type may be saved under the key or technical name: the name's
    ''' syntax, the user's authorisation and locks; ObjExists tells that it would be overwritten.
    ''' </summary>
    Public Function CheckSaveObject(ByVal piObjType As BExObjectType, ByVal piObjKey As String, ByVal piObjTechName As String, ByRef peMsgList As BExMessages) As OSCheckResult Implements IOSDataProvider.CheckSaveObject
        SyncLock mLock
            Dim lObject As DataRow = Nothing
            Dim lResult As OSCheckResult = CheckObject(piObjType, piObjKey, piObjTechName, lObject)
            Dim lTypeRow As DataRow = FirstRow("ObjectType", "Type", piObjType.ToString())
            If lTypeRow IsNot Nothing AndAlso Flag(lTypeRow, "HasTechName") Then
                Dim lMaxLength As String = lTypeRow("TechNameLength").ToString()
                ' A letter, then letters, digits or underscores, up to TechNameLength characters
                ' in all. With length 30 the pattern is ^[A-Za-z][A-Za-z0-9_]{0,29}$, so "1ABC"
                ' fails and so does an empty or Nothing name.
                lResult.TechNameOK = Regex.IsMatch(If(piObjTechName, ""), "^[A-Za-z][A-Za-z0-9_]{0," & (CInt(lMaxLength) - 1) & "}$")
                If Not lResult.TechNameOK Then AddMessage(peMsgList, "BAD_TECHNAME", piObjTechName, lMaxLength)
            End If
            ' Every failed check adds its own message, since nothing stops at the first failure.
            If Not lResult.Authorized Then AddMessage(peMsgList, "NO_AUTH", piObjType.ToString())
            If lResult.ObjLockedByUser Then AddMessage(peMsgList, "LOCKED", piObjTechName, lResult.LockUser)
            ' Existence is not required; an existing object only means it would be overwritten.
            lResult.OverallOK = lResult.TechNameOK AndAlso lResult.Authorized AndAlso Not lResult.ObjLockedByUser
            Return lResult
        End SyncLock
    End Function

    Public Function CheckDeleteObject(ByVal piObjType As BExObjectType, ByVal piObjKey As String, ByVal piObjTechName As String, ByRef peMsgList As BExMessages) As OSCheckResult Implements IOSDataProvider.CheckDeleteObject
        SyncLock mLock
            Dim lObject As DataRow = Nothing
            Dim lResult As OSCheckResult = CheckObject(piObjType, piObjKey, piObjTechName, lObject)
            ' The missing object is named by its key, or by its technical name when the key is "".
            ' The other failed checks add no message here.
            If Not lResult.ObjExists Then AddMessage(peMsgList, "NOT_FOUND", If(piObjKey = "", piObjTechName, piObjKey), piObjType.ToString())
            lResult.OverallOK = lResult.ObjExists AndAlso lResult.Authorized AndAlso Not lResult.ObjLockedByUser
            Return lResult
        End SyncLock
    End Function

    ''' <summary>
    ''' Deletes the object with its folder entries and history entries, unless it is missing, the
    ''' user may not change it, another user (or, unless allowed, the same user) locks it, or it is
    ''' used and that is not allowed.
    ''' </summary>
    Public Function DeleteObject(ByVal piObjType As BExObjectType, ByVal piObjKey As String, ByVal piObjTechName As String, ByVal piCanDeleteIfLockedBySameUser As Boolean, ByVal piCanDeleteIfUsed As Boolean, ByRef peMsgList As BExMessages) As OSDeleteResult Implements IOSDataProvider.DeleteObject
        SyncLock mLock
            Dim lResult As New OSDeleteResult
            Dim lObject As DataRow = Nothing
            lResult.CheckResult = CheckObject(piObjType, piObjKey, piObjTechName, lObject)
            With lResult.CheckResult
                Dim lName As String = If(piObjKey = "", piObjTechName, piObjKey)
                ' Stays False on every early return; only passing all checks sets it True.
                .OverallOK = False
                If Not .ObjExists Then AddMessage(peMsgList, "NOT_FOUND", lName, piObjType.ToString()) : Return lResult
                If Not .Authorized Then AddMessage(peMsgList, "NO_AUTH", piObjType.ToString()) : Return lResult
                ' A lock passes only when the caller allows it and the lock holder is the current
                ' user, so a lock by anyone else stops the delete.
                If .ObjLockedByUser AndAlso Not (piCanDeleteIfLockedBySameUser AndAlso .LockUser = User) Then
                    AddMessage(peMsgList, "LOCKED", lName, .LockUser)
                    Return lResult
                End If
                ' An object that is used elsewhere is deleted only when the caller passes
                ' piCanDeleteIfUsed.
                If .WhereUsedList.Count > 0 AndAlso Not piCanDeleteIfUsed Then
                    AddMessage(peMsgList, "USED", lName, CStr(.WhereUsedList.Count))
                    Return lResult
                End If
                .OverallOK = True
            End With

            ' Dependent rows go before the object row: its attributes, its where-used rows, and
            ' its folder and history entries of every user.
            Dim lKey As String = lObject("Key").ToString()
            DeleteRows(Rows("ObjectAttribute", "Object", lKey))
            DeleteRows(Rows("WhereUsed", "Object", lKey))
            DeleteRows(Rows("FolderEntry", "ObjKey", lKey, "ObjType", piObjType.ToString()))
            DeleteRows(Rows("History", "ObjKey", lKey, "ObjType", piObjType.ToString()))
            lObject.Table.Rows.Remove(lObject)
            Connection.Server.Save()
            ' The success message names the object's key, even when the object was found by
            ' technical name.
            AddMessage(peMsgList, "DELETED", lKey)
            lResult.Deleted = True
            Return lResult
        End SyncLock
    End Function

#End Region

#Region "Favourite and role folders"

    ''' <summary>
    ''' The folder of the view (Nothing, with a message, when missing); peAuthorized tells whether
    ''' the user may change it: a favourite folder of the user's own, or a folder of a role the
    ''' user can change.
    ''' </summary>
    Private Function Folder(ByVal piViewID As String, ByVal piFolderKey As String, ByRef peMsgList As BExMessages, ByRef peAuthorized As Boolean) As DataRow
        peAuthorized = False
        Dim lFolder As DataRow = FirstRow("Folder", "View", piViewID, "Key", If(piFolderKey, ""))
        If lFolder Is Nothing Then
            AddMessage(peMsgList, "FOLDER_NOT_FOUND", piFolderKey)
            Return Nothing
        End If
        Dim lRoot As DataRow = lFolder
        ' Walks the Parent links up to the view's root folder, whose Owner decides the rights;
        ' CreateFolder gives sub-folders an empty Owner.
        While lRoot("Parent").ToString() <> ""
            lRoot = FirstRow("Folder", "View", piViewID, "Key", lRoot("Parent").ToString())
        End While
        Dim lOwner As String = lRoot("Owner").ToString()
        If piViewID = OSViewInfo.CViewFavorites Then
            peAuthorized = lOwner = User
        Else
            Dim lRole As DataRow = FirstRow("UserRole", "User", User, "Role", lOwner)
            ' For role folders the owner is a role. The user needs the session's
            ' CanChangePFCGRoles and that role assigned with CanChange.
            peAuthorized = Connection.CanChangePFCGRoles AndAlso lRole IsNot Nothing AndAlso Flag(lRole, "CanChange")
        End If
        ' The folder is returned even without rights, and the message tells the caller why a
        ' change would be refused.
        If Not peAuthorized Then AddMessage(peMsgList, "NO_ROLE_AUTH", lOwner)
        Return lFolder
    End Function

    ''' <summary>The folder of the view, when the user may change it; otherwise Nothing, with a message.</summary>
    Private Function ChangeableFolder(ByVal piViewID As String, ByVal piFolderKey As String, ByRef peMsgList As BExMessages) As DataRow
        Dim lAuthorized As Boolean
        Dim lFolder As DataRow = Folder(piViewID, piFolderKey, peMsgList, lAuthorized)
        ' Callers get Nothing both for a missing folder and for missing rights; the messages tell
        ' the two apart.
        Return If(lAuthorized, lFolder, Nothing)
    End Function

    Private Shared Function NewKey(ByVal pPrefix As String) As String
        ' The prefix followed by the first 12 hex digits of a new GUID in upper case, 13
        ' characters in all for "F" or "E".
        Return pPrefix & Guid.NewGuid().ToString("N").Substring(0, 12).ToUpperInvariant()
    End Function

    Public Function CreateFolder(ByVal piViewID As String, ByVal piParentFolderKey As String, ByVal piText As String, ByRef peMsgList As BExMessages) As OSNodeData Implements IOSDataProvider.CreateFolder
        SyncLock mLock
            If ChangeableFolder(piViewID, piParentFolderKey, peMsgList) Is Nothing Then Return Nothing
            Dim lKey As String = NewKey("F")
            ' A new sub-folder has an empty Owner, so its rights come from the root above it.
            AddRow("Folder", "Key", lKey, "View", piViewID, "Parent", piParentFolderKey, "Owner", "", "Text", piText)
            Connection.Server.Save()
            Return FolderNode(lKey, piParentFolderKey, piText)
        End SyncLock
    End Function

    Public Function CreateFolderEntry(ByVal piViewID As String, ByVal piObjType As BExObjectType, ByVal piObjKey As String, ByVal piText As String, ByVal piParentFolderKey As String, ByRef peMsgList As BExMessages) As OSNodeData Implements IOSDataProvider.CreateFolderEntry
        SyncLock mLock
            If ChangeableFolder(piViewID, piParentFolderKey, peMsgList) Is Nothing Then Return Nothing
            ' The entry must refer to an existing object found by key.
            If FindObject(piObjType, piObjKey, Nothing) Is Nothing OrElse piObjKey = "" Then
                AddMessage(peMsgList, "NOT_FOUND", piObjKey, piObjType.ToString())
                Return Nothing
            End If
            Dim lKey As String = NewKey("E")
            AddRow("FolderEntry", "Key", lKey, "Folder", piParentFolderKey, "ObjType", piObjType.ToString(), "ObjKey", piObjKey, "Text", piText)
            Connection.Server.Save()
            ' Returns the new entry as a node, with the entry's text and the folder as its
            ' RoleKey.
            Return EntryNode(FirstRow("FolderEntry", "Key", lKey), piParentFolderKey)
        End SyncLock
    End Function

    Public Function RenameFolder(ByVal piViewID As String, ByVal piParentFolderKey As String, ByVal piText As String, ByRef peMsgList As BExMessages) As Boolean Implements IOSDataProvider.RenameFolder
        SyncLock mLock
            ' The key names the folder that is renamed, not its parent.
            Dim lFolder As DataRow = ChangeableFolder(piViewID, piParentFolderKey, peMsgList)
            If lFolder Is Nothing Then Return False
            lFolder("Text") = piText
            Connection.Server.Save()
            Return True
        End SyncLock
    End Function

    ''' <summary>Deletes the folder with its sub-folders and entries; a view's root stays.</summary>
    Public Function DeleteFolder(ByVal piViewID As String, ByVal piFolderKey As String, ByRef peMsgList As BExMessages) As OSDeleteResult Implements IOSDataProvider.DeleteFolder
        SyncLock mLock
            Dim lResult As New OSDeleteResult
            ' Folder fills Authorized by reference directly in the result's check result.
            Dim lFolder As DataRow = Folder(piViewID, piFolderKey, peMsgList, lResult.CheckResult.Authorized)
            lResult.CheckResult.ObjExists = lFolder IsNot Nothing
            lResult.CheckResult.TechNameOK = True
            If lFolder Is Nothing OrElse Not lResult.CheckResult.Authorized Then Return lResult
            ' A root folder (no Parent) is never deleted: ROOT_FOLDER is reported and Deleted
            ' stays False.
            If lFolder("Parent").ToString() = "" Then AddMessage(peMsgList, "ROOT_FOLDER", lFolder("Text").ToString()) : Return lResult
            DeleteFolderTree(piViewID, piFolderKey)
            Connection.Server.Save()
            lResult.CheckResult.OverallOK = True
            lResult.Deleted = True
            Return lResult
        End SyncLock
    End Function

    Private Sub DeleteFolderTree(ByVal piViewID As String, ByVal piFolderKey As String)
        ' Sub-folders are deleted depth-first before the folder's own entries and row. Each Rows
        ' list is built before the recursion changes the table.
        For Each lChild As DataRow In Rows("Folder", "View", piViewID, "Parent", piFolderKey)
            DeleteFolderTree(piViewID, lChild("Key").ToString())
        Next
        DeleteRows(Rows("FolderEntry", "Folder", piFolderKey))
        DeleteRows(Rows("Folder", "View", piViewID, "Key", piFolderKey))
    End Sub

    Public Function DeleteFolderEntry(ByVal piViewID As String, ByVal piObjKey As String, ByVal piFolderObjKey As String, ByRef peMsgList As BExMessages) As OSDeleteResult Implements IOSDataProvider.DeleteFolderEntry
        SyncLock mLock
            Dim lResult As New OSDeleteResult
            Dim lFolder As DataRow = Folder(piViewID, piFolderObjKey, peMsgList, lResult.CheckResult.Authorized)
            lResult.CheckResult.TechNameOK = True
            If lFolder Is Nothing OrElse Not lResult.CheckResult.Authorized Then Return lResult
            ' Removes the first entry of the folder with that object key, whatever its type; each
            ' call removes a single entry.
            Dim lEntry As DataRow = FirstRow("FolderEntry", "Folder", piFolderObjKey, "ObjKey", piObjKey)
            lResult.CheckResult.ObjExists = lEntry IsNot Nothing
            If lEntry Is Nothing Then AddMessage(peMsgList, "ENTRY_NOT_FOUND", lFolder("Text").ToString(), piObjKey) : Return lResult
            lEntry.Table.Rows.Remove(lEntry)
            Connection.Server.Save()
            lResult.CheckResult.OverallOK = True
            lResult.Deleted = True
            Return lResult
        End SyncLock
    End Function

#End Region

#Region "Session"

    Public Property B4HANA() As Boolean Implements IOSDataProvider.B4HANA
        Get
            Return mB4HANA
        End Get
        Set(ByVal value As Boolean)
            mB4HANA = value
        End Set
    End Property

    ''' <summary>True when the session was logged on without the GUI attached.</summary>
    Public ReadOnly Property CanNotHandleTransportPopups() As Boolean Implements IOSDataProvider.CanNotHandleTransportPopups
        Get
            ' Reads the session on each access, so it throws OSServerErrorException when no one is
            ' logged on.
            Return Not Connection.WithGUI
        End Get
    End Property

    ''' <summary>Messages go back with each call, so no server messages wait to be cleared.</summary>
    Public Sub ClearServerMessageHandler() Implements IOSDataProvider.ClearServerMessageHandler
    End Sub

#End Region

End Class
