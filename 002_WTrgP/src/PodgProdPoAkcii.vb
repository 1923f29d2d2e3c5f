''' <summary>
''' Builds a filter form for a report, then sends the entered filters to one of two `IzvMater`
''' reports, chosen by the mode string in `KojIzv`. The mode decides which fields are placed, where
''' focus starts and which report runs. The layout reads the mode, so it must be set before the
''' screen is drawn. An unset mode compares equal to an empty string. It therefore gets the same
''' layout and report as any value other than "PROD", "DET" or "KONT".
''' </summary>
Public Class PodgProdPoAkcii
    Inherits WTrgP.PodgOpst

    ''' <summary>
    ''' Mode string: "KONT" hides the package field and adds a document-code field, "DET" and "KONT"
    ''' pick the detail report, and "PROD" sets the `InfoNePot` flag on the summary report.
    ''' </summary>
    Dim sKojIzv As String

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-anal_fin_dok", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.1)
        ' In "KONT" mode `txtPaket` is never placed, which is why `DrugoLoad` and `NaknPoPotv`
        ' focus `txtArtOd` instead.
        If sKojIzv <> "KONT" Then
            DodPoleOpisMe("p-paket", 8, lblPak, txtPaket, lblImePak, 10)
        End If
        DodPoleOpisMe("p-art", 8, lblArt, txtArtOd, lblImeArt, 10)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("m-patnik"), 6, lblPatnik, txtPat, lblImePat, 10)
        ' The per-partner checkbox appears only for summary modes; the detail call never receives
        ' `InfoSlPoPat`.
        If sKojIzv <> "DET" AndAlso sKojIzv <> "KONT" Then
            DodPoleMe("prazen", 18, lblPoPat, chPoPat)
        End If
        If sKojIzv = "KONT" Then
            DodPoleOpisMe("m-SifDok", 6, lblSifraDok, txtSifraDok, lblImeDok, 10)
        End If
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        ' `chSite` sits after the date pair; checking it drops both dates from the report call.
        DodPoleMe("prazen", 9, lblch, chSite)
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        If sKojIzv <> "KONT" Then
            Me.ActiveControl = txtPaket
        Else
            Me.ActiveControl = txtArtOd
        End If
        txtOd.Value = DatVre.PrvDatumGod(Now)
        chPoPat.Text = resTek.GetStrRob("p-grp_popatnik")
        chSite.Text = resTek.GetStrRob("p-check")
    End Sub

    Protected Overrides Sub NaknPoPotv()
        If sKojIzv <> "KONT" Then
            Me.ActiveControl = txtPaket
        Else
            Me.ActiveControl = txtArtOd
        End If
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.8)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim OdOp, DoOp As String
        Dim InfoSlPoPat As DaNe = DaNe.Da
        Dim InfoNePot As DaNe = DaNe.Ne
        Dim InfoKontr As DaNe = DaNe.Ne
        ' When `chSite` is checked, `OdOp` and `DoOp` stay `Nothing`, so the report gets no date
        ' bounds even if `txtOd` still shows a date.
        If chSite.Checked = False Then
            OdOp = Convert.ToString(txtOd.Value)
            DoOp = Convert.ToString(txtDo.Value)
        End If
        If chPoPat.Checked = False Then
            InfoSlPoPat = DaNe.Ne
        End If
        If sKojIzv = "PROD" Then
            InfoNePot = DaNe.Da
        End If
        If sKojIzv = "KONT" Then
            InfoKontr = DaNe.Da
        End If
        ' With "DET", `InfoKontr` stays `Ne`; with "KONT", it becomes `Da` and `txtSifraDok` is
        ' passed too. Every other mode goes to the summary report.
        If sKojIzv = "DET" Or sKojIzv = "KONT" Then
            IzvMater.DetPreglAkcii(KadeIzv, txtOrgEd.Text, txtGOrgEd.Text, _
                OdOp, DoOp, txtPat.Text, txtArtOd.Text, txtPaket.Text, InfoKontr, txtSifraDok.Text)
        Else
            IzvMater.ZbPreglAkciiPoArt(KadeIzv, txtOrgEd.Text, txtGOrgEd.Text, _
                OdOp, DoOp, _
                txtPat.Text, InfoSlPoPat, txtArtOd.Text, txtPaket.Text, InfoNePot)
        End If
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        ' A single org unit and a group of org units are mutually exclusive: filling one clears
        ' the other after validation.
        If txtOrgEd.Text.Trim <> "" Then txtGOrgEd.Text = ""
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then txtOrgEd.Text = ""
    End Sub

    Private Sub txtOd_ValueChanged(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        ' Editing either date clears `chSite`, so the typed range is what gets used.
        chSite.Checked = False
    End Sub

    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    ''' <summary>
    ''' Fixed list of menu keys shown on the left.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {" ",
            "a-komercusltip",
            "a-komercuslkup",
            " ",
            "a-opst_usl_kom",
            "a-preg_kol_rab",
            " ",
            "a-katasortlista",
            " ",
            "a-vnes_akciipromo",
            "a-pregl_akcii",
            "a-zbpoart_akcii",
            "a-preglprod_akcii",
            "a-detpregl_akcii",
            "a-kontr_akcii",
            "h-F8p",
            "h-F11",
            "h-F12"
        }
    End Function
End Class
