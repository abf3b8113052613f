Public Module JK_NIP
    ''' <summary>The NIP's letters and digits only.</summary>
    Public Function JK_NIP_usun_znaki(_NIP As String) As String
        Return New String((_NIP & "").Where(Function(Znak) Char.IsLetterOrDigit(Znak)).ToArray)
    End Function
End Module
