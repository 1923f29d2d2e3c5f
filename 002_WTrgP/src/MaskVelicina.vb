''' <summary>
''' Form for one size record held in a BazaVelicina object: key and name in a group, with short name
''' and standard option laid out below it. The constructor keeps the object and creates the key
''' field tied to the navigation buttons. MojaVelic_DodeliOdObj copies the object to the screen,
''' either on the object's DodeliOdObj event or from OdPocetok after Odnovo resets it. Each field's
''' Validated handler copies its text back when focus leaves.
''' </summary>
Public Class MaskVelicina

    Private grboxOsn As New GroupBox
    Dim GreskaProv As New ErrorProvider
    Private WithEvents txtIme As New StrTextBox(40, "", False, GreskaProv)
    Private lblSifra As New Label, lblIme As New Label, lblSkrIme As New Label
    Private WithEvents txtSkrIme As New StrTextBox(10, "", False, GreskaProv)
    Private lblOpcStandard As New Label
    Private WithEvents txtOpcStandard As New StrTextBox(20, "", True, GreskaProv)
    Private WithEvents txtSifra As Kluc
    Private WithEvents MojaVelic As BazaVelicina

    Public Sub New(ByVal LokObj As BazaVelicina, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        InitializeComponent()
        MojaVelic = LokObj
        ' Created only after MojaVelic is assigned, because the key field receives the object.
        txtSifra = New Kluc("Velicina", 4, MojaVelic, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-kdr1", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        NovGroup(grboxOsn)
        DodPole("Sifra", 5, lblSifra, txtSifra)
        DodPole("Ime", 30, lblIme, txtIme)
        ZavrsiGroup(624)
        NovBezGroup()
        NadoluTekMe(1)
        DodPoleMe("ime-skr", 10, lblSkrIme, txtSkrIme)
        DodPoleMe("stand-opc", 15, lblOpcStandard, txtOpcStandard)
        ZavrsiNovBezGroup()
    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
        ' Name and short name use fontTekLat, while the form itself is set up with fontTekNum.
        txtIme.Font = New Font(TekProm.fontTekLat, 9.0!)
        txtSkrIme.Font = New Font(TekProm.fontTekLat, 9.0!)
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 375
    End Function
    Protected Overrides Sub OdPocetok()
        MojaVelic.Odnovo()
        MojaVelic_DodeliOdObj()
        ' Focus goes to the key field only when that field is visible and enabled.
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra
    End Sub
    Private Sub MojaVelic_DodeliOdObj() Handles MojaVelic.DodeliOdObj
        With MojaVelic
            txtSifra.Text = Convert.ToString(.Sifra)
            txtIme.Text = .Ime
            txtSkrIme.Text = .SkrIme
            txtOpcStandard.Text = .OpcStandard
        End With
    End Sub
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        ' The name is stored as typed, while the short name and standard option below are trimmed
        ' first.
        MojaVelic.Ime = txtIme.Text
    End Sub
    Private Sub txtSkrIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSkrIme.Validated
        MojaVelic.SkrIme = txtSkrIme.Text.Trim
    End Sub

    Private Sub txtOpcStandard_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpcStandard.Validated
        MojaVelic.OpcStandard = txtOpcStandard.Text.Trim
    End Sub

    ''' <summary>
    ''' This form adds no checks of its own before accepting.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Return True
    End Function

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-boi-t", "a-velicini-t", "a-def-serii-t", "a-sostav-t"}
    End Function

End Class
