' Stand-in for the back-end server that holds the objects, folders and users. It is plain: it
' loads the server's tables from one data file, checks a logon against its users and writes
' changed tables back. All work on the data is the client library's (OSDataProvider70).
' The data file is named by the environment variable BEX_SERVER_DATA; without it, the file
' server-data.xml beside this assembly is used.
Imports System.Collections.Generic
Imports System.Data
Imports System.IO

Namespace BackendServer

    Public Class ServerStandIn
        Public Const DataFileVariable As String = "BEX_SERVER_DATA"
        Private Shared sServers As New Dictionary(Of String, ServerStandIn)

        Private mPath As String
        Private mData As DataSet

        Private Sub New(ByVal pPath As String)
            mPath = pPath
            mData = New DataSet("Server")
            mData.ReadXml(pPath)
        End Sub

        Public Shared ReadOnly Property DataFile() As String
            Get
                Dim lPath As String = Environment.GetEnvironmentVariable(DataFileVariable)
                If String.IsNullOrEmpty(lPath) Then
                    lPath = Path.Combine(Path.GetDirectoryName(GetType(ServerStandIn).Assembly.Location), "server-data.xml")
                End If
                Return Path.GetFullPath(lPath)
            End Get
        End Property

        ''' <summary>The server of the configured data file, one per file and process.</summary>
        Public Shared Function Connect() As ServerStandIn
            SyncLock sServers
                Dim lPath As String = DataFile
                If Not sServers.ContainsKey(lPath) Then sServers.Add(lPath, New ServerStandIn(lPath))
                Return sServers(lPath)
            End SyncLock
        End Function

        Public ReadOnly Property Tables() As DataTableCollection
            Get
                Return mData.Tables
            End Get
        End Property

        ''' <summary>The value of a system property (SYSID, CLIENT, RELEASE ...), or Nothing.</summary>
        Public Function SystemProperty(ByVal pName As String) As String
            Return Lookup("SystemProperty", pName)
        End Function

        Public Function CustomProperty(ByVal pName As String) As String
            Return Lookup("CustomProperty", pName)
        End Function

        Private Function Lookup(ByVal pTable As String, ByVal pName As String) As String
            For Each lRow As DataRow In mData.Tables(pTable).Rows
                If String.Equals(CStr(lRow("Name")), pName, StringComparison.OrdinalIgnoreCase) Then Return CStr(lRow("Value"))
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Checks a logon: the system ID and client must be this server's and the user one of its
        ''' users. Returns the user's row, or Nothing when the logon is refused.
        ''' </summary>
        Public Function LogOn(ByVal pSystemID As String, ByVal pClient As String, ByVal pUser As String) As DataRow
            If Not String.Equals(SystemProperty("SYSID"), pSystemID, StringComparison.OrdinalIgnoreCase) Then Return Nothing
            If SystemProperty("CLIENT") <> pClient Then Return Nothing
            For Each lRow As DataRow In mData.Tables("User").Rows
                If String.Equals(CStr(lRow("Name")), pUser, StringComparison.OrdinalIgnoreCase) Then Return lRow
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Stores an object as a client program saves it under the name its save dialog gave:
        ''' a new object, or new text and change time for an existing one.
        ''' </summary>
        Public Sub StoreObject(ByVal pType As String, ByVal pKey As String, ByVal pTechName As String, ByVal pText As String, ByVal pOwner As String)
            SyncLock Me
                Dim lTable As DataTable = mData.Tables("Object")
                Dim lRow As DataRow = Nothing
                For Each lExisting As DataRow In lTable.Rows
                    If lExisting("Key").ToString() = pKey AndAlso lExisting("Type").ToString() = pType Then lRow = lExisting
                Next
                If lRow Is Nothing Then
                    lRow = lTable.NewRow()
                    lRow("Key") = pKey
                    lRow("Type") = pType
                    lRow("Owner") = pOwner
                    lTable.Rows.Add(lRow)
                End If
                lRow("TechName") = pTechName
                lRow("Text") = pText
                lRow("LastChanged") = Date.Now.ToString("yyyy-MM-ddTHH:mm:ss")
            End SyncLock
            Save()
        End Sub

        ''' <summary>Writes the tables back to the data file, with their schema.</summary>
        Public Sub Save()
            SyncLock Me
                mData.WriteXml(mPath, XmlWriteMode.WriteSchema)
            End SyncLock
        End Sub
    End Class

End Namespace
