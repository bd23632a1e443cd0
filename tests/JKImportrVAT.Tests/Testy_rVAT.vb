''' <summary>
''' Tests reading an rVAT export. Eksport builds the file from one array of field=value pairs per
''' document, and Wczytaj_rVAT or the load button reads it into a fresh form. The checks then read
''' the import button, the status text and the document array held in the form's _Dokumenty_VAT
''' field, fetched through Pole. A good export enables import and fills each document's contractor,
''' dates and items. A row with an unreadable date raises a window titled Błąd and keeps import
''' disabled.
''' </summary>
Public Class Testy_rVAT
    <Fact>
    Sub Eksport_daje_dokumenty_z_kontrahentami_i_pozycjami()
        NaUI(Sub()
                 Using f = Nowy_Form1()
                     ' Worked mappings: 18=PL 526-025-02-74 gives country PL and NIP 5260250274,
                     ' 38=24/04/14 gives a due date of 14 April 2024, 37=6 gives karta płatnicza
                     ' and an empty 37 gives przelew.
                     Wczytaj_rVAT(f, Eksport({"9=1", "10=2", "18=PL 526-025-02-74", "37=6", "38=24/04/14", "64=3", "65=8", "66=1234.50", "67=98.76"},
                                             {"5=FV/2", "6=FV/0", "7=2", "8=1", "14=Müller GmbH", "18=DE123456789", "37="}))
                     Assert.Equal("Rozpocznij import, liczba dokumentów: 2", f.Button_Zapisz.Text)
                     Assert.True(f.Button_Zapisz.Enabled)

                     Dim d As JK_Struktury.Dokument_VAT_Class() = Pole(f, "_Dokumenty_VAT").Dokumenty_VAT
                     Assert.Equal({"FV/1", "ZAKUP", "Firma Handlowa", "PL", "5260250274", "karta płatnicza"},
                                  {d(0).NrDokumentu, d(0).Rejestr, d(0).Podmiot.Nazwa1, d(0).Podmiot.Nip_Kraj, d(0).Podmiot.Nip, d(0).FormaPlatnosci})
                     Assert.Equal({#3/15/2024#, #3/15/2024#, #3/14/2024#, #4/14/2024#}, {d(0).DataWystawienia, d(0).DataZapisu, d(0).DataOperacji, d(0).Termin})
                     Assert.Equal(JK_Struktury.TypRejestru.ZakupuVAT, d(0).TypRejestru)
                     Assert.Equal(2, d(0).Pozycje.Length)
                     Dim p = d(0).Pozycje(1)
                     Assert.Equal({8D, 3, 1234.5D, 98.76D, 1, 2}, {p.StawkaVAT, p.StawkaVAT_Flaga, p.Netto, p.VAT, p.Odliczenia, p.RodzajZakupu})

                     Assert.Equal({"SPRZEDAŻ", "Müller GmbH", "DE", "123456789", "przelew", "FV/0"},
                                  {d(1).Rejestr, d(1).Podmiot.Nazwa1, d(1).Podmiot.Nip_Kraj, d(1).Podmiot.Nip, d(1).FormaPlatnosci, d(1).KorektaDo})
                     Assert.Equal(JK_Struktury.TypRejestru.SprzedażyVAT, d(1).TypRejestru)
                     Assert.Equal(JK_Struktury._Tak_Nie.Tak, d(1).Korekta)
                 End Using
             End Sub)
    End Sub

    <Fact>
    Sub Wiersz_z_bledna_data_zostawia_import_wylaczony()
        NaUI(Sub()
                 Using f = Nowy_Form1()
                     Dim tytul = ""
                     ' The value 2=xx/yy/zz in the second document cannot be read as a date; the
                     ' handler keeps the error window's title and closes the window.
                     Wybierz_Plik(Eksport({"5=FV/1"}, {"2=xx/yy/zz"}), Sub(o)
                                                                          tytul = o.Text
                                                                          o.Close()
                                                                      End Sub)
                     f.Button_Wczytaj_rVAT.PerformClick()
                     Assert.Equal("Błąd", tytul)
                     Assert.Equal("Wczytano dane z błędami!", f.TSL_Status.Text)
                     Assert.False(f.Button_Zapisz.Enabled)
                 End Using
             End Sub)
    End Sub
End Class
