' Stand-in for the ERP's contractor, category, payment-form and currency objects, rows of the
' company database. Only what the program calls.
Imports CDNBase

Namespace CDNHeal

    Public Class Kontrahent
        Inherits Rekord
        Public Property Akronim As String = ""
        Public Property Nazwa1 As String = ""
        Public Property Nazwa2 As String = ""
        Public Property Nazwa3 As String = ""
        Public Property KrajISO As String = ""
        Public Property Finalny As Integer
        Public Property Export As Integer
        Public ReadOnly Property PodmiotTyp As Integer = 1
        Public ReadOnly Property NumerNIP As New NumerNIP
        Public ReadOnly Property Adres As New Adres

        Public ReadOnly Property Nip As String
            Get
                Return NumerNIP.NipE
            End Get
        End Property

        Public Property NipE As String
            Get
                Return NumerNIP.NipE
            End Get
            Set(value As String)
                NumerNIP.NipE = value
            End Set
        End Property

        Friend Overrides ReadOnly Property Tabela As String = "cdn.Kontrahenci"
        Friend Overrides ReadOnly Property Kolumny As String() = {"Knt_KntID=ID", "Knt_Kod=Akronim",
            "Knt_Nip=NumerNIP.NipE", "Knt_NipKraj=NumerNIP.NipKraj", "Knt_Nazwa1=Nazwa1", "Knt_Nazwa2=Nazwa2",
            "Knt_Nazwa3=Nazwa3", "Knt_Ulica=Adres.Ulica", "Knt_KodPocztowy=Adres.KodPocztowyZKreska",
            "Knt_Miasto=Adres.Miasto", "Knt_Kraj=Adres.Kraj", "Knt_KrajISO=KrajISO", "Knt_Finalny=Finalny",
            "Knt_Export=Export"}
    End Class

    Public Class NumerNIP
        Public Property NipKraj As String = ""
        Public Property NipE As String = ""

        ''' <summary>
        ''' 1 when the number passes the Polish NIP checksum, 0 when it does not. A foreign number
        ''' (a country other than PL) has no checksum to test and counts as valid.
        ''' </summary>
        Public Function SprawdzNIP(Kraj As String, Nip As String) As Integer
            If Kraj <> "" AndAlso Kraj.ToUpper <> "PL" Then Return 1
            Dim cyfry = Nip.Replace("-", "").Replace(" ", "")
            If cyfry.Length <> 10 OrElse Not cyfry.All(AddressOf Char.IsDigit) Then Return 0
            Dim wagi = {6, 5, 7, 2, 3, 4, 5, 6, 7}, suma = 0
            For i = 0 To 8
                suma += wagi(i) * Val(cyfry(i))
            Next
            Return If(suma Mod 11 = Val(cyfry(9)), 1, 0)
        End Function
    End Class

    Public Class Adres
        Public Property Ulica As String = ""
        Public Property KodPocztowyZKreska As String = ""
        Public Property Miasto As String = ""
        Public Property Kraj As String = ""
    End Class

    Public Class Kategoria
        Inherits Rekord
        Friend Overrides ReadOnly Property Tabela As String = "cdn.Kategorie"
        Friend Overrides ReadOnly Property Kolumny As String() = {"Kat_KatID=ID"}
    End Class

    Public Class FormaPlatnosci
        Inherits Rekord
        Friend Overrides ReadOnly Property Tabela As String = "cdn.FormyPlatnosci"
        Friend Overrides ReadOnly Property Kolumny As String() = {"FPl_FPlID=ID"}
    End Class

    Public Class Waluta
        Inherits Rekord
        Friend Overrides ReadOnly Property Tabela As String = "cdn.Waluty"
        Friend Overrides ReadOnly Property Kolumny As String() = {"WNa_WNaID=ID"}
    End Class

End Namespace
