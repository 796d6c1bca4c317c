' Shows the state of a live connection: it mirrors the engine's session status into window icons,
' the taskbar icon and a remaining-time text, reports parallel TCP connection progress, then pages
' through in-app messages, and manages per-address split-tunnel host routes. One DialogHost is
' shared by three panels (parallel-connection progress, in-app message and split tunnel), and each
' entry point sets their Grid visibility before opening it. ImportEngine must run before the other
' members, because almost every one reaches the engine and taskbar icon through the stored main
' window. ParallelConnectionCheck resets the progress flag, SetConnectionStatus updates the
' progress until the connection count reaches its maximum, and three seconds later the in-app
' message sequence starts. Disconnecting runs on a worker thread and deletes every route in the
' split-tunnel list; a shared helper also classifies PE files as 32- or 64-bit.
Imports GaldeNia.PingReductionEngine
Imports System.Text.RegularExpressions
Imports System.Windows
Imports System.Windows.Input
Imports MaterialDesignThemes.Wpf
Imports Hardcodet.Wpf.TaskbarNotification

Public Class ConnnectionStatusWindow
    ''' <summary>
    ''' Set only by ImportEngine; every status, disconnect and route method dereferences it, so
    ''' calling them before ImportEngine fails with a null reference.
    ''' </summary>
    Private Property mainWindowObject As MainWindow
    ''' <summary>
    ''' Messages of type InAppAfter gathered by InAppAfterMessagesRetrive; they are shown one at a
    ''' time through the shared dialog.
    ''' </summary>
    Public Property inAppAfterMessages As New List(Of AppMessage)
    ''' <summary>
    ''' Index of the next message the Ok button will show. It starts at 1 because
    ''' InAppAfterMessagesManagement has already shown item 0.
    ''' </summary>
    Public Property inAppAfterMessagesCount As Integer
    ''' <summary>
    ''' Target of the link button for the message on screen; it is cleared whenever the shown
    ''' message has no link.
    ''' </summary>
    Private Property inAppMessageLink As String = ""
    ''' <summary>
    ''' False while parallel-connection progress is still being reported. Set True when the count
    ''' reaches its maximum or the progress panel is dismissed.
    ''' </summary>
    Private Property parallelConnectionCheckDone As Boolean = False
    ''' <summary>
    ''' Keeps the retry balloon to one per retry phase. It is cleared when the status reaches
    ''' Connection Completed or the user disconnects.
    ''' </summary>
    Private Property retryShowed As Boolean = False
    Private Sub ConnnectionStatusWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        RestoreGUI()
    End Sub
    ''' <summary>
    ''' Fills the two explanatory text blocks with fixed Persian notices, built line by line with
    ''' vbCrLf. It runs on every Loaded event, so reloading the window restores them.
    ''' </summary>
    Private Sub RestoreGUI()
        Dim informationMessage As String
        informationMessage = "در صورت بروز مشکل در سرور متصل شده با استفاده از تکنولوژی "
        informationMessage = informationMessage & vbCrLf & "تغییر هوشمند سرور به سرور دیگری متصل خواهید شد"
        informationMessage = informationMessage & vbCrLf
        TextBoxNote.Text = informationMessage
        informationMessage = "از طریق گزینه اتصال مستقیم می توانید برنامه های مد نظر خود را از dorrevik استثنا کنید"
        informationMessage = informationMessage + vbCrLf + " (و به صورت مستقیم به اینترنت وصل کنید (برای مثال برنامه های استریم"
        informationMessage = informationMessage + vbCrLf + "شایان ذکر است که این روش برای تمامی برنامه ها جواب گو نیست. همچنین برای جدا سازی ترافیک"
        informationMessage = informationMessage + vbCrLf + "مقاله مربوط به «حالت استریمر» در سایت را مطالعه کنید ،OBS برنامه"

        TextBlockDirectConnection.Text = informationMessage
    End Sub
    ''' <summary>
    ''' Stores the main window, which gives access to the engine, the taskbar icon, the transitioner
    ''' slides and the silent-mode flag.
    ''' </summary>
    Public Sub ImportEngine(ByRef mainWindowObject As MainWindow)
        Me.mainWindowObject = mainWindowObject
    End Sub
    ''' <summary>
    ''' Maps the engine's current session status string to icon kinds, picks the taskbar icon, fills
    ''' the user name and remaining time, and advances the parallel-connection progress. Each call
    ''' reads the configured account setting again, so it reflects whatever the engine holds at that
    ''' moment.
    ''' </summary>
    Public Sub SetConnectionStatus()
        Dim currentAccountSetting As AccountSetting
        currentAccountSetting = mainWindowObject.pingReductionEngine.configuredAccountSetting
        TextBoxConnectedUsername.Text = currentAccountSetting.accountUsername
        ' Matching uses an unanchored regex on lower-cased text, so it works as a case-insensitive
        ' substring test. The branches are checked in order, so a status containing both
        ' "connection completed" and "retrying" takes the completed branch.
        If Regex.Match(currentAccountSetting.sessionStatusInfo.status.ToLower, "Connection Completed".ToLower).Success Then
            IconPackConnectedStatus.Kind = PackIconKind.CheckNetwork
            IconPackSmartServerChange.Kind = PackIconKind.CheckNetwork
            mainWindowObject.PhTaskbarIcon.IconSource = New System.Windows.Media.Imaging.BitmapImage(
                New Uri("pack://application:,,,/GaldeNia;component/Resources/ph-taskbar-check.ico"))
            retryShowed = False
        ElseIf Regex.Match(currentAccountSetting.sessionStatusInfo.status.ToLower, "Retrying".ToLower).Success Then
            IconPackConnectedStatus.Kind = PackIconKind.QuestionNetwork
            IconPackSmartServerChange.Kind = PackIconKind.QuestionNetwork
            mainWindowObject.PhTaskbarIcon.IconSource = New System.Windows.Media.Imaging.BitmapImage(
                New Uri("pack://application:,,,/GaldeNia;component/Resources/ph-taskbar-warning.ico"))
            ' The balloon appears only outside silent mode and only on the first retry status
            ' since the last completion or disconnect.
            If Not mainWindowObject.silentMode And Not retryShowed Then
                mainWindowObject.PhTaskbarIcon.ShowBalloonTip(
                    "dorrevik",
                    "... در حال تلاش مجدد",
                    BalloonIcon.Info
                )
                retryShowed = True
            End If
        ElseIf Regex.Match(currentAccountSetting.sessionStatusInfo.status.ToLower, "Connection to VPN Server Started".ToLower).Success Then
            IconPackConnectedStatus.Kind = PackIconKind.QuestionNetwork
            IconPackSmartServerChange.Kind = PackIconKind.QuestionNetwork
            mainWindowObject.PhTaskbarIcon.IconSource = New System.Windows.Media.Imaging.BitmapImage(
                New Uri("pack://application:,,,/GaldeNia;component/Resources/ph-taskbar-warning.ico"))
        Else
            IconPackConnectedStatus.Kind = PackIconKind.CloseNetwork
            IconPackSmartServerChange.Kind = PackIconKind.CloseNetwork
            mainWindowObject.PhTaskbarIcon.IconSource = New System.Windows.Media.Imaging.BitmapImage(
                New Uri("pack://application:,,,/GaldeNia;component/Resources/ph-taskbar-warning.ico"))
        End If

        ' The remaining time is the expiration date minus the current UTC time, shown as days,
        ' hours and minutes. For example, 2 days 5 hours 7 minutes renders as "2 روز, 05 ساعت, 07
        ' دقیقه".
        If currentAccountSetting.expirationDateSet Then
            TextBoxRemainingCredit.Text = currentAccountSetting.expirationDate.Subtract(DateTime.UtcNow).ToString("d' روز, 'hh' ساعت, 'mm' دقیقه'")
        Else
            ' With no expiration date set, the field shows -1.
            TextBoxRemainingCredit.Text = -1
        End If

        ' Progress is tracked only until parallelConnectionCheckDone turns True;
        ' ParallelConnectionCheck sets it back to False.
        If Not parallelConnectionCheckDone Then
            ' Any exception while building or showing the progress is swallowed, so the next call
            ' simply tries again.
            Try
                ' The message ends with a "current / maximum" counter built from the text form of
                ' the connection count, e.g. "3 / 8".
                Dim Message As String = "... در حال ایجاد کانکشن های موازی به سرور انتخاب شده" & vbCrLf &
                                        "کانکشن های موازی فقط و فقط به یک سرور ایجاد می گردد که باعث" & vbCrLf &
                                        "افزایش پایداری اتصال و افزایش سرعت می گردد" & vbCrLf &
                                        "... منتظر باشید" & vbCrLf &
                                        currentAccountSetting.sessionStatusInfo.tcpConnectionsNumbers &
                                        " / " &
                                        currentAccountSetting.maxNumberOfTcpConnections
                TextBlockParallelConnectionStatus.Text = Message
                ButtonParallelConnectionStatusOk.Content = "پیام را مخفی کن"
                ButtonParallelConnectionStatusOk.Visibility = Visibility.Visible
                ' The comparison uses the integer form of the count. Once it reaches or passes the
                ' maximum (e.g. 8 of 8), the panel is collapsed and the flag is set so later calls
                ' stop touching it.
                If currentAccountSetting.sessionStatusInfo.tcpConnectionsNumbersAsInteger >= currentAccountSetting.maxNumberOfTcpConnections Then
                    Message = "کانکشن های موازی ایجاد شد" & vbCrLf &
                               currentAccountSetting.sessionStatusInfo.tcpConnectionsNumbers &
                               " / " &
                               currentAccountSetting.maxNumberOfTcpConnections
                    TextBlockParallelConnectionStatus.Text = Message
                    ButtonParallelConnectionStatusOk.Content = "خب"
                    ButtonParallelConnectionStatusOk.Visibility = Visibility.Collapsed
                    CardParallelConnectionStatus.Visibility = Visibility.Collapsed
                    parallelConnectionCheckDone = True
                    ' A background thread waits 3 seconds and then runs the panel's Ok handler on
                    ' the UI thread through Dispatcher.Invoke. That closes the dialog and starts
                    ' the in-app message sequence without user input.
                    Dim t As New System.Threading.Thread(Sub()
                                                             System.Threading.Thread.Sleep(3000)
                                                             Dispatcher.Invoke(Sub()
                                                                                   ButtonParallelConnectionStatusOk_Click()
                                                                               End Sub)
                                                         End Sub)
                    t.Start()
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Switches the main window's transitioner to slide index 2.
    ''' </summary>
    Private Sub ButtonSessionDetails_Click(sender As Object, e As RoutedEventArgs) Handles ButtonSessionDetails.Click
        mainWindowObject.TransitionerMainWindow.SelectedIndex = 2
    End Sub
    ''' <summary>
    ''' Disables the action buttons and shows a wait caption, then disconnects on a worker thread so
    ''' the UI stays responsive. DisconnectProcedure re-enables the buttons when it finishes
    ''' successfully.
    ''' </summary>
    Public Sub ButtonDisconnect_Click(sender As Object, e As RoutedEventArgs) Handles ButtonDisconnect.Click
        retryShowed = False
        ButtonDisconnect.IsEnabled = False
        ButtonSessionDetails.IsEnabled = False
        ButtonSplitTunnel.IsEnabled = False
        ButtonDisconnect.Content = "لطفا صبر کنید"
        Dim t As New System.Threading.Thread(Sub()
                                                 DisconnectProcedure()
                                                 ' When the account usage description is "-", a
                                                 ' message box is shown and the whole main window is
                                                 ' closed after disconnecting. Both happen on the UI
                                                 ' thread.
                                                 If mainWindowObject.pingReductionEngine.configuredAccountSetting.accountUsageDescription = "-" Then
                                                     Dispatcher.Invoke(Sub()
                                                                           MsgBox("با توجه به اینکه کانکشن هوشمند از اول فرآیند اتصال در حال اجرا نبوده، بسته خواهد شد. لطفا کانکشن هوشمند را مجدد اجرا کنید", MsgBoxStyle.Information, "خروج از کانکشن هوشمند")
                                                                           mainWindowObject.Close()
                                                                       End Sub)
                                                 End If
                                             End Sub)
        t.Start()
    End Sub
    ''' <summary>
    ''' Stops the automatic update only when the user asked for the disconnect. It then disconnects
    ''' the account, exits the engine process, deletes split-tunnel routes, resets the UI and clears
    ''' isConnected. The loop repeats the whole sequence only after the recoveries in the Catch
    ''' blocks.
    ''' </summary>
    Public Sub DisconnectProcedure(Optional userRequest As Boolean = True)
        Do
            Try
                If userRequest Then mainWindowObject.StopAutomaticUpdate()
                ' Disconnects the account named by the configured setting's settingName; the two
                ' Boolean flags are passed as fixed values.
                mainWindowObject.pingReductionEngine.DisconnectAppAccount(mainWindowObject.pingReductionEngine.configuredAccountSetting.settingName, False, True)
                mainWindowObject.pingReductionEngine.ExitAppProcess(True)
                ' Each route is removed with the same host mask it was added with, so no
                ' split-tunnel route outlives the session. The list is read on the UI thread.
                For Each route As String In Dispatcher.Invoke(Function() ListBoxSplitTunnelNetworks.Items.Cast(Of String).ToList())
                    mainWindowObject.pingReductionEngine.ShellProcessStart("route", "DELETE " & route & " MASK 255.255.255.255", True)
                Next
                ' All control updates are marshalled to the UI thread, because this method runs on
                ' a worker thread when started from the Disconnect button.
                Dispatcher.Invoke(Sub()
                                      ListBoxSplitTunnelNetworks.Items.Clear()
                                      mainWindowObject.TransitionerMainWindow.SelectedIndex = 0
                                      mainWindowObject.PhTaskbarIcon.IconSource = New System.Windows.Media.Imaging.BitmapImage(
                                          New Uri("pack://application:,,,/GaldeNia;component/Resources/ph-taskbar-cross.ico"))
                                      If Not mainWindowObject.silentMode Then
                                          mainWindowObject.PhTaskbarIcon.ShowBalloonTip(
                                              "dorrevik",
                                              ".اشتراک قطع شد",
                                              BalloonIcon.Info
                                          )
                                      End If
                                      ButtonDisconnect.Content = "قطع اتصال"
                                      ButtonDisconnect.IsEnabled = True
                                      ButtonSessionDetails.IsEnabled = True
                                      ButtonSplitTunnel.IsEnabled = True
                                      ' If the app is locked and has not been unlocked, the
                                      ' connecting slide's lock dialog is reopened on its
                                      ' enter-application grid with the password box cleared, so
                                      ' the user must unlock again.
                                      If mainWindowObject.AppLocked And Not mainWindowObject.transitionerSlideConnectingWindow.AppUnlocked Then
                                          mainWindowObject.transitionerSlideConnectingWindow.DialogHostConnectionStatus.IsOpen = False
                                          mainWindowObject.transitionerSlideConnectingWindow.TextBlockEnterApplication.Text = mainWindowObject.transitionerSlideConnectingWindow.TextBlockNameToText("TextBlockEnterApplication")
                                          mainWindowObject.transitionerSlideConnectingWindow.GridEnterApplication.Visibility = Visibility.Visible
                                          mainWindowObject.transitionerSlideConnectingWindow.PasswordBoxExitApplication.Password = ""
                                          mainWindowObject.transitionerSlideConnectingWindow.GridConnectionStatus.Visibility = Visibility.Collapsed
                                          mainWindowObject.transitionerSlideConnectingWindow.DialogHostConnectionStatus.IsOpen = True
                                      End If
                                  End Sub)
                ' isConnected is cleared only after the UI reset succeeds; an exception thrown
                ' earlier leaves it unchanged.
                mainWindowObject.isConnected = False
            Catch ex As NotRunningException
                ' If the engine reports that its process is not running, both the process and the
                ' service are started; VB And evaluates both calls even when the first fails. If
                ' both succeed, the loop waits 2 seconds and repeats the full disconnect;
                ' otherwise it gives up.
                If mainWindowObject.pingReductionEngine.StartAppProcess() And mainWindowObject.pingReductionEngine.StartAppService() Then
                    System.Threading.Thread.Sleep(2000)
                    Continue Do
                Else
                    Exit Do
                End If
            Catch ex As NullReferenceException
                ' A null reference is logged with the AppExecutableNotFound entry of errorDic plus
                ' the exception text. The disconnect is then retried after 10 ms, as often as the
                ' exception recurs.
                mainWindowObject.pingReductionEngine.Log(errorDic(Utilities.SoftErrorType.AppExecutableNotFound) & " | " & ex.ToString)
                System.Threading.Thread.Sleep(10)
                Continue Do
            End Try
            ' Reached only after the full sequence succeeds, so a normal disconnect runs the loop
            ' body once.
            Exit Do
        Loop
    End Sub

    ''' <summary>
    ''' Rebuilds the message list from scratch by comparing each engine message's type with
    ''' "InAppAfter" case-insensitively, so calling it again does not duplicate entries.
    ''' </summary>
    Public Sub InAppAfterMessagesRetrive()
        inAppAfterMessages.Clear()
        For Each message In mainWindowObject.pingReductionEngine.appMessageList
            If message.type.ToLower = "InAppAfter".ToLower Then inAppAfterMessages.Add(message)
        Next
        ' For one fixed username and password pair, an extra message is added, time-stamped with
        ' the current time converted to a named system time zone. It is appended after the
        ' engine's messages, so it is shown last.
        If mainWindowObject.pingReductionEngine.configuredAccountSetting.accountUsername = "test" And
            mainWindowObject.pingReductionEngine.configuredAccountSetting.accountPassword = "test" Then
            Dim currentDate = TimeZoneInfo.ConvertTimeBySystemTimeZoneId(Now(), "Iran Standard Time")
            Dim testAccountMessage = New AppMessage(currentDate, "اشتراک تست", ".اشتراک تست بعد از ۱۰ دقیقه قطع خواهد شد", "inappafter", "", "")
            inAppAfterMessages.Add(testAccountMessage)
        End If
        ' Reset to 1 instead of 0, because InAppAfterMessagesManagement displays item 0 itself.
        ' With 3 messages, the Ok clicks show items 1 and 2, and the third click closes the
        ' dialog.
        inAppAfterMessagesCount = 1
    End Sub
    ''' <summary>
    ''' Shows the first collected message in the shared dialog, hiding the progress panel. With an
    ''' empty list nothing changes and the dialog stays as it was.
    ''' </summary>
    Public Sub InAppAfterMessagesManagement()
        If inAppAfterMessages.Count > 0 Then
            TextBlockInAppAfterMessage.Text = inAppAfterMessages.Item(0).text
            ButtonInAppAfterMessageOk.IsEnabled = True
            ' The link button appears only when the message carries a link, and its caption comes
            ' from the message's button title.
            If inAppAfterMessages.Item(0).link <> "" Then
                ButtonInAppAfterMessageLink.Content = inAppAfterMessages.Item(0).buttonTitle
                ButtonInAppAfterMessageLink.Visibility = Visibility.Visible
                inAppMessageLink = inAppAfterMessages.Item(0).link
            Else
                ButtonInAppAfterMessageLink.Content = ""
                ButtonInAppAfterMessageLink.Visibility = Visibility.Collapsed
                inAppMessageLink = ""
            End If
            GridParallelConnectionStatus.Visibility = Visibility.Collapsed
            GridInAppAfterMessage.Visibility = Visibility.Visible
            DialogHostMessageInAppAfter.IsOpen = True
        End If
    End Sub
    ''' <summary>
    ''' Starts a new progress phase by clearing the done flag, so the next SetConnectionStatus calls
    ''' report progress again. It also writes the maximum connection count into a label on the
    ''' session status slide.
    ''' </summary>
    Public Sub ParallelConnectionCheck()
        parallelConnectionCheckDone = False
        Dim currentAccountSetting As AccountSetting = mainWindowObject.pingReductionEngine.configuredAccountSetting
        Dim message As String = "... در حال ایجاد کانکشن های موازی" & vbCrLf
        message &= "... منتظر باشید" & vbCrLf
        message = message & currentAccountSetting.sessionStatusInfo.tcpConnectionsNumbers & " / " & currentAccountSetting.maxNumberOfTcpConnections
        mainWindowObject.transitionerSlideSessionStatus.TextBlockConnectionNumber.Text = ":(کانکشن های موازی به فقط و فقط یک سرور (حداکثر " & currentAccountSetting.maxNumberOfTcpConnections & " تا"
        TextBlockParallelConnectionStatus.Text = message
        GridParallelConnectionStatus.Visibility = Visibility.Visible
        GridInAppAfterMessage.Visibility = Visibility.Collapsed
        DialogHostMessageInAppAfter.IsOpen = True
    End Sub
    ''' <summary>
    ''' Has no event arguments, so the delayed thread in SetConnectionStatus can call it directly.
    ''' It marks progress as done, closes the dialog and begins the in-app message sequence.
    ''' </summary>
    Public Sub ButtonParallelConnectionStatusOk_Click() Handles ButtonParallelConnectionStatusOk.Click
        GridParallelConnectionStatus.Visibility = Visibility.Collapsed
        parallelConnectionCheckDone = True
        DialogHostMessageInAppAfter.IsOpen = False
        Call InAppAfterMessagesRetrive()
        Call InAppAfterMessagesManagement()
    End Sub
    ''' <summary>
    ''' Closes the dialog, then reopens it with the message at the current index if one remains, and
    ''' advances the index. Once the index reaches the count, the dialog stays closed.
    ''' </summary>
    Public Sub ButtonInAppAfterMessageOk_Click(sender As Object, e As RoutedEventArgs) Handles ButtonInAppAfterMessageOk.Click
        DialogHostMessageInAppAfter.IsOpen = False
        If inAppAfterMessagesCount < inAppAfterMessages.Count Then
            TextBlockInAppAfterMessage.Text = inAppAfterMessages.Item(inAppAfterMessagesCount).text
            If inAppAfterMessages.Item(inAppAfterMessagesCount).link <> "" Then
                ButtonInAppAfterMessageLink.Content = inAppAfterMessages.Item(inAppAfterMessagesCount).buttonTitle
                ButtonInAppAfterMessageLink.Visibility = Visibility.Visible
                inAppMessageLink = inAppAfterMessages.Item(inAppAfterMessagesCount).link
            Else
                ButtonInAppAfterMessageLink.Content = ""
                ButtonInAppAfterMessageLink.Visibility = Visibility.Collapsed
                inAppMessageLink = ""
            End If
            GridParallelConnectionStatus.Visibility = Visibility.Collapsed
            GridInAppAfterMessage.Visibility = Visibility.Visible
            DialogHostMessageInAppAfter.IsOpen = True
            inAppAfterMessagesCount = inAppAfterMessagesCount + 1
        End If
    End Sub
    ''' <summary>
    ''' Opens the stored link with Process.Start under an app-starting cursor. Errors are ignored,
    ''' and the Finally block always restores the cursor.
    ''' </summary>
    Private Sub ButtonInAppAfterMessageLink_Click(sender As Object, e As RoutedEventArgs) Handles ButtonInAppAfterMessageLink.Click
        Try
            Mouse.OverrideCursor = Cursors.AppStarting
            Process.Start(inAppMessageLink)
        Catch ex As Exception
        Finally
            Mouse.OverrideCursor = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Switches the shared dialog to the split-tunnel panel, hiding the other two panels and
    ''' clearing any previous split-tunnel message.
    ''' </summary>
    Private Sub ButtonSplitTunnel_Click(sender As Object, e As RoutedEventArgs) Handles ButtonSplitTunnel.Click
        GridInAppAfterMessage.Visibility = Visibility.Collapsed
        GridParallelConnectionStatus.Visibility = Visibility.Collapsed
        TextBlockSplitTunnelMessage.Text = ""
        TextBlockSplitTunnel.Text = "از گزینه زیر می توانید برای جدا کردن ترافیک اتصالی برای یک آی پی استفاده کنید"
        TextBlockSplitTunnel.Text = TextBlockSplitTunnel.Text + vbCrLf + "به طور دقیق تر آی پی وارد شده در زیر از کارت شبکه مجازی dorrevik عبور نکرده و"
        TextBlockSplitTunnel.Text = TextBlockSplitTunnel.Text + vbCrLf + "از کارت شبکه اینترنت شما عبور خواهد کرد"
        TextBlockSplitTunnel.Text = TextBlockSplitTunnel.Text + vbCrLf + "پیاده سازی شده است Team Speak این گزینه برای حل مشکل اتصال به سرورهای داخلی"
        GridSplitTunnel.Visibility = Visibility.Visible
        DialogHostMessageInAppAfter.IsOpen = True
    End Sub
    Private Sub ButtonExitSplitTunnel_Click(sender As Object, e As RoutedEventArgs) Handles ButtonExitSplitTunnel.Click
        GridSplitTunnel.Visibility = Visibility.Collapsed
        DialogHostMessageInAppAfter.IsOpen = False
    End Sub
    ''' <summary>
    ''' Adds a host route for one IPv4 address through the configured internet gateway, so traffic
    ''' to it skips the tunnel. Entries are rejected if they are not a dotted quad, are already
    ''' listed, or the usage description is "-".
    ''' </summary>
    Private Sub ButtonAddSplitTunnelNetwork_Click(sender As Object, e As RoutedEventArgs) Handles ButtonAddSplitTunnelNetwork.Click
        Dim IPValidationRegex As New Regex("^(25[0-5]|2[0-4][0-9]|[01]?[0-9][0-9]?)\.(25[0-5]|2[0-4][0-9]|[01]?[0-9][0-9]?)\.(25[0-5]|2[0-4][0-9]|[01]?[0-9][0-9]?)\.(25[0-5]|2[0-4][0-9]|[01]?[0-9][0-9]?)$")
        If IPValidationRegex.IsMatch(TextBoxIPNetworkToAdd.Text) Then
            Dim internetGatewayAddress As String = mainWindowObject.pingReductionEngine.configuredAccountSetting.InternetGatewayAddress
            If Not ListBoxSplitTunnelNetworks.Items.Contains(TextBoxIPNetworkToAdd.Text) Then
                If mainWindowObject.pingReductionEngine.configuredAccountSetting.accountUsageDescription <> "-" Then
                    ' The worker thread passes its whole body to Dispatcher.Invoke, so the route
                    ' command, the message box and the list update all run on the UI thread in one
                    ' step.
                    Dim t As New System.Threading.Thread(Sub()
                                                             Dispatcher.Invoke(Sub()
                                                                                   ButtonAddSplitTunnelNetwork.IsEnabled = False
                                                                                   ButtonAddSplitTunnelNetwork.Content = "... لطفا صبر کنید"
                                                                                   ButtonRemoveSplitTunnelNetwork.IsEnabled = False
                                                                                   ButtonExitSplitTunnel.IsEnabled = False
                                                                                   mainWindowObject.pingReductionEngine.ShellProcessStart("route", "ADD " & TextBoxIPNetworkToAdd.Text & " MASK 255.255.255.255 " & internetGatewayAddress & " METRIC " & 1, True)
                                                                                   MsgBox("آي پی با موفقیت در تنظیمات جداسازی از کارت شبکه dorrevik ثبت گردید. لطفا عدم عبور ترافیک این آی پی از کارت شبکه dorrevik را بررسی بفرمایید", MsgBoxStyle.Information, "عملیات موفق")
                                                                                   ' The address is listed only after the route command
                                                                                   ' returns, and it becomes the selection, so Remove
                                                                                   ' acts on it by default.
                                                                                   ListBoxSplitTunnelNetworks.Items.Add(TextBoxIPNetworkToAdd.Text)
                                                                                   ListBoxSplitTunnelNetworks.SelectedIndex = ListBoxSplitTunnelNetworks.Items.Count - 1
                                                                                   ButtonRemoveSplitTunnelNetwork.IsEnabled = True
                                                                                   TextBoxIPNetworkToAdd.Text = ""
                                                                                   ButtonAddSplitTunnelNetwork.Content = "IP اضافه کردن"
                                                                                   ButtonAddSplitTunnelNetwork.IsEnabled = True
                                                                                   ButtonExitSplitTunnel.IsEnabled = True
                                                                               End Sub)
                                                         End Sub)
                    t.Start()
                Else
                    MsgBox("کارت شبکه اینترنتی نامعلوم می باشد. لطفا اتصال را قطع کرده و کانکشن هوشمند را ببندید. سپس کانکشن هوشمند را باز کرده و مجدد بررسی بفرمایید", MsgBoxStyle.Exclamation, "کارت شبکه نامعلوم")
                End If
            Else
                MsgBox("این آي پی قبلا وارد شده است و امکان وارد کردن مجدد آن وجود ندارد", MsgBoxStyle.Exclamation, "آي پی تکراری")
            End If
        Else
            MsgBox("مقدار وارد شده آی پی نمی باشد. لطفا آی پی سرور مدنظر را وارد کنید", MsgBoxStyle.Exclamation, "آي پی نامعتبر")
        End If
    End Sub
    ''' <summary>
    ''' Deletes the route for the selected address, using its destination and host mask, then
    ''' removes the entry and selects the new last item. Remove is disabled once the list is empty.
    ''' Like Add, the work runs on the UI thread through Dispatcher.Invoke.
    ''' </summary>
    Private Sub ButtonRemoveSplitTunnelNetwork_Click(sender As Object, e As RoutedEventArgs) Handles ButtonRemoveSplitTunnelNetwork.Click
        Dim t As New System.Threading.Thread(Sub()
                                                 Dispatcher.Invoke(Sub()
                                                                       ButtonAddSplitTunnelNetwork.IsEnabled = False
                                                                       ButtonRemoveSplitTunnelNetwork.IsEnabled = False
                                                                       ButtonRemoveSplitTunnelNetwork.Content = "... لطفا صبر کنید"

                                                                       ButtonExitSplitTunnel.IsEnabled = False
                                                                       mainWindowObject.pingReductionEngine.ShellProcessStart("route", "DELETE " & ListBoxSplitTunnelNetworks.SelectedItem & " MASK 255.255.255.255", True)
                                                                       MsgBox("آي پی با موفقیت از تنظیمات جداسازی از کارت شبکه dorrevik حذف گردید. لطفا عبور ترافیک این آی پی از کارت شبکه dorrevik را بررسی بفرمایید", MsgBoxStyle.Information, "عملیات موفق")
                                                                       ListBoxSplitTunnelNetworks.Items.Remove(ListBoxSplitTunnelNetworks.SelectedItem)
                                                                       If ListBoxSplitTunnelNetworks.Items.Count = 0 Then
                                                                           ButtonRemoveSplitTunnelNetwork.IsEnabled = False
                                                                       Else
                                                                           ButtonRemoveSplitTunnelNetwork.IsEnabled = True
                                                                           ListBoxSplitTunnelNetworks.SelectedIndex = ListBoxSplitTunnelNetworks.Items.Count - 1
                                                                       End If
                                                                       ButtonRemoveSplitTunnelNetwork.Content = "IP حذف"
                                                                       ButtonAddSplitTunnelNetwork.IsEnabled = True
                                                                       ButtonExitSplitTunnel.IsEnabled = True
                                                                   End Sub)
                                             End Sub)
        t.Start()

    End Sub
    ''' <summary>
    ''' Returns True for a PE32 image and False for PE32+. Any other case throws ArgumentException,
    ''' including a missing or unreadable file and a file shorter than 64 bytes, because sw then
    ''' keeps its default of 0.
    ''' </summary>
    Public Shared Function Is32Bit(pFileName As String) As Boolean
        Dim sw As UInt16
        Try
            Using stream As New System.IO.FileStream(pFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                Using reader As New System.IO.BinaryReader(stream)
                    If reader.ReadUInt16 = &H5A4D Then       ' Check for MZ in bytes 0 and 1, ushort @ 0
                        stream.Seek(60, System.IO.SeekOrigin.Begin)  ' File >= 64 bytes and offset @ 60
                        stream.Seek(reader.ReadUInt32, System.IO.SeekOrigin.Begin)   ' Read offset, seek to it
                        If reader.ReadUInt32 = &H4550 Then       ' Check for PE\0\0, uint @ offset
                            stream.Seek(20, System.IO.SeekOrigin.Current)    ' Skip the COFF header to the optional header magic
                            sw = reader.ReadUInt16               ' Read it
                        End If
                    End If
                End Using
            End Using
        Catch ex As Exception
            ' Unreadable files fall through to the check below
        End Try
        ' The optional header magic decides the result. A file that is not MZ or lacks the PE
        ' signature leaves sw at 0 and reaches Case Else.
        Select Case sw
            Case &H10B ' PE32 (32-bit)
                Return True
            Case &H20B ' PE32+ (64-bit)
                Return False
            Case Else
                Throw New ArgumentException("File path must point to a valid Portable Executable file")
        End Select
    End Function
End Class
