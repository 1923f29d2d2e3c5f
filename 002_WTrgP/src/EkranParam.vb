''' <summary>
''' Detects the primary screen's size and stores it in shared state as one of two supported modes,
''' which other code reads from TekRezolucija after NajdiRezolucija has run.
''' </summary>
Public Class EkranParam

    Public Enum Rezolucija
        r1024_768
        r_800_600
    End Enum
    Public Shared TekRezolucija As Rezolucija = Rezolucija.r1024_768

    Public Shared Sub NajdiRezolucija()
        Dim primaryScreen = System.Windows.Forms.Screen.PrimaryScreen
        ' Bounds is the full monitor size, taskbar included, not the working area.
        Dim resolution = primaryScreen.Bounds

        ' Any other resolution leaves TekRezolucija unchanged, which starts as 1024x768.
        If resolution.Width = 800 And resolution.Height = 600 Then
            TekRezolucija = Rezolucija.r_800_600
        ElseIf resolution.Width = 1024 And resolution.Height = 768 Then
            TekRezolucija = Rezolucija.r1024_768
        End If


    End Sub

End Class
