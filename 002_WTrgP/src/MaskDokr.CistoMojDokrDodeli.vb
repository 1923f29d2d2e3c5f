' Copies the document held in MojDokr into the form's fields and then decides whether the document
' may be edited. A new document gets default tax flags, an account and preset free texts. A
' document read from the database gets its line items and then goes through checks on change
' warnings, storno state and an age limit; each failed check ends in Ponisti_Akc(True). A further
' ElseIf chain refuses booked, blocked, fiscalised and similar documents before the item map,
' field visibility and editability (VisibIdentif, PolinjaAkt) are set. MojDokr and its SostObj
' must be set before the call, because nearly every step branches on them.
Partial Public Class MaskDokr
    Inherits MaskOpst

#Region "Data sirovo"
#Region "Data od INI"

#End Region
#End Region

#Region "Kontroli"

#End Region

#Region "MojOpts"

#End Region

#Region "Mapiranje"
#End Region

#Region "Child komponenti"

#End Region

#Region "Inicijalizacii"

#End Region

#Region "UpdatedOpts"

    ''' <summary>
    ''' wDaliRokUces is not read here; it is only passed on to ZemiListaObjIDrugo. The steps run in
    ''' a fixed order: fill the fields, apply defaults for a new document, load the items, run the
    ''' edit checks, then set editability.
    ''' </summary>
    Private Sub CistoMojDokrDodeli(ByVal wDaliRokUces As String)
        ' These three flags and the wStar key strings are reset at the start of every load, before
        ' any field is filled.
        SegaCeniKomintTend = False
        SegaCeniGenerTend = False
        SegaKomintDozvArt = False

        wStarOE = ""
        wStarTipDok = ""
        wStarBrDok = ""

        MatStavki.PredvideniCeniStavi(-1, -1, "", "")

        Dim bStorno As UnvStorno.StornoDokr
        With MojDokr
            txtSifra_oe.Text = .Sifra_oe
            txtSifra_dok.Text = .Sifra_dok
            txtBroj_dok.Text = .Broj_dok
            txtSifra_prim.Text = .Sifra_prim
            txtSifra_kup.Text = .Sifra_Kup
            ' The object list is emptied here. ZemiListaObjIDrugo refills it later only when the
            ' customer code is not blank, so a document without a customer leaves it empty.
            lstObj.BrisiCelaLista()
            txtSifra_Pat.Text = .Sifra_Pat
            txtIdentif_br.Text = .Identif_Br
            txtIspratnica.Text = .Ispratnica
            txtDatum_dok.Value = .Datum_dok
            txtNivo.Text = .Sifra_Nivo
            txtRok.Text = .Rok.ToString
            txtMest.Text = .Sifra_Mest
            ' The due date is the document date plus Rok days; for example, Rok 15 puts it 15 days
            ' after the document date.
            txtDatum_dosp.Value = .Datum_dok.AddDays(.Rok)
            txtUces.Text = .Uces.ToString
            txtKasa.Text = .Kasa.ToString
            txtKasaPoDDV.Text = .KasaPoDDV.ToString
            txtKurs.Text = .Kurs.ToString
            Me.lbltxtSaldo.Text = ""
            Me.lbltxtSaldo.BackColor = Me.lblSaldo.BackColor
            Me.lbltxtGaranc.Text = ""
            Me.lbltxtGaranc.BackColor = Me.lblGaranc.BackColor
            ' chkOdbOpis is changed only when OdbOpis is "D". Otherwise it keeps whatever state it
            ' already had.
            If OdbOpis = "D" Then
                If .Opis = "ODB" Then
                    chkOdbOpis.Checked = True
                Else
                    chkOdbOpis.Checked = False
                End If
            End If

            PresmDospevanje(True)
            txtKto.Text = .Kto
            If .DanDokCena = "D" Then
                chkSoDanok.Checked = True
            Else
                chkSoDanok.Checked = False
            End If

            If .DanMagCena = "D" Then
                chkMagSoDanok.Checked = True
            Else
                chkMagSoDanok.Checked = False
            End If

            ' Only Kod_Danok "C" clears the box. Any other value, including an empty one, checks
            ' it. For new documents this result is overridden after Preskokni1.
            If .Kod_Danok = "C" Then
                chkPlatenDDV.Checked = False
            Else
                chkPlatenDDV.Checked = True
            End If
            chkNorrelorPredlVlezMalo.Checked = False
            chkNorrelorPredlVlezMarza.Checked = False

            txtSpremil.Text = .Spremil
            If SpremilDokr = "S" Then txtSpremac.Text = .Spremil

            txtPrev.Text = .Sifra_Prev
            txtProekt.Text = .Broj_Proekt
            If ProektVoDokr = "D" Then lblImeBrProekt.Text = BazaProekt.ImeDaj(.Broj_Proekt)
            SetPoslOeDokBroj()

            txtSerBr.Text = .SerBr

            txtDatIspor.Value = .Datum_Ispor
            txtSifKlient.Text = .Sifra_Kor
            Me.lblImeKlient.Text = ""
            txtVnesPoeni.Text = .AltBroj
            Me.lblMargVred.Text = .VoBrNal_Glk
            txtSifMas.Text = .Sifra_Mas
            Me.lblImeMas.Text = ""

            ' For new documents these defaults override the tax boxes loaded above. FirmaSoMagR
            ' wins first. Next, under DM5 or UpMal, Sifra_Za "2" jumps past the OEDanCena rules.
            ' Otherwise OEDanCena sets both boxes, and OEDanDokMaska can flip only chkSoDanok.
            ' Example: OEDanCena "D", bGledajDanDokMaska "D", OEDanDokMaska "N" leaves chkSoDanok
            ' False and chkMagSoDanok True.
            If .SostObj = SostDataObj.DefiniranNov Then
                If TekParam.FirmaSoMagR Then
                    chkSoDanok.Checked = False
                    chkMagSoDanok.Checked = True
                Else
                    If TekParam.DM5 = "D" OrElse TekParam.UpMal Then
                        If .Sifra_Za = "2" Then
                            chkSoDanok.Checked = False
                            chkMagSoDanok.Checked = True
                            GoTo Preskokni1
                        End If
                    End If
                    If .OEDanCena = "D" Then
                        chkSoDanok.Checked = True
                        chkMagSoDanok.Checked = True
                        If bGledajDanDokMaska = "D" Then
                            If .OEDanDokMaska = "N" Then chkSoDanok.Checked = False
                        End If
                    Else
                        chkSoDanok.Checked = False
                        chkMagSoDanok.Checked = False
                        If bGledajDanDokMaska = "D" Then
                            If .OEDanDokMaska = "D" Then chkSoDanok.Checked = True
                        End If
                    End If
                End If
' All three default branches arrive here, so every new document gets chkPlatenDDV checked.
Preskokni1:
                chkPlatenDDV.Checked = True
                PostChkSporedTipd()
                ' The account comes from the document type and is written back into MojDokr.Kto,
                ' so the field and the object hold the same value.
                txtKto.Text = BazaTipDok.PrvoKonto(.Sifra_dok)
                .Kto = txtKto.Text
                ' The preset texts are defined only when FixTekstKoi is not blank. The Validated
                ' handlers are called with Nothing, as though the user had left each field.
                If .FixTekstKoi.Trim <> "" Then
                    SlobTekst.DefTekst(txtSifra_dok.Text)
                    SlobTekst_Validated(Nothing, Nothing)
                    SlobTekstG.DefTekst(txtSifra_dok.Text)
                    SlobTekstG_Validated(Nothing, Nothing)
                End If

                txtVnesPoeni.Enabled = True
                ' The txtPrev code comes from SifKupOrg, or from SifKupTipD when SifKupOrg is
                ' empty. If both are set and differ, the load is cancelled. The field is locked
                ' once it holds a value, and the result is stored in MojDokr.Sifra_Prev.
                If FirDrugo5 = "D" Then
                    Me.lblImePrev.Text = ""
                    If .SifKupOrg = "" Then
                        txtPrev.Text = .SifKupTipD
                    Else
                        txtPrev.Text = .SifKupOrg
                    End If
                    If .SifKupOrg <> "" AndAlso .SifKupTipD <> "" AndAlso .SifKupOrg <> .SifKupTipD Then
                        Msg.Por("firorgtipdokneodg")
                        Ponisti_Akc(True)
                        Exit Sub
                    End If
                    If txtPrev.Text <> "" Then
                        txtPrev.Enabled = False
                    Else
                        txtPrev.Enabled = True
                    End If
                    MojDokr.Sifra_Prev = txtPrev.Text
                End If
            End If

            txtProcMarza.Text = .ProcMarza.ToString
            ' A margin of zero is shown as an empty field rather than "0".
            If Konv.TxtVoDec(txtProcMarza.Text) = 0 Then
                txtProcMarza.Text = ""
            End If
            txtPTrosok.Text = .PTrosok.ToString
            txtKojaSmetka.Text = .KojaSmetka
            SlobTekst.Text = .TekstPosle
            SlobTekstG.Text = .TekstPred
            bSifKor = .Sifra_Kor
            SlobTekstUsl.Text = ""
            If txtSifra_dok.Text.Trim = "" Then
                Me.lblImeDok.Text = ""
            End If
            If txtSifra_oe.Text.Trim = "" Then
                Me.lblImeOrg.Text = ""
            End If
            If txtSifra_prim.Text.Trim = "" Then
                Me.lblImePrima.Text = ""
            End If

            If .Sifra_Kup.Trim <> "" Then ZemiListaObjIDrugo(.Sifra_Kup, .Sifra_Obj, False, wDaliRokUces, Nothing)
            ' These name labels are blanked here; lblImeKup is filled again after the edit checks.
            Me.lblImeKup.Text = ""
            Me.lblImePat.Text = ""
            Me.lblImeNivo.Text = ""
            Me.lblImePrev.Text = ""

            ' Items, related orders and distribution rows are pulled into MatStavki only for
            ' documents read from the database.
            If MojDokr.SostObj = SostDataObj.DefiniranOdBaza Then
                MatStavki.PopolniNarVrski(MojDokr)
                MatStavki.ZemiStavkiOdObj(MojDokr)
                MatStavki.ZemiAmbOdObj(MojDokr)
                MatStavki.ZemiDokRasprOdObj(MojDokr)
            End If

            MatStavki.ResetPomosni()
            NapolniDogBr()

            ' When date changes are forbidden, the date field is locked. For a new document the
            ' date is also set from the server and its Validated handler is run, as though the
            ' user had entered it.
            If wZabrMenuvDatDok = "D" Then
                Me.txtDatum_dok.Enabled = False
                If MojDokr.SostObj = SostDataObj.DefiniranNov Then
                    Me.txtDatum_dok.Value = TekParam.ZemiDenesenDatumOdServer
                    txtDatum_dok_Validated(Nothing, Nothing)
                End If
            End If

            ' These checks apply only to stored documents, and each one cancels and leaves the
            ' method. The change prompt is skipped in listing mode and when bPovikanOdForm is set.
            If MojDokr.SostObj = SostDataObj.DefiniranOdBaza Then
                If Not VoModZaListanje AndAlso TekParam.IzmMatPredupredi AndAlso bPovikanOdForm Is Nothing AndAlso DaliDaProdolziSoIzm() = False Then
                    Ponisti_Akc(True)
                    Exit Sub
                End If
                If TekParam.SifAvtoDel = "D" AndAlso MojDokr.Sifra_Za = "1" AndAlso TekParam.AutoRelax = False Then
                    Msg.Por("doknemen")
                    Ponisti_Akc(True) : Exit Sub
                End If
                ' Both storno states refuse the change, with different messages. A document that
                ' is itself a storno of another one gets "dok-e-storno".
                bStorno = UnvStorno.ProveriDokrStorno(MojDokr.DokrID)
                If bStorno = UnvStorno.StornoDokr.Storniran OrElse bStorno = UnvStorno.StornoDokr.Storniran_i_StornoNaDrugDok Then
                    Msg.Por("dok-e-storniran", "(" & resTek.GetStrRob("ne-moze-promena") & ")") : Ponisti_Akc(True) : Exit Sub
                ElseIf bStorno = UnvStorno.StornoDokr.StornoNaDrugDok Then
                    Msg.Por("dok-e-storno", "(" & resTek.GetStrRob("ne-moze-promena") & ")") : Ponisti_Akc(True) : Exit Sub
                End If
                ' IzmSamoNaDenesniDok holds a day count. For "3", wRazlika is -3, so a document
                ' dated before the server date minus three days is refused. Datum_Vnes is compared
                ' when IzmSamoDDDatVnes is "D"; otherwise Datum_dok is compared.
                If TekParam.IzmSamoNaDenesniDok <> "" AndAlso TekParam.IzmSamoNaDenesniDok <> "N" Then
                    Dim wDen As Date
                    Dim wRazlika As Integer
                    wDen = TekParam.ZemiDenesenDatumOdServer
                    wRazlika = Konv.TxtVoInt(TekParam.IzmSamoNaDenesniDok) * (-1)
                    If TekParam.IzmSamoDDDatVnes = "D" Then
                        If MojDokr.Datum_Vnes < wDen.AddDays(wRazlika) Then
                            Msg.Por("nemozeizmstdok") : Ponisti_Akc(True) : Exit Sub
                        End If
                    Else
                        If MojDokr.Datum_dok < wDen.AddDays(wRazlika) Then
                            Msg.Por("nemozeizmstdok") : Ponisti_Akc(True) : Exit Sub
                        End If
                    End If
                End If
            End If

            ' A document with a booking number is never left open for editing, because every path
            ' calls Ponisti_Akc. When Msg.Norrelor returns False, the report runs in mode "E" as a
            ' faktura for outgoing (VlIzl "I") documents and as a kalkulacija otherwise.
            If .Broj_nal <> 0 AndAlso Not VoModZaListanje Then
                ' The keys are copied into locals before Ponisti_Akc(True) runs, and the report
                ' uses only those locals. Either answer cancels the editing.
                If Not Msg.Norrelor("prokn-dok", "", DaNe.Da, True, "KopceVORED", "pregled") Then
                    Dim wOrgDokUID As String : Dim wIDokVodb As String : Dim wBrojDok As String
                    wOrgDokUID = MojDokr.Sifra_oe : wIDokVodb = MojDokr.Sifra_dok : wBrojDok = MojDokr.Broj_dok
                    Dim wTip As TipObrazec
                    wTip = TipObrazec.Kalkulacija
                    If MojDokr.VlIzl = "I" Then wTip = TipObrazec.Faktura
                    Ponisti_Akc(True)
                    Try
                        IzvMater.FakturaKalkulacija("E", wOrgDokUID, wIDokVodb, wBrojDok, "", wTip, False, DaNe.Ne, 1, KojaCena.Osnovna, KojaCena.Osnovna, "D", DaNe.Ne, DaNe.Da, DaNe.Ne)
                    Catch ex As Exception
                        ' A report failure is only shown to the user; execution continues to the
                        ' reopen question below.
                        MsgBox(ex.Message)
                    End Try
                Else
                    Ponisti_Akc(True)
                End If
                ' OtvKniz receives the document number as both the lower and the upper bound, so
                ' the range covers this one document.
                If TekParam.ZemiStr("norrelor_odazur_vnes") = "D" Then
                    If Msg.Norrelor("da-se-odazur", DaNe.Ne) Then
                        With MojDokr
                            ObrOtvKniz.OtvKniz(.Sifra_oe, .Sifra_dok, Konv.TxtVoInt(.Broj_dok), Konv.TxtVoInt(.Broj_dok), .Sifra_prim, .Imadodatna, New OpstTextBox, True, 0)
                        End With
                    End If
                End If
            ' Only the first matching condition in this chain applies. Apart from the last two
            ' branches, none of them leaves the method, so the steps after End If still run after
            ' the cancel.
            ElseIf .Blokiran = "D" Then
                Msg.Por("blokdok") : Ponisti_Akc(True)
            ElseIf .Pec_Fisc > 0 Then
                Msg.Por("dokispfisk") : Ponisti_Akc(True)
            ElseIf .ImaParalDok AndAlso .PrimaBroj_nal <> 0 Then
                Msg.Por("prokdoknemen") : Ponisti_Akc(True)
            ElseIf .Prenesen = "D" Then
                Msg.Por("prendoknemen") : Ponisti_Akc(True)
            ' The SMST values "L", "D" and "T" are reported through Msg.Kazi instead of Msg.Por.
            ElseIf .SMST = "L" OrElse .SMST = "D" OrElse .SMST = "T" Then
                Msg.Kazi("smstdoknemen") : Ponisti_Akc(True)
            ElseIf (TekParam.DM5 = "D" OrElse TekParam.UpMal OrElse TekParam.UpMalArt) AndAlso (.Sifra_dok = "100" OrElse .Sifra_dok = "101") Then
                Msg.Por("blokdok") : Ponisti_Akc(True)
            ' The type name is upper-cased, so "PROFAK" matches anywhere in it regardless of
            ' letter case.
            ElseIf .AnalProf = "D" OrElse .ImeTipDok.ToUpper.IndexOf("PROFAK") > -1 Then
                Msg.Por("izrabprofaktdrmeni") : Ponisti_Akc(True)
            ElseIf .DaliZbirenMag = "D" AndAlso Not UnvOrgDok.MozeOrgDok(.Sifra_oe, .Sifra_dok, .DozvTipdok, .ZabrTipdok) Then
                Msg.Por("nedkomb") : Ponisti_Akc(True)
            ElseIf .Sifra_dok = "131" Then
                Msg.Por("vndevizlfakt") : Ponisti_Akc(True)
            ElseIf .Sifra_dok = "132" Then
                Msg.Por("vndevkalk") : Ponisti_Akc(True)
            ElseIf .DaliDev = "D" AndAlso .Sifra_dok <> "" Then
                Msg.Por("vndevdok") : Ponisti_Akc(True)
            ElseIf TekKorisnik.ProvDozvOrgTip(.Sifra_oe, .Sifra_dok, .Sifra_prim, .SostObj, False, "") = False Then
                Korisnik.NemaPriv() : Ponisti_Akc(True)
            ElseIf .DokrStat = "K" Then
                Msg.Por("dokpotvisp") : Ponisti_Akc(True)
            ElseIf TipDokZaLikvid <> "" AndAlso Array.IndexOf(Me.acTipDokLikv, .Sifra_dok) >= 0 AndAlso MojDokr.Likvid = "K" Then
                If Not Msg.Norrelor("likvid-dok", DaNe.Ne) Then
                    Ponisti_Akc(True) : Exit Sub
                End If
            ElseIf .DokrZbId <> "" Then
                Msg.Por("dokvozbirni") : Ponisti_Akc(True) : Exit Sub
            End If

            If txtSifra_kup.Text.Trim <> "" Then
                Me.lblImeKup.Text = UnvKomObj.KomDajIme(txtSifra_kup.Text.Trim)
            End If

            ' A stored document fills the item map from its own items, sign, org unit and
            ' Sifra_Za. Any other state gets an empty map with sign 1.
            If MojDokr.SostObj = SostDataObj.DefiniranOdBaza Then
                MatStavki.MapArtNapolni(True, MojDokr.Stavki, MojDokr.Znak, MojDokr.Sifra_oe, MojDokr.Sifra_Za)
            Else
                MatStavki.MapArtNapolni(False, Nothing, 1, "", "")
            End If

            ' The identification number is hidden only for outgoing documents when KrijFraIzl is
            ' "D". For Nedefiniran, visibility stays unchanged.
            If MojDokr.SostObj <> SostDataObj.Nedefiniran Then
                If MojDokr.VlIzl = "I" AndAlso KrijFraIzl = "D" Then
                    VisibIdentif(False)
                Else
                    VisibIdentif(True)
                End If
            End If

            ' All fields are enabled first; then types "1" and "3" on new or stored documents are
            ' locked. When FaktSamoPoNar is not "D", editability is not changed here.
            If FaktSamoPoNar = "D" Then
                PolinjaAkt(True)
                If .SostObj = SostDataObj.DefiniranNov OrElse .SostObj = SostDataObj.DefiniranOdBaza Then
                    If MojDokr.Sifra_dok = "1" OrElse MojDokr.Sifra_dok = "3" Then
                        PolinjaAkt(False)
                    End If
                End If
            End If

            If MojDokr.SostObj <> SostDataObj.Nedefiniran Then
                PredvCeniVidi(True)
            End If

            PodigniRabatOpstiUslovi()
            PostaviAktPoleOpstiUslovi()
            VidliviKlient()

            ' The state is recorded last, after every step that depends on it has run.
            bBeseSostObj = MojDokr.SostObj
            BrisiListaOsnUslProd()
        End With
    End Sub
#End Region

#Region "Events"

#End Region

#Region "Functions"

    ''' <summary>
    ''' The identification label and text box are always shown or hidden together.
    ''' </summary>
    Private Sub VisibIdentif(ByVal wDaliVisible As Boolean)
        lblIdentif_br.Visible = wDaliVisible
        txtIdentif_br.Visible = wDaliVisible
    End Sub
    ''' <summary>
    ''' Text boxes are toggled through ReadOnly and the other controls through Enabled. DaliAkt True
    ''' makes the fields editable.
    ''' </summary>
    Private Sub PolinjaAkt(ByVal DaliAkt As Boolean)
        Me.txtSifra_kup.ReadOnly = Not DaliAkt
        Me.lstObj.Enabled = DaliAkt
        Me.txtMest.Enabled = DaliAkt
        ' For these four mask types the identification number stays editable whatever DaliAkt is.
        If bTipMaska = TipoviMaskaDokr.IzlFriFix OrElse bTipMaska = TipoviMaskaDokr.FixDrgFri OrElse bTipMaska = TipoviMaskaDokr.VlzFri OrElse bTipMaska = TipoviMaskaDokr.Prodavnica Then
            Me.txtIdentif_br.ReadOnly = False
        Else
            Me.txtIdentif_br.ReadOnly = Not DaliAkt
        End If
        Me.txtIspratnica.ReadOnly = Not DaliAkt
        Me.txtDatum_dok.Enabled = DaliAkt
        Me.txtNivo.ReadOnly = Not DaliAkt
        Me.txtRok.ReadOnly = Not DaliAkt
        Me.txtDatum_dosp.Enabled = DaliAkt
        Me.txtUces.ReadOnly = Not DaliAkt

        ' Only one cash field is toggled, chosen by KasaPoDDVDali; the other keeps its current
        ' state.
        If KasaPoDDVDali = "D" Then
            Me.txtKasaPoDDV.ReadOnly = Not DaliAkt
        Else
            Me.txtKasa.ReadOnly = Not DaliAkt
        End If

        Me.txtSifra_Pat.ReadOnly = Not DaliAkt
        Me.txtProcMarza.ReadOnly = Not DaliAkt
        ' txtKojaSmetka changes only when PovekeSmetki is "D" or "K"; otherwise its read-only
        ' state is left as it was.
        If TekParam.PovekeSmetki = "D" OrElse TekParam.PovekeSmetki = "K" Then
            Me.txtKojaSmetka.ReadOnly = Not DaliAkt
        End If
        Me.txtKto.ReadOnly = Not DaliAkt

        Me.txtDatIspor.Enabled = DaliAkt
        Me.chkSoDanok.Enabled = DaliAkt
        Me.chkMagSoDanok.Enabled = DaliAkt
        Me.chkPlatenDDV.Enabled = DaliAkt
        Me.chkNorrelorPredlVlezMalo.Enabled = DaliAkt
        Me.chkNorrelorPredlVlezMarza.Enabled = DaliAkt

    End Sub
#End Region

End Class
