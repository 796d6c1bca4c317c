' Holds one account profile's connection settings. At construction it also records the machine's
' default-route gateway, the network interface that owns that gateway, and that interface's IPv4
' DNS servers. The constructor fills each option from its arguments or defaults. It then runs
' route print, picks the default route with the lowest metric, and matches that route's gateway
' against each interface's gateway addresses. SaveToFile and OpenFromFile round-trip a subset of
' the settings as a comma-separated record: credentials, route, routing choices, and the region
' and turbo flags. The record is protected with Windows DPAPI for the current user, with entropy
' derived from a caller passphrase, so both methods need the same passphrase and the same field
' order.
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.ComponentModel

Public Class AccountSetting

    Property OSVersion As Integer 'OS 0= not supported 1= up to win7 2=win 8+

    'settingName value-> osStaticName-date-model-time-typeNumbers
    '   osStaticName-> the OS name
    '   date-> 6 digit->  DDMMYY -> e.g. 140823 (14 August of 2023)
    '   model -> s or d -> shared, dedicated
    '   time --> 6 digit -> 000000 to 235959
    '   typeNumbers --> 10 digit-> ATTTZZPPMM
    '       authentication type numbers -> A ( 1-> manual, 2-> cert)
    '       tunneling type numbers -> TT ( 01-> l2tp/ipsec, 02-> pptp, 03-> sstp)
    '       available time zones -> ZZ ( 01-> iran in GMT+3.5)
    '       available protocols -> PP ( 01-> ipv4-combined, 11-> ipv4, 12-> ipv6, 00-> not set or all)
    '       availabe method -> MM ( 01-> intranet, 02-> galdenia)
    Property settingName As String

    Property authenticationType As String
    Property accountList As List(Of AccountStatusContainer) = New List(Of AccountStatusContainer)
    Property sessionStatusInfo As SessionStatusContainer
    Property accountUsername As String
    Property accountPassword As String
    Property rememberUserPass As Boolean
    Property routeId As Integer
    Property routeHubName As String
    Property routeNameFa As String
    Property routeCountry As String
    Property routeTimezoneName As String
    ''' <summary>
    ''' Nullable, so an unset geo id can be told apart from a real one; the constructor leaves it as
    ''' Nothing.
    ''' </summary>
    Property routeGeoId As Integer?
    Property clientManagerPassword As String

    Property remainingTrafficInMBWhenConnected As Double
    Property remainingTrafficInMB As Double
    Property expirationDate As Date
    ''' <summary>
    ''' Date has no empty value, so this flag tells whether expirationDate holds a real value; the
    ''' constructor starts it False.
    ''' </summary>
    Property expirationDateSet As Boolean
    Property ipStartRange As String
    Property ipEndRange As String

    Property keepAliveHost As String
    Property keepAlivePort As Integer

    Property keepAliveConnectionType As String

    Property keepAliveInterval As Integer

    Property keepAlive As String

    Property maxNumberOfTcpConnections As Integer
    Property intervalBetweenEachTcpConnectionInSec As Integer
    Property connectionLifeInSec As Integer


    Property halfDuplex As String

    Property bridgeMode As String

    Property monitoringMode As String

    Property noAdjustmentOfRoutingTable As String

    Property disableQos As String
    Property retrySetNumber As Integer
    Property retrySetInterval As Integer
    Property turboMode As Boolean
    Property remoteMode As String
    Property compressTraffic As String

    Property encryptTraffic As String
    Property routingIPIncludeList As List(Of String)
    Property routingIPExcludeList As List(Of String)
    Property routingDomainIncludeList As List(Of String)
    Property allRoutingIP As List(Of String)
    Property routingDomainExcludeList As List(Of String)
    ''' <summary>
    ''' Filled once by the constructor from route print output, and left as an empty string when no
    ''' default IPv4 route with a dotted gateway is found.
    ''' </summary>
    Private Property internetGatewayAddressField As String
    ''' <summary>
    ''' Nothing when the gateway field is empty or when no interface lists that gateway.
    ''' </summary>
    Private Property InternetNicField As NetworkInterface
    Property streamMode As Boolean
    Property routingGateWayNicMode1Id As String
    Property routingGateWayNicMode2GaldeNiaId As String
    Property routingGateWayNicMode2StreamId As String
    ''' <summary>
    ''' OpenFromFile derives streamMode from this value: 0 turns stream mode off, and any other
    ''' value turns it on.
    ''' </summary>
    Property routingMode As Integer
    Property streamModeAllowed As Boolean
    Property serverPrivateAddress As String
    Property IntranetAllowed As Boolean
    Property accountUsageName As String
    Property accountUsageDescription As String
    Property baseNasId As String
    Property savedTimeZoneName As String
    Property savedGeoId As Integer
    Property changeSystemRegion As Boolean
    Property consoleMode As Boolean
    Property systemDnsIps As List(Of String)


    ''' <summary>
    ''' Besides copying its arguments, it fixes values that no argument can set: turboMode and
    ''' changeSystemRegion start True, streamMode and IntranetAllowed start False, routingMode
    ''' starts 0 and the route details start empty. It also runs route print synchronously through
    ''' GetInternetGatewayAddress, so construction waits for that process to finish.
    ''' </summary>
    Sub New(ByVal accountSettingName As String, ByVal accountAuthenticationType As String, ByVal clientManagerPassword As String, Optional ByVal keepAlivehost As String = "www.google.com", Optional ByVal keepAlivePort As Integer = 443, Optional ByVal keepAlive As String = "KeepDisable", Optional ByVal keepAliveConnectionType As String = "tcp", Optional ByVal keepAliveinterval As Integer = 50, Optional maxNumberOfTcpConnections As Integer = 8, Optional ByVal intervalBetweenEachTcpConnectionInSec As Integer = 1, Optional ByVal connectionLifeInSec As Integer = 50, Optional ByVal halfDuplex As String = "yes", Optional ByVal bridgeMode As String = "no", Optional ByVal monitoringMode As String = "no", Optional ByVal noAdjustmentOfRoutingTable As String = "no", Optional ByVal disableQos As String = "yes", Optional ByVal accountUsername As String = "", Optional ByVal accountPassword As String = "", Optional ByVal rememberUserPass As Boolean = False, Optional ByVal remainingTrafficInMBWhenConnected As Double = -1, Optional retrySetNumber As Integer = 24, Optional retrySetInterval As Integer = 5, Optional ByVal ipStartRange As String = "10.0.0.2", Optional ByVal ipEndRange As String = "10.0.255.254", Optional ByVal serverPrivateAddress As String = "10.0.16.1", Optional ByVal remoteMode As String = "RemoteEnable", Optional ByVal compressTraffic As String = "AccountCompressDisable", Optional ByVal encryptTraffic As String = "AccountEncryptDisable", Optional accountUsage As String = "ph", Optional ByVal accountUsageDescription As String = "-", Optional ByVal baseNasId As String = "ph")
        ' OS major versions below 6 throw OSNotSupportedException before any setting is assigned.
        ' Major 6 with minor 0 or 1 gives OSVersion 1; any other version, for example 6.2 or 10.0,
        ' gives 2.
        Select Case True
            Case Environment.OSVersion.Version.Major = 6 And Environment.OSVersion.Version.Minor <= 1
                OSVersion = 1
            Case Environment.OSVersion.Version.Major < 6
                OSVersion = 0
                Throw New OSNotSupportedException("OS is not suppored for ICS procedure")
            Case Else
                OSVersion = 2
        End Select
        Me.systemDnsIps = New List(Of String)
        Me.settingName = accountSettingName
        Me.authenticationType = accountAuthenticationType
        Me.clientManagerPassword = clientManagerPassword
        Me.ipStartRange = ipStartRange
        Me.ipEndRange = ipEndRange
        Me.keepAlive = keepAlive
        Me.keepAliveHost = keepAlivehost
        Me.keepAlivePort = keepAlivePort
        Me.keepAliveConnectionType = keepAliveConnectionType
        Me.keepAliveInterval = keepAliveinterval
        Me.accountUsername = accountUsername
        Me.accountPassword = accountPassword
        Me.rememberUserPass = rememberUserPass
        Me.maxNumberOfTcpConnections = maxNumberOfTcpConnections
        Me.intervalBetweenEachTcpConnectionInSec = intervalBetweenEachTcpConnectionInSec
        Me.connectionLifeInSec = connectionLifeInSec
        Me.halfDuplex = halfDuplex
        Me.bridgeMode = bridgeMode
        Me.monitoringMode = monitoringMode
        Me.noAdjustmentOfRoutingTable = noAdjustmentOfRoutingTable
        Me.disableQos = disableQos
        Me.retrySetNumber = retrySetNumber
        Me.retrySetInterval = retrySetInterval
        Me.turboMode = True
        Me.remoteMode = remoteMode
        Me.compressTraffic = compressTraffic
        Me.encryptTraffic = encryptTraffic
        Me.remainingTrafficInMBWhenConnected = remainingTrafficInMBWhenConnected
        ' Both traffic counters start from the same argument, and its default of -1 is stored as
        ' passed.
        Me.remainingTrafficInMB = remainingTrafficInMBWhenConnected
        Me.expirationDateSet = False
        Me.IntranetAllowed = False
        Me.routingIPIncludeList = New List(Of String)
        Me.routingIPExcludeList = New List(Of String)
        Me.routingDomainIncludeList = New List(Of String)
        Me.routingDomainExcludeList = New List(Of String)
        Me.allRoutingIP = New List(Of String)
        Me.streamMode = False
        Me.streamModeAllowed = True
        Me.routingGateWayNicMode1Id = ""
        Me.routingGateWayNicMode2GaldeNiaId = ""
        Me.routingGateWayNicMode2StreamId = ""
        Me.routingMode = 0
        Me.serverPrivateAddress = serverPrivateAddress
        Me.accountUsageName = accountUsage
        Me.accountUsageDescription = accountUsageDescription
        Me.baseNasId = baseNasId
        Me.savedTimeZoneName = ""
        Me.savedGeoId = 0
        Me.changeSystemRegion = True
        Me.routeId = 0
        Me.routeHubName = ""
        Me.routeNameFa = ""
        Me.routeCountry = ""
        Me.routeTimezoneName = ""
        Me.routeGeoId = Nothing
        Me.consoleMode = False
        ' The gateway has to be read before GetInternetNic runs, because that method returns
        ' Nothing while this field is still empty.
        Me.internetGatewayAddressField = GetInternetGatewayAddress()
        Me.InternetNicField = GetInternetNic()
        Me.systemDnsIps.Clear()
        ' When no matching interface exists, systemDnsIps stays empty. Only InterNetwork (IPv4)
        ' DNS addresses are kept; IPv6 ones are skipped.
        If Me.InternetNicField IsNot Nothing Then
            For Each dns In Me.InternetNicField.GetIPProperties.DnsAddresses
                If dns.AddressFamily = AddressFamily.InterNetwork Then
                    Me.systemDnsIps.Add(dns.ToString)
                End If
            Next
        End If
    End Sub

    Private Function GetEntropy(ByVal passphrase As String) As Byte()
        Dim nPass As String = If(passphrase, "").Normalize(NormalizationForm.FormKC)
        Dim salt As Byte() = Encoding.UTF8.GetBytes(":xk-88)rS<2<2a9'12f~V{/Y(*LkX'rsX;UCk*~o]#H(@xUp")

        Using d As New Rfc2898DeriveBytes(nPass, salt, 10000)
            Return d.GetBytes(32)
        End Using
    End Function


    ''' <summary>
    ''' Returns a Base64 string and writes nothing itself. Booleans go out in their default string
    ''' form, True or False, and OpenFromFile reads them back by implicit conversion.
    ''' </summary>
    Function SaveToFile(ByVal passphrase As String) As String
        Dim accountPasswordAppended As String
        If rememberUserPass = True Then
            ' Field order must stay in step with the indexes read in OpenFromFile, which splits on
            ' commas by position; username and password are percent-encoded, so they hold none.
            accountPasswordAppended = (Uri.EscapeDataString(accountUsername) & "," & Uri.EscapeDataString(accountPassword) & "," & rememberUserPass & "," & routeId & "," & routingMode & "," & routingGateWayNicMode1Id & "," & routingGateWayNicMode2GaldeNiaId & "," & routingGateWayNicMode2StreamId & "," & changeSystemRegion & "," & turboMode)

        Else
            ' When credentials are not remembered, the password slot is still written, but empty.
            ' This keeps all ten positions where OpenFromFile expects them, and the username is
            ' still stored.
            accountPasswordAppended = ((Uri.EscapeDataString(accountUsername) & "," & "" & "," & rememberUserPass & "," & routeId & "," & routingMode & "," & routingGateWayNicMode1Id & "," & routingGateWayNicMode2GaldeNiaId & "," & routingGateWayNicMode2StreamId & "," & changeSystemRegion & "," & turboMode))
        End If
        Dim app_entropy As String = ("2r~_hESC:{uE@7p,nd^,z}56,q74H;u(HvCE3;Bc-F!8JK;.c1mQ+gM8B#Lp9)gNV")
        ' The entropy is the SHA-256 of the passphrase followed by a fixed application string, so
        ' the same passphrase must reach OpenFromFile. CurrentUser scope also ties the protected
        ' bytes to the Windows user who saved them.
        Dim final_entropy_bytes As Byte() = SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes(passphrase & app_entropy))
        Return Convert.ToBase64String(ProtectedData.Protect(Encoding.UTF8.GetBytes(accountPasswordAppended), final_entropy_bytes, DataProtectionScope.CurrentUser))
    End Function

    ''' <summary>
    ''' Overwrites only the ten stored properties plus streamMode; every other setting keeps the
    ''' value the constructor gave it. Failures are reported by throwing, not by a return value.
    ''' </summary>
    Sub OpenFromFile(ByVal inputLine As String, ByVal passphrase As String)

        Try
            Dim data As String = ""
            Try
                Dim app_entropy As String = ("2r~_hESC:{uE@7p,nd^,z}56,q74H;u(HvCE3;Bc-F!8JK;.c1mQ+gM8B#Lp9)gNV")
                Dim final_entropy_bytes As Byte() = SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes(passphrase & app_entropy))
                Dim decryptedInBytes As Byte() = ProtectedData.Unprotect(Convert.FromBase64String(inputLine), final_entropy_bytes, DataProtectionScope.CurrentUser)
                data = Encoding.UTF8.GetString(decryptedInBytes)
            Catch ex As System.FormatException
                Throw New System.InvalidCastException("Wrong file format for account settings")
            Catch ex As CryptographicException
                Throw New WrongAppPassphrase("Passpharse is wrong")
            End Try
            ' Fields are read by position, so a record with fewer than eight fields fails on an
            ' index lookup, and the outer catch-all handles that failure.
            Dim dataArray As String() = data.Split(",")

            accountUsername = Uri.UnescapeDataString(dataArray(0))
            accountPassword = Uri.UnescapeDataString(dataArray(1))
            ' rememberUserPass and routingMode depend on implicit string conversion, so a text
            ' value that cannot convert throws and ends up in the outer handlers.
            rememberUserPass = dataArray(2)
            Dim out As Integer = 0
            ' TryParse leaves out at 0 when parsing fails, so a non-numeric route id loads as 0
            ' instead of throwing.
            Integer.TryParse(dataArray(3), out)
            routeId = out
            routingMode = dataArray(4)
            routingGateWayNicMode1Id = dataArray(5)
            routingGateWayNicMode2GaldeNiaId = dataArray(6)
            routingGateWayNicMode2StreamId = dataArray(7)
            ' Shorter strings of eight or nine fields still load; changeSystemRegion and turboMode
            ' then keep their constructor default of True.
            If dataArray.Count > 8 Then
                changeSystemRegion = dataArray(8)
            End If
            If dataArray.Count > 9 Then
                turboMode = dataArray(9)
            End If
            ' streamMode is derived, not stored: routingMode 0 gives False, and any other value,
            ' for example 1 or 2, gives True.
            If routingMode = 0 Then
                streamMode = False
            Else
                streamMode = True

            End If

        Catch ex As System.FormatException
            Throw New System.InvalidCastException("Wrong file format for account settings")
        Catch ex As Exception
            Throw New WrongAppPassphrase("Passpharse is wrong")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first interface, in enumeration order, that has an IPv4 gateway equal to the
    ''' stored gateway address. The match compares ToString text, so the address form in the route
    ''' print output must agree with the interface's own address text.
    ''' </summary>
    Private Function GetInternetNic() As NetworkInterface
        If Me.internetGatewayAddressField = "" Then
            Return Nothing
        End If

        For Each ni In NetworkInterface.GetAllNetworkInterfaces()

            For Each ip In ni.GetIPProperties().GatewayAddresses
                If ip.Address.AddressFamily = AddressFamily.InterNetwork And ip.Address.ToString = internetGatewayAddressField Then
                    Return ni
                End If
            Next

        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the interface captured by the constructor, or Nothing when none matched the default
    ''' gateway.
    ''' </summary>
    Public ReadOnly Property InternetNic() As NetworkInterface
        Get
            Return Me.InternetNicField
        End Get
    End Property

    ''' <summary>
    ''' Returns an empty string instead of Nothing when no interface was found, so callers can
    ''' compare the text directly.
    ''' </summary>
    Public ReadOnly Property InternetNicName() As String
        Get
            If Me.InternetNic Is Nothing Then
                Return ""
            Else
                Return Me.InternetNic.Name
            End If
        End Get
    End Property

    Private Function GetInternetGatewayAddress() As String
        Dim myProcess As New Process
        With myProcess.StartInfo
            .FileName = ("route")
            .Verb = "RunAs"
            .CreateNoWindow = True
            .Arguments = "print"
            .UseShellExecute = False
            .RedirectStandardInput = True
            .RedirectStandardOutput = True
        End With
        myProcess.Start()
        Dim myString As String = myProcess.StandardOutput.ReadToEnd()
        myProcess.Dispose()
        ' Group 1 is the gateway, group 2 is the interface address and group 3 is the metric. A
        ' gateway written as On-link has no dotted digits, so its line does not match.
        Dim pattern_internet_ip As String = "[\s]*0.0.0.0[\s]*0.0.0.0[\s]*(\d{1,3}\.\d{1,3}\.\d{1,3}\.\d{1,3}(?:\/\d{2})?)[\s]*(\d{1,3}\.\d{1,3}\.\d{1,3}\.\d{1,3}(?:\/\d{2})?)[\s]*([\d]+)"
        Dim lowest_metric As Integer = Integer.MaxValue
        Dim matchCollection As MatchCollection = Regex.Matches(myString, pattern_internet_ip)
        Dim default_route_match As Match
        If matchCollection.Count > 0 Then
            default_route_match = matchCollection.Item(0)
            ' Because the comparison is strictly less-than, ties keep the earlier route: metrics
            ' 25, 10 and 10 select the first route with metric 10.
            For Each route_match As Match In matchCollection
                If CInt(route_match.Groups.Item(3).Value) < lowest_metric Then
                    lowest_metric = CInt(route_match.Groups.Item(3).Value)
                    default_route_match = route_match
                End If
            Next
            Return default_route_match.Groups.Item(1).Value
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Empty string when route print showed no matching default route at construction.
    ''' </summary>
    Public ReadOnly Property InternetGatewayAddress() As String
        Get
            Return Me.internetGatewayAddressField
        End Get
    End Property


    Private Sub ShellProcessStart(ByVal filename As String, Optional ByVal args As String = "", Optional ByVal waitForExit As Boolean = True)
        Dim myProcess As New Process()
        myProcess.StartInfo.FileName = filename
        myProcess.StartInfo.Verb = "RunAs"
        myProcess.StartInfo.CreateNoWindow = True
        myProcess.StartInfo.Arguments = args
        myProcess.StartInfo.UseShellExecute = False
        myProcess.Start()
        If waitForExit = True Then
            Try
                myProcess.WaitForExit(15000)
            Catch ex As Win32Exception
            Catch ex As SystemException
            End Try
        End If
    End Sub
    Private Function GetInterfaceIndex(ByVal interfaceDescription As String) As Integer
        Dim myProcess As New Process
        With myProcess.StartInfo
            .FileName = ("route")
            .Verb = "RunAs"
            .CreateNoWindow = True
            .Arguments = "print"
            .UseShellExecute = False
            .RedirectStandardInput = True
            .RedirectStandardOutput = True
        End With
        myProcess.Start
        Dim myString As String = myProcess.StandardOutput.ReadToEnd()
        Dim pattern_interface_index As String = "(\d+)\.+.{17}\s*\.*" & Regex.Escape(interfaceDescription) & ".$"
        Dim matchCollection As MatchCollection = Regex.Matches(myString, pattern_interface_index, RegexOptions.Multiline)
        If matchCollection.Count > 0 Then
            Return matchCollection.Item(0).Groups.Item(1).Value
        Else
            Return -1
        End If
    End Function

End Class
