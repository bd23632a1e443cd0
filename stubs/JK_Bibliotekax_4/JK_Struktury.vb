' Stand-in for the maker's library JK_Bibliotekax_4: the documents read from a file, their
' contractors, and the program's additional parameters. Only what the program calls.
Public Module JK_Struktury

    Public Enum _Tak_Nie
        Nie = 0
        Tak = 1
    End Enum

    Public Enum TypRejestru
        ZakupuVAT = 1
        SprzedażyVAT = 2
    End Enum

    Public Enum RodzajTransakcji_Enum
        Krajowa = 0
    End Enum

    Public Class Dokumenty_VAT_Class
        Public Dokumenty_VAT As Dokument_VAT_Class() = {}

        Public Sub AddNew(Dokument As Dokument_VAT_Class)
            Array.Resize(Dokumenty_VAT, Dokumenty_VAT.Length + 1)
            Dokumenty_VAT(Dokumenty_VAT.Length - 1) = Dokument
        End Sub
    End Class

    Public Class Dokument_VAT_Class
        Public Rejestr As String = ""
        Public TypRejestru As TypRejestru
        Public NrDokumentu As String = ""
        Public Korekta As _Tak_Nie = _Tak_Nie.Nie
        Public KorektaDo As String = ""
        Public DataWystawienia As Date
        Public DataZapisu As Date
        Public DataOperacji As Date
        Public DataKursu As Date
        Public DataObowiazkuPodatkowego As Date
        Public DataPrawaOdliczenia As Date
        Public Termin As Date
        Public FormaPlatnosci As String = ""
        Public Waluta As String = ""
        Public Typ_NB As Integer
        Public RodzajTransakcji As RodzajTransakcji_Enum
        Public Kategoria_Opis As String = ""
        Public Podmiot As New Podmiot
        ''' <summary>Nothing until the first line is added.</summary>
        Public Pozycje As Pozycja()
        ''' <summary>Nothing until a code is added.</summary>
        Public JPK_Kody As JPK_Kod()

        Public Sub Pozycje_AddNew(Pozycja As Pozycja)
            Pozycje = If(Pozycje, {}).Concat({Pozycja}).ToArray()
        End Sub

        Public Class Pozycja
            Public StawkaVAT As Decimal
            Public StawkaVAT_Flaga As Integer
            Public Netto As Decimal
            Public VAT As Decimal
            Public Odliczenia As Integer
            Public RodzajZakupu As Integer
        End Class

        Public Class JPK_Kod
            Public Kod As String = ""
        End Class
    End Class

    Public Class Podmiot
        Public Kod As String = ""
        Public Nazwa As String = ""
        Public Nazwa1 As String = ""
        Public Nazwa2 As String = ""
        Public Nazwa3 As String = ""
        Public Nip As String = ""
        Public Nip_Kraj As String = ""
        Public Adres As New Adres

        ''' <summary>Nazwa is the text; Nazwa1 to Nazwa3 hold it in lines of at most 50 characters, split between words.</summary>
        Public Sub Nazwa_rozbij_na_123(Tekst As String)
            Nazwa = Tekst
            Dim linie = {"", "", ""}, i = 0
            For Each slowo In Tekst.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                Dim linia = Trim(linie(i) & " " & slowo)
                If linia.Length > 50 AndAlso linie(i) <> "" Then
                    i += 1
                    If i > 2 Then Exit For
                    linia = slowo
                End If
                linie(i) = Left(linia, 50)
            Next
            Nazwa1 = linie(0)
            Nazwa2 = linie(1)
            Nazwa3 = linie(2)
        End Sub

        ''' <summary>A leading two-letter prefix is Nip_Kraj, else "PL"; the rest without spaces and dashes is Nip.</summary>
        Public Sub NIP_rozbij_na_NIP_i_kraj(Tekst As String)
            Dim t = Tekst.Replace(" ", "").Replace("-", "")
            If t.Length >= 2 AndAlso Char.IsLetter(t(0)) AndAlso Char.IsLetter(t(1)) Then
                Nip_Kraj = t.Substring(0, 2).ToUpper
                Nip = t.Substring(2)
            Else
                Nip_Kraj = "PL"
                Nip = t
            End If
        End Sub

        ''' <summary>"" without a NIP, else the country prefix (none for PL) and the number.</summary>
        Public Function Nip_Pelny() As String
            If Nip = "" Then Return ""
            Return If(Nip_Kraj <> "PL", Nip_Kraj, "") & Nip
        End Function
    End Class

    Public Class Adres
        Public Ulica As String = ""
        Public KodPocztowy As String = ""
        Public Miasto As String = ""
        Public Kraj As String = ""
    End Class

    Public Class MyApp_Par_Dodatkowe_Class
        Public ReadOnly Lista As New List(Of Par_Dodatkowy)

        ''' <summary>Registers a parameter once; a name registered before is kept as it is.</summary>
        Public Sub AddNew(Nazwa As String, Wartosc_Domyslna As String, Grupa As String,
                          Optional Typ As Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow = Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Tekst,
                          Optional Elementy As String() = Nothing)
            If Lista.Exists(Function(p) p.Nazwa = Nazwa) Then Return
            Lista.Add(New Par_Dodatkowy With {.Nazwa = Nazwa, .Wartosc_Domyslna = Wartosc_Domyslna, .Grupa = Grupa, .Typ = Typ, .Elementy = Elementy})
        End Sub

        Public Class Par_Dodatkowy
            Public Nazwa As String
            Public Wartosc_Domyslna As String
            Public Grupa As String
            Public Typ As MyApp_Par_Dodatkowe_Enum_Typ_Elementow
            Public Elementy As String()

            Public Enum MyApp_Par_Dodatkowe_Enum_Typ_Elementow
                Tekst
                List
            End Enum
        End Class
    End Class

End Module
