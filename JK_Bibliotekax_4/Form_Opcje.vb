' Okno opcji: połączenie, operator Optima do logowania automatycznego i parametry zarejestrowane przez program.
Public Class Form_Opcje
    Inherits Form

    ' Ustawienia zapisywane we wspólnym kluczu programów JK (JK_Rejestry); reszta w kluczu programu.
    Public Shared ReadOnly Ustawienia_Wspolne As String() = {"Serwer", "Baza", "Użytkownik", "Hasło", "Operator Optima", "Hasło operatora Optima"}

    Public Label_Blad As New Label With {.Dock = DockStyle.Top, .ForeColor = Color.Red, .AutoSize = True, .MaximumSize = New Size(480, 0)}
    Public DGV_Opcje As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False, .RowHeadersVisible = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
    Public Button_OK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
    Public Button_Anuluj As New Button With {.Text = "Anuluj", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Bottom}

    Public Sub New()
        Text = "Opcje"
        Size = New Size(500, 360)
        DGV_Opcje.Columns.Add("Nazwa", "Nazwa")
        DGV_Opcje.Columns.Add("Wartosc", "Wartość")
        DGV_Opcje.Columns(0).ReadOnly = True
        Controls.AddRange({DGV_Opcje, Label_Blad, Button_OK, Button_Anuluj})
        AcceptButton = Button_OK
        CancelButton = Button_Anuluj
    End Sub

    ' Pokazuje ustawienia (z powodem, gdy coś się nie udało); po OK zapisuje je.
    Public Function Pokaz(ByVal _Powod As String) As DialogResult
        Label_Blad.Text = _Powod
        DGV_Opcje.Rows.Clear()
        For Each n In Ustawienia_Wspolne
            DGV_Opcje.Rows.Add(n, Rejestr_Odczytaj(n, True))
        Next
        For Each n In MyApp_Par_Dodatkowe
            DGV_Opcje.Rows.Add(n, Rejestr_Odczytaj(n, False))
        Next
        Pokaz = ShowDialog()
        If Pokaz = DialogResult.OK Then
            For Each r As DataGridViewRow In DGV_Opcje.Rows
                Rejestr_Zapisz(r.Cells(0).Value, r.Cells(1).Value & "", Ustawienia_Wspolne.Contains(r.Cells(0).Value))
            Next
        End If
    End Function
End Class
