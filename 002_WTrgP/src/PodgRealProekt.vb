' Collects a project code, a document date range and a check box, and hands them to
' IzvCD.RealProekt when the report is shown. NacrtajEkran lays out the fields, DrugoLoad sets the
' defaults, and DefMeniLevo supplies the entries for the left-side menu.
Option Strict On
Public Class PodgRealProekt
    Inherits PodgOpst

    Private WithEvents txtProekt As TugaSifra
    Dim GreskaProv As New ErrorProvider

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        ' The project field is built here rather than as a field initializer. By this point, after
        ' MyBase.New, the field initializers have run, so lblImeBrProekt already holds its label
        ' and the field can use it for the name it shows.
        txtProekt = New TugaSifra("Proekt", 6, lblImeBrProekt, Nothing)
        InitializeComponent()
    End Sub
    Private lblDatDok As New Label
    Private WithEvents txtDatDokOd As New DatumTextBox, txtDatDokDo As New DatumTextBox
    Private chSite As New OpstCheckBox, lblch As New Label
    Private lblBrProekt As New Label, lblImeBrProekt As New Label
    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("", 550, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Sredna)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe("proekt", 7, lblBrProekt, txtProekt, lblImeBrProekt, 15)
        DodPoleMe("datum", 8, lblDatDok, txtDatDokOd)
        DodPoleMeDesnoTxt(1, 8, lblDatDok, txtDatDokDo)
        ' The check box starts checked in DrugoLoad. Its state is passed to the report as a plain
        ' Boolean.
        DodPoleMe("prazen", 9, lblch, chSite)
        chSite.Text = resTek.GetStrRob("p-check")
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtProekt
        ' Only the start date gets a default, derived from today's date. The end date is left as
        ' created.
        txtDatDokOd.Value = CDate(DatVre.PrvDatumGod(Date.Today))
        chSite.Checked = True
        btnEkran.Checked = True
    End Sub
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtProekt
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 390
    End Function
    Protected Overrides Sub IzvrsiPrikaz()
        ' Dates are passed as values, not converted to strings as the other parameter forms do.
        IzvCD.RealProekt(KadeIzv, txtProekt.Text, chSite.Checked, txtDatDokOd.Value, txtDatDokDo.Value)
    End Sub
    ''' <summary>
    ''' Returns a 17-element array (indices 0 to 16) of resource keys. The "-" at index 7 splits the
    ''' menu into two groups.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim arrSez(16) As String
        arrSez(0) = "a-proiz"
        arrSez(1) = "a-otv-rabnal"
        arrSez(2) = "a-treb-proiz"
        arrSez(3) = "a-priem-proiz"
        arrSez(4) = "a-anal_rabnal"
        arrSez(5) = "a-pec_rabnal"
        arrSez(6) = "a-potr_sur"
        arrSez(7) = "-"
        arrSez(8) = "a-sostav"
        arrSez(9) = "a-pr_sostav"
        arrSez(10) = "a-semi_fix"
        arrSez(11) = "a-plan_pvosur"
        arrSez(12) = "a-potr_repro"
        arrSez(13) = "a-pvopo_rabnal"
        arrSez(14) = "a-pregl_fixtros"
        arrSez(15) = "a-potr_norm"
        arrSez(16) = "a-proizv_votek"
        Return arrSez
    End Function
End Class
