' Builds one selection form that serves eight packaging reports, picked by the code held in
' sKojIzv: summary, balance and card reports by business partner or by organisational unit, an
' analytics report, and a packaging card across partners. NacrtajEkran reads that code to decide
' which fields and option groups appear. DrugoLoad fills in the defaults. IzvrsiPrikaz checks the
' required inputs, turns control states into DaNe flags, and hands them to IzvMater.KartGAmb,
' SostGAmb or AnalGAmb. The Validated and CheckedChanged handlers keep linked fields consistent
' between edits. KojIzv should be assigned before the form is drawn, because nearly every method
' branches on it.
Imports System.Data.SqlClient
Imports System.Globalization.CultureInfo
Imports System.Drawing.Printing


Public Class PodgPreglAmb

#Region "Konstruktor"
    ''' <summary>
    ''' Report variant code. It is set only through KojIzv, and the known values are ZAKOM, ZAOE,
    ''' SAKOM, SAOE, KAKOM, KAOE, ANAL and AKART.
    ''' </summary>
    Dim sKojIzv As String
    ''' <summary>
    ''' Holds the partner code whose objects were last loaded into lstObj, as a String.
    ''' txtKom_Validated compares against it to avoid reloading the same list.
    ''' </summary>
    Private bBeseKom As String
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        InitializeComponent()

    End Sub
#End Region

#Region "IzgledNaMaska"
    ''' <summary>
    ''' Returns the report title for the current variant. An unknown or unset code matches no Case
    ''' and returns Nothing.
    ''' </summary>
    Protected Overrides Function ImeIzvestaj() As String
        Select Case sKojIzv
            Case "ZAKOM" : Return "ZBIREN PREGLED NA AMBALA@A PO KOMINTENTI"
            Case "ZAOE" : Return "ZBIREN PREGLED NA AMBALA@A PO ORG.EDINICI"
            Case "SAKOM" : Return "SOSTOJBA NA AMBALA@A ZA KOMINTENT"
            Case "SAOE" : Return "SOSTOJBA NA AMBALA@A ZA ORG. EDINICA"
            Case "KAKOM" : Return "KARTICA NA AMBALA@A ZA KOMINTENT"
            Case "KAOE" : Return "KARTICA NA AMBALA@A ZA ORG. EDINICA"
            Case "ANAL" : Return "ANALITIKA NA AMBALA@A"
            Case "AKART" : Return "AMBALA@NA KARTICA NA KOMINTENTI"
        End Select
    End Function
    ''' <summary>
    ''' Combines ImeNaUserot with the variant and a fixed suffix. For example, if ImeNaUserot is "X"
    ''' and the variant is "ANAL", the result is "XANALPreglAmb", so each variant gets its own name.
    ''' </summary>
    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & sKojIzv & "PreglAmb"
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("a-promtar", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.5)
        If sKojIzv = "ANAL" OrElse sKojIzv = "AKART" Then : DodPoleMe("prazen", 13, lblKupDob, chKupDob) : End If
        If sKojIzv = "ANAL" OrElse sKojIzv = "AKART" Then
            DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            If sKojIzv = "AKART" Then
                DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
            Else : DodPoleOpisMe("p-TD", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)
            End If
        End If
        ' Only ZAOE, SAOE and KAOE contain "OE", so those three go down this branch. ANAL and
        ' AKART fall to the Else branch and get only the partner field there.
        If InStr(sKojIzv, "OE") > 0 Then
            DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            ' Each known variant that reaches this line is one of the three listed, so every
            ' org-unit variant also gets the org-unit group field.
            If sKojIzv = "ZAOE" OrElse sKojIzv = "SAOE" OrElse sKojIzv = "KAOE" Then : DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10) : End If
        Else
            If sKojIzv <> "ANAL" AndAlso sKojIzv <> "AKART" Then : DodPoleMe("prazen", 13, lblKupDob, chKupDob) : End If
            If sKojIzv = "ZAKOM" OrElse sKojIzv = "SAKOM" OrElse sKojIzv = "KAKOM" Then
                DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
                DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
            End If
            DodPoleOpisMe("komint", 6, lblKom, txtKom, lblImeKom, 10)
        End If

        ' AKART picks packaging through the lstGAmb list in the right panel instead of a single
        ' code field.
        If sKojIzv <> "AKART" Then : DodPoleOpisMe("m-SifAmb", 6, lblAmb, txtAmb, lblImeAmb, 10) : End If
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' These are the period variants, which get a To date, the "all dates" checkbox chSite and
        ' the return filter. The other variants show only one date, which DrugoLoad relabels.
        If sKojIzv = "KAKOM" OrElse sKojIzv = "KAOE" OrElse sKojIzv = "ANAL" OrElse sKojIzv = "AKART" Then
            DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
            DodPoleMe("prazen", 10, lblCh, chSite)
            DodPoleOpisMe("p-samo_pov", 2, lblPovrat, txtPovrat, lblOpisPovrat, 10)
        End If
        ZavrsiNovBezGroup()

        ' AKART replaces the quantity/package pair with the single-vs-group packaging pair and
        ' three report-shape checkboxes. Only ZAKOM adds the "together" option.
        If sKojIzv <> "AKART" Then
            NovGroupRadio(grboxOpt, pnlLev, "p-prik")
            DodPoleRadio("p-kolicina", optKolic)
            DodPoleRadio("p-pak", optPakuv)
            If sKojIzv = "ZAKOM" Then : DodPoleRadio("p-zaedno", optZaedno) : End If
            ZavrsiGroupRadio(190)
        Else
            NovGroupRadio(grboxOpt, pnlLev, "p-prik")
            DodPoleRadio("p-kolicina", optAmb)
            DodPoleRadio("p-pak", optGAmb)
            DodPoleCheckBox("p-po_komint", chPoKomint)
            DodPoleCheckBox("p-rekap_podat", chPoDatum)
            DodPoleCheckBox("m-stavki", chStavki)
            ZavrsiGroupRadio(190)
        End If

        ' The org-unit variants get a second group for choosing the whole report or the supplier
        ' or customer view. ZAKOM instead gets only the chIzvest checkbox.
        If sKojIzv = "KAOE" OrElse sKojIzv = "SAOE" OrElse sKojIzv = "ZAOE" Then
            NovGroupRadio(grboxOpt2, pnlLev, "p-prik")
            DodPoleRadio("m-celosen", optCelosen)
            DodPoleRadio("p-odn_dob", optOdnDob)
            DodPoleRadio("p-odn_kup", optOdnKup)
            DodPoleCheckBox("p-polna_amb", chVklAmbOdDok)
            ZavrsiGroupRadio(190)
        ElseIf sKojIzv = "ZAKOM" Then
            NovBezGroup()
            DodPoleMe("prazen", 10, lblIzvest, chIzvest)
            ZavrsiNovBezGroup()
        End If

        ' The right panel carries the extra filters: the object list for AKART and KAKOM, and
        ' customer type, travel and the seven division fields for ZAKOM and SAKOM.
        NovContainer(pnlDesen)
        If sKojIzv = "AKART" Then
            NovBezGroup()
            NadoluTekMe(1)
            DodPoleOpisMe("p-TD", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)
            DodPoleMe("m-obj", 18, lblSifra_Obj, lstObj)
            DodPoleOpisMe("m-region", 4, lblRegion, txtRegion, lblImeRegion, 10)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("m-patnik"), 6, lblSifra_Pat, txtSifra_Pat, lblImePat, 10)
            DodPoleMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 10, lblTipKup, lstTipKup)
            NadoluTekMe(3)
            DodPoleMe(AltIm.NajdiOpcImeMaska("m-SifAmb"), 10, lblAmb, lstGAmb)
            ZavrsiNovBezGroup()
        ElseIf sKojIzv = "KAKOM" Then
            NovBezGroup()
            NadoluTekMe(1)
            DodPoleMe("m-obj", 18, lblSifra_Obj, lstObj)
            ZavrsiNovBezGroup()
        ElseIf sKojIzv = "ZAKOM" OrElse sKojIzv = "SAKOM" Then
            NovBezGroup()
            NadoluTekMe(1)
            DodPoleMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 10, lblTipKup, lstTipKup)
            NadoluTekMe(2.5)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("m-patnik"), 6, lblSifra_Pat, txtSifra_Pat, lblImePat, 10)
            DodPoleOpisMe("podelba1", 4, lblPod1, txtPod1, lblImePod1, 10)
            DodPoleOpisMe("podelba2", 4, lblPod2, txtPod2, lblImePod2, 10)
            DodPoleOpisMe("podelba3", 4, lblPod3, txtPod3, lblImePod3, 10)
            DodPoleOpisMe("podelba4", 4, lblPod4, txtPod4, lblImePod4, 10)
            DodPoleOpisMe("podelba5", 4, lblPod5, txtPod5, lblImePod5, 10)
            DodPoleOpisMe("podelba6", 4, lblPod6, txtPod6, lblImePod6, 10)
            DodPoleOpisMe("podelba7", 4, lblPod7, txtPod7, lblImePod7, 10)
            ZavrsiNovBezGroup()
        End If
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        chSite.Text = resTek.GetStrRob("p-check")
        ' Period variants start from the first date of the current year. Setting txtOd raises
        ' ValueChanged, and its handler clears chSite whenever the value actually changes.
        txtOd.Value = PrvDatumGod(Now)
        chKupDob.Text = resTek.GetStrRob("m-dobavuvac")
        ' Single-date variants relabel the date and default it to today, overwriting the
        ' start-of-year value set above.
        If sKojIzv <> "KAKOM" AndAlso sKojIzv <> "KAOE" AndAlso _
           sKojIzv <> "ANAL" AndAlso sKojIzv <> "AKART" _
        Then
            lblOd.Text = resTek.GetStrRob("datum")
            txtOd.Value = Date.Today
        End If
        If sKojIzv = "ZAKOM" OrElse sKojIzv = "SAKOM" Then
            lblOd.Text = resTek.GetStrRob("p-ceni_na_datum")
            ' Replaces the first occurrence of the label's first character, starting at position
            ' 1, with its upper-case form. For example, a text beginning with "c" comes out
            ' beginning with "C", and the rest of the label is left unchanged.
            lblOd.Text = Replace(lblOd.Text, Mid(lblOd.Text, 1, 1), Mid(lblOd.Text.ToUpper, 1, 1), 1, 1)
        End If
        ' SAKOM, ZAKOM, KAKOM, ANAL and ZAOE default to the package option. SAOE, KAOE and AKART
        ' default to quantity.
        If sKojIzv = "SAKOM" OrElse sKojIzv = "ZAKOM" OrElse sKojIzv = "KAKOM" _
            OrElse sKojIzv = "ANAL" OrElse sKojIzv = "ZAOE" _
        Then
            optPakuv.Checked = True
        Else : optKolic.Checked = True
        End If
        txtPovrat.Text = "D"
        lblOpisPovrat.Text = resTek.GetStrRob("p-da_ne")
        optGAmb.Checked = True
        chIzvest.Text = resTek.GetStrRob("p-izvest")
        chStavki.Checked = True
        chPoDatum.Checked = True
        chPoKomint.Checked = True
        lstTipKup.Height = 100
        lstTipKup.Width = 200
        lstTipKup.PopolniLista("Gtipkup")
        lstGAmb.Height = 100
        lstGAmb.Width = 200
        lstGAmb.PopolniLista("KatAmb")
        ' When this changes the radio state, optCelosen_CheckedChanged clears chVklAmbOdDok, so
        ' the whole-report default starts without that option.
        optCelosen.Checked = True

        ' Control names are reassigned only after all defaults above have been set.
        IminjataPostavi()
    End Sub
    ''' <summary>
    ''' Gives the input and option controls short fixed Name values. It is called once, at the end
    ''' of DrugoLoad.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtKom.Name = "tKom"
        txtAmb.Name = "tAmb"
        txtGAmb.Name = "tGAmb"
        txtTipDok.Name = "tTipDok"
        txtPovrat.Name = "tPovrat"
        optAmb.Name = "oAmb"
        optGAmb.Name = "oGAmb"
        optKolic.Name = "oKolic"
        optPakuv.Name = "oPakuv"
        optZaedno.Name = "oZedno"
        chIzvest.Name = "cIzvest"
        chStavki.Name = "cStavki"
        chPoDatum.Name = "cPoDatum"
        chPoKomint.Name = "cPoKomint"
        optCelosen.Name = "oCelosen"
        optOdnDob.Name = "oOdnDob"
        optOdnKup.Name = "oOdnKup"
        chVklAmbOdDok.Name = "cVklAmbOdDok"

    End Sub

    ''' <summary>
    ''' After confirmation, focus returns to the org-unit field, which is also where DrugoLoad puts
    ''' it.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.8)
    End Function
#End Region

#Region "Izrabotka na prebaruvanje"


#Region "Pecatenje na izvestaj"
    ''' <summary>
    ''' Validates the inputs for the current variant, converts control states into arguments, and
    ''' calls exactly one report routine. Each failed check shows a message through Msg.Por and
    ''' returns before any report is started.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Const aj As Boolean = True
        Dim dDat1 As String = "", dDat2 As String = ""
        ' The flags start at the values used when their control is absent or unchanged. For
        ' example, cSamoStav stays Da unless chStavki is unticked.
        Dim KojaFK As KupuvacDobavuvac = KupuvacDobavuvac.Kupuvac, _
            cPoKolic As DaNe = DaNe.Ne, _
            cGAmb As String = "A", _
            cPokIzvest As DaNe = DaNe.Ne, _
            Pod1 As String, Pod2 As String, Pod3 As String, Pod4 As String, Pod5 As String, Pod6 As String, Pod7 As String, _
            cChkDat As DaNe = DaNe.Da, _
            cPatnik As String, _
            cSamoStav As DaNe = DaNe.Da

        Dim cTipKup As String, cGambK As String, cPoKomint As DaNe = DaNe.Da, _
            cKojaStrDet As KakovReport, _
            cVklAmbOdDok As DaNe = DaNe.Da, _
            cSoKol As DaNe = DaNe.Ne


        ' The checked customer types and packaging groups are passed as quoted lists, in the form
        ' produced by DajCekiraniSoNavodnici.
        cTipKup = lstTipKup.DajCekiraniSoNavodnici
        cGambK = lstGAmb.DajCekiraniSoNavodnici

        cKojaStrDet = KakovReport.Detalen


        Pod1 = txtPod1.Text.Trim : Pod2 = txtPod2.Text.Trim
        Pod3 = txtPod3.Text.Trim : Pod4 = txtPod4.Text.Trim : Pod5 = txtPod5.Text.Trim
        Pod6 = txtPod6.Text.Trim : Pod7 = txtPod7.Text.Trim
        cPatnik = txtSifra_Pat.Text.Trim
        ' The card variants KAKOM and KAOE need a packaging code. KAKOM and SAKOM also need a
        ' partner code.
        If sKojIzv = "KAKOM" AndAlso txtAmb.Text = "" Then
            Msg.Por("VnAmb") : Exit Sub
        End If
        If sKojIzv = "KAOE" AndAlso txtAmb.Text = "" Then
            Msg.Por("VnAmb") : Exit Sub
        End If
        If sKojIzv = "KAKOM" OrElse sKojIzv = "SAKOM" Then
            If txtKom.Text = "" Then : Msg.Por("VnKomint") : Exit Sub : End If
        End If
        ' The org-unit variants accept either a single unit or a unit group. Because the Validated
        ' handlers clear the other field, at most one of them is normally filled.
        If InStr(sKojIzv, "OE") > 0 AndAlso txtOrgEd.Text = "" AndAlso txtGOrgEd.Text = "" Then
            Msg.Por("VnOrgEd") : Exit Sub
        End If
        Dim sSifObj As String = ""
        ' A blank selection or "0" means no object filter, and the empty string is passed.
        If lstObj.SelektiranaSifra <> "" AndAlso lstObj.SelektiranaSifra <> "0" Then : sSifObj = lstObj.SelektiranaSifra : End If
        ' With chSite ticked, both dates stay empty strings, which removes the date bounds.
        ' Otherwise both pickers are converted to strings, including txtDo in single-date
        ' variants.
        If Not chSite.Checked Then : dDat1 = Convert.ToString(txtOd.Value) : dDat2 = Convert.ToString(txtDo.Value) : End If
        If chKupDob.Checked = aj Then : KojaFK = KupuvacDobavuvac.Dobavuvac : End If
        If chIzvest.Checked = aj Then : cPokIzvest = DaNe.Da : End If
        If Not chStavki.Checked Then : cSamoStav = DaNe.Ne : End If
        If Not chPoDatum.Checked Then : cChkDat = DaNe.Ne : End If
        ' Comparison binds tighter than Not here, so this reads Not (Checked = True). cPoKomint
        ' becomes Ne exactly when chPoKomint is unticked.
        If Not chPoKomint.Checked = aj Then cPoKomint = DaNe.Ne
        ' The view radios choose the report kind. Supplier gives PoFakturi, customer gives
        ' PoKomintent, and the whole report keeps Detalen.
        If optOdnDob.Checked = aj Then
            cKojaStrDet = KakovReport.PoFakturi
        ElseIf optOdnKup.Checked = aj Then : cKojaStrDet = KakovReport.PoKomintent
        End If
        If Not chVklAmbOdDok.Checked Then : cVklAmbOdDok = DaNe.Ne : End If
        ' AKART encodes the packaging choice as "G" or "A". The other variants map the package
        ' radio to cPoKolic = Da.
        If sKojIzv = "AKART" Then
            If optGAmb.Checked = aj Then : cGAmb = "G" : End If
        Else
            If optPakuv.Checked = aj Then : cPoKolic = DaNe.Da : End If
        End If
        If optZaedno.Checked = aj Then : cSoKol = DaNe.Da : End If


        ' KAKOM and KAOE both produce the card report. KAKOM passes Da, the selected object and a
        ' fixed Detalen. KAOE passes Ne, no object, and the chosen view and include flag.
        If sKojIzv = "KAKOM" Then
            IzvMater.KartGAmb(KadeIzv, txtOrgEd.Text, txtKom.Text, dDat1, dDat2, txtAmb.Text, _
                              DaNe.Da, KojaFK, txtPovrat.Text, cPoKolic, txtGOrgEd.Text, _
                              sSifObj, KakovReport.Detalen, DaNe.Ne)
        ElseIf sKojIzv = "KAOE" Then
            IzvMater.KartGAmb(KadeIzv, txtOrgEd.Text, txtKom.Text, dDat1, dDat2, txtAmb.Text, _
                              DaNe.Ne, KojaFK, txtPovrat.Text, cPoKolic, txtGOrgEd.Text, _
                              "", cKojaStrDet, cVklAmbOdDok)
        ElseIf sKojIzv = "SAKOM" Then
            ' The four balance and summary variants share SostGAmb. They differ in the partner
            ' code, the Da/Ne flags, the customer types, and, for ZAKOM only, the seven division
            ' codes and the travel code.
            IzvMater.SostGAmb(KadeIzv, txtKom.Text, dDat1, txtAmb.Text, _
                              KojaFK, cPoKolic, DaNe.Da, txtOrgEd.Text, _
                              DaNe.Da, txtGOrgEd.Text, DaNe.Ne, _
                              DaNe.Ne, cTipKup, KakovReport.Detalen, DaNe.Ne)
        ElseIf sKojIzv = "ZAKOM" Then
            IzvMater.SostGAmb(KadeIzv, txtKom.Text, dDat1, txtAmb.Text, _
                              KojaFK, cPoKolic, DaNe.Ne, txtOrgEd.Text, _
                              DaNe.Da, txtGOrgEd.Text, cPokIzvest, _
                              cSoKol, cTipKup, KakovReport.Detalen, DaNe.Ne, Pod1, Pod2, Pod3, Pod4, Pod5, Pod6, Pod7, cPatnik)
        ElseIf sKojIzv = "SAOE" Then
            IzvMater.SostGAmb(KadeIzv, "", dDat1, txtAmb.Text, _
                              KojaFK, cPoKolic, DaNe.Da, txtOrgEd.Text, _
                              DaNe.Ne, txtGOrgEd.Text, DaNe.Ne, _
                              DaNe.Ne, "", cKojaStrDet, cVklAmbOdDok)
        ElseIf sKojIzv = "ZAOE" Then
            IzvMater.SostGAmb(KadeIzv, "", dDat1, txtAmb.Text, _
                              KojaFK, cPoKolic, DaNe.Ne, txtOrgEd.Text, _
                              DaNe.Ne, txtGOrgEd.Text, DaNe.Ne, _
                              DaNe.Ne, "", cKojaStrDet, cVklAmbOdDok)
        ElseIf sKojIzv = "ANAL" Then
            IzvMater.AnalGAmb(KadeIzv, txtKom.Text, dDat1, dDat2, txtAmb.Text, txtGAmb.Text, txtOrgEd.Text, _
            txtTipDok.Text, txtPovrat.Text, DaNe.Da, cGAmb, "", _
            DaNe.Ne, DaNe.Ne, DaNe.Ne, "", KojaFK, cPoKolic, txtRegion.Text, _
            txtSifra_Pat.Text, "", cTipKup)
        ElseIf sKojIzv = "AKART" Then
            ' AKART always passes "(m-all)" as the packaging code and narrows the packaging
            ' instead through cGambK from lstGAmb, together with its own detail, date and partner
            ' flags.
            IzvMater.AnalGAmb(KadeIzv, txtKom.Text, dDat1, dDat2, "(m-all)", txtGAmb.Text, txtOrgEd.Text, _
            txtTipDok.Text, txtPovrat.Text, DaNe.Ne, cGAmb, txtGOrgEd.Text, _
            cSamoStav, cChkDat, cPoKomint, sSifObj, KojaFK, cPoKolic, txtRegion.Text, _
            txtSifra_Pat.Text, cGambK, cTipKup)
        End If
    End Sub
#End Region

#Region "EventHandlers"

    ''' <summary>
    ''' Editing either date means a bounded period is wanted, so the "all dates" checkbox is
    ''' cleared.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub
    Private Sub txtDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub
    ''' <summary>
    ''' In KAKOM and SAKOM, a single packaging code and a packaging group exclude each other.
    ''' Filling one clears the other.
    ''' </summary>
    Private Sub txtAmb_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAmb.Validated
        If txtAmb.Text <> "" Then
            If sKojIzv = "KAKOM" OrElse sKojIzv = "SAKOM" Then : txtGAmb.Text = "" : End If
        End If
    End Sub
    Private Sub txtGAmb_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGAmb.Validated
        If txtGAmb.Text <> "" Then
            If sKojIzv = "KAKOM" OrElse sKojIzv = "SAKOM" Then : txtAmb.Text = "" : End If
        End If
    End Sub
    ''' <summary>
    ''' A unit group and a single org unit exclude each other in every variant. Filling either one
    ''' clears the other.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then : txtOrgEd.Text = "" : End If
    End Sub
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then : txtGOrgEd.Text = "" : End If
    End Sub
    Private Sub txtKom_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKom.Validated
        ' For AKART, choosing a specific partner turns off the per-date recap.
        If sKojIzv = "AKART" AndAlso txtKom.Text <> "" Then
            chPoDatum.Checked = False
        End If
        If sKojIzv = "AKART" OrElse sKojIzv = "KAKOM" Then
            Dim Kom As String = Me.txtKom.Text
            ' The objects are reloaded only when the code differs from the last one loaded. A
            ' blank code just empties the list and stores the blank code in bBeseKom.
            If bBeseKom <> Kom Then
                Me.lstObj.BrisiCelaLista()
                bBeseKom = Kom
                If Kom <> "" Then
                    txtKom.Text = Kom : UnvKomObj.KomObjZemi(Kom, lstObj)
                    bBeseKom = Me.txtKom.Text
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' The whole report clears the option to include packaging from documents. The supplier and
    ''' customer views below set it again.
    ''' </summary>
    Private Sub optCelosen_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optCelosen.CheckedChanged
        Const aj As Boolean = True
        If optCelosen.Checked = aj Then
            chVklAmbOdDok.Checked = False
        End If
    End Sub
    Private Sub optodnDob_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optOdnDob.CheckedChanged
        Const aj As Boolean = True
        If optOdnDob.Checked = aj Then
            chVklAmbOdDok.Checked = True
        End If
    End Sub
    Private Sub optodnKup_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optOdnKup.CheckedChanged
        Const aj As Boolean = True
        If optOdnKup.Checked = aj Then
            chVklAmbOdDok.Checked = True
        End If
    End Sub

#End Region

#Region "Get,Set komponenti"
    ''' <summary>
    ''' Selects the report variant. It must be set before the form builds its layout, because the
    ''' layout, defaults and dispatch all branch on it.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property
#End Region

#Region "MENI NA MASKA ZA SELEKCIJA"


    ''' <summary>
    ''' Returns the left menu keys, 13 entries with the first one empty, which list the packaging
    ''' report screens.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-ambalkartkom_PP", _
                            "a-zbpr_ambkup", _
                            "a-sost_ambkup", _
                            "a-kart_ambkup", _
                            "a-zbpr_amboe", _
                            "a-sost_amboe", _
                            "a-kart_amboe", _
                            "a-anal_amb", _
                            "a-ambal", _
                            "a-gambal", _
                            "a-pr_ambal", _
                            "a-pr_gambal"}
    End Function
#End Region


#End Region

End Class
