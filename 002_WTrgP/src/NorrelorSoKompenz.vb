''' <summary>
''' A parameter form that asks for an upper amount and a starting article code. The constructor
''' creates the field controls before InitializeComponent runs. NacrtajEkran then places them in the
''' left container using the layout helpers inherited from NorrelorOpst, and DrugoLoad puts focus on
''' the amount.
''' </summary>
Public Class NorrelorSoKompenz
    Inherits NorrelorOpst
    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        GreskaProv = New System.Windows.Forms.ErrorProvider

        lblIznosDo = New System.Windows.Forms.Label
        txtIznosDo = New NumTextBox(HorizontalAlignment.Left)
        lblSifraArt = New System.Windows.Forms.Label
        lblImeArt = New System.Windows.Forms.Label
        ' The article box is passed lblImeArt, the same label that NacrtajEkran later lays out
        ' beside it as its description, with a code width of 6 on both sides.
        txtSifraArt = New TugaSifra("KatArt", 6, lblImeArt, Nothing)

        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub

#Region " funkcii "
    Protected Overrides Function ImeIzvestaj() As String
        Return "FORMIRAWE NA PRENOSNICA"
    End Function

    Protected Overrides Sub NacrtajEkran()

        ' The error provider is bound to this form before any field is added to the layout.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleMe("iznos-do", 12, lblIznosDo, txtIznosDo)
        DodPoleOpisMe("poceten-art", 6, lblSifraArt, txtSifraArt, lblImeArt, 10)
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        ' Focus starts on the amount box, the first field placed on the screen.
        Me.ActiveControl = txtIznosDo
    End Sub

#End Region

End Class
