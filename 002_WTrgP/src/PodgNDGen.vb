' Builds a parameter form on PodgOpst whose IzvrsiPrikaz turns the entered values into arguments
' for IzvCD.ND_Gen. NacrtajEkran lays out a code field, an end date, a month count and an order
' number. DrugoLoad hides grpKadePrikazi and forces output to the screen. The report's start date
' is derived by counting the entered months back from the end date.
#Region "Imports"
Imports WTrgP.PodgOpst, WTrgP.TekProm

#End Region


Public Class PodgNDGen
#Region "Dek"

    Inherits WTrgP.PodgOpst

#End Region

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(1)
        DodPoleOpisMe("m-dobavuvac", 6, lblDob, txtDob, lblImeDob, 10)
        NadoluTekMe(1)

        DodPoleMe("p-zakl_so", 8, lblDatDo, txtDatDo)
        txtDatDo.Value = Date.Today
        DodPoleMe("analiziraj-meseci", 6, lblMeseci, txtMeseci)
        ' The form starts with a six-month window, so IzvrsiPrikaz goes back six months unless the
        ' user edits this.
        txtMeseci.Text = "6"
        NadoluTekMe(1)
        DodPoleMe("nasa-nar-broj", 6, lblNasaNarBr, txtNasaNarBr)
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()

    End Sub
    Protected Overrides Sub DrugoLoad()
        btnEkran.Checked = True
        grpKadePrikazi.Visible = False
        ActiveControl = txtDob
    End Sub

    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtDatDo
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 400
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        ' A blank or whitespace-only txtDob stops the report before any date arithmetic is done.
        If txtDob.Text.Trim = "" Then
            Msg.Por("VnDobav")
            Exit Sub
        End If
        Dim BrMesec As Integer = Konv.TxtVoInt(txtMeseci.Text)
        ' AddMonths clamps to the end of the shorter month, so an end date of 31 March with 6
        ' months gives a start of 30 September of the previous year; a count of 0 makes both dates
        ' equal.
        Dim DatumOd As Date = txtDatDo.Value.AddMonths(-BrMesec)
        WTrgP.IzvCD.ND_Gen(KadeIzv, DatumOd, txtDatDo.Value, txtDob.Text.Trim, BrMesec, txtNasaNarBr.Text.Trim)
    End Sub

End Class
