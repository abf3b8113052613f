Public Module module_jk_stringi
    ''' <summary>The text ending with this character, appended when missing.</summary>
    Public Function JK_LastChar(_Tekst As String, _Znak As String) As String
        Return If(_Tekst.EndsWith(_Znak), _Tekst, _Tekst & _Znak)
    End Function
End Module
