Option Strict On
Option Explicit On
Option Infer Off

''' <summary>
'''   Specifies alternatives of node data component 
''' </summary>
Friend Enum OSNodeDataComponent
    ''' <summary>
    ''' None is 0, so a newly declared or unset value of this type reads as None rather than a
    ''' real component.
    ''' </summary>
    None = 0
    ObjectSelf = 1
    Attribute = 2
    LastChanged = 3
End Enum

''' <summary>
'''   Mode of OS-Dialog
''' </summary>
Friend Enum OSMode
    ''' <summary>
    '''   Open
    ''' </summary>
    Open = 0
    ''' <summary>
    '''   Save
    ''' </summary>
    Save = 1
    ''' <summary>
    ''' Refresh is neither Open nor Save, so a check for one of those alone does not cover it.
    ''' </summary>
    Refresh = 2
End Enum 'OSMode

''' <summary>
'''   Type of OS-list view
''' </summary>
Friend Enum OSListView
    ''' <summary>
    '''   Details
    ''' </summary>
    Details = 0
    ''' <summary>
    '''   List
    ''' </summary>
    List = 1
    Properties = 2
End Enum 'OSListView

''' <summary>
'''   Return code of OS-Dialog
''' </summary>
Friend Enum OSDlgReturnCode
    ''' <summary>
    '''   Canceled
    ''' </summary>
    Cancel = 0
    ''' <summary>
    '''   OK
    ''' </summary>
    OK = 1
End Enum 'OSDlgReturnCode

''' <summary>
'''   Specifies how the OS-Dialog displays the key together with the text of an obj
''' </summary>
Friend Enum OSDisplayType
    ''' <summary>
    '''   Displaying of text only (& key possibly in tooltip)
    ''' </summary>
    TextOnly = 0
    ''' <summary>
    '''   Displaying of key only (& text possibly in tooltip)
    ''' </summary>
    KeyOnly = 1
    ''' <summary>
    '''   Displaying text and key with key being the first component of the string (key - text) 
    ''' </summary>
    TextAndKey = 2
    ''' <summary>
    '''   Displaying text and key with text being the first component of the string (text - key)
    ''' </summary>
    KeyAndText = 3
End Enum 'OSDisplayType

''' <summary>
'''   Types of folders (component folder/folder content as a whole)
''' </summary>
Friend Enum OSFolderType
    ''' <summary>
    ''' General is 0, so an unset folder type reads as General.
    ''' </summary>
    General = 0
    InfoArea = 1
    InfoProv = 2
    BWRole = 3
    ''' <summary>
    ''' These numbers differ from OSFolderView: Favorites there is 0, which cast here gives
    ''' General, and Roles is 1, which gives InfoArea.
    ''' </summary>
    Favorites = 4
End Enum
