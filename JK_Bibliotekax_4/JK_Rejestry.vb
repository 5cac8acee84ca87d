Imports Microsoft.Win32

''' <summary>
''' The settings, kept under HKEY_CURRENT_USER\Software\JK\&lt;product name&gt;.
''' </summary>
Public Module JK_Rejestry
    ' {name, default} of the program's own settings; the program fills it at its start.
    Public DGV_Par_Dodatkowe As ArrayList

    Private Function Klucz() As RegistryKey
        Return Registry.CurrentUser.CreateSubKey("Software\JK\" & Application.ProductName)
    End Function

    ' The saved value, else the default from DGV_Par_Dodatkowe, else "".
    Public Function Rejestr_Odczytaj(nazwa As String, _Szyfrowane As Boolean) As String
        Dim wartosc As Object
        Using klucz_rejestru As RegistryKey = Klucz()
            wartosc = klucz_rejestru.GetValue(nazwa)
        End Using
        If wartosc Is Nothing And DGV_Par_Dodatkowe IsNot Nothing Then
            For Each par() As String In DGV_Par_Dodatkowe
                If par(0) = nazwa Then Return par(1)
            Next
        End If
        If _Szyfrowane Then Return JK_Kr(wartosc & "", False, "")
        Return wartosc & ""
    End Function

    Public Sub Rejestr_Zapisz(nazwa As String, wartosc As String, _Szyfrowane As Boolean)
        Using klucz_rejestru As RegistryKey = Klucz()
            klucz_rejestru.SetValue(nazwa, If(_Szyfrowane, JK_Kr(wartosc, True, ""), wartosc & ""))
        End Using
    End Sub
End Module
