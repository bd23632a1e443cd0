' What the tests share: one UI thread for every window, modal windows answered by a timer, the
' company database, and the rVAT exports and KSeF sheets that the tests write.
Imports System.IO
Imports System.IO.Compression
Imports System.Threading
Imports Npgsql

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module Pomocnik
    Private Okno As Form

    ''' <summary>Runs the steps on the one UI thread, where all the tests' windows live.</summary>
    Sub NaUI(kroki As Action)
        If Okno Is Nothing Then
            Dim gotowe As New ManualResetEventSlim
            Dim watek As New Thread(Sub()
                                        Okno = New Form
                                        Dim uchwyt = Okno.Handle
                                        gotowe.Set()
                                        Application.Run()
                                    End Sub) With {.IsBackground = True}
            watek.SetApartmentState(ApartmentState.STA)
            watek.Start()
            gotowe.Wait()
        End If
        Dim blad As Exception = Nothing
        Okno.Invoke(Sub()
                        Try
                            kroki()
                        Catch ex As Exception
                            blad = ex
                        End Try
                    End Sub)
        If blad IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(blad).Throw()
    End Sub

    ''' <summary>Hands the next modal window that opens to odpowiedz; the timer stops when disposed.</summary>
    Function Gdy_Okno(odpowiedz As Action(Of Form)) As IDisposable
        Dim zegar As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler zegar.Tick, Sub()
                                   Dim f = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x.Modal AndAlso x.Visible)
                                   If f Is Nothing Then Return
                                   zegar.Dispose()
                                   odpowiedz(f)
                               End Sub
        zegar.Start()
        Return zegar
    End Function

    Function Kontrolki(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(k) {k}.Concat(Kontrolki(k)))
    End Function

    ''' <summary>Answers the next file dialog with the path, then hands the next modal window to potem.</summary>
    Sub Wybierz_Plik(sciezka As String, Optional potem As Action(Of Form) = Nothing)
        Gdy_Okno(Sub(f)
                     Kontrolki(f).Last(Function(c) c.GetType() Is GetType(ComboBox)).Text = sciezka
                     Kontrolki(f).OfType(Of Button).First(Function(b) b.Text = "Open").PerformClick()
                     If potem IsNot Nothing Then Gdy_Okno(potem)
                 End Sub)
    End Sub

    ''' <summary>Form1 as the program starts it, on an empty register and the default settings.</summary>
    Function Nowy_Form1() As Form1
        Dim f As New Form1
        For Each p In JK_Module1.MyApp_Par_Dodatkowe.Lista
            JK_Rejestry.Rejestr_Zapisz(p.Nazwa, p.Wartosc_Domyslna)
        Next
        Sql("DELETE FROM cdn.VatTab; DELETE FROM cdn.VatNag; DELETE FROM cdn.Kontrahenci WHERE Knt_KntID > 1")
        f.Show()
        Return f
    End Function

    Function Sql(zapytanie As String, ParamArray wartosci() As Object) As DataTable
        Dim ustawienia = Configuration.ConfigurationManager.AppSettings
        Dim wynik As New DataTable
        Using pol As New NpgsqlConnection(New NpgsqlConnectionStringBuilder With {.Host = ustawienia("Serwer"), .Database = ustawienia("Baza"),
                                          .Username = ustawienia("Serwer_User"), .Password = ustawienia("Serwer_Haslo")}.ToString)
            pol.Open()
            Using cmd As New NpgsqlCommand(zapytanie, pol)
                For i = 0 To wartosci.Length - 1
                    cmd.Parameters.AddWithValue("p" & i, wartosci(i))
                Next
                wynik.Load(cmd.ExecuteReader())
            End Using
        End Using
        Return wynik
    End Function

    ''' <summary>
    ''' An rVAT export in Windows-1250, one row a document: a purchase of one 23% line unless the
    ''' row's "column=value" pairs say otherwise.
    ''' </summary>
    Function Eksport(ParamArray wiersze As String()()) As String
        Dim linie = wiersze.Select(Function(zmiany)
                                       Dim p = Enumerable.Repeat("", 68).ToArray()
                                       For Each z In {"2=24/03/15", "3=24/03/14", "5=FV/1", "7=1", "8=0", "9=1", "10=0", "14=Firma Handlowa",
                                                      "18=5260250274", "20=0", "37=3", "60=2", "61=23", "62=100.00", "63=23.00", "66=0"}.Concat(zmiany)
                                           p(CInt(z.Split("="c)(0))) = z.Substring(z.IndexOf("="c) + 1)
                                       Next
                                       Return String.Join(",", p.Select(Function(x) """" & x & """"))
                                   End Function)
        Dim plik = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString & ".txt")
        File.WriteAllLines(plik, linie, Text.Encoding.GetEncoding(1250))
        Return plik
    End Function

    ''' <summary>An .xlsx file of one sheet of text cells; an empty value leaves its cell out.</summary>
    Function Arkusz_XLSX(nazwa As String, ParamArray wiersze As String()()) As String
        Dim plik = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString & ".xlsx")
        Const rel = "http://schemas.openxmlformats.org/officeDocument/2006/relationships"
        Const pakiet = "http://schemas.openxmlformats.org/package/2006/"
        Using zip = ZipFile.Open(plik, ZipArchiveMode.Create)
            Dim dodaj = Sub(sciezka As String, xml As String)
                            Using w As New StreamWriter(zip.CreateEntry(sciezka).Open())
                                w.Write(xml)
                            End Using
                        End Sub
            dodaj("[Content_Types].xml", "<Types xmlns=""" & pakiet & "content-types""><Default Extension=""rels"" ContentType=""application/vnd.openxmlformats-package.relationships+xml""/><Default Extension=""xml"" ContentType=""application/xml""/><Override PartName=""/xl/workbook.xml"" ContentType=""application/vnd.openxmlformats-officedocument.spreadsheetml.sheet.main+xml""/><Override PartName=""/xl/worksheets/sheet1.xml"" ContentType=""application/vnd.openxmlformats-officedocument.spreadsheetml.worksheet+xml""/></Types>")
            dodaj("_rels/.rels", "<Relationships xmlns=""" & pakiet & "relationships""><Relationship Id=""r1"" Type=""" & rel & "/officeDocument"" Target=""xl/workbook.xml""/></Relationships>")
            dodaj("xl/workbook.xml", "<workbook xmlns=""http://schemas.openxmlformats.org/spreadsheetml/2006/main"" xmlns:r=""" & rel & """><sheets><sheet name=""" & nazwa & """ sheetId=""1"" r:id=""r1""/></sheets></workbook>")
            dodaj("xl/_rels/workbook.xml.rels", "<Relationships xmlns=""" & pakiet & "relationships""><Relationship Id=""r1"" Type=""" & rel & "/worksheet"" Target=""worksheets/sheet1.xml""/></Relationships>")
            dodaj("xl/worksheets/sheet1.xml", "<worksheet xmlns=""http://schemas.openxmlformats.org/spreadsheetml/2006/main""><sheetData>" &
                  String.Concat(wiersze.Select(Function(w, i) "<row r=""" & i + 1 & """>" & String.Concat(w.Select(Function(v, k) If(v = "", "",
                      "<c r=""" & ChrW(65 + k) & i + 1 & """ t=""inlineStr""><is><t>" & Security.SecurityElement.Escape(v) & "</t></is></c>"))) & "</row>")) &
                  "</sheetData></worksheet>")
        End Using
        Return plik
    End Function

    ''' <summary>Loads the rVAT export through the button and its file dialog.</summary>
    Sub Wczytaj_rVAT(f As Form1, plik As String)
        Wybierz_Plik(plik)
        f.Button_Wczytaj_rVAT.PerformClick()
    End Sub

    Sub Wczytaj_XLS(f As Form1, plik As String)
        Wybierz_Plik(plik)
        f.Button_Wczytaj_XLS_KSeF.PerformClick()
    End Sub

    Function Status() As String()
        Return Module_Form_Status.Form_Status_Formatka.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray()
    End Function

    ''' <summary>
    ''' Starts the program from katalog and xdotool with its commands; waits up to 30 s for xdotool,
    ''' then up to czekaj ms for the program, ending what still runs. True for each that ended.
    ''' </summary>
    Function Program_z_xdotool(katalog As String, polecenia As String, czekaj As Integer) As (xdotool As Boolean, program As Boolean)
        Using program = Process.Start(New ProcessStartInfo("mono", "JKImportrVAT.exe") With {.WorkingDirectory = katalog, .UseShellExecute = False}),
              xdotool = Process.Start("xdotool", polecenia)
            Dim wynik = (xdotool:=xdotool.WaitForExit(30000), program:=program.WaitForExit(czekaj))
            If Not wynik.xdotool Then xdotool.Kill()
            If Not wynik.program Then program.Kill()
            Return wynik
        End Using
    End Function

    ''' <summary>A private field of Form1.</summary>
    Function Pole(f As Form1, nazwa As String) As Object
        Return GetType(Form1).GetField(nazwa, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)
    End Function
End Module
