Imports System.IO

Public Class Testy_Start
    <Fact>
    Sub Okno_startuje_z_rejestrami_i_firma()
        NaUI(Sub()
                 Using f = Nowy_Form1()
                     ' Items are the bound data rows, so the check reads their Gru_Nazwa column
                     ' and expects exactly these two names, in this order.
                     Assert.Equal({"ZAKUP", "ZAKUP_SRT"}, f.ComboBox_Rejestr_Zakupu.Items.Cast(Of DataRowView).Select(Function(r) r("Gru_Nazwa")))
                     Assert.Equal({"SPRZEDAŻ", "SPRZ_EXP"}, f.ComboBox_Rejestr_Sprzedazy.Items.Cast(Of DataRowView).Select(Function(r) r("Gru_Nazwa")))
                     ' The shown text pairs the bracketed register name with its description,
                     ' unlike the plain names held in the items.
                     Assert.Equal("[ZAKUP] Rejestr zakupu", f.ComboBox_Rejestr_Zakupu.Text)
                     Assert.Equal("jk_firma", f.TSCB_Wielofirmowosc.Text)
                 End Using
             End Sub)
    End Sub

    <Fact>
    Sub Bez_bazy_program_pokazuje_blad_i_konczy_sie()
        ' The output directory is copied to a fresh GUID-named temp folder, so its config can be
        ' changed without touching the one the other tests use.
        Dim katalog = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString)).FullName
        For Each plik In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
            File.Copy(plik, Path.Combine(katalog, Path.GetFileName(plik)))
        Next
        Dim ustawienia = Path.Combine(katalog, "JKImportrVAT.exe.config")
        ' Swaps the quoted jk_firma value for brak_bazy, so the copied program starts against a
        ' name the test expects to have no database.
        File.WriteAllText(ustawienia, File.ReadAllText(ustawienia).Replace("""jk_firma""", """brak_bazy"""))
        ' Waits for a visible window titled B…d and presses Return in it; the result tells whether
        ' the script ran through and whether the program ended.
        Dim wynik = Program_z_xdotool(katalog, "search --sync --onlyvisible --name ^B.*d$ key --window %1 Return", 10000)
        Assert.True(wynik.xdotool, "Brak komunikatu o błędzie.")
        Assert.True(wynik.program, "Program się nie zakończył.")
    End Sub

    <Fact>
    Sub Blad_w_obsludze_przycisku_pokazuje_komunikat_a_program_dziala_dalej()
        NaUI(Sub() Nowy_Form1().Dispose())
        Dim arkusz = Arkusz_XLSX("Faktury KSeF", {"Nr", "Numer KSeF"}, {"FV/1", "K1"})
        ' Clicks into the Otw…XLS KSeF window, types the workbook path into the Open dialog, then
        ' dismisses the error window; unlike the previous test, the program must still be running
        ' afterwards.
        Dim wynik = Program_z_xdotool(AppDomain.CurrentDomain.BaseDirectory,
                                      "search --sync --onlyvisible --name ""^Otw.*XLS KSeF$"" sleep 1 mousemove --window %1 10 10 click 1 " &
                                      "search --sync --onlyvisible --name ^Open$ sleep 1 type --args 1 """ & arkusz & """ key Return " &
                                      "search --sync --onlyvisible --name ^B.*d$ key --window %1 Return", 3000)
        Assert.True(wynik.xdotool, "Brak komunikatu o błędzie.")
        Assert.False(wynik.program, "Program się zakończył.")
    End Sub

    <Fact>
    Sub Zmiana_firmy_bez_licencji_niczego_nie_zmienia()
        NaUI(Sub()
                 Using f = Nowy_Form1()
                     ' A non-default register and cost label are set first, so any reset caused by
                     ' changing the firm would show in the final asserts.
                     f.ComboBox_Rejestr_Zakupu.SelectedValue = "ZAKUP_SRT"
                     f.Label_Koszty.Tag = 2
                     f.Label_Koszty.Text = "[MATERIAŁY] Zakup materiałów"
                     Dim okno As Form = Nothing
                     ' Any window that opens while this handler is active is recorded and closed,
                     ' so okno staying Nothing shows that no window appeared.
                     Using Gdy_Okno(Sub(o)
                                        okno = o
                                        o.Close()
                                    End Sub)
                         f.TSCB_Wielofirmowosc.SelectedIndex = 1
                         Application.DoEvents()
                     End Using
                     Assert.Equal("jk_firma2", f.TSCB_Wielofirmowosc.Text)
                     Assert.Null(okno)
                     Assert.Equal("ZAKUP_SRT", f.ComboBox_Rejestr_Zakupu.SelectedValue)
                     Assert.Equal({"[MATERIAŁY] Zakup materiałów", 2}, {f.Label_Koszty.Text, f.Label_Koszty.Tag})
                 End Using
             End Sub)
    End Sub
End Class
