' Builds a compact input form with a two-character type field, a from/to date pair and one check
' box, then passes those values and KadeIzv to IzvMater.PreglOneBalance when IzvrsiPrikaz runs.
' DrugoLoad fills the defaults and selects btnEkran.
Partial Public Class PodgOneBalance
    Private sKojIzv As String = ""

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, False)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call
    End Sub

    Protected Overrides Function ImeInterno() As String
        Return modPrv.ImeNaUserot & "PodgLogVerzii"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("-", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.5F)
        DodPoleMe("m-tip", 2, lblTip, txtTip)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' The end date sits to the right of the start date and shares its label, lblOd.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

        DodPoleMe("prazen", 10, lblch, chSite)
        ZavrsiNovBezGroup()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtTip
        ' Both dates default to today, so an unedited range covers a single day.
        txtOd.Value = Date.Today
        txtDo.Value = Date.Today
        chSite.Text = modPrv.resTek.GetStrRob("p-check")
        IminjataPostavi()
        btnEkran.Checked = True
    End Sub

    Private Sub IminjataPostavi()
        txtOd.Name = "dOd"
        txtDo.Name = "dDo"
        chSite.Name = "cSite"
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 450
    End Function

    Protected Overrides Sub NaknPoPotv()
        ' After confirmation, focus goes back to the start date.
        Me.ActiveControl = txtOd
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        IzvMater.PreglOneBalance(KadeIzv, txtTip.Text, chSite.Checked, txtOd.Value, txtDo.Value)
    End Sub

    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property
End Class
