Public Module Module_JK_Funkcje
    ' Kodowanie tekstu (np. znacznik czasu w "Parametry2"); nikt go nie odczytuje z powrotem.
    Public Function JK_Kr(ByVal _Tekst As String, ByVal _Koduj As Boolean, ByVal _Klucz As String) As String
        Return Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(_Klucz & _Tekst))
    End Function

    Public Function JK_Null(ByVal _Wartosc As Object, ByVal _Domyslna As Object) As Object
        If _Wartosc Is Nothing OrElse IsDBNull(_Wartosc) Then Return _Domyslna
        Return _Wartosc
    End Function

    ' Puste miejsce wołane z bloków Catch.
    Public Sub oo()
    End Sub
End Module
