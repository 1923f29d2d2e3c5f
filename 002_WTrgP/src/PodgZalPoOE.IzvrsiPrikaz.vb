' Turns the filter form's controls into report parameters and launches one stock or price-list
' report through IzvrsiPrikaz. It first sets defaults, then reads check boxes, radio buttons and
' text boxes into local flags. It then picks the report kind in sKojIzv, fills OrgEd, KoiOE and
' KojaGOrgEd through VidiKoiOE, checks the user's price privileges and calls the matching IzvMater
' method. The two Validated handlers keep the single-unit and unit-group boxes mutually exclusive
' and switch panels and lists to match, so the form IzvrsiPrikaz reads is already consistent.
' sKojIzv, OrgEd, KoiOE, KojaGOrgEd and KoiCeni are not locals, so they keep their values between
' calls.
Imports WTrgP.IzgledMaterijali
Imports WTrgP.Konstanti
Imports WTrgP.Konv

Partial Public Class PodgZalPoOE
    Inherits PodgOpst

    ''' <summary>
    ''' Every flag gets a default first; most later control reads can only move a flag away from it.
    ''' The order of the later blocks matters, because the parallel-date block and the GTekZal price
    ''' picker overwrite values set before them.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()

        Dim KoiEvidP() As String
        Dim bDaliMozeIzbor As DaNe
        Dim PrecIzm As String
        Dim bCekiraniOE As Boolean
        Dim s_ccenaDolna, s_gcenaDolna, s_ccenaGorna, s_gcenaGorna As String
        Dim KoiVidProd, KoiProd, IizRed, CenaSoDanok As String
        Dim CenaGore As Integer
        Dim KoiCena As KojaCena
        Dim KasaRec As DaNe
        Dim KoiGCena As KojaCena
        Dim GrupPo As GrupirajPo
        Dim nBr As Integer
        Dim sDelArtIme As String
        Dim broJAMG As Integer
        Dim sKolArtView As String
        Dim SoLok As DaNe
        Dim ZaliTe As KojaZaliha
        Dim BrendOd, gDole, gGore, frupAMG As String
        Dim fupAMG() As String
        Dim DaliSoKatBroevi As DaNe
        Dim Pod As Podreduvanje = Podreduvanje.PoSifra
        Dim PoStilovi, DaliSoAltSif, PrikKasaRec, PrikLok, Pak, Tez, UlAlt, PrikVredn, Paralelna, KumulativPlus, DaliBezOE, NemaRazb, PrikEdMera As DaNe
        Dim TraZiv, TraDo, KoiT As String
        Dim DaliSoCeniProd As DaNe
        Dim KoliL As String
        Dim NePoShifra, DaliSoDan As DaNe
        Dim DaliBezKat As DaNe = DaNe.Da

        DaliSoKatBroevi = DaNe.Ne
        SoLok = DaNe.Ne
        nBr = -1
        DaliSoDan = DaNe.Da
        PrikVredn = DaNe.Ne
        Pak = DaNe.Ne
        Tez = DaNe.Ne
        UlAlt = DaNe.Ne
        PrikLok = DaNe.Ne
        KoiCena = KojaCena.Osnovna
        ' KoiT is the price label passed to ZalihaDatum, ZalParBaza and GrOrgEd; the price choices
        ' below replace it.
        KoiT = "Katalo{ka"
        ' PrecIzm and CenaSoDanok stay "N" unless a price option copies that price's tax flag into
        ' them.
        PrecIzm = "N"
        CenaSoDanok = "N"
        NemaRazb = DaNe.Da
        PrikKasaRec = DaNe.Da
        KasaRec = DaNe.Ne
        ' KoliL is replaced by txtKolkuMesta only when chPocnuvaSo is checked.
        KoliL = "6"
        KoiGCena = KojaCena.Osnovna
        bCekiraniOE = lstOrgEd.DaliECekirano()
        ' CenaGore reaches only GrOrgEd; it is 3 unless one KojaFirma value lowers it to 2.
        CenaGore = 3
        PrikEdMera = DaNe.Ne
        DaliSoCeniProd = DaNe.Ne
        GrupPo = GrupirajPo.PoNisto
        DaliBezOE = DaNe.Da
        ' These four flags start as "D" and each can only drop to "N", when its own named price is
        ' chosen and that price's tax flag is "N". Only ZalParBaza receives them.
        s_ccenaDolna = "D"
        s_ccenaGorna = "D"
        s_gcenaDolna = "D"
        s_gcenaGorna = "D"
        KumulativPlus = DaNe.Ne
        NePoShifra = DaNe.Ne
        Dim sTipProd As String
        Dim PrikSerBroj As DaNe = DaNe.Ne
        DaliSoAltSif = DaNe.Ne
        Paralelna = DaNe.Ne
        gDole = ""
        gGore = ""

        ' Surrounding quotes are stripped from the checked parallel-firm list before it is split
        ' on commas below.
        frupAMG = Konv.ObjVoStr(Replace(lstFirParal.DajCekiraniSoNavodnici(), "'", ""))

        BrendOd = txtBrandOd.Text

        bDaliMozeIzbor = DaNe.Da

        ' Replace with start 1 and count 1 turns only the first asterisk into "%", so "ab*c*"
        ' becomes "ab%c*"; sDelArtIme reaches only Cenovnik.
        sDelArtIme = Replace(txtImeArtDel.Text.Trim(), "*", "%", 1, 1)

        sTipProd = lstTipDokProd.DajCekiraniPoNovo()

        sKolArtView = ""

        PoStilovi = DaNe.Ne

        If (chPoStilovi.Checked) Then PoStilovi = DaNe.Da

        ' If neither language option is checked, sKolArtView stays empty; if both were checked,
        ' "EN" would win because it is tested last.
        If (optMak.Checked) Then sKolArtView = "MK"
        If (optEng.Checked) Then sKolArtView = "EN"

        ' The first checked firm becomes gDole and the second becomes gGore, for example "A,B,C"
        ' gives gDole "A" and gGore "B". UBound is one less than the item count, so a single firm
        ' leaves gGore empty and any third item is ignored.
        If (frupAMG IsNot Nothing) Then
            fupAMG = Split(frupAMG, ",")
            broJAMG = UBound(fupAMG)
            gDole = fupAMG(0)
            If (broJAMG > 0) Then
                gGore = fupAMG(1)
            End If

        End If

        ' These boxes are cleared before they are read later, so PrikVredn stays Ne when
        ' sPrikVredn is "N".
        If (sPrikVredn = "N") Then
            chPrikVredn.Checked = False
            optPrikVredn.Checked = False
        End If

        If (KojaFirma = "CALNOREL") Then
            CenaGore = 2
        End If

        If chSiteArt.Checked = True Then
            DaliSoCeniProd = DaNe.Da
        End If

        ' The short layout takes effect only for screen output.
        If chSkraten.Checked = True AndAlso btnEkran.Checked = True Then
            NePoShifra = DaNe.Da
        End If


        ' Cross-tab mode also turns on PrikSerBroj, which only GrOrgEd receives.
        If chCrossTab.Checked = True Then
            PrikSerBroj = DaNe.Da
        End If

        If chAltSifra.Checked = True Then
            DaliSoAltSif = DaNe.Da
        End If


        ' For one KojaFirma value, and only when chSite is unchecked, the range in txtTraOd and
        ' txtTraDo is passed on; otherwise TraDo and TraZiv stay Nothing.
        If KojaFirma = "VIOLA" AndAlso chSite.Checked = False Then
            TraDo = txtTraOd.Value.ToString()
            TraZiv = txtTraDo.Value.ToString()
        End If

        ' KoiCeni gets room for 11 entries and is filled in a fixed order. nBr is the index of the
        ' last filled entry, so two checked options give nBr = 1. The array is then cut to nBr + 1
        ' entries; with nothing checked, nBr stays -1 and the array ends up empty.
        ReDim KoiCeni(10)

        If (optCenaNsl1.Checked = True) Then
            nBr = nBr + 1
            KoiCeni(nBr).ImeCena = TekParam.CenaNaslov1.ToString().Trim()
            KoiCeni(nBr).DaliDanok = TekParam.Cena1SoDanok.ToString().Trim()
            KoiCeni(nBr).ImePole = "DogCena"
        End If


        If (optCenaNsl2.Checked = True) Then
            nBr = nBr + 1
            KoiCeni(nBr).ImeCena = TekParam.CenaNaslov2.ToString().Trim()
            KoiCeni(nBr).DaliDanok = TekParam.Cena2SoDanok.ToString().Trim()
            KoiCeni(nBr).ImePole = "MalCena"
        End If

        If (optCenaNsl3.Checked = True) Then
            nBr = nBr + 1
            KoiCeni(nBr).ImeCena = TekParam.CenaNaslov3.ToString().Trim()
            KoiCeni(nBr).DaliDanok = TekParam.Cena3SoDanok.ToString().Trim()
            KoiCeni(nBr).ImePole = "GotCena"
        End If

        If (optCenaSpe.Checked = True) Then
            nBr = nBr + 1
            KoiCeni(nBr).ImeCena = TekParam.CenaNaslovSpe.ToString().Trim()
            KoiCeni(nBr).DaliDanok = TekParam.CenaSpeSoDanok.ToString().Trim()
            KoiCeni(nBr).ImePole = "SpeCena"
        End If


        ' Catalogue price has an empty tax flag, while both purchase prices are marked "D".
        If (optKatal.Checked = True) Then
            nBr = nBr + 1
            KoiCeni(nBr).ImeCena = modPrv.resOpisi.GetStrRob("p-katal")
            KoiCeni(nBr).DaliDanok = ""
            KoiCeni(nBr).ImePole = "Cena"
        End If

        If (optCenaNab.Checked = True) Then
            nBr = nBr + 1
            KoiCeni(nBr).ImeCena = modPrv.resOpisi.GetStrRob("p-nabavna")
            KoiCeni(nBr).DaliDanok = "D"
            KoiCeni(nBr).ImePole = "Nabavna"
        End If

        If (optPoslNab.Checked = True) Then
            nBr = nBr + 1
            KoiCeni(nBr).ImeCena = modPrv.resOpisi.GetStrRob("p-posl_nabavna")
            KoiCeni(nBr).DaliDanok = "D"
            KoiCeni(nBr).ImePole = "PoslNabavna"
        End If

        ' Preserve keeps the filled entries, and the shrink drops the unused slots, so Cenovnik
        ' sees exactly nBr + 1 columns.
        ReDim Preserve KoiCeni(nBr)


        ' Only a fully unchecked tax box turns tax off; the indeterminate state still counts as
        ' with tax.
        If (chDanok.CheckState = CheckState.Unchecked) Then DaliSoDan = DaNe.Ne

        If (chRazbij.Checked = False) Then NemaRazb = DaNe.Ne

        If (chPoEdMera.Checked = True) Then
            PrikEdMera = DaNe.Da
        End If

        '*********** GrupirajPo
        If (optPoKomint.Checked = True) Then
            GrupPo = GrupirajPo.PoKomint
        ElseIf (optPoTarifa.Checked = True) Then
            GrupPo = GrupirajPo.PoTarifa
        ElseIf (optPoBrand.Checked = True) Then
            GrupPo = GrupirajPo.PoBrand
        ElseIf (optPoGrupa.Checked = True) Then
            GrupPo = GrupirajPo.PoGrupa
        ElseIf (optPoPodgrupa.Checked = True) Then
            GrupPo = GrupirajPo.PoPodgrupa
        End If


        ' Falling through all four options selects Negativni, so one stock filter is always set.
        If (optSite.Checked = True) Then
            ZaliTe = KojaZaliha.Site
        ElseIf (optNeNula.Checked = True) Then
            ZaliTe = KojaZaliha.NeNula
        ElseIf (optPoz.Checked = True) Then
            ZaliTe = KojaZaliha.Pozitivni
        ElseIf (optNula.Checked = True) Then
            ZaliTe = KojaZaliha.Nula
        Else
            ZaliTe = KojaZaliha.Negativni
        End If

        '*********** Pod
        If (lstPodr.TopIndex = 1) Then
            Pod = Podreduvanje.PoIme
        ElseIf (lstPodr.TopIndex = 2) Then
            Pod = Podreduvanje.PoKasa
        ElseIf (lstPodr.TopIndex = 3) Then
            Pod = Podreduvanje.PoLokacija
        End If

        '*********** Koja cena
        If (rbNabCena.Checked = True) Then
            KoiCena = KojaCena.NNabCena
            KoiT = "Pros. nabavna"
            PrecIzm = "D"
            CenaSoDanok = "D"
        ElseIf (rbPoslNab.Checked = True) Then
            KoiCena = KojaCena.NabCena
            KoiT = rbPoslNab.Text
            PrecIzm = "D"
            CenaSoDanok = "D"
        ElseIf (rbCenaNsl1.Checked = True) Then
            KoiCena = KojaCena.DogCena
            KoiT = TekParam.CenaNaslov1.ToString().Trim()
            PrecIzm = TekParam.Cena1SoDanok.ToString().Trim()
            CenaSoDanok = TekParam.Cena1SoDanok.ToString().Trim()
            If (TekParam.Cena1SoDanok.ToString().Trim() = "N") Then s_ccenaDolna = PrecIzm
        ElseIf (rbCenaNsl2.Checked = True) Then
            KoiCena = KojaCena.MalCena
            KoiT = TekParam.CenaNaslov2.ToString().Trim()
            PrecIzm = TekParam.Cena2SoDanok.ToString().Trim()
            CenaSoDanok = TekParam.Cena2SoDanok.ToString().Trim()
            If (TekParam.Cena2SoDanok.ToString().Trim() = "N") Then s_ccenaGorna = PrecIzm
        ElseIf (rbCenaNsl3.Checked = True) Then
            KoiCena = KojaCena.GotCena
            KoiT = TekParam.CenaNaslov3.ToString().Trim()
            PrecIzm = TekParam.Cena3SoDanok.ToString().Trim()
            CenaSoDanok = TekParam.Cena3SoDanok.ToString().Trim()
            If (TekParam.Cena3SoDanok.ToString().Trim() = "N") Then s_gcenaDolna = PrecIzm
        ElseIf (rbCenaSpe.Checked = True) Then
            KoiCena = KojaCena.SpeCena
            KoiT = TekParam.CenaNaslovSpe.ToString().Trim()
            PrecIzm = TekParam.CenaSpeSoDanok.ToString().Trim()
            CenaSoDanok = TekParam.CenaSpeSoDanok.ToString().Trim()
            If (TekParam.CenaSpeSoDanok.ToString().Trim() = "N") Then s_gcenaGorna = PrecIzm
        End If


        ' Cross-tab mode reads the opt* controls and normal mode reads the ch* controls. PrikLok
        ' can only be set in normal mode.
        If chCrossTab.Checked = True Then
            If (optPrikPakuv.Checked = True) Then Pak = DaNe.Da
            If (optPrikTezina.Checked = True) Then Tez = DaNe.Da
            If (chPrikIsklCross.Checked = False) Then PrikKasaRec = DaNe.Ne
            If (optPrikVredn.Checked = True) Then PrikVredn = DaNe.Da
            If (optUL.Checked = True) Then UlAlt = DaNe.Da
        Else
            If (chPrikPakuv.CheckState = CheckState.Checked) Then Pak = DaNe.Da
            If (chPrikTezina.CheckState = CheckState.Checked) Then Tez = DaNe.Da
            If (chPrikIskl.Checked = False) Then PrikKasaRec = DaNe.Ne
            If (chPrikVredn.Checked = True) Then PrikVredn = DaNe.Da
            If (chPrikLok.Checked = True) Then PrikLok = DaNe.Da
            If (chUL.Checked = True) Then UlAlt = DaNe.Da
        End If

        ' When bSM_NAB is set, the requested-date box is synced to chNaDatum so that the test
        ' below follows the main date option.
        If (bSM_NAB = True) Then

            If chNaDatum.Checked = True Then
                chNaBaranDatum.Checked = True
            Else
                chNaBaranDatum.Checked = False
            End If

        End If

        ' A requested date with average purchase price switches to the parallel calculation. This
        ' runs after the display flags were read and turns location, alternate units and weight
        ' back off.
        If (chNaBaranDatum.Checked = True AndAlso rbNabCena.Checked = True) Then
            Paralelna = DaNe.Da
            PrikLok = DaNe.Ne
            UlAlt = DaNe.Ne
            Tez = DaNe.Ne
        End If

        If (chPocnuvaSo.Checked = True) Then
            KasaRec = DaNe.Da
            KoliL = txtKolkuMesta.Text
        End If

        If chPrikZaedno.Checked = True Then
            KumulativPlus = DaNe.Da
        End If

        ' A price list keeps its kind. Otherwise, a date without parallel firms gives ZalNaDatum,
        ' checked parallel firms give ZalParBaza, a group code or checked units give GTekZal, and
        ' anything else gives TekZal. chKarticki then overrides all of these with ZalArtSoSerBr,
        ' which always takes the date.
        If sKojIzv <> "Cenovnik" Then
            If chNaDatum.Checked = True AndAlso lstFirParal.DaliECekirano() = False Then

                sKojIzv = "ZalNaDatum"
                IizRed = txtDatum.Value.ToString()
                If (chGroupArt.Checked = True) Then DaliSoKatBroevi = DaNe.Da

            ElseIf lstFirParal.DaliECekirano() = True Then

                sKojIzv = "ZalParBaza"

                If (chNaDatum.Checked = True) Then IizRed = txtDatum.Value.ToString()
                If (chGroupArt.Checked = True) Then DaliSoKatBroevi = DaNe.Da

            ElseIf txtGOrgEd.Text <> "" OrElse bCekiraniOE = True Then
                sKojIzv = "GTekZal"
            Else
                sKojIzv = "TekZal"
            End If

            If chKarticki.Checked = True Then
                sKojIzv = "ZalArtSoSerBr"
                IizRed = txtDatum.Value.ToString()
            End If

            If (chLok.Checked = True) Then SoLok = DaNe.Da
            ' The three unit fields are cleared first because VidiKoiOE leaves some of them
            ' untouched in each branch. Without this, values from the previous run could leak into
            ' this one.
            OrgEd = ""
            KoiOE = ""
            KojaGOrgEd = ""
            VidiKoiOE()

        End If


        ' DaliBezKat and DaliBezOE start as Da, so unchecking their boxes is what turns them off.
        If (chStavki.Checked = False) Then DaliBezKat = DaNe.Ne
        If (chPrikZaliha.Checked = False) Then DaliBezOE = DaNe.Ne

        ' GTekZal uses its own price picker. It overwrites KoiT and PrecIzm chosen above; if
        ' nothing is checked, KoiGCena stays Osnovna.
        If (sKojIzv = "GTekZal") Then


            If (optNPS.Checked = True) Then
                KoiGCena = KojaCena.DeviznaNPS

            ElseIf (optPNabC.Checked = True) Then
                KoiGCena = KojaCena.NabCena
                PrecIzm = "D"
            ElseIf (optgCenaNsl1.Checked = True) Then
                KoiGCena = KojaCena.DogCena
                KoiT = TekParam.CenaNaslov1.ToString().Trim()
                PrecIzm = TekParam.Cena1SoDanok.ToString().Trim()

            ElseIf (optgCenaNsl2.Checked = True) Then
                KoiGCena = KojaCena.MalCena
                KoiT = TekParam.CenaNaslov2.ToString().Trim()
                PrecIzm = TekParam.Cena2SoDanok.ToString().Trim()

            ElseIf (optgCenaNsl3.Checked = True) Then
                KoiGCena = KojaCena.GotCena
                KoiT = TekParam.CenaNaslov3.ToString().Trim()
                PrecIzm = TekParam.Cena3SoDanok.ToString().Trim()

            ElseIf (optgCenaSpe.Checked = True) Then
                KoiGCena = KojaCena.SpeCena
                KoiT = TekParam.CenaNaslovSpe.ToString().Trim()
                PrecIzm = TekParam.CenaSpeSoDanok.ToString().Trim()

            ElseIf (optgKatal.Checked = True) Then
                KoiGCena = KojaCena.Kataloska
                KoiT = "Katalo{ka"
                PrecIzm = ""

            ElseIf (optgNabCena.Checked = True) Then
                KoiGCena = KojaCena.NNabCena
                KoiT = "Pros. nabavna"
                PrecIzm = "D"
            End If


        End If

        Dim KoiPorVlez, Izlistan, Promotiven, Sezonsko As String

        ' The two privilege tests are exclusive: the NabavniCeni test runs only when KatCeniZal is
        ' not "N". Each rejection shows a message and leaves before any report is started. Only
        ' the report kinds listed are examined.
        If (TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.KatCeniZal) = "N") Then

            If (sKojIzv = "GTekZal") Then
                ' With KatCeniZal denied, the default Osnovna price and average purchase price are
                ' both refused, so a price that is allowed must be chosen explicitly.
                If (KoiGCena = KojaCena.Osnovna OrElse KoiGCena = KojaCena.NNabCena) Then
                    Msg.Por("NeKatalCena")
                    Exit Sub
                End If
            ElseIf (sKojIzv = "TekZal" OrElse sKojIzv = "ZalNaDatum" OrElse sKojIzv = "ZalParBaza") Then
                If (KoiCena = KojaCena.Osnovna OrElse KoiCena = KojaCena.NNabCena) Then
                    Msg.Por("NeKatalCena")
                    Exit Sub
                End If
            ElseIf (sKojIzv = "Cenovnik") Then
                If (optKatal.Checked = True) Then
                    Msg.Por("NeKatalCena")
                    Exit Sub
                End If
            End If


        ElseIf (TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N") Then

            If (sKojIzv = "GTekZal") Then
                If (optgKatal.Checked = True) Then
                    Msg.Por("NeKatalCena")
                    Exit Sub
                ElseIf (optgNabCena.Checked = True) Then
                    Msg.Por("NeNabCena")
                    Exit Sub
                End If
            ElseIf (sKojIzv = "TekZal" OrElse sKojIzv = "ZalNaDatum" OrElse sKojIzv = "ZalParBaza") Then
                ' For the catalogue price, the typed unit is loaded, and the report is refused if
                ' it exists and its NabFifo is "D". Any non-empty KoiOE is refused outright,
                ' whatever its units are.
                If (rbKatal.Checked = True) Then
                    Dim itfOE As New BazaOrgEd, grEr As Greski

                    If (txtOrgEd.Text <> "") Then
                        If (itfOE.Podigni(txtOrgEd.Text, PodigniOpcii.Postoecki, grEr) = True AndAlso itfOE.NabFifo = "D") Then
                            Msg.Por("NeKatalCena")
                            Exit Sub
                        End If
                    End If

                    If (KoiOE <> "") Then
                        Msg.Por("NeKatalCena")
                        Exit Sub
                    End If
                End If
            ElseIf (sKojIzv = "Cenovnik") Then
                If (optKatal.Checked = True) Then
                    Msg.Por("NeKatalCena")
                    Exit Sub
                End If
            End If


        End If

        ' An empty brand box falls back to the checked brands in lstBrand; BrendOd is used only by
        ' Cenovnik.
        If BrendOd = "" Then
            BrendOd = lstBrand.DajCekiraniPoNovo()
        End If

        ' Choosing catalogue or either purchase price as a price-list column turns off
        ' bDaliMozeIzbor.
        If (optKatal.Checked = True OrElse optCenaNab.Checked = True OrElse optPoslNab.Checked = True) Then
            bDaliMozeIzbor = DaNe.Ne
        End If

        ' A product range is read only when products are shown and not all of them are wanted;
        ' otherwise KoiProd and KoiVidProd stay Nothing for GrOrgEd.
        If chPrikProd.Checked = True AndAlso chSiteProd.Checked = False Then
            KoiProd = Convert.ToString(txtProdOd.Value)
            KoiVidProd = Convert.ToString(txtProdDo.Value)
        End If

        KoiPorVlez = OdrediDobav()

        Sezonsko = ""
        Promotiven = ""
        Izlistan = ""

        KoiEvidP = Nothing

        ' Without bSmIti, KoiEvidP stays Nothing and all three filters stay empty. Each filter is
        ' "D" when only its first box is checked, "N" when only its opposite box is checked, and
        ' empty when both or neither are.
        If (bSmIti = True) Then

            OdrOpcKoloni(KoiEvidP)

            If (chkSezonski.Checked = True AndAlso chkASezonski.Checked = False) Then
                Sezonsko = "D"
            ElseIf (chkSezonski.Checked = False AndAlso chkASezonski.Checked = True) Then
                Sezonsko = "N"
            End If

            If (chkPromotiven.Checked = True AndAlso chkAPromotiven.Checked = False) Then
                Promotiven = "D"
            ElseIf (chkPromotiven.Checked = False AndAlso chkAPromotiven.Checked = True) Then
                Promotiven = "N"
            End If

            If (chkIzlistan.Checked = True AndAlso chkNeIzlistan.Checked = False) Then
                Izlistan = "D"
            ElseIf (chkIzlistan.Checked = False AndAlso chkNeIzlistan.Checked = True) Then
                Izlistan = "N"
            End If

        End If


        ' Exactly one report runs, chosen by sKojIzv. Each IzvMater method takes its own parameter
        ' list, so a new option must be added to the matching call.
        If (sKojIzv = "TekZal") Then
            ' The waybill layout replaces the normal current-stock report only for TekZal.
            If (chTovList.Checked = True) Then
                IzvMater.TovListZalTek(KadeIzv, txtOrgEd.Text, txtArtOd.Text, txtArtDo.Text, txtGr.Text, txtPodg.Text, txtLok.Text, KoiPorVlez, ZaliTe, txtTar.Text.Trim(), txtBrandOd.Text.Trim(), txtSifZbiren.Text.Trim(), SoLok, PrikKasaRec, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, txtKolicOd.Text, txtKolicDo.Text, txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, TraDo, TraZiv, txtDivizija.Text, Pod, txtPod6.Text, txtPod7.Text)
            Else
                IzvMater.ZalihaTek(KadeIzv, txtOrgEd.Text, txtArtOd.Text, txtArtDo.Text, txtGr.Text, txtPodg.Text, txtLok.Text, KoiPorVlez, Pod, ZaliTe, DaliBezKat, DaliSoDan, txtTar.Text.Trim(), txtBrandOd.Text.Trim(), txtSifZbiren.Text.Trim(), SoLok, Pak, Tez, KoiCena, NemaRazb, PrikKasaRec, KasaRec, KoliL, PrikVredn, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, PrikEdMera, DaliSoCeniProd, UlAlt, PrikLok, GrupPo, txtKolicOd.Text, txtKolicDo.Text, txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, DaliSoAltSif, TraDo, TraZiv, txtDivizija.Text, Sezonsko, Promotiven, KoiEvidP, Izlistan, txtIzlistanOd.Value, txtIzlistanDo.Value, txtPod6.Text, txtPod7.Text)
            End If
        ElseIf (sKojIzv = "ZalArtSoSerBr") Then
            IzvMater.ZalArtSoSerBr(KadeIzv, txtOrgEd.Text, KoiOE, txtArtOd.Text, txtArtDo.Text, txtGr.Text, txtPodg.Text, txtLok.Text, txtKom.Text, Pod, ZaliTe, DaliBezKat, DaliSoDan, txtBrandOd.Text.Trim(), txtSifZbiren.Text.Trim(), SoLok, PrikLok, KoiCena, PrikKasaRec, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, txtKolicOd.Text, txtKolicDo.Text, txtSerBrOd.Text, txtSerBrDo.Text, IizRed, txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtDivizija.Text, txtPod6.Text, txtPod7.Text)
        ElseIf (sKojIzv = "ZalNaDatum") Then
            ' ZalihaDatum takes the unit fields from VidiKoiOE rather than the raw text boxes, so
            ' a group code reaches it as KojaGOrgEd.
            IzvMater.ZalihaDatum(KadeIzv, OrgEd, KoiOE, KojaGOrgEd, txtArtOd.Text, txtArtDo.Text, txtGr.Text, txtPodg.Text, txtLok.Text, txtKom.Text, Pod, ZaliTe, DaliSoDan, txtTar.Text.Trim(), txtBrandOd.Text.Trim(), txtSifZbiren.Text.Trim(), IizRed, DaliSoKatBroevi, DaliBezKat, Pak, Tez, KoiCena, KoiT, CenaSoDanok, NemaRazb, PrikKasaRec, PrikVredn, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, SoLok, PrikEdMera, DaliSoCeniProd, UlAlt, PrikLok, txtKolicOd.Text, txtKolicDo.Text, txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, Paralelna, txtKto.Text.Trim(), txtDivizija.Text, txtPod6.Text, txtPod7.Text)
        ElseIf (sKojIzv = "ZalParBaza") Then

            ' Only ZalParBaza receives the parallel-firm bounds gDole and gGore and the four
            ' per-price tax flags.
            IzvMater.ZalParBaza(KadeIzv, OrgEd, KoiOE, txtArtOd.Text, txtArtDo.Text, txtGr.Text, txtPodg.Text, txtLok.Text, txtKom.Text, Pod, ZaliTe, DaliSoDan, txtTar.Text.Trim(), txtBrandOd.Text.Trim(), txtSifZbiren.Text.Trim(), IizRed, Pak, Tez, KoiCena, KoiT, PrecIzm, NemaRazb, PrikKasaRec, PrikVredn, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, SoLok, UlAlt, PrikLok, s_ccenaDolna, s_ccenaGorna, s_gcenaDolna, s_gcenaGorna, gDole, KasaRec, KoliL, KumulativPlus, DaliSoKatBroevi, NePoShifra, txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, gGore, txtPod6.Text, txtPod7.Text)
        ElseIf (sKojIzv = "Cenovnik") Then

            ' Cenovnik gets the KoiCeni array with nBr as its last index, and the exchange rate
            ' converted from text by Konv.ObjVoDec.
            IzvMater.Cenovnik(KadeIzv, txtOrgEd.Text, txtArtOd.Text, txtArtDo.Text, txtGr.Text, txtPodg.Text, txtLok.Text, txtKom.Text, Pod, ZaliTe, DaliBezKat, DaliSoDan, KoiCeni, nBr, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, KasaRec, KoliL, GrupPo, txtKolicOd.Text, txtKolicDo.Text, DaliBezOE, txtGOrgEd.Text, txtTar.Text, BrendOd, txtSifZbiren.Text, PrikKasaRec, DaliSoCeniProd, Konv.ObjVoDec(txtKurs.Text), txtAktArt.Text.Trim(), bDaliMozeIzbor, txtDivizija.Text, sDelArtIme, sKolArtView, chPecKorica.Checked, txtTekstGore.Text.Trim(), PoStilovi)
        ElseIf (sKojIzv = "GTekZal") Then

            ' GrOrgEd uses KoiGCena from the group price picker, not KoiCena.
            IzvMater.GrOrgEd(KadeIzv, KoiOE, Pod, ZaliTe, txtArtOd.Text, txtArtDo.Text, KoiPorVlez, txtGr.Text, txtPodg.Text, txtLok.Text, DaliBezKat, KoiGCena, txtBrandOd.Text, txtSifZbiren.Text.Trim(), UlAlt, SoLok, Pak, Tez, NemaRazb, PrikKasaRec, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, PrikVredn, CenaGore, KasaRec, KoliL, PrikEdMera, DaliSoCeniProd, PrikLok, txtKolicOd.Text, txtKolicDo.Text, DaliSoDan, KoiT, PrecIzm, txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, PrikSerBroj, DaliSoAltSif, TraDo, TraZiv, txtDivizija.Text, chPrikProd.Checked, KoiProd, KoiVidProd, sTipProd, txtPod6.Text, txtPod7.Text)
        End If

        gDole = ""

        gGore = ""

    End Sub

    ''' <summary>
    ''' A typed single unit wins and leaves KoiOE empty. A group code sets KojaGOrgEd and clears
    ''' OrgEd. Otherwise the checked units in lstOrgEd are used. The caller clears all three fields
    ''' first, so any field a branch skips stays empty.
    ''' </summary>
    Private Sub VidiKoiOE()
        If txtOrgEd.Text.Trim() <> "" Then
            OrgEd = txtOrgEd.Text.Trim()
            KoiOE = ""
        ElseIf txtGOrgEd.Text.Trim() <> "" And txtOrgEd.Text.Trim() = "" Then
            ' The group code is joined to its name with a space.
            KojaGOrgEd = txtGOrgEd.Text.Trim() & " " & lblGImeOrgEd.Text.Trim()

            ' Without a date or parallel firms, the group is loaded and KoiOE becomes its unit
            ' list; if loading fails, KoiOE stays empty. In the other cases KoiOE holds the group
            ' code itself.
            If (chNaDatum.Checked = False AndAlso lstFirParal.DaliECekirano() = False) Then
                Dim itf As New BazaGrOrg, grEr As Greski
                With itf
                    If (.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, grEr) = True) Then
                        KoiOE = .DajNizaOrgEd
                    End If
                End With
            Else
                KoiOE = txtGOrgEd.Text.Trim()
            End If

            OrgEd = ""
        Else
            OrgEd = ""

            ' With a date or parallel firms checked, KoiOE stays empty here.
            If (chNaDatum.Checked = False AndAlso lstFirParal.DaliECekirano() = False) Then
                KoiOE = lstOrgEd.DajCekirani()
            End If


        End If
    End Sub


    ''' <summary>
    ''' A typed unit clears the group code and the unit checks, so only one unit source remains. It
    ''' also shows the single-price panel instead of the multi-price panel.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If (txtOrgEd.Text.Trim() <> "") Then
            txtGOrgEd.Text = ""
            lstOrgEd.Decekiraj()
            grboxKoiCeni.Visible = False
            grboxKojaCena.Visible = True
            ' Cross-tab is switched off for a single unit in both branches. With a date, grouping
            ' is also forced to PoNisto and its options are hidden.
            If (chNaDatum.Checked = True) Then
                optPoNisto.Checked = True
                grboxOpt.Visible = False
                chCrossTab.Checked = False
                chCrossTab.Visible = False
            Else
                grboxOpt.Visible = True
                chCrossTab.Checked = False
                chCrossTab.Visible = False
            End If
        Else
            ' Clearing the unit brings cross-tab back, unless a date is set.
            If (chNaDatum.Checked = False) Then chCrossTab.Visible = True
        End If

        ' Lists and the chStavki caption follow the date and group state: PopolniListi with its
        ' caption in one case, PopolniListi1 with the other caption in the other.
        If ((chNaDatum.Checked = True) OrElse (txtGOrgEd.Text <> "")) Then
            chStavki.Text = resTek.GetStrRob("p-zb_orged")
            PopolniListi()
        Else
            PopolniListi1()
            chStavki.Text = resTek.GetStrRob("p-stavki")
        End If
    End Sub

    ''' <summary>
    ''' A group code clears the single-unit box, mirroring txtOrgEd_Validated. An empty code hides
    ''' the unit list and the multi-price panel, and turns off the product section.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated

        If (txtGOrgEd.Text.Trim() <> "") Then
            txtOrgEd.Text = ""
            chStavki.Text = resTek.GetStrRob("p-zb_orged")
            If (chNaDatum.Checked = False) Then
                If (lstFirParal.DaliECekirano() = False) Then
                    grboxKoiCeni.Visible = True
                    ' For a price list the single-price panel stays visible next to the
                    ' multi-price one.
                    If (sKojIzv <> "Cenovnik") Then grboxKojaCena.Visible = False
                End If
            Else
                grboxKoiCeni.Visible = False
                grboxKojaCena.Visible = True
                chCrossTab.Checked = False
                chCrossTab.Visible = False
            End If
            PopolniListi()
            optPoNisto.Checked = True
            ' Cross-tab is shown again after filling the lists, unless a date is set; with a date
            ' it was hidden just above.
            If (chNaDatum.Checked = False) Then chCrossTab.Visible = True
            If TekZalPrikProd = "D" Then grboxProd.Visible = True
            ' A group code leads to GTekZal, while the waybill layout is used only for TekZal, so
            ' the option is cleared here.
            If TekZalTovList = "D" Then chTovList.Checked = False
        Else
            lstOrgEd.Visible = False
            lblLstOE.Visible = False
            grboxKoiCeni.Visible = False
            grboxKojaCena.Visible = True
            chCrossTab.Checked = False
            chCrossTab.Visible = False
            If TekZalPrikProd = "D" Then
                chPrikProd.Checked = False
                grboxProd.Visible = False
            End If
        End If

        ' This runs after both branches, so without a date the unit list hidden for an empty code
        ' reappears, and it is always left unchecked.
        If chNaDatum.Checked = False Then
            lstOrgEd.Visible = True
            lblLstOE.Visible = True
            lstOrgEd.Decekiraj()
        End If


    End Sub


End Class
