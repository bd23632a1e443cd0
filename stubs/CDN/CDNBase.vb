' Stand-in for the ERP's base objects: a login to the company database (PostgreSQL here), its
' sessions, and the object collections that a session hands out. Only what the program calls.
Imports System.Configuration

Namespace CDNBase

    Public Class ApplicationClass
        ''' <summary>
        ''' Logs the operator in to the company database Firma on the server of the program's
        ''' settings. Throws when there is no operator or the database can't be reached.
        ''' </summary>
        Public Function Login(Operator_Kod As String, Firma As String) As Login
            If String.IsNullOrWhiteSpace(Operator_Kod) Then Throw New ArgumentException("Brak operatora.")
            Dim ustawienia = ConfigurationManager.AppSettings
            Dim wynik As New Login With {.Polaczenie = New NpgsqlConnectionStringBuilder With {
                .Host = ustawienia("Serwer"), .Database = Firma,
                .Username = ustawienia("Serwer_User"), .Password = ustawienia("Serwer_Haslo")}.ToString}
            Using pol = wynik.Polacz()
            End Using
            Return wynik
        End Function
    End Class

    Public Class Login
        Friend Polaczenie As String

        Public Function CreateSession() As AdoSession
            Return New AdoSession With {.Login = Me}
        End Function

        Friend Function Polacz() As NpgsqlConnection
            Dim pol As New NpgsqlConnection(Polaczenie)
            pol.Open()
            Return pol
        End Function
    End Class

    ''' <summary>
    ''' Holds the objects that it handed out; Save writes those that are new or changed.
    ''' </summary>
    Public Class AdoSession
        Friend Login As Login
        Friend ReadOnly Obiekty As New List(Of Rekord)

        Private Shared ReadOnly Typy As New Dictionary(Of String, Type) From {
            {"CDN.Kontrahenci", GetType(CDNHeal.Kontrahent)}, {"CDN.RejestryVat", GetType(CDNRVAT.VAT)},
            {"CDN.Kategorie", GetType(CDNHeal.Kategoria)}, {"CDN.FormyPlatnosci", GetType(CDNHeal.FormaPlatnosci)},
            {"CDN.Waluty", GetType(CDNHeal.Waluta)}}

        Public Function CreateObject(Nazwa As String) As Kolekcja
            Return New Kolekcja With {.Sesja = Me, .Typ = Typy(Nazwa)}
        End Function

        Public Sub Save()
            Using pol = Login.Polacz(), tr = pol.BeginTransaction()
                For Each r In Obiekty
                    r.Zapisz(pol)
                Next
                tr.Commit()
            End Using
        End Sub
    End Class

    Public Class Kolekcja
        Friend Sesja As AdoSession
        Friend Typ As Type

        ''' <summary>The first row that the SQL filter selects, or an error when none does.</summary>
        Public Function Item(Filtr As String) As Object
            Dim r As Rekord = Activator.CreateInstance(Typ)
            Dim tabela As New DataTable
            Using pol = Sesja.Login.Polacz(), cmd = pol.CreateCommand()
                cmd.CommandText = "SELECT * FROM " & r.Tabela & " WHERE " & Filtr & " ORDER BY 1 LIMIT 1"
                tabela.Load(cmd.ExecuteReader())
            End Using
            If tabela.Rows.Count = 0 Then Throw New KeyNotFoundException("Nie odnaleziono: " & Filtr)
            r.Wczytaj(tabela.Rows(0))
            r.Sesja = Sesja
            Sesja.Obiekty.Add(r)
            Return r
        End Function

        Public Function AddNew() As Object
            Dim r As Rekord = Activator.CreateInstance(Typ)
            r.Nowy = True
            r.Sesja = Sesja
            Sesja.Obiekty.Add(r)
            Return r
        End Function
    End Class

    ''' <summary>
    ''' One row of a table. Kolumny pairs each column with the property path that holds it; the
    ''' first pair is the key.
    ''' </summary>
    Public MustInherit Class Rekord
        Public Property ID As Integer
        Friend Sesja As AdoSession
        Friend Nowy As Boolean
        Private Stan As Dictionary(Of String, Object)

        Friend MustOverride ReadOnly Property Tabela As String
        Friend MustOverride ReadOnly Property Kolumny As String()

        Friend Sub Wczytaj(wiersz As DataRow)
            For Each k In Kolumny
                Dim c = k.Split("="c), o = Wlasciciel(c(1))
                If o IsNot Nothing AndAlso Not IsDBNull(wiersz(c(0))) Then CallByName(o, c(1).Split("."c).Last, CallType.Let, wiersz(c(0)))
            Next
            Stan = Wartosci()
        End Sub

        ''' <summary>The object that holds the last property of the path, Nothing where the path breaks off.</summary>
        Private Function Wlasciciel(sciezka As String) As Object
            Dim o As Object = Me, czesci = sciezka.Split("."c)
            For i = 0 To czesci.Length - 2
                o = If(o Is Nothing, Nothing, CallByName(o, czesci(i), CallType.Get))
            Next
            Return o
        End Function

        Private Function Wartosci() As Dictionary(Of String, Object)
            Dim w As New Dictionary(Of String, Object)
            For Each k In Kolumny
                Dim c = k.Split("="c), o = Wlasciciel(c(1))
                If o IsNot Nothing Then o = CallByName(o, c(1).Split("."c).Last, CallType.Get)
                w(c(0)) = If(o Is Nothing OrElse Equals(o, Date.MinValue), DBNull.Value, o)
            Next
            Return w
        End Function

        ''' <summary>Inserts a new row, or updates the columns changed since it was read.</summary>
        Friend Overridable Sub Zapisz(pol As NpgsqlConnection)
            Dim w = Wartosci(), klucz = w.Keys.First()
            Dim zmiany = w.Keys.Skip(1).Where(Function(k) Nowy OrElse Not Equals(w(k), Stan(k))).ToList()
            Using cmd = pol.CreateCommand()
                For i = 0 To zmiany.Count - 1
                    cmd.Parameters.AddWithValue("p" & i, w(zmiany(i)))
                Next
                If Nowy Then
                    cmd.CommandText = "INSERT INTO " & Tabela & " (" & String.Join(", ", zmiany) & ") VALUES (" &
                        String.Join(", ", zmiany.Select(Function(k, i) "@p" & i)) & ") RETURNING " & klucz
                    ID = cmd.ExecuteScalar()
                    Nowy = False
                ElseIf zmiany.Count > 0 Then
                    cmd.CommandText = "UPDATE " & Tabela & " SET " & String.Join(", ", zmiany.Select(Function(k, i) k & " = @p" & i)) &
                        " WHERE " & klucz & " = @id"
                    cmd.Parameters.AddWithValue("id", ID)
                    cmd.ExecuteNonQuery()
                End If
            End Using
            Stan = Wartosci()
        End Sub
    End Class

End Namespace
