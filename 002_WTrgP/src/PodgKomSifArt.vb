''' <summary>
''' Parameter form built on PodgOpst. NacrtajEkran lays out fields under the captions komint,
''' p-art_od and p-art_do (a from/to range), Grupa, the caption AltIm.NajdiOpcImeMaska gives for
''' Podgrupa, Lokacija and tarifa, then places pnlDesen. Focus returns to txtKom both on load and
''' after confirmation. IzvrsiPrikaz passes "E" and the untrimmed text of the entry boxes to
''' IzvMatic.PregKomSifArt. ImeIzvestaj supplies a fixed title, TocnaVisina uses
''' ZgolemenaVisina(2.9), and DefMeniLevo returns four menu keys whose first entry is empty.
''' </summary>
Public Class PodgKomSifArt
    Inherits PodgOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return "PREGLED NA ALTERNATIVNI [IFRI NA ARTIKLI PO KOMINTENTI"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-art", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovBezGroup()

        NadoluTekMe(0.01)

        DodPoleOpisMe("komint", 6, lblKom, txtKom, lblImeKom)

        DodPoleOpisMe("p-art_od", 8, lblArt, txtArtOd, lblImeArt)
        DodPoleOpisMe("p-art_do", 8, lblArt2, txtArtDo, lblImeArt2)

        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg)

        DodPoleMe("Lokacija", 10, lblLok, txtLok)

        DodPoleOpisMe("tarifa", 3, lblTar, txtTar, lblImeTar)

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtKom

    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtKom
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function


    Protected Overrides Sub IzvrsiPrikaz()
        IzvMatic.PregKomSifArt("E", txtKom.Text, txtArtOd.Text, txtArtDo.Text, txtGr.Text, txtPodg.Text, txtLok.Text, txtTar.Text, txtBrandOd.Text)

    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Dim Opcii(3) As String

        Opcii(0) = ""
        Opcii(1) = "a-komart_altsif"
        Opcii(2) = "a-katart"
        Opcii(3) = "a-pregart"

        Return Opcii
    End Function

End Class
