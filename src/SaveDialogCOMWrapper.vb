' Lets COM callers save an object as new in two steps that share state in one instance. The caller
' sets the type code, the title and the B4HANA flag and calls Run. Run asks the shared System70
' provider to save as new, keeps the raw OSSaveAsNewResult, and copies its key, names, folder and
' overwrite flag into a SavedObjectCOMWrapper. PostProcessSaveAsNew then passes the kept result
' back to the provider and stores the answer in PostProcSaveAsNewResult. After each step, Messages
' holds the last provider message or a caught error's text.
Imports dramevel.bi.et.common
Imports dramevel.bi.et.common.BExObjects
Imports dramevel.bi.et.common.BExMsg

Imports System.Runtime.InteropServices

''' <summary>
''' ComClass registers the class under these identifiers. COM clients bind to them, so they must
''' stay unchanged.
''' </summary>
<ComClass(SaveDialogCOMWrapper.ClassId, SaveDialogCOMWrapper.InterfaceId, SaveDialogCOMWrapper.EventsId)> _
Public Class SaveDialogCOMWrapper
    Implements IBEx7SaveDialogWrapper

    Public Const ClassId As String = "d955eaf3-eaa7-403b-9b4f-32ce19d1485b"
    Public Const InterfaceId As String = "8eb13b8e-f0ad-4b8f-ba09-d4a03f86bda9"
    Public Const EventsId As String = "136ad4b4-e958-4bcd-97f7-b5a0372fbf11"

    Private mObjectType As String
    Private mCheckObject As Boolean
    Private mEnableObjectSelection As Boolean
    Private mShowFavorites As Boolean
    Private mTitle As String
    Private mOkCode As Short
    Private mSavedObject As IBEx7SavedObjectWrapper
    Private mSaveAsNewResult As OSSaveAsNewResult
    Private mMessages As String
    Private mPostProcSaveAsNewResult As OSPostProcSaveAsNewResult
    Private mB4HANA As Boolean

    Public WriteOnly Property CheckObject() As Boolean
        Set(ByVal value As Boolean)
            Me.mCheckObject = value
        End Set
    End Property

    Public WriteOnly Property EnableObjectSelection() As Boolean
        Set(ByVal value As Boolean)
            Me.mEnableObjectSelection = value
        End Set
    End Property

    Public WriteOnly Property ObjectType() As String
        Set(ByVal value As String)
            Me.mObjectType = value
        End Set
    End Property

    Public ReadOnly Property OKCode() As Short
        Get
            Return Me.mOkCode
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

    Public ReadOnly Property SavedObject() As IBEx7SavedObjectWrapper
        Get
            Return Me.mSavedObject
        End Get
    End Property

    ''' <summary>
    ''' A caller can replace the result kept by Run here before calling PostProcessSaveAsNew.
    ''' </summary>
    Public WriteOnly Property SaveAsNewResult() As OSSaveAsNewResult
        Set(ByVal value As OSSaveAsNewResult)
            Me.mSaveAsNewResult = value
        End Set
    End Property

    Public ReadOnly Property Messages() As String
        Get
            Return Me.mMessages
        End Get
    End Property

    Public ReadOnly Property PostProcSaveAsNewResult() As OSPostProcSaveAsNewResult
        Get
            Return Me.mPostProcSaveAsNewResult
        End Get
    End Property

    Public WriteOnly Property B4HANA() As Boolean
        Set(ByVal value As Boolean)
            Me.mB4HANA = value
        End Set
    End Property

    ' ==========================================================================
    Public Function Run() As Boolean Implements IBEx7SaveDialogWrapper.Run
        ' OKCode starts at 1 and becomes 0 only when the save returns a result.
        mOkCode = 1
        mMessages = ""

        Dim objType As BExObjectType
        ' Only "CR" and "XC" are accepted, and the comparison is case-sensitive. ObjectType must
        ' be set before Run, because Equals is called on it directly.
        If Me.mObjectType.Equals("CR") = True Then
            objType = BExObjectType.ConditionList

        ElseIf Me.mObjectType.Equals("XC") = True Then
            objType = BExObjectType.Xcelsius
        Else
            ' An unknown code returns False without contacting the provider.
            mMessages = "ComWrapperError1: Object Type " + mObjectType + " not valid!"
            Return False
        End If

        Try
            Dim lMessages As BExMessages
            lMessages = New BExMessages()
            Dim provider As IOSServicesProvider

            provider = OSServicesFactory.GetOpenSaveServicesProvider(OSDataProvType.System70)
            ' The flag is written into the shared provider, so it applies to every later call on
            ' that provider until another wrapper sets it.
            provider.B4HANA = mB4HANA
            Dim result As OSSaveAsNewResult = provider.SaveObjectAsNew(objType, "", "", Nothing, Me.mTitle, lMessages)
            ' Only the last collected message is copied, so earlier messages from the save call
            ' are dropped.
            If Not lMessages.LastMessage Is Nothing Then
                Me.mMessages = lMessages.LastMessage.Text
            End If
            ' The "CR" role check follows the save call. A user without roles gets False and the
            ' role error in place of the provider's message, and the save result is not kept. And
            ' evaluates both sides, so the role property is read for every code.
            If Me.mObjectType.Equals("CR") = True And Not provider.UserHasAssignedPFCGRoles Then
                Me.mMessages = "ComWrapperError2: User has no assigned role!"
                Return False
            End If

            ' The raw result is kept even when it is Nothing, and it replaces any value set
            ' through SaveAsNewResult.
            Me.mSaveAsNewResult = result
            If Not result Is Nothing Then
                Me.mOkCode = 0

                mSavedObject = New SavedObjectCOMWrapper()
                ' ObjKey becomes Node and the selected folder's FolderID becomes Role. Overwritten
                ' records whether an existing object was chosen for overwrite.
                mSavedObject.Node = result.ObjectInfo.ObjKey
                mSavedObject.Techname = result.ObjectInfo.ObjTechName
                mSavedObject.Text = result.ObjectInfo.ObjText
                mSavedObject.Role = result.SelectedFolderInfo.FolderID
                mSavedObject.Overwritten = result.ObjectSelectedForOverwrite
            End If

        Catch Exc As Exception
            ' Exceptions end Run with False and their message. OKCode may already be 0 if the
            ' failure came while copying the result.
            mMessages = Exc.Message
            Return False
        End Try

        Return True
    End Function

    Public Function PostProcessSaveAsNew() As Boolean Implements IBEx7SaveDialogWrapper.PostProcessSaveAsNew
        ' Only Messages is reset here; OKCode and SavedObject keep their values from Run.
        mMessages = ""

        Try
            Dim lMessages As BExMessages = New BExMessages()
            Dim provider As IOSServicesProvider = OSServicesFactory.GetOpenSaveServicesProvider(OSDataProvType.System70)

            ' The kept result is the input, so Run must come first or SaveAsNewResult must be set.
            ' B4HANA is not written here, so the provider uses the value last written to it. The
            ' answer replaces any earlier post-processing result.
            Me.mPostProcSaveAsNewResult = provider.PostProcessSaveAsNew(mSaveAsNewResult, lMessages)
            If Not lMessages.LastMessage Is Nothing Then
                Me.mMessages = lMessages.LastMessage.Text
            End If

        Catch Exc As Exception
            mMessages = Exc.Message
            Return False
        End Try

        ' True means no exception was raised, not that post-processing produced a result.
        Return True
    End Function
End Class
