Imports JK_Bibliotekax_4

Public Class Form1
    Private Sub Button_Wczytaj_Click(sender As Object, e As EventArgs) Handles Button_Wczytaj.Click
        Wczytaj_Plik_Symfonia_KB_TXT(Me)
    End Sub

    Private Sub Button_Zapisz_Click(sender As Object, e As EventArgs) Handles Button_Zapisz.Click
        OPT_Zapisz_ZapisyKB_Symfonia_KB_TXT(Me)
    End Sub

    ''' <summary>Fills the accounts from the ERP as "[ACRONYM] name".</summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If Not Module_LogowanieAutomatyczne.JK_CDN_LogowanieAutomatyczne("KB", Me) Then Exit Sub
        Dim Rachunki As New DataTable
        Rachunki.Columns.Add("Bra_BraID")
        Rachunki.Columns.Add("Opis")
        For Each Rachunek In Module_LogowanieAutomatyczne.JK_OPT_Sesja.CreateObject("CDN.Rachunki")
            Rachunki.Rows.Add(Rachunek("Bra_BraID"), "[" & Rachunek("Bra_Akronim") & "] " & Rachunek("Bra_Nazwa"))
        Next
        JK_Module_Optima.Wylogowanie(Me, False)
        ComboBox_Rejestr.DisplayMember = "Opis"
        ComboBox_Rejestr.ValueMember = "Bra_BraID"
        ComboBox_Rejestr.DataSource = Rachunki
    End Sub

    ''' <summary>Fills the chosen account's cash reports, with BRp_BRpID as the value.</summary>
    Private Sub ComboBox_Rejestr_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox_Rejestr.SelectedIndexChanged
        If Not Module_LogowanieAutomatyczne.JK_CDN_LogowanieAutomatyczne("KB", Me) Then Exit Sub
        Dim Raporty As New DataTable
        Raporty.Columns.Add("BRp_BRpID", GetType(Integer))
        Raporty.Columns.Add("BRp_NumerPelny")
        For Each Raport In Module_LogowanieAutomatyczne.JK_OPT_Sesja.CreateObject("cdn.RaportyKB")
            If Raport("BRp_BraID") = ComboBox_Rejestr.SelectedValue & "" Then Raporty.Rows.Add(Raport("BRp_BRpID"), Raport("BRp_NumerPelny"))
        Next
        JK_Module_Optima.Wylogowanie(Me, False)
        ComboBox_Raport.DisplayMember = "BRp_NumerPelny"
        ComboBox_Raport.ValueMember = "BRp_BRpID"
        ComboBox_Raport.DataSource = Raporty
    End Sub
End Class
