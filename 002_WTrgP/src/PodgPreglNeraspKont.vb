''' <summary>
''' Collects filters for the IzvNal.PreglNeraspKonta report. The filters are an order-type code, a
''' required date range, an account and a choice between two radio options. NacrtajEkran builds one
''' group of fields and one radio group. DrugoLoad selects the first option, hides the XLS button
''' and moves focus to the order-type field. NaknPoPotv clears the code and account fields after
''' confirmation and restores the same defaults. IzvrsiPrikaz turns the radio choice into a
''' one-letter code and passes it on.
''' </summary>
Public Class PodgPreglNeraspKont
    Inherits WTrgP.PodgOpst

#Region "Declarations"

    Dim GreskaProv As New ErrorProvider
#End Region

    Public Sub New(ByVal AktMoznost As String)
        MyBase.new("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImaCrystal() As Boolean
        Return False
    End Function

#Region "Labeli"
    Private lblNalog As New Label
    Private lblImeNalog As New Label
    Private WithEvents txtNalog As New TugaSifra("TipNal", 6, lblImeNalog, Nothing)
    Private lblDatumOd As New Label
    Private lblDatumDo As New Label
    Private WithEvents txtDatumOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Standardno)
    Private WithEvents txtDatumDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Standardno)
    Private lblKonto As New Label
    Private txtKonto As New OpstTextBox
    Private grpBox As New GroupBox
    Private grboxOpc As New GroupBox
    Private lblHier As New Label
    Private WithEvents rbHier As New OpstRadioButton
    Private lblRegion As New Label
    Private WithEvents rbRegion As New OpstRadioButton

#End Region

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        'postavuvanje na parametrite za formata
        OpstiPodatociForma("meni-art", 550, fontTekNum, 9, 620)
        SetirajParamForma(TipoviMaski.Mala)
        NovContainer(pnlLev)

        NovGroup(grpBox)
        DodPoleOpis("m-SifNal", 6, lblNalog, txtNalog, lblImeNalog, 10)
        DodPole("m-datod", 8, lblDatumOd, txtDatumOd)
        DodPole("m-datdo", 8, lblDatumDo, txtDatumDo)
        DodPole("m-kto", 6, lblKonto, txtKonto)
        NadoluTekMe(0.1)
        ZavrsiGroup(400)

        NovGroupRadio(grboxOpc, pnlLev, "prazen")
        DodPoleRadio("p-poart", rbHier)
        DodPoleRadio("p-po_reg", rbRegion)
        ZavrsiGroupRadio(190)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()

        rbHier.Checked = True
        btnXLS.Visible = False
        'stavanje na kursor na kontrola
        DefKontrola()
    End Sub

    Protected Overrides Function PregledKadeFors() As String
        ' The report target code is fixed at "G".
        Return "G"
    End Function
    Protected Overrides Function TocnaVisina() As Integer
        ' A fixed height of 420 is returned.
        Return 420
    End Function
    Private Sub DefKontrola()
        ActiveControl = txtNalog
    End Sub

    Protected Overrides Sub NaknPoPotv()
        txtNalog.Text = ""
        txtKonto.Text = ""
        rbHier.Checked = True
        DefKontrola()
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        Dim lNum As Boolean = True
        Dim StrPODART As String = ""
        ' The region option gives "R" and rbHier gives "A". If neither option is checked, the
        ' string stays empty.
        If rbRegion.Checked = lNum Then
            StrPODART = "R"
        ElseIf rbHier.Checked = lNum Then
            StrPODART = "A"
        End If
        ' The code and account are trimmed, and the date values are passed as they are.
        IzvNal.PreglNeraspKonta(KadeIzv, txtNalog.Text.Trim, txtDatumOd.Value, txtDatumDo.Value, _
        txtKonto.Text.Trim, StrPODART)
    End Sub
End Class
