Public Class Server
    Private _id As Integer
    Public Property id As Integer
        Get
            Return _id
        End Get
        Set(ByVal value As Integer)
            _id = value
        End Set
    End Property

    Private _address As String
    Public Property address As String
        Get
            Return _address
        End Get
        Set(ByVal value As String)
            _address = value
        End Set
    End Property

    Private _portList As List(Of String)
    Public Property portList As List(Of String)
        Get
            Return _portList
        End Get
        Set(ByVal value As List(Of String))
            _portList = value
        End Set
    End Property

    Private _count As Integer
    Public Property count As Integer
        Get
            Return _count
        End Get
        Set(ByVal value As Integer)
            _count = value
        End Set
    End Property

    Private _serverType As String
    Public Property serverType As String
        Get
            Return _serverType
        End Get
        Set(ByVal value As String)
            _serverType = value
        End Set
    End Property

    Private _serverCountInterval As Integer
    Public Property serverCountInterval As Integer
        Get
            Return _serverCountInterval
        End Get
        Set(ByVal value As Integer)
            _serverCountInterval = value
        End Set
    End Property

    Public Sub New(ByVal address As String, ByVal port As String, Optional ByVal count As Integer = 1, Optional ByVal serverType As String = "normal")
        Me.address = address
        Me.port = port
        Me.count = count
        Me.serverType = serverType
    End Sub

    Public Overrides Function ToString() As String
        ' Reading port runs the network probe, so ToString can block.
        Return address & "," & port & "," & count & "," & serverType
    End Function

    Public Sub SetServerCountInterval(ByVal countInterval As Integer)
        Me.serverCountInterval = countInterval
    End Sub

    Private Function CheckTCPPort(ByVal sIPAddress As String, ByVal iPort As Integer, Optional ByVal iTimeout As Integer = 3000)
        ' InterNetwork limits the probe to IPv4.
        Dim TCPScanner As System.Net.Sockets.Socket = New System.Net.Sockets.Socket(System.Net.Sockets.AddressFamily.InterNetwork, System.Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp)
        Dim AsyncResultTCPScanner As IAsyncResult = TCPScanner.BeginConnect(sIPAddress, iPort, Nothing, Nothing)
        If Not AsyncResultTCPScanner.AsyncWaitHandle.WaitOne(iTimeout, True) Then
            TCPScanner.Close()
            Return False
        Else
            Try
                ' EndConnect throws when the connection is refused, which is reported as False.
                TCPScanner.EndConnect(AsyncResultTCPScanner)
                Return True
            Catch ex As Exception
                Return False
            Finally
                TCPScanner.Close()
            End Try
        End If
    End Function

    Public Property port As String
        Get
            Dim rnd = New Random
            Dim portsToProbe = New List(Of String)
            ' Probing works on a copy so removals never shrink the stored portList.
            For Each _port In Me.portList
                portsToProbe.Add(_port)
            Next
            ' Probing stops when one port is left, and that port is returned unchecked, so an
            ' all-closed list still yields a port. An empty list makes portsToProbe(0) throw.
            While portsToProbe.Count > 1
                Dim candidatePort = portsToProbe(rnd.Next(0, portsToProbe.Count))
                ' Each probe waits up to 1000 ms, so n ports can block the caller for about n-1
                ' seconds.
                If CheckTCPPort(address, candidatePort, 1000) Then
                    Return candidatePort
                Else
                    ' Remove drops only the first matching entry, so a duplicated port can be
                    ' probed again.
                    portsToProbe.Remove(candidatePort)
                End If
            End While
            Return portsToProbe(0)
        End Get
        Set(ByVal value As String)
            ' "80,443" becomes {"80","443"}. Entries are not trimmed.
            Me.portList = value.Split(",").ToList()
        End Set
    End Property
End Class
