' STAND-IN for the Excel OLE DB provider (Microsoft.ACE.OLEDB.12.0), a Windows DLL that Mono's
' System.Data.OleDb cannot load. These classes sit in the global namespace, so Form1 binds to them
' before its Imports System.Data.OleDb; the reading is handed to ExcelDataReader (.xls and .xlsx).
' Fill answers Form1's query as the provider does with HDR=Yes;IMEX=1: the first row holds the
' column names, values come as text, an empty cell is DBNull.
Imports System.Data.Common
Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports ExcelDataReader

Public Class OleDbConnection
    Implements IDisposable
    Public Plik As String

    Public Sub New(connectionString As String)
        Dim cs As New DbConnectionStringBuilder
        cs.ConnectionString = connectionString
        Plik = cs("Data Source").ToString
    End Sub

    Public Sub Open()
        If Not File.Exists(Plik) Then Throw New FileNotFoundException("Nie znaleziono pliku '" & Plik & "'.")
    End Sub

    Public Sub Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

Public Class OleDbCommand
    Implements IDisposable
    Public CommandText As String
    Public Connection As OleDbConnection

    Public Sub New(cmdText As String, connection As OleDbConnection)
        CommandText = cmdText
        Me.Connection = connection
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

Public Class OleDbDataAdapter
    Implements IDisposable
    Public SelectCommand As OleDbCommand

    Public Sub New(selectCommand As OleDbCommand)
        Me.SelectCommand = selectCommand
    End Sub

    ' "SELECT [TOP n] [name] as [alias], … FROM [sheet$]"
    Public Function Fill(tabela As DataTable) As Integer
        Dim zapytanie As Match = Regex.Match(SelectCommand.CommandText, "^\s*SELECT\s+(TOP\s+(\d+)\s+)?(.*?)\s+FROM\s+\[(.+)\$\]\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        If Not zapytanie.Success Then Throw New ArgumentException("Nieobsługiwane zapytanie: " & SelectCommand.CommandText)
        Dim limit As Integer = If(zapytanie.Groups(2).Success, CInt(zapytanie.Groups(2).Value), Integer.MaxValue)
        Dim arkusz As String = zapytanie.Groups(4).Value
        Using strumien As New FileStream(SelectCommand.Connection.Plik, FileMode.Open, FileAccess.Read, FileShare.ReadWrite),
              czytnik As IExcelDataReader = ExcelReaderFactory.CreateReader(strumien)
            While Not String.Equals(czytnik.Name, arkusz, StringComparison.OrdinalIgnoreCase)
                If Not czytnik.NextResult() Then Throw New ArgumentException("Nie znaleziono arkusza '" & arkusz & "$'.")
            End While
            Dim naglowki As New List(Of String)
            If czytnik.Read() Then
                For i As Integer = 0 To czytnik.FieldCount - 1
                    naglowki.Add(Convert.ToString(czytnik.GetValue(i)).Trim.ToUpperInvariant)
                Next
            End If
            Dim kolumny As New List(Of Integer)
            For Each wyrazenie As String In zapytanie.Groups(3).Value.Split(","c)
                Dim pole As Match = Regex.Match(wyrazenie, "^\s*\[([^\]]+)\]\s+as\s+\[([^\]]+)\]\s*$", RegexOptions.IgnoreCase)
                If Not pole.Success Then Throw New ArgumentException("Błąd składni w wyrażeniu '" & wyrazenie.Trim & "'.")
                Dim indeks As Integer = naglowki.IndexOf(pole.Groups(1).Value.Trim.ToUpperInvariant)
                If indeks < 0 Then Throw New ArgumentException("Nie znaleziono kolumny '" & pole.Groups(1).Value & "' w arkuszu '" & arkusz & "$'.")
                kolumny.Add(indeks)
                If Not tabela.Columns.Contains(pole.Groups(2).Value) Then tabela.Columns.Add(pole.Groups(2).Value, GetType(String))
            Next
            Dim wczytane As Integer = 0
            While wczytane < limit AndAlso czytnik.Read()
                Dim wartosci(kolumny.Count - 1) As Object
                For i As Integer = 0 To kolumny.Count - 1
                    Dim wartosc As Object = czytnik.GetValue(kolumny(i))
                    wartosci(i) = If(wartosc Is Nothing, DBNull.Value, CObj(Convert.ToString(wartosc, CultureInfo.InvariantCulture)))
                Next
                ' A row left wholly blank is not part of the data.
                If Array.TrueForAll(wartosci, Function(w) IsDBNull(w)) Then Continue While
                tabela.Rows.Add(wartosci)
                wczytane += 1
            End While
        End Using
        Return tabela.Rows.Count
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class
