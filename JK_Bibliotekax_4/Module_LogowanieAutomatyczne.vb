''' <summary>
''' Holds the ERP login and its session in shared fields. A successful login sets them, Form1 reads
''' the session, and Wylogowanie clears both. Any exception shows an alert titled Błąd logowania and
''' gives False.
''' </summary>
Public Module Module_LogowanieAutomatyczne
    Public JK_OPT_Login As CDNBase.Login
    Public JK_OPT_Sesja As CDNBase.AdoSession
    ''' <summary>Logs into the ERP with the operator, password and company kept as settings.</summary>
    Public Function JK_CDN_LogowanieAutomatyczne(_Modul As String, _Form As Object) As Boolean
        Try
            ' Settings missing from the registry are first written with their defaults, such as
            ' operator ADMIN and company DEMO.
            JK_OPT_Login = New CDNBase.Application().Login(Rejestr_Odczytaj_DopiszJakNieMa("Operator", "ADMIN"), Rejestr_Odczytaj_DopiszJakNieMa("Hasło", ""), Rejestr_Odczytaj_DopiszJakNieMa("Firma", "DEMO"), _Modul)
            JK_OPT_Sesja = JK_OPT_Login.CreateSession
            Return True
        Catch ex As Exception
            JK_Komunikat(_Tlo.Czerwone, _Ikona_Alert, "Błąd logowania", ex.Message)
            Return False
        End Try
    End Function
End Module
