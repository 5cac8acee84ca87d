''' <summary>
''' Fills the grid with the active databases and, depending on the license version number, sets each
''' row's license check cell, showing a progress indicator while loading.
''' </summary>
Public Class Form2
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Dim _load As Boolean = True
    Dim JK_Progres As New JK_Bibliotekax_4.JK_Progress
    Private Sub Form2_Load(sender As Object, e As EventArgs) Handles Me.Load
        SS_Dolny.Visible = False
        SS_Gorny.Visible = True
        DGV.AutoGenerateColumns = False
        JK_Bibliotekax_4.module_jk_progres.JK_Progres_Pokaz_Center_Form(Me, JK_Progres)
        My.Application.DoEvents()
        DGV.DataSource = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("Baz_Nazwa, Baz_NazwaBazy", "CDN.Bazy", "(Baz_Nieaktywna = 0)", "Baz_Nazwa", True, 0)
        My.Application.DoEvents()
        For Each R As DataGridViewRow In DGV.Rows
            ' For version numbers 2 through 998 each database is checked by name and the negated
            ' result is stored; 999 marks every row true; any other value leaves the cell unset.
            If JK_Bibliotekax_4.Module_JK_Licencja._Licencja_WersjaNr > 1 And JK_Bibliotekax_4.Module_JK_Licencja._Licencja_WersjaNr < 999 Then
                My.Application.DoEvents()
                R.Cells("DGV_Check_Lic").Value = Not JK_Bibliotekax_4.Module_JK_Licencja.Sprawdz_Licencje_Bazy(CStr(R.Cells("DGV_Baz_NazwaBazy").Value), True)
                My.Application.DoEvents()
            End If
            If JK_Bibliotekax_4.Module_JK_Licencja._Licencja_WersjaNr = 999 Then
                My.Application.DoEvents()
                R.Cells("DGV_Check_Lic").Value = True
                My.Application.DoEvents()
            End If
        Next
        JK_Bibliotekax_4.module_jk_progres.JK_Progres_Ukryj(JK_Progres)
        DGV.ClearSelection()
        ' Cleared only after the grid is filled and the progress indicator is hidden.
        _load = False
    End Sub
End Class
