' Handles the Validated events of the document header fields. Each handler copies the edited value
' into MojDokr and then reacts to it. A new document type is checked against the form mode
' (bTipMaska) and rearranges labels and visibility. A new number can load items through a stored
' procedure and price them through MatStavki. A new receiving unit or customer checks privileges,
' fills related fields and shows saldo or guarantee information. Some handlers call others
' directly with Nothing arguments to reuse their logic, and the bBese* fields hold earlier values
' so a handler can tell whether something changed. ZemiOdMagStavr reads MojDokr.Sifra_dok, so the
' type must be validated before the number loads items.
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports WTrgP.Konverzija
Imports WTrgP.ErrNumbers
Imports WTrgP.OpstiSifUtil
Imports WTrgP.Greski
Imports WTrgP.PodigniOpcii
Imports WTrgP.TipDBroj
Imports WTrgP.OnVnesManuelnoKomint
Imports WTrgP.OpstaDokrOnVnes
Imports WTrgP.CircRegUtil
Imports WTrgP.Sifrarnici.ViewList
Imports WTrgP.ClassSerAuto
Imports System.IO ' File, FileInfo, FileMode 
Imports WTrgP.modPrv
Imports WTrgP.Korisnik
Imports CrystalDecisions.CrystalReports.Engine
Imports WTrgP.Oformuvanje
Imports WTrgP.CenNaDenPotpolniUsl
Imports WTrgP.NabKalk
Partial Public Class MaskDokr : Inherits WTrgP.MaskOpst

    '-------------------------------------------------------------------------------
    Private Sub txtSifra_dok_Validated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtSifra_dok.Validated
        ' The text is captured first because the checks below may clear the box.
        Dim wSifra_dok As String = txtSifra_dok.Text

        ' In IzlFriFix mode the type must appear in acTipdPrevzDozv, and in FixDrgFri mode it must
        ' not. For example, a code found at index 2 is accepted for IzlFriFix but rejected for
        ' FixDrgFri. The check runs only when TipdPrevzDozvIma is true.
        If bTipMaska = TipoviMaskaDokr.IzlFriFix OrElse bTipMaska = TipoviMaskaDokr.FixDrgFri Then
            If TipdPrevzDozvIma Then
                Dim i As Integer = Array.IndexOf(acTipdPrevzDozv, wSifra_dok)
                If (i < 0 AndAlso
                    bTipMaska = TipoviMaskaDokr.IzlFriFix) OrElse
                   (i >= 0 AndAlso
                    bTipMaska = TipoviMaskaDokr.FixDrgFri) Then
                    Msg.Por("neddok") ' ("Tip dokument .. ne e dozvolen za fakturi od ov objekt")
                    ' On this rejection MojDokr.Sifra_dok keeps its previous value, because the
                    ' assignment below is skipped.
                    txtSifra_dok.Text = ""
                    Exit Sub
                End If
            End If
        End If

        ' The type is assigned here, before the checks below, which read Sifra_Za and VlIzl from
        ' MojDokr rather than from the text box.
        MojDokr.Sifra_dok = wSifra_dok

        ' In both invoice modes Sifra_Za "1" passes, and "3" passes only in FixDrgFri. Any other
        ' code, such as "2", is rejected with a mode-specific message.
        If bTipMaska = TipoviMaskaDokr.IzlFriFix OrElse bTipMaska = TipoviMaskaDokr.FixDrgFri Then
            ' DALI OVA E DOZVOLENO ZA FAKTURA vo ovoj objekt
            If MojDokr.Sifra_Za <> "1" AndAlso
               (MojDokr.Sifra_Za <> "3" OrElse
                bTipMaska <> TipoviMaskaDokr.FixDrgFri) Then
                If bTipMaska = TipoviMaskaDokr.IzlFriFix Then
                    Msg.Por("dozvizldok") ' ("Tip dokument .. ne e dozvolen za fakturi od ov objekt")
                Else
                    Msg.Por("dozvizlkuppren")
                End If
                txtSifra_dok.Text = ""
                ' Unlike the first check, this one also clears the type already stored in MojDokr.
                MojDokr.Sifra_dok = ""
                Exit Sub
            End If
        ElseIf bTipMaska = TipoviMaskaDokr.VlzFri Then
            ' DALI OVA E DOZVOLENO ZA VLEZEN DOKUMENT vo ovoj objekt
            If MojDokr.Sifra_Za <> "2" Then
                Msg.Por("dozvldok")
                txtSifra_dok.Text = ""
                MojDokr.Sifra_dok = ""
                Exit Sub
            End If
        End If

        ' ------------------------------------------------------------------
        If MojDokr.VlIzl = "V" Then
            ' Label texts get a leading space. SkrijPrikPolinja may overwrite lblIdentif_br again
            ' below.
            lblSifra_kup.Text = " " & resTek.GetStrRob("mp-Sifra_dob")
            lblIdentif_br.Text = " " & resTek.GetStrRob("mp-Identif_br")
        Else
            lblSifra_kup.Text = " " & resTek.GetStrRob("mp-Sifra_kup")
            lblIdentif_br.Text = " " & resTek.GetStrRob("m-opis")
        End If

        ' A non-empty FixOrgPrima forces "K" whatever Sifra_Za is. Otherwise "3" selects "P" and
        ' every other code selects "K".
        If MojDokr.FixOrgPrima <> "" Then
            Call KomintIliPrima("K")
        Else
            If MojDokr.Sifra_Za = "3" Then
                Call KomintIliPrima("P")
            Else
                Call KomintIliPrima("K")
            End If
        End If
        ' Field hiding depends only on Sifra_Za, and runs only when SamoPotrPolinja is "P".
        If TekParam.SamoPotrPolinja = "P" Then Call SkrijPrikPolinja(MojDokr.Sifra_Za)

        StTipDok = txtSifra_dok.Text
        ' The saldo and dispatch-note controls share screen space, and BringToFront picks which
        ' pair is visible. The dispatch note wins only for Sifra_Za "2" with VlIzl "V".
        If bDaliPrikIspratSaldo = "D" AndAlso (bPrikSaldoVednas = "D" OrElse bPrikSaldoVednas = "G" OrElse bPrikSaldoVednas = "K" OrElse bPrikSaldoVednas = "O") Then
            If MojDokr.Sifra_Za = "2" AndAlso MojDokr.VlIzl = "V" Then ' ispratnica od dob 
                txtIspratnica.BringToFront()
                lblIspratnica.BringToFront()
            Else
                lbltxtSaldo.BringToFront()
                lblSaldo.BringToFront()
            End If
        End If

        Call VidliviKlient()

        ' When bTipDMas is empty the visibility of these controls is left untouched.
        If bTipDMas <> "" Then
            Dim vTipDMas As String = bTipDMas
            ' Split does not trim, so a list like "A, B" yields " B", which will not match type
            ' "B".
            Dim acTipDMas() As String = vTipDMas.Split(",")

            If Array.IndexOf(acTipDMas, MojDokr.Sifra_dok) >= 0 Then
                txtSifMas.Visible = True
                lblSifMas.Visible = True
                lblImeMas.Visible = True
            Else
                txtSifMas.Visible = False
                lblSifMas.Visible = False
                lblImeMas.Visible = False
            End If
        End If
    End Sub ' txtSifra_dok_Validated
    '-------------------------------------------------------------------------------
    Private Sub SkrijPrikPolinja(ByVal wSifZa As String)
        ' Code "2" uses the mp-Identif_br text and every other code uses m-opis.
        Dim vBasic As String
        If wSifZa = "2" Then
            vBasic = "mp-Identif_br"
        Else
            vBasic = "m-opis"
        End If
        DodeliText(lblIdentif_br, vBasic)

        ' Nivo, Pat and Kto fields are always hidden here. Uces and Kasa stay visible only when
        ' the code is neither "3" nor "2".
        lblNivo.Visible = False : txtNivo.Visible = False : lblImeNivo.Visible = False

        Dim wVidlivo As Boolean = (wSifZa <> "3" AndAlso wSifZa <> "2")
        lblUces.Visible = wVidlivo : txtUces.Visible = wVidlivo
        lblKasa.Visible = wVidlivo : txtKasa.Visible = wVidlivo

        lblSifra_Pat.Visible = False : txtSifra_Pat.Visible = False : lblImePat.Visible = False

        lblKto.Visible = False : txtKto.Visible = False : lblImeKto.Visible = False
    End Sub ' SkrijPrikPolinja
    '-------------------------------------------------------------------------------
    Private Sub txtBroj_dok_Validated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtBroj_dok.Validated
        ' A negative number clears the box. Numbers above 999999, i.e. seven digits or more such
        ' as 1234567, are kept only when parameter dozv_brdok_7 is "D".
        Dim i As Integer = Konv.TxtVoInt(txtBroj_dok.Text)
        If i < 0 Then txtBroj_dok.Text = ""
        If i > 999999 Then
            If TekParam.ZemiStr("dozv_brdok_7") <> "D" Then
                Msg.Por("nedozvbr") ' Ne moze shto vneseno
                txtBroj_dok.Text = ""
            End If
        End If

        ' Writing through MojDokr.Broj_dok and reading it back makes the box show the value in the
        ' form the property stores.
        MojDokr.Broj_dok = txtBroj_dok.Text
        txtBroj_dok.Text = MojDokr.Broj_dok

        ' The order matters: price columns first, then items loaded from stock, then a take-over
        ' from another document when PrevzOdSifDok is set.
        Call PredvCeniVidi(True)
        Call ZemiOdMagStavr()
        If MojDokr.PrevzOdSifDok <> "" Then
            Call cmdPrevz_Click(Nothing, Nothing)
        End If
    End Sub ' txtBroj_dok_Validated

    Private Sub ZemiOdMagStavr()
        ' Loading happens only for a document loaded from the database whose type is listed in
        ' acMagStTipd and whose item grid has no article yet. Items already entered are therefore
        ' never overwritten.
        If MojDokr.SostObj <> SostDataObj.DefiniranOdBaza OrElse
           Not MagStTipdIma OrElse Array.IndexOf(acMagStTipd, MojDokr.Sifra_dok) < 0 OrElse
           MatStavki.ImaBaremEdenArtikl() Then Exit Sub
        Dim READER As SqlDataReader

        ' go povleku preku proc
        Dim cmd As New SqlCommand : Dim Stavki() As Stavr : Dim Kolic As Decimal
        ' iKraj is the last filled index. The array starts with 51 slots (0 to 50) and grows by
        ' 50, so the 52nd row enlarges it to 101 slots.
        Dim iKraj As Integer = -1 : Dim iDim As Integer = 50
        ReDim Stavki(iDim)

        Dim Sifra_Art As String
        Try
            With cmd
                .Connection = cn : .CommandType = CommandType.StoredProcedure : .CommandText = "sp_DajZbStavOdMagStavr"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@DokrID", MojDokr.DokrID))
                READER = .ExecuteReader()
            End With
            With READER
                Dim i As Integer
                Do While .Read ' se vcituva i pusta
                    ' Only the absolute quantity is kept, so any sign on the returned rows is
                    ' dropped.
                    Kolic = Math.Abs(Convert.ToDecimal(.Item("Kolic")))
                    Sifra_Art = Convert.ToString(.Item("Sifra_Art"))

                    iKraj = iKraj + 1
                    If iKraj > iDim Then
                        iDim = iDim + 50
                        ReDim Preserve Stavki(iDim)
                    End If
                    i = iKraj
                    With Stavki(i)
                        .STSifra_Art = Sifra_Art
                        .STKolic = Kolic
                    End With ' Stavki(i)
                Loop
                .Close()
            End With

            ' This trims the array to the rows read. With no rows iKraj stays -1, and the array
            ' becomes empty.
            ReDim Preserve Stavki(iKraj)
            MatStavki.SitePodatMatStavki(Stavki)
            MojDokr.Stavki = Stavki

            ' Each flag is "D" unless its checkbox is unchecked. Both are passed to the pricing
            ' and totals calls below.
            Dim wBezDanok As String = "D"
            Dim wMagBezDanok As String = "D"
            If Not chkSoDanok.Checked Then wBezDanok = "N"
            If Not chkMagSoDanok.Checked Then wMagBezDanok = "N"

            ' Planned prices apply only to Sifra_Za "2" with VleciPlanskaC "D". Otherwise an
            ' optional special discount is applied, then at most one of three price sources in the
            ' order shown.
            If MojDokr.VleciPlanskaC = "D" AndAlso MojDokr.Sifra_Za = "2" Then
                Call MatStavki.StaviPlanskiCeni(wBezDanok, wMagBezDanok)
            Else
                If MojDokr.Sifra_Za = "3" AndAlso
                            MojDokr.PrimaSpecPopust > 0 AndAlso
                            GledajPopustMar = "D" Then
                    Call MatStavki.SrediSpecCeni(MojDokr.PrimaSpecPopust)
                End If
                If MatStavki.PredvidenaCena > 0 OrElse MatStavki.PredvidenaCenaM > 0 Then
                    Call MatStavki.SrediPredvCeni()
                ElseIf MojDokr.Sifra_Za = "3" AndAlso MaskDokrStavki.TrebaPredlSpecDok(MojDokr) Then
                    Call MatStavki.SrediFixCeniTX("", False)
                ElseIf MojDokr.Sifra_Za = "3" AndAlso TekParam.PrevzFixcMal > 0 Then
                    Call MatStavki.StaviFixCenOdKata(TekParam.PrevzFixcMal)
                    ' After prices are taken from the catalogue, both tax checkboxes are set to
                    ' checked.
                    chkSoDanok.Checked = True : chkMagSoDanok.Checked = True
                End If
            End If

            ' The grid is rewound to its first item, then items are copied back into MojDokr and
            ' totals are recomputed with the tax flags.
            MatStavki.StavkiOdPocetok()

            Call MatStavki.ZemiStavkiOdObj(MojDokr)
            MojDokr.NajdiSmestiZbirovi(wBezDanok, wMagBezDanok, "")

            ' Takes a snapshot of Toc200 as it stands after the totals.
            MojDokr.BeseToc200 = MojDokr.Toc200

            ' za povekejke moze da go menuva kontoto, no treba za nekoi tipdoki da se zema dodadeno
            If txtKto.Text.Trim = "" Then
                txtKto.Text = BazaTipDok.PrvoKonto(MojDokr.Sifra_dok)
                MojDokr.Kto = txtKto.Text
            End If

            ' Fixed prices are applied again only when ForsBTekC is "D" and a fixed-price option
            ' above zero is active.
            If TekParam.ForsBTekC = "D" Then
                If TekOpcijaFixCena > 0 Then
                    Call FiksniCeniResi(TekOpcijaFixCena)
                End If
            End If

            ActiveControl = txtDatum_dok

        Catch ex As Exception
            ' Any failure during loading is shown to the user. If ExecuteReader itself threw, READER is
            ' Nothing and the inner Try absorbs the failed Close.
            Try
                READER.Close()
            Catch ex2 As Exception
            End Try
            System.Windows.Forms.MessageBox.Show(ex.Message)
        End Try
    End Sub ' ZemiOdMagStavr

    Private Sub txtSifra_Prim_Validated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtSifra_prim.Validated
        ' True marks a call coming from the user's own edit of the field.
        Call CistoIzlezOdPrima(True)
    End Sub ' txtSifra_Prim_Validated

    Private Sub CistoIzlezOdPrima(ByVal OdValidiranje As Boolean)
        Dim wSifra_Prim As String = txtSifra_prim.Text.Trim
        ' When OgraniciSamoNaOrgedVns is set, only that unit code is accepted unless
        ' DozvPrimaSiteOrg is "D". A refusal cancels the action and stops.
        If OgraniciSamoNaOrgedVns <> "" AndAlso wSifra_Prim <> OgraniciSamoNaOrgedVns AndAlso _
                                                    TekParam.DozvPrimaSiteOrg <> "D" Then
            Korisnik.NemaPriv() ' "Nemate dozvola za primanje od ovaa organizaciona ed"
            Call Ponisti_Akc(True)
            Exit Sub
        End If
        ' komint da se bara preku primanje
        If OdValidiranje AndAlso KomPredlOdOrg = "D" AndAlso KomintIPrima = "D" AndAlso MojDokr.Kom_i_Prim_Tipd = "D" Then
            Dim UnvKomObjPrima As New BazaOrgEd : Dim Gr_Prima As Greski
            If UnvKomObjPrima.Podigni(wSifra_Prim, POSTOECKI, Gr_Prima) Then
                Dim wSifra_Kup As String = UnvKomObjPrima.Sifra_Kup.Trim
                MojDokr.Sifra_Kup = wSifra_Kup
                txtSifra_kup.Text = wSifra_Kup
                lblImeKup.Text = UnvKomObj.KomDajIme(wSifra_Kup)
                txtSifra_kup.ReadOnly = True
                Call ZemiListaObjIDrugo(txtSifra_kup.Text, "", True, "D", Nothing)
            End If
        End If

        With MojDokr
            .Sifra_prim = wSifra_Prim
            Call PredvCeniVidi(True)
            Dim wSostUpRec As SostDataObj = SostDataObj.DefiniranNov

            ' For a document loaded from the database whose unit changed, the old unit
            ' (bBeseSifraPrim) is checked as an existing record first, and then the new unit is
            ' checked as a new one. For example, moving from "10" to "20" checks "10" with
            ' DefiniranOdBaza and "20" with DefiniranNov.
            If .SostObj = SostDataObj.DefiniranOdBaza Then
                wSostUpRec = SostDataObj.DefiniranOdBaza
                If bBeseSifraPrim <> "" AndAlso .Sifra_prim <> bBeseSifraPrim Then
                    If Not TekKorisnik.ProvDozvOrgTip(.Sifra_oe, .Sifra_dok, bBeseSifraPrim, wSostUpRec, True, "") Then
                        Korisnik.NemaPriv() ' "Nemate dozvola za prom na odredeni tip dokument od odredena organizaciona edinica"
                        Call Ponisti_Akc(True)
                        Exit Sub
                    End If
                    wSostUpRec = SostDataObj.DefiniranNov
                End If
            End If

            ' A refusal here cancels the action but does not exit, so the block below still runs.
            If Not TekKorisnik.ProvDozvOrgTip(.Sifra_oe, .Sifra_dok, .Sifra_prim, wSostUpRec, False, "") Then
                Korisnik.NemaPriv() ' "Nemate dozvola za prom na odredeni tip dokument od odredena organizaciona edinica"
                Call Ponisti_Akc(True)
            End If
        End With

        ' Ako treba del_org pat da se zel kako sif_prim pat
        If TekParam.KojaFirma = "SOLROZO" AndAlso
            MojDokr.Sifra_Za = "3" AndAlso MojDokr.SostObj = SostDataObj.DefiniranNov Then
            txtSifra_Pat.Text = wSifra_Prim
            Call txtSifra_pat_Validated(Nothing, Nothing)
        End If
    End Sub ' CistoIzlezOdPrima

    Private Sub txtSifra_kup_Validated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtSifra_kup.Validated
        ' A read-only box with a value, for example one filled from the receiving unit, moves
        ' focus ahead to txtSpremil or to the article code, depending on SifAvtoDel.
        If txtSifra_kup.ReadOnly AndAlso Trim(txtSifra_kup.Text) <> "" Then
            If TekParam.SifAvtoDel = "D" Then
                ActiveControl = txtSpremil
            Else
                ActiveControl = MatStavki.txtSifraArt
            End If
        End If

        ' FixOrgPrima forces the receiving unit and reruns its logic with False. That skips
        ' deriving the customer back from the unit.
        If MojDokr.FixOrgPrima <> "" Then
            txtSifra_prim.Text = MojDokr.FixOrgPrima
            CistoIzlezOdPrima(False)
        End If

        If bTipMaska = TipoviMaskaDokr.NaMalo Then
            MojDokr.PostaviCepnatKogaVekeMoras(True)
        End If

        Dim wBaraj As Boolean

        With MojDokr
            .Sifra_Kup = txtSifra_kup.Text
            Dim wSifra_Kup As String = .Sifra_Kup.Trim
            If wSifra_Kup <> "" Then
                wBaraj = True
                ' When the customer is unchanged, the third argument is False for
                ' ZemiListaObjIDrugo. The fourth argument is "N" when NarPrevzRokUces is "D" and
                ' RealOe is set.
                If wSifra_Kup = bBeseSifraKup Then wBaraj = False 'Ne baraj sopstveniprim/kom
                Dim wPosObj As String
                If NarPrevzRokUces = "D" AndAlso .RealOe <> "" Then
                    Call ZemiListaObjIDrugo(.Sifra_Kup, .Sifra_Obj, wBaraj, "N", wPosObj)
                Else
                    Call ZemiListaObjIDrugo(.Sifra_Kup, .Sifra_Obj, wBaraj, "D", wPosObj)
                End If

                ' This only warns, and the warning is skipped for one special mask when Sifra_oe
                ' is "5".
                If PatnikOrgedFors = "D" Then
                    Dim wSif_pat As String = txtSifra_Pat.Text.Trim
                    If wSif_pat <> "" AndAlso wSif_pat <> .Sifra_oe Then
                        If TekParam.PosebniMaski <> PosebniMaskiMozni.Telnevex OrElse .Sifra_oe <> "5" Then
                            Msg.Kazi("pat-so-org")
                        End If
                    End If
                End If

                ' A wPosObj of "N" or "B" rejects the customer on outgoing documents whose Znak is
                ' zero or positive.
                If (wPosObj = "N" OrElse wPosObj = "B") AndAlso .VlIzl = "I" AndAlso .Znak >= 0 Then
                    Msg.Por("nnedozvispkom")
                    .Sifra_Kup = ""
                    txtSifra_kup.Text = ""
                End If

                Call NapolniOsnUslProd()
                Call NapolniDogBr()

                Call NapolniKasaAkoTreba(txtSifra_kup.Text)
            End If
        End With

        If bPrikSaldoVednas = "D" OrElse bPrikSaldoVednas = "G" OrElse bPrikSaldoVednas = "K" OrElse bPrikSaldoVednas = "O" Then
            If MojDokr.Sifra_Kup <> "" Then
                ' For "O", "K", and "G" without a per-division limit, a zero limit blanks the
                ' saldo label and jumps straight to the guarantee display.
                Dim wSaldoOpom As Boolean = (bPrikSaldoVednas = "G") AndAlso Not SegaImaLimitPoDiv
                If wSaldoOpom OrElse
                   bPrikSaldoVednas = "O" OrElse bPrikSaldoVednas = "K" Then
                    If SegaKomintLimit = 0 Then
                        lbltxtSaldo.Text = ""
                        lbltxtSaldo.BackColor = lblSaldo.BackColor
                        GoTo LblIzlGaran
                    End If
                End If

                Dim BrFakt As Integer
                Dim Saldo, wSaldoVal As Decimal

                ' In mode "K" a limit of 1 to 100 counts open invoices. For example, limit 5 with
                ' 6 open invoices warns. In the other cases the saldo is fetched instead.
                If bPrikSaldoVednas = "K" AndAlso SegaKomintLimit > 0 _
                        AndAlso SegaKomintLimit < 101 Then
                    Call UnvFin.BrOtvFakKup(txtSifra_kup.Text.Trim, BrFakt)
                    If BrFakt >= SegaKomintLimit Then
                        Msg.Por("MnoguOtvFak")
                    End If
                Else
                    If SegaImaLimitPoDiv Then
                        ' With a per-division limit, an extra -1 argument is passed.
                        Call UnvFin.SaldoKup(txtSifra_kup.Text.Trim, False, Saldo, wSaldoVal, -1)
                    Else
                        Call UnvFin.SaldoKup(txtSifra_kup.Text.Trim, False, Saldo, wSaldoVal)
                    End If
                End If

                ' Mode "K" with a limit of 101 or more shows the saldo with its limit, like "G".
                If bPrikSaldoVednas = "G" OrElse (bPrikSaldoVednas = "K" AndAlso SegaKomintLimit >= 101) Then
                    If SegaImaLimitPoDiv Then
                        lbltxtSaldo.Text = "Dosp:" & wSaldoVal.ToString()
                        lbltxtSaldo.BackColor = Color.HotPink
                    Else
                        lbltxtSaldo.Text = Saldo.ToString() &
                                " (L:" & SegaKomintLimit.ToString() & ")"
                        lbltxtSaldo.BackColor = Color.HotPink
                    End If
                ElseIf bPrikSaldoVednas = "O" Then
                    lbltxtSaldo.Text = wSaldoVal.ToString() _
                            & " (L:" & SegaKomintLimit.ToString() & ")"
                    lbltxtSaldo.BackColor = Color.HotPink
                ElseIf bPrikSaldoVednas = "K" Then
                    lbltxtSaldo.Text = BrFakt.ToString() & " otv.fakt (L:" & SegaKomintLimit.ToString() & ")"
                    lbltxtSaldo.BackColor = Color.IndianRed
                Else
                    ' In mode "D" both amounts are shown. The label turns pink when the second
                    ' amount is positive, yellow when only the saldo is positive, and keeps the
                    ' default colour otherwise.
                    lbltxtSaldo.Text = Saldo.ToString() &
                            " (" & wSaldoVal.ToString() & ")"
                    If wSaldoVal > 0 Then
                        lbltxtSaldo.BackColor = Color.HotPink
                    ElseIf Saldo > 0 Then
                        lbltxtSaldo.BackColor = Color.Yellow
                    Else
                        lbltxtSaldo.BackColor = lblSaldo.BackColor
                    End If
                End If
            Else
                lbltxtSaldo.Text = ""
                lbltxtSaldo.BackColor = lblSaldo.BackColor
            End If
' Reached normally or by the jump above. The guarantee is shown only inside the saldo display
' modes.
LblIzlGaran:
            If PrikGarVednas = "D" Then
                If SegaKomintGaranc = "" Then
                    lbltxtGaranc.Text = ""
                    lbltxtGaranc.BackColor = lblGaranc.BackColor
                Else
                    lbltxtGaranc.Text = SegaKomintGaranc
                    lbltxtGaranc.BackColor = Color.HotPink
                End If
            End If
        End If

        ' And evaluates both sides. The local UnvKomObj hides the field of the same name used
        ' elsewhere. A KDrugo1 that differs from the unit code only warns.
        If VrziOrgSoKDrugo1 = "D" And MojDokr.Sifra_Za = "1" Then
            Dim UnvKomObj As New BazaKomint : Dim Greski_KO As Greski
            If UnvKomObj.Podigni(txtSifra_kup.Text, POSTOECKI, Greski_KO) Then
                If UnvKomObj.KDrugo1 <> "" AndAlso UnvKomObj.KDrugo1 <> txtSifra_oe.Text.Trim Then
                    Msg.Por("KupNeOdgSoKdr1")
                End If
            End If
        End If ' VrziSoKDrugo1
    End Sub ' txtSifra_kup_Validated

    Private Sub NapolniKasaAkoTreba(ByVal wSifKup As String)
        ' Applies only to outgoing documents with a negative Znak whose type appears in the comma
        ' list TipDStFSoKasa.
        If SpecFormaPecProc > 0 AndAlso
           TipDStFSoKasa <> "" AndAlso
            MojDokr.VlIzl = "I" AndAlso MojDokr.Znak < 0 Then
            Dim vTipDStFSoKasa As String = TipDStFSoKasa
            Dim acTipDStFSoKasa() As String = vTipDStFSoKasa.Split(",")
            If Array.IndexOf(acTipDStFSoKasa, MojDokr.Sifra_dok) >= 0 Then
                Dim wCena As Decimal = 0
                Dim wTekst As String
                Dim wTekstNadCenata As String
                Dim wPrv As String = UnvKomObj.KomDajKojaCena_i_Aneksi(wSifKup, wTekst, wTekstNadCenata, wCena)
                ' When the customer's price lookup returns text and "2", Kasa is set to
                ' SpecFormaPecProc and its handler runs as if the user typed it.
                If wTekst.Trim <> "" AndAlso wPrv = "2" Then
                    txtKasa.Text = SpecFormaPecProc.ToString()
                    Call txtKasa_Validated(Nothing, Nothing)
                End If
            End If
        End If
    End Sub ' NapolniKasaAkoTreba

    Private Sub lstObj_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstObj.Enter
        ' Remembers the object before editing, so Validated can tell whether it changed.
        bBeseSifraObj = MojDokr.Sifra_Obj
    End Sub ' lstObj_Enter

    Private Sub lstObj_Validated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstObj.Validated
        ' With ZabrObjNula "D", a customer entered and the list visible, an object that converts
        ' to 0 is refused. The selection is cleared and focus returns to the list.
        If txtSifra_kup.Text.Trim <> "" AndAlso lstObj.Visible = True AndAlso
          ZabrObjNula = "D" AndAlso Konv.TxtVoInt(lstObj.SelektiranaSifra) = 0 Then
            Msg.Por("ZabrObjektNula") ' ("Zabraneto e da vnesete vo objekt 0.")
            lstObj.OdberiZapis("", False)
            lstObj.Focus()
            Exit Sub
        End If
        MojDokr.Sifra_Obj = lstObj.SelektiranaSifra

        If KomercOdKom = "D" AndAlso MojDokr.Sifra_Za = "1" Then
            Dim wPosObj As String
            ' wPosObj is computed here with the same condition as the object-list call in the
            ' customer handler.
            If NarPrevzRokUces = "D" AndAlso MojDokr.RealOe <> "" Then
                wPosObj = "N"
            Else
                wPosObj = "D"
            End If
            If wPosObj <> "N" Then
                ' The salesperson is refilled only for new documents or when the object changed.
                ' If the object has none, the customer's own value is used.
                If MojDokr.SostObj = SostDataObj.DefiniranNov OrElse
                   MojDokr.Sifra_Obj <> bBeseSifraObj Then
                    Dim vUnvKObj As New BazaKObj : Dim Gr_Kob As Greski
                    If vUnvKObj.Podigni(MojDokr.Sifra_Kup, MojDokr.Sifra_Obj, POSTOECKI, Gr_Kob) Then
                        Dim wSif_pat As String = vUnvKObj.Sifra_Pat.Trim
                        If wSif_pat = "" Then
                            ' dokolku nema vo pomosnata od nomeklaturata, naprai read
                            Dim UnvKomObjPat As New BazaKomint
                            If UnvKomObjPat.Podigni(MojDokr.Sifra_Kup, POSTOECKI, Gr_Kob) Then
                                wSif_pat = UnvKomObjPat.Sifra_pat.Trim
                            End If
                        End If

                        ' Uses the same special-mask exception as the customer handler.
                        If TekParam.PosebniMaski <> PosebniMaskiMozni.Telnevex OrElse MojDokr.Sifra_oe <> "5" Then
                            'AK VO OBJEKTOT IMA SIFPAT POLNI OVAA SO NEA
                            txtSifra_Pat.Text = wSif_pat
                            Call txtSifra_pat_Validated(Nothing, Nothing)
                        End If
                    End If
                End If
            End If
        End If
    End Sub ' lstObj_Validated

    Private Sub txtSifra_pat_Validated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtSifra_Pat.Validated
        ' These text handlers only copy the text into MojDokr. For SlobTekstUsl, MatStavki stores
        ' the text itself.
        MojDokr.Sifra_Pat = txtSifra_Pat.Text
    End Sub ' txtSifra_pat_Validated

    Private Sub SlobTekst_Validated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SlobTekst.Validated
        MojDokr.TekstPosle = SlobTekst.Text
    End Sub ' SlobTekst_Validated

    Private Sub SlobTekstG_Validated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SlobTekstG.Validated
        MojDokr.TekstPred = SlobTekstG.Text
    End Sub ' SlobTekstG_Validated

    Private Sub SlobTekstUsl_Validated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SlobTekstUsl.Validated
        MatStavki.SlobTekstSmesti()
    End Sub ' SlobTekstUsl_Validated

End Class ' MaskDokr
