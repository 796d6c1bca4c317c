Imports System.Net
Imports System.Net.Sockets

Public Class ServerTests
    ''' <summary>
    ''' A port that nothing listens on: a listener's port, after it has closed.
    ''' </summary>
    Private Shared Function ClosedPort() As Integer
        ' Port 0 lets the system pick a free port, and stopping the listener frees it again, so
        ' connections to it are refused.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Return port
    End Function

    <Fact>
    Public Sub PortIsTheOneThatAcceptsAmongClosedOnes()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Try
            Dim open As String = CType(listener.LocalEndpoint, IPEndPoint).Port.ToString
            ' Five candidates are given as one comma-separated list with the listening port third,
            ' so Server must probe past refused ports to the one that accepts.
            Dim server As New Server("127.0.0.1", String.Join(",", {ClosedPort(), ClosedPort(), open, ClosedPort(), ClosedPort()}))
            Assert.Equal(open, server.port)
        Finally
            listener.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub ALastPortIsReturnedUnprobed()
        Dim closed As String = ClosedPort().ToString
        ' A lone or last candidate comes back even though nothing listens on it.
        Assert.Equal(closed, New Server("127.0.0.1", closed).port)
    End Sub
End Class
