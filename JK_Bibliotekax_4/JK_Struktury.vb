''' <summary>Contractors and cash entries read from the files, shared by the reading and the writing.</summary>
Public Module JK_Struktury
    Public Podmioty As New Podmioty_Class
    Public ZapisyKB As New ZapisyKB_Class

    Public Structure PodmiotAdres
        Public Miasto, Ulica, NrDomu, NrLokalu, KodPocztowy As String
    End Structure

    Public Structure Podmiot
        Public KntID, Kod, Nazwa, Nip As String
        Public PodmiotTyp As Integer
        Public Adres As PodmiotAdres
        ''' <summary>Keeps the whole name; the writing cuts it into parts itself.</summary>
        Public Sub Nazwa_rozbij_na_123(_Nazwa As String)
            Nazwa = _Nazwa
        End Sub
        ''' <summary>Splits a leading country code such as "PL" off and keeps the number.</summary>
        Public Sub NIP_rozbij_na_NIP_i_kraj(_Tekst As String)
            Nip = (_Tekst & "").Trim
            If Nip.Length > 2 AndAlso Char.IsLetter(Nip(0)) AndAlso Char.IsLetter(Nip(1)) Then Nip = Nip.Substring(2).Trim
        End Sub
    End Structure

    Public Class Podmioty_Class
        Private Podmioty As New Dictionary(Of String, Podmiot)
        Public Sub AddNew(_Podmiot As Podmiot)
            Podmioty(_Podmiot.KntID & "") = _Podmiot
        End Sub
        ''' <summary>The contractor added with this id, else an empty one.</summary>
        Public Function OddajPodmiot(_KntID As String) As Podmiot
            Podmioty.TryGetValue(_KntID & "", OddajPodmiot)
        End Function
    End Class

    Public Class ZapisyKB_Class
        Public ZapisyKB() As ZapisKB
        Public Structure ZapisKB
            Public Podmiot As Podmiot
            Public Kierunek As Integer
            Public NumerObcy, DataDok, Termin, Waluta, FormaPlatnosci, Opis, Kategoria As String
            Public Kwota, KwotaSys As Double
        End Structure
        Public Sub AddNew(_Zapis As ZapisKB)
            ZapisyKB = If(ZapisyKB, {}).Concat({_Zapis}).ToArray
        End Sub
    End Class
End Module
