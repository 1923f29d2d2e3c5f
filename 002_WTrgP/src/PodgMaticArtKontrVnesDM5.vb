' Collects the filters for a report on articles and passes them to IzvDM5.MaticArtKontrVnesDM5
' when the view is run. The filters are two date ranges, each with its own "all" box, plus an
' operator code, an abbreviated flag and a supplier code. NacrtajEkran builds the layout once: the
' two range groups and the operator field go on the left panel, and the abbreviated flag and
' supplier lookup go on the right. DrugoLoad then fills both ranges with today's date. Event
' handlers clear a range's "all" box when either of its dates changes, and they stop the two show
' boxes from being checked together.
Partial Public Class PodgMaticArtKontrVnesDM5

    Private GreskaProv As New ErrorProvider
    Private GrBoxVnes As New GroupBox
    Private lblOd As New Label
    Private lblDo As New Label
    ''' <summary>
    ''' Both ends of each range are built with OgranicuvanjaDatum.Nema, and no code in this form
    ''' compares a start date with its end date.
    ''' </summary>
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite As New OpstCheckBox
    Private lblch As New Label
    Private lblPrikaziVnes As New Label
    Private WithEvents chkPrikaziVnes As New OpstCheckBox
    Private lblOperator As New Label
    Private txtOperator As New OpstTextBox
    Private GrBoxIzm As New GroupBox
    Private lblOd_Kr As New Label
    Private lblDo_Kr As New Label
    Private WithEvents txtOd_Kr As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo_Kr As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private chSite_Kr As New OpstCheckBox
    Private lblch_Kr As New Label
    Private lblPrikaziIzm As New Label
    Private WithEvents chkPrikaziIzm As New OpstCheckBox
    Private lblSkrateno As New Label
    Private WithEvents chkSkrateno As New OpstCheckBox
    Private lblDob As New Label
    Private lblImeDob As New Label
    ''' <summary>
    ''' The lookup is given lblImeDob, the same label DodPoleOpisMe later places beside it, so both
    ''' calls must name the same label.
    ''' </summary>
    Private WithEvents txtDob As New TugaSifra("Komint", 6, lblImeDob, Nothing)

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        Me.OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)

        'ovde zapocnuva so crtanje
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        Me.NovContainer(Me.pnlLev)

        Me.NovGroup(GrBoxVnes, "po-dat-vnes")
        Me.DodPole("p-prik", 4, lblPrikaziVnes, chkPrikaziVnes)
        ' This makes the first group's show box the default choice, while chkPrikaziIzm starts
        ' unchecked.
        chkPrikaziVnes.Checked = True

        Me.DodPole("p-dat_vnes", 8, lblOd, txtOd)
        ' The end date is passed with lblOd again, so the start label serves the whole row.
        Me.DodPoleDesnoTxt(1, 8, lblOd, txtDo)

        Me.DodPole("prazen", 10, lblch, chSite)
        Me.ZavrsiGroup(400)

        Me.NovGroup(GrBoxIzm, "po-dat-izm")
        Me.DodPole("p-prik", 4, lblPrikaziIzm, chkPrikaziIzm)

        Me.DodPole("dat_izm", 8, lblOd_Kr, txtOd_Kr)
        Me.DodPoleDesnoTxt(1, 8, lblOd_Kr, txtDo_Kr)

        Me.DodPole("prazen", 10, lblch_Kr, chSite_Kr)
        Me.ZavrsiGroup(400)

        Me.NovBezGroup()

        Me.DodPoleMe("p-operator", 15, lblOperator, txtOperator)

        Me.ZavrsiNovBezGroup()

        Me.NovContainer(Me.pnlDesen)

        Me.NovBezGroup()

        Me.NadoluTekMe(2)
        Me.DodPoleMe("p-skraten", 4, lblSkrateno, chkSkrateno)

        Me.NadoluTekMe(2)

        Me.DodPoleOpisMe("m-dobavuvac", 6, lblDob, txtDob, lblImeDob, 15)

        Me.ZavrsiNovBezGroup()

        Me.DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        MyBase.ActiveControl = txtOd

        ' Both ranges start as the single day of today.
        Me.txtOd.Value = Date.Today()
        Me.txtDo.Value = Date.Today()
        chSite.Text = modPrv.resTek.GetStrRob("p-check")

        Me.txtOd_Kr.Value = Date.Today()
        Me.txtDo_Kr.Value = Date.Today()
        chSite_Kr.Text = modPrv.resTek.GetStrRob("p-check")

        grpKadePrikazi.Visible = False

    End Sub

    Protected Overrides Sub NaknPoPotv()
        MyBase.ActiveControl = txtOd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer

        Return 500

    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        ' Every filter is passed exactly as read, including both date ranges even when their "all"
        ' box is checked. Only the operator and supplier texts are trimmed, and the first argument
        ' is the fixed string "G".
        IzvDM5.MaticArtKontrVnesDM5("G", chSite.Checked, Me.txtOd.Value, Me.txtDo.Value, chSite_Kr.Checked, Me.txtOd_Kr.Value, Me.txtDo_Kr.Value, chkPrikaziVnes.Checked, chkPrikaziIzm.Checked, Me.txtOperator.Text.Trim(), chkSkrateno.Checked, txtDob.Text.Trim)
    End Sub

    ''' <summary>
    ''' This handler is shared by both ends of the first range, so editing either date clears its
    ''' "all" box.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.Checked = False
    End Sub

    ''' <summary>
    ''' This does the same for the second range and its chSite_Kr box.
    ''' </summary>
    Private Sub txtOd_Kr_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd_Kr.ValueChanged, txtDo_Kr.ValueChanged
        chSite_Kr.Checked = False
    End Sub

    ''' <summary>
    ''' Together with the handler below, this makes the two show boxes exclusive: checking one
    ''' clears the other, while unchecking one leaves the other alone, so both may end up clear.
    ''' Clearing the other box runs its handler with Checked False, which does nothing, so the two
    ''' handlers do not loop.
    ''' </summary>
    Private Sub chkPrikaziVnes_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkPrikaziVnes.CheckedChanged

        If chkPrikaziVnes.Checked = True Then
            chkPrikaziIzm.Checked = False
        End If

    End Sub

    Private Sub chkPrikaziIzm_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkPrikaziIzm.CheckedChanged

        If chkPrikaziIzm.Checked = True Then
            chkPrikaziVnes.Checked = False
        End If

    End Sub

End Class
