''' <summary>
''' Builds a parameter form and, on display, turns the checked grouping radio button into a short
''' code that goes to IzvMater.GrProdRazlC. The code is passed with the org unit, the date range,
''' the chSite and chNegSm flags, the checked document types and the currency text. NacrtajEkran
''' places the controls. DrugoLoad fills in their defaults and renames them. IzvrsiPrikaz reads them
''' when a report is requested. Changing either date unchecks chSite, and the document-type list
''' restores its checked items before every repaint.
''' </summary>
Public Class PodgGrpProdRazlC
    Inherits PodgOpst

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeInterno() As String
        ' The internal name is whatever ImeNaUserot holds with "GrpProdRazlC" appended, so it
        ' varies with ImeNaUserot.
        Return ImeNaUserot & "GrpProdRazlC"
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl() = Me
        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.1)
        ' Left panel holds the org unit code with its description label, then the from and to
        ' dates on one row (txtDo placed to the right of txtOd), then the chSite check box.
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblch, chSite)
        ZavrsiNovBezGroup()


        NovContainer(pnlDesen)
        ' Every radio added to this group needs a matching branch in IzvrsiPrikaz; one without a
        ' branch is sent as the default code "G".
        NovGroupRadio(grboxOpt, pnlDesen, "p-prikaz_po")

        DodPoleRadio("Grupa", optGr)
        DodPoleRadio(AltIm.NajdiOpcImeMaska("Podgrupa"), optPodg)
        DodPoleRadio(AltIm.NajdiOpcImeMaska("brand"), optBrand)

        DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art1"), optPod1)
        DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art2"), optPod2)
        DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art3"), optPod3)
        DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art4"), optPod4)
        DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art5"), optPod5)
        DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art6"), optPod6)
        DodPoleRadio(AltIm.NajdiOpcImeMaska("p-pod_art7"), optPod7)

        DodPoleRadio(AltIm.NajdiOpcImeMaska("p-komint_kto"), optDob)


        ' These three captions are passed as given, while the others above go through
        ' AltIm.NajdiOpcImeMaska first.
        DodPoleRadio("poc1-cifra", opt1Cifra)
        DodPoleRadio("poc2-cifra", opt2Cifra)
        DodPoleRadio("poc3-cifra", opt3Cifra)


        DodPoleCheckBox("neg-smetki", chNegSm)
        DodPoleCheckBox("po-kursna lista", chPoKrsLst)

        ZavrsiGroupRadio(190)

        NovBezGroup()

        ' Below the radio group, a second block holds the currency field and the document-type
        ' checklist.
        DodPoleOpisMe("m-val", 6, lblVal, txtVal, lblImeVal, 10)

        DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)
        ZavrsiNovBezGroup()


        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        chSite.Text = resTek.GetStrRob("p-check")
        ' chSite is checked after the start date is set. If assigning Value raises ValueChanged,
        ' txtOd_ValueChanged would otherwise leave it unchecked.
        txtOd.Value = DatVre.PrvDatumGod(Now)
        chSite.Checked = True
        optGr.Checked = True

        ' NepolniSifri is set before the list is filled from sp_PodigniMatTipDok (parameter
        ' sifra_za = "1"), and CekirajDoSifra(2) then sets the initial checks on the filled list.
        lstTipDokProd.NepolniSifri = "100,101"
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        lstTipDokProd.CekirajDoSifra(2)
        lstTipDokProd.Height = 150
        lstTipDokProd.Width = 200
        ' The currency starts from the stored parameter "GrProdRazlC_Val".
        txtVal.Text = TekParam.ZemiStr("GrProdRazlC_Val")

        grpKadePrikazi.Visible = False
        IminjataPostavi()
    End Sub

    ''' <summary>
    ''' Gives controls short Name values; anything that looks controls up by Name sees these
    ''' strings, not the designer names.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        optPodg.Name = "oPodg"
        optGr.Name = "oGr"
        optPod1.Name = "oPod1"
        optPod2.Name = "oPod2"
        optPod3.Name = "oPod3"
        optPod4.Name = "oPod4"
        optPod5.Name = "oPod5"
        optPod6.Name = "oPod6"
        optPod7.Name = "oPod7"
        optBrand.Name = "oBrand"
        optDob.Name = "oDob"
        opt1Cifra.Name = "o1Cifra"
        opt2Cifra.Name = "o2Cifra"
        opt3Cifra.Name = "o3Cifra"
        chNegSm.Name = "cNegSm"
        chPoKrsLst.Name = "cPoKrsLst"
        txtVal.Name = "tVal"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.2)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        ' cObrGr starts as "G", so optGr or any unlisted option yields "G". Example: optPod3
        ' checked gives "P3", opt2Cifra gives "2".
        Dim cObrGr As String = "G",
        cNazGr As String,
        NazSpecObr As String = ""

        cNazGr = optGr.Text.Trim

        Dim sTipDok As String = lstTipDokProd.DajCekiraniPoNovo()

        ' Branches are tested in order and the first checked option wins.
        If optPodg.Checked = True Then
            cObrGr = "P"
            cNazGr = optPodg.Text.Trim
        ElseIf optBrand.Checked = True Then
            cObrGr = "B"
            cNazGr = optBrand.Text.Trim
        ElseIf optPod1.Checked = True Then
            cObrGr = "P1"
            cNazGr = optPod1.Text.Trim
        ElseIf optPod2.Checked = True Then
            cObrGr = "P2"
            cNazGr = optPod2.Text.Trim
        ElseIf optPod3.Checked = True Then
            cObrGr = "P3"
            cNazGr = optPod3.Text.Trim
        ElseIf optPod4.Checked = True Then
            cObrGr = "P4"
            cNazGr = optPod4.Text.Trim
        ElseIf optPod5.Checked = True Then
            cObrGr = "P5"
            cNazGr = optPod5.Text.Trim
        ElseIf optPod6.Checked = True Then
            cObrGr = "P6"
            cNazGr = optPod6.Text.Trim
        ElseIf optPod7.Checked = True Then
            cObrGr = "P7"
            cNazGr = optPod7.Text.Trim
        ElseIf optDob.Checked = True Then
            cObrGr = "D"
            cNazGr = optDob.Text.Trim
        ElseIf opt1Cifra.Checked = True Then
            cObrGr = "1"
            cNazGr = opt1Cifra.Text.Trim
        ElseIf opt2Cifra.Checked = True Then
            cObrGr = "2"
            cNazGr = opt2Cifra.Text.Trim
        ElseIf opt3Cifra.Checked = True Then
            cObrGr = "3"
            cNazGr = opt3Cifra.Text.Trim
        End If
        ' Values are read from the controls at call time; sTipDok is the list's DajCekiraniPoNovo
        ' result computed above.
        IzvMater.GrProdRazlC("G", txtOrgEd.Text, chSite.Checked, _
                                        txtOd.Value, txtDo.Value, sTipDok, _
                                        chNegSm.Checked, cObrGr, txtVal.Text)
    End Sub

    ''' <summary>
    ''' One handler serves both date pickers: any date change clears chSite, so the user must tick
    ''' it again after editing dates.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.Checked = False
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' The list re-applies its remembered checks before the base paint runs, on every repaint.
        lstTipDokProd.CekirajPoZapameteno()
        MyBase.OnPaint(e)
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' No left menu entries, unlike PodgIdKarton.
        Return Nothing
    End Function
End Class
