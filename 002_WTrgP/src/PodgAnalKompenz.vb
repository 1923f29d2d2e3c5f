' Sets up a report form, derived from PodgOpst, that collects a compensation number range, a date
' range, a partner code and a yes/no option, then passes them to IzvFin.AnalKompenz. The
' constructor creates every control before NacrtajEkran lays them out on pnlLev. DrugoLoad sets
' the focus, the start date default and the checkbox caption. IzvrsiPrikaz converts the field
' contents into typed arguments: integers for the numbers, strings for the dates and a DaNe value
' for the checkbox. The two Validating handlers trim the number fields when focus leaves them.
Imports System.ComponentModel

Public Class PodgAnalKompenz
    Inherits PodgOpst

    Private WithEvents txtDo As DatumTextBox
    Private WithEvents txtBrKompOd, txtBrKompDo As NumTextBox
    Private WithEvents txtKomint As TugaSifra
    Private WithEvents chPoPatnik As OpstCheckBox
    Private WithEvents txtOd As DatumTextBox

    Private GreskaProv As ErrorProvider
    Private lblBrKompOd, lblBrKompDo, lblOd, lblDo, lblKomint, lblImeKomint As Label, _
            lblPoPatnik As Label

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        GreskaProv = New ErrorProvider

        lblBrKompOd = New Label
        lblBrKompDo = New Label
        txtBrKompOd = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 6)
        txtBrKompDo = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 6)

        lblOd = New Label
        lblDo = New Label
        txtOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

        lblKomint = New Label
        lblImeKomint = New Label
        txtKomint = New TugaSifra("Komint", 6, lblImeKomint, Nothing)

        lblPoPatnik = New Label
        chPoPatnik = New OpstCheckBox

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return "ANALITIKA NA KOMPENZACII"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        'Podesuvanja na forma
        OpstiPodatociForma("meni-anal_fin_dok", 550, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Mala)

        NovContainer(pnlLev)
        '----------------------
        'Prva grupa
        NovBezGroup()
        NadoluTekMe(0.1)

        DodPoleMe("p-br_komp", 6, lblBrKompOd, txtBrKompOd)

        ' The upper bound is placed with lblBrKompOd, the lower bound's label, so both numbers
        ' form one range row. The same applies to the dates with lblOd.
        DodPoleMeDesnoTxt(1, 6, lblBrKompOd, txtBrKompDo)

        DodPoleMe("datum", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

        DodPoleOpisMe("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)

        DodPoleMe("prazen", 18, lblPoPatnik, chPoPatnik)

        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()
        '--------------------

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtBrKompOd

        ' Only the start date gets a default, taken from the current time. The end date starts
        ' empty.
        txtOd.Value = PrvDatumGod(Now)
        chPoPatnik.Text = resTek.GetStrRob("p-prik_patnik")
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = Me.txtBrKompOd
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        ' dodNov is never changed and stays True, so the test below reduces to checking
        ' chPoPatnik.Checked.
        Dim dodNov As Boolean = True
        Dim BrKompOd, BrKompDo As Integer
        Dim Od, Do_ As String
        Dim VoRazmisl As DaNe = DaNe.Ne

        ' The text is trimmed before conversion, so surrounding spaces never reach Konv.ObjVoInt.
        BrKompOd = Konv.ObjVoInt(Me.txtBrKompOd.Text.Trim)
        BrKompDo = Konv.ObjVoInt(Me.txtBrKompDo.Text.Trim)

        Od = Me.txtOd.Value
        Do_ = Me.txtDo.Value

        ' VoRazmisl begins as DaNe.Ne and becomes DaNe.Da only when the checkbox is checked.
        ' Unchecked, the report receives Ne.
        If Me.chPoPatnik.Checked = dodNov Then VoRazmisl = DaNe.Da

        ' Unlike the numbers, the partner code is passed as trimmed text rather than converted.
        IzvFin.AnalKompenz(KadeIzv, BrKompOd, BrKompDo, Od, Do_, _
            Me.txtKomint.Text.Trim, VoRazmisl)
    End Sub
    ''' <summary>
    ''' The handler only trims the text and never sets e.Cancel, so focus can always leave the
    ''' field. The shown text then matches what IzvrsiPrikaz converts.
    ''' </summary>
    Private Sub txtBrKompOd_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtBrKompOd.Validating
        txtBrKompOd.Text = Trim(txtBrKompOd.Text)
    End Sub
    Private Sub txtBrKompDo_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtBrKompDo.Validating
        txtBrKompDo.Text = Trim(txtBrKompDo.Text)
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' The first menu key is an empty string and the other four are named keys.
        DefMeniLevo = New String() {"", "a-ispfakt", "a-kalk", "a-analmatdok", "a-napl"}
    End Function

End Class
