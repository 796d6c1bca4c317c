' Shows the live state of a connection session in a window. ImportEngine stores the main window,
' and SetConnectionStatus then reads the configured account's sessionStatusInfo through it and
' writes each value into the window's text boxes and icon. The back button returns control by
' switching the main window's transitioner.
Imports System.Windows
Imports System.Web
Imports System.Text.RegularExpressions
Public Class SessionStatusWindow
    Private Property mainWindowObject As MainWindow
    ''' <summary>
    ''' Must run before SetConnectionStatus or ButtonBack_Click; until then the stored reference is
    ''' Nothing and both throw NullReferenceException.
    ''' </summary>
    Public Sub ImportEngine(ByRef mainWindowObject As MainWindow)
        Me.mainWindowObject = mainWindowObject
    End Sub

    Public Sub SetConnectionStatus()
        Dim configuredAccountSetting As AccountSetting = mainWindowObject.pingReductionEngine.configuredAccountSetting
        ' Lowercasing both status and pattern makes each test a case-insensitive substring search;
        ' the first matching branch wins, and when none matches the text box keeps what an earlier
        ' call wrote.
        If Regex.Match(configuredAccountSetting.sessionStatusInfo.status.ToLower, "Connection Completed".ToLower).Success Then
            TextBoxConnectionStatusDetails.Text = ".اتصال با موفقیت انجام شد"
        ElseIf Regex.Match(configuredAccountSetting.sessionStatusInfo.status.ToLower, "Retrying".ToLower).Success Then
            TextBoxConnectionStatusDetails.Text = ".در حال تلاش مجدد برای اتصال"
        ElseIf Regex.Match(configuredAccountSetting.sessionStatusInfo.status.ToLower, "Connection to VPN Server Started".ToLower).Success Then
            TextBoxConnectionStatusDetails.Text = ".فرآیند اتصال آغاز شد"
        End If
        TextBoxConnectionGate.Text = configuredAccountSetting.sessionStatusInfo.connectionGate

        ' Any value other than "yes", in any letter case, selects the second icon kind.
        If configuredAccountSetting.sessionStatusInfo.udpAccelerationActive.ToLower = "yes" Then
            PackIconTurboMode.Kind = CType(1657, MaterialDesignThemes.Wpf.PackIconKind)
        Else
            PackIconTurboMode.Kind = CType(1891, MaterialDesignThemes.Wpf.PackIconKind)
        End If
        TextBoxConnectionNumber.Text = configuredAccountSetting.sessionStatusInfo.tcpConnectionsNumbers
        ' Whole hours, days included: 25 hours shows as 25:00:00.
        Dim upTime As TimeSpan = DateTime.UtcNow - configuredAccountSetting.sessionStatusInfo.sessionStartTimeAsDate
        ' Minutes and seconds come from the TimeSpan components; because the subtraction uses
        ' UtcNow, the start time is treated as UTC.
        TextBoxUpTime.Text = Math.Floor(upTime.TotalHours).ToString("00") & upTime.ToString("\:mm\:ss")
        ' Divides the raw value by one million and truncates to two decimals: 1,234,567 becomes
        ' 1.234567, then 123.4567, floored to 123, shown as 1.23.
        Dim upTraffic = Math.Floor((configuredAccountSetting.sessionStatusInfo.uploadTrafficDouble / 1000000) * 100) / 100
        Dim downTraffic = Math.Floor((configuredAccountSetting.sessionStatusInfo.downloadTrafficDouble / 1000000) * 100) / 100
        ' The total adds the already truncated parts, so it can be lower than truncating the raw
        ' sum would give.
        Dim allUsageTraffic = upTraffic + downTraffic
        TextBoxSessionTraffic.Text = allUsageTraffic & " MB" & vbCrLf & "(D: " & downTraffic & "  +  U: " & upTraffic & ")"
        ' With nothing selected the combo's Text is not used and a dash is shown instead.
        If mainWindowObject.transitionerSlideConnectingWindow.ComboBoxNetworkType.SelectedItem Is Nothing Then
            TextBoxConnectionType.Text = "-"
        Else
            TextBoxConnectionType.Text = mainWindowObject.transitionerSlideConnectingWindow.ComboBoxNetworkType.Text
        End If
        TextBoxAccountUsageDescription.Text = configuredAccountSetting.accountUsageDescription
    End Sub

    Private Sub ButtonBack_Click(sender As Object, e As RoutedEventArgs) Handles ButtonBack.Click
        mainWindowObject.TransitionerMainWindow.SelectedIndex = 1
    End Sub
End Class
