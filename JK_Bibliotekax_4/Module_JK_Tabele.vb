' Połączenie z bazą firmy i dostęp do tabel.
Public Module Module_JK_Tabele
    Public Connection_Baza As SqlClient.SqlConnection
    Public Tabela_WykonajPolecenie_Baza_Command As SqlClient.SqlCommand
    Public _Serwer As String = ""
    Public _Serwer_Integrated_Security As Boolean
    Public _Serwer_User As String = ""
    Public _Serwer_Haslo As String = ""
    Private _Form_Glowna As Form_Pusta

    ' Łączy z bazą według zapisanych ustawień; gdy się nie da, mówi dlaczego w oknie opcji i próbuje
    ' znów po OK. Tag okna: True po połączeniu, False po Anuluj.
    Public Sub Ustal_Connection(ByVal _Form As Form, ByVal _Pytaj_O_Opcje As Boolean, ByVal _Moduly As String, ByVal _Pokaz_Status As Boolean)
        _Form_Glowna = TryCast(_Form, Form_Pusta)
        Do
            _Serwer = Rejestr_Odczytaj("Serwer", True)
            _Serwer_User = Rejestr_Odczytaj("Użytkownik", True)
            _Serwer_Haslo = Rejestr_Odczytaj("Hasło", True)
            _Serwer_Integrated_Security = (_Serwer_User = "")
            Try
                Connection_Baza = New SqlClient.SqlConnection("Data Source=" & _Serwer & ";Initial Catalog=" & Rejestr_Odczytaj("Baza", True) & ";Connect Timeout=5;" & IIf(_Serwer_Integrated_Security, "Integrated Security=True", "user id=" & _Serwer_User & ";password=" & _Serwer_Haslo))
                Connection_Baza.Open()
                Tabela_WykonajPolecenie_Baza_Command = New SqlClient.SqlCommand With {.Connection = Connection_Baza, .CommandTimeout = 15, .CommandType = CommandType.Text}
                _Form.Tag = True
                If _Pokaz_Status Then Tabeal_STAT()
                Exit Sub
            Catch ex As Exception
                If Not _Pytaj_O_Opcje OrElse New Form_Opcje().Pokaz("Brak połączenia z bazą: " & ex.Message) <> DialogResult.OK Then
                    _Form.Tag = False
                    Exit Sub
                End If
            End Try
        Loop
    End Sub

    ' SELECT na wspólnym poleceniu; _Top > 0 ogranicza liczbę wierszy, _Pokaz_Blad pokazuje błąd w oknie komunikatu zamiast go zgłaszać.
    Public Function Tabela_Select(ByVal _Kolumny As String, ByVal _Tabela As String, ByVal _Warunek As String, ByVal _Sortowanie As String, ByVal _Pokaz_Blad As Boolean, ByVal _Top As Integer) As DataTable
        Tabela_Select = New DataTable
        Tabela_WykonajPolecenie_Baza_Command.CommandText = "SELECT " & IIf(_Top > 0, "TOP " & _Top & " ", "") & _Kolumny & " FROM " & _Tabela & IIf(_Warunek = "", "", " WHERE " & _Warunek) & IIf(_Sortowanie = "", "", " ORDER BY " & _Sortowanie)
        Try
            Using da As New SqlClient.SqlDataAdapter(Tabela_WykonajPolecenie_Baza_Command)
                da.Fill(Tabela_Select)
            End Using
        Catch ex As Exception
            If Not _Pokaz_Blad Then Throw
            JK_Komunikat(_Tlo.Czerwone, _Ikona.Ikona_Ostrzegawcza, "Błąd", ex.Message, "", _Button_Ikona.Ikona_OK, "", _Button_Ikona.Brak_Ikony, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak_Ikony, Nothing)
        End Try
    End Function

    ' Stan tabel w użyciu (serwer i baza wspólnego polecenia) na pasku statusu okna głównego.
    Public Sub Tabeal_STAT()
        If _Form_Glowna IsNot Nothing Then _Form_Glowna.TSL_Status.Text = "Baza: " & Tabela_WykonajPolecenie_Baza_Command.Connection.Database & " (" & _Serwer & ")"
    End Sub
End Module
