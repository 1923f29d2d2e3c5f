' Builds a report parameter form and turns its inputs into one call to IzvMater.NeispArtPoNar.
' NacrtajEkran lays out the controls, DrugoLoad fills in defaults, and IzvrsiPrikaz reads the
' controls when the report runs. The event handlers keep state consistent between runs. The three
' organisational unit inputs clear each other, editing a date unticks the box that suppresses its
' range, and the box for chLok is shown only while a location is entered.
Partial Public Class PodgNeispArt

    ''' <summary>
    ''' The designer controls exist only after InitializeComponent, so nothing may touch them before
    ''' it runs.
    ''' </summary>
    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return "IZVE[TAJ ZA NEISPORA^ANI ARTIKLI"
    End Function

    Protected Overrides Sub NacrtajEkran()
        ' GreskaProv is bound to the form before any fields are added.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-anal_mat_dok", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        ' Each NovGroup is closed by ZavrsiGroup and each NovBezGroup by ZavrsiNovBezGroup before
        ' the next block opens. The left panel holds the unit filters and the right panel holds
        ' the article filters.
        NovContainer(Me.pnlLev)
        NovGroup(Me.grboxOrgEd, pnlLev, "prazen")
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPole("p-OE", 15, lblLstOE, lstOrgEd)
        NadoluTekMe(2)
        ZavrsiGroup(390)

        NovBezGroup()
        DodPoleMe("mp-Datum_dok", 8, lblFaktOd, txtFaktOd)
        ' The end date reuses lblFaktOd, so both date fields share one label.
        DodPoleMeDesnoTxt(1, 8, lblFaktOd, txtFaktDo)
        DodPoleMe("prazen", 12, lblch, chSite)
        DodPoleMe("Lokacija", 10, lblLok, txtLok)
        DodPoleMe("prazen", 15, lblChLok, chLok)

        NadoluTekMe(0.1)

        DodPoleMe("prazen", 18, lblStPoOrgEd, chStPoOrgEd)
        DodPoleMe("prazen", 18, lblZbPoArt, chZbPoArt)
        ZavrsiNovBezGroup()

        NovContainer(Me.pnlDesen)
        NovGroup(Me.grboxArtikl, "p-art")

        DodPoleOpis("p-art_od", 6, lblArtOd, txtArtOd, lblImeArtOd, 15)
        DodPoleOpis("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
        DodPoleOpis("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        ' Unlike the other label keys, the subgroup key is first resolved through
        ' AltIm.NajdiOpcImeMaska.
        DodPoleOpis(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)

        ZavrsiGroup(390)
        NovBezGroup()
        DodPoleMe("p-dat_naracka", 8, lblNarOd, txtNarOd)
        DodPoleMeDesnoTxt(1, 8, lblNarOd, txtNarDo)
        DodPoleMe("prazen", 12, lblch1, chSite1)
        ZavrsiNovBezGroup()

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        lstOrgEd.PopolniLista("OrgEd")
        lstOrgEd.Height = 80
        txtFaktOd.Value = PrvDatumGod(Now)
        txtNarOd.Value = PrvDatumGod(Now)
        chSite1.Text = resTek.GetStrRob("p-check")
        chSite.Text = resTek.GetStrRob("p-check")
        chSite1.Checked = True
        chLok.Text = resTek.GetStrRob("p-kontra")
        ' chLok stays hidden until txtLok passes validation with text in it.
        chLok.Visible = False
        chStPoOrgEd.Checked = True
        chZbPoArt.Text = resTek.GetStrRob("p-zb_poart")
        chStPoOrgEd.Text = resTek.GetStrRob("p-po_orged")
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Const cTrue As Boolean = True

        Dim Datum1Tekst As String = Nothing, Datum2Tekst As String = Nothing
        Dim Datum3Tekst As String = Nothing, Datum4Tekst As String = Nothing, PostTekst As DaNe = DaNe.Ne
        Dim OrgEdTekst As String, GrOrgEdTekst As String = Nothing
        Dim StPoOrgEdTekst As DaNe = DaNe.Da, ZbPoArtTekst As DaNe = DaNe.Ne

        ' A ticked box leaves both date strings as Nothing, so that date range is not passed to
        ' the report.
        If chSite.CheckState = CheckState.Unchecked Then
            Datum1Tekst = Convert.ToString(txtFaktOd.Value)
            Datum2Tekst = Convert.ToString(txtFaktDo.Value)
        End If
        If chSite1.CheckState = CheckState.Unchecked Then
            Datum3Tekst = Convert.ToString(txtNarOd.Value)
            Datum4Tekst = Convert.ToString(txtNarDo.Value)
        End If

        Dim Greska As Greski = Nothing
        ' A single unit takes priority over a unit group, and a unit group over the ticked list.
        ' For example, txtOrgEd "5" with list items ticked gives OrgEdTekst "5" and GrOrgEdTekst
        ' "".
        If txtOrgEd.Text.Trim <> "" Then
            OrgEdTekst = txtOrgEd.Text.Trim
            GrOrgEdTekst = ""
        ElseIf txtGOrgEd.Text.Trim <> "" Then
            Dim cOrgEd As New BazaGrOrg
            ' If Podigni does not return True, GrOrgEdTekst stays Nothing while OrgEdTekst is "".
            If cOrgEd.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, Greska) = cTrue Then
                GrOrgEdTekst = cOrgEd.DajNizaOrgEd
            End If

            OrgEdTekst = ""
        Else
            OrgEdTekst = ""
            GrOrgEdTekst = lstOrgEd.DajCekiraniPoNovo
        End If

        If chLok.Checked = cTrue Then
            PostTekst = DaNe.Da
        End If
        ' StPoOrgEdTekst starts as Da and becomes Ne only when its box is unticked. The other two
        ' flags start as Ne.
        If Not chStPoOrgEd.Checked Then
            StPoOrgEdTekst = DaNe.Ne
        End If
        If chZbPoArt.Checked = cTrue Then
            ZbPoArtTekst = DaNe.Da
        End If

        ' The article, group, subgroup and location values are passed as raw, untrimmed Text.
        IzvMater.NeispArtPoNar(KadeIzv, OrgEdTekst, GrOrgEdTekst, Datum1Tekst, Datum2Tekst, Datum3Tekst, Datum4Tekst, txtArtOd.Text, txtArtDo.Text, txtGr.Text, txtPodg.Text, txtLok.Text, PostTekst, StPoOrgEdTekst, ZbPoArtTekst)
    End Sub

    ''' <summary>
    ''' Editing either invoice date re-enables that date range by unticking chSite. The order date
    ''' handlers below do the same for chSite1.
    ''' </summary>
    Private Sub txtFaktOd_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFaktOd.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtFaktDo_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFaktDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtNarOd_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNarOd.ValueChanged
        chSite1.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtNarDo_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNarDo.ValueChanged
        chSite1.CheckState = CheckState.Unchecked
    End Sub


    ''' <summary>
    ''' The three Validated handlers make the unit inputs exclusive: a non-empty entry clears the
    ''' other two.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub

    Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
        If lstOrgEd.DaliECekirano = True Then
            txtOrgEd.Text = ""
            txtGOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtLok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLok.Validated
        If txtLok.Text.Trim <> "" Then
            chLok.Visible = True
        Else
            ' Unticking chLok when the location is cleared returns PostTekst to Ne on the next
            ' run.
            chLok.Checked = False
            chLok.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' The menu keys begin with an empty entry, followed by seven keys.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        DefMeniLevo = _
            New String() {"", _
                          "a-pregorg", _
                          "a-pregart", _
                          "a-kartart", _
                          "a-pregtipdok", _
                          "a-analmatdok", _
                          "a-ispfakt", _
                          "a-kalk"}
    End Function

End Class
