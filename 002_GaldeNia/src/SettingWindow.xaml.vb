' Proxy settings page shown inside the main window's transitioner. ImportEngine must be called
' before anything else, because every handler reads or writes configuredProxySetting on the
' MainWindow's pingReductionEngine. Both buttons return the transitioner to index 0.
' RefreshProxySetting fills the controls from the configured setting, while Save builds a new
' ProxySetting from the controls and replaces the configured one.
Imports System.Windows

Class SettingWindow

    Private Property mainWindowObject As MainWindow

    Public Sub RefreshProxySetting()
        If mainWindowObject.pingReductionEngine.configuredProxySetting.type = ProxySettingType.NO_PROXY Then
            CheckBoxUseProxy.IsChecked = False
            TextBoxProxyAddress.Text = ""
            TextBoxProxyPort.Text = ""
            CheckBoxProxyHasUserPass.IsChecked = False
            TextBoxProxyUsername.Text = ""
            PasswordBoxProxyPassword.Password = ""
        Else
            CheckBoxUseProxy.IsChecked = True
            ' Combo items follow the proxy type values that come after NO_PROXY: the type value
            ' minus 1 gives the index, and Save adds 1 back.
            ComboBoxProxyType.SelectedIndex = mainWindowObject.pingReductionEngine.configuredProxySetting.type - 1
            TextBoxProxyAddress.Text = mainWindowObject.pingReductionEngine.configuredProxySetting.serverAddress
            TextBoxProxyPort.Text = mainWindowObject.pingReductionEngine.configuredProxySetting.serverPort
            ' When hasUserPass is false, the credential controls keep whatever they showed before.
            If mainWindowObject.pingReductionEngine.configuredProxySetting.hasUserPass Then
                CheckBoxProxyHasUserPass.IsChecked = True
                CheckBoxProxyHasUserPass.IsEnabled = True
                TextBoxProxyUsername.Text = mainWindowObject.pingReductionEngine.configuredProxySetting.username
                PasswordBoxProxyPassword.Password = mainWindowObject.pingReductionEngine.configuredProxySetting.password
            End If
        End If
    End Sub

    Public Sub ImportEngine(ByRef mainWindowObject As MainWindow)
        Me.mainWindowObject = mainWindowObject
    End Sub

    Private Sub ButtonCancelProxySettings_Click(sender As Object, e As RoutedEventArgs) Handles ButtonCancelProxySettings.Click
        ' Cancel leaves the configured setting untouched, so any edits on the page are discarded.
        mainWindowObject.TransitionerMainWindow.SelectedIndex = 0
    End Sub

    Private Sub ButtonSaveProxySettings_Click(sender As Object, e As RoutedEventArgs) Handles ButtonSaveProxySettings.Click
        ' Starts as no proxy on port 443 with no credentials; fields not assigned below keep these
        ' defaults.
        Dim newProxySetting As New ProxySetting(ProxySettingType.NO_PROXY, "", 443, False, "", "")

        With newProxySetting
            If CheckBoxUseProxy.IsChecked Then
                .type = ComboBoxProxyType.SelectedIndex + 1
                .serverAddress = TextBoxProxyAddress.Text
                .serverPort = TextBoxProxyPort.Text
            Else
                .type = ProxySettingType.NO_PROXY
            End If

            .hasUserPass = CheckBoxProxyHasUserPass.IsChecked
            ' Username and password are copied only when the box is checked; otherwise they stay
            ' empty.
            If CheckBoxProxyHasUserPass.IsChecked Then
                .username = TextBoxProxyUsername.Text
                .password = PasswordBoxProxyPassword.Password
            End If
        End With

        mainWindowObject.pingReductionEngine.configuredProxySetting = newProxySetting
        mainWindowObject.TransitionerMainWindow.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Each Checked or Unchecked event flips the enabled state instead of setting it from
    ''' IsChecked. The controls therefore match the box only if their initial enabled state matches
    ''' its initial check state. Setting IsChecked in code, as RefreshProxySetting does, also fires
    ''' this handler.
    ''' </summary>
    Private Sub CheckBoxUseProxy_Checked(sender As Object, e As RoutedEventArgs) Handles CheckBoxUseProxy.Checked, CheckBoxUseProxy.Unchecked
        ComboBoxProxyType.IsEnabled = Not ComboBoxProxyType.IsEnabled
        TextBoxProxyAddress.IsEnabled = Not TextBoxProxyAddress.IsEnabled
        TextBoxProxyPort.IsEnabled = Not TextBoxProxyPort.IsEnabled
        CheckBoxProxyHasUserPass.IsEnabled = Not CheckBoxProxyHasUserPass.IsEnabled
    End Sub

    ''' <summary>
    ''' Uses the same flip approach for the credential fields, so their enabled state depends on
    ''' their initial state in the same way.
    ''' </summary>
    Private Sub CheckBoxProxyHasUserPass_Checked(sender As Object, e As RoutedEventArgs) Handles CheckBoxProxyHasUserPass.Checked, CheckBoxProxyHasUserPass.Unchecked
        TextBoxProxyUsername.IsEnabled = Not TextBoxProxyUsername.IsEnabled
        PasswordBoxProxyPassword.IsEnabled = Not PasswordBoxProxyPassword.IsEnabled
    End Sub
End Class
