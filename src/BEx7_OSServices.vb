Imports System.Configuration.Install

Imports dramevel.bi.et
Imports dramevel.bi.et.common
Imports dramevel.bi.et.common.BExObjects
Imports dramevel.bi.et.common.BExMsg
Imports dramevel.bi.et.BExCommunication

''' <summary>
''' Wraps logon, logoff and property lookup behind an interface, so callers depend only on these
''' signatures and any implementing class can be supplied.
''' </summary>
Public Interface ICommunicationFactoryWrapper
  ''' <summary>
  ''' Codepage and router are optional and default to "". The Boolean result reports whether logon
  ''' succeeded.
  ''' </summary>
  Function LogOn(ByVal iWithGUI As Boolean, _
                 ByVal iUser As String, _
                 ByVal iSystemID As String, _
                 ByVal iAppServer As String, _
                 ByVal iSysNo As Long, _
                 ByVal iClient As String, _
                 ByVal iLanguage As String, _
                 ByVal iSNCName As String, _
                 ByVal iSNCQuality As String, _
                 ByVal iTicket As String, _
                 Optional ByVal iCodepage As String = "", _
                Optional ByVal iRouter As String = "") As Boolean
  ''' <summary>
  ''' Takes no arguments and returns nothing, so this signature gives no way to report a failed
  ''' logoff.
  ''' </summary>
  Sub LogOff()
  ''' <summary>
  ''' System and custom properties share one lookup shape: a string ID in, a string value out.
  ''' </summary>
  Function GetSystemProperty(ByVal iID As String) As String
  Function GetCustomProperty(ByVal iID As String) As String
End Interface

Public Interface IBEx7OpenDialogWrapper
  ''' <summary>
  ''' Run has the same signature as the save dialog's Run, so both dialogs can be started the same
  ''' way.
  ''' </summary>
  Function Run() As Boolean
End Interface

Public Interface IBEx7SaveDialogWrapper
  Function Run() As Boolean
  ''' <summary>
  ''' Follow-up step called after Run on the save dialog.
  ''' </summary>
  Function PostProcessSaveAsNew() As Boolean
End Interface

''Delegate declarations for exception handlers
Public Delegate Sub OSAsyncMessageHandler(ByVal piMessages As BExMessages)
''' <summary>
''' A message handler receives collected BExMessages, while an exception handler receives a single
''' Exception.
''' </summary>
Public Delegate Sub OSAsyncExceptionHandler(ByVal piException As Exception)

''' <summary>
''' Every member is a read-write String property.
''' </summary>
Public Interface IBEx7OpenResultWrapper
  Property SapGuid() As String
  Property Text() As String
  Property Techname() As String
  Property Uid() As String
  Property ObjType() As String
End Interface

Public Interface IBEx7SavedObjectWrapper
  Property Node() As String
  Property Text() As String
  Property Techname() As String
  Property Role() As String
  ''' <summary>
  ''' Overwritten is the only Boolean member; the others are String properties.
  ''' </summary>
  Property Overwritten() As Boolean
End Interface
