' Zastępnik (stand-in) sprawdzania licencji producenta, którego tu nie ma: zawsze odmawia,
' więc program działa jako DEMO. Żaden klucz, ustawienie ani data tego nie zmienia.
Public Module Module_JK_Licencja
    Public ReadOnly _Czy_Wersja_Demo As Boolean = True
    Public ReadOnly _Licencja_Wersja As String = "DEMO"
    Public ReadOnly _Licencja_WersjaNr As Integer = 0

    ' Ustawienia programu; sprawdzanie wersji na serwerze producenta nie jest tu odtwarzane.
    Public _Wspolpraca_Z_Optima As Boolean = False
    Public _Sprawdzac_Wersje As Boolean = False
End Module
