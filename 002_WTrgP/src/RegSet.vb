''' <summary>
''' Holds country-related settings: it maps a two-letter country code to the Drzavi enumeration,
''' picks a default font from that country or a Unicode flag, and works out the decimal separator
''' once. The separator is cached in shared fields and reused by every later call.
''' </summary>
Public Class RegSet

    Public Enum Drzavi As Integer
        Neutral
        Makedonija
        Srbija
        Hrvatska
        Kosovo
        Bugarija
        Albanija
    End Enum

    Public Shared DecTocka As Char = "."
    Private Shared bNajdeEdnas As Boolean = False

    Public Shared Function MapDrzava(ByVal wImeDrzava As String) As Drzavi
        Dim wDrzava As Drzavi

        ' Matching ignores case and surrounding spaces. Any unknown code, including an empty one,
        ' maps to Makedonija.
        wImeDrzava = wImeDrzava.Trim().ToUpper()

        If wImeDrzava = "SR" Then
            wDrzava = Drzavi.Srbija
        ElseIf wImeDrzava = "HR" Then
            wDrzava = Drzavi.Hrvatska
        ElseIf wImeDrzava = "KS" Then
            wDrzava = Drzavi.Kosovo
        ElseIf wImeDrzava = "BG" Then
            wDrzava = Drzavi.Bugarija
        ElseIf wImeDrzava = "AL" Then
            wDrzava = Drzavi.Albanija
        ElseIf wImeDrzava = "XX" Then
            wDrzava = Drzavi.Neutral
        Else
            wDrzava = Drzavi.Makedonija
        End If

        Return wDrzava
    End Function 'MapDrzava

    Public Shared Sub PostaviDefaultFontAkoTreba(ByVal wDrzava As Drzavi, _
            ByVal wUnicodeFors As String)

        ' "D" forces Tahoma whatever the country. Countries other than Bugarija and Albanija leave
        ' the current font unchanged.
        If (wUnicodeFors = "D") Then
            'Unicode slovata se najdobro gledaat so fontot Tahoma
            TekProm.fontTek = "Tahoma"
            Exit Sub
        End If

        If (wDrzava = Drzavi.Bugarija) Then
            TekProm.fontTek = "BGPhonetic2"
        ElseIf (wDrzava = Drzavi.Albanija) Then
            TekProm.fontTek = "Tahoma"
        End If

    End Sub 'PostaviDefaultFontAkoTreba

    Public Shared Function NajdiSetirajDecTocka() As Char

        ' Later culture changes are not picked up, because the first result is cached.
        If (bNajdeEdnas) Then Return DecTocka

        ' Formatting 1.23 in the current culture shows whether the separator is a comma.
        Dim wCina As Decimal = Convert.ToDecimal(1.23)
        Dim wCinaStr As String = wCina.ToString()

        If wCinaStr.IndexOf(",") >= 0 Then DecTocka = ","c Else DecTocka = "."c
        bNajdeEdnas = True

        Return DecTocka
    End Function 'NajdiSetirajDecTocka

End Class 'RegSet
