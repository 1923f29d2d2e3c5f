' Builds a parameter screen for a report over a date range and hands the entered values to
' IzvMater.PecRabNalPeriod. NacrtajEkran lays out three framed groups of organisational-unit and
' document-type code boxes, the date pair and two checkboxes. DrugoLoad then checks both boxes,
' sets their captions and assigns control names. When a display is requested, IzvrsiPrikaz checks
' that every group is filled and joins paired codes into comma lists. It then calls the report
' routine with them.
Option Strict Off
Option Explicit On

Imports System
Partial Public Class PodgPecRNalPeriod
  Inherits WTrgP.PodgOpst

    Private GreskaProv As New ErrorProvider

    ''' <summary>
    ''' In VB a declaration such as "a, b As New Label" gives each variable its own Label instance,
    ''' so the caption and name labels are separate controls.
    ''' </summary>
    Private lblOrgEdR, lblImeOrgEdR As New Label
    ''' <summary>
    ''' The name label given to each code box at construction is the same instance later passed to
    ''' DodPoleOpis, so both refer to one control.
    ''' </summary>
    Private WithEvents txtOrgEdR As New TugaSifra("OrgEd", 6, lblImeOrgEdR, Nothing)

    Private lblTDR1, lblImeTDR1 As New Label
    Private WithEvents txtTDR1 As New TugaSifra("TipDok", 6, lblImeTDR1, Nothing)
    Private lblTDR2, lblImeTDR2 As New Label
    Private WithEvents txtTDR2 As New TugaSifra("TipDok", 6, lblImeTDR2, Nothing)

    ''' <summary>
    ''' This group alone has two organisational-unit boxes. IzvrsiPrikaz merges them into one
    ''' comma-separated argument.
    ''' </summary>
    Private lblOrgEdG, lblImeOrgEdG As New Label
    Private WithEvents txtOrgEdG As New TugaSifra("OrgEd", 6, lblImeOrgEdG, Nothing)
    Private lblOrgEdG2, lblImeOrgEdG2 As New Label
    Private WithEvents txtOrgEdG2 As New TugaSifra("OrgEd", 6, lblImeOrgEdG2, Nothing)

    Private lblTDG1, lblImeTDG1 As New Label
    Private WithEvents txtTDG1 As New TugaSifra("TipDok", 6, lblImeTDG1, Nothing)
    Private lblTDG2, lblImeTDG2 As New Label
    Private WithEvents txtTDG2 As New TugaSifra("TipDok", 6, lblImeTDG2, Nothing)
    Private lblOrgEdS, lblImeOrgEdS As New Label
    Private WithEvents txtOrgEdS As New TugaSifra("OrgEd", 6, lblImeOrgEdS, Nothing)

    Private lblTDS1, lblImeTDS1 As New Label
    Private WithEvents txtTDS1 As New TugaSifra("TipDok", 6, lblImeTDS1, Nothing)
    Private lblTDS2, lblImeTDS2 As New Label
    Private WithEvents txtTDS2 As New TugaSifra("TipDok", 6, lblImeTDS2, Nothing)

    Private lblOd As New Label
    Private lblDo As New Label
    ''' <summary>
    ''' The dates are passed on as strings through Konv.ObjVoStr. No ordering between the start and
    ''' end date is checked here.
    ''' </summary>
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblDanok As New Label
    Private chDanok As New OpstCheckBox
    Private lblPrikVredn As New Label
    Private WithEvents chPrikVredn As New OpstCheckBox
    Private grboxR As New GroupBox
    Private grboxG As New GroupBox
    Private grboxS As New GroupBox

  ''' <summary>
  ''' The base class gets an empty first argument plus the menu option, and it is built before
  ''' InitializeComponent runs.
  ''' </summary>
  Public Sub New(ByVal AktMoznost As String)
    MyBase.New("", AktMoznost)
    InitializeComponent()
  End Sub

  Protected Overrides Function ImeInterno() As String
    'koga formata ja overriduva ova samo vraka opsto ime ('PodgVraboti' ili 'VelVraboti'),
    'ke go dobie i imeto na modulot, pa ke go vrati imeto so dopolnitelen tekst
    Return ImeNaUserot & "PodgPecRabNalPeriod"
  End Function

  Protected Overrides Function ImeIzvestaj() As String
    Return "PE^ATEWE NA RABOTEN NALOG ZA PERIOD"
  End Function

  ''' <summary>
  ''' Each NovGroup/ZavrsiGroup pair encloses the fields of one group in pnlLev. DefContainer is
  ''' called only after both panels are filled.
  ''' </summary>
  Protected Overrides Sub NacrtajEkran()
    GreskaProv.ContainerControl = Me
    OpstiPodatociForma("meni-art", 550, TekProm.fontTekNum, 9, 880)
    SetirajParamForma(TekProm.TipoviMaski.Gusta)
    NovContainer(pnlLev)
    NovGroup(grboxR, pnlLev, "p-repro")
    DodPoleOpis("p-OE", 6, lblOrgEdR, txtOrgEdR, lblImeOrgEdR, 10)
    DodPoleOpis("p-TD", 6, lblTDR1, txtTDR1, lblImeTDR1, 10)
    DodPoleOpis("p-TD", 6, lblTDR2, txtTDR2, lblImeTDR2, 10)
    ZavrsiGroup(390)
    NovGroup(grboxG, pnlLev, "p-got_proizv")
    DodPoleOpis("p-OE", 6, lblOrgEdG, txtOrgEdG, lblImeOrgEdG, 10)
    DodPoleOpis("p-OE", 6, lblOrgEdG2, txtOrgEdG2, lblImeOrgEdG2, 10)
    DodPoleOpis("p-TD", 6, lblTDG1, txtTDG1, lblImeTDG1, 10)
    DodPoleOpis("p-TD", 6, lblTDG2, txtTDG2, lblImeTDG2, 10)
    ZavrsiGroup(390)
    NovGroup(grboxS, pnlLev, "p-skart")
    DodPoleOpis("p-OE", 6, lblOrgEdS, txtOrgEdS, lblImeOrgEdS, 10)
    DodPoleOpis("p-TD", 6, lblTDS1, txtTDS1, lblImeTDS1, 10)
    DodPoleOpis("p-TD", 6, lblTDS2, txtTDS2, lblImeTDS2, 10)
    ZavrsiGroup(390)
    NovBezGroup()
    ' The start date is added with its label, and the end date box is placed against that same
    ' lblOd row.
    DodPoleMe("datum", 8, lblOd, txtOd)
    DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
    ZavrsiNovBezGroup()

    NovContainer(pnlDesen)
    NovBezGroup()
    NadoluTekMe(0.01)
    DodPoleMe("prazen", 10, lblDanok, chDanok)
    DodPoleMe("prazen", 15, lblPrikVredn, chPrikVredn)
    ZavrsiNovBezGroup()

    DefContainer()
  End Sub

  ''' <summary>
  ''' Both checkboxes start checked, so with no user change IzvrsiPrikaz passes DaNe.Da for both
  ''' flags.
  ''' </summary>
  Protected Overrides Sub DrugoLoad()
    Me.ActiveControl = txtOrgEdR
    chDanok.Checked = True
    chDanok.Text = resTek.GetStrRob("mp-So_danok")
    chPrikVredn.Checked = True
    chPrikVredn.Text = resTek.GetStrRob("p-prik_vredn")
    IminjataPostavi()
  End Sub

  Private Sub IminjataPostavi()
    txtOrgEdR.Name = "tOrgEdR"
    txtTDR1.Name = "tTDR1"
    txtTDR2.Name = "tTDR2"
    txtOrgEdG.Name = "tOrgEdG"
    txtOrgEdG2.Name = "tOrgEdG2"
    txtTDG1.Name = "tTDG1"
    txtTDG2.Name = "tTDG2"
    txtOrgEdS.Name = "tOrgEdS"
    txtTDS1.Name = "tTDR1"
    txtTDS2.Name = "tTDS2"
    chDanok.Name = "cDanok"
    chPrikVredn.Name = "cPrikVredn"
  End Sub

  Protected Overrides Function TocnaVisina() As Integer
    Return ZgolemenaVisina(2.9)
  End Function

  Protected Overrides Sub NaknPoPotv()
  End Sub

  Protected Overrides Sub IzvrsiPrikaz()
    Dim vo, vd As String
    vo = ""
    vd = ""
    ' Each flag stays DaNe.Da unless its checkbox has been cleared.
    Dim otv, Prik_Neg As DaNe
    otv = DaNe.Da
    Prik_Neg = DaNe.Da
    ' The first codes are read before validation and are only extended after every check passes.
    Dim tr1, tg1, ts1, oeg As String
    tr1 = txtTDR1.Text
    tg1 = txtTDG1.Text
    ts1 = txtTDS1.Text
    oeg = txtOrgEdG.Text

    vo = Konv.ObjVoStr(txtOd.Value)
    vd = Konv.ObjVoStr(txtDo.Value)

    If Not chDanok.Checked Then otv = DaNe.Ne
    If Not chPrikVredn.Checked Then Prik_Neg = DaNe.Ne

    ' The checks run in this order: the unit for group R, then G, then S, then the document types
    ' for R, G and S. The first failure shows a message, moves focus and returns without calling
    ' the report.
    If txtOrgEdR.Text = "" Then
      Msg.Por("VnOrgEd")
      txtOrgEdR.Focus()
      Exit Sub
    End If
    ' Group G passes when at least one of its two unit boxes holds a value.
    If txtOrgEdG.Text = "" AndAlso txtOrgEdG2.Text = "" Then
      Msg.Por("VnOrgEd")
      If txtOrgEdG.Text = "" Then
        txtOrgEdG.Focus()
      Else
        txtOrgEdG2.Focus()
      End If
      Exit Sub
    End If
    If txtOrgEdS.Text = "" Then
      Msg.Por("VnOrgEd")
      txtOrgEdS.Focus()
      Exit Sub
    End If
    ' A document-type pair passes when either of its two boxes is filled.
    If txtTDR1.Text = "" AndAlso txtTDR2.Text = "" Then
      Msg.Por("VnTipDok")
      If txtTDR1.Text = "" Then
        txtTDR1.Focus()
      Else
        txtTDR2.Focus()
      End If
      Exit Sub
    End If
    If txtTDG1.Text = "" AndAlso txtTDG2.Text = "" Then
      Msg.Por("VnTipDok")
      If txtTDG1.Text = "" Then
        txtTDG1.Focus()
      Else
        txtTDG2.Focus()
      End If
      Exit Sub
    End If
    If txtTDS1.Text = "" AndAlso txtTDS2.Text = "" Then
      Msg.Por("VnTipDok")
      If txtTDS1.Text = "" Then
        txtTDS1.Focus()
      Else
        txtTDS2.Focus()
      End If
      Exit Sub
    End If
    ' Each non-empty second box is appended after a comma. For example, "01" and "02" become
    ' "01,02", while an empty second box leaves "01" unchanged.
    If txtTDR2.Text <> "" Then tr1 &= "," & txtTDR2.Text
    If txtTDG2.Text <> "" Then tg1 &= "," & txtTDG2.Text
    If txtOrgEdG2.Text <> "" Then oeg &= "," & txtOrgEdG2.Text
    If txtTDS2.Text <> "" Then ts1 &= "," & txtTDS2.Text

    ' The units for groups R and S go as single values, while group G's unit and every document
    ' type go as the joined lists. KadeIzv is passed through unchanged.
    IzvMater.PecRabNalPeriod(KadeIzv, txtOrgEdR.Text, tr1, oeg, tg1, txtOrgEdS.Text, ts1, vo, vd, otv, Prik_Neg)
  End Sub

  ''' <summary>
  ''' Returns the resource keys for the left-hand menu in the order they are listed.
  ''' </summary>
  Protected Overrides Function DefMeniLevo() As String()
    Return New String() {"a-otv-rabnal", "a-treb-proiz", "a-priem-proiz", "a-anal_rabnal", _
                         "a-pec_rabnal", "a-pec_rnal_per", "a-sostav", "a-pr_sostav", _
                         "a-semi_fix", "a-plan_pvosur", "a-potr_repro", "a-pvopo_rabnal", _
                         "a-pregl_fixtros", "a-potr_norm", "a-potr_sur", "a-proizv_votek", _
                         "a-pregl_sema_fixtros", "a-kalo_razl", "a-ceni_otst"}
  End Function

End Class
