''' <summary>
''' Checks that GetErrorMessage has fixed texts for codes 87 and 0 and numbers any other code,
''' including negative ones. It also checks that filling the English error dictionary twice leaves
''' keys 1 to 67, each text prefixed with its code plus 1000. Finally it checks that the Persian
''' dictionary has a text for every SoftErrorType value.
''' </summary>
Public Class ErrorTextTests
    <Fact>
    Public Sub GetErrorMessageHasTwoOwnTextsAndANumberedOne()
        Assert.Equal("An invalid parameter was passed to the function.", GaldeNiaUninstaller.Utilities.GetErrorMessage(87))
        Assert.Equal("The operation completed successfully.", GaldeNiaUninstaller.Utilities.GetErrorMessage(0))
        Assert.Equal("Unknown error code: 1603", GaldeNiaUninstaller.Utilities.GetErrorMessage(1603))
        Assert.Equal("Unknown error code: -5", GaldeNiaUninstaller.Utilities.GetErrorMessage(-5))
    End Sub

    <Fact>
    Public Sub FillErrorDicNumbersKeysOneToSixtySevenAndCanRunTwice()
        ' Filling twice checks that a repeated fill neither throws on existing keys nor adds extra
        ' ones.
        GlobalVariables.FillErrorDic()
        GlobalVariables.FillErrorDic()
        Assert.Equal(Enumerable.Range(1, 67), GlobalVariables.errorDic.Keys.OrderBy(Function(key) key))
        For Each key In GlobalVariables.errorDic.Keys
            ' For key 5, for example, the text must start with "Error 1005:".
            Assert.StartsWith("Error " & (1000 + key) & ":", GlobalVariables.errorDic(key))
        Next
    End Sub

    <Fact>
    Public Sub PersianTextsCoverEverySoftErrorType()
        GlobalVariablesFa.FillErrorDic()
        For Each errorType As Integer In [Enum].GetValues(GetType(Utilities.SoftErrorType))
            Assert.True(GlobalVariablesFa.errorDic.ContainsKey(errorType), "no text for key " & errorType)
        Next
    End Sub
End Class
