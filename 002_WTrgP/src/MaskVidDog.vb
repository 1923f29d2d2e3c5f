' Edit form for one BazaVidDog record, holding a code and a name, following the same pattern as
' MaskVernTraenje. The WithEvents object pushes its values into the boxes on DodeliOdObj, and
' validating the name box writes the text back. The code box is a Kluc built with length 20 and
' the True flag.
Option Strict On

Public Class MaskVidDog
    Inherits WTrgP.MaskOpst

#Region "Pomosni funkcii"

    Public Sub New(ByVal LokObj As BazaVidDog, ByVal AktMoznost As String)

        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' prvin go dodeluva objektot za dodeluvanje
        ' pa ja napravia kontrolata, bidejki ima potreba da gi javi pri validacija
        MoiVidDog = LokObj
        txtSifra = New Kluc("VidDog", 20, MoiVidDog, True, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)

    End Sub

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-tar", 550, fontTekNum, 9)

        ' go SETIRA PARAMETRITE
        SetirajParamForma(TipoviMaski.Mala)

        NovGroup(grboxOsn)

        DodPole("m-sifraviddog", 10, lblSifra, txtSifra)
        DodPole("m-imeviddog", 30, lblIme, txtIme)

        ZavrsiGroup(624)

    End Sub

    Protected Overrides Sub DrugoLoad()

        ActiveControl = txtSifra

    End Sub

    Protected Overrides Sub OdPocetok()
        MoiVidDog.Odnovo()
        ' The handler is called directly after Odnovo, so the boxes are refreshed whether or not
        ' Odnovo raises DodeliOdObj itself.
        MoiVidDog_DodeliOdObj()
        If txtSifra.Visible And txtSifra.Enabled Then ActiveControl = txtSifra
    End Sub
#End Region

#Region "Dodeli od objekt"

    Private WithEvents MoiVidDog As BazaVidDog

    Private Sub MoiVidDog_DodeliOdObj() Handles MoiVidDog.DodeliOdObj
        With MoiVidDog
            ' Sifra_VidDog is assigned straight to Text, with no Konv conversion as in
            ' MaskVernTraenje.
            txtSifra.Text = .Sifra_VidDog
            txtIme.Text = .Ime_VidDog
        End With
    End Sub

#End Region

#Region "Dodeli kon objekt"

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        ' Only the name is written back here, because the code box has no Validated handler in
        ' this form.
        MoiVidDog.Ime_VidDog = txtIme.Text
    End Sub

#End Region

#Region "MeniLevo"

    Protected Overrides Function DefMeniLevo() As String()

        ' This left-menu list is identical to the one returned by MaskVernTraenje.
        Return New String() {"a-katart", _
                             "a-grupi", _
                             "a-podgr", _
                             "-", _
                             "a-tarmodel", _
                             "a-verntraenje", _
                             "a-viddog"}
    End Function
#End Region

End Class
