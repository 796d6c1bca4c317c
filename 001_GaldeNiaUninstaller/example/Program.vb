''' <summary>
''' Prints the message for each error code given on the command line.
''' </summary>
Module Program
    Sub Main(args As String())
        For Each code In args
            Console.WriteLine(code & ": " & GaldeNiaUninstaller.Utilities.GetErrorMessage(CInt(code)))
        Next
    End Sub
End Module
