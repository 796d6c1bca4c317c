''' <summary>
''' The values follow the order of SettingWindow's proxy type combo, shifted by one.
''' </summary>
Public Enum ProxySettingType
    ''' <summary>
    ''' ConnectAppAccount picks its vpncmd command by this value: SOCKS4 = 2 selects
    ''' AccountProxySocks and HTTP = 3 selects AccountProxyHttp, while NO_PROXY takes
    ''' AccountProxyNone instead.
    ''' </summary>
    NO_PROXY = 0
    SOCKS5 = 1
    SOCKS4 = 2
    HTTP = 3
End Enum

Public Class ProxySetting
    Public Property type As ProxySettingType
    Public Property serverAddress As String
    Public Property serverPort As Integer
    Public Property hasUserPass As Boolean
    Public Property username As String
    Public Property password As String

    ''' <summary>
    ''' ReadSettings' ToObject builds this through the only constructor, matching JSON keys to the
    ''' parameter names.
    ''' </summary>
    Public Sub New(type As ProxySettingType, serverAddress As String, serverPort As Integer, hasUserPass As Boolean, username As String, password As String)
        Me.type = type
        Me.serverAddress = serverAddress
        Me.serverPort = serverPort
        Me.hasUserPass = hasUserPass
        Me.username = username
        Me.password = password
    End Sub
End Class
