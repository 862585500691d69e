' Lets COM callers run the open-object dialog through a settable object. The caller sets the
' object type code, the title and the B4HANA flag, calls Run, and then reads OKCode, SelectedItem
' and Messages. Run maps the code to a type and a set of selectable types and asks the shared
' System70 provider to open an object. It then copies the chosen object's identifiers into an
' OpenResultCOMWrapper and updates the history. Run's return value says whether the call finished
' without an exception; OKCode says whether an object was picked.
Imports dramevel.bi.et.common
Imports dramevel.bi.et.common.BExObjects
Imports dramevel.bi.et.common.BExMsg

Imports System.Runtime.InteropServices

''' <summary>
''' ComClass registers the class under these three identifiers. COM clients bind to them, so
''' changing any of them breaks existing registrations.
''' </summary>
<ComClass(OpenDialogCOMWrapper.ClassId, OpenDialogCOMWrapper.InterfaceId, OpenDialogCOMWrapper.EventsId)> _
Public Class OpenDialogCOMWrapper
    Implements IBEx7OpenDialogWrapper

    Public Const ClassId As String = "3b03d92f-f08c-4e95-9dba-10ce5ca4d9dd"
    Public Const InterfaceId As String = "a07366d1-5d4c-43b9-b836-bd344689640e"
    Public Const EventsId As String = "7bc6371d-7923-401f-8117-74e1788dff59"

    Private mEnableCreate As Boolean
    Private mEnableDelete As Boolean
    Private mObjectType As String
    Private mOKCode As Short
    Private mSelectedItem As IBEx7OpenResultWrapper
    Private mShowFavorites As Boolean
    Private mTitle As String
    Private mMessages As String
    Private mB4HANA As Boolean

    Public WriteOnly Property EnableCreate() As Boolean
        Set(ByVal value As Boolean)
            Me.mEnableCreate = value
        End Set
    End Property

    Public WriteOnly Property EnableDelete() As Boolean
        Set(ByVal value As Boolean)
            Me.mEnableDelete = value
        End Set
    End Property

    Public WriteOnly Property ObjectType() As String
        Set(ByVal value As String)
            Me.mObjectType = value
        End Set
    End Property

    Public ReadOnly Property OKCode() As Short
        Get
            Return Me.mOKCode
        End Get
    End Property

    Public WriteOnly Property ShowFavorites() As Boolean
        Set(ByVal value As Boolean)
            Me.mShowFavorites = value
        End Set
    End Property

    Public WriteOnly Property Title() As String
        Set(ByVal value As String)
            Me.mTitle = value
        End Set
    End Property

    Public ReadOnly Property SelectedItem() As IBEx7OpenResultWrapper
        Get
            Return Me.mSelectedItem
        End Get
    End Property

    Public ReadOnly Property Messages() As String
        Get
            Return Me.mMessages
        End Get
    End Property

    Public WriteOnly Property B4HANA() As Boolean
        Set(ByVal value As Boolean)
            Me.mB4HANA = value
        End Set
    End Property

    ' ==========================================================================
    Public Function Run() As Boolean Implements IBEx7OpenDialogWrapper.Run
        ' Each run starts with OKCode 1 and no message. Only a returned selection sets OKCode to
        ' 0, so a cancelled or failed run leaves it at 1.
        mOKCode = 1
        mMessages = ""

        Dim objType As BExObjectType
        Dim selectableTypes() As BExObjectType
        ' ObjectType must be set before Run, because Equals is called on it directly. The
        ' comparison is case-sensitive, so "qu" is rejected like any unknown code. Each code sets
        ' both the single type passed first to OpenObject and the array of selectable types.
        If Me.mObjectType.Equals("QU") = True Then
            objType = BExObjectType.StdQuery

            ReDim selectableTypes(0)
            selectableTypes(0) = BExObjectType.StdQuery

        ElseIf Me.mObjectType.Equals("CR") = True Then
            objType = BExObjectType.ConditionList

            ReDim selectableTypes(0)
            selectableTypes(0) = BExObjectType.ConditionList

        ElseIf Me.mObjectType.Equals("XC") = True Then
            objType = BExObjectType.Xcelsius

            ReDim selectableTypes(0)
            selectableTypes(0) = BExObjectType.Xcelsius

        ElseIf Me.mObjectType.Equals("QUXC") = True Then
            objType = BExObjectType.StdQuery

            ' For "QUXC" the array holds two entries, StdQuery and QueryView, while the first
            ' argument stays StdQuery.
            ReDim selectableTypes(1)
            selectableTypes(0) = BExObjectType.StdQuery
            selectableTypes(1) = BExObjectType.QueryView

        Else
            ' An unknown code returns False before the provider is contacted, with OKCode already
            ' at 1.
            mMessages = "ComWrapperError1: Object Type " + mObjectType + " not valid!"
            Return False
        End If

        Try
            Dim lMessages As BExMessages
            lMessages = New BExMessages()
            Dim provider As IOSServicesProvider

            provider = OSServicesFactory.GetOpenSaveServicesProvider(OSDataProvType.System70)
            ' And evaluates both sides, so UserHasAssignedPFCGRoles is read for every code, but
            ' only "CR" can fail here. This check runs before the flag is set or anything is
            ' opened.
            If Me.mObjectType.Equals("CR") = True And Not provider.UserHasAssignedPFCGRoles Then
                Me.mMessages = "ComWrapperError2: User has no assigned role!"
                Return False
            End If

            ' The flag is written into the shared provider, so it stays in force for every later
            ' call on that provider until another wrapper sets it.
            provider.B4HANA = mB4HANA
            Dim result As OSOpenResult = provider.OpenObject(objType, selectableTypes, Nothing, Me.mTitle, lMessages)
            ' Only the last collected message is copied, so earlier messages from the open call
            ' are dropped.
            If Not lMessages.LastMessage Is Nothing Then
                Me.mMessages = lMessages.LastMessage.Text
            End If
            If Not result Is Nothing Then
                Me.mOKCode = 0

                ' ObjKey becomes SapGuid, ObjTechName becomes Techname, ObjText becomes Text, and
                ' ObjType becomes the enum member's name, such as "StdQuery". Uid is always set
                ' empty.
                mSelectedItem = New OpenResultCOMWrapper()
                mSelectedItem.SapGuid = result.SelectedObjectInfo.ObjKey
                SelectedItem.Techname = result.SelectedObjectInfo.ObjTechName
                SelectedItem.Text = result.SelectedObjectInfo.ObjText
                SelectedItem.ObjType = result.SelectedObjectInfo.ObjType.ToString()
                SelectedItem.Uid = ""

                ' The history is updated only after a selection. A message from this call replaces
                ' the one from the open call.
                provider.UpdateHistoryEntry(result.SelectedObjectInfo.ObjType, result.SelectedObjectInfo.ObjKey, lMessages)
                If Not lMessages.LastMessage Is Nothing Then
                    Me.mMessages = lMessages.LastMessage.Text
                End If
            End If

        Catch Exc As Exception
            ' Any exception ends Run with False and the exception's message. OKCode may already be
            ' 0 if the failure came from the history update.
            mMessages = Exc.Message
            Return False
        End Try

        ' True means the run ended without an exception, whether or not an object was picked.
        Return True
    End Function
End Class
