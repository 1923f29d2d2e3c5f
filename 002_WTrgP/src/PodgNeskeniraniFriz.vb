' Builds a report screen that takes a code looked up in the Patnici table plus a start and end
' date, and passes them to IzvMater.PreglNeskeniraniFriz. NacrtajEkran lays the three fields out
' in one group, and DrugoLoad sets the focus and the start date. IzvrsiPrikaz then forwards the
' values together with the base form's KadeIzv value.
Imports WTrgP.PodgOpst

Public Class PodgNeskeniraniFriz
    Inherits PodgOpst
    Private GreskaProv As New ErrorProvider
    Private lblDatumOd As New Label
    Private lblDatumDo As New Label
    Private txtDatumOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private txtDatumDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents lstNaracki As NasLstEd
    Private lblSifra_Pat As New Label
    Private lblImePat As New Label
    ''' <summary>
    ''' Four-character lookup on Patnici whose found name is shown in lblImePat; Nothing is passed
    ''' in the slot where other screens hand over an ErrorProvider.
    ''' </summary>
    Private WithEvents txtSifra_Pat As New TugaSifra("Patnici", 4, lblImePat, Nothing, True)
    Private grboxOsn As New System.Windows.Forms.GroupBox

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overloads Overrides Function ImeIzvestaj() As String
        Return "NESKENIRANI FRIZIDERI"
    End Function

    Protected Overloads Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        Dim myFont As New Font(TekProm.fontTekNum, 10)
        Dim myFont1 As New Font(TekProm.fontTek, 10)
        OpstiPodatociForma("meni-kart_art", 380, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()

        NovGroup(grboxOsn)
        DodPoleOpis("m-trgovski_patnik", 4, lblSifra_Pat, txtSifra_Pat, lblImePat, 30)
        DodPole("m-datod", 8, lblDatumOd, txtDatumOd)
        DodPole("m-datumdo", 8, lblDatumDo, txtDatumDo)
        NadoluTekMe(0.6)
        ZavrsiGroup(390)
        DefContainer()
    End Sub
    Protected Overloads Overrides Sub DrugoLoad()

        Me.ActiveControl = txtSifra_Pat
        btnEkran.Checked = True

        ' Only the start date gets a default, from DatVre.PrvDatumGod applied to today; the end
        ' date is left as the control sets it.
        txtDatumOd.Value = DatVre.PrvDatumGod(Today)
    End Sub
    Protected Overloads Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtSifra_Pat
    End Sub

    Protected Overloads Overrides Function TocnaVisina() As Integer

        Return 580

    End Function

    Protected Overloads Overrides Sub IzvrsiPrikaz()
        ' The code is trimmed before it is passed, so leading or trailing spaces do not change the
        ' filter.
        IzvMater.PreglNeskeniraniFriz(KadeIzv, txtDatumOd.Value, txtDatumDo.Value, txtSifra_Pat.Text.Trim)

    End Sub
    Protected Overloads Overrides Function DefMeniLevo() As String()
        Dim niza() As String = {""}
        Return niza
    End Function

End Class
