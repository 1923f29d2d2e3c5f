' Collects parameters for a report from a form built on PodgOpst, which runs in one of two modes
' chosen by the constructor flag. In one mode the form has a from/to partner range, a date range
' and a punkt code, and the values go to IzvOtkup.PreglOtkup. In the other mode it has a single
' partner, a date range and a checkbox, and the values go to IzvOtkup.PreglMaslenost. NacrtajEkran
' lays out the fields, DrugoLoad sets the defaults, and IzvrsiPrikaz sends the values on.
Imports WTrgP
Imports BralaRix.TekProm
Imports System.Data.OleDb

Imports System.Reflection.Assembly
Imports System.Resources
Imports Ops = System.StringComparison


Namespace Global.WTrgP
Public Class PodgOtkup
    Inherits PodgOpst

    Private GreskaProv As ErrorProvider = New ErrorProvider
    Private lblOd As Label = New Label, lblDo As Label = New Label, lblCh As Label = New Label, lblKooperantDo As Label = New Label, _
        lblImeKooperantDo As Label = New Label, lblKooperant As Label = New Label, lblImeKooperant As Label = New Label
    ''' <summary>
    ''' Both partner code boxes look up "Komint" codes of width 6. Each writes the name it finds
    ''' into its own label and reports errors through the shared GreskaProv.
    ''' </summary>
    Private WithEvents txtSifra_Kup As New TugaSifra("Komint", 6, lblImeKooperant, GreskaProv, True)
    Private WithEvents txtSifra_KupDo As New TugaSifra("Komint", 6, lblImeKooperantDo, GreskaProv, True)
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema), txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private chSite As New OpstCheckBox
    ''' <summary>
    ''' The mode flag is fixed by the constructor. It decides which fields NacrtajEkran adds, the
    ''' height TocnaVisina returns and which report IzvrsiPrikaz runs.
    ''' </summary>
    Private bDaliPreglOtkup As Boolean

    Private lblDetalno As New Label
    Private lblZbirno As New Label

    Private WithEvents chDetalno As New OpstRadioButton, chZbirno As New OpstRadioButton

    Private lblKDrugo1 As New Label, lblImeKDrugo1 As New Label
    Private WithEvents txtKDrugo1 As New TugaSifra("KDrugo1", 6, lblImeKDrugo1, GreskaProv)


    Sub New(ByVal AktMoznost As String, Optional ByVal DaliPreglOtkup As Boolean = False)
        MyBase.New("", AktMoznost)
        InitializeComponent()
        bDaliPreglOtkup = DaliPreglOtkup
    End Sub
    Protected Overrides Function ImeIzvestaj() As String
        If bDaliPreglOtkup Then Return "" Else Return ""
    End Function
    Protected Overrides Function ImeInterno() As String
        Return ""
    End Function
    Protected Overrides Function PregledKadeDef() As String
        Return "G"
    End Function
    Protected Overrides Sub NacrtajEkran()
        ' Ties the shared error provider to this form so errors from the code boxes show on it.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-kart_art", 380, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe("kooperant", 6, lblKooperant, txtSifra_Kup, lblImeKooperant, 30)
        If bDaliPreglOtkup Then
            DodPoleOpisMe("kooperant-do", 6, lblKooperantDo, txtSifra_KupDo, lblImeKooperantDo, 30)
        End If
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' The To date goes on the same row to the right of From and reuses lblOd, so the pair
        ' shares one caption.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        If bDaliPreglOtkup = False Then
            DodPoleMe("prazen", 10, lblCh, chSite)
        End If
        If bDaliPreglOtkup Then
            DodPoleOpisMe("punkt", 6, lblKDrugo1, txtKDrugo1, lblImeKDrugo1, 10)
        End If
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        chSite.Text = resTek.GetStrRob("p-check")
        txtOd.Value = DatVre.PrvDatumGod(Now)
        IminjataPostavi()
        Me.ActiveControl = txtSifra_Kup
        ' Both radio buttons move 65 units left and their labels shrink by the same amount, which
        ' keeps the pairs aligned. Zbirno is the default choice.
        chZbirno.Left -= 65
        chDetalno.Left -= 65
        lblZbirno.Width -= 65
        lblDetalno.Width -= 65
        chZbirno.Checked = True
    End Sub
    Private Sub IminjataPostavi()
        btnEkran.Name = "bEkran"
        btnPreview.Name = "bPreview"
        btnPrint.Name = "bPrint"
    End Sub
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtSifra_Kup
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        ' The taller height leaves room for the extra partner-to and punkt rows added in this
        ' mode.
        If bDaliPreglOtkup Then Return 520 Else Return 420
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        If bDaliPreglOtkup Then
            IzvOtkup.PreglOtkup(KadeIzv, txtSifra_Kup.Text, txtSifra_KupDo.Text, txtOd.Value, txtDo.Value, txtKDrugo1.Text)
        Else
            Dim DatOd, DatDo As String
            ' With the checkbox unchecked, the dates are passed as text. With it checked, both are
            ' passed as empty strings, so no date range is sent.
            If chSite.Checked = False Then
                DatOd = Convert.ToString(txtOd.Value)
                DatDo = Convert.ToString(txtDo.Value)
            Else
                DatOd = ""
                DatDo = ""
            End If
            IzvOtkup.PreglMaslenost(KadeIzv, txtSifra_Kup.Text, DatOd, DatDo)
        End If

    End Sub

    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        txtOd.ValueChanged, txtDo.ValueChanged
        ' Editing either date unchecks the checkbox, so a typed date always makes the report use
        ' the range.
        chSite.CheckState = CheckState.Unchecked
    End Sub
    Protected Overrides Function DefMeniLevo() As String()
        Dim IzborTel() As String
        ' Pom(3) declares four entries, indices 0 to 3, and the first one is left empty.
        Dim Pom(3), IzborTel1() As String
        Pom(0) = ""
        Pom(1) = "a-sost_ambalaza"
        Pom(2) = "a-kart_ambalaza"
        Pom(3) = "a-spec_sostamb"

        IzborTel = Pom

        Return IzborTel
    End Function



End Class
End Namespace
