' Gathers report parameters on a form and passes them to a report routine. NacrtajEkran lays out a
' grouping radio pair and fields for org unit, work order, date range, shift and phase. DrugoLoad
' seeds the defaults. IzvrsiPrikaz then reads the fields and calls IzvMater.PregSrabPoFazi with a
' one-letter grouping code.
Imports WTrgP.TekProm
Imports WTrgP.AltIm
Imports WTrgP.IzberiDel
Imports WTrgP.DatVre
Imports TekstProcesor.TekstIzvestai

Public Class PodgSrabPoFazi

    ''' <summary>
    ''' Read once when the form is created; DrugoLoad writes it into the org-unit box, so a later
    ''' parameter change does not reach an open form.
    ''' </summary>
    Dim DefProizOrgTrosok As Integer = TekParam.ZemiInt("proiz_org_trosok")

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-zal_po_oe", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovContainer(pnlLev)
        NovGroupRadio(grboxOpt, pnlLev, "p-grp_po")
        DodPoleRadio("brigada", optPoBrig)
        DodPoleRadio("p-nalog", optPoNal)
        ZavrsiGroupRadio(190)

        NovBezGroup()
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleMe("p-br_rabnal", 6, lblBrNal, txtBrNal)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' The end-date box reuses lblOd, so both dates sit under one label.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("m-sifSmena"), 3, lblSifSmena, txtSifSmena, lblImeSmena, 10)
        DodPoleOpisMe("m-sifFaza", 3, lblFaza, txtFaza, lblImeFaza, 10)
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        txtOrgEd.Text = DefProizOrgTrosok.ToString
        Me.ActiveControl = optPoBrig
        txtOd.Value = DatVre.PrvDatumGod(Now)
        ' Checking the brigade option makes "B" the default grouping.
        optPoBrig.Checked = True
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = optPoBrig
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        Dim oznPoNal As Boolean = True

        Dim DatOd As String
        Dim DatDo As String
        Dim VidGrupirano As String

        ' Both dates are passed to the report as strings, formatted by Convert.ToString.
        DatOd = Convert.ToString(txtOd.Value)
        DatDo = Convert.ToString(txtDo.Value)

        ' oznPoNal is always True, so this only tests optPoBrig: checked gives "B", otherwise "N".
        If optPoBrig.Checked = oznPoNal Then
            VidGrupirano = "B"
        Else
            VidGrupirano = "N"
        End If

        ' Raw box text is passed, so an empty shift or phase box sends an empty string.
        IzvMater.PregSrabPoFazi(KadeIzv, txtOrgEd.Text, DatOd, DatDo, txtSifSmena.Text, txtFaza.Text, txtBrNal.Text, VidGrupirano)
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Dim DefMeni() As String = {"a-proiz", "a-otv-rabnal", "a-treb-proiz", "a-priem-proiz", "a-anal_rabnal", "a-pec_rabnal",
         "a-sostav", "a-pr_sostav", "a-semi_fix", "a-plan_pvosur", "a-potr_repro", "a-pvopo_rabnal", "a-pregl_fixtros",
         "a-potr_norm", "a-potr_sur", "a-proizv_votek"}
        Return DefMeni
    End Function

End Class
