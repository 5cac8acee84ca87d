Imports System.Security.Cryptography
Imports System.Text

Public Module Module_JK_Funkcje
    ' Form1 sets both False: only the XL path of the library is written.
    Public _Wspolpraca_Z_Optima As Boolean = False
    Public _Wspolpraca_Z_Subiekt As Boolean = False
    ' Where the library's errors go: a log file beside the program, a message box, the status log.
    Public _Bledy_Do_Logu As Boolean = False
    Public _Bledy_Do_Komunikatu As Boolean = False
    Public _Bledy_Do_Statusu As Boolean = False

    Private Const _Klucz_Biblioteki As String = "JK_Bibliotekax_4"

    Public Enum _Tlo
        Bialy
    End Enum

    Public Enum _Ikona
        Critical
    End Enum

    Public Enum _Button_Ikona
        Brak
        OK
    End Enum

    Public Sub JK_Zglos_Blad(opis As String)
        If _Bledy_Do_Logu Then IO.File.AppendAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "JK_Bledy.log"), Now & " " & opis & vbCrLf)
        If _Bledy_Do_Komunikatu Then JK_Komunikat(_Tlo.Bialy, _Ikona.Critical, "Błąd", opis, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak)
        If _Bledy_Do_Statusu Then Form_Status_Dodaj_Opis("#C" & opis, False)
    End Sub

    ''' <summary>
    ''' Reversible encryption of a stored value; an empty key means the library's own. "" gives "",
    ''' and so does a value that does not decrypt.
    ''' </summary>
    Public Function JK_Kr(tekst As String, _Szyfruj As Boolean, klucz As String) As String
        If tekst = "" Then Return ""
        Try
            Dim des As New TripleDESCryptoServiceProvider
            des.Key = New MD5CryptoServiceProvider().ComputeHash(Encoding.UTF8.GetBytes(If(klucz = "", _Klucz_Biblioteki, klucz)))
            des.Mode = CipherMode.ECB
            If _Szyfruj Then
                Dim dane() As Byte = Encoding.UTF8.GetBytes(tekst)
                Return Convert.ToBase64String(des.CreateEncryptor.TransformFinalBlock(dane, 0, dane.Length))
            End If
            Dim szyfr() As Byte = Convert.FromBase64String(tekst)
            Return Encoding.UTF8.GetString(des.CreateDecryptor.TransformFinalBlock(szyfr, 0, szyfr.Length))
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function JK_Null(wartosc As Object, domyslna As Object) As Object
        If wartosc Is Nothing OrElse IsDBNull(wartosc) Then Return domyslna
        Return wartosc
    End Function

    ' "" for a blank text, else the text with the separator after it (_Po) or before it.
    Public Function JK_Czy_Puste(tekst As String, separator As String, _Po As Boolean) As String
        If tekst.Trim = "" Then Return ""
        Return If(_Po, tekst & separator, separator & tekst)
    End Function

    Public Function JK_Komunikat(tlo As _Tlo, ikona As _Ikona, tytul As String, tekst As String,
                                 przycisk1 As String, przycisk1_ikona As _Button_Ikona,
                                 przycisk2 As String, przycisk2_ikona As _Button_Ikona,
                                 na_wierzchu As Boolean, czas As Integer, wynik_domyslny As DialogResult, przycisk_domyslny As Integer,
                                 przycisk3 As String, przycisk3_ikona As _Button_Ikona) As DialogResult
        Return MessageBox.Show(tekst, tytul, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Function

    Public Sub oo()
        Application.DoEvents()
    End Sub

    ' The hover look of the buttons on the control and its children.
    Public Sub JK_Dodaj_Handler_MouseEnter_Leave(kontrolka As Control)
        For Each c As Control In kontrolka.Controls
            If TypeOf c Is Button Then
                AddHandler c.MouseEnter, Sub(s, e) CType(s, Button).FlatStyle = FlatStyle.Flat
                AddHandler c.MouseLeave, Sub(s, e) CType(s, Button).FlatStyle = FlatStyle.Standard
            End If
            JK_Dodaj_Handler_MouseEnter_Leave(c)
        Next
    End Sub
End Module
