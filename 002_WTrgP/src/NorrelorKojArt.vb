' A small form that asks for a value in txtArt, with a label above the box whose text the caller
' sets through StaviPojasn. The text is kept in bObjasn so that NacrtajEkran can apply it when the
' label is laid out. DrugoLoad widens the form by 150 and focuses txtArt.
Imports WTrgP.Funkcii
Imports WTrgP.TekProm

Public Class NorrelorKojArt
    Inherits WTrgP.NorrelorOpst

    Dim bObjasn As String = ""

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
        DodLabelaMe("prazen", lblObjasn)
        ' AutoSize lets the label resize to fit whatever text StaviPojasn supplies.
        lblObjasn.AutoSize = True
        lblObjasn.Text = bObjasn
        DodPoleOpisMe("p-art", 12, lblArt, txtArt, lblImeArt, 10)

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()

    End Sub

    ''' <summary>
    ''' This sets both the label and the field, so the text shows whether it is called before or
    ''' after NacrtajEkran.
    ''' </summary>
    Sub StaviPojasn(ByVal wObjasn As String)

        lblObjasn.Text = wObjasn
        bObjasn = wObjasn

    End Sub

    Protected Overrides Sub DrugoLoad()

        Width = Width + 150
        ActiveControl = txtArt

    End Sub

End Class
