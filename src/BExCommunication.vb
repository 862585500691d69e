' The connection of the dialogs to the back-end server: logon and logoff, the logged-on session
' with its system and custom properties, and the server's text reports.
Imports System.Data
Imports BackendServer

Namespace Global.dramevel.bi.et.Communication

    ''' <summary>
    ''' The logged-on session: who is logged on to which system, client and language.
    ''' </summary>
    Public Class BExSAPConnection
        Private mServer As ServerStandIn
        Private mUser As DataRow
        Private mLanguage As String
        Private mWithGUI As Boolean

        Friend Sub New(ByVal pServer As ServerStandIn, ByVal pUser As DataRow, ByVal pLanguage As String, ByVal pWithGUI As Boolean)
            mServer = pServer
            mUser = pUser
            mLanguage = If(String.IsNullOrEmpty(pLanguage), CStr(pUser("Language")), pLanguage).ToUpperInvariant()
            mWithGUI = pWithGUI
        End Sub

        Public ReadOnly Property Server() As ServerStandIn
            Get
                Return mServer
            End Get
        End Property

        Public ReadOnly Property BWUser() As String
            Get
                Return CStr(mUser("Name"))
            End Get
        End Property

        Public ReadOnly Property BWSystem() As String
            Get
                Return SystemPropertyGet("SYSID")
            End Get
        End Property

        Public ReadOnly Property BWClient() As String
            Get
                Return SystemPropertyGet("CLIENT")
            End Get
        End Property

        Public ReadOnly Property BWLanguage() As String
            Get
                Return mLanguage
            End Get
        End Property

        ''' <summary>Whether the logon was made with the GUI attached.</summary>
        Public ReadOnly Property WithGUI() As Boolean
            Get
                Return mWithGUI
            End Get
        End Property

        Public ReadOnly Property CanChangePFCGRoles() As Boolean
            Get
                Return mUser("CanChangeRoles").ToString() = "X"
            End Get
        End Property

        Public Function SystemPropertyGet(ByVal pID As String) As String
            Return mServer.SystemProperty(pID)
        End Function

        Public Function CustomPropertyGet(ByVal pID As String) As String
            Return mServer.CustomProperty(pID)
        End Function

        ''' <summary>True when the server's release is at least pMinRelease (e.g. "70013").</summary>
        Public Function CheckServerVersion(ByVal pMinRelease As String) As Boolean
            Return String.CompareOrdinal(SystemPropertyGet("RELEASE"), pMinRelease) >= 0
        End Function
    End Class

    Public Class CommunicationFactory
        Private Shared sConnection As BExSAPConnection

        ''' <summary>
        ''' Logs on to the server unless a session is open. The logon succeeds only for a user of
        ''' the server with its system ID and client. Returns whether a session is open afterwards.
        ''' </summary>
        Public Shared Function LogOn4CrystalReports(ByVal iWithGUI As Boolean, ByVal iUser As String, ByVal iSystemID As String, _
                ByVal iAppServer As String, ByVal iSysNo As Long, ByVal iClient As String, ByVal iLanguage As String, _
                ByVal iSNCName As String, ByVal iSNCQuality As String, ByVal iCodepage As String, ByVal iTicket As String, _
                ByVal iRouter As String, ByVal iPassword As String, ByVal iSilent As Boolean) As Boolean
            If sConnection IsNot Nothing Then Return True
            Dim lServer As ServerStandIn = ServerStandIn.Connect()
            Dim lUser As DataRow = lServer.LogOn(iSystemID, iClient, iUser)
            If lUser Is Nothing Then Return False
            sConnection = New BExSAPConnection(lServer, lUser, iLanguage, iWithGUI)
            Return True
        End Function

        Public Shared Sub LogOff()
            sConnection = Nothing
        End Sub

        Public Shared ReadOnly Property Connected() As Boolean
            Get
                Return sConnection IsNot Nothing
            End Get
        End Property

        Public Shared ReadOnly Property SAPConnection() As BExSAPConnection
            Get
                Return sConnection
            End Get
        End Property
    End Class

    Public Class BExTextPool
        ''' <summary>
        ''' The text of a text report in the logon language, or iDefault when the server has none;
        ''' &amp;1, &amp;2 ... are replaced by the arguments.
        ''' </summary>
        Public Shared Function BWTextReport(ByVal iReportName As String, ByVal iKey As String, ByVal iDefault As String, ByVal ParamArray iArguments() As String) As String
            Dim lText As String = iDefault
            Dim lConnection As BExSAPConnection = CommunicationFactory.SAPConnection
            If lConnection IsNot Nothing Then
                For Each lRow As DataRow In lConnection.Server.Tables("DialogText").Rows
                    If CStr(lRow("Report")) = iReportName AndAlso CStr(lRow("Key")) = iKey AndAlso CStr(lRow("Language")) = lConnection.BWLanguage Then
                        lText = CStr(lRow("Text"))
                        Exit For
                    End If
                Next
            End If
            If iArguments IsNot Nothing Then
                For lIndex As Integer = iArguments.Length To 1 Step -1
                    lText = lText.Replace("&" & lIndex, iArguments(lIndex - 1))
                Next
            End If
            Return lText
        End Function
    End Class

End Namespace
