' Collects the filters for a sales report and passes them to IzvKomerc.PosetiProdazbaPoPat.
' NacrtajEkran builds the layout through the inherited helpers. DrugoLoad then sizes and fills the
' check lists, sets the start date and renames the inputs. IzvrsiPrikaz reads every field when the
' report runs. The org unit and the Pat filter can each be given either as a typed value or as a
' checked list, and the Validated handlers clear the other input so the screen matches the
' precedence IzvrsiPrikaz applies.
Partial Public Class PodgPosProdPoPat
    Inherits PodgOpst

    Public Sub New(ByVal AktMoznost As String)
        ' The empty string and True go to the PodgOpst constructor unchanged; what they control is
        ' defined there.
        MyBase.New("", AktMoznost, True)

        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
    End Function
    Protected Overrides Function ImeInterno() As String
        ' The result differs for each value of modPrv.ImeNaUserot; for example, a value "U1" gives
        ' "U1PosProdPoPat".
        Return modPrv.ImeNaUserot & "PosProdPoPat"
    End Function

    ''' <summary>
    ''' The calls run in layout order. Fields added between a NovBezGroup and its ZavrsiNovBezGroup,
    ''' or after NovGroup and before ZavrsiGroup, land in that block. The left side gets four tabs
    ''' under MojTabCel, and pnlDesen gets the right-hand filters.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)

        NovTabCelFixSir(MojTabCel, 407, 421, 0)
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)
        NovGroup(grboxSelect, MojTabOsnoven, "prazen")

        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

        DodPole("m-datdok", 8, lblOd, txtOd)
        ' txtDo is placed to the right on the row of lblOd, so one label covers the whole date
        ' range.
        DodPoleDesnoTxt(1, 8, lblOd, txtDo)

        ZavrsiGroup(390)
        NovBezGroup()

        DodPoleMe(AltIm.NajdiOpcImeMaska("p-komerc"), 16, lblPat, lstPat)
        NadoluTekMe(2.5)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat, 10)

        ZavrsiNovBezGroup()

        NovTabEden("p-pod_kom", MojTabPodelba, MojTabCel)
        NovContainer(MojTabPodelba)
        NovBezGroup()

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba6"), 4, lblPod6, txtPod6, lblImePod6, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba7"), 4, lblPod7, txtPod7, lblImePod7, 10)
        ZavrsiNovBezGroup()

        NovTabEden("p-pod_art", MojTabPodArt, MojTabCel)
        NovContainer(MojTabPodArt)
        NovBezGroup()
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art6"), 4, lblDr6, txtDrugo6, lblImeDr6, 15)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-pod_art7"), 4, lblDr7, txtDrugo7, lblImeDr7, 15)

        ZavrsiNovBezGroup()

        NovTabEden("p-dr_filtri", MojTabVtor, MojTabCel)
        NovContainer(MojTabVtor)
        NovBezGroup()

        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
        NadoluTekMe(0.5)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
        DodPoleMe("Lokacija", 10, lblLok, txtLok)

        ' The code-type field gets the "prazen" caption, unlike its neighbours, which are
        ' captioned through AltIm.NajdiOpcImeMaska.
        DodPoleOpisMe("prazen", 4, lblSifraTip, txtSifraTip, lblImeSifraTip, 10)

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)

        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleMe("p-OE", 10, lblLstOE, lstOrgEd)
        NadoluTekMe(2)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)

        DodPoleMe("m-region", 12, lblReg, lstReg)
        NadoluTekMe(2.5)

        DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)
        NadoluTekMe(2.5)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komint_kto"), 6, lblKom, txtKom, lblImeKom, 10)

        DodPoleMe("meni-komint", 6, lblSifra, txtSifraOd)
        DodPoleMeDesnoTxt(1, 6, lblSifra, txtSifraDo)
        ' lblImeSifraOd is passed as both the label and the field. DrugoLoad later aligns its Left
        ' with lblSifra.
        DodPoleMe("prazen", 30, lblImeSifraOd, lblImeSifraOd)

        ZavrsiNovBezGroup()

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()

        ' Focus starts on the single org unit box. Only the start date gets a default, from
        ' DatVre.PrvDatumGod(Now); txtDo is left as it is.
        Me.ActiveControl = txtOrgEd
        lstOrgEd.Height = 60 : lstOrgEd.Width = 200
        lstOrgEd.PopolniLista("OrgEd")
        txtOd.Value = DatVre.PrvDatumGod(Now)

        lstGradovi.Height = 100 : lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")

        lstPat.Height = 100 : lstPat.Width = 200
        lstPat.PopolniLista("Patnici")
        lblImeSifraOd.Left = lblSifra.Left
        lstReg.Height = 100 : lstReg.Width = 200
        lstReg.PopolniLista("Gregion")

        ' These two groups are moved up by 39 and 46 pixels, and their captions are uppercased.
        grboxDokument.Top -= 39
        grboxNar.Top -= 46

        grboxDokument.Text = UCase(grboxDokument.Text)
        grboxNar.Text = UCase(grboxNar.Text)

        ' Renaming runs last, after all four lists have been filled.
        IminjataPostavi()
    End Sub

    Private Sub IminjataPostavi()
        ' Only the Name property changes; the field references used in this class stay the same.
        ' Text boxes get a "t" prefix, the date pickers "dt" and lstPat "chk".
        txtOrgEd.Name = "tOrgEd" : txtGOrgEd.Name = "tGOrgEd"
        txtArtOd.Name = "tArtOd" : txtArtDo.Name = "tArtDo"
        txtPodg.Name = "tPodg" : txtGr.Name = "tGr"
        txtKom.Name = "tKom" : txtLok.Name = "tLok"
        txtBrandOd.Name = "tBrandOd" : txtTipKup.Name = "tTipKup"
        txtSifraTip.Name = "tSifraTip" : txtSifraOd.Name = "tSifraOd"
        txtSifraDo.Name = "tSifraDo" : txtPod1.Name = "tPod1"
        txtPod2.Name = "tPod2" : txtPod3.Name = "tPod3"
        txtPod4.Name = "tPod4" : txtPod5.Name = "tPod5"
        txtPod6.Name = "tPod6" : txtPod7.Name = "tPod7"

        txtDrugo1.Name = "tDrugo1" : txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3" : txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5" : txtDrugo6.Name = "tDrugo6"
        txtDrugo7.Name = "tDrugo7"

        txtOd.Name = "dtOd" : txtDo.Name = "dtDo"

        txtPat.Name = "tPat" : lstPat.Name = "chkPat"
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' The form height comes from ZgolemenaVisina with a factor of 2.9.
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub NaknPoPotv()
        ' After confirmation, focus goes back to the single org unit box, as on load.
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        Dim Podg As Boolean = True
        Dim OdDatum As String = System.Convert.ToString(txtOd.Value)
        Dim DoDatum As String = System.Convert.ToString(txtDo.Value)
        Dim ListaGradovi As String = Me.lstGradovi.DajCekiraniPoNovo

        Dim NiziUseri As String
        Dim ListaOE As String = ""
        Dim OrgEd As String

        Dim ListaReg As String = Me.lstReg.DajCekiraniPoNovo
        Dim NiziOE As BazaGrOrg
        Dim Greska As Greski

        ' Precedence: a typed org unit wins and sends an empty NiziUseri; otherwise the org unit
        ' group is expanded; otherwise the checked units in lstOrgEd are used. For example, typing
        ' "05" gives OrgEd "05" and NiziUseri "", whatever the list holds.
        If txtOrgEd.Text <> "" Then
            OrgEd = txtOrgEd.Text
            NiziUseri = ""
        ElseIf txtGOrgEd.Text <> "" And txtOrgEd.Text = "" Then
            NiziOE = New BazaGrOrg
            With NiziOE
                ' NiziUseri is set only when Podigni returns True. On False it is never assigned
                ' and reaches the report call as Nothing, while OrgEd is still "".
                If .Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, Greska) = True Then
                    NiziUseri = .DajNizaOrgEd
                End If
            End With
            OrgEd = ""
        Else
            OrgEd = "" : NiziUseri = lstOrgEd.DajCekiraniPoNovo
        End If

        ' Despite its name, ListaOE carries the Pat filter. Text in txtPat takes priority over the
        ' checked entries of lstPat.
        If txtPat.Text <> "" Then
            ListaOE = txtPat.Text
        Else : ListaOE = lstPat.DajCekiraniPoNovo
        End If

        ' Arguments are matched by position, so their order must follow the PosetiProdazbaPoPat
        ' signature. Only txtLok is trimmed; every other text goes through as typed.
        IzvKomerc.PosetiProdazbaPoPat(KadeIzv, OrgEd, NiziUseri, OdDatum, DoDatum, txtArtOd.Text, txtArtDo.Text, _
        txtSifraOd.Text, txtSifraDo.Text, txtKom.Text, txtGr.Text, txtPodg.Text, txtLok.Text.Trim, txtBrandOd.Text, _
         txtPod1.Text, txtPod2.Text, txtPod3.Text, txtPod4.Text, txtPod5.Text, txtPod6.Text, txtPod7.Text, txtTipKup.Text, _
         ListaGradovi, ListaReg, ListaOE, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, txtDrugo6.Text, txtDrugo7.Text)
    End Sub

    ''' <summary>
    ''' The typed org unit excludes the other two inputs: it clears the list checks and the group
    ''' box, but only when it is non-empty.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text <> "" Then
            lstOrgEd.Decekiraj()
            txtGOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' The mirror of the handler above: a non-empty group clears the list checks and the single org
    ''' unit.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text <> "" Then
            lstOrgEd.Decekiraj()
            txtOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' The list clears both text boxes only if something is checked, so an empty list leaves typed
    ''' values in place.
    ''' </summary>
    Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
        If lstOrgEd.DaliECekirano = True Then
            txtOrgEd.Text = "" : txtGOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' The same exclusion for the Pat filter: a typed value unchecks lstPat, and checking lstPat
    ''' clears txtPat.
    ''' </summary>
    Private Sub txtPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPat.Validated
        If txtPat.Text <> "" Then
            lstPat.Decekiraj()
        End If
    End Sub

    Private Sub lstPat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPat.Validated
        If lstPat.DaliECekirano = True Then
            txtPat.Text = ""
        End If
    End Sub

End Class
