' Two report-preparation forms built on PodgOpst: PodgAnalKasovi gathers filters for an analysis
' of cash documents, and PodgAnalizaLot gathers an organizational unit and a date range for a lot
' analysis. Each form lays out its controls in NacrtajEkran, sets defaults and focus in DrugoLoad,
' and in IzvrsiPrikaz reads the controls and hands them to IzvFin.AnalKasoviDok or
' IzvMater.PodgAnalizaLot. In the cash form, a "check" box for each date range decides whether
' that range is sent, and editing a date in the range clears its box.
Imports WTrgP.GlobalFunctions
Imports WTrgP.TekstContainer
Imports WTrgP.tempConnection
Imports WTrgP.IzvMater

#Region "Podgotovki kasovi"

Partial Public Class PodgAnalKasovi
    Inherits PodgOpst

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        InitializeComponent()
    End Sub
    Protected Overrides Function ImeIzvestaj() As String
        Return "ANALITIKA NA KASOVI DOKUMENTI"
    End Function
    ''' <summary>
    ''' Controls are placed in the order added: the left panel gets the order group, the partner
    ''' group and an ungrouped block, then the right panel gets the sort radio group and a second
    ''' ungrouped block, and DefContainer closes the layout.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-anal_mat_dok", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovGroup(grboxNalog, pnlLev, "p-nalog")
        DodPoleOpis("p-TN", 6, lblTipNal, txtTipNal, lblImeTipNal, 10)
        DodPole("m-brnal", 6, lblBrNalOd, txtBrNalOd)
        DodPoleDesnoTxt(1, 6, lblBrNalOd, txtBrNalDo)
        DodPole("m-datnal", 8, lblDatNalOd, txtDatNalOd)
        DodPoleDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo)
        DodPole("prazen", 12, lblch, chSite)
        ZavrsiGroup(390)

        NovGroup(grboxKomint, pnlLev, "komint")
        DodPole("Sifra", 6, lblKup, txtKupOd)
        DodPoleDesnoTxt(1, 6, lblKup, txtKupDo)
        DodPole("prazen", 25, lblImeKup, lblImeKup)
        ZavrsiGroup(390)

        NovBezGroup()
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleMe("m-kto", 10, lblKto, txtKto)
        DodPoleMe("Grupa", 10, lblKasaGr, txtKasaGr)
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        NovGroupRadio(grboxPodred, pnlDesen, "p-podr")
        DodPoleRadio("p-po_dat", optPoDatum)
        DodPoleRadio("p-po_kto", optPoKonto)
        DodPoleRadio("p-po_komint", optPoKomint)
        DodPoleRadio("p-po_kasagrupa", optPoKasa)
        ' Date sorting is the default, and IzvrsiPrikaz maps it to Podreduvanje.Nema because no
        ' branch there tests optPoDatum.
        optPoDatum.Checked = True
        ZavrsiGroupRadio(190)

        NovBezGroup()
        DodPoleMe("prazen", 10, lblGrup, chGrup)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 9, lblch1, chSite1)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtTipNal
        chSite.Text = resTek.GetStrRob("p-check")
        txtDatNalOd.Value = DatVre.PrvDatumGod(Now)
        lblImeKup.Left = lblKup.Left
        ' The resource text is cut to at most its first eight characters; shorter text is kept
        ' whole.
        chGrup.Text = Mid(resTek.GetStrRob("p-group_by"), 1, 8)
        txtOd.Value = DatVre.PrvDatumGod(Now)
        chSite1.Text = resTek.GetStrRob("p-check")
        ' chSite1 is checked after txtOd is assigned, so any unchecking by txtOd_ValueChanged from
        ' that assignment is overridden.
        chSite1.Checked = True

    End Sub
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtTipNal
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2)
    End Function
    Protected Overrides Sub IzvrsiPrikaz()
        Dim vo_slucaj As Boolean = True
        Dim Podred As Podreduvanje = Podreduvanje.Nema
        Dim PoGrupi As DaNe = DaNe.Ne
        Dim otD As String
        Dim doD As String
        Dim OtS As String
        Dim doS As String

        ' While chSite is checked, OtS and doS stay Nothing, so no order-date bounds reach
        ' AnalKasoviDok; chSite1 does the same for otD and doD, which VB treats as the same names
        ' as OtD and DoD.
        If Not chSite.Checked Then
            OtS = Convert.ToString(txtDatNalOd.Value)
            doS = Convert.ToString(txtDatNalDo.Value)
        End If
        If Not chSite1.Checked Then
            OtD = Convert.ToString(txtOd.Value)
            DoD = Convert.ToString(txtDo.Value)
        End If
        ' The first checked radio wins; for example, with optPoKomint checked Podred becomes
        ' PoKomintent, and with none of these three checked it stays Nema.
        If optPoKonto.Checked = vo_slucaj Then
            Podred = Podreduvanje.PoKonto
        ElseIf optPoKomint.Checked = vo_slucaj Then
            Podred = Podreduvanje.PoKomintent
        ElseIf optPoKasa.Checked = vo_slucaj Then
            Podred = Podreduvanje.PoKasa
        End If
        If chGrup.Checked = vo_slucaj Then
            PoGrupi = DaNe.Da
        End If

        IzvFin.AnalKasoviDok(Me.KadeIzv, otS, doS, txtTipNal.Text.Trim, _
        txtBrNalOd.Text.Trim, txtBrNalDo.Text.Trim, txtKupOd.Text.Trim, _
        txtKupDo.Text.Trim, txtKto.Text.Trim, txtKasaGr.Text.Trim, _
        Podred, PoGrupi, otD, doD, txtOrgEd.Text)
    End Sub

    ''' <summary>
    ''' Typing either order date unchecks chSite, so the entered range is used instead of being
    ''' ignored.
    ''' </summary>
    Private Sub txtDatNalOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalOd.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub
    Private Sub txtDatNalDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged
        chSite1.CheckState = CheckState.Unchecked
    End Sub
    Private Sub txtDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged
        chSite1.CheckState = CheckState.Unchecked
    End Sub

    ''' <summary>
    ''' Copying the start code into the end code turns a single entry into a one-partner range, e.g.
    ''' 1001 gives 1001 to 1001; a blank start leaves the end as it was.
    ''' </summary>
    Private Sub txtKupOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKupOd.Validated
        If txtKupOd.Text.Trim <> "" Then
            txtKupDo.Text = txtKupOd.Text
        End If
    End Sub

    ''' <summary>
    ''' The left menu has eight entries, with index 0 left empty.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim Iznos() As String
        ReDim Iznos(7)
        Iznos(0) = ""
        Iznos(1) = "a-kasa"
        Iznos(2) = "a-anal_kasovi"
        Iznos(3) = "a-blag_izv"
        Iznos(4) = "a-kasa_primi"
        Iznos(5) = "h-F8p"
        Iznos(6) = "h-F11"
        Iznos(7) = "h-F12"
        Return Iznos
    End Function
End Class
#End Region

Partial Public Class PodgAnalizaLot
    Inherits PodgOpst

    ''' <summary>
    ''' Read once in the constructor from the exp_excel_tivko parameter, trimmed.
    ''' </summary>
    Dim ExpExcelTivko As String

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        ExpExcelTivko = TekParam.ZemiStr("exp_excel_tivko").Trim
        InitializeComponent()
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-art", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovContainer(pnlLev)
        NadoluTekMe(0.01)
        NovGroup(grpBox)
        DodPoleOpis("p-OE", 4, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPole("m-datod", 8, lblDatumOd, txtDatumOd)
        DodPole("m-datdo", 8, lblDatumDo, txtDatumDo)
        NadoluTekMe(0.01)
        ZavrsiGroup(400)

        DefContainer()
    End Sub
    ''' <summary>
    ''' btnEkran is selected by default, and focus goes through DefKontrola, which NaknPoPotv reuses
    ''' after confirmation.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        btnEkran.Checked = True
        DefKontrola()
    End Sub
    ''' <summary>
    ''' The height is fixed here, whereas the cash form derives its height through ZgolemenaVisina.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 620
    End Function
    Private Sub DefKontrola()
        Me.ActiveControl = txtOrgEd

    End Sub

    Protected Overrides Sub NaknPoPotv()
        DefKontrola()

    End Sub
    Protected Overrides Function ImaCrystal() As Boolean
        Return False
    End Function
    Protected Overrides Sub IzvrsiPrikaz()
        ' The organizational unit is required: when it is blank an error is shown on txtOrgEd and
        ' nothing runs, and on the next valid run the error is cleared before the report call.
        If txtOrgEd.Text.Trim = String.Empty Then
            GreskaProv.SetError(txtOrgEd, resTek.GetStrRob("mora"))
            Return
        End If
        GreskaProv.SetError(txtOrgEd, String.Empty)

        Dim VoD As DaNe = DaNe.Ne
        Dim ExcelParam As OfficeExcel.ExcelGenerator.ExcelParamStru

        ExcelParam.SamoVoExcel = "D"
        ExcelParam.SkrijRepDali = True
        ExcelParam.ZacuvajVoTisina = True

        ' The unit is trimmed, and both dates are passed as the controls' values with "G" as the
        ' first argument.
        IzvMater.PodgAnalizaLot("G", txtOrgEd.Text.Trim, txtDatumOd.Value, txtDatumDo.Value)

    End Sub

End Class
