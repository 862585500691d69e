' Holds one opened object's identifiers as COM-visible string properties. OpenDialogCOMWrapper
' fills SapGuid from the object key, Techname and Text from the object's names, ObjType from the
' type name, and sets Uid empty; the COM caller reads them back through SelectedItem.
Imports System.Runtime.InteropServices

''' <summary>
''' ComClass registers the class under these fixed identifiers. A changed value makes clients bound
''' to the old one fail to create the class.
''' </summary>
<ComClass(OpenResultCOMWrapper.ClassId, OpenResultCOMWrapper.InterfaceId, OpenResultCOMWrapper.EventsId)> _
Public Class OpenResultCOMWrapper
    Implements IBEx7OpenResultWrapper

    Public Const ClassId As String = "e669777f-396f-4347-9fc0-d98a44f3d4cd"
    Public Const InterfaceId As String = "410ea3a8-a024-4735-8790-5b815b0a81a5"
    Public Const EventsId As String = "791e0462-a61d-4700-9210-771880e4f2f8"

    ''' <summary>
    ''' Each field stays Nothing until its setter runs.
    ''' </summary>
    Private mSapGuid As String
    Private mText As String
    Private mTechname As String
    Private mUid As String
    Private mObjType As String


    Public Property SapGuid() As String Implements IBEx7OpenResultWrapper.SapGuid
        Get
            Return Me.mSapGuid
        End Get
        Set(ByVal value As String)
            Me.mSapGuid = value
        End Set
    End Property

    Public Property Text() As String Implements IBEx7OpenResultWrapper.Text
        Get
            Return Me.mText
        End Get
        Set(ByVal value As String)
            Me.mText = value
        End Set
    End Property

    Public Property Techname() As String Implements IBEx7OpenResultWrapper.Techname
        Get
            Return Me.mTechname
        End Get
        Set(ByVal value As String)
            Me.mTechname = value
        End Set
    End Property

    Public Property Uid() As String Implements IBEx7OpenResultWrapper.Uid
        Get
            Return Me.mUid
        End Get
        Set(ByVal value As String)
            Me.mUid = value
        End Set
    End Property
    Public Property ObjType() As String Implements IBEx7OpenResultWrapper.ObjType
        Get
            Return Me.mObjType
        End Get
        Set(ByVal value As String)
            Me.mObjType = value
        End Set
    End Property
End Class
