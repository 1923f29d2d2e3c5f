''' <summary>
''' Collects the filters for the IzvNal.RaspPoKonta report and passes them on when the report is
''' shown. The KojIzv value switches the layout in NacrtajEkran, so it has to be set before that
''' method runs. With "BB" the form gets a radio group and an account from/to pair; any other value
''' gets a single account field. DrugoLoad fills in the defaults. IzvrsiPrikaz checks that both
''' dates fall in the same year, turns the chosen radio button into DaNe flags and sends everything,
''' KojIzv included. Two Validated handlers make the org unit and org group fields exclude each
''' other.
''' </summary>
Public Class PodgRaspKonta
    Inherits PodgOpst
#Region " Windows Form Designer generated code "
    Dim GreskaProv As New ErrorProvider
    Dim lblOrgEd As New Label, lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Dim lblGOrgEd As New Label, lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Dim lblKto As New Label, lblImeKto As New Label
    Private WithEvents txtKto As New TugaSifra("Anal", 10, lblImeKto, True, Nothing)
    Dim lblKtoDo As New Label, lblImeKtoDo As New Label
    Private WithEvents txtKtoDo As New TugaSifra("Anal", 10, lblImeKtoDo, True, Nothing)
    Dim lblTipNal As New Label, lblImeTipNal As New Label
    Private WithEvents txtTipNal As New TugaSifra("TipNal", 6, lblImeTipNal, Nothing, True)
    Dim lblDatNalOd As New Label, lblDatNalDo As New Label
    Private WithEvents txtDatNalOd As DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema), txtDatNalDo As DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim lblKlas As New Label, lblImeKlas As New Label
    Private WithEvents txtKlas As New TugaSifra("Klas", 1, lblImeKlas, Nothing, True)
    Dim grboxOpc As New GroupBox
    Private WithEvents optZbiren As New OpstRadioButton, optPoKtaKomint As New OpstRadioButton, optPoOrgEd As New OpstRadioButton, optPoOrgEdKomint As New OpstRadioButton
    ''' <summary>
    ''' Report variant. It is read both while the screen is drawn and when the report runs, so a
    ''' change after drawing affects only the call and not the layout.
    ''' </summary>
    Dim sKojIzv As String = ""
#End Region
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub
    Protected Overrides Function ImeIzvestaj() As String

    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-kartanal", 380, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Sredna)
        NovContainer(pnlLev)
        ' Only the "BB" variant offers a choice between summary and per-org-unit output. Other
        ' variants keep optZbiren as the only checked option, which DrugoLoad sets.
        If sKojIzv = "BB" Then
            NovGroupRadio(grboxOpc, pnlLev, "p-prik")
            DodPoleRadio("zbiren", optZbiren)
            DodPoleRadio("p-po_orged", optPoOrgEd)
            optPoOrgEd.Width += 20 'za da stane ne mora taka slicno na opr lab
            ZavrsiGroupRadio(230)
        End If
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe("p-TN", 4, lblTipNal, txtTipNal, lblImeTipNal, 14)
        DodPoleMe("m-datnal", 8, lblDatNalOd, txtDatNalOd)
        DodPoleMeDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo)
        NadoluTekMe(1)
        DodPoleOpisMe("p-OE", 4, lblOrgEd, txtOrgEd, lblImeOrgEd, 14)
        NadoluTekMe(0.5)
        ' For "BB", txtKtoDo closes an account range. For other variants txtKtoDo is never placed
        ' on the form, so its empty text is what goes to the report.
        If sKojIzv = "BB" Then
            DodPoleOpisMe("kto-od", 6, lblKto, txtKto, lblImeKto, 14)
            DodPoleOpisMe("kto-do", 6, lblKtoDo, txtKtoDo, lblImeKtoDo, 14)
        Else
            DodPoleOpisMe("m-kto", 6, lblKto, txtKto, lblImeKto, 14)
        End If
        DodPoleOpisMe("m-klas", 2, lblKlas, txtKlas, lblImeKlas, 15)
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtTipNal
        ' Only the start date gets a default. The end date stays as the control was created.
        txtDatNalOd.Value = CDate(DatVre.PrvDatumGod(Now))
        btnEkran.Checked = True
        optZbiren.Checked = True
        ' The suffix is appended on every load, so running DrugoLoad twice on the same form would
        ' add it twice.
        optPoKtaKomint.Text &= "/" & resTek.GetStrRob("mp-Sifra_komint")
        optPoOrgEdKomint.Text &= "/" & resTek.GetStrRob("mp-Sifra_komint")
    End Sub
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtTipNal
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 625
    End Function
    Protected Overrides Sub IzvrsiPrikaz()
        Dim pdatum As String
        Dim datum2 As String
        pdatum = Konv.ObjVoStr(txtDatNalOd.Value)
        datum2 = Konv.ObjVoStr(txtDatNalDo.Value)
        Dim zbiren As DaNe = DaNe.Ne, poKtaKomint As DaNe = DaNe.Ne, poOrgEd As DaNe = DaNe.Ne, poOrgEdKomint As DaNe = DaNe.Ne

        ' A range that crosses a year boundary shows a message and stops before the report is
        ' built.
        If Not UnvFunkcii.DaliIstaGodina(txtDatNalOd.Value, txtDatNalDo.Value) Then
            Msg.Por("IstaGodina")
            Exit Sub
        End If
        ' Each flag starts as Ne and becomes Da only if its button is checked, so normally exactly
        ' one flag is Da.
        If optZbiren.Checked = True Then zbiren = DaNe.Da
        If optPoKtaKomint.Checked = True Then poKtaKomint = DaNe.Da
        If optPoOrgEd.Checked = True Then poOrgEd = DaNe.Da
        If optPoOrgEdKomint.Checked = True Then poOrgEdKomint = DaNe.Da
        IzvNal.RaspPoKonta(KadeIzv, txtTipNal.Text, pdatum, datum2, txtOrgEd.Text, txtKto.Text, txtKtoDo.Text, txtKlas.Text, sKojIzv, zbiren, poKtaKomint, poOrgEd, poOrgEdKomint, txtGOrgEd.Text)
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
    ''' Entering an org unit clears the org group, so at most one of the two filters reaches the
    ''' report.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then txtGOrgEd.Text = ""
    End Sub

    ''' <summary>
    ''' This mirrors the org unit handler. Whichever field was validated last with text wins.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then txtOrgEd.Text = ""
    End Sub
End Class
