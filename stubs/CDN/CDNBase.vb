' Stand-in for the ERP's COM API (CDNBase): these machines have neither the ERP nor COM.
' A company is the plain text file <company>.txt beside the program, one record a line:
' collection|Column=value|Column=value...
Namespace CDNBase
    Public Class Application
        ''' <summary>Logs into a company; a company without its file can't be logged into.</summary>
        Public Function Login(_Operator As String, _Haslo As String, _Firma As String, _Modul As String) As Login
            Dim Plik As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, _Firma & ".txt")
            If Not IO.File.Exists(Plik) Then Throw New Exception("Nie ma firmy " & _Firma)
            Return New Login With {.Plik = Plik}
        End Function
    End Class

    Public Class Login
        Friend Plik As String
        Public Function CreateSession() As AdoSession
            Return New AdoSession With {.Plik = Plik}
        End Function
    End Class

    Public Class AdoSession
        Friend Plik As String
        Friend Nowe As New List(Of OP_KASBOLib.ZapisKB)
        ''' <summary>A collection of the company's records, named as the module spells it.</summary>
        Public Function CreateObject(_Nazwa As String) As Object
            Return New Kolekcja With {.Sesja = Me, .Nazwa = _Nazwa}
        End Function
        ''' <summary>Appends the session's new records to the company's file.</summary>
        Public Sub Save()
            IO.File.AppendAllLines(Plik, Nowe.Select(Function(Zapis) Zapis.Wiersz))
            Nowe.Clear()
        End Sub
    End Class

    Public Class Kolekcja
        Implements IEnumerable
        Friend Sesja As AdoSession
        Friend Nazwa As String
        Public Function AddNew() As OP_KASBOLib.ZapisKB
            AddNew = New OP_KASBOLib.ZapisKB
            Sesja.Nowe.Add(AddNew)
        End Function
        ''' <summary>The record that fits a filter such as " Column = 'value' " or " Column = 1 ".</summary>
        Public Function Item(_Filtr As String) As Rekord
            Dim Kolumna As String = _Filtr.Split("="c)(0).Trim
            Dim Wartosc As String = _Filtr.Substring(_Filtr.IndexOf("=") + 1).Trim
            If Wartosc.StartsWith("'") Then Wartosc = Wartosc.Substring(1, Wartosc.Length - 2).Replace("''", "'")
            For Each R As Rekord In Me
                If String.Equals(R(Kolumna), Wartosc, StringComparison.OrdinalIgnoreCase) Then Return R
            Next
            Throw New Exception("Nie znaleziono " & Nazwa & ":" & _Filtr)
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return (From Wiersz In IO.File.ReadAllLines(Sesja.Plik) Let Pola = Wiersz.Split("|"c)
                    Where String.Equals(Pola(0), Nazwa, StringComparison.OrdinalIgnoreCase)
                    Select If(Pola(0) = "CDN.Rachunki", New OP_KASBOLib.Rachunek(Pola), New Rekord(Pola))).GetEnumerator
        End Function
    End Class

    Public Class Rekord
        Private Pola As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Friend Sub New(_Pola() As String)
            For Each Pole In _Pola.Skip(1)
                Pola(Pole.Split("="c)(0)) = Pole.Substring(Pole.IndexOf("=") + 1)
            Next
        End Sub
        ''' <summary>A column's value, Nothing when the record has no such column.</summary>
        Default Public ReadOnly Property Wartosc(_Kolumna As String) As String
            Get
                Wartosc = Nothing
                Pola.TryGetValue(_Kolumna, Wartosc)
            End Get
        End Property
    End Class
End Namespace
