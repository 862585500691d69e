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
    End Sub
End Class
