''' <summary>
''' Drives Form1 from end to end on the UI thread. Each test writes an rVAT export with Eksport,
''' loads it through the file dialog and presses Zapisz, then reads cdn.VatNag, cdn.VatTab and
''' cdn.Kontrahenci back to check what was saved. Nowy_Form1 empties those tables except contractor
''' 1 and resets the settings, so every test starts from the same state. Export columns are given by
''' number as overrides of Eksport's defaults, so a row lists only what it changes.
''' </summary>
Public Class Testy_Importu
    ''' <summary>
    ''' Column names come back in lower case because PostgreSQL folds unquoted identifiers. Because
    ''' the joins are inner joins, an entry whose contractor or payment form is missing would not be
    ''' counted.
    ''' </summary>
    Private Function Wpisy() As DataRow()
        Return Sql("SELECT n.*, k.Knt_Kod, k.Knt_Nip, k.Knt_Finalny, f.FPl_Nazwa FROM cdn.VatNag n JOIN cdn.Kontrahenci k ON k.Knt_KntID = n.VaN_PodID
                    JOIN cdn.FormyPlatnosci f ON f.FPl_FPlID = n.VaN_FPlID ORDER BY n.VaN_VaNID").Select()
    End Function

    <Fact>
    Sub Import_zapisuje_wpisy_w_wybranych_rejestrach_i_zaklada_kontrahenta_raz()
        NaUI(Sub()
                 Using f = Nowy_Form1()
                     ' The first row's overrides add a second VAT line from columns 64 to 67 and a
                     ' due date in column 38. The second row is a correction (8=1) of FV/0 from
                     ' column 6, in the sales register (7=2). Both rows keep the default NIP.
                     Wczytaj_rVAT(f, Eksport({"9=1", "10=2", "38=24/04/14", "64=3", "65=8", "66=1234.50", "67=98.76"},
                                             {"5=FV/2", "6=FV/0", "7=2", "8=1", "37=1"}))
                     f.ComboBox_Rejestr_Zakupu.SelectedValue = "ZAKUP_SRT"
                     f.ComboBox_Rejestr_Sprzedazy.SelectedValue = "SPRZ_EXP"
                     f.Button_Zapisz.PerformClick()

                     Dim n = Wpisy()
                     Assert.Equal(2, n.Length)
                     ' Dates in the export are yy/mm/dd. The default 24/03/15 in column 2 gives
                     ' both the entry and issue dates, 15 March 2024. The value 24/03/14 in column
                     ' 3 gives the operation date, and 24/04/14 in column 38 gives the due date.
                     Assert.Equal({"FV/1", 1, "ZAKUP_SRT", "5260250274", "przelew", 0, #3/15/2024#, #3/15/2024#, #3/14/2024#, #4/14/2024#},
                                  {n(0)("van_dokument"), n(0)("van_typ"), n(0)("van_rejestr"), n(0)("knt_kod"), n(0)("fpl_nazwa"),
                                   n(0)("van_korekta"), n(0)("van_datazap"), n(0)("van_datawys"), n(0)("van_dataope"), n(0)("van_termin")})
                     ' The second row has no due date. It differs from the first in column 10 (0
                     ' instead of 2) and is saved with another payment form.
                     Assert.Equal({"FV/2", 2, "SPRZ_EXP", "gotówka", 1, "FV/0", DBNull.Value},
                                  {n(1)("van_dokument"), n(1)("van_typ"), n(1)("van_rejestr"), n(1)("fpl_nazwa"), n(1)("van_korekta"), n(1)("van_korektado"), n(1)("van_termin")})
                     ' Both rows carry the same NIP, so the second reuses the contractor created
                     ' for the first, and only one contractor row holds that NIP.
                     Assert.Equal(n(0)("van_podid"), n(1)("van_podid"))
                     Assert.Single(Sql("SELECT 1 FROM cdn.Kontrahenci WHERE Knt_Nip = @p0", "5260250274").Rows)

                     Dim p = Sql("SELECT VaT_Stawka, VaT_Flaga, VaT_Netto, VaT_VAT, VaT_Odliczenia, VaT_RodzajZakupu FROM cdn.VatTab
                                  WHERE VaT_VaNID = @p0 ORDER BY VaT_VaTID", n(0)("van_vanid")).Rows
                     ' The first line comes from columns 60 to 63 (flag 2, rate 23, net 100, VAT
                     ' 23). The second line, from columns 64 to 67, has the same deduction and
                     ' purchase kind.
                     Assert.Equal({23D, 2, 100D, 23D, 1, 2}, p(0).ItemArray)
                     Assert.Equal({8D, 3, 1234.5D, 98.76D, 1, 2}, p(1).ItemArray)
                 End Using
             End Sub)
    End Sub

    <Fact>
    Sub Bledny_NIP_z_kodem_daje_kontrahenta_o_akronimie_kodu_a_bez_kodu_nieokreslonego()
        NaUI(Sub()
                 Using f = Nowy_Form1()
                     ' Both NIPs are rejected. The row with a code in column 12 gets a new
                     ' contractor under that code, while the row without one falls back to
                     ' contractor 1.
                     Wczytaj_rVAT(f, Eksport({"12=KOD1", "18=1234567890"}, {"5=FV/2", "18=1234567899"}))
                     f.Button_Zapisz.PerformClick()
                     Dim n = Wpisy()
                     Assert.Equal(2, n.Length)
                     Assert.Equal({"KOD1", "1234567890", 1}, {n(0)("knt_kod"), n(0)("knt_nip"), n(0)("knt_finalny")})
                     ' Assert.Contains over the status lines needs an exact match for one whole
                     ' line, so the message text must agree in full.
                     Assert.Contains("Błędny NIP: 1234567890 !", Status())
                     ' On the fallback, the rejected NIP survives only on the entry (van_nipe).
                     ' Contractor 1 is the row Nowy_Form1 keeps, and its name is checked to be the
                     ' placeholder.
                     Assert.Equal({"!NIEOKREŚLONY!", "1234567899", DBNull.Value}, {n(1)("knt_kod"), n(1)("van_nipe"), n(1)("knt_finalny")})
                     Assert.Equal("!NIEOKREŚLONY!", Sql("SELECT Knt_Nazwa1 FROM cdn.Kontrahenci WHERE Knt_KntID = 1").Rows(0)(0))
                 End Using
             End Sub)
    End Sub

    <Fact>
    Sub Nieokreslony_kontrahent_nie_zaklada_nowego()
        NaUI(Sub()
                 Using f = Nowy_Form1()
                     ' With this option even a NIP that is not rejected is booked on contractor 1,
                     ' so the contractor table keeps its single row.
                     f.RadioButton_Nieokreslony.Checked = True
                     Wczytaj_rVAT(f, Eksport({"18=7770000005"}))
                     f.Button_Zapisz.PerformClick()
                     Dim n = Wpisy()
                     Assert.Equal({"!NIEOKREŚLONY!", "7770000005"}, {n.Single()("knt_kod"), n(0)("van_nipe")})
                     Assert.Single(Sql("SELECT 1 FROM cdn.Kontrahenci").Rows)
                 End Using
             End Sub)
    End Sub

    <Fact>
    Sub Demo_przenosi_10_dokumentow_a_ponowny_import_nie_dubluje()
        NaUI(Sub()
                 Using f = Nowy_Form1()
                     ' Twelve rows, FV/1 to FV/12. The licence stub reports no licence, so the
                     ' demo limit applies.
                     Dim plik = Eksport(Enumerable.Range(1, 12).Select(Function(i) {"5=FV/" & i}).ToArray())
                     Wczytaj_rVAT(f, plik)
                     f.Button_Zapisz.PerformClick()
                     Assert.Equal(10, Wpisy().Length)
                     Assert.Contains("Wersja DEMO przenosi max 10 dokumentów!", Status())

                     ' Loading the same file again leaves the count at ten, and the status logs
                     ' FV/10 as a duplicate instead of saving it twice.
                     Wczytaj_rVAT(f, plik)
                     f.Button_Zapisz.PerformClick()
                     Assert.Equal(10, Wpisy().Length)
                     Assert.Contains("Błąd generowania zapisu VAT! - duplikacja z dokumentem(ami): ZAKUP FV/10", Status())
                 End Using
             End Sub)
    End Sub
End Class
