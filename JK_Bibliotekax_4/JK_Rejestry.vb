''' <summary>The program's settings, kept in the current user's registry.</summary>
Public Module JK_Rejestry
    Private Const Klucz As String = "Software\JK\JK_Bibliotekax_4"
    ''' <summary>Reads a setting, writing the default first when it is absent.</summary>
    Public Function Rejestr_Odczytaj_DopiszJakNieMa(_Nazwa As String, _Domyslna As String) As String
        Using Rejestr = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(Klucz)
            If Rejestr.GetValue(_Nazwa) Is Nothing Then Rejestr.SetValue(_Nazwa, _Domyslna)
            Return Rejestr.GetValue(_Nazwa).ToString
        End Using
    End Function
    Public Sub Rejestr_Zapisz(_Nazwa As String, _Wartosc As String, ParamArray _Pozostale() As Object)
        Using Rejestr = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(Klucz)
            Rejestr.SetValue(_Nazwa, _Wartosc)
        End Using
    End Sub
End Module
