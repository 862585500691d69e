' A client program of the dialog library: it logs on, calls the library the way a client does
' (COM wrapper classes created with CreateObject, or IOSServicesProvider directly) and prints what
' came back. The user is the data file's default, BEX_USER, or the argument of "logon".
Imports BackendServer
Imports dramevel.bi.et.common.BExMsg

Module Program

    ''' <summary>
    ''' Prefix of the ProgIDs under which CreateObject finds the COM wrapper classes; the class name
    ''' is appended, e.g. cLib &amp; "OpenDialogCOMWrapper".
    ''' </summary>
    Private Const cLib As String = "dramevel.bi.et.BExOpenSaveServices."

    ''' <summary>
    ''' Returns 2 when no arguments are given or the command is unknown, and 1 when logon fails. It
    ''' returns 0 once a command has run, also when an OSInvalidArgumentException was caught and
    ''' printed.
    ''' </summary>
    Function Main(ByVal args As String()) As Integer
        If args.Length = 0 Then
            Console.WriteLine("usage: example logon [user] | open QU|QUXC|XC|CR [title] | openobject TYPE [title] | save CR|XC [title] | history TYPE | touch TYPE KEY" & _
                              " | roles | addref TYPE KEY TEXT FA|RO | delete TYPE KEY [check|silent] | whereused TYPE KEY")
            Return 2
        End If
        ' The second argument is the user only for "logon". Every other command, and "logon"
        ' without a user, reads BEX_USER, and LogOn falls back to the data file's DEFAULT_USER
        ' when that is empty or unset.
        Dim lUser As String = If(args(0) = "logon" AndAlso args.Length > 1, args(1), Environment.GetEnvironmentVariable("BEX_USER"))
        ' Declared as Object, so the calls on lFactory below are bound late and resolved at run
        ' time through the COM wrapper.
        Dim lFactory As Object = CreateObject(cLib & "CommunicationFactoryCOMWrapper")
        If Not LogOn(lFactory, lUser) Then Return 1
        Try
            ' Each command reads its own arguments through Arg and TypeArg, so a position that was
            ' not given comes back as "" rather than raising an index error.
            Select Case args(0)
                Case "logon"
                    For Each lProperty As String In New String() {"SYSID", "CLIENT", "RELEASE"}
                        Console.WriteLine("GetSystemProperty({0}): {1}", lProperty, lFactory.GetSystemProperty(lProperty))
                    Next
                    Console.WriteLine("GetCustomProperty(OSD_SHOW_WB_TECHNAME): " & lFactory.GetCustomProperty("OSD_SHOW_WB_TECHNAME"))
                Case "open"
                    Open(args)
                Case "openobject"
                    Dim lMessages As BExMessages = Nothing
                    ' OpenObject may return Nothing, and then only "Nothing" is printed. lMessages
                    ' is filled by reference and printed in both cases.
                    Dim lResult As OSOpenResult = Services.OpenObject(TypeArg(args, 1), Nothing, Nothing, Arg(args, 2), lMessages)
                    Console.WriteLine("OpenObject: " & If(lResult Is Nothing, "Nothing", lResult.SelectedObjectInfo.ObjKey & " " & lResult.SelectedObjectInfo.ObjText))
                    PrintMessages(lMessages)
                Case "save"
                    Save(args)
                Case "history"
                    PrintHistory(Services.GetHistory(TypeArg(args, 1)))
                Case "touch"
                    ' The Boolean result comes first, then the history is listed again so that the
                    ' touched entry's new position shows.
                    Console.WriteLine("UpdateHistoryEntry: " & Services.UpdateHistoryEntry(TypeArg(args, 1), Arg(args, 2)))
                    PrintHistory(Services.GetHistory(TypeArg(args, 1)))
                Case "roles"
                    Console.WriteLine("UserHasAssignedPFCGRoles: " & Services.UserHasAssignedPFCGRoles())
                Case "addref"
                    ' Any fourth argument other than "RO", including a missing one, selects the
                    ' Favorites view.
                    Dim lView As OSFolderView = If(Arg(args, 4) = "RO", OSFolderView.Roles, OSFolderView.Favorites)
                    Dim lResult As OSCreateFolderRefResult = Services.CreateObjectRefInFolder(TypeArg(args, 1), Arg(args, 2), Arg(args, 3), lView)
                    Console.WriteLine("ReferenceCreated: " & lResult.ReferenceCreated)
                    Console.WriteLine("FolderCreated: " & lResult.FolderCreated)
                Case "delete"
                    Delete(args)
                Case "whereused"
                    Dim lMessages As BExMessages = Nothing
                    Dim lList As OSWhereUsedList = Services.GetWhereUsedList(TypeArg(args, 1), Arg(args, 2), lMessages)
                    PrintWhereUsed(lList)
                    PrintMessages(lMessages)
                Case Else
                    Console.WriteLine("unknown command " & args(0))
                    Return 2
            End Select
        Catch ex As OSInvalidArgumentException
            Console.WriteLine("OSInvalidArgumentException: " & ex.Message)
        End Try
        ' Logs off and then prints IsConnected, so a run that reaches this point ends by showing
        ' the state after logoff.
        lFactory.LogOff()
        Console.WriteLine("IsConnected: " & lFactory.IsConnected)
        Return 0
    End Function

    ''' <summary>Logs on with the data file's system, client, user and language.</summary>
    Private Function LogOn(ByVal pFactory As Object, ByVal pUser As String) As Boolean
        Dim lServer As ServerStandIn = ServerStandIn.Connect()
        ' An empty or missing user is replaced by the data file's DEFAULT_USER before the logon
        ' call.
        If String.IsNullOrEmpty(pUser) Then pUser = lServer.SystemProperty("DEFAULT_USER")
        ' The arguments are positional: GUI flag, user, system ID, application server, system
        ' number (SYSNO converted with CLng), client and language. All but the host come from the
        ' server's system properties, and the last three are passed as empty strings.
        Dim lResult As Boolean = pFactory.LogOn(True, pUser, lServer.SystemProperty("SYSID"), "localhost", CLng(lServer.SystemProperty("SYSNO")), _
                                               lServer.SystemProperty("CLIENT"), lServer.SystemProperty("DEFAULT_LANGUAGE"), "", "", "")
        Console.WriteLine("LogOn({0}): {1}", pUser, lResult)
        Console.WriteLine("IsConnected: " & pFactory.IsConnected)
        Return lResult
    End Function

    ''' <summary>
    ''' Each use calls OSServicesFactory.GetOpenSaveServicesProvider again with the System70
    ''' provider type.
    ''' </summary>
    Private ReadOnly Property Services() As IOSServicesProvider
        Get
            Return OSServicesFactory.GetOpenSaveServicesProvider(OSDataProvType.System70)
        End Get
    End Property

    Private Function Arg(ByVal args As String(), ByVal pIndex As Integer) As String
        ' A position past the end yields "" instead of throwing, e.g. Arg({"open"}, 2) gives "".
        Return If(args.Length > pIndex, args(pIndex), "")
    End Function

    Private Function TypeArg(ByVal args As String(), ByVal pIndex As Integer) As BExObjectType
        ' Parses case-insensitively, so "workbook" and "Workbook" both give Workbook. An empty or
        ' unknown name makes Enum.Parse throw ArgumentException.
        Return CType([Enum].Parse(GetType(BExObjectType), Arg(args, pIndex), True), BExObjectType)
    End Function

    Private Sub Open(ByVal args As String())
        Dim lDialog As Object = CreateObject(cLib & "OpenDialogCOMWrapper")
        ' ObjectType gets the raw command-line text (QU, QUXC, XC or CR in the usage line), not a
        ' BExObjectType value.
        lDialog.ObjectType = Arg(args, 1)
        lDialog.Title = Arg(args, 2)
        Console.WriteLine("Run: " & lDialog.Run())
        Console.WriteLine("OKCode: " & lDialog.OKCode)
        ' The selected item is read only when OKCode is 0, the code this client treats as OK.
        If lDialog.OKCode = 0 Then
            Console.WriteLine("SapGuid: " & lDialog.SelectedItem.SapGuid)
            Console.WriteLine("Techname: " & lDialog.SelectedItem.Techname)
            Console.WriteLine("Text: " & lDialog.SelectedItem.Text)
            Console.WriteLine("ObjType: " & lDialog.SelectedItem.ObjType)
        End If
        Console.WriteLine("Messages: " & lDialog.Messages)
    End Sub

    Private Sub Save(ByVal args As String())
        Dim lDialog As Object = CreateObject(cLib & "SaveDialogCOMWrapper")
        lDialog.ObjectType = Arg(args, 1)
        lDialog.Title = Arg(args, 2)
        Console.WriteLine("Run: " & lDialog.Run())
        Console.WriteLine("OKCode: " & lDialog.OKCode)
        Console.WriteLine("Messages: " & lDialog.Messages)
        ' Any OKCode other than 0 ends here, so nothing is stored and no post-processing runs.
        If lDialog.OKCode <> 0 Then Return
        Dim lSaved As Object = lDialog.SavedObject
        Console.WriteLine("Node: " & lSaved.Node)
        Console.WriteLine("Techname: " & lSaved.Techname)
        Console.WriteLine("Text: " & lSaved.Text)
        Console.WriteLine("Role: " & lSaved.Role)
        Console.WriteLine("Overwritten: " & lSaved.Overwritten)
        ' The client saves its object on the server under the chosen name, then post-processes.
        Dim lType As String = If(Arg(args, 1) = "CR", "ConditionList", "Xcelsius")
        ' The object is stored on the server under the chosen node and name before
        ' PostProcessSaveAsNew. The result of that call then reports whether the history and
        ' folder entries were updated. Environment.UserName is passed as the last argument.
        ServerStandIn.Connect().StoreObject(lType, lSaved.Node, lSaved.Techname, lSaved.Text, Environment.UserName)
        Console.WriteLine("PostProcessSaveAsNew: " & lDialog.PostProcessSaveAsNew())
        Console.WriteLine("HistoryEntryUpdated: " & lDialog.PostProcSaveAsNewResult.HistoryEntryUpdated)
        Console.WriteLine("FolderEntryUpdated: " & lDialog.PostProcSaveAsNewResult.FolderEntryUpdated)
        Console.WriteLine("Messages: " & lDialog.Messages)
        Console.WriteLine("Entries of folder " & lSaved.Role & ":")
        ' Single quotes in the role are doubled for the DataTable.Select filter expression, so a
        ' role O'X becomes 'O''X' inside the filter.
        For Each lEntry As DataRow In ServerStandIn.Connect().Tables("FolderEntry").Select("Folder = '" & lSaved.Role.Replace("'", "''") & "'")
            Console.WriteLine("  {0} {1} {2}", lEntry("ObjType"), lEntry("ObjKey"), lEntry("Text"))
        Next
    End Sub

    Private Sub Delete(ByVal args As String())
        Dim lMessages As BExMessages = Nothing
        Dim lMode As String = Arg(args, 3)
        ' The mode text sets two flags: "check" sets the first Boolean and "silent" the second.
        ' Any other text, or none, leaves both False.
        Dim lResult As OSDeleteResult = Services.DeleteObject(TypeArg(args, 1), Arg(args, 2), lMode = "check", lMode = "silent", False, Nothing, "", lMessages)
        Console.WriteLine("Deleted: " & lResult.Deleted)
        With lResult.CheckResult
            Console.WriteLine("ObjExists: {0}, Authorized: {1}, ObjLockedByUser: {2}, LockUser: {3}", .ObjExists, .Authorized, .ObjLockedByUser, .LockUser)
            ' The where-used list of the check result is printed only in check mode.
            If lMode = "check" Then PrintWhereUsed(.WhereUsedList)
        End With
        PrintMessages(lMessages)
    End Sub

    Private Sub PrintHistory(ByVal pHistory As OSHistory)
        ' A Nothing history prints nothing, not even the count line.
        If pHistory Is Nothing Then Return
        Console.WriteLine("History ({0}):", pHistory.Count)
        For Each lEntry As OSHistoryEntry In pHistory
            With lEntry.ObjectInformation
                Console.WriteLine("  {0} {1} {2} {3}", .ObjType, .ObjKey, .ObjTechName, .ObjText)
            End With
        Next
    End Sub

    Private Sub PrintWhereUsed(ByVal pList As OSWhereUsedList)
        If pList Is Nothing Then Return
        Console.WriteLine("Where-used ({0}):", pList.Count)
        For Each lEntry As OSWhereUsedEntry In pList
            Console.WriteLine("  {0} ({1}) {2} {3}", lEntry.ObjTypeString, lEntry.ObjType, lEntry.ObjKey, lEntry.ObjText)
        Next
    End Sub

    Private Sub PrintMessages(ByVal pMessages As BExMessages)
        If pMessages Is Nothing Then Return
        For Each lMessage As BExMessage In pMessages
            Console.WriteLine("Message {0}: {1}", lMessage.MessageType, lMessage.Text)
        Next
    End Sub

End Module
