' Okno bazowe programów: górny pasek z "Opcje", dolny pasek statusu.
Public Class Form_Pusta
    Inherits Form

    ''' <summary>
    ''' One options window per main form, reused on every Opcje click; Pokaz reloads its rows each
    ''' time.
    ''' </summary>
    Public SS_Gorny As New StatusStrip With {.Dock = DockStyle.Top}
    Public SS_Dolny As New StatusStrip With {.Dock = DockStyle.Bottom}
    Public TSL_Status As New ToolStripStatusLabel With {.Spring = True}
    Public _Form_Opcje As New Form_Opcje With {.StartPosition = FormStartPosition.Manual}

    Public Sub New()
        ' An empty reason clears the error label, and saving on OK happens inside Pokaz, so the
        ' result is ignored here.
        SS_Gorny.Items.Add("Opcje", Nothing, Sub() _Form_Opcje.Pokaz(""))
        SS_Dolny.Items.Add(TSL_Status)
        Controls.Add(SS_Gorny)
        Controls.Add(SS_Dolny)
    End Sub
End Class
