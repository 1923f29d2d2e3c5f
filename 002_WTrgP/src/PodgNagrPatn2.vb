''' <summary>
''' Collects parameters for a commission report in two modes chosen by the KojIzv property. In "ET"
''' mode, NacrtajEkran adds the TI field, the document-type list and the day and percent fields.
''' DrugoLoad then forces on-screen output, and IzvrsiPrikaz calls IzvFin.NagrPatnET. In any other
''' mode, it adds group, OE and city filters and a grid of codes on the right panel. IzvrsiPrikaz
''' turns that grid into a quoted list through PolniKom before calling IzvFin.NagrPatn2. KojIzv is
''' read in NacrtajEkran, DrugoLoad, OnPaint and IzvrsiPrikaz, so it must already hold its value
''' when NacrtajEkran runs.
''' </summary>
Public Class PodgNagrPatn2
    Inherits PodgOpst
    ''' <summary>
    ''' Created only outside "ET" mode and stays Nothing in "ET" mode; PolniKom is reached only on
    ''' the non-ET path.
    ''' </summary>
    Private WithEvents lstKom As NasLstEd

    Private GreskaProv As New ErrorProvider
    Private lblOd As New Label

    Private lblDo As New Label
    Private WithEvents txtOd As DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private chSite As New OpstCheckBox
    Private lblch As New Label
    Private lblPatnik As New Label
    Private lblImePat As New Label
    Private WithEvents txtPat As TugaSifra = New TugaSifra("Patnici", 4, lblImePat, Nothing, True)
    Private lblStavki As New Label
    Private WithEvents chStavki As New OpstCheckBox
    Private lblIstTek As New Label
    Private WithEvents txtIstTek As StrTextBox = New StrTextBox(1, "TI", False, GreskaProv)
    Private lblOpisIstTek As New Label
    Private lblTipDokProd As New Label
    Private lstTipDokProd As New OpstChkListBox
    Private lblDenKgr As New Label
    Private WithEvents txtDenKgr As NumTextBox = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblProcNapl As New Label
    Private WithEvents txtProcNapl As NumTextBox = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)

    ''' <summary>
    ''' "ET" selects the ET layout and report, and any other value selects the grid layout; the
    ''' value is also part of ImeInterno.
    ''' </summary>
    Private sKojIzv As String = ""
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As TugaSifra = New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblGradovi As New Label
    Private lstGradovi As New OpstChkListBox
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As TugaSifra = New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    ''' <summary>
    ''' Comma-separated list of quoted codes built by PolniKom, reset to empty before each run.
    ''' </summary>
    Private KoiKomint As String = ""
    ''' <summary>
    ''' Set True when the txtSifKom editor gets focus; MozePreviewNavig returns False while it is
    ''' True.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private txtImeKom As New OpstTextBox
    ''' <summary>
    ''' txtSifKom and txtImeKom serve as the cell editors of the grid's Sifra and Ime columns.
    ''' </summary>
    Private WithEvents txtSifKom As New TugaSifra("Komint", 6, txtImeKom, Nothing)
    Private lblIsklKom As New Label
    Private lblIsklKom2 As New Label

    'propety
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, False)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function
    Protected Overrides Function ImeInterno() As String
        ' Joins the user name, the mode and a fixed suffix; user U in "ET" mode gets
        ' "UETNagrPatn2".
        Return ImeNaUserot + sKojIzv + "NagrPatn2"

    End Function
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        ' Fonts for the numeric and text columns of the grid.
        Dim fntLstNum As New System.Drawing.Font(TekProm.fontTekNum, 10.0F)
        Dim fntLstTxt As New System.Drawing.Font(TekProm.fontTek, 10.0F)

        OpstiPodatociForma("meni-toplist", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat, 10)
        If sKojIzv = "ET" Then
            DodPoleOpisMe("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)
            DodPoleMe("p-izlez", 16, lblTipDokProd, lstTipDokProd)
            NadoluTekMe(5)
        End If
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' Places txtDo to the right of txtOd on the same row, sharing lblOd.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 9, lblch, chSite)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleMe(AltIm.NajdiOpcImeMaska("p-grad"), 10, lblGradovi, lstGradovi)
        NadoluTekMe(2)

        If sKojIzv = "ET" Then

            DodPoleMe("den-kgr", 5, lblDenKgr, txtDenKgr)
            DodPoleMe("proc-napl", 4, lblProcNapl, txtProcNapl)
        End If
        DodPoleMe("prazen", 15, lblStavki, chStavki)
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleMe("prazen", 15, lblIsklKom, lblIsklKom2)
        ZavrsiNovBezGroup()

        ' The code grid is built only outside "ET" mode.
        If sKojIzv <> "ET" Then

            lstKom = New NasLstEd("lpop", 10, 60, 385, 200, Nothing, True, fntLstNum, fntLstTxt)
            With lstKom
                .PocniCrtanje()
                .DodajKolona("Sifra", resTek.GetStrRob("Sifra"), txtSifKom, 60, False, Nothing)
                .DodajKolona("Ime", resTek.GetStrRob("Ime"), txtImeKom, 260, True, Nothing)
                .DodajRedica()
                .ZavrsiCrtanje()
                ' The row-change callback OdiVoNovRed always returns True.
                .PostaviCallBackRutini(AddressOf OdiVoNovRed)
                ' The focus handler is attached before Pocni starts the grid.
                DodajHandleri()
                .Pocni()
            End With
            lstKom.MozeBrisenjeRed = True
            ' The editors must sit in the same panel as the grid that uses them.
            pnlDesen.Controls.AddRange(New System.Windows.Forms.Control() {lstKom, txtSifKom, txtImeKom})
        End If
        DefContainer()

    End Sub


    Private Sub DodajHandleri()
        AddHandler txtSifKom.Enter, AddressOf Pole_Enter1
    End Sub
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)

        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub
    ''' <summary>
    ''' Returns False while the grid editor is flagged active, True otherwise.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If

    End Function
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True

    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtPat
        chSite.Text = resTek.GetStrRob("p-check")
        chStavki.Text = resTek.GetStrRob("p-stavki")
        ' The start date defaults to the first date of the current year as given by
        ' DatVre.PrvDatumGod.
        txtOd.Value = DatVre.PrvDatumGod(Now)
        txtIstTek.Text = "I"
        lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        lstTipDokProd.Height = 150
        lstTipDokProd.Width = 180
        ' In "ET" mode, output is forced to the screen by checking btnEkran and disabling the
        ' other output buttons. IzvrsiPrikaz passes "G" instead of KadeIzv in this mode.
        If sKojIzv = "ET" Then
            btnEkran.Checked = True
            btnPreview.Enabled = False
            btnPrint.Enabled = False
            btnXLS.Enabled = False

        End If
        KoiKomint = ""
        lblIsklKom.Text = resTek.GetStrRob("p-iskl_komint")
        IminjataPostavi()

        lstGradovi.Height = 60
        lstGradovi.Width = 200
        lstGradovi.PopolniLista("Grad")

    End Sub
    Private Sub IminjataPostavi()
        txtPat.Name = "tPat"
        txtIstTek.Name = "tIstTek"
        lstTipDokProd.Name = "chkTipdokProd"
        txtOd.Name = "dtOd"
        txtDo.Name = "dtDo"
        chSite.Name = "cSite"
        txtDenKgr.Name = "tDenKgr"
        txtProcNapl.Name = "tProcNapl"
        chStavki.Name = "cStavki"

    End Sub
    ''' <summary>
    ''' Walks grid rows 1 to BrojNaRedici through Pole, trims each code, doubles apostrophes and
    ''' skips empty cells. Rows "A1", "" and "O'K" give 'A1','O''K', and an empty grid leaves
    ''' KoiKomint as "".
    ''' </summary>
    Private Function PolniKom() As Boolean
        Dim max As Integer = lstKom.BrojNaRedici - 1
        Dim i As Integer
        Dim t As String
        KoiKomint = ""
        If max >= 0 Then
            For i = 0 To max
                t = lstKom.Pole("Sifra", i + 1).Trim.Replace("'", "''")
                If t <> "" AndAlso KoiKomint = "" Then
                    KoiKomint = "'" + t + "'"
                ElseIf t <> "" Then
                    KoiKomint = KoiKomint + ",'" + t + "'"
                End If
            Next
        End If
    End Function
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.6)
    End Function
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtPat
    End Sub
    Protected Overrides Sub IzvrsiPrikaz()

        Dim Od As String = ""
        Dim Do1 As String = ""
        Dim Stavki As DaNe

        Dim TipDokProd As String
        Dim Gradovi As String
        Stavki = DaNe.Da

        TipDokProd = lstTipDokProd.DajCekiraniPoNovo
        Gradovi = lstGradovi.DajCekiraniPoNovo
        If Not chStavki.Checked Then
            Stavki = DaNe.Ne
        End If

        ' When chSite is checked, both dates are passed as empty strings. Otherwise they are
        ' passed as the DateTime values converted with the current culture.
        If Not chSite.Checked Then
            Od = Convert.ToString(txtOd.Value)
            Do1 = Convert.ToString(txtDo.Value)
        End If
        KoiKomint = ""

        If sKojIzv = "ET" Then
            ' The ET report ignores the group, OE, city and grid filters.
            IzvFin.NagrPatnET("G", txtPat.Text, txtIstTek.Text, Od, Do1, Stavki, TipDokProd, txtDenKgr.Text, txtProcNapl.Text)
        Else
            PolniKom()

            IzvFin.NagrPatn2(KadeIzv, txtPat.Text, Od, Do1, Stavki, txtGOrgEd.Text, txtOrgEd.Text, Gradovi, KoiKomint)
        End If
    End Sub
    ''' <summary>
    ''' Editing either date clears chSite, so the chosen range takes effect.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged, txtOd.ValueChanged

        chSite.Checked = False

    End Sub

    ''' <summary>
    ''' OE and group are mutually exclusive: entering one clears the other.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text <> "" Then txtGOrgEd.Text = ""

    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text <> "" Then txtOrgEd.Text = ""

    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        If sKojIzv = "ET" Then
            ' In "ET" mode, the remembered ticks of the document-type list are reapplied on every
            ' paint.
            lstTipDokProd.CekirajPoZapameteno()
        End If
        MyBase.OnPaint(e)
    End Sub
End Class
