Imports dramevel.bi.et.common.BExObjects

' Class moved from OSTreeIParams

' In future, we will use the new SDK snapshot object to access data on the server.
' Every call will create a new object, which represent a part of the server to the client.
' 1. The SDK snapshot object will be used as the unique identifier for the tree data.
' 2. Since different object type will call different method with different number of passing parameters,
'       We have to have one interface parameter types for new SDK call.
' 3. This class will contain all the passing parameter for different data source type. Any data source
'       not using parameters not all will have value NOTHING.

''' <summary>
''' Parameters for calls to get node data for the tree
''' </summary>
Friend Class OSGetNodesIParams
    Private mObjectType As BExObjectType
    Private mMode As OSMode
    Private mViewID As String
    Private mNodeID As String '= NodeID is defined in SDK level as technic name separated by "\"
    Private mObjKey As String

    ''' <summary>
    ''' Part of Key. Changing it after Key has been used for a map lookup changes the key of this
    ''' instance.
    ''' </summary>
    Public SelectableSubObjectTypes As BExObjectType()

    ''' <summary>
    ''' ObjectKey and SelectableSubObjectTypes stay Nothing with this constructor.
    ''' </summary>
    Public Sub New(ByVal pObjType As BExObjectType, ByVal pMode As OSMode, ByVal pViewID As String, Optional ByVal pNodeID As String = "")
        mObjectType = pObjType
        mMode = pMode
        mViewID = pViewID

        mNodeID = pNodeID
    End Sub

    ''' <summary>
    ''' Create iParams for a FolderRead
    ''' </summary>
    ''' <param name="pContext"></param>
    ''' <param name="pViewID"></param>
    ''' <param name="pNodeID"></param>
    Public Sub New(ByVal pContext As OSContext, ByVal pViewID As String, Optional ByVal pNodeID As String = "")
        ' Only type and mode are taken from the context; ObjectKey stays Nothing.
        mObjectType = pContext.ObjectType
        mMode = pContext.Mode

        mViewID = pViewID
        mNodeID = pNodeID
    End Sub

    ''' <summary>
    ''' Copy iParams and change NodeID. So all ChildObjects can be requested on the same position in the Server-Hierarchy.
    ''' </summary>
    ''' <param name="pOther"></param>
    ''' <param name="pNodeID"></param>
    Public Sub New(ByVal pOther As OSGetNodesIParams, ByVal pNodeID As String)
        With pOther
            mObjectType = .ObjectType
            mMode = .Mode
            mViewID = .ViewID
            mObjKey = .ObjectKey
            If .SelectableSubObjectTypes IsNot Nothing Then
                ' Cloned so later changes to the array of either instance do not alter the other's
                ' Key.
                SelectableSubObjectTypes = CType(.SelectableSubObjectTypes.Clone, BExObjectType())
            End If
        End With

        ' Only the node changes; type, mode, view, object key and sub-types are the same as
        ' pOther, so children are requested at the same server position.
        mNodeID = pNodeID 'Not cloned
    End Sub

    Public Sub New(ByVal piContext As OSContext, ByVal piViewID As String, ByVal piNodeData As OSNodeData)
        mMode = piContext.Mode
        mViewID = piViewID
        ' Without node data the object type keeps its default value, and NodeID and ObjectKey stay
        ' Nothing.
        If piNodeData IsNot Nothing Then
            With piNodeData
                mObjectType = .ObjType
                mNodeID = .NodeID
                mObjKey = .ObjKeyInt
            End With
        End If
    End Sub

    Public ReadOnly Property ObjectType() As BExObjectType
        Get
            Return mObjectType
        End Get
    End Property

    Public ReadOnly Property ObjectKey() As String
        Get
            Return mObjKey
        End Get
    End Property

    Public ReadOnly Property Mode() As OSMode
        Get
            Return mMode
        End Get
    End Property

    Public ReadOnly Property ViewID() As String
        Get
            Return mViewID
        End Get
    End Property

    Public ReadOnly Property NodeID() As String
        Get
            Return mNodeID
        End Get
    End Property

    ''' <summary>
    ''' Unique object key for map lookup and equal comparison
    ''' </summary>
    Public ReadOnly Property Key() As String
        Get
            ' Format "Type.Mode.ViewID.NodeID;ObjKey;Sub1/Sub2/". ViewID must not be Nothing,
            ' since ToString is called on it.
            Dim lKey As String
            lKey = mObjectType.ToString & "." & mMode.ToString & "." & _
                                    mViewID.ToString & "."
            ' Nothing and "" give the same key, so they count as equal.
            If mNodeID IsNot Nothing Then lKey &= mNodeID
            lKey &= ";"
            If mObjKey IsNot Nothing Then lKey &= mObjKey
            lKey &= ";"
            ' The order of the sub-types matters: the same types in another order make another
            ' key.
            If SelectableSubObjectTypes IsNot Nothing Then
                Dim lObjType As BExObjectType
                For Each lObjType In SelectableSubObjectTypes
                    lKey &= lObjType.ToString & "/"
                Next
            End If
            Return lKey
        End Get
    End Property

    Public Function IsEqual(ByVal pOther As OSGetNodesIParams) As Boolean
        If pOther Is Nothing Then
            Return False
        Else
            ' Equal only when every part of Key matches, including the sub-type order.
            Return (Me.Key = pOther.Key)
        End If
    End Function

End Class
