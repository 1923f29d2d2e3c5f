' Builds a filter screen with two date ranges, many code fields and check lists, and several
' option groups, and passes every value to two comparison report routines on IzvKomerc.
' NacrtajEkran lays out the controls through base-class helpers. DrugoLoad fills the lists, sets
' defaults and positions the option groups. IzvrsiPrikaz turns the control states into strings and
' calls SporedbaDvaPeriodi and then SporedbaDvaPeriodiPoPatnik with the same arguments. The object
' list depends on txtKom: its Validated handler reloads lstObj and shows or hides the object
' controls, and a one-shot timer re-applies the default checks on lstTipDokProd.
Imports System.Data.SqlClient

Public Class PodgSporedbaZaDvaPeriodi

    ''' <summary>
    ''' Splits TekParam.TipDokProd on commas into the codes that CekirajOdLista checks in
    ''' lstTipDokProd, so "A,B" gives {"A","B"}. IzvrsiPrikaz declares a local with the same name,
    ''' which hides this field there.
    ''' </summary>
    Dim sTipDokProd() As String = Split(TekParam.TipDokProd, ",")

    ''' <summary>
    ''' WithEvents is what lets bTimer_Tick attach to this timer through its Handles clause.
    ''' </summary>
    Private WithEvents bTimer As System.Windows.Forms.Timer

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        InitializeComponent()

        ' Enabling the timer here starts the 500 ms countdown when the form object is built.
        ' bTimer_Tick switches it off at its first tick, so the re-check of lstTipDokProd runs
        ' only once.
        bTimer = New Timer
        bTimer.Interval = 500
        bTimer.Enabled = True


    End Sub

    ''' <summary>
    ''' Prefixes ImeNaUserot to a fixed suffix, so each distinct ImeNaUserot value yields its own
    ''' internal name.
    ''' </summary>
    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & "ProdSporedba"
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    ''' <summary>
    ''' The helper calls come in bracketed pairs (NovGroup/ZavrsiGroup,
    ''' NovGroupRadio/ZavrsiGroupRadio, NovBezGroup/ZavrsiNovBezGroup), and the fields added between
    ''' a pair belong to that block. Reordering calls therefore moves controls between groups or
    ''' tabs.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        ' Ovaa rutina mora da postoi ja realizira crtanjeto separatno za sekoja maska.
        ' Toa e negoviot opis.
        ' Mora da postoi, da e napravena ovde, nitu da e napravena vo nekoja baza - maska,
        ' nitu nekoe staro crtanje, tuku ovde da ima konkretni naredbi za cr tanje
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-prom_art", 550, fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        ' The left panel holds a tab set: the main tab, two "podelba" tabs, an article tab and a
        ' tab for further filters. Each NovTabEden is followed by NovContainer on the same tab so
        ' the next fields land on it.
        NovContainer(pnlLev)
        NovTabCelAnchorGore(MojTabCel, 405)
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)
        NovBezGroup()
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        ZavrsiNovBezGroup()
        ' Period 1 uses txtOd/txtDo and period 2 uses txtDatOd/txtDatDo. Each DodPoleDesnoTxt call
        ' receives the label of the field before it rather than a label of its own.
        NovGroup(grPeriod1, MojTabOsnoven, "p-per1")
        DodPole("m-datdok", 8, lblOd, txtOd)
        DodPoleDesnoTxt(1, 8, lblOd, txtDo)
        ZavrsiGroup(380)

        NovGroup(grPeriod2, MojTabOsnoven, "p-per2")
        DodPole("m-datdok", 8, lblDatOd, txtDatOd)
        DodPoleDesnoTxt(1, 8, lblDatOd, txtDatDo)
        ZavrsiGroup(380)

        ' The selection in this group becomes the one-character PoGC/Lg code in IzvrsiPrikaz.
        ' grboxOpt2 and grboxOpt1 are later positioned relative to this group in DrugoLoad.
        NovGroupRadio(grboxOpt, MojTabOsnoven, "p-prik")
        DodPoleRadio("m-komint", optKomint)
        DodPoleRadio("p-po_art", optArt)
        DodPoleRadio("p-po_obj", optKomObj)
        DodPoleRadio("brend", optPoBrend)
        DodPoleRadio("m-drgz", optPoZbirenBrend)
        DodPoleRadio("Grupa", optPoGrupi)
        DodPoleRadio("Podgrupa", optPoPodgr)
        DodPoleRadio("p-podel-4-art", optPoPodelba4Art)
        ZavrsiGroupRadio(190)
        NovGroupRadio(grboxOpt2, MojTabOsnoven, "p-prik")
        DodPoleRadio("p-prod", optProdadeno)
        DodPoleRadio("p-prod-vrat", optProdadenoVrateno)
        ZavrsiGroupRadio(190)
        NovGroupRadio(grboxOpt1, MojTabOsnoven, "p-prik")
        DodPoleRadio("p-tezina", optTezina)
        DodPoleRadio("p-vrednost", optVrednost)
        ZavrsiGroupRadio(190)


        ' The seven txtPod fields are sent as their own seven arguments in both report calls,
        ' after the txtDrugo fields.
        NovTabEden("podelba", MojTabPrv, MojTabCel)
        NovContainer(MojTabPrv)

        NovGroup(grboxPodKom, MojTabPrv, "p-pod_kom")
        DodPoleOpis(NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleOpis(NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleOpis(NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleOpis(NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleOpis(NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
        DodPoleOpis(NajdiOpcImeMaska("podelba6"), 4, lblPod6, txtPod6, lblImePod6, 10)
        DodPoleOpis(NajdiOpcImeMaska("podelba7"), 4, lblPod7, txtPod7, lblImePod7, 10)
        ZavrsiGroup(390)
        NovTabEden("podelba", MojTabPodelba, MojTabCel)
        NovContainer(MojTabPodelba)

        ' This group has an empty caption. DrugoLoad shifts it up 30 pixels and brings it to the
        ' front.
        NovGroup(grboxPodArt, MojTabPodelba, "")
        DodPoleOpis(NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpis(NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpis(NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpis(NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpis(NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        DodPoleOpis(NajdiOpcImeMaska("p-pod_art6"), 4, lblDr6, txtDrugo6, lblImeDr6, 15)
        DodPoleOpis(NajdiOpcImeMaska("p-pod_art7"), 4, lblDr7, txtDrugo7, lblImeDr7, 15)
        ZavrsiGroup(390)


        NovTabEden("meni-art", MojTabArt, MojTabCel)
        NovContainer(MojTabArt)

        NovGroup(grboxArt, MojTabArt, "meni-art")

        DodPoleOpis("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpis(NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleOpis(NajdiOpcImeMaska("brand"), 4, lblBrand, txtBrand, lblImeBrand, 10)
        DodPoleOpis("zbbrand", 6, lblZBrand, txtZBrand, lblImeZBrand, 10)
        DodPole("Lokacija", 10, lblLok, txtLok)
        ZavrsiGroup(400)

        NovTabEden("p-dr_filtri", MojTabVtor, MojTabCel)
        NovContainer(MojTabVtor)
        ' lstGr and lstPodgr are filled in DrugoLoad, and their checked codes reach the reports as
        ' str7 and str8.
        NovGroup(grboxDrFiltri, "prazen")
        DodPole("Grupa", 10, lblGr, lstGr)
        NadoluTek(2.0)
        DodPole(NajdiOpcImeMaska("Podgrupa"), 10, lblPodg, lstPodgr)
        NadoluTek(2.0)

        ZavrsiGroup(400)


        ' The right panel holds the salesperson, partner, object, article-range and other
        ' single-code filters. DrugoLoad hides lstObj, lblSifra_Obj, chSiteObj and lblchObj at
        ' first, and txtKom_Validated shows them only when the partner has objects.
        NovContainer(pnlDesen)

        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe(NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat, 10)
        DodPoleMe("m-patnici", 10, lblLstPatnici, lstPatnici)
        NadoluTekMe(1.2)
        DodPoleOpisMe("m-komint", 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleMe("m-obj", 15, lblSifra_Obj, lstObj)
        DodPoleMe("site-obj", 9, lblchObj, chSiteObj)

        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
        NadoluTekMe(1.2)

        DodPoleOpisMe(NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
        DodPoleOpisMe("p-grad1", 6, lblGrad, txtGrad, lblImeGrad, 10)
        DodPoleOpisMe("p-grpat", 6, lblGrPat, txtGrPat, lblImeGrPat, 10)
        DodPoleOpisMe("m-nivo", 3, lblNivo, txtNivo, lblImeNivo, 10)
        DodPoleOpisMe("m-dobavuvac", 6, lblDob, txtDob, lblImeDob, 10)
        NadoluTekMe(1.2)
        DodPoleMe("mp-So_danok", 6, lblSoDanok, chSoDanok)
        NadoluTekMe(1.2)
        DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    ''' <summary>
    ''' Sets defaults, fills the lists from the database and places option groups relative to
    ''' grboxOpt. txtOd starts at Datvre.PrvDatumGod of today's date.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        chSiteObj.Visible = False
        lblchObj.Visible = False
        chKontraKomint.Text = resTek.GetStrRob("p-kontra")
        txtKlkGodNazad.Text = "1"
        txtBrDec.Text = "1"
        txtOd.Value = Datvre.PrvDatumGod(Date.Today)
        optKomint.Checked = True
        ' The list is filled by the stored procedure first and only then checked from the
        ' parameter codes, because the codes can only be checked once their items exist. The timer
        ' repeats the check later.
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")

        lstTipDokProd.CekirajOdLista(sTipDokProd)
        lstTipDokProd.Height = 120
        lstTipDokProd.Width = 200

        lstGradovi.Height = 60
        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")
        lstReg.Height = 60
        lstReg.Width = 200
        lstReg.PopolniLista("Gregion")

        txtIstTek.Text = "T"
        lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")

        optZArt.Checked = True
        ' Puts grboxGrpBy 10 pixels to the right of grboxOpt, on the same top edge.
        grboxGrpBy.Left = grboxOpt.Left + grboxOpt.Width + 10
        grboxGrpBy.Top = grboxOpt.Top

        ' Image.FromFile throws if the icon file is not found next to PatekaExe, and the rest of
        ' DrugoLoad is then skipped.
        chDijagram.Image = Image.FromFile(PatekaExe + "99.ico")

        chDijagram.ImageAlign = ContentAlignment.BottomLeft
        chDijagram.TextAlign = ContentAlignment.BottomRight
        optSpored.Checked = True
        optMesecen.Text = resTek.GetStrRob("p-mesecen")
        optPoPod5.Text = resTek.GetStrRob("p-pod_art5")
        optSpored.Text = resTek.GetStrRob("p-pregl_sporedba")
        optPoGrad.Text = resTek.GetStrRob("p-po_grad")
        lblImeSifZa.Text = resTek.GetStrRob("p-kupdob")
        txtSifZa.Text = "1"
        ' grboxPodKom moves up 20 pixels and grboxPodArt moves up 30. BringToFront makes
        ' grboxPodArt draw over any control it now overlaps.
        Me.grboxPodKom.Top -= 20
        Me.grboxPodArt.Top -= 30
        Me.grboxPodArt.BringToFront()

        optSporGrupi.Text = resTek.GetStrRob("pregl-sost-pogrupi")
        lstPatnici.Height = 60
        lstPatnici.Width = 200
        lstPatnici.PopolniLista("Patnici")
        ' Loads objects without a partner filter. Once txtKom is validated with a value,
        ' IspolniObjSporedKomint replaces this content.
        IspolniObj()
        optProdadeno.Checked = True
        optTezina.Checked = True
        lstGr.Height = 80
        lstGr.Width = 200
        lstGr.PopolniLista("Grupi")
        lstObj.Visible = False
        lblSifra_Obj.Visible = False
        lstPodgr.Height = 80
        lstPodgr.Width = 200
        lstPodgr.PopolniLista("Podgrupi")

        IminjataPostavi()
        btnEkran.Checked = True

        ' grboxOpt2 starts exactly at grboxOpt's right edge, and grboxOpt1 sits directly under
        ' grboxOpt2. For example, with grboxOpt at Left 10 and Width 190, both go to Left 200, and
        ' grboxOpt1.Top becomes grboxOpt.Top plus grboxOpt2.Height.
        grboxOpt2.Left = grboxOpt.Left + grboxOpt.Width
        grboxOpt2.Top = grboxOpt.Top
        grboxOpt1.Left = grboxOpt.Left + grboxOpt.Width
        grboxOpt1.Top = grboxOpt2.Top + grboxOpt2.Height
    End Sub

    ''' <summary>
    ''' Clears lstObj and fills it with every row that SP_PregledKObjekti returns when called with
    ''' no parameters, using Sifra_Obj as the code and ImeObj as the text. SqlDataAdapter.Fill opens
    ''' the shared connection cn if it is closed and closes it again afterwards.
    ''' </summary>
    Private Sub IspolniObj()
        lstObj.BrisiCelaLista()
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim tebela As New DataTable
        Dim DR As DataRow
        Dim Ime, sif As String
        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "SP_PregledKObjekti"
        End With
        da.SelectCommand = cmd


        da.Fill(tebela)

        For Each DR In tebela.Rows
            sif = ObjVoStr(DR("Sifra_Obj"))
            Ime = ObjVoStr(DR("ImeObj"))

            lstObj.Dodaj(sif, Ime)
        Next
    End Sub

    ''' <summary>
    ''' Gives controls fixed Name strings that differ from the field names; for example, optKomint
    ''' becomes "oKolic" and optArt becomes "oBrendKol". Any lookup by Control.Name sees these
    ''' strings, not the field names.
    ''' </summary>
    Private Sub IminjataPostavi()

        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtKom.Name = "tKom"
        txtGr.Name = "tGr"
        txtPodg.Name = "tPodg"
        txtLok.Name = "tLok"
        optPakuv.Name = "oPakuv"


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
        txtBrand.Name = "tBrand"
        txtZBrand.Name = "tZBrand"

        txtPat.Name = "tPat"
        txtTipKup.Name = "tTipKup"
        txtIstTek.Name = "tIstTek"
        txtNivo.Name = "tNivo"

        optKomint.Name = "oKolic"
        optArt.Name = "oBrendKol"
        optKomObj.Name = "oTezina"
        optPakuv.Name = "oPakuv"

        optZPodg.Name = "oZPodg"
        optZBrend.Name = "oZBrend"
        optAPod1.Name = "oZGodina"
        optZMesec.Name = "oZMesec"
        optAPod45.Name = "oAPod45"
        optZDen.Name = "oZDen"
        txtBrDec.Name = "tBrDec"
        chDijagram.Name = "cDijagram"
        optSpored.Name = "oSpored"
        optMesecen.Name = "oMesecen"
        optPoPod5.Name = "oPoPod5"
        optPoGrad.Name = "oPoGrad"
        optSporGrupi.Name = "oSporGrupi"
        txtSifZa.Name = "tSifZa"
        txtKom.Name = "tKom"
        chKontraKomint.Name = "cKontraKomint"


    End Sub

    ''' <summary>
    ''' Returns focus to txtOrgEd.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    ''' <summary>
    ''' The height comes from the base-class helper with factor 2.9.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
        ' vrakja zgolemena Visina
    End Function

    ''' <summary>
    ''' Reads the controls into strings and runs both comparison reports. Only a decimal count
    ''' outside 0..3 stops the run before the report calls.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim VoLock As Boolean = True
        Dim str1, str2, str3, str7, str8 As String
        Dim Dec1 As DaNe
        Dim NMM As String
        Dim PoGodN As DaNe
        Dim regim As KakovReport

        ' This local takes the list's current checked codes as a string and hides the array field
        ' of the same name, so the reports use what the user checked, not the parameter defaults.
        Dim sTipDokProd As String = lstTipDokProd.DajCekiraniPoNovo

        regim = KakovReport.PoArtikl

        Dim StrReg As String = lstReg.DajCekiraniPoNovo
        Dim StrGrad As String = lstGradovi.DajCekiraniPoNovo
        Dim PoGC As String = "K"
        Dim Lg As String = "K"

        Dim BrDec As Integer = ObjVoInt(txtBrDec.Text)
        Dim DOd, DDo, sRegDate1, sRegDate2 As String
        Dec1 = DaNe.Da
        NMM = "S"
        PoGodN = DaNe.Ne
        Dim sSoDanok As String = "N"

        ' The accepted range is 0 to 3 inclusive. For example, 4 or -1 shows the "BrDec0i3"
        ' message and returns before either report runs. Text that ObjVoInt turns into a number
        ' inside the range passes.
        If BrDec > 3 Or BrDec < 0 Then
            Msg.Por("BrDec0i3")
            Return
        Else

            ' str2 is "T" when optTezina is checked and otherwise "V". str3 is "P" for
            ' optProdadeno and otherwise "PV".
            If optTezina.Checked = True Then
                str2 = "T"
            Else
                str2 = "V"
            End If

            If optProdadeno.Checked Then
                str3 = "P"
            Else
                str3 = "PV"
            End If

            str7 = lstGr.DajCekiraniPoNovo
            str8 = lstPodgr.DajCekiraniPoNovo
            ' An object code is sent only when the object list is showing and chSiteObj is
            ' unchecked. For example, after a partner with objects is validated, the first object
            ' is preselected and its code is sent unless the user picks another or ticks
            ' chSiteObj, which sends an empty string.
            If (lstObj.Visible = True) And (chSiteObj.Checked = False) Then
                str1 = lstObj.SelektiranaSifra
            Else
                str1 = String.Empty
            End If

            ' The four dates reach the reports as text built by ToString of each Value.
            DOd = txtOd.Value.ToString
            DDo = txtDo.Value.ToString
            sRegDate1 = txtDatOd.Value.ToString
            sRegDate2 = txtDatDo.Value.ToString
            ' PoGC and Lg always get the same code: "A", "K", "B", "Z", "G", "P" or "4" for the
            ' matching option. Any other state, including optKomObj, falls through to "O"; for
            ' example, optPoGrupi gives "G".
            If optArt.Checked = True Then
                PoGC = "A"
                Lg = "A"
            ElseIf optKomint.Checked = True Then
                PoGC = "K"
                Lg = "K"
            ElseIf optPoBrend.Checked = True Then
                PoGC = "B"
                Lg = "B"
            ElseIf optPoZbirenBrend.Checked = True Then
                PoGC = "Z"
                Lg = "Z"
            ElseIf optPoGrupi.Checked = True Then
                PoGC = "G"
                Lg = "G"
            ElseIf optPoPodgr.Checked = True Then
                PoGC = "P"
                Lg = "P"
            ElseIf optPoPodelba4Art.Checked = True Then
                PoGC = "4"
                Lg = "4"
            Else
                PoGC = "O"
                Lg = "O"
            End If
            ' sSoDanok stays "N" unless chSoDanok is checked, in which case it becomes "D".
            If chSoDanok.Checked = True Then
                sSoDanok = "D"
            End If
            ' Both report calls receive the same argument list in the same order, so adding a
            ' filter means changing both calls in step. lstPatnici.DajCekiraniPoNovo is read
            ' separately for each call.
            IzvKomerc.SporedbaDvaPeriodi(KadeIzv, txtOrgEd.Text.Trim, txtGOrgEd.Text.Trim, _
                DOd, DDo, sRegDate1, sRegDate2, _
                txtArtOd.Text.Trim, txtArtDo.Text.Trim, txtKom.Text.Trim, txtGr.Text.Trim, txtPodg.Text.Trim, _
                txtLok.Text.Trim, sTipDokProd, txtBrand.Text.Trim, txtZBrand.Text.Trim, _
                txtDrugo1.Text.Trim, txtDrugo2.Text.Trim, txtDrugo3.Text.Trim, txtDrugo4.Text.Trim, _
                                txtDrugo5.Text.Trim, txtDrugo6.Text.Trim, txtDrugo7.Text.Trim, _
                                txtPod1.Text.Trim, txtPod2.Text.Trim, _
                txtPod3.Text.Trim, txtPod4.Text.Trim, txtPod5.Text.Trim, txtPod6.Text.Trim, txtPod7.Text.Trim, StrGrad, _
                StrReg, txtSifraTip.Text.Trim, txtTipKup.Text.Trim, txtPat.Text.Trim, txtPatDo.Text.Trim, txtNivo.Text.Trim, _
            Lg, PoGC, txtSifZa.Text.Trim, txtDob.Text.Trim, sSoDanok, str1, txtGrad.Text.Trim, _
            str7, str8, txtGrPat.Text.Trim, str2, lstPatnici.DajCekiraniPoNovo, str3)

            IzvKomerc.SporedbaDvaPeriodiPoPatnik(KadeIzv, txtOrgEd.Text.Trim, txtGOrgEd.Text.Trim, _
               DOd, DDo, sRegDate1, sRegDate2, _
               txtArtOd.Text.Trim, txtArtDo.Text.Trim, txtKom.Text.Trim, txtGr.Text.Trim, txtPodg.Text.Trim, _
               txtLok.Text.Trim, sTipDokProd, txtBrand.Text.Trim, txtZBrand.Text.Trim, _
               txtDrugo1.Text.Trim, txtDrugo2.Text.Trim, txtDrugo3.Text.Trim, txtDrugo4.Text.Trim, _
                               txtDrugo5.Text.Trim, txtDrugo6.Text.Trim, txtDrugo7.Text.Trim, _
                               txtPod1.Text.Trim, txtPod2.Text.Trim, _
               txtPod3.Text.Trim, txtPod4.Text.Trim, txtPod5.Text.Trim, txtPod6.Text.Trim, txtPod7.Text.Trim, StrGrad, _
               StrReg, txtSifraTip.Text.Trim, txtTipKup.Text.Trim, txtPat.Text.Trim, txtPatDo.Text.Trim, txtNivo.Text.Trim, _
           Lg, PoGC, txtSifZa.Text.Trim, txtDob.Text.Trim, sSoDanok, str1, txtGrad.Text.Trim, _
           str7, str8, txtGrPat.Text.Trim, str2, lstPatnici.DajCekiraniPoNovo, str3)

        End If
    End Sub

    ''' <summary>
    ''' txtOrgEd and txtGOrgEd exclude each other: a non-blank value in one clears the other when it
    ''' validates. Leaving a field blank clears nothing.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text <> "" Then
            txtGOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
    End Function

    ''' <summary>
    ''' Decides whether the object controls are shown. A blank partner code, or one that returns no
    ''' objects, hides all four controls, so IzvrsiPrikaz then sends an empty object code.
    ''' </summary>
    Private Sub txtKom_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKom.Validated
        Dim Pov As Boolean
        Pov = True
        If txtKom.Text.Trim <> String.Empty Then

            If (IspolniObjSporedKomint(txtKom.Text.Trim) = True) Then
                lstObj.Visible = True
                lblSifra_Obj.Visible = True
                chSiteObj.Visible = True
                lblchObj.Visible = True

            Else
                lstObj.Visible = False
                lblSifra_Obj.Visible = False
                chSiteObj.Visible = False
                lblchObj.Visible = False

            End If

        Else
            lstObj.Visible = False
            lblSifra_Obj.Visible = False
            chSiteObj.Visible = False
            lblchObj.Visible = False
        End If
    End Sub

    Private Function IspolniObjSporedKomint(ByVal komint As String) As Boolean

        lstObj.BrisiCelaLista()
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim tebela As New DataTable
        Dim DR As DataRow
        Dim Ime, sif As String
        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "SP_PregledKObjekti"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", komint))
        End With

        da.SelectCommand = cmd
        da.Fill(tebela)

        If tebela.Rows.Count = 0 Then
            Return False
        End If

        For Each DR In tebela.Rows
            sif = ObjVoStr(DR("Sifra_Obj"))
            Ime = ObjVoStr(DR("ImeObj"))

            lstObj.Dodaj(sif, Ime)
            ' This line runs on every pass, so the net effect is that the first item stays
            ' selected after the loop.
            lstObj.SelectedIndex = 0
        Next
        Return True
    End Function

    ''' <summary>
    ''' Checking chSiteObj disables the object list. IzvrsiPrikaz then sends an empty object code
    ''' even while the list is visible.
    ''' </summary>
    Private Sub chSiteObj_Checked(ByVal sender As Object, ByVal e As System.EventArgs) Handles chSiteObj.CheckedChanged

        If chSiteObj.Checked Then
            lstObj.Enabled = False
        Else
            lstObj.Enabled = True
        End If

    End Sub

    Private Sub bTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles bTimer.Tick
        ' The timer is disabled before the re-check so it cannot tick again. The check uses the
        ' field array split from TekParam.TipDokProd.
        bTimer.Enabled = False

        lstTipDokProd.CekirajOdLista(sTipDokProd)
    End Sub

End Class
