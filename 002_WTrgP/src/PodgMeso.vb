' Builds one parameter form for three production reports and runs the one chosen by the code
' stored in sKojIzv: "RAN", "KON" or "KART". NacrtajEkran reads that code to decide which fields
' to lay out, and DrugoLoad fills in defaults and hides fields that only some options use. The
' Validated handlers keep the organisational-unit fields from being used together. IzvrsiPrikaz
' converts the checkboxes to DaNe flags and passes the field texts to the matching IzvProizvodstvo
' method. KojIzv needs its value before the screen is drawn, or the layout will not match the
' report that runs.
Partial Public Class PodgMeso
    Inherits PodgOpst
    ''' <summary>
    ''' Report kind code read by the layout, title, internal name, focus and dispatch code;
    ''' IzvrsiPrikaz sends any value other than "RAN" or "KON" down the card report path.
    ''' </summary>
    Private sKojIzv As String

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Picks the report title from the code; "RAN", "KON" and "KART" each get their own fixed
    ''' title.
    ''' </summary>
    Protected Overrides Function ImeIzvestaj() As String
        If sKojIzv = "RAN" Then
            ImeIzvestaj = "RANDEMAN"
        ElseIf sKojIzv = "KON" Then
            ImeIzvestaj = "KONTROLEN IZVE[TAJ"
        ElseIf sKojIzv = "KART" Then
            ImeIzvestaj = "KOLI^INSKA KARTICA NA ARTIKAL"
        End If
    End Function

    ''' <summary>
    ''' The name joins the user name, the report code and a fixed suffix, so each user gets one name
    ''' per report kind; for "KON" the result ends in "KONMeso".
    ''' </summary>
    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & sKojIzv & "Meso"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-zal_po_oe", 750, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01F)
        ' "KON" gets district and organisational unit fields, while the other kinds get plant and
        ' partner fields, and only "RAN" adds the buyer field.
        If sKojIzv <> "KON" Then
            DodPoleOpisMe("p-pogon", 6, lblOrgEd, txtGOrgEd, lblImeGOrgEd, 10)
            DodPoleOpisMe(NajdiOpcImeMaska("p-komint_dob"), 6, lblKom, txtKom, lblImeKom, 10)
            If sKojIzv = "RAN" Then
                DodPoleOpisMe("m-kupuvac", 6, lblKup, txtKup, lblImeKup, 10)
            End If
        Else
            DodPoleOpisMe("p-gr_orged", 6, lblDist, txtDist, lblImeDist, 10)
            DodPoleOpisMe("p-OE", 6, lblOrgEd1, txtOrgEd, lblImeOrgEd, 10)
        End If
        ' The card report adds the organisational unit here because the non-"KON" branch above
        ' does not lay it out.
        If sKojIzv = "KART" Then
            DodPoleOpisMe("p-OE", 6, lblOrgEd1, txtOrgEd, lblImeOrgEd, 10)
            DodPoleOpisMe("p-art", 10, lblArtOd, txtArtOd, lblImeArtOd, 10)
            DodPoleOpisMe("p-TD", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)
        End If
        DodPoleMe("datum", 8, lblOd, txtOd)
        ' Places the end date to the right of the start date on the same row, sharing the start
        ' date's label.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblch, chSite)

        ' These fields are laid out for every matching kind, but DrugoLoad hides the buyer and
        ' split fields until chPrikProd is checked.
        If sKojIzv = "RAN" Then
            DodPoleMe("prazen", 15, lblPrikProd, chPrikProd)
            DodPoleMe("p-podelba", 2, lblPodelba, txtPodelba)
            DodPoleOpisMe("p-podgr", 6, lblPodgrupa, txtPodgrupa, lblImePodg, 10)
        ElseIf sKojIzv = "KART" Then
            DodPoleMe("prazen", 15, lblPrikCena, chPrikCena)
            DodPoleMe("prazen", 15, lblDanok, chDanok)
        End If
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    ''' <summary>
    ''' Focus goes to the first field the current layout shows: the plant field, or the district
    ''' field for "KON".
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        If sKojIzv <> "KON" Then
            ActiveControl = txtGOrgEd
        Else
            ActiveControl = txtDist
        End If
        chSite.Text = resTek.GetStrRob("p-check")
        txtOd.Value = PrvDatumGod(Now())
        txtGOrgEd.Text = "MESOBR"
        txtDist.Text = "DISTM"
        chPrikProd.Text = resTek.GetStrRob("p-prik_prod")

        chDanok.Text = resTek.GetStrRob("mp-So_danok")
        chPrikCena.Text = resTek.GetStrRob("p-prik_cena")
        ' Tax stays checked and hidden until chPrikCena is checked, so the card report gets dn1 =
        ' Da unless the user shows prices and unticks it.
        chDanok.Checked = True
        chDanok.Visible = False
        lblKup.Visible = False
        txtKup.Visible = False
        lblImeKup.Visible = False
        lblPodelba.Visible = False
        txtPodelba.Visible = False
        txtPodgrupa.Visible = True
        IminjataPostavi()
    End Sub

    Private Sub IminjataPostavi()
        txtGOrgEd.Name = "tgOrgEd" : txtDist.Name = "tDist"
        txtOrgEd.Name = "tOrgEd" : txtArtOd.Name = "tArt" : txtTipDok.Name = "tTipDok" : txtKom.Name = "tKom"
        chPrikProd.Name = "cPrikProd" : txtKup.Name = "tKup"
        chDanok.Name = "cDanok" : chPrikCena.Name = "cPrikCena"
    End Sub

    ''' <summary>
    ''' After confirmation, focus goes back to the same first field that DrugoLoad chose.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        If sKojIzv <> "KON" Then
            ActiveControl = txtGOrgEd
        Else
            ActiveControl = txtDist
        End If
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9F)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim vo As Boolean = True
        Dim du, od As String
        du = "" : od = ""
        Dim dn1, dn2 As DaNe
        dn1 = DaNe.Da : dn2 = DaNe.Da
        Dim prikPr As DaNe = DaNe.Da
        Dim prikCen As DaNe = DaNe.Ne
        ' With chSite checked, both dates stay "", and that empty pair is what the report methods
        ' receive in place of a date range.
        If Not chSite.Checked Then
            du = Convert.ToString(txtOd.Value)
            od = Convert.ToString(txtDo.Value)
        End If
        If Not chPrikProd.Checked Then prikPr = DaNe.Ne
        If Not chDanok.Checked Then dn1 = DaNe.Ne
        If chPrikCena.Checked = vo Then
            prikCen = DaNe.Da
        End If
        ' Only the fields that fit each report are passed; for example, "KON" sends the district
        ' and organisational unit but ignores the partner and article.
        If sKojIzv = "RAN" Then
            IzvProizvodstvo.RandemanMeso(KadeIzv, txtGOrgEd.Text, du, od, txtKom.Text, prikPr, txtKup.Text, txtPodelba.Text, txtPodgrupa.Text)
        ElseIf sKojIzv = "KON" Then
            IzvProizvodstvo.KontrMeso(KadeIzv, txtDist.Text, du, od, txtOrgEd.Text)
        Else
            IzvProizvodstvo.KartArtMeso(KadeIzv, txtOrgEd.Text, txtGOrgEd.Text, du, od, txtArtOd.Text, txtTipDok.Text, txtKom.Text, prikCen, dn1)
        End If
    End Sub

    ''' <summary>
    ''' Changing either date clears "all", so a date the user picked is not ignored.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.Checked = False
    End Sub

    ''' <summary>
    ''' Filling in an organisational unit clears the plant, and for "KON" the district too, so only
    ''' one scope reaches the report.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text <> "" Then
            txtGOrgEd.Text = ""
        End If
        If sKojIzv = "KON" Then
            If txtOrgEd.Text <> "" Then
                txtDist.Text = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Filling in a plant clears the organisational unit, the reverse of txtOrgEd_Validated.
    ''' </summary>
    Private Sub txtgOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Filling in a district clears the organisational unit, for the same one-scope rule.
    ''' </summary>
    Private Sub txtDist_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDist.Validated
        If txtDist.Text <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Showing products swaps the subgroup fields for the buyer and split fields.
    ''' </summary>
    Private Sub chPrikProd_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPrikProd.CheckedChanged
        Dim vo As Boolean = True
        If chPrikProd.Checked = vo Then
            lblKup.Visible = True
            txtKup.Visible = True
            lblImeKup.Visible = True
            lblPodelba.Visible = True
            txtPodelba.Visible = True
            txtPodgrupa.Visible = False
            lblPodgrupa.Visible = False
            lblImePodg.Visible = False
        Else
            ' Buyer and split texts are cleared when hidden, so RandemanMeso receives "" for them,
            ' not stale values.
            lblKup.Visible = False
            txtKup.Text = ""
            txtKup.Visible = False
            lblImeKup.Visible = False
            lblPodelba.Visible = False
            txtPodelba.Visible = False
            txtPodelba.Text = ""
            txtPodgrupa.Visible = True
            lblPodgrupa.Visible = True
            lblImePodg.Visible = True
        End If
    End Sub

    Private Sub chPrikCena_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPrikCena.CheckedChanged
        ' The tax option only matters when prices are shown, so its visibility follows chPrikCena.
        chDanok.Visible = chPrikCena.Checked
    End Sub

    Public Property KojIzv() As String
        Get
            KojIzv = sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    Protected Overloads Overrides Function DefMeniLevo() As String()
        DefMeniLevo = New String() {"", "a-vlezporand", "a-rand-meso", "a-kontr-meso", "a-kartart_altkol", _
                                    "a-nar-skrM", _
                                    "h-F8p", "h-F11", "h-F12"}
    End Function

End Class
