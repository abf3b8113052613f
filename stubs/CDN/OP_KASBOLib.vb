' Stand-in for the ERP's cash/bank type library (OP_KASBOLib): these machines have neither the ERP nor COM.
Namespace OP_KASBOLib
    Public Class Rachunek
        Inherits CDNBase.Rekord
        Friend Sub New(_Pola() As String)
            MyBase.New(_Pola)
        End Sub
    End Class

    Public Class ZapisKB
        Public Rachunek As Rachunek
        Public RaportKB, DefinicjaDokumentu, Podmiot, Kategoria As CDNBase.Rekord
        Public NumerObcy, Nazwa1, Nazwa2, Nazwa3, Opis As String
        Public PodTypZrodla, Kierunek As Integer
        Public DataDok As Date
        Public Kwota, KwotaSys As Decimal
        ''' <summary>The record as a line of the company's file.</summary>
        Friend Function Wiersz() As String
            Return String.Join("|", "CDN.ZapisyKB", "Bra_Akronim=" & Rachunek("Bra_Akronim"), "BRp_BRpID=" & RaportKB("BRp_BRpID"),
                "DDf_Symbol=" & DefinicjaDokumentu("DDf_Symbol"), "NumerObcy=" & NumerObcy, "Knt_Kod=" & Podmiot("Knt_Kod"),
                "Nazwa1=" & Nazwa1, "Nazwa2=" & Nazwa2, "Nazwa3=" & Nazwa3, "Kat_KodOgolny=" & Kategoria?("Kat_KodOgolny"), "Opis=" & Opis,
                "DataDok=" & DataDok.ToString("yyyy-MM-dd"), "Kwota=" & Kwota.ToString(Globalization.CultureInfo.InvariantCulture),
                "KwotaSys=" & KwotaSys.ToString(Globalization.CultureInfo.InvariantCulture), "Kierunek=" & Kierunek)
        End Function
    End Class
End Namespace
