' A parameter form for the comparison-of-counts report: it lays out filter fields, gathers the
' user's choices and hands them to IzvPopis in IzvrsiPrikaz. The KojIzv string picks the layout
' and the report call. Exactly "SPORa" shows only the count date and calls SporPopisiA. Any other
' value adds unit, unit-group, date-range, article and partner filters plus a checklist of counts,
' and calls SporPopisi. The unit and group validation handlers keep those two fields mutually
' exclusive and store the resolved unit filter in KoiGOE. DajPopisi then uses KoiGOE to fill the
' checklist when chKusVis is ticked.
Partial Public Class PodgSporPopisi

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region "Dogovor"

    ''' <summary>
    ''' Unit filter passed to sp_VratiPopisi. It is either the text of txtOrgEd or the unit list
    ''' BazaGrOrg returns for the group in txtGOrgEd, and DajKoiOE refreshes it after either field
    ''' validates.
    ''' </summary>
    Dim KoiGOE As String = ""

    Dim sKojIzv As String = ""
    ''' <summary>
    ''' The comparison is case-sensitive, so only exactly "SPORa" selects the short layout; the
    ''' default empty string gives the full one. NacrtajEkran reads the value, so a change after the
    ''' screen is drawn does not alter the layout, though DrugoLoad, NaknPoPotv and IzvrsiPrikaz
    ''' still read it.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    Protected Overrides Function ImeIzvestaj() As String
        Return "SPOREDBA NA POPISI"
    End Function

    Protected Overrides Function ImeInterno() As String
        Return modPrv.ImeNaUserot & "SporPopisi"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-anal_mat_dok", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.01F)

        ' In the short layout only txtOd is placed; none of the unit, range, checklist or article
        ' fields are added.
        If sKojIzv <> "SPORa" Then
            DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

            DodPoleMe("m-datpopis", 8, lblOd, txtOd)
            ' txtDo sits to the right of txtOd under the same label, making the from–to pair.
            DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

            DodPoleMe("prazen", 9, lblch, chSite)
            NadoluTekMe(0.5F)
            DodPoleMe("prazen", 18, lblKusVis, chKusVis)

            DodPoleMe("p-popisi", 16, lblPopisi, lstPopisi)
        Else
            DodPoleMe("m-datpopis", 8, lblOd, txtOd)
        End If
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)

        If sKojIzv <> "SPORa" Then

            NovGroup(grboxArtikli, pnlDesen, "meni-art")
            DodPoleOpis("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
            DodPoleOpis("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)

            DodPoleOpis("Grupa", 6, lblGr, txtGr, lblImeGr, 10)

            DodPoleOpis(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)

            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
            NadoluTekMe(0.01F)
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-komint_dob"), 6, lblKom, txtKom, lblImeKom, 10)

            ZavrsiGroup(400)
        End If

        DefContainer()
    End Sub

    ''' <summary>
    ''' Holds the unit the user is limited to, taken from Zemi.OgraniciSamoNaOrgedIzv; it stays
    ''' empty when no limit applies.
    ''' </summary>
    Dim bFixOe As String = ""

    Protected Overrides Sub DrugoLoad()
        ' With a unit limit the unit field becomes read-only in PopolniOrg, so focus goes to the
        ' date instead.
        If Zemi.OgraniciSamoNaOrgedIzv.Trim <> "" Then
            ActiveControl = txtOd
        Else
            If sKojIzv <> "SPORa" Then
                ActiveControl = txtOrgEd
            Else
                ActiveControl = txtOd
            End If
        End If


        chSite.Text = resTek.GetStrRob("p-check")
        chKusVis.Text = resTek.GetStrRob("p-pregl_kusvis")

        txtOd.Value = DatVre.PrvDatumGod(Now)

        lstPopisi.Height = 150
        lstPopisi.Width = 200
        ' The checklist stays hidden until chKusVis is ticked; DajPopisi toggles its visibility.
        lstPopisi.Visible = False
        lblPopisi.Visible = False
        IminjataPostavi()

    End Sub

    Protected Overrides Sub DrugoLoadPoUserPref()
        If Zemi.OgraniciSamoNaOrgedIzv.Trim <> "" Then
            bFixOe = Zemi.OgraniciSamoNaOrgedIzv.Trim
            PopolniOrg()
        End If
    End Sub

    Private Sub PopolniOrg()
        txtOrgEd.Text = bFixOe
        ' Calling the handler directly clears the group field and sets KoiGOE to the fixed unit,
        ' just as if the user had typed it.
        txtOrgEd_Validated(Nothing, Nothing)
        txtOrgEd.ReadOnly = True
        txtGOrgEd.Text = ""
        txtGOrgEd.ReadOnly = True
    End Sub

    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtDrugo1.Name = "tDrugo1"
        txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"
        txtGr.Name = "tGr"
        txtPodg.Name = "tPodg"
        txtBrandOd.Name = "tBrand"
        txtKom.Name = "tKom"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        If Zemi.OgraniciSamoNaOrgedIzv.Trim <> "" Then
            ActiveControl = txtOd
        Else
            If sKojIzv <> "SPORa" Then
                ActiveControl = txtOrgEd
            Else
                ActiveControl = txtOd
            End If
        End If
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9F)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim BuildNo As Boolean = True

        Dim sKade As String
        Dim sDatOd, sDatDo As String
        Dim sListPopisi As String
        Dim bKusVis As DaNe

        sListPopisi = lstPopisi.DajCekiraniPoNovo

        bKusVis = DaNe.Ne

        ' When chSite is ticked the dates are not read; sDatOd and sDatDo stay Nothing and are
        ' passed that way.
        If chSite.CheckState = CheckState.Unchecked Then
            sDatOd = Convert.ToString(txtOd.Value)
            sDatDo = Convert.ToString(txtDo.Value)
        End If

        If chKusVis.Checked = BuildNo Then
            bKusVis = DaNe.Da
        End If

        Dim sOrgEd, sGrupaOrgEd As String
        Dim greska As Greski

        ' A typed unit wins over the group, and the group is resolved only when the unit is empty.
        ' If both are empty, sOrgEd and sGrupaOrgEd remain Nothing. If Podigni does not return
        ' True, sGrupaOrgEd stays Nothing.
        If txtOrgEd.Text.Trim() <> "" Then
            sOrgEd = txtOrgEd.Text.Trim()
            sGrupaOrgEd = ""
        ElseIf txtGOrgEd.Text.Trim() <> "" And txtOrgEd.Text.Trim() = "" Then
            Dim bfDokN As New BazaGrOrg

            If bfDokN.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, greska) = BuildNo Then
                sGrupaOrgEd = bfDokN.DajNizaOrgEd
            End If
            bfDokN = Nothing
            sOrgEd = ""
        End If

        If sKojIzv = "SPORa" Then
            ' The short report receives only the output target and the count date as text.
            IzvPopis.SporPopisiA(KadeIzv, txtOd.Value.ToString)
        Else
            IzvPopis.SporPopisi(KadeIzv, sOrgEd, sGrupaOrgEd, sDatOd, sDatDo, txtArtOd.Text, txtArtDo.Text, txtPodg.Text, txtGr.Text, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, txtBrandOd.Text, txtKom.Text, sListPopisi, bKusVis)
        End If
    End Sub

    ''' <summary>
    ''' Editing either date unticks chSite, so the typed range is used from then on.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    ''' <summary>
    ''' Clearing the other field keeps at most one of unit and group filled before KoiGOE is
    ''' recomputed.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
        End If
        DajKoiOE()
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
        End If
        DajKoiOE()
    End Sub

    Private Sub DajKoiOE()
        Dim BuildNo As Boolean = True
        Dim greska As Greski

        ' The group text is tested untrimmed here. A group of only spaces therefore still goes to
        ' BazaGrOrg rather than taking the unit branch.
        If txtGOrgEd.Text <> "" Then
            Dim bfDokN As New BazaGrOrg
            If bfDokN.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, greska) = BuildNo Then
                KoiGOE = bfDokN.DajNizaOrgEd
            End If
            bfDokN = Nothing
        Else
            KoiGOE = txtOrgEd.Text
        End If
    End Sub

    ''' <summary>
    ''' Both the tick change and leaving the box reload the checklist, so one click followed by
    ''' tabbing away queries twice.
    ''' </summary>
    Private Sub chKusVis_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chKusVis.CheckedChanged
        DajPopisi()
    End Sub

    Private Sub chKusVis_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles chKusVis.Validated
        DajPopisi()
    End Sub

    ''' <summary>
    ''' The query uses the dates (Nothing when chSite is ticked) and KoiGOE. The list therefore
    ''' reflects the last validated unit or group, not text still being edited.
    ''' </summary>
    Private Sub DajPopisi()
        Dim sDatOd As String
        Dim sDatDo As String

        If chSite.Checked = False Then
            sDatOd = txtOd.Value.ToString
            sDatDo = txtDo.Value.ToString
        End If

        ' The list is unbound and emptied first, so unticking chKusVis leaves it empty as well as
        ' hidden.
        lstPopisi.DataSource = Nothing
        lstPopisi.Items.Clear()

        If chKusVis.Checked = False Then
            lstPopisi.Visible = False
            lblPopisi.Visible = False
        Else
            lstPopisi.Visible = True
            lblPopisi.Visible = True

            lstPopisi.PopolLstOdProcSporPop("sp_VratiPopisi", sDatOd, KoiGOE, sDatDo)
        End If
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' Meni(11) allocates twelve entries, indices 0 to 11, and entry 0 is left empty.
        Dim Meni(11) As String

        Meni(0) = ""
        Meni(1) = "a-preg_popisi"
        Meni(2) = "a-lista_popis"
        Meni(3) = "a-art_popis"
        Meni(4) = "a-kusok_visok_popis"
        Meni(5) = "a-zaliha_popis"
        Meni(6) = "a-manjak_poceni"
        Meni(7) = "a-art_vo_popis"
        Meni(8) = "a-spor_popisi"
        Meni(9) = "h-F8p"
        Meni(10) = "h-F11"
        Meni(11) = "h-F12"
        Return Meni
    End Function

#End Region
End Class
