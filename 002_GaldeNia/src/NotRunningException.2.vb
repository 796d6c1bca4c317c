''' <summary>
''' Same constructor set; the two-argument form keeps the inner exception.
''' </summary>
Public Class NotRunningException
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
