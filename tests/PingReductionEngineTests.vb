Imports System.Threading

' AServiceStartCommandThatFailsIsReportedAsFailed changes PATH, and Mono may crash when the
' environment changes while another test starts a process.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs against the SoftEther VPN Server and Client that tests/run starts on this machine, with
''' the hub, user and virtual NIC the shipped account file names.
''' </summary>
Public Class PingReductionEngineTests
    Implements IDisposable

    ''' <summary>
    ''' The engine keeps its settings file next to the test assembly. Each test deletes that file
    ''' before and after it runs, so ReadSettings sees a first start unless the test has saved.
    ''' </summary>
    Private ReadOnly settingsFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, PingReductionEngine.SETTINGS_FILE_NAME)

    Public Sub New()
        File.Delete(settingsFile)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(settingsFile)
    End Sub

    <Fact>
    Public Sub SettingsWithAProxyReadBackOnlyUnderTheirPassphrase()
        Dim engine As New PingReductionEngine()
        ' With no file present, reading with True reports firstStart and still provides a
        ' configured account setting to fill in.
        engine.ReadSettings("passphrase", True)
        Assert.True(engine.firstStart)
        engine.configuredAccountSetting.accountUsername = "user"
        engine.configuredProxySetting = New ProxySetting(ProxySettingType.SOCKS4, "proxy.example", 1080, True, "proxy-user", "proxy-pass")
        engine.SaveSettings("passphrase")

        ' A fresh engine reads back what the first one saved, so the values must travel through
        ' the file, and firstStart is now False.
        Dim reopened As New PingReductionEngine()
        reopened.ReadSettings("passphrase", True)
        Assert.False(reopened.firstStart)
        Assert.Equal("user", reopened.configuredAccountSetting.accountUsername)
        Assert.Equal(ProxySettingType.SOCKS4, reopened.configuredProxySetting.type)
        Assert.Equal({"proxy.example", "1080", "True", "proxy-user", "proxy-pass"}, {reopened.configuredProxySetting.serverAddress, reopened.configuredProxySetting.serverPort.ToString, reopened.configuredProxySetting.hasUserPass.ToString, reopened.configuredProxySetting.username, reopened.configuredProxySetting.password})
        Assert.Throws(Of WrongAppPassphrase)(Sub() reopened.ReadSettings("other", True))
    End Sub

    <Fact>
    Public Sub ReadSettingsWithoutApplyingOnlyChecksThePassphrase()
        Dim engine As New PingReductionEngine()
        engine.ReadSettings("passphrase", True)
        engine.configuredAccountSetting.accountUsername = "saved"
        engine.SaveSettings("passphrase")
        ' This is changed after saving, so the later read shows whether the in-memory setting was
        ' replaced.
        engine.configuredAccountSetting.accountUsername = "unsaved"

        ' With False the file is read only to check the passphrase: the unsaved value stays, yet a
        ' wrong passphrase still throws.
        engine.ReadSettings("passphrase", False)
        Assert.Equal("unsaved", engine.configuredAccountSetting.accountUsername)
        Assert.Throws(Of WrongAppPassphrase)(Sub() engine.ReadSettings("other", False))
    End Sub

    <Fact>
    Public Sub ConnectsTheAccountAndDisconnectsIt()
        Dim engine As New PingReductionEngine()
        engine.ReadSettings("passphrase", True)
        Dim setting As AccountSetting = engine.configuredAccountSetting
        setting.accountUsername = "tester"
        setting.accountPassword = "secret"
        setting.routeId = 1

        ' Status is polled up to 30 times at 500 ms, about 15 seconds, until the text reports
        ' completion.
        engine.ConnectAppAccount()
        Dim status As SessionStatusContainer = Nothing
        For i As Integer = 1 To 30
            ' Each container gets the previous one, which lets it keep the session start time
            ' while the reported start text is unchanged.
            status = New SessionStatusContainer(engine.GetAppAccountStatus(), status)
            If status.status.Contains("Connection Completed") Then Exit For
            Thread.Sleep(500)
        Next
        Assert.Equal("Connection Completed (Session Established)", status.status)
        Assert.True(status.uploadTrafficDouble >= 0 AndAlso status.downloadTrafficDouble >= 0)
        Assert.Contains("tester", setting.accountUsageDescription)

        ' After disconnecting, the status output makes the container raise
        ' AccountStatusNotConnectedException.
        engine.DisconnectAppAccount(setting.settingName, False, True)
        Assert.Throws(Of AccountStatusNotConnectedException)(Function() New SessionStatusContainer(engine.GetAppAccountStatus()))
    End Sub

    <Fact>
    Public Sub AServiceStartCommandThatFailsIsReportedAsFailed()
        Dim folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(folder)
        ' Writes an executable "net" script that exits with 2 and puts its folder first on PATH,
        ' so StartAppProcess runs it and must report False.
        File.WriteAllText(Path.Combine(folder, "net"), "#!/bin/sh" & vbLf & "exit 2" & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(folder, "net")).WaitForExit()
        Dim pathBefore As String = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", folder & Path.PathSeparator & pathBefore)
        Try
            Assert.False(New PingReductionEngine().StartAppProcess())
        Finally
            ' PATH is restored and the folder removed even when the assertion fails, so later
            ' tests see the original environment.
            Environment.SetEnvironmentVariable("PATH", pathBefore)
            Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub AClientThatIsNotRunningRaisesNotRunningException()
        Dim engine As New PingReductionEngine()
        Process.Start("vpnclient", "stop").WaitForExit()
        Try
            Assert.Throws(Of NotRunningException)(Function() engine.GetAppAccountStatus())
        Finally
            ' After the restart, this polls up to 50 times at 200 ms, about 10 seconds, until a
            ' status query stops raising NotRunningException, so later tests find the client
            ' ready. Other exceptions from the query propagate.
            Process.Start("vpnclient", "start").WaitForExit()
            For i As Integer = 1 To 50
                Try
                    engine.GetAppAccountStatus()
                    Exit For
                Catch ex As NotRunningException
                    Thread.Sleep(200)
                End Try
            Next
        End Try
    End Sub
End Class
