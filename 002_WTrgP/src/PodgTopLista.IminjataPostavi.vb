' Partial class that sets up a report-options form, sorting and selection, in variants chosen by
' the string sKojTop. That field decides which entries the lstPodr sort list shows and where focus
' goes after confirmation. It also decides whether the txtTZOrgEd and txtTZGOrgEd inputs reach
' DajOrgEdPrivil before the report is shown. IminjataPostavi gives the controls their short
' runtime names. The overrides supply the form's height, the default brand code and the
' organisational-unit array for the report.
Partial Public Class PodgTopLista
    Inherits PodgOpst

    ''' <summary>
    ''' Each control's Name is replaced by a shorter string that often differs from its field name.
    ''' Any lookup of these controls by Name has to use these strings.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        chTekZal.Name = "cTekZal"
        txtTZOrgEd.Name = "tTZOrgEd"
        txtTZGOrgEd.Name = "tTZGOrgEd"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtPodg.Name = "tPodg"
        txtGr.Name = "tGr"
        txtKom.Name = "tKom"
        txtLok.Name = "tLok"
        txtBrandOd.Name = "tBrandOd"
        txtTipKup.Name = "tTipKup"
        txtSifraTip.Name = "tSifraTip"
        txtSifraOd.Name = "tSifraOd"
        txtSifraDo.Name = "tSifraDo"
        txtPod1.Name = "tPod1"
        txtPod2.Name = "tPod2"
        txtPod3.Name = "tPod3"
        txtPod4.Name = "tPod4"
        txtPod5.Name = "tPod5"
        txtPod6.Name = "tPod6"
        txtPod7.Name = "tPod7"
        txtDrugo1.Name = "tDrugo1"
        txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"
        txtDrugo6.Name = "tDrugo6"
        txtDrugo7.Name = "tDrugo7"

        chRazbij.Name = "cRazbij"
        optSoDDV.Name = "oSoDDV"
        optBezDDV.Name = "oBezDDV"
        optBezRab.Name = "oBezRab"
        optNPS.Name = "oNPS"
        optKup.Name = "oKup"
        optObj.Name = "oObj"
        chSoVred.Name = "csoVredn"
        chStandKol.Name = "cBrand"
        chDijagram.Name = "cDijagram"
        chSiteArt.Name = "cSiteArt"
        chSkraten.Name = "cSkraten"
        btnEkran.Name = "bEkran"
        btnPreview.Name = "bPreview"
        btnPrint.Name = "bPrint"

        optPoKolic.Name = "oPoKolic"
        optPoTezina.Name = "oPoTezina"
        optPoKomPak.Name = "oPoKomPak"
        optPoTransPak.Name = "oPoTransPak"
        chPrikGrPodg.Name = "cPrikGrPodg"
        chDevCeni.Name = "cDevCeni"
        chSoBrendovi.Name = "cSoBrendovi"
        chSoAPod4.Name = "cSoAPod4"
        chVklOProd.Name = "cVklOProd"
        optPoMes.Name = "oPoMes"
        optPoNed.Name = "oPoNed"
        optPoDen.Name = "oPoDen"
        txtOd.Name = "dtOd"
        txtDo.Name = "dtDo"
        chSite.Name = "cSite"
        chPrikAdr.Name = "cPrikAdr"

        optBrand.Name = "oBrand"
        optZBrand.Name = "oZBrand"

        optGrupa.Name = "oGrupa"
        optPodg.Name = "oPodg"
        optArt.Name = "oArt"

        optGrad.Name = "oGrad"
        optKomint.Name = "oKomint"
        optObjekt.Name = "oObjekt"

        optADrugo4.Name = "oADrugo4"
        optKArtikli.Name = "oKArtikli"
        optPod4PatBrArt.Name = "oPod4PatBrArt"
        optPod4Datum.Name = "oPod4Datum"

        chPrikAltSif.Name = "cPrikAltSif"
        chPrikAltIme.Name = "cPrikAltIme"
        chPrikBarKod.Name = "cPrikBarKod"

        chPoPatGrPat.Name = "cPoPatGrPat"

        txtDivizija.Name = "tDivizija"
        chArtBezProd.Name = "cArtBezProd"
        chSamoAkt.Name = "cSamoAkt"

        txtSifra_KatStatus.Name = "tStatusArt"
        chPrikTezina.Name = "cPrikTezina"

        optPoOrgEd.Name = "oPoOrgEd"
        optPoPat.Name = "oPoPat"
        optPoGrPat.Name = "opogrpat"
        optPoKomint.Name = "oPoKomint"
        optPoPrevoz.Name = "oPoPrevoz"
        optPoProdM.Name = "oPoProdm"
        optPoLok.Name = "oPoLok"
        optPoMes.Name = "oPoMes"
        optPoNed.Name = "oPoNed"
        optPoDen.Name = "oPoDen"
        txtDenovi.Name = "tDenovi"
        chDajFinOdobr.Name = "cDajFinOdobr"
        txtGrPat.Name = "tGrPat"
    End Sub

    Protected Overrides Sub DrugoLoadPoUserPref()
        ' Fills txtBrandOd through the base class helper PostaviDefSifBrand when user preferences
        ' are loaded.
        PostaviDefSifBrand(txtBrandOd)
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' The form height comes from the base ZgolemenaVisina with the Single factor 2.9.
        Return ZgolemenaVisina(2.9F)
    End Function

    Protected Overrides Sub NaknPoPotv()
        ' After confirmation, the "TopOrgEd" variant puts focus on the date field txtOd and every
        ' other variant on txtOrgEd.
        If sKojTop <> "TopOrgEd" Then
            Me.ActiveControl = txtOrgEd
        Else
            Me.ActiveControl = txtOd
        End If
    End Sub
    ''' <summary>
    ''' Builds the sort list by variant: "ProdPoKup" and "BrandTopPoMes" get 2 entries,
    ''' "TopVrednost" gets 7 (the 5 common ones plus brand and sto/zaliha), and any other value gets
    ''' 5.
    ''' </summary>
    Private Sub PopolniListi()
        Dim pomL As ArrayList
        Dim ListMetki As ArrayList

        ListMetki = New ArrayList
        lstPodr.Font = New Font(fontTekNum, 9)

        ' pomL is only an alias of ListMetki, so clearing it later leaves the list and its items
        ' bound to lstPodr.
        pomL = ListMetki
        pomL.Add(New ArrListBox(resTek.GetStrRob("Sifra"), ""))
        pomL.Add(New ArrListBox(resTek.GetStrRob("p-azbucen"), ""))
        If sKojTop <> "ProdPoKup" AndAlso
            sKojTop <> "BrandTopPoMes" Then

            pomL.Add(New ArrListBox(resTek.GetStrRob("p-br_izl"), ""))
            pomL.Add(New ArrListBox(resTek.GetStrRob("p-kolicina"), ""))
            pomL.Add(New ArrListBox(resTek.GetStrRob("sto"), ""))
        End If
        If sKojTop = "TopVrednost" Then
            pomL.Add(New ArrListBox(resTek.GetStrRob("brand"), ""))
            pomL.Add(New ArrListBox(resTek.GetStrRob("sto") & "/" & resTek.GetStrRob("p-zaliha"), ""))
        End If
        pomL = Nothing

        With lstPodr
            ' DisplayMember "getIme" and ValueMember "getKod" must match members of ArrListBox, or
            ' the list cannot show labels and codes from them.
            .DataSource = ListMetki
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    Protected Overrides Function IzvrsiPredPrikaz() As Boolean
        ' pomArrOrgEd starts as Nothing and is passed to DajOrgEdPrivil, and whatever it holds
        ' afterwards is stored in SakamIzvZaOrgEd.
        Dim pomArrOrgEd() As String
        ' Only the "TopVrednost" variant passes the txtTZOrgEd and txtTZGOrgEd texts, and every
        ' other variant passes empty strings in their place.
        If sKojTop = "TopVrednost" Then
            DajOrgEdPrivil(pomArrOrgEd, txtOrgEd.Text, txtGOrgEd.Text, lstOrgEd.DajCekiraniPoNovo(), txtTZOrgEd.Text, txtTZGOrgEd.Text, "")
        Else
            DajOrgEdPrivil(pomArrOrgEd, txtOrgEd.Text, txtGOrgEd.Text, lstOrgEd.DajCekiraniPoNovo(), "", "", "")
        End If

        ' Marks the report as filtered by organisational unit, and the method always returns True,
        ' so this step never stops the preview.
        IzvestajotESoOrgEd = True
        SakamIzvZaOrgEd = pomArrOrgEd

        Return True
    End Function
End Class
