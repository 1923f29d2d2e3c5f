' Collects filter criteria for a report of documents by client and passes them to
' IzvMater.PreglDokKlient. The constructor creates every field control before calling
' InitializeComponent. NacrtajEkran then places the controls on the left panel: filter fields
' first, then a group of four radio buttons. DrugoLoad fills in defaults. IzvrsiPrikaz reads the
' controls, turns checkbox and radio states into the code letters the report call expects, and
' runs the report. Editing either date clears the "all" checkbox, and selecting or leaving the
' client radio switches the output button.
Option Strict Off
Option Explicit On

Imports System.windows.forms

Public Class PodgDokKlient

    Private GreskaProv As New ErrorProvider ' Instanca na ErrorProvider

    Public Sub New(ByVal AktMoznost As String)
        ' Passes an empty string and the menu option straight to the base constructor.
        MyBase.New("", AktMoznost)

        lblOrgEd = New System.Windows.Forms.Label
        lblImeOrgEd = New System.Windows.Forms.Label
        ' The organisational-unit and document-type code boxes get Nothing as their error
        ' provider. Only the two client code boxes share GreskaProv.
        txtOrgEd = New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
        lblOd = New System.Windows.Forms.Label
        lblDo = New System.Windows.Forms.Label
        txtOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        chSite = New OpstCheckBox
        chDatVnes = New OpstCheckBox
        lblTipDok = New System.Windows.Forms.Label
        lblImeTipDok = New System.Windows.Forms.Label
        txtTipDok = New TugaSifra("TipDok", 6, lblImeTipDok, Nothing)
        lblBrDok = New System.Windows.Forms.Label
        txtBrDokOd = New OpstTextBox
        txtBrDokDo = New OpstTextBox
        lblch = New System.Windows.Forms.Label
        lblch1 = New System.Windows.Forms.Label
        lblSif_KlientOd = New System.Windows.Forms.Label
        lblIme_KlientOd = New System.Windows.Forms.Label
        txtSif_KlientOd = New TugaSifra("Klienti", 6, lblIme_KlientOd, GreskaProv)
        lblSif_KlientDo = New System.Windows.Forms.Label
        lblIme_KlientDo = New System.Windows.Forms.Label
        txtSif_KlientDo = New TugaSifra("Klienti", 6, lblIme_KlientDo, GreskaProv)
        lblOperator = New System.Windows.Forms.Label
        txtOperator = New OpstTextBox
        lblPoDok = New System.Windows.Forms.Label
        lblPoKlient = New System.Windows.Forms.Label
        lblPoPoeni = New System.Windows.Forms.Label
        lblSobraniPoeni = New System.Windows.Forms.Label
        rPoDok = New System.Windows.Forms.RadioButton
        rPoKlient = New System.Windows.Forms.RadioButton
        rPoPoeni = New System.Windows.Forms.RadioButton
        rSobraniPoeni = New System.Windows.Forms.RadioButton
        grboxSelect = New System.Windows.Forms.GroupBox

        Me.InitializeComponent()

    End Sub

    Protected Overrides Function ImeInterno() As String
        ' The internal name is ImeNaUserot with "DokKlient" appended.
        ImeInterno = ImeNaUserot + "DokKlient"
    End Function

    Protected Overrides Sub NacrtajEkran()

        ' An ErrorProvider needs its ContainerControl set before it can show error icons beside
        ' this form's controls.
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("", 550, fontTekNum, 9, 880)

        SetirajParamForma(TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovBezGroup()

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        NadoluTekMe(0.5)

        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' lblOd is passed again instead of lblDo, so the "to" date shares the "from" date's label
        ' row.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

        DodPoleMe("prazen", 9, lblch, chSite)
        DodPoleMeDesnoTxt(1, 9, lblch, chDatVnes)

        NadoluTekMe(0.5)

        DodPoleOpisMe("p-TD", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)

        DodPoleMe("m-brdok", 6, lblBrDok, txtBrDokOd)
        DodPoleMeDesnoTxt(1, 6, lblBrDok, txtBrDokDo)

        DodPoleOpisMe("m-klientod", 6, lblSif_KlientOd, txtSif_KlientOd, lblIme_KlientOd, 10)
        DodPoleOpisMe("m-klientdo", 6, lblSif_KlientDo, txtSif_KlientDo, lblIme_KlientDo, 10)

        DodPoleMe("p-operator", 6, lblOperator, txtOperator)

        ZavrsiNovBezGroup()

        ' Opens the radio group. Its entries below are ordered by document, collected points, by
        ' client, paid points, which differs from the order of the fields.
        NovGroupRadio(grboxSelect, pnlLev, "prazen")

        DodPole("p-po_dok", 6, lblPoDok, rPoDok)
        DodPole("sobr-poeni", 6, lblSobraniPoeni, rSobraniPoeni)
        DodPole("p-po_klient", 6, lblPoKlient, rPoKlient)
        DodPole("m-isplpoeni", 6, lblPoPoeni, rPoPoeni)

        ZavrsiGroupRadio(240)

        NadoluTekMe(1.5)
        NovContainer(pnlDesen)
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtOrgEd

        chSite.Text = resTek.GetStrRob("p-check")
        ' The start date defaults to the value of PrvDatumMesec for the current date. The end date
        ' is left unchanged.
        txtOd.Value = PrvDatumMesec(Now())
        chDatVnes.Text = resTek.GetStrRob("p-po_datvnes")
        IminjataPostavi()
        ' Selecting per-document grouping by default leaves TipEd empty in IzvrsiPrikaz.
        rPoDok.Checked = True

    End Sub

    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtTipDok.Name = "tTipDok"
        txtBrDokOd.Name = "tBrDokOd"
        txtBrDokDo.Name = "tBrDokDo"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()

        Dim PrvDatum As String, PosDatum As String
        Dim TipDV As String 'datum vnesen ili tip dokument
        Dim GrPo As GrupirajPo
        Dim Vras As Boolean, OrgED As String, TipEd As String

        ' GrPo is set to PoDatum and never changed. TipDV becomes "V" when chDatVnes is ticked and
        ' stays "D" otherwise.
        TipDV = "D" : GrPo = GrupirajPo.PoDatum : Vras = True
        If chDatVnes.Checked = Vras Then TipDV = "V"

        ' When the "all" box is ticked, PrvDatum and PosDatum are never assigned. They reach the
        ' report call as Nothing, which leaves the date range open.
        If chSite.CheckState = 0 Then
            PrvDatum = CStr(txtOd.Value)
            PosDatum = CStr(txtDo.Value)
        End If

        ' A blank organisational unit likewise leaves OrgED as Nothing rather than an empty
        ' string.
        If txtOrgEd.Text.Trim <> "" Then OrgED = txtOrgEd.Text.Trim

        TipEd = ""
        ' Maps the selected radio to a letter: by client gives "K", paid points "P", collected
        ' points "S". By document keeps "".
        If rPoKlient.Checked Then
            TipEd = "K"
        ElseIf rPoPoeni.Checked Then
            TipEd = "P"
        ElseIf rSobraniPoeni.Checked Then
            TipEd = "S"
        End If

        ' Every text filter is trimmed before being passed, so input made only of spaces arrives
        ' as an empty string.
        IzvMater.PreglDokKlient(KadeIzv, OrgED, PrvDatum, PosDatum, txtSif_KlientOd.Text.Trim, txtSif_KlientDo.Text.Trim, _
                            txtTipDok.Text.Trim, txtBrDokOd.Text.Trim, txtBrDokDo.Text.Trim, txtOperator.Text.Trim, TipDV, GrPo, TipEd)

    End Sub

    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged
        ' Editing a date unticks "all", so the typed range is the one IzvrsiPrikaz uses.
        chSite.CheckState = System.Windows.Forms.CheckState.Unchecked
    End Sub

    Private Sub txtDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged
        chSite.CheckState = System.Windows.Forms.CheckState.Unchecked
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' An upper bound of 10 gives eleven slots. Slot 0 is an empty entry, followed by seven
        ' "a-" keys and three "h-" keys.
        Dim MeniNiza(10) As String

        MeniNiza(0) = ""
        MeniNiza(1) = "a-pregorg"
        MeniNiza(2) = "a-pregart"
        MeniNiza(3) = "a-kartart"
        MeniNiza(4) = "a-pregtipdok"
        MeniNiza(5) = "a-analmatdok"
        MeniNiza(6) = "a-ispfakt"
        MeniNiza(7) = "a-kalk"
        MeniNiza(8) = "h-F8p"
        MeniNiza(9) = "h-F11"
        MeniNiza(10) = "h-F12"

        Return MeniNiza
    End Function


    Private Sub rPoKlient_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rPoKlient.CheckedChanged
        ' This handler runs both when the radio becomes checked and when it becomes unchecked.
        ' Choosing by client selects screen output, and moving to any other radio selects preview.
        If rPoKlient.Checked Then
            btnEkran.Checked = True
        Else
            btnPreview.Checked = True
        End If
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' Returns a fixed form height of 620.
        Return 620
    End Function

End Class
