''' <summary>
''' Covers Form1's category pickers and its options panel. Both pickers open a modal
''' JK_Form_TreeView, so the answer is armed with Gdy_Okno before the button is pressed:
''' PerformClick blocks in the modal loop, and the timer answers from inside it. Categories are
''' checked on the saved entry and on its VAT lines through Kategorie. Option changes are checked by
''' their effect on the next sheet load.
''' </summary>
Public Class Testy_Kategorii_i_Opcji
    ''' <summary>Picks the node of the key in the next category dialog, after handing its tree to drzewo.</summary>
    Private Sub Wybierz_Kategorie(klucz As String, Optional drzewo As Action(Of TreeView) = Nothing)
        ' Nodes.Find searches node names at every level, and those names are category IDs, not the
        ' shown text. Single fails if the key appears twice or not at all.
        Gdy_Okno(Sub(o)
                     Dim d = DirectCast(o, JK_Form_TreeView)
                     drzewo?.Invoke(d.TreeView1)
                     d.TreeView1.SelectedNode = d.TreeView1.Nodes.Find(klucz, True).Single()
                     d.Button_OK.PerformClick()
                 End Sub)
    End Sub

    ''' <summary>
    ''' This returns one row per VAT line joined to its entry, so a document with several lines
    ''' appears several times.
    ''' </summary>
    Private Function Kategorie() As DataRow()
        Return Sql("SELECT VaN_Dokument, VaN_KatID, VaT_KatID FROM cdn.VatNag JOIN cdn.VatTab ON VaT_VaNID = VaN_VaNID ORDER BY VaN_VaNID").Select()
    End Function

    <Fact>
    Sub Kategoria_kosztow_trafia_na_wpis_i_na_pozycje_gdy_zaznaczone()
        NaUI(Sub()
                 Using f = Nowy_Form1()
                     Dim korzenie As String() = Nothing, dzieci As String() = Nothing
                     ' The tree is read before the choice: its only root is the cost group, and
                     ' that root's children are named 2 and 3.
                     Wybierz_Kategorie("2", Sub(t)
                                                korzenie = t.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray()
                                                dzieci = t.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Name).ToArray()
                                            End Sub)
                     f.Button_Kat_Koszty.PerformClick()
                     Assert.Equal({"[KOSZTY] Koszty ogólne"}, korzenie)
                     Assert.Equal({"2", "3"}, dzieci)
                     ' The label shows the chosen category as [code] name.
                     Assert.Equal("[MATERIAŁY] Zakup materiałów", f.Label_Koszty.Text)

                     Wczytaj_rVAT(f, Eksport({"5=FV/1"}))
                     f.Button_Zapisz.PerformClick()
                     ' FV/1 was saved with the box checked, so its category went to both the entry
                     ' and its line. With the box unchecked, FV/2 gets the category only on the
                     ' entry.
                     f.CheckBox_Koszty_Kat_Pozycje.Checked = False
                     Wczytaj_rVAT(f, Eksport({"5=FV/2"}))
                     f.Button_Zapisz.PerformClick()
                     Dim k = Kategorie()
                     Assert.Equal({"FV/1", 2, 2}, k(0).ItemArray)
                     Assert.Equal({"FV/2", 2, DBNull.Value}, k(1).ItemArray)

                     ' Closing the dialog without OK clears the choice, leaving an empty label and
                     ' a Tag of -1.
                     Gdy_Okno(Sub(o) o.Close())
                     f.Button_Kat_Koszty.PerformClick()
                     Assert.Equal({"", -1}, {f.Label_Koszty.Text, f.Label_Koszty.Tag})
                 End Using
             End Sub)
    End Sub

    <Fact>
    Sub Kategoria_przychodow_trafia_na_wpis_sprzedazy()
        ' An active category under an inactive one stands at the top of the tree.
        Sql("INSERT INTO cdn.Kategorie VALUES (7, NULL, 'DAWNE', 'Dawne przychody', 2, 1), (8, 7, 'USŁUGI', 'Sprzedaż usług', 2, 0)")
        ' The rows are added on the test thread and removed in Finally, because Nowy_Form1 does
        ' not clear cdn.Kategorie. Without Finally, a failed assertion would leave these rows for
        ' later tests.
        Try
            NaUI(Sub()
                     Using f = Nowy_Form1()
                         Dim korzenie As String() = Nothing
                         Wybierz_Kategorie("6", Sub(t) korzenie = t.Nodes.Cast(Of TreeNode).Select(Function(n) n.Name).ToArray())
                         f.Button_Kat_Przychody.PerformClick()
                         ' The top level holds 5 and 8. Category 8 sits there although its parent
                         ' 7 exists, and 7 itself is absent from the top level.
                         Assert.Equal({"5", "8"}, korzenie)
                         Assert.Equal("[TOWARY] Sprzedaż towarów", f.Label_Przychody.Text)
                         Wczytaj_rVAT(f, Eksport({"7=2"}))
                         f.Button_Zapisz.PerformClick()
                         ' A sales document (7=2) with its one line gets category 6 on both the
                         ' entry and the line.
                         Assert.Equal({"FV/1", 6, 6}, Kategorie().Single().ItemArray)
                     End Using
                 End Sub)
        Finally
            Sql("DELETE FROM cdn.Kategorie WHERE Kat_KatID IN (7, 8)")
        End Try
    End Sub

    <Fact>
    Sub Zmiana_w_panelu_opcji_obowiazuje_przy_wczytaniu_arkusza()
        NaUI(Sub()
                 Using f = Nowy_Form1()
                     ' The click returns without Gdy_Okno, so the panel is not modal and is
                     ' reached through the form field. Each editor's Tag holds its parameter name.
                     f.TSB_Opcje.PerformClick()
                     Dim edytory = Kontrolki(f._Form_Opcje).Where(Function(c) c.Tag IsNot Nothing).ToDictionary(Function(c) CStr(c.Tag))
                     ' The zero-erasing option is edited with a ComboBox, and the sheet-name
                     ' editor shows its default.
                     Assert.IsType(Of ComboBox)(edytory("Kasuj zera wiodące z kolumny z numerem faktury do parowania"))
                     Assert.Equal("Faktury KSeF", edytory("Nazwa arkusza z numerami KSeF").Text)
                     edytory("Nazwa arkusza z numerami KSeF").Text = "Arkusz KSeF"
                     ' Saving hides the panel, and the new sheet name applies at once: a sheet
                     ' named Arkusz KSeF, with only the invoice-number column, now enables the
                     ' XLS-only save.
                     f._Form_Opcje.Button_Zapisz.PerformClick()
                     Assert.False(f._Form_Opcje.Visible)

                     Wczytaj_XLS(f, Arkusz_XLSX("Arkusz KSeF", {"Numer faktury"}, {"FV/1"}))
                     Assert.True(f.Button_Zapisz_XLS_KSeF.Enabled)
                 End Using
             End Sub)
    End Sub
End Class
