''' <summary>
''' OSFolderComparer: compares two folders between each other
''' </summary>
Friend Class OSFolderComparer
    Implements IComparer

    ' Case differences are ignored, as Windows does it, to stay in sync with it.
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        ' Case-insensitive comparison of the folder texts. y is passed first, so a sort with this
        ' comparer puts the folders in descending order.
        Return [String].Compare(CType(y, OSFolderInfo).NodeData.Text, CType(x, OSFolderInfo).NodeData.Text, True)
    End Function
End Class
