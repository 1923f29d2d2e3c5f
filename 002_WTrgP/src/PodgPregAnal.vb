''' <summary>
''' Shows one of two overviews, chosen through the KojIzv property. "AK" lists analytic accounts by
''' class and account prefix; any other value, including the default empty string, reports the
''' fixed-cost scheme. Every override reads sKojIzv, so KojIzv must be set before the base form
''' draws, loads and names the report. The layout, the initial focus, the report title and the
''' called routine all switch on that one value.
''' </summary>
Public Class PodgPregAnal
    Private GreskaProv As New ErrorProvider
    Private lblKlas As New Label, lblImeKlas As New Label
    Private WithEvents txtKlas As New TugaSifra("Klas", 1, lblImeKlas, Nothing, True)
    Private WithEvents txtFixTros As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblFixTros As New Label
    Private WithEvents txtSifKtoDel As New OpstTextBox
    Private lblSifKtoDel As New Label
    Private sKojIzv As String = ""

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        If sKojIzv = "AK" Then Return "PREGLED NA ANALITI^KI KONTA"
        Return "PREGLED NA [EMA NA FIKSNI TRO[OCI"
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-art", 550, fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        If sKojIzv = "AK" Then
            DodPoleOpisMe("m-klas", 2, lblKlas, txtKlas, lblImeKlas, 10)
            DodPoleMe("p-pocnuva_so", 8, lblSifKtoDel, txtSifKtoDel)
        Else
            DodPoleMe("p-fixtros_posema", 5, lblFixTros, txtFixTros)
        End If
        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        If sKojIzv = "AK" Then
            ActiveControl = txtKlas
        Else
            ActiveControl = txtFixTros
        End If
    End Sub
    Protected Overrides Sub NaknPoPotv()
        If sKojIzv = "AK" Then
            ActiveControl = txtKlas
        Else
            ActiveControl = txtFixTros
        End If
    End Sub
    Protected Overrides Sub IzvrsiPrikaz()
        ' Only the first "*" is turned into "%" (start 1, count 1), so "12*" becomes "12%". In
        ' "1*2*", only the first asterisk is turned into "%".
        Dim sDo As String = Replace(txtSifKtoDel.Text.Trim, "*", "%", 1, 1)
        If sKojIzv = "AK" Then
            IzvMatic.PregAnal(KadeIzv, txtKlas.Text.Trim, sDo)
        Else
            ' A blank fixed-cost scheme falls back to the general PregledMatic listing of
            ' "ProizvTrosFix". A filled value is passed unchanged to PreglSemaFixTros.
            If txtFixTros.Text.Trim = "" Then
                IzvMater.PregledMatic(KadeIzv, "ProizvTrosFix")
            Else
                IzvMatic.PreglSemaFixTros(KadeIzv, txtFixTros.Text)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Selects the report mode, and has to be assigned before the form is shown. Any value other
    ''' than "AK" selects the fixed-cost branch.
    ''' </summary>
    Property KojIzv() As String
        Get
            KojIzv = sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property
End Class
