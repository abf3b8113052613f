Public Module Module_Form_Status
    Private Okno As Form
    Private Opisy As RichTextBox
    Private ReadOnly Kolory As New Dictionary(Of String, Color) From {{"#C", Color.Red}, {"#Z", Color.Green}, {"#P", Color.Orange}}
    ''' <summary>Adds a line to the status window and shows it; "#C", "#Z" or "#P" colours it red, green or orange.</summary>
    Public Sub Form_Status_Dodaj_Opis(_Opis As String, ParamArray _Pozostale() As Object)
        If Okno Is Nothing OrElse Okno.IsDisposed Then
            Okno = New Form With {.Text = "Status", .ClientSize = New Size(600, 400)}
            Opisy = New RichTextBox With {.Dock = DockStyle.Fill, .ReadOnly = True}
            Okno.Controls.Add(Opisy)
        End If
        Okno.Show()
        Dim Kolor As Color = Color.Black
        If Kolory.TryGetValue(Left(_Opis, 2), Kolor) Then _Opis = Mid(_Opis, 3)
        Dim Poczatek As Integer = Opisy.TextLength
        Opisy.AppendText(_Opis & vbCrLf)
        Opisy.Select(Poczatek, _Opis.Length)
        Opisy.SelectionColor = Kolor
        Opisy.Select(Opisy.TextLength, 0)
    End Sub
End Module
