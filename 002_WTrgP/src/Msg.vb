''' <summary>
''' Shows the program's modal message dialogs and turns the user's answer into a Boolean or a choice
''' number. The Norrelor overloads show a two-button question through MsgKraj. Kazi shows a
''' one-button notice through InternoKazi and MsgKopce, and Por shows a plain notice through
''' InternoPor and MsgOpst. The ten-argument Norrelor shows the two-option MsgDveOpc. Texts are
''' resource keys resolved through ResNasi unless they carry a literal prefix. Question and Kazi
''' texts are split by PodeliPor into a headline and a second line before the form is filled, shown,
''' disposed and its DialogResult compared with Yes.
''' </summary>
Public Class Msg
    Public Shared Function Norrelor(ByVal KodPoraka As String, Optional ByVal DefDaNe As DaNe = DaNe.Ne) As Boolean
        Return Norrelor(KodPoraka, DefDaNe, True)
    End Function
    ''' <summary>
    ''' A KodPoraka that starts with EkranOpst.PrefixNeKod is literal text, shown with the prefix
    ''' removed. Any other value is a key looked up in the ResNorrelorDaj resources.
    ''' </summary>
    Public Shared Function Norrelor(ByVal KodPoraka As String, ByVal DefDaNe As DaNe, ByVal PrifatiEsc As Boolean) As Boolean
        'Dialogot za prasanje
        Dim msgForm As New MsgKraj(DefDaNe)
        Dim Naslov As String
        Dim Poraka As String, Poraka1 As String, Poraka2 As String
        Dim ResDialogNorrelor As ResN = ResNasi.ResNorrelorDaj

        Naslov = "ZENVERIX"
        ' Only the prefix is removed. The literal text is still split by PodeliPor like a resource
        ' text.
        If KodPoraka.StartsWith(EkranOpst.PrefixNeKod) Then
            Poraka = EkranOpst.OcistiOdPrefix(KodPoraka, EkranOpst.PrefixNeKod)
        Else
            Poraka = ResDialogNorrelor.GetStrRob(KodPoraka)
        End If
        Dim KodPorakaDA As String
        KodPorakaDA = ResDialogNorrelor.GetStrRob("KopceVORED")
        Dim KodPorakaNE As String
        KodPorakaNE = ResDialogNorrelor.GetStrRob("KopceNE")


        Dim Tocka As String = ResDialogNorrelor.GetStrRob("Tocka")
        ' A missing or blank text shows the key after "nema: ", so an absent resource is visible
        ' on screen. Poraka2 is then left unassigned.
        If Poraka Is Nothing OrElse (Poraka IsNot Nothing AndAlso Poraka.Trim() = "") Then
            Poraka1 = "nema: " & KodPoraka
        Else
            PodeliPor(Poraka, Poraka1, Poraka2, Tocka)

        End If
        With msgForm
            .Poraka = Poraka1
            .Poraka2 = Poraka2
            .Naslov = Naslov
            .DA = KodPorakaDA
            .NE = KodPorakaNE
            ' MozeEsc is only ever switched off. When PrifatiEsc is True, as in the shorter
            ' overload, the form keeps its own default.
            If PrifatiEsc = False Then
                .MozeEsc = False
            End If
        End With
        ' ShowDialog blocks until the form closes. The form is disposed right after, because
        ' WinForms does not dispose a form shown modally when it closes.
        Dim rez As DialogResult = msgForm.ShowDialog()
        msgForm.Dispose()
        ResDialogNorrelor = Nothing
        ' Any result other than Yes, including No or a dialog closed another way, returns False.
        If rez = DialogResult.Yes Then
            Return True
        End If
        Return False
    End Function
    Public Shared Function Norrelor(ByVal KodPoraka As String, ByVal PlusInformacija As String, ByVal DefDaNe As DaNe) As Boolean
        Return Norrelor(KodPoraka, PlusInformacija, DefDaNe, True)
    End Function

    Public Shared Function Norrelor(ByVal KodPoraka As String, ByVal PlusInfo1 As String, ByVal DefDaNe As DaNe, ByVal PrifatiEsc As Boolean, ByVal KodKopceVoRed As String, Optional ByVal KodKopceNe As String = "") As Boolean
        'Dialogot za prasanje so dodatna informacija
        Dim msgForm As New MsgKraj(DefDaNe)
        Dim Naslov As String
        Dim Poraka As String, Poraka1 As String, Poraka2A As String
        Dim PorakaInfo As String
        Dim ResDialogNorrelor As ResN = ResNasi.ResNorrelorDaj

        Naslov = "ZENVERIX"
        If KodPoraka.StartsWith(EkranOpst.PrefixNeKod) Then
            Poraka = EkranOpst.OcistiOdPrefix(KodPoraka, EkranOpst.PrefixNeKod)
        Else
            Poraka = ResDialogNorrelor.GetStrRob(KodPoraka)
        End If

        ' The prefix rule is reversed for the extra text: PlusInfo1 is literal unless it starts
        ' with EkranOpst.PrefixDaKod, and then the rest is a resource key.
        If PlusInfo1.StartsWith(EkranOpst.PrefixDaKod) Then
            PorakaInfo = ResDialogNorrelor.GetStrRob(EkranOpst.OcistiOdPrefix(PlusInfo1, EkranOpst.PrefixDaKod))
        Else
            PorakaInfo = PlusInfo1
        End If
        Dim KodPorakaDA As String
        ' An empty key falls back to the standard caption. The four-argument overload passes the
        ' standard keys explicitly, so both paths show the same buttons.
        If KodKopceVoRed = "" Then
            KodPorakaDA = ResDialogNorrelor.GetStrRob("KopceVORED")
        Else
            KodPorakaDA = ResDialogNorrelor.GetStrRob(KodKopceVoRed)
        End If
        Dim KodPorakaNE As String
        If KodKopceNe = "" Then
            KodPorakaNE = ResDialogNorrelor.GetStrRob("KopceNE")
        Else
            KodPorakaNE = ResDialogNorrelor.GetStrRob(KodKopceNe)
        End If


        Dim Tocka As String = ResDialogNorrelor.GetStrRob("Tocka")
        If Poraka Is Nothing OrElse (Poraka IsNot Nothing AndAlso Poraka.Trim() = "") Then
            Poraka1 = "nema: " & KodPoraka
        Else
            PodeliPor(Poraka, Poraka1, Poraka2A, Tocka)
        End If


        With msgForm
            .Poraka = Poraka1
            ' The extra info always follows the second half of the split message after a space. A
            ' Nothing half concatenates as an empty string, which leaves a leading space.
            .Poraka2 = Poraka2A & " " & PorakaInfo
            .Naslov = Naslov
            .DA = KodPorakaDA
            .NE = KodPorakaNE
            If PrifatiEsc = False Then
                .MozeEsc = False
            End If
        End With
        Dim rez As DialogResult = msgForm.ShowDialog()
        msgForm.Dispose()
        ResDialogNorrelor = Nothing

        If rez = DialogResult.Yes Then
            Return True
        End If
        Return False
    End Function
    Public Shared Function Norrelor(ByVal KodPoraka As String, ByVal PlusInformacija As String, ByVal DefDaNe As DaNe, ByVal PrifatiEsc As Boolean) As Boolean
        Return Norrelor(KodPoraka, PlusInformacija, DefDaNe, PrifatiEsc, "KopceVORED", "KopceNE")
    End Function

    '***************************************************************************
    Public Shared Function Norrelor(ByVal KodNaslov As String, ByVal KodGorePoraka1 As String, ByVal GorePoraka2 As String, ByVal KodPoraka1 As String, ByVal Vrednost1 As String, ByVal KodPoraka2 As String, ByVal Vrednost2 As String, ByVal KodIzbor As String, ByVal DefIzbor As String, ByVal KodTekstKopce As String) As Integer

        ' The title, top line, both option captions, the choice label and the button text are
        ' resource keys. GorePoraka2, both values and DefIzbor go to the form unchanged.
        Dim ResDialogNorrelor As ResN = ResNasi.ResNorrelorDaj
        Dim Naslov As String = ResDialogNorrelor.GetStrRob(KodNaslov)
        Dim GorePoraka1 As String = ResDialogNorrelor.GetStrRob(KodGorePoraka1)
        Dim IzborPoraka1 As String = ResDialogNorrelor.GetStrRob(KodPoraka1)
        Dim IzborPoraka2 As String = ResDialogNorrelor.GetStrRob(KodPoraka2)
        Dim Vr1 As String = Vrednost1
        Dim Vr2 As String = Vrednost2
        Dim IzborTitle As String = ResDialogNorrelor.GetStrRob(KodIzbor)
        Dim TekstKopce As String = ResDialogNorrelor.GetStrRob(KodTekstKopce)

        Dim frmMnb As New MsgDveOpc(Naslov, GorePoraka1, GorePoraka2, IzborPoraka1, Vr1, IzborPoraka2, Vr2, IzborTitle, DefIzbor, TekstKopce)

        frmMnb.ShowDialog()
        ' Returns whatever number MsgDveOpc reports in Izbrano, read before the form is disposed.
        Dim Izbor As Integer = frmMnb.Izbrano
        frmMnb.Dispose()
        Return Izbor
    End Function


    '***************************************************************************
    Public Shared Function Kazi(ByVal KodPoraka As String) As Boolean
        ' Kazi always reads its texts from the ResNorrelorDaj resources.
        Return InternoKazi(KodPoraka, OdKojResurs.Norrelor)
    End Function
    ''' <summary>
    ''' DodPoraka is joined to the message before splitting, so it can land in either line.
    ''' </summary>
    Public Shared Function Kazi(ByVal KodPoraka As String, ByVal DodPoraka As String) As Boolean
        Return InternoKazi(KodPoraka, DodPoraka, OdKojResurs.Norrelor)
    End Function
    '***************************************************************************
    Public Shared Function Por(ByVal KodOdResPor As String) As Boolean
        Dim SoPoraka As String
        Dim ResDialogPor As ResN = ResNasi.ResPorDaj
        SoPoraka = ResDialogPor.GetStrRob(KodOdResPor)
        Return InternoPor(SoPoraka)
    End Function
    Public Shared Function Por(ByVal KodOdResPor As String, ByVal DodPorakaNeOdRes As String) As Boolean
        Dim SoPoraka As String
        Dim ResDialogPor As ResN = ResNasi.ResPorDaj
        SoPoraka = ResDialogPor.GetStrRob(KodOdResPor)
        Return InternoPor(SoPoraka & " " & DodPorakaNeOdRes)
    End Function

    ''' <summary>
    ''' Shows MsgOpst with only an accept caption, read from ResPorDaj unlike the Norrelor dialogs.
    ''' It returns True only when the form reports Yes.
    ''' </summary>
    Public Shared Function InternoPor(ByVal Poraka As String) As Boolean
        Dim msgForm As New MsgOpst
        Dim Naslov As String, PorakaDA As String
        Dim ResDialogPor As ResN = ResNasi.ResPorDaj
        Naslov = "ZENVERIX"

        PorakaDA = ResDialogPor.GetStrRob("KopceVORED")

        With msgForm
            .Poraka = Poraka
            .Naslov = Naslov
            .DA = PorakaDA
        End With
        Dim rez As DialogResult = msgForm.ShowDialog()
        msgForm.Dispose()
        ResDialogPor = Nothing
        If rez = DialogResult.Yes Then
            Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' The message, the caption and Tocka come from the chosen resource set. PodeliPor's fallback
    ''' separator always comes from ResNorrelorDaj.
    ''' </summary>
    Private Shared Function InternoKazi(ByVal KodPoraka As String, ByVal KojResource As OdKojResurs) As Boolean
        Dim msgForm As New MsgKopce
        Dim Naslov As String, Poraka As String, Poraka1 As String, Poraka2 As String
        Dim PorakaDA As String
        Dim ResursDialog As ResN
        If KojResource = OdKojResurs.Norrelor Then
            ResursDialog = ResNasi.ResNorrelorDaj
        Else
            ResursDialog = ResNasi.ResPorDaj
        End If

        Naslov = "ZENVERIX"
        If KodPoraka.StartsWith(EkranOpst.PrefixNeKod) Then
            Poraka = EkranOpst.OcistiOdPrefix(KodPoraka, EkranOpst.PrefixNeKod)
        Else
            Poraka = ResursDialog.GetStrRob(KodPoraka)
        End If


        PorakaDA = ResursDialog.GetStrRob("KopceVORED")

        Dim Tocka As String = ResursDialog.GetStrRob("Tocka")
        If Poraka Is Nothing OrElse (Poraka IsNot Nothing AndAlso Poraka.Trim() = "") Then
            Poraka1 = "nema: " & KodPoraka
        Else
            PodeliPor(Poraka, Poraka1, Poraka2, Tocka)

        End If


        With msgForm
            .Poraka = Poraka1
            .Poraka2 = Poraka2
            .Naslov = Naslov
            .DA = PorakaDA
        End With
        Dim rez As DialogResult = msgForm.ShowDialog()
        msgForm.Dispose()
        ResursDialog = Nothing
        If rez = DialogResult.Yes Then
            Return True
        End If
        Return False
    End Function

    Private Shared Function InternoKazi(ByVal KodPoraka As String, ByVal DodPoraka As String, ByVal KojResource As OdKojResurs) As Boolean
        Dim msgForm As New MsgKopce
        Dim Naslov As String, Poraka As String, Poraka1 As String, Poraka2 As String
        Dim PorakaDA As String, PorakaDoda As String
        Dim ResursDialog As ResN
        If KojResource = OdKojResurs.Norrelor Then
            ResursDialog = ResNasi.ResNorrelorDaj
        Else
            ResursDialog = ResNasi.ResPorDaj
        End If

        Naslov = "ZENVERIX"

        ' A suffix given as a resource key is joined after a leading ".", while a literal suffix
        ' is appended with nothing between.
        If DodPoraka.StartsWith(EkranOpst.PrefixDaKod) Then
            PorakaDoda = "." & ResursDialog.GetStrRob(EkranOpst.OcistiOdPrefix(DodPoraka, EkranOpst.PrefixDaKod))
        Else
            PorakaDoda = DodPoraka
        End If

        If KodPoraka.StartsWith(EkranOpst.PrefixNeKod) Then
            Poraka = EkranOpst.OcistiOdPrefix(KodPoraka, EkranOpst.PrefixNeKod)
        Else
            Poraka = ResursDialog.GetStrRob(KodPoraka)
        End If


        ' Concatenating a Nothing resource text with the suffix gives just the suffix, so the
        ' "nema:" fallback fires only when both are empty.
        Poraka = Poraka & PorakaDoda

        PorakaDA = ResursDialog.GetStrRob("KopceVORED")

        Dim Tocka As String = ResursDialog.GetStrRob("Tocka")
        If Poraka Is Nothing OrElse (Poraka IsNot Nothing AndAlso Poraka.Trim() = "") Then
            Poraka1 = "nema: " & KodPoraka
        Else
            PodeliPor(Poraka, Poraka1, Poraka2, Tocka)

        End If


        With msgForm
            .Poraka = Poraka1
            .Poraka2 = Poraka2
            .Naslov = Naslov
            .DA = PorakaDA
        End With
        Dim rez As DialogResult = msgForm.ShowDialog()
        msgForm.Dispose()
        ResursDialog = Nothing
        If rez = DialogResult.Yes Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Splits at the first Tocka and trims what follows into Poraka2. With a separator ".", the
    ''' text "Record saved. Print now?" becomes "Record saved." and "Print now?".
    ''' </summary>
    Private Shared Sub PodeliPor(ByVal Poraka As String, ByRef Poraka1 As String, ByRef Poraka2 As String, ByVal Tocka As String)
        If Poraka Is Nothing Then
            Exit Sub
        End If

        Dim index As Integer = Poraka.IndexOf(Tocka)
        If index >= 0 Then
            ' Only index+1 characters are kept, so a separator longer than one character is cut
            ' after its first character.
            Poraka1 = Poraka.Substring(0, index + 1)
            Poraka2 = Poraka.Substring(index + 1).Trim()
        Else
            ' The alternative separator is tried only when Tocka does not occur in the text.
            Dim AltSepar As String
            Dim ResDialogNorrelor As ResN = ResNasi.ResNorrelorDaj
            AltSepar = ResDialogNorrelor.GetStrRob("AltSeparator")
            index = Poraka.IndexOf(AltSepar)
            If index >= 0 Then
                Poraka1 = Poraka.Substring(0, index + 1)
                Poraka2 = Poraka.Substring(index + 1).Trim()
            Else
                'ako nema tocka, odnosno separator, togas sve vo Poraka1
                Poraka1 = Poraka
                Poraka2 = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Chooses which resource set InternoKazi reads its texts from.
    ''' </summary>
    Private Enum OdKojResurs
        Norrelor
        Por
    End Enum


End Class
