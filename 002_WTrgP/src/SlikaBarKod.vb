''' <summary>
''' Slika na bar-kod (Code 128, mnozestvo B) za izvestaite, kako sto etiketite go crtaat so Code_B.
''' </summary>
Public Class SlikaBarKod

    Private Const Karakteri As String = " !""#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~"
    Private Const StartB As String = "11010010000"
    Private Const Stop128 As String = "1100011101011"

    ''' <summary>Obrascite 0 do 102 na Code 128, po 11 moduli ("1" crta, "0" praznina).</summary>
    Private Shared ReadOnly Code_B As String() = { _
        "11011001100", "11001101100", "11001100110", "10010011000", "10010001100", _
        "10001001100", "10011001000", "10011000100", "10001100100", "11001001000", _
        "11001000100", "11000100100", "10110011100", "10011011100", "10011001110", _
        "10111001100", "10011101100", "10011100110", "11001110010", "11001011100", _
        "11001001110", "11011100100", "11001110100", "11101101110", "11101001100", _
        "11100101100", "11100100110", "11101100100", "11100110100", "11100110010", _
        "11011011000", "11011000110", "11000110110", "10100011000", "10001011000", _
        "10001000110", "10110001000", "10001101000", "10001100010", "11010001000", _
        "11000101000", "11000100010", "10110111000", "10110001110", "10001101110", _
        "10111011000", "10111000110", "10001110110", "11101110110", "11010001110", _
        "11000101110", "11011101000", "11011100010", "11011101110", "11101011000", _
        "11101000110", "11100010110", "11101101000", "11101100010", "11100011010", _
        "11101111010", "11001000010", "11110001010", "10100110000", "10100001100", _
        "10010110000", "10010000110", "10000101100", "10000100110", "10110010000", _
        "10110000100", "10011010000", "10011000010", "10000110100", "10000110010", _
        "11000010010", "11001010000", "11110111010", "11000010100", "10001111010", _
        "10100111100", "10010111100", "10010011110", "10111100100", "10011110100", _
        "10011110010", "11110100100", "11110010100", "11110010010", "11011011110", _
        "11011110110", "11110110110", "10101111000", "10100011110", "10001011110", _
        "10111101000", "10111100010", "11110101000", "11110100010", "10111011110", _
        "10111101110", "11101011110", "11110101110"}

    ''' <summary>
    ''' Go crta kodot kako Code 128B: sekoj modul e SirinaModul pikseli sirok, crtite se Visina
    ''' pikseli visoki, so tiha zona od 10 moduli od dvete strani. Znak nadvor od mnozestvoto B se
    ''' preskoknuva.
    ''' </summary>
    Public Shared Function NaslikajBarKod(ByVal Kod As String, ByVal SirinaModul As Integer, ByVal Visina As Integer) As System.Drawing.Bitmap
        ' The module string starts with the start pattern, and each character kept from Kod adds
        ' its 11-module pattern, so the result is 11 modules per kept character plus 35.
        Dim Moduli As New System.Text.StringBuilder(StartB)
        ' The checksum starts from 104, the Code 128 start B value, and each kept character adds
        ' its value times its position.
        Dim Zbir As Integer = 104
        Dim Poz As Integer = 0
        For Each c As Char In Kod
            ' The character's position in Karakteri is its Code 128 value, so space is 0 and "A"
            ' is 33, while IndexOf gives -1 for any character outside the set.
            Dim Vrednost As Integer = Karakteri.IndexOf(c)
            If Vrednost < 0 Then Continue For
            ' Poz advances only for kept characters, so a skipped character doesn't shift the
            ' weights of the ones after it.
            Poz += 1
            Moduli.Append(Code_B(Vrednost))
            Zbir += Poz * Vrednost
        Next
        ' For "AB" the sum is 104 + 1*33 + 2*34 = 205, and 205 Mod 103 = 102 selects Code_B(102)
        ' as the check symbol, while an empty Kod still gets start, Code_B(1) and stop.
        Moduli.Append(Code_B(Zbir Mod 103)).Append(Stop128)

        ' A module width below 1 is raised to 1, so the bitmap never gets a zero width.
        Dim Sirina As Integer = Math.Max(SirinaModul, 1)
        ' The 20 extra modules are the two quiet zones, so "AB" needs 57 + 20 = 77 modules times
        ' Sirina pixels.
        Dim Slika As New System.Drawing.Bitmap((Moduli.Length + 20) * Sirina, Math.Max(Visina, 1))
        Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(Slika)
            ' The white fill supplies the gaps and both quiet zones, since only the bars are drawn
            ' afterwards.
            g.Clear(System.Drawing.Color.White)
            For k As Integer = 0 To Moduli.Length - 1
                ' Each bar module is drawn full height and shifted right by the 10-module left
                ' quiet zone.
                If Moduli(k) = "1"c Then g.FillRectangle(System.Drawing.Brushes.Black, (k + 10) * Sirina, 0, Sirina, Slika.Height)
            Next
        End Using
        ' The bitmap is not disposed here, so the caller owns it.
        Return Slika
    End Function

End Class
