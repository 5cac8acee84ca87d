' STAND-IN for the XL ERP's API (cdn_api), a host program that is not rebuilt here. It holds only
' the calls and fields that JK_CDNXL uses, appends each call with the fields it got to cdn_api.log
' in the current directory, and keeps no rule of the ERP beyond the few below.
Imports System.IO

Public Class cdn_api
    Private Shared _Licznik As Integer = 0
    ' The open documents and how many VAT entries and lines each has.
    Private Shared _Dokumenty As New Dictionary(Of Integer, Integer)
    ' The sessions opened by XLLogin and not yet closed; a call in any other answers -1.
    Private Shared _Sesje As New HashSet(Of Integer)

    Private Shared Sub Loguj(nazwa As String, ParamArray dane() As Object)
        Dim linia As String = nazwa
        For Each d As Object In dane
            If d Is Nothing OrElse d.GetType.IsPrimitive Then
                linia &= " " & Convert.ToString(d)
            Else
                For Each f As Reflection.FieldInfo In d.GetType.GetFields
                    linia &= " " & f.Name & "=" & Convert.ToString(f.GetValue(d))
                Next
            End If
        Next
        File.AppendAllText("cdn_api.log", linia & Environment.NewLine)
    End Sub

    Public Shared Function XLLogin(info As XLLoginInfo_20210, ByRef sesja As Integer) As Integer
        Loguj("XLLogin", info)
        If info.Wersja <> 20210 Then Return -1
        If String.IsNullOrEmpty(info.OpeIdent) Then Return 1
        _Licznik += 1
        sesja = _Licznik
        _Sesje.Add(sesja)
        Return 0
    End Function

    Public Shared Function XLLogout(sesja As Integer) As Integer
        Loguj("XLLogout", sesja)
        Return If(_Sesje.Remove(sesja), 0, -1)
    End Function

    Public Shared Function XLNowyKontrahent(sesja As Integer, ByRef id As Integer, info As XLKontrahentInfo_20210) As Integer
        Loguj("XLNowyKontrahent", sesja, info)
        If Not _Sesje.Contains(sesja) Then Return -1
        _Licznik += 1
        id = _Licznik
        Return 0
    End Function

    Public Shared Function XLOtworzKontrahentaSQL(sesja As Integer, info As XLModyfikacjaKntSQLInfo_20210) As Integer
        Loguj("XLOtworzKontrahentaSQL", sesja, info)
        Return 0
    End Function

    Public Shared Function XLZmienPoleKntSQL(sesja As Integer, info As XLModyfikacjaKntSQLInfo_20210) As Integer
        Loguj("XLZmienPoleKntSQL", sesja, info)
        Return 0
    End Function

    Public Shared Function XLZamknijKontrahentaSQL(sesja As Integer, info As XLModyfikacjaKntSQLInfo_20210) As Integer
        Loguj("XLZamknijKontrahentaSQL", sesja, info)
        Return 0
    End Function

    Public Shared Function XLNowyDokument(sesja As Integer, ByRef id As Integer, info As XLDokumentNagInfo_20210) As Integer
        Loguj("XLNowyDokument", sesja, info)
        If Not _Sesje.Contains(sesja) Then Return -1
        _Licznik += 1
        id = _Licznik
        info.GIDNumer = id
        _Dokumenty(id) = 0
        Return 0
    End Function

    Public Shared Function XLDodajVAT(id As Integer, info As XLVatInfo_20210) As Integer
        Loguj("XLDodajVAT", id, info)
        If _Dokumenty.ContainsKey(id) Then _Dokumenty(id) += 1
        Return 0
    End Function

    Public Shared Function XLDodajPozycje(id As Integer, info As XLDokumentElemInfo_20210) As Integer
        Loguj("XLDodajPozycje", id, info)
        If _Dokumenty.ContainsKey(id) Then _Dokumenty(id) += 1
        Return 0
    End Function

    ' Tryb 1 closes the document, -1 deletes it.
    Public Shared Function XLZamknijDokument(id As Integer, info As XLZamkniecieDokumentuInfo_20210) As Integer
        Loguj("XLZamknijDokument", id, info)
        If Not _Dokumenty.ContainsKey(id) Then Return 3
        If info.Tryb = 1 And _Dokumenty(id) = 0 Then Return 114
        _Dokumenty.Remove(id)
        Return 0
    End Function
End Class

Public Class XLLoginInfo_20210
    Public Wersja As Integer
    Public ProgramID As String
    Public Baza As String
    Public OpeIdent As String
    Public OpeHaslo As String
    Public TrybWsadowy As Integer
End Class

Public Class XLKontrahentInfo_20210
    Public Wersja As Integer
    Public Tryb As Integer
    Public Akronim As String
    Public NipE As String
    Public Nazwa1 As String
    Public Nazwa2 As String
    Public Nazwa3 As String
    Public KodP As String
    Public Miasto As String
    Public Ulica As String
    Public LimitTerminowy As Integer
    Public MaxLimitWart As Decimal
    Public MaxDniPoTerminie As Integer
End Class

Public Class XLModyfikacjaKntSQLInfo_20210
    Public Wersja As Integer
    Public GIDFirma As Integer
    Public GIDTyp As Integer
    Public GIDNumer As Integer
    Public NazwaPola As String
    Public Wartosc As String
End Class

Public Class XLDokumentNagInfo_20210
    Public Wersja As Integer
    Public Tryb As Integer
    Public GIDFirma As Integer
    Public GIDNumer As Integer
    Public Typ As Integer
    Public ZwrTyp As Integer
    Public Korekta As Integer
    Public Avista As Integer
    Public Rejestr As String
    Public Akronim As String
    Public Data As Integer
    Public DataSpr As Integer
    Public DataVat As Integer
    Public RokVAT As Integer
    Public MiesiacVAT As Integer
    Public Termin As Integer
    Public Rozliczac As Integer
    Public Struktura As Integer
    Public NB As String
    Public DokumentObcy As String
    Public Forma As Integer
    Public Opis As String
End Class

Public Class XLVatInfo_20210
    Public Wersja As Integer
    Public StawkaPod As Integer
    Public FlagaVat As Integer
    Public Rozliczac As Integer
    Public DeklMiesiac As Integer
    Public DeklRok As Integer
    Public FlagaNB As String
    Public Wartosc As Decimal
    Public WartoscVat As Decimal
End Class

Public Class XLDokumentElemInfo_20210
    Public Wersja As Integer
    Public TowarNazwa As String
    Public TypKorekty As Integer
    Public IloscPrzed As Decimal
    Public CenaPrzed As Decimal
    Public Ilosc As Decimal
    Public Cena As Decimal
    Public StawkaPod As Integer
    Public FlagaVAT As Integer
    Public JmZ As String
    Public TypJm As Integer
    Public PrzeliczL As Integer
    Public PrzeliczM As Integer
End Class

Public Class XLZamkniecieDokumentuInfo_20210
    Public Wersja As Integer
    Public Tryb As Integer
    Public GidFirma As Integer
    Public GidNumer As Integer
End Class
