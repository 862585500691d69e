' Event data for the properties loaded for one object key: general and custom parameter lists,
' messages, and an error flag.
#Region " OSCtrlEventArgsParamsLoaded.vb namespace "
Imports dramevel.bi.et.common.BExObjects
Imports dramevel.bi.et.common.BExMsg

#End Region

#Region " OSCtrlEventArgsParamsLoaded class"
Class OSCtrlEventArgsParamsLoaded
    Inherits System.EventArgs

    Public ObjKey As String
    Public GeneralProperties As OSParameterList
    Public CustomProperties As OSParameterList
    Public Messages As BExMessages
    Public HasError As Boolean
End Class
#End Region
