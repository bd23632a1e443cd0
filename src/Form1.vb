' Imports rVAT text exports into the accounting database as VAT register records, and fills in
' KSeF numbers, KSeF receipt dates and GTU codes from an Excel sheet. Loading and saving are
' separate steps. Wczytaj_PLIK_rVAT parses the file into _Dokumenty_VAT, with DodajPozycje
' building each rate line, and Button_Wczytaj_XLS_KSeF_Click reads the sheet into _DataTable_KSeF.
' After a CDN login, Dodaj_rVAT builds one VAT record per parsed document, finding the contractor
' by NIP or getting one from Dodaj_KNT_New or Uzyj_KNT_Nieokreslony_New, and pairs it with a KSeF
' row. Dodaj_XLS_KSeF instead updates records already in the database. The register combos and the
' category labels chosen on the form feed every record, a company change reconnects and clears
' them, and the save buttons are enabled by a successful load and disabled after each run.
Imports System.Data.SqlClient
Imports JK_Bibliotekax_4

Public Class Form1
    Public GenerujDokumenty_BLAD As Boolean = False
    Public JK_Progres As New JK_Bibliotekax_4.JK_Progress
    ''' <summary>
    ''' Raw rows of the rVAT file as read by the CSV parser. Each row becomes one entry in
    ''' _Dokumenty_VAT, and the table is replaced on every load.
    ''' </summary>
    Public _DataTable As New DataTable()
    ''' <summary>
    ''' Late-bound contractor collection from sesja_KNT. Dodaj_KNT_New sets it and uses it to check
    ''' NIPs and add records.
    ''' </summary>
    Dim Podmioty
    ''' <summary>
    ''' True until Form1_Load finishes. While it is true, TSCB_Wielofirmowosc_SelectedIndexChanged
    ''' returns at once.
    ''' </summary>
    Public _load As Boolean = True
    ''' <summary>
    ''' Session used only for contractor work, kept apart from JK_OPT_Sesja. Each call of
    ''' Dodaj_KNT_New or Uzyj_KNT_Nieokreslony_New replaces it.
    ''' </summary>
    Dim sesja_KNT As CDNBase.AdoSession
    ''' <summary>
    ''' Documents parsed by the last rVAT load and consumed by Dodaj_rVAT. A new load that reaches
    ''' the file-reading step starts a fresh collection.
    ''' </summary>
    Dim _Dokumenty_VAT As New JK_Bibliotekax_4.JK_Struktury.Dokumenty_VAT_Class
    ''' <summary>
    ''' Read from the settings in Form1_Load. When NIP validation fails, it decides whether
    ''' Dodaj_KNT_New creates a contractor under the source code or falls back to !NIEOKREŚLONY!.
    ''' </summary>
    Public _Uzyj_Kodu_Jako_Akronimu As Boolean = False
    ''' <summary>
    ''' Defaults to True and is overwritten in Form1_Load from the firm setting. When False,
    ''' Dodaj_KNT_New treats every NIP as valid.
    ''' </summary>
    Dim sprawdzanie_NIP As Boolean = True
#Region "Form"

    ''' <summary>
    ''' Registers the extra settings as name, default value and group, with a list type and Tak/Nie
    ''' choices for the yes/no ones. It then sets up the database connection. When Me.Tag is False
    ''' after Ustal_Connection, End stops the application before the form is shown.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        '------------------- DODATKOWE PARAMETRY --------------------
        JK_Module1.MyApp_Par_Dodatkowe.AddNew("Użyj kodu kontrahenta jako akronimu w Optimie <Tak/Nie>", "Tak", "Ustawienia importu", JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.List, {"Tak", "Nie"})

        ' The "XLS KSeF" group names the sheet and the columns read from the KSeF workbook. A
        ' column setting of "BRAK" turns that NIP condition or the GTU code off in Dodaj_rVAT and
        ' Dodaj_XLS_KSeF.
        JK_Module1.MyApp_Par_Dodatkowe.AddNew("Nazwa arkusza z numerami KSeF", "Faktury KSeF", "XLS KSeF")
        JK_Module1.MyApp_Par_Dodatkowe.AddNew("Nazwa kolumny z numerem faktury do parowania", "Numer faktury", "XLS KSeF")
        JK_Module1.MyApp_Par_Dodatkowe.AddNew("Kasuj zera wiodące z kolumny z numerem faktury do parowania", "Nie", "XLS KSeF", JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.List, {"Tak", "Nie"})
        JK_Module1.MyApp_Par_Dodatkowe.AddNew("Nazwa kolumny z numerem NIP nabywcy do parowania (opconalnie)", "BRAK", "XLS KSeF")
        JK_Module1.MyApp_Par_Dodatkowe.AddNew("Nazwa kolumny z numerem NIP sprzedawcy do parowania (opconalnie)", "BRAK", "XLS KSeF")
        JK_Module1.MyApp_Par_Dodatkowe.AddNew("Nazwa kolumny z Nr KSeF", "Numer KSeF", "XLS KSeF")
        JK_Module1.MyApp_Par_Dodatkowe.AddNew("Nazwa kolumny z Datą repozytorium KSeF", "Data zapisu w KSeF", "XLS KSeF")
        JK_Module1.MyApp_Par_Dodatkowe.AddNew("Nazwa kolumny z GTU", "BRAK", "XLS KSeF")

        JK_Funkcje_Graficzne.JK_Dodaj_Handler_MouseEnter_Leave(Me)
        _Wspolpraca_Z_Optima = True
        _Sprawdzac_Wersje = True
        Ustal_Connection(Me, True, "KB;KP", True)

        If Me.Tag = False Then
            End
        End If

    End Sub

    ''' <summary>
    ''' Prepares the form once it is created: status strips, company list, the NIP-check and acronym
    ''' settings, and the register combos.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles Me.Load
        SS_Gorny.Visible = True
        SS_Dolny.Visible = True

        _Czy_Wersja_Demo = _Czy_Wersja_Demo
        JK_Wielofirmowosc_Module.JK_OPT_Wielofirmowosc(Me, True)

        ' Processes pending window messages so the form can repaint before the database queries
        ' that follow.
        My.Application.DoEvents()

        ' sprawdzanie_NIP becomes True only when Fir_Wartosc equals "1" in the firm row selected
        ' by fir_numer. If no row comes back, it keeps its default of True.
        Dim tDataTable As DataTable = Tabela_Select("Fir_Wartosc", "cdn.Firma", "fir_numer=1494")
        If tDataTable.Rows.Count > 0 Then
            sprawdzanie_NIP = tDataTable.Rows(0)("Fir_Wartosc") = "1"
        End If

        ' The comparison is case-insensitive after trimming, so only "Tak" in any letter case
        ' turns the setting on.
        _Uzyj_Kodu_Jako_Akronimu = JK_Rejestry.Rejestr_Odczytaj("Użyj kodu kontrahenta jako akronimu w Optimie <Tak/Nie>").ToString.Trim.ToUpper = "TAK"

        ' From here on, a change of company selection reconnects to the database. Before this, the
        ' handler ignores selection changes made while the form loads.
        _load = False

        TSL_Status.Visible = True
        TSL_Status.Text = ""

        ' Fills the purchase and sales register combos from the connected database. Dodaj_rVAT
        ' later reads their selected values.
        Wczytaj_Rejestry()

    End Sub


#End Region

#Region "Wczytaj plik rVAT"

    ''' <summary>
    ''' Parses an rVAT text file into _Dokumenty_VAT. It clears both loaded tables and disables both
    ''' save buttons before the dialog opens, so a cancelled dialog leaves nothing that can be
    ''' saved.
    ''' </summary>
    Private Sub Wczytaj_PLIK_rVAT()
        Button_Zapisz.Text = "Rozpocznij import"
        _DataTable = New DataTable
        _DataTable_KSeF = New DataTable

        ' Button_Zapisz is enabled again only after the whole file has been read without an
        ' exception.
        Button_Zapisz.Enabled = False
        Button_Zapisz_XLS_KSeF.Enabled = False

        OpenFileDialog1.Filter = "plik rVAT|*.txt"
        OpenFileDialog1.FileName = "*.txt"
        If Me.OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.Refresh()

            ' A new collection is created only once a file is confirmed. Documents from an earlier
            ' load are dropped here, not on cancel.
            _Dokumenty_VAT = New JK_Bibliotekax_4.JK_Struktury.Dokumenty_VAT_Class
            ' The file name is preset to "*.txt", so a confirmed dialog that still holds that
            ' pattern means no real file was chosen and nothing is read.
            If OpenFileDialog1.FileName <> "*.txt" Then
                Try
                    Dim _ODLICZENIA As Integer
                    Dim _RodzajZakupu As Integer
                    Dim _Encoding As System.Text.Encoding = System.Text.Encoding.GetEncoding("Windows-1250")

                    Dim oFile As System.IO.StreamReader = New System.IO.StreamReader(OpenFileDialog1.FileName, _Encoding)

                    ' The whole file is copied in Windows-1250 to JK_Import_rVAT.tmp in the temp
                    ' folder, overwriting any earlier copy. The CSV parser then reads that copy by
                    ' folder and file name.
                    Dim sOutFile As System.IO.StreamWriter = New System.IO.StreamWriter(JK_LastChar(My.Computer.FileSystem.SpecialDirectories.Temp, "\") & "JK_Import_rVAT.tmp", False, _Encoding)
                    sOutFile.Write(oFile.ReadToEnd())
                    oFile.Close()
                    sOutFile.Close()

                    ' Fields are split on commas, with double quotes as the text qualifier. The
                    ' column indexes used below are positions in this table, with index 0 being
                    ' the source program identifier.
                    _DataTable = JK_Wczytaj_Pliki.Wczytaj_plik_CSV(Me, JK_LastChar(My.Computer.FileSystem.SpecialDirectories.Temp, "\"), "JK_Import_rVAT.tmp", ",", """", "", False)

                    If _DataTable.Rows.Count > 0 Then
                        Dim _Dokument_VAT As JK_Bibliotekax_4.JK_Struktury.Dokument_VAT_Class
                        Dim r As Integer = 0
                        ' Each row of the file yields one document, and r only drives the progress
                        ' text.
                        For Each _pR As DataRow In _DataTable.Rows
                            r += 1

                            TSL_Status_Ustaw_IkoneTekst(Me, My.Resources.STOPY_16x16, "Wczytywanie danych (" & r & " z " & _DataTable.Rows.Count & ") ...")

                            ' Each date field gets "20" in front and its slashes turned into
                            ' hyphens before CDate, so "24/03/15" becomes "2024-03-15". Only the
                            ' due date below has its own Try. Any other unparsable date or number
                            ' in a row ends the whole load in the outer Catch.
                            _Dokument_VAT = New JK_Bibliotekax_4.JK_Struktury.Dokument_VAT_Class
                            '0) Identyfikator programu źródłowego "RPKUZYS 4.13.201" dla faktur, "KPSPRZEDAZ 4.13.202" dla Sprzedaży, "KPWNT 4.13.206" dla WNT,  "ENT 4.13.204" dla ENT, "KPZAKUP 4.13.203" dla dokumentów zakupu, "MAGOTWB 4.13.212" dla paragonów z CRU, "MAGFVCO 4.13.213" dla faktur VAT z CRU
                            '1) Rodzaj rejestru
                            _Dokument_VAT.Rejestr = ("" & _pR(1)).ToString.ToUpper
                            '2) Data wystawienia dokumentu VAT
                            _Dokument_VAT.DataWystawienia = CDate(("20" & _pR(2)).ToString.Replace("/", "-"))
                            ' The record date starts equal to the issue date. Dodaj_rVAT falls
                            ' back to the operation date only when this date is 0001-01-01.
                            _Dokument_VAT.DataZapisu = _Dokument_VAT.DataWystawienia
                            '3) Data operacji
                            _Dokument_VAT.DataOperacji = CDate(("20" & _pR(3)).ToString.Replace("/", "-"))
                            ' The exchange-rate, tax-obligation and deduction dates all follow the
                            ' operation date from column 3.
                            _Dokument_VAT.DataKursu = _Dokument_VAT.DataOperacji
                            _Dokument_VAT.DataObowiazkuPodatkowego = _Dokument_VAT.DataOperacji
                            _Dokument_VAT.DataPrawaOdliczenia = _Dokument_VAT.DataOperacji
                            '4) Nie importujemy.
                            '5) Numer dokumentu VAT
                            _Dokument_VAT.NrDokumentu = _pR(5) & ""
                            '6) Faktura wystawiona na podstawie faktury lub faktura korygująca fakturę:
                            _Dokument_VAT.KorektaDo = _pR(6) & ""
                            '7) Pole musi przyjmować wartość
                            Select Case _pR(7) & ""
                                ' Column 7 picks the register type: 1 is purchase and 2 is sales,
                                ' and an empty register name in column 1 gets a default name.
                                ' Codes 3, 4 and any other value leave TypRejestru as the new
                                ' object has it.
                                Case 1
                                    _Dokument_VAT.TypRejestru = _Dokument_VAT.TypRejestru.ZakupuVAT
                                    If _Dokument_VAT.Rejestr.Trim = "" Then _Dokument_VAT.Rejestr = "ZAKUP"
                                Case 2
                                    _Dokument_VAT.TypRejestru = _Dokument_VAT.TypRejestru.SprzedażyVAT
                                    If _Dokument_VAT.Rejestr.Trim = "" Then _Dokument_VAT.Rejestr = "SPRZEDAŻ"
                                Case 3
                                    'nota odsetkowa
                                Case 4
                                    'nota obciążenie bank
                            End Select
                            '8) korekta nieokresowa
                            _Dokument_VAT.Korekta = IIf(_pR(8) & "" = 1, JK_Struktury._Tak_Nie.Tak, JK_Struktury._Tak_Nie.Nie)
                            '9) Wskaźnik prawa do odliczenia dla faktur zakupu lub komunikat CKR_PIS_PRZ
                            _ODLICZENIA = _pR(9) & ""
                            '10) Wskaźnik WTT (0-zwykła, 1-pozostałe, 64-WTT)
                            _RodzajZakupu = _pR(10) & ""
                            '12) Kod wg listy podmiotów.
                            _Dokument_VAT.Podmiot.Kod = _pR(12) & ""
                            '13) Nazwa kontrahenta - instytucja
                            _Dokument_VAT.Podmiot.Nazwa_rozbij_na_123(_pR(13) & "")
                            '14) Nazwa kontrahenta - nazwisko firma
                            _Dokument_VAT.Podmiot.Nazwa_rozbij_na_123(_Dokument_VAT.Podmiot.Nazwa & (_pR(14) & ""))
                            '15) Ulica i nr domu
                            _Dokument_VAT.Podmiot.Adres.Ulica = _pR(15) & ""
                            '16) Numer kodu pocztowego
                            _Dokument_VAT.Podmiot.Adres.KodPocztowy = _pR(16) & ""
                            '17) Miejscowość
                            _Dokument_VAT.Podmiot.Adres.Miasto = _pR(17) & ""
                            '18) NIP 
                            _Dokument_VAT.Podmiot.NIP_rozbij_na_NIP_i_kraj(_pR(18) & "")
                            '19) Okres sprawozdawczy - Miesiąc
                            '    Okres sprawozdawczy - Kwartał
                            '    Okres sprawozdawczy - Rok
                            '20) Rodzaj transakcji (0-krajowa, 1-importu usług od podatnika UE, 64-WNT od podatnika UE, 65- importu usług z krajow spoza UE, 66-WNT z krajow spoza UE, 128-WDT (transakcje trójstronne), 129-WDT (transakcje nietrójstronne), 256-wewnątrzwspólnotowa sprzedaż usług od podatnika UE, 257-eksport usług, 512-eksport towarów, 1024-transfer krajowy)
                            If Not IsDBNull(_pR(20)) Then
                                ' Column 20 maps 0 to Typ_NB 2, and maps 1 and 64 to Typ_NB 1.
                                ' Other codes leave Typ_NB untouched, and an empty column gives 1.
                                ' A non-numeric value fails in CInt and stops the load.
                                Select Case CInt(_pR(20) & "")
                                    Case 0 : _Dokument_VAT.Typ_NB = 2
                                    Case 1 : _Dokument_VAT.Typ_NB = 1
                                    Case 64 : _Dokument_VAT.Typ_NB = 1
                                End Select
                            Else
                                _Dokument_VAT.Typ_NB = 1
                            End If
                            '21) Rodzaj transakcji (jw.) - druga wersja
                            If Not IsDBNull(_pR(21)) Then
                                ' Column 21 is assigned as text, and an empty column means
                                ' Krajowa.
                                _Dokument_VAT.RodzajTransakcji = _pR(21) & ""
                            Else
                                _Dokument_VAT.RodzajTransakcji = JK_Bibliotekax_4.JK_Struktury.RodzajTransakcji_Enum.Krajowa
                            End If
                            '22) Nie importujemy.
                            '23) Nie importujemy.
                            '24) Komentarz 
                            _Dokument_VAT.Kategoria_Opis &= _pR(24) & ""
                            '25) Nie importujemy.
                            '26) Nie importujemy.
                            '27) Nie importujemy.
                            '28) Nie importujemy.
                            '29) Nie importujemy.
                            '30) Nie importujemy.
                            '31) Nie importujemy.
                            '32) Nie importujemy.
                            '33) Nie importujemy.
                            '34) Nie importujemy.
                            '35) Nie importujemy.
                            '36) Nie importujemy.
                            '37) Forma płatności
                            If Not IsDBNull(_pR(37)) Then

                                ' Payment codes become names: 1 and 8 give gotówka, and 3, 5, any
                                ' unlisted code and an empty column give przelew. Dodaj_rVAT looks
                                ' the form of payment up by this name, so each name must exist in
                                ' the database.
                                Select Case CInt(_pR(37) & "")
                                    Case 1 : _Dokument_VAT.FormaPlatnosci = "gotówka"
                                    Case 2 : _Dokument_VAT.FormaPlatnosci = "czek"
                                    Case 3 : _Dokument_VAT.FormaPlatnosci = "przelew"
                                    Case 4 : _Dokument_VAT.FormaPlatnosci = "kredyt"
                                    Case 5 : _Dokument_VAT.FormaPlatnosci = "przelew"
                                    Case 6 : _Dokument_VAT.FormaPlatnosci = "karta płatnicza"
                                    Case 7 : _Dokument_VAT.FormaPlatnosci = "kompensata"
                                    Case 8 : _Dokument_VAT.FormaPlatnosci = "gotówka"
                                    Case Else : _Dokument_VAT.FormaPlatnosci = "przelew"
                                End Select
                            Else
                                _Dokument_VAT.FormaPlatnosci = "przelew"
                            End If
                            ' A due date that cannot be parsed leaves Termin as it was. Dodaj_rVAT
                            ' then skips it because it formats as 0001-01-01.
                            Try
                                _Dokument_VAT.Termin = CDate(("20" & _pR(38)).ToString.Replace("/", "-"))
                            Catch ex As Exception
                                oo()
                            End Try

                            '39) Waluta
                            _Dokument_VAT.Waluta = "PLN"

                            'Dodajemy pozycje
                            ' Lines come from eighteen four-column blocks, 60–63 through 128–131,
                            ' each holding flag, rate, net and VAT. Blocks beyond the table's
                            ' width or with a net of "0" add nothing.
                            DodajPozycje(_Dokument_VAT, _pR, 60, 61, 62, 63, _RodzajZakupu, _ODLICZENIA)
                            DodajPozycje(_Dokument_VAT, _pR, 64, 65, 66, 67, _RodzajZakupu, _ODLICZENIA)
                            DodajPozycje(_Dokument_VAT, _pR, 68, 69, 70, 71, _RodzajZakupu, _ODLICZENIA)
                            DodajPozycje(_Dokument_VAT, _pR, 72, 73, 74, 75, _RodzajZakupu, _ODLICZENIA)
                            DodajPozycje(_Dokument_VAT, _pR, 76, 77, 78, 79, _RodzajZakupu, _ODLICZENIA)
                            DodajPozycje(_Dokument_VAT, _pR, 80, 81, 82, 83, _RodzajZakupu, _ODLICZENIA)
                            DodajPozycje(_Dokument_VAT, _pR, 84, 85, 86, 87, _RodzajZakupu, _ODLICZENIA)
                            DodajPozycje(_Dokument_VAT, _pR, 88, 89, 90, 91, _RodzajZakupu, _ODLICZENIA)
                            DodajPozycje(_Dokument_VAT, _pR, 92, 93, 94, 95, _RodzajZakupu, _ODLICZENIA)
                            DodajPozycje(_Dokument_VAT, _pR, 96, 97, 98, 99, _RodzajZakupu, _ODLICZENIA)

                            DodajPozycje(_Dokument_VAT, _pR, 100, 101, 102, 103, _RodzajZakupu, _ODLICZENIA)
                            DodajPozycje(_Dokument_VAT, _pR, 104, 105, 106, 107, _RodzajZakupu, _ODLICZENIA)
                            DodajPozycje(_Dokument_VAT, _pR, 108, 109, 110, 111, _RodzajZakupu, _ODLICZENIA)
                            DodajPozycje(_Dokument_VAT, _pR, 112, 113, 114, 115, _RodzajZakupu, _ODLICZENIA)
                            DodajPozycje(_Dokument_VAT, _pR, 116, 117, 118, 119, _RodzajZakupu, _ODLICZENIA)
                            DodajPozycje(_Dokument_VAT, _pR, 120, 121, 122, 123, _RodzajZakupu, _ODLICZENIA)
                            DodajPozycje(_Dokument_VAT, _pR, 124, 125, 126, 127, _RodzajZakupu, _ODLICZENIA)
                            DodajPozycje(_Dokument_VAT, _pR, 128, 129, 130, 131, _RodzajZakupu, _ODLICZENIA)


                            oo()

                            ' The document is kept even when no rate block produced a line.
                            _Dokumenty_VAT.AddNew(_Dokument_VAT)


                        Next
                    End If

                    TSL_Status_Ustaw_IkoneTekst(Me, My.Resources.META_ZIELONA_16x16, "Wczytano dane.")
                    ' The button caption shows how many documents were parsed, e.g. "Rozpocznij
                    ' import, liczba dokumentów: 12".
                    Button_Zapisz.Text = "Rozpocznij import, liczba dokumentów: " & _Dokumenty_VAT.Dokumenty_VAT.Length
                    Button_Zapisz.Refresh()

                    Button_Zapisz.Enabled = True


                    My.Application.DoEvents()
                Catch ex As Exception
                    TSL_Status_Ustaw_IkoneTekst(Me, My.Resources.META_CZERWONA_16x16, "Wczytano dane z błędami!")
                    JK_Komunikat(1, 20, "Błąd", ex.Message)
                    Button_Zapisz.Text = "Rozpocznij import"

                End Try
            End If
        End If


    End Sub

    ''' <summary>
    ''' Adds one VAT line from a four-column block of the row: flag, rate, net and VAT. The
    ''' deduction indicator and purchase kind come from the document-level columns 9 and 10, so
    ''' every line of a document shares them.
    ''' </summary>
    Private Sub DodajPozycje(ByRef _Dokument_VAT As JK_Bibliotekax_4.JK_Struktury.Dokument_VAT_Class, ByVal _pR As DataRow, ByVal _Flaga_ColID As Integer, ByVal _Stawka_ColID As Integer, ByVal _Netto_ColID As Integer, ByVal _Vat_ColID As Integer, ByVal _RodzajZakupu As Integer, ByVal _ODLICZENIA As Integer)

        If _pR.Table.Columns.Count < _Vat_ColID Then Exit Sub

        Try
            ' A net column that reads exactly "0" after trimming is skipped. Text such as "0.00"
            ' does not match and still adds a line.
            If (_pR(_Netto_ColID) & "").ToString.Trim <> "0" Then
                Dim _Pozycja As New JK_Bibliotekax_4.JK_Struktury.Dokument_VAT_Class.Pozycja

                _Pozycja.StawkaVAT_Flaga = _pR(_Flaga_ColID)
                _Pozycja.StawkaVAT = _pR(_Stawka_ColID)
                ' The decimal point is replaced by a comma before assignment, so " 1234.50"
                ' becomes "1234,50". The VAT amount below is treated the same way.
                _Pozycja.Netto = (("" & _pR(_Netto_ColID)).ToString.Trim.Replace(".", ","))
                _Pozycja.VAT = (("" & _pR(_Vat_ColID)).ToString.Trim.Replace(".", ","))
                _Pozycja.Odliczenia = _ODLICZENIA
                _Pozycja.RodzajZakupu = _RodzajZakupu

                _Dokument_VAT.Pozycje_AddNew(_Pozycja)

            End If
        Catch ex As Exception
            ' An error in any assignment of the block is swallowed, and that block adds no line.
            oo()
        End Try


    End Sub

    Private Sub Button_Wczytaj_Click(sender As Object, e As EventArgs) Handles Button_Wczytaj_rVAT.Click
        Wczytaj_PLIK_rVAT()

    End Sub


#End Region

#Region "Zapisz PLIK rVAT"

    Private Sub Button_Zapisz_Click(sender As Object, e As EventArgs) Handles Button_Zapisz.Click
        Zapisz_PLIK_rVAT()

    End Sub

    ''' <summary>
    ''' Logs in with the "KB;KP" modules and runs the import only on success. Both save buttons are
    ''' then disabled, so a further run needs a new load. A failed login leaves the buttons as they
    ''' were.
    ''' </summary>
    Private Sub Zapisz_PLIK_rVAT()

        If JK_CDN_Logowanie_OPT("KB;KP", TSCB_Wielofirmowosc, New CDNBase.ApplicationClass, JK_OPT_Login, False, Nothing, False) = True Then
            Dodaj_rVAT()
            Button_Zapisz.Enabled = False
            Button_Zapisz_XLS_KSeF.Enabled = False
        End If

    End Sub

#End Region

#Region "Wielofirmowość"

    ''' <summary>
    ''' Switches the form to another company database picked in TSCB_Wielofirmowosc.
    ''' </summary>
    Private Sub TSCB_Wielofirmowosc_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TSCB_Wielofirmowosc.SelectedIndexChanged
        If _load = True Then Exit Sub

        ' Only a licence version above 1 reconnects. Otherwise the new selection is not acted on
        ' here.
        If _Licencja_WersjaNr > 1 Then

            ' The catalog is the value of the selected item. The credentials are either integrated
            ' security or the stored user id and password pair.
            Dim _connection As String = _
                     "Data Source=" + _Serwer + _
                     ";Initial Catalog=" + TSCB_Wielofirmowosc.SelectedItem.value + _
                     ";" + IIf(_Serwer_Integrated_Security = True, "Integrated Security=True", "user id=" + _Serwer_User + ";password=" + _Serwer_Haslo).ToString

            Try
                ' Errors while closing the old connection are ignored, so a connection that was
                ' never opened does not block the switch.
                Connection_Baza.Close()
            Catch ex As Exception
            End Try

            Connection_Baza = New SqlConnection(_connection)
            Connection_Baza.Open()
            ' A new command object is bound to the new connection with a 15-second timeout and
            ' plain-text commands.
            Tabela_WykonajPolecenie_Baza_Command = New SqlCommand()
            Tabela_WykonajPolecenie_Baza_Command.Connection = Connection_Baza
            Tabela_WykonajPolecenie_Baza_Command.CommandTimeout = 15
            Tabela_WykonajPolecenie_Baza_Command.CommandType = CommandType.Text
            Tabeal_STAT()
            Tabeal_Komunikaty()

            ' The register combos are refilled from the new database, so their selected values
            ' refer to that company.
            Wczytaj_Rejestry()

            ' Category IDs belong to the previous database, so both labels are reset. Tag -1 with
            ' empty text means Dodaj_rVAT applies no category.
            Label_Koszty.Tag = -1
            Label_Koszty.Text = ""
            Label_Przychody.Tag = -1
            Label_Przychody.Text = ""

            JK_Komunikat(2, 17, "", "||Została zmieniona firma/baza!||Ustaw ponownie informacje o rejestrach oraz kategoriach!")
        End If

    End Sub


#End Region

#Region "Zapisywanie rVAT"

    ''' <summary>
    ''' Writes every parsed document as a VAT record. Each document gets its own session, contractor
    ''' lookup, KSeF pairing, lines and duplicate check, and one failing document does not stop the
    ''' others.
    ''' </summary>
    Private Sub Dodaj_rVAT()
        Module_Form_Status.Form_Status_Formatka.Form_Status_Ukryj_Liste()

        Dim r As Integer = 0

        If _Dokumenty_VAT.Dokumenty_VAT.Length > 0 Then
            Module_Form_Status.Form_Status_Dodaj_Opis("Liczba dokumentów do przeniesienia: " & _Dokumenty_VAT.Dokumenty_VAT.Length)
            If _Czy_Wersja_Demo = True Then Module_Form_Status.Form_Status_Dodaj_Opis("#CWersja DEMO przenosi max 10 dokumentów.")

            Dim _Nazwa_kolumny_Numer_Dokumentu As String = JK_Rejestry.Rejestr_Odczytaj("Nazwa kolumny z numerem faktury do parowania").ToString.Trim
            Dim _Kasuj_Zera_Wiodace As Boolean = JK_Rejestry.Rejestr_Odczytaj("Kasuj zera wiodące z kolumny z numerem faktury do parowania").ToString.Trim.ToUpper = "TAK"

            ' Leading zeros are removed in place from the sheet's matching column before any
            ' pairing, so "000123" pairs with document "123". An all-zero value such as "000" ends
            ' as an empty string. The table keeps the stripped values for later runs.
            If _Kasuj_Zera_Wiodace = True AndAlso Not IsNothing(_DataTable_KSeF) AndAlso _DataTable_KSeF.Rows.Count > 0 Then

                Module_Form_Status.Form_Status_Dodaj_Opis("#SKasowanie zer wiodących z kolumny " & _Nazwa_kolumny_Numer_Dokumentu & " ...")

                For Each _pR As DataRow In _DataTable_KSeF.Rows
                    If Not IsDBNull(_pR(_Nazwa_kolumny_Numer_Dokumentu)) Then
                        Try
                            Do While Mid(_pR(_Nazwa_kolumny_Numer_Dokumentu), 1, 1) = "0"
                                ' The column is the primary key, so a stripped value that equals
                                ' another row's key throws. The Catch logs that row and leaves it
                                ' as it was.
                                _pR(_Nazwa_kolumny_Numer_Dokumentu) = Mid(_pR(_Nazwa_kolumny_Numer_Dokumentu), 2)
                            Loop
                        Catch ex As Exception
                            Module_Form_Status.Form_Status_Dodaj_Opis("#PBłąd kasowania zer wiodących dla dokumentu: " & _pR(_Nazwa_kolumny_Numer_Dokumentu))
                        End Try
                    End If
                Next

                Module_Form_Status.Form_Status_Dodaj_Opis("#SKoniec kasowania zer wiodących z kolumny " & _Nazwa_kolumny_Numer_Dokumentu & " .")

            End If

            ' These column names are read once for the loop. A value of "BRAK" drops the NIP
            ' condition or the GTU code for every document.
            Dim _Nazwa_kolumny_NIP_Nabywcy As String = JK_Rejestry.Rejestr_Odczytaj("Nazwa kolumny z numerem NIP nabywcy do parowania (opconalnie)").ToString.Trim
            Dim _Nazwa_kolumny_NIP_Sprzedawcy As String = JK_Rejestry.Rejestr_Odczytaj("Nazwa kolumny z numerem NIP sprzedawcy do parowania (opconalnie)").ToString.Trim

            Dim _Nazwa_kolumny_Numer_KSeF As String = JK_Rejestry.Rejestr_Odczytaj("Nazwa kolumny z Nr KSeF").ToString.Trim
            Dim _Nazwa_kolumny_Data_Zapisu_KSeF As String = JK_Rejestry.Rejestr_Odczytaj("Nazwa kolumny z Datą repozytorium KSeF").ToString.Trim
            Dim _Nazwa_kolumny_GTU As String = JK_Rejestry.Rejestr_Odczytaj("Nazwa kolumny z GTU").ToString.Trim


            ' Two Try levels: the inner one logs a document's error with its number, and the outer
            ' one catches anything the inner logging or demo check raises.
            For Each _Dokument_VAT In _Dokumenty_VAT.Dokumenty_VAT
                Try
                    r += 1

                    Module_Form_Status.Form_Status_Dodaj_Opis("#SGeneruję zapisy vat (" & r & " z " & _Dokumenty_VAT.Dokumenty_VAT.Length & ") dokument: " & _Dokument_VAT.NrDokumentu & " dla kontrahenta: " & _Dokument_VAT.Podmiot.Nazwa1)

                    TSL_Status_Ustaw_IkoneTekst(Me, My.Resources.STOPY_16x16, "(" & r & " z " & _Dokumenty_VAT.Dokumenty_VAT.Length & ") " & _Dokument_VAT.NrDokumentu & vbCrLf & _Dokument_VAT.Podmiot.Nazwa1)
                    My.Application.DoEvents()

                    Try
                        ' A fresh session per document means the Save below commits only this
                        ' document's record.
                        JK_OPT_Sesja = JK_OPT_Login.CreateSession
                        'Tworzymy kontrahenta
                        Dim _Kontrahent As CDNHeal.Kontrahent
                        Try
                            If _Dokument_VAT.Podmiot.Nip_Pelny.Trim() <> "" Then
                                ' For a foreign NIP country the filter adds a country condition.
                                ' For example, Nip_Kraj "DE" and Nip "123456789" give "Knt_NipKraj
                                ' = 'DE' and  Knt_Nip='123456789' ". Polish or empty countries
                                ' match on Knt_Nip alone, and single quotes are doubled.
                                _Kontrahent = JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item(IIf(_Dokument_VAT.Podmiot.Nip_Kraj.Trim().ToUpper <> "PL" And _Dokument_VAT.Podmiot.Nip_Kraj.Trim <> "", "Knt_NipKraj = '" & Replace(_Dokument_VAT.Podmiot.Nip_Kraj, "'", "''") & "' and ", "") & " Knt_Nip='" & Replace(_Dokument_VAT.Podmiot.Nip, "'", "''") & "' ")
                            Else
                                Module_Form_Status.Form_Status_Dodaj_Opis_Debug("#P (Odszukanie kontrahenta - pusty NIP)")
                                ' With no NIP there is nothing to search by, so Dodaj_KNT_New
                                ' creates or picks the contractor.
                                _Kontrahent = Dodaj_KNT_New(_Dokument_VAT.Podmiot)
                            End If
                        Catch ex As Exception
                            Module_Form_Status.Form_Status_Dodaj_Opis_Debug("#PBłąd! (Odszukanie kontrahenta) => " & ex.Message)
                            ' If the NIP lookup raises, the document still gets a contractor from
                            ' Dodaj_KNT_New.
                            _Kontrahent = Dodaj_KNT_New(_Dokument_VAT.Podmiot)
                        End Try

                        Dim _VAT As CDNRVAT.VAT
                        _VAT = JK_OPT_Sesja.CreateObject("CDN.RejestryVat").AddNew

                        ' The record takes the contractor's type, ID, object and NIP. NipE is also
                        ' what the KSeF filter below compares.
                        _VAT.PodmiotTyp = _Kontrahent.PodmiotTyp
                        _VAT.PodID = _Kontrahent.ID
                        _VAT.Podmiot = _Kontrahent
                        _VAT.NipE = _Kontrahent.NipE

                        _VAT.JPK_FA = 1

                        _VAT.Dokument = _Dokument_VAT.NrDokumentu
                        _VAT.Typ = _Dokument_VAT.TypRejestru

                        ' Typ 1 takes the purchase register combo and the cost category. Every
                        ' other type takes the sales register and the revenue category. A category
                        ' is loaded by the ID kept in the label's Tag, and only when the label
                        ' shows text.
                        If _VAT.Typ = 1 Then
                            _VAT.Rejestr = ComboBox_Rejestr_Zakupu.SelectedValue
                            If Label_Koszty.Text.Trim <> "" Then
                                _VAT.Kategoria = JK_OPT_Sesja.CreateObject("CDN.Kategorie").Item("Kat_KatID = " & Label_Koszty.Tag & " ")
                            End If
                        Else
                            _VAT.Rejestr = ComboBox_Rejestr_Sprzedazy.SelectedValue
                            If Label_Przychody.Text.Trim <> "" Then
                                _VAT.Kategoria = JK_OPT_Sesja.CreateObject("CDN.Kategorie").Item("Kat_KatID = " & Label_Przychody.Tag & " ")
                            End If
                        End If

                        Try
                            ' DataZap gets the record date as "yyyy-MM-dd". When that date is the
                            ' default 0001-01-01, it falls back to the operation date. A failure
                            ' in these dates is reported but does not stop the document.
                            If IsDate(_Dokument_VAT.DataZapisu) AndAlso Format(_Dokument_VAT.DataZapisu, "yyyy-MM-dd") <> "0001-01-01" Then
                                _VAT.DataZap = Format(_Dokument_VAT.DataZapisu, "yyyy-MM-dd")
                            Else
                                _VAT.DataZap = _Dokument_VAT.DataOperacji
                            End If

                            _VAT.DataWys = _Dokument_VAT.DataWystawienia
                            _VAT.DataOpe = _Dokument_VAT.DataOperacji
                        Catch ex As Exception
                            _Bledy_Obsluga_Komunikatow_Catch("#CBłąd! => ", ex)
                        End Try


                        ' The form of payment is looked up by the name chosen while loading, such
                        ' as "przelew".
                        _VAT.FormaPlatnosci = JK_OPT_Sesja.CreateObject("CDN.FormyPlatnosci").Item("FPl_Nazwa='" & _Dokument_VAT.FormaPlatnosci & "'")
                        ' Only a currency other than PLN changes the record's currency and
                        ' recalculates it for that currency.
                        If _Dokument_VAT.Waluta.Trim.ToUpper <> "PLN" Then
                            Dim _Waluta As CDNHeal.Waluta = JK_OPT_Sesja.CreateObject("CDN.Waluty").Item("WNa_Symbol='" & _Dokument_VAT.Waluta.Trim.ToUpper & "'")
                            _VAT.Waluta = _Waluta
                            _VAT.WalutaDoVAT = _Waluta
                            _VAT.PrzeliczPoZmianieWaluty("Waluta")
                            oo()
                        End If

                        ' A due date that formats as 0001-01-01 is treated as absent and not set.
                        If IsDate(_Dokument_VAT.Termin) AndAlso Format(_Dokument_VAT.Termin, "yyyy-MM-dd") <> "0001-01-01" Then
                            _VAT.Termin = _Dokument_VAT.Termin
                        End If

                        ' A correction gets flag 1 and the number of the corrected document taken
                        ' from column 6.
                        If _Dokument_VAT.Korekta = JK_Struktury._Tak_Nie.Tak Then
                            _VAT.Korekta = 1
                            _VAT.KorektaDo = _Dokument_VAT.KorektaDo
                        End If


                        If Not IsNothing(_Dokument_VAT.JPK_Kody) Then
                            For Each _JPK_Kod In _Dokument_VAT.JPK_Kody
                                _VAT.DodajKodJPKV7Bezwarunkowo(_JPK_Kod.Kod)
                            Next
                        End If

                        ' Pairing with the KSeF sheet runs only when a sheet has been loaded and
                        ' has rows.
                        If Not IsNothing(_DataTable_KSeF) AndAlso _DataTable_KSeF.Rows.Count > 0 Then
                            Dim _Filtr As String = ""
                            ' The filter matches the document number and, when a NIP column is
                            ' configured, the contractor's NIP with spaces and hyphens removed.
                            ' For example: "[Numer faktury] = 'FV/1/24'  and [NIP] = '1234567890'
                            ' ". A purchase compares against the seller column and a sale against
                            ' the buyer column, because the contractor is on the other side of the
                            ' invoice.
                            _Filtr &= "[" & _Nazwa_kolumny_Numer_Dokumentu & "] = '" & Replace(_VAT.Dokument, "'", "''") & "' "

                            If _VAT.Typ = 1 Then
                                _Filtr &= IIf(_Nazwa_kolumny_NIP_Sprzedawcy.Trim.ToUpper <> "BRAK", " and [" & _Nazwa_kolumny_NIP_Sprzedawcy & "] = '" & _VAT.NipE.Replace(" ", "").Replace("-", "") & "' ", "")
                            Else
                                _Filtr &= IIf(_Nazwa_kolumny_NIP_Nabywcy.Trim.ToUpper <> "BRAK", " and [" & _Nazwa_kolumny_NIP_Nabywcy & "] = '" & _VAT.NipE.Replace(" ", "").Replace("-", "") & "' ", "")
                            End If

                            Dim tDataRows() As DataRow
                            tDataRows = _DataTable_KSeF.Select(_Filtr)
                            ' Only the first matching row is used. Its GTU value is added as it
                            ' stands here, without the GTU_ adjustment done in Dodaj_XLS_KSeF.
                            If tDataRows.Length > 0 Then

                                _VAT.NrKSeF = "" & tDataRows(0)(_Nazwa_kolumny_Numer_KSeF)
                                _VAT.KSeFDataPrzyjecia = JK_Data_Parse("" & tDataRows(0)(_Nazwa_kolumny_Data_Zapisu_KSeF)).Value

                                If _Nazwa_kolumny_GTU.Trim.ToUpper <> "BRAK" AndAlso _Nazwa_kolumny_GTU.Trim <> "" Then
                                    _VAT.DodajKodJPKV7Bezwarunkowo("" & tDataRows(0)(_Nazwa_kolumny_GTU))
                                End If
                            Else
                                ' An unmatched document is reported but still saved without KSeF
                                ' data.
                                Module_Form_Status.Form_Status_Dodaj_Opis("#PNie odnaleziono w XLS KSeF dokumentu: " & _VAT.Dokument)
                            End If

                        End If

                        Dim e = 0
                        If Not IsNothing(_Dokument_VAT.Pozycje) Then
                            For Each _Pozycja In _Dokument_VAT.Pozycje
                                e += 1
                                Dim _Element As CDNRVAT.VATElement = _VAT.Elementy.AddNew()

                                ' A line gets the header category only when a category label is
                                ' set and the checkbox for this document's type is ticked.
                                ' Otherwise the line's category is cleared explicitly.
                                If (Label_Koszty.Text.Trim <> "" Or Label_Przychody.Text.Trim <> "") AndAlso ((_VAT.Typ = 1 And CheckBox_Koszty_Kat_Pozycje.Checked) Or (_VAT.Typ = 2 And CheckBox_Przychody_Kat_Pozycje.Checked)) Then
                                    _Element.Kategoria = _VAT.Kategoria
                                Else
                                    _Element.Kategoria = Nothing
                                End If

                                _Element.Stawka = _Pozycja.StawkaVAT
                                _Element.Flaga = _Pozycja.StawkaVAT_Flaga
                                _Element.Odliczenia = _Pozycja.Odliczenia
                                _Element.RodzajZakupu = _Pozycja.RodzajZakupu

                                _Element.Netto = _Pozycja.Netto
                                _Element.VAT = _Pozycja.VAT

                                Module_Form_Status.Form_Status_Dodaj_Opis("     Dodaję pozycję (" & e & " z " & _Dokument_VAT.Pozycje.Length & ") Netto: " & Format(_Element.Netto, "# ### ##0.00") & "  VAT: " & Format(_Element.VAT, "# ### ##0.00"))

                                TSL_Status_Ustaw_IkoneTekst(Me, My.Resources.STOPY_16x16, "(" & r & " z " & _Dokumenty_VAT.Dokumenty_VAT.Length & ") dokument: " & _Dokument_VAT.NrDokumentu & " dla kontrahenta: " & _Dokument_VAT.Podmiot.Nazwa1 & vbCrLf & "(Pozycja dokumentu " & e & " z " & _Dokument_VAT.Pozycje.Length & ") Netto: " & Format(_Element.Netto, "# ### ##0.00") & "  VAT: " & Format(_Element.VAT, "# ### ##0.00"))
                                oo()
                            Next
                        Else
                            Module_Form_Status.Form_Status_Dodaj_Opis("#CBrak pozycji dokumentu.")
                        End If
                        ' The duplicate check returns an empty string when no duplicate exists,
                        ' and only then is the session saved. Otherwise the duplicates are logged
                        ' and this record is not written.
                        Dim DO_Komunikat = _VAT.SprawdzDuplikatVATEx(0)

                        If DO_Komunikat = "" Then
                            JK_OPT_Sesja.Save()
                        Else
                            Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! - duplikacja z dokumentem(ami): " & DO_Komunikat)
                        End If

                        ' Memory is reduced after every document, whether or not it was saved.
                        JK_Reduktor_Pamieci.JK_Redukuj_Pamiec()

                        '------------ PRZERWANIE
                        If Czy_Bylo_ESC("Przerwanie importu przez użytkownika.") Then
                            ' Pressing Escape ends the loop after the current document. Documents
                            ' already saved stay in the database.
                            Exit For
                        End If

                    Catch ex As Exception
                        ' The inner exception, when present, is logged too, together with the
                        ' document number.
                        If Not IsNothing(ex.InnerException) Then
                            Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " & vbCrLf & ex.Message & vbCrLf & ex.InnerException.Message & vbCrLf & _Dokument_VAT.NrDokumentu)
                        Else
                            Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " & vbCrLf & ex.Message & vbCrLf & _Dokument_VAT.NrDokumentu)
                        End If
                    End Try

                    ' r counts attempted documents, failed ones included, so demo mode stops after
                    ' the tenth whatever the outcome.
                    If (r >= 10) And (_Czy_Wersja_Demo = True) Then
                        Module_Form_Status.Form_Status_Dodaj_Opis("#CWersja DEMO przenosi max 10 dokumentów!")
                        Exit For
                    End If

                Catch ex As Exception
                    Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd! => " & _Dokument_VAT.NrDokumentu)
                End Try
            Next
            Module_Form_Status.Form_Status_Dodaj_Opis("Koniec importu.")
            ' Logs out once after the loop, including after an Escape or demo stop.
            Wylogowanie()

            My.Application.DoEvents()

        End If

        ' The status strip is reset even when there was nothing to import.
        TSL_Status.Visible = True

        TSL_Status_Ustaw_IkoneTekst(Me, My.Resources.Puste_16x16, "Koniec importu.")

    End Sub

#End Region

#Region "Dodaj kontrahenta"

    ''' <summary>
    ''' Returns a contractor for a document whose NIP was empty or not found. It creates a record,
    ''' using the NIP or the source code as acronym, or falls back to !NIEOKREŚLONY!. Any error also
    ''' ends in the fallback.
    ''' </summary>
    Function Dodaj_KNT_New(ByVal Podmiot As JK_Bibliotekax_4.JK_Struktury.Podmiot) As CDNHeal.Kontrahent

        Dim _Kontrahent_KNT As CDNHeal.Kontrahent = New CDNHeal.Kontrahent

        ' With RadioButton_Nieokreslony chosen, every such document goes to !NIEOKREŚLONY! and no
        ' contractor is created.
        If RadioButton_Nieokreslony.Checked = True Then

            Module_Form_Status.Form_Status_Dodaj_Opis("#PUżyję kontrahenta: !NIEOKREŚLONY!")
            _Kontrahent_KNT = Uzyj_KNT_Nieokreslony_New(_Kontrahent_KNT, Podmiot)
            Return _Kontrahent_KNT
        End If

        sesja_KNT = JK_OPT_Login.CreateSession
        Try
            sesja_KNT = JK_OPT_Login.CreateSession()

            ' Dodanie kontrahenta
            Podmioty = sesja_KNT.CreateObject("CDN.Kontrahenci")

            ' Record ID 1 is loaded only to reach its NIP checker. Every path that goes on to save
            ' replaces it with a new record from addNew.
            _Kontrahent_KNT = Podmioty.Item(" Knt_KntID = 1 ")

            Dim _Czy_NIP_Poprawny As Boolean = True

            If sprawdzanie_NIP = True Then
                ' A result of 0 counts as an invalid NIP. The message shows which acronym the
                ' contractor will get.
                If _Kontrahent_KNT.NumerNIP.SprawdzNIP(Podmiot.Nip_Kraj, Podmiot.Nip) = 0 Then
                    Module_Form_Status.Form_Status_Dodaj_Opis("#PBłędny NIP: " & Podmiot.Nip_Pelny() & " !|Akronimem kontrahenta będzie: " & IIf(_Uzyj_Kodu_Jako_Akronimu = True, IIf(Podmiot.Kod.Trim <> "", Podmiot.Kod.Trim, "!NIEOKREŚLONY!"), "!NIEOKREŚLONY!"))
                    _Czy_NIP_Poprawny = False
                End If
            End If

            If _Czy_NIP_Poprawny = True Then
                _Kontrahent_KNT = Podmioty.addNew

                ' The acronym is the NIP, prefixed with its country for a foreign NIP. For
                ' example, "DE" and "123456789" give "DE123456789", while a Polish NIP stays bare.
                _Kontrahent_KNT.Akronim = IIf(Podmiot.Nip_Kraj <> "PL", Podmiot.Nip_Kraj, "") & Podmiot.Nip

                _Kontrahent_KNT.NumerNIP.NIPKraj = IIf(Podmiot.Nip_Kraj <> "PL", Podmiot.Nip_Kraj, "")
                _Kontrahent_KNT.NumerNIP.NipE = Podmiot.Nip

                ' The ISO country comes from the address country name. Finalny is 0 for a
                ' contractor with a valid NIP and 1 for one created from the source code.
                _Kontrahent_KNT.KrajISO = JK_NIP.JK_Oddaj_Kraj_UE_ISO(Podmiot.Adres.Kraj & "")
                _Kontrahent_KNT.Finalny = 0
            Else
                ' With an invalid NIP, a new record is added only when a code exists and the
                ' code-as-acronym setting is on; the acronym is then the code. Otherwise the
                ' document gets !NIEOKREŚLONY!, which stays unchanged in the database.
                If Podmiot.Kod.Trim = "" Or _Uzyj_Kodu_Jako_Akronimu = False Then Return Uzyj_KNT_Nieokreslony_New(_Kontrahent_KNT, Podmiot)
                If Podmiot.Kod.Trim <> "" Then
                    If _Uzyj_Kodu_Jako_Akronimu = True Then
                        _Kontrahent_KNT = Podmioty.addNew
                    End If

                    ' After the early return above, this always gives the trimmed source code as
                    ' acronym.
                    _Kontrahent_KNT.Akronim = IIf(_Uzyj_Kodu_Jako_Akronimu = True, IIf(Podmiot.Kod.Trim <> "", Podmiot.Kod.Trim, "!NIEOKREŚLONY!"), "!NIEOKREŚLONY!")

                    _Kontrahent_KNT.NumerNIP.NIPKraj = IIf(Podmiot.Nip_Kraj <> "PL", Podmiot.Nip_Kraj, "")
                    _Kontrahent_KNT.NumerNIP.NipE = Podmiot.Nip
                Else
                    oo()
                End If
                _Kontrahent_KNT.KrajISO = JK_NIP.JK_Oddaj_Kraj_UE_ISO(Podmiot.Adres.Kraj & "")
                _Kontrahent_KNT.Finalny = 1

            End If

            '   Export Kontrahent_z_UE                     =   3
            '   Export Kontrahent_Spoza_UE                 =   6
            '   Export Kontrahent_z_UE_bez_NIP             =  10
            ' Firmy polskie                                =   0

            Dim r_NIPKraj = _Kontrahent_KNT.NumerNIP.NipKraj

            ' Export follows country and NIP. With a foreign KrajISO, a NIP with its country gives
            ' 3, a NIP without a country gives 6, and a country without a NIP gives 10. An empty
            ' country, "POLSKA" or "PL" gives 0. A foreign country with both NIP parts empty
            ' matches no branch and keeps its default.
            If _Kontrahent_KNT.KrajISO.Trim <> "" And _Kontrahent_KNT.KrajISO.Trim.ToUpper <> "POLSKA" And _Kontrahent_KNT.KrajISO.Trim.ToUpper <> "PL" And _Kontrahent_KNT.Nip.Trim <> "" And r_NIPKraj <> "" Then
                _Kontrahent_KNT.Export = 3
            ElseIf _Kontrahent_KNT.KrajISO.Trim <> "" And _Kontrahent_KNT.KrajISO.Trim.ToUpper <> "POLSKA" And _Kontrahent_KNT.KrajISO.Trim.ToUpper <> "PL" And _Kontrahent_KNT.Nip.Trim <> "" And r_NIPKraj = "" Then
                _Kontrahent_KNT.Export = 6
            ElseIf _Kontrahent_KNT.KrajISO.Trim <> "" And _Kontrahent_KNT.KrajISO.Trim.ToUpper <> "POLSKA" And _Kontrahent_KNT.KrajISO.Trim.ToUpper <> "PL" And _Kontrahent_KNT.Nip.Trim = "" And r_NIPKraj <> "" Then
                _Kontrahent_KNT.Export = 10
            ElseIf _Kontrahent_KNT.KrajISO.Trim = "" Or _Kontrahent_KNT.KrajISO.Trim.ToUpper = "POLSKA" Or _Kontrahent_KNT.KrajISO.Trim.ToUpper = "PL" Or _Kontrahent_KNT.KrajISO.Trim = "" Then
                _Kontrahent_KNT.Export = 0
            End If

            ' Names and address are copied in both paths, with empty strings instead of Nothing.
            _Kontrahent_KNT.Nazwa1 = Podmiot.Nazwa1 & ""
            _Kontrahent_KNT.Nazwa2 = Podmiot.Nazwa2 & ""
            _Kontrahent_KNT.Nazwa3 = Podmiot.Nazwa3 & ""
            _Kontrahent_KNT.Adres.Ulica = Podmiot.Adres.Ulica & ""
            _Kontrahent_KNT.Adres.KodPocztowyZKreska = Podmiot.Adres.KodPocztowy & ""
            _Kontrahent_KNT.Adres.Miasto = Podmiot.Adres.Miasto & ""
            _Kontrahent_KNT.Adres.Kraj = Podmiot.Adres.Kraj & ""

            ' Both branches save sesja_KNT and log the addition. The new contractor is then
            ' re-read through JK_OPT_Sesja, the session that builds the VAT record: by acronym as
            ' Knt_Kod when a NIP exists, otherwise by the new ID.
            If Podmiot.Nip_Pelny() <> "" Then
                sesja_KNT.Save()
                JK_Reduktor_Pamieci.JK_Redukuj_Pamiec()
                Module_Form_Status.Form_Status_Dodaj_Opis("#ZDodano kontrahenta: " & Podmiot.Kod & " , NIP: " & IIf(Podmiot.Nip_Kraj <> "PL", Podmiot.Nip_Kraj, "") & Podmiot.Nip)
                _Kontrahent_KNT = JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_Kod='" & Replace(_Kontrahent_KNT.Akronim, "'", "''") & "'")

            Else
                sesja_KNT.Save()
                JK_Reduktor_Pamieci.JK_Redukuj_Pamiec()
                Module_Form_Status.Form_Status_Dodaj_Opis("#ZDodano kontrahenta: " & Podmiot.Kod & " , NIP: " & IIf(Podmiot.Nip_Kraj <> "PL", Podmiot.Nip_Kraj, "") & Podmiot.Nip)
                _Kontrahent_KNT = JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_KntID = " & _Kontrahent_KNT.ID & " ")

            End If

        Catch ex As Exception
            ' Any failure while checking, creating or saving ends with the !NIEOKREŚLONY!
            ' contractor, and the document is still imported.
            Module_Form_Status.Form_Status_Dodaj_Opis("#PBłąd dodawania kontrahenta: " & Podmiot.Nazwa1 & " , NIP: " & Podmiot.Nip_Pelny() & "|Użyję kontrahenta: !NIEOKREŚLONY!")

            _Kontrahent_KNT = Uzyj_KNT_Nieokreslony_New(_Kontrahent_KNT, Podmiot)
        End Try

        Return _Kontrahent_KNT

    End Function

    ''' <summary>
    ''' Fetches the !NIEOKREŚLONY! record in a new sesja_KNT and overwrites its NIP, names and
    ''' address on the returned object with the document's data. The incoming argument is replaced,
    ''' and this method never saves sesja_KNT.
    ''' </summary>
    Private Function Uzyj_KNT_Nieokreslony_New(ByVal rKontrahent_KNT As CDNHeal.Kontrahent, ByVal Podmiot As JK_Bibliotekax_4.JK_Struktury.Podmiot) As CDNHeal.Kontrahent
        'Uzupełnia dane kontrahenta na Nieokreślony!

        sesja_KNT = JK_OPT_Login.CreateSession

        rKontrahent_KNT = sesja_KNT.CreateObject("CDN.Kontrahenci").Item("Knt_Kod='!NIEOKREŚLONY!'")

        rKontrahent_KNT.NipE = Podmiot.Nip_Pelny()

        rKontrahent_KNT.Nazwa1 = Podmiot.Nazwa1
        rKontrahent_KNT.Nazwa2 = Podmiot.Nazwa2
        rKontrahent_KNT.Nazwa3 = Podmiot.Nazwa3

        rKontrahent_KNT.Adres.Ulica = Podmiot.Adres.Ulica
        rKontrahent_KNT.Adres.KodPocztowyZKreska = Podmiot.Adres.KodPocztowy
        rKontrahent_KNT.Adres.Miasto = Podmiot.Adres.Miasto

        Return rKontrahent_KNT

    End Function

#End Region

#Region "Wczytaj rejestry"

    ''' <summary>
    ''' Loads the register groups of type 1 into the purchase combo and of type 2 into the sales
    ''' combo. Each item is shown as "[name] description" and has Gru_Nazwa as its value. Dodaj_rVAT
    ''' assigns that value to the record's Rejestr.
    ''' </summary>
    Private Sub Wczytaj_Rejestry()

        'Rejestry zakupu
        Dim tDataTable As DataTable = Tabela_Select("Gru_Nazwa, '[' + Gru_Nazwa + '] ' + Gru_Opis as disp", "CDN.Grupy", "(Gru_Typ = 1)", "Gru_Nazwa")
        ' DisplayMember and ValueMember are set before DataSource, so the binding uses them from
        ' the start.
        ComboBox_Rejestr_Zakupu.DisplayMember = ("disp")
        ComboBox_Rejestr_Zakupu.ValueMember = ("Gru_Nazwa")
        ComboBox_Rejestr_Zakupu.DataSource = tDataTable

        'Rejestry sprzedaży
        Dim tDataTable_Sprzedaz As DataTable = Tabela_Select("Gru_Nazwa, '[' + Gru_Nazwa + '] ' + Gru_Opis as disp", "CDN.Grupy", "(Gru_Typ = 2)", "Gru_Nazwa")
        ComboBox_Rejestr_Sprzedazy.DisplayMember = ("disp")
        ComboBox_Rejestr_Sprzedazy.ValueMember = ("Gru_Nazwa")
        ComboBox_Rejestr_Sprzedazy.DataSource = tDataTable_Sprzedaz

    End Sub


#End Region

#Region "KATEGORIE"

    ''' <summary>
    ''' Lets the user pick a cost category (Kat_Typ 1) from a tree. Its ID is stored in
    ''' Label_Koszty.Tag for Dodaj_rVAT.
    ''' </summary>
    Private Sub Button_Kat_Koszty_Click(sender As Object, e As EventArgs) Handles Button_Kat_Koszty.Click

        Dim _Form As New JK_Form_TreeView
        _Form.Form_Text = "Wybór kategorii kosztowej"
        _Form.me_Text_Tylko_Nazwa_Aplikacji = True
        _Form.Pokaz_Przycisk_OK = True

        ' Inactive categories are left out. Rows come sorted by Kat_KatID, and a child node finds
        ' its parent through the parent's key, so each parent must be added before its children.
        ' A category whose parent is not in the tree, e.g. an inactive one, is shown at the top.
        Dim tDataTable As DataTable = Tabela_Select("Kat_KatID, Kat_ParentID,  '[' + Kat_KodSzczegol + '] ' + Kat_Opis as opis", "CDN.Kategorie", "(Kat_Typ = 1) AND (Kat_Nieaktywny <> 1)", "Kat_KatID, Kat_ParentID")
        For Each _pR As DataRow In tDataTable.Rows
            If IsDBNull(_pR("Kat_ParentID")) Then
                ' Each node's key is its Kat_KatID as text. This lets Nodes.Find, searching all
                ' levels, locate a parent by its ID.
                _Form.TreeView1.Nodes.Add(_pR("Kat_KatID"), _pR("opis"))
            Else
                Dim _temp = _Form.TreeView1.Nodes.Find(_pR("Kat_ParentID"), True)
                If _temp.Length = 0 Then
                    _Form.TreeView1.Nodes.Add(_pR("Kat_KatID"), _pR("opis"))
                Else
                    _temp(0).Nodes.Add(_pR("Kat_KatID"), _pR("opis"))
                End If
            End If
        Next

        ' On OK the chosen ID and text are kept. Cancelling clears any earlier choice, so no cost
        ' category is applied.
        If _Form.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            Label_Koszty.Tag = _Form.Wynik._ID
            Label_Koszty.Text = _Form.Wynik._Tekst
        Else
            Label_Koszty.Tag = -1
            Label_Koszty.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' The revenue version of the cost picker: it reads Kat_Typ 2 and fills Label_Przychody, with
    ''' the same tree building and reset on cancel.
    ''' </summary>
    Private Sub Button_Kat_Przychody_Click(sender As Object, e As EventArgs) Handles Button_Kat_Przychody.Click

        Dim _Form As New JK_Form_TreeView
        _Form.Form_Text = "Wybór kategorii przychodowej"
        _Form.me_Text_Tylko_Nazwa_Aplikacji = True
        _Form.Pokaz_Przycisk_OK = True

        Dim tDataTable As DataTable = Tabela_Select("Kat_KatID, Kat_ParentID,  '[' + Kat_KodSzczegol + '] ' + Kat_Opis as opis", "CDN.Kategorie", "(Kat_Typ = 2) AND (Kat_Nieaktywny <> 1)", "Kat_KatID, Kat_ParentID")
        For Each _pR As DataRow In tDataTable.Rows
            If IsDBNull(_pR("Kat_ParentID")) Then
                _Form.TreeView1.Nodes.Add(_pR("Kat_KatID"), _pR("opis"))
            Else
                Dim _temp = _Form.TreeView1.Nodes.Find(_pR("Kat_ParentID"), True)
                If _temp.Length = 0 Then
                    _Form.TreeView1.Nodes.Add(_pR("Kat_KatID"), _pR("opis"))
                Else
                    _temp(0).Nodes.Add(_pR("Kat_KatID"), _pR("opis"))
                End If
            End If
        Next

        ' The Tag becomes the Kat_KatID that Dodaj_rVAT loads for sales records. Cancel sets -1
        ' and empty text.
        If _Form.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            Label_Przychody.Tag = _Form.Wynik._ID
            Label_Przychody.Text = _Form.Wynik._Tekst
        Else
            Label_Przychody.Tag = -1
            Label_Przychody.Text = ""
        End If
    End Sub
#End Region

    ''' <summary>
    ''' KSeF sheet rows, keyed by the invoice-number column. Dodaj_rVAT reads them for pairing, and
    ''' Dodaj_XLS_KSeF walks them. Each rVAT load replaces the table with an empty one.
    ''' </summary>
    Private _DataTable_KSeF As New DataTable

    ''' <summary>
    ''' Reads the KSeF workbook sheet named in the settings into _DataTable_KSeF and sets its
    ''' primary key.
    ''' </summary>
    Private Sub Button_Wczytaj_XLS_KSeF_Click(sender As Object, e As EventArgs) Handles Button_Wczytaj_XLS_KSeF.Click
        Dim tOpenFileDialog1 As OpenFileDialog = New OpenFileDialog()

        tOpenFileDialog1.Filter = "Excel 2007|*.xlsx|Excel 97-2003|*.xls"
        tOpenFileDialog1.FileName = "*.xls"
        ' The dialog's result is not checked. A cancelled dialog is detected instead by the file
        ' name still holding the preset "*.xls".
        tOpenFileDialog1.ShowDialog()

        Me.Refresh()

        If tOpenFileDialog1.FileName <> "*.xls" Then
            _DataTable_KSeF = New DataTable
            Dim _Nazwa_Arkusza As String = JK_Rejestry.Rejestr_Odczytaj("Nazwa arkusza z numerami KSeF").ToString.Trim
            ' The sheet is read with Windows-1250. The call gets 5 in demo mode and -1 otherwise.
            _DataTable_KSeF = JK_Funkcje_Plikow.JK_Plik_XLS_to_DataTable(tOpenFileDialog1.FileName, _Nazwa_Arkusza, _Encoding_Enum.Windows_1250, True, , , IIf(_Czy_Wersja_Demo = True, 5, -1))

            Dim _Nazwa_kolumny_Numer_Dokumentu As String = JK_Rejestry.Rejestr_Odczytaj("Nazwa kolumny z numerem faktury do parowania").ToString.Trim

            ' The matching column becomes the table's primary key, so it must exist and hold
            ' unique, non-empty numbers. Otherwise one of these lines throws, the handler stops
            ' here and Button_Zapisz_XLS_KSeF stays disabled.
            If Not _DataTable_KSeF.Columns.Contains(_Nazwa_kolumny_Numer_Dokumentu) Then Throw New ArgumentException("Brak kolumny " & _Nazwa_kolumny_Numer_Dokumentu & " w arkuszu " & _Nazwa_Arkusza)
            _DataTable_KSeF.PrimaryKey = New DataColumn() {_DataTable_KSeF.Columns(_Nazwa_kolumny_Numer_Dokumentu)}

            oo()

            ' Only a sheet that passed the key setup enables the KSeF update button.
            Button_Zapisz_XLS_KSeF.Enabled = True
        End If
    End Sub

    Private Sub Button_Zapisz_XLS_KSeF_Click(sender As Object, e As EventArgs) Handles Button_Zapisz_XLS_KSeF.Click
        Zapisz_PLIK_XLS_KSeF()

    End Sub

    ''' <summary>
    ''' Same login as the rVAT import. On success it updates records from the sheet and disables
    ''' both save buttons.
    ''' </summary>
    Private Sub Zapisz_PLIK_XLS_KSeF()
        If JK_CDN_Logowanie_OPT("KB;KP", TSCB_Wielofirmowosc, New CDNBase.ApplicationClass, JK_OPT_Login, False, Nothing, False) = True Then
            Dodaj_XLS_KSeF()
            Button_Zapisz.Enabled = False
            Button_Zapisz_XLS_KSeF.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Updates VAT records already in the database from the KSeF sheet. Each row is matched by
    ''' document number, then given its KSeF number, receipt date and GTU code, and saved after a
    ''' duplicate check.
    ''' </summary>
    Private Sub Dodaj_XLS_KSeF()
        Module_Form_Status.Form_Status_Formatka.Form_Status_Ukryj_Liste()

        Dim r As Integer = 0

        If Not IsNothing(_DataTable_KSeF) AndAlso _DataTable_KSeF.Rows.Count > 0 Then
            Module_Form_Status.Form_Status_Dodaj_Opis("Liczba dokumentów do uzupełnienia: " & _DataTable_KSeF.Rows.Count)
            If _Czy_Wersja_Demo = True Then Module_Form_Status.Form_Status_Dodaj_Opis("#CWersja DEMO przenosi max 10 dokumentów.")

            Dim _Nazwa_kolumny_Numer_Dokumentu As String = JK_Rejestry.Rejestr_Odczytaj("Nazwa kolumny z numerem faktury do parowania").ToString.Trim
            Dim _Kasuj_Zera_Wiodace As Boolean = JK_Rejestry.Rejestr_Odczytaj("Kasuj zera wiodące z kolumny z numerem faktury do parowania").ToString.Trim.ToUpper = "TAK"

            ' Leading zeros are stripped exactly as in Dodaj_rVAT, on the same shared table, with
            ' key collisions logged per row.
            If _Kasuj_Zera_Wiodace = True Then

                Module_Form_Status.Form_Status_Dodaj_Opis("#SKasowanie zer wiodących z kolumny " & _Nazwa_kolumny_Numer_Dokumentu & " ...")

                For Each _pR As DataRow In _DataTable_KSeF.Rows
                    If Not IsDBNull(_pR(_Nazwa_kolumny_Numer_Dokumentu)) Then
                        Try
                            Do While Mid(_pR(_Nazwa_kolumny_Numer_Dokumentu), 1, 1) = "0"
                                _pR(_Nazwa_kolumny_Numer_Dokumentu) = Mid(_pR(_Nazwa_kolumny_Numer_Dokumentu), 2)
                            Loop
                        Catch ex As Exception
                            Module_Form_Status.Form_Status_Dodaj_Opis("#PBłąd kasowania zer wiodących dla dokumentu: " & _pR(_Nazwa_kolumny_Numer_Dokumentu))
                        End Try
                    End If
                Next

                Module_Form_Status.Form_Status_Dodaj_Opis("#SKoniec kasowania zer wiodących z kolumny " & _Nazwa_kolumny_Numer_Dokumentu & " .")

            End If

            Dim _Nazwa_kolumny_NIP_Nabywcy As String = JK_Rejestry.Rejestr_Odczytaj("Nazwa kolumny z numerem NIP nabywcy do parowania (opconalnie)").ToString.Trim
            Dim _Nazwa_kolumny_NIP_Sprzedawcy As String = JK_Rejestry.Rejestr_Odczytaj("Nazwa kolumny z numerem NIP sprzedawcy do parowania (opconalnie)").ToString.Trim

            Dim _Nazwa_kolumny_Numer_KSeF As String = JK_Rejestry.Rejestr_Odczytaj("Nazwa kolumny z Nr KSeF").ToString.Trim
            Dim _Nazwa_kolumny_Data_Zapisu_KSeF As String = JK_Rejestry.Rejestr_Odczytaj("Nazwa kolumny z Datą repozytorium KSeF").ToString.Trim
            Dim _Nazwa_kolumny_GTU As String = JK_Rejestry.Rejestr_Odczytaj("Nazwa kolumny z GTU").ToString.Trim


            ' Each sheet row is handled in its own Try, so a failing row is logged and the loop
            ' goes on.
            For Each _pR As DataRow In _DataTable_KSeF.Rows
                Try
                    r += 1

                    Module_Form_Status.Form_Status_Dodaj_Opis("#SGeneruję zapisy vat (" & r & " z " & _DataTable_KSeF.Rows.Count & ") dokument: " & _pR(_Nazwa_kolumny_Numer_Dokumentu))

                    TSL_Status_Ustaw_IkoneTekst(Me, My.Resources.STOPY_16x16, "(" & r & " z " & _DataTable_KSeF.Rows.Count & ") " & _pR(_Nazwa_kolumny_Numer_Dokumentu))
                    My.Application.DoEvents()

                    Try
                        JK_OPT_Sesja = JK_OPT_Login.CreateSession

                        Dim _VAT_Imported As Boolean = False

                        Dim _VAT As CDNRVAT.VAT
                        'Próbujemy odszukać dokument.
                        Try
                            ' The record is searched by Van_Dokument equal to the sheet number,
                            ' with quotes doubled. A lookup that raises leaves _VAT_Imported False
                            ' and the row is reported as not found.
                            _VAT = JK_OPT_Sesja.CreateObject("CDN.RejestryVat").Item(" Van_Dokument = '" & ("" & _pR(_Nazwa_kolumny_Numer_Dokumentu)).Replace("'", "''") & "' ")
                            _VAT_Imported = True
                        Catch ex As Exception
                        End Try

                        If _VAT_Imported = False Then
                            Module_Form_Status.Form_Status_Dodaj_Opis("#PNie odnaleziono dokumentu VAT: " & _pR(_Nazwa_kolumny_Numer_Dokumentu))
                        Else
                            ' The KSeF number and receipt date overwrite any values the record
                            ' already has.
                            _VAT.NrKSeF = "" & _pR(_Nazwa_kolumny_Numer_KSeF)
                            _VAT.KSeFDataPrzyjecia = JK_Data_Parse("" & _pR(_Nazwa_kolumny_Data_Zapisu_KSeF)).Value

                            If _Nazwa_kolumny_GTU.Trim.ToUpper <> "BRAK" AndAlso _Nazwa_kolumny_GTU.Trim <> "" Then
                                If Not IsDBNull(_pR(_Nazwa_kolumny_GTU)) Then
                                    ' A GTU value without an underscore gets one after "GTU", so
                                    ' "GTU12" becomes "GTU_12". A value that already holds an
                                    ' underscore is added unchanged.
                                    If InStr(_pR(_Nazwa_kolumny_GTU), "_") = 0 Then
                                        _VAT.DodajKodJPKV7Bezwarunkowo(("" & _pR(_Nazwa_kolumny_GTU)).ToString.Replace("GTU", "GTU_"))
                                    Else
                                        _VAT.DodajKodJPKV7Bezwarunkowo("" & _pR(_Nazwa_kolumny_GTU))
                                    End If
                                End If
                            End If

                            ' As in Dodaj_rVAT, an empty duplicate message is the only case in
                            ' which the update is saved.
                            Dim DO_Komunikat = _VAT.SprawdzDuplikatVATEx(0)

                            If DO_Komunikat = "" Then
                                JK_OPT_Sesja.Save()
                            Else
                                Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! - duplikacja z dokumentem(ami): " & DO_Komunikat)
                            End If

                            JK_Reduktor_Pamieci.JK_Redukuj_Pamiec()

                        End If

                        ' The equality holds only for multiples of 100. For r = 200 both sides are
                        ' 2, while for r = 150 it is 1.5 against 1. This adds an extra memory
                        ' reduction every hundred rows, found or not.
                        If (r / 100 = r \ 100) Then
                            JK_Reduktor_Pamieci.JK_Redukuj_Pamiec()
                        End If

                        '------------ PRZERWANIE
                        If Czy_Bylo_ESC("Przerwanie importu przez użytkownika.") Then
                            ' Escape stops after the current row, and earlier updates stay saved.
                            Exit For
                        End If


                    Catch ex As Exception
                        If Not IsNothing(ex.InnerException) Then
                            Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " & vbCrLf & ex.Message & vbCrLf & ex.InnerException.Message & vbCrLf & _pR(_Nazwa_kolumny_Numer_Dokumentu))
                        Else
                            Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " & vbCrLf & ex.Message & vbCrLf & _pR(_Nazwa_kolumny_Numer_Dokumentu))
                        End If
                    End Try

                    ' r counts every processed row, so demo mode stops after ten rows whether they
                    ' were found or not.
                    If (r >= 10) And (_Czy_Wersja_Demo = True) Then
                        Module_Form_Status.Form_Status_Dodaj_Opis("#CWersja DEMO przenosi max 10 dokumentów!")
                        Exit For
                    End If

                Catch ex As Exception
                    Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd! => " & _pR(_Nazwa_kolumny_Numer_Dokumentu))
                End Try
            Next
            Module_Form_Status.Form_Status_Dodaj_Opis("Koniec importu.")
            ' Logs out once after the loop, however it ended.
            Wylogowanie()

            My.Application.DoEvents()

        End If

        ' The status strip is reset even when the sheet was empty or not loaded.
        TSL_Status.Visible = True

        TSL_Status_Ustaw_IkoneTekst(Me, My.Resources.Puste_16x16, "Koniec importu.")

    End Sub

End Class
