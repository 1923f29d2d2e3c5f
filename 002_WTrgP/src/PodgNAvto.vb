''' <summary>
''' A report-parameter form built on PodgOpst that lays out supplier, end-date, month-count and
''' order-number fields, then sends the date range derived from them to IzvCD.NAvto along with the
''' other entered values.
''' </summary>
Public Class PodgNAvto
    Inherits PodgOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

#Region "Nacrtaj Ekran"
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
        ' Defaults are an end date of today and a six-month window, so the report can run after
        ' only a supplier is entered.
        txtDatDo.Value = Date.Today
        DodPoleMe("analiziraj-meseci", 6, lblMeseci, txtMeseci)
        txtMeseci.Text = "6"
        NadoluTekMe(1)
        DodPoleMe("nasa-nar-broj", 6, lblNasaNarBr, txtNasaNarBr)
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtDatDo
    End Sub

    Protected Overrides Sub DrugoLoad()
        ' Output is fixed to the screen, and the output-choice group is hidden.
        btnEkran.Checked = True
        grpKadePrikazi.Visible = False
        Me.ActiveControl = txtDob
    End Sub
#End Region

    Protected Overrides Function TocnaVisina() As Integer
        Return 400
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        ' A blank supplier shows a message and runs nothing.
        If txtDob.Text.Trim = "" Then
            Msg.Por("VnDobav") : Exit Sub
        End If
        Dim vnMeseci As Integer = Konv.TxtVoInt(txtMeseci.Text)
        ' The start date counts back whole months from the end date, e.g. 31 May minus 6 months
        ' gives 30 November.
        Dim datPoc As Date = txtDatDo.Value.AddMonths(-vnMeseci)
        IzvCD.NAvto(KadeIzv, datPoc, txtDatDo.Value, txtDob.Text.Trim, vnMeseci, txtNasaNarBr.Text.Trim)
    End Sub

End Class
