''' <summary>
''' Carries the object information that OpenObject returns to its caller.
''' </summary>
Public Class OSOpenResult
    Public SelectedObjectInfo As OSObjectInformation
End Class
