' Parameter form for the IzvDM5.PromDenOrgN report. The constructor creates the controls,
' NacrtajEkran lays them out on pnlLev, DrugoLoad seeds the start date and the checkbox text, and
' IzvrsiPrikaz reads the values back and passes them on. Ticking chSite sends no date range, and
' editing either date clears that tick again.
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports WTrgP.TekProm
Imports WTrgP.Konv
Imports System.Windows.Forms

Public Class PodgPromDenOrgNacPlak

    ''' <summary>
    ''' The field controls are created here, before InitializeComponent and NacrtajEkran, because
    ''' those later steps place them by reference.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, False)

        GreskaProv = New System.Windows.Forms.ErrorProvider
        lblOd = New System.Windows.Forms.Label
        lblDo = New System.Windows.Forms.Label
        txtOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

        chSite = New OpstCheckBox
        lblch = New System.Windows.Forms.Label
        lblSifra_Nac = New System.Windows.Forms.Label
        lstSifra_Nac = New OpstTugaComboBox("NacPlak", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)

        lblOrgEd = New System.Windows.Forms.Label
        lblImeOrgEd = New System.Windows.Forms.Label
        txtOrgEd = New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Protected Overrides Sub NacrtajEkran()
        Me.GreskaProv.ContainerControl = Me
        OpstiPodatociForma("-", 550, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Sredna)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.5)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' txtDo is added against lblOd rather than its own label, so both dates share the start
        ' date's caption.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblch, chSite)

        DodPoleMe("nacin-plak", 18, lblSifra_Nac, lstSifra_Nac)

        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd

        ' The start date defaults to PrvDatumGod of today, while txtDo keeps whatever default
        ' DatumTextBox gives it.
        txtOd.Value = PrvDatumGod(System.DateTime.Today)
        chSite.Text = resTek.GetStrRob("p-check")
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 620
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim dtOd As String, dtDo As String

        ' When chSite is ticked, both String locals stay unassigned, so Nothing is passed to
        ' PromDenOrgN for each date.
        If chSite.Checked = False Then
            dtOd = txtOd.Value.ToString
            dtDo = txtDo.Value.ToString
        End If

        IzvDM5.PromDenOrgN(KadeIzv, dtOd, dtDo, txtOrgEd.Text, lstSifra_Nac.SelektiranaSifra.Trim)
    End Sub

    ''' <summary>
    ''' Handles both date boxes, so any change to the range unticks chSite and the typed dates are
    ''' what IzvrsiPrikaz sends.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged, txtOd.ValueChanged
        chSite.Checked = False
    End Sub

End Class
