''' <summary>
''' Collects the parameters for the category hierarchy overview and starts it, through overrides
''' whose timing PodgOpst decides. NacrtajEkran builds the left panel from a hierarchy code combo
''' and a checkbox. DrugoLoad and NaknPoPotv return focus to the combo. IzvrsiPrikaz hands KadeIzv,
''' the trimmed selected code and a DaNe flag taken from the checkbox to IzvMatic.PreglKatHier.
''' </summary>
Public Class PodgPreglKatHier
    Inherits WTrgP.PodgOpst

#Region "Deklaracii"
    Private GreskaProv As New ErrorProvider
    Private lblSifHier As New Label
    Private WithEvents lstSifHier As New OpstTugaComboBox("KatHier", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Private lblPrikStrIme As New Label
    Private WithEvents chPrikStrIme As New OpstCheckBox
#End Region

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ("PREGLED NA KATEGORII NA ARTIKLI")
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-art", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovContainer(pnlLev)

        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleMe("m-SifKatHier", 20, lblSifHier, lstSifHier)
        DodPoleMe("prazen", 20, lblPrikStrIme, chPrikStrIme)
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = lstSifHier
        ' The checkbox caption comes from resource text at load time, not from the layout call in
        ' NacrtajEkran.
        chPrikStrIme.Text = modPrv.resTek.GetStrRob("p-prik_alt_ime")
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = lstSifHier
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        Dim PrikStrIme As DaNe = DaNe.Ne
        If chPrikStrIme.Checked Then PrikStrIme = DaNe.Da
        IzvMatic.PreglKatHier(KadeIzv, lstSifHier.SelektiranaSifra.Trim, PrikStrIme)
    End Sub
End Class
