Public Class Utilities
    ''' <summary>
    ''' Each value is the errorDic key whose text describes the error.
    ''' </summary>
    Public Enum SoftErrorType
        AppExecutableNotFound = 1
        EnableServerSideTurboModeOnVpnEngineFail = 7
        AppSettingWriteAccessDenied = 15
        AppSettingWriteBadPath = 17
        AppSettingWriteFail = 24
        UnlockAppDirectoryNotFound = 45
        UnlockAppCausedFullFillPath = 51
        UnknownExceptionError = 62
    End Enum
End Class
