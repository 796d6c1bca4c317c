' Parses the text output of a command-line session-status query into properties. The constructor
' first throws if the output contains either error marker. It then matches each "Label | value"
' line with a regex and assigns the captured text to the mapped property through reflection.
' Finally it derives the integer, double, gate and start-time fields from those strings. A
' previous instance can be passed in so the recorded session start time stays stable across
' repeated polls of the same session.
Imports System.Text.RegularExpressions
Public Class SessionStatusContainer
    Public Property settingName As String
    Public Property status As String
    Public Property serverName As String
    Public Property port As String
    Public Property connectionStartTime As String
    Public Property sessionStartTime As String
    Public Property sessionStartTimeAsDate As Date
    Public Property sessionNumbers As String
    Public Property halfDuplex As String
    Public Property qualityOfService As String
    Public Property tcpConnectionsNumbers As String = ""
    Public Property tcpConnectionsNumbersAsInteger As Integer

    Public Property encryption As String
    Public Property compression As String
    Public Property udpAccelerationSupport As String
    Public Property udpAccelerationActive As String
    Public Property sessionName As String
    Public Property connectionName As String

    Public Property uploadTraffic As String
    Public Property uploadTrafficDouble As Double

    Public Property downloadTraffic As String
    Public Property downloadTrafficDouble As Double
    ''' <summary>
    ''' Filled per instance in the constructor: each key is a regex pattern, and each value is the
    ''' string property that pattern's first capture group fills.
    ''' </summary>
    Private Property rePatternToPropertyDictionary As New Dictionary(Of String, System.Reflection.PropertyInfo)

    Public Property connectionGate As String

    Public Sub New(appOutput As String, Optional previousStatus As SessionStatusContainer = Nothing)
        ' Come from cmd/bash result
        Dim accountNotConnectedOutputPattern As String = "Error code: 37"
        Dim accountHasErrorOutputPattern As String = "Error occurred"

        ' The not-connected check runs first, so output containing both markers throws
        ' AccountStatusNotConnectedException.
        If Regex.Match(appOutput, accountNotConnectedOutputPattern).Success Then
            Throw New AccountStatusNotConnectedException(appOutput)
        ElseIf Regex.Match(appOutput, accountHasErrorOutputPattern).Success Then
            Throw New AccountStatusException(appOutput)
        End If

        ' The first pattern captures everything after the pipe up to the line end. The number
        ' pattern captures only a run of digits and commas directly after the pipe, so "|1,234
        ' bytes" yields "1,234".
        Dim baseLineSeparatorRestPattern As String = "\s*[|]([^\n\r]*)"
        Dim baseLineSeparatorNumberRestPattern As String = "\s*[|]([0-9,]*)"

        rePatternToPropertyDictionary.Add("VPN Connection Setting Name" & baseLineSeparatorRestPattern, Me.GetType.GetProperty("settingName"))
        rePatternToPropertyDictionary.Add("Session Status" & baseLineSeparatorRestPattern, Me.GetType.GetProperty("status"))
        rePatternToPropertyDictionary.Add("Server Name" & baseLineSeparatorRestPattern, Me.GetType.GetProperty("serverName"))
        rePatternToPropertyDictionary.Add("Port Number" & baseLineSeparatorRestPattern, Me.GetType.GetProperty("port"))
        rePatternToPropertyDictionary.Add("Connection Started at" & baseLineSeparatorRestPattern, Me.GetType.GetProperty("connectionStartTime"))
        rePatternToPropertyDictionary.Add("Current Session has been Established since" & baseLineSeparatorRestPattern, Me.GetType.GetProperty("sessionStartTime"))
        rePatternToPropertyDictionary.Add("Number of Established Sessions" & baseLineSeparatorRestPattern, Me.GetType.GetProperty("sessionNumbers"))
        rePatternToPropertyDictionary.Add("Half Duplex TCP Connection Mode" & baseLineSeparatorRestPattern, Me.GetType.GetProperty("halfDuplex"))
        rePatternToPropertyDictionary.Add("Qos Function" & baseLineSeparatorRestPattern, Me.GetType.GetProperty("qualityOfService"))
        rePatternToPropertyDictionary.Add("Number of TCP Connections" & baseLineSeparatorRestPattern, Me.GetType.GetProperty("tcpConnectionsNumbers"))
        rePatternToPropertyDictionary.Add("Encryption" & baseLineSeparatorRestPattern, Me.GetType.GetProperty("encryption"))
        rePatternToPropertyDictionary.Add("Use of Compression" & baseLineSeparatorRestPattern, Me.GetType.GetProperty("compression"))
        rePatternToPropertyDictionary.Add("UDP Acceleration is Supported" & baseLineSeparatorRestPattern, Me.GetType.GetProperty("udpAccelerationSupport"))
        rePatternToPropertyDictionary.Add("UDP Acceleration is Active" & baseLineSeparatorRestPattern, Me.GetType.GetProperty("udpAccelerationActive"))
        rePatternToPropertyDictionary.Add("Outgoing Data Size" & baseLineSeparatorNumberRestPattern, Me.GetType.GetProperty("uploadTraffic"))
        rePatternToPropertyDictionary.Add("Incoming Data Size" & baseLineSeparatorNumberRestPattern, Me.GetType.GetProperty("downloadTraffic"))
        ' A label that is absent from the output leaves its property as an empty string, because
        ' an unmatched group's Value is empty.
        For Each rePattern In rePatternToPropertyDictionary.Keys
            rePatternToPropertyDictionary(rePattern).SetValue(Me, Regex.Match(appOutput, rePattern).Groups(1).Value.Trim)
        Next

        Try
            ' An empty or non-numeric count makes CInt throw InvalidCastException, which is mapped
            ' to 0.
            tcpConnectionsNumbersAsInteger = CInt(tcpConnectionsNumbers)
        Catch ex As InvalidCastException
            tcpConnectionsNumbersAsInteger = 0
        End Try

        ' A port text containing "TCP Port 443" maps to G1; anything else, including an empty
        ' string, maps to G2.
        If Regex.Match(port, "TCP Port 443").Success Then
            connectionGate = "G1"
        Else
            connectionGate = "G2"
        End If

        Try
            ' Commas are removed first, so "1,234,567" becomes 1234567. An empty string makes CDbl
            ' throw InvalidCastException.
            uploadTrafficDouble = CDbl(uploadTraffic.Replace(",", ""))
            downloadTrafficDouble = CDbl(downloadTraffic.Replace(",", ""))
        Catch ex As InvalidCastException
            ' When the status reports a completed connection, unparsable traffic is rethrown as an
            ' error. Otherwise both traffic values get -999999, even if the upload value had
            ' parsed.
            If Regex.Match(status, "Connection Completed").Success Then
                Throw
            End If
            uploadTrafficDouble = -999999
            downloadTrafficDouble = -999999
        End Try

        ' The date is not parsed from the text; it is the UTC time when this start string was
        ' first seen. It is copied from previousStatus while the raw string is unchanged, and
        ' stays default when the label is missing.
        If sessionStartTime <> "" Then
            If previousStatus IsNot Nothing AndAlso previousStatus.sessionStartTime = sessionStartTime Then
                sessionStartTimeAsDate = previousStatus.sessionStartTimeAsDate
            Else
                sessionStartTimeAsDate = DateTime.UtcNow
            End If
        End If
    End Sub
End Class
