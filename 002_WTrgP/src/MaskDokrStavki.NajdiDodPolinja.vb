' Loads an article's data into the current document line and chooses its Cena and PCena. One
' query, QueryFixniPolinja, fills cmd's output parameters, which are copied into MojList fields,
' text boxes and b-prefixed class fields that other members read. Cena and PCena then take one of
' three paths: recomputed through ordered rule chains keyed on bVoForma, MojDokr and TekParam
' flags (when forced or the row's cena is zero), only computed as suggestions into
' bBeseCena/bBesePCena, or kept from the current text. Zaliha, rabat fields, extra displays and a
' warning follow, and the steps after the With block run even when the query reports an error.
Partial Public Class MaskDokrStavki


    ''' <summary>
    ''' wSifArt is trimmed, and an empty value only clears display fields. ForsirajCena makes the
    ''' method rewrite sifra_tar/procosn and recompute Cena and PCena even when the row already
    ''' holds them; it also lets UslKomercVidiRabat run when RabatZadrziIzm is "D". OdPgUpDn is only
    ''' passed through to OdrKatCenaOEPrimTX and OdrProvFixCenaTX.
    ''' </summary>
    Private Sub NajdiDodPolinja(ByVal wSifArt As String, ByVal ForsirajCena As Boolean, ByVal OdPgUpDn As Boolean)
        Dim Cena As Decimal
        Dim dancena As String
        Dim PCena As Decimal
        Dim NecoDocena As Decimal
        Dim vred As Object
        Dim NNabVred As Decimal
        Dim cmd As SqlClient.SqlCommand
        Dim TendRabat As Decimal
        Dim Greska2 As Boolean
        Dim ProvRabatPodgr As Boolean = False
        Dim edmera As String
        Dim alt_ime2 As String
        Dim KtoDob As String
        Dim ImaTendCena As Boolean = False
        Dim ImaTendRabat As Boolean = False
        Dim NNABTek As Decimal
        Dim PaketPrimena As Boolean
        Dim TipUslovPaket As String
        Dim ZalOdDrug As Decimal
        Dim Zaliha As Decimal

        Dim NabCenaOdLanvenex As String
        Dim TendSifra As String
        Dim NabRabat As Decimal
        Dim PresmetNova As Boolean
        Dim PredlNab As Boolean
        Dim PredlSpecDok As Boolean
        Dim VleciKatProsORG As String
        Dim TipCenaPodgr As String
        Dim CenaTezPodgr As Decimal
        Dim SifraZa As String
        Dim TekAltKolic As Decimal
        Dim TekKolic As Decimal
        Dim PopusMar As String
        Dim DanPoslDom As String
        Dim PoslDomCena As Decimal
        Dim PoslProdCena As Decimal
        Dim SoDanokPosl As String
        Dim PoslRabat As Decimal
        Dim SpecRabMod As String
        Dim PopusMar2 As String
        Dim KatCenaNajdena As Decimal
        Dim ImeArt As String
        Dim ImeArtGr As String
        Dim FixCenaGr As Decimal
        Dim ProcPlanska As Decimal
        Dim SpecTendCena As Decimal
        Dim NNabCenaOdr As Decimal
        Dim CenaDM As Decimal
        Dim ProcPlanska2 As Decimal
        Dim ImeArtTx As String
        Dim CistoPoGrupa As Boolean
        Dim OeTx As String
        Dim ImeArtGr2 As String
        Dim FixCenaGr2 As Decimal
        Dim ImeArtPredv As String
        Dim SifraZa2 As String
        Dim KatCenaSpec As Decimal
        Dim ImeArtSpec As String
        Dim ImeArtTx2 As String
        Dim CistoPoGrupa2 As Boolean
        Dim OeTx2 As String
        Dim ImeArtKat As String
        Dim ZalSkol1, ZalSkol2 As Decimal
        Dim TipDokovi As String()
        Dim KolicRabat As Decimal

        NNABTek = 0

        ' The remembered values are reset first. When the query reports an error (@Greska
        ' nonzero), bBeseNabavnaKata, bBeseTekovnaSoa and bBeseTekovnaSoaDok stay at 0, and
        ' bBeseOrigGot and bBeseVredn are not set anywhere below.
        bBeseOrigGot = 0
        bBeseTekovnaSoa = 0
        bBeseTekovnaSoaDok = 0

        bBeseNabavnaKata = 0
        bBeseVredn = 0


        wSifArt = wSifArt.Trim()

        ' With no article code the method only blanks the three labels shown when bSkolPrikazan is
        ' set and, when TrajnArt is "D", calls BlanNekojInfo; no row field is written.
        If wSifArt = "" Then
            If bSkolPrikazan Then
                lblSkolZalTek1.Text = ""
                lblSkolZalTek2.Text = ""
                lblKomercPakTek.Text = ""
            End If

            If TekParam.TrajnArt = "D" Then
                BlanNekojInfo()
            End If
            Exit Sub
        End If

        ' No lookup runs without a value in txtSifra_oe, and unlike the empty-article case nothing
        ' is cleared here.
        If bVoForma.txtSifra_oe.Text.Trim() = "" Then
            Exit Sub
        End If

        ' ZalOdDrug is the amount the ProvZalOdDrugaBaza calls leave for one or two other
        ' databases. It is read only when txtSifra_oe equals ZalOdDrugaBaza_Oe_Ovde, and it is
        ' later added into Zaliha. Example: 5 from the first database and 3 from the second give
        ' ZalOdDrug = 8.
        ZalOdDrug = 0
        If bVoForma.ImaZalOdDrugaBaza = True Then
            If bVoForma.txtSifra_oe.Text.Trim() = bVoForma.ZalOdDrugaBaza_Oe_Ovde Then
                UnvMater.ProvZalOdDrugaBaza(bVoForma.ImeDrugaBazaZaZal, bVoForma.ZalOdDrugaBaza_Oe_Tamu, wSifArt, ZalOdDrug)

                ' The second database is consulted only when its name is non-empty, and its amount
                ' is added to ZalOdDrug rather than replacing it.
                If bVoForma.ImeDrugaBazaZaZal_2 <> "" Then
                    Dim ZalOdDrug2 As Decimal = 0
                    UnvMater.ProvZalOdDrugaBaza(bVoForma.ImeDrugaBazaZaZal_2, bVoForma.ZalOdDrugaBaza_Oe_Tamu_2, wSifArt, ZalOdDrug2)
                    ZalOdDrug = ZalOdDrug + ZalOdDrug2
                End If
            End If
        End If

        ' This is independent of the block above. When ZalOdDrugaBazaPrik is "D", lbltxtZal2 shows
        ' NajdiZalFF's amount in "0.###" form (3 shows as "3", 12.5 as "12.5"), or is blanked when
        ' that lookup returns False.
        If bVoForma.ZalOdDrugaBazaPrik = "D" Then
            Dim ZalFF As Decimal
            If UnvFF.NajdiZalFF(bVoForma.txtSifra_oe.Text, wSifArt, ZalFF) = True Then
                lbltxtZal2.Text = ZalFF.ToString("0.###")
            Else
                lbltxtZal2.Text = ""
            End If
        End If


        ' Every later step reads cmd.Parameters, so this one cmd is handed to the helper routines
        ' below rather than rebuilt. PaketPrimena and TipUslovPaket come back from the same call
        ' and steer how the Zaliha total is built.
        cmd = New SqlClient.SqlCommand
        QueryFixniPolinja(cmd, wSifArt, PaketPrimena, TipUslovPaket)

        ' @Greska = 0 is the success case. Any other value skips the whole With block, but the
        ' steps after it still run with the locals at their defaults.
        If Convert.ToInt32(cmd.Parameters("@Greska").Value) = 0 Then
            Greska2 = True
            dancena = Convert.ToString(cmd.Parameters("@dancena").Value)

            With MojList
                ' sifra_tar and procosn are overwritten only when ForsirajCena is set or the row's
                ' sifra_tar reads as zero. A row that already has a nonzero sifra_tar keeps both
                ' values.
                If ForsirajCena OrElse Konv.TxtVoDec(.Pole("sifra_tar")) = 0 Then
                    .Stavi("sifra_tar", Convert.ToString(cmd.Parameters("@sifra_tar").Value))
                    .Stavi("procosn", Convert.ToString(cmd.Parameters("@procosn").Value))
                End If

                ' KtoDob is compared with Sifra_Kup at the end to decide whether
                ' Msg.Kazi("ArtOdDob") is shown.
                KtoDob = Konv.ObjVoStr(cmd.Parameters("@Kto").Value)

                edmera = Convert.ToString(cmd.Parameters("@edmera").Value)
                .Stavi("edmera", edmera)
                txtEdMera.Text = edmera

                alt_ime2 = Konv.ObjVoStr(cmd.Parameters("@alt_ime2").Value)
                .Stavi("katbr", alt_ime2)
                txtKatBr.Text = alt_ime2

                ' bTekSmatUsl also gates the catalogue and fixed-value lookups below: each of them
                ' is skipped when it is "U".
                bTekSmatUsl = Konv.ObjVoStr(cmd.Parameters("@smatusl").Value)
                .Stavi("smatusl", bTekSmatUsl)
                txtPloviUsl.Text = bTekSmatUsl

                bTekPgr = Konv.ObjVoStr(cmd.Parameters("@sifra_podg").Value)
                ' bTekKomerc keeps the raw @imakomerc value, while bTekFaktor may be recomputed
                ' from the weight just below. The bSkolPrikazan label shows bTekKomerc, not the
                ' recomputed factor.
                bTekFaktor = Konv.ObjVoDec(cmd.Parameters("@imakomerc").Value)
                bTekKomerc = bTekFaktor

                ' BrutoTez_MatDok selects @btezina over @tezina, and the chosen value feeds
                ' bTekFaktor.
                If bVoForma.BrutoTez_MatDok = True Then
                    bTekTezina = Konv.ObjVoDec(cmd.Parameters("@btezina").Value)
                Else
                    bTekTezina = Konv.ObjVoDec(cmd.Parameters("@tezina").Value)
                End If

                ' A non-"D" @Rabat_Dali is turned into "D" when bForsUcesKom is "D"; a "D" value
                ' is never turned off here.
                bTekRabatDali = Konv.ObjVoStr(cmd.Parameters("@Rabat_Dali").Value).Trim
                If bTekRabatDali <> "D" Then
                    If bVoForma.bForsUcesKom = "D" Then
                        bTekRabatDali = "D"
                    End If
                End If

                ' KoefDaj receives bTekKoefArt here, and the PresmetNova branch later reads
                ' bTekKoefArt.FaktorEgzakten under the same Kgr_AltKolic = "P" setting, so the two
                ' steps stay in step with each other.
                If TekParam.KonvZelezo = "D" Then
                    rtnZelez.CeniDaj(wSifArt, bTekZelPellelor, _
                        Konv.ObjVoDec(cmd.Parameters("@procosn").Value))
                End If

                If TekParam.Kgr_AltKolic = "P" Then
                    rtnZelez.KoefDaj(wSifArt, bTekKoefArt)
                End If

                bTekLokacija = Konv.ObjVoStr(cmd.Parameters("@Lokacija").Value).Trim
                bTekMalCena = Konv.ObjVoDec(cmd.Parameters("@malcena").Value)
                bTekSpeCena = Konv.ObjVoDec(cmd.Parameters("@specena").Value)
                bTekGotCena = Konv.ObjVoDec(cmd.Parameters("@gotcena").Value)
                bTekRokKontrDali = Konv.ObjVoStr(cmd.Parameters("@RokKontrDali").Value).Trim

                ' Three conditions must hold: both values are positive, KomercMnoziNeto is "D",
                ' and the unit starts with "KG" in any letter case. Then bTekFaktor becomes weight
                ' × @imakomerc / 1000. Example: weight 250 and @imakomerc 12 give 3.
                If bTekTezina > 0 AndAlso bTekKomerc > 0 AndAlso bVoForma.KomercMnoziNeto = "D" AndAlso edmera.ToUpper().StartsWith("KG") Then
                    bTekFaktor = bTekTezina * bTekKomerc / 1000
                End If

                ' If bTekFaktor is still 0 (no @imakomerc and no KG recompute), the weight itself
                ' is used. This is skipped when PakuvOpc is "K" or MnoziPakuvTez is "N".
                If bTekFaktor = 0 AndAlso bVoForma.PakuvOpc <> "K" AndAlso bVoForma.MnoziPakuvTez <> "N" Then
                    bTekFaktor = bTekTezina
                End If

                bBeseNabavnaKata = Konv.ObjVoDec(cmd.Parameters("@nabavna").Value)

                NabCenaOdLanvenex = bVoForma.MojDokr.NabCenaOdLanvenex
                ' For "D" and "F" the previous value is stored through
                ' ZapametiPrethNabCenaOdLanvenex. "F" additionally lets a positive NabRabat be
                ' written to txtRabat later.
                If NabCenaOdLanvenex = "D" OrElse NabCenaOdLanvenex = "F" Then
                    ZapametiPrethNabCenaOdLanvenex(cmd, NabCenaOdLanvenex)
                End If

                ' -1 marks NabRabat as not found. Only a value above zero is ever copied to
                ' txtRabat, and only with "F" and Sifra_Za "2".
                NabRabat = -1

                VleciKatProsORG = bVoForma.MojDokr.VleciKatProsORG

                ' vred first holds @proc_marza, with DBNull turned into 0. It is written to
                ' "marza" only when SysKolonaMarza is not "D"; with "D", InvertNajdiMarza may
                ' derive it at the end instead.
                vred = cmd.Parameters("@proc_marza").Value
                If IsDBNull(vred) Then
                    vred = 0
                End If

                NNABTek = Konv.ObjVoDec(cmd.Parameters("@NNabCena").Value)

                If bVoForma.SysKolonaMarza <> "D" Then
                    .Stavi("marza", Convert.ToString(vred))
                End If

                ' vred is then reused for @cena and from here on is the base for tekcena, Cena and
                ' PCena. DBNull becomes 0 because Convert.ToDecimal on DBNull throws.
                vred = cmd.Parameters("@cena").Value
                If IsDBNull(vred) Then
                    vred = 0
                End If

                ' Two copies of @cena are kept, because the two checkboxes can differ:
                ' bBeseTekovnaSoa is aligned with chkMagSoDanok, and bBeseTekovnaSoaDok with
                ' chkSoDanok.
                bBeseTekovnaSoa = Konv.ObjVoDec(vred)
                bBeseTekovnaSoaDok = bBeseTekovnaSoa


                ' dancena "D" is treated as including the @procosn percentage. "D" with the box
                ' cleared divides it out, "N" with the box checked multiplies it in, and a match
                ' leaves the value unchanged. Example: @cena 118, @procosn 18, dancena "D", box
                ' cleared gives 118 / 1.18 = 100; dancena "N" with the box checked turns 100 into
                ' 118.
                If dancena = "D" And Not (bVoForma.chkMagSoDanok.Checked) Then
                    NecoDocena = Convert.ToDecimal(cmd.Parameters("@procosn").Value)
                    bBeseTekovnaSoa = bBeseTekovnaSoa / (1 + NecoDocena / 100)
                ElseIf dancena = "N" And bVoForma.chkMagSoDanok.Checked = True Then
                    NecoDocena = Convert.ToDecimal(cmd.Parameters("@procosn").Value)
                    bBeseTekovnaSoa = bBeseTekovnaSoa * (1 + NecoDocena / 100)
                End If


                ' The same rule applies against chkSoDanok, the box that governs Cena and txtCena.
                If dancena = "D" And Not (bVoForma.chkSoDanok.Checked) Then
                    NecoDocena = Convert.ToDecimal(cmd.Parameters("@procosn").Value)
                    bBeseTekovnaSoaDok = bBeseTekovnaSoaDok / (1 + NecoDocena / 100)
                ElseIf dancena = "N" And bVoForma.chkSoDanok.Checked = True Then
                    NecoDocena = Convert.ToDecimal(cmd.Parameters("@procosn").Value)
                    bBeseTekovnaSoaDok = bBeseTekovnaSoaDok * (1 + NecoDocena / 100)
                End If

                ' With NNabMestoKatC "D", VlIzl "I" and NabFifo "D", a nonnegative @nnabcena
                ' replaces vred. dancena is reset to describe that replacement: "N" as read, or
                ' "D" after the percentage is added when chkSoDanok is checked. The Cena
                ' conversion below therefore leaves it as it is, while the PCena conversion, which
                ' follows chkMagSoDanok, may still change it.
                If TekParam.NNabMestoKatC = "D" Then
                    If bVoForma.MojDokr.VlIzl = "I" Then
                        If bVoForma.MojDokr.NabFifo = "D" Then
                            NNabVred = Konv.ObjVoDec(cmd.Parameters("@nnabcena").Value)
                            If NNabVred >= 0 Then
                                dancena = "N"
                                If bVoForma.chkSoDanok.Checked = True Then
                                    NecoDocena = Convert.ToDecimal(cmd.Parameters("@procosn").Value)
                                    NNabVred = NNabVred * (1 + NecoDocena / 100)
                                    dancena = "D"
                                End If
                                vred = NNabVred
                            End If
                        End If
                    End If
                End If

                ' tekcena gets vred without conversion by either checkbox: the raw @cena, or the
                ' @nnabcena substitute above.
                .Stavi("tekcena", Convert.ToDecimal(vred).ToString(bCenaFormat))

                PredlNab = TrebaPredlNab(bVoForma.MojDokr)
                PredlSpecDok = TrebaPredlSpecDok(bVoForma.MojDokr)

                ' PresmetNova picks the first of three paths: recompute and write txtCena/txtPCena
                ' when forced or the row's cena is zero. The second path only computes suggestions
                ' into bBeseCena/bBesePCena when PredlNab or PredlSpecDok holds. Otherwise the
                ' current text values are kept.
                PresmetNova = ForsirajCena OrElse Konv.TxtVoDec(MojList.Pole("cena")) = 0

                TendSifra = ""

                If PresmetNova Then
                    ' With Kgr_AltKolic "P", txtAltKolic is re-suggested from txtKolic only when
                    ' both the quantity and bTekKoefArt.FaktorEgzakten are nonzero.
                    If TekParam.Kgr_AltKolic = "P" Then
                        TekAltKolic = Konv.TxtVoDec(txtAltKolic.Text)
                        TekKolic = Konv.TxtVoDec(txtKolic.Text)
                        If TekKolic <> 0 AndAlso bTekKoefArt.FaktorEgzakten <> 0 Then
                            txtAltKolic.Text = rtnZelez.Predlozi_AltKolic(txtSifraArt.Text, TekKolic, bTekKoefArt).ToString("0.###")
                        End If
                    End If

                    ' txtRabat is blanked so that only the steps below can set it. Each of them
                    ' writes it only under its own conditions, so it may stay blank.
                    txtRabat.Text = ""

                    ' Cena starts from vred converted for chkSoDanok. In the ElseIf chain below,
                    ' the first matching rule replaces or adjusts it, and later rules are not
                    ' tried.
                    Cena = Convert.ToDecimal(vred)
                    If dancena = "D" And Not (bVoForma.chkSoDanok.Checked) Then
                        NecoDocena = Convert.ToDecimal(cmd.Parameters("@procosn").Value)
                        Cena = Cena / (1 + NecoDocena / 100)
                    ElseIf dancena = "N" And bVoForma.chkSoDanok.Checked = True Then
                        NecoDocena = Convert.ToDecimal(cmd.Parameters("@procosn").Value)
                        Cena = Cena * (1 + NecoDocena / 100)
                    End If

                    SifraZa = bVoForma.MojDokr.Sifra_Za

                    ' AndAlso binds tighter than OrElse, so this reads: FraMarza "D", or FraMarza
                    ' "U" with a nonzero ProcMarza. Cena is raised by ProcMarza and rounded to one
                    ' decimal with Math.Round's default to-even mode. Example: 10.37 with 20 gives
                    ' 12.444, stored as 12.4.
                    If SifraZa = "1" AndAlso (bVoForma.FraMarza = "D" OrElse bVoForma.FraMarza = "U" AndAlso bVoForma.MojDokr.ProcMarza <> 0) Then
                        Cena = Math.Round(Cena * (1 + bVoForma.MojDokr.ProcMarza / 100), 1)
                    ElseIf TekParam.PredlNabCVlez = "D" AndAlso SifraZa = "2" AndAlso bVoForma.MojDokr.SamoNivel <> "D" Then
                        NajdiFixNabCena(Cena, cmd, NabRabat)
                    ElseIf PredlNab Then
                        NajdiFixNabCena(Cena, cmd, NabRabat)
                    ElseIf SifraZa = "3" AndAlso bVoForma.MojDokr.PrimaSpecPopust > 0 AndAlso bVoForma.GledajPopustMar = "D" Then
                        If cmd.Parameters("@popusmar").Value Is DBNull.Value Then
                            PopusMar = "D"
                        Else
                            PopusMar = Convert.ToString(cmd.Parameters("@popusmar").Value)
                        End If
                        PresmSpecCena(Cena, bVoForma.MojDokr.PrimaSpecPopust, PopusMar)
                    ElseIf (PredvidenaCena > 0 OrElse TekParam.CeniFixKolku > 0) AndAlso SifraZa = "1" Then
                        PresmFixProdCena(Cena, cmd, bVoForma.MojDokr.Sifra_oe, wSifArt, 0, True)
                    ElseIf (PredvidenaCena > 0 OrElse TekParam.CeniFixKolku > 0) AndAlso SifraZa = "3" Then
                        If PredvidenaCena > 0 Then
                            PresmFixProdCena(Cena, cmd, bVoForma.MojDokr.Sifra_oe, wSifArt, 0, True)
                        ElseIf bVoForma.MojDokr.PosCenaPriPren = "D" Then
                            If (TekParam.VleciKatPros = "D" OrElse VleciKatProsORG = "D") AndAlso bVoForma.MojDokr.NabFifo = "D" AndAlso bVoForma.MojDokr.VlIzl = "I" Then
                                OdrNNabCena(cmd, Cena)
                            End If
                        Else
                            PresmFixProdCena(Cena, cmd, bVoForma.MojDokr.Sifra_oe, wSifArt, 0, True)
                        End If
                    ElseIf PredvidenaCena > 0 AndAlso SifraZa = "2" Then
                        PresmFixProdCena(Cena, cmd, bVoForma.MojDokr.Sifra_oe, wSifArt, NabRabat, True)
                    ElseIf (TekParam.VleciKatPros = "D" OrElse VleciKatProsORG = "D") AndAlso bVoForma.MojDokr.NabFifo = "D" AndAlso bVoForma.MojDokr.VlIzl = "I" Then
                        OdrNNabCena(cmd, Cena)
                    ElseIf SifraZa = "2" Then
                        ' With DomKalkPoslNab "D" or "P", a nonzero NajdiPoslDomCena result
                        ' replaces Cena. It is converted using its own DanPoslDom flag rather than
                        ' dancena, and a zero result keeps the earlier Cena.
                        If bVoForma.DomKalkPoslNab = "D" OrElse bVoForma.DomKalkPoslNab = "P" Then
                            DanPoslDom = ""
                            PoslDomCena = UnvMater.NajdiPoslDomCena(wSifArt, bVoForma.MojDokr.Sifra_oe, DanPoslDom)
                            If PoslDomCena <> 0 Then
                                Cena = PoslDomCena
                                If DanPoslDom = "D" AndAlso Not bVoForma.chkSoDanok.Checked Then
                                    NecoDocena = Convert.ToDecimal(cmd.Parameters("@procosn").Value)
                                    Cena = Cena / (1 + NecoDocena / 100)
                                ElseIf DanPoslDom = "N" AndAlso bVoForma.chkSoDanok.Checked Then
                                    NecoDocena = Convert.ToDecimal(cmd.Parameters("@procosn").Value)
                                    Cena = Cena * (1 + NecoDocena / 100)
                                End If
                            End If
                        End If
                    End If

                    ' VidiTendCena receives the chain's Cena with the last argument False. The
                    ' values it leaves in ImaTendCena, ImaTendRabat, TendRabat and TendSifra
                    ' decide the txtCena target, where the rabat is placed, and the subgroup check
                    ' after the With block.
                    VidiTendCena(Cena, wSifArt, cmd, ImaTendCena, ImaTendRabat, TendRabat, TendSifra, False)

                    ' Cena is passed to VidiTekCenaProdDM only for Sifra_oe other than "100" and
                    ' "101". For those two, the same routine is used later to supply PCena through
                    ' CenaDM.
                    If TekParam.DM5 = "D" OrElse TekParam.UpMal Then
                        If bVoForma.MojDokr.Sifra_Za = "3" AndAlso bVoForma.MojDokr.Sifra_oe <> "100" AndAlso bVoForma.MojDokr.Sifra_oe <> "101" Then
                            VidiTekCenaProdDM(wSifArt, Cena)
                        End If
                    End If

                    ' A weight-subgroup type is kept only when a weight price was found and the
                    ' type is "D", "S" or "M". Otherwise it is cleared so the later PCena overrides do
                    ' not fire. "D" and "S" replace the document price here, and "S" and "M" replace
                    ' PCena further down.
                    If bVoForma.CeniPoPodgrupiIma(TipCenaPodgr) Then
                        If UnvMater.NajdiCenaSporedTezPodgr(wSifArt, CenaTezPodgr) Then
                            If TipCenaPodgr = "D" OrElse TipCenaPodgr = "S" Then
                                Cena = CenaTezPodgr
                            ElseIf TipCenaPodgr <> "M" Then
                                TipCenaPodgr = ""
                            End If
                        Else
                            TipCenaPodgr = ""
                        End If
                    Else
                        TipCenaPodgr = ""
                    End If

                    ' Unless TendSifra is "001", DokCenaDevTipD "D" routes Cena through
                    ' txtAltKolic and DevCenaVoDokCena instead of writing txtCena directly.
                    If bVoForma.MojDokr.DokCenaDevTipD = "D" AndAlso TendSifra <> "001" Then
                        txtAltKolic.Text = Cena.ToString()
                        DevCenaVoDokCena()
                    Else
                        txtCena.Text = Cena.ToString(bCenaFormat)

                        ' Some document types overwrite txtCena with @NNabCena: those in
                        ' acTipDokPredlNNabCenaVlez, or in acTipDokPredlNNabCenaIzl when
                        ' TipDokPredlNNabCenaIzl is set. @procosn is added when chkSoDanok is
                        ' checked (50 with 18 gives 59). Only the text changes; Cena, and so
                        ' bBeseCena, keeps the chain's value.
                        If Array.IndexOf(bVoForma.acTipDokPredlNNabCenaVlez, bVoForma.MojDokr.Sifra_dok) >= 0 Then
                            If bVoForma.chkSoDanok.Checked Then
                                NecoDocena = Convert.ToDecimal(cmd.Parameters("@procosn").Value)
                                txtCena.Text = (NNABTek * (1 + NecoDocena / 100)).ToString(bCenaFormat)
                            Else
                                txtCena.Text = NNABTek.ToString(bCenaFormat)
                            End If
                        End If

                        If bVoForma.TipDokPredlNNabCenaIzl <> "" AndAlso Array.IndexOf(bVoForma.acTipDokPredlNNabCenaIzl, bVoForma.MojDokr.Sifra_dok) >= 0 Then
                            If bVoForma.chkSoDanok.Checked Then
                                NecoDocena = Convert.ToDecimal(cmd.Parameters("@procosn").Value)
                                txtCena.Text = (NNABTek * (1 + NecoDocena / 100)).ToString(bCenaFormat)
                            Else
                                txtCena.Text = NNABTek.ToString(bCenaFormat)
                            End If
                        End If

                        ' This applies to Sifra_Za "2" with SpecGrpCenKom "P". The last value for
                        ' txtSifra_kup is asked for in the checkbox's "D"/"N" form and replaces
                        ' txtCena only when positive. txtRabat takes PoslRabat in every case, even
                        ' 0.
                        If SifraZa = "2" AndAlso bVoForma.SpecGrpCenKom = "P" Then
                            If bVoForma.chkSoDanok.Checked Then
                                SoDanokPosl = "D"
                            Else
                                SoDanokPosl = "N"
                            End If
                            UnvMater.NajdiPoslProdCenaZaKup(bVoForma.txtSifra_kup.Text, "", wSifArt, PoslProdCena, SoDanokPosl, "V", PoslRabat)
                            If PoslProdCena > 0 Then
                                txtCena.Text = PoslProdCena.ToString(bCenaFormat)
                            End If
                            txtRabat.Text = PoslRabat.ToString()
                        End If
                    End If

                    ' TendRabat normally goes to txtRabat. It goes to txtPloviUcesOsn instead when
                    ' RabatiPovekeIma holds, KolicRabatRasprDali does not, and RabatCenovEAkc is
                    ' not "D".
                    If ImaTendRabat Then
                        If RabatiPovekeIma() AndAlso Not KolicRabatRasprDali() Then
                            If bVoForma.RabatCenovEAkc = "D" Then
                                txtRabat.Text = TendRabat.ToString()
                            Else
                                txtPloviUcesOsn.Text = TendRabat.ToString()
                            End If
                        Else
                            txtRabat.Text = TendRabat.ToString()
                        End If
                    ElseIf NabCenaOdLanvenex = "F" AndAlso NabRabat > 0 AndAlso bVoForma.MojDokr.Sifra_Za = "2" Then
                        txtRabat.Text = NabRabat.ToString()
                    End If

                    ' DajRabatZaAkcija is skipped when RabatCenovEAkc is "D" and TendRabat is
                    ' already positive. Otherwise a successful call overwrites txtRabat with the
                    ' value left in TendRabat.
                    If SifraZa = "1" AndAlso bVoForma.PovRabatiVoGrid = "2" AndAlso bVoForma.AkciiPodelKup = "1" Then
                        If bVoForma.RabatCenovEAkc <> "D" OrElse TendRabat <= 0 Then
                            If UnvMater.DajRabatZaAkcija(wSifArt, bVoForma.SegaKomintKDrugo1, bVoForma.txtDatum_dok.Value, TendRabat, bVoForma.MojDokr.Sifra_Kup) Then
                                txtRabat.Text = TendRabat.ToString()
                            End If
                        End If
                    End If

                    ' A party whose SegaKomintSifraVpj equals a non-empty wVpjBezAkcRabat gets no
                    ' OdrSpecRabat. ProvRabatPodgr only records the request; VidiRabatPoPodgr runs
                    ' after the With block, once the tender flags are known.
                    If SifraZa = "1" Then
                        SpecRabMod = bVoForma.SpecRabatMod
                        If bVoForma.wVpjBezAkcRabat <> "" AndAlso bVoForma.SegaKomintSifraVpj = bVoForma.wVpjBezAkcRabat Then
                            SpecRabMod = ""
                        End If
                        If SpecRabMod = "D" OrElse SpecRabMod = "F" OrElse SpecRabMod = "2" Then
                            OdrSpecRabat(cmd, SpecRabMod)
                        End If
                        If bVoForma.RabatOdPodgr = "D" Then
                            ProvRabatPodgr = True
                        End If
                    End If

                    ' For Sifra_Za other than "2", PCena starts from vred converted for
                    ' chkMagSoDanok, the box that governs txtPCena. It is then refined in this
                    ' order, each step overriding the ones before: first chain, write to txtPCena,
                    ' second chain, DM5/UpMal, weight subgroup.
                    If SifraZa <> "2" Then
                        PCena = Convert.ToDecimal(vred)
                        If dancena = "D" And Not (bVoForma.chkMagSoDanok.Checked) Then
                            NecoDocena = Convert.ToDecimal(cmd.Parameters("@procosn").Value)
                            PCena = PCena / (1 + NecoDocena / 100)
                        ElseIf dancena = "N" And bVoForma.chkMagSoDanok.Checked = True Then
                            NecoDocena = Convert.ToDecimal(cmd.Parameters("@procosn").Value)
                            PCena = PCena * (1 + NecoDocena / 100)
                        End If

                        If SifraZa = "3" AndAlso bVoForma.MojDokr.PrimaSpecPopust > 0 AndAlso bVoForma.GledajPopustMar = "D" Then
                            If cmd.Parameters("@popusmar").Value Is DBNull.Value Then
                                PopusMar2 = "D"
                            Else
                                PopusMar2 = Convert.ToString(cmd.Parameters("@popusmar").Value)
                            End If
                            PresmSpecCena(PCena, bVoForma.MojDokr.PrimaSpecPopust, PopusMar2)
                        End If

                        ' The catalogue lookup is tried first, and the fixed lookup only when it
                        ' finds nothing (KatCenaNajdena still 0). A hit in either one sets PCena,
                        ' Cena and txtCena.
                        If SifraZa = "3" AndAlso PredlSpecDok AndAlso bTekSmatUsl <> "U" Then
                            ImeArt = Convert.ToString(cmd.Parameters("@imeart").Value)
                            KatCenaNajdena = 0
                            If OdrKatCenaOEPrimTX(bVoForma.MojDokr.Sifra_prim, wSifArt, PCena, ImeArt, OdPgUpDn, True, bVoForma.chkMagSoDanok.Checked) Then
                                KatCenaNajdena = PCena
                                If SifraZa = "3" Then
                                    Cena = PCena
                                    txtCena.Text = Cena.ToString(bCenaFormat)
                                End If
                            End If
                            If KatCenaNajdena = 0 Then
                                If OdrProvFixCenaTX(bVoForma.MojDokr.Sifra_prim, wSifArt, PCena, ImeArt, OdPgUpDn, True) Then
                                    Cena = PCena
                                    txtCena.Text = Cena.ToString(bCenaFormat)
                                End If
                            End If
                        ElseIf SifraZa = "3" AndAlso bVoForma.CenaGrupaPredl = "D" AndAlso bTekSmatUsl <> "U" Then
                            ImeArtGr = Convert.ToString(cmd.Parameters("@imeart").Value)
                            FixCenaGr = 0
                            If OdrProvFixCenaTX(bVoForma.MojDokr.Sifra_prim, wSifArt, FixCenaGr, ImeArtGr, True, True) Then
                                If FixCenaGr > 0 Then
                                    PCena = FixCenaGr
                                    If bVoForma.NabCPrenZaCenGrOrg <> "D" Then
                                        Cena = PCena
                                    End If
                                    txtCena.Text = Cena.ToString(bCenaFormat)
                                End If
                            End If
                        ElseIf bVoForma.MojDokr.VleciPlanskaC = "D" Then
                            ProcPlanska = Convert.ToDecimal(cmd.Parameters("@procosn").Value)
                            NajdiPlanskaC(ProcPlanska, wSifArt, bVoForma.MojDokr.Sifra_oe, bVoForma.MojDokr.Datum_dok, PCena, bVoForma.chkMagSoDanok.Checked)
                        ElseIf SifraZa = "1" AndAlso PredvidenaCenaM > 0 AndAlso bVoForma.MagCeIzlezPredv = "D" Then
                            PresmFixProdCenaM(PCena, cmd, bVoForma.MojDokr.Sifra_oe, wSifArt, True)
                        End If

                        ' txtPCena is written now and may be rewritten by the steps below. Where
                        ' PCena is re-read from txtPCena afterwards, it matches the bCenaFormat
                        ' text rather than the unrounded value.
                        txtPCena.Text = PCena.ToString(bCenaFormat)

                        If SifraZa = "3" AndAlso PredvidenaCenaM > 0 Then
                            ' PredvidenaCenaM = 1 with TendProbajPren "D" or "F" takes
                            ' ProbajSpecTendCena outright. Other cases use PresmFixProdCenaM keyed
                            ' on Sifra_prim rather than Sifra_oe. ProvRazlGot then checks the
                            ' re-read PCena when PreduprMalRazl is "D".
                            If (bVoForma.TendProbajPren = "D" OrElse bVoForma.TendProbajPren = "F") AndAlso PredvidenaCenaM = 1 Then
                                SpecTendCena = ProbajSpecTendCena(wSifArt)
                                PCena = SpecTendCena
                            Else
                                PresmFixProdCenaM(PCena, cmd, bVoForma.MojDokr.Sifra_prim, wSifArt, True)
                            End If
                            txtPCena.Text = PCena.ToString(bCenaFormat)
                            PCena = Konv.TxtVoDec(txtPCena.Text)
                            If bVoForma.PreduprMalRazl = "D" Then
                                ProvRazlGot(cmd, PCena)
                            End If
                        ElseIf SifraZa = "3" AndAlso TekParam.CeniFixKolku > 0 Then
                            If bVoForma.NabCPrenZaCenGrOrg <> "D" Then
                                If bVoForma.MojDokr.PosCenaPriPren = "D" Then
                                    PresmFixProdCena(PCena, cmd, bVoForma.MojDokr.Sifra_prim, wSifArt, 0, True)
                                    txtPCena.Text = PCena.ToString(bCenaFormat)
                                Else
                                    CenaVoProdCena()
                                End If
                                PCena = Konv.TxtVoDec(txtPCena.Text)
                            End If
                        ElseIf SifraZa = "3" AndAlso bVoForma.MojDokr.PosCenaPriPren = "D" Then
                            PresmFixProdCena(PCena, cmd, bVoForma.MojDokr.Sifra_prim, wSifArt, 0, True)
                            txtPCena.Text = PCena.ToString(bCenaFormat)
                        ElseIf TekParam.VleciKatPros = "D" OrElse VleciKatProsORG = "D" Then
                            If bVoForma.MojDokr.NabFifo = "D" AndAlso SifraZa = "3" Then
                                OdrNNabCena(cmd, NNabCenaOdr)
                                If NNabCenaOdr > 0 Then
                                    PCena = NNabCenaOdr
                                    If bVoForma.chkMagSoDanok.Checked Then
                                        NecoDocena = Convert.ToDecimal(cmd.Parameters("@procosn").Value)
                                        PCena = PCena * (1 + NecoDocena / 100)
                                    End If
                                    txtPCena.Text = PCena.ToString(bCenaFormat)
                                End If
                            End If
                        End If

                        ' Under DM5 or UpMal with Sifra_Za "3", this replaces every PCena chosen
                        ' above. "100" and "101" take VidiTekCenaProdDM's value, and other units
                        ' copy Cena.
                        If TekParam.DM5 = "D" OrElse TekParam.UpMal Then
                            If bVoForma.MojDokr.Sifra_Za = "3" Then
                                If bVoForma.MojDokr.Sifra_oe = "100" OrElse bVoForma.MojDokr.Sifra_oe = "101" Then
                                    VidiTekCenaProdDM(wSifArt, CenaDM)
                                    PCena = CenaDM
                                    txtPCena.Text = PCena.ToString(bCenaFormat)
                                Else
                                    PCena = Cena
                                    txtPCena.Text = PCena.ToString(bCenaFormat)
                                End If
                            End If
                        End If

                        ' This runs after the DM5/UpMal step, so a kept "M" or "S" type wins over
                        ' it.
                        If TipCenaPodgr = "M" OrElse TipCenaPodgr = "S" Then
                            PCena = CenaTezPodgr
                            txtPCena.Text = PCena.ToString(bCenaFormat)
                        End If
                    Else
                        ' For Sifra_Za "2", PCena starts at 0 and is not derived from vred.
                        ' NabCenaVoProdCena may seed it when bStaviNabCenaVoProd is set and
                        ' ForsOdmaCenaVoProd is "D". The chain below can then replace it; if no
                        ' rule matches, that seed or 0 remains.
                        PCena = 0
                        If bStaviNabCenaVoProd AndAlso bVoForma.ForsOdmaCenaVoProd = "D" Then
                            NabCenaVoProdCena()
                            PCena = Konv.TxtVoDec(txtPCena.Text)
                        End If

                        If bVoForma.MojDokr.VleciPlanskaC = "D" Then
                            ProcPlanska2 = Convert.ToDecimal(cmd.Parameters("@procosn").Value)
                            NajdiPlanskaC(ProcPlanska2, wSifArt, bVoForma.MojDokr.Sifra_oe, bVoForma.MojDokr.Datum_dok, PCena, bVoForma.chkMagSoDanok.Checked)
                        ElseIf TekParam.PredlProdCVlez = "D" AndAlso bBeseTekovnaSoa > 0 Then
                            PCena = bBeseTekovnaSoa
                        ElseIf bVoForma.chkNorrelorPredlVlezMalo.Checked AndAlso bBeseTekovnaSoa > 0 Then
                            PCena = bBeseTekovnaSoa
                        ElseIf PredlNab AndAlso TekParam.TxOrgOsnProdC <> "" AndAlso bTekSmatUsl <> "U" Then
                            ImeArtTx = Convert.ToString(cmd.Parameters("@imeart").Value)
                            OeTx = bVoForma.MojDokr.Sifra_oe
                            CistoPoGrupa = True
                            If Not TrebaPredlEptCistoPoGrupaOe(OeTx) Then
                                OeTx = TekParam.TxOrgOsnProdC
                                CistoPoGrupa = False
                            End If
                            OdrProvFixCenaTX(OeTx, wSifArt, PCena, ImeArtTx, OdPgUpDn, CistoPoGrupa)
                        ElseIf bVoForma.CenaGrupaPredl = "D" AndAlso bTekSmatUsl <> "U" Then
                            ImeArtGr2 = Convert.ToString(cmd.Parameters("@imeart").Value)
                            FixCenaGr2 = 0
                            If OdrProvFixCenaTX(bVoForma.MojDokr.Sifra_oe, wSifArt, FixCenaGr2, ImeArtGr2, True, True) Then
                                If FixCenaGr2 > 0 Then
                                    PCena = FixCenaGr2
                                End If
                            End If
                        ElseIf PredvidenaCenaM > 0 Then
                            PresmFixProdCenaM(PCena, cmd, bVoForma.MojDokr.Sifra_oe, wSifArt, True)
                            If PredlNab AndAlso PCena = 0 Then
                                ImeArtPredv = Convert.ToString(cmd.Parameters("@imeart").Value)
                                OdrProvFixCenaTX(bVoForma.MojDokr.Sifra_oe, wSifArt, PCena, ImeArtPredv, OdPgUpDn, True)
                            End If
                        End If

                        If TipCenaPodgr = "M" OrElse TipCenaPodgr = "S" Then
                            PCena = CenaTezPodgr
                        End If
                        txtPCena.Text = PCena.ToString(bCenaFormat)
                    End If

                    ' bBeseCena keeps the Cena variable. It can differ from txtCena when the
                    ' NNabCena, last-value or DevCenaVoDokCena steps wrote the text directly.
                    bBeseCena = Cena
                    bBesePCena = PCena
                ElseIf PredlNab OrElse PredlSpecDok Then
                    SifraZa2 = bVoForma.MojDokr.Sifra_Za
                    Cena = 0
                    PCena = 0
                    If PredlNab Then
                        NajdiFixNabCena(Cena, cmd, 0)
                    End If

                    If SifraZa2 <> "2" Then
                        If SifraZa2 = "3" Then
                            If PredlSpecDok AndAlso bTekSmatUsl <> "U" Then
                                ImeArtSpec = Convert.ToString(cmd.Parameters("@imeart").Value)
                                KatCenaSpec = 0
                                If OdrKatCenaOEPrimTX(bVoForma.MojDokr.Sifra_prim, wSifArt, PCena, ImeArtSpec, OdPgUpDn, True, bVoForma.chkMagSoDanok.Checked) Then
                                    KatCenaSpec = PCena
                                    If SifraZa2 = "3" Then
                                        Cena = PCena
                                    End If
                                End If
                                If KatCenaSpec = 0 AndAlso OdrProvFixCenaTX(bVoForma.MojDokr.Sifra_prim, wSifArt, PCena, ImeArtSpec, OdPgUpDn, True) Then
                                    Cena = PCena
                                    txtCena.Text = Cena.ToString(bCenaFormat)
                                End If
                            End If
                        End If
                    Else
                        PCena = 0
                        If PredlNab AndAlso TekParam.TxOrgOsnProdC <> "" AndAlso bTekSmatUsl <> "U" Then
                            ImeArtTx2 = Convert.ToString(cmd.Parameters("@imeart").Value)
                            OeTx2 = bVoForma.MojDokr.Sifra_oe
                            CistoPoGrupa2 = True
                            If Not TrebaPredlEptCistoPoGrupaOe(OeTx2) Then
                                OeTx2 = TekParam.TxOrgOsnProdC
                                CistoPoGrupa2 = False
                            End If
                            OdrProvFixCenaTX(OeTx2, wSifArt, PCena, ImeArtTx2, OdPgUpDn, CistoPoGrupa2)
                        ElseIf PredlNab AndAlso TekParam.TxOrgOsnProdC = "" AndAlso bTekSmatUsl <> "U" Then
                            ImeArtKat = Convert.ToString(cmd.Parameters("@imeart").Value)
                            OdrKatCenaOEPrimTX(bVoForma.MojDokr.Sifra_oe, wSifArt, PCena, ImeArtKat, OdPgUpDn, True, bVoForma.chkMagSoDanok.Checked)
                            If PCena = 0 Then
                                OdrProvFixCenaTX(bVoForma.MojDokr.Sifra_oe, wSifArt, PCena, ImeArtKat, OdPgUpDn, True)
                            End If
                        End If
                    End If

                    bBeseCena = Cena
                    bBesePCena = PCena
                    ' VidiTendCena runs after the bBese values are stored, with 0 and True, so its
                    ' flags still reach the rabat steps after the With block.
                    VidiTendCena(0, wSifArt, cmd, ImaTendCena, ImaTendRabat, TendRabat, TendSifra, True)
                Else
                    ' On the keep path the row already has a nonzero cena and nothing is forced,
                    ' so the current txtCena/txtPCena texts become the remembered values.
                    bBeseCena = Konv.TxtVoDec(txtCena.Text)
                    bBesePCena = Konv.TxtVoDec(txtPCena.Text)
                    VidiTendCena(0, wSifArt, cmd, ImaTendCena, ImaTendRabat, TendRabat, TendSifra, True)
                End If

                ' Zaliha = ZalOdDrug + @vlez − @izlez; example: 8 + 100 − 40 = 68. The package
                ' options below can add further balances to it.
                Zaliha = ZalOdDrug + Konv.ObjVoDec(cmd.Parameters("@vlez").Value) - Konv.ObjVoDec(cmd.Parameters("@izlez").Value)

                ' PaketPrimena adds both the @vlez1/@izlez1 and @vlez2/@izlez2 balances; otherwise
                ' TipUslovPaket "2" adds only the first. The bSkolPrikazan labels show the third
                ' and first balances separately and do not change Zaliha.
                If PaketPrimena OrElse bSkolPrikazan OrElse TipUslovPaket = "2" Then
                    If PaketPrimena Then
                        ZalSkol1 = Konv.ObjVoDec(cmd.Parameters("@vlez1").Value) - Konv.ObjVoDec(cmd.Parameters("@izlez1").Value)
                        ZalSkol2 = Konv.ObjVoDec(cmd.Parameters("@vlez2").Value) - Konv.ObjVoDec(cmd.Parameters("@izlez2").Value)
                        Zaliha = Zaliha + (ZalSkol1 + ZalSkol2)
                    ElseIf TipUslovPaket = "2" Then
                        ZalSkol1 = Konv.ObjVoDec(cmd.Parameters("@vlez1").Value) - Konv.ObjVoDec(cmd.Parameters("@izlez1").Value)
                        Zaliha = Zaliha + ZalSkol1
                    End If

                    If bSkolPrikazan Then
                        ZalSkol1 = Konv.ObjVoDec(cmd.Parameters("@vlez3").Value) - Konv.ObjVoDec(cmd.Parameters("@izlez3").Value)
                        ZalSkol2 = Konv.ObjVoDec(cmd.Parameters("@vlez1").Value) - Konv.ObjVoDec(cmd.Parameters("@izlez1").Value)
                        lblSkolZalTek1.Text = ZalSkol1.ToString(bKolicFormat)
                        lblSkolZalTek2.Text = ZalSkol2.ToString(bKolicFormat)
                        lblKomercPakTek.Text = bTekKomerc.ToString()
                    End If
                End If

                ' Zaliha is stored before NapolniRezerv receives it. FceNapolni and
                ' PrikRetkiPolinja read further parameters from the same cmd.
                .Stavi("zaliha", Zaliha.ToString(bKolicFormat))

                FceNapolni(cmd)
                NapolniRezerv(wSifArt, Zaliha)
                PrikRetkiPolinja(cmd)

                ' The r.n. name is proposed only while the row's imemat is empty and the document
                ' type is listed in PredlRNImeMatZaTipD. Split(","c) does not trim, so entries
                ' match only when written without spaces after the commas.
                If bVoForma.PredlRNImeMatZaTipD <> "" AndAlso .Pole("imemat") = "" Then
                    TipDokovi = bVoForma.PredlRNImeMatZaTipD.Split(","c)
                    If Array.IndexOf(TipDokovi, bVoForma.MojDokr.Sifra_dok) >= 0 Then
                        txtPloviImeMat.Text = Konv.ObjVoStr(cmd.Parameters("@imeart").Value).Trim() & "    r.n."
                        .Stavi("imemat", txtPloviImeMat.Text)
                        bVoForma.SlobTekstUsl.Text = txtPloviImeMat.Text
                    End If
                End If
            End With
        Else
            Greska2 = False
        End If


        ' The subgroup rabat runs only when it was requested for Sifra_Za "1" and no TendRabat was
        ' found. In addition, either no tender Cena exists or RabatPodgrTend is not "N".
        If ProvRabatPodgr Then
            If Not ImaTendCena OrElse bVoForma.RabatPodgrTend <> "N" Then
                If Not ImaTendRabat Then
                    VidiRabatPoPodgr(wSifArt)
                End If
            End If
        End If


        ' UslKomercVidiRabat runs when forced or when RabatZadrziIzm is not "D". With CigFirma "D"
        ' on Sifra_Za "1", SrediRabatKomArtPrior follows it.
        If ForsirajCena OrElse bVoForma.RabatZadrziIzm <> "D" Then
            UslKomercVidiRabat(wSifArt)
            If TekParam.CigFirma = "D" AndAlso bVoForma.MojDokr.Sifra_Za = "1" Then
                SrediRabatKomArtPrior()
            End If
        End If

        ' The quantity rabat needs Rabati3 "3", KolicUslRabat "A", Sifra_Za "1" and a positive
        ' txtKolic. txtPloviUcesKol changes only when ZemiKolicRabatSoPodelArt returns True.
        If (bVoForma.MojDokr.Rabati3 = "3" AndAlso bVoForma.MojDokr.KolicUslRabat = "A") And bVoForma.MojDokr.Sifra_Za = "1" AndAlso Konv.TxtVoDec(txtKolic.Text) > 0 Then
            KolicRabat = 0
            If UnvRabat.ZemiKolicRabatSoPodelArt(Konv.TxtVoDec(txtKolic.Text), KolicRabat, txtSifraArt.Text, "") Then
                txtPloviUcesKol.Text = KolicRabat.ToString()
            End If
        End If

        ' PredlCRROdPreth is called only when CRRStavrKoga is "D" and txtCRR is blank, so it never
        ' runs over a non-blank txtCRR.
        If bVoForma.MojDokr.CRRStavrKoga = "D" AndAlso txtCRR.Text.Trim() = "" Then
            PredlCRROdPreth()
        End If

        If TekParam.TrajnArt = "D" Then
            PrikTrajn(wSifArt)
        End If

        If bVoForma.PrikTezStavka = "D" Then
            PrikTezStavkaEdna()
        End If

        ' The ArtOdDob message needs VlIzl "V", a non-empty @Kto, and a non-empty Sifra_Kup that
        ' equals neither KomintPrenSmetka nor @Kto. After a failed query KtoDob is Nothing, which
        ' VB compares equal to "", so no message is shown.
        If bVoForma.PreduprDobPriPriem = "D" AndAlso bVoForma.MojDokr.VlIzl = "V" AndAlso bVoForma.MojDokr.Sifra_Kup <> "" AndAlso KtoDob <> "" AndAlso bVoForma.MojDokr.Sifra_Kup <> KomintPrenSmetka AndAlso bVoForma.MojDokr.Sifra_Kup <> KtoDob Then
            Msg.Kazi("ArtOdDob", " " & KtoDob)
        End If

        ' For Sifra_Za "2" or "3" with both marza column flags "D", InvertNajdiMarza runs last,
        ' after Cena and PCena are final. In this case "marza" was not taken from @proc_marza.
        If bVoForma.MojDokr.Sifra_Za = "2" OrElse bVoForma.MojDokr.Sifra_Za = "3" Then
            If bVoForma.PrikKolonaMarza = "D" AndAlso bVoForma.SysKolonaMarza = "D" Then
                InvertNajdiMarza()
            End If
        End If

    End Sub

End Class
