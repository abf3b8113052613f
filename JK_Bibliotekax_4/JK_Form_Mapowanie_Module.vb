Public Module JK_Form_Mapowanie_Module
    ''' <summary>
    ''' The target of the value's pair in the mapping kept under the setting's name (pairs split by
    ''' "#", source^target), else the target of the default value's pair.
    ''' </summary>
    Public Function Oddaj_Mapowanie_Formy_Platnosci(_Wartosc As String, _Wartosc_Domyslna As String, _Nazwa_Ustawienia As String, _Mapowanie_Domyslne As String, ParamArray _Pozostale() As Object) As String
        Dim Pary = Rejestr_Odczytaj_DopiszJakNieMa(_Nazwa_Ustawienia, _Mapowanie_Domyslne).Split("#"c).Select(Function(Para) Para.Split("^"c)).Where(Function(Para) Para.Length = 2)
        For Each Szukana In {_Wartosc, _Wartosc_Domyslna}
            For Each Para In Pary
                If String.Equals(Para(0), Szukana, StringComparison.OrdinalIgnoreCase) Then Return Para(1)
            Next
        Next
        Return ""
    End Function
End Module
