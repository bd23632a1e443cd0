''' <summary>
''' Checks how Form1 pairs KSeF numbers from an .xlsx sheet with VAT entries. Pairing happens either
''' together with an rVAT import, where the sheet is loaded before Zapisz, or later through the
''' XLS-only save, which updates entries already in cdn.VatNag. Sheets are built by Arkusz_XLSX,
''' with Naglowek as the first row. Settings are changed through JK_Rejestry before loading, since
''' Nowy_Form1 resets them to their defaults.
''' </summary>
Public Class Testy_KSeF
    ''' <summary>
    ''' These are the column titles written as the first row. Tests that use NIP or GTU point the
    ''' column-name settings at these titles.
    ''' </summary>
    Private Shared ReadOnly Naglowek As String() = {"Numer faktury", "Numer KSeF", "Data zapisu w KSeF", "NIP", "GTU"}

    ''' <summary>
    ''' Indexes 1 to 3 of each row are the KSeF number, its acceptance date and the JPK codes, in
    ''' the order the assertions read them.
    ''' </summary>
    Private Function KSeF() As DataRow()
        Return Sql("SELECT VaN_Dokument, VaN_NrKSeF, VaN_KSeFDataPrzyjecia, VaN_KodyJPK FROM cdn.VatNag ORDER BY VaN_VaNID").Select()
    End Function

    <Fact>
    Sub Arkusz_wlacza_import_tylko_XLS_a_demo_czyta_5_wierszy()
        NaUI(Sub()
                 Using f = Nowy_Form1()
                     ' Six data rows sit under the header. Loading alone enables the XLS-only
                     ' save, and the demo keeps five rows in the private table that Pole reads.
                     Wczytaj_XLS(f, Arkusz_XLSX("Faktury KSeF", {Naglowek}.Concat(Enumerable.Range(1, 6).Select(Function(i) {"FV/" & i, "K" & i})).ToArray()))
                     Assert.True(f.Button_Zapisz_XLS_KSeF.Enabled)
                     Assert.Equal(5, Pole(f, "_DataTable_KSeF").Rows.Count)
                 End Using
             End Sub)
    End Sub

    <Fact>
    Sub Arkusz_bez_kolumny_numeru_faktury_nie_wlacza_importu()
        NaUI(Sub()
                 Using f = Nowy_Form1()
                     ' Wybierz_Plik is armed directly because the click itself sits inside
                     ' ThrowsAny. The sheet's first title is Numer, not Numer faktury.
                     Wybierz_Plik(Arkusz_XLSX("Faktury KSeF", {"Numer", "Numer KSeF"}, {"FV/1", "K1"}))
                     Assert.ThrowsAny(Of Exception)(Sub() f.Button_Wczytaj_XLS_KSeF.PerformClick())
                     Assert.False(f.Button_Zapisz_XLS_KSeF.Enabled)
                 End Using
             End Sub)
    End Sub

    <Fact>
    Sub Import_rVAT_dopisuje_KSeF_pasujacym_numerem_i_NIP_em()
        NaUI(Sub()
                 Using f = Nowy_Form1()
                     ' Pairing here uses the NIP as well as the number. FV/1's sheet NIP equals
                     ' the export's default NIP, so it pairs. FV/2's sheet row carries another
                     ' NIP, so it does not. FV/3 has no row at all.
                     JK_Rejestry.Rejestr_Zapisz("Nazwa kolumny z numerem NIP sprzedawcy do parowania (opconalnie)", "NIP")
                     JK_Rejestry.Rejestr_Zapisz("Nazwa kolumny z GTU", "GTU")
                     Wczytaj_rVAT(f, Eksport({"5=FV/1"}, {"5=FV/2"}, {"5=FV/3"}))
                     Wczytaj_XLS(f, Arkusz_XLSX("Faktury KSeF", Naglowek, {"FV/1", "KSEF-1", "2024-03-16 10:20:30", "5260250274", "GTU_05"},
                                                {"FV/2", "KSEF-2", "2024-03-16", "7770000005"}))
                     f.Button_Zapisz.PerformClick()
                     Dim n = KSeF()
                     ' A date with a time keeps the time, and GTU_05 is copied as it stands.
                     Assert.Equal({"KSEF-1", #3/16/2024 10:20:30 AM#, "GTU_05"}, {n(0)(1), n(0)(2), n(0)(3)})
                     ' Unpaired entries get an empty number rather than NULL, and a NULL date.
                     Assert.Equal({"", DBNull.Value, "", DBNull.Value}, {n(1)(1), n(1)(2), n(2)(1), n(2)(2)})
                     Assert.Contains("Nie odnaleziono w XLS KSeF dokumentu: FV/2", Status())
                     Assert.Contains("Nie odnaleziono w XLS KSeF dokumentu: FV/3", Status())
                 End Using
             End Sub)
    End Sub

    <Fact>
    Sub Zera_wiodace_arkusza_sa_kasowane_przed_parowaniem()
        NaUI(Sub()
                 Using f = Nowy_Form1()
                     ' With zeros erased, sheet number 0012 pairs with document 12. The date here
                     ' is written as dd.mm.yyyy, unlike the yyyy-mm-dd form used in the other
                     ' tests.
                     JK_Rejestry.Rejestr_Zapisz("Kasuj zera wiodące z kolumny z numerem faktury do parowania", "Tak")
                     Wczytaj_rVAT(f, Eksport({"5=12"}))
                     Wczytaj_XLS(f, Arkusz_XLSX("Faktury KSeF", Naglowek, {"0012", "KSEF-12", "16.03.2024"}))
                     f.Button_Zapisz.PerformClick()
                     Assert.Equal({"12", "KSEF-12", #3/16/2024#}, KSeF().Single().ItemArray.Take(3))
                 End Using
             End Sub)
    End Sub

    <Fact>
    Sub Import_tylko_XLS_uzupelnia_wpisy_juz_zapisane()
        NaUI(Sub()
                 Using f = Nowy_Form1()
                     JK_Rejestry.Rejestr_Zapisz("Nazwa kolumny z GTU", "GTU")
                     Wczytaj_rVAT(f, Eksport({"5=FV/1"}))
                     ' FV/1 is saved first, so the XLS-only save must find an existing entry. The
                     ' empty NIP cell is left out of the sheet by Arkusz_XLSX.
                     f.Button_Zapisz.PerformClick()
                     Wczytaj_XLS(f, Arkusz_XLSX("Faktury KSeF", Naglowek, {"FV/1", "KSEF-1", "16.03.2024", "", "GTU01"}, {"FV/9", "KSEF-9", "2024-03-16"}))
                     f.Button_Zapisz_XLS_KSeF.PerformClick()
                     ' GTU01 from the sheet is stored as GTU_01. FV/9, which is absent from
                     ' cdn.VatNag, is only logged.
                     Assert.Equal({"FV/1", "KSEF-1", #3/16/2024#, "GTU_01"}, KSeF().Single().ItemArray)
                     Assert.Contains("Nie odnaleziono dokumentu VAT: FV/9", Status())
                 End Using
             End Sub)
    End Sub
End Class
