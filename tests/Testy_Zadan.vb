Imports System.IO

' One test for each job of the program, through Form1, JK_CDNXL and Form2 as the program joins them.
Public Class Testy_Zadan
    ''' <summary>
    ''' Runs Form1's start-up against the server data that Srodowisko starts, and checks what it
    ''' writes back into the settings and into JK_CDNXL before any sheet is loaded.
    ''' </summary>
    <Fact>
    Public Sub Start_czyta_firme_i_ustawienia()
        Dim f As Form1 = Nowy_Form1(0)
        ' Ustawienia writes no NIP, so this value must be filled in by the start-up itself from
        ' the company record.
        Assert.Equal("5261040828", Rejestr_Odczytaj("NIP", False))
        Assert.Equal(7, JK_CDNXL.GidNumer_XL)
        Assert.Equal(449892, JK_CDNXL.GidFirma_XL)
        ' Parametry2 must go through JK_Kr twice with the empty key before its end can be checked,
        ' so the start-up stores it enciphered twice.
        Assert.EndsWith("12345", JK_Kr(JK_Kr(Rejestr_Odczytaj("Parametry2", False), False, ""), False, ""))
        ' Licence number 0 leaves the program in demo, and the title shows this next to the entry
        ' assembly's version.
        Assert.Equal("Import VAT XL [DEMO ver." & Reflection.Assembly.GetEntryAssembly.GetName.Version.ToString & "]", f.Text)
        ' k5 is empty because Ustawienia writes no name for the Adres column; the other seven are
        ' the default column names.
        Assert.Equal({"NIP", "Nazwa", "numer", "data_wystaw", "", "netto", "brutto", "termin"}, {f.k1, f.k2, f.k3, f.k4, f.k5, f.k6, f.k7, f.k8})
        ' A company name with an apostrophe.
        Nowy_Form1(0, "Nazwa firmy", "Bar 'Pod Lipą'")
        ' A second start with a quote in the company name must still find a record, and it finds a
        ' different one: 3 instead of 7.
        Assert.Equal(3, JK_CDNXL.GidNumer_XL)
    End Sub

    <Theory>
    <InlineData(" tAK ", True)>
    <InlineData("Nie", False)>
    Public Sub Start_ustawia_limit_z_ustawienia(wartosc As String, limit As Boolean)
        ' The two InlineData cases show that the Tak/Nie value ignores case and surrounding
        ' spaces: " tAK " gives True and "Nie" gives False.
        Nowy_Form1(0, "Czy ustawiać limit kontrahenta <Tak/Nie>", wartosc)
        Assert.Equal(limit, JK_CDNXL.UstawiajLimit)
    End Sub

    <Fact>
    Public Sub Start_bez_serwera_otwiera_opcje_do_poprawy()
        ' Settings are written without a Form1, so the Serwer entry can be spoiled first with port
        ' 1 on the loopback address, which is not the port the server listens on.
        Ustawienia()
        Dim serwer As String = Rejestr_Odczytaj("Serwer", False)
        Rejestr_Zapisz("Serwer", "127.0.0.1,1", False)
        Dim komunikat As String = Nothing
        ' The second Odpowiedz starts only after the error box is closed, so its timer finds the
        ' options window and not the message box; it restores the saved server and saves.
        Odpowiedz(Sub(okno)
                      komunikat = okno.Text
                      okno.Close()
                      Odpowiedz(Sub(opcje)
                                    Dim o As Form_Opcje = opcje
                                    o.DGV.Rows.Cast(Of DataGridViewRow).First(Function(r) r.Cells(0).Value = "Serwer").Cells(1).Value = serwer
                                    o.Button_Zapisz.PerformClick()
                                End Sub)
                  End Sub)
        ' Clearing the default instance and reading it again creates a new Form1. The failed
        ' connection, the error box and the options window all happen during that creation and are
        ' answered by the timers above, so the asserts below see their results.
        JK_ImportVAT_XL_XLS.My.MyProject.Forms.Form1 = Nothing
        Dim f As Form1 = JK_ImportVAT_XL_XLS.My.MyProject.Forms.Form1
        Assert.Equal("Błąd", komunikat)
        Assert.True(f.Tag)
        Assert.Equal(serwer, Rejestr_Odczytaj("Serwer", False))
    End Sub

    <Fact>
    Public Sub Opcje_pokazuja_i_zapisuja_ustawienia()
        ' The test writes Rejestr VAT but not Nazwa arkusza, so the grid shows one stored value
        ' and one default.
        Dim f As Form1 = Nowy_Form1(0, "Rejestr VAT", "ZAK")
        Dim pokazane As New Dictionary(Of String, String)
        Odpowiedz(Sub(okno)
                      Dim o As Form_Opcje = okno
                      For Each r As DataGridViewRow In o.DGV.Rows
                          ' Rows are keyed by setting name, so the count below counts distinct
                          ' names.
                          pokazane(r.Cells(0).Value) = r.Cells(1).Value
                      Next
                      o.DGV.Rows.Cast(Of DataGridViewRow).First(Function(r) r.Cells(0).Value = "Nazwa arkusza").Cells(1).Value = "Zakupy"
                      o.Button_Zapisz.PerformClick()
                  End Sub)
        f.TSL_Opcje.PerformClick()
        Assert.Equal("ERPXL_GarlaTo", pokazane("Serwer_Baza"))
        Assert.Equal("ZAK", pokazane("Rejestr VAT"))
        Assert.Equal("Arkusz1", pokazane("Nazwa arkusza"))
        ' The grid holds six rows in addition to one row for each entry of DGV_Par_Dodatkowe.
        Assert.Equal(6 + DGV_Par_Dodatkowe.Count, pokazane.Count)
        ' Saving writes the edited cell and leaves the untouched Rejestr VAT as it was.
        Assert.Equal("Zakupy", Rejestr_Odczytaj("Nazwa arkusza", False))
        Assert.Equal("ZAK", Rejestr_Odczytaj("Rejestr VAT", False))
    End Sub

    ' The demo reads 10 of the sheet's 12 rows; the blank Adres setting drops its column.
    <Theory>
    <InlineData("testy.xlsx")>
    <InlineData("testy.xls")>
    Public Sub Wczytanie_arkusza_w_wersji_demo(plik As String)
        Dim f As Form1 = Nowy_Form1(0)
        Wczytaj(f, plik)
        Assert.Equal("Rozpocznij import, liczba pozycji dokumentów: 10", f.Button_Zapisz.Text)
        Assert.True(f.Button_Zapisz.Enabled)
        ' #K5 is missing because the Adres setting is blank.
        Assert.Equal({"#K1", "#K2", "#K3", "#K4", "#K6", "#K7", "#K8"}, JK_CDNXL._DataTable.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        ' The NIP keeps its two-letter prefix at load; the prefix is dropped only later, when a
        ' contractor is looked up by NIP.
        Assert.Equal("PL1234567890", JK_CDNXL._DataTable.Rows(0)("#K1"))
        ' Amounts stay as text, with a dot, just as they are written in the sheet.
        Assert.Equal("108.4", JK_CDNXL._DataTable.Rows(1)("#K7"))
        ' An empty cell arrives as DBNull, which the contractor lookup treats like BRAK.
        Assert.Equal(DBNull.Value, JK_CDNXL._DataTable.Rows(2)("#K1"))
    End Sub

    <Fact>
    Public Sub Wczytanie_przerwane_nic_nie_wczytuje()
        Dim f As Form1 = Nowy_Form1(0)
        ' Closing the file dialog instead of accepting it cancels the load, so the table stays
        ' empty and import stays disabled.
        Odpowiedz(Sub(okno) okno.Close())
        f.Button_Wczytaj.PerformClick()
        Assert.False(f.Button_Zapisz.Enabled)
        Assert.Equal(0, JK_CDNXL._DataTable.Rows.Count)
    End Sub

    <Fact>
    Public Sub Wczytanie_bez_kolumny_pokazuje_blad()
        ' The Termin column is given a name that the sheet lacks.
        Dim f As Form1 = Nowy_Form1(0, "Nazwa kolumny [Termin]", "platnosc")
        Dim komunikat As String = Nothing
        Dim plik As String = Path.Combine(Folder_Testow, "testy.xlsx")
        Odpowiedz(Sub(okno)
                      Kontrolki(okno).OfType(Of ComboBox).First(Function(c) c.Text.StartsWith("*.")).Text = plik
                      ' The error box opens while the load runs, and the test's own code stays
                      ' blocked in PerformClick until the load ends. Its answer must therefore be
                      ' queued here, inside the dialog answer, before the accept click.
                      Odpowiedz(Sub(blad)
                                    ' The message joins the window title with the text of every
                                    ' control, so it starts with the title Błąd.
                                    komunikat = blad.Text & ": " & String.Join(" ", Kontrolki(blad).Select(Function(k) k.Text))
                                    blad.Close()
                                End Sub)
                      CType(okno.AcceptButton, Button).PerformClick()
                  End Sub)
        f.Button_Wczytaj.PerformClick()
        Assert.StartsWith("Błąd", komunikat)
        Assert.False(f.Button_Zapisz.Enabled)
    End Sub

    <Fact>
    Public Sub Import_dodaje_dokumenty_do_rejestru_VAT()
        ' The register is given in lower case, but the logged document carries ZAK, so the value
        ' is upper-cased along the way.
        Dim f As Form1 = Nowy_Form1(0, "Rejestr VAT", "zak")
        Wczytaj(f, "testy.xlsx")
        f.Button_Zapisz.PerformClick()
        Dim log() As String = Log_API()
        ' The first API line is the login, and its Baza is the Serwer_Baza setting with the ERPXL_
        ' prefix removed.
        Assert.Contains(" Baza=GarlaTo OpeIdent=Admin OpeHaslo= TrybWsadowy=1", log(0))
        Assert.Equal(10, log.Count(Function(l) l.StartsWith("XLNowyDokument")))
        ' The first row: 15-mar-21, due 29-mar-21; net 100, VAT 23.
        Dim dokument As String = log.First(Function(l) l.StartsWith("XLNowyDokument"))
        Assert.Contains("Typ=2033 ", dokument)
        ' Dates count days from 28 December 1800. 15 March 2021 is 80431, and the due date of 29
        ' March is 80431 + 14 = 80445; the VAT month and year come from the issue date.
        Assert.Contains("Rejestr=ZAK Akronim=HURTOWNIA Data=80431 DataSpr=80431 DataVat=80431 RokVAT=2021 MiesiacVAT=3 Termin=80445 ", dokument)
        Assert.Contains("DokumentObcy=FV/1/21 Forma=10 Opis=Dokument pochodzący z pliku: " & Path.Combine(Folder_Testow, "testy.xlsx"), dokument)
        ' The rate is VAT divided by net, in percent times 100: 23 / 100 gives 23 %, written as
        ' 2300.
        Assert.Contains("StawkaPod=2300 FlagaVat=1 Rozliczac=1 DeklMiesiac=3 DeklRok=2021 FlagaNB=N Wartosc=100 WartoscVat=23", log.First(Function(l) l.StartsWith("XLDodajVAT")))
        Assert.EndsWith("NazwaPola=MaxDniPoTerminie Wartosc=999", log.First(Function(l) l.StartsWith("XLZmienPoleKntSQL") And l.Contains("MaxDniPo")))
        ' The new contractor, with no Adres column set.
        Assert.Contains("Akronim=9876543210 NipE=9876543210 Nazwa1=Przedsiębiorstwo Handlowo-Usługowe Kowalski i Wspó Nazwa2=lnicy Spółka Jawna Oddział w Krakowie przy ulicy D Nazwa3=ługiej KodP=brak Miasto=brak Ulica=brak", log.First(Function(l) l.StartsWith("XLNowyKontrahent")))
        ' The row with net 0 gets no VAT entry: its close is refused and it is deleted.
        Assert.Equal(9, log.Count(Function(l) l.StartsWith("XLDodajVAT")))
        ' Ten documents give eleven closes, because the document whose close is refused gets one
        ' more close; the sixth close carries Tryb=-1.
        Dim zamkniecia() As String = log.Where(Function(l) l.StartsWith("XLZamknijDokument")).ToArray()
        Assert.Equal(11, zamkniecia.Length)
        Assert.Contains("Tryb=-1", zamkniecia(5))
        Assert.Contains("Błąd: Nie można zatwierdzić dokumentu bez elementów", Log_Statusu())
        Assert.Contains("Skasowano błędny dokument.", Log_Statusu())
        ' Only the nine documents that have a VAT entry are reported as saved.
        Assert.Equal(9, Log_Statusu().Count(Function(l) l = "Zapisano dokument."))
        Assert.StartsWith("XLLogout", log.Last())
        ' A row with an empty amount: its document is deleted, the other rows go on, the session ends.
        JK_CDNXL._DataTable.Rows(0)("#K6") = DBNull.Value
        ' The log file is deleted so that only the second run's lines are counted; that run
        ' imports the table kept from the first load.
        File.Delete(Path.Combine(Folder_XL, "cdn_api.log"))
        f.Button_Zapisz.PerformClick()
        log = Log_API()
        ' With the first row's net emptied, the first document is the one deleted, yet all ten
        ' documents are still attempted.
        Assert.Contains("Tryb=-1", log.First(Function(l) l.StartsWith("XLZamknijDokument")))
        Assert.Equal(10, log.Count(Function(l) l.StartsWith("XLNowyDokument")))
        Assert.StartsWith("XLLogout", log.Last())
    End Sub

    <Fact>
    Public Sub Import_bez_logowania_nic_nie_importuje()
        ' An empty Operator makes the login fail with code 1, and the import stops after that
        ' single logged call.
        Dim f As Form1 = Nowy_Form1(0, "Operator", "")
        Wczytaj(f, "testy.xlsx")
        f.Button_Zapisz.PerformClick()
        Assert.Single(Log_API())
        Assert.Equal("Błąd logowania: 1", Log_Statusu().Last(Function(l) l <> ""))
    End Sub

    <Fact>
    Public Sub Log_statusu_pokazuje_znaczniki()
        Dim f As Form1 = Nowy_Form1(0)
        ' The #C and #P markers are stripped from the text: #C writes in red, #P in bold, and
        ' dodajopis also sets the status label.
        Form_Status_Dodaj_Opis("Zwykły", False)
        Form_Status_Dodaj_Opis("#CBłąd", False)
        f.dodajopis("#PDodano")
        Assert.Equal("Dodano", f.TSL_Status.Text)
        Assert.True(_Form_Status.Visible)
        Dim rtb As RichTextBox = _Form_Status.RTB_Status
        Dim linie() As String = rtb.Lines
        ' The text ends with a line break, so the last entry of Lines is empty and the three
        ' written lines come just before it.
        Assert.Equal({"Zwykły", "Błąd", "Dodano"}, linie.Skip(linie.Length - 4).Take(3))
        ' LastIndexOf picks the line just written, in case the same words appear earlier in the
        ' log.
        rtb.Select(rtb.Text.LastIndexOf("Błąd"), 4)
        Assert.Equal(Color.Red.ToArgb, rtb.SelectionColor.ToArgb)
        rtb.Select(rtb.Text.LastIndexOf("Dodano"), 6)
        Assert.True(rtb.SelectionFont.Bold)
        rtb.Select(rtb.Text.LastIndexOf("Zwykły"), 6)
        Assert.False(rtb.SelectionFont.Bold)
        Assert.Equal(Color.Black.ToArgb, rtb.SelectionColor.ToArgb)
    End Sub

    ' With a licence number (set in the test's own call) the "Konfig" item opens Form2.
    <Theory>
    <InlineData(999, True)>
    <InlineData(5, False)>
    Public Sub Lista_baz_z_licencja(licencja As Integer, zaznaczone As Boolean)
        ' Licence 999 ticks the licence column for every listed database, and 5 ticks none.
        Dim f As Form1 = Nowy_Form1(licencja)
        Dim bazy As New List(Of String)
        Dim licencje As New List(Of Boolean)
        Odpowiedz(Sub(okno)
                      For Each r As DataGridViewRow In CType(okno, Form2).DGV.Rows
                          bazy.Add(r.Cells("DGV_Baz_NazwaBazy").Value)
                          licencje.Add(r.Cells("DGV_Check_Lic").Value)
                      Next
                      okno.Close()
                  End Sub)
        f.SS_Dolny.Items("Konfig").PerformClick()
        Assert.Equal({"ERPXL_Druga", "ERPXL_GarlaTo"}, bazy)
        Assert.Equal({zaznaczone, zaznaczone}, licencje)
    End Sub

    <Fact>
    Public Sub Zmiana_firmy_otwiera_pierwsza_baze()
        Dim f As Form1 = Nowy_Form1(999)
        ' With a licence, the company list holds one "name;database" entry per database, and the
        ' first entry is opened at once.
        Assert.Equal({"Druga;ERPXL_Druga", "GarlaTo;ERPXL_GarlaTo"}, f.ComboBox_Importuj_Do_Firmy.Items.Cast(Of String))
        Assert.Equal(0, f.ComboBox_Importuj_Do_Firmy.SelectedIndex)
        Assert.Equal("ERPXL_Druga", Connection_Baza.Database)
        Assert.EndsWith("baza: ERPXL_Druga", Log_Statusu().Last(Function(l) l <> ""))
        Wczytaj(f, "testy.xlsx")
        ' Switching company reconnects to the other database and leaves import disabled, even
        ' though a sheet was loaded.
        f.ComboBox_Importuj_Do_Firmy.SelectedIndex = 1
        Assert.Equal("ERPXL_GarlaTo", Connection_Baza.Database)
        Assert.False(f.Button_Zapisz.Enabled)
    End Sub

    <Fact>
    Public Sub Bez_klucza_program_jest_demo()
        ' With a licence key that cannot be read, the program stays in demo: Konfig is not added
        ' and the company list is disabled.
        Dim f As Form1 = Nowy_Form1(0, "Licencja_ERPXL_GarlaTo", "bez sensu")
        Assert.True(Sprawdz_Licencje_Bazy("ERPXL_GarlaTo", True))
        Assert.True(Sprawdz_Licencje_Bazy("ERPXL_Druga", True))
        Assert.Equal("DEMO", _Licencja_Wersja)
        Assert.True(f.demo)
        Assert.False(f.SS_Dolny.Items.ContainsKey("Konfig"))
        Assert.False(f.ComboBox_Importuj_Do_Firmy.Enabled)
    End Sub

    <Fact>
    Public Sub Przyciski_zmieniaja_wyglad_pod_myszka()
        Dim f As Form1 = Nowy_Form1(0)
        ' OnMouseEnter and OnMouseLeave are protected members of Control, so reflection calls them
        ' to raise the mouse events without a real pointer.
        Dim zdarzenie = Sub(nazwa As String) GetType(Control).GetMethod(nazwa, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f.Button_Wczytaj, {EventArgs.Empty})
        zdarzenie("OnMouseEnter")
        Assert.Equal(FlatStyle.Flat, f.Button_Wczytaj.FlatStyle)
        zdarzenie("OnMouseLeave")
        Assert.Equal(FlatStyle.Standard, f.Button_Wczytaj.FlatStyle)
    End Sub
End Class
