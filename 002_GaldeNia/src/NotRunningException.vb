''' <summary>
''' The three standard constructors let this carry a message and wrap an inner exception.
''' </summary>
Public Class NetworkInterfaceCreationException
    Inherits Exception
    ''' <summary>
    ''' The empty body still runs the base parameterless constructor implicitly, so Message gets the
    ''' framework's default text and InnerException stays Nothing.
    ''' </summary>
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

''' <summary>
''' This class adds no members of its own, so a Catch clause can tell it apart only by its type; it
''' inherits Exception directly, like each class here.
''' </summary>
Public Class OSNotSupportedException
    Inherits Exception
    Public Sub New()

    End Sub
    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
    ''' <summary>
    ''' Passing a caught exception as inner keeps its stack trace reachable through InnerException
    ''' when this one is thrown in its place.
    ''' </summary>
    Public Sub New(ByVal message As String, ByVal inner As Exception)
        MyBase.New(message, inner)
    End Sub
End Class
''' <summary>
''' The same three-constructor pattern applies here; the one-argument form passes the given text
''' straight through as Message.
''' </summary>
Public Class WrongAppPassphrase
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
''' Neither this class nor the next inherits the other, so a handler written for one does not catch
''' the other.
''' </summary>
Public Class AccountStatusNotConnectedException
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
''' Only a Catch on this exact type or on Exception will handle it.
''' </summary>
Public Class AccountStatusException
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
Public Class GaldeNiaDriverNotFoundException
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
''' This is the last of the types here; like the rest, a bare Catch ex As Exception also traps it.
''' </summary>
Public Class MSFrameworkCorruptException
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
