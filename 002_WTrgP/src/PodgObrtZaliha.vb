''' <summary>
''' A report-filter form: the overridden PodgOpst hooks lay out the fields (NacrtajEkran), set
''' defaults and rename controls (DrugoLoad), and finally pass every filter value to
''' IzvKomerc.ObrtZaliha (IzvrsiPrikaz). Organisational units can come from a single code, a group
''' code or a checked list. The Validated handlers keep these three sources mutually exclusive, and
''' IzvrsiPrikaz applies the same precedence. The second class in the file, PodgOblast, draws an
''' empty screen and calls IzvMatic.PregOblasti.
''' </summary>
Public Class PodgObrtZaliha
    Inherits PodgOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot + "PodgObrtZaliha"
    End Function
    Protected Overrides Function ImeIzvestaj() As String

    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-toplist", 550, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)
        '------lev pnlContainer---
        NovContainer(pnlLev)
        NovGroup(grboxSelect, pnlLev, "prazen")

        ' These three fields are alternative ways to choose organisational units: one unit, a unit
        ' group, or several units ticked in lstOrgEd. Only one of them reaches the report.
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPole("p-OE", 10, lblLstOE, lstOrgEd)
        NadoluTekMe(2.5)
        DodPole("m-datdok", 8, lblOd, txtOd)
        ' The end date goes on the same row, to the right of txtOd, and shares its lblOd label.
        DodPoleDesnoTxt(1, 8, lblOd, txtDo)

        NadoluTekMe(0.5)
        DodPoleOpis("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
        DodPoleOpis("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
        ' This caption key comes from AltIm.NajdiOpcImeMaska rather than a fixed string, as do the
        ' other keys wrapped in that call.
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-komint_kto"), 6, lblKom, txtKom, lblImeKom, 10)

        ZavrsiGroup(390)
        NovContainer(pnlDesen)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleMe("Lokacija", 10, lblLok, txtLok)
        DodPoleOpisMe("zbbrand", 6, lblSifZbiren, txtSifZbiren, lblImeSifZbiren, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrand, lblImeBrand, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)
        ZavrsiNovBezGroup()
        ' This group holds seven parallel sub-article filters, passed in order as the
        ' Drugo1–Drugo7 arguments.
        NovGroup(grboxPodArt, pnlDesen, "p-pod_art")
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art6"), 4, lblDr6, txtDrugo6, lblImeDr6, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art7"), 4, lblDr7, txtDrugo7, lblImeDr7, 15)
        ZavrsiGroup(390)
        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        ' The start date defaults to PrvDatumGod(Now). The end date keeps whatever default the
        ' control has.
        txtOd.Value = PrvDatumGod(Now)
        lstOrgEd.Height = 60
        lstOrgEd.Width = 200
        ' The list is filled here, once the form exists, and its size is fixed before any units
        ' are ticked.
        lstOrgEd.PopolniLista("OrgEd")
        'promeni go imeto
        IminjataPostavi()

    End Sub
    ''' <summary>
    ''' Gives the filter controls short runtime Name values. txtBrand and txtDivizija are not
    ''' renamed and keep their Names.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtLok.Name = "tLok"
        txtOd.Name = "dtOd"
        txtDo.Name = "dtDo"
        txtDrugo1.Name = "tDrugo1"
        txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"
        txtDrugo6.Name = "tDrugo6"
        txtDrugo7.Name = "tDrugo7"
        txtSifZbiren.Name = "tSifZbiren"
        txtKom.Name = "tKom"
        txtGr.Name = "tGr"
        txtPodg.Name = "tPodg"
        txtLok.Name = "tLok"
        txtSifZbiren.Name = "tSifZbiren"
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        ' The height is derived from the base's ZgolemenaVisina with a factor of 2.9.
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    ''' <summary>
    ''' A single unit code wins and goes in OrgEd1 with OrgEd empty. Otherwise a group code is
    ''' expanded to a unit list through BazaGrOrg. Otherwise the ticked list is used. For example,
    ''' unit "12" with group "G1" sends OrgEd1="12" and OrgEd="".
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Const Da As Boolean = True

        Dim OrgEd As String = "", OrgEd1 As String = "", sOd As String = "", sDo As String = ""
        'OrgEd
        If txtOrgEd.Text.Trim <> "" Then
            OrgEd1 = txtOrgEd.Text.Trim
            OrgEd = ""
        ElseIf txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then
            Dim gr As New BazaGrOrg
            ' If Podigni does not return True, OrgEd stays "" and no group units are passed.
            If gr.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki) = Da Then
                OrgEd = gr.DajNizaOrgEd
            End If
            gr = Nothing
            OrgEd1 = ""

        Else
            OrgEd1 = ""
            OrgEd = lstOrgEd.DajCekiraniPoNovo
        End If

        ' Both dates reach the report as strings produced by Convert.ToString.
        sOd = Convert.ToString(txtOd.Value)
        sDo = Convert.ToString(txtDo.Value)

        ' Arguments are positional and must follow ObrtZaliha's parameter order. Only the partner
        ' code is trimmed here.
        IzvKomerc.ObrtZaliha(KadeIzv, OrgEd1, OrgEd, sOd, sDo, txtArtOd.Text, txtArtDo.Text, txtKom.Text.Trim, txtGr.Text, txtPodg.Text, txtLok.Text, txtBrand.Text, txtSifZbiren.Text, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, txtDrugo6.Text, txtDrugo7.Text, txtDivizija.Text)
    End Sub

    ''' <summary>
    ''' A non-blank unit code clears the group code and unticks the list.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub

    ''' <summary>
    ''' A non-blank group code clears the single unit code and unticks the list.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If


    End Sub

    Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
        Const da As Boolean = True
        ' Ticking any unit clears both code fields, so the list is not overridden in IzvrsiPrikaz.
        If lstOrgEd.DaliECekirano = da Then
            txtOrgEd.Text = ""
            txtGOrgEd.Text = ""
        End If
    End Sub
End Class

Partial Public Class PodgOblast
    Inherits PodgOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub


    Protected Overrides Function ImeIzvestaj() As String

    End Function

    ''' <summary>
    ''' This screen has no filter fields: it opens and closes an empty group.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-art", 550, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Mala)
        '------lev pnlContainer---
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        ZavrsiNovBezGroup()
        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        ' btnEkran starts out checked when the form loads.
        btnEkran.Checked = True
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' The form uses a fixed height of 400 instead of a computed one.
        Return 400
    End Function

    Protected Overrides Sub NaknPoPotv()
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        IzvMatic.PregOblasti(KadeIzv)
    End Sub
End Class
