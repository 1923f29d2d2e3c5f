' Turns the current state of the report form into arguments for a report method and starts one of
' them, chosen by the sKojTop string. IzvrsiPrikaz first gives every local flag and filter a
' default, then overrides each one from whichever checkboxes, option buttons, text boxes and
' checked lists apply to the current sKojTop. Organization-unit and salesman filters can be
' resolved through BazaGrOrg and BazaGrPat group lookups. The last step is a single dispatch to
' one IzvKomerc method (TopListi, AnalObrt, BrandTopPoMes, TopZaliha, TopOrgEd, ProdPoKup or
' PayVsTurn). State shared with the rest of the class (sKojTop, KadeIzv, PrikVredn, DaliPatLok,
' GrKupObj, GrArt) is read or written along the way.
Imports System
imports system.Data.SqlClient

Partial Public Class PodgTopLista
    Inherits PodgOpst

#Region " Izvrsi prikaz "
    ''' <summary>
    ''' Returns nothing; the visible result is whatever the chosen IzvKomerc method produces. The
    ''' OptimZal check below can return early, and if sKojTop matches no branch of the final If
    ''' chain, no report method runs.
    ''' </summary>
    Protected Overloads Overrides Sub IzvrsiPrikaz()

        ' du is True, so every later "= du" test is the same as testing for True.
        Dim du As Boolean = True
        Dim s_art_bez_prod As DaNe
        Dim s_bez_promet As DaNe
        Dim sBrandOd As String
        Dim sBaraj As String
        Dim s_fin_odobr As DaNe
        Dim s_dijagram As DaNe
        Dim sDatDo As String
        Dim sDatOd As String
        Dim s_pocnuva_so As DaNe
        Dim sGrOrgEd As String
        Dim i_podr As Integer
        Dim s_brand As String
        Dim s_grupi As String
        Dim sGradOd As String
        Dim sOrgEdNiza As String
        Dim patnicite As String
        Dim s_podgrupi As String
        ' kjcena is assigned below only when one of four price options is checked; otherwise it
        ' keeps this initial value.
        Dim kjcena As KojaCena = Nothing
        Dim sNazivOrgEd As String
        Dim s_tip_obr As String
        Dim s_opis As String
        Dim s_udf As String
        Dim kkupob As KomintObjekt
        Dim s_kpod1 As DaNe
        Dim s_kpod2 As DaNe
        Dim s_kpod3 As DaNe
        Dim s_kpod4 As DaNe
        Dim s_kpod5 As DaNe
        Dim s_kpod6 As DaNe
        Dim s_kpod7 As DaNe
        Dim s_src_prof As DaNe
        Dim s_grupa As String
        Dim s_nova_strana As DaNe
        Dim sOrgEd As String
        Dim s_artpod_paket As DaNe
        Dim s_paral_firmi As String
        Dim s_kom_komerc As DaNe
        Dim s_po_brend_rov As DaNe
        ' kraen_podr and podvleciKr are assigned only in certain lstPodr.TopIndex branches.
        ' podvleciKr is set only for indexes 2 to 6 outside ProdPoKup; in every other case it
        ' keeps its default value when passed on.
        Dim kraen_podr As PodreduvanjeKomerc
        Dim podvleciKr As Podvleci
        Dim s_po_godini As DaNe
        Dim s_po_datum As String
        Dim s_po_mes As DaNe
        Dim sOrgEdOd As String
        Dim s_po_org_ed As DaNe
        Dim s_po_pat_gr_pat As DaNe
        Dim s_po_pat_rov As DaNe
        Dim s_po_prod_mst As DaNe
        Dim s_po_stilovi As DaNe
        Dim s_preth_baza As DaNe
        Dim s_prik_alt_ime As DaNe
        Dim s_prik_alt_sif As DaNe
        Dim s_prik_bar_kod As DaNe
        Dim s_prik_dobav As DaNe
        Dim s_prik_gr_podg As DaNe
        Dim s_prik_kolic As DaNe
        Dim s_prik_litri As DaNe
        Dim s_nereal_narac As DaNe
        Dim s_prik_prod As DaNe
        Dim s_razl_cena As DaNe
        Dim s_tek_zal As DaNe
        Dim s_prik_tezina As DaNe
        Dim sTipPak As String
        Dim s_ne_po_kolic As DaNe
        Dim s_proc As DaNe
        Dim s_razbij As DaNe
        Dim gr_dod_poln As DaNe
        Dim sTipCen As String
        Dim s_po_ed_mera As DaNe
        Dim s_samo_akt As DaNe
        Dim s_dev_ceni As DaNe
        Dim s_site_art As DaNe
        Dim kakov_rep As KakovReport
        Dim s_period As String
        Dim s_kolku_mesta As String
        Dim s_skraten As DaNe
        Dim s_so_apod4 As DaNe
        Dim s_so_brendovi As DaNe
        Dim s_site_podg As DaNe
        Dim s_so_prosek As DaNe
        Dim s_prik_kolic_tip As String
        Dim s_stand_kol As DaNe
        Dim s_stavki As DaNe
        Dim s_tip_dok_kalo As String
        Dim s_tip_dok_nab As String
        Dim s_tip_dok_pro As String
        Dim s_tip_kup As String
        Dim s_top_10 As DaNe
        Dim s_ne_po_podg As DaNe
        Dim s_vkl_o_prod As DaNe
        Dim sFiltDobav As String
        Dim sObj As String
        ' sOrgEdZ starts as "" because it is assigned only when one of the two TZ boxes yields a
        ' value; otherwise the empty string goes to the report.
        Dim sOrgEdZ As String = ""
        Dim s_tip_per_cen As String
        Dim s_sub_brand As DaNe

        ' Every flag gets its default here, before any control is read. Most later checks only set
        ' the non-default value and have no Else, so they depend on this block. s_stavki,
        ' s_ne_po_podg, s_ne_po_kolic and gr_dod_poln start as DaNe.Da, and the later checks
        ' switch them to DaNe.Ne.
        s_so_prosek = DaNe.Ne
        s_proc = DaNe.Ne
        s_tip_kup = ""
        s_src_prof = DaNe.Ne
        s_tek_zal = DaNe.Ne
        s_prik_prod = DaNe.Ne
        s_razl_cena = DaNe.Ne
        gr_dod_poln = DaNe.Da
        sGradOd = ""
        kakov_rep = KakovReport.Standarden
        s_prik_tezina = DaNe.Ne
        s_prik_dobav = DaNe.Ne
        s_site_podg = DaNe.Ne
        s_so_brendovi = DaNe.Ne
        s_so_apod4 = DaNe.Ne
        ' "B" is what s_grupa and s_tip_obr keep when none of the options in their groups below is
        ' checked.
        s_grupa = "B"
        s_tip_obr = "B"
        ' Checked document types are read once here. For TopOrgEd, s_tip_dok_pro is later extended
        ' with the lstTipDokKalo list.
        s_tip_dok_nab = lstTipDokNab.DajCekiraniPoNovo()
        s_tip_dok_pro = lstTipDokProd.DajCekiraniPoNovo()
        patnicite = ""
        sOrgEdOd = "O"
        s_top_10 = DaNe.Ne
        s_ne_po_podg = DaNe.Da
        s_ne_po_kolic = DaNe.Da
        s_brand = ""
        s_po_prod_mst = DaNe.Ne
        sTipCen = lstReg.DajCekiraniPoNovo()
        s_pocnuva_so = DaNe.Ne
        ' "6" holds only while chPocnuvaSo is unchecked; otherwise txtKolkuMesta replaces it.
        s_kolku_mesta = "6"
        s_po_datum = "D"
        s_po_mes = DaNe.Ne
        s_po_ed_mera = DaNe.Ne
        s_site_art = DaNe.Ne
        s_skraten = DaNe.Ne
        s_stavki = DaNe.Da
        s_prik_kolic = DaNe.Ne
        s_prik_kolic_tip = "N"
        sTipPak = "KL"
        s_prik_gr_podg = DaNe.Ne
        s_dev_ceni = DaNe.Ne
        s_po_org_ed = DaNe.Ne
        s_po_godini = DaNe.Ne
        s_vkl_o_prod = DaNe.Ne
        s_period = "M"
        s_grupi = lstGrupa.DajCekiraniPoNovo()
        s_podgrupi = lstPodg.DajCekiraniPoNovo()
        s_preth_baza = DaNe.Ne
        s_kpod1 = DaNe.Ne
        s_kpod2 = DaNe.Ne
        s_kpod3 = DaNe.Ne
        s_kpod4 = DaNe.Ne
        s_kpod5 = DaNe.Ne
        s_kpod6 = DaNe.Ne
        s_kpod7 = DaNe.Ne
        s_prik_alt_sif = DaNe.Ne
        s_prik_alt_ime = DaNe.Ne
        s_prik_bar_kod = DaNe.Ne
        s_udf = Konv.ObjVoStr(cboUDF.SelectedValue)
        s_po_pat_gr_pat = DaNe.Ne
        ' Every single-quote character is stripped from the quoted list, so a result like 'A','B'
        ' becomes A,B. A trailing comma is added below when the list is not blank.
        s_paral_firmi = Konv.ObjVoStr(Replace(lstFirParal.DajCekiraniSoNavodnici(), "'", ""))
        s_po_brend_rov = DaNe.Ne
        s_po_pat_rov = DaNe.Ne
        s_art_bez_prod = DaNe.Ne
        s_samo_akt = DaNe.Ne
        s_prik_litri = DaNe.Ne
        s_nereal_narac = DaNe.Ne
        s_tip_dok_kalo = lstTipDokKalo.DajCekiraniPoNovo()
        s_kom_komerc = DaNe.Ne
        s_bez_promet = DaNe.Ne
        s_fin_odobr = DaNe.Ne
        s_po_stilovi = DaNe.Ne
        s_tip_per_cen = ""

        If chPoStilovi.Checked Then
            s_po_stilovi = DaNe.Da
        End If

        ' DaliPatLok becomes "D" only when chkPatLok is both visible and checked, so a checked but
        ' hidden box still gives "N". Of the report methods, only TopOrgEd receives DaliPatLok.
        If chkPatLok.Visible = du AndAlso chkPatLok.Checked = du Then
            DaliPatLok = "D"
        Else
            DaliPatLok = "N"
        End If

        ' Blankness is tested on the trimmed value, but the comma goes onto the untrimmed one,
        ' e.g. A,B becomes A,B, while a blank list is left unchanged.
        If s_paral_firmi.Trim() <> "" Then
            s_paral_firmi = s_paral_firmi & ","
        End If

        ' These two boxes are unchecked on the form itself before they are read. As a result,
        ' s_razl_cena stays DaNe.Ne, and for TopVrednost kakov_rep becomes Skraten. The unchecked
        ' state remains on the form after this call.
        If PrikVredn = "N" Then
            chPrikRazlCena.Checked = False
            chSoVred.Checked = False
        End If

        sObj = ""

        ' A selected code of "0" counts as no selection, the same as an empty code, and leaves
        ' sObj as "".
        If lstObj.SelektiranaSifra() <> "" AndAlso lstObj.SelektiranaSifra() <> "0" Then
            sObj = lstObj.SelektiranaSifra()
        End If

        ' Precedence for the main org-unit filter: a single unit typed in txtOrgEd comes first and
        ' clears the list. Next comes the group in txtGOrgEd, whose unit list comes from
        ' BazaGrOrg. The fallback is the checked items of lstOrgEd.
        If txtOrgEd.Text <> "" Then
            sOrgEd = txtOrgEd.Text
            sOrgEdNiza = ""
        Else
            If txtGOrgEd.Text <> "" And txtOrgEd.Text = "" Then
                Dim bgr As New BazaGrOrg
                Dim greo As Greski
                ' The group's unit list is taken only when Podigni returns True for the group code
                ' in txtGOrgEd.
                If bgr.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, greo) = True Then
                    sOrgEdNiza = bgr.DajNizaOrgEd
                End If
                bgr = Nothing

                ' sNazivOrgEd, the group code plus its name, is set only on the group path. On
                ' the other paths it is passed on unassigned.
                sNazivOrgEd = txtGOrgEd.Text & " " & lblGImeOrgEd.Text
                ' sOrgEd is cleared so that the group's list in sOrgEdNiza is the only org-unit
                ' filter on this path.
                sOrgEd = ""
            Else
                sOrgEd = ""
                sOrgEdNiza = lstOrgEd.DajCekiraniPoNovo()
            End If
        End If

        ' The second org-unit filter, sOrgEdZ, comes from the TZ boxes: first a single unit, then
        ' a group list. Unlike the main filter, there is no checked-list fallback, so it stays ""
        ' when both boxes are empty.
        If txtTZOrgEd.Text <> "" Then
            sOrgEdZ = txtTZOrgEd.Text
        Else
            If txtTZGOrgEd.Text <> "" And txtTZOrgEd.Text = "" Then
                Dim bgr As New BazaGrOrg
                Dim greo As Greski
                If bgr.Podigni(txtTZGOrgEd.Text, PodigniOpcii.Postoecki, greo) = True Then
                    sOrgEdZ = bgr.DajNizaOrgEd
                End If
                bgr = Nothing
            End If
        End If

        ' sGrOrgEd is assigned only when a group is typed; it is passed to the TopListi calls.
        If txtGOrgEd.Text <> "" Then
            sGrOrgEd = txtGOrgEd.Text
        End If

        ' A typed customer type is wrapped in single quotes, e.g. 05 becomes '05'. s_tip_kup goes
        ' only to the TopListi calls; every other report method receives txtTipKup.Text as typed.
        If txtTipKup.Text <> "" Then
            s_tip_kup = "'" & txtTipKup.Text & "'"
        Else
            s_tip_kup = lstTipKup.DajCekiraniSoNavodnici()
        End If

        ' The city list is read only for these report kinds. For the rest, including RabatTopLista
        ' and PayVsTurn, sGradOd stays "".
        If sKojTop = "TopVrednost" Or sKojTop = "BrandTopLista" _
         Or sKojTop = "TopKupuvac" Or sKojTop = "BrandTopPoMes" Or sKojTop = "BrandTopPod2" Or sKojTop = "AnalObrt" _
           Or sKojTop = "OptimZal" Or sKojTop = "TopOrgEd" Or sKojTop = "ProdPoKup" Then
            sGradOd = lstGradovi.DajCekiraniPoNovo()
        End If

        ' OptimZal needs a date range at least as long as txtDenovi days. For example, from the
        ' 1st to the 20th gives 19 days; with txtDenovi = 30, 19 < 30, so the message is shown and
        ' no report runs. If txtDenovi does not parse, TryParse leaves dDenovi at 0, and the check
        ' then fails only when To is before From.
        If sKojTop = "OptimZal" Then
            Dim dDenovi As Double
            Double.TryParse(txtDenovi.Text, dDenovi)
            If DateDiff(DateInterval.Day, txtOd.Value, txtDo.Value) < dDenovi Then
                Msg.Por("VreIntPomal")
                Return
            End If
        End If

        'nova promena 8.01.2010
        i_podr = lstPodr.TopIndex
        ' TopIndex is the first visible item of the list, not the user's selection. This line
        ' selects that item, and the branches below pick the sort order from the same TopIndex.
        lstPodr.SetSelected(i_podr, True)

        'za ProdPoKup ima drugo podreduvanje
        If sKojTop <> "ProdPoKup" Then
            'Default
            If lstPodr.TopIndex = 0 Then
                ' The mapping is: 0 sorts by code, 1 by name, 2 to 5 by the orderings below, and 6
                ' only for TopVrednost. Any other index leaves kraen_podr unassigned.
                kraen_podr = PodreduvanjeKomerc.PoSifra
            ElseIf lstPodr.TopIndex = 1 Then
                kraen_podr = PodreduvanjeKomerc.PoIme
            ElseIf lstPodr.TopIndex = 2 Then
                kraen_podr = PodreduvanjeKomerc.PoBrIzlezi
                ' Each ordering from index 2 on also picks an underline mode: 2 gives PodvlKrajna,
                ' 3 gives PodvlSoRabat, and 4 to 6 give PodvlOsnovna.
                podvleciKr = Podvleci.PodvlKrajna
            ElseIf lstPodr.TopIndex = 3 Then
                kraen_podr = PodreduvanjeKomerc.PoKolic
                podvleciKr = Podvleci.PodvlSoRabat
            ElseIf lstPodr.TopIndex = 4 Then
                kraen_podr = PodreduvanjeKomerc.PoVrednost
                podvleciKr = Podvleci.PodvlOsnovna
            ElseIf lstPodr.TopIndex = 5 Then
                kraen_podr = PodreduvanjeKomerc.PoBrand
                podvleciKr = Podvleci.PodvlOsnovna
            ElseIf lstPodr.TopIndex = 6 AndAlso sKojTop = "TopVrednost" Then
                kraen_podr = PodreduvanjeKomerc.PoZaliha
                podvleciKr = Podvleci.PodvlOsnovna
            End If

        Else
            'smena 27.06.2018
            If lstPodr.TopIndex = 0 Then
                ' ProdPoKup accepts only indexes 0 and 1.
                kraen_podr = PodreduvanjeKomerc.PoSifra
            ElseIf lstPodr.TopIndex = 1 Then
                kraen_podr = PodreduvanjeKomerc.PoIme
            End If
            ' chPrikKolic takes priority when both boxes are checked, and "N" stays when neither
            ' is. Only ProdPoKup receives s_prik_kolic_tip; for TopKupuvac the same chPrikKolic
            ' box feeds s_prik_kolic instead.
            If chPrikKolic.Checked = du Then
                s_prik_kolic_tip = "D"
            ElseIf chPrikBKolic.Checked = du Then
                s_prik_kolic_tip = "B"
            End If

        End If

        If optObj.Checked = True Then
            kkupob = KomintObjekt.Objekt
        Else
            kkupob = KomintObjekt.Komintent
        End If

        ' The first checked option in this order wins. kjcena is not passed to TopZaliha or
        ' PayVsTurn.
        If optSoDDV.Checked = du Then
            kjcena = KojaCena.Krajna
        ElseIf optBezDDV.Checked = du Then
            kjcena = KojaCena.SoRabat
        ElseIf optBezRab.Checked = du Then
            kjcena = KojaCena.Osnovna
        ElseIf optNPS.Checked = du Then
            kjcena = KojaCena.DeviznaNPS
        End If

        If (chPakuv.Checked = du) Then
            s_artpod_paket = DaNe.Da
        Else
            s_artpod_paket = DaNe.Ne
        End If

        ' CheckState.Checked is tested, so a box in the Indeterminate state counts as unchecked
        ' here. The same holds for every other CheckState test in this method.
        If chDijagram.CheckState = CheckState.Checked Then
            s_dijagram = DaNe.Da
        Else
            s_dijagram = DaNe.Ne
        End If

        If chStandKol.CheckState = CheckState.Checked Then
            s_stand_kol = DaNe.Da
        Else
            s_stand_kol = DaNe.Ne
        End If

        ' With chSite checked, both dates are empty strings. Otherwise each DateTime is turned
        ' into text with Convert.ToString, which formats it by the current culture.
        If chSite.Checked = False Then
            sDatOd = Convert.ToString(txtOd.Value)
            sDatDo = Convert.ToString(txtDo.Value)
        Else
            sDatOd = ""
            sDatDo = ""
        End If

        ' s_opis starts as sKojTop. chPoBrand can change it to "BrandTopLista" and chPrikRabat to
        ' "RabatTopLista"; because the rabat check runs second, it wins when both are checked. The
        ' final dispatch still branches on sKojTop, so s_opis only changes what the called method
        ' receives.
        s_opis = sKojTop
        ' sBaraj carries the typed brand to every report method that takes it, and is "" when the
        ' box is empty.
        If txtBrandOd.Text <> "" Then
            sBaraj = txtBrandOd.Text
            sBrandOd = txtBrandOd.Text
        Else
            sBaraj = ""
            sBrandOd = ""
        End If

        If chSubBrand.CheckState = CheckState.Checked Then
            s_sub_brand = DaNe.Da
        Else
            s_sub_brand = DaNe.Ne
        End If

        If chPoBrand.Checked = True Then
            s_opis = "BrandTopLista"
            ' A typed brand overrides the checked brand list. s_brand is filled only when
            ' chPoBrand is checked, and TopKupuvac receives "" in its place.
            If txtBrandOd.Text <> "" Then
                s_brand = txtBrandOd.Text
            Else
                s_brand = lstBrand.DajCekiraniPoNovo()
            End If
        End If

        If chPrikRabat.Checked = True Then
            s_opis = "RabatTopLista"
            ' chSoPodgr can set s_site_podg here through CheckState under rabat, and again through
            ' Checked for TopVrednost further down.
            If chSoPodgr.CheckState = CheckState.Checked Then
                s_site_podg = DaNe.Da
            End If
        End If

        If chNovaStrana.CheckState = CheckState.Checked Then
            s_nova_strana = DaNe.Da
        Else
            s_nova_strana = DaNe.Ne
        End If

        If chPoMes.Checked = True Then
            s_po_mes = DaNe.Da
        End If

        If chRazbij.CheckState = CheckState.Checked Then
            s_razbij = DaNe.Da
        Else
            s_razbij = DaNe.Ne
        End If

        ' s_stavki defaults to DaNe.Da and is cleared only by an unchecked chStavki. Only
        ' ProdPoKup receives it.
        If chStavki.Checked = False Then
            s_stavki = DaNe.Ne
        End If

        If chPoOrgEd.Checked = True Then
            s_po_org_ed = DaNe.Da
        End If

        If chSoProsek.CheckState = CheckState.Checked Then
            s_so_prosek = DaNe.Da
        End If

        If chProcZast.CheckState = CheckState.Checked Then
            s_proc = DaNe.Da
        End If

        ' s_po_datum stays "D" unless chDatVnes is checked, which gives "V".
        If chDatVnes.Checked = True Then
            s_po_datum = "V"
        End If

        If chPoProdMst.Checked = True Then
            s_po_prod_mst = DaNe.Da
        End If

        ' The number of places is taken from txtKolkuMesta as typed, and only while chPocnuvaSo is
        ' checked.
        If chPocnuvaSo.Checked = True Then
            s_pocnuva_so = DaNe.Da
            s_kolku_mesta = txtKolkuMesta.Text
        End If

        ' s_src_prof follows chNabavki only for these four report kinds; for every other kind it
        ' stays DaNe.Ne.
        If sKojTop = "TopVrednost" OrElse sKojTop = "TopKupuvac" OrElse sKojTop = "TopOrgEd" OrElse sKojTop = "ProdPoKup" Then
            If chNabavki.CheckState = CheckState.Checked Then
                s_src_prof = DaNe.Da
            End If
        End If

        ' When PrikVredn is "N", chPrikRazlCena was already unchecked above, so s_razl_cena stays
        ' DaNe.Ne even for these kinds.
        If sKojTop = "TopVrednost" Or
           sKojTop = "TopKupuvac" Or
           sKojTop = "TopOrgEd" Then
            If chPrikRazlCena.CheckState = CheckState.Checked Then
                s_razl_cena = DaNe.Da
            End If
        End If

        ' These options apply only to TopVrednost. kakov_rep is passed on by the BrandTopLista,
        ' TopVrednost and RabatTopLista calls, but only this block can change it to Skraten.
        ' TopKupuvac passes KakovReport.Standarden directly.
        If sKojTop = "TopVrednost" Then
            If chTekZal.Checked = True Then
                s_tek_zal = DaNe.Da
            End If

            If chPrikProd.Checked = True Then
                s_prik_prod = DaNe.Da
            End If

            If chPrikDobav.Checked = True Then
                s_prik_dobav = DaNe.Da
            End If

            If chSoPodgr.Checked = True Then
                s_site_podg = DaNe.Da
            End If

            If chSoBrendovi.Checked = True Then
                s_so_brendovi = DaNe.Da
            End If

            If chSoAPod4.Checked = True Then
                s_so_apod4 = DaNe.Da
            End If

            If chSoVred.CheckState = CheckState.Unchecked Then
                kakov_rep = KakovReport.Skraten
            End If

            If chPoEdMera.Checked = True Then
                s_po_ed_mera = DaNe.Da
            End If

            If chSiteArt.Checked = True Then
                s_site_art = DaNe.Da
            End If

            If chSkraten.Checked = True Then
                s_skraten = DaNe.Da
            End If

            If chVklOProd.Checked = du Then
                s_vkl_o_prod = DaNe.Da
            End If

            ' s_tip_per_cen is read only here, so every other report kind receives "".
            s_tip_per_cen = txtTipPerCen.Text
        End If

        ' The salesman filter follows the same precedence as the org-unit filter: a single
        ' salesman, then the list from BazaGrPat, then the checked lstPat items. Only these four
        ' kinds fill patnicite. BrandTopPoMes, ProdPoKup and PayVsTurn receive txtPat.Text
        ' directly.
        If sKojTop = "TopVrednost" OrElse sKojTop = "RabatTopLista" OrElse sKojTop = "TopKupuvac" OrElse sKojTop = "TopOrgEd" Then
            If txtPat.Text <> "" Then
                patnicite = txtPat.Text
            Else
                If txtGrPat.Text <> "" And txtPat.Text = "" Then
                    Dim bgp As New BazaGrPat
                    Dim greo As Greski
                    If bgp.Podigni(txtGrPat.Text, PodigniOpcii.Postoecki, greo) = True Then
                        patnicite = bgp.DajNizaPatnici
                    End If
                    bgp = Nothing
                Else

                    patnicite = lstPat.DajCekiraniPoNovo()

                End If

            End If
        End If

        If chPrikTezina.CheckState = CheckState.Checked Then
            s_prik_tezina = DaNe.Da
        End If

        If chDevCeni.Checked = True Then
            s_dev_ceni = DaNe.Da
        End If

        ' This check does not depend on sKojTop, so chPrikAdr sets s_so_brendovi for every report
        ' kind, not only for TopVrednost.
        If chPrikAdr.Checked = True Then
            s_so_brendovi = DaNe.Da
        End If

        ' The first checked option in this order sets s_grupa, and "B" stays when none is checked.
        ' s_grupa and s_tip_obr are passed only to BrandTopPoMes.
        If optZBrand.Checked Then
            s_grupa = "Z"
        ElseIf optGrupa.Checked Then
            s_grupa = "G"
        ElseIf optPodg.Checked Then
            s_grupa = "P"
        ElseIf optArt.Checked Then
            s_grupa = "A"
        ElseIf optGrad.Checked Then
            s_grupa = "M"
        ElseIf optKomint.Checked Then
            s_grupa = "K"
        ElseIf optADrugo4.Checked Then
            s_grupa = "4"
        ElseIf optKArtikli.Checked Then
            s_grupa = "H"
        ElseIf optPod4PatBrArt.Checked Then
            s_grupa = "4PBA"
        ElseIf optPod4Datum.Checked Then
            s_grupa = "4D"
        ElseIf optObjekt.Checked = True Then
            s_grupa = "O"
        End If

        If optTez.Checked Then
            s_tip_obr = "T"
        ElseIf optKolic.Checked Then
            s_tip_obr = "K"
        End If

        ' For TopOrgEd, sOrgEdOd keeps "O" unless one of these options is checked. The kalo
        ' document types are appended after a comma, e.g. P1,P2 and K1 give P1,P2,K1. An empty
        ' s_tip_dok_pro gives ,K1.
        If sKojTop = "TopOrgEd" Then
            If optPoPat.Checked Then
                sOrgEdOd = "P"
            ElseIf optPoGrPat.Checked Then
                sOrgEdOd = "G"
            ElseIf optPoKomint.Checked Then
                sOrgEdOd = "K"
            ElseIf optPoPrevoz.Checked Then
                sOrgEdOd = "D"
            ElseIf optPoProdM.Checked Then
                sOrgEdOd = "M"
            ElseIf optPoLok.Checked Then
                sOrgEdOd = "L"
            End If

            If s_tip_dok_kalo <> "" Then
                s_tip_dok_pro = s_tip_dok_pro & "," & s_tip_dok_kalo
            End If
        End If

        ' TopKupuvac-only flags. s_ne_po_podg and s_ne_po_kolic default to DaNe.Da and switch to
        ' DaNe.Ne when optPoPodg or optKolicina is checked.
        If sKojTop = "TopKupuvac" Then
            If chTop10.Checked = True Then
                s_top_10 = DaNe.Da
            End If

            If optPoPodg.Checked = True Then
                s_ne_po_podg = DaNe.Ne
            End If

            If optKolicina.Checked = True Then
                s_ne_po_kolic = DaNe.Ne
            End If

            If chPrikKolic.Checked = True Then
                s_prik_kolic = DaNe.Da
            End If

            If chPoGodini.Checked = True Then
                s_po_godini = DaNe.Da
            End If
        ElseIf sKojTop <> "TopVrednost" Then

            ' sTipPak keeps "KL" unless one of the three packing options is checked. Only
            ' TopZaliha receives sTipPak and s_prik_gr_podg.
            If sKojTop = "OptimZal" Then
                If optPoTezina.Checked = True Then
                    sTipPak = "TZ"
                ElseIf optPoKomPak.Checked = True Then
                    sTipPak = "KP"
                ElseIf optPoTransPak.Checked = True Then
                    sTipPak = "TP"
                End If
                If chPrikGrPodg.Checked = True Then
                    s_prik_gr_podg = DaNe.Da
                End If

            End If

        End If

        ' gr_dod_poln defaults to DaNe.Da and is cleared only by optProdazna.
        If optProdazna.Checked = True Then
            gr_dod_poln = DaNe.Ne
        End If

        ' s_period stays "M" unless optPoNed ("W") or optPoDen ("D") is checked. Only
        ' BrandTopPoMes receives it.
        If optPoNed.Checked = True Then
            s_period = "W"
        ElseIf optPoDen.Checked = True Then
            s_period = "D"
        End If

        If chPrethBaza.Checked = True Then
            s_preth_baza = DaNe.Da
        End If

        ' The seven chKPod boxes are read independently into s_kpod1 to s_kpod7, which go to the
        ' TopListi and BrandTopPoMes calls.
        If chKPod1.Checked = True Then
            s_kpod1 = DaNe.Da
        End If

        If chKPod2.Checked = True Then
            s_kpod2 = DaNe.Da
        End If

        If chKPod3.Checked = True Then
            s_kpod3 = DaNe.Da
        End If

        If chKPod4.Checked = True Then
            s_kpod4 = DaNe.Da
        End If

        If chKPod5.Checked = True Then
            s_kpod5 = DaNe.Da
        End If

        If chKPod6.Checked = True Then
            s_kpod6 = DaNe.Da
        End If

        If chKPod7.Checked = True Then
            s_kpod7 = DaNe.Da
        End If

        If chPrikAltSif.Checked = True Then
            s_prik_alt_sif = DaNe.Da
        End If

        If chPrikAltIme.Checked = True Then
            s_prik_alt_ime = DaNe.Da
        End If

        If chPrikBarKod.Checked = True Then
            s_prik_bar_kod = DaNe.Da
        End If

        If chPoPatGrPat.Checked = True Then
            s_po_pat_gr_pat = DaNe.Da
        End If

        If chPoBrendRov.Checked = True Then
            s_po_brend_rov = DaNe.Da
        End If

        If chPoPatRov.Checked = True Then
            s_po_pat_rov = DaNe.Da
        End If

        If chArtBezProd.Checked = True Then
            s_art_bez_prod = DaNe.Da
        End If

        If chSamoAkt.Checked = True Then
            s_samo_akt = DaNe.Da
        End If

        If chPrikLitri.Checked = True Then
            s_prik_litri = DaNe.Da
        End If

        If chNerealNarac.Checked = True Then
            s_nereal_narac = DaNe.Da
        End If

        If chKomKomerc.Checked = True Then
            s_kom_komerc = DaNe.Da
        End If

        If chkBezPromet.Checked = True Then
            s_bez_promet = DaNe.Da
        End If

        If chDajFinOdobr.Checked Then
            s_fin_odobr = DaNe.Da
        End If

        ' OdrediDobav supplies the supplier filter. Only the TopVrednost call uses it, in the
        ' argument slot where the other TopListi calls pass txtKom.Text.
        sFiltDobav = OdrediDobav()

        ' Exactly one branch runs, chosen by sKojTop rather than s_opis. This call passes DaNe.Ne
        ' or "" for s_so_apod4, s_preth_baza, the alternative code and name flags, s_paral_firmi,
        ' s_prik_litri, s_fin_odobr and s_po_stilovi, whatever the form says.
        If sKojTop = "BrandTopLista" Then

            IzvKomerc.TopListi(KadeIzv, sOrgEd, sOrgEdNiza, sDatOd, sDatDo, txtArtOd.Text, txtArtDo.Text, txtSifraOd.Text, txtSifraDo.Text,
            kraen_podr, txtZapisi.Text, txtKom.Text, txtGr.Text, txtPodg.Text, txtLok.Text, s_tip_kup, kkupob, kjcena, s_artpod_paket, podvleciKr,
            s_dijagram, s_opis, s_stand_kol, sBaraj, s_sub_brand, sNazivOrgEd, txtPod1.Text, txtPod2.Text,
            s_razbij, txtSifZbiren.Text, s_src_prof, s_tek_zal, sOrgEdZ, txtIznosOd.Text, txtIznosDo.Text, s_prik_prod, sGrOrgEd, sGradOd,
            kakov_rep, s_prik_tezina, s_prik_dobav, s_site_podg, patnicite, sObj, s_tip_dok_nab, s_tip_dok_pro, s_razl_cena, s_top_10, s_ne_po_podg, DaNe.Ne, s_brand,
            txtPod3.Text, txtPod4.Text, txtPod5.Text, txtSifraTip.Text, txtSifMest.Text, s_po_prod_mst, sTipCen, txtIstTek.Text,
            s_pocnuva_so, s_kolku_mesta, s_po_datum, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text,
            txtPosr.Text, s_po_ed_mera, s_site_art, s_skraten, DaNe.Ne, gr_dod_poln, s_so_brendovi, DaNe.Ne, DaNe.Ne, s_vkl_o_prod, DaNe.Ne, txtKojaCena.Text, txtNivo.Text,
            s_grupi, s_podgrupi, DaNe.Ne, txtPod6.Text, txtPod7.Text, txtDrugo6.Text, txtDrugo7.Text, s_kpod1, s_kpod2, s_kpod3, s_kpod4, s_kpod5, s_kpod6, s_kpod7, DaNe.Ne, DaNe.Ne,
            s_udf, "", s_prik_bar_kod, txtDivizija.Text, GrKupObj, GrArt, DaNe.Ne, s_nereal_narac, s_tip_per_cen, DaNe.Ne, DaNe.Ne, DaNe.Ne)
        ElseIf sKojTop = "TopVrednost" Then

            ' Compared with the BrandTopLista call, this one passes sFiltDobav instead of
            ' txtKom.Text. It also forwards s_so_apod4, s_preth_baza, the alternative code and
            ' name flags, s_paral_firmi, s_prik_litri and s_fin_odobr. It is the only call that
            ' passes s_po_stilovi.
            IzvKomerc.TopListi(KadeIzv, sOrgEd, sOrgEdNiza, sDatOd, sDatDo, txtArtOd.Text, txtArtDo.Text, txtSifraOd.Text, txtSifraDo.Text,
            kraen_podr, txtZapisi.Text, sFiltDobav, txtGr.Text, txtPodg.Text, txtLok.Text, s_tip_kup, kkupob, kjcena, s_artpod_paket, podvleciKr,
            s_dijagram, s_opis, s_stand_kol, sBaraj, s_sub_brand, sNazivOrgEd, txtPod1.Text, txtPod2.Text,
            s_razbij, txtSifZbiren.Text, s_src_prof, s_tek_zal, sOrgEdZ, txtIznosOd.Text, txtIznosDo.Text, s_prik_prod, sGrOrgEd, sGradOd,
            kakov_rep, s_prik_tezina, s_prik_dobav, s_site_podg, patnicite, sObj, s_tip_dok_nab, s_tip_dok_pro, s_razl_cena, s_top_10, s_ne_po_podg, DaNe.Ne, s_brand,
            txtPod3.Text, txtPod4.Text, txtPod5.Text, txtSifraTip.Text, txtSifMest.Text, s_po_prod_mst, sTipCen, txtIstTek.Text,
            s_pocnuva_so, s_kolku_mesta, s_po_datum, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text,
            txtPosr.Text, s_po_ed_mera, s_site_art, s_skraten, DaNe.Ne, gr_dod_poln, s_so_brendovi, s_so_apod4, DaNe.Ne, s_vkl_o_prod, DaNe.Ne, txtKojaCena.Text, txtNivo.Text,
            s_grupi, s_podgrupi, s_preth_baza, txtPod6.Text, txtPod7.Text, txtDrugo6.Text, txtDrugo7.Text, s_kpod1, s_kpod2, s_kpod3, s_kpod4, s_kpod5, s_kpod6, s_kpod7,
            s_prik_alt_sif, s_prik_alt_ime,
            s_udf, s_paral_firmi, s_prik_bar_kod, txtDivizija.Text, GrKupObj, GrArt, s_prik_litri, s_nereal_narac, s_tip_per_cen, DaNe.Ne, s_fin_odobr, s_po_stilovi)
        ElseIf sKojTop = "RabatTopLista" Then
            ' The arguments match the TopVrednost call, except that txtKom.Text replaces
            ' sFiltDobav, and DaNe.Ne is passed for s_prik_litri, s_fin_odobr and s_po_stilovi.
            ' s_tip_per_cen is always "" on this path.
            IzvKomerc.TopListi(KadeIzv, sOrgEd, sOrgEdNiza, sDatOd, sDatDo, txtArtOd.Text, txtArtDo.Text, txtSifraOd.Text, txtSifraDo.Text,
            kraen_podr, txtZapisi.Text, txtKom.Text, txtGr.Text, txtPodg.Text, txtLok.Text, s_tip_kup, kkupob, kjcena, s_artpod_paket, podvleciKr,
            s_dijagram, s_opis, s_stand_kol, sBaraj, s_sub_brand, sNazivOrgEd, txtPod1.Text, txtPod2.Text,
            s_razbij, txtSifZbiren.Text, s_src_prof, s_tek_zal, sOrgEdZ, txtIznosOd.Text, txtIznosDo.Text, s_prik_prod, sGrOrgEd, sGradOd,
            kakov_rep, s_prik_tezina, s_prik_dobav, s_site_podg, patnicite, sObj, s_tip_dok_nab, s_tip_dok_pro, s_razl_cena, s_top_10, s_ne_po_podg, DaNe.Ne, s_brand,
            txtPod3.Text, txtPod4.Text, txtPod5.Text, txtSifraTip.Text, txtSifMest.Text, s_po_prod_mst, sTipCen, txtIstTek.Text,
            s_pocnuva_so, s_kolku_mesta, s_po_datum, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text,
            txtPosr.Text, s_po_ed_mera, s_site_art, s_skraten, DaNe.Ne, gr_dod_poln, s_so_brendovi, s_so_apod4, DaNe.Ne, s_vkl_o_prod, DaNe.Ne, txtKojaCena.Text, txtNivo.Text,
            s_grupi, s_podgrupi, s_preth_baza, txtPod6.Text, txtPod7.Text, txtDrugo6.Text, txtDrugo7.Text, s_kpod1, s_kpod2, s_kpod3, s_kpod4, s_kpod5, s_kpod6, s_kpod7,
            s_prik_alt_sif, s_prik_alt_ime,
            s_udf, s_paral_firmi, s_prik_bar_kod, txtDivizija.Text, GrKupObj, GrArt, DaNe.Ne, s_nereal_narac, s_tip_per_cen, DaNe.Ne, DaNe.Ne, DaNe.Ne)
        ElseIf sKojTop = "TopKupuvac" Then
            ' KakovReport.Standarden is passed whatever kakov_rep holds, and "" replaces s_brand,
            ' s_grupi and s_podgrupi. Unlike the other TopListi calls, this one forwards
            ' s_ne_po_kolic, s_prik_kolic, s_po_godini, s_po_mes and s_bez_promet.
            IzvKomerc.TopListi(KadeIzv, sOrgEd, sOrgEdNiza, sDatOd, sDatDo, txtArtOd.Text, txtArtDo.Text, txtSifraOd.Text, txtSifraDo.Text,
            kraen_podr, txtZapisi.Text, txtKom.Text, txtGr.Text, txtPodg.Text, txtLok.Text, s_tip_kup, kkupob, kjcena, s_artpod_paket, podvleciKr,
            s_dijagram, s_opis, s_stand_kol, sBaraj, s_sub_brand, sNazivOrgEd, txtPod1.Text, txtPod2.Text,
            s_razbij, txtSifZbiren.Text, s_src_prof, s_tek_zal, sOrgEdZ, txtIznosOd.Text, txtIznosDo.Text, s_prik_prod, sGrOrgEd, sGradOd,
            KakovReport.Standarden, s_prik_tezina, s_prik_dobav, s_site_podg, patnicite, sObj, s_tip_dok_nab, s_tip_dok_pro, s_razl_cena, s_top_10, s_ne_po_podg, s_ne_po_kolic, "",
            txtPod3.Text, txtPod4.Text, txtPod5.Text, txtSifraTip.Text, txtSifMest.Text, s_po_prod_mst, sTipCen, txtIstTek.Text,
            s_pocnuva_so, s_kolku_mesta, s_po_datum, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text,
            txtPosr.Text, s_po_ed_mera, s_site_art, s_skraten, s_prik_kolic, gr_dod_poln, s_so_brendovi, DaNe.Ne, s_po_godini, DaNe.Ne, s_po_mes, txtKojaCena.Text, txtNivo.Text,
            "", "", s_preth_baza, txtPod6.Text, txtPod7.Text, txtDrugo6.Text, txtDrugo7.Text, s_kpod1, s_kpod2, s_kpod3, s_kpod4, s_kpod5, s_kpod6, s_kpod7,
            DaNe.Ne, DaNe.Ne,
            s_udf, s_paral_firmi, s_prik_bar_kod, txtDivizija.Text, GrKupObj, GrArt, s_prik_litri, s_nereal_narac, s_tip_per_cen, s_bez_promet, s_fin_odobr, DaNe.Ne)

        ElseIf sKojTop = "AnalObrt" Then

            ' AnalObrt receives the typed txtTipKup.Text rather than the quoted s_tip_kup, and it
            ' takes no salesman or org-unit-Z filter.
            IzvKomerc.AnalObrt(KadeIzv, sOrgEd, sOrgEdNiza, sDatOd, sDatDo, txtArtOd.Text, txtArtDo.Text, txtSifraOd.Text, txtSifraDo.Text,
             kraen_podr, txtZapisi.Text, txtKom.Text, txtGr.Text, txtPodg.Text, txtLok.Text, txtTipKup.Text, kkupob, kjcena,
            s_artpod_paket, podvleciKr, s_dijagram, s_opis, s_stand_kol, sBaraj, txtSifZbiren.Text,
            sNazivOrgEd, txtPod1.Text, txtPod2.Text,
             s_prik_tezina, sGradOd, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtSifraTip.Text, txtSifMest.Text, s_po_prod_mst, _
                                sTipCen, s_po_datum, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text)

        ElseIf sKojTop = "BrandTopPoMes" OrElse sKojTop = "BrandTopPod2" Then
            ' Both kinds share one method and differ only in s_opis, which carries sKojTop unless
            ' chPoBrand or chPrikRabat replaced it. sBaraj fills both slots that the TopListi
            ' calls give to txtArtOd and txtArtDo; the article range is passed further along.
            IzvKomerc.BrandTopPoMes(KadeIzv, sOrgEd, sOrgEdNiza, sDatOd, sDatDo, sBaraj, sBaraj, txtSifraOd.Text, txtSifraDo.Text,
          kraen_podr, txtZapisi.Text, txtKom.Text, txtGr.Text, txtPodg.Text, txtLok.Text, txtTipKup.Text, kkupob, kjcena, s_artpod_paket, podvleciKr,
         s_dijagram, s_opis, s_stand_kol, s_sub_brand, sNazivOrgEd, txtPod1.Text, txtPod2.Text,
         s_razbij, s_so_prosek, txtArtOd.Text, txtArtDo.Text, s_grupa, s_tip_obr, sObj, s_proc, sGradOd, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtSifraTip.Text,
         sTipCen, s_po_datum, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text,
              txtPat.Text, txtIstTek.Text, s_period, s_tip_dok_pro, txtPod6.Text, txtPod7.Text, txtDrugo6.Text, txtDrugo7.Text, s_kpod1, s_kpod2, s_kpod3, s_kpod4,
             s_kpod5, s_kpod6, s_kpod7, s_po_pat_gr_pat, s_po_brend_rov, txtGrPat.Text, s_po_pat_rov,
              GrKupObj, GrArt, s_preth_baza, s_paral_firmi, s_kom_komerc, s_fin_odobr)
        ElseIf sKojTop = "OptimZal" Then
            ' The txtDenovi text already passed the range check above. chZalDat goes in as a
            ' Boolean rather than a DaNe value, and the category status code is trimmed.
            IzvKomerc.TopZaliha(KadeIzv, sOrgEd, sOrgEdNiza, sDatOd, sDatDo, txtArtOd.Text, txtArtDo.Text, txtSifraOd.Text, txtSifraDo.Text,
                      kraen_podr, txtZapisi.Text, txtKom.Text, txtGr.Text, txtPodg.Text, txtLok.Text, txtTipKup.Text, kkupob, txtDenovi.Text, s_artpod_paket, podvleciKr,
                      s_dijagram, s_stand_kol, sNazivOrgEd, txtPod1.Text, txtPod2.Text,
                      sBaraj, s_prik_tezina, sGradOd, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtSifraTip.Text,
                         sTipCen, s_po_datum, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, txtKoef.Text,
                          s_tip_dok_pro, sTipPak, s_prik_gr_podg, chZalDat.Checked, s_art_bez_prod, s_samo_akt, txtSifra_KatStatus.Text.Trim())

        ElseIf sKojTop = "TopOrgEd" Then
            ' txtOrgEd.Text is passed directly. It equals sOrgEd in both cases, because sOrgEd is
            ' either that text or "" when the box is empty. This is the only call that receives
            ' DaliPatLok and s_tip_dok_kalo, the latter on top of the extended s_tip_dok_pro.
            IzvKomerc.TopOrgEd(KadeIzv, txtOrgEd.Text, sOrgEdNiza, sDatOd, sDatDo, txtArtOd.Text, txtArtDo.Text, txtSifraOd.Text, txtSifraDo.Text,
                       kraen_podr, txtKom.Text, txtGr.Text, txtPodg.Text, txtLok.Text, txtTipKup.Text, kjcena, s_artpod_paket, podvleciKr, s_dijagram,
                       s_stand_kol, sNazivOrgEd, sBaraj, txtPod1.Text, txtPod2.Text,
                       s_razbij, s_src_prof, s_prik_tezina, s_tip_dok_pro, patnicite, sOrgEdOd, s_razl_cena, sGradOd, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtSifraTip.Text,
                      sTipCen, txtIstTek.Text, s_po_datum, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, s_pocnuva_so, txtPod6.Text, txtPod7.Text,
                           txtDrugo6.Text, txtDrugo7.Text, GrKupObj, GrArt, s_prik_litri, txtDivizija.Text, s_tip_dok_kalo, DaliPatLok, kkupob)

        ElseIf sKojTop = "ProdPoKup" Then
            ' s_nova_strana, s_stavki, s_dev_ceni, s_po_org_ed and s_prik_kolic_tip reach only
            ' this report method.
            IzvKomerc.ProdPoKup(KadeIzv, sOrgEd, sOrgEdNiza, sDatOd, sDatDo, txtArtOd.Text, txtArtDo.Text, txtSifraOd.Text, txtSifraDo.Text,
                kraen_podr, txtKom.Text, txtGr.Text, txtPodg.Text, txtLok.Text, txtTipKup.Text, kkupob, kjcena, s_artpod_paket, podvleciKr, s_dijagram, s_stand_kol,
                s_nova_strana, sNazivOrgEd, sBaraj, txtPod1.Text, txtPod2.Text, s_razbij, sGradOd, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtSifraTip.Text,
                sTipCen, s_po_datum, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, s_po_mes, s_stavki, s_src_prof,
                  s_tip_dok_pro, s_dev_ceni, s_po_org_ed, s_prik_kolic_tip, txtPat.Text, txtIstTek.Text, s_tip_dok_nab, txtPod6.Text, txtPod7.Text,
                 txtDrugo6.Text, txtDrugo7.Text, GrKupObj, GrArt, s_preth_baza, s_paral_firmi)
        ElseIf sKojTop = "PayVsTurn" Then

            ' PayVsTurn takes the smallest argument set: no article, group, price-type or city
            ' filters.
            IzvKomerc.PayVsTurn(KadeIzv, sOrgEd, sOrgEdNiza, sDatOd, sDatDo, txtSifraOd.Text, txtSifraDo.Text,
             kraen_podr, txtTipKup.Text, s_artpod_paket, podvleciKr, s_dijagram, s_stand_kol,
         sNazivOrgEd, txtPod1.Text, txtPod2.Text,
         s_prik_tezina, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtSifraTip.Text,
         txtPat.Text, txtIstTek.Text)

        End If
        s_paral_firmi = ""
    End Sub
#End Region
End Class
