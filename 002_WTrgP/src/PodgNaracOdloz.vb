''' <summary>
''' Parameter form for a report: NacrtajEkran lays out fields in pnlLev, DrugoLoad sets their texts
''' and the start date, and IzvrsiPrikaz passes the codes, dates and summary flag to
''' IzvMater.PreglOdlozNarac. Ticking chSite leaves the dates unset, and editing either date clears
''' it.
''' </summary>
Public Class PodgNaracOdloz
    Inherits PodgOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub


    Protected Overrides Function ImeIzvestaj() As String
        Return "NARA^KA PO ODLO@ENA ISPORAKA"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-anal_mat_dok", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.01)

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("Sifra", 6, lblTipNar, txtTipNar, lblImeTipNar, 10)

        DodPoleMe("datum", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 12, lblch, chSite)
        DodPoleMe("prazen", 12, lblZbirno, chZbirno)



        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtOrgEd
        chSite.Text = resTek.GetStrRob("p-check")
        chZbirno.Text = resTek.GetStrRob("p-zbirno")
        ' The start date defaults to PrvDatumGod applied to the current date.
        txtOd.Value = PrvDatumGod(Now)
    End Sub

    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function


    Protected Overrides Sub IzvrsiPrikaz()
        Dim zbirno As Boolean = True
        Dim datodf As String
        Dim datdof As String
        Dim tipZbirno As DaNe = DaNe.Ne

        ' When chSite is checked, datodf and datdof stay Nothing, so the dates are passed as
        ' Nothing.
        If chSite.Checked = False Then
            datodf = Convert.ToString(txtOd.Value)
            datdof = Convert.ToString(txtDo.Value)
        End If
        ' zbirno is always True, so this only tests whether chZbirno is checked.
        If chZbirno.Checked = zbirno Then
            tipZbirno = DaNe.Da
        End If
        IzvMater.PreglOdlozNarac(KadeIzv, txtTipNar.Text, txtOrgEd.Text, datodf, datdof, tipZbirno)


    End Sub


    ''' <summary>
    ''' This handles both date pickers, so a change to either date unticks chSite and the range is
    ''' used.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged, txtOd.ValueChanged
        chSite.Checked = False
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' The array has indices 0 to 2, and the first entry is empty.
        Dim pom(2) As String
        pom(0) = ""
        pom(1) = "a-obr-narac-kup"
        pom(2) = "a-pnar_odloz_ispor"
        Return pom
    End Function

End Class
