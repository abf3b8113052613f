Public Module Module_JK_Licencja
    ''' <summary>No licence is held here, so the program runs as the demo.</summary>
    Public ReadOnly _Czy_Wersja_Demo As Boolean = True
End Module
