''' <summary>
''' Shows the wait window centered over a form and hides it again.
''' </summary>
Public Module module_jk_progres
    ' Okno oczekiwania na środku okna _Form.
    Public Sub JK_Progres_Pokaz_Center_Form(ByVal _Form As Form, ByVal _Progres As JK_Progress)
        ' E.g. a form at Left 100, Width 800 and a window Width 260 give Left 100 + 270 = 370.
        _Progres.Location = New Point(_Form.Left + (_Form.Width - _Progres.Width) \ 2, _Form.Top + (_Form.Height - _Progres.Height) \ 2)
        _Progres.Show()
        ' Refresh paints the window at once, before long work blocks the message loop.
        _Progres.Refresh()
    End Sub

    Public Sub JK_Progres_Ukryj(ByVal _Progres As JK_Progress)
        _Progres.Hide()
    End Sub
End Module
