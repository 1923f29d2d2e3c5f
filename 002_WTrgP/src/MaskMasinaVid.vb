' Provides an edit form for one machine-type record in a BazaMasinaVid object, following the same
' pattern as the other entry forms. The object fills the code, name and short-name boxes through
' its DodeliOdObj event. Each edited name box is written back to the object on Validated.
' OdPocetok resets the object and reloads the boxes. CistPregled opens a preview for the code
' currently shown.
Option Explicit On


Partial Public Class MaskMasinaVid
    Inherits WTrgP.MaskOpst
    Private GreskaProv As New ErrorProvider
    Dim lblSifra_MasinaVid As New Label
    Dim lblImeMasVid As New Label
    Dim lblSkrImeMasVid As New Label
    Private WithEvents txtSifra_MasVid As Kluc
    Private WithEvents MojMasinaVid As BazaMasinaVid
    Private WithEvents txtImeMasVid As New OpstTextBox
    Private WithEvents txtSkrImeMasVid As New OpstTextBox
    Dim grboxOsn As New GroupBox


    Public Sub New(ByVal LokObj As BazaMasinaVid, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        InitializeComponent()
        MojMasinaVid = LokObj
        ' Created after MojMasinaVid is set, because the Kluc is given that object and the four
        ' navigation buttons.
        txtSifra_MasVid = New Kluc("MasinaVid", 6, MojMasinaVid, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub
    'Подесува промена на боите, фонтовите и сл.
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma( _
                "vid-masina", _
                550, _
                fontTekNum, _
                9 _
                )

        SetirajParamForma(TekProm.TipoviMaski.Mala)
        NovGroup(grboxOsn)
        DodPole("Sifra", 6, lblSifra_MasinaVid, txtSifra_MasVid)
        DodPole("Ime", 32, lblImeMasVid, txtImeMasVid)
        DodPole("ime-skr", 10, lblSkrImeMasVid, txtSkrImeMasVid)

        NadoluTek(1)
        ZavrsiGroup(624)
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra_MasVid
        ' Runs at load, after NacrtajEkran has placed the group, and moves it 20 pixels lower.
        grboxOsn.Top += 20
    End Sub

    Protected Overloads Overrides Sub OdPocetok()

        MojMasinaVid.Odnovo()
        MojMasinaVid_DodeliOdObj()
        If txtSifra_MasVid.Visible And txtSifra_MasVid.Enabled Then
            Me.ActiveControl = txtSifra_MasVid
        End If

    End Sub
    Private Sub MojMasinaVid_DodeliOdObj() Handles MojMasinaVid.DodeliOdObj
        With MojMasinaVid
            txtSifra_MasVid.Text = .Sifra_MasVid
            txtImeMasVid.Text = .ImeMasVid
            txtSkrImeMasVid.Text = .SkrImeMasVid
        End With
    End Sub

    ''' <summary>
    ''' Returns a fixed form height of 450.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 450
    End Function

    Protected Overrides Sub CistPregled()
        ' Passes "G" and the text in the code box, so the preview follows whichever record is
        ' displayed.
        IzvMatic.PreglMasinaVid("G", txtSifra_MasVid.Text)
    End Sub

    ''' <summary>
    ''' Only the name and short-name boxes write back here; the code box is handled by its Kluc.
    ''' </summary>
    Private Sub txtImeMasVid_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImeMasVid.Validated
        MojMasinaVid.ImeMasVid = txtImeMasVid.Text
    End Sub

    Private Sub txtSkrImeMasVid_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSkrImeMasVid.Validated
        MojMasinaVid.SkrImeMasVid = txtSkrImeMasVid.Text
    End Sub

End Class
