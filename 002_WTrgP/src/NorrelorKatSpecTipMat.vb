' A small form, built on NorrelorOpst, that shows one code box preloaded with the value passed to
' the constructor. NacrtajEkran lays out the box and its two labels in the left panel, and
' DrugoLoad then puts the cursor in that box.
Imports WTrgP.Funkcii
Imports WTrgP.TekProm

Public Class NorrelorKatSpecTipMat
    Inherits WTrgP.NorrelorOpst

    Dim bSifTipMat As String

    Sub New(ByVal AktMoznost As String, ByVal wTipMat As String)

        MyBase.New("", AktMoznost)

        ' The code is kept in a field instead of being written to txtTipMat here, because
        ' NacrtajEkran fills the box from this field.
        bSifTipMat = wTipMat

        InitializeComponent()

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()


        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("", 250, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Mala)
        KonfSirinaLevPanel = 590

        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.01F)

        ' The box is filled before DodPoleOpisMe adds it to the layout.
        txtTipMat.Text = bSifTipMat

        DodPoleOpisMe("tip-kutija", 4, lblSifTipMat, txtTipMat, lblImeTipMat, 20)

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()

        ActiveControl = txtTipMat

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 250
    End Function
End Class
