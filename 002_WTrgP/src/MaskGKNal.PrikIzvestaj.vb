' The form's report actions and shared helpers are handled here. Function keys and label clicks
' are routed to document, account, partner-card and fiscal-print calls for the current document
' (txtSifNal, txtBrNal) or row, each behind a wait message. The document lock is taken by
' ZafatiNalog through SrvGlk and recorded in bZafatNalog, and OslobTekNalogAkoIma releases it on
' close or end. Division amounts travel as a "b…b" string of "a"-separated segments
' "code:amount[/TrosM;TrosV=Drug]": StaviGstAnDivUslovno writes it, NapolniVrednPoDiviz parses it
' into arrays, and SoberiVrednPoDiviz sums it for ProvVrednPoDiviz.
Imports System.Windows.Forms
Imports ADODB


Partial Public Class MaskGKNal
    Inherits WTrgP.MaskOpst

#Region "Fornular dizajn pros."

#End Region

#Region "Private procedures"

    ''' <summary>
    ''' Record of the document this form has locked. Zafaten is "D" while the lock is held and "N"
    ''' after release, and OslobTekNalogAkoIma checks it so that a release call is made only once.
    ''' </summary>
    Private Structure ZafatNalog
        Public Sifra_Nal, Broj_Nal As String
        Public Zafaten As String 'DaNe
    End Structure

    ''' <summary>
    ''' Maps a key to a report: F9, F11 and F4 give document reports, F5 and F10 give account or
    ''' partner cards, and A and Print give the fiscal receipt for the row. Any other key only shows
    ''' and clears the wait message. Exceptions are shown in a message box, not rethrown.
    ''' </summary>
    Private Sub PrikIzvestaj(ByVal wCode As Keys)

        Dim DaliSoDiv As New DaNe
        ' Here the division flag depends only on the global DivizSpec, whereas PrikKart and
        ' PrikIOS also require one of the account's own flags.
        If TekParam.DivizSpec = "D" OrElse TekParam.DivizSpec = "T" Then DaliSoDiv = DaNe.Da

        PorakaCekajLokalna.Javi()
        ' DoEvents lets the wait message paint before the report call blocks the UI thread.
        System.Windows.Forms.Application.DoEvents()
        Try
            If wCode = Keys.F9 Then
                IzvNal.NalogFin("E", txtSifNal.Text, txtBrNal.Text, "", Podreduvanje.PoDatum, DaNe.Da, Today.ToString, "")

            ElseIf wCode = Keys.F11 Then
                ' GlkNalogF11 "S" selects the Standarden layout, and any other value selects
                ' Detalen.
                If GlkNalogF11 = "S" Then
                    IzvNal.PreglNalog("E", txtSifNal.Text, txtBrNal.Text, 1, KakovReport.Standarden, "", DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Ne, "", "", "", "", DaNe.Ne, DaliSoDiv, "")
                Else
                    IzvNal.PreglNalog("E", txtSifNal.Text, txtBrNal.Text, 1, KakovReport.Detalen, "", DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Ne, "", "", "", "", DaNe.Ne, DaliSoDiv, "")
                End If

            ElseIf wCode = Keys.F4 Then
                IzvNal.PreglNalog("E", txtSifNal.Text, txtBrNal.Text, 1, KakovReport.PoUplati, "", DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Ne, "", "", "", "", DaNe.Ne, DaliSoDiv, "")

            ElseIf wCode = Keys.F5 Then
                PrikKart(txtKto.Text.Trim, txtSifraKup.Text)

            ElseIf wCode = Keys.F10 Then
                PrikIOS(txtKto.Text.Trim, txtSifraKup.Text)

            ElseIf wCode = Keys.A Then
                PecFiscTekRed(SoFunkcKopce:=True)
            ElseIf wCode = Keys.Print Then
                PecFiscTekRed(SoFunkcKopce:=False)

            End If

        Catch ex As Exception
            ' Shows the base exception text followed by the outer exception's message.
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try
        ' This runs after the Try block on both paths, because the Catch swallows the exception,
        ' so the wait message never stays on screen.
        PorakaCekajLokalna.Brisi()
    End Sub
    ''' <summary>
    ''' Shows the result of the shared BazaAnal.SaldoZaKonto for the account and date in a plain
    ''' message box.
    ''' </summary>
    Private Sub PrikSaldoZaKonto(ByVal wKto As String, ByVal wDatum As Date)
        MsgBox(BazaAnal.SaldoZaKonto(wKto, wDatum))
    End Sub
    ''' <summary>
    ''' Loads the account. If it is not found, nothing is shown. With no partner it shows the
    ''' account card, and with a partner it shows that partner's card: the DevKart version when the
    ''' account's DaliDev is "D", otherwise KartIOS.
    ''' </summary>
    Private Sub PrikKart(ByVal wKto As String, ByVal wKomint As String)
        If wKto = "" Then Exit Sub
        Dim cAnal As New BazaAnal

        Dim wDetalDiv As String = "N"
        Dim wSoTrosok As String = "N"
        Dim wDaliVidTros As String = "N"
        Dim wDaliRazniTros As String = "N"

        Dim DaliKupuv As String
        Dim DaliDev As String
        Dim ImeAnal As String

        If cAnal.Podigni(wKto, PodigniOpcii.Postoecki, Nothing) Then
            DaliKupuv = cAnal.DaliKupuv
            DaliDev = cAnal.DaliDev
            ImeAnal = cAnal.ImeAnal
            wDetalDiv = cAnal.DetalDiv
            wSoTrosok = cAnal.SoTrosok
            wDaliVidTros = cAnal.DaliVidTros
            wDaliRazniTros = cAnal.DaliRazniTros

            ' Both conditions are needed. For example, DivizSpec "T" with all four account flags
            ' "N" leaves DaliSoDiv at its default value.
            Dim DaliSoDiv As New DaNe
            If TekParam.DivizSpec = "D" OrElse TekParam.DivizSpec = "T" Then
                If wDetalDiv = "D" OrElse wSoTrosok = "D" OrElse wDaliVidTros = "D" OrElse wDaliRazniTros = "D" Then
                    DaliSoDiv = DaNe.Da
                End If
            End If

            Dim DatOd As String
            Dim DatDo As String

            ' DatOd comes from DatVre.PrvDatumGod for the current moment and DatDo is today. Both
            ' are passed as short-date strings in the current culture.
            DatOd = DatVre.PrvDatumGod(Now).ToShortDateString

            DatDo = Today.ToShortDateString

            If wKomint = "" Then
                Dim DaliPrikazKoloni As DaNe
                ' Extra columns are requested only when the account's DaliDev is "D".
                If DaliDev = "D" Then
                    DaliPrikazKoloni = DaNe.Da
                Else
                    DaliPrikazKoloni = DaNe.Ne
                End If
                IzvNal.AnalKartKto("E", wKto, ImeAnal, DatOd, DatDo, "", "", "", DaNe.Da, KakovReport.Standarden, "N", Podreduvanje.PoDatNal, DaliPrikazKoloni, DaNe.Ne, "", TekParam.DelovGod, DaNe.Da, "", "", "", "", DaliSoDiv, "", "", "", "")
            Else
                'nova kart so devizen
                Dim KNurs As KupuvacDobavuvac
                ' As written, DaliKupuv "D" maps to KupuvacDobavuvac.Dobavuvac, and any other
                ' value maps to Kupuvac.
                If DaliKupuv = "D" Then
                    KNurs = KupuvacDobavuvac.Dobavuvac
                Else : KNurs = KupuvacDobavuvac.Kupuvac
                End If

                If DaliDev = "D" Then
                    IzvFin.DevKart("E", wKomint, "", wKto, KNurs, "", "", "", "", DaNe.Ne, DaNe.Ne, DaNe.Ne, "", "", "", DaNe.Ne, DaNe.Da, "", DaliSoDiv, "N", "")
                Else


                    IzvFin.KartIOS("E", wKomint, "", wKto, DaNe.Ne, KNurs, "", "", "", "", DaNe.Ne, "", Podreduvanje.PoDatDok, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", DaliSoDiv, GrupirajPo.PoNisto, DaNe.Ne)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Uses the same account loading and division test as PrikKart, but needs both account and
    ''' partner. Its calls differ from PrikKart's partner branch only in one flag: DaNe.Da as the
    ''' 10th argument of DevKart and the 5th of KartIOS.
    ''' </summary>
    Private Sub PrikIOS(ByVal wKto As String, ByVal wKomint As String)
        If wKto = "" Then Exit Sub
        If wKomint = "" Then Exit Sub

        Dim cAnal As New BazaAnal

        Dim wDetalDiv As String = "N"
        Dim wSoTrosok As String = "N"
        Dim wDaliVidTros As String = "N"
        Dim wDaliRazniTros As String = "N"

        Dim DaliKupuv As String
        Dim DaliDev As String
        Dim ImeAnal As String

        If cAnal.Podigni(wKto, PodigniOpcii.Postoecki, Nothing) Then
            DaliKupuv = cAnal.DaliKupuv
            DaliDev = cAnal.DaliDev
            ImeAnal = cAnal.ImeAnal
            wDetalDiv = cAnal.DetalDiv
            wSoTrosok = cAnal.SoTrosok
            wDaliVidTros = cAnal.DaliVidTros
            wDaliRazniTros = cAnal.DaliRazniTros

            Dim DaliSoDiv As New DaNe
            If TekParam.DivizSpec = "D" OrElse TekParam.DivizSpec = "T" Then
                If wDetalDiv = "D" OrElse wSoTrosok = "D" OrElse wDaliVidTros = "D" OrElse wDaliRazniTros = "D" Then
                    DaliSoDiv = DaNe.Da
                End If
            End If

            Dim DatOd, DatDo As String

            DatOd = DatVre.PrvDatumGod(Now).ToShortDateString

            DatDo = Today.ToShortDateString

            'nova kart so devizen
            Dim KNurs As KupuvacDobavuvac
            If DaliKupuv = "D" Then
                KNurs = KupuvacDobavuvac.Dobavuvac
            Else : KNurs = KupuvacDobavuvac.Kupuvac
            End If

            If DaliDev = "D" Then
                IzvFin.DevKart("E", wKomint, "", wKto, KNurs, "", "", "", "", DaNe.Da, DaNe.Ne, DaNe.Ne, "", "", "", DaNe.Ne, DaNe.Da, "", DaliSoDiv, "N", "")
            Else
                IzvFin.KartIOS("E", wKomint, "", wKto, DaNe.Da, KNurs, "", "", "", "", DaNe.Ne, "", Podreduvanje.PoDatDok, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", DaliSoDiv, GrupirajPo.PoNisto, DaNe.Ne)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the partner name already in txtImeKup into its display label.
    ''' </summary>
    Private Sub txtSifraKup_ImamVrednost()
        lbltxtImeKup.Text = txtImeKup.Text
    End Sub

    ''' <summary>
    ''' These label handlers go through PrikIzvestaj, so they share its wait message and error
    ''' handling.
    ''' </summary>
    Private Sub lblPrikCelNalog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblPrikCelNalog.Click
        PrikIzvestaj(Keys.F11)
    End Sub
    Private Sub lblPrikSintNalog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblPrikSintNalog.Click
        PrikIzvestaj(Keys.F4)
    End Sub
    Private Sub lblPrikAnalNalog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblPrikAnalNalog.Click
        PrikIzvestaj(Keys.F9)
    End Sub

    Private Sub lblPrikKartica_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblPrikKartica.Click
        PrikIzvestaj(Keys.F5)
    End Sub
    Private Sub lblPrikIOS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblPrikIOS.Click
        PrikIzvestaj(Keys.F10)
    End Sub

    Private Sub lblPrikPrikSaldoZaKonto_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        PrikSaldoZaKonto(txtKto.Text.Trim, txtDatum.Value)
    End Sub

#Region " Default efekt 'org,txtGStID,txtAnID=frm.oe'  za da go naplni vo gorniot del ??primer?? "



    ''' <summary>
    ''' Fills the organisational unit only when bDaliOrg is "D" and txtGStID parses to less than 1.
    ''' One particular KojaFirma value always gets MojDefOe, and every other value reuses bPoslOrg
    ''' when that is not empty.
    ''' </summary>
    Private Sub txtSifraOE_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        If bDaliOrg = "D" AndAlso Konv.TxtVoInt(txtGStID.Text) < 1 Then
            If TekParam.KojaFirma = "CALNOREL" Then
                txtSifraOE.Text = MojDefOe
            Else
                If bPoslOrg <> "" Then txtSifraOE.Text = bPoslOrg 'zadnata poslednata org.jed.
            End If
        End If
    End Sub


    ''' <summary>
    ''' Shows the debit foreign amount if it is non-zero, otherwise the credit one, followed by the
    ''' currency name. For example, debit "0" and credit "250" shows "250 " plus the name. An empty
    ''' or unknown currency code leaves the name empty, so the text ends with a space.
    ''' </summary>
    Private Sub PrikDevIznos(ByVal wDolziDevTxt As String, ByVal wPobarDevTxt As String, ByVal wKojaValTxt As String)
        Dim wImeVal As String = ""
        Dim sw As String = wKojaValTxt.Trim
        If sw <> "" Then
            Dim cValuti As New BazaValuti
            If cValuti.Podigni(sw, PodigniOpcii.Postoecki, Nothing) Then
                wImeVal = cValuti.ImeVal.Trim
            End If
        End If

        If Konv.TxtVoDec(wDolziDevTxt) <> 0 Then
            lbltxtDevIznos.Text = wDolziDevTxt & " " & wImeVal
        ElseIf Konv.TxtVoDec(wPobarDevTxt) <> 0 Then
            lbltxtDevIznos.Text = wPobarDevTxt & " " & wImeVal
        Else
            lbltxtDevIznos.Text = ""
        End If

    End Sub

#End Region

#End Region

#Region "Form events"

#Region "cmdVmetni, cmdPoc, cmdKr"
    Private Sub cmdVmetniRed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdVmetniRed.Click

        ' The row is inserted at the current position and the list is refreshed from its data
        ' before the row's fields are set.
        lstStavki.InsertRedica(lstStavki.TekovnaRedica)
        lstStavki.OsveziOdLista()

        ' The new row's document date defaults to the header date.
        txtDatDok.DatumBox.Value = txtDatum.Value

        ' Sequence numbers on the server are raised from the inserted row onward, keeping them in
        ' line with the grid.
        SrvGlk.ZgolemiRbrOd(txtSifNal.Text.Trim, txtBrNal.Text.Trim, lstStavki.TekovnaRedica)

        Me.ActiveControl = txtKto
    End Sub

    Private Sub cmdPocNalog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPocNalog.Click
        lstStavki.OdiNaRedicaKolona(1, "kto")
    End Sub

    ''' <summary>
    ''' Moves to the row after the last row with a non-empty account, adding a row when that row is
    ''' the last one. For example, with 5 rows and rows 1 to 3 filled, it goes to row 4. If no row
    ''' has an account, KrajniRb stays -1 and nothing happens.
    ''' </summary>
    Private Sub cmdKrNalog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdKrNalog.Click
        Dim FpRbr As Integer

        Dim KrRb As Integer
        KrRb = lstStavki.BrojNaRedici
        Dim KrajniRb As Integer = -1
        For FpRbr = 1 To KrRb
            If lstStavki.Pole("kto", FpRbr).Trim <> "" Then KrajniRb = FpRbr
        Next
        If KrajniRb > 0 Then
            If KrajniRb = lstStavki.BrojNaRedici Then lstStavki.DodajRedica()
            lstStavki.OdiNaRedicaKolona(KrajniRb + 1, "kto")
        End If
    End Sub

    Private Sub txtOdiNaRed_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOdiNaRed.Validated
        Dim Rabs As Integer = Konv.TxtVoInt(txtOdiNaRed.Text)

        ' Only 1 to BrojNaRedici is accepted and anything else is ignored. The box is cleared
        ' either way.
        If Rabs > 0 AndAlso Rabs <= lstStavki.BrojNaRedici Then
            lstStavki.OdiNaRedicaKolona(Rabs, "kto")
        End If

        txtOdiNaRed.Text = ""
        Me.ActiveControl = txtKto
    End Sub
#End Region

    Private Sub MaskGKNal_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        ' When GlkDevKoloni is "D", the left panel of oForm is switched to its non-large size.
        If GlkDevKoloni = "D" Then oForm.LevPanelGolemina(False)
    End Sub
#End Region

#Region "ZafatiNalog, OslobTekOdZaf"

    ''' <summary>
    ''' Maps a lock status to a message key. Statuses other than Zafaten and Greska show nothing.
    ''' </summary>
    Private Sub JaviNemozeNalog(ByVal wStatus As SrvGlk.ZafatenNalog)
        If wStatus = SrvGlk.ZafatenNalog.Zafaten Then
            Msg.Por("nalzafdr")
        ElseIf wStatus = SrvGlk.ZafatenNalog.Greska Then
            Msg.Por("gresprovzaf")
        End If
    End Sub

    ''' <summary>
    ''' Releases only when the flag is set and then clears it, so calling it from both CloseIscisti
    ''' and KrajIscisti releases once.
    ''' </summary>
    Private Sub OslobTekNalogAkoIma()
        If bZafatNalog.Zafaten = "D" Then
            SrvGlk.Oslobodi_Nalog(bZafatNalog.Sifra_Nal, bZafatNalog.Broj_Nal)
            bZafatNalog.Zafaten = "N"
        End If
    End Sub

    ''' <summary>
    ''' Locks the document identified by MojGKNal. A Greska or Zafaten status is reported, the
    ''' current action is cancelled through Ponisti_Akc, and False is returned. Any other status
    ''' records the lock in bZafatNalog and returns True, and OslobTekNalogAkoIma later releases it.
    ''' </summary>
    Private Function ZafatiNalog() As Boolean
        System.Windows.Forms.Application.DoEvents()
        With MojGKNal
            Dim st As SrvGlk.ZafatenNalog = SrvGlk.Proveri_I_Zafati_Nalog(.Sifra_Nal, .Broj_Nal)
            If st = SrvGlk.ZafatenNalog.Greska OrElse st = SrvGlk.ZafatenNalog.Zafaten Then
                JaviNemozeNalog(st)
                Ponisti_Akc()
                ZafatiNalog = False
                Exit Function
            Else
                bZafatNalog.Zafaten = "D"
                bZafatNalog.Sifra_Nal = .Sifra_Nal
                bZafatNalog.Broj_Nal = .Broj_Nal
            End If
        End With
        Return True
    End Function

    ''' <summary>
    ''' Closing the form releases any lock this form holds.
    ''' </summary>
    Public Overrides Sub CloseIscisti()
        OslobTekNalogAkoIma()
    End Sub

    ''' <summary>
    ''' After disposal, focus goes back to the form that opened this one, if one is set.
    ''' </summary>
    Public Overrides Sub PoDisposeSredi()
        If Not bPovikanOdForm Is Nothing Then
            bPovikanOdForm.Activate()
        End If
    End Sub


    Public Sub KrajIscisti()
        OslobTekNalogAkoIma()
    End Sub

#End Region

#Region "%, a:a:a:a"

    ''' <summary>
    ''' First zeroes every amount in wacSiteDiv. Then, for each parsed segment, it updates the
    ''' wacSiteDiv entries with the same Sifra_Div (amount and cost codes, names cleared) and
    ''' appends the segment to wacDivizSoVredn. The array is passed by value, but its elements are
    ''' changed in place, so the caller sees the updates.
    ''' </summary>
    Private Sub NapolniVrednPoDiviz(ByVal wacSiteDiv() As BazaDivizii.DivizStr, ByVal wSer As String, ByRef wacDivizSoVredn() As BazaDivizii.DivizStr)
        wSer = wSer.Trim()

        Napolni_0_Diviz(wacSiteDiv)

        Dim BrDivStv As Integer
        BrDivStv = 0

        ' The starting capacity equals the number of known divisions, and it grows by doubling
        ' further down.
        ReDim wacDivizSoVredn(wacSiteDiv.Length - 1)
        Dim IndMax As Integer = wacDivizSoVredn.Length

        ' Worked example: "bD1:60/M1;V1=X1aD2:40b" is stripped and split into "D1:60/M1;V1=X1" and
        ' "D2:40". The first gives code D1, amount 60 and codes M1, V1, X1. The second has no "/",
        ' so it gives D2 and 40 with empty codes.
        If wSer.StartsWith("b") AndAlso wSer.EndsWith("b") Then
            wSer = wSer.Substring(1, wSer.Length - 2)

            Dim sDiv() As String
            Dim i, j As Integer
            Dim zaK As Integer
            Dim zaK2 As Integer
            Dim zaTV As Integer
            Dim zaD As Integer

            Dim SifDiv As String
            Dim SifTM As String
            Dim SifTV As String
            Dim SifD As String

            Dim Vred As Decimal
            Dim uBDiv As Integer
            Dim uBDivSt As Integer
            Dim wSer2 As String
            sDiv = wSer.Split("a"c)
            If sDiv Is Nothing Then
                ReDim wacDivizSoVredn(BrDivStv - 1)
                Exit Sub
            End If
            uBDiv = sDiv.Length
            uBDivSt = wacSiteDiv.Length
            ' Any exception ends parsing silently, and segments read before it stay in both
            ' arrays. A segment with "/" but no ";" or "=" after it keeps its amount, and its
            ' cost codes are left empty.
            Try
                For i = 0 To uBDiv - 1
                    wSer2 = sDiv(i)
                    zaK = wSer2.IndexOf(":"c)
                    zaK2 = wSer2.IndexOf("/"c)
                    zaTV = wSer2.IndexOf(";"c)
                    zaD = wSer2.IndexOf("="c)
                    ' A segment needs a code before ":". A segment with no ":" or beginning with
                    ' ":" is skipped and is not counted.
                    If zaK > 0 Then
                        SifDiv = wSer2.Substring(0, zaK)
                        If zaK2 > 0 Then
                            Vred = Konv.TxtVoDec(wSer2.Substring(zaK + 1, zaK2 - zaK - 1))
                            ' Cost codes are taken only when ";" comes after "/" and "=" comes
                            ' after ";". Otherwise all three stay empty.
                            If zaTV > zaK2 AndAlso zaD > zaTV Then
                                SifTM = wSer2.Substring(zaK2 + 1, zaTV - zaK2 - 1)
                                SifTV = wSer2.Substring(zaTV + 1, zaD - zaTV - 1)
                                SifD = wSer2.Substring(zaD + 1)
                            Else
                                SifTM = ""
                                SifTV = ""
                                SifD = ""
                            End If
                        Else
                            Vred = Konv.TxtVoDec(wSer2.Substring(zaK + 1))
                            SifTM = ""
                            SifTV = ""
                            SifD = ""
                        End If

                        For j = 0 To uBDivSt - 1
                            If wacSiteDiv(j).Sifra_Div = SifDiv Then
                                wacSiteDiv(j).ImeDiv = ""
                                wacSiteDiv(j).IznosDiv = Vred
                                wacSiteDiv(j).Sifra_TrosM = SifTM
                                wacSiteDiv(j).ImeTrosM = ""
                                wacSiteDiv(j).Sifra_TrosV = SifTV
                                wacSiteDiv(j).ImeTrosV = ""
                                wacSiteDiv(j).Sifra_Drug = SifD
                                wacSiteDiv(j).ImeTrosDrug = ""
                            End If
                        Next
                        ' When the output is full, its capacity is doubled, for example from 4 to
                        ' 8, keeping the entries already written.
                        If BrDivStv >= IndMax Then
                            IndMax = IndMax * 2
                            ReDim Preserve wacDivizSoVredn(IndMax - 1)
                        End If

                        With wacDivizSoVredn(BrDivStv)
                            .Sifra_Div = SifDiv
                            .ImeDiv = ""
                            .IznosDiv = Vred
                            .Sifra_TrosM = SifTM
                            .ImeTrosM = ""
                            .Sifra_TrosV = SifTV
                            .ImeTrosV = ""
                            .Sifra_Drug = SifD
                            .ImeTrosDrug = ""
                        End With
                        BrDivStv = BrDivStv + 1
                    End If
                Next
            Catch ex As Exception
            End Try
        End If
        ' Trims the output to the segment count. With no valid segment, or a string not wrapped in
        ' "b", BrDivStv is 0 and the result is an empty array.
        ReDim Preserve wacDivizSoVredn(BrDivStv - 1)

    End Sub

    ''' <summary>
    ''' Sets IznosDiv to zero on each element of the caller's array. Nothing is done for Nothing.
    ''' </summary>
    Private Sub Napolni_0_Diviz(ByVal wacSiteDiv() As BazaDivizii.DivizStr)
        If wacSiteDiv Is Nothing Then Exit Sub

        Dim BrDiv As Integer

        Dim i As Integer

        BrDiv = wacSiteDiv.Length

        For i = 0 To BrDiv - 1
            wacSiteDiv(i).IznosDiv = 0
        Next
    End Sub


    ''' <summary>
    ''' Only when the account uses divisions and txtDivB is empty, loads the saved division values
    ''' for GStID and AnID. It writes them in the same "b…b" form that NapolniVrednPoDiviz reads.
    ''' For example, D1 60 and D2 40 give "bD1:60aD2:40b".
    ''' </summary>
    Private Sub StaviGstAnDivUslovno()

        If ImaSubAnDiviz() AndAlso txtDivB.Text.Trim = "" Then
            Dim wacDivizSoVredn() As BazaDivizii.DivizStr
            Dim wDivSer As String

            If BazaTenokGstAnDiv.PodigniGstAnDiv(Konv.TxtVoInt(txtGStID.Text), Konv.TxtVoInt(txtAnID.Text), wDivSer, wacDivizSoVredn) Then
                If wacDivizSoVredn Is Nothing Then Exit Sub

                Dim BrDiv As Integer
                BrDiv = wacDivizSoVredn.Length

                If BrDiv <= 0 Then Exit Sub

                Dim w As String = "b"
                Dim prvSv As Boolean = True
                Dim j As Integer

                For j = 0 To BrDiv - 1
                    ' The "a" separator goes before every segment except the first.
                    If Not prvSv Then w += "a"
                    prvSv = False
                    w = w & wacDivizSoVredn(j).Sifra_Div & ":" & wacDivizSoVredn(j).IznosDiv.ToString()

                    ' The cost codes are appended only when DivizSpec is "T" or AnalMestoTros is
                    ' "D", giving a segment such as "D1:60/M1;V1=X1".
                    If TekParam.DivizSpec = "T" OrElse TekParam.AnalMestoTros = "D" Then
                        w += "/" & wacDivizSoVredn(j).Sifra_TrosM & ";" & wacDivizSoVredn(j).Sifra_TrosV & "=" & wacDivizSoVredn(j).Sifra_Drug
                    End If
                Next
                txtDivB.Text = w & "b"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only when the account qualifies and txtFinKluc is empty, loads the saved keys for GStID and
    ''' stores them serialized by SerVredn. If no keys are found, the box stays empty.
    ''' </summary>
    Private Sub StaviGstFinKlucUslovno()
        If ImaGstFinKluc() AndAlso txtFinKluc.Text.Trim = "" Then
            Dim wF(-1) As BazaTenokGstFinKluc.GstFinKlucSta
            If BazaTenokGstFinKluc.PodigniFinKluc(Konv.TxtVoInt(txtGStID.Text), wF) Then
                If wF Is Nothing Then Exit Sub

                Dim BrDiv As Integer = wF.Length
                If BrDiv <= 0 Then Exit Sub
                txtFinKluc.Text = NorrelorGstFinKluc.SerVredn(wF)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Compares the division total with the debit amount if it is non-zero, otherwise with the
    ''' credit amount. For example, debit 100 with "bD1:60aD2:40b" gives True, and with "bD1:60b"
    ''' gives False. An empty or unwrapped string totals 0.
    ''' </summary>
    Private Function ProvVrednPoDiviz(ByVal wSer As String, ByVal wDolzi As Decimal, ByVal wPobar As Decimal) As Boolean
        Dim Vred As Decimal
        Dim Suma As Decimal

        Suma = SoberiVrednPoDiviz(wSer)
        If wDolzi <> 0 Then
            Vred = wDolzi
        Else
            Vred = wPobar
        End If
        If Suma = Vred Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Applies the same splitting rules as NapolniVrednPoDiviz but only adds up the amounts. A
    ''' parsing exception stops the loop and returns the sum so far.
    ''' </summary>
    Private Function SoberiVrednPoDiviz(ByVal wSer As String) As Decimal
        wSer = wSer.Trim()
        Dim Suma As Decimal = 0
        If wSer.StartsWith("b") AndAlso wSer.EndsWith("b") Then
            wSer = wSer.Substring(1, wSer.Length - 2)

            Dim sDiv() As String
            Dim i As Integer
            Dim zaK As Integer
            Dim zaK2 As Integer

            Dim Vred As Decimal
            Dim uBDiv As Integer
            Dim wSer2 As String
            sDiv = wSer.Split("a"c)
            If sDiv Is Nothing Then
                Exit Function
            End If
            uBDiv = sDiv.Length
            Try
                For i = 0 To uBDiv - 1
                    wSer2 = sDiv(i)
                    zaK = wSer2.IndexOf(":"c)
                    zaK2 = wSer2.IndexOf("/"c)
                    If zaK > 0 Then
                        If zaK2 > 0 Then
                            Vred = Konv.TxtVoDec(wSer2.Substring(zaK + 1, zaK2 - zaK - 1))
                        Else
                            Vred = Konv.TxtVoDec(wSer2.Substring(zaK + 1))
                        End If
                        Suma = Suma + Vred
                    End If
                Next
            Catch ex As Exception
            End Try
        End If
        Return Suma
    End Function
    ''' <summary>
    ''' Same test as in PrikKart, but on the form's current-account fields bDetalDiv, bSoTrosok,
    ''' bDaliVidTros and bDaliRazniTros.
    ''' </summary>
    Private Function ImaSubAnDiviz() As Boolean
        If TekParam.DivizSpec = "D" OrElse TekParam.DivizSpec = "T" Then
            If bDetalDiv = "D" OrElse bSoTrosok = "D" OrElse bDaliVidTros = "D" OrElse bDaliRazniTros = "D" Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' True only when FinIzvSys is set and the account text starts with "4" or "7". The text is
    ''' tested untrimmed, so a leading space gives False.
    ''' </summary>
    Private Function ImaGstFinKluc() As Boolean
        If TekParam.FinIzvSys Then
            Dim wt As String = txtKto.Text
            If wt.StartsWith("4") OrElse wt.StartsWith("7") Then
                Return True
            End If
        End If
        Return False
    End Function
#End Region

#Region "fisk pech"

    Private Sub lblPecFisc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblPecFisc2.Click, lblPecFisc.Click
        PrikIzvestaj(Keys.Print)
    End Sub

    ''' <summary>
    ''' Sends one row's AnID to fiscal printing. The row must have a non-empty account that is
    ''' listed in the comma-separated bFiscOdKtoPobar and a non-zero credit amount.
    ''' </summary>
    Private Sub PecFiscTekRed(ByVal SoFunkcKopce As Boolean)
        If bFiscOdKtoPobar = "" Then Exit Sub

        Dim wAnId As Integer
        wAnId = Konv.ObjVoInt(txtAnID.Text)

        Dim wPobar As Decimal
        Dim wKto As String
        Dim smeTaVrak As Boolean = False
        wKto = Konv.ObjVoStr(txtKto.Text).Trim
        wPobar = Konv.TxtVoDec(txtPobar.Text)

        ' Matching is exact against each split entry. For example, with the list "A1,A2", the
        ' account "A2" matches, but an entry written " A2" would not.
        If Not (wKto <> "" AndAlso wPobar <> 0 AndAlso Array.IndexOf(bFiscOdKtoPobar.Split(","c), wKto) >= 0) Then
            Msg.Kazi("ne-moze-fisc-stavka")
            Exit Sub
        End If

        Dim wNovRed As Integer
        ' From the function key, the row is first moved to a new line by OdiVoNovRed and AnID is
        ' read from that row. Otherwise txtAnID is used.
        If SoFunkcKopce Then
            wNovRed = lstStavki.TekovnaRedica
            If Not OdiVoNovRed(wNovRed) Then Exit Sub
            wAnId = Konv.ObjVoInt(lstStavki.Pole("anid", wNovRed))
        End If
        If wAnId < 0 Then
            Msg.Kazi("ne-moze-fisc-stavka")
            Exit Sub
        End If

        If Msg.Norrelor("pec-fisc", DaNe.Da) Then
            ' Printing happens after confirmation, and only when Zemi.FiscPrn is not "D".
            If Not Zemi.FiscPrn = "D" Then
                IzvFiscPrn.FiscSmetkaOdAnFin(wAnId)
            End If
        End If
    End Sub
#End Region


    ''' <summary>
    ''' Marks the form as changed when the entered value differs from the remembered one, then
    ''' remembers the new value. It always returns True.
    ''' </summary>
    Private Function ProvDanokNeOdb() As Boolean
        Dim NovNeOdb As Decimal = Konv.TxtVoDec(txtDanokNeOdb.Text.Trim)
        If NovNeOdb <> bBeseDanokNeOdb Then
            MarkImaPromena()
        End If
        bBeseDanokNeOdb = NovNeOdb
        Return True
    End Function



    ''' <summary>
    ''' Opens the special key mask only for accounts that pass ImaGstFinKluc.
    ''' </summary>
    Private Sub PrasajFinIzv()
        If ImaGstFinKluc() Then
            FinKlucSpecMaska()
        End If
    End Sub

    ''' <summary>
    ''' Deserializes wTekst into the twelve ByRef outputs through
    ''' NorrelorFinElemGlk.OdSerijalizVoTxt. It is the counterpart of SerijalizirajFinElem.
    ''' </summary>
    Private Sub OdrediFinIzvElem(ByVal wTekst As String, ByRef wFDrugo1 As String, ByRef wFDrugo2 As String, ByRef wFDrugo3 As String, ByRef wFDrugo4 As String, ByRef wFDrugo5 As String, ByRef wFGrOrg As String, ByRef wFDr1Kluc As String, ByRef wFDr2Kluc As String, ByRef wFDr3Kluc As String, ByRef wFDr4Kluc As String, ByRef wFDr5Kluc As String, ByRef wFGrKluc As String)
        NorrelorFinElemGlk.OdSerijalizVoTxt(wTekst, wFDrugo1, wFDrugo2, wFDrugo3, wFDrugo4, wFDrugo5, wFGrOrg, wFDr1Kluc, wFDr2Kluc, wFDr3Kluc, wFDr4Kluc, wFDr5Kluc, wFGrKluc)
    End Sub

    ''' <summary>
    ''' Serializes the twelve fin-element fields of cGstavUI, in the same order that
    ''' OdrediFinIzvElem reads them back.
    ''' </summary>
    Private Sub SerijalizirajFinElem(ByVal cGstavUI As GStavUI, ByRef wFinElem As String)
        wFinElem = NorrelorFinElemGlk.SerijalizirajElem(cGstavUI.sFDrugo1, cGstavUI.sFDrugo2, cGstavUI.sFDrugo3, cGstavUI.sFDrugo4, cGstavUI.sFDrugo5, cGstavUI.sFGrOrg, cGstavUI.sFDr1Kluc, cGstavUI.sFDr2Kluc, cGstavUI.sFDr3Kluc, cGstavUI.sFDr4Kluc, cGstavUI.sFDr5Kluc, cGstavUI.sFGrKluc)
    End Sub




End Class
