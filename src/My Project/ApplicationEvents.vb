Imports JK_Bibliotekax_4

Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' An exception that leaves an event handler is shown like the program's other errors and
        ''' the program goes on, with what it has loaded (under Mono it would otherwise end).
        ''' </summary>
        Private Sub MyApplication_UnhandledException(sender As Object, e As Global.Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
            JK_Komunikat(1, 20, "Błąd", e.Exception.Message)
            e.ExitApplication = False
        End Sub

    End Class

End Namespace
