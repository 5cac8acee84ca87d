Imports System.Data.SqlClient

Public Module Module_JK_Tabele
    Public _Serwer As String = ""
    ' The company database, e.g. ERPXL_GarlaTo.
    Public _Serwer_Baza As String = ""
    ' The database holding CDN.Bazy.
    Public _Serwer_Konfiguracja As String = ""
    Public _Serwer_User As String = ""
    Public _Serwer_Haslo As String = ""
    Public _Serwer_Integrated_Security As Boolean = False
    Public Connection_Baza As SqlConnection
    Public Connection_Konfiguracja As SqlConnection
    Public Tabela_WykonajPolecenie_Baza_Command As SqlCommand
    ' The connection settings, listed in the options window before the program's own.
    Public _Parametry_Polaczenia() As String = {"Serwer", "Serwer_Baza", "Serwer_Konfiguracja", "Serwer_Integrated_Security", "Serwer_User", "Serwer_Haslo"}

    Private Function Connection_String(baza As String) As String
        Return "Data Source=" & _Serwer & ";Initial Catalog=" & baza & ";" &
               IIf(_Serwer_Integrated_Security, "Integrated Security=True", "user id=" & _Serwer_User & ";password=" & _Serwer_Haslo).ToString
    End Function

    ''' <summary>
    ''' Opens the connections from the settings and checks the licence; form.Tag tells whether it
    ''' succeeded. When a connection fails and _Pokaz_Opcje is set, the options window opens so the
    ''' settings can be corrected, then it tries again.
    ''' </summary>
    Public Sub Ustal_Connection(form As Form_Pusta, kod_programu As String, _Pokaz_Opcje As Boolean)
        Do
            _Serwer = Rejestr_Odczytaj("Serwer", False)
            _Serwer_Baza = Rejestr_Odczytaj("Serwer_Baza", False)
            _Serwer_Konfiguracja = Rejestr_Odczytaj("Serwer_Konfiguracja", False)
            _Serwer_Integrated_Security = Rejestr_Odczytaj("Serwer_Integrated_Security", False).Trim.ToUpper = "TAK"
            _Serwer_User = Rejestr_Odczytaj("Serwer_User", False)
            _Serwer_Haslo = Rejestr_Odczytaj("Serwer_Haslo", False)
            Try
                Connection_Baza = New SqlConnection(Connection_String(_Serwer_Baza))
                Connection_Baza.Open()
                Connection_Konfiguracja = New SqlConnection(Connection_String(_Serwer_Konfiguracja))
                Connection_Konfiguracja.Open()
                Tabela_WykonajPolecenie_Baza_Command = New SqlCommand
                Tabela_WykonajPolecenie_Baza_Command.Connection = Connection_Baza
                Tabela_WykonajPolecenie_Baza_Command.CommandTimeout = 15
                Tabela_WykonajPolecenie_Baza_Command.CommandType = CommandType.Text
                _Kod_Programu = kod_programu
                Sprawdz_Licencje_Bazy(_Serwer_Baza, True)
                form.Tag = True
                Exit Sub
            Catch ex As Exception
                JK_Zglos_Blad("Błąd połączenia z serwerem " & _Serwer & ": " & ex.Message)
            End Try
            If Not _Pokaz_Opcje OrElse form._Form_Opcje.ShowDialog(form) <> DialogResult.OK Then
                form.Tag = False
                Exit Sub
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Runs "SELECT fields FROM table [WHERE where] [ORDER BY order]" on the configuration
    ''' connection (_Konfiguracja) or on Connection_Baza, with the values of the parameters named
    ''' in it. An error is reported and gives an empty table.
    ''' </summary>
    Public Function Tabela_Select(pola As String, tabela As String, warunek As String, sortowanie As String, _Konfiguracja As Boolean, timeout As Integer, ParamArray parametry() As SqlParameter) As DataTable
        Dim wynik As New DataTable
        Dim polecenie As String = "SELECT " & pola & " FROM " & tabela
        If warunek.Trim <> "" Then polecenie &= " WHERE " & warunek
        If sortowanie.Trim <> "" Then polecenie &= " ORDER BY " & sortowanie
        Try
            Using cmd As New SqlCommand(polecenie, If(_Konfiguracja, Connection_Konfiguracja, Connection_Baza))
                If timeout > 0 Then cmd.CommandTimeout = timeout
                cmd.Parameters.AddRange(parametry)
                Using da As New SqlDataAdapter(cmd)
                    da.Fill(wynik)
                End Using
            End Using
        Catch ex As Exception
            JK_Zglos_Blad(ex.Message)
            wynik = New DataTable
        End Try
        Return wynik
    End Function

    ' Writes the server and the database now connected to the status log.
    Public Sub Tabeal_STAT()
        Form_Status_Dodaj_Opis("Serwer: " & _Serwer & ", baza: " & Connection_Baza.Database, False)
    End Sub
End Module
