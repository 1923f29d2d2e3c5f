''' <summary>
''' A parameter form for the downtime report, built from overridable hooks. NacrtajEkran lays out
''' one org-unit field with a description label and two date fields on pnlLev. DrugoLoad focuses the
''' org-unit field and presets the start date. IzvrsiPrikaz then passes KadeIzv, the org-unit text
''' and both date values to IzvMater.PregIzvZastoi.
''' </summary>
Public Class PodgPregIzvZastoi

    Dim GreskaProv As New System.Windows.Forms.ErrorProvider

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-anal_mat_dok", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        Me.NovContainer(pnlLev)
        Me.NovBezGroup()
        Me.NadoluTekMe(0.01)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        Me.DodPoleMe("p-DatumOd", 8, lblOd, txtOd)
        Me.DodPoleMe("p-DatumDo", 8, lblDo, txtDo)
        Me.ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        ' The start date is preset from today through DatVre.PrvDatumMesec, while the end date
        ' keeps its control default.
        txtOd.Value = DatVre.PrvDatumMesec(Date.Today)
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' The form height is scaled by a factor of 2.9 through ZgolemenaVisina.
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim sOd As String
        Dim sDo As String
        sOd = Convert.ToString(txtOd.Value)
        sDo = Convert.ToString(txtDo.Value)

        ' The date controls' Value objects are passed directly, not the converted strings.
        IzvMater.PregIzvZastoi(KadeIzv, txtOrgEd.Text, txtOd.Value, txtDo.Value)
    End Sub

    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged, txtOd.ValueChanged

    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' These six menu keys make up the left-hand menu for this form.
        Return New String() {"a-sifr-mas", "a-opermas", "a-pricini-zastoj", "a-vnes-def-normi", "a-zastoi", "a-izvzastoi"}
    End Function
End Class
