' Runs when focus enters (_Vlez) or leaves (_Izlez) the line-item fields of MaskDokrStavki, and
' when some of those fields are validated. Each _Vlez handler stores the field's value in a bBese*
' baseline. The matching _Izlez handler compares the edited value with that baseline. It then
' rejects the edit, reverts it, or recomputes dependent fields such as txtKolic, txtCenaKgr,
' txtPCena, txtAltKolic and the margin boxes. Accepted price and txtRabat edits end with
' PresmRazlCena, PresmDanEdIVkupno, FcePresm and PrikIznos, so the line value shows the final
' field contents. A False return reports a rejected edit, and it comes before that recalculation
' runs.
Imports system.Data
Imports System.Data.OleDb
Imports WTrgP.Cmn
Imports System.Runtime.InteropServices
Imports WTrgP.Komer
Imports WTrgP.Konstanti
Imports WTrgP.Pecat
Imports WTrgP.XMLObrab
Imports WTrgP.FiskFunkcii
Imports WTrgP.PopUnosArtikal
Imports WTrgP.PoslTabeliF
Imports WTrgP.START_DATA

''Staviki
Partial Public Class MaskDokrStavki
    ''' <summary>
    ''' When DokCenaDevTipD is "D", txtAltKolic only drives txtCena and nothing else runs. Otherwise
    ''' the Kgr_AltKolic mode decides whether txtKolic and the per-kg values are re-derived. The
    ''' handler always returns True.
    ''' </summary>
    Private Function txtAltKolic_Izlez() As Boolean
        'logika za ova DevCenaVoDokCena
        If bVoForma.MojDokr.DokCenaDevTipD = "D" Then
            DevCenaVoDokCena()
            Return True
        End If
        Dim wNovaAltKolic As Decimal
        Dim wNovaKolic As Decimal
        Dim wCena As Decimal
        Dim wCenaKgr As Decimal
        If TekParam.Kgr_AltKolic = "D" Then
            wNovaAltKolic = Konv.TxtVoDec(txtAltKolic.Text)
            wNovaKolic = Konv.TxtVoDec(txtKolic.Text)
            wCena = Konv.TxtVoDec(txtCena.Text)
            wCenaKgr = Konv.TxtVoDec(txtCenaKgr.Text)
            ' Recomputes only when txtKolic is zero or txtAltKolic changed from bBeseAltKolic, so
            ' leaving the field untouched costs nothing.
            If wNovaKolic = 0 OrElse wNovaAltKolic <> bBeseAltKolic Then
                If wNovaKolic = 0 Then
                    txtKolic.Text = rtnZelez.Predlozi_Parcinja(txtSifraArt.Text, wNovaAltKolic, bTekZelPellelor).ToString
                    ' Re-reads txtKolic so that the recalculation below uses the proposed count
                    ' instead of the zero that triggered it.
                    wNovaKolic = Konv.TxtVoDec(txtKolic.Text)
                End If
                ' Takes the combined recalculation only when VlIzl is "I" and a per-kg value
                ' already exists. Otherwise txtCenaKgr is derived from txtCena alone.
                If bVoForma.MojDokr.VlIzl = "I" AndAlso Konv.TxtVoDec(txtCenaKgr.Text) > 0 Then
                    KgrPresmSporedCenaParce_i_CenaKg(wCena, wCenaKgr, wNovaKolic, Konv.TxtVoDec(MojList.Pole("procosn")), bVoForma.chkSoDanok.Checked)
                Else
                    CenaKgrPresm(Konv.TxtVoDec(txtCena.Text), Konv.TxtVoDec(MojList.Pole("procosn")), bVoForma.chkSoDanok.Checked)
                End If

            End If

        ElseIf TekParam.Kgr_AltKolic = "P" Then
            Dim wAltKolic As Decimal = Konv.TxtVoDec(txtAltKolic.Text)
            Dim wKolic As Decimal = Konv.TxtVoDec(txtKolic.Text)

            If wAltKolic <> bBeseAltKolic Then
                ' With a zero FaktorEgzakten no proposal is made, and txtKolic keeps what the user
                ' typed.
                If bTekKoefArt.FaktorEgzakten <> 0 Then
                    txtKolic.Text = rtnZelez.Predlozi_Kolic(txtSifraArt.Text, wAltKolic, bTekKoefArt).ToString
                End If
            End If
        End If

        Return True
    End Function
    ''' <summary>
    ''' Sets txtCena to txtAltKolic times MojDokr.Kurs, rounded to 3 places, for example 2.5 × 61.5
    ''' = 153.75. The result is also stored in bBeseCena, so txtCena_Izlez treats it as the baseline
    ''' rather than a user change. A non-positive rate or value leaves txtCena untouched.
    ''' </summary>
    Private Sub DevCenaVoDokCena()
        Dim wDokKurs As Decimal = bVoForma.MojDokr.Kurs

        If wDokKurs > 0 Then
            Dim wEUR As Decimal = Konv.TxtVoDec(txtAltKolic.Text)
            If wEUR > 0 Then
                bBeseCena = Math.Round(wEUR * wDokKurs, 3)
                txtCena.Text = bBeseCena.ToString(bCenaFormat)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Computes the same product as DevCenaVoDokCena but returns it instead of writing a field.
    ''' Returns 0 when either input is not positive, so a zero result cannot be told apart from
    ''' rejected input.
    ''' </summary>
    Private Function DevCenaVoDokCenaVrati(ByVal wEur As Decimal, ByVal wKurs As Decimal) As Decimal
        If wKurs > 0 Then
            If wEUR > 0 Then
                Return Math.Round(wEUR * wKurs, 3)
            End If
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Does the inverse of DevCenaVoDokCena: txtAltKolic becomes txtCena divided by Kurs, rounded
    ''' to 4 places. The positive-rate check prevents division by zero.
    ''' </summary>
    Private Sub DokCenaVoDevCena()
        Dim wDokKurs As Decimal = bVoForma.MojDokr.Kurs

        If wDokKurs > 0 Then
            Dim wDevCena As Decimal = Konv.TxtVoDec(txtCena.Text)
            If wDevCena > 0 Then
                Dim wEUR As Decimal = Math.Round(wDevCena / wDokKurs, 4)
                ' Rewrites only on a difference above 0.001. For example, 153.75 / 61.5 = 2.5
                ' leaves an existing 2.5 unchanged, so a round trip does not overwrite the typed
                ' value.
                If Math.Abs(wEUR - Konv.TxtVoDec(txtAltKolic.Text)) > 0.001 Then
                    txtAltKolic.Text = wEUR.ToString
                End If
            End If
        End If
    End Sub
    Private Function txtSifraArt_Vlez() As Boolean
        ' Clears OdBarKodDali each time focus enters the field.
        txtSifraArt.OdBarKodDali = False
        'Has no pre-operations in the opening of the event
        Return True
    End Function
    Private Function txtCena_Vlez() As Boolean
        ' Records bBeseCenaStrogo, which txtCena_Izlez uses to decide whether txtCenaKgr needs
        ' recomputing.
        bBeseCenaStrogo = Konv.TxtVoDec(txtCena.Text)
        If VleziCena = "N" AndAlso bVoForma.UslSlobCena = "D" Then
            ' Items whose bTekSmatUsl is "U" keep txtCena editable even when the price lock
            ' applies.
            If bTekSmatUsl <> "U" Then
                MojList.PoleSetReadOnly("cena", True)
                txtCena.ReadOnly = True 'Cena stavi read only za da ne zema zaokru§eni
            End If
        End If
        Return True
    End Function
    Private Function txtCenaKgr_Vlez() As Boolean
        ' Records the baseline that txtCenaKgr_Izlez compares against, so recomputation happens
        ' only after a real change.
        bBeseCenaKgr = Konv.TxtVoDec(txtCenaKgr.Text)
        Return True
    End Function
    ''' <summary>
    ''' Works only when Kgr_AltKolic is "D". It reacts when txtCena is zero or txtCenaKgr changed.
    ''' For VlIzl "I" it combines both values with txtKolic; otherwise CenaProdSporedKgrPresm
    ''' derives the price from the per-kg value. Always returns True.
    ''' </summary>
    Private Function txtCenaKgr_Izlez() As Boolean
        Dim wCena As Decimal
        Dim wNovaCenaKgr As Decimal
        Dim wNovaKolic As Decimal
        If TekParam.Kgr_AltKolic = "D" Then
            wCena = Konv.TxtVoDec(txtCena.Text)
            wNovaCenaKgr = Konv.TxtVoDec(txtCenaKgr.Text)
            wNovaKolic = Konv.TxtVoDec(txtKolic.Text)
            If wCena = 0 OrElse wNovaCenaKgr <> bBeseCenaKgr Then
                If bVoForma.MojDokr.VlIzl = "I" Then
                    KgrPresmSporedCenaParce_i_CenaKg(wCena, wNovaCenaKgr, wNovaKolic, Konv.TxtVoDec(MojList.Pole("procosn")), bVoForma.chkSoDanok.Checked)
                Else
                    CenaProdSporedKgrPresm(wNovaCenaKgr, Konv.TxtVoDec(MojList.Pole("procosn")), bVoForma.chkSoDanok.Checked)
                End If

            End If
        End If

        Return True
    End Function
    ''' <summary>
    ''' The order of steps matters. First the lock, then the sign check and the permission and
    ''' deviation checks, then the minimum price. After that come derivation of txtPCena,
    ''' back-conversion to txtAltKolic, per-kg values and margin, and last the totals.
    ''' </summary>
    Private Function txtCena_Izlez() As Boolean
        If VleziCena = "N" AndAlso bVoForma.UslSlobCena = "D" Then
            MojList.PoleSetReadOnly("cena", True)
            txtCena.ReadOnly = True 'Cena ja stavi read only za da ne zema prilagoden 
        End If

        ' Only negative values are refused; zero passes.
        If Konv.TxtVoDec(txtCena.Text) < 0 Then
            Beep()
            Return False
        End If


        Dim wSif_za As String = bVoForma.MojDokr.Sifra_Za
        Dim wDaliSmeFixCena As Boolean = False
        ' wDaliSmeFixCena turns a hard rejection into a confirmable warning. It is set when a
        ' PreduprRazlFixc of "D" or "1" combines with a planned or fixed price and change
        ' permission, or when Sifra_Za is "2" and DomKalkPoslNab is "D".
        If (TekParam.PreduprRazlFixc = "D" OrElse TekParam.PreduprRazlFixc = "1") AndAlso (PredvidenaCena > 0 OrElse TekParam.CeniFixKolku > 0) Then
            If TekParam.TxDozvPromNabC = "D" AndAlso TekParam.TxDozvPromProdC = "D" Then
                wDaliSmeFixCena = True
            ElseIf TekParam.TxDozvPromProdC = "D" AndAlso (wSif_za = "1" OrElse wSif_za = "3") Then
                wDaliSmeFixCena = True
            End If
        ElseIf wSif_za = "2" AndAlso bVoForma.DomKalkPoslNab = "D" Then
            wDaliSmeFixCena = True
        End If

        ' The two fund branches come first. When one matches, no price-deviation check runs and
        ' txtPCena comes from PresmProdCenaFond. One branch needs an article code starting with
        ' "8", the other needs bTekLokacija "P".
        If bVoForma.FixMarzaFond > 1 AndAlso TekParam.AptFondIntegr = False AndAlso txtSifraArt.Text.Trim.StartsWith("8") AndAlso bVoForma.MojDokr.Sifra_Za = "2" Then
            Dim wTmpPCena As Decimal
            PresmProdCenaFond(wTmpPCena)
            txtPCena.Text = wTmpPCena.ToString
        ElseIf bVoForma.FixMarzaFond > 1 AndAlso TekParam.AptFondIntegr = True AndAlso bTekLokacija = "P" AndAlso bVoForma.MojDokr.Sifra_Za = "2" Then
            Dim wTmpPCena As Decimal
            PresmProdCenaFond(wTmpPCena)
            txtPCena.Text = wTmpPCena.ToString
        ElseIf wDaliSmeFixCena Then
            If bTekSmatUsl <> "U" AndAlso txtSifraArt.Text.Trim <> "" Then
                Dim WCena As Decimal = Konv.TxtVoDec(txtCena.Text)
                ' A bBeseCena of 0 skips the check. For example, with TxMaxRazlFixc 0.5 and a
                ' baseline of 100, a new value of 100.4 passes and 100.6 asks for confirmation.
                If Math.Abs(WCena - bBeseCena) > TekParam.TxMaxRazlFixc AndAlso bBeseCena <> 0 Then
                    Beep()
                    Dim wRaz As DaNe = DaNe.Ne
                    If TekParam.PreduprRazlFixcDef = "D" OrElse TekParam.PreduprRazlFixcDef = "1" Then
                        wRaz = DaNe.Da
                    End If
                    ' PreduprRazlFixcDef sets the default answer. Declining "smeneta-cena" asks
                    ' whether to restore bBeseCena, and the handler returns False either way.
                    If Msg.Norrelor("smeneta-cena", wRaz, True) = False Then
                        If Msg.Norrelor("vrati-cena", DaNe.Ne, True) Then
                            txtCena.Text = bBeseCena.ToString(bCenaFormat)

                        End If
                        Return False
                    End If
                End If
            End If
            'pa ova else raboti za vlez samo
        ElseIf Not (TekParam.TxDozvPromNabC = "D" AndAlso wSif_za = "2") Then
            ' The nested Not tests let the hard check run only when none of the permission
            ' conditions (D, or U with no proposal required) apply to this Sifra_Za.
            If Not (TekParam.TxDozvPromProdC = "D" AndAlso (wSif_za = "1" OrElse wSif_za = "3")) Then
                If Not (wSif_za = "2" AndAlso TekParam.TxDozvPromNabC = "U" AndAlso Not TrebaPredlNab(bVoForma.MojDokr)) Then
                    If Not ((wSif_za = "3" OrElse wSif_za = "1") AndAlso TekParam.TxDozvPromProdC = "U" AndAlso Not TrebaPredlSpecDok(bVoForma.MojDokr)) Then
                        If txtSifraArt.Text.Trim <> "" AndAlso bTekSmatUsl <> "U" AndAlso bTekPgr <> TekParam.TxNePgr1 AndAlso bTekPgr <> TekParam.TxNePgr2 Then
                            Dim WCena As Decimal = Konv.TxtVoDec(txtCena.Text)
                            If Math.Abs(WCena - bBeseCena) > TekParam.TxMaxRazlNabc Then
                                ' For Sifra_Za "2" a drop only warns, and not at all for
                                ' KomintPrenSmetka, while a rise passes silently. Other values
                                ' revert and reject a change in either direction.
                                If wSif_za = "2" AndAlso WCena - bBeseCena < 0 Then
                                    If bVoForma.MojDokr.Sifra_Kup <> KomintPrenSmetka Then
                                        Beep()
                                        Msg.Kazi("namalena-nab-cena")
                                    End If
                                ElseIf wSif_za <> "2" Then
                                    Beep()
                                    Msg.Kazi("nedozv-prom-cena")
                                    txtCena.Text = bBeseCena.ToString(bCenaFormat)
                                    Return False
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' A failed KontrMinCena rejects the edit without changing any field in the code shown
        ' here.
        If wSif_za = "1" AndAlso bVoForma.MinC_KojaCena <> "" Then
            Dim wCena As Decimal = Konv.TxtVoDec(txtCena.Text)
            If Not KontrMinCena(bVoForma.MojDokr.Sifra_oe, bVoForma.MojDokr.Sifra_dok, txtSifraArt.Text.Trim, wCena, bVoForma.chkSoDanok.Checked) Then
                Return False
            End If
        End If

        If wSif_za = "3" Then
            ' When PosCenaPriPren is "D" but PredvidenaCenaM is 0, txtPCena is left as is. A
            ' recalculation from margin also needs a margin flag and a nonzero margin.
            If bVoForma.MojDokr.PosCenaPriPren = "D" OrElse PredvidenaCenaM > 0 Then
                If PredvidenaCenaM > 0 Then
                    If bVoForma.chkNorrelorPredlVlezMarza.Checked OrElse (bVoForma.NorrelorPredlVlezMalo = "M" AndAlso Konv.TxtVoDec(bVoForma.txtProcMarza.Text) <> 0) Then
                        If Konv.TxtVoDec(txtMarza.Text) <> 0 OrElse Konv.TxtVoDec(bVoForma.txtProcMarza.Text) <> 0 Then
                            PresmProdCena()
                        End If
                    End If
                End If
            Else
                CenaVoProdCena()
            End If
            If bVoForma.PreduprMalRazl = "D" Then

                Dim wmalako As Decimal = Konv.TxtVoDec(txtPCena.Text)
                ' Warns only when both values are nonzero and differ by more than 0.006. For
                ' example, 10.00 against 10.01 warns, while 10.00 against 10.005 does not.
                If bBeseOrigGot <> 0 AndAlso wmalako <> 0 AndAlso Math.Abs(wmalako - bBeseOrigGot) > 0.006 Then
                    Msg.Por("predmalcena", bBeseOrigGot.ToString)
                End If
            End If
        ElseIf bStaviNabCenaVoProd Then
            NabCenaVoProdCena()
        ElseIf ImaProdCena() = False OrElse (bVoForma.bForsPoMarza = "V" AndAlso (wSif_za = "2") AndAlso bVoForma.txtProcMarza.Text <> "") Then
            PresmProdCena()

        End If

        If bVoForma.MojDokr.DokCenaDevTipD = "D" Then
            ' Keeps txtAltKolic consistent with the price that was just edited.
            DokCenaVoDevCena()
        End If

        If TekParam.Kgr_AltKolic = "D" Then
            Dim wNovaKolic As Decimal
            Dim wNovaCenaKgr As Decimal
            Dim wNovaCena As Decimal = Konv.TxtVoDec(txtCena.Text)
            wNovaCenaKgr = Konv.TxtVoDec(txtCenaKgr.Text)
            wNovaKolic = Konv.TxtVoDec(txtKolic.Text)
            ' Compares with bBeseCenaStrogo from entry rather than bBeseCena, which
            ' DevCenaVoDokCena may already have moved.
            If wNovaCenaKgr = 0 OrElse wNovaCena <> bBeseCenaStrogo Then
                If bVoForma.MojDokr.VlIzl = "I" Then
                    KgrPresmSporedCenaParce_i_CenaKg(wNovaCena, wNovaCenaKgr, wNovaKolic, Konv.TxtVoDec(MojList.Pole("procosn")), bVoForma.chkSoDanok.Checked)
                Else
                    CenaKgrPresm(wNovaCena, Konv.TxtVoDec(MojList.Pole("procosn")), bVoForma.chkSoDanok.Checked)
                End If
            End If
        End If

        If bVoForma.MojDokr.Sifra_Za = "2" OrElse bVoForma.MojDokr.Sifra_Za = "3" Then
            If bVoForma.PrikKolonaMarza = "D" AndAlso bVoForma.SysKolonaMarza = "D" Then
                InvertNajdiMarza()
            End If
        End If

        ' txtRabat_Izlez ends with the same sequence. PrikIznos comes last so that txtVrednRed
        ' reflects the final txtCena, txtKolic and txtRabat.
        PresmRazlCena()
        PresmDanEdIVkupno()
        FcePresm()
        PrikIznos()


        Return True
    End Function
    ''' <summary>
    ''' Checks only Sifra_Za "2"; every exempt case returns True early. It compares the net value
    ''' after txtRabat and MojDokr.Kasa with bBeseCena, for example 100 × 0.9 × 0.98 = 88.2.
    ''' </summary>
    Private Function ProvFixNabcRedica() As Boolean
        Dim wSif_za As String = bVoForma.MojDokr.Sifra_Za

        If wSif_za <> "2" Then Return True
        If TekParam.TxDozvPromNabC = "D" Then Return True
        If TekParam.TxDozvPromNabC = "U" AndAlso TrebaPredlNab(bVoForma.MojDokr) = False Then Return True
        If txtSifraArt.Text.Trim = "" Then Return True
        If bTekSmatUsl = "U" Then Return True
        If bTekPgr = TekParam.TxNePgr1 OrElse bTekPgr = TekParam.TxNePgr2 Then Return True

        Dim wNovNabC As Decimal = Konv.TxtVoDec(txtCena.Text) * (1 - Konv.TxtVoDec(txtRabat.Text) / 100) * (1 - bVoForma.MojDokr.Kasa / 100)
        If Math.Abs(wNovNabC - bBeseCena) > TekParam.TxMaxRazlNabc Then
            ' A drop only warns. A rise beyond TxMaxRazlNabc reverts txtCena and returns False.
            ' For KomintPrenSmetka both directions pass silently.
            If wNovNabC - bBeseCena < 0 Then
                If bVoForma.MojDokr.Sifra_Kup <> KomintPrenSmetka Then
                    Beep()
                    Msg.Kazi("namalena-nab-cena")
                End If
            Else
                If bVoForma.MojDokr.Sifra_Kup <> KomintPrenSmetka Then
                    Beep()
                    Msg.Kazi("nedozv-prom-nabc")
                    txtCena.Text = bBeseCena.ToString(bCenaFormat)
                    Return False
                End If
            End If
        End If

        Return True
    End Function
    Private Function txtRabat_Izlez() As Boolean
        Dim WRabat As Decimal = Konv.TxtVoDec(txtRabat.Text)
        ' Accepts values from 0 to 100 inclusive.
        If WRabat < 0 OrElse WRabat > 100 Then
            Msg.Por("nedprocrab")
            Return False
        End If


        If bVoForma.MojDokr.Sifra_Za = "1" Then
            ' WRabat keeps the typed value, so the per-article check below still runs after an
            ' earlier reset of the text to "0".
            If bVoForma.RabatOgrPodgrIma AndAlso Array.IndexOf(bVoForma.acRabatNePodgr, bTekPgr) >= 0 Then
                txtRabat.Text = "0"
            End If
            If bVoForma.IsklRabatTipDok() Then
                txtRabat.Text = "0"
            End If
            If WRabat <> 0 Then
                ' "D" requires bTekRabatDali to be "D". "A" blocks only "N", so any other value is
                ' allowed.
                If TekParam.RabatArtDali = "D" OrElse TekParam.RabatArtDali = "A" Then
                    If TekParam.RabatArtDali = "D" Then
                        If bTekRabatDali <> "D" Then
                            txtRabat.Text = "0"
                            Msg.Por("nedozvlrabart")
                        End If
                    ElseIf TekParam.RabatArtDali = "A" AndAlso bTekRabatDali = "N" Then
                        txtRabat.Text = "0"
                        Msg.Por("nedozvlrabart")
                    End If
                End If
            End If
        End If


        ' After a txtRabat change the margin is re-derived from the current prices. For Sifra_Za
        ' "3" this happens only when both margin-column flags are "D".
        If TekParam.OdzemiRabatPaDodajMarza = "D" Then
            If bVoForma.MojDokr.Sifra_Za = "2" Then
                If ImaProdCena() = False Then
                    PresmProdCena()
                End If
                If bVoForma.PrikKolonaMarza = "D" AndAlso bVoForma.SysKolonaMarza = "D" Then
                    InvertNajdiMarza()
                End If
            ElseIf bVoForma.PrikKolonaMarza = "D" AndAlso
                    bVoForma.SysKolonaMarza = "D" AndAlso
                    bVoForma.MojDokr.Sifra_Za = "3" Then
                If ImaProdCena() = False Then
                    PresmProdCena()
                End If
                InvertNajdiMarza()
            End If
        End If

        If bStaviNabCenaVoProd Then
            NabCenaVoProdCena()
        End If

        PresmRazlCena()
        PresmDanEdIVkupno()
        FcePresm()
        PrikIznos()
        Return True

    End Function
    Private Sub PrikIznos()
        ' Computes txtCena × txtKolic × (1 − txtRabat/100) to two decimals, for example 12.50 × 4
        ' with 10 gives 45.00.
        txtVrednRed.Text = (Konv.TxtVoDec(txtCena.Text) * Konv.TxtVoDec(txtKolic.Text) * (1 - (Konv.TxtVoDec(txtRabat.Text) / 100))).ToString("0.00")

    End Sub


    ''' <summary>
    ''' Applies the fixed-price deviation rule of txtCena_Izlez to txtPCena, keyed on
    ''' PreduprRazlFixc "D" or "2" and PredvidenaCenaM, and compares against bBesePCena.
    ''' </summary>
    Private Function txtPCena_Izlez() As Boolean
        Dim wDaliSmeFixCena As Boolean = False

        If TekParam.PreduprRazlFixc = "D" OrElse TekParam.PreduprRazlFixc = "2" Then
            If PredvidenaCenaM > 0 AndAlso TekParam.TxDozvPromNabC = "D" Then
                wDaliSmeFixCena = True
            End If
        End If

        If wDaliSmeFixCena = True Then
            Dim WcenaM As Decimal = Konv.TxtVoDec(txtPCena.Text)
            If bTekSmatUsl <> "U" AndAlso txtSifraArt.Text.Trim <> "" AndAlso Math.Abs(WcenaM - bBesePCena) > TekParam.TxMaxRazlFixc AndAlso bBesePCena <> 0 Then
                Beep()
                Dim wRaz As DaNe = DaNe.Ne
                If TekParam.PreduprRazlFixcDef = "D" OrElse TekParam.PreduprRazlFixcDef = "2" Then
                    wRaz = DaNe.Da
                End If
                If Msg.Norrelor("smeneta-cena", wRaz, True) = False Then
                    If Msg.Norrelor("vrati-cena", DaNe.Ne, True) Then
                        txtPCena.Text = bBesePCena.ToString(bCenaFormat)

                    End If
                    Return False
                End If
            End If
        ElseIf TekParam.TxDozvPromProdC <> "D" Then
            ' The value "U" exempts the check only when TrebaPredlNab returns False for the
            ' document.
            If Not (TekParam.TxDozvPromProdC = "U" AndAlso Not TrebaPredlNab(bVoForma.MojDokr)) Then
                If txtSifraArt.Text.Trim <> "" AndAlso bTekSmatUsl <> "U" AndAlso bTekPgr <> TekParam.TxNePgr1 AndAlso bTekPgr <> TekParam.TxNePgr2 Then
                    Dim wProdCena As Decimal = Konv.TxtVoDec(txtPCena.Text)
                    If Math.Abs(wProdCena - bBesePCena) > TekParam.TxMaxRazlFixc AndAlso bBesePCena <> 0 Then
                        Beep()
                        Msg.Kazi("nedozv-prom-cena")
                        txtPCena.Text = bBesePCena.ToString(bCenaFormat)
                        Return False
                    End If
                End If
            End If
        End If


        PresmRazlCena()

        ' Copies the accepted txtPCena into the first Fce price row when VrziDogC allows it, and
        ' recomputes that row's margin.
        If TekParam.VrziDogcOrg <> "" AndAlso VrziDogC() Then
            txtFceCena1.Text = txtPCena.Text
            FcePresmEdenRed(TekParam.Cena1SoDanok, txtFceCena1, txtFceMarza1, bFceSoDan, Konv.TxtVoDec(lblFceCenaNabVredn.Text), Konv.TxtVoDec(lblProcOsn.Text))

        End If

        ' Applies only when MojDokr.Znak is positive.
        If TekParam.VrziMagcPriem = "D" AndAlso bVoForma.MojDokr.Znak > 0 Then
            If VrziFixCNekoja() Then
                StaviOdProdVoFixCena()
            End If
        End If

        If bVoForma.PrikKolonaMarza = "D" AndAlso bVoForma.MojDokr.Sifra_Za = "2" Then
            InvertNajdiMarza()
        End If

        Return True
    End Function
    Private Sub InvertNajdiMarza()
        ' Derives the margin text from txtCena, txtPCena, txtRabat and txtPloviProcOsn through
        ' PresmMarzaStr. It writes the result to both margin boxes so they stay equal.
        Dim wCena As Decimal = Konv.TxtVoDec(txtCena.Text)
        Dim wPCena As Decimal = Konv.TxtVoDec(txtPCena.Text)
        Dim wProcOsn As Decimal = Konv.TxtVoDec(txtPloviProcOsn.Text)
        Dim wProcRab As Decimal = Konv.TxtVoDec(txtRabat.Text)
        Dim wProcMarza As String = ""
        PresmMarzaStr(wCena, wPCena, wProcRab, wProcOsn, wProcMarza)
        txtPloviMarza.Text = wProcMarza
        txtMarza.Text = wProcMarza

    End Sub
    Private Sub StaviOdProdVoFixCena()
        ' VrziNekojaCGrupaKojaCena picks which of the three Fce rows receives txtPCena, each with
        ' its own SoDanok flag. Any other value changes nothing.
        If TekParam.VrziNekojaCGrupaKojaCena = 1 Then
            txtFceCena1.Text = txtPCena.Text
            FcePresmEdenRed(TekParam.Cena1SoDanok, txtFceCena1, txtFceMarza1, bFceSoDan, Konv.TxtVoDec(lblFceCenaNabVredn.Text), Konv.TxtVoDec(lblProcOsn.Text))

        ElseIf TekParam.VrziNekojaCGrupaKojaCena = 2 Then
            txtFceCena2.Text = txtPCena.Text
            FcePresmEdenRed(TekParam.Cena2SoDanok, txtFceCena2, txtFceMarza2, bFceSoDan, Konv.TxtVoDec(lblFceCenaNabVredn.Text), Konv.TxtVoDec(lblProcOsn.Text))

        ElseIf TekParam.VrziNekojaCGrupaKojaCena = 3 Then
            txtFceCena3.Text = txtPCena.Text
            FcePresmEdenRed(TekParam.Cena3SoDanok, txtFceCena3, txtFceMarza3, bFceSoDan, Konv.TxtVoDec(lblFceCenaNabVredn.Text), Konv.TxtVoDec(lblProcOsn.Text))

        End If

    End Sub
    Private Sub txtSifraTar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifraTar.Validated

        Dim wSifraTar As String = txtSifraTar.Text.Trim
        Dim wProcOsn As Decimal
        ' An unchanged code exits at once.
        If bBeseSifraTar = wSifraTar Then Exit Sub

        ' Every refusal (a locked tariff, Sifra_Za other than "1", or a code NajdiProcOsnOdTar
        ' cannot resolve) beeps and restores bBeseSifraTar.
        If bVoForma.wZabraniTarifa.Trim = "D" Then
            Beep()
            txtSifraTar.Text = bBeseSifraTar
            Exit Sub
        End If

        If bVoForma.MojDokr.Sifra_Za <> "1" Then
            Beep()
            txtSifraTar.Text = bBeseSifraTar
            Exit Sub
        End If

        If NajdiProcOsnOdTar(wSifraTar, wProcOsn) = False Then
            Beep()
            txtSifraTar.Text = bBeseSifraTar
            Exit Sub
        End If

        ' Writes sifra_tar and procosn into MojList before PrikDodPolinja. Later calculations read
        ' procosn through MojList.Pole, so they use the new rate.
        MojList.Stavi("sifra_tar", txtSifraTar.Text.Trim)
        MojList.Stavi("procosn", Convert.ToString(wProcOsn))

        PrikDodPolinja()
    End Sub

    Private Function txtPloviMarza_Izlez() As Boolean
        ' Copies the value first so that ObrabProcMarza works on what was typed in txtPloviMarza.
        txtMarza.Text = txtPloviMarza.Text
        ObrabProcMarza()
        Return True
    End Function
    Private Sub txtMarza_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMarza.Validated
        ' Leaving txtMarza runs the same margin processing as txtPloviMarza_Izlez.
        ObrabProcMarza()
    End Sub


End Class
