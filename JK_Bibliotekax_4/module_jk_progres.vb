Public Module module_jk_progres
    Public Sub JK_Progres_Pokaz_Center_Form(form As Form, progres As JK_Progress)
        progres.Location = New Point(form.Left + (form.Width - progres.Width) \ 2, form.Top + (form.Height - progres.Height) \ 2)
        progres.Show()
        progres.Refresh()
    End Sub

    Public Sub JK_Progres_Ukryj(progres As JK_Progress)
        progres.Hide()
    End Sub
End Module
