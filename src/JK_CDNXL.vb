' Imports invoice rows from _DataTable into a VAT register through the cdn_api session API.
' JK_XLDodajDoRejestruVAT logs in, then handles each row in turn. It finds the contractor by tax
' number in CDN.KntKarty or creates one, creates a document header, adds one VAT entry and closes
' the document, deleting it when a later step fails; it logs out at the end. The steps share
' module state: Sesja_XL from login, Wynik_XL with the last API code, IDDokumentu for the open
' document, and Kontrahent_Akronim, which the contractor step must set before the header is built.
' Dates become integer day counts through JK_Data2XL.
Imports cdn_api
Imports JK_Bibliotekax_4
Module JK_CDNXL

    ''' <summary>
    ''' Session handle filled by XLLogin and passed to every later call that takes a session; reset
    ''' to 0 before each login.
    ''' </summary>
    Public Sesja_XL As Long
    ''' <summary>
    ''' Code of the most recent API call; every wrapper overwrites it, so it must be read right
    ''' after the call it belongs to.
    ''' </summary>
    Public Wynik_XL As Long
    Public GidNumer_XL As Integer = 0
    Public GidFirma_XL As Integer = 0
    ''' <summary>
    ''' Id of the document being built; filled by XLNowyDokument and then used by the entry, closing
    ''' and deletion calls.
    ''' </summary>
    Public IDDokumentu As Long
    ''' <summary>
    ''' Version number written into every info structure this module sends.
    ''' </summary>
    Public Wersja_API_XL As Integer = 20210
    Public ElemInfo As New cdn_api.XLDokumentElemInfo_20210
    ''' <summary>
    ''' Input rows, one invoice each; the code reads columns #k1 to #k8 by name, so they must be
    ''' present before JK_XLDodajDoRejestruVAT runs.
    ''' </summary>
    Public _DataTable As New DataTable
    ''' <summary>
    ''' Appended to each document's description, so it should be set before the import.
    ''' </summary>
    Public FileName As String = ""
    ''' <summary>
    ''' Set for the current row by JK_XLOddajKontrahenta or JK_XLDodajKontrahenta and read when the
    ''' header is built.
    ''' </summary>
    Dim Kontrahent_Akronim As String = ""
    Dim Kontrahent_Nazwa1 As String = ""

    Public tbl_Faktury As New ArrayList
    Public liczba_faktur As Integer = 0
    ''' <summary>
    ''' When True, an existing contractor's credit fields are rewritten through the SQL modification
    ''' calls before the contractor is used.
    ''' </summary>
    Public UstawiajLimit As Boolean = False
    ''' <summary>
    ''' Reset to False by JK_XLDodajDokumentRejestruVAT for every document, so the correction
    ''' branches in the header and in dodaj_Poz are not taken once a header has been built.
    ''' </summary>
    Public _Czy_Korekta As Boolean = False
    ''' <summary>
    ''' Returns 0 in every case; results and errors go only to the status form. Nothing is imported
    ''' if login fails, and logout runs only after a successful login.
    ''' </summary>
    Public Function JK_XLDodajDoRejestruVAT() As Integer

        Dim _Zalogowano As Boolean = LogowanieAutomatyczne_XL()

        If _Zalogowano Then


            '-------------------------------------------------------------------------------------------------------------------------------

            '================================================================================

            For Each _Wiersz_DataTable As DataRow In _DataTable.Rows
                ' -1 until this row's document is made, so a failure does not touch an earlier one.
                Dim wynik As Integer = -1
                ' A row that throws (an empty amount, a date that does not parse) is reported and
                ' skipped, and its document deleted, so the other rows and the logout still run.
                Try

                    ' Must run before the header is built, because it sets Kontrahent_Akronim,
                    ' which the header takes as its contractor.
                    Dim IDKontrahenta As Integer = JK_XLOddajKontrahenta(_Wiersz_DataTable)
                    ' -1 comes from a failed creation, already reported, and skips the row.
                    If Not IDKontrahenta = -1 Then
                        Module_Form_Status.Form_Status_Dodaj_Opis("Wybrany kontrahent: " & Kontrahent_Akronim, False)
                        wynik = JK_XLDodajDokumentRejestruVAT(_Wiersz_DataTable)

                        ' wynik is the new GIDNumer or a negative API error. Entries, closing and
                        ' deletion all use IDDokumentu, not wynik.
                        If wynik > -1 Then
                            ' Entries go onto the header just made; a False result (an API
                            ' refusal) leads to deleting the document.
                            If JK_XLDodajPozycjeDokumentRejestruVAT(IDDokumentu, _Wiersz_DataTable) Then
                                If Not JK_XLZamknijDokumentRejestruVAT() Then  'czy udało sie zamknąć dokument....

                                    JK_XLKasujDokumentRejestruVAT(IDDokumentu)
                                End If
                            Else
                                JK_XLKasujDokumentRejestruVAT(IDDokumentu) 'kasowanie fatury jeśli bład dodawania elementów do dokum
                            End If
                        Else
                            ' The original API code, still held in Wynik_XL.
                            Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd: " & Wynik_XL.ToString, False)
                            JK_XLKasujDokumentRejestruVAT(IDDokumentu)  'kasowanie fatury jeśli bład dodawania dokumentu
                        End If

                    End If

                Catch ex As Exception
                    Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd: " & ex.Message, False)
                    If wynik > -1 Then JK_XLKasujDokumentRejestruVAT(IDDokumentu)
                End Try
            Next
            Wyloguj_XL()

        End If
        Return 0
    End Function
    Public Function JK_XLDodajDokumentRejestruVAT(pom_tab_TraNag_row As DataRow) As Integer

        Dim DokumentInfo As New XLDokumentNagInfo_20210
        With DokumentInfo

            .wersja = Wersja_API_XL
            .tryb = 2
            .GIDFirma = GidFirma_XL

            ' Register name comes from the stored setting, trimmed and upper-cased.
            .Rejestr = JK_Rejestry.Rejestr_Odczytaj("Rejestr VAT", False).Trim.ToUpper


            Dim _Czy_VAT As Boolean = True

            _Czy_Korekta = False
            ' With _Czy_Korekta forced to False and _Czy_VAT True, Typ is 2033, ZwrTyp 0 and
            ' Korekta 0; the other branches are reached only by changing these two locals.
            .Typ = IIf(Not _Czy_Korekta, IIf(_Czy_VAT, 2033, 1521), IIf(_Czy_VAT, 2041, 1529))
            .ZwrTyp = IIf(_Czy_Korekta, IIf(_Czy_VAT, 2041, 1529), 0)
            .Korekta = IIf(_Czy_Korekta, 1, 0)
            .Avista = 1
            .Akronim = Kontrahent_Akronim

            Dim data_zakupu As String = pom_tab_TraNag_row.Item("#K4").ToString
            ' "20" is inserted after the seventh character so a two-digit year becomes four
            ' digits, e.g. "12-MAR-24" becomes "12-MAR-2024". The string is then converted to Date
            ' implicitly under the current culture, and text that does not parse throws to the
            ' caller's Catch.
            data_zakupu = Mid(data_zakupu, 1, 7) & "20" & Mid(data_zakupu, 8)
            ' One day number serves as document, sale and VAT date, and its year and month set the
            ' VAT period.
            .data = JK_Data2XL(data_zakupu)
            .DataSpr = JK_Data2XL(data_zakupu)
            .DataVat = JK_Data2XL(data_zakupu)
            .RokVAT = Year(data_zakupu)
            .MiesiacVAT = Month(data_zakupu)

            Dim data_platnosci As String = pom_tab_TraNag_row.Item("#K8").ToString
            ' Payment due date from #K8, widened the same way as the purchase date.
            data_platnosci = Mid(data_platnosci, 1, 7) & "20" & Mid(data_platnosci, 8)
            .Termin = JK_Data2XL(data_platnosci)


            .Rozliczac = 1
            .Struktura = 1
            .NB = "N"
            ' Appending "" turns a DBNull cell into an empty string instead of throwing.
            .DokumentObcy = pom_tab_TraNag_row.Item("#k3") & ""


            ' Payment form code is passed as stored; the setting's label offers 20 or 10.
            .Forma = JK_Rejestry.Rejestr_Odczytaj("Forma płatności <20 - przelew / 10 - gotówka>", False)
            .Opis = "Dokument pochodzący z pliku: " & FileName

        End With

        Wynik_XL = cdn_api.cdn_api.XLNowyDokument(Sesja_XL, IDDokumentu, DokumentInfo)

        If (Wynik_XL <> 0) Then
            ' Made negative so the caller can tell a failure from a GIDNumer by its sign; a negative
            ' code such as -1 stays negative.
            Return -Math.Abs(Wynik_XL)
        Else
            Return DokumentInfo.GIDNumer
        End If


    End Function
    ''' <summary>
    ''' Closes the open document IDDokumentu with Tryb 1. Only code 0 returns True; listed codes get
    ''' a specific message, and any other non-zero code returns False without a message.
    ''' </summary>
    Public Function JK_XLZamknijDokumentRejestruVAT() As Boolean

        '------------------------------------------------------------------    

        Dim zamnkDokInfo As New XLZamkniecieDokumentuInfo_20210


        With zamnkDokInfo
            .Wersja = Wersja_API_XL
            .Tryb = 1
            .GidFirma = GidFirma_XL
        End With


        ' Unlike the overload below, GidNumer is not set in the info; the document is named only
        ' by IDDokumentu.
        Wynik_XL = cdn_api.cdn_api.XLZamknijDokument(IDDokumentu, zamnkDokInfo)


        Select Case Wynik_XL
            Case 0
                Module_Form_Status.Form_Status_Dodaj_Opis("Zapisano dokument.", False)
                Return True
            Case -1
                Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd: API nie zostało aktywowane bądź błąd wersji", False)
            Case 3
                Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd: Nie znaleziono nagłówka dokumentu", False)
            Case 4
                Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd: Dokument nie jest w buforze", False)
            Case 7
                Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd: Nie udało się zmodyfikować płatności", False)
            Case 16
                Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd: Dokument nie posiada kontrahenta", False)

            Case 106
                Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd: Wystąpił DeadLock (błąd DeadLock zgłaszany jest przez serwer bazy danych, gdy nie może zrealizować zleconego zadania, obsługa tego typu błędu polega najczęściej na ponownym wywołaniu procedury)", False)

            Case 114
                Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd: Nie można zatwierdzić dokumentu bez elementów", False)

            Case 115
                Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd: Niepełne dane kontrahenta", False)

            Case 116
                Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd: Przekroczono limit kredytu dla kontrahenta", False)

            Case 167
                Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd: Brak praw do zatwierdzania dokumentu", False)

            Case 3000
                Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd: Anulowanie dokumentu z podanymi datami jest niemożliwe, gdyż należą one do  zamkniętego okresu operacji handlowych.", False)

        End Select

        Return False

    End Function
    ''' <summary>
    ''' Removes a document by closing it with Tryb -1; the number goes both into the call and into
    ''' the info. A failure is only reported, so the calling loop carries on.
    ''' </summary>
    Public Sub JK_XLKasujDokumentRejestruVAT(GIDNumer As Integer)

        '------------------------------------------------------------------    
        Dim zamnkDokInfo As New XLZamkniecieDokumentuInfo_20210


        With zamnkDokInfo
            .Wersja = Wersja_API_XL
            .Tryb = -1
            .GidFirma = GidFirma_XL
            .GidNumer = GIDNumer
        End With

        Wynik_XL = cdn_api.cdn_api.XLZamknijDokument(GIDNumer, zamnkDokInfo)

        If Wynik_XL <> 0 Then
            Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd: " & Wynik_XL, False)
        Else
            Module_Form_Status.Form_Status_Dodaj_Opis("Skasowano błędny dokument.", False)
        End If

    End Sub
    ''' <summary>
    ''' Overload of the Boolean function above: closes the given number with Tryb 1 and reports the
    ''' code instead of returning it.
    ''' </summary>
    Public Sub JK_XLZamknijDokumentRejestruVAT(GIDNumer As Integer)


        Dim zamnkDokInfo As New XLZamkniecieDokumentuInfo_20210

        With zamnkDokInfo
            .Wersja = Wersja_API_XL
            .Tryb = 1
            .GidFirma = GidFirma_XL
            .GidNumer = GIDNumer
        End With

        Wynik_XL = cdn_api.cdn_api.XLZamknijDokument(GIDNumer, zamnkDokInfo)

        If Wynik_XL <> 0 Then
            Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd: " & Wynik_XL, False)
        Else
            Module_Form_Status.Form_Status_Dodaj_Opis("Skasowano błędny dokument.", False)
        End If

    End Sub
    Public Function JK_XLDodajPozycjeDokumentRejestruVAT(GIDNumer As Integer, pom_tab_TraNag_row As DataRow) As Boolean
        '-----------------------------------------------------------------------------------
        ' 1. XLDodajPozycje
        '-----------------------------------------------------------------------------------


        Dim data_zakupu As String = pom_tab_TraNag_row.Item("#K4").ToString
        ' Widened like the header's date, so the entry's declaration month and year match the
        ' header's VAT period.
        data_zakupu = Mid(data_zakupu, 1, 7) & "20" & Mid(data_zakupu, 8)


        ' The VAT value is the text of #k7 minus #k6, converted implicitly. Dots become commas
        ' so both parse as decimals under a comma-separator culture; an empty cell throws here.
        ' The description is always empty, so this caller only ever takes the VAT-entry path.
        Return dodaj_Poz(GIDNumer, pom_tab_TraNag_row.Item("#k6").ToString.Replace(".", ","), pom_tab_TraNag_row.Item("#k7").ToString.Replace(".", ",") - pom_tab_TraNag_row.Item("#k6").ToString.Replace(".", ","), "", data_zakupu)


    End Function

    ''' <summary>
    ''' Adds one entry to document GIDNumer: a VAT entry when _Opis is blank, otherwise an item line
    ''' priced at the absolute net value. Returns False only when the API call fails, after
    ''' reporting the code.
    ''' </summary>
    Private Function dodaj_Poz(GIDNumer As Integer, _Wartosc As Double, _Wartosc_VAT As Double, _Opis As String, _Data As DateTime) As Boolean
        Dim _Pozycja_OK As Boolean = True
        ' A zero net value adds nothing and still returns True, so the document goes on to
        ' closing with no entries.
        If _Wartosc <> 0 Then
            If _Opis.Trim = "" Then  'Gdy bez opisu
                Dim VatInfo As New XLVatInfo_20210
                With VatInfo
                    .Wersja = Wersja_API_XL
                    If _Wartosc_VAT <> 0 Then
                        ' Rate in hundredths of a percent, rounded to a whole percent: net 100 and
                        ' VAT 23 give 23 and so 2300; net 100 and VAT 8.04 give 800. Net and VAT
                        ' of the same sign give a positive rate, and _Wartosc is non-zero here, so
                        ' there is no division by zero.
                        .StawkaPod = 100 * Math.Round(_Wartosc_VAT * 100 / _Wartosc, 0, MidpointRounding.AwayFromZero)
                        .FlagaVat = 1
                    Else
                        ' Zero VAT gives rate 0 with the same flag as the taxed case.
                        .StawkaPod = 0
                        .FlagaVat = 1
                    End If
                    .Rozliczac = 1

                    ' The declaration period follows _Data, the widened purchase date.
                    .DeklMiesiac = Month(_Data)
                    .DeklRok = Year(_Data)

                    .FlagaNB = "N"
                    .Wartosc = _Wartosc
                    .WartoscVat = _Wartosc_VAT
                End With
                Wynik_XL = cdn_api.cdn_api.XLDodajVAT(GIDNumer, VatInfo)
            Else  'Gdy jest opis to zwykła pozycja
                ' Local that hides the module-level ElemInfo, so each call builds a fresh
                ' structure.
                Dim ElemInfo As New XLDokumentElemInfo_20210
                With ElemInfo
                    .Wersja = Wersja_API_XL
                    .TowarNazwa = _Opis
                    ' For corrections the line records an earlier quantity of 0 at the same price.
                    If _Czy_Korekta = True Then
                        .TypKorekty = 1
                        .IloscPrzed = 0
                        .CenaPrzed = Math.Abs(_Wartosc)
                    End If
                    .Ilosc = 1
                    .Cena = Math.Abs(_Wartosc)
                    If _Wartosc_VAT <> 0 Then
                        .StawkaPod = 100 * Math.Round(_Wartosc_VAT * 100 / _Wartosc, 0, MidpointRounding.AwayFromZero)
                        .FlagaVAT = 1
                    Else
                        .StawkaPod = 0
                        .FlagaVAT = 1

                    End If
                    .JmZ = "szt."
                    .TypJm = 1
                    .PrzeliczL = 1
                    .PrzeliczM = 1

                End With
                Wynik_XL = cdn_api.cdn_api.XLDodajPozycje(GIDNumer, ElemInfo)
            End If
            ' One check serves both branches, since each stores its code in Wynik_XL.
            If Not Wynik_XL = 0 Then
                Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd: " & Wynik_XL, False)
                _Pozycja_OK = False
            Else
            End If
        Else
        End If

        Return _Pozycja_OK

    End Function
    ''' <summary>
    ''' Opens the API session into Sesja_XL and returns True on code 0. Any exception, including one
    ''' from reading settings or the form, is reported and gives False.
    ''' </summary>
    Public Function LogowanieAutomatyczne_XL() As Boolean


        Dim wynik As Boolean = False

        Module_Form_Status.Form_Status_Dodaj_Opis("Rozpoczynam logowanie...", False)

        Try
            ' With _Licencja_WersjaNr above 0 the database name is the combo box text before the
            ' first ";", otherwise the stored Serwer_Baza value with "ERPXL_" removed. IIf
            ' evaluates both arguments, so both sources are read either way.
            Dim _Nazwa_Bazy As String = IIf(Module_JK_Licencja._Licencja_WersjaNr > 0, Form1.ComboBox_Importuj_Do_Firmy.Text.Split(";")(0), Replace(JK_Rejestry.Rejestr_Odczytaj("Serwer_Baza", False), "ERPXL_", ""))

            System.Environment.CurrentDirectory = JK_Rejestry.Rejestr_Odczytaj("Ścieżka do XL-a", False).Trim  'wymagane przez API
            My.Computer.FileSystem.CurrentDirectory = JK_Rejestry.Rejestr_Odczytaj("Ścieżka do XL-a", False).Trim  'wymagane przez API

            ' Cleared before login so no handle from an earlier session is passed in.
            Sesja_XL = 0
            Wynik_XL = 0

            Dim LoginInfo As New XLLoginInfo_20210

            LoginInfo.Wersja = Wersja_API_XL
            LoginInfo.ProgramID = My.Application.Info.AssemblyName
            LoginInfo.Baza = _Nazwa_Bazy
            LoginInfo.OpeIdent = JK_Rejestry.Rejestr_Odczytaj("Operator", False)
            LoginInfo.OpeHaslo = JK_Rejestry.Rejestr_Odczytaj("Hasło", False)
            LoginInfo.TrybWsadowy = 1 'musi byc =1 aby sie zalogowac

            Wynik_XL = cdn_api.cdn_api.XLLogin(LoginInfo, Sesja_XL)

            If Wynik_XL <> 0 Then
                Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd logowania: " & Wynik_XL, False)
                wynik = False
            Else
                Module_Form_Status.Form_Status_Dodaj_Opis("Logowanie do poprawne.", False)
                wynik = True
            End If
        Catch ex As Exception
            Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd logowania! " & vbCrLf & Wynik_XL & vbCrLf & ex.Message, False)
            wynik = False

        End Try


        Return wynik

    End Function
    ''' <summary>
    ''' Ends the session in Sesja_XL and returns the API code, 0 on success.
    ''' </summary>
    Public Function Wyloguj_XL() As Integer


        Wynik_XL = cdn_api.cdn_api.XLLogout(Sesja_XL)
        If Not Wynik_XL = 0 Then
            Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd wylogowywania: " & Wynik_XL, False)
        Else
            Module_Form_Status.Form_Status_Dodaj_Opis("Wylogowywano poprawnie.", False)

        End If

        Return Wynik_XL
    End Function
    ''' <summary>
    ''' Counts days with #12/28/1800# as 0. It builds the first of the date's month by adding years
    ''' and months to #1/1/2000#, counts the days to it and adds the day minus 1. The anchor itself
    ''' gives 0 and #1/1/2000# gives 72687.
    ''' </summary>
    Public Function JK_Data2XL(_Data As Date) As Integer
        Dim Rok As Integer = Year(_Data)
        Return DateDiff(DateInterval.Day, #12/28/1800#, DateAdd(DateInterval.Month, Month(_Data) - 1, DateAdd(DateInterval.Year, Rok - 2000, #1/1/2000#))) + _Data.Day - 1
    End Function

#Region "Kontrahent"
    ''' <summary>
    ''' Returns the contractor's GIDNumer for the tax number in #k1, creating the contractor when
    ''' there is no match; -1 comes only from the creation path. Kontrahent_Akronim and
    ''' Kontrahent_Nazwa1 are set on both paths.
    ''' </summary>
    Public Function JK_XLOddajKontrahenta(pom_tab_TraNag_row As DataRow) As Integer

        Dim _Nip As String = pom_tab_TraNag_row.Item("#k1").ToString.Replace(" ", "").Replace("-", "").Trim

        ' After spaces and dashes are removed, the first two characters are dropped unless they
        ' are numeric as a pair, e.g. "PL 123-456-78-90" becomes "1234567890". BRAK, in any letter
        ' case, is kept whole.
        If Not IsNumeric(Mid(_Nip, 1, 2)) And Not _Nip.ToUpper = "BRAK" Then
            _Nip = Mid(_Nip, 3)
        End If

        If IsNothing(_Nip) Then
            _Nip = ""
        End If
        ' A blank value or BRAK looks up the acronym JEDNORAZOWY; otherwise the query needs an
        ' exact Knt_Nip match, with single quotes doubled for the SQL literal. Only the first
        ' returned row is used.
        Dim _Tabela As DataTable = Tabela_Select("Knt_Akronim, Knt_Nazwa1, Knt_GIDNumer, Knt_GIDTyp", "CDN.KntKarty",
                                                 IIf(_Nip.ToUpper = "BRAK" Or _Nip.ToUpper = "", "Knt_Akronim = 'JEDNORAZOWY'", "Knt_Nip='" & _Nip.Replace("'", "''") & "'"), "", False, 0)
        If _Tabela.Rows.Count > 0 Then

            Kontrahent_Akronim = _Tabela.Rows(0).Item("Knt_Akronim")
            Kontrahent_Nazwa1 = _Tabela.Rows(0).Item("Knt_Nazwa1")

            Module_Form_Status.Form_Status_Dodaj_Opis("Kontrahent: [" & Kontrahent_Akronim & "] " & Kontrahent_Nazwa1, False)

            Dim modyfInfo As New XLModyfikacjaKntSQLInfo_20210

            modyfInfo.Wersja = Wersja_API_XL
            modyfInfo.GIDFirma = GidFirma_XL
            modyfInfo.GIDNumer = _Tabela.Rows(0).Item("Knt_GIDNumer")
            modyfInfo.GIDTyp = _Tabela.Rows(0).Item("Knt_GIDTyp")

            ' Each field change runs only when the previous one returned 0, and the contractor is
            ' closed whenever opening it succeeded.
            If UstawiajLimit = True Then
                If cdn_api.cdn_api.XLOtworzKontrahentaSQL(Sesja_XL, modyfInfo) = 0 Then

                    modyfInfo.NazwaPola = "LimitTerminowy"
                    modyfInfo.Wartosc = 0
                    Dim wynik As Integer = cdn_api.cdn_api.XLZmienPoleKntSQL(Sesja_XL, modyfInfo)

                    If wynik = 0 Then
                        modyfInfo.NazwaPola = "MaxLimitWart"
                        modyfInfo.Wartosc = "999999999"
                        wynik = cdn_api.cdn_api.XLZmienPoleKntSQL(Sesja_XL, modyfInfo)
                        If wynik = 0 Then
                            modyfInfo.NazwaPola = "MaxDniPoTerminie"
                            modyfInfo.Wartosc = 999
                            wynik = cdn_api.cdn_api.XLZmienPoleKntSQL(Sesja_XL, modyfInfo)
                            If wynik = 0 Then
                                oo()
                            Else
                                oo()
                            End If

                        Else
                            oo()

                        End If


                    Else
                        oo()
                    End If


                    wynik = cdn_api.cdn_api.XLZamknijKontrahentaSQL(Sesja_XL, modyfInfo)
                    oo()
                End If


            End If
            Return _Tabela.Rows(0).Item("Knt_GIDNumer")
        End If

        Return JK_XLDodajKontrahenta(pom_tab_TraNag_row)

    End Function
    ''' <summary>
    ''' Creates a contractor from the row with Tryb 3 and returns the id XLNowyKontrahent writes to
    ''' ID_Kontrahenta. An API refusal is reported and gives -1; an exception gives -1 with no
    ''' message.
    ''' </summary>
    Public Function JK_XLDodajKontrahenta(pom_tab_TraNag_row As DataRow) As Integer

        ' Default result, returned if any step throws or the API refuses the contractor.
        JK_XLDodajKontrahenta = -1

        Try
            Dim ID_Kontrahenta As Integer = 0
            Dim ObjInfo As New cdn_api.XLKontrahentInfo_20210


            With ObjInfo
                .Wersja = Wersja_API_XL
                .Tryb = 3

                Dim _Nip As String = pom_tab_TraNag_row.Item("#k1").ToString.Replace(" ", "").Replace("-", "").Trim

                If Not IsNumeric(Mid(_Nip, 1, 2)) And Not _Nip.ToUpper = "BRAK" Then
                    _Nip = Mid(_Nip, 3)
                End If

                If _Nip.ToUpper = "BRAK" Then
                    .NipE = ""
                    .Akronim = "JEDNORAZOWY"
                Else
                    .NipE = _Nip.Trim
                    .Akronim = .NipE
                End If
                Kontrahent_Akronim = .Akronim


                ' Same credit values that the UstawiajLimit path writes to existing contractors.
                .LimitTerminowy = 0
                .MaxLimitWart = "999999999"
                .MaxDniPoTerminie = 999

                ' #k2 is cut into three 50-character parts, characters 1-50, 51-100 and 101-150;
                ' anything beyond is dropped.
                .Nazwa1 = Mid("" & pom_tab_TraNag_row.Item("#k2"), 1, 50)
                Kontrahent_Nazwa1 = .Nazwa1

                .Nazwa2 = Mid("" & pom_tab_TraNag_row.Item("#k2"), 51, 50)
                .Nazwa3 = Mid("" & pom_tab_TraNag_row.Item("#k2"), 101, 50)

                ' The address is parsed only when Form1.k5 and the row's #k5 are both non-blank;
                ' otherwise all three fields become brak.
                If Not Form1.k5.Trim = "" Then
                    If Not JK_Null(pom_tab_TraNag_row.Item("#k5"), "").ToString.Trim = "" Then
                        Try

                            ' Read as "code city, street": the first six characters before the
                            ' first comma are the postal code, the rest of that part is the city,
                            ' and the text between the first and second comma is the street.
                            ' "12-345 X, Y" gives "12-345", "X" and "Y".
                            .KodP = Mid((JK_Null(pom_tab_TraNag_row.Item("#k5"), "")).ToString.Split(",")(0).Trim, 1, 6).Trim


                            .Miasto = (JK_Null(pom_tab_TraNag_row.Item("#k5"), "")).ToString.Split(",")(0).Trim.Replace(.KodP, "").Trim

                            If InStr(JK_Null(pom_tab_TraNag_row.Item("#k5"), "").ToString, ",") > 0 Then

                                .Ulica = (JK_Null(pom_tab_TraNag_row.Item("#k5"), "")).ToString.Split(",")(1).Trim
                            Else
                                .Ulica = ""
                            End If


                        Catch ex As Exception
                            ' If parsing throws, the whole text goes into Ulica and the contractor
                            ' is still created.
                            .Ulica = JK_Null(pom_tab_TraNag_row.Item("#k5"), "").ToString.Trim
                            Module_Form_Status.Form_Status_Dodaj_Opis("#C    Błąd: Błędny adres: " & JK_Null(pom_tab_TraNag_row.Item("#k5"), ""), False)

                        End Try
                    Else
                        .KodP = "brak"
                        .Miasto = "brak"
                        .Ulica = "brak"
                    End If
                Else
                    .KodP = "brak"
                    .Miasto = "brak"
                    .Ulica = "brak"
                End If


            End With
            Wynik_XL = cdn_api.cdn_api.XLNowyKontrahent(Sesja_XL, ID_Kontrahenta, ObjInfo)
            If Wynik_XL <> 0 Then
                Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd dodawania kontrahenta: " & Wynik_XL, False)
                Return -1
            End If
            Module_Form_Status.Form_Status_Dodaj_Opis("#PDodano kontrahenta: [" & ObjInfo.Akronim & "] " & ObjInfo.Nazwa1, False)
            Return ID_Kontrahenta

        Catch ex As Exception
            Return -1
        End Try
    End Function
#End Region


End Module
