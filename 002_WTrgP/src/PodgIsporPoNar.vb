''' <summary>
''' Builds a filter form for a report and hands the entered values to IzvKomerc.IsporPoNar,
''' overriding hooks of PodgOpst. NacrtajEkran lays out the fields: a left group with order type,
''' org group, patnik, patnik group and two date ranges, and a tab page with five KDrugo fields.
''' DrugoLoad sets focus and default values, and NaknPoPotv puts focus back on the order-type field.
''' IzvrsiPrikaz reads the controls and calls the report routine with KadeIzv. The fields declared
''' below are shared by these methods, and GreskaProv is bound to the form when the screen is drawn.
''' </summary>
Public Class PodgIsporPoNar
    Inherits PodgOpst

    ''' <summary>
    ''' Shared by the Drugo1–5 and TipNarac fields, so their validation errors appear through one
    ''' provider, which NacrtajEkran binds to this form.
    ''' </summary>
    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPodelba As New OpstEdenTabPage("", TipoviEkrani.Podg)
    ''' <summary>
    ''' Read from TekParam once, when the form is constructed, so later changes to
    ''' TekParam.KojaFirma do not reach this instance.
    ''' </summary>
    Private KojaFirma As String = TekParam.KojaFirma


    Dim lblOrgEd As New Label
    Dim lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing, True)
    Dim lblGOrgEd As New Label
    Dim lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing, True)
    Dim lblSifra As New Label
    Dim lblImeSifra As New Label
    Dim lblImeSifraOd As New Label
    Private WithEvents txtSifraOd As New TugaSifra("Komint", 6, lblImeSifraOd, Nothing)
    Private WithEvents txtSifraDo As New TugaSifra("Komint", 6, lblImeSifra, Nothing)
    Dim chSite As New OpstCheckBox
    Dim lblch As New Label
    Dim chDatVnes As New OpstCheckBox
    Dim lblBrand As New Label
    Dim lblImeBrand As New Label
    Private WithEvents txtBrandOd As New TugaSifra("DrgPodel", 6, lblImeBrand, Nothing)
    Dim lblGr As New Label
    Dim lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Dim lblPodg As New Label
    Dim lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Dim lblPod1 As New Label
    Dim lblImePod1 As New Label
    Private WithEvents txtPod1 As New TugaSifra("KDrugo1", 4, lblImePod1, Nothing, True)
    Dim lblPod2 As New Label
    Dim lblImePod2 As New Label
    Private WithEvents txtPod2 As New TugaSifra("KDrugo2", 4, lblImePod2, Nothing, True)
    Dim lblPod3 As New Label
    Dim lblImePod3 As New Label
    Private WithEvents txtPod3 As New TugaSifra("KDrugo3", 4, lblImePod3, Nothing, True)
    Dim lblPod4 As New Label
    Dim lblImePod4 As New Label
    Private WithEvents txtPod4 As New TugaSifra("KDrugo4", 4, lblImePod4, Nothing, True)
    Dim lblPod5 As New Label
    Dim lblImePod5 As New Label
    Private WithEvents txtPod5 As New TugaSifra("KDrugo5", 4, lblImePod5, Nothing, True)
    Dim lblImeDr1 As New Label
    Dim lblImeDr2 As New Label
    Dim lblImeDr3 As New Label
    Dim lblImeDr4 As New Label
    Dim lblImeDr5 As New Label
    Dim lblDr1 As New Label
    Dim lblDr2 As New Label
    Dim lblDr3 As New Label
    Dim lblDr4 As New Label
    Dim lblDr5 As New Label
    Private WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)

    Dim lblSifNar As New Label
    Dim lblImeNar As New Label
    Private WithEvents txtSifNar As New TugaSifra("TipNarac", 3, lblImeNar, GreskaProv, True)
    Dim lblTipKup As New Label
    Dim lblImeKup As New Label
    Private WithEvents txtTipKup As New TugaSifra("Gtipkup", 11, lblImeKup, True, Nothing)
    Dim lblSifraTip As New Label
    Dim lblImeSifraTip As New Label
    Private WithEvents txtSifraTip As New TugaSifra("TipKomint", 3, lblImeSifraTip, True, Nothing)

    Dim lblRazbij As New Label
    Dim chRazbij As New OpstCheckBox

    Dim grboxArtikl As New GroupBox
    Dim grboxOrgEd As New GroupBox
    Dim grboxGrad As New GroupBox
    Dim grboxPodKom As New GroupBox
    Dim grboxPodArt As New GroupBox

    Dim lblPatnik As New Label
    Dim lblImePat As New Label
    Private WithEvents txtPat As New TugaSifra("Patnici", 4, lblImePat, Nothing, True)
    Dim lblGrPat As New Label
    Dim lblImeGrPat As New Label
    Private WithEvents txtGrPat As New TugaSifra("GrPat", 6, lblImeGrPat, True, Nothing)
    Dim lblPrethOd As New Label
    Dim lblPrethDo As New Label
    Private WithEvents txtPrethOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtPrethDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim lblOd As New Label
    Dim lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox

    ''' <summary>
    ''' Passes an empty first argument and the menu option to PodgOpst, then builds the designer
    ''' controls before any of the overrides below lay out the fields.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        InitializeComponent()

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        ' Fixed report title returned to the base form; the caret is part of the stored text.
        Return "PREGLED NA ISPORA^ANO"
    End Function

    Protected Overrides Sub NacrtajEkran()

        ' Setting ContainerControl lets the ErrorProvider place its icons on this form, so it must
        ' happen before any field using GreskaProv is validated.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovGroup(grboxOrgEd)

        ' Captions are mask keys; some go through AltIm.NajdiOpcImeMaska so that an alternative
        ' name configured for the option can replace the default caption.
        DodPoleOpis("m-SifNar", 3, lblSifNar, txtSifNar, lblImeNar, 10)
        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-gr_pat"), 5, lblGrPat, txtGrPat, lblImeGrPat, 10)
        DodPole("m-datprethoddo", 8, lblPrethOd, txtPrethOd)
        ' DodPoleDesnoTxt puts the "to" box on the same row to the right of the "from" box and
        ' reuses lblPrethOd, so each date range takes one line with one caption.
        DodPoleDesnoTxt(1, 8, lblPrethOd, txtPrethDo)
        DodPole("datum", 8, lblOd, txtOd)
        DodPoleDesnoTxt(1, 8, lblOd, txtDo)

        ' Closes the left group at width 390 before drawing moves to the right panel.
        ZavrsiGroup(390)
        NovContainer(pnlDesen)

        ' The tab control is anchored to the top at 500; the single tab "prazen" holds the
        ' customer subdivision group.
        NovTabCelAnchorGore(MojTabCel, 500)
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)


        NovGroup(grboxPodKom, MojTabOsnoven, "prazen")

        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
        ZavrsiGroup(390)

        ' Finishes the container sequence opened by the NovContainer calls above.
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifNar
        ' The start date defaults to DatVre.PrvDatumGod applied to the current time, while the end
        ' date keeps whatever its control starts with.
        txtOd.Value = DatVre.PrvDatumGod(Now())
        ' Moves the name label of the "from" customer field to the same left edge as lblSifra.
        lblImeSifraOd.Left = lblSifra.Left

        UnvFunkcii.PostaviDefSifBrand(txtBrandOd)
        ' Screen output is preselected, so the user only picks another output on purpose.
        btnEkran.Checked = True
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtSifNar
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' Requests the base height enlarged by ZgolemenaVisina with argument 2.
        Return ZgolemenaVisina(2)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim Tocno As Boolean = True
        Dim DatDo, DatOd, PomString, NizaOrgEd, OpisGrOrg As String
        Dim OrgEd As String = ""
        NizaOrgEd = ""
        OpisGrOrg = ""
        Dim DaliSite As String
        Dim SiteDaNe As DaNe = DaNe.Da
        PomString = ""
        DaliSite = "D"
        Dim GrOrg As BazaGrOrg
        Dim Greska As Greski

        ' A single org unit takes precedence; the org group is consulted only when the org unit is
        ' blank, and then its member list comes from BazaGrOrg.
        If txtOrgEd.Text.Trim() <> "" Then
            OrgEd = txtOrgEd.Text.Trim()
            NizaOrgEd = ""
        ElseIf Not (txtGOrgEd.Text.Trim() = "") And txtOrgEd.Text.Trim() = "" Then
            GrOrg = New BazaGrOrg
            With GrOrg
                ' Podigni is compared with Tocno, which is True, so DajNizaOrgEd is read only when
                ' the existing group loads successfully; otherwise NizaOrgEd stays "".
                If .Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, Greska) = Tocno Then
                    NizaOrgEd = .DajNizaOrgEd
                End If
            End With
            ' The description joins the group code and the caption label's text with one space,
            ' e.g. code "01" and caption "Org" give "01 Org".
            OpisGrOrg = txtGOrgEd.Text.Trim() & " " & lblGOrgEd.Text.Trim()
            OrgEd = ""
        End If

        ' With chSite checked both date strings are empty; otherwise Konv.ObjVoStr converts each
        ' date box's Value.
        If Not chSite.Checked Then
            DatOd = Konv.ObjVoStr(txtOd.Value)
            DatDo = Konv.ObjVoStr(txtDo.Value)
        Else
            DatOd = ""
            DatDo = ""
        End If

        ' Passes KadeIzv and the raw Text of the order type, both date boxes, org group, patnik,
        ' patnik group and location fields, in that order, to IzvKomerc.IsporPoNar.
        IzvKomerc.IsporPoNar(KadeIzv, txtSifNar.Text, txtOd.Text, txtDo.Text, txtGOrgEd.Text, txtPat.Text, txtGrPat.Text, txtLok.Text)
    End Sub

End Class
