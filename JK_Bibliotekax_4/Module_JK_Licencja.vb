Public Module Module_JK_Licencja
    ' How many databases the licence covers (999 = all), 0 without a licence.
    Public _Licencja_WersjaNr As Integer = 0
    Public _Licencja_Wersja As String = "DEMO"
    Public _Czy_Wersja_Demo As Boolean = True
    ' The program's codes accepted in a key, e.g. "KB;KP"; set by Ustal_Connection.
    Public _Kod_Programu As String = ""

    ''' <summary>
    ''' True when the database has no valid licence. The key is the setting "Licencja_&lt;database&gt;":
    ''' JK_Kr of "&lt;database&gt;;&lt;program code&gt;;&lt;number&gt;;&lt;version name&gt;". A valid key with
    ''' _Ustaw sets the licence variables.
    ''' </summary>
    Public Function Sprawdz_Licencje_Bazy(baza As String, _Ustaw As Boolean) As Boolean
        Dim dane() As String = JK_Kr(Rejestr_Odczytaj("Licencja_" & baza, False), False, "").Split(";")
        If dane.Length <> 4 OrElse dane(0) <> baza OrElse Array.IndexOf(_Kod_Programu.Split(";"), dane(1)) < 0 OrElse Not IsNumeric(dane(2)) Then Return True
        If _Ustaw Then
            _Licencja_WersjaNr = CInt(dane(2))
            _Licencja_Wersja = dane(3)
            _Czy_Wersja_Demo = False
        End If
        Return False
    End Function
End Module
