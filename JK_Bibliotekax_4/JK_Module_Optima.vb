Public Module JK_Module_Optima
    ''' <summary>Logs out of the ERP, dropping the login and the session.</summary>
    Public Sub Wylogowanie(_Form As Object, ParamArray _Pozostale() As Object)
        JK_OPT_Sesja = Nothing
        JK_OPT_Login = Nothing
    End Sub
End Module
