' Stand-in for IcsManagerLibrary and the NETCONLib COM types it wraps (Windows Internet Connection
' Sharing), which no registry serves. Connections are this machine's network interfaces, found by
' id; ShareConnection keeps the one shared/home pair that Windows allows.
Imports System.Net.NetworkInformation

Namespace NETCONLib
    Public Interface INetConnection
    End Interface

    Public Interface INetConnectionProps
        ReadOnly Property Guid As String
    End Interface
End Namespace

Namespace IcsManagerLibrary
    Friend Class NetConnection
        Implements NETCONLib.INetConnection, NETCONLib.INetConnectionProps

        Public Sub New(nic As NetworkInterface)
            Guid = nic.Id
        End Sub

        Public ReadOnly Property Guid As String Implements NETCONLib.INetConnectionProps.Guid
    End Class

    Public Class NetShare
        Public Sub New(sharedConnection As NETCONLib.INetConnection, homeConnection As NETCONLib.INetConnection)
            Me.SharedConnection = sharedConnection
            Me.HomeConnection = homeConnection
        End Sub

        Public ReadOnly Property SharedConnection As NETCONLib.INetConnection
        Public ReadOnly Property HomeConnection As NETCONLib.INetConnection

        Public ReadOnly Property Exists As Boolean
            Get
                Return SharedConnection IsNot Nothing AndAlso HomeConnection IsNot Nothing
            End Get
        End Property
    End Class

    Public NotInheritable Class IcsManager
        Private Shared current As New NetShare(Nothing, Nothing)

        Public Shared Function GetCurrentlySharedConnections() As NetShare
            Return current
        End Function

        Public Shared Function GetProperties(connection As NETCONLib.INetConnection) As NETCONLib.INetConnectionProps
            Return DirectCast(connection, NETCONLib.INetConnectionProps)
        End Function

        ''' <summary>
        ''' Nothing when no interface of this machine has the id.
        ''' </summary>
        Public Shared Function GetConnectionById(id As String) As NETCONLib.INetConnection
            For Each nic In NetworkInterface.GetAllNetworkInterfaces()
                If nic.Id = id Then Return New NetConnection(nic)
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Replaces the pair; Nothing, Nothing ends sharing.
        ''' </summary>
        Public Shared Sub ShareConnection(sharedConnection As NETCONLib.INetConnection, homeConnection As NETCONLib.INetConnection)
            current = New NetShare(sharedConnection, homeConnection)
        End Sub
    End Class
End Namespace
