' The shared common library that the dialogs call: object types, server messages, the shared
' image lists, the toolbar and restricted text box controls, and per-user registry settings.
Imports System.Text

Namespace Global.dramevel.bi.et.common.BExObjects

    ''' <summary>
    ''' Object types. 0 is the initial value and also stands for "(All)" sub-types. The search
    ''' view shows as many attribute rows as ObjTypeCompoundAttribute.
    ''' </summary>
    Public Enum BExObjectType
        ''' <summary>
        ''' Several names share a value (All and ObjTypeAll at 0, ObjTypeUnknown and NotDefined at
        ''' -1). ToString on such a value returns just one of the names, and that is the name seen
        ''' by any code that compares type names as text.
        ''' </summary>
        All = 0
        ObjTypeAll = 0
        ''' <summary>
        ''' -1 marks a type that could not be resolved; for example, a where-used row whose server
        ''' string has no ObjectType row gets NotDefined.
        ''' </summary>
        ObjTypeUnknown = -1
        NotDefined = -1
        StdQuery = 1
        QueryView = 2
        Workbook = 3
        ConditionList = 13
        Xcelsius = 5
        Role = 6
        FavoritesNode = 7
        InfoProviderStructure = 8
        ObjTypeWebTemplate = 9
        ObjTypePortal = 10
        ObjTypeWebAnalyzer = 11
        ObjTypeCompoundAttribute = 4
        RKF_QUERY = 20
        RKF_QUERYVIEW = 21
        RKF_WORKBOOK = 22
        RKF_WORKBOOKTEMPLATE = 23
        RKF_WEBTEMPLATE = 24
        MDP_CELLDEFINITION = 25
        MDP_CONDITIONSET = 26
        MDP_EXCEPTIONSET = 27
        MDP_VARIABLESET = 28
        MDP_PRODUCTIVEREPORT = 29
        ''' <summary>
        ''' The members from 100 up form a separate numeric range from the 0 to 29 members above, so
        ''' the declaration order says nothing about the values.
        ''' </summary>
        eWebApplication = 100
        eReportingMap = 101
        eReportingMap_SP4 = 102
        eWebTemplate = 103
        eDocument = 104
        eExternalLink = 105
        eCorporatePortalLink = 106
        eHyperlink = 107
        eReportingLayout = 108
        eSelectionJump = 109
        eTextSymbol = 110
        eDatasourceInfoProvider = 111
        eDatasourceQuery = 112
        eDatasourceMultiprovider = 113
        eDatasourceBWATemplate = 114
        eDatasourceWizardQuery = 115
        eDatasourceQueryTemplate = 116
        eWorkbookTemplate = 117
        ePassThrough = 118
        eDatasourceTransientProvider = 119
        eDatasourceBICSConnection = 120
        eDatasourceBICSProviderConnection = 121
        eDatasourceWebItemQ = 122
        eDatasourceBICSAProviderConnection = 123
        eFilter = 124
        eVariableContainer = 125
        eDOC_CHM = 126
        eDatasourceDocLink = 127
        eDatasourceDocAttachment = 128
        eWorkbook = 129
    End Enum

End Namespace

Namespace Global.dramevel.bi.et.common.BExMsg

    ''' <summary>
    ''' Severity of a message; a higher level is more severe.
    ''' </summary>
    Public Class BExMessageType
        ''' <summary>
        ''' A fixed set of instances created once. Because the constructor is private, no others
        ''' exist, and instances can be compared by reference (as BExMsgBox does with Is Warning) as
        ''' well as by Level.
        ''' </summary>
        Public Shared ReadOnly None As New BExMessageType(0, "None")
        Public Shared ReadOnly Information As New BExMessageType(1, "Information")
        Public Shared ReadOnly Success As New BExMessageType(2, "Success")
        Public Shared ReadOnly Warning As New BExMessageType(3, "Warning")
        Public Shared ReadOnly [Error] As New BExMessageType(4, "Error")
        Public Shared ReadOnly Fatal As New BExMessageType(5, "Fatal")

        ''' <summary>
        ''' Orders the severities from 0 (None) to 5 (Fatal); every comparison in this file uses it
        ''' rather than the name.
        ''' </summary>
        Private mLevel As Integer
        Private mName As String

        Private Sub New(ByVal pLevel As Integer, ByVal pName As String)
            mLevel = pLevel
            mName = pName
        End Sub

        Public ReadOnly Property Level() As Integer
            Get
                Return mLevel
            End Get
        End Property

        Public ReadOnly Property IsFatalError() As Boolean
            Get
                ' No level is above Fatal's 5, so this is true for Fatal alone.
                Return mLevel >= Fatal.mLevel
            End Get
        End Property

        ''' <summary>Information and success need not be shown; warnings and worse must.</summary>
        Public ReadOnly Property DisplayIsOptional() As Boolean
            Get
                ' Levels 0 to 2 (None, Information, Success) lie below Warning's 3 and count as
                ' optional.
                Return mLevel < Warning.mLevel
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return mName
        End Function
    End Class

    ''' <summary>
    ''' An immutable pair of severity and text; neither argument is checked for Nothing.
    ''' </summary>
    Public Class BExMessage
        Private mType As BExMessageType
        Private mText As String

        Public Sub New(ByVal pType As BExMessageType, ByVal pText As String)
            mType = pType
            mText = pText
        End Sub

        Public ReadOnly Property MessageType() As BExMessageType
            Get
                Return mType
            End Get
        End Property

        Public ReadOnly Property Text() As String
            Get
                Return mText
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Messages of one or more server calls, in the order they came.
    ''' </summary>
    Public Class BExMessages
        Inherits CollectionBase

        ''' <summary>
        ''' Wraps type and text in a new BExMessage and appends it at the end, which keeps the
        ''' arrival order.
        ''' </summary>
        Public Sub Add(ByVal pType As BExMessageType, ByVal pText As String)
            List.Add(New BExMessage(pType, pText))
        End Sub

        ''' <summary>1-based, like the other lists of the dialogs.</summary>
        Default Public ReadOnly Property Item(ByVal pIndex As Integer) As BExMessage
            Get
                ' Turns the 1-based index into the 0-based index of the CollectionBase list, so
                ' Item(1) is the first message and Item(0) is out of range.
                Return CType(List(pIndex - 1), BExMessage)
            End Get
        End Property

        Public Sub Append(ByVal pOther As BExMessages)
            ' Nothing is ignored. Appending the list to itself is skipped, because adding to a
            ' list while enumerating it would invalidate the enumerator.
            If pOther Is Nothing OrElse pOther Is Me Then Return
            For Each lMessage As BExMessage In pOther
                ' The same message objects are added, so both lists then refer to them.
                List.Add(lMessage)
            Next
        End Sub

        Public ReadOnly Property LastMessage() As BExMessage
            Get
                If Count = 0 Then Return Nothing
                ' With the 1-based Item, Item(Count) is the last element, e.g. Count 3 reads
                ' List(2).
                Return Item(Count)
            End Get
        End Property

        ''' <summary>The most severe type of all messages; None for an empty list.</summary>
        Public ReadOnly Property MaxMessageType() As BExMessageType
            Get
                ' Starting at None gives None for an empty list. Only a strictly higher level
                ' replaces the current maximum, so a tie keeps the earlier message's type.
                Dim lMax As BExMessageType = BExMessageType.None
                For Each lMessage As BExMessage In List
                    If lMessage.MessageType.Level > lMax.Level Then lMax = lMessage.MessageType
                Next
                Return lMax
            End Get
        End Property
    End Class

    Public Class BExMessageGlobal
        ''' <summary>
        ''' Shows the summary and every message's text in one box.
        ''' </summary>
        Public Shared Sub BExMsgBox(ByVal pMessages As BExMessages, ByVal pSummary As String, ByVal pTitle As String, ByVal pOwner As IWin32Window)
            ' The summary starts the text, and each message follows on its own line as type name,
            ' colon and text, e.g. "Warning: ...".
            Dim lText As New StringBuilder(pSummary)
            Dim lIcon As MessageBoxIcon = MessageBoxIcon.Information
            If pMessages IsNot Nothing Then
                For Each lMessage As BExMessage In pMessages
                    lText.AppendLine().Append(lMessage.MessageType.ToString()).Append(": ").Append(lMessage.Text)
                Next
                ' The icon is Error for a maximum of Error or Fatal and Warning for exactly
                ' Warning. Every other case, including Success and an empty or Nothing list, keeps
                ' Information.
                If pMessages.MaxMessageType.Level >= BExMessageType.Error.Level Then
                    lIcon = MessageBoxIcon.Error
                ElseIf pMessages.MaxMessageType Is BExMessageType.Warning Then
                    lIcon = MessageBoxIcon.Warning
                End If
            End If
            MessageBox.Show(pOwner, lText.ToString(), pTitle, MessageBoxButtons.OK, lIcon)
        End Sub
    End Class

End Namespace

Namespace Global.dramevel.bi.et.common

    ''' <summary>
    ''' Indexes into the shared image lists.
    ''' </summary>
    Public Enum ImageIndex
        ''' <summary>
        ''' These values lie inside the shared lists, which hold cImageCount images.
        ''' </summary>
        ARROW_BLUE2RIGHT = 100
        CHM = 101
        Container = 102
        DatasourcesOlapBWAProviderConnection_16x20 = 103
        DatasourcesOlapBWConnection_16x20 = 104
        DatasourcesOlapBWProviderConnection_16x20 = 105
        Document = 106
        DocumentAttachment_16x20 = 107
        DocumentLink_16x20 = 108
        EBMP_25x12 = 109
        EBQ_32x16 = 110
        EXCEL = 111
        FILTER_22x16 = 112
        Folder_20x20 = 113
        Formula_22x16 = 114
        Hyperlink_20x20 = 115
        Hyperlink_FOLDER = 116
        LETTER_C_22x16 = 117
        POID_16X20 = 118
        Placeholder = 119
        REPORTINGMAP_22X16 = 120
        SAPBW_32x16 = 121
        SAPBW_FOLDER = 122
        TS_16x20 = 123
        WBT_20x20 = 124
        WB_FOLDER = 125
        WB_PageTemplate_16x20 = 126
        WT_20x20 = 127
    End Enum

    ''' <summary>
    ''' The image lists every dialog shares. The art is a blank placeholder.
    ''' </summary>
    Public Class BExSharedImageList
        ''' <summary>
        ''' Each list holds 200 images, so any index from 0 to 199 is valid, including the
        ''' ImageIndex values 100 to 127 and ImagePosition.Folder 43.
        ''' </summary>
        Private Const cImageCount As Integer = 200
        Private Shared sSmall As ImageList
        Private Shared sLarge As ImageList

        Public Enum ImagePosition
            Folder = 43
        End Enum

        Public Shared ReadOnly Property SmallImageList() As ImageList
            Get
                ' Created on first access and then handed to every later caller.
                If sSmall Is Nothing Then sSmall = CreateList(16)
                Return sSmall
            End Get
        End Property

        Public Shared ReadOnly Property LargeImageList() As ImageList
            Get
                If sLarge Is Nothing Then sLarge = CreateList(32)
                Return sLarge
            End Get
        End Property

        Private Shared Function CreateList(ByVal pSize As Integer) As ImageList
            Dim lList As New ImageList()
            ' Square images of pSize pixels: 16 for the small list and 32 for the large one.
            lList.ImageSize = New Size(pSize, pSize)
            lList.ColorDepth = ColorDepth.Depth32Bit
            ' Fills the indexes 0 through cImageCount - 1 with images of the list's size.
            For lIndex As Integer = 1 To cImageCount
                lList.Images.Add(New Bitmap(pSize, pSize))
            Next
            Return lList
        End Function
    End Class

    ''' <summary>
    ''' Per-user settings under HKEY_CURRENT_USER\Software\dramevel\BEx\&lt;application key&gt;.
    ''' </summary>
    Public Module BExRegistryServices
        Private Const cRoot As String = "Software\dramevel\BEx\"

        Public Sub RegistrySet(ByVal pAppKey As String, ByVal pValueKey As String, ByVal pValue As String)
            ' CreateSubKey opens the key or creates it along with missing parent keys, so the
            ' first write needs no setup.
            Using lKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(cRoot & pAppKey)
                lKey.SetValue(pValueKey, pValue)
            End Using
        End Sub

        Public Function RegistryGet(ByVal pAppKey As String, ByVal pValueKey As String, ByVal pDefault As String) As String
            ' OpenSubKey opens read-only and returns Nothing for a missing key, which yields
            ' pDefault. A missing value also yields pDefault through GetValue.
            Using lKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(cRoot & pAppKey)
                If lKey Is Nothing Then Return pDefault
                ' CStr turns a non-string registry value, such as a DWORD, into its text.
                Return CStr(lKey.GetValue(pValueKey, pDefault))
            End Using
        End Function
    End Module

End Namespace

Namespace Global.dramevel.bi.et.common.BExControls

    Public Class BExControlsConst
        Public Enum EnumRegMode
            EnumRegNone = 0
        End Enum
    End Class

    Public Interface IBExBCRestriction
        ''' <summary>
        ''' A Flags enum, so modes combine with Or, e.g. BCStartingLetter Or BCNoSpaces gives 3.
        ''' BCAutomatic (0) sets none of the bits that IsAllowed checks, so it restricts nothing.
        ''' </summary>
        <Flags()> Enum BExBCRestrictionMode
            BCAutomatic = 0
            BCStartingLetter = 1
            BCNoSpaces = 2
            BCSimpleSearchableName = 4
        End Enum
        Property RestrictionMode() As BExBCRestrictionMode
    End Interface

    ''' <summary>
    ''' The toolbar of the dialogs.
    ''' </summary>
    Public Class BExXPToolbar
        Inherits Syncfusion.Windows.Forms.Tools.XPMenus.XPToolBar
    End Class

    ''' <summary>
    ''' A text box that refuses typed characters its RestrictionMode does not allow: a non-letter
    ''' at the start, spaces, or anything but letters, digits and underscores.
    ''' </summary>
    Public Class BExBCTextBox
        Inherits TextBox
        Implements IBExBCRestriction

        Private mRestrictionMode As IBExBCRestriction.BExBCRestrictionMode
        Public Charlist, InitReg, RegKeyAppKey, RegKeyValueKey As String
        Public RegMode As BExControlsConst.EnumRegMode
        ''' <summary>
        ''' When False, the field's default, OnKeyPress upper-cases every typed character that is
        ''' allowed.
        ''' </summary>
        Public UseNativeCasing As Boolean

        Public Property RestrictionMode() As IBExBCRestriction.BExBCRestrictionMode Implements IBExBCRestriction.RestrictionMode
            Get
                Return mRestrictionMode
            End Get
            Set(ByVal value As IBExBCRestriction.BExBCRestrictionMode)
                mRestrictionMode = value
            End Set
        End Property

        ''' <summary>Whether pChar may be typed at position pPos.</summary>
        Public Function IsAllowed(ByVal pChar As Char, ByVal pPos As Integer) As Boolean
            ' Control characters such as Backspace pass under every mode, so editing keys keep
            ' working.
            If Char.IsControl(pChar) Then Return True
            ' Each flag that is set is tested in turn, and the first test a character fails
            ' rejects it.
            If (mRestrictionMode And IBExBCRestriction.BExBCRestrictionMode.BCNoSpaces) <> 0 AndAlso Char.IsWhiteSpace(pChar) Then Return False
            ' pPos is the caret position, and only a character typed at position 0 must be a
            ' letter, e.g. "1" is refused at 0 but allowed at 3.
            If (mRestrictionMode And IBExBCRestriction.BExBCRestrictionMode.BCStartingLetter) <> 0 AndAlso pPos = 0 AndAlso Not Char.IsLetter(pChar) Then Return False
            ' The underscore is the only non-alphanumeric character allowed. This also excludes
            ' spaces, so BCNoSpaces adds nothing when this flag is set.
            If (mRestrictionMode And IBExBCRestriction.BExBCRestrictionMode.BCSimpleSearchableName) <> 0 AndAlso Not (Char.IsLetterOrDigit(pChar) OrElse pChar = "_"c) Then Return False
            Return True
        End Function

        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            ' Setting Handled drops the key before the base class inserts it.
            If Not IsAllowed(e.KeyChar, SelectionStart) Then
                e.Handled = True
                Return
            End If
            ' The character is replaced before MyBase.OnKeyPress, so the upper-case form is the
            ' one inserted. ToUpperInvariant keeps the result independent of the current culture.
            If Not UseNativeCasing Then e.KeyChar = Char.ToUpperInvariant(e.KeyChar)
            MyBase.OnKeyPress(e)
        End Sub
    End Class

End Namespace
