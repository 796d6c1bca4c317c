''' <summary>
''' data/status-connected.txt is AccountStatusGet output captured from a connected session.
''' </summary>
Public Class SessionStatusContainerTests
    ''' <summary>
    ''' Each test builds its input from this one captured output by text replacement, so it changes
    ''' only the fields it is about.
    ''' </summary>
    Private ReadOnly connectedOutput As String = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "status-connected.txt"))

    <Fact>
    Public Sub ReadsAConnectedSession()
        Dim status As New SessionStatusContainer(connectedOutput)
        Assert.Equal("Connection Completed (Session Established)", status.status)
        Assert.Equal("localhost", status.serverName)
        Assert.Equal("G1", status.connectionGate)
        Assert.Equal(6, status.tcpConnectionsNumbersAsInteger)
        Assert.Equal(1638.0, status.uploadTrafficDouble)
        Assert.Equal(1122.0, status.downloadTrafficDouble)
        Assert.Equal("No", status.udpAccelerationActive)
    End Sub

    <Fact>
    Public Sub AnyPortButTcp443IsGateG2()
        ' The gate follows the port in the connection text: replacing TCP Port 443 with 992 turns
        ' G1 into G2.
        Assert.Equal("G2", New SessionStatusContainer(connectedOutput.Replace("TCP Port 443", "TCP Port 992")).connectionGate)
    End Sub

    <Fact>
    Public Sub ErrorOutputsRaiseTheirExceptions()
        ' Error code 37 raises AccountStatusNotConnectedException and code 36 raises
        ' AccountStatusException itself, since Assert.Throws requires the exact type.
        Assert.Throws(Of AccountStatusNotConnectedException)(Function() New SessionStatusContainer("Error occurred. (Error code: 37)"))
        Assert.Throws(Of AccountStatusException)(Function() New SessionStatusContainer("Error occurred. (Error code: 36)"))
    End Sub

    <Fact>
    Public Sub MissingTrafficIsToleratedOnlyBeforeTheSessionIsComplete()
        ' Renaming both traffic labels removes their values. While the status still says the
        ' connection started, both traffic values read -999999.0. For a completed session the same
        ' gap ends in InvalidCastException.
        Dim noTraffic As String = connectedOutput.Replace("Outgoing Data Size", "-").Replace("Incoming Data Size", "-")
        Dim starting As New SessionStatusContainer(noTraffic.Replace("Connection Completed (Session Established)", "Connection to VPN Server Started"))
        Assert.Equal(-999999.0, starting.uploadTrafficDouble)
        Assert.Equal(-999999.0, starting.downloadTrafficDouble)
        Assert.Throws(Of InvalidCastException)(Function() New SessionStatusContainer(noTraffic))
    End Sub

    <Fact>
    Public Sub SessionStartTimeIsKeptWhileItsTextIsUnchanged()
        Dim previous As New SessionStatusContainer(connectedOutput)
        previous.sessionStartTimeAsDate = New Date(2020, 1, 1)
        ' Passing the previous container keeps its start time while the start text is unchanged.
        ' Changing the year in that text yields a freshly parsed time instead.
        Assert.Equal(New Date(2020, 1, 1), New SessionStatusContainer(connectedOutput, previous).sessionStartTimeAsDate)
        Dim newSession As String = connectedOutput.Replace("Current Session has been Established since|2026", "Current Session has been Established since|2027")
        Assert.NotEqual(New Date(2020, 1, 1), New SessionStatusContainer(newSession, previous).sessionStartTimeAsDate)
    End Sub
End Class
