Imports System.ComponentModel
Imports System.IO
Imports System.Threading

''' <summary>
''' Holds the engine and the four slides: 0 connecting, 1 connection status, 2 session status,
''' 3 settings.
''' </summary>
Class MainWindow
    Public Property pingReductionEngine As PingReductionEngine
    ''' <summary>
    ''' The app has a lock passphrase: app.lock exists and holds anything but 1278.
    ''' </summary>
    Public Property AppLocked As Boolean
    Public Property isConnected As Boolean
    ''' <summary>
    ''' Started with /silent: no balloon tips.
    ''' </summary>
    Public Property silentMode As Boolean
    ' Each update loop runs while this still holds the number it started with.
    Private updateGeneration As Integer

    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        GlobalVariables.FillErrorDic()
        GlobalVariablesFa.FillErrorDic()
        pingReductionEngine = New PingReductionEngine()
        transitionerSlideConnectingWindow.ImportEngine(Me)
        transitionerSlideConnnectionStatus.ImportEngine(Me)
        transitionerSlideSessionStatus.ImportEngine(Me)
        transitionerSlideSettingWindow.ImportEngine(Me)
        silentMode = Environment.GetCommandLineArgs().Skip(1).Any(Function(arg) arg.ToLower = "/silent")
        Dim appLockFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "app.lock")
        AppLocked = File.Exists(appLockFile) AndAlso File.ReadAllText(appLockFile).Trim <> "1278"
        If AppLocked Then
            transitionerSlideConnectingWindow.ShowEnterApplication()
        Else
            transitionerSlideConnectingWindow.OpenApplication("DEFAULT_APP_PASSPHRASE")
        End If
        AttachConnectedSession()
    End Sub

    ''' <summary>
    ''' A session that is already connected is shown on slide 1 and updated; its usage description
    ''' stays "-", since the app did not start it.
    ''' </summary>
    Private Sub AttachConnectedSession()
        Try
            pingReductionEngine.configuredAccountSetting.sessionStatusInfo = New SessionStatusContainer(pingReductionEngine.GetAppAccountStatus())
        Catch ex As AccountStatusNotConnectedException
            Return
        Catch ex As AccountStatusException
            Return
        Catch ex As NotRunningException
            Return
        End Try
        isConnected = True
        TransitionerMainWindow.SelectedIndex = 1
        StartAutomaticUpdate()
    End Sub

    Public Sub StartAutomaticUpdate()
        Dim generation As Integer = Interlocked.Increment(updateGeneration)
        Dim updater As New Thread(Sub() UpdateConnectionStatus(generation)) With {.IsBackground = True}
        updater.Start()
    End Sub

    Public Sub StopAutomaticUpdate()
        Interlocked.Increment(updateGeneration)
    End Sub

    ''' <summary>
    ''' Once a second, off the UI thread: reads the session status (the previous one keeps the start
    ''' time) and shows it on both status slides. A session that has ended, or a client that stopped,
    ''' is disconnected.
    ''' </summary>
    Private Sub UpdateConnectionStatus(generation As Integer)
        Dim setting As AccountSetting = pingReductionEngine.configuredAccountSetting
        While generation = updateGeneration
            Try
                setting.sessionStatusInfo = New SessionStatusContainer(pingReductionEngine.GetAppAccountStatus(), setting.sessionStatusInfo)
                Dispatcher.Invoke(Sub()
                                      transitionerSlideConnnectionStatus.SetConnectionStatus()
                                      transitionerSlideSessionStatus.SetConnectionStatus()
                                  End Sub)
            Catch ex As Exception When TypeOf ex Is AccountStatusNotConnectedException OrElse TypeOf ex Is NotRunningException
                ' Unless a disconnect already stopped this loop.
                If generation = updateGeneration Then
                    StopAutomaticUpdate()
                    transitionerSlideConnnectionStatus.DisconnectProcedure(False)
                End If
                Return
            Catch ex As Exception When TypeOf ex Is AccountStatusException OrElse TypeOf ex Is InvalidCastException
                pingReductionEngine.Log(errorDic(21) & " | " & ex.ToString)
            End Try
            Thread.Sleep(1000)
        End While
    End Sub

    ''' <summary>
    ''' A locked app closes only through the exit passphrase.
    ''' </summary>
    Private Sub MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        If AppLocked Then
            e.Cancel = True
            TransitionerMainWindow.SelectedIndex = 0
            transitionerSlideConnectingWindow.ShowExitApplication()
        End If
    End Sub
End Class
