''' <summary>
''' Konverzija na tekst zapisan vo makedonskata 7-bitna kodna strana (fontot "MAC C": latinskite
''' bukvi i znacite @ [ \ ] ^ ` { | } ~ se kirilicni bukvi) vo kirilica (Unicode), za Excel i za
''' kontroli so obicen font. Primer: "^ekam za sken." dava "Чекам за скен.".
''' </summary>
Public Class UnvMakKodnaStr

    Private Const MakZnaci As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ@[\]^abcdefghijklmnopqrstuvwxyz`{|}~"
    Private Const Kirilica As String = "АБЦДЕФГХИЈКЛМНОПЉРСТУВЊЏЅЗЖШЃЌЧабцдефгхијклмнопљрстувњџѕзжшѓќч"

    ''' <summary>Sekoj znak od kodnata strana se zamenuva so kirilicnata bukva; ostanatite ostanuvaat.</summary>
    Public Shared Function CistoKonv(ByVal Tekst As String) As String
        If Tekst Is Nothing Then Return ""
        Dim Izlez As New System.Text.StringBuilder(Tekst.Length)
        For Each c As Char In Tekst
            Dim k As Integer = MakZnaci.IndexOf(c)
            If k >= 0 Then Izlez.Append(Kirilica(k)) Else Izlez.Append(c)
        Next
        Return Izlez.ToString
    End Function

    ''' <summary>Istata konverzija, za tekstovi sto se pokazuvaat vo kirilica (UTF-8/Unicode).</summary>
    Public Shared Function CistoKonv_UTF8_MK(ByVal Tekst As String) As String
        Return CistoKonv(Tekst)
    End Function

End Class
