' Code-behind for a WPF control that keeps a connection client behind a passphrase, collects
' account credentials, and runs the connect and console-sharing flows. All prompts, errors, guides
' and progress views are grids inside one MaterialDesign DialogHost, and ShowDialogGrid switches
' between them by showing one and collapsing the rest. Every handler reads settings through
' mainWindowObject.pingReductionEngine, so ImportEngine must run first. Slow work (connect
' polling, sharing steps, the button freeze) runs on worker threads and returns to the UI through
' Dispatcher.Invoke. The lock state is kept in three places that the lock and unlock paths update
' together: mainWindowObject.AppLocked, the app.lock file and appLockPassphrase.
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

    ''' <summary>
    ''' WithEvents is what lets the Handles clauses below attach to these elements.
    ''' DialogHostConnectionStatus is the one dialog whose content grids every other method swaps.
    ''' </summary>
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
        ' In VB, comparing a String to "" is also True when it is Nothing, and OrElse then skips
        ' .Length, so a null passphrase is rejected here instead of throwing. For example, "abc"
        ' (3 characters) stops here with the hint, while "abcd" goes on to the decryption attempt.
        If (passphrase = "" OrElse passphrase.Length < 4) Then
            Dim message As String = TextBlockNameToText("TextBlockEnterApplication")
            message += ControlChars.CrLf + ControlChars.CrLf + "لطفا رمز عبور را به درستی وارد کنید"
            message += ControlChars.CrLf + "(حداقل 4 حرف/عدد)"
            TextBlockEnterApplication.Text = message
            Return
        End If
        'try to unlock requested passhrase to see if content is json 
        Try
            ' This call is the passphrase test. It throws WrongAppPassphrase when the passphrase
            ' does not open the settings, so every assignment after it runs only from settings
            ' that loaded. Any other exception type leaves this method uncaught, and AppUnlocked
            ' keeps its previous value.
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
            ' The saved credentials and the remember flag are copied into the fields.
            ' KeepAccountFields later copies them back, so the fields and the setting stay in
            ' sync.
            PasswordBoxConnectingPassword.Password = mainWindowObject.pingReductionEngine.configuredAccountSetting.accountPassword
            'set remember me (default = true)
            CheckBoxRememberMe.IsChecked = mainWindowObject.pingReductionEngine.configuredAccountSetting.rememberUserPass
            'set proxy server setting
            mainWindowObject.transitionerSlideSettingWindow.TextBoxProxyAddress.Text = mainWindowObject.pingReductionEngine.configuredProxySetting.serverAddress
            mainWindowObject.transitionerSlideSettingWindow.TextBoxProxyPort.Text = mainWindowObject.pingReductionEngine.configuredProxySetting.serverPort
            mainWindowObject.transitionerSlideSettingWindow.CheckBoxProxyHasUserPass.IsChecked = mainWindowObject.pingReductionEngine.configuredProxySetting.hasUserPass
            mainWindowObject.transitionerSlideSettingWindow.TextBoxProxyUsername.Text = mainWindowObject.pingReductionEngine.configuredProxySetting.username
            mainWindowObject.transitionerSlideSettingWindow.PasswordBoxProxyPassword.Password = mainWindowObject.pingReductionEngine.configuredProxySetting.password
            ' The use-proxy checkbox comes from the stored proxy type rather than from a flag of
            ' its own: any type other than NO_PROXY checks it.
            mainWindowObject.transitionerSlideSettingWindow.CheckBoxUseProxy.IsChecked = (mainWindowObject.pingReductionEngine.configuredProxySetting.type <> ProxySettingType.NO_PROXY)
            'set /show username and password fields
            DialogHostConnectionStatus.IsOpen = False
            ' The dialog is closed before the grids are swapped. The next time it opens, it shows
            ' the connection status grid, not the passphrase grid.
            GridEnterApplication.Visibility = Visibility.Collapsed
            GridConnectionStatus.Visibility = Visibility.Visible
            TextBoxConnectingUsename.Focus()
            'app lock settings
            If mainWindowObject.AppLocked Then
                ' In a locked app, the credential fields and the remember checkbox are hidden.
                ' OpenApplication then also hides the region, console and stream options through
                ' HideLockedOptions.
                TextBlockConnectingUsename.Visibility = Visibility.Collapsed
                TextBoxConnectingUsename.Visibility = Visibility.Collapsed
                TextBlockConnectingPassword.Visibility = Visibility.Collapsed
                PasswordBoxConnectingPassword.Visibility = Visibility.Collapsed
                CheckBoxRememberMe.Visibility = Visibility.Collapsed
                ' The flag is written again in both branches and the lock icon is set to match.
                ' After this block, the icon and AppLocked always agree.
                mainWindowObject.AppLocked = True
                IconPackLock.Kind = MaterialDesignThemes.Wpf.PackIconKind.Lock
            Else
                TextBlockConnectingUsename.Visibility = Visibility.Visible
                TextBoxConnectingUsename.Visibility = Visibility.Visible
                TextBlockConnectingPassword.Visibility = Visibility.Visible
                PasswordBoxConnectingPassword.Visibility = Visibility.Visible
                CheckBoxRememberMe.Visibility = Visibility.Visible
                mainWindowObject.AppLocked = False
                IconPackLock.Kind = MaterialDesignThemes.Wpf.PackIconKind.LockOpenOutline
            End If
            ' These two are set last, so they change only when every step above succeeded.
            ' OpenApplication reads AppUnlocked right after this call to decide between entering
            ' the app and showing the passphrase grid again.
            AppUnlocked = True
            appLockPassphrase = passphrase
        Catch wrongPass As WrongAppPassphrase
            'wrong passphrase for app data json file
            Dim message As String = TextBlockNameToText("TextBlockEnterApplication")
            ' The error is appended to the base text, which was read again at the top of the
            ' method. Repeated failures therefore replace the message rather than stacking copies
            ' of it.
            message += ControlChars.CrLf + ControlChars.CrLf + "رمز عبور نادرست وارد شده است"
            message += ControlChars.CrLf + "لطفا مجدد تلاش کنید"
            TextBlockEnterApplication.Text = message
            'freeze input buttons for a while
            ' create a thread, and put the freeze/unfreeze logic there
            Dim t As New Thread(
                New ThreadStart(
    Sub()
        ' WPF controls may only be touched on the UI thread, so the worker hands each change to
        ' the Dispatcher. The 1500 ms sleep runs on the worker, so the window stays responsive
        ' while the enter button is disabled, which slows repeated guesses.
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
            ' The thread is started and not awaited. The method returns at once while the worker
            ' re-enables the button about 1.5 seconds later.
            t.Start()
        End Try
    End Sub
    ''' <summary>
    ''' This uses the same length rule and passphrase test as EnterApplication. A correct passphrase
    ''' stops the client process and then ends this program with exit code 0. A wrong one only shows
    ''' the error and briefly disables the exit button.
    ''' </summary>
    Private Sub ExitApplication(passphrase As String)
        'show error when npassphrese is not set correctly
        TextBlockExitApplication.Text = TextBlockNameToText("TextBlockExitApplication")
        If (passphrase = "" OrElse passphrase.Length < 4) Then
            Dim message As String = TextBlockNameToText("TextBlockExitApplication")
            message += ControlChars.CrLf + ControlChars.CrLf + "لطفا رمز عبور را به درستی وارد کنید"
            message += ControlChars.CrLf + "(حداقل 4 حرف/عدد)"
            TextBlockExitApplication.Text = message
            Return
        End If
        'read json config to verify the passphrase
        Try
            ' ReadSettings serves here only as proof of the passphrase. Its success is the sole
            ' condition for reaching the process shutdown below.
            mainWindowObject.pingReductionEngine.ReadSettings(passphrase, True)
            Try
                'try to exit the app process
                mainWindowObject.pingReductionEngine.ExitAppProcess(True)
            Catch ex As NullReferenceException
                ' A NullReferenceException from ExitAppProcess is logged under the
                ' executable-not-found text. Execution then falls through, so Environment.Exit
                ' still runs.
                mainWindowObject.pingReductionEngine.Log(GlobalVariables.errorDic(Utilities.SoftErrorType.AppExecutableNotFound) & " | " & ex.ToString)
            End Try
            'exit program
            Environment.Exit(0)
        Catch wrongPass As WrongAppPassphrase
            'wrong passphrase for app data json file
            Dim message As String = TextBlockNameToText("TextBlockExitApplication")
            message += ControlChars.CrLf + ControlChars.CrLf + "رمز عبور نادرست وارد شده است"
            message += ControlChars.CrLf + "لطفا مجدد تلاش کنید"
            TextBlockExitApplication.Text = message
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
    ''' The file app.lock in the base directory receives the value 1278. The engine passphrase and
    ''' the saved settings switch to the fixed default, and every option that HideLockedOptions
    ''' collapses is shown again. The steps after the loop run whether or not the write succeeded.
    ''' </summary>
    Private Sub UnlockApplication()
        Dim AppLockFilePath As String
        AppLockFilePath = AppDomain.CurrentDomain.BaseDirectory & Path.DirectorySeparatorChar & "app.lock"
        ' This creates the file, or empties an existing one, and releases the handle at once so
        ' the StreamWriter below can open the same path. It sits outside the Try, so an error here
        ' goes to the caller.
        File.Create(AppLockFilePath).Dispose()
        ' There are at most five attempts (0 to 4). Only access-denied and directory-not-found
        ' errors lead to another attempt, each after 200 ms. A successful write or any other error
        ' leaves the loop after its message.
        For attempt As Integer = 0 To 4
            Try
                'write in to file
                Using writer As New StreamWriter(AppLockFilePath, False)
                    ' Append is False, so the file holds only this value followed by a line break.
                    ' The lock path writes "1" instead.
                    writer.WriteLine("1278")
                End Using
                Exit For
                'catch all possible errors
            Catch ex As Exception
                ' Or evaluates both TypeOf tests, which is harmless here. A persistent denial
                ' logs, shows the message box and waits on every pass, so the user may see the box
                ' up to five times.
                If TypeOf ex Is UnauthorizedAccessException Or TypeOf ex Is System.Security.SecurityException Then
                    'access denied
                    mainWindowObject.pingReductionEngine.Log(GlobalVariables.errorDic(Utilities.SoftErrorType.AppSettingWriteAccessDenied) & " | " & ex.ToString)
                    MsgBox(GlobalVariablesFa.errorDic(Utilities.SoftErrorType.AppSettingWriteAccessDenied), MsgBoxStyle.Critical, "خطا")
                    Thread.Sleep(200)

                ElseIf TypeOf ex Is DirectoryNotFoundException Then
                    'try to create a new directory
                    mainWindowObject.pingReductionEngine.Log(GlobalVariables.errorDic(Utilities.SoftErrorType.UnlockAppDirectoryNotFound) & " | " & ex.ToString)
                    ' The base directory is created before the next attempt. Only this branch and
                    ' the access-denied branch leave the loop running.
                    Directory.CreateDirectory(AppDomain.CurrentDomain.BaseDirectory & Path.DirectorySeparatorChar)
                    Thread.Sleep(200)

                ElseIf TypeOf ex Is PathTooLongException Then
                    ' The path-too-long, IO, argument and unknown branches each log, show one
                    ' message box and end the loop. Each of these failures is reported once.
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
        ' The engine passphrase, the saved settings file and appLockPassphrase all move to the
        ' same default value. A later lock or unlock then starts from a consistent passphrase.
        mainWindowObject.pingReductionEngine.SaveSettings("DEFAULT_APP_PASSPHRASE")
        appLockPassphrase = "DEFAULT_APP_PASSPHRASE"

        'set ui ledger
        TextBlockRegionChange.Visibility = Visibility.Visible
        ' This sets the same thirteen elements that HideLockedOptions collapses back to visible.
        ' Locking and unlocking therefore toggle exactly the same set.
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
    ''' Turning turbo on writes "bool NoUdpAcceleration false" into the account's .cfg file and
    ''' shows the turbo badge on the session status slide. OpenApplication sets this toggle from the
    ''' same file, so a state change there also raises this handler and writes back the value the
    ''' file already holds.
    ''' </summary>
    Private Sub ToggleButtonTurboMode_Checked(sender As Object, e As RoutedEventArgs) Handles ToggleButtonTurboMode.Checked
        'notify vpn engine to enable TurboMode setting
        Try
            ' GetAppPath throws FileNotFoundException when the .cfg file does not exist. The Catch
            ' at the end turns that into the message grid. Other IO errors are not caught here.
            Dim SettingFileName = GetAppPath(mainWindowObject.pingReductionEngine.configuredAccountSetting.settingName, ".cfg")

            Dim SettingFileInfo As FileInfo = New FileInfo(SettingFileName)
            ' A read-only file would make the StreamWriter below fail, so the attribute is cleared
            ' first. FileAttributes.Normal also removes any other attributes the file had.
            If SettingFileInfo.IsReadOnly Then File.SetAttributes(SettingFileName, FileAttributes.Normal)
            Dim FileContent As String = ""
            ' The whole file is read and the reader is closed before the same path is reopened for
            ' writing. The rewrite then works from a full copy in memory.
            Using sr As StreamReader = New StreamReader(SettingFileName)
                FileContent = sr.ReadToEnd()
            End Using
            ' \s matches exactly one whitespace character. "bool  NoUdpAcceleration true" with two
            ' spaces does not match and falls to the log branch.
            Dim TurboPattern = "bool\sNoUdpAcceleration\s(false|true)"
            ' Because the match ignores case, "Bool NoUdpAcceleration TRUE" is found. The
            ' replacement then rewrites it to the lowercase form with single spaces.
            If Regex.IsMatch(FileContent, TurboPattern, RegexOptions.IgnoreCase) Then
                FileContent = Regex.Replace(FileContent, TurboPattern, "bool NoUdpAcceleration false", RegexOptions.IgnoreCase)
                ' StreamWriter with only a path overwrites the file, so the new content fully
                ' replaces the old.
                Using sw As StreamWriter = New StreamWriter(SettingFileName)
                    sw.Write(FileContent)
                End Using
            Else
                ' Pattern not present in the cfg file — warn this toggle click had no real effect on the setting file
                mainWindowObject.pingReductionEngine.Log("Turbo Mode: NoUdpAcceleration pattern not found in " & SettingFileName & " — toggle click had no effect on the setting file")
            End If
            'show turbo mode enabled badge
            mainWindowObject.transitionerSlideSessionStatus.TextBlockTurboStatus.Visibility = Visibility.Visible
            ' The badge is shown even when the pattern was missing and the file was left
            ' unchanged. Only a missing file keeps it hidden.
            mainWindowObject.transitionerSlideSessionStatus.CardTurboStatus.Visibility = Visibility.Visible
            mainWindowObject.transitionerSlideSessionStatus.TextBlockTurboStatusInfo.Visibility = Visibility.Visible
        Catch ex As FileNotFoundException
            ' On a missing file, the message grid replaces the status grid. The engine log gets
            ' the English text and the user sees the Persian text for the same error key.
            DialogHostConnectionStatus.IsOpen = False
            GridConnectionStatus.Visibility = Visibility.Collapsed
            GridMessage.Visibility = Visibility.Visible
            Dim ErrorString As String = GlobalVariables.errorDic(Utilities.SoftErrorType.EnableServerSideTurboModeOnVpnEngineFail)
            mainWindowObject.pingReductionEngine.Log(ErrorString & " | Sharing proceudre returned False")
            TextBlockMessage.Text = GlobalVariablesFa.errorDic(Utilities.SoftErrorType.EnableServerSideTurboModeOnVpnEngineFail)
            DialogHostConnectionStatus.IsOpen = True
        End Try
    End Sub

    ''' <summary>
    ''' This is the mirror of the Checked handler. It writes "bool NoUdpAcceleration true" and hides
    ''' the turbo badge. Its regex rules and its missing-file path are the same.
    ''' </summary>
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
            Dim TurboPattern = "bool\sNoUdpAcceleration\s(false|true)"
            If Regex.IsMatch(FileContent, TurboPattern, RegexOptions.IgnoreCase) Then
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
    ''' <summary>
    ''' Info guides open by swapping the status grid for their own grid in the shared dialog. Their
    ''' Exit handlers swap back and restore the status text.
    ''' </summary>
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
        TextBlockConnectionStatus.Text = TextBlockNameToText("TextBlockConnectionStatus")
    End Sub
    ''' <summary>
    ''' Process.Start with a web address opens it through the shell. Any failure is swallowed, and
    ''' Finally always restores the cursor that was overridden for the launch.
    ''' </summary>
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
    ''' <summary>
    ''' The six DNS fields are filled only while the app is unlocked. mainWindowObject is Nothing
    ''' until ImportEngine runs, so a selection change before that raises a NullReferenceException,
    ''' which this Catch swallows.
    ''' </summary>
    Private Sub ComboBoxNetworkType_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBoxNetworkType.SelectionChanged
        Try
            'show DNS addresses when the app is not locked
            If Not mainWindowObject.AppLocked Then
                ' The primary and secondary fields all receive the same literal value.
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
    ''' <summary>
    ''' While the console toggle is on, clicking the network type area does not change anything. It
    ''' shows a message telling the user to switch the console option off first.
    ''' </summary>
    Private Sub GridNetworkType_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles GridNetworkType.MouseDown
        If ToggleButtonConsole.IsChecked Then
            TextBlockMessage.Text = ".را خاموش کنید «PS/Xbox برای تغییر شبکه اتصال باید «فعال سازی در"
            GridConnectionStatus.Visibility = Visibility.Collapsed
            GridMessage.Visibility = Visibility.Visible
            DialogHostConnectionStatus.IsOpen = True
        End If
    End Sub
    ''' <summary>
    ''' The path is the base directory plus the name plus the extension, with no separator inserted
    ''' in between. For example, settingName "acc" and ".cfg" give BaseDirectory &amp; "acc.cfg".
    ''' The turbo handlers and OpenApplication depend on the FileNotFoundException thrown for a
    ''' missing file.
    ''' </summary>
    Public Function GetAppPath(fileName As String, fileExtension As String) As String

        Dim SettingFileName = AppDomain.CurrentDomain.BaseDirectory & fileName & fileExtension
        If File.Exists(SettingFileName) Then
            Return SettingFileName
        Else
            Throw New FileNotFoundException(
        message:=GlobalVariables.errorDic(Utilities.SoftErrorType.AppExecutableNotFound) & "  " & SettingFileName)
        End If
    End Function

    ''' <summary>
    ''' Set only by ImportEngine. Every other member reads the engine and the main window's slides
    ''' through it.
    ''' </summary>
    Private Property mainWindowObject As MainWindow
    ''' <summary>
    ''' True once a passphrase has opened the settings in this run.
    ''' </summary>
    Public Property AppUnlocked As Boolean = False
    ''' <summary>
    ''' The passphrase that last opened or saved the settings, kept by EnterApplication,
    ''' UnlockApplication and the lock button. It stays "" until one of them succeeds.
    ''' </summary>
    Public Property appLockPassphrase As String = ""
    ''' <summary>
    ''' Written by the Cancel handler on the UI thread and polled by ConnectProcedure on its worker.
    ''' ButtonConnect_Click resets it before each connect.
    ''' </summary>
    Private connectCancelled As Boolean
    ''' <summary>
    ''' The address that ButtonMessageLink opens for the current message. ShowMessage hides the
    ''' button when this is "".
    ''' </summary>
    Private messageLink As String = ""
    ''' <summary>
    ''' Only the server messages of type InAppBefore, selected in OpenApplication. They are shown
    ''' one at a time in list order.
    ''' </summary>
    Private serverMessages As New List(Of AppMessage)
    ''' <summary>
    ''' The position of the message on screen. Once it reaches serverMessages.Count,
    ''' ShowServerMessage closes the dialog.
    ''' </summary>
    Private serverMessageIndex As Integer
    ''' <summary>
    ''' Created anew by the routing-mode Select handler and reused by the later steps in order:
    ''' IsShared, RetrieveNICAfter and GetFinalNICList, Share, and UnShare when the console toggle
    ''' is turned off.
    ''' </summary>
    Private internetConnectionSharing As InternetConnectionSharing
    ''' <summary>
    ''' The adapters returned by GetFinalNICList. The NIC lists show them, and the stream list shows
    ''' them minus the one already picked.
    ''' </summary>
    Private consoleNics As New List(Of NetworkAdaptor)
    ''' <summary>
    ''' True once a share exists, either found by IsShared or made by Share. The console Unchecked
    ''' handler undoes sharing only when this is True.
    ''' </summary>
    Private consoleShared As Boolean

    ''' <summary>
    ''' Must be called before the control is used. Almost every handler dereferences
    ''' mainWindowObject.
    ''' </summary>
    Public Sub ImportEngine(ByRef mainWindowObject As MainWindow)
        Me.mainWindowObject = mainWindowObject
    End Sub

    ''' <summary>
    ''' The text the named TextBlock had in the view.
    ''' </summary>
    Public Function TextBlockNameToText(name As String) As String
        Return viewTexts(name)
    End Function

    ''' <summary>
    ''' Fills the route picker with the engine's servers and selects the one with routeId, or the
    ''' first when none has it; choosing a route sets routeId.
    ''' </summary>
    Public Sub PopulateRoutePicker(routeId As Integer)
        ComboBoxRoute.ItemsSource = mainWindowObject.pingReductionEngine.serverList
        ' FirstOrDefault returns Nothing when no server has routeId, and the next line then falls
        ' back to the first entry. Setting SelectedItem raises ComboBoxRoute_SelectionChanged,
        ' which writes the chosen id back. For example, routeId 9 with servers 2 and 5 ends with
        ' routeId 2.
        ComboBoxRoute.SelectedItem = mainWindowObject.pingReductionEngine.serverList.FirstOrDefault(Function(server) server.id = routeId)
        If ComboBoxRoute.SelectedItem Is Nothing Then ComboBoxRoute.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Clearing or replacing the item source can raise this event with no selected item. The
    ''' Nothing check keeps routeId unchanged in that case.
    ''' </summary>
    Private Sub ComboBoxRoute_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBoxRoute.SelectionChanged
        If ComboBoxRoute.SelectedItem IsNot Nothing Then
            mainWindowObject.pingReductionEngine.configuredAccountSetting.routeId = CType(ComboBoxRoute.SelectedItem, Server).id
        End If
    End Sub

    ''' <summary>
    ''' Enters the application with the passphrase. On success the lock's hidden options stay
    ''' hidden, the toggles show the settings and the admin intro (first start) or the server
    ''' messages follow; otherwise the passphrase grid shows its error.
    ''' </summary>
    Public Sub OpenApplication(passphrase As String)
        EnterApplication(passphrase)
        ' When EnterApplication failed, its error text is already set. Showing the passphrase grid
        ' again lets the user retry.
        If Not AppUnlocked Then
            ShowDialogGrid(GridEnterApplication)
            Return
        End If
        Dim setting As AccountSetting = mainWindowObject.pingReductionEngine.configuredAccountSetting
        ' EnterApplication hides only the credential fields in a locked app. This call also hides
        ' the region, console and stream options.
        If mainWindowObject.AppLocked Then HideLockedOptions()
        ToggleButtonRegionChange.IsChecked = setting.changeSystemRegion
        ToggleButtonStreamMode.IsChecked = setting.streamMode
        ' The toggle is checked unless the .cfg file holds "bool NoUdpAcceleration true". A file
        ' with "false", or with no such line, checks it. A missing .cfg file makes GetAppPath
        ' throw out of this method.
        ToggleButtonTurboMode.IsChecked = Not Regex.IsMatch(File.ReadAllText(GetAppPath(setting.settingName, ".cfg")), "bool\sNoUdpAcceleration\strue", RegexOptions.IgnoreCase)
        ' Selecting the first network type raises the selection handler when the index changes,
        ' which fills the DNS fields for an unlocked app.
        ComboBoxNetworkType.SelectedIndex = 0
        ' Both sides are lowercased, so the type matches "InAppBefore" regardless of case.
        ' Messages of any other type are left out.
        serverMessages = mainWindowObject.pingReductionEngine.appMessageList.Where(Function(message) message.type.ToLower = "InAppBefore".ToLower).ToList()
        ' The index is reset so that each successful entry starts from the first message.
        serverMessageIndex = 0
        ' On first start the admin intro comes first. Its Exit handler calls ShowServerMessage
        ' without advancing the index, so the server messages still follow from the first one.
        If mainWindowObject.pingReductionEngine.firstStart Then
            ShowDialogGrid(GridAdminTelegramIntro)
        Else
            ShowServerMessage()
        End If
    End Sub

    Public Sub ShowEnterApplication()
        TextBlockEnterApplication.Text = TextBlockNameToText("TextBlockEnterApplication")
        ShowDialogGrid(GridEnterApplication)
    End Sub

    ''' <summary>
    ''' The exit password box is cleared each time so an earlier attempt is not resubmitted.
    ''' </summary>
    Public Sub ShowExitApplication()
        TextBlockExitApplication.Text = TextBlockNameToText("TextBlockExitApplication")
        PasswordBoxExitApplication.Password = ""
        ShowDialogGrid(GridExitApplication)
    End Sub

    ''' <summary>
    ''' Shows one grid of the dialog, hides the others, and opens or closes the dialog.
    ''' </summary>
    Private Sub ShowDialogGrid(grid As Grid, Optional open As Boolean = True)
        ' DialogContent must be a Panel, and the comparison is by reference. Every child except
        ' the given grid collapses, so passing a grid that is not in the panel would leave all of
        ' them hidden.
        For Each child As UIElement In CType(DialogHostConnectionStatus.DialogContent, Panel).Children
            child.Visibility = If(child Is grid, Visibility.Visible, Visibility.Collapsed)
        Next
        ' With open False the grid is chosen but the dialog stays shut. CloseDialog uses this to
        ' prepare the status grid for the next opening.
        DialogHostConnectionStatus.IsOpen = open
    End Sub

    ''' <summary>
    ''' Closes the dialog with GridConnectionStatus as its grid again, as the info grids' Exit
    ''' handlers do.
    ''' </summary>
    Private Sub CloseDialog()
        ' The status text is restored before the grid switch because Cancel and the info guides
        ' overwrite it.
        TextBlockConnectionStatus.Text = TextBlockNameToText("TextBlockConnectionStatus")
        ShowDialogGrid(GridConnectionStatus, False)
    End Sub

    Private Sub ShowMessage(text As String, Optional link As String = "")
        TextBlockMessage.Text = text
        messageLink = link
        ' An empty link hides the link button. Resetting Confirm and OK here means a plain message
        ' never carries the console Confirm button over from an earlier prompt.
        ButtonMessageLink.Visibility = If(link = "", Visibility.Collapsed, Visibility.Visible)
        ButtonMessageConfirm.Visibility = Visibility.Collapsed
        ButtonMessageOK.Visibility = Visibility.Visible
        ShowDialogGrid(GridMessage)
    End Sub

    Private Sub ShowServerMessage()
        ' An empty list or a passed-last index closes the dialog. For example, with two messages,
        ' the second OK raises the index to 2 and ends the sequence.
        If serverMessageIndex >= serverMessages.Count Then
            CloseDialog()
            Return
        End If
        Dim message As AppMessage = serverMessages(serverMessageIndex)
        ' The title and the body are separated by one blank line.
        TextBlockServerMessage.Text = message.title & vbCrLf & vbCrLf & message.text
        ButtonServerMessageLink.Content = message.buttonTitle
        ' In VB, Nothing <> "" is False, so a missing link hides the button just as an empty one
        ' does.
        ButtonServerMessageLink.Visibility = If(message.link <> "", Visibility.Visible, Visibility.Collapsed)
        ShowDialogGrid(GridServerMessage)
    End Sub

    ''' <summary>
    ''' Opens a link through the shell. Any failure is swallowed, and the cursor is restored in
    ''' every case.
    ''' </summary>
    Private Sub OpenLink(link As String)
        Try 'Change the mouse to a Waiting cursor.
            Mouse.OverrideCursor = Cursors.AppStarting
            Process.Start(link)
        Catch ex As Exception
            ' The resource cannot be found.
        Finally 'Don't forget to restore the cursor.
            Mouse.OverrideCursor = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Each of these buttons holds its link in its Tag.
    ''' </summary>
    Private Sub LinkButton_Click(sender As Object, e As RoutedEventArgs) Handles ButtonAdminTelegramIntroVisitFaq.Click, ButtonAdminTelegramIntroVisitInstructions.Click, ButtonAdminTelegramIntroVisitArticles.Click, ButtonAdminTelegramIntroVisitAdminTelegram.Click, ButtonAdminTelegramIntroVisitChannelTelegram.Click, ButtonConnectionTypeInfoArticles.Click, ButtonInternalPingInfoArticles.Click, ButtonStreamerModeInfoArticles.Click, ButtonVisitInstructionPS.Click, ButtonVisitInstructionXbox.Click
        ' Tag is an Object and is converted to the String parameter. A button with no Tag makes
        ' Process.Start fail, and OpenLink swallows that.
        OpenLink(CType(sender, Button).Tag)
    End Sub

    Private Sub ButtonMessageLink_Click(sender As Object, e As RoutedEventArgs) Handles ButtonMessageLink.Click
        OpenLink(messageLink)
    End Sub

    Private Sub ButtonServerMessageLink_Click(sender As Object, e As RoutedEventArgs) Handles ButtonServerMessageLink.Click
        ' The link button is visible only while a message at this index is on screen, so the index
        ' points at that message.
        OpenLink(serverMessages(serverMessageIndex).link)
    End Sub

    Private Sub ButtonServerMessageOK_Click(sender As Object, e As RoutedEventArgs) Handles ButtonServerMessageOK.Click
        ' Each OK moves to the next message. ShowServerMessage closes the dialog after the last
        ' one.
        serverMessageIndex += 1
        ShowServerMessage()
    End Sub

    Private Sub ButtonAdminTelegramIntroExit_Click(sender As Object, e As RoutedEventArgs) Handles ButtonAdminTelegramIntroExit.Click
        ' The index is not advanced, so the first server message is shown after the admin intro.
        ShowServerMessage()
    End Sub

    ''' <summary>
    ''' These buttons all end their grid the same way: the dialog closes and the status grid is
    ''' ready for the next opening.
    ''' </summary>
    Private Sub DialogExit_Click(sender As Object, e As RoutedEventArgs) Handles ButtonMessageOK.Click, ButtonConnectionTypeInfoExit.Click, ButtonInternalPingInfoExit.Click, ButtonStreamerModeInfoExit.Click, ButtonLockExit.Click, ButtonUnlockExit.Click, ButtonSharingStatusOK.Click
        CloseDialog()
    End Sub

    ''' <summary>
    ''' A locked app that was not entered yet goes back to the passphrase, not into the app.
    ''' </summary>
    Private Sub ButtonExitApplicationExit_Click(sender As Object, e As RoutedEventArgs) Handles ButtonExitApplicationExit.Click
        If AppUnlocked Then CloseDialog() Else ShowEnterApplication()
    End Sub

    Private Sub ButtonHelpConnectionType_Click(sender As Object, e As RoutedEventArgs) Handles ButtonHelpConnectionType.Click
        ShowDialogGrid(GridConnectionTypeInfo)
    End Sub

    Private Sub ButtonHelpInternalPing_Click(sender As Object, e As RoutedEventArgs) Handles ButtonHelpInternalPing.Click
        ShowDialogGrid(GridInternalPingInfo)
    End Sub

    Private Sub ButtonHelpStreamerMode_Click(sender As Object, e As RoutedEventArgs) Handles ButtonHelpStreamerMode.Click
        ShowDialogGrid(GridStreamerModeInfo)
    End Sub

    Private Sub ButtonEnterApplication_Click(sender As Object, e As RoutedEventArgs) Handles ButtonEnterApplication.Click
        OpenApplication(PasswordBoxEnterApplication.Password)
    End Sub

    Private Sub ButtonExitApplication_Click(sender As Object, e As RoutedEventArgs) Handles ButtonExitApplication.Click
        ExitApplication(PasswordBoxExitApplication.Password)
    End Sub

    ''' <summary>
    ''' The lock icon opens the unlock grid when the app is locked and the set-lock grid otherwise.
    ''' Their password boxes are cleared first.
    ''' </summary>
    Private Sub ButtonLock_Click(sender As Object, e As RoutedEventArgs) Handles ButtonLock.Click
        If mainWindowObject.AppLocked Then
            TextBlockUnlockText.Text = TextBlockNameToText("TextBlockUnlockText")
            PasswordBoxUnlockPassword.Password = ""
            ShowDialogGrid(GridUnlock)
        Else
            TextBlockLockText.Text = TextBlockNameToText("TextBlockLockText")
            PasswordBoxLockPassword.Password = ""
            PasswordBoxLockRepeatPassword.Password = ""
            ShowDialogGrid(GridLock)
        End If
    End Sub

    ''' <summary>
    ''' The inverse of UnlockApplication: app.lock gets a value other than 1278, the settings are
    ''' saved under the new passphrase, and what UnlockApplication shows is hidden.
    ''' </summary>
    Private Sub ButtonLockSetLockPass_Click(sender As Object, e As RoutedEventArgs) Handles ButtonLockSetLockPass.Click
        Dim passphrase As String = PasswordBoxLockPassword.Password
        ' Both boxes must match and the passphrase must be at least 4 characters long. For
        ' example, "abcd" and "abce" are rejected, and so is "abc" typed twice.
        If passphrase.Length < 4 OrElse passphrase <> PasswordBoxLockRepeatPassword.Password Then
            TextBlockLockText.Text = TextBlockNameToText("TextBlockLockText") & ControlChars.CrLf & ControlChars.CrLf & "رمز عبور و تکرار آن باید یکسان و حداقل 4 حرف/عدد باشند"
            Return
        End If
        ' Copies the typed credentials into the setting first, so SaveSettings below stores them
        ' under the new passphrase.
        KeepAccountFields()
        Try
            ' Any exception in these three steps is logged and shown, and the method returns.
            ' AppLocked, the icon and appLockPassphrase then keep their unlocked values.
            File.WriteAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "app.lock"), "1")
            mainWindowObject.pingReductionEngine.SetPassphrase(passphrase)
            mainWindowObject.pingReductionEngine.SaveSettings(passphrase)
        Catch ex As Exception
            mainWindowObject.pingReductionEngine.Log(GlobalVariables.errorDic(Utilities.SoftErrorType.UnknownExceptionError) & " | " & ex.ToString)
            ShowMessage(GlobalVariablesFa.errorDic(Utilities.SoftErrorType.UnknownExceptionError))
            Return
        End Try
        ' These run only after the file and the settings were written. The in-memory lock state
        ' follows the saved state.
        appLockPassphrase = passphrase
        HideLockedOptions()
        mainWindowObject.AppLocked = True
        IconPackLock.Kind = MaterialDesignThemes.Wpf.PackIconKind.Lock
        CloseDialog()
    End Sub

    Private Sub HideLockedOptions()
        For Each element As UIElement In {TextBlockRegionChange, ToggleButtonRegionChange, ButtonHelpRegionChange, TextBlockConsole, ToggleButtonConsole, TextBlockStreamMode, ToggleButtonStreamMode, ButtonHelpStreamerMode, TextBlockConnectingUsename, TextBoxConnectingUsename, TextBlockConnectingPassword, PasswordBoxConnectingPassword, CheckBoxRememberMe}
            element.Visibility = Visibility.Collapsed
        Next
    End Sub

    Private Sub ButtonUnlockLockPass_Click(sender As Object, e As RoutedEventArgs) Handles ButtonUnlockLockPass.Click
        Try
            ' Only a WrongAppPassphrase is caught, and it keeps the unlock grid open with the
            ' error. Any other exception from ReadSettings leaves the handler.
            mainWindowObject.pingReductionEngine.ReadSettings(PasswordBoxUnlockPassword.Password, False)
        Catch wrongPass As WrongAppPassphrase
            TextBlockUnlockText.Text = TextBlockNameToText("TextBlockUnlockText") & ControlChars.CrLf & ControlChars.CrLf & "رمز عبور نادرست وارد شده است"
            Return
        End Try
        ' UnlockApplication runs only after the passphrase was accepted. It resets the passphrase
        ' to the default and shows the hidden options, and then the dialog closes.
        UnlockApplication()
        CloseDialog()
    End Sub

    Private Sub ButtonProxySettings_Click(sender As Object, e As RoutedEventArgs) Handles ButtonProxySettings.Click
        ' The proxy slide is refreshed before the transitioner moves to index 3, so it shows the
        ' current settings.
        mainWindowObject.transitionerSlideSettingWindow.RefreshProxySetting()
        mainWindowObject.TransitionerMainWindow.SelectedIndex = 3
    End Sub

    Private Sub ButtonConnect_Click(sender As Object, e As RoutedEventArgs) Handles ButtonConnect.Click
        ' Both fields are required. An empty username or password shows the text stored under key
        ' 14 and starts nothing.
        If TextBoxConnectingUsename.Text = "" OrElse PasswordBoxConnectingPassword.Password = "" Then
            ShowMessage(GlobalVariablesFa.errorDic(14))
            Return
        End If
        ' The fields are copied into the setting on the UI thread before the worker starts,
        ' because ConnectProcedure reads only the setting.
        KeepAccountFields()
        ' The flag is cleared so that a Cancel from an earlier attempt does not stop this one.
        connectCancelled = False
        CloseDialog()
        ' CloseDialog resets the status text and selects the status grid, and then the dialog
        ' opens on that grid. Its Cancel button is then available during the connect.
        ShowDialogGrid(GridConnectionStatus)
        ' The connect runs on a worker so that polling and sleeping never block the UI.
        Dim t As New Thread(AddressOf ConnectProcedure)
        t.Start()
    End Sub

    ''' <summary>
    ''' Copies the user, password and remember flag from the fields into the account setting.
    ''' </summary>
    Private Sub KeepAccountFields()
        Dim setting As AccountSetting = mainWindowObject.pingReductionEngine.configuredAccountSetting
        setting.accountUsername = TextBoxConnectingUsename.Text
        setting.accountPassword = PasswordBoxConnectingPassword.Password
        setting.rememberUserPass = CheckBoxRememberMe.IsChecked
    End Sub

    Private Sub ButtonConnectionStatusCancel_Click(sender As Object, e As RoutedEventArgs) Handles ButtonConnectionStatusCancel.Click
        ' The worker notices the flag at its next poll, at most about a second later, and then
        ' disconnects and closes the dialog.
        connectCancelled = True
        TextBlockConnectionStatus.Text = "... در حال لغو اتصال"
    End Sub

    ''' <summary>
    ''' Connects off the UI thread and waits until the session is established, then moves to the
    ''' connection status slide. Cancel disconnects instead; a client that is not running is
    ''' started and the connect retried, as DisconnectProcedure does.
    ''' </summary>
    Private Sub ConnectProcedure()
        ' The outer loop makes one pass. The only exception is when the client was not running and
        ' both of its parts then started: after a 2 second pause the connect is tried again.
        Dim engine As PingReductionEngine = mainWindowObject.pingReductionEngine
        Dim setting As AccountSetting = engine.configuredAccountSetting
        Do
            Try
                engine.ConnectAppAccount()
                ' Status is polled once a second with no timeout. Only a status containing
                ' "Connection Completed" or a Cancel ends the polling.
                Do Until connectCancelled
                    ' Each new container is built from the fresh status and the previous
                    ' container.
                    setting.sessionStatusInfo = New SessionStatusContainer(engine.GetAppAccountStatus(), setting.sessionStatusInfo)
                    If setting.sessionStatusInfo.status.Contains("Connection Completed") Then Exit Do
                    Thread.Sleep(1000)
                Loop
                ' A Cancel that arrives during polling disconnects the account that was just
                ' requested and closes the dialog without switching slides.
                If connectCancelled Then
                    engine.DisconnectAppAccount(setting.settingName, False, True)
                    Dispatcher.Invoke(Sub() CloseDialog())
                Else
                    ' The connected flag is set on the worker before the UI switches to the
                    ' connection status slide at index 1 and starts its parallel check.
                    mainWindowObject.isConnected = True
                    Dispatcher.Invoke(Sub()
                                          CloseDialog()
                                          mainWindowObject.TransitionerMainWindow.SelectedIndex = 1
                                          mainWindowObject.transitionerSlideConnnectionStatus.ParallelConnectionCheck()
                                      End Sub)
                    ' Runs on the worker thread after the UI switch has been queued and completed.
                    mainWindowObject.StartAutomaticUpdate()
                End If
            Catch ex As NotRunningException
                ' And does not short-circuit, so StartAppService is called even when
                ' StartAppProcess returns False. Only when both return True does Continue Do skip
                ' the Exit Do and retry the connect.
                If engine.StartAppProcess() And engine.StartAppService() Then
                    Thread.Sleep(2000)
                    Continue Do
                End If
                ' Reached when the client is not running and could not be started. The failure is
                ' reported under key 4.
                ConnectFailed(4, ex)
            Catch ex As FileNotFoundException
                ConnectFailed(7, ex)
            Catch ex As AccountStatusException
                ' The two account status exception types share message key 25.
                ConnectFailed(25, ex)
            Catch ex As AccountStatusNotConnectedException
                ConnectFailed(25, ex)
            Catch ex As Exception
                ConnectFailed(Utilities.SoftErrorType.UnknownExceptionError, ex)
            End Try
            ' Every path except the retry above reaches this line and ends the procedure after one
            ' pass.
            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Called from the connect worker. The English text goes to the log, and the Persian text for
    ''' the same key is shown through the Dispatcher because the UI can only be touched there.
    ''' </summary>
    Private Sub ConnectFailed(errorKey As Integer, ex As Exception)
        mainWindowObject.pingReductionEngine.Log(GlobalVariables.errorDic(errorKey) & " | " & ex.ToString)
        Dispatcher.Invoke(Sub() ShowMessage(GlobalVariablesFa.errorDic(errorKey)))
    End Sub

    Private Sub ToggleButtonRegionChange_Checked(sender As Object, e As RoutedEventArgs) Handles ToggleButtonRegionChange.Checked, ToggleButtonRegionChange.Unchecked
        ' One handler serves both Checked and Unchecked, so the setting always follows the
        ' toggle's current state.
        mainWindowObject.pingReductionEngine.configuredAccountSetting.changeSystemRegion = ToggleButtonRegionChange.IsChecked
    End Sub

    ''' <summary>
    ''' The toggle shows that a routing mode was chosen for the console; unchecking it clears that
    ''' choice.
    ''' </summary>
    Private Sub ToggleButtonStreamMode_Unchecked(sender As Object, e As RoutedEventArgs) Handles ToggleButtonStreamMode.Unchecked
        Dim setting As AccountSetting = mainWindowObject.pingReductionEngine.configuredAccountSetting
        ' Routing mode 0 together with the cleared adapter ids removes any previous console
        ' routing choice.
        setting.routingMode = 0
        setting.streamMode = False
        setting.routingGateWayNicMode1Id = ""
        setting.routingGateWayNicMode2GaldeNiaId = ""
        setting.routingGateWayNicMode2StreamId = ""
    End Sub

    Private Sub ToggleButtonConsole_Checked(sender As Object, e As RoutedEventArgs) Handles ToggleButtonConsole.Checked
        ' Turning the console option on only opens the routing-mode picker. Sharing happens later,
        ' after the adapters are chosen.
        ShowDialogGrid(GridRoutingGateWayMode)
    End Sub

    Private Sub ToggleButtonConsole_Unchecked(sender As Object, e As RoutedEventArgs) Handles ToggleButtonConsole.Unchecked
        ' The flag is cleared before the work starts, so a second uncheck does not unshare again.
        ' ConsoleFailed clears it before unchecking, so a failure's uncheck skips UnShare.
        If consoleShared Then
            consoleShared = False
            Dim internetNicName As String = mainWindowObject.pingReductionEngine.configuredAccountSetting.InternetNicName
            ' The adapter name is read on the UI thread before the worker starts. The worker then
            ' removes the share, runs EnableGaldeNia and closes the dialog.
            RunConsoleStep(Sub()
                               internetConnectionSharing.UnShare(internetNicName)
                               internetConnectionSharing.EnableGaldeNia()
                               Dispatcher.Invoke(Sub() CloseDialog())
                           End Sub)
        End If
    End Sub

    Private Sub ComboBoxRoutingGatewayMode_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ComboBoxRoutingGatewayMode.SelectionChanged
        ' Only the animation for the selected mode shows: index 0 shows the first and index 1 the
        ' second.
        ImageGifRoutingGatewayMode1.Visibility = If(ComboBoxRoutingGatewayMode.SelectedIndex = 0, Visibility.Visible, Visibility.Collapsed)
        ImageGifRoutingGatewayMode2.Visibility = If(ComboBoxRoutingGatewayMode.SelectedIndex = 1, Visibility.Visible, Visibility.Collapsed)
    End Sub

    Private Sub ConsoleExit_Click(sender As Object, e As RoutedEventArgs) Handles ButtonRoutingGatewayModeExit.Click, ButtonRoutingGateWayNicExitMode1.Click, ButtonRoutingGateWayNicExitMode2GaldeNia.Click, ButtonRoutingGateWayNicExitMode2Stream.Click
        ' Unchecking the toggle also raises its Unchecked handler, which removes any share that
        ' consoleShared marks as existing.
        CloseDialog()
        ToggleButtonConsole.IsChecked = False
    End Sub

    ''' <summary>
    ''' Takes the adapter list before the console is plugged in (IsShared does, and finds the
    ''' GaldeNia adapter), then asks for the console; a share that already exists is shown as done.
    ''' </summary>
    Private Sub ButtonRoutingGatewayModeSelect_Click(sender As Object, e As RoutedEventArgs) Handles ButtonRoutingGatewayModeSelect.Click
        Dim setting As AccountSetting = mainWindowObject.pingReductionEngine.configuredAccountSetting
        ' The combo index is shifted by one, so index 0 becomes routing mode 1 and index 1 becomes
        ' mode 2. Mode 0 is kept for "no routing".
        setting.routingMode = ComboBoxRoutingGatewayMode.SelectedIndex + 1
        setting.streamMode = True
        ToggleButtonStreamMode.IsChecked = True
        RunConsoleStep(Sub()
                           ' Each Select replaces the sharing object. IsShared records the
                           ' adapters as they are before the console is plugged in.
                           internetConnectionSharing = New InternetConnectionSharing()
                           consoleShared = internetConnectionSharing.IsShared()
                           Dispatcher.Invoke(Sub()
                                                 ' An existing share skips adapter selection and goes
                                                 ' straight to the success instructions.
                                                 If consoleShared Then
                                                     ShowSharingResult(True)
                                                 Else
                                                     ShowMessage("کابل شبکه کنسول را به کامپیوتر وصل کرده و کنسول را روشن کنید" & ControlChars.CrLf & "سپس «تایید» را بزنید")
                                                     ' OK is swapped for Confirm, so the user's reply
                                                     ' reaches ButtonMessageConfirm_Click instead of
                                                     ' simply closing the dialog.
                                                     ButtonMessageOK.Visibility = Visibility.Collapsed
                                                     ButtonMessageConfirm.Visibility = Visibility.Visible
                                                 End If
                                             End Sub)
                       End Sub)
    End Sub

    ''' <summary>
    ''' Confirm answers the console question: the adapters are listed again, those whose status
    ''' changed first, for the routing mode's NIC grid.
    ''' </summary>
    Private Sub ButtonMessageConfirm_Click(sender As Object, e As RoutedEventArgs) Handles ButtonMessageConfirm.Click
        ' OK and Confirm are restored at once, so later messages show the normal OK button.
        ButtonMessageConfirm.Visibility = Visibility.Collapsed
        ButtonMessageOK.Visibility = Visibility.Visible
        ' The routing mode is read on the UI thread. The worker and its Dispatcher callback only
        ' use this copy.
        Dim routingMode As Integer = mainWindowObject.pingReductionEngine.configuredAccountSetting.routingMode
        RunConsoleStep(Sub()
                           ' RetrieveNICAfter has to come before GetFinalNICList, because the
                           ' final list is built from the adapters seen after the console was
                           ' plugged in.
                           internetConnectionSharing.RetrieveNICAfter()
                           consoleNics = internetConnectionSharing.GetFinalNICList()
                           Dispatcher.Invoke(Sub()
                                                 ' Mode 1 goes to the single-adapter grid. Any other
                                                 ' mode goes to the first of the two mode-2 grids.
                                                 Dim list As ListBox = If(routingMode = 1, ListBoxRoutingGateWayNicMode1, ListBoxRoutingGateWayNicMode2GaldeNia)
                                                 list.ItemsSource = consoleNics
                                                 ' The first adapter is preselected, so Select works
                                                 ' without a click when the list is not empty.
                                                 list.SelectedIndex = 0
                                                 ShowDialogGrid(If(routingMode = 1, GridRoutingGateWayNicMode1, GridRoutingGateWayNicMode2GaldeNia))
                                             End Sub)
                       End Sub)
    End Sub

    Private Sub ButtonRoutingGateWayNicSelectMode1_Click(sender As Object, e As RoutedEventArgs) Handles ButtonRoutingGateWayNicSelectMode1.Click
        ' ChosenNic has already shown error 31 when it returns Nothing. The handler then stops
        ' without sharing.
        Dim nic As NetworkAdaptor = ChosenNic(ListBoxRoutingGateWayNicMode1)
        If nic Is Nothing Then Return
        mainWindowObject.pingReductionEngine.configuredAccountSetting.routingGateWayNicMode1Id = nic.id
        ShareConsole(nic)
    End Sub

    Private Sub ButtonRoutingGateWayNicSelectMode2GaldeNia_Click(sender As Object, e As RoutedEventArgs) Handles ButtonRoutingGateWayNicSelectMode2GaldeNia.Click
        Dim nic As NetworkAdaptor = ChosenNic(ListBoxRoutingGateWayNicMode2GaldeNia)
        If nic Is Nothing Then Return
        mainWindowObject.pingReductionEngine.configuredAccountSetting.routingGateWayNicMode2GaldeNiaId = nic.id
        ' The adapter picked as GaldeNia is removed by reference. For example, from adapters A, B
        ' and C, picking B leaves A and C for the stream choice.
        ListBoxRoutingGateWayNicMode2Stream.ItemsSource = consoleNics.Where(Function(other) other IsNot nic).ToList()
        ListBoxRoutingGateWayNicMode2Stream.SelectedIndex = 0
        ShowDialogGrid(GridRoutingGateWayNicMode2Stream)
    End Sub

    Private Sub ButtonRoutingGateWayNicSelectMode2Stream_Click(sender As Object, e As RoutedEventArgs) Handles ButtonRoutingGateWayNicSelectMode2Stream.Click
        Dim nic As NetworkAdaptor = ChosenNic(ListBoxRoutingGateWayNicMode2Stream)
        If nic Is Nothing Then Return
        mainWindowObject.pingReductionEngine.configuredAccountSetting.routingGateWayNicMode2StreamId = nic.id
        ' In mode 2 the stream adapter is only recorded. The share itself goes to the adapter
        ' selected in the GaldeNia list.
        ShareConsole(ListBoxRoutingGateWayNicMode2GaldeNia.SelectedItem)
    End Sub

    ''' <summary>
    ''' The adapter chosen in the list; Nothing, after error 31, when there is none.
    ''' </summary>
    Private Function ChosenNic(list As ListBox) As NetworkAdaptor
        ' On the UI thread, Dispatcher.Invoke runs ConsoleFailed at once. It shows the message and
        ' unchecks the console toggle before Nothing is returned.
        If list.SelectedItem Is Nothing Then ConsoleFailed(31, "", Nothing)
        Return list.SelectedItem
    End Function

    ''' <summary>
    ''' Shares the GaldeNia adapter's connection with the console's adapter.
    ''' </summary>
    Private Sub ShareConsole(nic As NetworkAdaptor)
        ' The result of Share is stored as consoleShared, and the same value decides between the
        ' success and failure views.
        RunConsoleStep(Sub()
                           consoleShared = internetConnectionSharing.Share(nic.id, nic.name)
                           Dispatcher.Invoke(Sub() ShowSharingResult(consoleShared))
                       End Sub)
    End Sub

    Private Sub ShowSharingResult(isShared As Boolean)
        ' Success shows the setup instructions, and failure shows the failure text and FAQ button.
        ' For example, with False, the instructions are hidden and the failure text is shown.
        Dim onSuccess As Visibility = If(isShared, Visibility.Visible, Visibility.Collapsed)
        Dim onFailure As Visibility = If(isShared, Visibility.Collapsed, Visibility.Visible)
        TextBlockInstruction.Visibility = onSuccess
        ButtonVisitInstructionPS.Visibility = onSuccess
        ButtonVisitInstructionXbox.Visibility = onSuccess
        ' The console IP settings appear only for a successful share in routing mode 1.
        GridConsoleIPSettingsMode1.Visibility = If(isShared AndAlso mainWindowObject.pingReductionEngine.configuredAccountSetting.routingMode = 1, Visibility.Visible, Visibility.Collapsed)
        TextBlockConsoleNetFailed.Visibility = onFailure
        ButtonVisitConsoleNetFailedFaq.Visibility = onFailure
        ShowDialogGrid(GridSharingStatusInstructions)
        ' Unchecking after a failure raises the Unchecked handler. consoleShared is already False
        ' there, so no UnShare is attempted.
        If Not isShared Then ToggleButtonConsole.IsChecked = False
    End Sub

    ''' <summary>
    ''' Runs a console sharing step off the UI thread while GridLoading shows; a sharing error ends
    ''' the step with its message.
    ''' </summary>
    Private Sub RunConsoleStep(work As Action)
        ' The loading grid is shown on the UI thread before the worker starts, so it is visible
        ' for the whole step.
        ShowDialogGrid(GridLoading)
        ' An exception left unhandled on a worker thread would end the process, so every step's
        ' errors are caught here and turned into a message.
        Dim t As New Thread(Sub()
                                Try
                                    work()
                                Catch ex As GaldeNiaDriverNotFoundException
                                    ' The missing-driver error uses key 35 and the framework error
                                    ' uses key 60 with a help link. Every other exception falls to
                                    ' key 32.
                                    ConsoleFailed(35, "", ex)
                                Catch ex As MSFrameworkCorruptException
                                    ConsoleFailed(60, "https://www.helpcenter.example/faq/console_net_fail/", ex)
                                Catch ex As Exception
                                    ConsoleFailed(32, "", ex)
                                End Try
                            End Sub)
        t.Start()
    End Sub

    Private Sub ConsoleFailed(errorKey As Integer, link As String, ex As Exception)
        ' ex may be Nothing, as when ChosenNic reports an empty list. The log then gets only the
        ' English text.
        mainWindowObject.pingReductionEngine.Log(GlobalVariables.errorDic(errorKey) & " | " & If(ex Is Nothing, "", ex.ToString))
        Dispatcher.Invoke(Sub()
                              ' The flag is cleared before the toggle is unchecked, so its
                              ' Unchecked handler does not try to undo a share that failed.
                              consoleShared = False
                              ShowMessage(GlobalVariablesFa.errorDic(errorKey), link)
                              ToggleButtonConsole.IsChecked = False
                          End Sub)
    End Sub
End Class
