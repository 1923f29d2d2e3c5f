' Lays out a dialog whose left panel holds one field, txtAkc, with labels lblAkc and lblImeAkc,
' while the right panel gets no fields and the report name is empty.
Imports WTrgP.Funkcii
Imports WTrgP.TekProm

Public Class NorrelorKojaAkc
    Inherits WTrgP.NorrelorOpst

    Sub New(ByVal AktMoznost As String)

        ' The first base argument is empty, and AktMoznost is passed through unchanged.
        MyBase.New("", AktMoznost)

        InitializeComponent()

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("", 250, fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.01F)
        DodPoleOpisMe("p-akcija", 6, lblAkc, txtAkc, lblImeAkc, 10)

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()

        ' This dialog keeps its default width and only focuses the promotion code.
        ActiveControl = txtAkc

    End Sub

End Class
