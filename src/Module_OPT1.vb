' Builds sales VAT register entries through the CDN COM objects from imported data held in
' module-level state: tbl_Faktury feeds Dodaj_Vat, and _DataTable feeds the two Falcon routines.
' Zapisz_PLIK_Falcon drives the Falcon path: it logs out, creates a new CDNBase.Application and
' logs in. It then runs Dodaj_Vat_Falcon for one entry per invoice row and, when receipt grouping
' is ticked on Form1, Dodaj_VatPA_Falcon for a single summary entry over the rows without a VAT
' number. Both Falcon routines share a ByRef counter, so status numbering continues from one to
' the other. Per-document entries are saved only after a duplicate check, and a failing document
' is logged while the loop moves on.
Imports JK_Bibliotekax_4
Module Module_OPT1
    Public Podmioty
    Public GenerujDokumenty_BLAD As Boolean = False
    Public JK_Progres As New JK_Bibliotekax_4.JK_Progress

    ''' <summary>
    ''' Holds the imported Falcon rows; both Falcon routines read its columns by name
    ''' (Invoice_Number, Customer_VAT_Number, Total_excl#_Tax and others), so the column names must
    ''' match those used below.
    ''' </summary>
    Public _DataTable As New DataTable
    Public _load As Boolean = True
    ''' <summary>
    ''' When a row's cleaned NIP equals this value, Dodaj_Vat skips the lookup by NIP and takes the
    ''' customer straight from JK_OPT_Dodaj_KNT_dla_VAT.
    ''' </summary>
    Public _Nip_Nieokreslony As String = ""
    ''' <summary>
    ''' Each element is an ArrayList read by position in Dodaj_Vat; positions up to 21 are read
    ''' before any amount, so a shorter list fails inside that document's Try and is only logged.
    ''' </summary>
    Public tbl_Faktury As New ArrayList
    ''' <summary>
    ''' Only used in the count message of Dodaj_Vat; the loop there runs over tbl_Faktury whatever
    ''' this value is.
    ''' </summary>
    Public liczba_faktur As Integer = 0
    ''' <summary>
    ''' When True, Dodaj_Vat stops after the tenth element of tbl_Faktury; the Falcon routines check
    ''' Module_JK_Licencja._Czy_Wersja_Demo instead of this field.
    ''' </summary>
    Public demo As Boolean = True
    ''' <summary>
    ''' Attribute definition ids written into DeAID of the order-number and payment-method
    ''' attributes in Dodaj_Vat_Falcon; both keep their default 0 unless assigned before that
    ''' routine runs.
    ''' </summary>
    Public _Atr_NR_ZAMOWIENIA_ID As Integer = 0
    Public _Atr_FPL_ID As Integer = 0

    Public Sub Zapisz_PLIK_Falcon()
        ' Any earlier login is closed first and a new CDNBase.Application is created, so the login
        ' below starts from a fresh application object.
        JK_Bibliotekax_4.JK_Module_Optima.Wylogowanie(Nothing, False)
        JK_OPT_Application = New CDNBase.Application
        ' Logs in to the database chosen in the Form1 combo box, passing the "KB;KP" string; if
        ' this returns False nothing is generated and the save button stays enabled.
        If JK_CDN_LogowanieAutomatyczne("KB;KP", Form1.ComboBox_Bazy_Wielofirmowosc) Then
            ' One counter passed ByRef to both routines, so receipt rows are numbered after the
            ' invoice rows in the status messages.
            Dim licznik As Integer = 0
            Dodaj_Vat_Falcon(licznik)
            ' With grouping ticked, Dodaj_Vat_Falcon has taken only rows with a
            ' Customer_VAT_Number and this call sums the rest into one entry; unticked, every row
            ' was already written one by one and no summary is made.
            If Form1.CheckBox_GrupujParagon.Checked Then Dodaj_VatPA_Falcon(licznik)
            JK_Bibliotekax_4.JK_Module_Optima.Wylogowanie(Nothing, False)
            ' Disabled only on the successful-login path; after a failed login the button can be
            ' pressed again.
            Form1.Button_Zapisz.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Each element of tbl_Faktury is an ArrayList by position: 0 is the tax id, 1 the name, 5 the
    ''' document number, 6 the date, net/VAT pairs sit at 7-8, 9-10 and 11-12, and the address is
    ''' 18-19, with the postal code at 20 and the city at 21.
    ''' </summary>
    Public Sub Dodaj_Vat()
        ' With an empty list nothing is sent; only the status label is reset at the end.
        If tbl_Faktury.Count > 0 Then
            ' Counts attempted elements, failed ones included, for the demo limit below.
            Dim e As Integer = 0
            JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("Liczba dokumentów do przeniesienia: " & liczba_faktur, False)
            If demo Then
                JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CWersja DEMO przenosi max 10 dokumentów.", False)
            End If
            For Each el As ArrayList In tbl_Faktury
                e += 1
                JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("Generuję zapisy vat dla kontrahenta: " & el(0).ToString.Trim & vbCrLf & el(1).ToString.Trim & vbCrLf & "Dokument: " & el(5).ToString.Trim, False)
                Form1.TSL_Status.Text = "Generuję zapisy dla: " & el(0).ToString.Trim & vbCrLf & "Dokument: " & el(5).ToString.Trim
                ' DoEvents lets the form repaint the status texts before this document's COM
                ' calls, which block the UI thread.
                System.Windows.Forms.Application.DoEvents()
                Try
                    'Logowanie........
                    JK_OPT_Sesja = JK_OPT_Login.CreateSession
                    Dim JK_VAT As CDNRVAT.VAT = JK_OPT_Sesja.CreateObject("CDN.RejestryVat").AddNew
                    '########################################################################################
                    'kontrahent
                    Dim vKontrahent As CDNHeal.Kontrahent
                    ' True unless the source file type is CSV; it is only used when a customer has
                    ' to be created by JK_OPT_Dodaj_KNT_dla_VAT.
                    Dim v_czy_osoba_fizyczna As Boolean = Form1.pom_TYP_PLIKU <> "CSV"
                    ' The two address parts at positions 18 and 19 are joined with a space and
                    ' trimmed, so an empty second part leaves no trailing space.
                    Dim v_Adres As String = ((el(18) & "").ToString.Trim & " " & (el(19) & "").ToString.Trim).Trim
                    ' Spaces and dashes are stripped, so "12-34 5" becomes "12345", the same form
                    ' used in the lookup filter and the comparison below.
                    Dim v_Nip As String = el(0).ToString.Replace(" ", "").Replace("-", "").Trim
                    Dim v_Nazwa As String = (el(1) & "").ToString.Trim
                    Dim v_KodPocztowy As String = (el(20) & "").ToString
                    Dim v_Miasto As String = (el(21) & "").ToString
                    Dim v_Ulica As String = (el(18) & "").ToString

                    '----------------------------------------------------------------------------------
                    If _Nip_Nieokreslony <> el(0).ToString.Replace(" ", "").Replace("-", "").Trim Then
                        Try
                            ' Item throws when no customer matches the filter, which sends control
                            ' to the Catch that creates one; single quotes are doubled so a quote
                            ' in the value stays inside the filter string.
                            vKontrahent = JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_Nip='" & el(0).ToString.Replace(" ", "").Replace("-", "").Trim.Replace("'", "''") & "'")
                        Catch ex As Exception
                            vKontrahent = JK_Bibliotekax_4.JK_Module_Optima.JK_OPT_Dodaj_KNT_dla_VAT(JK_OPT_Login, JK_OPT_Sesja, JK_VAT, False, False, v_czy_osoba_fizyczna, v_Adres, v_Nip, v_Nip, v_Nazwa, v_KodPocztowy, v_Miasto, v_Ulica, "telefon", "email")
                        End Try
                    Else
                        vKontrahent = JK_Bibliotekax_4.JK_Module_Optima.JK_OPT_Dodaj_KNT_dla_VAT(JK_OPT_Login, JK_OPT_Sesja, JK_VAT, False, False, v_czy_osoba_fizyczna, v_Adres, v_Nip, v_Nip, v_Nazwa, v_KodPocztowy, v_Miasto, v_Ulica, "telefon", "email")
                    End If

                    '########################################################################################
                    '# VAT
                    JK_VAT.Podmiot = vKontrahent
                    ' NipE is copied from the chosen customer so the entry carries that customer's
                    ' tax id rather than the raw text from the list.
                    JK_VAT.NipE = vKontrahent.NipE
                    JK_VAT.JPK_FA = 1
                    JK_VAT.Dokument = el(5).ToString.Trim
                    ' Typ 2 with the register Sprzedaż makes this a sales entry; the Falcon
                    ' routines set the upper-case SPRZEDAŻ instead.
                    JK_VAT.Typ = 2
                    JK_VAT.Rejestr = ("Sprzedaż")
                    JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#S    Ustawiono rejestr: " & JK_VAT.Rejestr)
                    ' The single date at position 6 is assigned as a string to the record,
                    ' operation and issue dates alike.
                    JK_VAT.DataZap = el(6).ToString.Trim
                    JK_VAT.DataOpe = el(6).ToString.Trim
                    JK_VAT.DataWys = el(6).ToString.Trim
                    ' The payment form is always looked up by the name przelew; if Item throws,
                    ' the whole document is abandoned through the outer Catch and logged.
                    JK_VAT.FormaPlatnosci = JK_OPT_Sesja.CreateObject("CDN.FormyPlatnosci").Item("FPl_Nazwa='przelew'")

                    '# Netto
                    Dim JK_ELEM As CDNRVAT.VATElement
                    ' Dots become commas before CDbl, so amounts parse where the comma is the
                    ' decimal separator; a blank or non-numeric net makes CDbl throw before
                    ' AddNew, and that pair is skipped without any message.
                    Try
                        ' A zero net skips the pair, which also keeps the rate formula from
                        ' dividing by zero.
                        If CDbl(el(7).ToString.Replace(".", ",")) <> 0 Then
                            JK_ELEM = JK_VAT.Elementy.AddNew
                            If CDbl(el(8).ToString.Replace(".", ",")) <> 0 Then
                                ' The rate is derived from the amounts and rounded to a whole
                                ' percent: net 100 with VAT 23 gives 23, and net 81.30 with VAT
                                ' 18.70 gives 23.0012, which rounds to 23.
                                JK_ELEM.Stawka = Math.Round((CDbl(el(8).ToString.Replace(".", ",")) * 100) / CDbl(el(7).ToString.Replace(".", ",")), 0, MidpointRounding.AwayFromZero)
                                JK_ELEM.Flaga = 2
                            Else
                                ' A zero VAT amount with a non-zero net gives rate 0 instead of
                                ' running the formula.
                                JK_ELEM.Stawka = 0
                                JK_ELEM.Flaga = 2
                            End If
                            JK_ELEM.Odliczenia = 1
                            JK_ELEM.Netto = el(7).ToString.Replace(".", ",")
                            JK_ELEM.VAT = el(8).ToString.Replace(".", ",")
                            ' Any pair with a negative net marks the whole entry as a correction;
                            ' a positive pair afterwards does not clear it.
                            If JK_ELEM.Netto < 0 Then
                                JK_VAT.Korekta = 1
                            End If
                        End If
                    Catch ex As Exception

                    End Try

                    ' The second and third net/VAT pairs, at positions 9-10 and 11-12, follow
                    ' exactly the rules of the first pair, each in its own Try.
                    If el.Count > 9 Then
                        Try
                            If CDbl(el(9).ToString.Replace(".", ",")) <> 0 Then
                                JK_ELEM = JK_VAT.Elementy.AddNew
                                If CDbl(el(10).ToString.Replace(".", ",")) <> 0 Then
                                    JK_ELEM.Stawka = Math.Round((CDbl(el(10).ToString.Replace(".", ",")) * 100) / CDbl(el(9).ToString.Replace(".", ",")), 0, MidpointRounding.AwayFromZero)
                                    JK_ELEM.Flaga = 2
                                Else
                                    JK_ELEM.Stawka = 0
                                    JK_ELEM.Flaga = 2
                                End If
                                JK_ELEM.Odliczenia = 1
                                JK_ELEM.Netto = el(9).ToString.Replace(".", ",")
                                JK_ELEM.VAT = el(10).ToString.Replace(".", ",")
                                If JK_ELEM.Netto < 0 Then
                                    JK_VAT.Korekta = 1
                                End If
                            End If
                        Catch ex As Exception

                        End Try
                    End If

                    If el.Count > 11 Then
                        Try
                            If CDbl(el(11).ToString.Replace(".", ",")) <> 0 Then
                                JK_ELEM = JK_VAT.Elementy.AddNew
                                If CDbl(el(12).ToString.Replace(".", ",")) <> 0 Then
                                    JK_ELEM.Stawka = Math.Round((CDbl(el(12).ToString.Replace(".", ",")) * 100) / CDbl(el(11).ToString.Replace(".", ",")), 0, MidpointRounding.AwayFromZero)
                                    JK_ELEM.Flaga = 2
                                Else
                                    JK_ELEM.Stawka = 0
                                    JK_ELEM.Flaga = 2
                                End If
                                JK_ELEM.Odliczenia = 1
                                JK_ELEM.Netto = el(11).ToString.Replace(".", ",")
                                JK_ELEM.VAT = el(12).ToString.Replace(".", ",")
                                If JK_ELEM.Netto < 0 Then
                                    JK_VAT.Korekta = 1
                                End If
                            End If
                        Catch ex As Exception

                        End Try
                    End If
                    ' A non-empty result holds the ids of matching entries; then the session is
                    ' not saved, the new entry is dropped with it and the ids are logged.
                    Dim Id As String = JK_VAT.SprawdzDuplikatVATEx
                    If Id = "" Then
                        JK_OPT_Sesja.Save()
                    Else
                        JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! - duplikacja z dokumentem(ami): " & Id)
                    End If
                Catch ex As Exception
                    ' When an inner exception exists its message is logged after the outer one,
                    ' since the outer message alone may not say what failed.
                    If Not IsNothing(ex.InnerException) Then
                        JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " & vbCrLf & ex.Message & vbCrLf & ex.InnerException.Message)
                    Else
                        JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " & vbCrLf & ex.Message)
                    End If
                Finally
                End Try

                ' The check runs after the document is handled, so in demo mode at most ten
                ' elements are attempted, failed ones included, before the loop ends.
                If e >= 10 And demo = True Then
                    JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CWersja DEMO przenosi max 10 dokumentów!", False)
                    Exit For
                End If
            Next
            ' Logs out once after the whole list, so every session created in the loop used the
            ' same login.
            JK_Bibliotekax_4.JK_Module_Optima.Wylogowanie(Nothing, False)
            System.Windows.Forms.Application.DoEvents()
        End If


        ' The status label is shown again and cleared whether or not anything was processed.
        Form1.TSL_Status.Visible = True
        Form1.TSL_Status.Text = ""



    End Sub


    '**************************************************
    'Falcon
    '**************************************************


    Public Sub Dodaj_Vat_Falcon(ByRef licznik As Integer)

        ' Writes one sales VAT entry per selected row and advances the caller's counter for every
        ' row, skipped ones included.
        If _DataTable.Rows.Count > 0 Then
            Dim tbl As Data.DataRow()
            ' With grouping ticked only rows having a Customer_VAT_Number come here, leaving null
            ' ones to Dodaj_VatPA_Falcon; unticked, Select without a filter returns every row.
            If Form1.CheckBox_GrupujParagon.Checked Then
                'Wyszukaj wiersze z numerem VAT_ID
                tbl = _DataTable.Select("not [Customer_VAT_Number] is null")
            Else
                tbl = _DataTable.Select

            End If
            ' Total used in the progress texts, so the third of forty rows reads "(3 z 40 )".
            Dim licznik_dokumentow As Integer = tbl.Length
            JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis(IIf(JK_Bibliotekax_4.Module_JK_Licencja._Czy_Wersja_Demo, "#C", "") & "Liczba dokumentów do przeniesienia: " & licznik_dokumentow & IIf(JK_Bibliotekax_4.Module_JK_Licencja._Czy_Wersja_Demo, " - wersja DEMO przenosi max 10 dokumentów.", ""), False)
            JK_Bibliotekax_4.Module_Form_StatusTree.Form_StatusTree_Opis_AddNew(JK_TreeView._TN_Status.Bledy, "Liczba dokumentów do przeniesienia: " & licznik_dokumentow & " - wersja DEMO przenosi max 10 dokumentów.", JK_TreeView._TN_Poziom.Wszystko, -1, JK_Funkcje_Graficzne._TN_Image.opis, False, JK_Funkcje_Graficzne._Tlo.Brak, JK_TreeView._TN_Poziom.Wszystko)

            For Each rowx As Data.DataRow In tbl
                licznik += 1
                ' Voided rows are compared case-insensitively and only logged as skipped; rows
                ' with an empty Invoice_Number are passed over without a message, though both
                ' still advance licznik.
                If (rowx("Status") & "").Trim.ToUpper <> "voided".ToUpper Then
                    If rowx("Invoice_Number").ToString <> "" Then
                        Try
                            Form1.TSL_Status.TextAlign = ContentAlignment.MiddleLeft
                            Form1.TSL_Status.Font = New Font(Form1.TSL_Status.Font.SystemFontName, 8, FontStyle.Regular)
                            ' When billing name and company are both blank the customer is shown
                            ' as Paragon in all three status outputs.
                            JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("(" & licznik & " z " & licznik_dokumentow & " ) Generuję zapisy VAT dla kontrahenta: " & IIf((rowx("Billing_Address_Name") & " " & rowx("Billing_Address_Company")).ToString.Trim = "", "Paragon", rowx("Billing_Address_Name") & " " & rowx("Billing_Address_Company")).ToString.Trim, False)
                            JK_Bibliotekax_4.Module_Form_StatusTree.Form_StatusTree_Opis_AddNew(JK_TreeView._TN_Status.Informacje, "(" & licznik & " z " & licznik_dokumentow & " ) Generuję zapisy VAT dla kontrahenta: " & IIf((rowx("Billing_Address_Name") & " " & rowx("Billing_Address_Company")).ToString.Trim = "", "Paragon", rowx("Billing_Address_Name") & " " & rowx("Billing_Address_Company")).ToString.Trim, JK_TreeView._TN_Poziom.Wszystko, -1, JK_Funkcje_Graficzne._TN_Image.informacja, False, JK_Funkcje_Graficzne._Tlo.Brak, JK_TreeView._TN_Poziom.Wszystko)


                            Form1.TSL_Status.Text = "(" & licznik & " z " & licznik_dokumentow & " ) Generuję zapisy VAT dla kontrahenta: " & vbCrLf & IIf((rowx("Billing_Address_Name") & " " & rowx("Billing_Address_Company")).ToString.Trim = "", "Paragon", rowx("Billing_Address_Name") & " " & rowx("Billing_Address_Company")).ToString.Trim
                            System.Windows.Forms.Application.DoEvents()
                            'Logowanie........
                            JK_OPT_Sesja = JK_OPT_Login.CreateSession
                            Dim JK_VAT As CDNRVAT.VAT = JK_OPT_Sesja.CreateObject("CDN.RejestryVat").AddNew
                            '########################################################################################
                            'kontrahent
                            Dim vKontrahent As New CDNHeal.Kontrahent
                            Dim v_czy_osoba_fizyczna As Boolean = Form1.pom_TYP_PLIKU <> "CSV"
                            ' The two billing address lines are joined and trimmed, and the same
                            ' string is later passed as the street as well.
                            Dim v_Adres As String = (rowx("Billing_Address_Line_1").ToString.Trim & " " & rowx("Billing_Address_Line_2").ToString.Trim).Trim
                            ' Spaces and dashes are removed from the VAT number before it is
                            ' passed on for customer creation.
                            Dim v_Nip As String = rowx("Customer_VAT_Number").ToString.Replace(" ", "").Replace("-", "").Trim
                            Dim v_Nazwa As String = (rowx("Billing_Address_Name") & " " & rowx("Billing_Address_Company")).ToString.Trim
                            Dim v_KodPocztowy As String = rowx("Billing_Address_Zip_code").ToString
                            Dim v_Miasto As String = rowx("Billing_Address_City").ToString
                            Dim v_Ulica As String = v_Adres

                            ' The order number and the payment method go into entry attributes;
                            ' any failure there is swallowed so that a missing attribute
                            ' definition does not stop the entry.
                            Dim v_Atr_NR_ZAMOWIENIA As CDNRVAT.AtrybutVATClass
                            Try
                                v_Atr_NR_ZAMOWIENIA = JK_VAT.Atrybuty.AddNew
                                v_Atr_NR_ZAMOWIENIA.DeAID = _Atr_NR_ZAMOWIENIA_ID
                                v_Atr_NR_ZAMOWIENIA.WartoscTxt = rowx("Order_Number").ToString
                            Catch exAtr As Exception
                                JK_Bibliotekax_4.Module_JK_Funkcje.oo()
                            End Try

                            Dim v_Atr_FPL As CDNRVAT.AtrybutVATClass
                            Try
                                v_Atr_FPL = JK_VAT.Atrybuty.AddNew
                                v_Atr_FPL.DeAID = _Atr_FPL_ID
                                v_Atr_FPL.WartoscTxt = rowx("Payment_Method").ToString
                            Catch exAtr As Exception
                                JK_Bibliotekax_4.Module_JK_Funkcje.oo()
                            End Try

                            '----------------------------------------------------------------------------------

                            If rowx("Customer_VAT_Number").ToString.Trim <> "" Then
                                Try
                                    ' If no customer has this NIP, Item throws and a customer is
                                    ' created with the email and shipping country from the row, or
                                    ' !NIEOKREŚLONY! is used when that option is chosen on Form1.
                                    vKontrahent = JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_Nip='" & IIf(JK_Bibliotekax_4.Module_JK_Funkcje.JK_Null(rowx("Customer_VAT_Number"), "").ToString.Trim = "", "Paragon", JK_Bibliotekax_4.Module_JK_Funkcje.JK_Null(rowx("Customer_VAT_Number"), "")).ToString.Replace(" ", "").Replace("-", "").Trim.Replace("'", "''") & "'")
                                Catch ex As Exception

                                    vKontrahent = JK_Bibliotekax_4.JK_Module_Optima.JK_OPT_Dodaj_KNT_dla_VAT(JK_OPT_Login, JK_OPT_Sesja, Form1.RadioButton_Nieokreslony.Checked, v_czy_osoba_fizyczna, v_Adres, v_Nip, v_Nip, v_Nazwa, v_KodPocztowy, v_Miasto, v_Ulica, "", rowx("Customer_Email") & "", rowx("Shipping_Address_Country") & "", "Polska")
                                End Try
                            Else

                                ' With grouping ticked this branch is reached only by a non-null
                                ' but blank Customer_VAT_Number, because null ones were filtered
                                ' out by the Select above.
                                JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#PBłąd dodawania kontrahenta (brak NIP-u): " & v_Nazwa.Trim & "|" & "Użyję kontrahenta: !NIEOKREŚLONY!")
                                vKontrahent = JK_Bibliotekax_4.JK_Module_Optima.JK_OPT_Dodaj_KNT_dla_VAT(JK_OPT_Login, JK_OPT_Sesja, JK_VAT, True, v_czy_osoba_fizyczna, v_Adres, v_Nip, v_Nip, v_Nazwa, v_KodPocztowy, v_Miasto, v_Ulica, "", "", "Polska")

                            End If

                            JK_VAT.Podmiot = vKontrahent
                            ' Subject type and NipE are both copied from the customer found or
                            ' created above.
                            JK_VAT.PodmiotTyp = vKontrahent.PodmiotTyp
                            JK_VAT.NipE = vKontrahent.NipE
                            JK_VAT.Dokument = rowx("Invoice_Number")
                            JK_VAT.JPK_FA = 1
                            JK_VAT.Typ = 2 'Sprzedaż
                            JK_VAT.Rejestr = ("SPRZEDAŻ")
                            JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#S    Ustawiono rejestr: " & JK_VAT.Rejestr)

                            'data
                            Dim v_data As String = Mid(rowx("Issue_Date").ToString, 1, 10).Trim   '2017-04-26
                            ' The first ten characters take the date part of a timestamp; when
                            ' Issue_Date is blank the date part of Payment_Date is used for all
                            ' three dates.
                            If v_data = "" Then v_data = Mid(rowx("Payment_Date").ToString, 1, 10).Trim

                            JK_VAT.DataZap = v_data
                            JK_VAT.DataOpe = v_data
                            JK_VAT.DataWys = v_data
                            JK_VAT.FormaPlatnosci = JK_OPT_Sesja.CreateObject("CDN.FormyPlatnosci").Item("FPl_Nazwa='przelew'")
                            ' The currency is found by the upper-cased Currency symbol; an unknown
                            ' symbol makes Item throw and the row is abandoned through the Catch.
                            Dim v_Waluta As CDNHeal.Waluta = JK_OPT_Sesja.CreateObject("CDN.Waluty").Item("WNa_Symbol='" & (rowx("Currency") & "").Trim.ToUpper.Replace("'", "''") & "'")
                            JK_VAT.Waluta = v_Waluta
                            JK_VAT.WalutaDoVAT = v_Waluta
                            '----------------------------------------------------------------------------------------------------------------------------------------------------
                            'Przelicz wszystkie kwoty po zmianie walut
                            JK_VAT.PrzeliczPoZmianieWaluty("Waluta")
                            '----------------------------------------------------------------------------------------------------------------------------------------------------

                            '-------------------------------------------------------------------------------------------------
                            '# Netto
                            Dim JK_ELEM As CDNRVAT.VATElement
                            ' Exactly one element is added per row, carrying the row's totals.
                            JK_ELEM = JK_VAT.Elementy.AddNew

                            ' With a non-zero net the rate comes from the tax total; blank totals
                            ' make CDbl throw here, which abandons the row.
                            If CDbl(rowx("Total_excl#_Tax").ToString.Replace(".", ",")) <> 0 Then
                                If CDbl(rowx("Taxes_Total").ToString.Replace(".", ",")) = 0 Then
                                    JK_ELEM.Stawka = 0
                                Else
                                    ' The rate is rounded to two decimals and then converted by
                                    ' CInt, which rounds halves to even: 23.0012 gives 23.00 and
                                    ' 23, while 8.50 gives 8.
                                    JK_ELEM.Stawka = CInt(Math.Round((CDbl(rowx("Taxes_Total").ToString.Replace(".", ",")) * 100) / CDbl(rowx("Total_excl#_Tax").ToString.Replace(".", ",")), 2, MidpointRounding.AwayFromZero))
                                End If
                                JK_ELEM.Odliczenia = 1
                                JK_ELEM.RodzajZakupu = 4
                                JK_ELEM.Netto = CDbl((rowx("Total_excl#_Tax") & "").ToString.Replace(".", ","))
                                JK_ELEM.VAT = CDbl(IIf((rowx("Taxes_Total") & "").ToString.Replace(".", ",").Trim = "", 0, (rowx("Taxes_Total") & "").ToString.Replace(".", ",").Trim))

                            Else
                                ' A zero net is read as a refund: Refunds_Total is negated into
                                ' the net, so a refund of 50 becomes Netto -50 with rate and VAT
                                ' both 0.
                                JK_ELEM.Stawka = 0
                                JK_ELEM.Odliczenia = 1
                                JK_ELEM.RodzajZakupu = 4
                                JK_ELEM.Netto = CDbl((rowx("Refunds_Total") & "").ToString.Replace(".", ",")) * -1
                                JK_ELEM.VAT = 0
                            End If
                            '---------------------------------------------------------------------------------------------------------------

                            If (rowx("Status") & "").Trim.ToUpper = "refunded".ToUpper Or (rowx("Status") & "").Trim.ToUpper = "partially refunded".ToUpper Then
                                JK_VAT.Korekta = 1
                            End If
                            ' A non-empty result lists matching entries; the row is then logged in
                            ' both outputs and its session is not saved.
                            Dim Id As String = JK_VAT.SprawdzDuplikatVATEx
                            If Id = "" Then
                                JK_OPT_Sesja.Save()
                            Else
                                JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! - duplikacja z dokumentem(ami)(VanID): " & Id)
                                JK_Bibliotekax_4.Module_Form_StatusTree.Form_StatusTree_Opis_AddNew(JK_Bibliotekax_4.JK_TreeView._TN_Status.Bledy, "Błąd generowania zapisu VAT! - duplikacja z dokumentem(ami)(VanID): " & Id, JK_Bibliotekax_4.JK_TreeView._TN_Poziom.Wszystko_2, -1, JK_Bibliotekax_4.JK_Funkcje_Graficzne._TN_Image.blad, False, JK_Bibliotekax_4.JK_Funkcje_Graficzne._Tlo.Czerwony, JK_Bibliotekax_4.JK_TreeView._TN_Poziom.Wszystko_2)
                            End If
                        Catch ex As Exception
                            ' Errors go through the shared handler with a red background and error
                            ' icon, and the loop continues with the next row.
                            JK_Bibliotekax_4.JK_Module1._Bledy_Obsluga_Komunikatow_Catch("#CBłąd generowania zapisu VAT! ", ex, JK_Bibliotekax_4.JK_Funkcje_Graficzne._Tlo.Czerwony, JK_Bibliotekax_4.JK_Funkcje_Graficzne._Ikona.blad)
                        Finally
                        End Try
                    End If
                Else
                    ' Voided rows are reported with their invoice number in both logs and on the
                    ' status label.
                    JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#N(" & licznik & " z " & licznik_dokumentow & " ) Pomijam zapisy VAT (" & rowx("Invoice_Number") & ") dla kontrahenta: " & IIf((rowx("Billing_Address_Name") & " " & rowx("Billing_Address_Company")).ToString.Trim = "", "Paragon", rowx("Billing_Address_Name") & " " & rowx("Billing_Address_Company")).ToString.Trim)
                    JK_Bibliotekax_4.Module_Form_StatusTree.Form_StatusTree_Opis_AddNew(JK_TreeView._TN_Status.Informacje, "#N(" & licznik & " z " & licznik_dokumentow & " ) Pomijam zapisy VAT (" & rowx("Invoice_Number") & ") dla kontrahenta: " & IIf((rowx("Billing_Address_Name") & " " & rowx("Billing_Address_Company")).ToString.Trim = "", "Paragon", rowx("Billing_Address_Name") & " " & rowx("Billing_Address_Company")).ToString.Trim, JK_TreeView._TN_Poziom.Wszystko, -1, JK_Funkcje_Graficzne._TN_Image.informacja, False, JK_Funkcje_Graficzne._Tlo.Brak, JK_TreeView._TN_Poziom.Wszystko)


                    Form1.TSL_Status.Text = "(" & licznik & " z " & licznik_dokumentow & " ) Pomijam zapisy VAT (" & rowx("Invoice_Number") & ") dla kontrahenta: " & vbCrLf & IIf((rowx("Billing_Address_Name") & " " & rowx("Billing_Address_Company")).ToString.Trim = "", "Paragon", rowx("Billing_Address_Name") & " " & rowx("Billing_Address_Company")).ToString.Trim


                End If

            Next

            ' In demo mode a closing notice is written to both the status list and the status
            ' tree.
            If JK_Bibliotekax_4.Module_JK_Licencja._Czy_Wersja_Demo Then
                JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CWersja DEMO przenosi max 10 dokumentów.", False)
                JK_Bibliotekax_4.Module_Form_StatusTree.Form_StatusTree_Opis_AddNew(JK_Bibliotekax_4.JK_TreeView._TN_Status.Bledy, "Wersja DEMO przenosi max 10 dokumentów.", JK_Bibliotekax_4.JK_TreeView._TN_Poziom.Wszystko, -1, JK_Bibliotekax_4.JK_Funkcje_Graficzne._TN_Image.blad, False, JK_Bibliotekax_4.JK_Funkcje_Graficzne._Tlo.Czerwony, JK_Bibliotekax_4.JK_TreeView._TN_Poziom.Wszystko)

            End If
            System.Windows.Forms.Application.DoEvents()

        End If
        Form1.TSL_Status.Visible = True
        Form1.TSL_Status.Text = ""
    End Sub

    Public Sub Dodaj_VatPA_Falcon(ByRef licznik As Integer)

        ' Sums net and VAT over the selected rows and writes them as one sales entry named after
        ' the month of the first selected row.
        If _DataTable.Rows.Count > 0 Then
            ' Counts every row of _DataTable, not only the selected ones, so the total in these
            ' messages is the full table size.
            Dim licznik_dokumentow_aktualny As Integer = _DataTable.Rows.Count
            JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis(IIf(JK_Bibliotekax_4.Module_JK_Licencja._Czy_Wersja_Demo, "#C", "") & "Liczba dokumentów do przeniesienia: " & licznik_dokumentow_aktualny & IIf(JK_Bibliotekax_4.Module_JK_Licencja._Czy_Wersja_Demo, " - wersja DEMO przenosi max 10 dokumentów.", ""), False)

            Dim tbl As Data.DataRow()
            ' With grouping ticked only rows with a null Customer_VAT_Number are summed; unticked,
            ' Select returns every row, though Zapisz_PLIK_Falcon calls this routine only when
            ' grouping is ticked.
            If Form1.CheckBox_GrupujParagon.Checked Then
                'Wyszukaj wiersze z numerem VAT_ID
                tbl = _DataTable.Select("[Customer_VAT_Number] is null")
            Else
                tbl = _DataTable.Select

            End If

            ' Both sums start at 0 and only grow in the loop; nothing is written per row.
            Dim v_NET As Double
            Dim v_VAT As Double
            For Each rowx As Data.DataRow In tbl
                licznik += 1

                JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("(" & licznik & " z " & licznik_dokumentow_aktualny & " ) Generuję zapisy VAT dla kontrahenta: " & IIf(JK_Bibliotekax_4.Module_JK_Funkcje.JK_Null(rowx("biz_name"), "").ToString.Trim = "", "Paragon", JK_Bibliotekax_4.Module_JK_Funkcje.JK_Null(rowx("biz_name"), "")), False)

                Form1.TSL_Status.Text = "(" & licznik & " z " & licznik_dokumentow_aktualny & " ) Generuję zapisy VAT dla kontrahenta: " & IIf(JK_Bibliotekax_4.Module_JK_Funkcje.JK_Null(rowx("biz_name"), "").ToString.Trim = "", "Paragon", JK_Bibliotekax_4.Module_JK_Funkcje.JK_Null(rowx("biz_name"), ""))

                System.Windows.Forms.Application.DoEvents()
                ' Blank amounts count as 0, and dots become commas before CDbl; a non-numeric
                ' amount throws outside the Try and ends the routine.
                v_NET += CDbl(IIf((rowx("net_value") & "").ToString.Replace(".", ",").Trim = "", 0, (rowx("net_value") & "").ToString.Replace(".", ",").Trim))
                v_VAT += CDbl(IIf((rowx("vat_value") & "").ToString.Replace(".", ",").Trim = "", 0, (rowx("vat_value") & "").ToString.Replace(".", ",").Trim))
            Next
            ' An empty selection makes tbl(0) throw inside this Try, so that case ends with a
            ' logged error and nothing saved.
            Try
                'Logowanie........
                JK_OPT_Sesja = JK_OPT_Login.CreateSession
                Dim JK_VAT As CDNRVAT.VAT = JK_OPT_Sesja.CreateObject("CDN.RejestryVat").AddNew
                '########################################################################################
                'kontrahent
                Dim vKontrahent As New CDNHeal.Kontrahent
                ' Column 1 of the first selected row is read as a date, moved to the first of its
                ' month, advanced one month and stepped back one day, so the 26th of April becomes
                ' the 30th of April, shown as year and month.
                vKontrahent.Nazwa1 = "Paragony z " & DateAdd(DateInterval.Month, 1, CDate(Format(CDate(tbl(0)(1)), "yyyy-MM-01"))).AddDays(-1).ToString("yyyy-MM")
                vKontrahent.Nazwa2 = ""
                vKontrahent.Nazwa3 = ""
                vKontrahent.Adres2 = ""
                ' A new Kontrahent with only its names set becomes the subject, so no customer is
                ' looked up or created for the summary.
                JK_VAT.Podmiot = vKontrahent
                JK_VAT.NipE = vKontrahent.NipE


                '########################################################################################
                '# VAT
                JK_VAT.Dokument = "Paragony z " & DateAdd(DateInterval.Month, 1, CDate(Format(CDate(tbl(0)(1)), "yyyy-MM-01"))).AddDays(-1).ToString("yyyy-MM")
                JK_VAT.JPK_FA = 1
                JK_VAT.Typ = 2
                JK_VAT.Rejestr = ("SPRZEDAŻ")
                JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#S    Ustawiono rejestr: " & JK_VAT.Rejestr)
                ' The same month-end step, here from the first ten characters of issue_date, sets
                ' all three dates; the name and number use column 1, so they agree with the dates
                ' only when both columns fall in the same month.
                JK_VAT.DataZap = DateAdd(DateInterval.Month, 1, CDate(Format(CDate(Left(tbl(0)("issue_date").ToString, 10)), "yyyy-MM-01"))).AddDays(-1)
                JK_VAT.DataOpe = DateAdd(DateInterval.Month, 1, CDate(Format(CDate(Left(tbl(0)("issue_date").ToString, 10)), "yyyy-MM-01"))).AddDays(-1)
                JK_VAT.DataWys = DateAdd(DateInterval.Month, 1, CDate(Format(CDate(Left(tbl(0)("issue_date").ToString, 10)), "yyyy-MM-01"))).AddDays(-1)
                JK_VAT.FormaPlatnosci = JK_OPT_Sesja.CreateObject("CDN.FormyPlatnosci").Item("FPl_Nazwa='przelew'")

                Dim JK_ELEM As CDNRVAT.VATElement
                JK_ELEM = JK_VAT.Elementy.AddNew
                ' The rate is taken from the first selected row only and multiplied by 100, so a
                ' vat_rate of 0.23 gives 23; rows with other rates are still summed into this
                ' single element.
                JK_ELEM.Stawka = CDbl(IIf((tbl(0)("vat_rate") & "").ToString.Replace(".", ",").Trim = "", 0, (tbl(0)("vat_rate") & "").ToString.Replace(".", ",").Trim)) * 100
                JK_ELEM.Odliczenia = 1
                JK_ELEM.RodzajZakupu = 4
                ' The summed net and VAT are written as they are, not recomputed from the rate.
                JK_ELEM.Netto = v_NET
                JK_ELEM.VAT = v_VAT
                ' Unlike the per-invoice path, no duplicate check runs before this Save.
                JK_OPT_Sesja.Save()
            Catch ex As Exception
                ' Both the outer and, when present, the inner exception message are logged.
                If Not IsNothing(ex.InnerException) Then
                    JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " & vbCrLf & ex.Message & vbCrLf & ex.InnerException.Message)
                Else
                    JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " & vbCrLf & ex.Message)
                End If
            Finally
            End Try
            ' The demo notice is only a message here; the sums above cover every selected row.
            If JK_Bibliotekax_4.Module_JK_Licencja._Czy_Wersja_Demo Then
                JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CWersja DEMO przenosi max 10 dokumentów.", False)
            End If
            System.Windows.Forms.Application.DoEvents()
        End If


        ' The status label is shown again and cleared whether or not anything was written.
        Form1.TSL_Status.Visible = True
        Form1.TSL_Status.Text = ""
    End Sub

End Module
