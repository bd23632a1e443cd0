' Stand-in for the maker's licence server. There is none here: it always refuses, so the program
' runs as the demo.
Friend Module Licencja

    ''' <summary>The licensed version of the program for these ERP modules; 0 means no licence.</summary>
    Friend Function Licencja_Wersja(Program As String, Moduly As String) As Integer
        Return 0
    End Function

End Module
