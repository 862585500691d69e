' Event data carrying the result of a load: the node table, the current folder id, the search
' parameters used and any messages. The fields are public and set by whoever raises the event.
#Region " OSCtrlEventArgs Namepace "
Imports dramevel.bi.et.common.BExObjects
Imports dramevel.bi.et.common.BExMsg
#End Region

#Region " OSCtrlEventArgsDataLoaded class "
Friend Class OSCtrlEventArgsDataLoaded
    Inherits System.EventArgs

    '-----------------------------

#Region " Constructor "
#End Region

    '-----------------------------

#Region " Eventargs properties "

    Public NodeData As OSNodesTable
    Public CurFolderID As String
    Public SearchParams As OSSearchParams
    Public MsgList As BExMessages
#End Region

    '-----------------------------

End Class
#End Region
