' A small form that asks for three values: two code boxes, each with a description label, and a
' number box. All three are laid out in the left panel. On load the form widens by 150 and focuses
' txtOE.
Imports WTrgP.Funkcii
Imports WTrgP.TekProm

Public Class NorrelorKojDok
    Inherits WTrgP.NorrelorOpst

    Sub New(ByVal AktMoznost As String)

        MyBase.New("", AktMoznost)

        InitializeComponent()

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Function TocnaVisina() As Integer
        Return 250
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("", 250, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Mala)

        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.01F)
        DodPoleOpisMe("m-SifOE", 3, lblOe, txtOE, lblImeOe, 30)
        DodPoleOpisMe("m-SifDok", 3, lblDok, txtDok, lblImeDok, 30)
        DodPoleMe("m-brdok", 6, lblBroj, txtBroj)

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()

        ' The form widens by 150 here, as NorrelorKojArt does.
        Width = Width + 150
        ActiveControl = txtOE

    End Sub

End Class
