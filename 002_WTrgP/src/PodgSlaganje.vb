''' <summary>
''' Collects parameters for a Slaganje report and hands them to IzvFin.IzvSlaganje. The constructor
''' builds the input controls, NacrtajEkran lays them out on the left panel, and DrugoLoad fills in
''' defaults. IzvrsiPrikaz checks the input, turns the dates and checkboxes into strings and DaNe
''' values, and passes everything on with KadeIzv. The two Validated handlers keep the
''' organisational-unit field and the group field from both holding text at once.
''' </summary>
Public Class PodgSlaganje

    ''' <summary>
    ''' The controls are created before InitializeComponent, and the code fields get their name
    ''' labels and GreskaProv here.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        txtSlag = New TugaSifra("KonfSlaganje", 20, lblImeSlag, True, GreskaProv)
        txtDatOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDatDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtOrgEd = New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
        txtGOrgEd = New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
        chZbOrged = New OpstCheckBox
        chPoNal = New OpstCheckBox
        txtRazl = New NumTextBox(NumTextBox.FormatirackiOpcii.OstaviNula)

        InitializeComponent()

    End Sub

    Protected Overrides Function ImeInterno() As String
        ' The internal name starts with ImeNaUserot, so it changes whenever that value does.
        Return ImeNaUserot & "Slaganje"
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        Return "IZVE[TAJ ZA SLO@UVAWE"
    End Function

    Protected Overrides Sub NacrtajEkran()

        ' GreskaProv gets this form as its container before any field that reports to it is laid
        ' out.
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        ' Fields go into pnlLev in the order written, inside a block that ZavrsiNovBezGroup must
        ' close before pnlDesen is started.
        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.01F)

        DodPoleOpisMe("p-slag", 10, lblSlag, txtSlag, lblImeSlag, 10)
        DodPoleMe("datum", 8, lblDatOd, txtDatOd)
        DodPoleMeDesnoTxt(1, 8, lblDatDo, txtDatDo)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleMe("p-razl_pog_od", 6, lblRazl, txtRazl)
        DodPoleMe("prazen", 15, lblChZbOrgEd, chZbOrged)
        DodPoleMe("prazen", 15, lblPoNal, chPoNal)

        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSlag
        ' The start date defaults to DatVre.PrvDatumGod of the current moment, and the end date is
        ' left unset.
        txtDatOd.Value = DatVre.PrvDatumGod(Now)
        chZbOrged.Text = resTek.GetStrRob("p-zb_orged")
        chPoNal.Text = resTek.GetStrRob("p-po_nal")
        chZbOrged.Checked = True
        ' The difference field starts at "0", so it is never empty when the report is first run.
        txtRazl.Text = "0"
        IminjataPostavi()
    End Sub

    Private Sub IminjataPostavi()
        txtSlag.Name = "tSlag"
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        chZbOrged.Name = "cZbOrgEd"
        chPoNal.Name = "cPoNal"
        txtRazl.Name = "tRazl"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtSlag
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()

        Dim DatOdS As String = ""
        Dim DatDoS As String = ""
        Dim DaliOrged As DaNe = DaNe.Da
        Dim DaliNal As DaNe = DaNe.Da

        ' DateDiff with DateInterval.Year counts calendar-year boundaries crossed, not elapsed
        ' time, so any range that reaches into the following year gives 1 or more and is
        ' rejected.
        If DateDiff(DateInterval.Year, txtDatOd.Value, txtDatDo.Value) > 0 Then
            Msg.Por("IstaGodina")
            Return
        End If
        ' This check runs only after the year check has passed, so a wrong year is reported first.
        If txtSlag.Text = "" Then
            Msg.Por("VnSifSlag")
            Return
        End If

        ' Convert.ToString formats the dates with the current culture.
        DatOdS = Convert.ToString(txtDatOd.Value)
        DatDoS = Convert.ToString(txtDatDo.Value)
        ' Each unticked box turns its DaNe value to Ne, and a ticked box keeps Da.
        If chZbOrged.Checked = False Then DaliOrged = DaNe.Ne
        If chPoNal.Checked = False Then DaliNal = DaNe.Ne
        IzvFin.IzvSlaganje(KadeIzv, txtSlag.Text, txtOrgEd.Text, txtGOrgEd.Text, DatOdS, DatDoS, _
                           DaliOrged, DaliNal, txtRazl.Text)
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        ' Typing a unit clears the group, and the group handler below does the same in reverse, so
        ' whichever was validated last wins.
        If Not txtOrgEd.Text = "" Then
            txtGOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If Not txtGOrgEd.Text = "" Then
            txtOrgEd.Text = ""
        End If
    End Sub
End Class
