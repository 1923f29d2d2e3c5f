''' <summary>
''' A small NorrelorOpst parameter form with two code-and-description fields, a fixed report name
''' and a fixed height of 250. Focus starts on the first field.
''' </summary>
Public Class NorrelorNarZalGrp
    Inherits NorrelorOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        InitializeComponent()
    End Sub
    Protected Overrides Function ImeIzvestaj() As String
        Return "Prevz.od zaliha na nara~ki"
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("", 250, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(1 / 100)

        ' This field comes first, which matches the focus set in DrugoLoad.
        DodPoleOpisMe("p-OE", 5, lblSifOE, txtSifOE, lblImeOE, 20)
        DodPoleOpisMe("m-grnar", 5, lblSifGrNar, txtSifGrNar, lblImeGrNar, 20)

        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()
    End Sub


    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifOE
    End Sub
    Protected Overrides Function TocnaVisina() As Integer

        Return 250
    End Function

End Class
