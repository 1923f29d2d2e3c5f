''' <summary>
''' Builds a parameter form with an org-unit field and a from/to date pair, and opens with the start
''' date set to the first day of the current month. When the user confirms, it passes these values
''' to IzvMater.PregAnalizaZastoi. The form's layout, load, focus, height and menu behaviour come
''' from overrides that its base class calls.
''' </summary>
Public Class PodgPregAnalizaZastoi

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        ImeIzvestaj = ""
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-anal_mat_dok", 550, fontTekNum, 9, 880)
        Call SetirajParamForma(TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        Call DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        Call DodPoleMe("p-DatumOd", 8, lblOd, txtOd)
        Call DodPoleMe("p-DatumDo", 8, lblDo, txtDo)
        Call ZavrsiNovBezGroup()
        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        ' The start date defaults to the first day of the current month, as computed by
        ' DatVre.PrvDatumMesec.
        txtOd.Value = DatVre.PrvDatumMesec(Date.Today)
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim txtDatumOd, txtDatumDo As String
        txtDatumOd = Convert.ToString(txtOd.Value)
        txtDatumDo = Convert.ToString(txtDo.Value)

        ' The org-unit code is trimmed so that stray spaces never reach PregAnalizaZastoi. The
        ' dates go as the controls' values, and the literal "G" is passed unchanged.
        Call IzvMater.PregAnalizaZastoi("G", txtOrgEd.Text.Trim, txtOd.Value, txtDo.Value)
    End Sub

    Private Sub txtOd_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
    End Sub
    Protected Overrides Function DefMeniLevo() As String()
        ' VB array bounds are inclusive, so this holds six menu keys, indices 0 to 5, which
        ' DefMeniLevo returns.
        Dim IzEncr(5) As String
        IzEncr(0) = "a-sifr-mas"
        IzEncr(1) = "a-opermas"
        IzEncr(2) = "a-pricini-zastoj"
        IzEncr(3) = "a-vnes-def-normi"
        IzEncr(4) = "a-zastoi"
        IzEncr(5) = "a-izvzastoi"
        DefMeniLevo = IzEncr
    End Function
End Class
