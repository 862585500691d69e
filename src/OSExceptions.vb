Imports System
Imports dramevel.bi.et.common

''' --------
''' <summary>
''' Exception that indicates an internal error.
''' </summary>
''' --------
Public Class OSInternalErrorException : Inherits Exception
  ''' --------
  ''' <summary>
  ''' Constructor with the error message.
  ''' </summary>
  ''' <param name="piMessage">Error message</param>
  ''' --------
  Public Sub New(ByVal piMessage As String)
    MyBase.New(piMessage)
  End Sub

  ''' --------
  ''' <summary>
  ''' Constructor with the error message and inner exception.
  ''' </summary>
  ''' <param name="piMessage">Error message</param>
  ''' <param name="piInnerException">Inner exception</param>
  ''' --------
  Public Sub New(ByVal piMessage As String, ByVal piInnerException As Exception)
    MyBase.New(piMessage, piInnerException)
  End Sub

End Class

''' --------
''' <summary>
''' Exception that indicates a server error.
''' </summary>
''' --------
Public Class OSServerErrorException : Inherits Exception
  ''' --------
  ''' <summary>
  ''' Constructor with the error message.
  ''' </summary>
  ''' <param name="piMessage">Error message</param>
  ''' --------
  Public Sub New(ByVal piMessage As String)
    MyBase.New(piMessage)
  End Sub

  ''' --------
  ''' <summary>
  ''' Constructor with the error message and inner exception.
  ''' </summary>
  ''' <param name="piMessage">Error message</param>
  ''' <param name="piInnerException">Inner exception</param>
  ''' --------
  Public Sub New(ByVal piMessage As String, ByVal piInnerException As Exception)
    MyBase.New(piMessage, piInnerException)
  End Sub

End Class

''' --------
''' <summary>
''' Exception that indicates an illegal argument.
''' </summary>
''' --------
Public Class OSInvalidArgumentException : Inherits Exception

  ''' --------
  ''' <summary>
  ''' Constructor with a descriptive message.
  ''' </summary>
  ''' <param name="piMessage">Descriptive message</param>
  ''' --------
  Public Sub New(ByVal piMessage As String)
    ' This inherits Exception, not ArgumentException, so handlers catching ArgumentException do
    ' not catch it; there is no inner-exception overload.
    MyBase.New(piMessage)
  End Sub

End Class

''' --------
''' <summary>
''' Exception that serves as a container of all fatal errors with messages.
''' </summary>
''' --------
Public Class OSFatalServerMsgException : Inherits Exception
  ''' <summary>
  ''' Protected, so derived exceptions can read or assign it directly, while callers only get the
  ''' read-only Messages property.
  ''' </summary>
  Protected mMessages As common.BExMsg.BExMessages

  ''' --------
  ''' <summary>
  ''' Constructor with the messages.
  ''' </summary>
  ''' <param name="piMessages">Messages</param>
  ''' --------
  Public Sub New(ByVal piMessages As common.BExMsg.BExMessages)
    ' Message is always this fixed text; the server details are only in Messages, so logging
    ' Message alone loses them.
    MyBase.New("Fatal Server Message Exception.")
    ' Stored without a null check; Messages returns Nothing when Nothing was passed.
    mMessages = piMessages
  End Sub

  ''' --------
  ''' <summary>
  ''' The BExMsgs messages collection
  ''' </summary>
  ''' --------
  Public ReadOnly Property Messages() As dramevel.bi.et.common.BExMsg.BExMessages
    Get
      Return mMessages
    End Get
  End Property

End Class
