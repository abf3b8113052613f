''' <summary>
''' Names the message-box icons for warnings and for information.
''' </summary>
Public Module JK_Funkcje_Graficzne
    Public Const _Ikona_Alert As MessageBoxIcon = MessageBoxIcon.Warning
    Public Const _Ikona_Info As MessageBoxIcon = MessageBoxIcon.Information
End Module
