' Builds a parameter screen for a purchase-price-by-article report and passes what the user enters
' to IzvMater.PreglCenNabPoArt. The constructor creates the labels and input fields. NacrtajEkran
' places year, month, group and subgroup in the left panel. DrugoLoad and NaknPoPotv return focus
' to the year field. IzvrsiPrikaz sends the trimmed field texts unchanged. The two Validated
' handlers check the year and month ranges after the user leaves those fields.
Option Strict On
Option Explicit On 

Imports System.Windows.Forms

Public Class PodgCenNabPoArt
    Inherits PodgOpst

    ''' <summary>
    ''' The error provider is bound to this form in NacrtajEkran and passed to the txtDrugo1
    ''' constructor.
    ''' </summary>
    Private GreskaProv As ErrorProvider = New ErrorProvider
    Private lblGodina, lblMesec, lblGr, lblImeGr, lblPodg, lblImePodg _
    , lblImeDr1, lblDr1 As Label

    Private WithEvents txtGodina As NumTextBox, txtMesec As NumTextBox
    Private WithEvents txtDrugo1 As TugaSifra
    Private WithEvents txtPodg, txtGr As TugaSifra

    Public Sub New(ByVal AktMoznost As String)

        MyBase.New("", AktMoznost, True)

        lblGodina = New Label
        txtGodina = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 4)

        lblMesec = New Label
        txtMesec = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank, 2)


        lblGr = New Label
        lblImeGr = New Label
        txtGr = New WTrgP.TugaSifra("Grupi", 3, lblImeGr, True, Nothing)

        lblPodg = New Label
        lblImePodg = New Label
        txtPodg = New WTrgP.TugaSifra("Podgrupi", 6, lblImePodg, True, Nothing)

        lblImeDr1 = New Label
        lblDr1 = New Label
        txtDrugo1 = New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Sub NacrtajEkran()
        ' The error provider's container is set before any field is laid out.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-art", 550, _
            TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        'Leva

        NovContainer(Me.pnlLev)

        NovBezGroup()
        NadoluTekMe(1.0F)
        DodPoleMe("m-godina", 4, lblGodina, txtGodina)
        DodPoleMe("p-mesec", 2, lblMesec, txtMesec)
        NadoluTekMe(1.0F)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)

        ZavrsiNovBezGroup()
        'Desno
        NovContainer(Me.pnlDesen)


        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()

        ' Focus starts on the year field, which is the first field in the layout.
        Me.ActiveControl = Me.txtGodina

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 500
    End Function

    Protected Overrides Sub NaknPoPotv()
        ' After a confirmation, focus goes back to the year field so a new set of parameters can
        ' be entered from the top.
        Me.ActiveControl = Me.txtGodina
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()

        ' Each value is trimmed before it is passed, so blank fields arrive as empty strings; any
        ' further checking is left to the callee.
        IzvMater.PreglCenNabPoArt(Me.KadeIzv, _
            txtGodina.Text.Trim, txtMesec.Text.Trim, _
            txtGr.Text.Trim, txtPodg.Text.Trim)

    End Sub

    Private Sub txtGodina_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGodina.Validated
        Dim god As Integer = Konv.TxtVoInt(Me.txtGodina.Text)
        ' The upper bound moves with the clock: if today is in year Y, Y+1 is accepted and Y+2 is
        ' rejected. Negative results are also rejected.
        If god < 0 OrElse god > (System.DateTime.Today.Year + 1) Then
            MessageBox.Show("Proveri ja godinata")
            ' Only the message and a focus request are issued; the field's text is left as the
            ' user typed it.
            Me.txtGodina.Focus()

            Return
        End If


    End Sub

    Private Sub txtMesec_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMesec.Validated
        Dim m As Integer = Konv.TxtVoInt(Me.txtMesec.Text)
        ' Months 0 through 12 pass this check, so 0 is accepted and 13 triggers the message.
        If m < 0 OrElse m > 12 Then
            MessageBox.Show("Proveri go mesecot")
            Me.txtMesec.Focus()

            Return
        End If
    End Sub

End Class
