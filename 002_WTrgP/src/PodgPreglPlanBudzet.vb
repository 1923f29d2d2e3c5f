''' <summary>
''' Collects a month-year range and an exchange rate and passes them to IzvPlan.PreglPlanBudzet. The
''' code given to the constructor, kept in bSifr, decides the range rule: "GRANAL" may cross years
''' and also sends the end year, while any other code must stay within one year and sends 0 instead.
''' </summary>
Public Class PodgPreglPlanBudzet
    Private GreskaProv As New ErrorProvider
    Private lblGodMes As New Label
    Private WithEvents txtGodMes As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtGodMesDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblKurs As New Label
    Private WithEvents txtKurs As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private bSifr As String = ""

    Public Sub New(ByVal AktMoznost As String, ByVal KojSifr As String)
        MyBase.New("", AktMoznost, False)
        bSifr = KojSifr
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        Call OpstiPodatociForma("meni-zal_po_oe", 750, TekProm.fontTekNum, 9, 880)
        Call SetirajParamForma(TekProm.TipoviMaski.Sredna)
        Call NovContainer(pnlLev)
        Call NovBezGroup()
        Call NadoluTekMe(1)
        Call DodPoleMe("p-mes_god", 7, lblGodMes, txtGodMes)
        Call DodPoleMeDesnoTxt(1, 7, lblGodMes, txtGodMesDo)
        Call DodPoleMe("m-kurs", 6, lblKurs, txtKurs)
        Call ZavrsiNovBezGroup()
        Call NovContainer(pnlDesen)
        Call DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtGodMes
        grpKadePrikazi.Visible = False
        ' Turns the date box into a month/year picker with up-down arrows; txtGodMesDo gets the
        ' same settings below.
        txtGodMes.Format = DateTimePickerFormat.Custom
        txtGodMes.CustomFormat = "MM/yyyy"
        txtGodMes.ShowUpDown = True
        txtGodMes.Value = PrvDatumGod(Now())
        txtGodMesDo.Format = DateTimePickerFormat.Custom
        txtGodMesDo.CustomFormat = "MM/yyyy"
        txtGodMesDo.ShowUpDown = True
        ' The default range runs from PrvDatumGod of now to PrvDatumNekojMesec for month "12" of
        ' now, and the rate defaults to 1.
        txtGodMesDo.Value = PrvDatumNekojMesec("12", Now())
        txtKurs.Text = "1"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtGodMes
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        ' A range from March of one year to February of the next is refused with the IstaGodina
        ' message unless bSifr is "GRANAL".
        If bSifr <> "GRANAL" AndAlso Not DaliIstaGodina(txtGodMes.Value, txtGodMesDo.Value) Then
            Por("IstaGodina")
            Exit Sub
        End If

        Dim aGod As Integer = txtGodMes.Value.Year
        Dim rGod As Integer
        Dim mesOd As Integer = txtGodMes.Value.Month
        Dim mDo As Integer = txtGodMesDo.Value.Month
        rGod = txtGodMesDo.Value.Year
        ' Outside "GRANAL" mode the end year becomes 0, so months 3 to 8 of one year arrive as
        ' aGod, 3, 8 and rGod 0.
        If bSifr <> "GRANAL" Then
            rGod = 0
        End If

        IzvPlan.PreglPlanBudzet("G", aGod, mesOd, mDo, ObjVoDec(txtKurs.Text), bSifr, rGod)
    End Sub

End Class
