''' <summary>
''' A message from messages.json; type says where it is shown (InAppBefore: after the app is
''' entered, InAppAfter: after a connection), link and buttonTitle the optional link button.
''' </summary>
Public Class AppMessage
    Public Property [date] As Date
    Public Property title As String
    Public Property text As String
    Public Property type As String
    Public Property link As String
    Public Property buttonTitle As String

    Public Sub New([date] As Date, title As String, text As String, type As String, link As String, buttonTitle As String)
        Me.date = [date]
        Me.title = title
        Me.text = text
        Me.type = type
        Me.link = link
        Me.buttonTitle = buttonTitle
    End Sub
End Class
