Public Class PodgSostKomintK

    Private bGridAktiven As Boolean = False
    Private bSostArtSiteProdMoze As String = TekParam.ZemiStr("SostArtSiteProdMoze")

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return "SOSTOJBA NA KOMINTENT PO FIRMI- KERKI"
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        DodPoleOpisMe("m-komint", 6, lblKomint, txtKomint, lbImelKomint, 10)
        DodPoleMe("m-datdo", 8, lblDatumDo, txtDatumDo)
        DodPoleOpisMe("m-kto", 6, lblKonto, txtKonto, lblImeKonto, 15)
        DodPoleMe("m-kdz", 2, lblKDZ, txtKDZ, lblKDZIme, "KDZ")

        Dim tfontNormalN As New Font(TekProm.fontTekNum, 10)
        Dim tfontNormalT As New Font(TekProm.fontTek, 10)


        NovContainer(pnlDesen)

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtKomint
        ' Output defaults to the screen.
        btnEkran.Checked = True
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtKomint
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()

        ' The report needs an account or a code; it runs when either one is filled in.
        If txtKonto.Text = "" And txtKDZ.Text = "" Then
            Msg.Por("konto-kdz")
            Return
        End If

        ' The client may be empty. The end date is passed as the typed text, and no start date is
        ' sent.
        IzvFin.SostojbaKonintent(KadeIzv, txtKomint.Text, txtDatumDo.Text, txtKonto.Text, txtKDZ.Text)

    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        DefMeniLevo = New String() {"", "a-katart", "a-pregart", "a-kartart", "a-tekzal", "a-ispfakt", "a-kalk", "h-MF4"}
    End Function
End Class
