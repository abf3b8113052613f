Public Module Module_JK_Funkcje
    ''' <summary>Does nothing; called where nothing is to be done.</summary>
    Public Sub oo()
    End Sub
End Module
