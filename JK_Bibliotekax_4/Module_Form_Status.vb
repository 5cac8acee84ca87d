Public Module Module_Form_Status
    Public _Form_Status As JK_Form_Status = Nothing

    ''' <summary>
    ''' Adds a line to the status log. "#C" marks an error (red), "#P" an added record (bold); the
    ''' marker itself is not shown.
    ''' </summary>
    Public Sub Form_Status_Dodaj_Opis(opis As String, _Wyczysc_Log As Boolean)
        If _Form_Status Is Nothing OrElse _Form_Status.IsDisposed Then _Form_Status = New JK_Form_Status
        If _Wyczysc_Log Then _Form_Status.RTB_Status.Clear()
        Dim kolor As Color = Color.Black
        Dim styl As FontStyle = FontStyle.Regular
        If Mid(opis, 1, 2) = "#C" Then kolor = Color.Red
        If Mid(opis, 1, 2) = "#P" Then styl = FontStyle.Bold
        If Mid(opis, 1, 2) = "#C" Or Mid(opis, 1, 2) = "#P" Then opis = Mid(opis, 3)
        _Form_Status.Show()
        With _Form_Status.RTB_Status
            .SelectionStart = .TextLength
            .SelectionColor = kolor
            .SelectionFont = New Font(.Font, styl)
            .SelectedText = opis & vbCrLf
        End With
    End Sub
End Module
