''' <summary>
''' A parameter form that collects a document date range, an organisational unit, two order types
''' and an optional order number, then passes them to IzvEdnost.ImportSporedba. The constructor
''' creates the controls. NacrtajEkran lays out the date and unit fields as an ungrouped block and
''' the order fields inside grboxNarDok. DrugoLoad fills in defaults, and IzvrsiPrikaz reads the
''' trimmed values back.
''' </summary>
Public Class NorrelorSporKolicDokScan
    Inherits NorrelorOpst
    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        GreskaProv = New System.Windows.Forms.ErrorProvider

        grboxOsn = New System.Windows.Forms.GroupBox
        grboxNarDok = New System.Windows.Forms.GroupBox
        grboxNarScan = New System.Windows.Forms.GroupBox

        lblOd = New System.Windows.Forms.Label
        lblDo = New System.Windows.Forms.Label
        txtOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        lblOrgEd = New System.Windows.Forms.Label
        lblImeOrgEd = New System.Windows.Forms.Label
        txtOrgEd = New TugaSifra("OrgEd", 3, lblImeOrgEd, Nothing)

        lblTipNarDok = New System.Windows.Forms.Label
        lblImeNarDok = New System.Windows.Forms.Label
        txtTipNarDok = New TugaSifra("TipNarac", 3, lblImeNarDok, Nothing, False)
        lblBrojNarDok = New System.Windows.Forms.Label
        txtBrojNarDok = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)

        lblTipNarScan = New System.Windows.Forms.Label
        lblImeNarScan = New System.Windows.Forms.Label
        txtTipNarScan = New TugaSifra("TipNarac", 3, lblImeNarScan, Nothing, False)

        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub

#Region " funkcii "
    Protected Overrides Function ImeIzvestaj() As String
        Return "SPOREDBA NA KOLI^INI PODOKUMENT I PO KENIRAWE"
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("", 250, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' txtDo goes on the same row to the right of txtOd and is added with lblOd rather than a
        ' label of its own, so the range shows a single caption.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleOpisMe("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        NadoluTekMe(1)
        ZavrsiNovBezGroup()
        NovGroup(grboxNarDok)
        DodPoleOpis("tip_narac_dok", 3, lblTipNarDok, txtTipNarDok, lblImeNarDok, 15)
        DodPole("p-br_naracka", 5, lblBrojNarDok, txtBrojNarDok)
        NadoluTek(1)
        DodPoleOpis("tip_narac_scan", 3, lblTipNarScan, txtTipNarScan, lblImeNarScan, 15)
        ZavrsiGroup(390)
        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 450
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOd
        ' The start date defaults to one week before today; run on the 10th, it shows the 3rd. The
        ' end date is left as its control sets it.
        txtOd.Value = Today.AddDays(-7)
        ' The unit and order-type codes below are only starting values, and the user can overwrite
        ' them before IzvrsiPrikaz reads the trimmed text.
        txtOrgEd.Text = "1"
        txtTipNarDok.Text = "21"
        txtTipNarScan.Text = "89"
    End Sub


    Protected Overrides Sub IzvrsiPrikaz()
        ' Both dates become strings through Konv.ObjVoStr, so ImportSporedba receives text rather
        ' than Date values.
        Dim Od As String = Konv.ObjVoStr(txtOd.Value)
        Dim Do1 As String = Konv.ObjVoStr(txtDo.Value)
        ' The arguments go in a different order from the screen: the unit, the document order
        ' type, the scan order type, the date range, and last the order number. An empty number
        ' box is passed as an empty string.
        IzvEdnost.ImportSporedba("G", txtOrgEd.Text.Trim, txtTipNarDok.Text.Trim, txtTipNarScan.Text.Trim, Od, Do1, txtBrojNarDok.Text.Trim)
    End Sub


#End Region

End Class
