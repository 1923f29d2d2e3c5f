' Prepares the article mask at load time and resets it for a new record. NacrtajDrugi adds and
' sets up an extra button, DrugoLoad tunes fonts, numeric formats, field lengths and form size
' from TekParam and other flags, and OdPocetok clears the article and image before refreshing the
' controls. DodajHandleri wires the Enter events of the fields to four small handlers that share
' the flags bGridAktiven, bGridAktiven1 and bGridAktivenOEM. Pole_Enter clears all three flags,
' and each of the other three handlers sets exactly one of them. These flags only follow focus
' once DodajHandleri has run.
Option Strict Off
Option Explicit On

Imports DMath
Imports DTxtMatr
Imports DgvUtils
Imports DBaranja
Imports System.Drawing.Printing
Imports System.Drawing
Partial Public Class MaskArt
	Inherits MaskOpst
    ''' <summary>
    ''' The button is added to Controls before it is set up. Its text is extended only after
    ''' SledenButtonOdnadvor, so the " / " suffix is appended to whatever text that call leaves.
    ''' </summary>
    Public Overrides Sub NacrtajDrugi()
        Me.Controls.Add(cmdArtStrana)
        SledenButtonOdnadvor("p-art", cmdArtStrana, PatekaExe & "89.ico")
        cmdArtStrana.Text = cmdArtStrana.Text & " / " & resTek.GetStrRob("p-str")
        cmdArtStrana.TextAlign = ContentAlignment.MiddleLeft
        ' Any one of the four conditions hides the button, and OrElse stops at the first true one.
        ' For example, DM5 = "D" hides it whatever ItiDali is.
        If TekParam.PosebniMaski = PosebniMaskiMozni.OTKUP OrElse TekParam.DM5 = "D" OrElse TekParam.UpMalArt OrElse TekParam.ItiDali = "D" Then

            cmdArtStrana.Visible = False
        End If
	End Sub

    ''' <summary>
    ''' Routes each field's Enter event to one of four handlers. Plain fields go to Pole_Enter,
    ''' barcode/packaging fields to Pole_Enter1, txtKarakt to Pole_Enter2 and txtOEM to Pole_Enter3.
    ''' A field not listed here leaves the flags as they were when it gets focus.
    ''' </summary>
    Private Sub DodajHandleri()

        AddHandler txtSifra.Enter, AddressOf Pole_Enter
        AddHandler txtIme.Enter, AddressOf Pole_Enter
        AddHandler txtEdM.Enter, AddressOf Pole_Enter
        AddHandler txtImeArt2.Enter, AddressOf Pole_Enter
        AddHandler txtAltIme.Enter, AddressOf Pole_Enter
        AddHandler lstEdMera.Enter, AddressOf Pole_Enter
        AddHandler txtAltEdM.Enter, AddressOf Pole_Enter
        AddHandler txtLokac.Enter, AddressOf Pole_Enter
        AddHandler txtMatUsl.Enter, AddressOf Pole_Enter
        ' txtMakProiz is wired only for the "MK" culture. Under any other culture, entering it
        ' keeps whichever grid flag was set before.
        If ResNasi.Kultura = "MK" Then
            AddHandler txtMakProiz.Enter, AddressOf Pole_Enter
        End If
        AddHandler txtPopustM.Enter, AddressOf Pole_Enter
        AddHandler txtMarza.Enter, AddressOf Pole_Enter
        AddHandler txtVolumen.Enter, AddressOf Pole_Enter
        AddHandler txtMinS.Enter, AddressOf Pole_Enter
        AddHandler txtMaxS.Enter, AddressOf Pole_Enter
        AddHandler txtOptS.Enter, AddressOf Pole_Enter
        AddHandler lstSifTar.Enter, AddressOf Pole_Enter
        AddHandler txtSifPodg.Enter, AddressOf Pole_Enter
        AddHandler lstSifPodg.Enter, AddressOf Pole_Enter
        AddHandler lstDivizija.Enter, AddressOf Pole_Enter
        AddHandler txtSifAmb.Enter, AddressOf Pole_Enter
        AddHandler txtSifKom.Enter, AddressOf Pole_Enter
        AddHandler txtImabroevi.Enter, AddressOf Pole_Enter
        AddHandler txtImakomerc.Enter, AddressOf Pole_Enter
        AddHandler txtImaPaleti.Enter, AddressOf Pole_Enter
        AddHandler txtTezina.Enter, AddressOf Pole_Enter
        AddHandler txtBruto.Enter, AddressOf Pole_Enter
        AddHandler txtSodrziEd.Enter, AddressOf Pole_Enter
        AddHandler txtProcAlkoh.Enter, AddressOf Pole_Enter
        AddHandler txtRokKontrDali.Enter, AddressOf Pole_Enter
        AddHandler txtRokTraDen.Enter, AddressOf Pole_Enter
        AddHandler lstSifBrand.Enter, AddressOf Pole_Enter
        AddHandler txtDogcena.Enter, AddressOf Pole_Enter
        AddHandler txtMalcena.Enter, AddressOf Pole_Enter
        AddHandler txtGotcena.Enter, AddressOf Pole_Enter
        AddHandler txtSpecena.Enter, AddressOf Pole_Enter
        AddHandler txtFakturna.Enter, AddressOf Pole_Enter
        AddHandler txtKolkuDrg.Enter, AddressOf Pole_Enter
        AddHandler txtSifra_ATC.Enter, AddressOf Pole_Enter
        AddHandler txtSpecRabat.Enter, AddressOf Pole_Enter
        AddHandler txtSpecRabatOd.Enter, AddressOf Pole_Enter
        AddHandler txtSpecRabatDo.Enter, AddressOf Pole_Enter
        AddHandler lstDrugo1.Enter, AddressOf Pole_Enter
        AddHandler lstDrugo2.Enter, AddressOf Pole_Enter
        AddHandler lstDrugo3.Enter, AddressOf Pole_Enter
        AddHandler lstDrugo4.Enter, AddressOf Pole_Enter
        AddHandler lstDrugo5.Enter, AddressOf Pole_Enter
        AddHandler lstDrugo6.Enter, AddressOf Pole_Enter
        AddHandler lstDrugo7.Enter, AddressOf Pole_Enter
        AddHandler txtAktiven.Enter, AddressOf Pole_Enter
        AddHandler txtUces.Enter, AddressOf Pole_Enter
        AddHandler txtDaliSurov.Enter, AddressOf Pole_Enter
        AddHandler txtPCena4.Enter, AddressOf Pole_Enter
        AddHandler txtPCena5.Enter, AddressOf Pole_Enter
        AddHandler txtPCena6.Enter, AddressOf Pole_Enter
        AddHandler txtSif_Depoz_Amb.Enter, AddressOf Pole_Enter
        AddHandler lstSifHier.Enter, AddressOf Pole_Enter
        AddHandler txtMultiFaktor.Enter, AddressOf Pole_Enter
        AddHandler txtKtoAnal.Enter, AddressOf Pole_Enter
        AddHandler txtDeklArt.Enter, AddressOf Pole_Enter
        AddHandler txtKoef.Enter, AddressOf Pole_Enter
        AddHandler txtProcKalo.Enter, AddressOf Pole_Enter
        AddHandler txtParcVoArt.Enter, AddressOf Pole_Enter
        AddHandler txtNomPakuv.Enter, AddressOf Pole_Enter
        AddHandler txtVoPDA.Enter, AddressOf Pole_Enter
        AddHandler txtSifra_VelSkala.Enter, AddressOf Pole_Enter
        AddHandler txtForsVelic.Enter, AddressOf Pole_Enter
        AddHandler txtForsBoja.Enter, AddressOf Pole_Enter
        AddHandler txtAvtNar.Enter, AddressOf Pole_Enter
        AddHandler txtTipArtZal.Enter, AddressOf Pole_Enter
        AddHandler txtLayOutUnit.Enter, AddressOf Pole_Enter
        AddHandler chkPrivLabel.Enter, AddressOf Pole_Enter
        AddHandler txtKategArt.Enter, AddressOf Pole_Enter
        AddHandler txtIzvorNab.Enter, AddressOf Pole_Enter
        AddHandler chkSeVodiNaZal.Enter, AddressOf Pole_Enter
        AddHandler chkBlokadaPop.Enter, AddressOf Pole_Enter
        AddHandler txtPresmGrupa.Enter, AddressOf Pole_Enter
        AddHandler txtPatMan.Enter, AddressOf Pole_Enter
        AddHandler txtPatRef.Enter, AddressOf Pole_Enter
        AddHandler txtTipEtik.Enter, AddressOf Pole_Enter
        AddHandler txtSirina.Enter, AddressOf Pole_Enter
        AddHandler txtVisina.Enter, AddressOf Pole_Enter
        AddHandler txtDolzina.Enter, AddressOf Pole_Enter
        AddHandler txtPodTipUsl.Enter, AddressOf Pole_Enter
        AddHandler txtKolicZaNar.Enter, AddressOf Pole_Enter
        AddHandler txtArtSabl.Enter, AddressOf Pole_Enter
        AddHandler txtDatArtPoc.Enter, AddressOf Pole_Enter
        AddHandler txtDatArtKr.Enter, AddressOf Pole_Enter
        AddHandler txtDatArtMozeNarPoc.Enter, AddressOf Pole_Enter
        AddHandler txtDatArtMozeNarKr.Enter, AddressOf Pole_Enter
        AddHandler txtDatArtMozePriemPoc.Enter, AddressOf Pole_Enter
        AddHandler txtDatArtMozePriemKr.Enter, AddressOf Pole_Enter
        AddHandler chkSezonski.Enter, AddressOf Pole_Enter
        AddHandler chkStatusArt.Enter, AddressOf Pole_Enter
        AddHandler chkPromotiven.Enter, AddressOf Pole_Enter
        AddHandler txtCarProcKata.Enter, AddressOf Pole_Enter
        AddHandler txtGrupa_GrOrg.Enter, AddressOf Pole_Enter
        AddHandler txtGrupa_Marza.Enter, AddressOf Pole_Enter
        AddHandler txtZemja.Enter, AddressOf Pole_Enter
        AddHandler txtTipEtalon.Enter, AddressOf Pole_Enter
        AddHandler txtKolicEtalon.Enter, AddressOf Pole_Enter
        AddHandler txtDenZaRokIspor.Enter, AddressOf Pole_Enter
        AddHandler txtBrivalin.Enter, AddressOf Pole_Enter
        AddHandler txtPoteklo.Enter, AddressOf Pole_Enter
        AddHandler txtTekGr.Enter, AddressOf Pole_Enter
        AddHandler txtTekPGr.Enter, AddressOf Pole_Enter
        
        AddHandler txtBarKod.Enter, AddressOf Pole_Enter1
        AddHandler txtDrugo2BK.Enter, AddressOf Pole_Enter1
        AddHandler lblImeDrgBK.Enter, AddressOf Pole_Enter1
        AddHandler txtZaKolicBK.Enter, AddressOf Pole_Enter1
        AddHandler txtNomCenaPak.Enter, AddressOf Pole_Enter1
        AddHandler txtNomOpisPak.Enter, AddressOf Pole_Enter1
        AddHandler txtBarBrand.Enter, AddressOf Pole_Enter1
        AddHandler lblBarBrandIme.Enter, AddressOf Pole_Enter1

        AddHandler txtKarakt.Enter, AddressOf Pole_Enter2
        AddHandler txtOEM.Enter, AddressOf Pole_Enter3
        ' txtZaKolicBK was already subscribed above, so each Enter on it calls Pole_Enter1 twice.
        ' The flags end the same either way.
        AddHandler txtZaKolicBK.Enter, AddressOf Pole_Enter1

        AddHandler txtDolzinaPak.Enter, AddressOf Pole_Enter
        AddHandler txtSirinaPak.Enter, AddressOf Pole_Enter
        AddHandler txtVisinaPak.Enter, AddressOf Pole_Enter

        AddHandler txtDolzinaPal.Enter, AddressOf Pole_Enter
        AddHandler txtSirinaPal.Enter, AddressOf Pole_Enter
        AddHandler txtVisinaPal.Enter, AddressOf Pole_Enter


        AddHandler txtProizvoditel.Enter, AddressOf Pole_Enter
        AddHandler txtAmbalaza.Enter, AddressOf Pole_Enter

    End Sub
    ''' <summary>
    ''' Focus on an ordinary field means none of the three grid areas is active, so all three flags
    ''' are cleared together.
    ''' </summary>
    Private Sub Pole_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = False
        bGridAktiven1 = False
        bGridAktivenOEM = False
    End Sub
    ''' <summary>
    ''' Sets only bGridAktiven and clears the other two, so at most one flag is ever True after any
    ''' handler runs.
    ''' </summary>
    Private Sub Pole_Enter1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = True
        bGridAktiven1 = False
        bGridAktivenOEM = False
    End Sub
    ''' <summary>
    ''' Used only by txtKarakt. It sets bGridAktiven1 alone.
    ''' </summary>
    Private Sub Pole_Enter2(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = False
        bGridAktiven1 = True
        bGridAktivenOEM = False
    End Sub
    ''' <summary>
    ''' Used only by txtOEM. It sets bGridAktivenOEM alone.
    ''' </summary>
    Private Sub Pole_Enter3(ByVal sender As System.Object, ByVal e As System.EventArgs)
        bGridAktiven = False
        bGridAktiven1 = False
        bGridAktivenOEM = True
    End Sub
    ''' <summary>
    ''' Returns True for every OdRed, so callers never receive False.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        OdiVoNovRed = True
    End Function


    ''' <summary>
    ''' Applies parameter-driven adjustments in sequence. Several properties, notably
    ''' txtAltIme2.MaxLength, are assigned more than once, so the last assignment that runs wins.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        ' Any "A" anywhere in the parameter sets VnesiMatVoCen to "D", as with "XA". When there is
        ' no "A", the current value is left as it is rather than reset.
        Dim s As String = TekParam.ZemiStr("VnesiMatVoCen")
        If s.IndexOf("A") >= 0 Then
            VnesiMatVoCen = "D"
        End If
        EscapeZatvoriForma = False
        If bAltSifUniq = "D" Then
            txtAltSifra.Enabled = False
        End If
        If bDaliSurov = "M" Then
            txtDaliSurov.Ogranicuvanja("DN")
        End If
        If bSerBrDali2 = "D" Then
            txtRokKontrDali.Ogranicuvanja("D2N")
        End If
		' Only with KatPriorVidObj = "D" is the list enlarged (height 100, width plus 100) and
		' filled from "VidProdObj".
		If TekParam.KatPriorVidObj = "D" Then
			lstKatPriorVidObj.Height = 100
			lstKatPriorVidObj.Width = lstKatPriorVidObj.Width + 100
			lstKatPriorVidObj.PopolniLista("VidProdObj")
		End If
		lblImeBrand.Font = New Font(TekProm.fontTekNum, lblImeBrand.Font.Size)
		' A single size-9 Font in the TekProm.fontTekNum family is shared by many controls below.
		' lblImeBrand instead keeps its own size with the same family.
		Dim fontSifBrand As New Font(TekProm.fontTekNum, 9)
		lstSifBrand.Font = fontSifBrand

        If bTextilOptim = "D" Then
            lstDrugo1.Font = fontSifBrand
            lstDrugo2.Font = fontSifBrand
            lstDrugo3.Font = fontSifBrand
            lstDrugo4.Font = fontSifBrand
            lstDrugo5.Font = fontSifBrand
            lstDrugo6.Font = fontSifBrand
            lstDrugo7.Font = fontSifBrand
        End If

        Dim smb As String = ""
        txtRokTraDen.PostaviFormat(0, 0, 9999)
        txtCarProcKata.PostaviFormat(0, 2, 999, smb)

        txtSirina.PostaviFormat(0, 0, 32000)
        txtVisina.PostaviFormat(0, 0, 32000)
        txtDolzina.PostaviFormat(0, 0, 32000)

        txtKolicZaNar.PostaviFormat(0, 0, 32000)

        ' Only the MZT mask formats the two weight fields with bFormatTez. Every other mask
        ' empties bFormatTez, so a previous value does not carry over.
        If TekParam.PosebniMaski = PosebniMaskiMozni.MZT Then
            txtBruto.PostaviFormat(2, 2, 999999999, bFormatTez)
            txtTezina.PostaviFormat(2, 2, 999999999, bFormatTez)
        Else
            bFormatTez = ""
        End If
        lblIskluci.Font = New Font(TekProm.fontTekNum, 8)
        Me.Height = Me.Height + 10
        DefKontrola()
        txtAltIme.Font = fontSifBrand
        txtAltIme2.Font = fontSifBrand
        txtAltSifra.Font = fontSifBrand
        ' Default is 40. Firm checks come before the bAltIme12_PrvEkran flag, so SOLROZO gets 50
        ' even if the flag is "D". Either OBBEVIA or a flag of "D", "A" or "B" gives both
        ' alternate-name fields 80.
        txtAltIme.MaxLength = 40
        If TekParam.KojaFirma = "SOLROZO" Then
            txtAltIme.MaxLength = 50
        ElseIf TekParam.KojaFirma = "OBBEVIA" Then
            txtAltIme2.MaxLength = 80
            txtAltIme.MaxLength = 80
        ElseIf bAltIme12_PrvEkran = "D" OrElse bAltIme12_PrvEkran = "A" OrElse bAltIme12_PrvEkran = "B" Then
            txtAltIme2.MaxLength = 80
            txtAltIme.MaxLength = 80
        End If
        txtPDA_Ime.Font = fontSifBrand
        ' txtImeArt2 is restyled only when neither DM5 = "D" nor UpMalArt applies. With "L" it
        ' keeps its current size in the fontTekNum family; otherwise it gets the shared size-9
        ' font.
        If TekParam.DM5 <> "D" AndAlso Not TekParam.UpMalArt Then
            If TekParam.P_KirLatImeArt = "L" Then
                txtImeArt2.Font = New Font(TekProm.fontTekNum, txtImeArt2.Font.Size)
            Else
                txtImeArt2.Font = fontSifBrand
            End If
        End If
        If Not TekParam.AptFondIntegr Then
            txtLokac.Font = fontSifBrand
        End If
        txtKtoAnal.Font = fontSifBrand
        ' The condition is the reverse of the one above. DM5/UpMalArt gives txtSifra fontTek at
        ' size 10, and every other case gives fontTekNum at size 9.
        If TekParam.DM5 = "D" OrElse TekParam.UpMalArt Then
            txtSifra.Font = New Font(TekProm.fontTek, 10)
        Else
            txtSifra.Font = New Font(TekProm.fontTekNum, 9)
        End If


        txtSifra.VoForma = Me
        ' Width always grows by 200. OEMDali adds 250 more (450 total). Otherwise, NomSoPak "D" or
        ' "P" or ArtOpisBar "D" adds 80 (280 total). The OEM branch wins whenever both apply.
        Me.Width = Me.Width + 200
        If TekParam.OEMDali Then
            Me.Width = Me.Width + 250
        Else
            If TekParam.NomSoPak = "D" OrElse TekParam.NomSoPak = "P" OrElse TekParam.ArtOpisBar = "D" Then
                Me.Width = Me.Width + 80
            End If
        End If
        ' Prilagodi se' na prikaz na dg
        txtIme.Left = txtSifra.Left + txtSifra.Width + 5
        ' Any non-empty bDevFraJazik switches txtAltIme2 to another font and cuts its length to
        ' 40, overriding the 80 set above.
        If bDevFraJazik <> "" Then
            txtAltIme2.Font = New Font("Russian New Roman", 11)
            txtAltIme2.MaxLength = 40
        End If
        ' OBBEVIA restores the shared font and the 80 length after the bDevFraJazik step.
        If TekParam.KojaFirma = "OBBEVIA" Then
            txtAltIme2.Font = fontSifBrand
            txtAltIme2.MaxLength = 80
        End If
        With grboxDrPod
            .Top = .Top - 15
        End With
        ' Runs last, so it wins over every earlier length. For example, OBBEVIA with bDevFraJazik
        ' set and bAltIme2_Opis = "D" goes 80, then 40, then 80, and ends at 39.
        If bAltIme2_Opis = "D" Then
            lblAltIme2.Text = resTek.GetStrRob("m-dodopis")
            txtAltIme2.MaxLength = 39
        End If
        SrediDesnoMeniSlika()

        lbltxtZaliha.TextAlign = ContentAlignment.MiddleRight
        lbltxtZaliha.BorderStyle = BorderStyle.FixedSingle
        lbltxtZaliha.Font = fontSifBrand
        ' Only an "N" from the privilege check hides the field. Any other result leaves its
        ' visibility unchanged.
        If TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" Then
            txtPresmNabCena.Visible = False
        End If
        txtPoteklo.MaxLength = 1
        txtAmbalaza.MaxLength = 10

    End Sub
    ''' <summary>
    ''' Height is a base of 611 plus the two add-on values. For example, 20 and 0 give 631.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 611 + bDodajVisMaskArt + bDodajVisBarArt
    End Function
    ''' <summary>
    ''' Clears the article and the transient state first, so MojArtikl_DodeliOdObj then works from
    ''' the reset object.
    ''' </summary>
    Protected Overrides Sub OdPocetok()

        MojArtikl.Odnovo()
        pboxSlika.Image = Nothing
        OdmaPrenos = ""
        Turni = ""
        PonistiPriPotvrda = False
        MojArtikl_DodeliOdObj()
        ' The main tab is selected and DefKontrola is called only while txtSifra is enabled.
        ' Otherwise the current tab stays.
        If txtSifra.Enabled Then
            MojTabCel.SelectedTab = MojTabOsnPod
            DefKontrola()
        End If
    End Sub

End Class
