Imports Falcon = JK_ImportVAT_Falcon.Module_OPT1
Imports Dane = CDNBase.Dane_Firmy

Public Class Testy_Programu

    Private Function Wiersz_VAT(ByVal _Dane As DataSet, ByVal _Dokument As String) As DataRow
        Return _Dane.Tables("VatNag").Select("VaN_Dokument = '" & _Dokument & "'").Single
    End Function

    <Fact>
    Public Sub Start_Okno_Polaczone_Z_Baza_Firmy()
        Dim f = Okno()
        Assert.StartsWith("Import VAT z Falcon [DEMO ver.", f.Text)
        Assert.Equal("Firma Demo;CDN_Firma_Demo", f.ComboBox_Bazy_Wielofirmowosc.Text)
        Assert.Equal(1, Falcon._Atr_NR_ZAMOWIENIA_ID)
        Assert.Equal(2, Falcon._Atr_FPL_ID)
    End Sub

    <Fact>
    Public Sub Opcje_Zapisane_Sluza_Kolejnemu_Polaczeniu()
        Dim opcje As Form_Opcje = Okno()._Form_Opcje
        Z_Odpowiedzia(AddressOf CType(Okno().SS_Gorny.Items(0), ToolStripItem).PerformClick,
                      Sub(f)
                          Assert.Contains(opcje.DGV_Opcje.Rows.Cast(Of DataGridViewRow), Function(r) r.Cells(0).Value = "Kod atrybutu NR_ZAMOWIENIA")
                          opcje.DGV_Opcje.Rows(0).Cells(1).Value = "127.0.0.1,1"
                          opcje.Button_OK.PerformClick()
                      End Sub)
        ' Złe ustawienie: okno opcji mówi dlaczego; Anuluj kończy z Tag False, OK z poprawionym serwerem łączy.
        Dim powod As String = ""
        Dim anulowane As New Form_Pusta
        Z_Odpowiedzia(Sub() Ustal_Connection(anulowane, True, "KB;KP", True), Sub(f) f.CancelButton.PerformClick())
        Assert.False(anulowane.Tag)
        Dim poprawione As New Form_Pusta
        Z_Odpowiedzia(Sub() Ustal_Connection(poprawione, True, "KB;KP", True),
                      Sub(f)
                          Dim o As Form_Opcje = f
                          powod = o.Label_Blad.Text
                          o.DGV_Opcje.Rows(0).Cells(1).Value = Serwer_Adres
                          o.Button_OK.PerformClick()
                      End Sub)
        Assert.StartsWith("Brak połączenia z bazą", powod)
        Assert.True(poprawione.Tag)
        Assert.Equal(Serwer_Adres, JK_Rejestry.Rejestr_Odczytaj("Serwer", True))
    End Sub

    <Fact>
    Public Sub Plik_Falcon_Wczytany_Z_Kwotami_Po_Polsku()
        Okno()
        Dim plik As String = Path.Combine(Katalog, "faktury_falcon.csv")
        File.Copy(Path.Combine(Repo, "przyklad/faktury_falcon.csv"), plik, True)
        Assert.Null(Wczytaj(plik))
        Assert.Equal(6, Falcon._DataTable.Rows.Count)
        Assert.Equal(81.3, CDbl(Falcon._DataTable.Rows(0)("Total_excl#_Tax").ToString.Replace(".", ",")))
        Assert.Equal("Beta ""Sklep"" Sp. j.", Falcon._DataTable.Rows(1)("Billing_Address_Company"))
        Assert.True(Okno().Button_Zapisz.Enabled)
    End Sub

    <Fact>
    Public Sub Wersja_Demo_Wczytuje_Najwyzej_10_Faktur()
        Okno()
        Assert.Null(Wczytaj(Plik_CSV("dwanascie.csv", Enumerable.Range(1, 12).Select(Function(i) "FV/D/" & i & ",,paid,2026-11-01,,PLN,10.00,2.30").ToArray)))
        Assert.Equal(10, Falcon._DataTable.Rows.Count)
    End Sub

    <Fact>
    Public Sub Plik_Nieczytelny_Komunikat_I_Okno_Dziala_Dalej()
        Okno()
        Dim pusty As String = Path.Combine(Katalog, "pusty.csv")
        File.WriteAllText(pusty, "")
        Assert.NotNull(Wczytaj(pusty))
        Assert.False(Okno().Button_Zapisz.Enabled)
        Assert.Equal("Rozpocznij import", Okno().Button_Zapisz.Text)
        Assert.True(Okno().Visible)
    End Sub

    <Fact>
    Public Sub Import_Zapisuje_Faktury_W_Rejestrze_Sprzedazy()
        Plik_Falcon_Wczytany_Z_Kwotami_Po_Polsku()
        Dim przed As Integer = Dane.Wczytaj.Tables("VatNag").Rows.Count
        Okno().Button_Zapisz.PerformClick()
        Dim d As DataSet = Dane.Wczytaj()
        Assert.Equal(przed + 5, d.Tables("VatNag").Rows.Count)
        Assert.False(Okno().Button_Zapisz.Enabled)

        Dim fv As DataRow = Wiersz_VAT(d, "FV/2026/001")
        Assert.Equal({"SPRZEDAŻ", "Hurtownia Alfa Sp. z o.o.", "5250001009", "PLN", "przelew", 0}, {fv("VaN_Rejestr"), fv("VaN_KntNazwa"), fv("VaN_KntNip"), fv("VaN_Waluta"), fv("VaN_FormaPlatnosci"), fv("VaN_Korekta")})
        Dim el As DataRow = d.Tables("VatTab").Select("VaT_VaNID = " & fv("VaN_VaNID")).Single
        Assert.Equal({23.0, 81.3, 18.7}, {el("VaT_Stawka"), el("VaT_Netto"), el("VaT_VAT")})
        Assert.Equal({"1001", "przelew"}, d.Tables("VatAtrybuty").Select("VaA_VaNID = " & fv("VaN_VaNID"), "VaA_DeAId").Select(Function(a) a("VaA_Wartosc")))

        Assert.Equal("Beta ""Sklep"" Sp. j.", Wiersz_VAT(d, "FV/2026/002")("VaN_KntNazwa"))
        Assert.Single(d.Tables("Kontrahenci").Select("Knt_Nip = '1132853869'"))
        Assert.Equal("!NIEOKREŚLONY!", Wiersz_VAT(d, "FV/2026/003")("VaN_KntNazwa"))
        Assert.Empty(d.Tables("VatNag").Select("VaN_Dokument = 'FV/2026/004'"))
        Assert.Contains("Pomijam zapisy VAT (FV/2026/004)", RTB_Status.Text)
        Dim korekta As DataRow = Wiersz_VAT(d, "FV/2026/005")
        Assert.Equal(1, korekta("VaN_Korekta"))
        Assert.Equal(-40.65, d.Tables("VatTab").Select("VaT_VaNID = " & korekta("VaN_VaNID")).Single()("VaT_Netto"))
        Assert.Equal("EUR", Wiersz_VAT(d, "FV/2026/006")("VaN_Waluta"))

        ' Ten sam plik drugi raz: duplikaty zgłoszone, nic nie zapisane.
        Falcon.Zapisz_PLIK_Falcon()
        Assert.Equal(przed + 5, Dane.Wczytaj.Tables("VatNag").Rows.Count)
        Assert.Contains("duplikacja z dokumentem(ami)(VanID): " & fv("VaN_VaNID"), RTB_Status.Text)
    End Sub

    <Fact>
    Public Sub Import_Nieokreslony_I_Nieznany_Atrybut()
        Okno().RadioButton_Nieokreslony.Checked = True
        Falcon._Atr_FPL_ID = 99
        Try
            Wczytaj(Plik_CSV("nowy.csv", "FV/2026/101,2001,paid,2026-12-01,,PLN,10.00,2.30,0.00,karta,,777-000-00-01,Nowy Klient"))
            Okno().Button_Zapisz.PerformClick()
        Finally
            Okno().RadioButton1.Checked = True
            Falcon._Atr_FPL_ID = 2
        End Try
        Dim d As DataSet = Dane.Wczytaj()
        Dim fv As DataRow = Wiersz_VAT(d, "FV/2026/101")
        Assert.Equal("!NIEOKREŚLONY!", fv("VaN_KntNazwa"))
        Assert.Empty(d.Tables("Kontrahenci").Select("Knt_Nip = '7770000001'"))
        Assert.Equal({1}, d.Tables("VatAtrybuty").Select("VaA_VaNID = " & fv("VaN_VaNID")).Select(Function(a) a("VaA_DeAId")))
    End Sub

    <Fact>
    Public Sub Dodaj_Vat_Zapisuje_Kontrahenta_I_Wszystkie_Pary_Kwot()
        Dim el As New ArrayList From {"777-000-00-02", "Delta Sp. z o.o.", "", "", "", "FV/2026/301", "2026-12-02", "100.00", "23.00", "50.00", "4.00"}
        el.AddRange({"", "", "", "", "", "", "", "ul. Nowa 5", "lok. 2", "00-950", "Warszawa"})
        Falcon.tbl_Faktury.Add(el)
        Try
            Assert.True(JK_CDN_LogowanieAutomatyczne("KB;KP", Okno().ComboBox_Bazy_Wielofirmowosc))
            Falcon.Dodaj_Vat()
        Finally
            Falcon.tbl_Faktury.Clear()
        End Try
        Dim d As DataSet = Dane.Wczytaj()
        Dim fv As DataRow = Wiersz_VAT(d, "FV/2026/301")
        Assert.Equal({100.0, 50.0}, d.Tables("VatTab").Select("VaT_VaNID = " & fv("VaN_VaNID"), "VaT_Netto DESC").Select(Function(e) e("VaT_Netto")))
        Dim knt As DataRow = d.Tables("Kontrahenci").Select("Knt_Nip = '7770000002'").Single
        Assert.Equal({"Delta Sp. z o.o.", "ul. Nowa 5 lok. 2"}, {knt("Knt_Nazwa1"), knt("Knt_Adres")})
    End Sub

    <Fact>
    Public Sub Logowanie_Do_Firmy_Spoza_Listy_Nic_Nie_Zapisuje()
        Dim combo As ComboBox = Okno().ComboBox_Bazy_Wielofirmowosc
        Wczytaj(Plik_CSV("obca.csv", "FV/2026/201,3001,paid,2026-12-01,,PLN,10.00,2.30,0.00,karta,,5250001009,Anna Nowak"))
        Dim przed As Integer = Dane.Wczytaj.Tables("VatNag").Rows.Count
        Dim komunikat As String = ""
        combo.SelectedIndex = combo.Items.Add("Obca firma;CDN_Obca")
        Try
            Z_Odpowiedzia(AddressOf Okno().Button_Zapisz.PerformClick, Sub(f)
                                                                                 komunikat = f.Controls.OfType(Of Label).First.Text
                                                                                 f.Close()
                                                                             End Sub)
        Finally
            combo.Items.RemoveAt(combo.SelectedIndex)
            combo.SelectedIndex = 0
        End Try
        Assert.Contains("Obca firma", komunikat)
        Assert.Equal(przed, Dane.Wczytaj.Tables("VatNag").Rows.Count)
        Assert.True(Okno().Button_Zapisz.Enabled)
    End Sub
End Class
