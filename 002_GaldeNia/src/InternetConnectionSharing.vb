' Manages Windows Internet Connection Sharing between a VPN client virtual adapter and another
' network adapter. The constructor classifies the OS, sets several services to start automatically
' and starts them, and on newer systems writes a registry value. Adapters are enumerated through
' WMI, and every enumeration also picks the VPN client adapter with the lowest parsed number into
' galdeNiaNetworkDriver, which the sharing, checking and enable/disable methods read.
' RetrieveNICBefore and RetrieveNICAfter must both run before GetFinalNICList, which compares the
' two snapshots. Sharing goes through IcsManager, and IP settings go through netsh using an
' interface index parsed from route print.
Imports System.Net.NetworkInformation
Imports System.Management
Imports IcsManagerLibrary
Imports System.IO
Imports System.ComponentModel
Imports System.Threading
Imports System.Text.RegularExpressions
Imports GaldeNia.GlobalVariablesFa
Imports Microsoft.Win32


Public Class InternetConnectionSharing
    ''' <summary>
    ''' 0 when the major version is below 6 (the constructor then throws), 1 for versions 6.0 and
    ''' 6.1, and 2 for anything newer. It chooses the WMI class in GetNics, the restart strategy in
    ''' RestartNic, and whether AddRegistry runs.
    ''' </summary>
    Property OSVersion As Integer
    ''' <summary>
    ''' Snapshots filled by RetrieveNICBefore and RetrieveNICAfter. GetFinalNICList reads both, so
    ''' each must be set before it is called.
    ''' </summary>
    Private Property NICCollectionBefore As List(Of NetworkAdaptor)
    Private Property NICCollectionAfter As List(Of NetworkAdaptor)
    Private Property NICCollectionFinal As List(Of NetworkAdaptor)
    ''' <summary>
    ''' The chosen VPN client adapter. It is Nothing until some enumeration finds a name or
    ''' description matching the VPN pattern.
    ''' </summary>
    Private Property galdeNiaNetworkDriver As NetworkAdaptor
    ''' <summary>
    ''' Keyed by the number parsed from a matching adapter's name or description, with 0 for an
    ''' unnumbered one. GetNics and GetFinalNICList both rebuild it from scratch.
    ''' </summary>
    Private galdeNiaNetworkDriverList As Dictionary(Of Integer, NetworkAdaptor) = New Dictionary(Of Integer, NetworkAdaptor)
    Public Sub New()

        ' Example: 6.1 gives 1, 6.2 and 10.0 give 2, and 5.1 throws.
        If (Environment.OSVersion.Version.Major = 6 And Environment.OSVersion.Version.Minor <= 1) Then
            'probably win7
            Me.OSVersion = 1
        ElseIf (Environment.OSVersion.Version.Major < 6) Then
            Me.OSVersion = 0
            Throw New OSNotSupportedException("OS is not suppored for ICS procedure")
        Else
            Me.OSVersion = 2
        End If
        ' Each service is set to automatic start and then started. Each command waits up to 15
        ' seconds in ShellProcessStart, so construction can take noticeably long. SharedAccess is
        ' the Windows service behind ICS.
        ShellProcessStart("SC", "config DcomLaunch start=auto", True)
        ShellProcessStart("net", "start DcomLaunch", True)
        ShellProcessStart("SC", "config RpcEptMapper start=auto", True)
        ShellProcessStart("net", "start RpcEptMapper", True)
        ShellProcessStart("SC", "config SharedAccess start=auto", True)
        ShellProcessStart("net", "start SharedAccess", True)
        ShellProcessStart("SC", "config PlugPlay start=auto", True)
        ShellProcessStart("net", "start PlugPlay", True)

        If Me.OSVersion = 2 Then
            Me.AddRegistry()
        End If
    End Sub
    ''' <summary>
    ''' Sets the DWORD EnableRebootPersistConnection to 1 under
    ''' HKLM\Software\Microsoft\Windows\CurrentVersion\SharedAccess. The registry view is chosen to
    ''' match the OS bitness, so a 32-bit process writes to the 64-bit hive and is not redirected.
    ''' Every failure is swallowed, whether from missing rights or a missing key.
    ''' </summary>
    Private Sub AddRegistry()
        Dim ParentKey As String = "Software\Microsoft\Windows\CurrentVersion\SharedAccess"


        If Environment.Is64BitOperatingSystem Then

            Try

                Dim localMachineKey As RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
                ' OpenSubKey opens the key for writing and returns Nothing if the key is absent.
                ' SetValue then throws, and the catch below discards the error.
                Dim sharedAccessKey = localMachineKey.OpenSubKey(ParentKey, True)
                sharedAccessKey.SetValue("EnableRebootPersistConnection", 1, RegistryValueKind.DWord)
            Catch ex As Exception

            End Try

        Else

            Try

                Dim localMachineKey As RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32)
                Dim sharedAccessKey = localMachineKey.OpenSubKey(ParentKey, True)
                sharedAccessKey.SetValue("EnableRebootPersistConnection", 1, RegistryValueKind.DWord)
            Catch ex As Exception

            End Try
        End If

    End Sub
    Public Sub RetrieveNICBefore()
        Me.NICCollectionBefore = Me.GetNics(True, False)
    End Sub
    Public Sub RetrieveNICAfter()
        Me.NICCollectionAfter = Me.GetNics(True, False)
    End Sub
    ''' <summary>
    ''' Queries WMI and returns the adapters that have a non-empty id. As a side effect it rebuilds
    ''' galdeNiaNetworkDriverList and possibly galdeNiaNetworkDriver. RestartNic, EnableNic,
    ''' DisableNic, EnableDHCP and SetIPViaNetsh all call it again to get current management
    ''' objects.
    ''' </summary>
    Public Function GetNics(Optional excludeWifi As Boolean = True, Optional excludeSE As Boolean = False) As List(Of NetworkAdaptor)
        Dim nicList As List(Of NetworkAdaptor) = New List(Of NetworkAdaptor)
        Me.galdeNiaNetworkDriverList = New Dictionary(Of Integer, NetworkAdaptor)

        If (Me.OSVersion = 2) Then
            ' The MSFT_NetAdapter class in root\StandardCimv2 already reports
            ' InterfaceOperationalStatus and InterfaceType, so this branch needs none of the
            ' translation done in the Win32_NetworkAdapter branch.
            Dim Scope As ManagementScope = New ManagementScope("\\.\root\StandardCimv2")
            Dim Query As ObjectQuery = New ObjectQuery("SELECT * FROM MSFT_NetAdapter")
            Dim Searcher As ManagementObjectSearcher = New ManagementObjectSearcher(Scope, Query)
            Dim Coll As ManagementObjectCollection = Searcher.[Get]()

            For Each adapter As ManagementBaseObject In Coll

                Try

                    ' A null Name or Description becomes "" so the ToLower calls below cannot
                    ' fail. The management object is kept so later calls can invoke WMI methods on
                    ' it.
                    Dim networkAdaptor As NetworkAdaptor = New NetworkAdaptor With {
                            .name = If((adapter("Name") Is Nothing), "", adapter("Name")),
                            .description = If((adapter("InterfaceDescription") Is Nothing), "", adapter("InterfaceDescription")),
                            .id = adapter("DeviceID"),
                            .operationalStatus = adapter("InterfaceOperationalStatus"),
                            .type = adapter("InterfaceType"),
                            .statusChanged = False,
                            .driverManagement = adapter
                            }

                    ' A missing DeviceID leaves id as Nothing, and in Visual Basic Nothing = "" is
                    ' True, so that adapter is skipped too. Skipped adapters still go through the
                    ' VPN check below, so one can still become galdeNiaNetworkDriver.
                    If Not networkAdaptor.id = "" Then
                        nicList.Add(networkAdaptor)
                    End If
                    Dim adapterName As String = networkAdaptor.name.ToLower()
                    Dim adapterDesc As String = networkAdaptor.description.ToLower()

                    ' The pattern accepts "vpn<n> - vpn client", which puts n in group 2, or "vpn
                    ' client adapter - vpn #<n>", which puts n in group 3. The number is optional
                    ' and limited to 1 to 127. Examples: "vpn2 - vpn client" gives 2, "vpn client
                    ' adapter - vpn #12" gives 12, and "vpn client adapter - vpn" gives 0.
                    Dim pattern = "(vpn[\s]*(12[0-7]|1[01][0-9]|[1-9][0-9]|[1-9])? - vpn client|vpn client adapter - vpn[\s]*[\#]*[\s]*(12[0-7]|1[01][0-9]|[1-9][0-9]|[1-9])?)"

                    Dim nameVPNClient = Regex.Match(adapterName, pattern, RegexOptions.IgnoreCase)
                    Dim descriptionVPNClient = Regex.Match(adapterDesc, pattern, RegexOptions.IgnoreCase)

                    Dim intPart As Integer = 0

                    If nameVPNClient.Success Then
                        ' Only one alternative takes part in a match, so the two groups are equal
                        ' only when both are empty. That case gets key 0, which sorts first, so an
                        ' unnumbered adapter is preferred.
                        If (nameVPNClient.Groups(2).Value = nameVPNClient.Groups(3).Value) Then
                            intPart = 0
                        ElseIf (nameVPNClient.Groups(2).Value = "") Then
                            intPart = CInt(nameVPNClient.Groups(3).Value)
                        ElseIf (nameVPNClient.Groups(3).Value = "") Then
                            intPart = CInt(nameVPNClient.Groups(2).Value)
                        End If

                        ' Of two adapters that parse to the same number, the later one keeps it.
                        Me.galdeNiaNetworkDriverList(intPart) = networkAdaptor
                    ElseIf descriptionVPNClient.Success Then
                        ' The description is tried only when the name does not match.
                        If (descriptionVPNClient.Groups(2).Value = descriptionVPNClient.Groups(3).Value) Then
                            intPart = 0
                        ElseIf (descriptionVPNClient.Groups(2).Value = "") Then
                            intPart = CInt(descriptionVPNClient.Groups(3).Value)
                        ElseIf (descriptionVPNClient.Groups(3).Value = "") Then
                            intPart = CInt(descriptionVPNClient.Groups(2).Value)
                        End If

                        Me.galdeNiaNetworkDriverList(intPart) = networkAdaptor
                    End If

                Catch ex As NullReferenceException
                    ' Only NullReferenceException is caught and logged, and enumeration continues
                    ' with the next adapter. Any other exception type leaves GetNics.
                    Log("GetNics Error occured == >> " & ex.ToString())
                End Try

            Next

        Else

            ' Win32_NetworkAdapter is queried in the default root\cimv2 namespace. Its values are
            ' mapped onto the MSFT_NetAdapter numbering so that the rest of the class treats both
            ' branches alike.
            Dim Query As SelectQuery = New SelectQuery("SELECT * FROM Win32_NetworkAdapter")
            Dim Searcher As ManagementObjectSearcher = New ManagementObjectSearcher(Query)

            For Each adapter As ManagementObject In Searcher.[Get]()

                Try
                    Dim operationalStatus As Integer
                    ' StatusInfo 3 maps to 1 and 4 maps to 2; anything else maps to 6. A missing
                    ' StatusInfo converts to 0 through CInt and so lands on 6.
                    Dim nicStatus As Integer = CInt(adapter("StatusInfo"))
                    If (nicStatus = 3) Then
                        'enabled
                        operationalStatus = 1
                    ElseIf (nicStatus = 4) Then
                        'disabled 
                        operationalStatus = 2
                    Else
                        operationalStatus = 6
                    End If

                    Dim adapterType As Integer
                    ' AdapterTypeID 0 maps to 6, 5 maps to 117, 9 maps to 71, and anything else
                    ' maps to 1. A missing value converts to 0 and therefore counts as 6.
                    ' GetFinalNICList keeps only types 6 and 117.
                    Dim nicAdapterType As Integer = CInt(adapter("AdapterTypeID"))

                    If (nicAdapterType = 0) Then
                        'ethernet
                        adapterType = 6
                    ElseIf (nicAdapterType = 5) Then
                        'tap adapter
                        adapterType = 117
                    ElseIf (nicAdapterType = 9) Then
                        'bluetooth
                        adapterType = 71
                    Else
                        adapterType = 1
                    End If

                    Dim networkAdaptor As NetworkAdaptor = New NetworkAdaptor With {
                            .name = If((adapter("Name") Is Nothing), "", adapter("Name")),
                            .description = If((adapter("Description") Is Nothing), "", adapter("Description")),
                            .id = adapter("GUID"),
                            .operationalStatus = operationalStatus,
                            .type = adapterType,
                            .statusChanged = False,
                            .driverManagement = adapter
                            }

                    If Not networkAdaptor.id = "" Then
                        nicList.Add(networkAdaptor)
                    End If

                    Dim adapterName As String = networkAdaptor.name.ToLower()
                    Dim adapterDesc As String = networkAdaptor.description.ToLower()

                    Dim pattern = "(vpn[\s]*(12[0-7]|1[01][0-9]|[1-9][0-9]|[1-9])? - vpn client|vpn client adapter - vpn[\s]*[\#]*[\s]*(12[0-7]|1[01][0-9]|[1-9][0-9]|[1-9])?)"

                    Dim nameVPNClient = Regex.Match(adapterName, pattern, RegexOptions.IgnoreCase)
                    Dim descriptionVPNClient = Regex.Match(adapterDesc, pattern, RegexOptions.IgnoreCase)

                    Dim intPart As Integer = 0
                    If nameVPNClient.Success Then

                        If (nameVPNClient.Groups(2).Value = nameVPNClient.Groups(3).Value) Then
                            intPart = 0
                        ElseIf (nameVPNClient.Groups(2).Value = "") Then
                            intPart = CInt(nameVPNClient.Groups(3).Value)
                        ElseIf (nameVPNClient.Groups(3).Value = "") Then
                            intPart = CInt(nameVPNClient.Groups(2).Value)
                        End If

                        Me.galdeNiaNetworkDriverList(intPart) = networkAdaptor

                    ElseIf descriptionVPNClient.Success Then

                        If (descriptionVPNClient.Groups(2).Value = descriptionVPNClient.Groups(3).Value) Then
                            intPart = 0
                        ElseIf (descriptionVPNClient.Groups(2).Value = "") Then
                            intPart = CInt(descriptionVPNClient.Groups(3).Value)
                        ElseIf (descriptionVPNClient.Groups(3).Value = "") Then
                            intPart = CInt(descriptionVPNClient.Groups(2).Value)
                        End If

                        Me.galdeNiaNetworkDriverList(intPart) = networkAdaptor

                    End If

                Catch ex As NullReferenceException
                    Log("GetNics Error occured == >> " & ex.ToString())
                End Try

            Next
        End If

        ' When no adapter matches, galdeNiaNetworkDriver keeps whatever an earlier call stored. It
        ' is never cleared here.
        If (Me.galdeNiaNetworkDriverList.Count > 0) Then
            ' SortedDictionary orders keys in ascending order, so First gives the lowest number.
            ' Example: keys {3, 0, 12} select the adapter at 0, and keys {5, 2} select the one at
            ' 2.
            Me.galdeNiaNetworkDriver = New SortedDictionary(Of Integer, NetworkAdaptor)(Me.galdeNiaNetworkDriverList).First.Value
        End If


        Return nicList
    End Function
    ''' <summary>
    ''' Pairs adapters from the two snapshots by id and takes each adapter's data from the after
    ''' snapshot. statusChanged is set when the operational status differs, for example 2 before and
    ''' 1 after. The result keeps only types 6 and 117. Changed adapters come first, because True
    ''' sorts above False when descending, then type 6 before 117, then by name.
    ''' </summary>
    Public Function GetFinalNICList() As List(Of NetworkAdaptor)

        Me.NICCollectionFinal = New List(Of NetworkAdaptor)
        ' The VPN map is rebuilt only from adapters present in both snapshots. An adapter found in
        ' only one snapshot is ignored here.
        Me.galdeNiaNetworkDriverList = New Dictionary(Of Integer, NetworkAdaptor)

        ' Nested scan over both lists, so an adapter appears once per matching after-entry.
        For i As Integer = 0 To Me.NICCollectionBefore.Count - 1
            For j As Integer = 0 To Me.NICCollectionAfter.Count - 1

                If (Me.NICCollectionBefore(i).id = Me.NICCollectionAfter(j).id) Then
                    Dim changed As Boolean
                    If Me.NICCollectionBefore(i).operationalStatus = Me.NICCollectionAfter(j).operationalStatus Then
                        changed = False
                    Else
                        changed = True
                    End If
                    Dim networkAdaptor As NetworkAdaptor = New NetworkAdaptor With {
                            .name = Me.NICCollectionAfter(j).name,
                            .description = Me.NICCollectionAfter(j).description,
                            .id = Me.NICCollectionAfter(j).id,
                            .operationalStatus = Me.NICCollectionAfter(j).operationalStatus,
                            .type = Me.NICCollectionAfter(j).type,
                            .statusChanged = changed,
                            .driverManagement = Me.NICCollectionAfter(j).driverManagement
                            }

                    ' Only the lowercased name is checked for wifi or wireless, not the
                    ' description. Excluded adapters still go through the VPN check below.
                    If Not networkAdaptor.name.ToLower().Contains("wifi") And Not networkAdaptor.name.ToLower().Contains("wireless") Then
                        Me.NICCollectionFinal.Add(networkAdaptor)
                    End If


                    Dim pattern = "(vpn[\s]*(12[0-7]|1[01][0-9]|[1-9][0-9]|[1-9])? - vpn client|vpn client adapter - vpn[\s]*[\#]*[\s]*(12[0-7]|1[01][0-9]|[1-9][0-9]|[1-9])?)"

                    ' No ToLower is applied here, but RegexOptions.IgnoreCase gives the same
                    ' result as in GetNics.
                    Dim nameVPNClient = Regex.Match(networkAdaptor.name, pattern, RegexOptions.IgnoreCase)
                    Dim descriptionVPNClient = Regex.Match(networkAdaptor.description, pattern, RegexOptions.IgnoreCase)
                    Dim intPart As Integer = 0

                    If nameVPNClient.Success Then
                        If (nameVPNClient.Groups(2).Value = nameVPNClient.Groups(3).Value) Then
                            intPart = 0
                        ElseIf (nameVPNClient.Groups(2).Value = "") Then
                            intPart = CInt(nameVPNClient.Groups(3).Value)
                        ElseIf (nameVPNClient.Groups(3).Value = "") Then
                            intPart = CInt(nameVPNClient.Groups(2).Value)
                        End If

                        Me.galdeNiaNetworkDriverList(intPart) = networkAdaptor
                    ElseIf descriptionVPNClient.Success Then

                        If (descriptionVPNClient.Groups(2).Value = descriptionVPNClient.Groups(3).Value) Then
                            intPart = 0
                        ElseIf (descriptionVPNClient.Groups(2).Value = "") Then
                            intPart = CInt(descriptionVPNClient.Groups(3).Value)
                        ElseIf (descriptionVPNClient.Groups(3).Value = "") Then
                            intPart = CInt(descriptionVPNClient.Groups(2).Value)
                        End If

                        Me.galdeNiaNetworkDriverList(intPart) = networkAdaptor
                    End If

                End If

            Next
        Next


        If (Me.galdeNiaNetworkDriverList.Count > 0) Then
            Me.galdeNiaNetworkDriver = New SortedDictionary(Of Integer, NetworkAdaptor)(Me.galdeNiaNetworkDriverList).First.Value
        End If

        Return (From nic In Me.NICCollectionFinal Where (nic.type = 6 Or nic.type = 117) Order By nic.statusChanged Descending, nic.type, nic.name Select nic).ToList()

    End Function
    ''' <summary>
    ''' Returns True only when an ICS share exists and its shared (public) side has the same Guid as
    ''' the chosen VPN adapter. The string comparison is exact, including case. It throws
    ''' GaldeNiaDriverNotFoundException when no enumeration has ever found a VPN adapter.
    ''' </summary>
    Public Function IsShared() As Boolean

        ' Refreshes the adapter snapshot, which as a side effect updates galdeNiaNetworkDriver
        ' before the check below.
        Me.RetrieveNICBefore()

        If Me.galdeNiaNetworkDriver Is Nothing Then
            Throw New GaldeNiaDriverNotFoundException("Virtual network driver is not installed.")
        End If

        Try

            Dim currentlySharedConnections As NetShare = IcsManager.GetCurrentlySharedConnections()

            If currentlySharedConnections.Exists Then

                Dim sharedConnection As NETCONLib.INetConnection = currentlySharedConnections.SharedConnection

                Dim sharedGuid As String = IcsManager.GetProperties(sharedConnection).Guid


                If (sharedGuid = Me.galdeNiaNetworkDriver.id) Then
                    Return True
                Else
                    Return False
                End If

            Else
                Return False
            End If


        Catch e As UnauthorizedAccessException
            ' Access errors reach the caller unchanged. The next two catches turn library errors
            ' into this program's own exception types, and any other exception passes through.
            Throw
        Catch ex As NotImplementedException
            Throw New OSNotSupportedException("OS is not suppored for ICS procedure")
        Catch x As FileNotFoundException
            Throw New MSFrameworkCorruptException("The required files for sharing is not found")
        End Try


    End Function
    ''' <summary>
    ''' Re-enumerates adapters to get a current management object for the id. An unknown id does
    ''' nothing, and the call also refreshes galdeNiaNetworkDriver.
    ''' </summary>
    Public Sub RestartNic(deviceID As String)

        Dim nicList As List(Of NetworkAdaptor) = Me.GetNics()
        For Each networkAdaptor In nicList
            If networkAdaptor.id = deviceID Then
                ' MSFT_NetAdapter objects are restarted in one call. The older branch holds
                ' Win32_NetworkAdapter objects, so it disables and then enables the adapter
                ' instead.
                If Me.OSVersion = 2 Then
                    Dim args As String() = New String() {""}
                    networkAdaptor.driverManagement.InvokeMethod("Restart", args)
                Else
                    Dim args As String() = New String() {""}
                    networkAdaptor.driverManagement.InvokeMethod("Disable", args)
                    networkAdaptor.driverManagement.InvokeMethod("Enable", args)
                End If

                ' Only the first adapter with the given id is acted on.
                Exit For
            End If
        Next

    End Sub
    ''' <summary>
    ''' These three wrappers do nothing when no VPN adapter has been chosen. Otherwise they act on
    ''' the adapter recorded at the last enumeration, which the called method re-enumerates anyway.
    ''' </summary>
    Public Sub RestartGaldeNiaNic()
        If Me.galdeNiaNetworkDriver IsNot Nothing Then
            Me.RestartNic(Me.galdeNiaNetworkDriver.id)
        End If
    End Sub
    Public Sub DisableGaldeNia()
        If Me.galdeNiaNetworkDriver IsNot Nothing Then
            Me.DisableNic(Me.galdeNiaNetworkDriver.id)
        End If
    End Sub
    Public Sub EnableGaldeNia()
        If Me.galdeNiaNetworkDriver IsNot Nothing Then
            Me.EnableNic(Me.galdeNiaNetworkDriver.id)
        End If
    End Sub
    ''' <summary>
    ''' Same lookup as RestartNic: an unknown id does nothing, and the call refreshes
    ''' galdeNiaNetworkDriver.
    ''' </summary>
    Public Sub EnableNic(deviceID As String)

        Dim nicList As List(Of NetworkAdaptor) = Me.GetNics()
        For Each networkAdaptor In nicList
            If networkAdaptor.id = deviceID Then
                Dim args As String() = New String() {""}
                networkAdaptor.driverManagement.InvokeMethod("Enable", args)

                Exit For
            End If
        Next

    End Sub
    Public Sub DisableNic(deviceID As String)

        Dim nicList As List(Of NetworkAdaptor) = Me.GetNics()
        For Each networkAdaptor In nicList
            If networkAdaptor.id = deviceID Then
                Dim args As String() = New String() {""}
                networkAdaptor.driverManagement.InvokeMethod("Disable", args)

                Exit For
            End If
        Next

    End Sub
    ''' <summary>
    ''' The netsh result is not inspected, and the function returns 0 on every path.
    ''' </summary>
    Public Function SetIP(deviceID As String, ip_address As String, subnet_mask As String, Optional default_gateway As String = "") As Integer

        Me.SetIPViaNetsh(deviceID, ip_address, subnet_mask, default_gateway)

        Return 0

    End Function
    ''' <summary>
    ''' Re-applies ICS with the same home (private) adapter while keeping its IPv4 setup. For a
    ''' static setup, the first IPv4 address, mask and gateway are read before Share and written
    ''' back after it. For a DHCP setup, DHCP is re-enabled instead. When privateDeviceMetricChange
    ''' is set, the home interface's metric becomes 200, which makes its routes less preferred.
    ''' </summary>
    Public Sub ResetSharing(privateDeviceMetricChange As Boolean)

        Dim currentlySharedConnections As NetShare = IcsManager.GetCurrentlySharedConnections()
        ' When nothing is shared, the method does nothing.
        If currentlySharedConnections.Exists Then
            Dim homeConnection As NETCONLib.INetConnection = currentlySharedConnections.HomeConnection
            Dim homeGuid As String = IcsManager.GetProperties(homeConnection).Guid


            Dim allNetworkInterfaces As NetworkInterface() = NetworkInterface.GetAllNetworkInterfaces()
            Dim privateNetwork As NetworkInterface = Nothing

            For Each net As NetworkInterface In allNetworkInterfaces
                ' The NetworkInterface.Id is compared with the Guid string from IcsManager. If
                ' none matches, error entry 59 from errorDic is shown with a critical icon and no
                ' change is made.
                If net.Id = homeGuid Then
                    privateNetwork = net
                    Exit For
                End If
            Next

            If privateNetwork IsNot Nothing Then
                If privateNetwork.GetIPProperties().GetIPv4Properties.IsDhcpEnabled = False Then

                    Dim ipAddress As String = ""
                    Dim subnetMask As String = ""
                    Dim defaultGateway As String = ""

                    ' If there is no IPv4 address, ipAddress and subnetMask stay "". If there is
                    ' no IPv4 gateway, defaultGateway stays "", and SetIPViaNetsh then leaves it
                    ' out of the command.
                    For Each ip In privateNetwork.GetIPProperties.UnicastAddresses
                        If ip.Address.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                            ipAddress = ip.Address.ToString
                            subnetMask = ip.IPv4Mask.ToString
                            Exit For
                        End If
                    Next

                    For Each gatewayAddress In privateNetwork.GetIPProperties().GatewayAddresses
                        If gatewayAddress.Address.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                            defaultGateway = gatewayAddress.Address.ToString
                            Exit For
                        End If
                    Next

                    ' An empty console name means Share makes no network-profile change.
                    Me.Share(homeGuid, "")
                    Me.SetIP(homeGuid, ipAddress, subnetMask, defaultGateway)

                Else

                    Me.Share(homeGuid, "")
                    Me.EnableDHCP(homeGuid)

                End If

                If (privateDeviceMetricChange) Then
                    'lowerPrivateDeviceMetric
                    Dim privateDeviceInterfaceIndex As Integer = Me.GetInterfaceIndex(privateNetwork.Description)
                    ShellProcessStart("netsh", "interface ipv4 set interface " & privateDeviceInterfaceIndex & " metric=200", True)
                End If

            Else
                MsgBox(errorDic(59), MsgBoxStyle.Critical, "خطا")
            End If

        End If


    End Sub
    Private Sub SetIPViaNetsh(deviceID As String, ip_address As String, subnet_mask As String, default_gateway As String)

        Dim networkDriverDescription As String = ""

        For Each nic In Me.GetNics(True, False)
            If nic.id = deviceID Then
                networkDriverDescription = nic.description
            End If
        Next

        Dim intfIndex As Integer = Me.GetInterfaceIndex(networkDriverDescription)

        Dim args As String = "interface ip set address " & intfIndex & " static " & ip_address & " " & subnet_mask
        If (default_gateway <> "") Then
            args &= " " & default_gateway
        End If

        ShellProcessStart("netsh", args, True)

    End Sub
    ''' <summary>
    ''' Requires galdeNiaNetworkDriver to be set by an earlier enumeration. It returns False if that
    ''' is missing or if IcsManager cannot find either connection. Existing sharing is cleared
    ''' first, then the VPN adapter is shared to the private device. IsShared later checks the first
    ''' argument against the shared side. Finally DHCP is enabled on the VPN adapter.
    ''' </summary>
    Public Function Share(privateDeviceId As String, consoleNicName As String) As Boolean

        Try

            If (Me.galdeNiaNetworkDriver Is Nothing) Then
                Return False
            End If


            Dim galdeNia As NETCONLib.INetConnection = IcsManager.GetConnectionById(Me.galdeNiaNetworkDriver.id)
            If (galdeNia Is Nothing) Then
                Return False
            End If


            Dim privateDevice As NETCONLib.INetConnection = IcsManager.GetConnectionById(privateDeviceId)
            If (privateDevice Is Nothing) Then
                Return False
            End If


            IcsManager.ShareConnection(Nothing, Nothing)
            IcsManager.ShareConnection(galdeNia, privateDevice)
            If (consoleNicName <> "") Then
                ' Moves the named connection to the Private network category through PowerShell
                ' and waits up to 15 seconds.
                ShellProcessStart("PowerShell.exe", String.Format("Set-NetConnectionProfile -InterfaceAlias ""{0}"" -NetworkCategory Private", consoleNicName), True)
            End If
            Me.EnableDHCP(Me.galdeNiaNetworkDriver.id)
            Return True

        Catch x As FileNotFoundException
            ' Only a missing-file error is translated. Other exceptions from IcsManager reach the
            ' caller.
            Throw New MSFrameworkCorruptException("The required files for sharing is not found")
        End Try


    End Function
    ''' <summary>
    ''' Clears all sharing, moves the named connection to the Public category if a name is given,
    ''' and disables the VPN adapter. The disable does nothing when no VPN adapter is chosen. The
    ''' function returns True on every path.
    ''' </summary>
    Public Function UnShare(internetNicName As String) As Boolean

        IcsManager.ShareConnection(Nothing, Nothing)

        If (internetNicName <> "") Then
            ShellProcessStart("PowerShell.exe", String.Format("Set-NetConnectionProfile -InterfaceAlias ""{0}"" -NetworkCategory Public", internetNicName), True)
        End If
        Me.DisableGaldeNia()

        Return True

    End Function
    ''' <summary>
    ''' Uses the same id-to-index lookup as SetIPViaNetsh. netsh is not waited for: the Process
    ''' object is disposed right after Start, which releases only the handle. The command can
    ''' therefore still be running when this method returns.
    ''' </summary>
    Public Sub EnableDHCP(deviceID As String)

        Dim networkDriverDescription As String = ""

        For Each nic In Me.GetNics(True, False)
            If nic.id = deviceID Then
                networkDriverDescription = nic.description
            End If
        Next

        Dim intfIndex As Integer = Me.GetInterfaceIndex(networkDriverDescription)
        Dim args As String = "interface ip set address " & intfIndex & " dhcp"

        Dim process As Process = New Process With {
            .StartInfo = New ProcessStartInfo With {
                .FileName = "netsh",
                .Verb = "RunAs",
                .CreateNoWindow = True,
                .Arguments = args,
                .UseShellExecute = False
            }
            }
        process.Start()
        process.Dispose()

    End Sub
    ''' <summary>
    ''' Runs route print and searches its interface list for the escaped description. Each line must
    ''' have digits, dots, a 17-character field, optional spaces and dots, then the description and
    ''' exactly one more character. With Multiline, $ matches before \n, so that final dot absorbs
    ''' the \r of a CRLF line ending. Example: " 12...00 15 5d 01 02 03 ......X\r" with description
    ''' X gives 12. The first match wins, matching is case-sensitive, and -1 means no line matched.
    ''' </summary>
    Private Function GetInterfaceIndex(interfaceDescription As String) As Integer

        Dim process As Process = New Process With {
            .StartInfo = New ProcessStartInfo With {
                .FileName = "route",
                .Verb = "RunAs",
                .CreateNoWindow = True,
                .Arguments = "print",
                .UseShellExecute = False,
                .RedirectStandardInput = True,
                .RedirectStandardOutput = True
            }
            }

        process.Start()

        ' ReadToEnd returns once route closes its output. The output is fully read before the
        ' object is disposed.
        Dim stdout As String = process.StandardOutput.ReadToEnd()
        process.Dispose()
        Dim pattern As String = "(\d+)\.+.{17}\s*\.*" & Regex.Escape(interfaceDescription) & ".$"
        Dim matches = Regex.Matches(stdout, pattern, RegexOptions.Multiline)
        If matches.Count > 0 Then
            Return CInt(matches(0).Groups(1).Value)
        Else
            Return -1
        End If
    End Function
    ''' <summary>
    ''' Verb only takes effect when UseShellExecute is True, so these commands run with this
    ''' process's own rights. sc, netsh and service changes need the application to be elevated
    ''' already. It returns the started process.
    ''' </summary>
    Friend Shared Function ShellProcessStart(filename As String, Optional args As String = "", Optional waitForExit As Boolean = True) As Process

        Dim process As Process = New Process()
        process.StartInfo.FileName = filename
        process.StartInfo.Verb = "RunAs"
        process.StartInfo.CreateNoWindow = True
        process.StartInfo.Arguments = args
        process.StartInfo.UseShellExecute = False
        process.Start()
        If (waitForExit) Then
            Try
                ' WaitForExit returns after at most 15 seconds even if the process is still
                ' running. Errors are only logged, and the process is returned either way. The
                ' constructor ignores the returned object.
                process.WaitForExit(15000)
            Catch ex As Win32Exception
                Log("Process Error - Win32Exception")
            Catch ex As SystemException
                Log("Process Error - SystemException")
            End Try
        End If
        Return process

    End Function

    ''' <summary>
    ''' Each call appends one entry to LogFile.txt, a relative path that resolves against the
    ''' current directory. The write happens on a new thread, so the caller never waits. A failed
    ''' write is retried after 30 ms: attempts run with i from 0 to 5, giving at most 6 tries. This
    ''' absorbs the file being briefly locked by another log thread. Entries from concurrent calls
    ''' may land in any order.
    ''' </summary>
    Friend Shared Sub Log(logMessage As String)

        Dim writer As Thread = New Thread(Sub()
                                              Dim i As Integer = 0

                                              While True

                                                  Try

                                                      Using w As StreamWriter = New StreamWriter("LogFile.txt", True)

                                                          ' Entry format: a line break, "Log Entry : ", the
                                                          ' long time and long date, then "  :" followed by
                                                          ' the message.
                                                          w.Write(ControlChars.CrLf & "Log Entry : ")
                                                          w.Write("{0} {1}", DateTime.Now.ToLongTimeString(), DateTime.Now.ToLongDateString())
                                                          w.Write("  :{0}", logMessage)
                                                      End Using

                                                      ' A successful write leaves the loop before i is
                                                      ' incremented.
                                                      Exit While

                                                  Catch ex As Exception

                                                      If (i >= 5) Then
                                                          Exit While
                                                      End If

                                                      Thread.Sleep(30)
                                                  End Try

                                                  i = i + 1
                                              End While
                                          End Sub)
        writer.Start()

    End Sub

End Class
