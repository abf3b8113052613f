' Imports tab-indented text exports of cash and bank documents into in-memory record lists, and
' later writes those records to the ERP through the session objects of the login module. The load
' sub lets the user pick one file or a whole folder. It splits each file into blocks and sends
' each block, by the text at the start of its header, to a parser for contractors, money
' documents, ledger documents or the version header. The version header has to be parsed first: it
' sets the module-level version pair and fills the map from field names to the key text searched
' in a block, and every other parser looks its keys up there. Parsed records go to the shared
' ZapisyKB list and contractors to Podmioty. The save sub then walks ZapisyKB and creates one ERP
' entry per record in the chosen account and report.
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports JK_Bibliotekax_4.module_jk_stringi
Imports JK_Bibliotekax_4.Module_JK_Funkcje
Imports JK_Bibliotekax_4.module_jk_progres
Imports JK_Bibliotekax_4.JK_Rejestry
Imports JK_Bibliotekax_4.JK_Form_Mapowanie_Module
Imports JK_Bibliotekax_4.Module_Form_Status
Imports System.Windows.Forms
Imports JK_Bibliotekax_4.Module_Komunikat

Public Module JK_Symfonia_KB_TXT
    ''' <summary>
    ''' Set from the version header of the file being read and kept between calls. Every map key
    ''' starts with the program version, an underscore and the template version, e.g.
    ''' "225_3.2^Dok_Pieniezny^Kwota".
    ''' </summary>
    Dim Nazwa_programu As String = ""
    Dim Wersja_programu As String = ""
    Dim Wersja_szablonu As String = ""
    ''' <summary>
    ''' Maps "version_template^section^field" to the key text searched in a block, such as "kwotawal
    ''' =". It is cleared at the start of each load and at each version header. A file without its
    ''' own header therefore keeps the map left by an earlier file in the same run, and a lookup of
    ''' an absent key throws KeyNotFoundException.
    ''' </summary>
    Dim Symfonia_TXT_Mapowania As New Dictionary(Of String, String)
    ''' <summary>
    ''' Collects records only; nothing reaches the ERP here. The save button is disabled during the
    ''' read and enabled once a file has been opened and read, after which
    ''' OPT_Zapisz_ZapisyKB_Symfonia_KB_TXT works on the collected list. _form is late-bound, so it
    ''' must expose the buttons and check boxes used below.
    ''' </summary>
    Public Sub Wczytaj_Plik_Symfonia_KB_TXT(_form As Object)
        Symfonia_TXT_Mapowania.Clear()
        Dim OpenFileDialog1 As New OpenFileDialog
        Dim FolderBrowserDialog1 As New FolderBrowserDialog
        Dim JK_Progress1 As New JK_Progress()
        JK_Progres_Pokaz_Center_Form(_form, JK_Progress1)
        _form.Button_Zapisz.Enabled = False
        _form.Button_Zapisz.Text = "Rozpocznij import"

        Dim PlikiDoImportu() As String = {}
        Dim Odczytaj_sciezke_z_rejestru As String
        ' The saved folder is the start location for both dialogs.
        Odczytaj_sciezke_z_rejestru = Rejestr_Odczytaj_DopiszJakNieMa("Ostatnio użyta ścieżka", "")
        Odczytaj_sciezke_z_rejestru = IIf(Odczytaj_sciezke_z_rejestru.Trim <> "", JK_LastChar(Odczytaj_sciezke_z_rejestru.Trim, "\"), "")
        If _form.CheckBox1.Checked = False Then
            OpenFileDialog1.InitialDirectory = Odczytaj_sciezke_z_rejestru
            OpenFileDialog1.Filter = "Symfonia TXT|*.txt"
            OpenFileDialog1.FileName = "*.txt"
            OpenFileDialog1.ShowDialog()
            ' FileName is preset to "*.txt", so an unchanged name means the dialog was closed
            ' without a choice, and no file is queued. Otherwise the folder part is stored for
            ' next time: "C:\dane\kb.txt" with "kb.txt" removed gives "C:\dane\".
            If OpenFileDialog1.FileName <> "*.txt" Then
                Rejestr_Zapisz("Ostatnio użyta ścieżka", OpenFileDialog1.FileName.Replace(OpenFileDialog1.SafeFileName, ""), False)
                PlikiDoImportu = {OpenFileDialog1.FileName}
            End If
        Else
            FolderBrowserDialog1.SelectedPath = Odczytaj_sciezke_z_rejestru
            ' The dialog result is not read; whatever SelectedPath holds afterwards, including the
            ' preset saved folder, is used.
            FolderBrowserDialog1.ShowDialog()
            If FolderBrowserDialog1.SelectedPath.Trim <> "" Then
                Rejestr_Zapisz("Ostatnio użyta ścieżka", FolderBrowserDialog1.SelectedPath.Trim, False)
                ' Only .txt files directly in that folder are taken, since GetFiles with a pattern
                ' and no search option does not enter subfolders.
                PlikiDoImportu = IO.Directory.GetFiles(FolderBrowserDialog1.SelectedPath, "*.txt")
            End If
        End If
        _form.Refresh()

        ' The record list is emptied once per load, not once per file, so records from all chosen
        ' files accumulate and are saved together. Podmioty is not reset here.
        JK_Struktury.ZapisyKB.ZapisyKB = {}
        For Each Plik As String In PlikiDoImportu
            If _form.CheckBox1.Checked = False Then
                ' Shows the name after the last backslash; with no backslash InStrRev gives 0 and
                ' the whole path is shown. In folder mode the label keeps the text set above.
                _form.Button_Zapisz.Text = "Rozpocznij import (" & Mid(Plik, InStrRev(Plik, "\") + 1) & ")"
            End If
            Try
                Dim file As System.IO.StreamReader
                ' Encoding.Default is the system's default encoding, so the file must use it for
                ' accented header texts such as "DokumentPn_oddział{" to compare equal.
                file = My.Computer.FileSystem.OpenTextFileReader(Plik, System.Text.Encoding.Default)
                Dim Tresc_pliku As String = file.ReadToEnd
                Try
                    My.Application.DoEvents()
                    ' Converting the two-character vbCrLf to Char keeps only its first character,
                    ' so the split is on CR alone, and every piece after the first starts with the
                    ' LF of the previous line ending. Example: "INFO{" CR LF TAB "x =1" CR LF "}"
                    ' CR LF splits into "INFO{", LF TAB "x =1", LF "}" and a lone LF.
                    Dim lLines() As String = Tresc_pliku.Split(CType(vbCrLf, Char))
                    ' The loop runs while I < Length - 1, so the piece after the final CR is never
                    ' handled; in the example above that is the lone LF.
                    Dim I As Int32 = 0
                    'W Tekst - przechowuje aktualnie wczytywane dane
                    Do While I < lLines.Length - 1
                        Dim Tekst As String
                        Tekst = ""
                        ' Tested on the raw piece, which for every piece but the first still
                        ' starts with LF, so for those pieces this test passes; only a first line
                        ' that starts with TAB takes the skip branch.
                        If Mid(lLines(I), 1, 1) <> vbTab Then
                            ' Each line is ended again with CR LF because
                            ' Symfonia_KB_TXT_rozpoznaj_Wartosc ends every value at the next CR.
                            Tekst = Tekst & lLines(I).Replace(vbLf, "") & vbCrLf
                            I = I + 1
Nastepna_linia_wcieta:
                            If I <= lLines.Length - 1 And Mid(lLines(I).Replace(vbLf, ""), 1, 1) = vbTab Then
                                Tekst = Tekst & lLines(I).Replace(vbLf, "") & vbCrLf
                                I = I + 1
                                GoTo Nastepna_linia_wcieta
                            End If
                            My.Application.DoEvents()
                            ' One more line, normally the closing "}", is appended whatever it
                            ' holds, so a block is its header, its indented lines and one closing
                            ' line. A header with no closing line takes the next block's header as
                            ' its last line.
                            Tekst = Tekst & lLines(I).Replace(vbLf, "") & vbCrLf
                            I = I + 1
                            ' The header text decides the parser. "Dokument{" blocks are parsed
                            ' only when CheckBox_Importuj_Dokument_RK is ticked. "INFO{" has to
                            ' come before the other blocks, because they look up keys in the map
                            ' it fills, and a missing key throws out of this loop.
                            If Mid(Tekst, 1, "Kontrahent{".Length) = "Kontrahent{" Then
                                'Przypadek wczytywania danych konstrachenta 
                                'Wywołanie funkcji dodającej do tablicy rejestrów
                                Symfonia_KB_TXT_rozpoznaj_Dane_Kontrahent(Tekst)
                            ElseIf Mid(Tekst, 1, "Z oddziału. Dok. pieniężny{".Length) = "Z oddziału. Dok. pieniężny{" OrElse Mid(Tekst, 1, "DokumentPn_oddział{".Length) = "DokumentPn_oddział{" Then
                                'W przypadku dokumentu pieniężnego    !!!! >Z oddziału. Dok. pieniężny{ > lub > DokumentPn_oddział{ <
                                Symfonia_KB_TXT_rozpoznaj_Dane_Dok_Pieniezny(Tekst)
                            ElseIf Mid(Tekst, 1, "Dokument{".Length) = "Dokument{" Then
                                'W przypadku dokumentu     !!!! >Dokument{ <
                                If _form.CheckBox_Importuj_Dokument_RK.checked Then Symfonia_KB_TXT_rozpoznaj_Dane_Dokument(Tekst)
                            ElseIf Mid(Tekst, 1, "INFO{".Length) = "INFO{" Then
                                'Informacje dotyczące wersji pliku
                                Symfonia_KB_TXT_rozpoznaj_Dane_INFO(Tekst, Plik)
                            Else
                                ' Any other header is not parsed into records.
                                oo()
                            End If
                        Else
                            ' An indented line outside a block is skipped.
                            I = I + 1
                        End If
                        ' Lets the form repaint and process input between blocks of a long file.
                        My.Application.DoEvents()
                    Loop
                    '-------------------------------------------------
                Catch ex As Exception
                    ' Any exception from splitting or from a block parser lands here and ends
                    ' parsing of this file. Examples are a missing map key, a missing amount or an
                    ' amount CDbl cannot read. Records and contractors added before it stay in the
                    ' lists.
                    oo()
                End Try
                ' Reached after a successful read even when parsing stopped early, so the save
                ' button is enabled once any file was opened, whether or not records were parsed.
                file.Close()
                _form.Button_Zapisz.Enabled = True
            Catch ex As Exception
                ' Only failures to open or read the file reach this handler. The progress window
                ' is hidden before the modal message, and the loop goes on to the next file.
                JK_Progres_Ukryj(JK_Progress1)
                JK_Komunikat(_Tlo.Czerwone, _Ikona_Alert, "Błąd", ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
            End Try
            ' The progress window is hidden after each file, and again at the end for when no file was chosen.
            JK_Progres_Ukryj(JK_Progress1)
        Next
        JK_Progres_Ukryj(JK_Progress1)
    End Sub

    Public Sub OPT_Zapisz_ZapisyKB_Symfonia_KB_TXT(_form As Object)
        If Module_LogowanieAutomatyczne.JK_CDN_LogowanieAutomatyczne("KB", Nothing) Then
            ' The account acronym is the text between the first character and the first "]":
            ' "[KASA] Kasa" gives InStr 6 and Mid(text, 2, 4) = "KASA". With no "]" the length
            ' becomes -2 and Mid raises. SelectedValue must convert to the report's integer ID.
            ' Nothing is written unless the automatic login call returns True.
            JK_Symfonia_KB_TXT_Dodaj_ZapisKB(Mid(_form.ComboBox_Rejestr.Text, 2, InStr(_form.ComboBox_Rejestr.Text, "]") - 2), _form.ComboBox_Raport.SelectedValue)
            ' Stays disabled until Wczytaj_Plik_Symfonia_KB_TXT enables it after its next file
            ' read.
            _form.Button_Zapisz.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Creates one ERP cash or bank entry per collected record in account _Bra_Akronim and report
    ''' _BRp_BRpID. Each record gets a fresh session and its own Save, so a failing record is
    ''' reported and the loop moves on to the next one. In the demo licence only the first 10
    ''' records are processed.
    ''' </summary>
    Private Sub JK_Symfonia_KB_TXT_Dodaj_ZapisKB(_Bra_Akronim As String, _BRp_BRpID As Integer)
        Dim Licznik As Integer
        Dim NowyZapis As OP_KASBOLib.ZapisKB
        Dim ZapisyKB_OPT As Object
        Dim Rachunek As OP_KASBOLib.Rachunek
        Dim DefinicjaDok As Object
        ' With an empty list nothing is created and no logout runs; only the status text is
        ' cleared.
        If JK_Struktury.ZapisyKB.ZapisyKB.Length > 0 Then
            Form_Status_Dodaj_Opis(IIf(Module_JK_Licencja._Czy_Wersja_Demo, "#C", "") & "Liczba zapisów do przeniesienia: " & JK_Struktury.ZapisyKB.ZapisyKB.Length & IIf(Module_JK_Licencja._Czy_Wersja_Demo, " - wersja DEMO przenosi max 10 zapisów.", ""), False, "", False, False)
            Licznik = 0
            For Each Zapis As JK_Struktury.ZapisyKB_Class.ZapisKB In JK_Struktury.ZapisyKB.ZapisyKB
                Licznik = Licznik + 1
                ' Licznik is raised before the test, so the 11th record leaves the loop and
                ' records 1 to 10 are processed.
                If Module_JK_Licencja._Czy_Wersja_Demo And Licznik > 10 Then Exit For
                Form_Status_Dodaj_Opis("Generuję zapisy dla kontrahenta: " & Zapis.Podmiot.Kod, False, "", False, False)
                My.Forms.Form1.TSL_Status.Text = "Generuję zapisy dla kontrahenta: " & Zapis.Podmiot.Kod
                My.Application.DoEvents()
                Try
                    ' A new session from the shared login replaces JK_OPT_Sesja for each record,
                    ' and all lookups and the Save below use that session.
                    Module_LogowanieAutomatyczne.JK_OPT_Sesja = Module_LogowanieAutomatyczne.JK_OPT_Login.CreateSession
                    ZapisyKB_OPT = Module_LogowanieAutomatyczne.JK_OPT_Sesja.CreateObject("CDN.ZapisyKB")
                    NowyZapis = ZapisyKB_OPT.AddNew
                    Try
                        ' Filters are built as text with single quotes doubled, so an acronym O'K
                        ' becomes 'O''K' inside the quotes. A missing account or report raises and
                        ' ends this record at the outer handler.
                        Rachunek = Module_LogowanieAutomatyczne.JK_OPT_Sesja.CreateObject("CDN.Rachunki").Item(" Bra_Akronim = '" & Replace(_Bra_Akronim, "'", "''") & "' ")
                        NowyZapis.Rachunek = Rachunek
                        NowyZapis.RaportKB = Module_LogowanieAutomatyczne.JK_OPT_Sesja.CreateObject("cdn.RaportyKB").Item(" BRp_BRpID = " & _BRp_BRpID & " ")
                        Try
                            ' Kierunek 1 selects the KP definition and any other value selects KW;
                            ' both parsers set either 1 or -1.
                            DefinicjaDok = Module_LogowanieAutomatyczne.JK_OPT_Sesja.CreateObject("CDN.DefinicjeDokumentow").Item(" DDf_Symbol = '" & IIf(Zapis.Kierunek = 1, "KP", "KW") & "' ")
                            NowyZapis.DefinicjaDokumentu = DefinicjaDok
                            NowyZapis.NumerObcy = Zapis.NumerObcy
                            NowyZapis.PodTypZrodla = Zapis.Podmiot.PodmiotTyp
                            Try
                                ' The contractor is matched on the NIP after JK_NIP_usun_znaki has
                                ' processed it; a failing lookup falls through to the contractor
                                ' coded !NIEOKREŚLONY!.
                                NowyZapis.Podmiot = Module_LogowanieAutomatyczne.JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").item(" Knt_NIPe = '" & Replace(JK_NIP.JK_NIP_usun_znaki(Zapis.Podmiot.Nip), "'", "''") & "' ")
                            Catch ex As Exception
                                Form_Status_Dodaj_Opis("#PBrak kontrahenta " & Zapis.Podmiot.Kod & ", użyję kontrahenta !NIEOKREŚLONY!", False, "", False, False)
                                NowyZapis.Podmiot = Module_LogowanieAutomatyczne.JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").item("Knt_Kod = '!NIEOKREŚLONY!'")
                                ' The parsed name is kept in the three name fields, 50 characters
                                ' each. A 120-character name gives characters 1-50, 51-100 and
                                ' 101-120, and the third field then gets " NIP:" and the NIP
                                ' appended.
                                NowyZapis.Nazwa1 = Mid(Zapis.Podmiot.Nazwa, 1, 50)
                                NowyZapis.Nazwa2 = Mid(Zapis.Podmiot.Nazwa, 51, 50)
                                NowyZapis.Nazwa3 = Mid(Zapis.Podmiot.Nazwa, 101, 50)
                                NowyZapis.Nazwa3 &= " NIP:" & Zapis.Podmiot.Nip
                            End Try
                            Try
                                ' A category that cannot be found leaves the entry without one,
                                ' and the record is still saved.
                                NowyZapis.Kategoria = Module_LogowanieAutomatyczne.JK_OPT_Sesja.CreateObject("CDN.Kategorie").item(" Kat_KodOgolny = '" & Replace(Zapis.Kategoria, "'", "''") & "' ")
                            Catch ex As Exception
                                oo()
                            End Try
                            ' Appending "" turns a Nothing description into an empty string.
                            NowyZapis.Opis = Zapis.Opis & ""
                            ' A date the ERP can't take stops the record, as below.
                            NowyZapis.DataDok = Zapis.DataDok
                            ' The parsers store amounts as positive Doubles; CDec converts them
                            ' for the entry, and the direction comes only from Kierunek.
                            NowyZapis.KwotaSys = CDec(Zapis.KwotaSys)
                            NowyZapis.Kwota = CDec(Zapis.Kwota)
                            NowyZapis.Kierunek = Zapis.Kierunek
                            ' Each record is saved on its own. The status line reports the entry's
                            ' foreign number and the system-currency amount.
                            Module_LogowanieAutomatyczne.JK_OPT_Sesja.Save()
                            Form_Status_Dodaj_Opis("#ZDodano zapis KB (" & NowyZapis.NumerObcy & ") na kwotę: " & Zapis.KwotaSys, False, "", False, False)
                        Catch ex As Exception
                            ' Failures from the document definition through Save are passed on to
                            ' the message below, and the record is not saved.
                            Throw
                        End Try
                    Catch ex As Exception
                        ' Rethrows to the handler below, which writes one status message for the
                        ' failed record, after which the loop continues.
                        Throw
                    End Try
                Catch ex As Exception
                    ' Every error of a record reaches this message.
                    If Not IsNothing(ex.InnerException) Then
                        Form_Status_Dodaj_Opis("#CBłąd generowania zapisu!" & vbCrLf & "proponuję sprawdzić czy zakres dat jest poprawny i czy raport jest otwarty." & vbCrLf & vbCrLf & ex.Message & vbCrLf & ex.InnerException.Message, False, "", False, False)
                    Else
                        Form_Status_Dodaj_Opis("#CBłąd generowania zapisu!" & vbCrLf & "proponuję sprawdzić czy zakres dat jest poprawny i czy raport jest otwarty." & vbCrLf & vbCrLf & ex.Message, False, "", False, False)
                    End If
                End Try
            Next
            ' Logout runs once after the whole pass, and only when the list was not empty.
            JK_Module_Optima.Wylogowanie(Nothing, False)
            My.Application.DoEvents()
        End If
        My.Forms.Form1.TSL_Status.Text = ""
    End Sub


#Region "Import danych z pliku"
    ''' <summary>
    ''' Builds one contractor from a "Kontrahent{" block. Fields are read in the order below, and
    ''' each read consumes the block up to that value's line end, so a field placed in the file
    ''' before the previously read one is not found and stays Nothing.
    ''' </summary>
    Private Sub Symfonia_KB_TXT_rozpoznaj_Dane_Kontrahent(_Tekst As String)
        ' Blocks whose id is negative, text "id =-", add no contractor.
        If InStr(_Tekst, "id =-") > 0 Then
            'Określone dane dost. strony Winien / Ma
            oo()
            Exit Sub
        End If
        Dim p As New JK_Struktury.Podmiot
        ' A key missing from the map throws KeyNotFoundException and leaves this sub before
        ' AddNew, so no partly filled contractor is stored.
        p.KntID = Symfonia_KB_TXT_rozpoznaj_Wartosc(_Tekst, Symfonia_TXT_Mapowania(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Kontrahent^KntID"))
        p.Kod = Symfonia_KB_TXT_rozpoznaj_Wartosc(_Tekst, Symfonia_TXT_Mapowania(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Kontrahent^Kod"))
        p.Nazwa_rozbij_na_123(Symfonia_KB_TXT_rozpoznaj_Wartosc(_Tekst, Symfonia_TXT_Mapowania(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Kontrahent^Nazwa_rozbij_na_123")))
        p.Adres.Miasto = Symfonia_KB_TXT_rozpoznaj_Wartosc(_Tekst, Symfonia_TXT_Mapowania(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Kontrahent^Adres.Miasto"))
        p.Adres.Ulica = Symfonia_KB_TXT_rozpoznaj_Wartosc(_Tekst, Symfonia_TXT_Mapowania(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Kontrahent^Adres.Ulica"))
        p.Adres.NrDomu = Symfonia_KB_TXT_rozpoznaj_Wartosc(_Tekst, Symfonia_TXT_Mapowania(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Kontrahent^Adres.NrDomu"))
        p.Adres.NrLokalu = Symfonia_KB_TXT_rozpoznaj_Wartosc(_Tekst, Symfonia_TXT_Mapowania(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Kontrahent^Adres.NrLokalu"))
        p.Adres.KodPocztowy = Symfonia_KB_TXT_rozpoznaj_Wartosc(_Tekst, Symfonia_TXT_Mapowania(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Kontrahent^Adres.KodPocztowy"))
        p.NIP_rozbij_na_NIP_i_kraj(Symfonia_KB_TXT_rozpoznaj_Wartosc(_Tekst, Symfonia_TXT_Mapowania(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Kontrahent^NIP_rozbij_na_NIP_i_kraj")))
        '---------
        JK_Struktury.Podmioty.AddNew(p)
    End Sub
    ''' <summary>
    ''' Builds one record from a money-document block and adds it to ZapisyKB. When OddajPodmiot
    ''' runs, Podmioty holds only contractors from blocks already parsed, so the contractor block
    ''' needs to come earlier in the file.
    ''' </summary>
    Private Sub Symfonia_KB_TXT_rozpoznaj_Dane_Dok_Pieniezny(_Tekst As String)
        'W przypadku dokumentu pieniężnego    !!!!>Z oddziału. Dok. pieniężny{<!!!!
        Dim dd_RZDK As New JK_Struktury.ZapisyKB_Class.ZapisKB
        dd_RZDK.NumerObcy = Symfonia_KB_TXT_rozpoznaj_Wartosc(_Tekst, Symfonia_TXT_Mapowania(Wersja_programu & "_" & Wersja_szablonu & "^Dok_Pieniezny^NumerObcy"))
        ' A typdk value of "KW", with case and surrounding spaces ignored, gives -1 and any other
        ' value gives 1. A missing field returns Nothing, and Trim on it raises.
        dd_RZDK.Kierunek = IIf(Symfonia_KB_TXT_rozpoznaj_Wartosc(_Tekst, Symfonia_TXT_Mapowania(Wersja_programu & "_" & Wersja_szablonu & "^Dok_Pieniezny^Kierunek")).Trim.ToUpper = "KW", -1, 1)   'Kierunek: Przychód =1    Rozchód =| -1 |
        ' Spaces are removed from the date text before it is assigned to DataDok.
        dd_RZDK.DataDok = Symfonia_KB_TXT_rozpoznaj_Wartosc(_Tekst, Symfonia_TXT_Mapowania(Wersja_programu & "_" & Wersja_szablonu & "^Dok_Pieniezny^DataDok")).Replace(" ", "")
        ' Dots become the current culture's decimal separator before CDbl, which parses with that
        ' culture: "123.45" becomes 123.45. The sign is dropped, and direction comes from Kierunek alone.
        dd_RZDK.Kwota = Math.Abs(CDbl(Symfonia_KB_TXT_rozpoznaj_Wartosc(_Tekst, Symfonia_TXT_Mapowania(Wersja_programu & "_" & Wersja_szablonu & "^Dok_Pieniezny^Kwota")).Replace(".", My.Application.Culture.NumberFormat.NumberDecimalSeparator)))
        ' Amount keys differ by version. In 225/3.2 Kwota is read from "kwotawal =" and KwotaSys
        ' from "kwota =". In 2025/4 Kwota comes from "kwota =" and KwotaSys from "kwotaFK =".
        ' Because reads consume text, Kwota's key must precede KwotaSys's key in the block.
        dd_RZDK.KwotaSys = Math.Abs(CDbl(Symfonia_KB_TXT_rozpoznaj_Wartosc(_Tekst, Symfonia_TXT_Mapowania(Wersja_programu & "_" & Wersja_szablonu & "^Dok_Pieniezny^KwotaSys")).Replace(".", My.Application.Culture.NumberFormat.NumberDecimalSeparator)))
        dd_RZDK.Waluta = Symfonia_KB_TXT_rozpoznaj_Wartosc(_Tekst, Symfonia_TXT_Mapowania(Wersja_programu & "_" & Wersja_szablonu & "^Dok_Pieniezny^Waluta"))   'Waluta rozliczenia
        dd_RZDK.Termin = Symfonia_KB_TXT_rozpoznaj_Wartosc(_Tekst, Symfonia_TXT_Mapowania(Wersja_programu & "_" & Wersja_szablonu & "^Dok_Pieniezny^Termin")).Replace(" ", "")
        dd_RZDK.FormaPlatnosci = Oddaj_Mapowanie_Formy_Platnosci(Symfonia_KB_TXT_rozpoznaj_Wartosc(_Tekst, Symfonia_TXT_Mapowania(Wersja_programu & "_" & Wersja_szablonu & "^Dok_Pieniezny^FormaPlatnosci")), "KASA", "Mapowanie form platności <Kasa^gotówka#Bank^przelew>", "Kasa^gotówka#Bank^przelew", False)
        dd_RZDK.Podmiot = JK_Struktury.Podmioty.OddajPodmiot(Symfonia_KB_TXT_rozpoznaj_Wartosc(_Tekst, Symfonia_TXT_Mapowania(Wersja_programu & "_" & Wersja_szablonu & "^Dok_Pieniezny^Podmiot")))
        JK_Struktury.ZapisyKB.AddNew(dd_RZDK)
    End Sub
    ''' <summary>
    ''' Turns each "Zapis{" entry of a ledger document block into its own record. A field not found
    ''' in the current entry is searched further on, so it can be taken from the next entry.
    ''' </summary>
    Private Sub Symfonia_KB_TXT_rozpoznaj_Dane_Dokument(_Tekst As String)
        'W przypadku dokumentu     !!!!Dokument{ !!!!
        ' Each pass yields one record. The reads inside consume text, which moves the search past
        ' that entry.
        While InStr(_Tekst, vbTab & "Zapis{") > 0
            Dim dd_RZ As New JK_Struktury.ZapisyKB_Class.ZapisKB
            ' A "strona =" value of "MA" gives 1, so the save pass picks KP for it; any other side
            ' gives -1 and KW.
            dd_RZ.Kierunek = IIf(Symfonia_KB_TXT_rozpoznaj_Wartosc(_Tekst, Symfonia_TXT_Mapowania(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Dokument^Kierunek")).Trim.ToUpper = "MA", 1, -1)   'Kierunek: Przychód =1    Rozchód =| -1 |
            dd_RZ.Kwota = Math.Abs(CDbl(Symfonia_KB_TXT_rozpoznaj_Wartosc(_Tekst, Symfonia_TXT_Mapowania(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Dokument^Kwota")).Replace(".", My.Application.Culture.NumberFormat.NumberDecimalSeparator)))
            ' Ledger entries carry one amount, so the system amount is set equal to it.
            dd_RZ.KwotaSys = dd_RZ.Kwota
            Dim pom_Konto As String = Symfonia_KB_TXT_rozpoznaj_Wartosc(_Tekst, Symfonia_TXT_Mapowania(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Dokument^Konto"))
            ' Only accounts whose fifth character is K name a contractor, keyed by the rest of the
            ' account: "201-K123" gives "123". Shorter accounts or another fifth character leave
            ' Podmiot unset here.
            If Len(pom_Konto) >= 5 AndAlso Mid(pom_Konto, 5, 1) = "K" Then
                dd_RZ.Podmiot = JK_Struktury.Podmioty.OddajPodmiot(Mid(pom_Konto, 6))
            End If
            dd_RZ.Opis = Symfonia_KB_TXT_rozpoznaj_Wartosc(_Tekst, Symfonia_TXT_Mapowania(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Dokument^Opis"))
            dd_RZ.NumerObcy = Symfonia_KB_TXT_rozpoznaj_Wartosc(_Tekst, Symfonia_TXT_Mapowania(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Dokument^NumerObcy"))
            dd_RZ.DataDok = Symfonia_KB_TXT_rozpoznaj_Wartosc(_Tekst, Symfonia_TXT_Mapowania(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Dokument^DataDok")).Replace(" ", "")
            ' Ledger records always take the payment form looked up for "KASA" and the currency
            ' PLN.
            dd_RZ.FormaPlatnosci = Oddaj_Mapowanie_Formy_Platnosci("KASA", "KASA", "Mapowanie form platności <Kasa^gotówka#Bank^przelew>", "Kasa^gotówka#Bank^przelew", False)
            dd_RZ.Waluta = "PLN"
            dd_RZ.Podmiot.KntID = 1
            JK_Struktury.ZapisyKB.AddNew(dd_RZ)
        End While
        oo()
    End Sub
    ''' <summary>
    ''' Reads the version header and refills the map for that version pair, which every later block
    ''' of the file depends on. The header reads use fixed keys, not the map, and they consume text.
    ''' The program name must therefore come before the version lines, and the program version
    ''' before the template version.
    ''' </summary>
    Private Sub Symfonia_KB_TXT_rozpoznaj_Dane_INFO(_Tekst As String, pom_Nazwa_Pliku As String)
        Symfonia_TXT_Mapowania.Clear()
        'Nazwa programu
        Nazwa_programu = Symfonia_KB_TXT_rozpoznaj_Wartosc(_Tekst, "Nazwa programu =")
        Wersja_programu = Symfonia_KB_TXT_rozpoznaj_Wartosc(_Tekst, "Wersja_programu =")
        ' The reader returns Nothing when the key is absent, because the function's result is then
        ' never assigned. A failed first read also leaves _Tekst unchanged, so "wersjaWewn =" is
        ' searched from the same point.
        If IsNothing(Wersja_programu) Then Wersja_programu = Symfonia_KB_TXT_rozpoznaj_Wartosc(_Tekst, "wersjaWewn =")
        Wersja_szablonu = Symfonia_KB_TXT_rozpoznaj_Wartosc(_Tekst, "Wersja szablonu =")
        ' Only these two version pairs fill the map. For any other pair the warning is shown and
        ' the map stays empty, so each later block in the file fails on its first lookup.
        If Wersja_programu = "225" And Wersja_szablonu = "3.2" Then
            ' Both sets fill the same fields but use different key texts, for example "kod ="
            ' versus "NumerDok =" for NumerObcy and "khid =" versus "KhID =" for Podmiot. The TAB
            ' the reader puts before each key keeps "id =" from matching inside "khid =".
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Kontrahent^KntID", "id =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Kontrahent^Kod", "kod =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Kontrahent^Nazwa_rozbij_na_123", "nazwa =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Kontrahent^Adres.Miasto", "miejscowosc =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Kontrahent^Adres.Ulica", "ulica =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Kontrahent^Adres.NrDomu", "dom =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Kontrahent^Adres.NrLokalu", "lokal =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Kontrahent^Adres.KodPocztowy", "kodpocz =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Kontrahent^NIP_rozbij_na_NIP_i_kraj", "nip =")
            '---
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Dokument^NumerObcy", "kod =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Dokument^Opis", "opis =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Dokument^DataDok", "data =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Dokument^Kwota", "kwota =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Dokument^Kierunek", "strona =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Dokument^Konto", "konto =")
            '---
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dok_Pieniezny^NumerObcy", "kod =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dok_Pieniezny^Kierunek", "typdk =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dok_Pieniezny^DataDok", "data =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dok_Pieniezny^Termin", "termin =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dok_Pieniezny^Podmiot", "khid =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dok_Pieniezny^KwotaSys", "kwota =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dok_Pieniezny^Waluta", "waluta =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dok_Pieniezny^Kwota", "kwotawal =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dok_Pieniezny^FormaPlatnosci", "rejestr_platnosci =")
        ElseIf Wersja_programu = "2025" And Wersja_szablonu = "4" Then
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Kontrahent^KntID", "id =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Kontrahent^Kod", "kod =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Kontrahent^Nazwa_rozbij_na_123", "nazwa =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Kontrahent^Adres.Miasto", "miejscowosc =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Kontrahent^Adres.Ulica", "ulica =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Kontrahent^Adres.NrDomu", "dom =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Kontrahent^Adres.NrLokalu", "lokal =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Kontrahent^Adres.KodPocztowy", "kodPocztowy =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Kontrahent^NIP_rozbij_na_NIP_i_kraj", "NIP =")
            '---
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Dokument^NumerObcy", "NumerDok =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Dokument^Opis", "opis =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Dokument^DataDok", "dataKPKW =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Dokument^Kwota", "kwota =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Dokument^Kierunek", "strona =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dane_Dokument^Konto", "konto =")
            '---
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dok_Pieniezny^NumerObcy", "numer =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dok_Pieniezny^Kierunek", "typDk =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dok_Pieniezny^DataDok", "data_platnosci =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dok_Pieniezny^Termin", "termin =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dok_Pieniezny^Podmiot", "KhID =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dok_Pieniezny^KwotaSys", "kwotaFK =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dok_Pieniezny^Waluta", "waluta =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dok_Pieniezny^Kwota", "kwota =")
            Symfonia_TXT_Mapowania.Add(Wersja_programu & "_" & Wersja_szablonu & "^Dok_Pieniezny^FormaPlatnosci", "rejestr_platnosci =")
        Else
            ' For an unknown pair the message is the only action. Returning normally lets the
            ' parse loop go on to the next block.
            JK_Komunikat(_Tlo.Czerwone, _Ikona_Info,
                  "", "|Importowany plik: " & pom_Nazwa_Pliku & "|     wersja programu: " & Wersja_programu & "|     wersja szablonu: " & Wersja_szablonu & "||Aplikacja nie była testowana pod kątem takiego pliku!|Proszę dokładnie sprawdzić wynik importu!", "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
        End If
    End Sub
#End Region
    '-------
    Private Function Symfonia_KB_TXT_rozpoznaj_Wartosc(ByRef _Tekst As String, _szukane As String) As String
        ' Finds TAB plus _szukane in _Tekst and returns the trimmed text up to the next CR.
        ' Through ByRef it also cuts _Tekst to start at that CR, so the next search begins after
        ' this value.
        Try
            If InStr(_Tekst, vbTab & _szukane) > 0 Then
                'ODCZYTYWANIE DANYCH
                _Tekst = Mid(_Tekst, InStr(_Tekst, vbTab & _szukane) + (vbTab & _szukane).Length)
                ' Example: after the cut, _Tekst "ABC 1" CR LF TAB "data =..." has its CR at 6.
                ' Mid(1, 6) is "ABC 1" plus CR, and Trim leaves "ABC 1"; _Tekst then keeps the
                ' text from that CR onward.
                Symfonia_KB_TXT_rozpoznaj_Wartosc = Mid(_Tekst, 1, InStr(_Tekst, vbCr)).Trim
                _Tekst = Mid(_Tekst, InStr(_Tekst, vbCr))
            Else
                ' A missing key leaves _Tekst as it is and the result unassigned, which is Nothing
                ' for a String function.
                oo()
            End If
        Catch ex As Exception
            oo()
        End Try

    End Function

End Module
