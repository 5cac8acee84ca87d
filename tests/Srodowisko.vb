Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Starts the SQL Server stand-in once for all tests; each test writes its own settings.
Public Module Srodowisko
    Public ReadOnly Folder_Testow As String = Path.GetDirectoryName(GetType(Srodowisko).Assembly.Location)
    Public ReadOnly Folder_XL As String = Path.Combine(Path.GetTempPath(), "testy_xl")
    Private ReadOnly _Port As Integer
    Private ReadOnly _Serwer As Process

    Sub New()
        Dim wolny As New TcpListener(IPAddress.Loopback, 0)
        wolny.Start()
        _Port = CType(wolny.LocalEndpoint, IPEndPoint).Port
        wolny.Stop()
        Dim dane As String = Path.GetFullPath(Path.Combine(Folder_Testow, "..", "..", "..", "..", "stubs", "SqlServer", "dane"))
        _Serwer = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" {1} ""{2}""", Path.Combine(Folder_Testow, "SqlServer.exe"), _Port, dane)) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        _Serwer.StandardOutput.ReadLine()
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() _Serwer.Kill()
        Directory.CreateDirectory(Folder_XL)
    End Sub

    ' The settings as a user enters them at the first start, then the test's own pairs.
    Public Sub Ustawienia(ParamArray pary() As String)
        Using klucz As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\JK\" & Application.ProductName)
            For Each nazwa As String In klucz.GetValueNames()
                klucz.DeleteValue(nazwa)
            Next
        End Using
        Dim wszystkie() As String = {"Serwer", "127.0.0.1," & _Port, "Serwer_Baza", "ERPXL_GarlaTo", "Serwer_Konfiguracja", "Konfiguracja",
                                     "Serwer_User", "sa", "Serwer_Haslo", "haslo", "Ścieżka do XL-a", Folder_XL}
        wszystkie = wszystkie.Concat(pary).ToArray()
        For i As Integer = 0 To wszystkie.Length - 1 Step 2
            Rejestr_Zapisz(wszystkie(i), wszystkie(i + 1), False)
        Next
        File.Delete(Path.Combine(Folder_XL, "cdn_api.log"))
        ' As the login sets it, for the tests that call the API without one.
        Environment.CurrentDirectory = Folder_XL
    End Sub

    ' A new default instance of Form1, shown as the program shows it; the licence number is set
    ' in the test's own call, between the constructor and Form1_Load.
    Public Function Nowy_Form1(licencja As Integer, ParamArray pary() As String) As Form1
        Ustawienia(pary)
        JK_ImportVAT_XL_XLS.My.MyProject.Forms.Form1 = Nothing
        Dim f As Form1 = JK_ImportVAT_XL_XLS.My.MyProject.Forms.Form1
        _Licencja_WersjaNr = licencja
        f.Show()
        Return f
    End Function

    ' Answers the next modal window from a Timer, as a user would.
    Public Sub Odpowiedz(akcja As Action(Of Form))
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               Dim okno As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(f) f.Modal AndAlso f.Visible)
                               If okno Is Nothing Then Exit Sub
                               t.Stop()
                               akcja(okno)
                           End Sub
        t.Start()
    End Sub

    Public Function Kontrolki(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(k) {k}.Concat(Kontrolki(k)))
    End Function

    ' Loads the sheet through Form1's first button, picking the file in the file dialog.
    Public Sub Wczytaj(f As Form1, plik As String)
        Odpowiedz(Sub(okno)
                      Kontrolki(okno).OfType(Of ComboBox).First(Function(c) c.Text.StartsWith("*.")).Text = Path.Combine(Folder_Testow, plik)
                      CType(okno.AcceptButton, Button).PerformClick()
                  End Sub)
        f.Button_Wczytaj.PerformClick()
    End Sub

    Public Function Log_API() As String()
        Return File.ReadAllLines(Path.Combine(Folder_XL, "cdn_api.log"))
    End Function

    Public Function Log_Statusu() As String()
        Return _Form_Status.RTB_Status.Lines
    End Function
End Module
