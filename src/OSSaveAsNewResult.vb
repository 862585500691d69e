''' <summary>
''' Returns what SaveObjectAsNew chose: the object, the target folder, and whether an existing
''' object is overwritten.
''' </summary>
Public Class OSSaveAsNewResult
    Public ObjectSelectedForOverwrite As Boolean
    Public ObjectInfo As OSObjectInformation
    Public SelectedFolderInfo As OSFolderInformation
End Class
