Public Class Form_Opcje
    ' Filled each time the window opens, so it shows what is saved now.
    Private Sub Form_Opcje_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Not Visible Then Exit Sub
        DGV.Rows.Clear()
        For Each nazwa As String In _Parametry_Polaczenia
            DGV.Rows.Add(nazwa, Rejestr_Odczytaj(nazwa, False))
        Next
        For Each par() As String In DGV_Par_Dodatkowe
            DGV.Rows.Add(par(0), Rejestr_Odczytaj(par(0), False))
        Next
    End Sub

    Private Sub Button_Zapisz_Click(sender As Object, e As EventArgs) Handles Button_Zapisz.Click
        DGV.EndEdit()
        For Each r As DataGridViewRow In DGV.Rows
            Rejestr_Zapisz(r.Cells(0).Value, r.Cells(1).Value & "", False)
        Next
        DialogResult = DialogResult.OK
    End Sub
End Class
