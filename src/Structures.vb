' Declares three plain value types that group object, folder and save-result data as public
' fields, with no methods or checks of their own.
Option Strict On
Option Explicit On
Option Infer Off

Imports dramevel.bi.et.common.BExObjects

Public Structure OSObjectInformation

    Dim ObjType As BExObjectType

    Dim ObjKey As String

    Dim ObjText As String

    Dim ObjTechName As String

    Dim AttributeKey As String

    Dim AttributeText As String

    Dim SubObjType As BExObjectType

End Structure 'OSObjectInformation

Public Structure OSFolderInformation

    Dim FolderID As String

    Dim FolderText As String

    Dim FolderViewID As String

    Dim FolderObjID As String

End Structure 'OSFolderInformation

''' <summary>
''' Both flags start as False in a new instance, so a result whose flags are never set reports that
''' nothing was updated.
''' </summary>
Public Structure OSPostProcSaveAsNewResult
    Dim HistoryEntryUpdated As Boolean
    Dim FolderEntryUpdated As Boolean

End Structure
