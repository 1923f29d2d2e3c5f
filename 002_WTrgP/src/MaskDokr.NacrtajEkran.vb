' Builds the header of a document entry form in a fixed order. It first widens the form according
' to several parameter flags and hands that width to OpstiPodatociForma, then picks the density
' mode. It then adds input fields in two groups (grboxOsn, and grboxEkst for five form types) and
' in an ungrouped row area, with bTipMaska and string flags deciding which controls appear.
' Finally it sets up action buttons and labels at fixed coordinates, adding each to Controls only
' when its enabling flag is set. Several later positions are computed from controls placed earlier
' (SlobTekstG, cmdPrevz, grboxEkst), so those steps must keep their order.
Imports VB = Microsoft.VisualBasic

Partial Public Class MaskDokr
    Inherits MaskOpst

    ''' <summary>
    ''' The flags are compared as exact, case-sensitive strings against codes such as "D", so any
    ''' other value, including an empty string or lower-case "d", takes the default branch, unless a
    ''' flag is trimmed and upper-cased first.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        ' "D" and "P" both add the same 150; any other value adds nothing.
        If TekParam.Kgr_AltKolic = "D" OrElse TekParam.Kgr_AltKolic = "P" Then
            SirinaForma += 150
        End If

        If TekParam.DaliPelveLin = "D" Then
            SirinaForma += 265
        End If

        'povekeMaterijalDokumenti za prikazuvanje na RazlikaVoMatDok 290105
        If TekParam.PrikRazlMatDokMaska Then
            SirinaForma += 50
        End If

        ' Both flags must be "D"; for example, PrikVrMatDokMaska "D" with KatalBrSys "N" adds
        ' nothing.
        If TekParam.PrikVrMatDokMaska = "D" AndAlso TekParam.KatalBrSys = "D" Then
            SirinaForma += 120
        End If

        ' Only values above 10 widen the form, so ArtSir = 10 adds nothing. With every condition
        ' in this block true, the total extra width is 150 + 265 + 50 + 120 + 50 + 70 = 705.
        If TekParam.ArtSir > 10 Then
            SirinaForma += 50
        End If

        If PrikKolonaMarza = "D" Then
            SirinaForma += 70
        End If

        ' All width additions above must run before this call, since SirinaForma is passed in
        ' here. For example, Kgr_AltKolic "P" plus DaliPelveLin "D" adds 150 + 265 = 415.
        OpstiPodatociForma("meni-Mater_dok", VisinaForma, TekProm.fontTekNum, 9, SirinaForma)

        ' This flag alone is trimmed and upper-cased, so " d " also selects PreGusta; any other
        ' value, including empty, selects Gusta. The mode is set after OpstiPodatociForma has
        ' received the width.
        If TekParam.PreGustaMaska_Dokr.ToUpper.Trim = "D" Then
            SetirajParamForma(TekProm.TipoviMaski.PreGusta)
        Else
            SetirajParamForma(TekProm.TipoviMaski.Gusta)
        End If


        ' The first group runs from NovGroup to ZavrsiGroup(624); fields appear in the order their
        ' add calls are made here.
        NovGroup(grboxOsn)
        DodPoleOpis("m-SifOE", 3, lblSifra_oe, txtSifra_oe, lblImeOrg, 30)
        DodPoleOpis("m-SifDok", 3, lblSifra_dok, txtSifra_dok, lblImeDok, 30)
        DodPole("m-brdok", 6, lblBroj_dok, txtBroj_dok)

        ' Any non-empty value enables the client row. After the add call, the label is narrowed by
        ' 40 and the box and description are moved left by 40, so the gap between label end and
        ' box stays the same while the row gets 40 px shorter.
        If VnesKlientVoDokOdOE <> "" Then
            DodPoleDesnoOpis("m-klient", 6, lblSifKlient, txtSifKlient, lblImeKlient, 10)
            lblSifKlient.Width = lblSifKlient.Width - 40
            txtSifKlient.Left = txtSifKlient.Left - 40
            lblImeKlient.Left = lblImeKlient.Left - 40

            ' VidliviKlient runs only after the client controls exist and have been shifted.
            VidliviKlient()
        End If

        DodPoleOpis("m-SifPrim", 3, lblSifra_prim, txtSifra_prim, lblImePrima, 30)
        ' NadoluTek(-1) runs between the receiver and buyer fields only when KomintIPrima is not
        ' "D", so the buyer row is placed differently under the two settings.
        If KomintIPrima <> "D" Then
            NadoluTek(-1)
        End If
        DodPoleOpis("mp-Sifra_dob", 6, lblSifra_kup, txtSifra_kup, lblImeKup, 30)

        DodPole("m-obj", 30, lblSifra_Obj, lstObj)
        ' Only PrevozDokr "F" puts the carrier in this group; "D" and "2" add the carrier in the
        ' lower row area instead.
        If PrevozDokr = "F" Then
            DodPoleOpis("firma", 6, lblPrev, txtPrev, lblImePrev, 10)
        End If
        ZavrsiGroup(624)

        ' Only these five form types get the extended group. Any other bTipMaska goes straight to
        ' NovBezGroup, and none of the fields from identification through account and carrier are
        ' added for it.
        If bTipMaska = TipoviMaskaDokr.Standarden OrElse bTipMaska = TipoviMaskaDokr.IzlFriFix OrElse bTipMaska = TipoviMaskaDokr.FixDrgFri OrElse bTipMaska = TipoviMaskaDokr.VlzFri OrElse bTipMaska = TipoviMaskaDokr.Prodavnica Then
            NovGroup(grboxEkst)
            If bTipMaska = TipoviMaskaDokr.Standarden Then
                DodPole("mp-Identif_br", 13, lblIdentif_br, txtIdentif_br)
                ' Four codes show the balance, and "O" only swaps the caption key. With a balance
                ' shown, the Ispratnica field is added only if bDaliPrikIspratSaldo is "D";
                ' without a balance it is always added.
                If bPrikSaldoVednas = "D" OrElse bPrikSaldoVednas = "G" OrElse bPrikSaldoVednas = "K" OrElse bPrikSaldoVednas = "O" Then
                    Dim ZemiSaldoStr As String

                    ZemiSaldoStr = "p-saldo"
                    If bPrikSaldoVednas = "O" Then
                        ZemiSaldoStr = "m-dosp-saldo"
                    End If

                    DodPoleDesno(ZemiSaldoStr, 14, lblSaldo, lbltxtSaldo)
                    ' The font is set after the add call, so it overrides whatever font that call
                    ' gave the value label.
                    lbltxtSaldo.Font = New System.Drawing.Font(TekProm.fontTekNum, 10)

                    If bDaliPrikIspratSaldo = "D" Then
                        DodPoleDesno("mp-Ispratnica", 13, lblIspratnica, txtIspratnica)
                    End If
                Else
                    DodPoleDesno("mp-Ispratnica", 13, lblIspratnica, txtIspratnica)

                    ' Here the balance controls are created with a different caption key but
                    ' hidden, and moved to the Ispratnica label and box positions so they occupy
                    ' the same spot.
                    If VnesKlientVoDokOdOE <> "" Then
                        DodPoleDesno("m-saldopoeni", 8, lblSaldo, lbltxtSaldo)
                        lblSaldo.Left = lblIspratnica.Left
                        lbltxtSaldo.Left = txtIspratnica.Left

                        lblSaldo.Visible = False
                        lbltxtSaldo.Visible = False
                    End If
                End If
            Else
                ' Non-standard types reuse the lblIdentif_br/txtIdentif_br pair with a different
                ' caption key and the same length 13.
                DodPole("m-opis", 13, lblIdentif_br, txtIdentif_br)
            End If

            ' The label is narrowed by 25 but the box moves left by 28, so the box overlaps the
            ' label by 3 px. BringToFront keeps the box drawn above the label. txtDatIspor is then
            ' placed relative to lblDatum_dok with an offset of 20.
            If PrikDatIspor = "D" Then
                DodPole("m-dat-dok-ispor", 8, lblDatum_dok, txtDatum_dok)
                lblDatum_dok.Width = lblDatum_dok.Width - 25
                txtDatum_dok.Left = txtDatum_dok.Left - 28

                txtDatum_dok.BringToFront()

                DodPoleDesnoBezLbl(8, txtDatIspor, lblDatum_dok, 20)

            Else
                DodPole("mp-Datum_dok", 8, lblDatum_dok, txtDatum_dok)
            End If

            ' Either the guarantee display is added, or the level and conditions fields are added.
            ' Level is skipped when IsklNivoDokr is "D", and AktPoleOpstiUslovi(False) is called
            ' right after the conditions list exists.
            If PrikGarVednas = "D" Then
                DodPoleDesno("mp-garancija", 14, lblGaranc, lbltxtGaranc)
                lbltxtGaranc.Font = New System.Drawing.Font(TekProm.fontTek, 9)
            Else
                If IsklNivoDokr <> "D" Then
                    DodPoleDesnoOpis("mp-nivo", 3, lblNivo, txtNivo, lblImeNivo, 10)
                End If
                DodPoleDesno("opsti-uslovi", 12, lblOsnUslProd, lstOsnUslProd)
                AktPoleOpstiUslovi(False)
            End If

            ' The points controls are hidden and aligned to whichever row was added above. If
            ' PrikGarVednas is not "D" and IsklNivoDokr is "D", neither alignment applies and they
            ' keep the position from their add call.
            If VnesKlientVoDokOdOE <> "" Then
                DodPoleDesno("m-isplpoeni", 8, lblVnesPoeni, txtVnesPoeni)

                If PrikGarVednas = "D" Then
                    lblVnesPoeni.Left = lblGaranc.Left
                    txtVnesPoeni.Left = lbltxtGaranc.Left
                ElseIf IsklNivoDokr <> "D" Then
                    lblVnesPoeni.Left = lblNivo.Left
                    txtVnesPoeni.Left = txtNivo.Left
                End If

                lblVnesPoeni.Visible = False
                txtVnesPoeni.Visible = False
            End If

            DodPole("mp-Rok", 4, lblRok, txtRok)
            ' Only the term box is disabled; the due-date field after it is still added and
            ' editable.
            If RokROnly = "D" Then
                txtRok.Enabled = False
            End If
            DodPoleDesno("mp-Datum_dosp", 8, lblDatum_dosp, txtDatum_dosp)
            DodPole("mp-Uces", 5, lblUces, txtUces)
            ' With IsklKasaDokr "D" no cash field exists; otherwise KasaPoDDVDali chooses which of
            ' two separate control pairs is used.
            If IsklKasaDokr <> "D" Then
                If KasaPoDDVDali = "D" Then
                    DodPoleDesno("mp-Kasa-PoDDV", 5, lblKasaPoDDV, txtKasaPoDDV)
                Else
                    DodPoleDesno("mp-Kasa", 5, lblKasa, txtKasa)
                End If
            End If

            ' DaliAvic changes only the caption key; the same lblSifra_Pat/txtSifra_Pat controls
            ' are used in both cases.
            Dim slk As String = ""

            slk = "mp-Sifra_pat"
            If TekParam.DaliAvic = "D" Then
                slk = "str-sorab"
            End If

            ' With the exchange-rate field on the same row, the description width drops from 30 to
            ' 9.
            If KursVoDokr = "D" Then
                DodPoleOpis(slk, 4, lblSifra_Pat, txtSifra_Pat, lblImePat, 9)
                DodPoleDesno("m-kurs", 6, lblKurs, txtKurs)
            Else
                DodPoleOpis(slk, 4, lblSifra_Pat, txtSifra_Pat, lblImePat, 30)

                'ima samo brojka, za ovaa varijanta ne mora opis, samo nabivanje na tab
                If BrRabNalVoDokr = "D" Then
                    DodPoleDesno("p-rabnal", 6, lblSerBr, txtSerBr)
                ElseIf TekParam.PovekeSmetki = "D" OrElse TekParam.PovekeSmetki = "K" Then
                    ' This condition is the exact negation of the one used for the lower account
                    ' field, so normally exactly one of the two account placements runs. This
                    ' branch is reached only when KursVoDokr and BrRabNalVoDokr are not "D", so
                    ' with KursVoDokr "D" and KomintIPrima "D" no account field is added at all.
                    ' lblImePat is fixed at 100 px here to leave room.
                    If KomintIPrima = "D" OrElse PrevozDokr = "F" Then
                        lblImePat.AutoSize = False
                        lblImePat.Width = 100
                        DodPoleDesnoOpis("m-kojasmetka", 2, lblKojaSmetka, txtKojaSmetka, lblKojaSmetkaOpis, 10)
                        lblKojaSmetkaOpis.AutoSize = False
                        lblKojaSmetkaOpis.Width = 130
                    End If
                End If
            End If

            ' The contract list is added only when CenDog is "D", as the last field before the
            ' extended group closes.
            If TekParam.CenDog = "D" Then
                DodPole("p-dog_br", 23, lblDogBr, lstDogBr)
            End If
            ZavrsiGroup(624)

            ' From here the "Me" variants of the add calls are used in the ungrouped area. The
            ' If/ElseIf chain adds only the first matching option; for example, SifAvtoDel "D"
            ' with SpremilDokr "D" adds the spremil field but never the carrier beside it.
            NovBezGroup()
            If TekParam.SifAvtoDel = "D" Then
                DodPoleMe("mp-spremil", 5, lblSpremil, txtSpremil)
            ElseIf TekParam.SladDali = "D" Then
                DodPoleMe(AltIm.NajdiOpcImeMaska("p-prodmst"), 10, lblSifra_Mest, txtMest)
            ElseIf RegionFors = "D" Then
                DodPoleOpisMe("m-region", 4, lblSifra_Reg, lbltxtRegion, lblImeReg, 30)
            ElseIf SpremilDokr = "D" Then
                DodPoleMe("mp-spremil", 5, lblSpremil, txtSpremil)
                ' For PrevozDokr "D" or "2", the carrier controls are also passed to the add call
                ' at the end of this section, with width 6 instead of 7.
                If PrevozDokr = "D" OrElse PrevozDokr = "2" Then
                    DodPoleDesnoOpisMe(AltIm.NajdiOpcImeMaska("prevoznik"), 7, lblPrev, txtPrev, lblImePrev, 10)
                End If
            ElseIf SpremilDokr = "S" Then
                DodPoleOpisMe("mp-spremil", 5, lblSpremac, txtSpremac, lblOpisSpremac, 10)
            ElseIf bIsklMarza <> "D" Then
                ' The margin field is added only when bIsklMarza is not "D", KomintIPrima is not
                ' "D" and PrevozDokr is not "F".
                If KomintIPrima <> "D" AndAlso PrevozDokr <> "F" Then
                    DodPoleMe("mp-ProcMarza", 5, lblProcMarza, txtProcMarza)
                    If NorrelorPredlVlezMalo = "D" Then 'Prasanje za Predlog za Vlez
                        DodPoleMeDesnoSkr("predl-prod-c", 2, lblNorrelorPredlVlezMalo, chkNorrelorPredlVlezMalo, 2)
                    ElseIf NorrelorPredlVlezMalo = "M" Then 'Prasanje za Primeni Marza
                        ' lblSpremil/txtSpremil are reused here for the "fond-dok" field; this is
                        ' possible because only one branch of the chain runs. FixMarzaFond of 1 or
                        ' less adds no fund field. In the "M" case the label is shifted 40 px
                        ' right and autosized.
                        If FixMarzaFond > 1 Then
                            DodPoleMeDesnoSkr("fond-dok", 5, lblSpremil, txtSpremil, 1)
                            lblSpremil.Location = New System.Drawing.Point(lblSpremil.Location.X + 40, lblSpremil.Location.Y)
                            lblSpremil.AutoSize = True
                        End If
                        DodPoleMeDesnoSkr("primeni-marza", 2, lblNorrelorPredlVlezMarza, chkNorrelorPredlVlezMarza, 2)
                    Else
                        If FixMarzaFond > 1 Then
                            DodPoleMeDesnoSkr("fond-dok", 5, lblSpremil, txtSpremil, 2)
                        ElseIf bTipDMas <> "" Then
                            DodPoleDesnoOpisMe("masina", 6, lblSifMas, txtSifMas, lblImeMas, 15)
                        End If
                    End If
                End If
            End If

            If KomintIPrima <> "D" AndAlso PrevozDokr <> "F" Then
                If TekParam.PovekeSmetki = "D" OrElse TekParam.PovekeSmetki = "K" Then
                    DodPoleDesnoOpisMe("m-kojasmetka", 2, lblKojaSmetka, txtKojaSmetka, lblKojaSmetkaOpis, 10)
                    lblKojaSmetkaOpis.AutoSize = False
                    lblKojaSmetkaOpis.Width = 130
                End If
            End If

            If ProektVoDokr = "D" Then
                DodPoleOpisMe("proekt", 7, lblBrProekt, txtProekt, lblImeBrProekt, 15)
            End If

            ' The account description gets 30 by default, but 8 when the extra cost field or the
            ' carrier shares its row.
            Dim Sirina As Integer = 30
            If TekParam.TrosVoNabCena = "D" OrElse PrevozDokr = "D" OrElse PrevozDokr = "2" Then
                Sirina = 8
            End If

            DodPoleOpisMe("mp-Kto", 5, lblKto, txtKto, lblImeKto, Sirina)

            If OdbOpis = "D" Then
                DodPoleMeDesnoSkr("odb-opis", 5, lblOdbOpis, chkOdbOpis, 2)
            End If

            If TekParam.TrosVoNabCena = "D" Then
                DodPoleMeDesno("dod-tros", 7, lblPTrosok, txtPTrosok)
            End If

            If PrevozDokr = "D" OrElse PrevozDokr = "2" Then
                DodPoleDesnoOpisMe(AltIm.NajdiOpcImeMaska("prevoznik"), 6, lblPrev, txtPrev, lblImePrev, 10)

                ' With both the carrier and the extra cost field present, all three carrier
                ' controls move 15 px right.
                If TekParam.TrosVoNabCena = "D" Then
                    'float lblKto && samo na 10-ina
                    lblPrev.Left += 15
                    txtPrev.Left += 15
                    lblImePrev.Left += 15
                End If
            End If
        Else
            ' Other form types add no extended group and start the ungrouped area directly.
            NovBezGroup()
        End If

        ' The two tax checkboxes are added for every form type; DaliAvic changes only their
        ' caption keys.
        If TekParam.DaliAvic = "D" Then
            DodPoleMe("soddv", 2, lblSoDanok, chkSoDanok)
            DodPoleMeDesnoSkr("magsoddv", 2, lblMagSoDanok, chkMagSoDanok, 1)
        Else
            DodPoleMe("mp-So_danok", 2, lblSoDanok, chkSoDanok)
            DodPoleMeDesnoSkr("mp-So_magdanok", 2, lblMagSoDanok, chkMagSoDanok, 1)
        End If

        ' The label moves 10 px left and the checkbox 20 px right, so the space between them grows
        ' by 30 px.
        DodPoleMeDesnoSkr("mp-platen-ddv", 2, lblPlatenDDV, chkPlatenDDV, 2)
        lblPlatenDDV.Left = lblPlatenDDV.Left - 10
        lblPlatenDDV.AutoSize = True
        chkPlatenDDV.Left = chkPlatenDDV.Left + 20

        chkMagSoDanok.TabStop = False 'ne go pali tabot vrz nego - im se partiski adaptacii
        chkPlatenDDV.TabStop = False 'ne go pali tabot vrz nego

        txtSifra_oe.DelOdKluc = True 'da ne pravi del ostvar na ove poleinja dokolku minat tab (GotFocus)
        txtSifra_dok.DelOdKluc = True
        txtBroj_dok.DelOdKluc = True

        ' Called once, after all field controls exist, with the fixed argument "K".
        KomintIliPrima("K")
        lstObj.Height = 400

        ' Each free-text control is positioned by its Lok call before it is added. SlobTekstG must
        ' be positioned here because its Left, Width and Top are read for the refresh button
        ' below.
        SlobTekstLok(False)
        Me.Controls.Add(SlobTekst)
        SlobTekstLokG(False)
        Me.Controls.Add(SlobTekstG)
        SlobTekstLokUsl(False)
        Me.Controls.Add(SlobTekstUsl)

        If OsveziKomercUsl = "D" Then
            With cmdOsveziKomercUsl
                ' The button sits 3 px to the right of SlobTekstG, aligned with its top.
                .Location = New Point(SlobTekstG.Left + SlobTekstG.Width + 3, SlobTekstG.Top)
                .Size = New System.Drawing.Size(100, 38)
                .Text = resTek.GetStrRob("osvezi-komerc-usl")
                .TabStop = False
                .BackColor = System.Drawing.Color.LightPink
                .FlatStyle = FlatStyle.Popup
                .TextAlign = ContentAlignment.MiddleCenter
                Me.Controls.Add(cmdOsveziKomercUsl)
            End With
        End If

        ' This button is always configured but added only for types other than IzlFriFix. Its
        ' Left, Width and Top are still read for cmdPrevzOdPlanPer.
        With cmdPrevz
            .Location = New Point(650, 150)
            .Size = New System.Drawing.Size(120, 35)
            .Text = resTek.GetStrRob("cmd-prevz")
            .TabStop = False
            .BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
            If bTipMaska <> TipoviMaskaDokr.IzlFriFix Then
                Me.Controls.Add(cmdPrevz)
            End If
        End With

        ' This button is configured here but added only when PrevzFriOdDrugaBazaZaKup is
        ' non-empty. It uses the same location and size as btnKorVoSka, 775,150 at 70x60.
        With cmdPrevzDokOdDrBaza
            .Location = New Point(775, 150)
            .Size = New System.Drawing.Size(70, 60)
            .Text = resTek.GetStrRob("cmd-prevz-drbaza")
            .TabStop = False
            .BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
        End With

        ' The flag is trimmed and upper-cased. The value label is 65 px wide and ends at
        ' grboxEkst.Right, with the caption starting 60 px before it, both 5 px below the group.
        ' This relies on grboxEkst's bounds even for form types that never filled that group.
        If Zemi.DaliMargento.Trim.ToUpper = "D" Then
            With cmdMargento
                .Location = New Point(775, 350)
                .Size = New System.Drawing.Size(70, 35)
                .Text = "Margento"
                .TabStop = False
                .BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
                .FlatStyle = FlatStyle.Popup
                .TextAlign = ContentAlignment.MiddleCenter
            End With
            Me.Controls.Add(cmdMargento)

            lblMarg.Text = "Margento"
            lblMarg.Location = New Point(grboxEkst.Right - 125, grboxEkst.Bottom + 5)
            lblMarg.AutoSize = True


            lblMargVred.Location = New Point(grboxEkst.Right - 65, grboxEkst.Bottom + 5)
            lblMargVred.Size = New System.Drawing.Size(65, 17)
            lblMargVred.BorderStyle = BorderStyle.FixedSingle

            lblMargVred.BackColor = System.Drawing.SystemColors.Control

            Me.Controls.Add(lblMarg)
            Me.Controls.Add(lblMargVred)
        End If

        If PrevzFriOdDrugaBazaZaKup <> "" Then
            Me.Controls.Add(cmdPrevzDokOdDrBaza)
        End If

        ' Scanpal, btnKom and cmdImport all use 650,200. ImportDok "D" excludes Scanpal and adds
        ' Import, so those two never both appear; btnKom can coexist with either.
        With cmdScanpal
            .Location = New Point(650, 200)
            .Size = New System.Drawing.Size(120, 35)
            .Text = resTek.GetStrRob("cmd-scanpal")
            .TabStop = False
            .BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
            If ImportDok <> "D" AndAlso bTipMaska <> TipoviMaskaDokr.IzlFriFix AndAlso PrevzScanpal = "D" Then
                Me.Controls.Add(cmdScanpal)
            End If
        End With

        ' AutoAuto is tested as a Boolean, and btnKom keeps its default FlatStyle and alignment.
        If TekParam.AutoAuto Then
            With btnKom
                .Location = New Point(650, 200)
                .Size = New System.Drawing.Size(120, 35)
                .BackColor = ObrOpst.BojaPozadinaObr
                .Text = resTek.GetStrRob("az-kom")
                .TabStop = False
                Me.Controls.Add(btnKom)
            End With
        End If

        If ImportDok = "D" Then
            With cmdImport
                .Location = New Point(650, 200)
                .Size = New System.Drawing.Size(120, 35)
                .Text = resTek.GetStrRob("m-importiraj")
                .TabStop = False
                .BackColor = PodgOpst.BojaPozadinaPodg
                .FlatStyle = FlatStyle.Popup
                .TextAlign = ContentAlignment.MiddleCenter
                Me.Controls.Add(cmdImport)
            End With
        End If

        With btnKorVoSka
            .Location = New Point(775, 150)
            .Size = New System.Drawing.Size(70, 60)
            .Text = resTek.GetString("fizicko-lice")
            .TabStop = False
            .BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
            ' The button is added for KorVoDokr "D" or "2".
            If TekParam.KorVoDokr = "D" OrElse TekParam.KorVoDokr = "2" Then
                Me.Controls.Add(btnKorVoSka)
            End If
        End With

        With cmdOdProfra
            .Location = New Point(650, 250)
            .Size = New System.Drawing.Size(120, 35)
            .Text = resTek.GetStrRob("cmd-od-profra")
            .TabStop = False
            .BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
            ' cmdPrikNar is added beside cmdOdProfra at 775,265 only when cmdOdProfra itself is
            ' added, that is, for every type except FixDrgFri.
            If bTipMaska <> TipoviMaskaDokr.FixDrgFri Then
                Me.Controls.Add(cmdOdProfra)
                With cmdPrikNar
                    .Location = New Point(775, 250 + 15)
                    .Size = New System.Drawing.Size(25, 20)
                    .Text = "..."
                    .TabStop = False
                    Me.Controls.Add(cmdPrikNar)
                End With
            End If
        End With

        With cmdPoDat
            .Location = New Point(650, 300)
            .Size = New System.Drawing.Size(120, 35)
            .Text = resTek.GetStrRob("cmd-podat")
            ' PrevzNarZalGrp "D" gives this button and cmdPoDatNar the same caption key.
            If PrevzNarZalGrp = "D" Then
                .Text = resTek.GetStrRob("m-prevzgrpnar")
            End If

            .TabStop = False
            .BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
            ' cmdPoDat uses PrevzPoDatDok "D" or "2", and cmdPoDatNar uses "2" or "A", so "2" adds
            ' both.
            If bTipMaska <> TipoviMaskaDokr.IzlFriFix AndAlso (PrevzPoDatDok = "D" OrElse PrevzPoDatDok = "2") Then
                Me.Controls.Add(cmdPoDat)
            End If
        End With

        With cmdPoDatDrugaBaza
            .Location = New Point(775, 300)
            .Size = New System.Drawing.Size(70, 70)
            .Text = resTek.GetStrRob("cmd-podat-drbaza")
            .TabStop = False
            .BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
            If PrevzPoDatDokDrBaza = "D" Then
                Me.Controls.Add(cmdPoDatDrugaBaza)
            End If
        End With

        ' The label appears when "-treb-" occurs anywhere in MatSpecMoze.
        If TekParam.MatSpecMoze.IndexOf("-treb-") >= 0 Then
            With lblAvtTreb
                .Location = New Point(770, 300)
                .Text = "Avt.Treb (alt-o)"
                .AutoSize = True
                .Font = New System.Drawing.Font(TekProm.fontTekLat, 8)
            End With
            Me.Controls.Add(lblAvtTreb)
        End If

        With cmdPoDatNar
            .Location = New Point(650, 350)
            .Size = New System.Drawing.Size(120, 35)
            .Text = resTek.GetStrRob("cmd-podat-nar")
            If PrevzNarZalGrp = "D" Then
                .Text = resTek.GetStrRob("m-prevzgrpnar")
            End If
            .TabStop = False
            .BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
            If bTipMaska <> TipoviMaskaDokr.IzlFriFix AndAlso (PrevzPoDatDok = "2" OrElse PrevzPoDatDok = "A") Then
                Me.Controls.Add(cmdPoDatNar)
            End If
        End With

        ' cmdPoDatNar, cmdRealNar, cmdAmbal, cmdMarzaSite and, without DaliAmbVoArt, cmdPrevzOdZal
        ' all share 650,350 at 120x35. Which of them show is decided only by their own flags.
        With cmdRealNar
            .Location = New Point(650, 350)
            .Size = New System.Drawing.Size(120, 35)
            .Text = resTek.GetStrRob("cmd-real-nar") & " (F9)"
            .TabStop = False
            .BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
            If bTipMaska <> TipoviMaskaDokr.IzlFriFix AndAlso PrevzRealNar = "D" Then
                Me.Controls.Add(cmdRealNar)
            End If
        End With

        With cmdAmbal
            .Location = New Point(650, 350)
            .Size = New System.Drawing.Size(120, 35)
            .Text = resTek.GetStrRob("cmd-ambal")
            .TabStop = False
            .BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
            If bTipMaska <> TipoviMaskaDokr.IzlFriFix AndAlso TekParam.DaliAmbVoArt = "D" Then
                Me.Controls.Add(cmdAmbal)
            End If
        End With

        With cmdPrevzOdZal
            ' With DaliAmbVoArt "D", cmdAmbal holds 650,350, so this button moves to 780 and
            ' narrows to 100 px. The form also grows by 50 px even if this button ends up not
            ' being added.
            If TekParam.DaliAmbVoArt = "D" Then
                Me.Width = Me.Width + 50
                .Location = New Point(780, 350)
                .Size = New System.Drawing.Size(100, 35)
            Else
                .Location = New Point(650, 350)
                .Size = New System.Drawing.Size(120, 35)
            End If

            .Text = resTek.GetStrRob("m-prevzzal")
            .TabStop = False
            .BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
            ' The button is added for PrevzOdZal "D" or "U".
            If PrevzOdZal = "D" OrElse PrevzOdZal = "U" Then
                Me.Controls.Add(cmdPrevzOdZal)
            End If
        End With

        With cmdMarzaSite
            .Location = New Point(650, 350)
            .Size = New System.Drawing.Size(120, 35)
            .Text = resTek.GetStrRob("marza")
            .TabStop = False
            .BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
            .FlatStyle = FlatStyle.Popup
            .TextAlign = ContentAlignment.MiddleCenter
            If SysKolonaMarza = "D" Then
                Me.Controls.Add(cmdMarzaSite)
            End If
        End With

        ' A value is set here rather than a control. It is read trimmed from the parameters only
        ' when FakturnaSifrovnik is "D"; otherwise it is left as it was.
        If TekParam.FakturnaSifrovnik = "D" Then
            ImeCenaFakturna = TekParam.ZemiStr("cena_naslov_fakt").Trim
        End If

        If bPrevzOdplanPer = "D" Then
            With cmdPrevzOdPlanPer
                ' The button sits 1 px right of cmdPrevz: 650 + 120 + 1 = 771, at top 150.
                .Location = New Point(cmdPrevz.Left + cmdPrevz.Width + 1, cmdPrevz.Top)
                .Size = New System.Drawing.Size(70, 35)
                .Text = resTek.GetStrRob("prevz-plan-per")
                .TabStop = False
                .BackColor = System.Drawing.Color.FromArgb(189, 189, 214)
                .FlatStyle = FlatStyle.Popup
                .TextAlign = ContentAlignment.MiddleCenter
                Me.Controls.Add(cmdPrevzOdPlanPer)
            End With
        End If



    End Sub

End Class
