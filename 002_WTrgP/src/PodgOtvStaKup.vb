''' <summary>
''' Collects one required text value and two optional date filters, then calls
''' IzvFin.OtvStaKupZaDob. chSite1 switches the single txtDatIOS date off, and chSite switches the
''' txtDospOd–txtDospDo range off. Any edit to either range date unchecks chSite, so picking a date
''' turns that filter back on.
''' </summary>
Public Class PodgOtvStaKup
    Inherits PodgOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()

    End Sub

#Region "Nasledeno"

    Protected Overrides Function ImeIzvestaj() As String
        Return ""

    End Function

    Protected Overrides Sub NacrtajEkran()
        'Forma Pozicioni Parametri
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)

        DodPoleOpisMe("m-dobavuvac", 6, lblDob, txtDob, lblImeDob, 15)
        DodPoleMe("datum-ios", 8, lblDatIOS, txtDatIOS)
        DodPoleMe("prazen", 10, lblch1, chSite1)

        DodPoleMe("p-datdosp", 8, lblDospOd, txtDospOd)
        DodPoleMeDesnoTxt(1, 8, lblDospDo, txtDospDo)
        DodPoleMe("prazen", 10, lblch, Me.chSite)

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtDob
        ' Both checkboxes get the same caption from the "p-check" resource.
        chSite.Text = resTek.GetStrRob("p-check")
        chSite1.Text = resTek.GetStrRob("p-check")

        ' If this value differs from the current one, setting it raises ValueChanged, which
        ' unchecks chSite.
        txtDospOd.Value = DatVre.PrvDatumGod(Now)

    End Sub

    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtDob
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim RoknoPrv As String, DobPrv As String, RokPrv As String = ""

        DobPrv = ""
        RoknoPrv = ""
        RokPrv = ""

        ' An empty txtDob shows the "VnDobav" message and stops before any report is built.
        If txtDob.Text = "" Then
            Msg.Por("VnDobav")
            Exit Sub
        End If

        ' When chSite is checked, both range bounds stay "", so no range is sent; otherwise
        ' RoknoPrv takes the start date and DobPrv the end date.
        If Not chSite.Checked Then
            RoknoPrv = txtDospOd.Value.ToString
            DobPrv = txtDospDo.Value.ToString
        End If

        ' RokPrv likewise stays "" while chSite1 is checked.
        If Not chSite1.Checked Then
            RokPrv = txtDatIOS.Value.ToString
        End If

        IzvFin.OtvStaKupZaDob(KadeIzv, txtDob.Text, RoknoPrv, DobPrv, RokPrv)

    End Sub

    ''' <summary>
    ''' One handler serves both range dates.
    ''' </summary>
    Private Sub txtDospOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDospDo.ValueChanged, txtDospOd.ValueChanged
        chSite.Checked = False
    End Sub

#End Region

End Class
