Imports JK_Bibliotekax_4

Public Class Form1
    Private Sub Button_Wczytaj_Click(sender As Object, e As EventArgs) Handles Button_Wczytaj.Click
        Wczytaj_Plik_Symfonia_KB_TXT(Me)
    End Sub

    Private Sub Button_Zapisz_Click(sender As Object, e As EventArgs) Handles Button_Zapisz.Click
        OPT_Zapisz_ZapisyKB_Symfonia_KB_TXT(Me)
    End Sub

    ''' <summary>Each account's cash reports, by Bra_BraID, with BRp_BRpID as the value.</summary>
    Private Raporty As New Dictionary(Of String, DataTable)

    ''' <summary>Reads the accounts, shown as "[ACRONYM] name", and their cash reports in one login.</summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Without a login, Load ends here and both combo boxes are left without a data source.
        If Not Module_LogowanieAutomatyczne.JK_CDN_LogowanieAutomatyczne("KB", Me) Then Exit Sub
        Dim Rachunki As New DataTable
        Rachunki.Columns.Add("Bra_BraID")
        Rachunki.Columns.Add("Opis")
        ' Every account gets its own empty report table under its id, so the report loop below can
        ' skip reports whose account is not listed.
        For Each Rachunek In Module_LogowanieAutomatyczne.JK_OPT_Sesja.CreateObject("CDN.Rachunki")
            Rachunki.Rows.Add(Rachunek("Bra_BraID"), "[" & Rachunek("Bra_Akronim") & "] " & Rachunek("Bra_Nazwa"))
            Dim Raporty_Rachunku As New DataTable
            Raporty_Rachunku.Columns.Add("BRp_BRpID", GetType(Integer))
            Raporty_Rachunku.Columns.Add("BRp_NumerPelny")
            Raporty(Rachunek("Bra_BraID")) = Raporty_Rachunku
        Next
        For Each Raport In Module_LogowanieAutomatyczne.JK_OPT_Sesja.CreateObject("cdn.RaportyKB")
            If Raporty.ContainsKey(Raport("BRp_BraID")) Then Raporty(Raport("BRp_BraID")).Rows.Add(Raport("BRp_BRpID"), Raport("BRp_NumerPelny"))
        Next
        ' The session is dropped once both collections are read; the combo boxes work from the
        ' tables held in memory.
        JK_Module_Optima.Wylogowanie(Me, False)
        ' Members are set before the sources. Binding Rachunki last raises SelectedIndexChanged,
        ' which reads Raporty, so Raporty must already be complete.
        ComboBox_Raport.DisplayMember = "BRp_NumerPelny"
        ComboBox_Raport.ValueMember = "BRp_BRpID"
        ComboBox_Rejestr.DisplayMember = "Opis"
        ComboBox_Rejestr.ValueMember = "Bra_BraID"
        ComboBox_Rejestr.DataSource = Rachunki
    End Sub

    Private Sub ComboBox_Rejestr_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox_Rejestr.SelectedIndexChanged
        ' Raporty is keyed by account id as text, so the selected value, turned into text here,
        ' finds the table built for that account.
        ComboBox_Raport.DataSource = Raporty(ComboBox_Rejestr.SelectedValue & "")
    End Sub
End Class
