''' <summary>
''' Collects the parameters for the IzvKomerc.RealizNaracPoDen report on order realisation. There
''' are two order-type codes, a date range, a check box that drops the dates, a
''' realised/unrealised/all choice, and per-document and line-item switches. NacrtajEkran builds one
''' block of fields and then a group box of options, and DrugoLoad sets the defaults. IzvrsiPrikaz
''' merges the two order types into one comma-separated string, leaves the dates unset when the
''' check box is ticked, and maps the controls onto DaNe values before calling the report.
''' </summary>
Public Class PodgRealizNarac
    Inherits PodgOpst
#Region " Windows Form Designer generated code "
    Dim GreskaProv As New ErrorProvider
    Dim lblSifraNarac As New Label, lblImeNarac As New Label
    ''' <summary>
    ''' Both order-type fields report through the same ErrorProvider, which NacrtajEkran attaches to
    ''' this form.
    ''' </summary>
    Private WithEvents txtSifraNarac As New TugaSifra("TipNarac", 6, lblImeNarac, GreskaProv)
    Dim lblSifNar2 As New Label, lblImeNar2 As New Label
    Private WithEvents txtSifNar2 As New TugaSifra("TipNarac", 6, lblImeNar2, GreskaProv)
    Dim lblDatNar As New Label, txtDatNar As DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema), txtDatNarDo As DatumTextBox = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim chSite As New OpstCheckBox
    Dim lblch As New Label
    Private WithEvents chPoDok As New OpstCheckBox
    Private WithEvents chStavki As New OpstCheckBox
    Private WithEvents optRealiz As New OpstRadioButton, optNeRealiz As New OpstRadioButton
    Private WithEvents optSite As New OpstRadioButton
    Dim grboxOPT As New GroupBox
#End Region
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Always returns True for this form.
    ''' </summary>
    Protected Overrides Function DaliMozePrekin() As Boolean
        Return True
    End Function
    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("p-fakt", 550, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Sredna)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe("p-tipnar", 6, lblSifraNarac, txtSifraNarac, lblImeNarac, 10)
        ' It uses the same resource key as the first field; DrugoLoad appends " 2" to its label so
        ' the two can be told apart.
        DodPoleOpisMe("p-tipnar", 6, lblSifNar2, txtSifNar2, lblImeNar2, 10)
        DodPoleMe("p-dat_naracka", 8, lblDatNar, txtDatNar)
        DodPoleMeDesnoTxt(1, 8, lblDatNar, txtDatNarDo)
        DodPoleMe("prazen", 12, lblch, chSite)
        'zavrshuva prviot block 
        ZavrsiNovBezGroup()
        NovGroupRadio(grboxOPT, pnlLev, "p-prik")
        DodPoleCheckBox("p-po_dok", chPoDok)
        NadoluTekMe(0.5)
        DodPoleRadio("site", optSite)
        DodPoleRadio("p-realiz", optRealiz)
        DodPoleRadio("p-ne_realiz", optNeRealiz)
        optSite.Checked = True
        NadoluTekMe(0.5)
        DodPoleCheckBox("m-stavki", chStavki)
        ' optSite is checked while the screen is drawn, so "all" is the default before DrugoLoad
        ' runs.
        ZavrsiGroupRadio(190)
        NovContainer(pnlDesen)
        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifraNarac
        txtDatNar.Value = CDate(DatVre.PrvDatumGod(Now))
        lblSifNar2.Text &= " 2"
        chSite.Text = resTek.GetStrRob("p-check")
        ' ProperCase capitalises each word of the check box's resource text; the 0 is the locale
        ' argument.
        chPoDok.Text = StrConv(chPoDok.Text, VbStrConv.ProperCase, 0)
        chStavki.Checked = True
    End Sub
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtSifraNarac
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.5)
    End Function
    Protected Overrides Sub IzvrsiPrikaz()
        Dim datum2 As String
        Dim pdatum As String
        Dim tipnarac As String
        ' Nisto stands for "all" and is kept when optSite is the checked button; only the other
        ' two buttons change it.
        Dim realiziran As DaNe = DaNe.Nisto
        Dim pPoDok As DaNe = DaNe.Ne
        Dim pPoStav As DaNe = DaNe.Da
        '
        tipnarac = txtSifraNarac.Text
        ' Combines the two codes. For example, "01" and "02" give "01,02", while "" and "02" give
        ' "02". When only the first is filled, it stays as is.
        If tipnarac <> "" AndAlso txtSifNar2.Text <> "" Then
            tipnarac &= "," & txtSifNar2.Text
        ElseIf tipnarac = "" AndAlso txtSifNar2.Text <> "" Then
            tipnarac &= txtSifNar2.Text
        End If
        ' When the check box is ticked, neither date is assigned, so both are Nothing in the
        ' report call.
        If Not chSite.Checked Then
            pdatum = txtDatNar.Value.ToString
            datum2 = txtDatNarDo.Value.ToString
        End If
        If optRealiz.Checked = True Then
            realiziran = DaNe.Da
        ElseIf optNeRealiz.Checked = True Then
            realiziran = DaNe.Ne
        End If
        If chPoDok.Checked = True Then pPoDok = DaNe.Da
        ' Line items default to Da and become Ne only when the chStavki box, checked in DrugoLoad,
        ' is cleared.
        If Not chStavki.Checked Then pPoStav = DaNe.Ne
        IzvKomerc.RealizNaracPoDen(KadeIzv, pdatum, datum2, tipnarac, realiziran, pPoDok, pPoStav)
    End Sub
End Class
