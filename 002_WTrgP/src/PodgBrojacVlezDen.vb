''' <summary>
''' A parameter form for the per-day entry counter, built on PodgOpst. NacrtajEkran stacks the
''' organisational unit with its name label, a gate field and from/to dates in the left panel.
''' IzvrsiPrikaz sends the field texts and date values straight to IzvMatic.PregBrojacVlezDen.
''' </summary>
Public Class PodgBrojacVlezDen
    Inherits PodgOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, False)
        Call InitializeComponent()

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        MyBase.OpstiPodatociForma("meni-kart_art", 380, TekProm.fontTekNum, 9, 880)
        MyBase.SetirajParamForma(TekProm.TipoviMaski.Mala)
        MyBase.NovContainer(pnlLev)
        MyBase.NovBezGroup()
        MyBase.NadoluTekMe(1.0F)
        MyBase.DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        MyBase.DodPoleMe("m-kapija", 5, lblKapija, txtKapija)
        MyBase.DodPoleMe("m-datod", 8, lblDatumOD, txtDatumOd)
        MyBase.DodPoleMe("m-datdo", 8, lblDatumDo, txtDatumDo)
        MyBase.ZavrsiNovBezGroup()
        MyBase.NovContainer(pnlDesen)

        Call MyBase.DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        ' The btnEkran option is checked on every load, whatever was chosen before.
        btnEkran.Checked = True
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' The form height is fixed at 620 instead of being calculated from the layout.
        Return 620
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim gr As GrupirajPo = GrupirajPo.PoNisto
        Call IzvMatic.PregBrojacVlezDen(KadeIzv, txtOrgEd.Text, txtKapija.Text, txtDatumOd.Value, txtDatumDo.Value)

    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' The left menu is given one entry, "operatori".
        Return New String() {"operatori"}
    End Function

End Class
