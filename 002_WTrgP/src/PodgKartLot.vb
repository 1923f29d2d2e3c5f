''' <summary>
''' Kartica na lot: go bara lot brojot i go pusta IzvProizvodstvo.KarticaNaLot (sp_Kartica_LotBroevi).
''' So KojIzv = "2Tab" (KartLot2Tab) ja pusta KartNaLot2Tab (sp_KarticaNaKontrBroj_Dalnolin), koja
''' namesto artikl zema grupa na org. edinici.
''' </summary>
Partial Public Class PodgKartLot
    Inherits WTrgP.PodgOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Dim GreskaProv As New ErrorProvider
    Dim lblLot As New Label
    Dim WithEvents txtLot As New OpstTextBox
    Dim lblOd As New Label
    Dim WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim chSite As New OpstCheckBox, lblch As New Label
    Dim lblArt, lblImeArt As New Label
    Dim WithEvents txtArt As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Dim lblOrgEd, lblImeOrgEd As New Label
    Dim WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Dim lblGOrgEd, lblGImeOrgEd As New Label
    Dim WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    ''' <summary>
    ''' "2Tab" ja bira kartickata od dve tabeli; sekoja druga vrednost (i prazno) obicnata kartica.
    ''' Se postavuva pred Show, bidejki NacrtajEkran se razlikuva.
    ''' </summary>
    Dim sKojIzv As String = ""

    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & sKojIzv & "KartLot"
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        Return "KARTICA NA LOT"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-prom_art", 550, fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleMe("p-lot", 18, lblLot, txtLot)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblch, chSite)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        If sKojIzv = "2Tab" Then
            DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        Else
            DodPoleOpisMe("p-art", 6, lblArt, txtArt, lblImeArt, 10)
        End If
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtLot
        txtOd.Value = PrvDatumGod(Now)
        chSite.Text = resTek.GetStrRob("p-check")
        lblch.Top = chSite.Top
        IminjataPostavi()
    End Sub

    Private Sub IminjataPostavi()
        txtLot.Name = "tLot"
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtArt.Name = "tArt"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtLot
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    ''' <summary>
    ''' Bez lot broj izvestajot sam javuva "VnLotBr". So cekirano "site" datumite odat prazni, pa
    ''' procedurata gi zema site promeni na lotot.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim sOd As String = "", sDo As String = ""
        If Not chSite.Checked Then
            sOd = Convert.ToString(txtOd.Value)
            sDo = Convert.ToString(txtDo.Value)
        End If
        If sKojIzv = "2Tab" Then
            IzvProizvodstvo.KartNaLot2Tab(KadeIzv, txtLot.Text.Trim, sOd, sDo, txtGOrgEd.Text.Trim, txtOrgEd.Text.Trim)
        Else
            IzvProizvodstvo.KarticaNaLot(KadeIzv, txtLot.Text.Trim, sOd, sDo, txtArt.Text.Trim, txtOrgEd.Text.Trim)
        End If
    End Sub

    ''' <summary>
    ''' Menuvanjeto na datumite go otcekira "site".
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.Checked = False
    End Sub

    ''' <summary>
    ''' Org. edinica i grupa org. edinici se isklucuvaat: vnesenata ja brise drugata.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then txtGOrgEd.Text = ""
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then txtOrgEd.Text = ""
    End Sub

End Class
