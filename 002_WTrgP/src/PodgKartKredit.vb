' A report parameter form that collects an organisational unit code, a user code, a credit number,
' a date range and two check boxes, then requests the report. NacrtajEkran lays out the controls,
' DrugoLoad fills in defaults, and IzvrsiPrikaz reads the inputs and passes them to
' IzvEdnost.PreglKartKredit.
Imports System.Windows.Forms

Public Class PodgKartKredit
    Inherits WTrgP.PodgOpst

    Private GreskaProv As New ErrorProvider
    Private WithEvents txtDatumOd As DatumTextBox
    Private WithEvents txtSifra_Kor As TugaSifra
    Private WithEvents txtDatumDo As DatumTextBox
    Private WithEvents chUplata As OpstCheckBox
    Private WithEvents txtBrKredit As NumTextBox
    Private WithEvents chRata As OpstCheckBox
    Private WithEvents txtSifOE As TugaSifra
    Private lblSifOE As New Label, lblImeOE As New Label
    Private lblSifra_kor As New Label, lblImeKor As New Label, lblBrKredit As New Label
    Private lblDatumOd As New Label, lblDatumDo As New Label
    Private grboxKojIzvestaj As GroupBox

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        ' The code lengths given here (3 and 8) match the field widths used for the same controls
        ' in NacrtajEkran, so changing one should change the other.
        txtSifOE = New TugaSifra("OrgEd", 3, lblImeOE, Nothing)
        txtSifra_Kor = New TugaSifra("KartKor", 8, lblImeKor, Nothing)
        txtBrKredit = New NumTextBox
        txtDatumOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDatumDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        chRata = New OpstCheckBox
        chUplata = New OpstCheckBox
        grboxKojIzvestaj = New GroupBox
        InitializeComponent()
    End Sub

    Protected Overrides Function DaliMozePrekin() As Boolean
        Return True
    End Function

    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & "PreglRes"
    End Function
    Protected Overrides Sub NacrtajEkran()

        ' The error provider is tied to this form so it can mark the form's own controls.
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        NovContainer(pnlLev)
        NovBezGroup()
        '-------------------------------------------------------------------------------------
        NadoluTekMe(0.5)
        DodPoleOpisMe("p-OE", 3, lblSifOE, txtSifOE, lblImeOE, 30)
        DodPoleOpisMe("m-sifkor", 8, lblSifra_kor, txtSifra_Kor, lblImeKor, 20)
        DodPoleMe("m-brkredit", 8, lblBrKredit, txtBrKredit)
        DodPoleMe("m-datod", 8, lblDatumOd, txtDatumOd)
        DodPoleMe("m-datdo", 8, lblDatumDo, txtDatumDo)
        ZavrsiNovBezGroup()

        NovGroupCheckBox(grboxKojIzvestaj, pnlLev, "")
        DodPoleCheckBox("so-rati", chRata)
        DodPoleCheckBox("p-uplati", chUplata)
        ZavrsiGroupCheckBox(240)

        NovContainer(pnlDesen)
        '-------------------------------------------------------------------------------------
        DefContainer()


    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifOE
        btnEkran.Checked = True

        ' With no user change the date range spans twenty years centred on today.
        txtDatumOd.Value = Date.Today.AddYears(-10)
        txtDatumDo.Value = Date.Today.AddYears(10)

        ' Both boxes start checked, which IzvrsiPrikaz maps to the "X" report kind.
        chRata.Checked = True
        chUplata.Checked = True
    End Sub

    Private Sub IminjataPostavi()

    End Sub

    Protected Overrides Function TocnaVisina() As Int32
        Return 500
    End Function

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtSifOE
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        ' The check boxes map to a one-letter kind: only chRata gives "R", only chUplata gives
        ' "U", and both checked or both cleared leave "X".
        Dim VidPodat As String = "X"
        If chRata.Checked = True AndAlso chUplata.Checked = False Then
            VidPodat = "R"
        ElseIf chRata.Checked = False AndAlso chUplata.Checked = True Then
            VidPodat = "U"
        End If
        ' The credit number goes through Konv.ObjVoInt rather than being parsed directly.
        IzvEdnost.PreglKartKredit(KadeIzv, txtSifOE.Text, txtSifra_Kor.Text, Konv.ObjVoInt(txtBrKredit.Text), txtDatumOd.Value, txtDatumDo.Value, False, VidPodat)
    End Sub

End Class
