#Region "Imports"
Imports dramevel.bi.et.Communication
Imports dramevel.bi.et.common.BExObjects
Imports System.Resources
Imports System.Runtime.InteropServices
Imports dramevel.bi.et.common.BExLogger.ETIntNamespaces
#End Region

''' <summary>
''' The three GUIDs identify the class, its interface and its events to COM clients; changing
''' any of them breaks clients registered against the old values.
''' </summary>
<ComClass(CommunicationFactoryCOMWrapper.ClassId, CommunicationFactoryCOMWrapper.InterfaceId, CommunicationFactoryCOMWrapper.EventsId), _
CodeAnalysis.SuppressMessage("Microsoft.Interoperability", "CA1405:ComVisibleTypeBaseTypesShouldBeComVisible")> _
Public Class CommunicationFactoryCOMWrapper
    Implements ICommunicationFactoryWrapper


#Region "constants"
    ''' <summary>
    ''' Registration writes these values to the registry, so keep them stable across builds.
    ''' </summary>
    Public Const ClassId As String = "a5ab45dd-b864-4f9a-87b1-ef2b78a788f1" 'VS.NET Guid Tool
    Public Const InterfaceId As String = "ab74fa2a-55c1-468b-b629-65ce6f6f5473" 'VS.NET Guid Tool
    Public Const EventsId As String = "182aa1e7-d670-47cc-8e5f-7a61e4e43ee6" 'VS.NET Guid Tool
#End Region

#Region "Constructor"
    ' A creatable COM class must have a Public Sub New() with no parameters
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

#Region "Methods and Properties"

    ''' <summary>
    ''' Establishes connection to the system if not connected yet
    ''' </summary>
    ''' <param name="iWithGUI">If logon happens with a visible GUI</param>
    ''' <param name="iUser">The name of the user working with BEX</param>
    ''' <param name="iSystemID">The system id of the server</param>
    ''' <param name="iSysNo">The system number with with BEX connects to the server</param>
    ''' <param name="iSNCName">Name of the Secure Network Commuication library (Single Network Connection) </param>
    ''' <param name="iSNCQuality">Default quality to use</param>
    ''' <param name="iTicket">Ticket of user in the system to connect to</param>
    ''' <param name="iCodepage">Codepage which should be used to connect to the system</param>
    ''' <param name="iRouter">Router used to connect</param>
    ''' <returns>true if connected false if not or console mode and user canceled login</returns>
    ''' <remarks>not yet connected -> True!</remarks>
    Public Function LogOn(ByVal iWithGUI As Boolean, ByVal iUser As String, ByVal iSystemID As String, ByVal iAppServer As String, ByVal iSysNo As Long, ByVal iClient As String, ByVal iLanguage As String, ByVal iSNCName As String, ByVal iSNCQuality As String, ByVal iTicket As String, Optional ByVal iCodepage As String = "", Optional ByVal iRouter As String = "") As Boolean Implements ICommunicationFactoryWrapper.LogOn
        ' Codepage goes before ticket here, unlike in this method's own parameter list, so
        ' keep that order when editing. The result of this call is not used; success is read
        ' from Connected afterwards.
        CommunicationFactory.LogOn4CrystalReports(iWithGUI, iUser, iSystemID, iAppServer, iSysNo, iClient, iLanguage, iSNCName, iSNCQuality, iCodepage, iTicket, iRouter, "", False)
        ' Returns the connection state after the attempt, so an already open connection also
        ' gives True.
        Return (CommunicationFactory.Connected)
    End Function
    ''' <summary>
    ''' Logs of of the system
    ''' </summary>
    ''' <remarks>connection closed -> False!</remarks>
    Public Sub LogOff() Implements ICommunicationFactoryWrapper.LogOff
        CommunicationFactory.LogOff()
    End Sub
    ''' <summary>
    ''' Checks if the connection is currently established with production system
    ''' </summary>
    ''' <returns>true if connected false if not or console mode and user canceled login</returns>
    Public ReadOnly Property IsConnected() As Boolean
        Get
            ' Unlike the other members, this property has no Implements clause; COM clients
            ' reach it through the interface that ComClass builds from the public members.
            Return (CommunicationFactory.Connected)
        End Get
    End Property

    ''' <summary>
    ''' Calls the system property get function of BExSAPConnection
    ''' </summary>
    Public Function GetSystemProperty(ByVal iID As String) As String Implements ICommunicationFactoryWrapper.GetSystemProperty
        ' Reads through the shared CommunicationFactory.SAPConnection, the same connection
        ' that LogOn opens.
        Return CommunicationFactory.SAPConnection.SystemPropertyGet(iID)
    End Function
    ''' <summary>
    ''' Calls the custom property get function of BExSAPConnection
    ''' </summary>
    Public Function GetCustomProperty(ByVal iID As String) As String Implements ICommunicationFactoryWrapper.GetCustomProperty
        Return CommunicationFactory.SAPConnection.CustomPropertyGet(iID)
    End Function

#End Region

End Class
