Public Module Module_Form_Status
    Private Okno As Form
    Private Opisy As RichTextBox
    ''' <summary>Adds a line to the status window and shows it; "#C", "#Z" or "#P" colours it red, green or orange.</summary>
    Public Sub Form_Status_Dodaj_Opis(_Opis As String, ParamArray _Pozostale() As Object)
        If Okno Is Nothing OrElse Okno.IsDisposed Then
            Okno = New Form With {.Text = "Status", .ClientSize = New Size(600, 400)}
            Opisy = New RichTextBox With {.Dock = DockStyle.Fill, .ReadOnly = True}
            Okno.Controls.Add(Opisy)
        End If
        Dim Kolory As New Dictionary(Of String, Color) From {{"#C", Color.Red}, {"#Z", Color.Green}, {"#P", Color.Orange}}
        Opisy.SelectionStart = Opisy.TextLength
        Opisy.SelectionColor = Color.Black
        If Kolory.ContainsKey(Left(_Opis, 2)) Then
            Opisy.SelectionColor = Kolory(Left(_Opis, 2))
            _Opis = Mid(_Opis, 3)
        End If
        Opisy.AppendText(_Opis & vbCrLf)
        Okno.Show()
    End Sub
End Module
