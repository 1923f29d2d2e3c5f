' Fills the article form from MojArtikl and writes some edits back to it. MojArtikl_DodeliOdObj
' runs when the article object raises DodeliOdObj. For a new article it first puts defaults on the
' object, then copies every field into the form's controls. It then fills the barcode, OEM and
' image areas and checks whether the user may change this article. The helper subs only change
' MojArtikl or one list. The Validated handlers at the end copy the name and unit fields from the
' controls back to the object.
Option Strict Off
Option Explicit On 

Partial Public Class MaskArt
    Inherits MaskOpst


    ''' <summary>
    ''' Copies MojArtikl into the form's controls. Order matters: defaults for a new article and
    ''' values taken from the declaration are set on the object before any field is read. A new
    ''' article therefore shows them as if they had been stored. Some steps also change the object
    ''' itself (RokKontrDali, DaliSurov, subgroup), not only the display.
    ''' </summary>
    Private Sub MojArtikl_DodeliOdObj() Handles MojArtikl.DodeliOdObj
        Dim i As Integer
        Dim kolku As Integer
        Dim strNom As String
        With MojArtikl
            ' PredloziFio sets DeklArt, and PrevzOdDekl then runs after it. So a declaration
            ' copied from the neighbouring article replaces the default text.
            If .SostObj = SostDataObj.DefiniranNov Then
                If TekParam.PosebniMaski = PosebniMaskiMozni.Welrefen Then
                    PredloziFio()
                ElseIf TekParam.PosebniMaski = PosebniMaskiMozni.IXVORO Then
                    PredloziTarKomUsl()
                End If
                If bPrevzDekl12 = "D" Then
                    PrevzOdDekl()
                End If
            End If
            ' BarKodovi must be an array here, but it may be empty. An empty array gives kolku =
            ' -1, so sBarKodiDrg is sized to hold no entries and the barcode loop below does not
            ' run.
            kolku = UBound(.BarKodovi)
            ReDim sBarKodiDrg(kolku)
            txtSifra.Text = .Sifra_Art
            txtIme.Text = .ImeArt
            txtEdM.Text = .EdM
            ' The unit list is only filled when one of these three settings is on. An unknown unit
            ' code, whose name comes back blank, is shown as an empty selection instead of a code
            ' with no name.
            If EdMSifri = "D" OrElse TekParam.DM5 = "D" OrElse TekParam.UpMalArt = True Then
                Dim strIme As String = BazaEdmeri.DajIme(.EdM).Trim
                If strIme = "" Then
                    lstEdMera.NajdiPrikazi("", "")
                Else
                    lstEdMera.NajdiPrikazi(.EdM, strIme)
                End If
            End If
            txtAltEdM.Text = .Alt_EdM
            txtSifKom.Text = .Kto
            ' Keeps the loaded account code in bOrigKto, apart from the text box, which the user
            ' may edit.
            bOrigKto = .Kto
            txtMatUsl.Text = .SMatUsl
            If ResNasi.Kultura = "MK" Then
                txtMakProiz.Text = .MakProiz
            End If
            txtCarBr.Text = .CarBroj
            txtMarza.Text = .Marza.ToString
            txtVolumen.Text = .Volumen.ToString
            txtLokac.Text = .Lokacija
            txtPopustM.Text = .PopusMar
            txtMinS.Text = .SMin_Sost.ToString
            txtMaxS.Text = .SMax_Sost.ToString
            txtOptS.Text = .SOpt_Sost.ToString
            txtImakomerc.Text = .Imakomerc.ToString
            txtImabroevi.Text = .Imabroevi.ToString
            txtKoef.Text = .Koef.ToString
            txtProcKalo.Text = .ProcKalo.ToString
            txtTezina.Text = BazaArtikl.PresmTezinaZaPrikaz(.Tezina).ToString(bFormatTez)
            txtBruto.Text = BazaArtikl.PresmTezinaZaPrikaz(.BrutoTezina).ToString(bFormatTez)
            txtSodrziEd.Text = .SodrziEd.ToString
            txtProcAlkoh.Text = .ProcAlkoh.ToString
            txtMultiFaktor.Text = .ProcAlkoh.ToString("0.###")
            ' With serial-numbered material documents turned on, the stored value "S" is displayed
            ' as "D". Only the text box changes here; the object keeps "S".
            If TekParam.MatDokSoSerBr = "D" AndAlso .RokKontrDali = "S" Then
                txtRokKontrDali.Text = "D"
            Else
                txtRokKontrDali.Text = .RokKontrDali
            End If
            ' This check runs after the one above, so for a new article with bDefRokKontr = "D"
            ' the object and the box both end up as "D", whatever was chosen before.
            If MojArtikl.SostObj = SostDataObj.DefiniranNov AndAlso bDefRokKontr = "D" Then
                .RokKontrDali = "D"
                txtRokKontrDali.Text = .RokKontrDali
            End If
            txtKolkuDrg.Text = .KolkuDrg.ToString
            txtDogcena.Text = .Dogcena.ToString
            txtMalcena.Text = .Malcena.ToString
            txtGotcena.Text = .Gotcena.ToString
            txtSpecena.Text = .Specena.ToString
            bOrigSpeCena = .Specena
            txtFakturna.Text = .Fakturna.ToString
            txtPCena4.Text = .PCena4.ToString
            txtPCena5.Text = .PCena5.ToString
            txtPCena6.Text = .PCena6.ToString
            ' Malcena is read as a number here: 2 shows "R", 1 shows "T", and any other value, 0
            ' included, leaves the field blank.
            If bFondSpec = "D" Then
                If MojArtikl.Malcena = 2 Then
                    txtRefTend.Text = "R"
                ElseIf MojArtikl.Malcena = 1 Then
                    txtRefTend.Text = "T"
                Else
                    txtRefTend.Text = ""
                End If
            End If
            txtSifra_VelSkala.Text = .Sifra_VelSkala
            lblIme_VelSkala.Text = BazaVelicSkala.ImeDaj(.Sifra_VelSkala)
            txtForsBoja.Text = .ForsBoi
            txtForsVelic.Text = .ForsVelic
            lstSifBrand.Text = .DrgPodel
            txtSpecRabat.Text = .SpecRabat.ToString
            txtSpecRabatOd.Value = .SpecRabatOd.Date
            txtSpecRabatDo.Value = .SpecRabatDo.Date
            txtUces.Text = .Uces.ToString
            txtRokTraDen.Text = .RokTraDen.ToString
            txtCarProcKata.Text = .CarProcKata.ToString("0.##")

            txtSifAmb.Text = .Sifra_Amb
            txtAktiven.Text = .Aktiven
            ' This changes the object, not just the display. When bDaliSurov is "M", a stored "T"
            ' turns into "N" before it is shown, so a later save would write "N".
            If bDaliSurov = "M" AndAlso .DaliSurov = "T" Then
                .DaliSurov = "N"
            End If
            txtDaliSurov.Text = .DaliSurov
            txtImaPaleti.Text = .ImaPaleta.ToString
            txtSif_Depoz_Amb.Text = .Sif_Depoz_Amb.ToString
            txtKtoAnal.Text = .Kto_Anal.ToString
            Dim strIskluci As String = .Iskluci
            If strIskluci = "D" Then
                chkIskluci.Checked = True
            Else
                chkIskluci.Checked = False
            End If

            txtDeklArt.Text = .DeklArt
            txtParcVoArt.Text = .SodrziEd.ToString
            ' Only "D" and "N" decide the checkbox directly. Any other value, blank included,
            ' falls back to TekParam.RabatArtDali, where "A" means checked.
            Select Case (.RabatDali)
                Case "D"
                    chkDozvoliRabat.Checked = True
                Case "N"
                    chkDozvoliRabat.Checked = False
                Case Else
                    If TekParam.RabatArtDali = "A" Then
                        chkDozvoliRabat.Checked = True
                    Else
                        chkDozvoliRabat.Checked = False
                    End If
            End Select
            txtVoPDA.Text = .VoPDA
            txtAltSifra.Text = .AltSifra
            txtAltIme.Text = .AltIme
            txtAltIme2.Text = .AltIme2
            txtImeArt2.Text = .ImeArt2
            txtPDA_Ime.Text = .PDA_Ime
            txtAvtNar.Text = .AvtNar.ToString
            If TekParam.DaliStil = "D" Then
                txtStil.Text = .AltIme2
                lblImeStil.Text = BazaStilovi.ImeDaj(.AltIme2)
            End If
            strNom = .Nom

            lblImeAmb.Text = ""
            ' Copies all kolku + 1 barcodes into sBarKodiDrg, which was sized to match at the top
            ' of this sub. The list-filling loop further down reads this copy.
            Array.Copy(.BarKodovi, sBarKodiDrg, kolku + 1)
            ' With CenaNabSifrovnik and bNabcSifrPrikNeto set, the purchase price is shown without
            ' the tariff's base percent. For example, Nabavna 118 with ProcOsn 18 gives 118 / 1.18
            ' = 100, rounded to four decimals. If the price is zero or the tariff can't be loaded,
            ' the field is left blank.
            If TekParam.CenaNabSifrovnik = "D" Then
                If bNabcSifrPrikNeto = "D" Then
                    If .Nabavna = 0 Then
                        txtPresmNabCena.Text = ""
                    Else
                        Dim oTari As BazaTarifi
                        Dim oGr As Greski
                        oTari = New BazaTarifi
                        If oTari.Podigni(.Sifra_Tar, PodigniOpcii.Postoecki, oGr) Then
                            txtPresmNabCena.Text = System.Math.Round(.Nabavna / (1 + oTari.ProcOsn / 100), 4).ToString
                        Else
                            txtPresmNabCena.Text = ""
                        End If
                    End If
                Else
                    txtPresmNabCena.Text = .Nabavna.ToString
                End If
            End If
            ' This runs after the block above, so with UpMal on, the raw Nabavna is shown whatever
            ' that block set.
            If TekParam.UpMal = True Then
                txtPresmNabCena.Text = .Nabavna.ToString
            End If
            txtSifra_ATC.Text = .Sifra_ATC
            lblImeATC.Text = ""
            lstDrugo1.NajdiPrikazi(.Drugo1, .ImeDrugo1)
            lstDrugo2.NajdiPrikazi(.Drugo2, .ImeDrugo2)
            lstDrugo3.NajdiPrikazi(.Drugo3, .ImeDrugo3)
            lstDrugo4.NajdiPrikazi(.Drugo4, .ImeDrugo4)
            lstDrugo5.NajdiPrikazi(.Drugo5, .ImeDrugo5)
            lstDrugo6.NajdiPrikazi(.Drugo6, .ImeDrugo6)
            lstDrugo7.NajdiPrikazi(.Drugo7, .ImeDrugo7)
            ' Must run after lstDrugo7 is filled, because it reads the code selected there.
            NapolniLstKaraktZaDrugo7(lstDrugo7.SelektiranaSifra(), .Sifra_Art)

            lstDivizija.NajdiPrikazi(.Sifra_div, .ImeDivizija)
            lstSifTar.NajdiPrikazi(.Sifra_Tar, .ImeTarifa)
            bOrigSifra_Tar = .Sifra_Tar
            lstSifHier.NajdiPrikazi(.Sifra_KHier, .ImeKHier)

            ' With TekGrPgrSys on, the subgroup comes from the article code. A new code "1234567"
            ' gets subgroup "123456", and a code shorter than six characters gets none. For an
            ' article loaded from the base, txtTekPGr is reset when the code no longer starts with
            ' it. The subgroup list is locked, since the code sets the subgroup.
            If TekParam.TekGrPgrSys = "D" Then
                If .SostObj = SostDataObj.DefiniranNov Then
                    If txtSifra.Text.Trim.Length >= 6 Then
                        Dim sPodgr As String
                        sPodgr = txtSifra.Text.Trim.Substring(0, 6)
                        .Podgr_Stavi(sPodgr, BazaPodgrupi.ImeDaj(sPodgr))
                    End If
                ElseIf .SostObj = SostDataObj.DefiniranOdBaza Then
                    If txtTekPGr.Text.Trim <> "" AndAlso Not txtSifra.Text.StartsWith(txtTekPGr.Text.Trim) Then
                        ' Codes shorter than six characters give the whole code as the subgroup.
                        txtTekPGr.Text = txtSifra.Text.Substring(0, System.Math.Min(6, txtSifra.Text.Length)).Trim
                        lblImeTekPGr.Text = BazaPodgrupi.ImeDaj(txtTekPGr.Text)
                    End If
                End If
                lstSifPodg.Enabled = False
            End If
            lstSifPodg.NajdiPrikazi(.Sifra_podg, .ImePodgrupa)
            If TekParam.PodgrupiKakoTugaSifra = "D" Then
                txtSifPodg.Text = .Sifra_podg
                lblImePodg.Text = BazaPodgrupi.ImeDaj(.Sifra_podg)
            End If
            lstSifBrand.NajdiPrikazi(.DrgPodel, .ImeBrand)
            lblImeKom.Text = .ImeDobav
            If TekParam.KatPriorVidObj = "D" Then
                lstKatPriorVidObj.CekirajOdLista(.KatPriorVidObj)
            End If

            txtTipArtZal.Text = .Sifra_TipArtZal
            lblImeTipArtZal.Text = BazaTipArtZal.ImeDaj(.Sifra_TipArtZal)
            txtLayOutUnit.Text = .Sifra_LayOutUnit
            lblImeLayOutUnit.Text = BazaLayOutUnit.ImeDaj(.Sifra_LayOutUnit)
            If .PrivLabel = "D" Then
                chkPrivLabel.Checked = True
            Else
                chkPrivLabel.Checked = False
            End If
            txtKategArt.Text = .KategArt
            txtIzvorNab.Text = .IzvorNab
            If .SeVodiNaZaliha = "N" Then
                chkSeVodiNaZal.Checked = False
            Else
                chkSeVodiNaZal.Checked = True
            End If
            If .BlokadaPopust = "D" Then
                chkBlokadaPop.Checked = True
            Else
                chkBlokadaPop.Checked = False
            End If
            txtPresmGrupa.Text = .Broj_PresmGrupa.ToString
            bOrigPresmGrupa = .Broj_PresmGrupa
            txtPatMan.Text = .Sifra_Pat_Man
            lblImePatMan.Text = BazaPatnici.ImeDaj(.Sifra_Pat_Man)
            txtPatRef.Text = .Sifra_Pat_Ref
            lblImePatRef.Text = BazaPatnici.ImeDaj(.Sifra_Pat_Ref)
            txtTipEtik.Text = .TipEtiketa

            txtSirina.Text = .ASirina
            txtVisina.Text = .AVisina
            txtDolzina.Text = .ADolzina
            PresmPrikVolumen()
            txtPodTipUsl.Text = .PodTipUsl
            txtKolicZaNar.Text = .MultiFaktorNar.ToString("0.##")

            txtArtSabl.Text = .Sifra_Art_Sablon
            txtDatArtPoc.Value = .Datum_Art_Poc
            txtDatArtKr.Value = .Datum_Art_Kr

            txtDatArtMozeNarPoc.Value = .Datum_Art_MozeNar_Poc
            txtDatArtMozeNarKr.Value = .Datum_Art_MozeNar_Kr

            txtDatArtMozePriemPoc.Value = .Datum_Art_MozePriem_Poc
            txtDatArtMozePriemKr.Value = .Datum_Art_MozePriem_Kr
            If .Sezonski = "D" Then
                chkSezonski.Checked = True
            Else
                chkSezonski.Checked = False
            End If
            If .StatusArt = "D" Then
                chkStatusArt.Checked = True
            Else
                chkStatusArt.Checked = False
            End If
            If .Promotiven = "D" Then
                chkPromotiven.Checked = True
            Else
                chkPromotiven.Checked = False
            End If
            txtGrupa_GrOrg.Text = .Grupa_GrOrg.ToString
            ' A group number of zero means no group, so it is shown as an empty box instead of
            ' "0".
            If txtGrupa_GrOrg.Text = "0" Then
                txtGrupa_GrOrg.Text = ""
            End If
            lblImeGrp.Text = ""

            txtGrupa_Marza.Text = .Grupa_Marza.ToString
            If txtGrupa_Marza.Text = "0" Then
                txtGrupa_Marza.Text = ""
            End If
            lblImeGrpMarza.Text = ""
            txtZemja.Text = Konv.ObjVoStr(.Sifra_Zemja)
            ' A country code of "0" or blank is shown as an empty box.
            If txtZemja.Text = "0" OrElse txtZemja.Text = "" Then
                txtZemja.Text = ""
            End If
            lblImeZemja.Text = ""
            txtTipEtalon.Text = Konv.ObjVoStr(.Tip_Etalon).Trim
            txtKolicEtalon.Text = Konv.ObjVoStr(.Kolic_Etalon)
            txtDenZaRokIspor.Text = Konv.ObjVoStr(.DenZaRokIspor)
            txtBrivalin.Text = Konv.ObjVoStr(.Brivalin)
            lblImeCarBr.Text = BazaCBroevi.ImeDaj(.CarBroj)
        End With

        ' The name labels for these lists are cleared after the lists are filled. Only the lists
        ' themselves show the selection.
        lblImeDr1.Text = ""
        lblImeDr2.Text = ""
        lblImeDr3.Text = ""
        lblImeDr4.Text = ""
        lblImeDr5.Text = ""
        lblImeDr6.Text = ""
        lblImeDr7.Text = ""
        lblImeBrand.Text = ""
        lblImeTar.Text = ""

        ' Stock for this code is looked up in organisation "1" when SifAvtoDel is on. Otherwise it
        ' is looked up in TekParam.DefOrg, and that call also fills cena. The price is only shown
        ' when OrgNezavis is "D".
        If TekParam.SifAvtoDel = "D" Then
            lbltxtZaliha.Text = UnvMater.NajdiZal("1", txtSifra.Text).ToString
        ElseIf OrgNezavisCenKat = "D" AndAlso TekParam.DefOrg <> "" Then
            Dim cena As Decimal
            lbltxtZaliha.Text = UnvMater.NajdiZal(TekParam.DefOrg, txtSifra.Text, cena).ToString
            If TekParam.OrgNezavis = "D" Then
                txtProdCena.Text = cena.ToString
            End If

        End If


        ' The barcode list's columns depend on the settings. NomSoPak "D" gives four columns:
        ' code, quantity, pack price and description. "P" gives code and quantity. Otherwise
        ' ArtOpisBar "D" gives code and description; AvtoDelPL gives eight columns with the code
        ' in the fifth; anything else gives code, Drugo2, Ime_2 and quantity. The main code, when
        ' set, comes first with placeholder values, so each row has as many cells as the barcode
        ' rows.
        lstBarKod.PocniCrtanje()
        lstBarKod.BrisiLista()

        Dim strRedicav() As String

        If strNom <> "" Then
            If TekParam.NomSoPak = "D" Then
                strRedicav = New String() {strNom, "0", "0", ""}
            ElseIf TekParam.NomSoPak = "P" Then
                strRedicav = New String() {strNom, "0"}
            Else
                If TekParam.ArtOpisBar = "D" Then
                    strRedicav = New String() {strNom, ""}
                Else
                    If TekParam.AvtoDelPL Then
                        strRedicav = New String() {"", "", "", "", strNom, "", "", ""}
                    Else
                        strRedicav = New String() {strNom, "", "", ""}
                    End If
                End If
            End If
            lstBarKod.DodajRedica(strRedicav)
        End If
        For i = 0 To kolku
            If TekParam.NomSoPak = "D" Then
                strRedicav = New String() {Konv.ObjVoStr(sBarKodiDrg(i).Nom).Trim, sBarKodiDrg(i).ZaKolic.ToString, sBarKodiDrg(i).CenaPak.ToString, _
                    Konv.ObjVoStr(sBarKodiDrg(i).OpisPak)}
            ElseIf TekParam.NomSoPak = "P" Then
                strRedicav = New String() {Konv.ObjVoStr(sBarKodiDrg(i).Nom).Trim, sBarKodiDrg(i).ZaKolic.ToString}
            Else
                If TekParam.ArtOpisBar = "D" Then
                    strRedicav = New String() {Konv.ObjVoStr(sBarKodiDrg(i).Nom).Trim, Konv.ObjVoStr(sBarKodiDrg(i).OpisPak)}
                Else
                    If TekParam.AvtoDelPL Then
                        Dim strGod, strMes, strBarBrand, strBarBru As String
                        ' ZaKolic and CenaPak are turned into the month and year text by
                        ' NajdiGodMesSpec, and those fill the last two columns. NajdiBarBrand
                        ' fills the first two columns from Drugo2.
                        NajdiGodMesSpec(sBarKodiDrg(i).ZaKolic, strMes)
                        NajdiGodMesSpec(sBarKodiDrg(i).CenaPak, strGod)
                        NajdiBarBrand(sBarKodiDrg(i).Drugo2, strBarBrand, strBarBru)
                        strRedicav = New String() {strBarBrand, strBarBru, Konv.ObjVoStr(sBarKodiDrg(i).Drugo2).Trim, Konv.ObjVoStr(sBarKodiDrg(i).Ime_2).Trim, Konv.ObjVoStr(sBarKodiDrg(i).Nom).Trim, Konv.ObjVoStr(sBarKodiDrg(i).OpisPak).Trim, strMes, strGod}
                    Else
                        strRedicav = New String() {Konv.ObjVoStr(sBarKodiDrg(i).Nom).Trim, Konv.ObjVoStr(sBarKodiDrg(i).Drugo2), _
                         Konv.ObjVoStr(sBarKodiDrg(i).Ime_2), sBarKodiDrg(i).ZaKolic.ToString}
                    End If
                End If
            End If
            lstBarKod.DodajRedica(strRedicav)
        Next
        ' Adds a row with no values after the last barcode, then ends drawing without moving focus
        ' to the list.
        lstBarKod.DodajRedica()
        lstBarKod.ZavrsiCrtanjeBezFokus()
        lstBarKod.PocniBezFokus()
        txtNomPakuv.Text = MojArtikl.BarKodPakuv
        txtDenIsp.Text = MojArtikl.DenIspor
        txtPoteklo.Text = MojArtikl.PotekloArt
        txtDolzinaPak.Text = MojArtikl.DolzinaPak
        txtSirinaPak.Text = MojArtikl.SirinaPak
        txtVisinaPak.Text = MojArtikl.VisinaPak
        txtDolzinaPal.Text = MojArtikl.DolzinaPal
        txtSirinaPal.Text = MojArtikl.SirinaPal
        txtVisinaPal.Text = MojArtikl.VisinaPal
        txtProizvoditel.Text = MojArtikl.Proizvoditel
        txtAmbalaza.Text = MojArtikl.Ambalaza
        ' The OEM list is only refilled when OEM numbers are turned on. Otherwise it keeps
        ' whatever it showed before.
        If TekParam.OEMDali Then
            DodeliOEM()
        End If
        PodigniSlika()

        ' An undefined article skips the access check. If the configuration does not allow changes
        ' to this article under "KATART", the user is told and PonistiPriPotvrda is set. Otherwise
        ' the transfer and shift settings are taken from the configuration entry.
        If MojArtikl.SostObj <> SostDataObj.Nedefiniran Then
            Dim odm As SrvKonfObj.NasKonfMaticObj
            If SrvKonfObj.MozeVoOvojObjVidiMatic("KATART", txtSifra.Text.Trim, "S", odm) = False Then
                Msg.Kazi("nedozv-ovoj-obj", PrefixDaKod & "ne-moze-vns-izm")
                PonistiPriPotvrda = True
            Else
                OdmaPrenos = odm.OdmaPrenos
                Turni = odm.Turni
                PonistiPriPotvrda = False
            End If
        End If
        ' The cmdGrKup button is shown only for an article loaded from the base. New and undefined
        ' articles hide it.
        If MojArtikl.SostObj <> SostDataObj.DefiniranOdBaza Then
            cmdGrKup.Visible = False
        Else
            cmdGrKup.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds lstOEM with one row per OEM number of the article, trimmed, plus a closing empty
    ''' row. When KatartOEM is Nothing, MaxOEM is -1, so the loop is skipped and only the empty row
    ''' is added.
    ''' </summary>
    Private Sub DodeliOEM()
        With lstOEM
            .PocniCrtanje()
            .BrisiLista()
            Dim MaxOEM As Integer
            Dim arKatartOEM As BazaArtikl.KatartOemStru()
            arKatartOEM = MojArtikl.KatartOEM
            If arKatartOEM Is Nothing Then
                MaxOEM = -1
            Else
                MaxOEM = arKatartOEM.Length - 1
            End If
            Dim i As Integer
            Dim strStavka() As String


            For i = 0 To MaxOEM
                strStavka = New String() {arKatartOEM(i).OEMBroj.Trim}
                .DodajRedica(strStavka)
            Next


            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
    End Sub

    ''' <summary>
    ''' Copies the declaration and the Drugo1 and Drugo2 values from the article whose code is one
    ''' lower. For example, code "125" looks up "124", after that number is passed through
    ''' SrediSifra with the width TekParam.ArtSir. If that article can't be loaded, nothing changes.
    ''' </summary>
    Private Sub PrevzOdDekl()
        Dim VisokaInt As String
        Dim ObjDekl As BazaArtikl
        Dim oGr As Greski

        VisokaInt = TekProm.SrediSifra((Konv.TxtVoInt(MojArtikl.Sifra_Art) - 1).ToString, TekParam.ArtSir)
        ObjDekl = New BazaArtikl
        With ObjDekl
            If .Podigni(VisokaInt, PodigniOpcii.Postoecki, oGr) Then
                If TekParam.PosebniMaski = PosebniMaskiMozni.Welrefen Then
                    ' For Welrefen an empty declaration is not copied, so the default from
                    ' PredloziFio stays.
                    If .DeklArt <> "" Then
                        MojArtikl.DeklArt_Stavi = .DeklArt
                    End If
                Else
                    MojArtikl.DeklArt_Stavi = .DeklArt
                End If
                MojArtikl.Drugo1_Stavi = .Drugo1
                MojArtikl.Drugo2_Stavi = .Drugo2
            End If
        End With
    End Sub

    ''' <summary>
    ''' Puts default values for a new article on MojArtikl: the unit, the tariff and a declaration
    ''' template chosen by country, plus fixed material and origin flags. The first barcode is set
    ''' to the article's own code. An empty or missing barcode array becomes a one-element array;
    ''' otherwise only element 0 is replaced and the rest are kept.
    ''' </summary>
    Private Sub PredloziFio()
        With MojArtikl
            If TekParam.DrzavaE = RegSet.Drzavi.Albanija OrElse TekParam.DrzavaE = RegSet.Drzavi.Kosovo Then
                .Edm_Stavi = "cope"
                .Sifra_Tar_Stavi = "001"
                .DeklArt = "Viscose %" & ControlChars.CrLf & "Cotton %" & ControlChars.CrLf & "Elastin %"
            Else
                .Edm_Stavi = "Kom"
                .Sifra_Tar_Stavi = "018"
                .DeklArt = "Viskoza %" & ControlChars.CrLf & "Pamuk %" & ControlChars.CrLf & "Elastin %"
            End If
            .SMatUsl_Stavi = "M"
            .MakProiz_Stavi = "N"
            Dim barkod As ABarKod
            barkod.Nom = MojArtikl.Sifra_Art
            barkod.Drugo2 = ""
            barkod.Ime_2 = ""
            barkod.ZaKolic = 0
            If .BarKodovi Is Nothing OrElse .BarKodovi.Length = 0 Then
                .BarKodovi = New ABarKod() {barkod}
            Else
                .BarKodovi(0) = barkod
            End If
        End With
    End Sub
    ''' <summary>
    ''' Puts default values on a new article: unit, material/service flag, origin flag and tariff
    ''' "001". Nothing else on it is changed.
    ''' </summary>
    Private Sub PredloziTarKomUsl()
        With MojArtikl
            .Edm_Stavi = "Kom"
            .SMatUsl_Stavi = "M"
            .MakProiz_Stavi = "N"
            .Sifra_Tar_Stavi = "001"
        End With
    End Sub

    ''' <summary>
    ''' Copies the edited name back to the object once the text box passes validation.
    ''' </summary>
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MojArtikl.ImeArt = txtIme.Text
    End Sub
    ''' <summary>
    ''' The text box and lstEdMera below both write EdM, so whichever of the two validates last sets
    ''' the value.
    ''' </summary>
    Private Sub txtEdM_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEdM.Validated
        MojArtikl.EdM = txtEdM.Text
    End Sub

    Private Sub lstEdMera_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstEdMera.Validated
        MojArtikl.EdM = lstEdMera.SelektiranaSifra
    End Sub

    ''' <summary>
    ''' Copies the alternative unit back to the object without any check.
    ''' </summary>
    Private Sub txtAltEdM_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAltEdM.Validated
        MojArtikl.Alt_EdM = txtAltEdM.Text
    End Sub


End Class
