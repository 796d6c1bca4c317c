' Holds application-wide tables of user-facing error texts in a VB module, so every member is
' shared across the whole program and needs no instance. FillErrorDic fills errorDic with 67
' entries keyed 1 to 67, each text starting with the code 1000 plus its key, and callers then look
' up a message by the short key. errorMsg is a second dictionary of the same shape that this
' module creates empty and does not fill. FillErrorDic has to run before any lookup; until then
' errorDic is empty and indexing it throws KeyNotFoundException.
Imports System.Security.AccessControl
Module GlobalVariables

    ''' <summary>
    ''' Created when the module loads, so errorDic starts as an empty dictionary rather than
    ''' Nothing; FillErrorDic writes into whichever instance this field holds at the time it runs.
    ''' </summary>
    Private _errorDic As New Dictionary(Of Integer, String)
    ''' <summary>
    ''' Hands out the dictionary itself, not a copy, so any caller can add, remove or clear entries,
    ''' and a caller that keeps the reference sees later refills made by FillErrorDic.
    ''' </summary>
    Public Property errorDic As Dictionary(Of Integer, String)
        Get
            Return _errorDic
        End Get
        Set(ByVal value As Dictionary(Of Integer, String))
            ' Assigning a new instance detaches references callers took earlier: they keep the old
            ' dictionary, while later FillErrorDic calls fill the new one.
            _errorDic = value
        End Set
    End Property

    ''' <summary>
    ''' Starts empty like _errorDic; nothing in this module adds entries to it.
    ''' </summary>
    Private _errorMsg As New Dictionary(Of Integer, String)
    ''' <summary>
    ''' Same get and set pattern as errorDic, handing out the live dictionary.
    ''' </summary>
    Public Property errorMsg As Dictionary(Of Integer, String)
        Get
            Return _errorMsg
        End Get
        Set(ByVal value As Dictionary(Of Integer, String))
            _errorMsg = value
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds the table from scratch; for example key 27 yields "Error 1027: Username/Password is
    ''' not correct." followed by its hint line. Most entries add a hint after vbCrLf, and a few
    ''' carry three or four lines.
    ''' </summary>
    Public Sub FillErrorDic()
        ' Clearing first lets this method run more than once: Dictionary.Add throws
        ' ArgumentException for a key already present, so a second call without this line would
        ' fail at key 1.
        errorDic.Clear()
        ' Keys run 1 to 67 in order with no gaps, and the code printed in each text is the key
        ' plus 1000, so key 1 is code 1001 and key 67 is code 1067.
        errorDic.Add(1, "Error 1001: The control command library was not found." & vbCrLf & "Please reinstal the application")
        errorDic.Add(2, "Error 1002: An error occurred when opening the associated library." & vbCrLf & "Please try again with adminstrator privilage")
        errorDic.Add(3, "Error 1003: The object was disposed before running." & vbCrLf & "Please reinstal the application")
        errorDic.Add(4, "Error 1004: An error occured when accessing the associated service." & vbCrLf & "Please try again with administrator privilages")
        errorDic.Add(5, "Error 1005: Could not find an empty socket for Network Interface Driver." & vbCrLf & "Please uninstall the virtual network adaptors")
        ' Unlike most entries, key 6 (like keys 28 and 35) describes a condition the message says
        ' is handled automatically, so it asks the user to wait rather than act.
        errorDic.Add(6, "Error 1006: process and service is not running" & vbCrLf & "application will start them automatically. please wait.")
        errorDic.Add(7, "Error 1007: The account setting was not found" & vbCrLf & "Please reinstal the application")
        errorDic.Add(8, "Error 1008: An error occured while trying to get the status" & vbCrLf & "Please reinstal and run with administrator privilage")
        errorDic.Add(9, "Error 1009: Account is disconnected." & vbCrLf & "Please connect the account before getting the status")
        errorDic.Add(10, "Error 1010: An error occured while trying to create network interface." & vbCrLf & "please see the log file for more details")
        errorDic.Add(11, "Error 1011: Could not recieve server list from the source")
        errorDic.Add(12, "Error 1012: Could not find the server list file" & vbCrLf & "please reinstall the application")
        errorDic.Add(13, "Error 1013: Server list is empty, there is no server to connect" & vbCrLf & "please try again later or reinstall the application")
        errorDic.Add(14, "Error 1014: User and pass has not been assigned" & vbCrLf & "please assign the user and pass first")
        errorDic.Add(15, "Error 1015: The user does not have the permission to write the setting file" & vbCrLf & "please run the app with administrator privilage")
        errorDic.Add(16, "Error 1016: The path for saving setting file is not standard" & vbCrLf & "bug")
        errorDic.Add(17, "Error 1017: Argument exception in the path of setting files" & vbCrLf & "bug")
        errorDic.Add(18, "Error 1018: An error occured while trying to read the settings files" & vbCrLf & "The setting file is not found")
        errorDic.Add(19, "Error 1019: An error occured while trying to get the staus." & vbCrLf & "Session status will not work properly.")
        errorDic.Add(20, "Error 1020: An error occured while trying set the user and pass to the ui of application.")
        errorDic.Add(21, "Error 1021: An error occured while trying to get the status of the session.")
        errorDic.Add(22, "Error 1022: Status update thread exited.")
        errorDic.Add(23, "Error 1023: An error occured while tryin to read the output.")
        errorDic.Add(24, "Error 1024: Unauthorized access. File is in use.")
        errorDic.Add(25, "Error 1025: Cannot connect to the server to authorize user." & vbCrLf & "please check your internet connection" & vbCrLf & "Also configure your system date.")
        errorDic.Add(26, "Error 1026: The user has expired." & vbCrLf & "please recharge your account.")
        errorDic.Add(27, "Error 1027: Username/Password is not correct." & vbCrLf & "please enter a correct username and password.")
        errorDic.Add(28, "Error 1028: Wrong App password." & vbCrLf & "App will fix it automatically")
        errorDic.Add(29, "Error 1029: Fatal messages are recieived from the server." & vbCrLf & "Please read them.")
        ' Key 30 ends with the label "Minor Error Code: " and its trailing space, so any text
        ' concatenated onto this value reads as the minor code directly after the label.
        errorDic.Add(30, "Error 1030: An error occured while setting IP on the ethernet device." & vbCrLf & "Minor Error Code: ")
        errorDic.Add(31, "Error 1031: Ethernet network adaptor, which is going to be connected to console, was not found." & vbCrLf & "Please rerun the application.")
        errorDic.Add(32, "Error 1032: An unknown error occured while sharing internet connections." & vbCrLf & "Please try again." & vbCrLf & "Check the log file for more details if the problem is not solved after trying again.")
        errorDic.Add(33, "Error 1033: An error occured while sharing." & vbCrLf & "Please try again later.")
        errorDic.Add(34, "Error 1034: An unknown error occured while unsharing internet connections." & vbCrLf & "Please check the log file for more details.")
        errorDic.Add(35, "Error 1035: GaldeNia virtual network adaptor was not found." & vbCrLf & "Smart Connection will automatically install it.")
        errorDic.Add(36, "Error 1036: Unknown error occured while checking the sharing status." & vbCrLf & "Please check the log file for details.")
        errorDic.Add(37, "Error 1037: Unknown error occured while creating the instance for internet sharing class." & vbCrLf & "Please check the log file for details.")
        errorDic.Add(38, "Error 1038: Unknown error occured while checking the connection status." & vbCrLf & "Please check the log file for details.")
        errorDic.Add(39, "Error 1039: Unknown error occured while starting a process." & vbCrLf & "Please check the log file for details.")
        errorDic.Add(40, "Error 1040: Unknown error occured while stoping status update thread." & vbCrLf & "Please check the log file for details.")
        errorDic.Add(41, "Error 1041: Unknown error occured while checking if the application is running." & vbCrLf & "Please check the log file for details.")
        errorDic.Add(42, "Error 1042: Unknown error occured while checking if the service is running." & vbCrLf & "Please check the log file for details.")
        errorDic.Add(43, "Error 1043: Unknown error occured while creating the registry value." & vbCrLf & "Please send an screenshot to the GaldeNia Admin.")
        errorDic.Add(44, "Error 1044: Unknown error occured while removing the registry value." & vbCrLf & "Please send an screenshot to the GaldeNia Admin.")
        errorDic.Add(45, "Error 1045: An error occured while reading the settings file." & vbCrLf & "The directory was not found.")
        errorDic.Add(46, "Error 1046: An error occured while reading the settings file." & vbCrLf & "The path includes an incorrect or invalid syntax for file name, directory name, or volume label.")
        errorDic.Add(47, "Error 1047: An error occured while reading the settings file." & vbCrLf & "The settings file is not in the correct format.")
        errorDic.Add(48, "Error 1048: An error occured while setting IP on the ethernet device." & vbCrLf & "Please check the log file for details.")
        errorDic.Add(49, "Error 1049: An error occured while saving server list file." & vbCrLf & "Please check the log file for details.")
        errorDic.Add(50, "Error 1050: An error occured while reading server list file." & vbCrLf & "Please check the log file for details.")
        errorDic.Add(51, "Error 1051: An error occured while reading settings file." & vbCrLf & "The path is too long. Please remove and install the GaldeNia application in a shorter path.")
        errorDic.Add(52, "Error 1052: An error occured while reading settings file." & vbCrLf & "Please check the log file for details.")
        errorDic.Add(53, "Error 1053: An error occured while fetching and updating windows time." & vbCrLf & "Please check the log file for details.")
        errorDic.Add(54, "Error 1054: An error occured while writing registry key." & vbCrLf & "Please send the error to the admin.")
        errorDic.Add(55, "Error 1055: Wrong routing mode." & vbCrLf & "Please send the error to the admin.")
        ' Key 56 spans four lines joined by vbCrLf, the most of any entry.
        errorDic.Add(56, "Error 1056: An error occured when trying to reach pinghing service." & vbCrLf & "Please restart the smart connection." & vbCrLf & "If the problem happens again" & vbCrLf & "please read the frequently asked question #27.")
        errorDic.Add(57, "Error 1057: An error occured when trying to reach syncing server." & vbCrLf & "Please restart the smart connection.")
        errorDic.Add(58, "Error 1058: The selected executable file is corrupt" & vbCrLf & "please check the executable file before")
        errorDic.Add(59, "Error 1059: The selected network adapter is not found" & vbCrLf & "please reconfigure console sharing procedure")
        errorDic.Add(60, "Error 1060: The required files for sharing is not found." & vbCrLf & "Please read the frequently asked question #27.")
        errorDic.Add(61, "Error 1061: An error occured while reseting network adapters" & vbCrLf & "Please read the frequently asked question #27.")
        errorDic.Add(62, "Error 1062: An error occured while locking the application" & vbCrLf & "Please send the error to the admin.")
        ' Key 63 has the same wording as key 18; only the code differs, so the key, not the text,
        ' tells the two cases apart.
        errorDic.Add(63, "Error 1063: An error occured while trying to read the settings files" & vbCrLf & "The setting file is not found")
        errorDic.Add(64, "Error 1064: Authentication error occured." & vbCrLf & "Please read the shown message.")
        errorDic.Add(65, "Error 1065: DNS Ping failed." & vbCrLf & "Please read the log file.")
        errorDic.Add(66, "Error 1066: Could not assing DNS on the network adaptor." & vbCrLf & "Please read the log file.")
        ' Key 67 is the last entry; a new message would take key 68 and code 1068 to keep the
        ' key-to-code offset, since Add rejects a key already used.
        errorDic.Add(67, "Error 1067: Cannot connect to the galdenia service due to no international internet access.")
    End Sub
End Module
