' The rules that the jobs rest on, related cases grouped.
Public Class Testy_Regul
    ' A sheet row as Form1 loads it, columns #K1..#K8.
    Private Function Wiersz(ParamArray wartosci() As Object) As DataRow
        Dim tabela As New DataTable
        For i As Integer = 1 To wartosci.Length
            tabela.Columns.Add("#K" & i)
        Next
        Return tabela.Rows.Add(wartosci)
    End Function

    <Fact>
    Public Sub Data_XL_liczy_dni_od_28_grudnia_1800()
        Assert.Equal(0, JK_CDNXL.JK_Data2XL(#12/28/1800#))
        Assert.Equal(1, JK_CDNXL.JK_Data2XL(#12/29/1800#))
        Assert.Equal(80431, JK_CDNXL.JK_Data2XL(#3/15/2021#))
    End Sub

    ' A two-letter prefix is dropped; an empty NIP or BRAK takes JEDNORAZOWY.
    <Fact>
    Public Sub Kontrahent_po_NIP()
        Nowy_Form1(0)
        Assert.Equal(2, JK_CDNXL.JK_XLOddajKontrahenta(Wiersz("PL 123-456-78-90")))
        Assert.Equal(1, JK_CDNXL.JK_XLOddajKontrahenta(Wiersz("brak")))
        Assert.Equal(1, JK_CDNXL.JK_XLOddajKontrahenta(Wiersz(DBNull.Value)))
        Assert.Empty(Log_API().Where(Function(l) l.StartsWith("XLNowyKontrahent")))
    End Sub

    ' "code city, street"; without a comma no street; a cell that fails to parse goes whole to the street.
    <Fact>
    Public Sub Adres_nowego_kontrahenta()
        Nowy_Form1(0, "Nazwa kolumny [Adres]", "adres")
        For Each adres As String In {"00-950 Warszawa, ul. Długa 5", "31-001 Kraków", ", ul. Krótka 1"}
            JK_CDNXL.JK_XLDodajKontrahenta(Wiersz("1111111111", "Nowy", "FV", "", adres))
        Next
        Dim nowi() As String = Log_API()
        Assert.EndsWith("KodP=00-950 Miasto=Warszawa Ulica=ul. Długa 5 LimitTerminowy=0 MaxLimitWart=999999999 MaxDniPoTerminie=999", nowi(0))
        Assert.Contains("KodP=31-001 Miasto=Kraków Ulica= ", nowi(1))
        Assert.Contains("Ulica=, ul. Krótka 1 ", nowi(2))
        Assert.Contains("    Błąd: Błędny adres: , ul. Krótka 1", Log_Statusu())
    End Sub

    ' The rate is VAT/net in whole percent × 100; a zero net adds no entry.
    <Fact>
    Public Sub Stawka_VAT()
        Nowy_Form1(0)
        For Each brutto As String In {"123", "108.4", "122.5", "0"}
            Assert.True(JK_CDNXL.JK_XLDodajPozycjeDokumentRejestruVAT(1, Wiersz("", "", "", "15-mar-21", "", If(brutto = "0", "0", "100"), brutto)))
        Next
        Assert.Equal({"StawkaPod=2300", "StawkaPod=800", "StawkaPod=2300"}, Log_API().Select(Function(l) l.Split(" "c)(3)))
    End Sub

    ' Without a session the API refuses the contractor (-1) and the document (a negative code).
    <Fact>
    Public Sub Odmowa_API_nie_jest_sukcesem()
        Nowy_Form1(0)
        JK_CDNXL.Sesja_XL = 0
        Assert.Equal(-1, JK_CDNXL.JK_XLDodajKontrahenta(Wiersz("1111111111", "Nowy")))
        Assert.Equal(-1, JK_CDNXL.JK_XLDodajDokumentRejestruVAT(Wiersz("", "", "", "15-mar-21", "", "100", "123", "29-mar-21")))
    End Sub

    <Fact>
    Public Sub Ustawienie_domyslne_zapisane_i_nieznane()
        Nowy_Form1(0, "Rejestr VAT", "ZAK")
        Assert.Equal("Arkusz1", Rejestr_Odczytaj("Nazwa arkusza", False))
        Assert.Equal("ZAK", Rejestr_Odczytaj("Rejestr VAT", False))
        Assert.Equal("", Rejestr_Odczytaj("Nieznane", False))
    End Sub

    <Fact>
    Public Sub Szyfrowanie_w_obie_strony()
        Dim szyfr As String = JK_Kr("Tajne hasło", True, "")
        Assert.NotEqual("Tajne hasło", szyfr)
        Assert.Equal("Tajne hasło", JK_Kr(szyfr, False, ""))
        Assert.NotEqual("Tajne hasło", JK_Kr(szyfr, False, "inny klucz"))
        Assert.Equal("", JK_Kr("", False, ""))
    End Sub

    <Fact>
    Public Sub Blad_zapytania_daje_pusta_tabele()
        Nowy_Form1(0)
        _Bledy_Do_Komunikatu = False
        Try
            Assert.Equal(0, Tabela_Select("Brak_Kolumny", "CDN.Firma", "", "", False, 0).Rows.Count)
            Assert.Contains("no such column", Log_Statusu().Last(Function(l) l <> ""))
            Assert.Equal(2, Tabela_Select("Baz_Nazwa", "CDN.Bazy", "(Baz_Nieaktywna = 0)", "", True, 0).Rows.Count)
        Finally
            _Bledy_Do_Komunikatu = True
        End Try
    End Sub
End Class
