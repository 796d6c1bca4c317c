Option Explicit On

Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports System.Threading
Imports System.Net.Sockets
Imports System.Net
Imports System.IO
Imports System.Security.AccessControl
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Timers
Imports System.Runtime.InteropServices
Imports System.Management
Imports System.Windows.Threading
Imports System.Security.Cryptography
Imports System.Windows.Automation
Imports System.Net.NetworkInformation
Imports System.Data.SqlClient

Partial Public Class ConnectingWindow
    Inherits System.Windows.Controls.UserControl

    Friend WithEvents DialogHostConnectionStatus As Global.MaterialDesignThemes.Wpf.DialogHost
    Friend WithEvents GridConnectionStatus As Global.System.Windows.Controls.Grid
    Friend WithEvents TextBlockConnectionStatus As Global.System.Windows.Controls.TextBlock
    Friend WithEvents CardConnectionStatus As Global.MaterialDesignThemes.Wpf.Card
    Friend WithEvents ButtonConnectionStatusCancel As Global.System.Windows.Controls.Button
    Friend WithEvents GridLoading As Global.System.Windows.Controls.Grid
    Friend WithEvents TextBlockLoading As Global.System.Windows.Controls.TextBlock
    Friend WithEvents CardLoading As Global.MaterialDesignThemes.Wpf.Card
    Friend WithEvents GridMessage As Global.System.Windows.Controls.Grid
    Friend WithEvents TextBlockMessage As Global.System.Windows.Controls.TextBlock
    Friend WithEvents ButtonMessageLink As Global.System.Windows.Controls.Button
    Friend WithEvents ButtonMessageOK As Global.System.Windows.Controls.Button
    Friend WithEvents ButtonMessageConfirm As Global.System.Windows.Controls.Button
    Friend WithEvents GridMessageFatal As Global.System.Windows.Controls.Grid
    Friend WithEvents TextBlockMessageFatal As Global.System.Windows.Controls.TextBlock

    ''' <summary>
    ''' Unlocks custom-locked software for access
    ''' </summary>
    ''' <param name="passphrase"></param>
    Public Sub EnterApplication(passphrase As String)
        'show error when npassphrese is not set correctly
        TextBlockEnterApplication.Text = TextBlockNameToText("TextBlockEnterApplication")
        ' In VB, a Nothing string equals "", so OrElse stops before .Length is read on Nothing.
        ' Any passphrase of 4 or more characters goes on to the real check.
        If (passphrase = "" OrElse passphrase.Length < 4) Then
            Dim MatchFound As String = TextBlockNameToText("TextBlockEnterApplication")
            MatchFound += ControlChars.CrLf + ControlChars.CrLf + "لطفا رمز عبور را به درستی وارد کنید"
            MatchFound += ControlChars.CrLf + "(حداقل 4 حرف/عدد)"
            TextBlockEnterApplication.Text = MatchFound
            Return
        End If
        'try to unlock requested passhrase to see if content is json 
        Try
            ' ReadSettings throws WrongAppPassphrase when the passphrase does not open the
            ' settings. Every step after it runs only when the read succeeded. Any other exception
            ' type is not caught here and propagates to the caller.
            mainWindowObject.pingReductionEngine.ReadSettings(passphrase, True)
            'read setting checks for version and updates its supported elements and valeus
            '   catch does not apply, so we can securly continue since reading is successful
            '   this is a Parent method to other Read-* submethods 
            TextBlockTitle.Text = "کانکشن هوشمند - ورژن " & mainWindowObject.pingReductionEngine.appVersion
            'default route/server
            PopulateRoutePicker(mainWindowObject.pingReductionEngine.configuredAccountSetting.routeId)
            'check if "last login info" required to be shown
            '  set user pin (value could be null)
            TextBoxConnectingUsename.Text = mainWindowObject.pingReductionEngine.configuredAccountSetting.accountUsername
            PasswordBoxConnectingPassword.Password = mainWindowObject.pingReductionEngine.configuredAccountSetting.accountPassword
            'set remember me (default = true)
            CheckBoxRememberMe.IsChecked = mainWindowObject.pingReductionEngine.configuredAccountSetting.rememberUserPass
            'set proxy server setting
            mainWindowObject.transitionerSlideSettingWindow.TextBoxProxyAddress.Text = mainWindowObject.pingReductionEngine.configuredProxySetting.serverAddress
            mainWindowObject.transitionerSlideSettingWindow.TextBoxProxyPort.Text = mainWindowObject.pingReductionEngine.configuredProxySetting.serverPort
            mainWindowObject.transitionerSlideSettingWindow.CheckBoxProxyHasUserPass.IsChecked = mainWindowObject.pingReductionEngine.configuredProxySetting.hasUserPass
            mainWindowObject.transitionerSlideSettingWindow.TextBoxProxyUsername.Text = mainWindowObject.pingReductionEngine.configuredProxySetting.username
            mainWindowObject.transitionerSlideSettingWindow.PasswordBoxProxyPassword.Password = mainWindowObject.pingReductionEngine.configuredProxySetting.password
            ' The proxy checkbox is checked for every proxy type except None.
            mainWindowObject.transitionerSlideSettingWindow.CheckBoxUseProxy.IsChecked = (mainWindowObject.pingReductionEngine.configuredProxySetting.type <> ProxySettingType.NO_PROXY)
            'set /show username and password fields
            DialogHostConnectionStatus.IsOpen = False
            ' The passphrase panel is hidden and the connection panel shown only after the
            ' settings were read.
            GridEnterApplication.Visibility = Visibility.Collapsed
            GridConnectionStatus.Visibility = Visibility.Visible
            TextBoxConnectingUsename.Focus()
            'app lock settings
            If mainWindowObject.AppLocked Then
                TextBlockConnectingUsename.Visibility = Visibility.Collapsed
                TextBoxConnectingUsename.Visibility = Visibility.Collapsed
                TextBlockConnectingPassword.Visibility = Visibility.Collapsed
                PasswordBoxConnectingPassword.Visibility = Visibility.Collapsed
                CheckBoxRememberMe.Visibility = Visibility.Collapsed
                mainWindowObject.AppLocked = True
                IconPackLock.Kind = MaterialDesignThemes.Wpf.PackIconKind.Locked
            Else
                TextBlockConnectingUsename.Visibility = Visibility.Visible
                TextBoxConnectingUsename.Visibility = Visibility.Visible
                TextBlockConnectingPassword.Visibility = Visibility.Visible
                PasswordBoxConnectingPassword.Visibility = Visibility.Visible
                CheckBoxRememberMe.Visibility = Visibility.Visible
                mainWindowObject.AppLocked = False
                IconPackLock.Kind = MaterialDesignThemes.Wpf.PackIconKind.LockOpenOutline
            End If
            ' These two are set last, so a failure anywhere above leaves the app marked as still
            ' locked and the old passphrase unchanged.
            AppUnlocked = True
            appLockPassphrase = passphrase
        Catch wrongPass As WrongAppPassphrase
            'wrong passphrase for app data json file
            Dim MatchFound As String = TextBlockNameToText("TextBlockEnterApplication")
            MatchFound += ControlChars.CrLf + ControlChars.CrLf + "رمز عبور نادرست وارد شده است"
            MatchFound += ControlChars.CrLf + "لطفا مجدد تلاش کنید"
            TextBlockEnterApplication.Text = MatchFound
            'freeze input buttons for a while
            ' create a thread, and put the freeze/unfreeze logic there
            Dim t As New Thread(
                New ThreadStart(
    Sub()
        Dispatcher.Invoke(Sub()
                              ButtonEnterApplication.IsEnabled = False
                          End Sub)
        'do long running task
        Thread.Sleep(1500)
        'when finished, re-enable the button
        Dispatcher.Invoke(Sub()
                              ButtonEnterApplication.IsEnabled = True
                          End Sub)
    End Sub))
            t.Start()
        End Try
    End Sub
    ''' <summary>
    ''' Verifies the app-lock passphrase, stops the engine's app process, and then ends this
    ''' process.
    ''' </summary>
    Private Sub ExitApplication(passphrase As String)
        'show error when npassphrese is not set correctly
        TextBlockExitApplication.Text = TextBlockNameToText("TextBlockExitApplication")
        If (passphrase = "" OrElse passphrase.Length < 4) Then
            Dim MatchFound As String = TextBlockNameToText("TextBlockExitApplication")
            MatchFound += ControlChars.CrLf + ControlChars.CrLf + "لطفا رمز عبور را به درستی وارد کنید"
            MatchFound += ControlChars.CrLf + "(حداقل 4 حرف/عدد)"
            TextBlockExitApplication.Text = MatchFound
            Return
        End If
        'read json config to verify the passphrase
        Try
            ' The passphrase is verified by reading the settings with it. A wrong one throws
            ' before anything is shut down.
            mainWindowObject.pingReductionEngine.ReadSettings(passphrase, True)
            ' A NullReferenceException from ExitAppProcess is only logged. The process still exits
            ' below.
            Try
                'try to exit the app process
                mainWindowObject.pingReductionEngine.ExitAppProcess(True)
            Catch nal As NullReferenceException
                mainWindowObject.pingReductionEngine.Log(GlobalVariables.errorDic(Utilities.SoftErrorType.AppExecutableNotFound) & " | " & nal.ToString)
            End Try
            'exit program
            Environment.Exit(0)
        Catch wrongPass As WrongAppPassphrase
            'wrong passphrase for app data json file
            Dim MatchFound As String = TextBlockNameToText("TextBlockExitApplication")
            MatchFound += ControlChars.CrLf + ControlChars.CrLf + "رمز عبور نادرست وارد شده است"
            MatchFound += ControlChars.CrLf + "لطفا مجدد تلاش کنید"
            TextBlockExitApplication.Text = MatchFound
            'freeze input buttons for a while
            ' create a thread, and put the freeze/unfreeze logic there
            Dim t As New Thread(
                New ThreadStart(
    Sub()
        Dispatcher.Invoke(Sub()
                              ButtonExitApplication.IsEnabled = False
                          End Sub)
        'do long running task
        Thread.Sleep(1500)
        'when finished, re-enable the button
        Dispatcher.Invoke(Sub()
                              ButtonExitApplication.IsEnabled = True
                          End Sub)
    End Sub))
            t.Start()
        End Try
    End Sub
    ''' <summary>
    ''' Removes the custom lock: writes the lock file, resets the settings to the default
    ''' passphrase, and shows the hidden options again.
    ''' </summary>
    Private Sub UnlockApplication()
        Dim AppLockFilePath As String
        AppLockFilePath = AppDomain.CurrentDomain.BaseDirectory & Path.DirectorySeparatorChar & "app.lock"
        ' File.Create makes or truncates the file, and Dispose releases the handle so the
        ' StreamWriter below can open it. This call is outside the Try, so if it throws, the
        ' method leaves before the retry loop and none of the reset steps run.
        File.Create(AppLockFilePath).Dispose()
        ' The loop makes at most five attempts (0 To 4). Only access-denied and missing-directory
        ' errors wait 200 ms and retry. Every other error ends the loop after one message, and so
        ' does the first successful write.
        For iShuffle As Integer = 0 To 4
            Try
                'write in to file
                Using IoEngine As New StreamWriter(AppLockFilePath, False)
                    IoEngine.WriteLine("1278")
                End Using
                Exit For
                'catch all possible errors
            Catch ex As Exception
                ' PathTooLongException and DirectoryNotFoundException derive from IOException, and
                ' ArgumentNullException derives from ArgumentException. Each subtype must be
                ' tested before its base type, or its own branch is never reached.
                If TypeOf ex Is UnauthorizedAccessException Or TypeOf ex Is System.Security.SecurityException Then
                    'access denied
                    mainWindowObject.pingReductionEngine.Log(GlobalVariables.errorDic(Utilities.SoftErrorType.AppSettingWriteAccessDenied) & " | " & ex.ToString)
                    MsgBox(GlobalVariablesFa.errorDic(Utilities.SoftErrorType.AppSettingWriteAccessDenied), MsgBoxStyle.Critical, "خطا")
                    Thread.Sleep(200)

                ElseIf TypeOf ex Is DirectoryNotFoundException Then
                    'try to create a new directory
                    mainWindowObject.pingReductionEngine.Log(GlobalVariables.errorDic(Utilities.SoftErrorType.UnlockAppDirectoryNotFound) & " | " & ex.ToString)
                    Directory.CreateDirectory(AppDomain.CurrentDomain.BaseDirectory & Path.DirectorySeparatorChar)
                    Thread.Sleep(200)

                ElseIf TypeOf ex Is PathTooLongException Then
                    mainWindowObject.pingReductionEngine.Log(GlobalVariables.errorDic(Utilities.SoftErrorType.UnlockAppCausedFullFillPath) & " | " & ex.ToString)
                    MsgBox(GlobalVariablesFa.errorDic(Utilities.SoftErrorType.UnlockAppCausedFullFillPath), MsgBoxStyle.Critical, "خطا")
                    Exit For
                ElseIf TypeOf ex Is IOException Then
                    mainWindowObject.pingReductionEngine.Log(GlobalVariables.errorDic(Utilities.SoftErrorType.AppSettingWriteFail) & " | " & ex.ToString)
                    MsgBox(GlobalVariablesFa.errorDic(Utilities.SoftErrorType.AppSettingWriteFail), MsgBoxStyle.Critical, "خطا")
                    Exit For
                ElseIf TypeOf ex Is ArgumentNullException Or TypeOf ex Is ArgumentException Then
                    mainWindowObject.pingReductionEngine.Log(GlobalVariables.errorDic(Utilities.SoftErrorType.AppSettingWriteBadPath) & " | " & ex.ToString)
                    MsgBox(GlobalVariablesFa.errorDic(Utilities.SoftErrorType.AppSettingWriteBadPath), MsgBoxStyle.Critical, "خطا")
                    Exit For
                Else
                    'specific unknown errors
                    MsgBox(GlobalVariablesFa.errorDic(Utilities.SoftErrorType.UnknownExceptionError) & vbCrLf & ex.ToString, MsgBoxStyle.Critical, "خطا")
                    Dim errorString As String = GlobalVariables.errorDic(Utilities.SoftErrorType.UnknownExceptionError)
                    mainWindowObject.pingReductionEngine.Log(errorString & " | " & ex.ToString)
                    Exit For
                End If
            End Try
        Next

        'set default files/passphrases
        mainWindowObject.pingReductionEngine.SetPassphrase("DEFAULT_APP_PASSPHRASE")
        mainWindowObject.pingReductionEngine.SaveSettings("DEFAULT_APP_PASSPHRASE")
        appLockPassphrase = "DEFAULT_APP_PASSPHRASE"

        'set ui ledger
        TextBlockRegionChange.Visibility = Visibility.Visible
        ToggleButtonRegionChange.Visibility = Visibility.Visible
        ButtonHelpRegionChange.Visibility = Visibility.Visible
        TextBlockConsole.Visibility = Visibility.Visible
        ToggleButtonConsole.Visibility = Visibility.Visible
        TextBlockStreamMode.Visibility = Visibility.Visible
        ToggleButtonStreamMode.Visibility = Visibility.Visible
        ButtonHelpStreamerMode.Visibility = Visibility.Visible
        TextBlockConnectingUsename.Visibility = Visibility.Visible
        TextBoxConnectingUsename.Visibility = Visibility.Visible
        TextBlockConnectingPassword.Visibility = Visibility.Visible
        PasswordBoxConnectingPassword.Visibility = Visibility.Visible
        CheckBoxRememberMe.Visibility = Visibility.Visible

        'set appclocked and center UI item
        mainWindowObject.AppLocked = False
        IconPackLock.Kind = MaterialDesignThemes.Wpf.PackIconKind.LockOpenOutline
    End Sub 'UnlockApplication

    ''' <summary>
    ''' Turbo Mode on means NoUdpAcceleration is set to false in the account's .cfg file.
    ''' </summary>
    Private Sub ToggleButtonTurboMode_Checked(sender As Object, e As RoutedEventArgs) Handles ToggleButtonTurboMode.Checked
        'notify vpn engine to enable TurboMode setting
        Try
            Dim SettingFileName = GetAppPath(mainWindowObject.pingReductionEngine.configuredAccountSetting.settingName, ".cfg")

            Dim SettingFileInfo As FileInfo = New FileInfo(SettingFileName)
            ' Setting the attributes to Normal clears the read-only flag so the StreamWriter below
            ' can overwrite the file. It also clears every other attribute on it.
            If SettingFileInfo.IsReadOnly Then File.SetAttributes(SettingFileName, FileAttributes.Normal)
            Dim FileContent As String = ""
            Using sr As StreamReader = New StreamReader(SettingFileName)
                FileContent = sr.ReadToEnd()
            End Using
            ' \s matches exactly one whitespace character. With IgnoreCase, a line such as "BOOL
            ' NoUdpAcceleration TRUE" also matches, and it is rewritten as "bool NoUdpAcceleration
            ' false". Replace rewrites every match in the file, not only the first one.
            Dim TurboPattern = "bool\sNoUdpAcceleration\s(false|true)"
            Dim m As Match = Regex.Match(FileContent, TurboPattern, RegexOptions.IgnoreCase)
            If m.Success Then
                FileContent = Regex.Replace(FileContent, TurboPattern, "bool NoUdpAcceleration false", RegexOptions.IgnoreCase)
                ' The StreamWriter replaces the whole file with the edited text.
                Using sw As StreamWriter = New StreamWriter(SettingFileName)
                    sw.Write(FileContent)
                End Using
            Else
                ' Pattern not present in the cfg file — warn this toggle click had no real effect on the setting file
                mainWindowObject.pingReductionEngine.Log("Turbo Mode: NoUdpAcceleration pattern not found in " & SettingFileName & " — toggle click had no effect on the setting file")
            End If
            'show turbo mode enabled badge
            mainWindowObject.transitionerSlideSessionStatus.TextBlockTurboStatus.Visibility = Visibility.Visible
            mainWindowObject.transitionerSlideSessionStatus.CardTurboStatus.Visibility = Visibility.Visible
            mainWindowObject.transitionerSlideSessionStatus.TextBlockTurboStatusInfo.Visibility = Visibility.Visible
        Catch ex As FileNotFoundException
            DialogHostConnectionStatus.IsOpen = False
            GridConnectionStatus.Visibility = Visibility.Collapsed
            GridMessage.Visibility = Visibility.Visible
            Dim ErrorString As String = GlobalVariables.errorDic(Utilities.SoftErrorType.EnableServerSideTurboModeOnVpnEngineFail)
            mainWindowObject.pingReductionEngine.Log(ErrorString & " | Sharing proceudre returned False")
            TextBlockMessage.Text = GlobalVariablesFa.errorDic(Utilities.SoftErrorType.EnableServerSideTurboModeOnVpnEngineFail)
            DialogHostConnectionStatus.IsOpen = True
        End Try
    End Sub

    Private Sub ToggleButtonTurboMode_UnChecked(sender As Object, e As RoutedEventArgs) Handles ToggleButtonTurboMode.Unchecked
        'notify vpn engine to disable TurboMode setting
        Try
            Dim SettingFileName = GetAppPath(mainWindowObject.pingReductionEngine.configuredAccountSetting.settingName, ".cfg")

            Dim SettingFileInfo As FileInfo = New FileInfo(SettingFileName)
            If SettingFileInfo.IsReadOnly Then File.SetAttributes(SettingFileName, FileAttributes.Normal)
            Dim FileContent As String = ""
            Using sr As StreamReader = New StreamReader(SettingFileName)
                FileContent = sr.ReadToEnd()
            End Using
            ' This is the same pattern as in the Checked handler, with the opposite value.
            ' Unchecking writes "NoUdpAcceleration true".
            Dim TurboPattern = "bool\sNoUdpAcceleration\s(false|true)"
            Dim m As Match = Regex.Match(FileContent, TurboPattern, RegexOptions.IgnoreCase)
            If m.Success Then
                FileContent = Regex.Replace(FileContent, TurboPattern, "bool NoUdpAcceleration true", RegexOptions.IgnoreCase)
                Using sw As StreamWriter = New StreamWriter(SettingFileName)
                    sw.Write(FileContent)
                End Using
            Else
                ' Pattern not present in the cfg file — warn this toggle click had no real effect on the setting file
                mainWindowObject.pingReductionEngine.Log("Turbo Mode: NoUdpAcceleration pattern not found in " & SettingFileName & " — toggle click had no effect on the setting file")
            End If
            'close turbo mode enabled badge
            mainWindowObject.transitionerSlideSessionStatus.TextBlockTurboStatus.Visibility = Visibility.Collapsed
            mainWindowObject.transitionerSlideSessionStatus.CardTurboStatus.Visibility = Visibility.Collapsed
            mainWindowObject.transitionerSlideSessionStatus.TextBlockTurboStatusInfo.Visibility = Visibility.Collapsed
        Catch ex As FileNotFoundException
            DialogHostConnectionStatus.IsOpen = False
            GridConnectionStatus.Visibility = Visibility.Collapsed
            GridMessage.Visibility = Visibility.Visible
            Dim ErrorString As String = GlobalVariables.errorDic(Utilities.SoftErrorType.EnableServerSideTurboModeOnVpnEngineFail)
            mainWindowObject.pingReductionEngine.Log(ErrorString & " | Sharing proceudre returned False")
            TextBlockMessage.Text = GlobalVariablesFa.errorDic(Utilities.SoftErrorType.EnableServerSideTurboModeOnVpnEngineFail)
            DialogHostConnectionStatus.IsOpen = True
        End Try
    End Sub
    Private Sub ButtonHelpTurboMode_Click(sender As Object, e As RoutedEventArgs) Handles ButtonHelpTurboMode.Click
        'show guide for turbo mode option
        GridConnectionStatus.Visibility = Visibility.Collapsed
        GridTurboModeInfo.Visibility = Visibility.Visible
        DialogHostConnectionStatus.IsOpen = True
    End Sub
    Private Sub ButtonTurboModeInfoExit_Click(sender As Object, e As RoutedEventArgs) Handles ButtonTurboModeInfoExit.Click
        'exit turbo mode guide
        DialogHostConnectionStatus.IsOpen = False
        GridTurboModeInfo.Visibility = Visibility.Collapsed
        GridConnectionStatus.Visibility = Visibility.Visible
        ' The status text is reset to its default when the guide is closed.
        TextBlockConnectionStatus.Text = TextBlockNameToText("TextBlockConnectionStatus")
    End Sub
    Private Sub ButtonTurboModeInfoArticles_Click(sender As Object, e As RoutedEventArgs) Handles ButtonTurboModeInfoArticles.Click
        'show related articles
        Try 'Change the mouse to a Waiting cursor. 
            Mouse.OverrideCursor = Cursors.AppStarting
            Process.Start("https://www.helpcenter.example/faq/turbo_mode/")
        Catch ex As Exception
            ' The resource cannot be found. 
        Finally 'Don't forget to restore the cursor. 
            Mouse.OverrideCursor = Nothing
        End Try
    End Sub
    Private Sub ButtonHelpRegionChange_Click(sender As Object, e As RoutedEventArgs) Handles ButtonHelpRegionChange.Click
        'show guide for region change option
        GridConnectionStatus.Visibility = Visibility.Collapsed
        GridRegionChangeInfo.Visibility = Visibility.Visible
        DialogHostConnectionStatus.IsOpen = True
    End Sub
    Private Sub ButtonRegionChangeInfoArticles_Click(sender As Object, e As RoutedEventArgs) Handles ButtonRegionChangeInfoArticles.Click
        'show related articles
        Try 'Change the mouse to a Waiting cursor. 
            Mouse.OverrideCursor = Cursors.AppStarting
            Process.Start("https://www.helpcenter.example/article/region_change/")
        Catch ex As Exception
            ' The resource cannot be found. 
        Finally 'Don't forget to restore the cursor. 
            Mouse.OverrideCursor = Nothing
        End Try
    End Sub
    Private Sub ButtonVisitConsoleNetFailedFaq_Click(sender As Object, e As RoutedEventArgs) Handles ButtonVisitConsoleNetFailedFaq.Click
        'show related articles
        Try 'Change the mouse to a Waiting cursor. 
            Mouse.OverrideCursor = Cursors.AppStarting
            Process.Start("https://www.helpcenter.example/faq/console_net_fail/")
        Catch ex As Exception
            ' The resource cannot be found. 
        Finally 'Don't forget to restore the cursor. 
            Mouse.OverrideCursor = Nothing
        End Try
    End Sub
    Private Sub ButtonRegionChangeInfoExit_Click(sender As Object, e As RoutedEventArgs) Handles ButtonRegionChangeInfoExit.Click
        'exit Region Change guide
        DialogHostConnectionStatus.IsOpen = False
        GridRegionChangeInfo.Visibility = Visibility.Collapsed
        GridConnectionStatus.Visibility = Visibility.Visible
        TextBlockConnectionStatus.Text = TextBlockNameToText("TextBlockConnectionStatus")
    End Sub
    Private Sub ComboBoxConnectionType_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBoxNetworkType.SelectionChanged
        Try
            'show DNS addresses when the app is not locked
            If Not mainWindowObject.AppLocked Then
                Dim PrimaryDNSEncrypted = "10.0.4.1"
                Dim SecondaryDNSEncrypted = "10.0.4.1"
                TextBlockPrimaryDNSNameBypassSancField.Text = PrimaryDNSEncrypted
                TextBlockPrimaryDNSNameConsoleField.Text = PrimaryDNSEncrypted
                TextBlockPrimaryDNSNameConsoleMode1Field.Text = PrimaryDNSEncrypted
                TextBlockSecondaryDNSNameBothField.Text = SecondaryDNSEncrypted
                TextBlockSecondaryDNSNameConsoleField.Text = SecondaryDNSEncrypted
                TextBlockSecondaryDNSNameConsoleMode1Field.Text = SecondaryDNSEncrypted
            End If
        Catch nullExcept As NullReferenceException
        End Try
    End Sub
    Private Sub GridNetworkType_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles GridNetworkType.MouseDown
        ' IsChecked is a nullable Boolean. An indeterminate (Nothing) state counts as False here,
        ' so no message is shown.
        If ToggleButtonConsole.IsChecked Then
            TextBlockMessage.Text = ".را خاموش کنید «PS/Xbox برای تغییر شبکه اتصال باید «فعال سازی در"
            GridConnectionStatus.Visibility = Visibility.Collapsed
            GridMessage.Visibility = Visibility.Visible
            DialogHostConnectionStatus.IsOpen = True
        End If
    End Sub
    ''' <summary>
    ''' BaseDirectory is joined directly to the name and extension. For example, "C:\App\" &amp;
    ''' "acct" &amp; ".cfg" gives "C:\App\acct.cfg". It throws FileNotFoundException when the file
    ''' does not exist, and the Turbo Mode handlers rely on that.
    ''' </summary>
    Public Function GetAppPath(appProcessName As String, fileExtenstion As String) As String

        Dim SettingFileName = AppDomain.CurrentDomain.BaseDirectory & appProcessName & fileExtenstion
        If File.Exists(SettingFileName) Then
            Return SettingFileName
        Else
            Throw New FileNotFoundException(
        message:=GlobalVariables.errorDic(Utilities.SoftErrorType.AppExecutableNotFound) & "  " & SettingFileName)
        End If
    End Function
End Class
