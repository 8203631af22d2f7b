''' <summary>
''' Builds a modal message window from its arguments, shows it and returns the chosen button's
''' result or the timed default; Tabela_Select and the Optima login use it for errors with a red
''' background, warning icon and OK only.
''' </summary>
Public Module Module_Komunikat
    ' Okno komunikatu biblioteki: tytuł, treść, tło, ikona i do trzech przycisków; zwraca wybrany DialogResult.
    ' _Sekundy > 0 zamyka je samo z _Wynik_Domyslny, _Szerokosc > 0 ustala szerokość.
    Public Function JK_Komunikat(ByVal _Tlo_ As _Tlo, ByVal _Ikona_ As _Ikona, ByVal _Tytul As String, ByVal _Tekst As String,
                                 ByVal _Tekst_OK As String, ByVal _Ikona_OK As _Button_Ikona, ByVal _Tekst_Anuluj As String, ByVal _Ikona_Anuluj As _Button_Ikona,
                                 ByVal _Pokaz_OK As Boolean, ByVal _Sekundy As Integer, ByVal _Wynik_Domyslny As DialogResult, ByVal _Szerokosc As Integer,
                                 ByVal _Tekst_Trzeci As String, ByVal _Ikona_Trzeci As _Button_Ikona, ByVal _Wlasciciel As Form) As DialogResult
        ' Width falls back to 420 when _Szerokosc is zero or negative; height stays 200 whatever
        ' the text length.
        Using okno As New Form With {.Text = _Tytul, .BackColor = Kolor_Tla(_Tlo_), .Width = IIf(_Szerokosc > 0, _Szerokosc, 420), .Height = 200,
                                      .StartPosition = FormStartPosition.CenterParent, .FormBorderStyle = FormBorderStyle.FixedDialog, .MinimizeBox = False, .MaximizeBox = False}
            ' RightToLeft puts the first added button, OK, at the right edge, with Anuluj and the
            ' third button to its left.
            Dim przyciski As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36}
            If _Pokaz_OK Then przyciski.Controls.Add(New Button With {.Text = IIf(_Tekst_OK = "", "OK", _Tekst_OK), .DialogResult = DialogResult.OK})
            If _Tekst_Anuluj <> "" Then przyciski.Controls.Add(New Button With {.Text = _Tekst_Anuluj, .DialogResult = DialogResult.Cancel})
            ' The third button returns Retry, which is how callers tell it apart from OK and
            ' Cancel.
            If _Tekst_Trzeci <> "" Then przyciski.Controls.Add(New Button With {.Text = _Tekst_Trzeci, .DialogResult = DialogResult.Retry})
            okno.Controls.Add(New Label With {.Text = _Tekst, .Dock = DockStyle.Fill, .Padding = New Padding(8)})
            ' blad shows the system error icon; any other value but Brak shows the warning icon.
            If _Ikona_ <> _Ikona.Brak Then okno.Controls.Add(New PictureBox With {.Image = IIf(_Ikona_ = _Ikona.blad, SystemIcons.Error, SystemIcons.Warning).ToBitmap, .Dock = DockStyle.Left, .Width = 48, .SizeMode = PictureBoxSizeMode.CenterImage})
            ' Added last so it docks first: the buttons take the bottom, the icon the left, and
            ' the label, added first, fills what remains.
            okno.Controls.Add(przyciski)
            If _Sekundy > 0 Then
                ' E.g. 5 seconds gives a 5000 ms interval; the timer runs from creation, so the
                ' count starts just before the window appears.
                Dim zegar As New Timer With {.Interval = _Sekundy * 1000, .Enabled = True}
                ' Setting DialogResult on a modal window closes it, and ShowDialog returns that
                ' value as if a button had been pressed.
                AddHandler zegar.Tick, Sub() okno.DialogResult = _Wynik_Domyslny
            End If
            ' A Nothing owner makes the active window the owner, which CenterParent centers on;
            ' Using disposes the window once it closes.
            Return okno.ShowDialog(_Wlasciciel)
        End Using
    End Function
End Module
