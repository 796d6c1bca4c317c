Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography

''' <summary>
''' Constants are Friend, so code outside this assembly cannot refer to them by name, while
''' GetErrorMessage is Public.
''' </summary>
Public Class Utilities

#Region "Win32 Constants"

    ' Generic function success code
    Friend Const ERROR_SUCCESS As Integer = 0

    Friend Const ERROR_INVALID_FUNCTION As Integer = 1

    ' File not found
    Friend Const ERROR_FILE_NOT_FOUND As Integer = 2

    ' Path not found
    Friend Const ERROR_PATH_NOT_FOUND As Integer = 3

    ' Denial of access to file
    Friend Const ERROR_ACCESS_DENIED As Integer = 5

    ' Insufficient memory
    Friend Const ERROR_NOT_ENOUGH_MEMORY As Integer = 8

    Friend Const ERROR_BAD_ENVIRONMENT As Integer = 10

    ' Attempt to load a program with an incorrect format
    Friend Const ERROR_BAD_FORMAT As Integer = 11

    ' Access code invalid
    Friend Const ERROR_INVALID_ACCESS As Integer = 12

    ' Data invalid
    Friend Const ERROR_INVALID_DATA As Integer = 13

    Friend Const ERROR_INVALID_PARAMETER As Integer = 87

    ''' <summary>
    ''' This value falls in the Windows Installer range of 1601 to 1625 despite where it is placed
    ''' here.
    ''' </summary>
    Friend Const ERROR_BAD_CONFIGURATION As Integer = 1610

    Friend Const ERROR_NO_MORE_ITEMS As Integer = 259

    Friend Const ERROR_CALL_NOT_IMPLEMENTED As Integer = 120

    ' The Windows Installer service could not be accessed. 
    ' This can occur if the Windows Installer is not correctly installed.
    ' Contact your support personnel for assistance.
    Friend Const ERROR_INSTALL_SERVICE_FAILURE As Integer = 1601

    ' User cancel installation
    Friend Const ERROR_INSTALL_USEREXIT As Integer = 1602

    ' Fatal error during installation
    Friend Const ERROR_INSTALL_FAILURE As Integer = 1603

    ' Installation suspended, incomplete
    Friend Const ERROR_INSTALL_SUSPEND As Integer = 1604

    ' This action is only valid for products that are currently installed
    Friend Const ERROR_UNKNOWN_PRODUCT As Integer = 1605

    ' Feature ID not registered
    Friend Const ERROR_UNKNOWN_FEATURE As Integer = 1606

    ' Component ID not registered
    Friend Const ERROR_UNKNOWN_COMPONENT As Integer = 1607

    ' Unknown property
    Friend Const ERROR_UNKNOWN_PROPERTY As Integer = 1608

    ' Handle is in an invalid state
    Friend Const ERROR_INVALID_HANDLE_STATE As Integer = 1609

    ' Another installation is already in progress. Complete that installation before 
    ' proceeding with this install.
    Friend Const ERROR_INSTALL_ALREADY_RUNNING As Integer = 1618

    ' This installation package could not be opened. Verify that the package exists 
    ' and that you can access it, or contact the application vendor to verify that this 
    ' is a valid Microsoft Windows Installer package.
    Friend Const ERROR_INSTALL_PACKAGE_OPEN_FAILED As Integer = 1619

    ' This installation package could not be opened. Contact the application vendor to 
    ' verify that this is a valid Microsoft Windows Installer package.
    Friend Const ERROR_INSTALL_PACKAGE_INVALID As Integer = 1620

    ' There was an error starting the Windows Installer service user interface. Contact 
    ' your support personnel.
    Friend Const ERROR_INSTALL_UI_FAILURE As Integer = 1621

    ' There was an error opening installation log file. Verify that the specified log file 
    ' location exists and that you can write to it.
    Friend Const ERROR_INSTALL_LOG_FAILURE As Integer = 1622

    ' This language of this installation package is not supported by your system.
    Friend Const ERROR_INSTALL_LANGUAGE_UNSUPPORTED As Integer = 1623

    ' This installation package is not supported by this processor type. Contact your 
    ' product vendor.
    Friend Const ERROR_INSTALL_PACKAGE_REJECTED As Integer = 1625

#End Region

#Region "Miscellaneous"

    ''' <summary>
    ''' Only ERROR_INVALID_PARAMETER and ERROR_SUCCESS get their own text; every other code,
    ''' including all the installer codes above, gets the generic message. A string is returned for
    ''' every input, never Nothing.
    ''' </summary>
    Public Shared Function GetErrorMessage(ByVal errorCode As Integer) As String
        ' Each Case must stay a distinct value, because only the first matching Case runs.
        Select Case errorCode
            Case ERROR_INVALID_PARAMETER
                Return "An invalid parameter was passed to the function."
            Case ERROR_SUCCESS
                Return "The operation completed successfully."
            Case Else
                ' For example, 1603 gives "Unknown error code: 1603", and a negative value such as
                ' -5 keeps its sign: "Unknown error code: -5".
                Return String.Format("Unknown error code: {0}", errorCode)
        End Select
    End Function

#End Region
End Class
