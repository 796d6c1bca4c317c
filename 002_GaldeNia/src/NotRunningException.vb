''' <summary>
''' The three standard constructors let this carry a message and wrap an inner exception.
''' </summary>
Public Class NetworkInterfaceCreationException
    Inherits Exception
    Public Sub New()

    End Sub
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub
End Class

''' <summary>
''' Same shape; the parameterless form keeps the framework's default message.
''' </summary>
Public Class NoNetworkInterfaceCardSlot
    Inherits Exception
    Public Sub New()

    End Sub
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub
End Class
