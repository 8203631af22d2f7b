' Wspólne środowisko testów: kopia robocza danych firmy, zastępnik SQL Server na wolnym porcie,
' ustawienia w rejestrze (HOME testów jest tymczasowy) i okno Form1 programu.
Public Module Srodowisko
    Public ReadOnly Repo As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location), "../../../../"))
    Public Katalog As String
    Public Serwer_Adres As String
    Private Serwer As Process

    Public Function Okno() As JK_ImportVAT_Falcon.Form1
        If Katalog Is Nothing Then
            Katalog = Path.Combine(Path.GetTempPath, "jk_testy_" & Guid.NewGuid.ToString("N"))
            Directory.CreateDirectory(Katalog)
            File.Copy(Path.Combine(Repo, "stubs/dane/firma.xml"), Path.Combine(Katalog, "firma.xml"))
            Environment.SetEnvironmentVariable("JK_DANE", Path.Combine(Katalog, "firma.xml"))
            Dim l As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
            l.Start()
            Dim port As Integer = CType(l.LocalEndpoint, Net.IPEndPoint).Port
            l.Stop()
            Serwer = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(Repo, "stubs/SqlServer/bin/Debug/net48/SqlServer.exe") & """ " & port) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Serwer.StandardOutput.ReadLine()
            AddHandler AppDomain.CurrentDomain.ProcessExit, Sub()
                                                                Serwer.Kill()
                                                                Directory.Delete(Katalog, True)
                                                            End Sub
            Serwer_Adres = "127.0.0.1," & port
            JK_Rejestry.Rejestr_Zapisz("Serwer", Serwer_Adres, True)
            JK_Rejestry.Rejestr_Zapisz("Baza", "CDN_Firma_Demo", True)
            JK_Rejestry.Rejestr_Zapisz("Użytkownik", "sa", True)
            JK_Rejestry.Rejestr_Zapisz("Operator Optima", "ADMIN", True)
            JK_Rejestry.Rejestr_Zapisz("Kod atrybutu NR_ZAMOWIENIA", "NR_ZAMOWIENIA", False)
            JK_Rejestry.Rejestr_Zapisz("Kod atrybutu Formy płatności", "FORMA_PLATNOSCI", False)
            JK_ImportVAT_Falcon.My.MyProject.Forms.Form1.Show()
        End If
        Return JK_ImportVAT_Falcon.My.MyProject.Forms.Form1
    End Function

    ' Wykonuje akcję; każde okno modalne, które ona pokaże, dostaje _Odpowiedz.
    Public Sub Z_Odpowiedzia(ByVal _Akcja As Action, ByVal _Odpowiedz As Action(Of Form))
        Dim zegar As New Timer With {.Interval = 200}
        Dim odpowiedziane As New List(Of Form)
        AddHandler zegar.Tick, Sub()
                                   Dim f As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(o) o.Modal And Not odpowiedziane.Contains(o))
                                   If f IsNot Nothing Then
                                       odpowiedziane.Add(f)
                                       _Odpowiedz(f)
                                   End If
                               End Sub
        zegar.Start()
        _Akcja()
        zegar.Dispose()
    End Sub

    ' Wczytuje plik CSV przyciskiem "Otwórz plik (Falcon)"; zwraca tekst okna komunikatu, jeśli się pokazało.
    Public Function Wczytaj(ByVal _Plik As String) As String
        Wczytaj = Nothing
        Dim komunikat As String = Nothing
        Z_Odpowiedzia(AddressOf Okno().Button_Wczytaj.PerformClick,
                      Sub(f)
                          If f.AcceptButton IsNot Nothing Then
                              f.Controls.OfType(Of ComboBox).First(Function(c) c.Text = "*.csv").Text = _Plik
                              f.AcceptButton.PerformClick()
                          Else
                              komunikat = f.Controls.OfType(Of Label).First.Text
                              f.Close()
                          End If
                      End Sub)
        Return komunikat
    End Function

    ' Plik CSV w katalogu testów: nagłówek przykładu z README i podane wiersze.
    Public Function Plik_CSV(ByVal _Nazwa As String, ByVal ParamArray _Wiersze As String()) As String
        Dim naglowek As String = File.ReadLines(Path.Combine(Repo, "przyklad/faktury_falcon.csv")).First
        Plik_CSV = Path.Combine(Katalog, _Nazwa)
        File.WriteAllLines(Plik_CSV, {naglowek}.Concat(_Wiersze))
    End Function
End Module
