' Holds the outcome of a save as new as COM-visible properties that SaveDialogCOMWrapper fills.
' Node comes from the object key, Techname and Text from the object's names, and Role from the
' chosen folder's ID. Overwritten records whether an existing object was picked for overwrite.
Imports dramevel.bi.et.common
Imports dramevel.bi.et.common.BExObjects
Imports dramevel.bi.et.common.BExMsg

Imports System.Runtime.InteropServices

''' <summary>
''' ComClass registers the class under these fixed identifiers. COM clients depend on them, so a
''' change breaks existing registrations.
''' </summary>
<ComClass(SavedObjectCOMWrapper.ClassId, SavedObjectCOMWrapper.InterfaceId, SavedObjectCOMWrapper.EventsId)> _
Public Class SavedObjectCOMWrapper
    Implements IBEx7SavedObjectWrapper

    Public Const ClassId As String = "074c6651-0d02-4af3-8635-5b891c266a06"
    Public Const InterfaceId As String = "92eed1c8-15f5-4815-9a2e-4f4f75e783c2"
    Public Const EventsId As String = "d0fe7228-1ea6-4ef8-8e3d-652dd65dba80"

    Private mNode As String
    Private mText As String
    Private mTechname As String
    Private mRole As String
    ''' <summary>
    ''' Overwritten defaults to False and the string fields to Nothing until the save dialog sets
    ''' them.
    ''' </summary>
    Private mOverwritten As Boolean

    Public Property Node() As String Implements IBEx7SavedObjectWrapper.Node
        Get
            Return Me.mNode
        End Get
        Set(ByVal value As String)
            Me.mNode = value
        End Set
    End Property

    Public Property Text() As String Implements IBEx7SavedObjectWrapper.Text
        Get
            Return Me.mText
        End Get
        Set(ByVal value As String)
            Me.mText = value
        End Set
    End Property

    Public Property Techname() As String Implements IBEx7SavedObjectWrapper.Techname
        Get
            Return Me.mTechname
        End Get
        Set(ByVal value As String)
            Me.mTechname = value
        End Set
    End Property

    Public Property Role() As String Implements IBEx7SavedObjectWrapper.Role
        Get
            Return Me.mRole
        End Get
        Set(ByVal value As String)
            Me.mRole = value
        End Set
    End Property

    Public Property Overwritten() As Boolean Implements IBEx7SavedObjectWrapper.Overwritten
        Get
            Return Me.mOverwritten
        End Get
        Set(ByVal value As Boolean)
            Me.mOverwritten = value
        End Set
    End Property
End Class
