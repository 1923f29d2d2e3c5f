''' <summary>
''' A data-entry form derived from MaskOpst that edits one BazaBoja object. The constructor passes
''' the object to the base, keeps it in MojaBoja, and builds the Kluc key field bound to that object
''' and the navigation buttons. NacrtajEkran puts the key and name in a group box, then adds the
''' short name and the standard option below it outside any group. MojaBoja_DodeliOdObj copies every
''' property onto the screen, and each Validated handler copies one value back.
''' </summary>
Public Class MaskBoja
    Inherits WTrgP.MaskOpst
    Private WithEvents MojaBoja As BazaBoja

#Region "Konstruktor            " 'fffffffffffffffffff

    Public Sub New(ByVal LokObj As BazaBoja, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        InitializeComponent()
        MojaBoja = LokObj

        ' Assigned after InitializeComponent because txtSifra is declared without New and needs
        ' the base's navigation buttons to exist.
        txtSifra = New Kluc("Boja", 4, MojaBoja, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub
#End Region

#Region "Objekti vo maskata     " 'fffffffffffffffffff

    Dim grboxOsn As New System.Windows.Forms.GroupBox
    Private GreskaProv As New ErrorProvider

    Private WithEvents txtIme As New StrTextBox(40, , , GreskaProv)
    Dim lblSifra As New Label       '=1=
    Dim lblIme As New Label    '=2=
    Private WithEvents txtSifra As Kluc

    Dim lblSkrIme As New Label   '=3=
    Private WithEvents txtSkrIme As New OpstTextBox
    Dim lblOpcStandard As New Label   '=4=
    Private WithEvents txtOpcStandard As New OpstTextBox

#End Region

#Region "Nacrtaj ekran          " '  &&&&&&&&&&&&&&&&&&&&&&&&&&&&

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-kdr1", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovGroup(grboxOsn)

        DodPole("Sifra", 5, lblSifra, txtSifra)
        DodPole("Ime", 30, lblIme, txtIme)
        ZavrsiGroup(624)

        ' The fields from here on sit outside the group box and are added with DodPoleMe instead
        ' of DodPole.
        NovBezGroup()
        NadoluTekMe(1)

        DodPoleMe("ime-skr", 10, lblSkrIme, txtSkrIme)
        DodPoleMe("stand-opc", 15, lblOpcStandard, txtOpcStandard)

        ZavrsiNovBezGroup()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
        ' Only the short-name box switches to the fontTekLat font, at a fixed size of 9.
        txtSkrIme.Font = New Font(TekProm.fontTekLat, 9)
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = 375
    End Function

#End Region


#Region "Rabota so objekti      " '  &&&&&&&&&&&&&&&&&&&&&&&&&&&&

    Protected Overrides Sub OdPocetok()
        MojaBoja.Odnovo()
        Call MojaBoja_DodeliOdObj()
        ' The check guards the focus change, because ActiveControl rejects a control that is
        ' hidden or disabled.
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra
    End Sub

#End Region

    'Business za objektot
    Private Sub MojaBoja_DodeliOdObj() Handles MojaBoja.DodeliOdObj
        With MojaBoja
            txtSifra.Text = CStr(.Sifra)
            txtIme.Text = .Ime
            txtSkrIme.Text = .SkrIme
            txtOpcStandard.Text = .OpcStandard
        End With
    End Sub
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MojaBoja.Ime = txtIme.Text
    End Sub
    Private Sub txtSkrIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSkrIme.Validated
        ' Trimmed before storing, as is OpcStandard, while Ime is stored exactly as typed.
        MojaBoja.SkrIme = txtSkrIme.Text.Trim
    End Sub
    Private Sub txtOpcStandard_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpcStandard.Validated
        MojaBoja.OpcStandard = txtOpcStandard.Text.Trim
    End Sub

    Protected Overrides Function DrugoProveriAkc() As Boolean
        ' Always returns True, so saving depends only on whatever checks the base class runs.
        DrugoProveriAkc = True
    End Function

    Protected Overrides Function DefMeniLevo() As String()
        ' A fixed four-entry menu that, unlike MaskBrand, does not vary with any parameter.
        Return New String() {"a-boi-t", "a-velicini-t", "a-def-serii-t", "a-sostav-t"}
    End Function

End Class
