''' <summary>
''' Parameter screen for a customer limit report filtered by division, built on the PodgOpst
''' overrides. NacrtajEkran lays out a customer code field and a division code field, each with a
''' label that shows the looked-up name; only the customer field reports through GreskaProv. Each
''' load and each confirmation returns focus to the customer field. IzvrsiPrikaz sends KadeIzv, the
''' customer code and the trimmed division code to IzvMater.PreglKomLimit.
''' </summary>
Public Class PodgPreglKomLimitDiv
    Inherits WTrgP.PodgOpst

#Region "Deklaracii"
    Private GreskaProv As New ErrorProvider
    Private lblSifra_Kup As New Label
    Private lblImeKup As New Label
    Private WithEvents txtSifra_Kup As New TugaSifra("Komint", 6, lblImeKup, GreskaProv)
    Private lblDivizija As New Label
    Private lblImeDivizija As New Label
    Private WithEvents txtDivizija As New TugaSifra("Divizii", 4, lblImeDivizija, Nothing)
#End Region

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Protected Overrides Function DaliMozePrekin() As Boolean
        Return (True)
    End Function

    Protected Overrides Function ImeInterno() As String
        Return (modPrv.ImeNaUserot & "")
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        Return ("")
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(1)
        DodPoleOpisMe("m-komint", 6, lblSifra_Kup, txtSifra_Kup, lblImeKup, 30)
        ' The division caption is found through NajdiOpcImeMaska rather than a fixed key.
        DodPoleOpisMe(NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra_Kup
        IminjataPostavi()
        ' btnEkran is checked on every load, so it starts selected whatever was chosen earlier.
        btnEkran.Checked = True
    End Sub

    Private Sub IminjataPostavi()

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return (400)
    End Function
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtSifra_Kup
    End Sub
    Protected Overrides Sub IzvrsiPrikaz()
        ' The customer code goes through untrimmed, while the division code is trimmed.
        IzvMater.PreglKomLimit(KadeIzv, txtSifra_Kup.Text, txtDivizija.Text.Trim)
    End Sub
    Protected Overrides Function DefMeniLevo() As String()

    End Function

End Class
