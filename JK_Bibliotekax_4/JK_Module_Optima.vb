' Logowanie do Optima i kontrahenci dla zapisów VAT.
Public Module JK_Module_Optima
    ''' <summary>
    ''' Must be set elsewhere before logging in; if it is still Nothing, the Login call throws and
    ''' JK_CDN_LogowanieAutomatyczne reports that as a login error.
    ''' </summary>
    Public JK_OPT_Application As CDNBase.Application
    ''' <summary>
    ''' Filled by JK_CDN_LogowanieAutomatyczne; Wylogowanie sets it and JK_OPT_Sesja back to
    ''' Nothing.
    ''' </summary>
    Public JK_OPT_Login As CDNBase.Login
    Public JK_OPT_Sesja As CDNBase.Sesja

    ' Loguje operatorem i hasłem z opcji do firmy z wpisu "firma;baza" combo; błąd pokazuje w oknie komunikatu.
    Public Function JK_CDN_LogowanieAutomatyczne(ByVal _Moduly As String, ByVal _Combo As ComboBox) As Boolean
        ' Takes the company part of a "firma;baza" entry, e.g. "ABC;CDN_ABC" gives "ABC"; text
        ' without ";" is used whole, and empty text gives an empty company name.
        Dim firma As String = _Combo.Text.Split(";")(0)
        Try
            ' Operator and password come from the shared JK key, so every JK program logs in as
            ' the same operator; values never saved arrive as empty strings.
            JK_OPT_Login = JK_OPT_Application.Login(Rejestr_Odczytaj("Operator Optima", True), Rejestr_Odczytaj("Hasło operatora Optima", True), firma)
            ' False keeps the status window from taking focus after a successful login.
            Form_Status_Dodaj_Opis("Zalogowano do firmy: " & firma & " (moduły: " & _Moduly & ")", False)
            Return True
        Catch ex As Exception
            ' Any failure, including a missing application object, shows a red warning box with
            ' only OK and no timeout, and the caller gets False.
            JK_Komunikat(_Tlo.Czerwone, _Ikona.Ikona_Ostrzegawcza, "Błąd logowania do Optima", ex.Message, "", _Button_Ikona.Ikona_OK, "", _Button_Ikona.Brak_Ikony, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak_Ikony, Nothing)
            Return False
        End Try
    End Function

    ' Wylogowanie: porzuca login i sesję; _Pokaz_Status dopisuje to do okna statusu.
    Public Sub Wylogowanie(ByVal _Form As Form, ByVal _Pokaz_Status As Boolean)
        ' Only the references are dropped; no method is called on the Login or Sesja objects.
        JK_OPT_Sesja = Nothing
        JK_OPT_Login = Nothing
        If _Pokaz_Status Then Form_Status_Dodaj_Opis("Wylogowano z Optima.", False)
    End Sub

    ' Kontrahent dla zapisu VAT: !NIEOKREŚLONY!, gdy _Nieokreslony, inaczej nowy z podanych danych w sesji.
    ' Podany zapis VAT dostaje go jako Podmiot.
    Public Function JK_OPT_Dodaj_KNT_dla_VAT(ByVal _Login As CDNBase.Login, ByVal _Sesja As CDNBase.Sesja, ByVal _VAT As CDNRVAT.VAT, ByVal _Nieokreslony As Boolean, ByVal _Osoba_Fizyczna As Boolean,
                                             ByVal _Adres As String, ByVal _Nip As String, ByVal _NipE As String, ByVal _Nazwa As String, ByVal _KodPocztowy As String, ByVal _Miasto As String,
                                             ByVal _Ulica As String, ByVal _Telefon As String, ByVal _Email As String, ByVal _Kraj As String) As CDNHeal.Kontrahent
        Dim k As CDNHeal.Kontrahent
        If _Nieokreslony Then
            ' Uses the existing catch-all contractor; if the session has none, the exception from
            ' Item reaches the caller, since nothing here catches it.
            k = _Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_Kod='!NIEOKREŚLONY!'")
        Else
            ' The new contractor exists only in the session until the caller saves it.
            k = _Sesja.CreateObject("CDN.Kontrahenci").AddNew
            ' Code is the NIP, or the name when NIP is empty, cut to 20 characters: name
            ' "Przedsiębiorstwo Handlowe X" without NIP gives "Przedsiębiorstwo Han"; the same NIP
            ' twice gives the same code, since no existing contractor is looked up.
            k.Kod = Left(IIf(_Nip = "", _Nazwa, _Nip), 20)
            k.Nazwa1 = _Nazwa
            k.Nip = _Nip
            k.NipE = _NipE
            k.Adres = _Adres
            k.KodPocztowy = _KodPocztowy
            k.Miasto = _Miasto
            k.Ulica = _Ulica
            k.Telefon = _Telefon
            k.Email = _Email
            k.Kraj = _Kraj
            k.Finalny = _Osoba_Fizyczna
            ' The #S prefix makes the line gray and is stripped before display; the status window
            ' is brought to the front.
            Form_Status_Dodaj_Opis("#S    Dodano kontrahenta: " & _Nazwa & " (" & _Nip & ")")
        End If
        ' With a VAT record of Nothing the contractor is only returned.
        If _VAT IsNot Nothing Then _VAT.Podmiot = k
        Return k
    End Function

    ' Bez zapisu VAT; kraj z danych, a gdy pusty - _Kraj_Domyslny.
    Public Function JK_OPT_Dodaj_KNT_dla_VAT(ByVal _Login As CDNBase.Login, ByVal _Sesja As CDNBase.Sesja, ByVal _Nieokreslony As Boolean, ByVal _Osoba_Fizyczna As Boolean,
                                             ByVal _Adres As String, ByVal _Nip As String, ByVal _NipE As String, ByVal _Nazwa As String, ByVal _KodPocztowy As String, ByVal _Miasto As String,
                                             ByVal _Ulica As String, ByVal _Telefon As String, ByVal _Email As String, ByVal _Kraj As String, ByVal _Kraj_Domyslny As String) As CDNHeal.Kontrahent
        ' Picks the country before delegating: _Kraj "" with _Kraj_Domyslny "Polska" gives
        ' "Polska", while any non-empty _Kraj wins.
        Return JK_OPT_Dodaj_KNT_dla_VAT(_Login, _Sesja, Nothing, _Nieokreslony, _Osoba_Fizyczna, _Adres, _Nip, _NipE, _Nazwa, _KodPocztowy, _Miasto, _Ulica, _Telefon, _Email, IIf(_Kraj = "", _Kraj_Domyslny, _Kraj))
    End Function

    ' Postać bez kraju; _Aktualizuj nie ma tu znaczenia (nowy kontrahent powstaje zawsze w sesji).
    Public Function JK_OPT_Dodaj_KNT_dla_VAT(ByVal _Login As CDNBase.Login, ByVal _Sesja As CDNBase.Sesja, ByVal _VAT As CDNRVAT.VAT, ByVal _Nieokreslony As Boolean, ByVal _Aktualizuj As Boolean, ByVal _Osoba_Fizyczna As Boolean,
                                             ByVal _Adres As String, ByVal _Nip As String, ByVal _NipE As String, ByVal _Nazwa As String, ByVal _KodPocztowy As String, ByVal _Miasto As String,
                                             ByVal _Ulica As String, ByVal _Telefon As String, ByVal _Email As String) As CDNHeal.Kontrahent
        ' No country is given, so a new contractor gets Kraj set to an empty string.
        Return JK_OPT_Dodaj_KNT_dla_VAT(_Login, _Sesja, _VAT, _Nieokreslony, _Osoba_Fizyczna, _Adres, _Nip, _NipE, _Nazwa, _KodPocztowy, _Miasto, _Ulica, _Telefon, _Email, "")
    End Function
End Module
