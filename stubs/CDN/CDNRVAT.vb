' Stand-in for the ERP's VAT register entry (cdn.VatNag) and its lines (cdn.VatTab). Only what the
' program calls.
Imports CDNBase

Namespace CDNRVAT

    Public Class VAT
        Inherits Rekord
        Public Property Typ As Integer
        Public Property Rejestr As String = ""
        Public Property Dokument As String = ""
        Public Property PodmiotTyp As Integer
        Public Property PodID As Integer
        Public Property Podmiot As CDNHeal.Kontrahent
        Public Property NipE As String = ""
        Public Property JPK_FA As Integer
        Public Property Kategoria As CDNHeal.Kategoria
        Public Property DataZap As Date
        Public Property DataWys As Date
        Public Property DataOpe As Date
        Public Property FormaPlatnosci As CDNHeal.FormaPlatnosci
        Public Property Waluta As CDNHeal.Waluta
        Public Property WalutaDoVAT As CDNHeal.Waluta
        Public Property Termin As Date
        Public Property Korekta As Integer
        Public Property KorektaDo As String = ""
        Public Property NrKSeF As String = ""
        Public Property KSeFDataPrzyjecia As Date
        Public Property KodyJPK As String = ""
        Public ReadOnly Property Elementy As New Elementy With {.Naglowek = Me}

        Friend Overrides ReadOnly Property Tabela As String = "cdn.VatNag"
        Friend Overrides ReadOnly Property Kolumny As String() = {"VaN_VaNID=ID", "VaN_Typ=Typ",
            "VaN_Rejestr=Rejestr", "VaN_Dokument=Dokument", "VaN_PodmiotTyp=PodmiotTyp", "VaN_PodID=PodID",
            "VaN_NipE=NipE", "VaN_JPK_FA=JPK_FA", "VaN_KatID=Kategoria.ID", "VaN_DataZap=DataZap",
            "VaN_DataWys=DataWys", "VaN_DataOpe=DataOpe", "VaN_FPlID=FormaPlatnosci.ID", "VaN_WNaID=Waluta.ID",
            "VaN_Termin=Termin", "VaN_Korekta=Korekta", "VaN_KorektaDo=KorektaDo", "VaN_NrKSeF=NrKSeF",
            "VaN_KSeFDataPrzyjecia=KSeFDataPrzyjecia", "VaN_KodyJPK=KodyJPK"}

        ''' <summary>Amounts are kept in PLN only: a change of currency leaves them as they are.</summary>
        Public Sub PrzeliczPoZmianieWaluty(Pole As String)
        End Sub

        ''' <summary>Adds the JPK_V7 code (e.g. GTU_01) to the entry's codes, once.</summary>
        Public Sub DodajKodJPKV7Bezwarunkowo(Kod As String)
            If Not KodyJPK.Split(","c).Contains(Kod) Then KodyJPK = If(KodyJPK = "", Kod, KodyJPK & "," & Kod)
        End Sub

        ''' <summary>
        ''' The numbers of the other entries of the same number, contractor and type, "" when none.
        ''' </summary>
        Public Function SprawdzDuplikatVATEx(Tryb As Integer) As String
            Dim numery As New List(Of String)
            Using pol = Sesja.Login.Polacz(), cmd = pol.CreateCommand()
                cmd.CommandText = "SELECT VaN_Rejestr || ' ' || VaN_Dokument FROM cdn.VatNag WHERE VaN_Dokument = @d AND VaN_PodID = @p AND VaN_Typ = @t AND VaN_VaNID <> @id"
                cmd.Parameters.AddWithValue("d", Dokument)
                cmd.Parameters.AddWithValue("p", PodID)
                cmd.Parameters.AddWithValue("t", Typ)
                cmd.Parameters.AddWithValue("id", ID)
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        numery.Add(r.GetString(0))
                    End While
                End Using
            End Using
            Return String.Join(", ", numery)
        End Function

        Friend Overrides Sub Zapisz(pol As NpgsqlConnection)
            MyBase.Zapisz(pol)
            For Each e In Elementy.Lista
                e.Zapisz(pol)
            Next
        End Sub
    End Class

    Public Class Elementy
        Friend Naglowek As VAT
        Friend ReadOnly Lista As New List(Of VATElement)

        Public Function AddNew() As VATElement
            Dim e As New VATElement With {.Naglowek = Naglowek, .Nowy = True}
            Lista.Add(e)
            Return e
        End Function
    End Class

    Public Class VATElement
        Inherits Rekord
        Public Property Naglowek As CDNRVAT.VAT
        Public Property Kategoria As CDNHeal.Kategoria
        Public Property Stawka As Decimal
        Public Property Flaga As Integer
        Public Property Netto As Decimal
        Public Property VAT As Decimal
        Public Property Odliczenia As Integer
        Public Property RodzajZakupu As Integer

        Friend Overrides ReadOnly Property Tabela As String = "cdn.VatTab"
        Friend Overrides ReadOnly Property Kolumny As String() = {"VaT_VaTID=ID", "VaT_VaNID=Naglowek.ID",
            "VaT_KatID=Kategoria.ID", "VaT_Stawka=Stawka", "VaT_Flaga=Flaga", "VaT_Netto=Netto", "VaT_VAT=VAT",
            "VaT_Odliczenia=Odliczenia", "VaT_RodzajZakupu=RodzajZakupu"}
    End Class

End Namespace
