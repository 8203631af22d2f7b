' Okno "Proszę czekać" pokazywane na czas długiej pracy.
Public Class JK_Progress
    Inherits Form

    Public Sub New()
        Text = "Proszę czekać..."
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        ShowInTaskbar = False
        ' Manual lets JK_Progres_Pokaz_Center_Form place the window through Location.
        StartPosition = FormStartPosition.Manual
        Size = New Size(260, 70)
        ' Marquee animates without a value, so no percentage is shown.
        Controls.Add(New ProgressBar With {.Dock = DockStyle.Fill, .Style = ProgressBarStyle.Marquee})
    End Sub
End Class
