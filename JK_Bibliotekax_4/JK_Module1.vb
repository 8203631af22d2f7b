Public Module JK_Module1
    ' Parametry, które program rejestruje; okno opcji pokazuje je i zapisuje.
    Public MyApp_Par_Dodatkowe As New Parametry_Dodatkowe

    Public Class Parametry_Dodatkowe
        Inherits List(Of String)

        ' Rejestruje parametr i zapisuje wartość domyślną, gdy pod tą nazwą nic jeszcze nie ma.
        Public Sub AddNew(ByVal _Nazwa As String, ByVal _Domyslna As String)
            If Not Contains(_Nazwa) Then Add(_Nazwa)
            If Rejestr_Odczytaj(_Nazwa, False) = "" Then Rejestr_Zapisz(_Nazwa, _Domyslna, False)
        End Sub
    End Class

    ' Zgłoszenie złapanego błędu: tekst z komunikatem wyjątku (i wewnętrznego) w oknie statusu i w drzewie pod Błędami.
    Public Sub _Bledy_Obsluga_Komunikatow_Catch(ByVal _Tekst As String, ByVal ex As Exception, ByVal _Tlo_ As _Tlo, ByVal _Ikona_ As _Ikona)
        Dim opis As String = _Tekst & vbCrLf & ex.Message
        If ex.InnerException IsNot Nothing Then opis &= vbCrLf & ex.InnerException.Message
        Form_Status_Dodaj_Opis(opis)
        Form_StatusTree_Opis_AddNew(JK_TreeView._TN_Status.Bledy, opis, JK_TreeView._TN_Poziom.Wszystko, -1, IIf(_Ikona_ = _Ikona.blad, _TN_Image.blad, _TN_Image.informacja), False, _Tlo_, JK_TreeView._TN_Poziom.Wszystko)
    End Sub
End Module
