' Stand-in for the Windows "route print" command, for the machines the tests run on: prints this
' machine's interfaces (/sys/class/net) and IPv4 routes (/proc/net/route) in the Windows layout
' that AccountSetting and InternetConnectionSharing parse. Lines end in CRLF, as on Windows.
Imports System.IO
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Net.Sockets

Module Route
    Function Main(args As String()) As Integer
        If args.Length <> 1 OrElse args(0).ToLower <> "print" Then
            Console.Error.WriteLine("usage: route print")
            Return 1
        End If
        Dim nics = NetworkInterface.GetAllNetworkInterfaces()
        Dim bar = New String("="c, 75) & vbCrLf
        Dim out As New Text.StringBuilder(bar & "Interface List" & vbCrLf)
        For Each nic In nics
            Dim index = File.ReadAllText("/sys/class/net/" & nic.Name & "/ifindex").Trim
            Dim mac = String.Join(" ", nic.GetPhysicalAddress().GetAddressBytes().Select(Function(b) b.ToString("x2")))
            out.Append(index.PadLeft(3) & "..." & mac.PadRight(17, "."c) & " ......" & nic.Description & vbCrLf)
        Next
        out.Append(bar & vbCrLf & "IPv4 Route Table" & vbCrLf & bar & "Active Routes:" & vbCrLf)
        out.Append("Network Destination        Netmask          Gateway       Interface  Metric" & vbCrLf)
        For Each row In File.ReadAllLines("/proc/net/route").Skip(1)
            Dim fields = row.Split({vbTab, " "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim nic = nics.FirstOrDefault(Function(n) n.Name = fields(0))
            Dim address = If(nic Is Nothing, Nothing, nic.GetIPProperties().UnicastAddresses.FirstOrDefault(Function(a) a.Address.AddressFamily = AddressFamily.InterNetwork))
            If address Is Nothing Then Continue For
            Dim gateway = HexAddress(fields(2))
            out.Append(HexAddress(fields(1)).PadLeft(17) & HexAddress(fields(7)).PadLeft(17) & If(gateway = "0.0.0.0", "On-link", gateway).PadLeft(16) & address.Address.ToString.PadLeft(16) & fields(6).PadLeft(7) & vbCrLf)
        Next
        Console.Out.Write(out.ToString & bar)
        Return 0
    End Function

    ''' <summary>
    ''' /proc/net/route writes each address as the hex of its bytes in memory order.
    ''' </summary>
    Private Function HexAddress(hex As String) As String
        Return New IPAddress(Convert.ToUInt32(hex, 16)).ToString
    End Function
End Module
