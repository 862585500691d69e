''' <summary>
''' Holds a node table and a parameter list; equality and text output both use only the node table,
''' ignoring Properties.
''' </summary>
Friend Class OSGetNodesEParams
    Public NodesTable As OSNodesTable
    Public Properties As OSParameterList

    Public Function IsEqual(ByVal pOther As OSGetNodesEParams) As Boolean
        If pOther Is Nothing Then
            Return False
        ElseIf pOther.NodesTable Is Me.NodesTable Then
            ' The same reference, including both being Nothing, counts as equal without a deeper
            ' comparison.
            Return True
        ElseIf pOther.NodesTable IsNot Nothing And Me.NodesTable Is Nothing Then
            Return False
        Else
            Return NodesTable.IsEqual(pOther.NodesTable)
        End If
    End Function

    Public Function OutputAsString() As String
        If NodesTable Is Nothing Then Return vbTab & "Nothing"
        Return NodesTable.DisplayString
    End Function

End Class
