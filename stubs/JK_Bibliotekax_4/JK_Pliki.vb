' Stand-in for the maker's library JK_Bibliotekax_4: text and Excel files read into tables.
Imports ExcelDataReader

Public Enum _Encoding_Enum
    Windows_1250 = 1250
End Enum

Public Module JK_Wczytaj_Pliki
    ''' <summary>
    ''' The fields of Folder &amp; Plik (Windows-1250 when Kodowanie is "") into columns by position;
    ''' fields may stand in Cudzyslow, where a doubled one is the character itself. An empty field
    ''' is DBNull. With Naglowek the first row names the columns.
    ''' </summary>
    Public Function Wczytaj_plik_CSV(Forma As Form, Folder As String, Plik As String, Separator As String, Cudzyslow As String,
                                     Kodowanie As String, Naglowek As Boolean) As DataTable
        Forma.Cursor = Cursors.WaitCursor
        Dim tekst = IO.File.ReadAllText(Folder & Plik, Text.Encoding.GetEncoding(If(Kodowanie = "", "Windows-1250", Kodowanie)))
        Dim wiersze As New List(Of List(Of String)), wiersz As New List(Of String), pole As New Text.StringBuilder
        Dim w_cudzyslowie = False, i = 0
        While i < tekst.Length
            Dim c = tekst(i)
            If w_cudzyslowie Then
                If c <> Cudzyslow Then
                    pole.Append(c)
                ElseIf i + 1 < tekst.Length AndAlso tekst(i + 1) = Cudzyslow Then
                    pole.Append(c)
                    i += 1
                Else
                    w_cudzyslowie = False
                End If
            ElseIf c = Cudzyslow Then
                w_cudzyslowie = True
            ElseIf c = Separator Then
                wiersz.Add(pole.ToString)
                pole.Clear()
            ElseIf c = vbCr OrElse c = vbLf Then
                If wiersz.Count > 0 OrElse pole.Length > 0 Then
                    wiersz.Add(pole.ToString)
                    wiersze.Add(wiersz)
                End If
                wiersz = New List(Of String)
                pole.Clear()
            Else
                pole.Append(c)
            End If
            i += 1
        End While
        If wiersz.Count > 0 OrElse pole.Length > 0 Then
            wiersz.Add(pole.ToString)
            wiersze.Add(wiersz)
        End If

        Dim wynik As New DataTable
        For k = 1 To If(wiersze.Count = 0, 0, wiersze.Max(Function(w) w.Count))
            wynik.Columns.Add(If(Naglowek AndAlso k <= wiersze(0).Count AndAlso wiersze(0)(k - 1) <> "", wiersze(0)(k - 1), "Column" & k))
        Next
        For Each w In wiersze.Skip(If(Naglowek, 1, 0))
            wynik.Rows.Add(w.Select(Function(p) If(p = "", CObj(DBNull.Value), p)).ToArray())
        Next
        Forma.Cursor = Cursors.Default
        Return wynik
    End Function
End Module

Public Module JK_Funkcje_Plikow
    ''' <summary>
    ''' The sheet Arkusz of an .xls or .xlsx file into a table of text columns, named by the first
    ''' row when Naglowek is True, after skipping Pomin_Wierszy rows; Kodowanie is for old files that
    ''' don't name their own. At most Max_Wierszy rows (-1: all); Bez_Pustych leaves out empty rows.
    ''' </summary>
    Public Function JK_Plik_XLS_to_DataTable(Plik As String, Arkusz As String, Kodowanie As _Encoding_Enum, Naglowek As Boolean,
                                             Optional Pomin_Wierszy As Integer = 0, Optional Bez_Pustych As Boolean = False,
                                             Optional Max_Wierszy As Integer = -1) As DataTable
        Using plik_xls = IO.File.OpenRead(Plik),
              czytnik = ExcelReaderFactory.CreateReader(plik_xls, New ExcelReaderConfiguration With {.FallbackEncoding = Text.Encoding.GetEncoding(CInt(Kodowanie))})
            Do
                If czytnik.Name = Arkusz Then
                    Dim wynik As New DataTable
                    For i = 1 To Pomin_Wierszy
                        czytnik.Read()
                    Next
                    While (Max_Wierszy < 0 OrElse wynik.Rows.Count < Max_Wierszy) AndAlso czytnik.Read()
                        Dim wartosci(czytnik.FieldCount - 1) As Object
                        For k = 0 To czytnik.FieldCount - 1
                            Dim w = czytnik.GetValue(k)
                            wartosci(k) = If(w Is Nothing, DBNull.Value, If(TypeOf w Is Date, CDate(w).ToString("yyyy-MM-dd HH:mm:ss"), w.ToString))
                        Next
                        If wynik.Columns.Count = 0 Then
                            For k = 0 To wartosci.Length - 1
                                wynik.Columns.Add(If(Naglowek AndAlso Not IsDBNull(wartosci(k)), wartosci(k), "Column" & k + 1))
                            Next
                            If Naglowek Then Continue While
                        End If
                        If Bez_Pustych AndAlso wartosci.All(Function(w) IsDBNull(w)) Then Continue While
                        wynik.Rows.Add(wartosci)
                    End While
                    Return wynik
                End If
            Loop While czytnik.NextResult()
        End Using
        Throw New ArgumentException("Nie odnaleziono arkusza: " & Arkusz)
    End Function
End Module
