' Copies the document header's control values into MojDokr, one Validated handler per field; some
' handlers also recompute dependent values, or ask the user before changing every line in
' MatStavki. One numbering of options links the price parts: 1 to CeniFixKolku select btnCena1 to
' btnCena3, and CeniFixKolku+1 to +4 select btnCena0, btnSpeCena, btnKatNabCena and btnFakturna.
' OdrTekOpcijaCena reads that numbering from the buttons, PostaviVoMatstavki writes it back, and
' NajdiFixOpc builds it from a leading digit. PredvCeniVidi checks through MozeVoOvojObj that the
' entered sifra_oe, sifra_dok and sifra_prim may be used here, looks up preset options for them,
' and calls Ponisti_Akc when a check fails. Several Enter handlers save the old value in a bBese
' field so that the matching Validated handler can compare against it or restore it.
Partial Public Class MaskDokr
    Inherits WTrgP.MaskOpst

    ''' <summary>
    ''' Turns the first character of a code into an option number, leaving digits other than 0, 7, 8
    ''' and 9 as they are. With CeniFixKolku = 3, "7" gives 5 (btnSpeCena), "0" gives 4 (btnCena0),
    ''' "8" gives 6, "9" gives 7, and "2" stays 2. Callers check for an empty string first, because
    ''' Substring(0, 1) throws on one.
    ''' </summary>
    Private Function NajdiFixOpc(ByVal wKoiCeni As String) As Integer
        Dim i As Integer = Konv.TxtVoInt(wKoiCeni.Substring(0, 1))
        If i = 7 Then
            i = TekParam.CeniFixKolku + 2
        ElseIf i = 0 Then
            i = TekParam.CeniFixKolku + 1
        ElseIf i = 8 Then
            i = TekParam.CeniFixKolku + 3
        ElseIf i = 9 Then
            i = TekParam.CeniFixKolku + 4
        End If
        Return i
    End Function

    ''' <summary>
    ''' Returns True without any lookup when ImeOvojObj is blank, or when the codes needed for the
    ''' lookup are not filled in yet; sifra_prim is needed only when Sifra_Za is "3".
    ''' </summary>
    Private Function MozeVoOvojObj() As Boolean
        If TekParam.ImeOvojObj.Trim = "" Then Return True

        Dim KlucObj As SrvKonfObj.NasKonfDokObj
        Dim MozeTuka As Boolean = True

        If txtSifra_oe.Text.Trim = "" OrElse txtSifra_dok.Text.Trim = "" Then Return MozeTuka
        If MojDokr.Sifra_Za = "3" AndAlso txtSifra_prim.Text.Trim = "" Then Return MozeTuka

        ' The combination is allowed only if NajdiOdKonfObj finds it and the found Izvor is
        ' non-blank and equal to ImeOvojObj; any other outcome ends as False.
        MozeTuka = WTrgP.SrvKonfObj.NajdiOdKonfObj("DOKR", Konv.TxtVoInt(txtSifra_oe.Text), Konv.TxtVoInt(txtSifra_dok.Text), Konv.TxtVoInt(txtSifra_prim.Text), KlucObj)
        If MozeTuka Then
            If KlucObj.Izvor.Trim = "" Then
                MozeTuka = False
            Else
                If KlucObj.Izvor <> TekParam.ImeOvojObj Then
                    MozeTuka = False
                End If
            End If
        End If
        ' On refusal the user is told, pending window messages are processed, and the current
        ' action is undone through PostaviCepnatKogaVekeMoras and Ponisti_Akc before False is
        ' returned.
        If Not MozeTuka Then
            Msg.Kazi("nedozv-ovoj-obj")
            System.Windows.Forms.Application.DoEvents()
            MojDokr.PostaviCepnatKogaVekeMoras(False)
            Ponisti_Akc(True)
        End If

        Return MozeTuka
    End Function

    Private Sub PredvCeniVidi(ByVal VidiChk As Boolean)
        ' The combination check comes first, so a refused combination never reaches the preset
        ' lookup.
        If Not MozeVoOvojObj() Then Return

        Dim ImaIMoze As String
        Dim TrebaVidGolCenaStr As String
        Dim TrebaVidGolMagCenaStr As String
        Dim bKonfICeni As String

        bKonfICeni = TekParam.KonfICeni

        ImaIMoze = ""
        TrebaVidGolCenaStr = ""
        TrebaVidGolMagCenaStr = ""

        Dim KombDozvTdokTart As Boolean = False

        ' -1 means no preset was looked up. 0 means the lookup ran but gave no usable option. A
        ' positive value is an option number, which MatStavki receives as is.
        Dim TrebaVidGolCena As Integer = -1
        Dim TrebaVidGolMagCena As Integer = -1

        Dim OVidDokPrivDefRacPrvFise As String = ""
        Dim OVidDokPrivDefRazVol As String = ""

        If bKonfICeni = "D" OrElse bKonfICeni = "C" OrElse bKonfICeni = "K" Then
            If txtSifra_oe.Text.Trim <> "" AndAlso txtSifra_dok.Text.Trim <> "" Then
                If MojDokr.Sifra_Za <> "3" OrElse txtSifra_prim.Text.Trim <> "" Then
                    If UnvMater.DajKoiCeniIMoze(txtSifra_dok.Text, txtSifra_oe.Text, txtSifra_prim.Text, TrebaVidGolCenaStr, TrebaVidGolMagCenaStr, ImaIMoze, OVidDokPrivDefRacPrvFise, OVidDokPrivDefRazVol) Then
                        ' A "N" from the lookup is raised to "D" for documents whose VlIzl is "I",
                        ' but only when the parameter and the user's DozvoliDokCenaIzlez privilege
                        ' both allow it.
                        If OVidDokPrivDefRacPrvFise = "N" AndAlso MojDokr.VlIzl = "I" AndAlso TekParam.PrivDozvoliDokCenaIzlez = "D" AndAlso modPrv.TekKorisnik.ProvPrivKonceptDefNe(Korisnik.PrivKoncept.DozvoliDokCenaIzlez) = "D" Then
                            OVidDokPrivDefRacPrvFise = "D"
                        End If
                        TrebaVidGolCena = 0
                        TrebaVidGolMagCena = 0
                        If TrebaVidGolCenaStr <> "" Then
                            If bKonfICeni = "D" OrElse bKonfICeni = "C" Then
                                Dim TekOpcija As Integer
                                TekOpcija = NajdiFixOpc(TrebaVidGolCenaStr)
                                ' Only option numbers 1 to CeniFixKolku+4 are accepted. Only the
                                ' first preset also moves the radio buttons at once; the second is
                                ' just passed on below.
                                If TekOpcija > 0 AndAlso TekOpcija <= (TekParam.CeniFixKolku + 4) Then
                                    PostaviVoMatstavki(TekOpcija, False)
                                    TrebaVidGolCena = TekOpcija
                                End If
                            End If
                        End If
                        If TrebaVidGolMagCenaStr <> "" Then
                            If bKonfICeni = "D" OrElse bKonfICeni = "C" Then
                                Dim TekOpcija As Integer
                                TekOpcija = NajdiFixOpc(TrebaVidGolMagCenaStr)
                                If TekOpcija > 0 AndAlso TekOpcija <= (TekParam.CeniFixKolku + 4) Then
                                    TrebaVidGolMagCena = TekOpcija
                                End If
                            End If
                        End If
                        ' A "N" here does not stop the values from reaching MatStavki; the refusal
                        ' message and the cancel come only after PredvideniCeniStavi.
                        If ImaIMoze = "N" Then KombDozvTdokTart = True
                    End If
                End If
            End If
        End If

        ' In mode "K" the lookup still runs and still supplies the two OVidDokPriv flags, but both
        ' option numbers are forced back to -1.
        If bKonfICeni = "K" Then
            TrebaVidGolCena = -1
            TrebaVidGolMagCena = -1
        Else
            If VidiChk Then
                ' ChkSporedC and ChkSporedMagC run only for a new document and only when the
                ' caller asks for it through VidiChk.
                If MojDokr.SostObj = SostDataObj.DefiniranNov Then
                    ChkSporedC(TrebaVidGolCena)
                    ChkSporedMagC(TrebaVidGolMagCena)
                End If
            End If
        End If

        MatStavki.PredvideniCeniStavi(TrebaVidGolCena, TrebaVidGolMagCena, OVidDokPrivDefRacPrvFise, OVidDokPrivDefRazVol)

        If KombDozvTdokTart Then
            System.Windows.Forms.Application.DoEvents()
            Msg.Por("nedkomb")
            MojDokr.PostaviCepnatKogaVekeMoras(False)
            Ponisti_Akc(True)
        End If

    End Sub

    Private Sub txtIdentif_br_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIdentif_br.Validated
        MojDokr.Identif_Br = txtIdentif_br.Text

        ' The number check runs only for a new document with Sifra_Za "2", a DaliAnalKto other
        ' than "N", a non-blank number, and ProvBrojDokVoPriem set to "D".
        If ProvBrojDokVoPriem = "D" AndAlso MojDokr.SostObj = SostDataObj.DefiniranNov AndAlso MojDokr.Sifra_Za = "2" AndAlso MojDokr.DaliAnalKto <> "N" AndAlso txtIdentif_br.Text.Trim <> "" Then
            UnvPreglBrDok.ProveriBrojDok("M", txtIdentif_br.Text, "", "", "")
        End If

        ' The user is asked for an option only when neither preset in MatStavki is set (both
        ' negative, such as the -1 that PredvCeniVidi passes when no preset was found) and the
        ' form type is not IzlFriFix.
        If bTipMaska <> TipoviMaskaDokr.IzlFriFix AndAlso MatStavki.PredvidenaCena < 0 AndAlso MatStavki.PredvidenaCenaM < 0 Then
            PrasajFixniCeni()
        End If

        If bSkokniIsprArtikli = "D" AndAlso MojDokr.VlIzl = "I" Then
            Me.ActiveControl = MatStavki.txtSifraArt
        End If

    End Sub

    Public Sub PrasajFixniCeni()

        ' Each guard leaves the current buttons untouched. Documents with a Sifra_Za other than
        ' "1" or "3" get the dialog only when FixniCeniVlez is "D".
        If FraMarza = "D" AndAlso MojDokr.Sifra_Za = "1" Then Exit Sub
        If UslCeniFixIma Then Exit Sub
        If ZabrFixniCeni = "D" Then Exit Sub
        If TekParam.CeniFixKolku <= 0 Then Exit Sub
        If MojDokr.Sifra_Za <> "1" AndAlso MojDokr.Sifra_Za <> "3" AndAlso FixniCeniVlez <> "D" Then Exit Sub

        Dim Niza() As String
        Dim PocetnaOpcija As Integer

        Dim TekOpcija As Integer = 0
        ' TekOpcija stays 0 when no button is checked, because OdrTekOpcijaCena assigns it only on
        ' a match. For Sifra_Za "3", a positive CenaPriPren takes the place of whatever the
        ' buttons show.
        OdrTekOpcijaCena(TekOpcija)
        If MojDokr.Sifra_Za = "3" AndAlso TekParam.CenaPriPren > 0 Then TekOpcija = TekParam.CenaPriPren

        ' The starting option is kept so that, later, the apply-to-all prompt appears only for a
        ' real change.
        PocetnaOpcija = TekOpcija

        ' The titles are ordered numbered options first, then CenaNaslov0, the special entry, the
        ' FixImeNabcKata entry and the invoice entry. Counted from 1, this matches the numbering
        ' CeniFixKolku+1 to +4 used by OdrTekOpcijaCena. With CeniFixKolku = 2 the list is
        ' CenaNaslov1, CenaNaslov2, CenaNaslov0, special, which is 1, 2, 3 and 4.
        If TekParam.CeniFixKolku = 3 Then
            Niza = New String() {TekParam.CenaNaslov1, TekParam.CenaNaslov2, TekParam.CenaNaslov3, TekParam.CenaNaslov0}
        ElseIf TekParam.CeniFixKolku = 2 Then
            Niza = New String() {TekParam.CenaNaslov1, TekParam.CenaNaslov2, TekParam.CenaNaslov0}
        ElseIf TekParam.CeniFixKolku = 1 Then
            Niza = New String() {TekParam.CenaNaslov1, TekParam.CenaNaslov0}
        Else
            Niza = New String() {TekParam.CenaNaslov0}
        End If

        ReDim Preserve Niza(UBound(Niza) + 1)
        ' A blank CenaNaslovSpe is replaced with the fixed title "Spec.", so the special entry is
        ' always present.
        If TekParam.CenaNaslovSpe.Trim = "" Then
            Niza(UBound(Niza)) = "Spec."
        Else
            Niza(UBound(Niza)) = TekParam.CenaNaslovSpe
        End If

        ' Without the NabavniCeni privilege the two buttons for options CeniFixKolku+1 and +3 are
        ' disabled; the loop below also rejects those same numbers when they are picked in the
        ' dialog.
        If modPrv.TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" Then
            MatStavki.btnCena0.Enabled = False
            MatStavki.btnKatNabCena.Enabled = False
        End If
        If NabCenaSifrovnik <> "N" Then
            ReDim Preserve Niza(UBound(Niza) + 1)
            Niza(UBound(Niza)) = MaskDokrStavki.FixImeNabcKata
        End If

        ' The invoice entry depends on NabCenaSifrovnik as well, so the list never has an entry at
        ' CeniFixKolku+4 without one at +3.
        If NabCenaSifrovnik <> "N" AndAlso TekParam.FakturnaSifrovnik = "D" Then
            ReDim Preserve Niza(UBound(Niza) + 1)
            Niza(UBound(Niza)) = ImeCenaFakturna
        End If

        Dim Povtoril As Boolean = True
        ' Povtoril is set only when option CeniFixKolku+1 or +3 is chosen without the NabavniCeni
        ' privilege. The GoTo then skips applying that choice and the dialog is shown again. If
        ' the dialog returns False, the loop ends and nothing changes.
        Do While Povtoril
            Povtoril = False

            If Izbor.OpciiGrp("koi-fix-ceni", Niza, TekOpcija) Then
                If (TekOpcija = TekParam.CeniFixKolku + 1 OrElse TekOpcija = TekParam.CeniFixKolku + 3) AndAlso modPrv.TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" Then
                    Povtoril = True
                    Korisnik.NemaPriv()
                    GoTo PovtoriKolbas
                End If
                PostaviVoMatstavki(TekOpcija, False)

                ' For a new document the chosen option also goes through ChkSporedC, as in
                ' PredvCeniVidi.
                If MojDokr.SostObj = SostDataObj.DefiniranNov Then ChkSporedC(TekOpcija)

                If MojDokr.Sifra_Za = "1" OrElse FixniCeniVlez = "D" Then TekOpcijaFixCena = TekOpcija
                ' The special option (CeniFixKolku+2) offers the prompt even when it was already
                ' selected. Lines change only if the document has at least one item and the user
                ' answers yes; the default answer is No.
                If TekOpcija <> PocetnaOpcija OrElse TekOpcija = TekParam.CeniFixKolku + 2 Then
                    If MojDokr.Sifra_Za = "1" OrElse FixniCeniVlez = "D" Then
                        If MatStavki.ImaBaremEdenArtikl Then
                            If Msg.Norrelor("cena-na-site", DaNe.Ne) Then
                                MatStavki.PostaviCena(TekOpcija)
                            End If
                        End If
                    End If
                End If
PovtoriKolbas:
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Reads the checked radio button back as an option number. The numbered buttons are tested
    ''' first, and the parameter is left as it was when no button is checked.
    ''' </summary>
    Private Sub OdrTekOpcijaCena(ByRef wTekOpcija As Integer)
        If MatStavki.btnCena1.Checked Then
            wTekOpcija = 1
        ElseIf MatStavki.btnCena2.Checked Then
            wTekOpcija = 2
        ElseIf MatStavki.btnCena3.Checked Then
            wTekOpcija = 3
        ElseIf MatStavki.btnCena0.Checked Then
            wTekOpcija = TekParam.CeniFixKolku + 1
        ElseIf MatStavki.btnSpeCena.Checked Then
            wTekOpcija = TekParam.CeniFixKolku + 2
        ElseIf MatStavki.btnKatNabCena.Checked Then
            wTekOpcija = TekParam.CeniFixKolku + 3
        ElseIf MatStavki.btnFakturna.Checked Then
            wTekOpcija = TekParam.CeniFixKolku + 4
        End If
    End Sub

    ''' <summary>
    ''' The CeniFixKolku+N cases are tested before the fixed numbers 1 to 3. With CeniFixKolku = 2,
    ''' option 3 therefore checks btnCena0 and not btnCena3. MozeINula lets 0 also check btnCena0;
    ''' other unmatched values change nothing.
    ''' </summary>
    Private Sub PostaviVoMatstavki(ByVal wTekOpcija As Integer, ByVal MozeINula As Boolean)
        If wTekOpcija = TekParam.CeniFixKolku + 1 OrElse (MozeINula AndAlso wTekOpcija = 0) Then
            MatStavki.btnCena0.Checked = True
        ElseIf wTekOpcija = TekParam.CeniFixKolku + 2 Then
            MatStavki.btnSpeCena.Checked = True
        ElseIf wTekOpcija = TekParam.CeniFixKolku + 3 Then
            MatStavki.btnKatNabCena.Checked = True
        ElseIf wTekOpcija = TekParam.CeniFixKolku + 4 Then
            MatStavki.btnFakturna.Checked = True
        ElseIf wTekOpcija = 1 Then
            MatStavki.btnCena1.Checked = True
        ElseIf wTekOpcija = 2 Then
            MatStavki.btnCena2.Checked = True
        ElseIf wTekOpcija = 3 Then
            MatStavki.btnCena3.Checked = True
        End If
    End Sub

    Private Sub txtIspratnica_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIspratnica.Validated
        MojDokr.Ispratnica = txtIspratnica.Text
    End Sub

    Private Sub txtDatum_dok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum_dok.Validated
        ' When PreduprDni is "P", a date more than PreduprDniNanazad days back or more than
        ' PreduprDniNanapred days ahead of today needs confirmation. Declining restores the value
        ' saved in txtDatum_dok_Enter. With PreduprDniNanazad = 5, a date six days back asks and
        ' one five days back does not.
        If TekParam.PreduprDni = "P" Then
            If txtDatum_dok.Value < DateAdd(DateInterval.Day, -TekParam.PreduprDniNanazad, Today) Then
                If Not Msg.Norrelor("star-datum", DaNe.Ne, True) Then
                    txtDatum_dok.Value = bBeseDatum
                End If
            ElseIf txtDatum_dok.Value > DateAdd(DateInterval.Day, TekParam.PreduprDniNanapred, Today) Then
                If Not Msg.Norrelor("iden-datum", DaNe.Ne, True) Then
                    txtDatum_dok.Value = bBeseDatum
                End If
            End If
        End If
        ' The due date is recomputed before the new date is stored. Datum_Ispor follows the
        ' document date unless its own field is shown (PrikDatIspor "D").
        PresmDospevanje(True)

        MojDokr.Datum_dok = txtDatum_dok.Value
        If PrikDatIspor <> "D" Then MojDokr.Datum_Ispor = txtDatum_dok.Value

    End Sub

    Private Sub txtDatIspor_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatIspor.Validated
        MojDokr.Datum_Ispor = txtDatIspor.Value
    End Sub

    Private Sub txtNivo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNivo.Validated
        MojDokr.Sifra_Nivo = txtNivo.Text
    End Sub

    Private Sub txtRok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRok.Validated
        ' Rok is read from txtRok only after PresmDospevanje has run, so the stored term is the
        ' value after that step; txtDatum_dosp_Validated does the same with the flag reversed.
        PresmDospevanje(True)
        MojDokr.Rok = Konv.TxtVoInt(txtRok.Text)
    End Sub

    Private Sub txtDatum_dosp_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum_dosp.Validated
        PresmDospevanje(False)
        MojDokr.Rok = Konv.TxtVoInt(txtRok.Text)
    End Sub

    Private Sub txtUces_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUces.Validated
        MojDokr.Uces = Konv.TxtVoDec(txtUces.Text)
        ' VoModZaListanje, or a value equal to the one saved on Enter, leaves the lines unchanged.
        ' The new rate is still stored in MojDokr.
        If Not VoModZaListanje AndAlso MojDokr.Uces <> bBeseUces Then
            If MatStavki.ImaBaremEdenArtikl Then
                ' When the lines already carry more than one rate and are not split by quantity,
                ' PovRabatiVoGrid "2" asks first and any other setting overwrites without asking.
                ' In every other case the user is asked, with Yes as the default.
                If MatStavki.RabatiPovekeIma() AndAlso Not MatStavki.KolicRabatRasprDali Then
                    If PovRabatiVoGrid = "2" Then
                        If Msg.Norrelor("rabat-na-site", DaNe.Da) Then
                            MatStavki.PostaviRabat(MojDokr.Uces)
                        End If
                    Else
                        MatStavki.PostaviRabat(MojDokr.Uces)
                    End If
                Else
                    If Msg.Norrelor("rabat-na-site", DaNe.Da) Then
                        MatStavki.PostaviRabat(MojDokr.Uces)
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub txtKasa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKasa.Validated
        ' The message is only a notice: the amount is stored below either way.
        If VnesKlientVoDokOdOE = "" AndAlso txtVnesPoeni.Text <> "" Then
            If Konv.TxtVoDec(txtKasa.Text) > 0 Then
                Msg.Por("vneseni-se-poeni")
            End If
        End If
        MojDokr.Kasa = Konv.TxtVoDec(txtKasa.Text)
        If bSkokniIsprArtikli = "D" AndAlso MojDokr.VlIzl = "V" Then
            Me.ActiveControl = MatStavki.txtSifraArt
        End If
    End Sub

    Private Sub txtKurs_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKurs.Validated
        MojDokr.Kurs = Konv.TxtVoDec(txtKurs.Text)
        ' When DokCenaDevTipD is "D", a new rate recalculates the prices on every line.
        If MojDokr.DokCenaDevTipD = "D" Then
            MatStavki.SrediSiteCeniSporedKurs()
        End If
    End Sub

    Private Sub txtKurs_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKurs.Enter
        bBeseKurs = MojDokr.Kurs
        ' A rate is suggested only for Sifra_Za "1" with PredlKursTek "I", and only when the
        ' current rate is 0 or 1. The rate for the document date replaces both MojDokr.Kurs and
        ' the text, and bBeseKurs keeps the rate from before the suggestion.
        If PredlKursTek = "I" AndAlso MojDokr.Sifra_Za = "1" Then
            If bBeseKurs = 0 OrElse bBeseKurs = 1 Then
                Dim PredlKurs As Decimal
                Dim wKournoVr As Decimal = 0
                Dim wOdg_Ram As Decimal = 0
                BazaKrsVaznost.DajKursZaDatum("001", MojDokr.Datum_dok, wKournoVr, wOdg_Ram, PredlKurs)
                MojDokr.Kurs = PredlKurs
                txtKurs.Text = PredlKurs.ToString
            End If
        End If
    End Sub

    Private Sub txtKasaPoDDV_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKasaPoDDV.Validated
        MojDokr.KasaPoDDV = Konv.TxtVoDec(txtKasaPoDDV.Text)
    End Sub

    Private Sub txtKto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKto.Validated
        MojDokr.Kto = txtKto.Text
    End Sub

    Private Sub txtProcMarza_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProcMarza.Validated
        ' Text that is only spaces becomes empty, so the check below never sees blanks.
        If txtProcMarza.Text.Trim = "" Then
            txtProcMarza.Text = ""
        Else
            ' A zero margin is stored as blank. Text that is not numeric converts to zero.
            If Konv.TxtVoDec(txtProcMarza.Text) = 0 Then txtProcMarza.Text = ""
        End If

        MojDokr.ProcMarza = Konv.TxtVoDec(txtProcMarza.Text)
        ' A non-zero margin clears chkNorrelorPredlVlezMarza.
        If MojDokr.ProcMarza <> 0 Then
            chkNorrelorPredlVlezMarza.Checked = False
        End If
    End Sub

    Private Sub txtSpremil_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSpremil.Validated
        MojDokr.Spremil = txtSpremil.Text.Trim
        ' When FixMarzaFond is above 1, the field is treated as a flag: "D", "d" or "1" become
        ' "D", anything else becomes empty, and the text box is updated to match.
        If FixMarzaFond > 1 Then
            If MojDokr.Spremil.Trim.ToUpper = "D" OrElse MojDokr.Spremil.Trim = "1" Then
                MojDokr.Spremil = "D"
            Else
                MojDokr.Spremil = ""
            End If
            txtSpremil.Text = MojDokr.Spremil
        End If
        If TekParam.SifAvtoDel = "D" Then
            MatStavki.NapredKolic()
        End If
    End Sub

    Private Sub txtSpremac_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSpremac.Validated
        ' This field writes to the same MojDokr.Spremil as txtSpremil, so whichever of the two is
        ' validated last sets the value.
        MojDokr.Spremil = txtSpremac.Text.Trim
    End Sub

    Private Sub txtPrev_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPrev.Validated
        MojDokr.Sifra_Prev = txtPrev.Text.Trim
    End Sub

    Private Sub txtProekt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProekt.Validated
        MojDokr.Broj_Proekt = txtProekt.Text.Trim
    End Sub

    Private Sub txtPTrosok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPTrosok.Validated
        MojDokr.PTrosok = Konv.TxtVoDec(txtPTrosok.Text)
    End Sub

    Private Sub txtKojasmetka_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKojaSmetka.Validated
        MojDokr.KojaSmetka = txtKojaSmetka.Text
    End Sub

    Private Sub chkMagSoDanok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMagSoDanok.Validated
        ' When MagCenaDozvDanOpc is "N", a change is undone back to the state saved in
        ' ChkMagSoDanok_Enter, and MojDokr is not written. In both branches focus moves to the
        ' article field.
        If TekParam.MagCenaDozvDanOpc = "N" Then
            If bBeseMagSoDanok <> chkMagSoDanok.Checked Then
                Beep()
                chkMagSoDanok.Checked = bBeseMagSoDanok
                Msg.Por("opcnemen")
            End If
        Else
            If chkMagSoDanok.Checked Then
                MojDokr.DanMagCena = "D"
            Else
                MojDokr.DanMagCena = "N"
            End If
        End If
        Me.ActiveControl = MatStavki.txtSifraArt
    End Sub

    Private Sub chkPlatenDDV_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkPlatenDDV.Validated
        ' A checked box stores an empty Kod_Danok and an unchecked box stores "C".
        If chkPlatenDDV.Checked Then
            MojDokr.Kod_Danok = ""
        Else
            MojDokr.Kod_Danok = "C"
        End If
        Me.ActiveControl = MatStavki.txtSifraArt
    End Sub

    Private Sub chkPlatenDDV_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkPlatenDDV.CheckStateChanged
        ' Setting Checked from code does not raise chkSoDanok's Validated, so DanDokCena is
        ' updated here directly after the box is cleared.
        If Not chkPlatenDDV.Checked Then
            chkSoDanok.Checked = False
            PostDokrSoDanok()
        End If
    End Sub

    Private Sub chkSoDanok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSoDanok.Validated
        PostDokrSoDanok()
        Me.ActiveControl = MatStavki.txtSifraArt
    End Sub

    Private Sub PostDokrSoDanok()
        If chkSoDanok.Checked Then
            MojDokr.DanDokCena = "D"
        Else
            MojDokr.DanDokCena = "N"
        End If
    End Sub


    Private Sub PostDokrMagSoDanok()
        If chkMagSoDanok.Checked Then
            MojDokr.DanMagCena = "D"
        Else
            MojDokr.DanMagCena = "N"
        End If
    End Sub

    Private Sub ChkMagSoDanok_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMagSoDanok.Enter
        bBeseMagSoDanok = chkMagSoDanok.Checked
    End Sub

    Private Sub txtUces_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUces.Enter
        bBeseUces = Konv.TxtVoDec(txtUces.Text)
    End Sub

    Private Sub txtDatum_Dok_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum_dok.Enter
        bBeseDatum = txtDatum_dok.Value
    End Sub

    Private Sub txtSifra_Prim_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_prim.Enter
        bDozvoliFunk = True
        bBeseSifraPrim = txtSifra_prim.Text.Trim
    End Sub

    Private Sub txtSifra_kup_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_kup.Enter
        ' The field becomes read-only when KomPredlOdOrg, KomintIPrima and the document's
        ' Kom_i_Prim_Tipd are all "D"; this handler never sets it back to editable.
        If KomPredlOdOrg = "D" AndAlso KomintIPrima = "D" AndAlso MojDokr.Kom_i_Prim_Tipd = "D" Then
            txtSifra_kup.ReadOnly = True
        End If

        bDozvoliFunk = True
        lblSifra_Obj.Visible = True
        lstObj.Visible = True

        bBeseSifraKup = txtSifra_kup.Text.Trim

        ' For IzlFriFix with an empty field, PrevzOdProfraAct runs between two DoEvents calls, and
        ' the field's background colour is then restored.
        If bTipMaska = TipoviMaskaDokr.IzlFriFix AndAlso txtSifra_kup.Text.Trim = "" Then
            System.Windows.Forms.Application.DoEvents()
            PrevzOdProfraAct()
            System.Windows.Forms.Application.DoEvents()
            VratiBojaPolePozadina(txtSifra_kup)
        End If
    End Sub

    ''' <summary>
    ''' Only the direct children of grboxOsn and grboxEkst that are OpstTextBox get the handler;
    ''' controls inside nested containers are not reached. AddHandler does not check for an existing
    ''' handler, so each call adds another one and Pole_Enter then runs once per call on each Enter.
    ''' </summary>
    Private Sub DodajHandleri()
        DodajHandleriBlok(grboxOsn)
        DodajHandleriBlok(grboxEkst)
    End Sub

    Private Sub DodajHandleriBlok(ByVal MojBlok As System.Windows.Forms.Control)
        Dim Kontrola As System.Windows.Forms.Control
        For Each Kontrola In MojBlok.Controls
            If TypeOf (Kontrola) Is OpstTextBox Then
                AddHandler Kontrola.Enter, AddressOf Pole_Enter
            End If
        Next
    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        MatStavki.ProbajNazadStavki()
    End Sub

    Protected Overrides Function DrugoProveriPredBrisenje() As Boolean
        Dim OdgPovr As Boolean = True

        ' The negative check runs only when ZabrMinusFors is "D" and PreduprNeg is "D" or "Z". If
        ' it fails, "D" lets the user go on after a prompt that defaults to No, while "Z" always
        ' blocks.
        If TekParam.ZabrMinusFors = "D" Then
            If MojDokr.PreduprNeg = "D" OrElse MojDokr.PreduprNeg = "Z" Then
                OdgPovr = ProvMinusJako.ProvMinusDokr(MojDokr, False, True, True)
                If Not OdgPovr Then
                    If MojDokr.PreduprNeg = "D" Then
                        If Msg.Norrelor("prodolzi", DaNe.Ne, True) Then
                            OdgPovr = True
                        End If
                    End If
                End If
                If Not OdgPovr Then Return False
            End If
        End If

        ' This second check runs only after the negative check has passed or been overridden;
        ' either check can return False and stop the action.
        If Not ProveriMozeLiPotvrdaZaradiProknizenDok() Then Return False

        Return True
    End Function

End Class
