' Two parameter forms for printing price lists. Each lays out its fields in NacrtajEkran, sets
' focus and defaults in DrugoLoad, and turns the entries into a single report call in
' IzvrsiPrikaz. PodgCenovObbevia offers several choices: a price-list combo holding the domestic
' list under code 000000 plus whichever of customers 9002 to 9006 load, a language, and, when a
' cover text is configured, a cover checkbox with editable text. The chosen code decides between
' IzvMater.Cenovnik and IzvMater.PrCenPoKomint. PodgCenovnikOtkup passes a valid-from date and an
' article to IzvOtkup.PecCenovnikOtkup, and in both classes KojIzv decides which left-menu entries
' appear.
Option Strict Off
Option Explicit On
#Region "PodgCenovObbevia"
Public Class PodgCenovObbevia

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, False)
        InitializeComponent()
    End Sub

#Region "Vleznooizlzni polinja i Ostanato"
    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private StoricMaxSifArt As String = TekParam.StoricMaxSifArt.Trim
    ''' <summary>
    ''' Trimmed configured cover text; when non-empty, the cover checkbox and text box are added to
    ''' the language group, and the text becomes the default content of txtTekstGore.
    ''' </summary>
    Private TekstKorCen As String = TekParam.ZemiStr("TekstKorCen").Trim
    Private KoiKomint As String = ""
    Private bGridAktiven As Boolean = False
#End Region

    Protected Overrides Function ImeIzvestaj() As String

    End Function
    Protected Overrides Function ImeInterno() As String
        ' The key joins the user name, the current KojIzv value and a fixed suffix, so for user U1
        ' with KojIzv "K" it is "U1KCenPoKomint", separate per user and report kind.
        Return ImeNaUserot & sKojIzv & "CenPoKomint"
    End Function
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-zal_po_oe", 750, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)

        Dim fontEden As New System.Drawing.Font(fontTekNum, 10)
        Dim fontDva As New System.Drawing.Font(fontTek, 10)

        NovContainer(pnlLev)

        NovBezGroup()
        NadoluTekMe(0.01)
        'V2.441
        DodPoleOpisMe("m-oe", 6, lblOE, txtOE, lblImeOE, 10)
        DodPoleOpisMe("komint", 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleMe("Cenovnik", 20, lblcmbCen, cmbCenSif)

        ZavrsiNovBezGroup()
        NovGroupRadio(grBoxJazik, pnlLev, "")
        DodPoleRadio("p-makedonski", optMak)
        DodPoleRadio("p-srpski", optSr)
        DodPoleRadio("p-eng", optEng)
        ' Cover controls join the language group only when a cover text is configured; otherwise
        ' they are not placed in it.
        If TekstKorCen <> "" Then
            DodPoleCheckBox("p-pec_korica", chPecKorica)
            grBoxJazik.Controls.Add(txtTekstGore)

        End If
        ZavrsiGroupRadio(190)

        NovContainer(pnlDesen)
        NovBezGroup()
        ZavrsiNovBezGroup()
        DefContainer()


    End Sub

    'V2.30
    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Navigation in preview is refused only while bGridAktiven is True.
        If bGridAktiven = True Then Return False
        Return True
    End Function

    'vleznoizlezna kontrola
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtOE
        PopolniListi()
        IminjataPostavi()
        PostaviCenovniciCombo()
        ' Opening the list right away lets the user pick a price list without clicking the combo
        ' first.
        cmbCenSif.DroppedDown = True

        ' The language group is placed 240 units below and 20 to the right of the combo.
        grBoxJazik.Top = cmbCenSif.Top + 240
        grBoxJazik.Left = cmbCenSif.Left + 20

        cmbcen.Font = New System.Drawing.Font(fontTekNum, 10)
        txtTekstGore.Height = 70
        txtTekstGore.Width = grBoxJazik.Width - 12
        txtTekstGore.Font = New System.Drawing.Font(fontTekNum, 8)
        txtTekstGore.Left = chPecKorica.Left - 3
        txtTekstGore.Top = chPecKorica.Top + chPecKorica.Height + 5
        txtTekstGore.Visible = False
        txtTekstGore.Text = TekstKorCen
        chPecKorica.Visible = False
        ' The extra 80 makes room for the 70-high cover text box plus its 5-unit gap below the
        ' checkbox.
        grBoxJazik.Height += 80


        ' Defaults are organisational unit 1, the domestic list and Macedonian, and the cover
        ' controls are then shown to match the domestic choice.
        txtOE.Text = "1"
        cmbCenSif.OdberiZapisTocnaSifra("000000")
        optMak.Checked = True
        chPecKorica.Visible = True
        txtTekstGore.Visible = True
    End Sub

    ''' <summary>
    ''' The domestic entry always comes first. Codes 9002 to 9006 are then tried one by one, and a
    ''' code that fails to load or throws is skipped, so the combo ends with between one and six
    ''' entries.
    ''' </summary>
    Private Sub PostaviCenovniciCombo()
        Dim bkCenov As New BazaKomint
        Dim brojac As Integer = 0
        Dim grki As New Greski


        With cmbCenSif
            .Dodaj("000000", "Doma{en")
            For brojac = 9002 To 9006
                Try
                    If bkCenov.Podigni(brojac.ToString, PodigniOpcii.Postoecki, grki) Then
                        .Dodaj(bkCenov.Sifra_Kup, bkCenov.ImeKup)
                    End If
                Catch
                End Try
            Next brojac
        End With

    End Sub

    Private Sub IminjataPostavi()
        txtKom.Name = "tKom"

    End Sub

    Private Sub PopolniListi()

    End Sub
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtKom
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 600

    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        ' VoCena holds one price column, field Cena, labelled from the p-katal resource and
        ' carrying no tax flag.
        Dim VoCena() As SiteCeni
        Dim Jazik As String
        Dim KoiCenovnik As String = String.Empty
        Jazik = String.Empty
        Dim KoiNasoka As String = String.Empty


        ' Code 000000 selects the domestic list; any other code becomes KoiNasoka, the customer
        ' whose list is printed.
        If cmbCenSif.SelektiranaSifra = "000000" Then
            KoiCenovnik = "DOMASEN"
        Else
            KoiCenovnik = "STRANSKI"
            KoiNasoka = cmbCenSif.SelektiranaSifra()
        End If
        ' If no language option is checked, Jazik stays empty when passed to the report.
        If optMak.Checked Then Jazik = "MK"
        If optEng.Checked Then Jazik = "EN"
        If optSr.Checked Then Jazik = "SR"

        ReDim VoCena(0)
        VoCena(0).ImeCena = resOpisi.GetStrRob("p-katal")
        VoCena(0).DaliDanok = ""
        VoCena(0).ImePole = "Cena"
        ' The domestic path passes the unit, customer, price column, language, cover flag and
        ' trimmed cover text. The other path passes only the customer code and language with a
        ' dynamic report type, so the cover settings do not reach it.
        If KoiCenovnik = "DOMASEN" Then
            IzvMater.Cenovnik(KadeIzv, txtOE.Text, "", "", "", "", "", txtKom.Text, Podreduvanje.Nema, KojaZaliha.Site, DaNe.Nisto, DaNe.Nisto _
            , VoCena, 1, String.Empty, String.Empty, "1", String.Empty, String.Empty, DaNe.Nisto, String.Empty, GrupirajPo.PoNisto, String.Empty, String.Empty, DaNe.Nisto _
            , String.Empty, String.Empty, String.Empty, String.Empty, DaNe.Nisto _
            , DaNe.Nisto, ObjVoDec(String.Empty), String.Empty, DaNe.Nisto, String.Empty, String.Empty, _
             Jazik, chPecKorica.Checked, txtTekstGore.Text.Trim(), _
             DaNe.Ne)

        Else

            IzvMater.PrCenPoKomint(KadeIzv, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, KoiNasoka, String.Empty, String.Empty, String.Empty, _
             KakovReport.Dinamicki, String.Empty, String.Empty, 0D, Podreduvanje.Nema, String.Empty, DaNe.Nisto, Jazik, String.Empty)
        End If


    End Sub
    Private sKojIzv As String
    ''' <summary>
    ''' KojIzv feeds both ImeInterno and DefMeniLevo, so it must be set before those are used.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            KojIzv = sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    Protected Overrides Function DefMeniLevo() As String()
        Dim vd() As String

        ' DODADENO
        vd = New String() {"", "a-vnes_cenpokomint", "-", "a-preg_cenpokomint", _
                   "a-spec_cenpokomint", "-", "a-katart", "a-pregart", "h-F8p", "h-F11", "h-F12"}
        DefMeniLevo = vd
        ' KojIzv K or C yields an empty menu; every other value yields the full entry list.
        If sKojIzv = "K" OrElse sKojIzv = "C" Then
            DefMeniLevo = New String() {}
        Else
            vd = New String() {"", "a-vnes_cenpokomint", "-", "a-preg_cenpokomint", "a-spec_cenpokomint", "-", "a-katart", "a-pregart", _
                     "h-F8p", "h-F11", "h-F12"}
            DefMeniLevo = vd
        End If
    End Function

    ''' <summary>
    ''' Runs on each selection change. The domestic list switches output to preview and shows the
    ''' cover controls, while any customer list switches to screen output and hides them, since that
    ''' report takes no cover arguments.
    ''' </summary>
    Private Sub cmbcensif_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbCenSif.SelectedIndexChanged
        'V3.14
        If cmbCenSif.SelektiranaSifra() = "000000" Then
            btnPreview.Checked = True
            chPecKorica.Visible = True

            txtTekstGore.Visible = True
        Else
            btnEkran.Checked = True
            chPecKorica.Visible = False
            txtTekstGore.Visible = False
        End If

    End Sub
End Class
#End Region


''' <summary>
''' Form that collects a valid-from date and an article code and sends them, with a one-letter
''' option, to IzvOtkup.PecCenovnikOtkup.
''' </summary>
Public Class PodgCenovnikOtkup

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()

    End Sub

    Private GreskaProv As New System.Windows.Forms.ErrorProvider

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-anal_mat_dok", 550, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Sredna)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleMe("m-datvaziod", 10, lblVazi_Od, txtVazi_Od)

        DodPoleOpisMe("p-art", 6, lblSifra_Art, txtSifra_Art, lblImeArt, 30)

        ZavrsiNovBezGroup()


        NovContainer(pnlDesen)

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtVazi_Od
        ' Output defaults to the screen each time the form loads.
        btnEkran.Checked = True

    End Sub
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtVazi_Od
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(1.5)
    End Function
    Protected Overrides Sub IzvrsiPrikaz()
        Dim boolMak As Boolean = True
        Dim boolAlb As Boolean = True
        Dim KoiCen As String
        ' KoiCen is N when optNaslov is checked and V when optKomint is; if neither is checked it
        ' stays Nothing when passed on.
        If optNaslov.Checked = boolMak Then
            KoiCen = "N"
        ElseIf optKomint.Checked = boolMak Then
            KoiCen = "V"
        End If
        IzvOtkup.PecCenovnikOtkup(KadeIzv, txtVazi_Od.Text, txtSifra_Art.Text, KoiCen)

    End Sub

    Private sKojIzv As String
    Public Property KojIzv() As String
        Get
            KojIzv = sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    Protected Overrides Function DefMeniLevo() As String()
        ' Only KojIzv PresmOtkup gets a menu; any other value returns Nothing rather than an empty
        ' array.
        If sKojIzv = "PresmOtkup" Then
            Return New String() {"", "a-merenjazaart", "a-obrzbpri", "a-pregmlek", "a-pec_presm_otkup", "h-F8p", "h-F11", "h-F12"}
        Else
            Return Nothing
        End If

    End Function

End Class
