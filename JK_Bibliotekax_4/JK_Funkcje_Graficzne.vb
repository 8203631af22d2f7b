''' <summary>
''' Holds the background and icon choices shared by the message window and the status tree, maps a
''' background choice to a color, and hooks hover styling onto buttons found anywhere inside a
''' control.
''' </summary>
Public Module JK_Funkcje_Graficzne
    Public Enum _Tlo
        Brak
        Czerwony
        Czerwone
    End Enum

    Public Enum _Ikona
        Brak
        Ikona_Ostrzegawcza
        blad
    End Enum

    Public Enum _Button_Ikona
        Brak_Ikony
        Ikona_OK
    End Enum

    Public Enum _TN_Image
        opis
        informacja
        blad
    End Enum

    Public Function Kolor_Tla(ByVal _Tlo_ As _Tlo) As Color
        ' Both red values give MistyRose; Brak gives Color.Empty, which keeps the control's
        ' default background.
        Return IIf(_Tlo_ = _Tlo.Brak, Color.Empty, Color.MistyRose)
    End Function

    ' Znacznik najechania na przyciskach okna: ramka w kolorze FlatAppearance.BorderColor.
    Public Sub JK_Dodaj_Handler_MouseEnter_Leave(ByVal _Kontrolka As Control)
        For Each c As Control In _Kontrolka.Controls
            If TypeOf c Is Button Then
                AddHandler c.MouseEnter, Sub(s, e) CType(s, Button).FlatStyle = FlatStyle.Flat
                AddHandler c.MouseLeave, Sub(s, e) CType(s, Button).FlatStyle = FlatStyle.Standard
            End If
            ' Recursing into every child reaches buttons inside panels too; calling this twice on
            ' one control adds a second pair of handlers.
            JK_Dodaj_Handler_MouseEnter_Leave(c)
        Next
    End Sub
End Module
