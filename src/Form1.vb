' Main window that reads rows from an Excel worksheet and passes them to
' JK_CDNXL.JK_XLDodajDoRejestruVAT for import into a database listed in CDN.Bazy. The constructor
' sets default settings, checks the server connection and copies the company's identifiers into
' JK_CDNXL. Load reads the configured column names into k1..k8 and fills the database list
' according to _Licencja_WersjaNr. Choosing a database reopens Connection_Baza, and Wczytaj_PLIK
' fills JK_CDNXL._DataTable. The import button is enabled only after a file loads, and choosing
' another database disables it again, so the file must then be loaded again.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports JK_Bibliotekax_4


Public Class Form1
    Public GenerujDokumenty_BLAD As Boolean = False
    Public Form_Status As JK_Bibliotekax_4.JK_Form_Status = Nothing
    Public JK_Progres As New JK_Bibliotekax_4.JK_Progress
    ''' <summary>
    ''' Column headers read in Load; Wczytaj_PLIK selects each non-blank one under the fixed alias
    ''' #K1..#K8, so later code sees the same column names whatever the sheet calls them.
    ''' </summary>
    Public k1, k2, k3, k4, k5, k6, k7, k8 As String
    ''' <summary>
    ''' Starts True and is replaced in Load by _Czy_Wersja_Demo; while True the Excel query reads
    ''' only the first 10 rows.
    ''' </summary>
    Public demo As Boolean = True
    Public _load As Boolean = True
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        DGV_Par_Dodatkowe = New ArrayList
        ' Each entry pairs a setting name with its default value; the names are the same keys that
        ' JK_Rejestry.Rejestr_Odczytaj reads later in this form, such as "Nazwa arkusza".
        DGV_Par_Dodatkowe.Add(New String() {"Operator", "Admin"})
        DGV_Par_Dodatkowe.Add(New String() {"Hasło", ""})
        DGV_Par_Dodatkowe.Add(New String() {"Ścieżka do XL-a", "C:\Program Files (x86)\Comarch ERP XL 2017.0\"})
        DGV_Par_Dodatkowe.Add(New String() {"Nazwa firmy", "GarlaTo"})
        DGV_Par_Dodatkowe.Add(New String() {"Podaj NIP dla którego należy użyć kontrahenta !NIEOKREŚLONY!", "9999999991"})
        DGV_Par_Dodatkowe.Add(New String() {"Typ kodowania adresu", "-1"})
        DGV_Par_Dodatkowe.Add(New String() {"Rejestr VAT", "SPR"})
        DGV_Par_Dodatkowe.Add(New String() {"Czy ustawiać limit kontrahenta <Tak/Nie>", "Tak"})
        DGV_Par_Dodatkowe.Add(New String() {"Forma płatności <20 - przelew / 10 - gotówka>", "10"})
        DGV_Par_Dodatkowe.Add(New String() {"Nazwa arkusza", "Arkusz1"})
        DGV_Par_Dodatkowe.Add(New String() {"Nazwa kolumny [NIP]", "NIP"})
        DGV_Par_Dodatkowe.Add(New String() {"Nazwa kolumny [Nazwa]", "Nazwa"})
        DGV_Par_Dodatkowe.Add(New String() {"Nazwa kolumny [Dokument]", "numer"})
        DGV_Par_Dodatkowe.Add(New String() {"Nazwa kolumny [Data wystawienia]", "data_wystaw"})
        DGV_Par_Dodatkowe.Add(New String() {"Nazwa kolumny [Adres]", ""})
        DGV_Par_Dodatkowe.Add(New String() {"Nazwa kolumny [Netto]", "netto"})
        DGV_Par_Dodatkowe.Add(New String() {"Nazwa kolumny [Brutto]", "brutto"})
        DGV_Par_Dodatkowe.Add(New String() {"Nazwa kolumny [Termin]", "termin"})


        JK_Dodaj_Handler_MouseEnter_Leave(Me)

        _Wspolpraca_Z_Optima = False
        _Wspolpraca_Z_Subiekt = False
        _Bledy_Do_Logu = True
        _Bledy_Do_Komunikatu = True
        _Bledy_Do_Statusu = True

        Ustal_Connection(Me, "KB;KP", True)

        ' When Tag is False after Ustal_Connection, End stops the whole application before any
        ' company query runs.
        If Me.Tag = False Then End

        ' Takes one CDN.Firma row whose Frm_Nazwa1 equals the configured company name; if several
        ' match, ordering by Frm_GidNumer DESC makes the highest number win. The name is passed as
        ' a parameter, not joined into the SQL.
        Dim DataTable_Firmy As DataTable = Tabela_Select(" top(1) Frm_GidFirma, Frm_GidNumer, Frm_NIP", "CDN.Firma", "(Frm_Nazwa1 = @Nazwa_Firmy)", " Frm_GidNumer DESC", False, 0, New SqlClient.SqlParameter("@Nazwa_Firmy", JK_Rejestry.Rejestr_Odczytaj("Nazwa firmy", False)))
        If DataTable_Firmy.Rows.Count > 0 Then
            ' Hyphens and spaces are removed before the NIP is stored, so "12-34 56" is saved as
            ' "123456".
            JK_Rejestry.Rejestr_Zapisz("NIP", Replace(Replace(DataTable_Firmy.Rows(0).Item("Frm_NIP"), "-", ""), " ", ""), False)
            JK_CDNXL.GidNumer_XL = DataTable_Firmy.Rows(0).Item("Frm_GidNumer")
            JK_CDNXL.GidFirma_XL = DataTable_Firmy.Rows(0).Item("Frm_GidFirma")
        End If
    End Sub

    Private Sub Form1_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        SS_Dolny.Visible = True
        SS_Gorny.Visible = True
        TSL_Status.TextAlign = ContentAlignment.MiddleLeft
        demo = _Czy_Wersja_Demo
        JK_Rejestry.Rejestr_Zapisz("Parametry2", JK_Kr(JK_Kr(Now.ToString & 12345, True, ""), True, ""), False)
        Me.Text = "Import VAT XL [" & _Licencja_Wersja & " ver." & My.Application.Info.Version.ToString & "]"

        k1 = JK_Rejestry.Rejestr_Odczytaj("Nazwa kolumny [NIP]", False)
        k2 = JK_Rejestry.Rejestr_Odczytaj("Nazwa kolumny [Nazwa]", False)
        k3 = JK_Rejestry.Rejestr_Odczytaj("Nazwa kolumny [Dokument]", False)
        k4 = JK_Rejestry.Rejestr_Odczytaj("Nazwa kolumny [Data wystawienia]", False)
        k5 = JK_Rejestry.Rejestr_Odczytaj("Nazwa kolumny [Adres]", False)
        k6 = JK_Rejestry.Rejestr_Odczytaj("Nazwa kolumny [Netto]", False)
        k7 = JK_Rejestry.Rejestr_Odczytaj("Nazwa kolumny [Brutto]", False)
        k8 = JK_Rejestry.Rejestr_Odczytaj("Nazwa kolumny [Termin]", False)
        ' Values above 1 enable choosing a database; at 1 or below the list stays disabled and
        ' empty, and no connection to a chosen database is opened here.
        If _Licencja_WersjaNr > 1 Then ComboBox_Importuj_Do_Firmy.Enabled = True Else ComboBox_Importuj_Do_Firmy.Enabled = False

        If _Licencja_WersjaNr > 1 Then
            SS_Dolny.Items.Add("", My.Resources.Resources.KONFIGURACJA_16x16, AddressOf Konfiguracja_Call).Name = "Konfig"
        End If

        ' Tiers between 2 and 998 cap the list: with _Licencja_WersjaNr = 3, adding stops after
        ' the third database for which Sprawdz_Licencje_Bazy returned False.
        If _Licencja_WersjaNr > 1 And _Licencja_WersjaNr < 999 Then
            JK_Progres_Pokaz_Center_Form(Me, JK_Progres)
            Dim DT_Bazy As DataTable = Tabela_Select("Baz_Nazwa, Baz_NazwaBazy", "CDN.Bazy", "(Baz_Nieaktywna = 0)", "Baz_Nazwa", True, 0)
            ' DoEvents lets the window and progress display repaint while the database rows are
            ' processed on the UI thread.
            My.Application.DoEvents()
            Dim COUNT As Integer = 0
            For Each r As DataRow In DT_Bazy.Rows
                My.Application.DoEvents()
                If Sprawdz_Licencje_Bazy(r.Item("Baz_NazwaBazy"), True) = False Then
                    My.Application.DoEvents()
                    COUNT += 1
                    ' Items are stored as "Baz_Nazwa;Baz_NazwaBazy"; the selection handler splits
                    ' on ";" and uses the second part as the catalog name.
                    ComboBox_Importuj_Do_Firmy.Items.Add(r.Item("Baz_Nazwa") & ";" & r.Item("Baz_NazwaBazy"))

                    If COUNT >= _Licencja_WersjaNr Then Exit For
                End If
            Next r
            My.Application.DoEvents()
            Sprawdz_Licencje_Bazy(_Serwer_Baza, True)
            My.Application.DoEvents()
            ' Setting SelectedIndex raises SelectedIndexChanged, which opens Connection_Baza for
            ' the first listed database.
            If ComboBox_Importuj_Do_Firmy.Items.Count > 0 Then ComboBox_Importuj_Do_Firmy.SelectedIndex = 0
            JK_Progres_Ukryj(JK_Progres)
        End If

        ' At 999 every active database is listed, with no count limit and no per-database check.
        If _Licencja_WersjaNr = 999 Then
            JK_Progres_Pokaz_Center_Form(Me, JK_Progres)
            My.Application.DoEvents()
            Dim DT_Bazy As DataTable = Tabela_Select("Baz_Nazwa, Baz_NazwaBazy", "CDN.Bazy", "(Baz_Nieaktywna = 0)", "Baz_Nazwa", True, 0)
            For Each r As DataRow In DT_Bazy.Rows
                My.Application.DoEvents()
                ComboBox_Importuj_Do_Firmy.Items.Add(r.Item("Baz_Nazwa") & ";" & r.Item("Baz_NazwaBazy"))
                My.Application.DoEvents()
            Next r
            ' As above, the first database is selected, which opens its connection.
            If ComboBox_Importuj_Do_Firmy.Items.Count > 0 Then ComboBox_Importuj_Do_Firmy.SelectedIndex = 0
            JK_Progres_Ukryj(JK_Progres)
        End If
        My.Application.DoEvents()
        _load = False

        TSL_Status.Visible = True
        TSL_Status.Text = ""

        ' The setting matches after trimming and upper-casing, so "tak", " Tak " and "TAK" all
        ' turn the limit on; any other text turns it off.
        JK_CDNXL.UstawiajLimit = If(JK_Rejestry.Rejestr_Odczytaj("Czy ustawiać limit kontrahenta <Tak/Nie>", False).Trim.ToUpper = "TAK", True, False)

    End Sub

    Sub Konfiguracja_Call()
        Dim frm As New Form2
        frm.ShowDialog(Me)
    End Sub

    Private Sub Button_Wczytaj_Click(sender As System.Object, e As System.EventArgs) Handles Button_Wczytaj.Click
        Wczytaj_PLIK()
    End Sub

    ''' <summary>
    ''' Imports from JK_CDNXL._DataTable; the button is enabled only after Wczytaj_PLIK has filled
    ''' that table without error.
    ''' </summary>
    Private Sub Button_Zapisz_Click(sender As System.Object, e As System.EventArgs) Handles Button_Zapisz.Click
        JK_CDNXL.JK_XLDodajDoRejestruVAT()

    End Sub

    Private Sub Zapisz_XLS()

    End Sub

    ''' <summary>
    ''' Runs at every selection, including the one Load makes, and points Connection_Baza and the
    ''' shared command at the chosen catalog.
    ''' </summary>
    Private Sub ComboBox_Bazy_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ComboBox_Importuj_Do_Firmy.SelectedIndexChanged
        If _Licencja_WersjaNr > 1 Then

            Dim wartosc As String = ComboBox_Importuj_Do_Firmy.Text
            Dim dane() As String = wartosc.Split(";")  'dane(1) = nazwa bazy

            ' The catalog comes from the part after ";", and credentials are included only when
            ' integrated security is off.
            Dim Connection_String_Baza As String = "Data Source=" & _Serwer &
                                                       ";Initial Catalog=" & dane(1) & ";" &
                                                       IIf(_Serwer_Integrated_Security, "Integrated Security=True", "user id=" & _Serwer_User & ";password=" & _Serwer_Haslo).ToString
            ' Errors from closing are swallowed, so the first call works even if Connection_Baza
            ' has never been opened or is Nothing.
            Try
                Connection_Baza.Close()
            Catch ex As Exception
            End Try

            Connection_Baza = New System.Data.SqlClient.SqlConnection(Connection_String_Baza)
            Connection_Baza.Open()
            Tabela_WykonajPolecenie_Baza_Command = New System.Data.SqlClient.SqlCommand
            Tabela_WykonajPolecenie_Baza_Command.Connection = Connection_Baza
            ' Commands sent through this shared object fail after 15 seconds without a result.
            Tabela_WykonajPolecenie_Baza_Command.CommandTimeout = 15
            Tabela_WykonajPolecenie_Baza_Command.CommandType = CommandType.Text
            Tabeal_STAT()
        End If
        ' Data loaded for the previous database cannot be imported into the new one until the file
        ' is read again.
        Button_Zapisz.Enabled = False
    End Sub

    Private Sub Wczytaj_XLS()

    End Sub

    Private Sub Wczytaj_PLIK()
        Button_Zapisz.Text = "Rozpocznij import"
        JK_CDNXL._DataTable = New DataTable
        Button_Zapisz.Enabled = False
        OpenFileDialog1.Filter = "Excel 2007|*.xlsx|Excel 97-2003|*.xls"
        OpenFileDialog1.FileName = "*.xlsx"
        OpenFileDialog1.ShowDialog()
        Refresh()
        Dim x As String
        ' A cancelled dialog leaves the preset pattern in FileName, so nothing is read and the
        ' previous state stays cleared.
        If OpenFileDialog1.FileName <> "*.xls" And OpenFileDialog1.FileName <> "*.xlsx" Then
            JK_Progres_Pokaz_Center_Form(Me, JK_Progres)
            Try
                JK_CDNXL.FileName = OpenFileDialog1.FileName
                JK_CDNXL._DataTable = New DataTable
                ' HDR=Yes makes the first sheet row supply the column names used in the query, and
                ' IMEX=1 makes the ACE provider read mixed-type columns as text.
                Dim sCon As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & OpenFileDialog1.FileName & ";Extended Properties=""Excel 12.0;HDR=Yes;IMEX=1"";"

                Dim xfields As String = ""
                ' Blank column settings are skipped, so their #K alias is missing from the table;
                ' if all eight are blank the SELECT has no fields, the query fails and the Catch
                ' shows the message.
                If k1.Trim <> "" Then xfields = JK_Czy_Puste(xfields, " , ", True) & " [" & k1 & "] as [#K1]"
                If k2.Trim <> "" Then xfields = JK_Czy_Puste(xfields, " , ", True) & " [" & k2 & "] as [#K2]"
                If k3.Trim <> "" Then xfields = JK_Czy_Puste(xfields, " , ", True) & " [" & k3 & "] as [#K3]"
                If k4.Trim <> "" Then xfields = JK_Czy_Puste(xfields, " , ", True) & " [" & k4 & "] as [#K4]"
                If k5.Trim <> "" Then xfields = JK_Czy_Puste(xfields, " , ", True) & " [" & k5 & "] as [#K5]"
                If k6.Trim <> "" Then xfields = JK_Czy_Puste(xfields, " , ", True) & " [" & k6 & "] as [#K6]"
                If k7.Trim <> "" Then xfields = JK_Czy_Puste(xfields, " , ", True) & " [" & k7 & "] as [#K7]"
                If k8.Trim <> "" Then xfields = JK_Czy_Puste(xfields, " , ", True) & " [" & k8 & "] as [#K8]"
                ' With sheet name "Arkusz1" and demo on, the query reads SELECT TOP 10 ... FROM
                ' [Arkusz1$]; the "$" suffix addresses the worksheet.
                x = "SELECT " & IIf(demo = True, " TOP  10 ", "") & xfields & "    FROM [" & JK_Rejestry.Rejestr_Odczytaj("Nazwa arkusza", False).Trim & "$] "
                ' Using closes the connection, and with it the file, also when the fill throws.
                Using oConE As New OleDbConnection(sCon)
                    oConE.Open()
                    Dim oCmdSelect As New OleDbCommand(x, oConE)
                    Dim oDA As New OleDbDataAdapter(oCmdSelect)
                    oDA.Fill(JK_CDNXL._DataTable)
                    oDA.Dispose()
                    oCmdSelect.Dispose()
                End Using
                oo()
                ' The row count shown on the button includes the demo limit, so it is at most 10
                ' in demo mode.
                Button_Zapisz.Text = "Rozpocznij import, liczba pozycji dokumentów: " & JK_CDNXL._DataTable.Rows.Count
                Button_Zapisz.Refresh()
                Button_Zapisz.Enabled = True
                My.Application.DoEvents()

            Catch ex As Exception
                JK_Progres_Ukryj(JK_Progres)
                JK_Komunikat(_Tlo.Bialy, _Ikona.Critical, "Błąd", ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak)
                Button_Zapisz.Text = "Rozpocznij import"
            End Try
            JK_Progres_Ukryj(JK_Progres)

        End If

    End Sub

    ''' <summary>
    ''' The full text goes to the status form, while the status bar drops a leading "#C" or "#P", so
    ''' "#CZapisano" appears there as "Zapisano".
    ''' </summary>
    Sub dodajopis(ByVal opis As String)
        Form_Status_Dodaj_Opis(opis, False)
        If Mid(opis, 1, 2) = "#C" Or Mid(opis, 1, 2) = "#P" Then opis = Mid(opis, 3)

        TSL_Status.Text = opis

    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(sender As System.Object, e As System.EventArgs)
        Button_Zapisz.Enabled = False
    End Sub

End Class
