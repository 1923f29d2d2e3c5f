' Sets up the options form for the stock and price-list report variants, which are picked by
' sKojIzv ("TekZal", "Cenovnik" or any other value). DrugoLoad sets the defaults for the unit and
' group fields and lays out the price-choice group boxes. It fills and binds the option lists,
' renames the controls and then applies privilege limits. Because those limits run after the
' defaults, they can uncheck or disable a choice set earlier. NaknPoPotv restores focus after
' confirmation, and IzvrsiPredPrikaz turns the unit and group fields into the unit array the
' report uses before it is shown.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Partial Public Class PodgZalPoOE
    Inherits WTrgP.PodgOpst



    Protected Overrides Sub DrugoLoad()

        Dim Pom As Boolean = True


        ' For TekZal outside CALNOREL, a non-empty OgraniciSamoNaOrgedIzv wins over the user defaults
        ' and locks both the unit and group fields. Otherwise the order is DefOrg, then DefGrOrg,
        ' then unit "1", so some field always gets a value.
        If sKojIzv = "TekZal" Then
            If KojaFirma <> "CALNOREL" Then
                Me.ActiveControl = txtOrgEd
                If Zemi.OgraniciSamoNaOrgedIzv <> "" Then
                    txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedIzv
                    txtOrgEd.ReadOnly = True
                    txtGOrgEd.ReadOnly = True
                Else
                    If TekParam.DefOrg <> "" Then
                        txtOrgEd.Text = TekParam.DefOrg
                    ElseIf TekParam.DefGrOrg <> "" Then
                        txtGOrgEd.Text = TekParam.DefGrOrg
                    Else
                        txtOrgEd.Text = "1"
                    End If
                End If
            Else
                ' CALNOREL works by unit group, so focus and the default go to the group field. Without
                ' a default group it still falls back to unit "1".
                Me.ActiveControl = txtGOrgEd
                If TekParam.DefGrOrg <> "" Then
                    txtGOrgEd.Text = TekParam.DefGrOrg
                Else
                    txtOrgEd.Text = "1"
                End If
            End If
        Else
            Me.ActiveControl = txtOrgEd
            If TekParam.DefOrg <> "" Then
                txtOrgEd.Text = TekParam.DefOrg
            ElseIf TekParam.DefGrOrg <> "" Then
                txtGOrgEd.Text = TekParam.DefGrOrg
            Else
                txtOrgEd.Text = "1"
            End If
        End If


        ' Default filter: only non-zero stock, with line items shown. The tax checkbox starts
        ' checked except when bSM_NAB is set, the same flag that later makes the purchase price
        ' the default.
        optNeNula.Checked = True
        chStavki.Checked = True
        If bSM_NAB = False Then chDanok.Checked = True
        chDanok.Text = resTek.GetStrRob("mp-So_danok")

        ' The style option gets its caption only when DaliStil is "D". Otherwise it keeps its
        ' designer text.
        If TekParam.DaliStil = "D" Then chPoStilovi.Text = resTek.GetStrRob("p-po_stilovi")
        chNaDatum.Text = resTek.GetStrRob("p-ceni_na_datum")
        ' The date field is hidden at load. chNaDatum is not checked here, so the caption picked
        ' at the chStavki step below follows its initial state.
        txtDatum.Visible = False
        lblDatum.Visible = False

        chGroupArt.Visible = False
        chGroupArt.Text = resTek.GetStrRob("p-zb_poart")
        ' Binds the sort list before IminjataPostavi renames lstPodr, so the binding does not
        ' depend on the control name.
        PopolniListi()
        chLok.Text = resTek.GetStrRob("p-kontra")
        ' Puts the checkbox 5 pixels to the right of txtLok, whatever width txtLok has.
        chLok.Left = Me.txtLok.Left + Me.txtLok.Width + 5

        Dim Pomo As System.Collections.ArrayList
        Dim BBB As Boolean
        Dim i As Integer
        ' Moves the price group up 10 pixels. grboxKoiArt and grboxKoiCeni later copy its Top, so
        ' they move with it.
        With grboxKojaCena
            .Top = .Top - 10
        End With

        ' The price list uses the opt* buttons, and every other report uses the rb* and optg*
        ' buttons. Each set gets the same 10-point font and the same configured price titles.
        If sKojIzv = "Cenovnik" Then
            optKatal.Font = New System.Drawing.Font(TekProm.fontTek, 10)
            ' When DaliAvto is "D" the catalogue price is not preselected, and the button keeps
            ' its designer state.
            If DaliAvto <> "D" Then optKatal.Checked = True
            optCenaNsl1.Font = New System.Drawing.Font(TekProm.fontTek, 10)
            optCenaNsl1.Text = TekParam.CenaNaslov1
            optCenaNsl2.Font = New System.Drawing.Font(TekProm.fontTek, 10)
            optCenaNsl2.Text = TekParam.CenaNaslov2
            optCenaNsl3.Font = New System.Drawing.Font(TekProm.fontTek, 10)
            optCenaNsl3.Text = TekParam.CenaNaslov3
            optCenaSpe.Font = New System.Drawing.Font(TekProm.fontTek, 10)
            optCenaSpe.Text = TekParam.CenaNaslovSpe
            optCenaNab.Font = New System.Drawing.Font(TekProm.fontTek, 10)
            optCenaNab.Text = resTek.GetStrRob("m-nabcena")
            optFakturna.Font = New System.Drawing.Font(TekProm.fontTek, 10)

            ' Adds to the current Left instead of setting it, so the box lands to the right of
            ' grboxKojaCena relative to its designer position. Running this again would shift it
            ' further.
            With grboxKoiArt
                .Left = .Left + grboxKojaCena.Left + grboxKojaCena.Width
            End With
            grboxKoiArt.Top = grboxKojaCena.Top
            optStand.Checked = True

        Else
            rbKatal.Font = New System.Drawing.Font(TekProm.fontTek, 10)
            ' bSM_NAB decides whether the purchase price or the catalogue price is the default.
            ' The privilege checks below can still clear either one.
            If bSM_NAB = True Then rbNabCena.Checked = True Else rbKatal.Checked = True
            rbCenaNsl1.Font = New System.Drawing.Font(TekProm.fontTek, 10)
            rbCenaNsl1.Text = TekParam.CenaNaslov1
            rbCenaNsl2.Font = New System.Drawing.Font(TekProm.fontTek, 10)
            rbCenaNsl2.Text = TekParam.CenaNaslov2
            rbCenaNsl3.Font = New System.Drawing.Font(TekProm.fontTek, 10)
            rbCenaNsl3.Text = TekParam.CenaNaslov3
            rbCenaSpe.Font = New System.Drawing.Font(TekProm.fontTek, 10)
            rbCenaSpe.Text = TekParam.CenaNaslovSpe
            rbFakturna.Font = New System.Drawing.Font(TekProm.fontTek, 10)

            optgCenaNsl1.Font = New System.Drawing.Font(TekProm.fontTek, 10)
            optgCenaNsl1.Text = TekParam.CenaNaslov1
            optgCenaNsl2.Font = New System.Drawing.Font(TekProm.fontTek, 10)
            optgCenaNsl2.Text = TekParam.CenaNaslov2
            optgCenaNsl3.Font = New System.Drawing.Font(TekProm.fontTek, 10)
            optgCenaNsl3.Text = TekParam.CenaNaslov3
            optgCenaSpe.Font = New System.Drawing.Font(TekProm.fontTek, 10)
            optgCenaSpe.Text = TekParam.CenaNaslovSpe
            ' The chLok checkbox is hidden for every report except the price list.
            chLok.Visible = False

            optgKatal.Checked = True

            With grboxKoiArt
                .Left = .Left + grboxKojaCena.Left + grboxKojaCena.Width + 10
            End With
            grboxKoiArt.Top = grboxKojaCena.Top
        End If

        ' A non-empty StoricMaxSifArt becomes the upper bound of the article code range. When it
        ' is empty, the designer value stays.
        If StoricMaxSifArt <> "" Then
            txtArtDo.Text = StoricMaxSifArt
        End If

        ' Company-specific defaults: MIA splits rows, and CALNOREL shows weight and totals by unit
        ' of measure.
        If KojaFirma = "MIA" Then
            chRazbij.Checked = True
        ElseIf KojaFirma = "CALNOREL" Then
            chPrikTezina.Checked = True
            chPoEdMera.Checked = True
        End If
        chRazbij.Text = resTek.GetStrRob("p-razbij")
        chPrikIskl.Checked = True
        chPrikIsklCross.Checked = True
        chPocnuvaSo.Text = resTek.GetStrRob("p-pocnuva_so")
        ' The default for the places-count field is "6".
        txtKolkuMesta.Text = "6"
        lblOpisKolkuMesta.Text = resTek.GetStrRob("p-kolku_mesta")
        chPrikVredn.Checked = True
        lstOrgEd.PopolniLista("OrgEd")
        lstOrgEd.Height = 60

        ' The price-columns box is only offered for TekZal.
        If sKojIzv <> "TekZal" Then
            grboxKoiCeni.Visible = False
        End If

        chPoEdMera.Text = resTek.GetStrRob("p-rekap_poedmera")

        chSiteArt.Text = resTek.GetStrRob("p-site_art")
        optPoNisto.Checked = True

        ' TekZal puts the options box and the cross-tab box on the same row as grboxPrikazi and
        ' hides the serial-number range. Other reports just move the options box up by 145 pixels.
        If sKojIzv = "TekZal" Then
            grboxOpt.Top = grboxPrikazi.Top
            With grboxOpt
                .Left = .Left + grboxPrikazi.Width + 10
            End With
            grboxPrikVoCross.Top = grboxPrikazi.Top

            lblSerBr.Visible = False
            lblSerBrDo.Visible = False
            txtSerBrOd.Visible = False
            txtSerBrDo.Visible = False

            chKarticki.Text = resTek.GetStrRob("p-so_serbr")
            ' For TekZal, grboxKoiCeni sits exactly on top of grboxKojaCena, using its already
            ' shifted Top.
            grboxKoiCeni.Left = grboxKojaCena.Left
            grboxKoiCeni.Top = grboxKojaCena.Top
        Else
            With grboxOpt
                .Top = .Top - 145
            End With
        End If

        chPrikZaliha.Text = resTek.GetStrRob("p-prik_tekzal")
        With chNaBaranDatum
            .Left = .Left + 15
        End With


        lstBrand.PopolniLista("DrgPodel")
        Me.lstBrand.Height = 150
        Me.lstBrand.Width = 200

        IminjataPostavi()

        ' The chStavki caption depends on chNaDatum, which nothing in this method changes, so the
        ' result reflects the checkbox's state at this point.
        If chNaDatum.Checked = False Then
            chStavki.Text = resTek.GetStrRob("p-stavki")
        Else
            chStavki.Text = resTek.GetStrRob("p-zb_orged")
        End If

        ' ProvPrivKoncept returning "N" means no right to purchase prices. For TekZal this clears
        ' and hides the purchase-price option and disables chNaBaranDatum. For other reports it
        ' clears and hides the two purchase-price buttons. This overrides the bSM_NAB default set
        ' above.
        If TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" Then
            If sKojIzv = "TekZal" Then
                rbNabCena.Checked = False
                rbNabCena.Visible = False
                chNaBaranDatum.Checked = False
                chNaBaranDatum.Enabled = False
            Else
                optPoslNab.Checked = False
                optPoslNab.Visible = False
                optCenaNab.Checked = False
                optCenaNab.Visible = False
            End If
        End If
        ' Without the catalogue price right, TekZal clears and disables every catalogue and
        ' purchase option in both button sets, then selects the first title price in each set so
        ' each set still has a choice. For Cenovnik it does the same with the opt* buttons. Any
        ' other report is left unchanged.
        If TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.KatCeniZal) = "N" Then
            If sKojIzv = "TekZal" Then
                rbKatal.Checked = False
                optgKatal.Checked = False
                rbNabCena.Checked = False
                optgNabCena.Checked = False
                rbNabCena.Checked = False
                rbPoslNab.Checked = False
                optPNabC.Checked = False

                rbKatal.Enabled = False
                optgKatal.Enabled = False
                rbNabCena.Enabled = False
                optgNabCena.Enabled = False

                rbNabCena.Enabled = False
                rbPoslNab.Enabled = False
                optPNabC.Enabled = False

                rbCenaNsl1.Checked = True
                optgCenaNsl1.Checked = True
            Else
                If sKojIzv = "Cenovnik" Then
                    optKatal.Checked = False
                    optCenaNab.Checked = False
                    optPoslNab.Checked = False

                    optKatal.Enabled = False
                    optCenaNab.Enabled = False
                    optPoslNab.Enabled = False

                    optCenaNsl1.Checked = True
                End If
            End If
        End If
        chCrossTab.Visible = False
        chCrossTab.Text = resTek.GetStrRob("p-orged_kolona")
        chAltSifra.Text = resTek.GetStrRob("p-prik_alt_sif")
        optPrikKolic.Checked = True

        chSkraten.Visible = False



        ' The start of the transaction date range is the value DatVre.PrvDatumGod returns for the
        ' current moment.
        txtTraOd.Value = DatVre.PrvDatumGod(Now())

        chSite.Checked = True
        chSite.Text = resTek.GetStrRob("p-check")

        txtKurs.Text = "1"

        ' Fills the arrays BaziParal, FirmiParal, DaliKup and DaliArt. The loop below reads them
        ' by the same index, so DaliArt and FirmiParal must be at least as long as BaziParal.
        UnvFunkcii.DajFirParal(BaziParal, FirmiParal, DaliKup, DaliArt)

        Dim DaliMaloKursFirmi As Boolean
        Dim aLista As System.Collections.ArrayList
        ' When BaziParal is Nothing, the parallel-database tab and its list keep their designer
        ' state.
        If BaziParal Is Nothing = False Then
            DaliMaloKursFirmi = False
            MojTabParalBaza.Visible = True
            Me.lstFirParal.Height = 80
            aLista = New System.Collections.ArrayList()
            Me.lstFirParal.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)
            ' Only entries whose DaliArt flag is "D" are added. For example, flags {"N","D"} give
            ' one item, from index 1. The list is bound only if at least one entry was added, and
            ' otherwise it stays unbound.
            For i = 0 To UBound(BaziParal)
                With aLista
                    If DaliArt(i) = "D" Then
                        .Add(New ArrListBox(FirmiParal(i), BaziParal(i)))
                        DaliMaloKursFirmi = True
                    End If
                End With
            Next
            If DaliMaloKursFirmi = True Then
                With Me.lstFirParal
                    .DataSource = aLista
                    .DisplayMember = "getIme"
                    .ValueMember = "getKod"
                End With
            End If
        End If
        chPrikZaedno.Text = resTek.GetStrRob("p-prik_zaedno")
        chSkraten.Text = resTek.GetStrRob("p-skraten")

        lblKto.Visible = False
        txtKto.Visible = False
        lblImeKto.Visible = False


        ' Shifts the sales box 15 pixels left of its designer position.
        With grboxProd
            .Left = .Left - 15
        End With

        chSiteProd.Text = resTek.GetStrRob("p-check")
        ' The sales period starts thirty days before today.
        txtProdOd.Value = Date.Today.AddDays(-30)
        chPrikProd.Text = resTek.GetStrRob("p-prik_prod")

        ' Fills the document-type list from the stored procedure sp_PodigniMatTipDok with the
        ' arguments "sifra_za" and "1". It is filled even though grboxProd is hidden right after.
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        Me.lstTipDokProd.Height = 150
        Me.lstTipDokProd.Width = 200
        grboxProd.Visible = False
        ' This must come after the grboxKoiArt moves above, because the language box is placed 10
        ' pixels below that box's final position.
        grBoxJazik.Top = grboxKoiArt.Top + grboxKoiArt.Height + 10
        grBoxJazik.Left = grboxKoiArt.Left

        ' Output default: bSM_SM or bSmIti select the screen. Otherwise bSM_NAB hides the screen
        ' option and selects preview. With none of these flags, the designer choice stays.
        If bSM_SM = True OrElse bSmIti = True Then
            btnEkran.Checked = True
        ElseIf bSM_NAB = True Then
            btnEkran.Visible = False
            btnPreview.Checked = True
        End If

        If bSmIti = True Then
            btnXLS.Visible = False
        End If

        With MojTabCel
            .Top = .Top - 15
        End With
        chTovList.Text = resTek.GetStrRob("tovarenlist")

        ' The header text box is sized to the language box, placed just below chPecKorica and
        ' loaded from TekstKorCen. It starts hidden together with chPecKorica, and the language
        ' box grows by 80 pixels to leave room for it.
        txtTekstGore.Height = 70
        txtTekstGore.Width = grBoxJazik.Width - 12
        txtTekstGore.Font = New System.Drawing.Font(TekProm.fontTekNum, 8)
        txtTekstGore.Left = chPecKorica.Left - 3
        txtTekstGore.Top = chPecKorica.Top + chPecKorica.Height + 5
        txtTekstGore.Visible = False
        txtTekstGore.Text = TekstKorCen
        chPecKorica.Visible = False

        With grBoxJazik
            .Height = .Height + 80
        End With

        ' Runs last, so it acts on the defaults and privilege settings made above.
        PostaviPrivFilt()

    End Sub

    Protected Overrides Sub DrugoLoadPoUserPref()
        ' Puts the default brand code into txtBrandOd through UnvFunkcii.PostaviDefSifBrand.
        UnvFunkcii.PostaviDefSifBrand(Me.txtBrandOd)
    End Sub

    ''' <summary>
    ''' Gives controls short runtime names. Any lookup by control Name after DrugoLoad must use
    ''' these names, such as "tOrgEd", not the designer field names. The names are not all
    ''' consistent: opt* price buttons get a "c" prefix, and optPoBrand becomes "opoBrand".
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        chDanok.Name = "cDanok"
        optSite.Name = "oSite"
        optNeNula.Name = "oNeNula"
        optNula.Name = "oNula"
        optPoz.Name = "oPoz"
        optNeg.Name = "oNeg"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtPodg.Name = "tPodg"
        txtGr.Name = "tGr"
        txtKom.Name = "tKom"
        txtLok.Name = "tLok"
        chNaDatum.Name = "cNaDatum"
        chGroupArt.Name = "cGroupArt"
        txtTar.Name = "tTar"
        txtBrandOd.Name = "tBrandOd"
        txtSifZbiren.Name = "tSifZbiren"

        txtDrugo1.Name = "tDrugo1"
        txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"
        txtPod1.Name = "tPod1"
        txtPod2.Name = "tPod2"
        txtPod3.Name = "tPod3"
        txtPod4.Name = "tPod4"
        txtPod5.Name = "tPod5"

        txtKolicOd.Name = "tKolicOd"
        txtKolicDo.Name = "tKolicDo"
        chRazbij.Name = "cRazbij"
        chPrikIskl.Name = "cPrikIskl"
        chPrikVredn.Name = "cPrikVredn"
        chPoEdMera.Name = "cPoEdMera"
        chPrikPakuv.Name = "cPrikPakuv"
        chPrikTezina.Name = "cPrikTezina"
        chPrikLok.Name = "cPrikLok"
        chUL.Name = "cUL"
        optKatal.Name = "cKatal"
        optCenaNsl1.Name = "cCenaNsl1"
        optCenaNsl2.Name = "cCenaNsl2"
        optCenaNsl3.Name = "cCenaNsl3"
        optCenaSpe.Name = "cCenaSpe"
        optCenaNab.Name = "cCenaNab"
        optPoslNab.Name = "cPoslNab"
        rbKatal.Name = "oKatal"
        rbNPSCena.Name = "oNPSCena"

        rbNabCena.Name = "oNabCena"
        rbPoslNab.Name = "oPoslNab"
        rbCenaNsl1.Name = "oCenaNsl1"
        rbCenaNsl2.Name = "oCenaNsl2"
        rbCenaNsl3.Name = "oCenaNsl3"
        rbCenaSpe.Name = "oCenaSpe"
        optgKatal.Name = "oGGKatal"
        optgCenaNsl1.Name = "oGCenaNsl1"
        optgCenaNsl2.Name = "oGCenaNsl2"
        optgCenaNsl3.Name = "oGCenaNsl3"
        optgCenaSpe.Name = "oGCenaSpe"

        txtKolkuMesta.Name = "tKolkuMesta"

        optNPS.Name = "oNPS"
        grboxKojaCena.Name = "gKojaCena"
        grboxKoiCeni.Name = "gKoiCeni"

        optPoNisto.Name = "oPoNisto"
        optPoKomint.Name = "oPoKomint"
        optPoTarifa.Name = "oPoTarifa"
        optPoBrand.Name = "opoBrand"
        optPoGrupa.Name = "oGrupa"
        optPoPodgrupa.Name = "oPodgrupa"

        grboxOpt.Name = "gOpt"
        lstPodr.Name = "olbPodr"
        chStavki.Name = "cStavki"
        chSiteArt.Name = "cSiteArt"
        chPrikZaliha.Name = "cPrikZaliha"
        chKarticki.Name = "cKarticki"
        chPrikZaedno.Name = "cPrikZaedno"

        chSkraten.Name = "cSkraten"
        chCrossTab.Name = "cCrossTab"
        chPrikIsklCross.Name = "cPrikIsklCross"
        optPrikVredn.Name = "oPrikVredn"
        optPrikPakuv.Name = "oPrikPakuv"
        optPrikTezina.Name = "oPrikTezina"
        optPrikKolic.Name = "oPrikKolic"

        txtKurs.Name = "tKurs"


    End Sub

    ''' <summary>
    ''' Restores focus after confirmation. Cenovnik always uses the unit field. Other reports use
    ''' the group field for CALNOREL. This differs from DrugoLoad, which only uses the group field for
    ''' TekZal.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        If sKojIzv <> "Cenovnik" Then
            If KojaFirma <> "CALNOREL" Then
                Me.ActiveControl = txtOrgEd
            Else
                Me.ActiveControl = txtGOrgEd
            End If
        Else
            Me.ActiveControl = txtOrgEd
        End If
    End Sub


    ''' <summary>
    ''' Passes 2.9 to ZgolemenaVisina and returns its result unchanged. The factor is the only value
    ''' this form supplies.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
            Return ZgolemenaVisina(2.9)
    End Function

    ''' <summary>
    ''' Binds the sort-field list to three entries: code, name and location. Each shows localized
    ''' text through getIme and carries a fixed key through getKod ("artikli", "ime", "Lokacija").
    ''' </summary>
    Private Sub PopolniListi()
        Dim aLista As System.Collections.ArrayList

        aLista = New System.Collections.ArrayList()
        Me.lstPodr.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)
        With aLista
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), "artikli"))
            .Add(New ArrListBox(resTek.GetStrRob("Ime"), "ime"))
            .Add(New ArrListBox(resTek.GetStrRob("Lokacija"), "Lokacija"))

        End With
        With Me.lstPodr
            .DataSource = aLista
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    ''' <summary>
    ''' Same binding as PopolniListi, with a fourth entry keyed "sto" between name and location.
    ''' Rebinding replaces the whole list, so a previous selection does not carry over.
    ''' </summary>
    Private Sub PopolniListi1()
        Dim aLista As System.Collections.ArrayList

        aLista = New System.Collections.ArrayList()
        Me.lstPodr.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)
        With aLista
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), "artikli"))
            .Add(New ArrListBox(resTek.GetStrRob("Ime"), "ime"))
            .Add(New ArrListBox(resTek.GetStrRob("sto"), "sto"))
            .Add(New ArrListBox(resTek.GetStrRob("Lokacija"), "Lokacija"))

        End With
        With Me.lstPodr
            .DataSource = aLista
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub
    ''' <summary>
    ''' Builds ParamEdOrgs from the unit and group text through UnvFunkcii.DajOrgEdPrivil, passing
    ''' txtOrgEd.Text in two argument positions. It then marks the report as unit-based and hands
    ''' over the array. It always returns True, so this step never stops the report from being
    ''' shown.
    ''' </summary>
    Protected Overrides Function IzvrsiPredPrikaz() As Boolean
        Dim ParamEdOrgs() As String
        UnvFunkcii.DajOrgEdPrivil(ParamEdOrgs, Me.txtOrgEd.Text, Me.txtGOrgEd.Text, "", _
        Me.txtOrgEd.Text, "", "")
        IzvestajotESoOrgEd = True
        SakamIzvZaOrgEd = ParamEdOrgs
        Return True
    End Function

End Class
