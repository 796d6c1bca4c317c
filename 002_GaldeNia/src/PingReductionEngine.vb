Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Threading
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' Drives the SoftEther VPN Client through vpncmd and keeps the app's settings, route list and
''' messages. Every file it reads or writes lies beside the program.
''' </summary>
Public Class PingReductionEngine
    ' The name of the shipped account file (settingName.cfg), in the format AccountSetting documents.
    Public Const ACCOUNT_SETTING_NAME As String = "win-161226-s-010300-1003011102"
    Public Const SETTINGS_FILE_NAME As String = "settings.json"

    Public Property appVersion As String
    Public Property configuredAccountSetting As AccountSetting
    Public Property configuredProxySetting As ProxySetting
    Public Property appMessageList As List(Of AppMessage)
    Public Property serverList As List(Of Server)
    ''' <summary>
    ''' True when ReadSettings found no settings file and wrote the defaults.
    ''' </summary>
    Public Property firstStart As Boolean
    Private passphrase As String

    Public Sub New()
        appVersion = GetType(PingReductionEngine).Assembly.GetName().Version.ToString()
        configuredAccountSetting = New AccountSetting(ACCOUNT_SETTING_NAME, "standard", "")
        configuredProxySetting = New ProxySetting(ProxySettingType.NO_PROXY, "", 443, False, "", "")
        serverList = JsonConvert.DeserializeObject(Of List(Of Server))(File.ReadAllText(AppPath("servers.json")))
        appMessageList = JsonConvert.DeserializeObject(Of List(Of AppMessage))(File.ReadAllText(AppPath("messages.json")))
    End Sub

    Private Function AppPath(fileName As String) As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, fileName)
    End Function

    ''' <summary>
    ''' Opens the settings file with the passphrase; a wrong one raises WrongAppPassphrase. With
    ''' applySettings False the configured values stay as they are and only the passphrase is
    ''' checked. A missing file is a first start: the defaults are written under the passphrase.
    ''' </summary>
    Public Sub ReadSettings(passphrase As String, applySettings As Boolean)
        If Not File.Exists(AppPath(SETTINGS_FILE_NAME)) Then
            firstStart = True
            Me.passphrase = passphrase
            SaveSettings(passphrase)
            Return
        End If
        Dim settings = JObject.Parse(File.ReadAllText(AppPath(SETTINGS_FILE_NAME)))
        If applySettings Then
            configuredAccountSetting.OpenFromFile(settings.Value(Of String)("account"), passphrase)
            configuredProxySetting = settings("proxy").ToObject(Of ProxySetting)()
            Me.passphrase = passphrase
        Else
            Dim check As New AccountSetting(ACCOUNT_SETTING_NAME, "standard", "")
            check.OpenFromFile(settings.Value(Of String)("account"), passphrase)
        End If
    End Sub

    Public Sub SaveSettings(passphrase As String)
        Dim settings As New JObject From {
            {"version", appVersion},
            {"account", configuredAccountSetting.SaveToFile(passphrase)},
            {"proxy", JObject.FromObject(configuredProxySetting)}
        }
        File.WriteAllText(AppPath(SETTINGS_FILE_NAME), settings.ToString())
    End Sub

    ''' <summary>
    ''' The passphrase the engine saves the settings under after a connect.
    ''' </summary>
    Public Sub SetPassphrase(passphrase As String)
        Me.passphrase = passphrase
    End Sub

    Public Sub Log(logMessage As String)
        InternetConnectionSharing.Log(logMessage)
    End Sub

    Public Sub ShellProcessStart(filename As String, args As String, waitForExit As Boolean)
        InternetConnectionSharing.ShellProcessStart(filename, args, waitForExit)
    End Sub

    ''' <summary>
    ''' Runs one vpncmd command against the VPN Client on this machine and returns what it printed.
    ''' Throws NotRunningException when the client cannot be reached.
    ''' </summary>
    Private Function VpnCmd(ParamArray command As String()) As String
        Dim besideProgram = AppPath("vpncmd.exe")
        Dim process As New Process()
        With process.StartInfo
            .FileName = If(File.Exists(besideProgram), besideProgram, "vpncmd")
            .Arguments = "localhost /CLIENT /CMD " & String.Join(" ", command)
            ' AccountImport reads its file relative to here: a full path beginning with "/"
            ' would be taken for a parameter.
            .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory
            .CreateNoWindow = True
            .UseShellExecute = False
            .RedirectStandardInput = True
            .RedirectStandardOutput = True
        End With
        process.Start()
        ' A command short of a parameter asks for it; the closed input ends the question.
        process.StandardInput.Close()
        Dim output As String = process.StandardOutput.ReadToEnd()
        process.WaitForExit()
        process.Dispose()
        If output.Contains("(Error code: 1)") Then
            Throw New NotRunningException(output)
        End If
        Return output
    End Function

    ''' <summary>
    ''' As VpnCmd, and an error the command reports raises AccountStatusException.
    ''' </summary>
    Private Function VpnCmdChecked(ParamArray command As String()) As String
        Dim output As String = VpnCmd(command)
        If output.Contains("Error occurred") Then
            Throw New AccountStatusException(output)
        End If
        Return output
    End Function

    ''' <summary>
    ''' Connects the account to the configured route: the server's address and an open port go
    ''' into the account file, which is imported and given the user, the account settings and the
    ''' proxy. The settings are then saved under the engine's passphrase.
    ''' </summary>
    Public Sub ConnectAppAccount()
        Dim setting As AccountSetting = configuredAccountSetting
        Dim server As Server = serverList.First(Function(s) s.id = setting.routeId)
        Dim port As String = server.port
        Dim name As String = setting.settingName
        Dim accountFile As String = AppPath(name & ".cfg")
        Dim accountText As String = File.ReadAllText(accountFile)
        accountText = Regex.Replace(accountText, "string\sHostname\s[^\r\n]*", "string Hostname " & server.address, RegexOptions.IgnoreCase)
        accountText = Regex.Replace(accountText, "uint\sPort\s\d+", "uint Port " & port, RegexOptions.IgnoreCase)
        File.WriteAllText(accountFile, accountText)
        ' AccountDetailSet also sets UDP acceleration: it keeps what Turbo Mode wrote in the file.
        Dim disableUdp As String = If(Regex.IsMatch(accountText, "bool\sNoUdpAcceleration\strue", RegexOptions.IgnoreCase), "yes", "no")

        DisconnectAppAccount(name, True, True)
        VpnCmdChecked("AccountImport", name & ".cfg")
        VpnCmdChecked("AccountUsernameSet", name, "/USERNAME:" & setting.accountUsername)
        VpnCmdChecked("AccountPasswordSet", name, "/PASSWORD:" & setting.accountPassword, "/TYPE:standard")
        VpnCmdChecked(setting.keepAlive)
        VpnCmdChecked("KeepSet", "/HOST:" & setting.keepAliveHost & ":" & setting.keepAlivePort, "/PROTOCOL:" & setting.keepAliveConnectionType, "/INTERVAL:" & setting.keepAliveInterval)
        VpnCmdChecked(setting.remoteMode)
        VpnCmdChecked(setting.compressTraffic, name)
        VpnCmdChecked(setting.encryptTraffic, name)
        VpnCmdChecked("AccountDetailSet", name, "/MAXTCP:" & setting.maxNumberOfTcpConnections, "/INTERVAL:" & setting.intervalBetweenEachTcpConnectionInSec, "/TTL:" & setting.connectionLifeInSec, "/HALF:" & setting.halfDuplex, "/BRIDGE:" & setting.bridgeMode, "/MONITOR:" & setting.monitoringMode, "/NOTRACK:" & setting.noAdjustmentOfRoutingTable, "/NOQOS:" & setting.disableQos, "/DISABLEUDP:" & disableUdp)
        VpnCmdChecked("AccountRetrySet", name, "/NUM:" & setting.retrySetNumber, "/INTERVAL:" & setting.retrySetInterval)
        Dim proxy As ProxySetting = configuredProxySetting
        If proxy.type = ProxySettingType.NO_PROXY Then
            VpnCmdChecked("AccountProxyNone", name)
        Else
            Dim proxyCommand As String = {"", "AccountProxySocks5", "AccountProxySocks", "AccountProxyHttp"}(proxy.type)
            VpnCmdChecked(proxyCommand, name, "/SERVER:" & proxy.serverAddress & ":" & proxy.serverPort, "/USERNAME:" & proxy.username, "/PASSWORD:" & proxy.password)
        End If
        VpnCmdChecked("AccountConnect", name)

        setting.accountUsageDescription = "Route:  " & server.id & " (" & server.address & ":" & port & ")" & vbCrLf &
                                          "User:   " & setting.accountUsername & vbCrLf &
                                          "Proxy:  " & proxy.type.ToString() & vbCrLf &
                                          "Since:  " & DateTime.Now.ToString("yyyy-MM-dd HH:mm")
        SaveSettings(passphrase)
    End Sub

    ''' <summary>
    ''' The AccountStatusGet output of the configured account, for a SessionStatusContainer.
    ''' </summary>
    Public Function GetAppAccountStatus() As String
        Return VpnCmd("AccountStatusGet", configuredAccountSetting.settingName)
    End Function

    ''' <summary>
    ''' Disconnects the account; waitForDisconnect waits (up to 10 s) until its status says it is
    ''' no longer connected, and deleteAccount then removes it from the client.
    ''' </summary>
    Public Sub DisconnectAppAccount(accountName As String, deleteAccount As Boolean, waitForDisconnect As Boolean)
        VpnCmd("AccountDisconnect", accountName)
        If waitForDisconnect Then
            For i As Integer = 1 To 50
                If VpnCmd("AccountStatusGet", accountName).Contains("Error occurred") Then Exit For
                Thread.Sleep(200)
            Next
        End If
        If deleteAccount Then
            VpnCmd("AccountDelete", accountName)
        End If
    End Sub

    ''' <summary>
    ''' Stops the VPN Client service; waitForExit waits for the stop to finish.
    ''' </summary>
    Public Sub ExitAppProcess(waitForExit As Boolean)
        ShellProcessStart("net", "stop SEVPNCLIENT", waitForExit)
    End Sub

    ''' <summary>
    ''' Starts the VPN Client service; False when the command could not be run or did not succeed.
    ''' </summary>
    Public Function StartAppProcess() As Boolean
        Return TryShellProcessStart("net", "start SEVPNCLIENT")
    End Function

    ''' <summary>
    ''' Makes the VPN Client service start with Windows; False when the command could not be run or did not succeed.
    ''' </summary>
    Public Function StartAppService() As Boolean
        Return TryShellProcessStart("SC", "config SEVPNCLIENT start=auto")
    End Function

    Private Function TryShellProcessStart(filename As String, args As String) As Boolean
        Try
            Dim process As Process = InternetConnectionSharing.ShellProcessStart(filename, args, True)
            Return process.HasExited AndAlso process.ExitCode = 0
        Catch ex As ComponentModel.Win32Exception
            Log(filename & " " & args & " | " & ex.ToString)
            Return False
        End Try
    End Function
End Class
