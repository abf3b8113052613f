Public Module Module_Komunikat
    Public Enum _Tlo
        Czerwone
    End Enum
    Public Enum _Button_Ikona
        Brak
        OK
    End Enum
    ''' <summary>A modal message; each "|" in the text is a line break.</summary>
    Public Function JK_Komunikat(_Kolor_Tla As _Tlo, _Ikona As MessageBoxIcon, _Tytul As String, _Tekst As String, ParamArray _Pozostale() As Object) As DialogResult
        Return MessageBox.Show(_Tekst.Replace("|", vbCrLf), _Tytul, MessageBoxButtons.OK, _Ikona)
    End Function
End Module
