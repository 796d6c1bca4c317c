Imports System.Management

''' <summary>
''' One network adapter as WMI lists it; id is the adapter's GUID, which ICS and the
''' routingGateWayNic* settings use.
''' </summary>
Public Class NetworkAdaptor
    Public Property name As String
    Public Property description As String
    Public Property id As String
    Public Property operationalStatus As Integer
    Public Property type As Integer
    Public Property statusChanged As Boolean
    Public Property driverManagement As ManagementObject
End Class
