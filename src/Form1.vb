' Imports invoice and receipt rows from a CSV export into the selected SQL Server database. The
' constructor registers two extra parameters that hold attribute codes, then sets up the
' connection, and the program ends if that setup leaves Tag False. Load turns those codes into
' attribute IDs. Loading a file copies it to a "New_" file, writes a schema.ini that declares
' every column as text, and reads the copy through the OLE DB text driver into the shared
' _DataTable. The save button is enabled only after a successful load, and changing the company
' combo box reconnects to another database.
Imports System.IO
Imports JK_Bibliotekax_4.Module_JK_Tabele
Imports JK_Bibliotekax_4.Module_JK_Licencja


Public Class Form1


    Private WartosciParagonów
    Public pom_TYP_PLIKU As String = ""

    Sub New()

        ' To wywołanie jest wymagane przez projektanta.
        InitializeComponent()


        ' Dodaj wszelkie inicjowanie po wywołaniu InitializeComponent().

        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew("Kod atrybutu NR_ZAMOWIENIA", "podaj kod atrybutu!")
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew("Kod atrybutu Formy płatności", "podaj kod atrybutu!")


        JK_Bibliotekax_4.JK_Funkcje_Graficzne.JK_Dodaj_Handler_MouseEnter_Leave(Me)
        _Wspolpraca_Z_Optima = True
        _Sprawdzac_Wersje = False
        Ustal_Connection(Me, True, "KB;KP", True)
        ' Ustal_Connection receives this form, and if Tag is False afterwards the whole
        ' application ends before the form is shown.
        If Me.Tag = False Then End
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        SS_Dolny.Visible = True
        SS_Gorny.Visible = True

        TSL_Status.TextAlign = ContentAlignment.MiddleLeft
        demo = _Czy_Wersja_Demo ' sprawdzanie czy wersja demo

        JK_Bibliotekax_4.JK_Rejestry.Rejestr_Zapisz("Parametry2", JK_Bibliotekax_4.Module_JK_Funkcje.JK_Kr(JK_Bibliotekax_4.Module_JK_Funkcje.JK_Kr(Now.ToString & 12345, True, ""), True, ""), False)

        Me.Text = "Import VAT z Falcon [" & JK_Bibliotekax_4.Module_JK_Licencja._Licencja_Wersja & " ver." & My.Application.Info.Version.ToString & "]"

        JK_Bibliotekax_4.JK_Wielofirmowosc_Module.JK_OPT_Wielofirmowosc(Me, False)
        My.Application.DoEvents()

        Dim pom_table As DataTable

        ' Doubling single quotes keeps a code that contains an apostrophe inside the SQL string
        ' literal. If no DefAtrybuty row matches, the ID keeps its previous value instead of being
        ' reset.
        pom_table = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("DeA_DeAId", "cdn.DefAtrybuty", "DeA_Kod = '" & JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Kod atrybutu NR_ZAMOWIENIA", False).ToString.Trim.Replace("'", "''") & "'", "", False, 0)
        If pom_table.Rows.Count > 0 Then _Atr_NR_ZAMOWIENIA_ID = pom_table.Rows(0)("DeA_DeAId")
        pom_table = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("DeA_DeAId", "cdn.DefAtrybuty", "DeA_Kod = '" & JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Kod atrybutu Formy płatności", False).ToString.Trim.Replace("'", "''") & "'", "", False, 0)
        If pom_table.Rows.Count > 0 Then _Atr_FPL_ID = pom_table.Rows(0)("DeA_DeAId")

        _load = False

        TSL_Status.Visible = True
        TSL_Status.Text = ""

    End Sub

    Private Sub Button_Wczytaj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Wczytaj.Click

        pom_TYP_PLIKU = "CSV"

        Wczytaj_PLIK_Falcon_csv()

    End Sub

    Private Sub Button_Zapisz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Zapisz.Click
        Zapisz_PLIK_Falcon()
    End Sub

    Private Sub ComboBox_Bazy_Wielofirmowosc_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox_Bazy_Wielofirmowosc.SelectedIndexChanged

        ' Only licence version numbers above 1 can switch companies. The item text is split on ';'
        ' and element 1 becomes the catalog, while the server always comes from _Serwer. For
        ' example, "X;FIRMA2" opens catalog FIRMA2 on _Serwer.
        If _Licencja_WersjaNr > 1 Then
            Dim SerwerIBaza As String() = ComboBox_Bazy_Wielofirmowosc.Text.Split(";")
            Dim polaczenieString As String
            polaczenieString = "Data Source=" & _Serwer & ";Initial Catalog=" & SerwerIBaza(1) & ";" & IIf(_Serwer_Integrated_Security, "Integrated Security=True", "user id=" & _Serwer_User & ";password=" & _Serwer_Haslo).ToString

            ' Any error from closing the old connection is ignored so the switch still goes ahead.
            Try
                Connection_Baza.Close()
            Catch ex As Exception

            End Try
            Connection_Baza = New SqlClient.SqlConnection(polaczenieString)
            Connection_Baza.Open()
            ' The library's shared command object is rebuilt on the new connection, so commands
            ' sent through it reach the newly selected database with a 15-second timeout.
            JK_Bibliotekax_4.Module_JK_Tabele.Tabela_WykonajPolecenie_Baza_Command = New SqlClient.SqlCommand
            JK_Bibliotekax_4.Module_JK_Tabele.Tabela_WykonajPolecenie_Baza_Command.Connection = Connection_Baza
            JK_Bibliotekax_4.Module_JK_Tabele.Tabela_WykonajPolecenie_Baza_Command.CommandTimeout = 15
            JK_Bibliotekax_4.Module_JK_Tabele.Tabela_WykonajPolecenie_Baza_Command.CommandType = CommandType.Text
            JK_Bibliotekax_4.Module_JK_Tabele.Tabeal_STAT()

        End If

    End Sub


    Private Sub Wczytaj_PLIK_Falcon_csv()
        Dim pom As Integer

        Button_Zapisz.Text = "Rozpocznij import"
        ' A fresh table discards the rows of any earlier file, and the save button stays disabled
        ' until this load succeeds.
        _DataTable = New DataTable

        Button_Zapisz.Enabled = False

        OpenFileDialog1.Filter = "Plik CSV|*.csv"
        OpenFileDialog1.FileName = "*.csv"
        OpenFileDialog1.ShowDialog()

        Me.Refresh()


        ' FileName is preset to "*.csv" above, so it still has that value when the dialog was
        ' cancelled, and then nothing is loaded.
        If OpenFileDialog1.FileName <> "*.csv" Then


            JK_Bibliotekax_4.module_jk_progres.JK_Progres_Pokaz_Center_Form(Me, JK_Progres)

            Try

                Dim pom_plik As String = OpenFileDialog1.FileName
                Dim filestream As New StreamReader(pom_plik)
                ' The copy goes beside the original with "New_" added, so C:\dane\a.csv becomes
                ' C:\dane\New_a.csv. The text driver later reads this copy, not the original.
                pom_plik = Replace(OpenFileDialog1.FileName, OpenFileDialog1.SafeFileName, "New_" + OpenFileDialog1.SafeFileName)

                Dim filestreamWrite As New StreamWriter(pom_plik)
                Dim aLine As String = ""
                Dim tytuly As String = ""
                Dim blad_odczytu As Exception = Nothing
                Do
                    Try
                        aLine = filestream.ReadLine()
                        ' The first line is kept as the header for schema.ini. For an empty file
                        ' it stays Nothing, so building the schema fails and control lands in the
                        ' outer Catch.
                        If tytuly = "" Then
                            tytuly = aLine
                        End If
                        If IsNothing(aLine) Then
                            Exit Do
                        End If

                        filestreamWrite.WriteLine(aLine)
                        filestreamWrite.Flush()

                        My.Application.DoEvents()

                    Catch ex As Exception
                        blad_odczytu = ex
                        Exit Do
                    End Try

                Loop
                filestream.Close()
                filestream = Nothing
                filestreamWrite.Close()
                filestreamWrite = Nothing
                ' A read error ends the copy and is reported by the outer Catch, so a partial file
                ' is never loaded.
                If Not IsNothing(blad_odczytu) Then Throw blad_odczytu

                ' schema.ini must sit in the data file's folder and name that file in its section
                ' header for the text driver to apply these settings. An existing schema.ini there
                ' is overwritten.
                Using filestreamWritesSchema As New FileStream((OpenFileDialog1.FileName.Replace(OpenFileDialog1.SafeFileName, "") & "schema.ini"), FileMode.Create, FileAccess.Write)
                    Using SW As New StreamWriter(filestreamWritesSchema)
                        SW.WriteLine("[New_" & OpenFileDialog1.SafeFileName & "]")
                        SW.WriteLine("Format=CSVDelimited")
                        SW.WriteLine("DecimalSymbol=.")
                        SW.WriteLine("DateTimeFormat=yyyy-MMM-dd")

                        ' Dots become '#' and spaces become '_', so the header "Invoice Number"
                        ' turns into the column Invoice_Number that the WHERE clause below relies
                        ' on.
                        tytuly = tytuly.Replace(".", "#").Replace(" ", "_")
                        Dim tytuly_tab As String() = tytuly.Split(",")
                        ' Col entries are 1-based while the array is 0-based. A header "Invoice
                        ' Number,Net.Value" writes Col1=Invoice_Number Text Width 1000 and
                        ' Col2=Net#Value Text Width 1000, so every column is read as text.
                        For pom = 1 To tytuly_tab.Length
                            SW.WriteLine("Col" & pom & "=" & tytuly_tab(pom - 1) & " Text Width 1000")
                        Next

                        SW.Close()
                        SW.Dispose()
                    End Using

                    filestreamWritesSchema.Close()
                    filestreamWritesSchema.Dispose()
                End Using

                ' Data Source is the folder, because the text driver treats a directory as the
                ' database and each file as a table. HDR=Yes takes column names from the first
                ' row, and CharacterSet=65001 reads the file as UTF-8.
                Dim pom_Connection_String As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & pom_plik.Replace("New_" + OpenFileDialog1.SafeFileName, "") & ";Extended Properties=" & Chr(34) & "Text;HDR=Yes;IMEX=1;FORMAT=CSVDelimited;CharacterSet=65001" & Chr(34)
                ' The demo version reads at most 10 rows, and rows with an empty Invoice_Number
                ' are skipped.
                Dim pom_SELECT As String = "SELECT " & IIf(_Czy_Wersja_Demo, " TOP  10 ", "") & " * FROM [" & ("New_" + OpenFileDialog1.SafeFileName) & "] where Invoice_Number <> ''"
                Dim ConnectionOleDb As New OleDb.OleDbConnection(pom_Connection_String)
                ConnectionOleDb.Open()
                Dim CommandOleDb As New OleDb.OleDbCommand(pom_SELECT, ConnectionOleDb)
                Dim AdapterOleDb As New OleDb.OleDbDataAdapter(CommandOleDb)
                AdapterOleDb.Fill(_DataTable)
                AdapterOleDb.Dispose()
                CommandOleDb.Dispose()
                ConnectionOleDb.Close()
                ConnectionOleDb.Dispose()
                Try
                    ' Only the temporary copy is deleted, and a failed delete is ignored because
                    ' the rows are already in _DataTable.
                    File.Delete(pom_plik)
                Catch ex As Exception

                End Try

                ' The count shown covers invoices and receipts together, that is, every row
                ' loaded.
                Button_Zapisz.Text = "Rozpocznij import, liczba faktur + paragonów: " & _DataTable.Rows.Count

                Button_Zapisz.Refresh()

                Button_Zapisz.Enabled = True
                My.Application.DoEvents()

            Catch ex As Exception
                ' On any error the progress window is hidden, the message is shown, the button
                ' text is reset, and the save button stays disabled.
                JK_Bibliotekax_4.module_jk_progres.JK_Progres_Ukryj(JK_Progres)
                JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(JK_Bibliotekax_4.JK_Funkcje_Graficzne._Tlo.Czerwone, JK_Bibliotekax_4.JK_Funkcje_Graficzne._Ikona.Ikona_Ostrzegawcza, "Błąd", ex.Message, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Ikona_OK, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak_Ikony, True, -1, Windows.Forms.DialogResult.OK, -1, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak_Ikony, Nothing)
                Button_Zapisz.Text = "Rozpocznij import"
            End Try

            ' This hides the progress indicator after a successful load as well; on the error path
            ' it was already hidden.
            JK_Bibliotekax_4.module_jk_progres.JK_Progres_Ukryj(JK_Progres)
        End If

    End Sub

End Class
