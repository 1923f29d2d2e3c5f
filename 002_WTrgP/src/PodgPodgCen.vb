' Collects the parameters for a pricing report by subgroup, then passes them to
' IzvMatic.AvtoCenPodgr. The parameters are a buyer-type range, a subgroup range, a group, a
' margin range, a sort choice and a column-order flag. NacrtajEkran must open each block
' (NovContainer, NovBezGroup, NovGroupRadio) before adding fields, and close it before
' DefContainer. The Validating handlers trim the lookup boxes in place. IzvrsiPrikaz trims every
' text value again and turns the radio choice into a one-letter sort code.
Imports System.IO, System.Data.SqlClient, System.ComponentModel

Public Class PodgPodgCen : Inherits PodgOpst

    Private GreskaProv As New ErrorProvider

    Private lblPodg As New Label
    Private lblImePodg As New Label
    ''' <summary>
    ''' Each lookup box gets its own name label through the constructor, and each From/To pair uses
    ''' the same source name and width.
    ''' </summary>
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)

    Private lblPodgDo As New Label
    Private lblImePodgDo As New Label
    Private WithEvents txtPodgDo As New TugaSifra("Podgrupi", 6, lblImePodgDo, Nothing)


    Private lblTipKup As New Label
    Private lblImeKup As New Label
    Private WithEvents txtTipKup As New TugaSifra("Gtipkup", 11, lblImeKup, True, Nothing)

    Private lblTipKupDo As New Label
    Private lblImeKupDo As New Label
    Private WithEvents txtTipKupDo As New TugaSifra("Gtipkup", 11, lblImeKupDo, True, Nothing)

    Private lblGr As New Label
    Private lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)

    Private lblMarza As New Label
    ''' <summary>
    ''' The margin bounds go out as trimmed text, so a box left empty sends an empty string.
    ''' </summary>
    Private WithEvents txtMarzaOd As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private WithEvents txtMarzaDo As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)


    Private WithEvents optPoSifra As New OpstRadioButton
    Private WithEvents optPoIme As New OpstRadioButton
    Private grboxPodredi As New GroupBox
    Private lblSvrtiGi As New Label
    Private WithEvents chSvrtiGi As New OpstCheckBox

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-zal_po_oe", 550, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.1)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 8, lblTipKup, txtTipKup, lblImeKup, 10)
        DodPoleOpisMe("do", 8, lblTipKupDo, txtTipKupDo, lblImeKupDo, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        DodPoleOpisMe("do", 6, lblPodgDo, txtPodgDo, lblImePodgDo, 10)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleMe("mp-Uces", 6, lblMarza, txtMarzaOd)
        ' Reuses lblMarza, so the upper bound sits on the same row as the lower bound instead of
        ' getting a label of its own.
        DodPoleMeDesnoTxt(1, 6, lblMarza, txtMarzaDo)
        ZavrsiNovBezGroup()
        NovGroupRadio(grboxPodredi, pnlLev, "p-sortiraj")
        DodPoleRadio("Sifra", optPoSifra)
        DodPoleRadio("Ime", optPoIme)
        ' Sorting by code is the default, so IzvrsiPrikaz sends "S" unless the user picks sorting
        ' by name.
        optPoSifra.Checked = True
        ZavrsiGroupRadio(190)
        DodPoleMe("prazen", 16, lblSvrtiGi, chSvrtiGi)
        chSvrtiGi.Text = resTek.GetString("p-red_vo_kolona")
        ' Must run after ZavrsiGroupRadio so the group box has its final size. For example, a
        ' group at Top 100 with Height 80 puts the checkbox row at 190.
        lblSvrtiGi.Top = grboxPodredi.Top + grboxPodredi.Height + 10
        chSvrtiGi.Top = lblSvrtiGi.Top
        NovContainer(pnlDesen)
        DefContainer()

        
    End Sub

    Protected Overrides Sub DrugoLoad()
        ' Focus starts on the first range field, both on load and after confirmation (NaknPoPotv).
        Me.ActiveControl = txtTipKup
        lblTipKupDo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        lblPodgDo.TextAlign = System.Drawing.ContentAlignment.MiddleRight

    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtTipKup
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(1)

    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        ' Comparing against True is the same as testing optPoIme.Checked. Name selected gives "I";
        ' anything else gives "S".
        Dim lOptPoIme As Boolean = True
        Dim ImePoProd As String = "S"
        If optPoIme.Checked = lOptPoIme Then ImePoProd = "I"


        ' Arguments follow the on-screen ranges in From/To pairs. Empty boxes pass empty strings,
        ' and the column-order checkbox goes through as a Boolean.
        IzvMatic.AvtoCenPodgr(KadeIzv, txtTipKup.Text.Trim, txtTipKupDo.Text.Trim, txtPodg.Text.Trim, txtPodgDo.Text.Trim, txtGr.Text.Trim, txtMarzaOd.Text.Trim, txtMarzaDo.Text.Trim, ImePoProd, chSvrtiGi.Checked)
    End Sub
    ''' <summary>
    ''' Trimming here means the box shows the same value that IzvrsiPrikaz later sends.
    ''' </summary>
    Private Sub txtGr_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtGr.Validating
        txtGr.Text = Trim(txtGr.Text)
    End Sub

    Private Sub txtPodg_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtPodg.Validating
        txtPodg.Text = Trim(txtPodg.Text)

    End Sub

    Private Sub txtPodgDO_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtPodgDo.Validating
        txtPodgDo.Text = Trim(txtPodgDo.Text)

    End Sub

    Private Sub txtTipKup_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtTipKup.Validating
        txtTipKup.Text = Trim(txtTipKup.Text)
    End Sub

    Private Sub txtTipKupDo_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtTipKupDo.Validating
        txtTipKupDo.Text = Trim(txtTipKupDo.Text)

    End Sub

    Private VratiCekirano As String

    ''' <summary>
    ''' Builds the left-menu key list in a fixed order and returns it as an array for the base form.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim w As New List(Of String)
        w.Add("")
        w.Add("a-pregorg")
        w.Add("a-pregart")
        w.Add("a-kartart")
        w.Add("a-pregtipdok")
        w.Add("a-analmatdok")
        w.Add("a-ispfakt")
        w.Add("a-kalk")
        Return w.ToArray()
    End Function


End Class
