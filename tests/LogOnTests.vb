''' <summary>
''' Logging on through the session must connect the COM factory wrapper and expose the server's
''' system and custom properties, and LogOff must disconnect it. An unknown user and client 002 are
''' refused and leave it disconnected, while client 001 connects. Logging on in DE makes the text
''' pool return German text for key 032 and fill &amp;1 with the given argument.
''' </summary>
Public Class LogOnTests
    <Fact>
    Public Sub LogOnChecksUserAndClientAndLogOffCloses()
        Dim lFactory As New CommunicationFactoryCOMWrapper()
        Assert.True(Session.LogOn())
        Assert.True(lFactory.IsConnected)
        Assert.Equal("BWD", lFactory.GetSystemProperty("SYSID"))
        Assert.Equal("X", lFactory.GetCustomProperty("OSD_SHOW_WB_TECHNAME"))
        lFactory.LogOff()
        Assert.False(lFactory.IsConnected)
        Assert.False(Session.LogOn("NOSUCHUSER"))
        Assert.False(lFactory.LogOn(True, "ANNA", "BWD", "localhost", 0, "002", "EN", "", "", ""))
        Assert.False(lFactory.IsConnected)
        Assert.True(lFactory.LogOn(False, "ANNA", "BWD", "localhost", 0, "001", "EN", "", "", ""))
        Assert.True(Session.Provider.CanNotHandleTransportPopups)
        lFactory.LogOff()
        Assert.True(lFactory.LogOn(True, "ANNA", "BWD", "localhost", 0, "001", "DE", "", "", ""))
        Assert.Equal("Verlauf", OSGlobal.TextPool("032", "History"))
        Assert.Equal("Delete 'Q1'?", OSGlobal.TextPool("119", "Delete '&1'?", "Q1"))
    End Sub
End Class
