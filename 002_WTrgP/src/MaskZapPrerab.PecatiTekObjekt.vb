' Implements the printing, shortcut keys, focus switching and quantity/packaging handling of a
' processing-entry form made of two item grids: production (first grid) and consumption (second
' grid). PecatiTekObjekt prints the current document and then, depending on configured unit lists,
' extra labels. The key handler routes function keys to stock cards, stock views, label printing,
' characteristic dialogs and focus changes. The quantity exit checks keep packaging fields, lot
' fields and stock warnings consistent, with the shared flags bGridAktiven and bGridAktiven2
' recording which grid has focus.
Imports System.Math
Partial Public Class MaskZapPrerab
    Inherits MaskOpst


    Protected Overrides Sub PecatiTekObjekt()
        Dim PecVrednInt, i As Integer
        Dim PecVredn As String
        Dim PecEtiket As Boolean
        ' Defaults used when no prompt changes them: one copy, printing enabled, values flag "N".
        PecVrednInt = 1 : PecEtiket = True : PecVredn = "N"
        ' With bZapZaPrerabVredn = "D" the values flag is forced to "D" and the user is only asked
        ' for the copy count; otherwise the user is also asked for the values flag.
        If bZapZaPrerabVredn = "D" Then
            PecEtiket = Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", PecVrednInt)
            PecVredn = "D"
        Else
            PecEtiket = Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", PecVrednInt, "vredn-da-ne", PecVredn)
            ' A typed answer that starts with d or D, such as "da", becomes "D". Any other answer
            ' is passed on exactly as typed.
            If PecVredn <> "" Then
                If PecVredn.Substring(0, 1).ToUpper = "D" Then
                    PecVredn = "D"
                End If
            End If
        End If

        ' The Boolean from Izbor.Opcii gates all document printing. PecVrednInt is the loop bound,
        ' so a copy count of 0 prints nothing.
        If PecEtiket Then
            ' Lets pending window messages run so the form repaints before printing starts.
            System.Windows.Forms.Application.DoEvents()
            For i = 1 To PecVrednInt
                ' RabNalGenZapTek selects which print routine is called; the two calls differ only
                ' in the extra "N" argument of PecRabNal.
                If MojRabNal.RabNalGenZapTek Then
                    Try
                        IzvMater.PecRabNalZap("P", Me.txtSifOETros.Text, MojRabNal.BrojRabN, "", DaNe.Ne, PecVredn, TipObrazec.Faktura, "", False)
                    Catch ex As ArithmeticException
                        IzvMater.PecRabNalZap("P", Me.txtSifOETros.Text, MojRabNal.BrojRabN, "", DaNe.Ne, PecVredn, TipObrazec.Faktura, "", False)
                    Catch ex As Exception
                        MsgBox(ex.Message, MsgBoxStyle.Information, "Greska pri pecatenje-izlez")
                    End Try
                Else
                    Try
                        IzvMater.PecRabNal("P", Me.txtSifOETros.Text, MojRabNal.BrojRabN, "", DaNe.Ne, PecVredn, TipObrazec.Faktura, "", "N", False)
                    Catch ex As ArithmeticException
                        IzvMater.PecRabNal("P", Me.txtSifOETros.Text, MojRabNal.BrojRabN, "", DaNe.Ne, PecVredn, TipObrazec.Faktura, "", "N", False)
                    Catch ex As Exception
                        MsgBox(ex.Message, MsgBoxStyle.Information, "Greska pri pecatenje-izlez")
                    End Try
                End If
            Next
        End If


        ' PecEtikOrg is a comma-separated list of unit codes. Entries are matched exactly, without
        ' trimming, so "1, 2" yields " 2", which does not match "2".
        If PecEtikOrg.Trim <> "" Then
            Dim wSifraOrg() As String = PecEtikOrg.Split(",".ToCharArray)
            If Array.IndexOf(wSifraOrg, Me.MojRabNal.Sifra_OeProiz) >= 0 Then
                Dim wEtikPoDok As String
                Dim IspecEtik As DaNe = DaNe.Da
                ' Option "D" prints labels with IspecEtik = Da and option "1" prints them with Ne.
                ' Any other value, or a cancelled prompt, prints no labels.
                If Izbor.Opcii("pec_etik", "etik-po-dok", wEtikPoDok, 3) Then
                    If wEtikPoDok = "D" OrElse wEtikPoDok = "1" Then
                        If wEtikPoDok = "1" Then IspecEtik = DaNe.Ne
                        ' The instance is not kept, so any label output happens inside the PecEtik
                        ' constructor.
                        Dim MaatProizEtik As New PecEtik(Me, Me.MojRabNal.Sifra_OeProiz, Me.MojRabNal.Sifra_Dok_Proiz, Me.MojRabNal.Broj_Dok_Proiz, _
                            IspecEtik, DaNe.Da, DaNe.Da, "", DaNe.Ne, "", "")
                    End If
                End If
            End If
        End If

        ' GS1 labels for produced rows are printed only when the WHM mode is on with a start date
        ' set, the production unit appears in ZapPrerabProizLotOdTros, and MatProizMagStavr
        ' exists.
        If TekParam.WHMNov10 AndAlso TekParam.PocDatWHM10 > Konv.DefDatum Then
            Dim ProizLotStavOdTrosOd() As String = ZapPrerabProizLotOdTros.Split(",".ToCharArray)
            If Me.ZapPrerabProizLotOdTros <> "" AndAlso ProizLotStavOdTrosOd IsNot Nothing AndAlso Array.IndexOf(ProizLotStavOdTrosOd, Me.MojRabNal.Sifra_OeProiz) >= 0 AndAlso Me.MojRabNal.MatProizMagStavr IsNot Nothing Then
                Dim NazivTabEtik As String = PatekaExe & "Etiketi\GS1\" & "GS128.xml"
                Dim wSostavka As BazaMagStavr.MagStavrStav()
                Dim wSpecOzn As String

                Dim kReds As Integer = 0
                ' One label per produced stock row, each with that row's lot, expiry and quantity,
                ' using the fixed template GS128.xml. An empty array has UBound -1, so nothing
                ' prints.
                For kReds = 0 To UBound(Me.MojRabNal.MatProizMagStavr)
                    wSostavka = Me.MojRabNal.MatProizMagStavr
                    wSpecOzn = BazaMagStavr.OdLotVoSpecOzn(wSostavka(kReds).LotBr, wSostavka(kReds).Sifra_Art, wSostavka(kReds).Kolic, 0, 1, "", wSostavka(kReds).RokRed, True)
                    Dim PecEtikGS1Proiz As New PecEtikGS1(Me, wSostavka(kReds).Sifra_Art, wSostavka(kReds).ImeArt, wSpecOzn, wSostavka(kReds).LotBr, wSostavka(kReds).RokRed, 1, wSostavka(kReds).Kolic, NazivTabEtik)
                Next
            End If
        End If

    End Sub
    Private Sub lstStavki_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Alt+F7 must be tested before plain F7, because the plain-F7 branch would otherwise also
        ' catch it.
        If (e.KeyCode = Keys.F4 AndAlso Not e.Alt) Then
            ' F4 and F7 act on whichever grid has focus. With neither flag set they do nothing but
            ' still mark the key as handled.
            If bGridAktiven Then
                PrikKartica(txtSifOEProiz.Text.Trim, Me.txtSifArt.Text.Trim, 1)
            ElseIf bGridAktiven2 Then
                PrikKartica(txtSifOETros.Text.Trim, txtSifArt2.Text.Trim, 2)
            End If
            e.Handled = True
        ElseIf e.KeyCode = Keys.F7 AndAlso e.Alt Then
            PrikZaliha(Nothing, Nothing)
            e.Handled = True
        ElseIf e.KeyCode = Keys.F7 Then
            If bGridAktiven Then
                PrikSiteOeZaliha(Me.txtSifArt.Text.Trim, Me.txtImeArt.Text.Trim)
            ElseIf bGridAktiven2 Then
                PrikSiteOeZaliha(txtSifArt2.Text.Trim, txtImeArt2.Text.Trim)
            End If
            e.Handled = True
        ElseIf (e.KeyCode = Keys.F6 And Not e.Alt) Then
            ToggleDefKontrola(True)
            e.Handled = True
        ElseIf e.KeyCode = Keys.T And e.Alt Then
            If SlobTekstRasiren Then
                ToggleDefKontrola(False)
            Else
                OdiVoSlobTekst(Nothing, Nothing)
            End If
            e.Handled = True
        ElseIf (e.KeyCode = Keys.F11 AndAlso Not e.Alt) Then
            If TekParam.PosebniMaski = PosebniMaskiMozni.Selviria Then
                PrikKarakt()
            End If

            If bPomosen = "N" Then
                PresmPoSostav()
            End If
        ElseIf e.KeyCode = Keys.F5 Then
            PecatiOdmaEtiketa()
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Prints a label right away from the production input fields, without saving the document.
    ''' </summary>
    Private Sub PecatiOdmaEtiketa()
        Dim wSifArt As String = Me.txtSifArt.Text.Trim
        Dim wKolic As Decimal = Konv.TxtVoDec(txtKolic.Text)
        Dim wPakuv As Decimal = Konv.TxtVoDec(txtPakuv.Text)
        ' A blank or zero packaging field is passed on as 1.
        If wPakuv = 0 Then wPakuv = 1
        Dim wFaktor As Decimal = Me.bTekFaktor
        Dim GS1specOzn As String = ""

        Dim wPloviKontrSer As String = Me.txtPloviKontrSer.Text.Trim
        If TekParam.PosebniMaski = PosebniMaskiMozni.GS1_128 Then
            Dim kkRokRed As String = Me.txtPloviRokRed.Text
            GS1specOzn = BazaMagStavr.OdLotVoSpecOzn(wPloviKontrSer, wSifArt, wKolic, wFaktor, wPakuv, "", kkRokRed, False)
        End If


        Dim noNeto As String
        Dim wGlaga, OdgledanoVo, ZaklanoVo As String
        Dim wDatumKol As Date
        Dim wRasa, wBrMarkMajka, wBrojSert As String
        noNeto = ""
        OdgledanoVo = "" : wGlaga = "" : ZaklanoVo = "" : wRasa = "" : wBrMarkMajka = "" : wBrojSert = ""

        Dim wLokacija As String = ""
        Dim wSortaProiz As String = ""
        Dim wDatumRag As Date
        Dim wProizUvoz As String = ""
        Dim wRasecenoVo As String = ""
        Dim wDatumRaseckuv As Date

        ' In GS1 mode the template file is Etiketi\GS1\GS128 plus the article's TipEtiketa. For
        ' example, TipEtiketa "A" gives GS128A.xml under PatekaExe.
        If TekParam.PosebniMaski = PosebniMaskiMozni.GS1_128 Then
            Dim wBaza As New BazaArtikl
            Dim wFolder As String = PatekaExe & "Etiketi" & "\" & "GS1" & "\"
            Dim NaslovEtik2 As String = "GS128"
            Dim wDefUpotMaska As String

            Dim wGr As Greski
            ' If the article cannot be loaded, wDefUpotMaska stays Nothing. VB compares Nothing
            ' equal to "", so the plain GS128.xml call below is used.
            If wBaza.Podigni(wSifArt, PodigniOpcii.Postoecki, wGr) Then
                wDefUpotMaska = wBaza.TipEtiketa
                wSortaProiz = wBaza.DeklArt
                If wDefUpotMaska <> "" Then
                    Dim wBazaLot As New BazaPodZStoka
                    ' Lot data is looked up by the serial/lot text. If the lot is not found, the
                    ' extra label fields keep their empty or default values.
                    If wBazaLot.Podigni(wPloviKontrSer, PodigniOpcii.Postoecki, wGr) Then
                        With wBazaLot
                            OdgledanoVo = .RodenoVo
                            ZaklanoVo = .OdgledanoVo
                            wGlaga = .ZaklanoVo
                            wDatumKol = .DatumKol
                            wRasecenoVo = .RasecenoVo
                            wDatumRaseckuv = .Dat_Rasekuv
                            wLokacija = .Uvoznik
                            wDatumRag = .DatumRagj
                            wRasa = .Rasa.Trim
                            wBrMarkMajka = .BrMarkMajka.Trim
                            wBrojSert = .BrSertifZdr.Trim
                        End With
                    End If
                    NaslovEtik2 = NaslovEtik2 & wDefUpotMaska
                End If
            End If

            GS1specOzn = BazaMagStavr.OdLotVoSpecOzn(wPloviKontrSer, wSifArt, wKolic, wFaktor, wPakuv, "", Me.txtPloviRokRed.Text, True)
            If wDefUpotMaska <> "" Then
                Dim PecEtikGS1pom As New PecEtikGS1(Me, wSifArt, Me.txtImeArt.Text.Trim, GS1specOzn, wPloviKontrSer, Me.txtPloviRokRed.Text.Trim, 1, wKolic, _
                                                    wFolder & NaslovEtik2 & ".xml", OdgledanoVo, ZaklanoVo, wGlaga, wDatumKol, noNeto, wRasecenoVo, wDatumRaseckuv, wLokacija, wProizUvoz, wSortaProiz, wDatumRag, wRasa, wBrMarkMajka, wBrojSert)
            Else
                Dim PecEtikGS1pom As New PecEtikGS1(Me, wSifArt, Me.txtImeArt.Text.Trim, GS1specOzn, wPloviKontrSer, Me.txtPloviRokRed.Text.Trim, 1, wKolic, wFolder & NaslovEtik2 & ".xml")
            End If
        Else
            ' Outside GS1 mode GS1specOzn is still "", and the packaging value, converted to an
            ' integer, is passed to PecEtik.
            Dim PecEtikPom As New PecEtik(Me, wSifArt, GS1specOzn, Me.txtPloviKontrSer.Text.Trim, Konv.ObjVoInt(wPakuv))
        End If
    End Sub

    Private Sub PrikKarakt()
        ' Upper bound -1 creates an empty array, not Nothing, so the result stored below is never
        ' Nothing.
        Dim nStaRabNKarakt(-1) As BazaZapPrerab.sStaRabNKarakt

        If Me.lstStavki.BrojNaRedici > 0 Then
            Dim kRedic As Integer
            Dim wSifArt, wImeArt, wKontrSer1, wTokenKontr As String

            ' Grid rows are 1-based. Rows with no article code or no characteristics contribute
            ' nothing to the new list.
            For kRedic = 1 To Me.lstStavki.BrojNaRedici
                wSifArt = Me.lstStavki.Pole("sifart", kRedic).Trim
                wImeArt = Me.lstStavki.Pole("imeart", kRedic).Trim
                wKontrSer1 = Me.lstStavki.Pole("kontrser", kRedic).Trim
                wTokenKontr = Me.lstStavki.Pole("tokenkontr", kRedic).Trim
                If wSifArt <> "" AndAlso NorrelorKarakterist.ImaKarakt(wSifArt) Then

                    Dim OpisDimenzii As New NorrelorKarakterist("", wSifArt, wImeArt, wKontrSer1, Me.MojRabNal.bStaRabNKarakt, wTokenKontr)
                    With OpisDimenzii
                        .ShowDialog()
                        ' If the dialog is confirmed, its StavkiKarakter are appended; otherwise
                        ' its VlezniKarakterist are appended.
                        If .Izbra Then
                            DodajStavkiKarakter(.StavkiKarakter, nStaRabNKarakt)
                        Else
                            DodajStavkiKarakter(.VlezniKarakterist, nStaRabNKarakt)
                        End If
                    End With
                End If
            Next
        End If

        ' The whole list is replaced, so characteristics of rows no longer in the grid are
        ' dropped. An empty grid leaves an empty array.
        Me.MojRabNal.bStaRabNKarakt = nStaRabNKarakt
    End Sub
    ''' <summary>
    ''' Appends every element of the first array to the end of the ByRef array, with either one
    ''' allowed to be Nothing. Example: m = 2, n = 3 gives ReDim to upper bound 4, and the new items
    ''' land at indices 2 to 4. With both empty, the ReDim to -1 yields an empty array.
    ''' </summary>
    Private Sub DodajStavkiKarakter(ByVal acStavkiKarakter() As BazaZapPrerab.sStaRabNKarakt, ByRef acNoviStavkiKarakter() As BazaZapPrerab.sStaRabNKarakt)
        Dim i, m, n As Integer
        n = 0
        If acStavkiKarakter IsNot Nothing Then n = acStavkiKarakter.Length
        m = 0
        If acNoviStavkiKarakter IsNot Nothing Then m = acNoviStavkiKarakter.Length
        ReDim Preserve acNoviStavkiKarakter(m - 1 + n)

        For i = 0 To n - 1
            acNoviStavkiKarakter(m + i) = acStavkiKarakter(i)
        Next
    End Sub
    Private Sub PrikKartica(ByVal OeSega As String, ByVal ArtSega As String, ByVal KojGrid As Integer)
        ' The stock card is shown only when Izbor.Opcii returns True for the unit prompt.
        If Izbor.Opcii("KartArt", "OrgEd", OeSega, "OrgEd", 3) Then
            Dim kako As String
            ' kako is used only by the KarticaArt call in the final branch.
            If TekParam.EkranDef = "D" Then kako = "G" Else kako = "E"

            ' With bZapPrerabKarticiKnig = "D", the consumption grid (KojGrid 2) gets
            ' KartArtNabCeni and the production grid gets KarticaArtikal.
            If bZapPrerabKarticiKnig = "D" Then
                If KojGrid = 2 Then
                    IzvMater.KartArtNabCeni("E", ArtSega, OeSega, DaNe.Ne, DaNe.Ne, "", "", "", "", DaNe.Ne, RastiOpagja.Rastecki, "", "", "", DaNe.Ne, DaNe.Ne, DaNe.Da)
                Else
                    IzvMater.KarticaArtikal("E", ArtSega, OeSega, DaNe.Ne, DaNe.Ne, "", "", "", "", DaNe.Da, RastiOpagja.Rastecki, "", "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Da, DaNe.Ne, DaNe.Ne, DaNe.Da)
                End If
            Else
                IzvMater.KarticaArt(kako, OeSega, ArtSega, "", "", "", RastiOpagja.Opagjacki, "", DaNe.Ne, "", DaNe.Ne)
            End If
        End If

    End Sub

    Private Sub PrikSiteOeZaliha(ByVal wSifArt As String, ByVal wImeArt As String)
        ' With no article code there is nothing to look up, so the user only hears a beep.
        If wSifArt = "" Then
            Beep()
        Else
            Dim Izvest As New PrikZalSiteOe(wSifArt, wImeArt)
            Izvest.ShowDialog()
        End If
    End Sub
    Private Sub SlobTekst_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Enter
        SlobTekstLok(True)
    End Sub
    Private Sub SlobTekst_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles SlobTekst.Leave
        SlobTekstLok(False)
    End Sub
    ''' <summary>
    ''' Enlarges the free-text box and brings it to front on entry; shrinks it and sends it back on
    ''' exit. SlobTekstRasiren records the state for the Alt+T handler.
    ''' </summary>
    Private Sub SlobTekstLok(ByVal Rasiren As Boolean)
        If Rasiren Then
            With Me.SlobTekst
                .Location = New System.Drawing.Point(16, 100)
                .Size = New System.Drawing.Size(765, 205)
                .BringToFront()
                ' Clears any selection so entering the box does not highlight its existing text.
                .SelectionLength = 0
            End With
            SlobTekstRasiren = True
        Else
            With Me.SlobTekst
                .Location = New System.Drawing.Point(630, 30)
                .Size = New System.Drawing.Size(170, 70)
                .SendToBack()
            End With
            SlobTekstRasiren = False
        End If
    End Sub
    Private Sub OdiVoSlobTekst(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Setting ActiveControl fires SlobTekst.Enter, which expands the box.
        Me.ActiveControl = Me.SlobTekst
    End Sub

    ''' <summary>
    ''' Targets: 0 is the document date, 1 is the first grid's article, 2 is the second grid's
    ''' article, and 3 clears both grid flags without moving focus. With DaliToggle the F6 order is
    ''' date, grid 2, grid 1 when bPomosen = "D", and date, grid 1, grid 2 otherwise. Without
    ''' DaliToggle focus returns to the grid that was already active.
    ''' </summary>
    Private Sub ToggleDefKontrola(ByVal DaliToggle As Boolean)
        Dim ZemiKoj As Integer
        If Me.bPomosen = "D" Then
            If DaliToggle Then
                If bGridAktiven Then
                    ZemiKoj = 0
                ElseIf bGridAktiven2 Then
                    ZemiKoj = 1
                Else
                    ZemiKoj = 2
                End If
            Else
                If bGridAktiven Then
                    ZemiKoj = 1
                ElseIf bGridAktiven2 Then
                    ZemiKoj = 2
                Else
                    ZemiKoj = 3
                End If
            End If
        Else
            If DaliToggle Then
                If bGridAktiven Then
                    ZemiKoj = 2
                ElseIf bGridAktiven2 Then
                    ZemiKoj = 0
                Else
                    ZemiKoj = 1
                End If
            Else
                If bGridAktiven Then
                    ZemiKoj = 1
                ElseIf bGridAktiven2 Then
                    ZemiKoj = 2
                Else
                    ZemiKoj = 3
                End If
            End If
        End If
        ' Both flags are cleared first, so at most one grid is marked active after the switch.
        bGridAktiven = False : bGridAktiven2 = False
        If ZemiKoj = 1 Then
            Me.ActiveControl = Me.txtSifArt : Me.bGridAktiven = True
        ElseIf ZemiKoj = 2 Then
            Me.ActiveControl = Me.txtSifArt2 : Me.bGridAktiven2 = True
        ElseIf ZemiKoj = 0 Then
            Me.ActiveControl = Me.txtDatDok
        End If
    End Sub


    Private Sub PresmFixProdCena(ByRef Cena As Decimal, ByVal selCmd As System.Data.SqlClient.SqlCommand, ByVal OrgEdSoa As String, ByVal wSifArt As String, ByVal bPredlKojaCena As String)
        ' Price code 1, 2 or 3 picks the matching output parameter of the command; any other code
        ' leaves Cena unchanged.
        If bPredlKojaCena = "1" Then
            Cena = Konv.ObjVoDec(selCmd.Parameters("@dogcena").Value)
        ElseIf bPredlKojaCena = "2" Then
            Cena = Konv.ObjVoDec(selCmd.Parameters("@malcena").Value)
        ElseIf bPredlKojaCena = "3" Then
            Cena = Konv.ObjVoDec(selCmd.Parameters("@gotcena").Value)
        End If

    End Sub

    ''' <summary>
    ''' Always returns True, so leaving the production quantity never blocks.
    ''' </summary>
    Private Function txtKolic_Izlez() As Boolean
        Dim wSifArt As String = txtSifArt.Text.Trim
        If wSifArt <> "" Then PresmPakuv()

        Dim DaliTrebaDaIma As BazaDokr.KakviKontrolniBroevi
        ' Control numbers are resolved in direction "V" for the production unit only when the
        ' article requires them. The check runs even when the article code is empty.
        DaliTrebaDaIma = UnvRokKontr.TrebaKontrSer(wSifArt, bTekRokKontrDali, bProizRokKontrDali)
        If DaliTrebaDaIma = BazaDokr.KakviKontrolniBroevi.KontrolniBroevi Then
            UnvRokKontr.ResiKontrolenBroj(wSifArt, MojRabNal.Sifra_OeProiz, "V", txtPloviKontrSer.Text, 1, MojRabNal.SostObj)
        End If
        Return True
    End Function

    Private Function txtKolic2_Izlez() As Boolean
        Dim wSifArt As String = txtSifArt2.Text.Trim
        If wSifArt <> "" Then PresmPakuv2()

        ' Same control-number check for consumption, in direction "I", but only when
        ' ZapTrosRokKontr = "D".
        If ZapTrosRokKontr = "D" Then
            Dim DaliTrebaDaIma As BazaDokr.KakviKontrolniBroevi
            DaliTrebaDaIma = UnvRokKontr.TrebaKontrSer(wSifArt, bTekRokKontrDali, bTrosRokKontrDali)
            If DaliTrebaDaIma = BazaDokr.KakviKontrolniBroevi.KontrolniBroevi Then

                UnvRokKontr.ResiKontrolenBroj(wSifArt, MojRabNal.Sifra_OeTros, "I", txtPloviKontrSer2.Text, 1, MojRabNal.SostObj)
            End If
        End If
        ' In lot mode "S" for issues, the lot picker opens before the WHM check below, so both
        ' dialogs may appear in turn.
        If MojRabNal.LotoviEvidTros = "S" And wVlIzlTros = "I" Then
            Me.PrikSostojbiPoLotovi()
        End If

        Dim wKolic As Decimal = Konv.TxtVoDec(txtKolic2.Text)

        If TekParam.WHMNov10 AndAlso TekParam.PocDatWHM10 > Konv.DefDatum AndAlso Me.MojRabNal.LotoviEvidTros <> "X" AndAlso Me.txtSifArt2.Text <> "" Then
            ' A positive quantity needs a WHM lot choice, and a cancelled or failed choice blocks
            ' leaving the field. A zero or negative quantity instead copies lot, status and expiry
            ' from the first grid row and the default consumption location.
            If wKolic > 0 Then
                If Not Me.PrikWHMSostojbiPoLotovi() Then Return False
            Else
                txtPloviKontrSer2.Text = Me.lstStavki.Pole("kontrser", 1)
                Me.txtLokac2.Text = Me.MojRabNal.WHM_1LokTros
                Me.txtPloviKatSts2.Text = Me.lstStavki.Pole("sts", 1)
                Me.txtPloviRokRed2.Text = Me.lstStavki.Pole("rokred", 1)
            End If
        End If

        Dim wTekSost As Decimal
        ' When negative stock is allowed globally, no stock comparison is made.
        If TekParam.IzlezDozvNegZal = "D" Then Return True

        ' bZapPrerabKolicDat = "D" compares against the stock-as-of-date label instead of the
        ' current stock label.
        If Me.bZapPrerabKolicDat = "D" Then
            wTekSost = Konv.TxtVoDec(Me.lblTekSostDat2.Text)
        Else
            wTekSost = Konv.TxtVoDec(Me.lblTekSost2.Text)
        End If

        If TekParam.ZabrMinusFors = "D" Then
            If Not ProvNegZal(wSifArt, False) Then
            End If

        ElseIf wKolic > wTekSost + 0.000001 Then

            Beep()
            ' "D" and "Z" both warn. Only "Z" on a newly defined document returns False and keeps
            ' the user in the field.
            If MojRabNal.MojDokrTrosObj.PreduprNeg = "D" OrElse MojRabNal.MojDokrTrosObj.PreduprNeg = "Z" Then
                Msg.Kazi("nedovolna-zaliha")
                If (MojRabNal.MojDokrTrosObj.PreduprNeg = "Z" AndAlso MojRabNal.SostObj = SostDataObj.DefiniranNov) Then
                    Return False
                End If

            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Prepares the WHM stock procedure and lets the lot form run it. Only a successful selection
    ''' copies lot, expiry, status and location into the consumption fields and returns True.
    ''' </summary>
    Private Function PrikWHMSostojbiPoLotovi() As Boolean
        Dim kOk As Boolean = True

        Dim selCmd As New System.Data.SqlClient.SqlCommand
        Dim bFunkTab As Boolean = False
        Dim wKolic As Decimal = Konv.TxtVoDec(txtKolic2.Text)

        Try
            With selCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_zal_art_od_WhmSost"
                .Parameters.Clear()
                Dim Sifra_OE As Integer = 0
                ' Unit choice: WHM_Def_Org "S" or blank uses the consumption unit field; any other
                ' value is itself parsed as the unit. A positive Sifra_Oe_Whm_Tros overrides both.
                ' For example, WHM_Def_Org "5" and Sifra_Oe_Whm_Tros 7 give 7.
                If TekParam.WHM_Def_Org.Trim = "S" Or TekParam.WHM_Def_Org.Trim = "" Then
                    Sifra_OE = Konv.ObjVoInt(txtSifOETros.Text.Trim)
                Else
                    Sifra_OE = Konv.ObjVoInt(TekParam.WHM_Def_Org)
                End If
                If Me.MojRabNal.Sifra_Oe_Whm_Tros > 0 Then
                    Sifra_OE = Me.MojRabNal.Sifra_Oe_Whm_Tros
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Sifra_OE))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", txtSifArt2.Text))
            End With

            Dim SelektFrm As New frmSelektWHMLot(selCmd, txtPloviKontrSer2.Text, txtPloviKatSts2.Text, "", MojRabNal.SostObj, wKolic, "D", "I", 1)
            SelektFrm.ShowDialog()
            Dim SelektLot As String = SelektFrm.OdbranLotBr

            ' kOk is True here, so a negative-stock result from the form copies nothing and
            ' returns False.
            If SelektFrm.NegativnaZaliha = kOk Then
                bFunkTab = False
            Else
                txtPloviKontrSer2.Text = SelektLot
                txtPloviRokRed2.Text = SelektFrm.OdbranRok
                txtPloviKatSts2.Text = SelektFrm.OdbranSts
                txtLokac2.Text = SelektFrm.OdbranaLok
                bFunkTab = True
            End If
            SelektFrm.Close()

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            bFunkTab = False
        End Try

        Return bFunkTab
    End Function
    ''' <summary>
    ''' Lot picker for lot mode "S". Whatever lot the form reports is written back without checking,
    ''' and errors are only shown, not returned.
    ''' </summary>
    Private Sub PrikSostojbiPoLotovi()

        Dim selCmd As New System.Data.SqlClient.SqlCommand

        Dim bFunkTab As Boolean = False
        Dim wKolic As Decimal = Konv.TxtVoDec(txtKolic2.Text)

        Try
            With selCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajSoMagZaArt"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", txtSifOETros.Text))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", txtSifArt2.Text))
            End With

            Dim SelektFrm As New frmSelektLot(selCmd, txtPloviKontrSer2.Text, MojRabNal.SostObj, wKolic, "D", "I", 1)
            SelektFrm.ShowDialog()
            Dim SelektLot As String = SelektFrm.OdbranLotBr
            txtPloviKontrSer2.Text = SelektLot
            SelektFrm.Close()

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Packaging = quantity / factor; for example, quantity 24 with factor 6 gives 4. A factor of
    ''' zero or less skips the update, so no division by zero occurs.
    ''' </summary>
    Private Sub PresmPakuv()

        If PakuvMaska = "D" OrElse PakuvMaskaZap = "D" Then
            If bTekFaktor > 0 Then
                Dim wKolic As Decimal = Konv.TxtVoDec(txtKolic.Text)
                txtPakuv.Text = (wKolic / Me.bTekFaktor).ToString(bPakuvFormat)
            End If
        End If
    End Sub
    Private Sub PresmPakuv2()
        If PakuvMaska = "D" OrElse PakuvMaskaZap = "D" Then
            If bTekFaktor2 > 0 Then
                Dim wKolic As Decimal = Konv.TxtVoDec(txtKolic2.Text)
                txtPakuv2.Text = (wKolic / Me.bTekFaktor2).ToString(bPakuvFormat)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Inverse of PresmPakuv: quantity = packaging × factor, so 4 × 6 gives 24. A zero or negative
    ''' packaging value leaves the quantity as it is.
    ''' </summary>
    Private Sub txtPakuv_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPakuv.Validated
        If txtSifArt.Text.Trim = "" Then Exit Sub

        If bTekFaktor <= 0 Then Exit Sub
        Dim wPakuv As Decimal = Konv.TxtVoDec(txtPakuv.Text)
        If wPakuv > 0 Then
            txtKolic.Text = (wPakuv * bTekFaktor).ToString(bKolicFormat)
        End If
    End Sub
    ''' <summary>
    ''' Same as txtPakuv_Validated but for the consumption grid, using bTekFaktor2.
    ''' </summary>
    Private Sub txtPakuv2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPakuv2.Validated
        If txtSifArt2.Text.Trim = "" Then Exit Sub

        If bTekFaktor2 <= 0 Then Exit Sub
        Dim wPakuv As Decimal = Konv.TxtVoDec(txtPakuv2.Text)
        If wPakuv > 0 Then
            txtKolic2.Text = (wPakuv * Me.bTekFaktor2).ToString(bKolicFormat)
        End If
    End Sub
    ''' <summary>
    ''' Same as F11, except the recalculation by composition always runs, whatever bPomosen is.
    ''' </summary>
    Private Sub cmdPoSostav_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPoSostav.Click
        If TekParam.PosebniMaski = PosebniMaskiMozni.Selviria Then
            PrikKarakt()
        End If
        PresmPoSostav()
    End Sub

End Class
