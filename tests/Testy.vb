Imports JK_Bibliotekax_4
Imports JK_Import_KB_z_Symfonia

''' <summary>
''' The tests drive a real Form1 against the stub company file DEMO.txt. They share module state,
''' ZapisyKB and the registry settings, from one read to the next.
''' </summary>
Public Class Testy
    Private ReadOnly Dane As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Dane")
    ''' <summary>
    ''' The import tests count this file's lines before and after an import, because the stub
    ''' session appends each new record as a line.
    ''' </summary>
    Private ReadOnly Firma As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DEMO.txt")
    ''' <summary>
    ''' This is the version header the reader accepts; replacing 2025 with 2024 makes the read warn
    ''' and skip the blocks.
    ''' </summary>
    Private Const INFO_2025_4 As String = "INFO{
	Wersja_programu =2025
	Wersja szablonu =4
}
"
    ''' <summary>
    ''' One KW money document of 10.00 whose contractor id is -3, which is negative.
    ''' </summary>
    Private Const Dok_Pieniezny As String = "DokumentPn_oddział{
	numer =KW 9
	typDk =KW
	data_platnosci =2025-12-05
	kwota =10.00
	kwotaFK =10.00
	termin =2025-12-05
	KhID =-3
}
"

    ''' <summary>Runs a job while a timer closes each modal window it opens; gives how many it opened.</summary>
    Private Function Z_oknami(_Praca As Action) As Integer
        Dim Okna As Integer = 0
        Using Zegar As New Timer With {.Interval = 100}
            ' The WinForms timer ticks on this thread only while a message loop runs, such as a
            ' modal window's own loop. So each open modal form is closed, and counted, from inside
            ' that loop.
            AddHandler Zegar.Tick, Sub()
                                       For Each Okno In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToList
                                           Okna += 1
                                           Okno.Close()
                                       Next
                                   End Sub
            Zegar.Start()
            _Praca()
        End Using
        Return Okna
    End Function

    ''' <summary>
    ''' Reads every .txt file of a folder as a user does with CheckBox1 ticked: the folder dialog, once
    ''' closed, keeps the folder remembered from the last read.
    ''' </summary>
    Private Function Wczytaj(_Form As Form1, _Folder As String, Optional _Dokumenty As Boolean = True) As Integer
        Rejestr_Zapisz("Ostatnio użyta ścieżka", _Folder)
        _Form.CheckBox1.Checked = True
        ' False leaves Dokument blocks unread, which the negative-id case below relies on.
        _Form.CheckBox_Importuj_Dokument_RK.Checked = _Dokumenty
        Return Z_oknami(Sub() Wczytaj_Plik_Symfonia_KB_TXT(_Form))
    End Function

    ''' <summary>The status window's text.</summary>
    Private Function Status() As String
        ' Single needs exactly one window titled Status; its first control is the RichTextBox that
        ' Form_Status_Dodaj_Opis fills.
        Return Application.OpenForms.Cast(Of Form).Single(Function(f) f.Text = "Status").Controls(0).Text
    End Function

    Private Function Folder(_Tekst As String) As String
        Folder = IO.Path.Combine(IO.Path.GetTempPath, IO.Path.GetRandomFileName)
        IO.Directory.CreateDirectory(Folder)
        IO.File.WriteAllText(IO.Path.Combine(Folder, "plik.txt"), _Tekst.Replace(vbLf, vbCrLf))
    End Function

    <Fact>
    Public Sub Wczytanie_daje_kontrahentow_i_zapisy()
        Using Forma As New Form1
            ' A read with a matching version brings up one window; a read of another version
            ' brings up two.
            Assert.Equal(1, Wczytaj(Forma, Dane))
            Dim Zapisy = JK_Struktury.ZapisyKB.ZapisyKB
            Assert.Equal({123.45, 50, 200, 80}, Zapisy.Select(Function(Zapis) Zapis.Kwota).ToArray)
            ' Entries with Kierunek 1 are later written with the KP definition and those with -1
            ' with KW, as the import test shows.
            Assert.Equal({1, -1, 1, -1}, Zapisy.Select(Function(Zapis) Zapis.Kierunek).ToArray)
            Assert.Equal({"ALFA", "GAMMA", "ALFA", "GAMMA"}, Zapisy.Select(Function(Zapis) Zapis.Podmiot.Kod).ToArray)
            Assert.Equal({"gotówka", "przelew", "gotówka", "gotówka"}, Zapisy.Select(Function(Zapis) Zapis.FormaPlatnosci).ToArray)
            ' The NIP keeps its dashes, because NIP_rozbij_na_NIP_i_kraj only trims and drops two
            ' leading letters.
            Assert.Equal("526-025-09-95", Zapisy(0).Podmiot.Nip)
            Assert.True(Forma.Button_Zapisz.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub Wczytanie_wybiera_klucze_wedlug_wersji_i_pomija_bloki()
        Using Forma As New Form1
            ' 225/3.2, given as wersjaWewn, has keys of its own, for Dokument blocks too; a payment form with no
            ' pair takes the default's. An indented first line is skipped, and dots stay decimal under en-US.
            Dim Kultura = Threading.Thread.CurrentThread.CurrentCulture
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
            Wczytaj(Forma, Folder(vbTab & "
INFO{
	wersjaWewn =225
	Wersja szablonu =3.2
}
Kontrahent{
	id =7
	kod =DELTA
}
Dokument{
	Zapis{
		strona =WN
		kwota =1.50
		konto =2020K7
		data =2025-12-05
	}
}
Z oddziału. Dok. pieniężny{
	typdk =KW
	data =2025-12-05
	kwotawal =10.00
	kwota =43.00
	termin =2025-12-05
	rejestr_platnosci =karta
	khid =7
}
"))
            Threading.Thread.CurrentThread.CurrentCulture = Kultura
            Dim Zapisy = JK_Struktury.ZapisyKB.ZapisyKB
            ' The Zapis inside Dokument gives the first entry, and strona WN turns into Kierunek
            ' -1.
            Assert.Equal({1.5, -1.0}, {Zapisy(0).Kwota, Zapisy(0).Kierunek})
            Assert.Equal("DELTA", Zapisy(0).Podmiot.Kod)
            Dim Zapis = Zapisy(1)
            ' With the 225 keys, kwotawal fills Kwota and kwota fills KwotaSys.
            Assert.Equal({10.0, 43.0, -1.0}, {Zapis.Kwota, Zapis.KwotaSys, Zapis.Kierunek})
            Assert.Equal({"DELTA", "gotówka"}, {Zapis.Podmiot.Kod, Zapis.FormaPlatnosci})
            ' A contractor with a negative id is skipped, and Dokument blocks only with their box ticked.
            Wczytaj(Forma, Folder(INFO_2025_4 & "Kontrahent{
	id =-3
	kod =MINUS
}
" & Dok_Pieniezny & "Dokument{
	Zapis{
		strona =MA
		kwota =1.00
		dataKPKW =2025-12-05
	}
}
"), False)
            ' Single shows that the MA Zapis gave no entry. KhID -3 finds no contractor, so
            ' OddajPodmiot gives an empty Podmiot whose Kod is Nothing.
            Assert.Null(JK_Struktury.ZapisyKB.ZapisyKB.Single.Podmiot.Kod)
            ' Another version warns, and its blocks are not read.
            Assert.Equal(2, Wczytaj(Forma, Folder(INFO_2025_4.Replace("2025", "2024") & Dok_Pieniezny)))
            ' Empty needs an array, so a skipped read leaves ZapisyKB empty, not Nothing.
            Assert.Empty(JK_Struktury.ZapisyKB.ZapisyKB)
        End Using
    End Sub

    <Fact>
    Public Sub Import_dopisuje_zapisy_do_firmy()
        Using Forma As New Form1
            ' Showing the form runs Form1_Load, which fills the account and report boxes that the
            ' import takes its account and report from.
            Forma.Show()
            Wczytaj(Forma, Dane)
            Dim Przed As Integer = IO.File.ReadAllLines(Firma).Length
            Assert.Equal(0, Z_oknami(Sub() OPT_Zapisz_ZapisyKB_Symfonia_KB_TXT(Forma)))
            Dim Nowe = IO.File.ReadAllLines(Firma).Skip(Przed).ToArray
            Assert.Equal(4, Nowe.Length)
            ' KASA and report 1 are the account and report selected after Load; a known contractor
            ' leaves Nazwa1 empty.
            Assert.StartsWith("CDN.ZapisyKB|Bra_Akronim=KASA|BRp_BRpID=1|DDf_Symbol=KP|NumerObcy=KP 1/12|Knt_Kod=ALFA|Nazwa1=|", Nowe(0))
            ' The contractor is written as !NIEOKREŚLONY! and carries its name in 50-character
            ' pieces, "Gamma … Spółka Ja" and then "wna w Krakowie", with " NIP:" and the NIP in
            ' Nazwa3.
            Assert.Contains("|DDf_Symbol=KW|NumerObcy=KW 1/12|Knt_Kod=!NIEOKREŚLONY!|Nazwa1=Gamma Przedsiębiorstwo Handlowo-Usługowe Spółka Ja|Nazwa2=wna w Krakowie|Nazwa3= NIP:1111111111|", Nowe(1))
            ' Amounts are printed invariant with no trailing zeros: the double 50 becomes the
            ' decimal 50, printed as "50".
            Assert.EndsWith("|DataDok=2025-12-02|Kwota=50|KwotaSys=50|Kierunek=-1", Nowe(1))
            ' RK entries take KP or KW by their direction and keep the RK number as NumerObcy.
            Assert.Contains("|DDf_Symbol=KP|NumerObcy=RK 1/12|Knt_Kod=ALFA|", Nowe(2))
            Assert.Contains("|DDf_Symbol=KW|NumerObcy=RK 1/12|Knt_Kod=!NIEOKREŚLONY!|", Nowe(3))
            Assert.Null(Module_LogowanieAutomatyczne.JK_OPT_Login)
        End Using
    End Sub

    <Fact>
    Public Sub Import_konczy_na_limicie_demo_i_mowi_o_tym_czego_ERP_nie_ma()
        Using Forma As New Form1
            Forma.Show()
            ' Twelve identical KW documents, two more than the demo writes.
            Wczytaj(Forma, Folder(INFO_2025_4 & String.Concat(Enumerable.Repeat(Dok_Pieniezny, 12))))
            Dim Przed As Integer = IO.File.ReadAllLines(Firma).Length
            Dim Raporty = CType(Forma.ComboBox_Raport.DataSource, DataTable)
            ' The company has no report with id 99, so that lookup fails and nothing is written,
            ' and the status shows the failed filter.
            Raporty.Rows(0)("BRp_BRpID") = 99
            OPT_Zapisz_ZapisyKB_Symfonia_KB_TXT(Forma)
            Assert.Equal(Przed, IO.File.ReadAllLines(Firma).Length)
            Assert.Contains("cdn.RaportyKB: BRp_BRpID = 99", Status())
            Raporty.Rows(0)("BRp_BRpID") = 1
            OPT_Zapisz_ZapisyKB_Symfonia_KB_TXT(Forma)
            ' With the id restored, the demo version writes ten of the twelve documents.
            Assert.Equal(Przed + 10, IO.File.ReadAllLines(Firma).Length)
            ' A record is not written in a company without the KW definition, and each record lost is told of.
            Dim Bez_KW As String = Firma.Replace("DEMO", "BEZ_KW")
            ' The filter drops the KW definition and also the KW entries already written.
            IO.File.WriteAllLines(Bez_KW, IO.File.ReadAllLines(Firma).Where(Function(Wiersz) Not Wiersz.Contains("DDf_Symbol=KW")))
            Dim Przed_Bez_KW As Integer = IO.File.ReadAllLines(Bez_KW).Length
            ' The company is switched through its setting and switched back right after, so later
            ' steps use DEMO again.
            Rejestr_Zapisz("Firma", "BEZ_KW")
            OPT_Zapisz_ZapisyKB_Symfonia_KB_TXT(Forma)
            Rejestr_Zapisz("Firma", "DEMO")
            Assert.Equal(Przed_Bez_KW, IO.File.ReadAllLines(Bez_KW).Length)
            Assert.Contains("CDN.DefinicjeDokumentow: DDf_Symbol = 'KW'", Status())
            ' A company with no data can't be logged into: a message, and nothing is written.
            Rejestr_Zapisz("Firma", "BRAK")
            ' There is no BRAK.txt beside the program, so logging in fails and one window is
            ' counted.
            Dim Okna As Integer = Z_oknami(Sub() OPT_Zapisz_ZapisyKB_Symfonia_KB_TXT(Forma))
            Rejestr_Zapisz("Firma", "DEMO")
            Assert.Equal(1, Okna)
            Assert.Equal(Przed + 10, IO.File.ReadAllLines(Firma).Length)
            ' A read that gave no entries imports nothing.
            Wczytaj(Forma, Folder(INFO_2025_4))
            OPT_Zapisz_ZapisyKB_Symfonia_KB_TXT(Forma)
            Assert.Equal(Przed + 10, IO.File.ReadAllLines(Firma).Length)
        End Using
    End Sub
End Class
