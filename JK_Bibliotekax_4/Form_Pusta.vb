Public Class Form_Pusta
    ' The options window that the "Opcje" item opens; the derived designers set its Location.
    Public _Form_Opcje As New Form_Opcje

    Private Sub TSL_Opcje_Click(sender As Object, e As EventArgs) Handles TSL_Opcje.Click
        _Form_Opcje.ShowDialog(Me)
    End Sub
End Class
