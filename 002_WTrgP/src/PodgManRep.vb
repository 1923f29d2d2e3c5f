' Builds a parameter form for sales reports and passes its filter values to one of two report
' routines in IzvKomerc. The code in sKojIzv, set through KojIzv, steers everything: "CS", "STT"
' and "TCR" decide which fields NacrtajEkran adds, which field gets focus, which required-field
' check runs and which routine IzvrsiPrikaz calls. DrugoLoad fills and presets the lists after the
' fields exist. The validation handlers keep paired fields consistent while the user edits.
' sKojIzv must already hold its code when NacrtajEkran runs, because the conditional fields are
' added only then.
Imports VB = Microsoft.VisualBasic

Partial Public Class PodgManRep
    Inherits WTrgP.PodgOpst

    ''' <summary>
    ''' Document-type codes split on commas from the parameter string; DrugoLoad uses them to
    ''' pre-check matching items in lstTipDokProd.
    ''' </summary>
    Dim sTipDokProd() As String = VB.Split(TekParam.TipDokProd, ",")
    Dim StoricMaxSifArt As String = TekParam.StoricMaxSifArt.Trim

    ''' <summary>
    ''' Trimmed customer code for which lstObj was last filled, so txtKup_Validated reloads objects
    ''' only when the code really changes.
    ''' </summary>
    Private bBeseKom As String
    Private sKojIzv As String

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Gives an empty name for "STT" and a fixed title for "TCR"; for any other code, including
    ''' "CS", nothing is assigned, so the function returns Nothing.
    ''' </summary>
    Protected Overrides Function ImeIzvestaj() As String
        If sKojIzv = "STT" Then
            ImeIzvestaj = ""
        ElseIf sKojIzv = "TCR" Then
            Return "TOP CUSTOMERS REPORT"
        End If
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        'NOVO
        NovContainer(pnlLev)
        NovTabCelAnchorGore(MojTabCel, 380)

        'MOJA OSNOVNA LISTA
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)

        NovGroup(grboxSelect, MojTabOsnoven, "prazen")

        ' The customer and object fields exist only for "CS"; lstObj is filled later from the
        ' customer entered in txtKup.
        If (sKojIzv = "CS") Then
            DodPoleOpis("m-kupuvac", 6, lblKup, txtKup, lblImeKup1, 10)
            DodPole("m-obj", 18, lblSifra_Obj, lstObj)
        End If

        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat, 10)
        DodPoleOpis("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)

        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPole("m-datdok", 8, lblOd, txtOd)
        DodPoleDesnoTxt(1, 8, lblOd, txtDo)
        DodPole("prazen", 9, lblch, chSite)
        ZavrsiGroup(390)
        NovBezGroup()
        DodPoleMe("prazen", 10, lblDanok, chDanok)
        ZavrsiNovBezGroup()

        ' The grouping radio pair is added only for "TCR"; IzvrsiPrikaz turns the chosen option
        ' into the Podreduvanje value sent to SalesToTrade.
        If sKojIzv = "TCR" Then
            NovGroupRadio(grboxOpt2, MojTabOsnoven, "p-prik")
            DodPoleRadio("Grupa", optPoGrupa)
            DodPoleRadio("Podgrupa", optPoPodgrupa)
            ZavrsiGroupRadio(190)
        End If


        'MOJA SO PODELBA
        NovTabEden("podelba", MojTabPodelba, MojTabCel)
        NovContainer(MojTabPodelba)
        NovGroup(grboxPodKom, MojTabPodelba, "p-pod_kom")

        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)

        ' The sixth and seventh customer divisions appear only for "STT"; their text goes only to
        ' SalesToTrade.
        If sKojIzv = "STT" Then
            DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba6"), 4, lblPod6, txtPod6, lblImePod6, 10)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba7"), 4, lblPod7, txtPod7, lblImePod7, 10)
        End If

        ZavrsiGroup(390)

        NovGroup(grboxPodArt, MojTabPodelba, "p-pod_art")

        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)

        ' Same rule as the customer divisions: article divisions six and seven exist only for
        ' "STT".
        If sKojIzv = "STT" Then
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art6"), 4, lblDr6, txtDrugo6, lblImeDr6, 15)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art7"), 4, lblDr7, txtDrugo7, lblImeDr7, 15)
        End If

        ZavrsiGroup(390)

        'MOJA TREK
        NovTabEden("meni-TD", MojTabTret, MojTabCel)
        NovContainer(MojTabTret)
        NovBezGroup()
        DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)
        ZavrsiNovBezGroup()

        'MOJA VTORA LISTA
        NovTabEden("p-dr_filtri", MojTabVtor, MojTabCel)
        NovContainer(MojTabVtor)
        NovBezGroup()
        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_dob"), 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleMe("Lokacija", 10, lblLok, txtLok)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)

        ZavrsiNovBezGroup()

        'JA SREDINA
        NovContainer(pnlDesen)
        NovBezGroup()

        NadoluTekMe(0.01)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)
        NadoluTekMe(1.2)
        DodPoleMe("m-region", 12, lblReg, lstReg)

        NadoluTekMe(1.2)
        DodPoleMe("p-podr", 12, lblPodr, lstPodr)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
        DodPoleOpisMe("prazen", 4, lblSifraTip, txtSifraTip, lblImeSifraTip, 10)

        ZavrsiNovBezGroup()

        ' Called once every container and group has been closed, after the last field is added.
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()

        ' Focus starts on the field that IzvrsiPrikaz requires for this report: the customer for
        ' "CS", otherwise the commercial field.
        If (sKojIzv = "CS") Then
            Me.ActiveControl = txtKup
        Else
            Me.ActiveControl = txtPat
        End If

        chSite.Text = resTek.GetStrRob("p-check")
        txtOd.Value = DatVre.PrvDatumGod(Now)
        lstTipDokProd.Height = 150
        lstTipDokProd.Width = 200
        lstGradovi.Height = 60
        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")
        ' The list has to be filled from the stored procedure before CekirajOdLista runs, or there
        ' would be no items for the saved codes to check.
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        lstTipDokProd.CekirajOdLista(sTipDokProd)
        lstReg.Height = 60
        lstReg.Width = 200
        lstReg.PopolniLista("Gregion")
        ' Tax is included by default; IzvrsiPrikaz sends DaNe.Ne only when this box is unchecked.
        chDanok.CheckState = CheckState.Checked
        chDanok.Text = resTek.GetStrRob("mp-So_danok")
        txtIstTek.Text = "I"
        lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")
        optPoGrupa.Checked = True
        ' Moves the radio group up by 200; this runs for every report code.
        grboxOpt2.Top -= 200
        ' Fills the ordering list last; IzvrsiPrikaz reads its position.
        PopolniListi()
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function
    Protected Overrides Sub NaknPoPotv()
        If (sKojIzv = "CS") Then
            Me.ActiveControl = txtKup
        Else
            Me.ActiveControl = txtPat
        End If

    End Sub

#Region " Rutini "

    ''' <summary>
    ''' Fills lstPodr with two entries whose codes are both empty, so the ordering is picked by row
    ''' index, never by value: row 0 means by code, row 1 means by name.
    ''' </summary>
    Private Sub PopolniListi()
        Dim AL_podr As New ArrayList
        lstPodr.Font = New Font(TekProm.fontTekNum, 9)

        With AL_podr
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-azbucen"), ""))
        End With

        With lstPodr
            .DataSource = AL_podr
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

#End Region

    ''' <summary>
    ''' Collects every filter and runs the report, but stops first if the field required for the
    ''' report code is empty.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()

        Dim bolCekiran As Boolean = True
        Dim sDatumOd As String = ""
        Dim sDatumDo As String = ""
        Dim iTopIndex As Integer
        ' Checked items of the multi-select lists come back as strings from DajCekiraniPoNovo and
        ' are passed on unchanged.
        Dim sGradovi As String = lstGradovi.DajCekiraniPoNovo
        Dim sRegioni As String = lstReg.DajCekiraniPoNovo
        Dim podred As PodreduvanjeKomerc
        Dim sPodredGrupa As Podreduvanje
        Dim sTipPatnik As String
        Dim daneGi As DaNe
        Dim sTipDokProd As String = lstTipDokProd.DajCekiraniPoNovo
        sTipPatnik = lstReg.DajCekiraniPoNovo
        daneGi = DaNe.Da
        sPodredGrupa = Podreduvanje.PoGrupa
        Dim sObj As String = ""

        ' A blank selection and a "0" selection both mean no object, and sObj stays empty.
        If (lstObj.SelektiranaSifra <> "") AndAlso (lstObj.SelektiranaSifra <> "0") Then
            sObj = lstObj.SelektiranaSifra
        End If

        ' The first visible row is selected and then decides the ordering. For example, if the
        ' list is scrolled so that row 1 is on top, the report is ordered by name (PoIme).
        iTopIndex = lstPodr.TopIndex
        lstPodr.SetSelected(iTopIndex, True)
        If (lstPodr.TopIndex = 0) Then
            podred = PodreduvanjeKomerc.PoSifra
        ElseIf (lstPodr.TopIndex = 1) Then
            podred = PodreduvanjeKomerc.PoIme
        End If


        ' When chSite is checked, both dates go out as empty strings. Editing either date clears
        ' the box (see txtOd_ValueChanged), so the chosen dates are then used.
        If (chSite.Checked = False) Then
            sDatumOd = txtOd.Value
            sDatumDo = txtDo.Value
        End If

        If chDanok.Checked = False Then
            daneGi = DaNe.Ne
        End If

        ' bolCekiran is always True, so this is just a test of whether the subgroup option is
        ' checked; otherwise grouping stays PoGrupa.
        If optPoPodgrupa.Checked = bolCekiran Then
            sPodredGrupa = Podreduvanje.PoPodgr
        End If

        ' Only "STT" and "CS" have a required field; "TCR" runs with no such check.
        If (sKojIzv = "STT") Then

            If (txtPat.Text = "") Then
                Msg.Por("VnPar")
                Exit Sub
            End If

        ElseIf (sKojIzv = "CS") Then

            If (txtKup.Text = "") Then
                Msg.Por("VnKomint")
                Exit Sub
            End If

        End If

        ' "CS" goes to CallSheet with the customer and object. Every other code goes to
        ' SalesToTrade, which also gets sKojIzv, the grouping and the extra division fields.
        If (sKojIzv = "CS") Then

            IzvKomerc.CallSheet(KadeIzv, txtOrgEd.Text, txtGOrgEd.Text,
            sDatumOd, sDatumDo, txtArtOd.Text, txtArtDo.Text, txtBrandOd.Text, txtKom.Text, txtGr.Text, txtPodg.Text, txtLok.Text, sGradovi,
            sRegioni, txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtTipKup.Text,
            txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, txtPat.Text, txtIstTek.Text, sTipDokProd, daneGi, txtSifraTip.Text, _
            txtKup.Text, sObj)

        Else

            IzvKomerc.SalesToTrade(KadeIzv, txtOrgEd.Text, txtGOrgEd.Text,
            sDatumOd, sDatumDo, txtArtOd.Text, txtArtDo.Text, txtBrandOd.Text, txtKom.Text, txtGr.Text, txtPodg.Text, txtLok.Text, sGradovi,
            sRegioni, txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtTipKup.Text,
            txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, _
            sKojIzv, txtPat.Text, txtIstTek.Text, sTipDokProd, daneGi, txtSifraTip.Text, sPodredGrupa, txtDrugo6.Text, txtDrugo7.Text, txtPod6.Text, txtPod7.Text)
        End If

    End Sub

    ''' <summary>
    ''' An org unit and a group of org units are mutually exclusive. Entering one clears the other,
    ''' while leaving it blank keeps the other as it is.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated

        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
        End If

    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated

        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
        End If

    End Sub


    ''' <summary>
    ''' Handles both date pickers, so any date change means a dated range is wanted.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.Checked = False
    End Sub


    ''' <summary>
    ''' Compares the trimmed text with bBeseKom. For example, "  123 " after "123" matches, so
    ''' nothing reloads. A new code clears lstObj, writes the trimmed code back and reloads the
    ''' objects. A blank code only clears the list and leaves bBeseKom empty.
    ''' </summary>
    Private Sub txtKup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKup.Validated

        Dim sTek As String = txtKup.Text.Trim

        If bBeseKom <> sTek Then
            lstObj.BrisiCelaLista()
            bBeseKom = ""
            If sTek <> "" Then
                txtKup.Text = sTek
                UnvKomObj.KomObjZemi(sTek, lstObj)
                ' bBeseKom is set only after the load, so if KomObjZemi fails it stays empty and
                ' the next validation tries again.
                bBeseKom = txtKup.Text.Trim
            End If
        End If

    End Sub

    ''' <summary>
    ''' Selects the report variant ("CS", "STT" or "TCR"); set this before the form draws its
    ''' screen.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property


End Class
