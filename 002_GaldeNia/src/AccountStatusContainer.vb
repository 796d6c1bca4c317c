''' <summary>
''' One account of the VPN client, as AccountSetting.accountList holds it.
''' </summary>
Public Class AccountStatusContainer
End Class
