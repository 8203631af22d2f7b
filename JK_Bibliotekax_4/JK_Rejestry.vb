' Ustawienia programu w rejestrze bieżącego użytkownika (Mono trzyma go w plikach).
Public Module JK_Rejestry
    ' _Wspolne: klucz wspólny programów JK (połączenie, operator), inaczej klucz tego programu.
    Private Function Klucz(ByVal _Wspolne As Boolean) As String
        Return "Software\JK" & IIf(_Wspolne, "", "\" & Application.ProductName)
    End Function

    Public Sub Rejestr_Zapisz(ByVal _Nazwa As String, ByVal _Wartosc As String, ByVal _Wspolne As Boolean)
        Using k = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(Klucz(_Wspolne))
            k.SetValue(_Nazwa, _Wartosc)
        End Using
    End Sub

    ' Nazwa nigdy nie zapisana daje "".
    Public Function Rejestr_Odczytaj(ByVal _Nazwa As String, ByVal _Wspolne As Boolean) As String
        Using k = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(Klucz(_Wspolne))
            Return k.GetValue(_Nazwa, "").ToString
        End Using
    End Function
End Module
