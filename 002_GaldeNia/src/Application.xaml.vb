' On startup the application makes outgoing web requests use TLS 1.2. It also writes per-user
' DirectX registry values asking Windows to run this executable on the high-performance GPU, keeps
' WPF hardware rendering on, and only then runs the base startup. Any exception that escapes the
' dispatcher is shown to the user in a critical message box with its full text.
Imports System.Net
Imports System.Windows
Imports System.Windows.Media
Imports Microsoft.Win32

Class Application
        Sub New()
        End Sub

        Protected Overloads Overrides Sub OnStartup(e As System.Windows.StartupEventArgs)
        ' This is set before the base startup, so web requests made later in the process negotiate
        ' TLS 1.2.
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
        ' Force GPU usage
        ForceHighPerformanceGPU()
        ' Ensure hardware rendering is enabled
        RenderOptions.ProcessRenderMode = Interop.RenderMode.Default

        MyBase.OnStartup(e)
    End Sub

    Private Sub ForceHighPerformanceGPU()
        Try
            ' Windows reads the full executable path as the value name under UserGpuPreferences.
            Dim appPath As String = Process.GetCurrentProcess().MainModule.FileName
            Dim appName As String = System.IO.Path.GetFileNameWithoutExtension(appPath)

            ' Set preference to high-performance GPU
            Dim regPath As String = "SOFTWARE\Microsoft\DirectX\GraphicsSettings"
            ' CreateSubKey opens the key if it already exists, so repeated launches overwrite the
            ' values instead of failing.
            Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(regPath)
                key.SetValue("PerfOverlayGpuPreference", 1, RegistryValueKind.DWord)
            End Using

            ' Set application-specific GPU preference
            regPath = "SOFTWARE\Microsoft\DirectX\UserGpuPreferences"
            Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(regPath)
                ' 0 lets Windows decide, 1 is power saving, 2 high performance.
                Dim preference As String = "GpuPreference=2;"
                ' The value is written under HKEY_CURRENT_USER, so it affects only the current
                ' user.
                key.SetValue(appPath, preference, RegistryValueKind.String)
            End Using
        Catch ex As Exception
            ' Handle any errors silently
        End Try
    End Sub

    Public Sub App_DispatcherUnhandledException(sender As Object, e As Windows.Threading.DispatcherUnhandledExceptionEventArgs) Handles Me.DispatcherUnhandledException
        ' Handled is left false, so WPF still treats the exception as unhandled after the box
        ' closes.
        MsgBox("از خطا عکس گرفته و آن را به ادمین پینگ هینت تلگرام کنید" & vbCrLf & "-----------------------------------------------------" & vbCrLf & vbCrLf & e.Exception.ToString(), MsgBoxStyle.Critical, "خطا اجرایی")
End Sub

    Friend ReadOnly Property Info As ApplicationServices.AssemblyInfo
        <DebuggerHidden()>
        Get
            ' A new AssemblyInfo is built from the executing assembly on each access.
            Return New ApplicationServices.AssemblyInfo(Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property

    End Class
