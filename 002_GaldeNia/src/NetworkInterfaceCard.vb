' Describes one network adapter; modifiedName appends id to name, so "Eth" with id 2 gives "Eth2",
' while id 0 leaves name unchanged.
Imports System.Security.AccessControl

Public Class NetworkInterfaceCard
    Public Property name As String
    Public Property id As Integer
    Public Property enabled As Boolean
    Public ReadOnly Property modifiedName As String
        Get
            If id = 0 Then
                Return name
            Else
                Return name & id
            End If
        End Get
    End Property
End Class
