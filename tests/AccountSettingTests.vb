Imports System.Net

Public Class AccountSettingTests
    ''' <summary>
    ''' Builds a setting whose username and password contain commas, so a save-then-open round trip
    ''' shows that separators inside values survive. Only rememberUserPass and routingMode vary
    ''' between callers, so the tests can compare against fixed values.
    ''' </summary>
    Private Shared Function Saved(rememberUserPass As Boolean, routingMode As Integer) As AccountSetting
        Dim setting As New AccountSetting("account", "standard", "")
        setting.accountUsername = "us,er"
        setting.accountPassword = "pa,ss"
        setting.rememberUserPass = rememberUserPass
        setting.routeId = 3
        setting.routingMode = routingMode
        setting.routingGateWayNicMode1Id = "{nic-1}"
        setting.routingGateWayNicMode2GaldeNiaId = "{nic-2}"
        setting.routingGateWayNicMode2StreamId = "{nic-3}"
        setting.changeSystemRegion = False
        setting.turboMode = False
        Return setting
    End Function

    <Fact>
    Public Sub SettingsOpenUnderTheirPassphraseWithThePasswordOnlyWhenRemembered()
        Dim opened As New AccountSetting("account", "standard", "")
        ' Saves under "passphrase" and opens the text into a separately constructed setting, so
        ' every asserted value must come from the saved text.
        opened.OpenFromFile(Saved(True, 1).SaveToFile("passphrase"), "passphrase")
        Assert.Equal("us,er", opened.accountUsername)
        Assert.Equal("pa,ss", opened.accountPassword)
        Assert.True(opened.rememberUserPass)
        Assert.Equal(3, opened.routeId)
        Assert.Equal(1, opened.routingMode)
        ' streamMode is never assigned in Saved; with routingMode 1 it reads True, and in the
        ' second round trip with routingMode 0 it reads False.
        Assert.True(opened.streamMode)
        Assert.Equal({"{nic-1}", "{nic-2}", "{nic-3}"}, {opened.routingGateWayNicMode1Id, opened.routingGateWayNicMode2GaldeNiaId, opened.routingGateWayNicMode2StreamId})
        Assert.False(opened.changeSystemRegion)
        Assert.False(opened.turboMode)

        ' Reopening into the same object with rememberUserPass False returns the username but an
        ' empty password, so opening replaces the earlier "pa,ss" rather than keeping it.
        opened.OpenFromFile(Saved(False, 0).SaveToFile("passphrase"), "passphrase")
        Assert.Equal("us,er", opened.accountUsername)
        Assert.Equal("", opened.accountPassword)
        Assert.False(opened.streamMode)
    End Sub

    <Fact>
    Public Sub AWrongPassphraseOrTextThatIsNotBase64IsAWrongAppPassphrase()
        Dim opened As New AccountSetting("account", "standard", "")
        ' A wrong passphrase and input that fails Base64 decoding both surface as
        ' WrongAppPassphrase.
        Assert.Throws(Of WrongAppPassphrase)(Sub() opened.OpenFromFile(Saved(True, 0).SaveToFile("passphrase"), "other"))
        Assert.Throws(Of WrongAppPassphrase)(Sub() opened.OpenFromFile("not Base64!", "passphrase"))
    End Sub

    ''' <summary>
    ''' The snapshot comes from "route print" (the stand-in on PATH) and the adapters' own data.
    ''' </summary>
    <Fact>
    Public Sub SnapshotIsThisMachinesDefaultGatewayItsAdapterAndItsDnsServers()
        ' Rows after the header whose destination is 00000000 are default routes, and the one with
        ' the lowest metric (field 6) is taken; field 0 is the interface and field 2 the gateway
        ' in hex.
        Dim defaultRoute As String() = File.ReadAllLines("/proc/net/route").Skip(1).
            Select(Function(row) row.Split({ControlChars.Tab, " "c}, StringSplitOptions.RemoveEmptyEntries)).
            Where(Function(fields) fields(1) = "00000000").OrderBy(Function(fields) CInt(fields(6))).First()
        ' Only IPv4 nameserver entries are kept, in file order.
        Dim dnsServers = File.ReadAllLines("/etc/resolv.conf").Where(Function(line) line.StartsWith("nameserver")).
            Select(Function(line) IPAddress.Parse(line.Split(" "c).Last)).
            Where(Function(address) address.AddressFamily = Sockets.AddressFamily.InterNetwork).Select(Function(address) address.ToString)

        Dim setting As New AccountSetting("account", "standard", "")
        ' On a little-endian machine the hex gateway 0101A8C0 becomes the UInt32 that IPAddress
        ' renders as 192.168.1.1.
        Assert.Equal(New IPAddress(Convert.ToUInt32(defaultRoute(2), 16)).ToString, setting.InternetGatewayAddress)
        Assert.Equal(defaultRoute(0), setting.InternetNicName)
        Assert.Equal(dnsServers, setting.systemDnsIps)
    End Sub
End Class
