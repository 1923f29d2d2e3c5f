' Builds a parameter form for choosing orders over a period. It lays out organisational unit, four
' order-type code fields, a from–to date range, an optional from–to time row with a description
' label, customer, and a one-character field. The SoVreme flag from the constructor decides in
' NacrtajEkran whether the time row is drawn. ImeIzvestaj supplies a fixed title string.
Imports System.Data.SqlClient
Public Class NorrelorPoDatNar
    Inherits WTrgP.NorrelorOpst
#Region " Windows Form Designer generated code "

    Public Sub New(ByVal AktMoznost As String, ByVal SoVreme As Boolean)
        MyBase.New("", AktMoznost)
        InitializeComponent()
        ' NacrtajEkran reads this flag, so the time row depends on the value stored here.
        bSoVreme = SoVreme
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return "PREVZEMAWE NA NARA^KI ZA PERIOD"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("m-SifNar", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)
        DodPoleOpisMe("m-SifNar", 6, lblTipDok2, txtTipDok2, lblImeTipDok2, 10)
        DodPoleOpisMe("m-SifNar", 6, lblTipDok3, txtTipDok3, lblImeTipDok3, 10)
        DodPoleOpisMe("m-SifNar", 6, lblTipDok4, txtTipDok4, lblImeTipDok4, 10)
        DodPoleMe("m-datdok", 8, lblDatumOd, txtDatumOd)
        DodPoleMeDesnoTxt(1, 8, lblDatumOd, txtDatumDo)
        ' Unlike NorrelorPoDat, time is entered in separate boxes on its own row; the date boxes
        ' stay date-only.
        If bSoVreme Then
            DodPoleMe("p-vreme", 8, lblVremeOd, txtVremeOd)
            ' The "to" time box shares lblVremeOd and sits to the right of the "from" time box.
            DodPoleMeDesnoTxt(1, 8, lblVremeOd, txtVremeDo)
            DodLabelaMe("m-opisvreme", lblOpisVreme)
        End If
        DodPoleOpisMe("m-komint", 6, lblSifraKup, txtSifraKup, lblImeKup, 10)
        DodPoleMe("p-podr", 2, lblPodred, txtPodred, lblDodPodred, "p-sifra-ime")

        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        ' Input starts at the organisational unit, the top field.
        ActiveControl = txtOrgEd
        ' This widens the form relative to the width in effect at load. NorrelorPoDat instead sets a
        ' fixed width.
        Width += 120
    End Sub
#End Region

    Dim GreskaProv As New ErrorProvider
    Dim lblOrgEd As New Label
    Dim lblImeOrgEd As New Label
    Public WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Dim lblTipDok As New Label
    Dim lblImeTipDok As New Label
    ''' <summary>
    ''' All four type fields look up "TipNarac" codes, matching the "m-SifNar" captions used in
    ''' NacrtajEkran.
    ''' </summary>
    Public WithEvents txtTipDok As New TugaSifra("TipNarac", 6, lblImeTipDok, Nothing)
    Dim lblTipDok2 As New Label
    Dim lblImeTipDok2 As New Label
    Public WithEvents txtTipDok2 As New TugaSifra("TipNarac", 6, lblImeTipDok2, Nothing)
    Dim lblTipDok3 As New Label
    Dim lblImeTipDok3 As New Label
    Public WithEvents txtTipDok3 As New TugaSifra("TipNarac", 6, lblImeTipDok3, Nothing)
    Dim lblTipDok4 As New Label
    Dim lblImeTipDok4 As New Label
    Public WithEvents txtTipDok4 As New TugaSifra("TipNarac", 6, lblImeTipDok4, Nothing)
    Dim lblDatumOd As New Label
    ''' <summary>
    ''' The "to" date box has no label of its own; it is placed beside txtDatumOd and shares
    ''' lblDatumOd.
    ''' </summary>
    Public WithEvents txtDatumOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Public WithEvents txtDatumDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Dim lblVremeOd As New Label
    Dim lblOpisVreme As New Label
    ''' <summary>
    ''' These boxes are built with the True overload, unlike the date boxes, which use the Nema
    ''' restriction.
    ''' </summary>
    Public WithEvents txtVremeOd As New DatumTextBox(True)
    Public WithEvents txtVremeDo As New DatumTextBox(True)
    Dim lblSifraKup As New Label
    Dim lblImeKup As New Label
    Public WithEvents txtSifraKup As New TugaSifra("Komint", 6, lblImeKup, Nothing)
    Dim lblPodred As New Label
    Dim lblDodPodred As New Label
    Public WithEvents txtPodred As New StrTextBox(1, "SI", False, GreskaProv)

    ''' <summary>
    ''' This flag stays False unless the constructor sets it.
    ''' </summary>
    Dim bSoVreme As Boolean
End Class
