' Stand-in for the maker's library JK_Bibliotekax_4: the settings, the company database, the ERP
' login, messages and small helpers. Only what the program calls.
Imports System.Configuration
Imports System.Data.Common
Imports System.Globalization
Imports Npgsql

Public Module JK_Module1
    ''' <summary>The program's additional parameters, shown and changed in Form_Pusta._Form_Opcje.</summary>
    Public MyApp_Par_Dodatkowe As New JK_Struktury.MyApp_Par_Dodatkowe_Class

    ' Flags for the maker's update server, which is not here.
    Public _Wspolpraca_Z_Optima As Boolean
    Public _Sprawdzac_Wersje As Boolean

    Public _Czy_Wersja_Demo As Boolean = True
    Public _Licencja_WersjaNr As Integer

    Public _Serwer As String = ""
    Public _Serwer_User As String = ""
    Public _Serwer_Haslo As String = ""
    Public _Serwer_Integrated_Security As Boolean

    Public Connection_Baza As DbConnection
    Public Tabela_WykonajPolecenie_Baza_Command As DbCommand

    Public JK_OPT_Login As CDNBase.Login
    Public JK_OPT_Sesja As CDNBase.AdoSession

    ''' <summary>
    ''' Opens the company database of the settings and asks the licence server for these ERP modules.
    ''' Forma.Tag is True when the database is open, else False (after the message, where asked).
    ''' </summary>
    Public Sub Ustal_Connection(Forma As Form, Sprawdz_Licencje As Boolean, Moduly As String, Pokaz_Blad As Boolean)
        Dim ustawienia = ConfigurationManager.AppSettings
        _Serwer = ustawienia("Serwer")
        _Serwer_User = ustawienia("Serwer_User")
        _Serwer_Haslo = ustawienia("Serwer_Haslo")
        _Serwer_Integrated_Security = ustawienia("Serwer_Integrated_Security") = "True"
        Try
            Connection_Baza = New NpgsqlConnection(New NpgsqlConnectionStringBuilder With {.Host = _Serwer,
                .Database = ustawienia("Baza"), .IntegratedSecurity = _Serwer_Integrated_Security,
                .Username = _Serwer_User, .Password = _Serwer_Haslo}.ToString)
            Connection_Baza.Open()
            Tabela_WykonajPolecenie_Baza_Command = Connection_Baza.CreateCommand()
            If Sprawdz_Licencje Then _Licencja_WersjaNr = Licencja_Wersja(Application.ProductName, Moduly)
            _Czy_Wersja_Demo = _Licencja_WersjaNr = 0
            Forma.Tag = True
        Catch ex As Exception
            If Pokaz_Blad Then JK_Komunikat(1, 20, "Błąd", "Brak połączenia z bazą danych!|" & ex.Message)
            Forma.Tag = False
        End Try
    End Sub

    Public Function Tabela_Select(Kolumny As String, Tabela As String, Warunek As String, Optional Sortowanie As String = "") As DataTable
        Tabela_WykonajPolecenie_Baza_Command.CommandText = "SELECT " & Kolumny & " FROM " & Tabela & " WHERE " & Warunek &
            If(Sortowanie = "", "", " ORDER BY " & Sortowanie)
        Dim wynik As New DataTable
        wynik.Load(Tabela_WykonajPolecenie_Baza_Command.ExecuteReader())
        Return wynik
    End Function

    ' The maker's statistics and messages tables belong to its update server, which is not here.
    Public Sub Tabeal_STAT()
    End Sub

    Public Sub Tabeal_Komunikaty()
    End Sub

    ''' <summary>
    ''' Logs the operator (the settings' one when Nothing) in to the company chosen in Firmy. The
    ''' stand-in has no login window, whatever Okno_Logowania asks, and needs no licence modules.
    ''' </summary>
    Public Function JK_CDN_Logowanie_OPT(Moduly As String, Firmy As ToolStripComboBox, Aplikacja As CDNBase.ApplicationClass,
                                         ByRef Login As CDNBase.Login, Okno_Logowania As Boolean, Operator_Kod As String,
                                         Pokaz_Komunikat_OK As Boolean) As Boolean
        Try
            Login = Aplikacja.Login(If(Operator_Kod, ConfigurationManager.AppSettings("Operator")), Firmy.SelectedItem.value)
            If Pokaz_Komunikat_OK Then JK_Komunikat(2, 20, "", "Zalogowano do firmy: " & Firmy.Text)
            Return True
        Catch ex As Exception
            JK_Komunikat(1, 20, "Błąd logowania", "Nie udało się zalogować do firmy " & Firmy.Text & "!|" & ex.Message)
            Return False
        End Try
    End Function

    Public Sub Wylogowanie()
        JK_OPT_Sesja = Nothing
        JK_OPT_Login = Nothing
    End Sub

    Public Sub TSL_Status_Ustaw_IkoneTekst(Forma As Form_Pusta, Ikona As Image, Tekst As String)
        Forma.TSL_Status.Image = Ikona
        Forma.TSL_Status.Text = Tekst
        Forma.SS_Dolny.Refresh()
    End Sub

    ''' <summary>A message box: Typ 1 an error, 2 information, other plain; "|" breaks the line.</summary>
    Public Sub JK_Komunikat(Typ As Integer, Nr As Integer, Tytul As String, Tekst As String)
        MessageBox.Show(Tekst.Replace("|", vbCrLf), Tytul, MessageBoxButtons.OK,
                        If(Typ = 1, MessageBoxIcon.Error, If(Typ = 2, MessageBoxIcon.Information, MessageBoxIcon.None)))
    End Sub

    ''' <summary>Does nothing: a place for a breakpoint.</summary>
    Public Sub oo()
    End Sub

    Public Function JK_LastChar(Tekst As String, Znak As String) As String
        Return If(Tekst.EndsWith(Znak), Tekst, Tekst & Znak)
    End Function

    ''' <summary>An ISO or Polish date, with or without the time; Nothing when the text is no date.</summary>
    Public Function JK_Data_Parse(Tekst As String) As Date?
        Dim data As Date
        If Date.TryParseExact(Tekst.Trim, {"yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd'T'HH:mm:ss", "yyyy-MM-dd HH:mm",
                                           "dd.MM.yyyy", "dd.MM.yyyy HH:mm:ss", "dd-MM-yyyy", "dd.MM.yyyy HH:mm"},
                              CultureInfo.InvariantCulture, DateTimeStyles.None, data) Then Return data
        Return Nothing
    End Function

End Module

''' <summary>The user's own values of the additional parameters, kept in the registry.</summary>
Public Module JK_Rejestry
    Private ReadOnly Klucz As String = "Software\JK_Bibliotekax_4\" & Application.ProductName

    ''' <summary>The user's saved value, else the registered default ("" for an unknown name).</summary>
    Public Function Rejestr_Odczytaj(Nazwa As String) As Object
        Dim parametr = MyApp_Par_Dodatkowe.Lista.Find(Function(p) p.Nazwa = Nazwa)
        Using k = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(Klucz)
            Return If(k?.GetValue(Nazwa), If(parametr?.Wartosc_Domyslna, ""))
        End Using
    End Function

    Public Sub Rejestr_Zapisz(Nazwa As String, Wartosc As String)
        Using k = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(Klucz)
            k.SetValue(Nazwa, Wartosc)
        End Using
    End Sub
End Module

Public Module JK_Wielofirmowosc_Module
    ''' <summary>Fills the company list with the settings' databases and selects the current one.</summary>
    Public Sub JK_OPT_Wielofirmowosc(Forma As Form_Pusta, Pokaz As Boolean)
        Dim ustawienia = ConfigurationManager.AppSettings
        With Forma.TSCB_Wielofirmowosc
            .Items.Clear()
            For Each baza In ustawienia("Bazy").Split(";"c)
                .Items.Add(New JK_Element With {.value = baza})
                If baza = ustawienia("Baza") Then .SelectedIndex = .Items.Count - 1
            Next
            .Visible = Pokaz
        End With
    End Sub

    Public Class JK_Element
        Public Property value As String

        Public Overrides Function ToString() As String
            Return value
        End Function
    End Class
End Module

Public Module JK_Funkcje_Graficzne
    ''' <summary>Buttons show their flat border colour while the mouse is over them.</summary>
    Public Sub JK_Dodaj_Handler_MouseEnter_Leave(Kontrolka As Control)
        For Each c As Control In Kontrolka.Controls
            If TypeOf c Is Button Then
                AddHandler c.MouseEnter, Sub(s, e) DirectCast(s, Button).FlatStyle = FlatStyle.Flat
                AddHandler c.MouseLeave, Sub(s, e) DirectCast(s, Button).FlatStyle = FlatStyle.Standard
            End If
            JK_Dodaj_Handler_MouseEnter_Leave(c)
        Next
    End Sub
End Module

Public Module JK_Reduktor_Pamieci
    Public Sub JK_Redukuj_Pamiec()
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub
End Module

Public Module JK_NIP
    Private ReadOnly Kraje_UE As String = "AT Austria|BE Belgia|BG Bułgaria|HR Chorwacja|CY Cypr|CZ Czechy|DK Dania|" &
        "EE Estonia|FI Finlandia|FR Francja|GR Grecja|ES Hiszpania|NL Holandia|IE Irlandia|LT Litwa|LU Luksemburg|" &
        "LV Łotwa|MT Malta|DE Niemcy|PL Polska|PT Portugalia|RO Rumunia|SK Słowacja|SI Słowenia|SE Szwecja|HU Węgry|IT Włochy"

    ''' <summary>The ISO code of an EU country given by its Polish name or code; "" for any other.</summary>
    Public Function JK_Oddaj_Kraj_UE_ISO(Kraj As String) As String
        Dim szukany = Kraj.Trim.ToUpper
        If szukany = "" Then Return ""
        For Each k In Kraje_UE.Split("|"c)
            If szukany = k.Substring(0, 2) OrElse szukany = k.Substring(3).ToUpper Then Return k.Substring(0, 2)
        Next
        Return ""
    End Function
End Module

''' <summary>The maker's progress window; the program makes one and calls none of its members.</summary>
Public Class JK_Progress
End Class
