Public Module Module_Form_Status
    Public Form_Status As Form
    Public RTB_Status As RichTextBox

    ' Dopisuje wiersz do okna statusu i pokazuje je; "#C", "#S", "#N", "#P" na początku wybiera kolor
    ' i nie jest pokazywany. _Aktywuj = False dopisuje bez wyciągania okna na wierzch (zwykły postęp).
    Public Sub Form_Status_Dodaj_Opis(ByVal _Tekst As String, Optional ByVal _Aktywuj As Boolean = True)
        If Form_Status Is Nothing OrElse Form_Status.IsDisposed Then
            Form_Status = New Form With {.Text = "Status", .Size = New Size(600, 400)}
            RTB_Status = New RichTextBox With {.Dock = DockStyle.Fill, .ReadOnly = True}
            Form_Status.Controls.Add(RTB_Status)
        End If
        Dim kolor As Color = Color.Black
        Select Case Left(_Tekst, 2)
            Case "#C" : kolor = Color.Red
            Case "#S" : kolor = Color.Gray
            Case "#N" : kolor = Color.Blue
            Case "#P" : kolor = Color.DarkOrange
        End Select
        RTB_Status.SelectionStart = RTB_Status.TextLength
        RTB_Status.SelectionColor = kolor
        RTB_Status.AppendText(Bez_Koloru(_Tekst) & vbCrLf)
        Form_Status.Show()
        If _Aktywuj Then Form_Status.Activate()
        RTB_Status.ScrollToCaret()
    End Sub

    ' Tekst bez kodu koloru z początku.
    Public Function Bez_Koloru(ByVal _Tekst As String) As String
        If _Tekst Like "[#][CSNP]*" Then Return Mid(_Tekst, 3)
        Return _Tekst
    End Function
End Module
