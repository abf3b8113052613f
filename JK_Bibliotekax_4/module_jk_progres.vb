''' <summary>A small wait window.</summary>
Public Class JK_Progress
    Inherits Form
    ''' <summary>
    ''' A fixed tool window kept off the taskbar; the Manual start position lets
    ''' JK_Progres_Pokaz_Center_Form place it.
    ''' </summary>
    Public Sub New()
        Text = "Proszę czekać..."
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        StartPosition = FormStartPosition.Manual
        ShowInTaskbar = False
        ClientSize = New Size(260, 50)
        Controls.Add(New Label With {.Text = "Wczytywanie danych...", .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter})
    End Sub
End Class

Public Module module_jk_progres
    Public Sub JK_Progres_Pokaz_Center_Form(_Form As Form, _Progress As JK_Progress)
        ' Centres on _Form's outer bounds: with Left 100 and Width 600, a 300-wide window gets
        ' Left 100 + 150 = 250.
        _Progress.Location = New Point(_Form.Left + (_Form.Width - _Progress.Width) \ 2, _Form.Top + (_Form.Height - _Progress.Height) \ 2)
        _Progress.Show()
        ' Refresh paints it at once, before the caller's work holds up painting.
        _Progress.Refresh()
    End Sub
    Public Sub JK_Progres_Ukryj(_Progress As JK_Progress)
        _Progress.Hide()
    End Sub
End Module
