' Builds a small parameter form for choosing documents over a period. The form stacks labelled
' code fields on its left panel: organisational unit, up to four document types, a from–to
' document number range, a from–to date range, customer, carrier, subgroup, group and a
' one-character field. The constructor stores two flags, and NacrtajEkran reads them while laying
' out the fields. One flag adds a date-entry checkbox and lets the date boxes take a time. The
' other adds a rabat field. DrugoLoad then fixes the size and puts focus on the first field.
Imports System.Data.SqlClient
Public Class NorrelorPoDat
    Inherits WTrgP.NorrelorOpst
#Region " Windows Form Designer generated code "

    Public Sub New(ByVal AktMoznost As String, ByVal wNorrelorRabat As String, ByVal wPoDatVnes As Boolean)
        ' The base constructor gets an empty first argument, with AktMoznost passed through
        ' unchanged.
        MyBase.New("", AktMoznost)
        InitializeComponent()

        ' Both flags keep their defaults (Nothing and False) until these assignments, so any
        ' layout that reads them must run after this point.
        bNorrelorRabat = wNorrelorRabat
        bPoDatVnes = wPoDatVnes
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        ' The 600 here matches the fixed width that DrugoLoad sets.
        OpstiPodatociForma("", 600, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        Me.Text = MeniAktSite.MeniMapIme("a-prevz-dok-period")

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(-1)

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-TD", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)
        DodPoleMe("m-brdok", 8, lblBrDokOd, txtBrDokOd)
        ' The "to" box is placed on the same row to the right of the "from" box and shares
        ' lblBrDokOd, which is why that label gets the from–to suffix on the next line.
        DodPoleMeDesnoTxt(1, 8, lblBrDokOd, txtBrDokDo)
        lblBrDokOd.Text += " " & resTek.GetStrRob("od") & " - " & resTek.GetStrRob("do")
        DodPoleOpisMe("p-TD", 6, lblTipDok2, txtTipDok2, lblImeTipDok2, 10)
        DodPoleOpisMe("p-TD", 6, lblTipDok3, txtTipDok3, lblImeTipDok3, 10)
        DodPoleOpisMe("p-TD", 6, lblTipDok4, txtTipDok4, lblImeTipDok4, 10)
        DodPoleMe("m-datdok", 8, lblDatumOd, txtDatumOd)
        DodPoleMeDesnoTxt(1, 8, lblDatumOd, txtDatumDo)
        ' With the flag on, both date boxes grow by 30 and the "to" box also moves right by 30, so
        ' it does not overlap the wider "from" box. The checkbox label then starts 3 pixels past
        ' the right edge of the "to" box, and the checkbox starts 1 pixel past the label. For
        ' example, if txtDatumDo ends at 280, the label starts at 283.
        If bPoDatVnes Then
            Dim iPoD = 30
            txtDatumOd.Width += iPoD
            txtDatumDo.Width += iPoD : txtDatumDo.Left += iPoD
            txtDatumOd.Moze_so_Vreme()
            txtDatumDo.Moze_so_Vreme()
            DodPoleMeDesno("p-po_datvnes", 2, lblPoDatVnes, chkPoDatVnes)
            lblPoDatVnes.Width -= 30
            lblPoDatVnes.Left = txtDatumDo.Left + txtDatumDo.Width + 3
            chkPoDatVnes.Left = lblPoDatVnes.Left + lblPoDatVnes.Width + 1
        End If
        DodPoleOpisMe("m-komint", 6, lblSifraKup, txtSifraKup, lblImeKup, 10)
        ' The rabat row appears only when the string is exactly "D"; any other value, including
        ' Nothing, leaves it out.
        If bNorrelorRabat = "D" Then
            DodPoleOpisMe("mp-Uces", 6, lblRabat, txtRabat, lblOpisRabat, 20)
            ' The description tells the user that -1 stands for all.
            lblOpisRabat.Text = "-1  =  " & resTek.GetStrRob("p-site")
        End If
        DodPoleOpisMe("prevoznik", 6, lblSifraPrev, txtSifraPrev, lblImePrev, 10)
        ' The captions for subgroup and group come from AltIm.NajdiOpcImeMaska rather than from
        ' fixed keys.
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblSifPodgr, txtSifPodgr, lblImePodgr, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Grupa"), 6, lblSifraGr, txtSifraGr, lblImeSifraGr, 10)
        DodPoleMe("p-podr", 2, lblPodred, txtPodred, lblDodPodred, "p-sifra-ime")

        ZavrsiNovBezGroup()
        ' The right panel is opened and defined but gets no fields.
        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    ''' <summary>
    ''' This overrides any earlier sizing with a fixed 600 by 600 and starts input at the
    ''' organisational unit.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Width = 600
        Height = 600
        ActiveControl = txtOrgEd
    End Sub
#End Region

    Dim GreskaProv As New ErrorProvider
    Dim lblOrgEd As New Label
    Dim lblImeOrgEd As New Label
    Public WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Dim lblTipDok As New Label
    Dim lblImeTipDok As New Label
    Public WithEvents txtTipDok As New TugaSifra("TipDok", 6, lblImeTipDok, Nothing)

    Dim lblBrDokOd As New Label
    Dim lblBrDokDo As New Label
    ''' <summary>
    ''' Both number boxes are declared together, and each gets its own NumTextBox instance.
    ''' </summary>
    Public WithEvents txtBrDokOd, txtBrDokDo As New NumTextBox
    Dim lblTipDok2 As New Label
    Dim lblImeTipDok2 As New Label
    Public WithEvents txtTipDok2 As New TugaSifra("TipDok", 6, lblImeTipDok2, Nothing)
    Dim lblTipDok3 As New Label
    Dim lblImeTipDok3 As New Label
    Public WithEvents txtTipDok3 As New TugaSifra("TipDok", 6, lblImeTipDok3, Nothing)
    Dim lblTipDok4 As New Label
    Dim lblImeTipDok4 As New Label
    Public WithEvents txtTipDok4 As New TugaSifra("TipDok", 6, lblImeTipDok4, Nothing)
    Dim lblPoDatVnes As New Label
    Public WithEvents chkPoDatVnes As New OpstCheckBox
    Dim lblDatumOd As New Label
    Dim lblDatumDo As New Label
    Public WithEvents txtDatumOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Public WithEvents txtDatumDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim lblSifraKup As New Label
    Dim lblImeKup As New Label
    Public WithEvents txtSifraKup As New TugaSifra("Komint", 6, lblImeKup, Nothing)

    Dim lblPodred As New Label
    Dim lblDodPodred As New Label
    Public WithEvents txtPodred As New StrTextBox(1, "SI", False, GreskaProv)
    Dim lblSifraPrev As New Label
    Dim lblImePrev As New Label
    Public WithEvents txtSifraPrev As New TugaSifra("Prevoznik", 6, lblImePrev, Nothing)
    Dim lblSifPodgr As New Label
    Dim lblImePodgr As New Label
    Public WithEvents txtSifPodgr As New TugaSifra("Podgrupi", 6, lblImePodgr, Nothing)

    Dim lblSifraGr As New Label
    Dim lblImeSifraGr As New Label
    Public WithEvents txtSifraGr As New TugaSifra("Grupi", 6, lblImeSifraGr, Nothing)
    Dim lblRabat As New Label
    Dim lblOpisRabat As New Label
    Public WithEvents txtRabat As New NumTextBox
    ''' <summary>
    ''' The flag is held as a string and is only compared with "D".
    ''' </summary>
    Dim bNorrelorRabat As String
    Dim bPoDatVnes As Boolean

End Class
