Option Strict On
Option Explicit On
Option Infer Off

''' <summary>
''' Favorites and Roles here are 0 and 1, while OSFolderType uses 4 and 3.
''' </summary>
Public Enum OSFolderView

    ''' <summary>
    '''   Specifies that favorites root displayed in left tree
    ''' </summary>
    Favorites = 0
    ''' <summary>
    '''   Specifies that roles root displayed in left tree
    ''' </summary>
    Roles = 1
End Enum

Public Enum OSSearchAttrType
    StringVal = 0
    DateVal = 1
End Enum
