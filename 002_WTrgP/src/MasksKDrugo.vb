''' <summary>
''' Four small data-entry forms, each tied to one BazaKDrugo object, let the user edit a record with
''' a code field and a name field, plus extra fields on some forms. The constructor assigns the
''' object to a WithEvents field, so the object's DodeliOdObj event copies its values into the text
''' boxes, and each box's Validated handler writes the edited text back to the object. NacrtajEkran
''' lays out the fields, and some fields appear only when TekParam settings ask for them. OdPocetok
''' resets the object with Odnovo, redisplays it and puts focus on the code field.
''' </summary>
Public Class MaskKDrugo5
    Inherits MaskOpst

    Sub New(ByVal LokObj As BazaKDrugo5, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        MoiKDrugo5 = LokObj

        ' Kluc is built only after MoiKDrugo5 is assigned, so it gets the live object rather than
        ' Nothing. Its width of 4 matches the width passed to SrediSifra, and it takes the base
        ' form's four navigation buttons.
        txtSifra = New Kluc("KDrugo5", 4, MoiKDrugo5, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

#Region " Deklaracii "
    ''' <summary>
    ''' One ErrorProvider is shared by the form's text boxes, which receive it through their
    ''' constructors.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    Private WithEvents txtIme As New StrTextBox(30, "", , GreskaProv)
    Private WithEvents txtSifra As Kluc

    Private lblSifra As New Label
    Private lblIme As New Label

    ''' <summary>
    ''' Because the field is declared WithEvents, the assignment in the constructor is what connects
    ''' MoiKDrugo5_DodeliOdObj to the object's event.
    ''' </summary>
    Private WithEvents MoiKDrugo5 As BazaKDrugo5

    Private grboxOsn As New GroupBox

    Private sPoraka As String = ""

#End Region

#Region "Init"
    Protected Overrides Sub NacrtajEkran()
        ' The ErrorProvider needs the form as its container control before it can show error icons
        ' on the fields.
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-kdr1", 550, fontTekNum, 9)
        SetirajParamForma(TipoviMaski.Mala)

        NovGroup(grboxOsn)
        ' Fields are added between NovGroup and ZavrsiGroup in the order they appear on screen.
        DodPole("Sifra", 3, lblSifra, txtSifra)
        DodPole("Ime", 30, lblIme, txtIme)
        ZavrsiGroup(624)
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
    End Sub

    ''' <summary>
    ''' Odnovo resets the object, and the handler is then called directly so the boxes show the
    ''' reset values without waiting for the event.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MoiKDrugo5.Odnovo()
        MoiKDrugo5_DodeliOdObj()

        ' Focus moves to the code field only when that field can actually take it.
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra
    End Sub

    ''' <summary>
    ''' Values flow from the object to the controls here. The Validated handlers below carry them
    ''' back the other way.
    ''' </summary>
    Private Sub MoiKDrugo5_DodeliOdObj() Handles MoiKDrugo5.DodeliOdObj
        With MoiKDrugo5
            txtSifra.Text = SrediSifra(Convert.ToString(.Sifra), 4)
            txtIme.Text = .Ime
        End With
    End Sub
#End Region

#Region "Validacija"
    ''' <summary>
    ''' The object is updated only after focus leaves the box and validation succeeds, so a value
    ''' that is typed but not yet validated is not saved.
    ''' </summary>
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MoiKDrugo5.Ime = txtIme.Text
    End Sub
#End Region

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-komint"}
    End Function
End Class
Public Class MaskKDrugo4
    Inherits MaskOpst

    Sub New(ByVal LokObj As BazaKDrugo4, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        MoiKDrugo4 = LokObj

        txtSifra = New Kluc("KDrugo4", 4, MoiKDrugo4, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

#Region " Deklaracii "
    ''' <summary>
    ''' Both settings are read and trimmed once, when the form instance is created. Later changes to
    ''' TekParam do not change which fields this form shows.
    ''' </summary>
    Private KojaFirma As String = TekParam.KojaFirma.Trim
    Private KojaFirmaXML As String = TekParam.FirmaXML.Trim

    Private GreskaProv As New ErrorProvider
    Private WithEvents txtIme As New StrTextBox(30, "", , GreskaProv)
    Private WithEvents txtSifra As Kluc


    Private lblSifra As New Label
    Private lblIme As New Label

    Private WithEvents MoiKDrugo4 As BazaKDrugo4

    Private grboxOsn As New GroupBox
    Private lblDenovi As New Label
    ''' <summary>
    ''' txtDenovi and txtUces are always created, even when NacrtajEkran leaves them off the screen.
    ''' </summary>
    Private WithEvents txtDenovi As New NumTextBox("0+")
    Private lblUces As New Label
    Private WithEvents txtUces As New NumTextBox("0+")

    Private sPoraka As String = ""

#End Region

#Region "Init"
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-kdr1", 550, fontTekNum, 9)
        SetirajParamForma(TipoviMaski.Mala)

        NovGroup(grboxOsn)
        DodPole("Sifra", 3, lblSifra, txtSifra)
        DodPole("Ime", 30, lblIme, txtIme)
        ' With KojaFirma "MIA", both the day and Uces fields are shown. With any other KojaFirma
        ' and FirmaXML "ORB", only txtDenovi is shown, under a category label. In every other
        ' case, only the code and name fields are shown.
        If KojaFirma = "MIA" Then
            DodPole("p-br_den", 5, lblDenovi, txtDenovi)
            DodPole("mp-Uces", 5, lblUces, txtUces)
        ElseIf KojaFirmaXML = "ORB" Then
            DodPole("m-kateg-po-prom", 6, lblDenovi, txtDenovi)
        End If

        ZavrsiGroup(624)
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
    End Sub

    Protected Overrides Sub OdPocetok()
        MoiKDrugo4.Odnovo()
        MoiKDrugo4_DodeliOdObj()

        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra
    End Sub

    Private Sub MoiKDrugo4_DodeliOdObj() Handles MoiKDrugo4.DodeliOdObj
        With MoiKDrugo4
            txtSifra.Text = SrediSifra(Convert.ToString(.Sifra), 4)
            txtIme.Text = .Ime
            ' Denovi and Uces are copied into their boxes even when those boxes are not on the
            ' form, so the hidden controls still hold the object's values.
            txtDenovi.Text = .Denovi
            txtUces.Text = .Uces
        End With
    End Sub
#End Region

#Region "Validacija"

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MoiKDrugo4.Ime = txtIme.Text
    End Sub

    Private Sub txtDenovi_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDenovi.Validated
        ' The text is assigned as-is. Any number check comes from the NumTextBox itself.
        MoiKDrugo4.Denovi = txtDenovi.Text
    End Sub

    Private Sub txtUces_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUces.Validated
        MoiKDrugo4.Uces = txtUces.Text
    End Sub
#End Region

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-komint"}
    End Function
End Class
Public Class MaskKDrugo3
    Inherits MaskOpst

    Sub New(ByVal LokObj As BazaKDrugo3, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        MoiKDrugo3 = LokObj

        ' As in the other forms, the object must be assigned before Kluc is built. Only the record
        ' name passed to Kluc differs.
        txtSifra = New Kluc("KDrugo3", 4, MoiKDrugo3, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

#Region " Deklaracii "
    Private GreskaProv As New ErrorProvider
    Private WithEvents txtIme As New StrTextBox(30, "", , GreskaProv)
    Private WithEvents txtSifra As Kluc

    Private lblSifra As New Label
    Private lblIme As New Label

    Private WithEvents MoiKDrugo3 As BazaKDrugo3

    Private grboxOsn As New GroupBox

    Private sPoraka As String = ""

#End Region

#Region "Init"
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-kdr1", 550, fontTekNum, 9)
        SetirajParamForma(TipoviMaski.Mala)

        NovGroup(grboxOsn)
        DodPole("Sifra", 3, lblSifra, txtSifra)
        DodPole("Ime", 30, lblIme, txtIme)

        ZavrsiGroup(624)
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
    End Sub

    Protected Overrides Sub OdPocetok()
        ' The same order as in the other forms: reset the object first, then redisplay it.
        MoiKDrugo3.Odnovo()
        MoiKDrugo3_DodeliOdObj()

        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra
    End Sub

    Private Sub MoiKDrugo3_DodeliOdObj() Handles MoiKDrugo3.DodeliOdObj
        With MoiKDrugo3
            txtSifra.Text = SrediSifra(Convert.ToString(.Sifra), 4)
            txtIme.Text = .Ime
        End With
    End Sub
#End Region

#Region "Validacija"
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MoiKDrugo3.Ime = txtIme.Text
    End Sub
#End Region

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-komint"}
    End Function
End Class
Public Class MaskKDrugo2
    Inherits MaskOpst

    Sub New(ByVal LokObj As BazaKDrugo2, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        MoiKDrugo2 = LokObj

        ' The Kluc for this form is built in the same way, with its own record name.
        txtSifra = New Kluc("KDrugo2", 4, MoiKDrugo2, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

#Region " Deklaracii "
    Private GreskaProv As New ErrorProvider
    Private WithEvents txtIme As New StrTextBox(30, "", , GreskaProv)
    Private WithEvents txtSifra As Kluc

    Private lblSifra As New Label
    Private lblIme As New Label

    Private WithEvents MoiKDrugo2 As BazaKDrugo2

    Private lblSlobRabat As New Label
    Private lblOpisSlobRabat As New Label
    ''' <summary>
    ''' The slob-rabat box is limited to one character and uses the same ErrorProvider as the name
    ''' field.
    ''' </summary>
    Private WithEvents txtSlobRabat As New StrTextBox(1, "DN", True, GreskaProv)

    Private grboxOsn As New GroupBox
#End Region

#Region "Init"
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        ' Unlike the other three forms, this one passes "meni-kdr2" as its form key.
        OpstiPodatociForma("meni-kdr2", 550, fontTekNum, 9)
        SetirajParamForma(TipoviMaski.Mala)

        NovGroup(grboxOsn)
        DodPole("Sifra", 3, lblSifra, txtSifra)
        DodPole("Ime", 30, lblIme, txtIme)
        ' The slob-rabat field and its description label are added only when the SlobRabatKDrugo2
        ' setting, once trimmed, equals "D".
        If TekParam.ZemiStr("SlobRabatKDrugo2").Trim = "D" Then
            DodPole("slob-rabat", 2, lblSlobRabat, txtSlobRabat, lblOpisSlobRabat, "m-dod-dane")
        End If
        ZavrsiGroup(624)
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
    End Sub

    Protected Overrides Sub OdPocetok()
        MoiKDrugo2.Odnovo()
        MoiKDrugo2_DodeliOdObj()

        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra
    End Sub

    Private Sub MoiKDrugo2_DodeliOdObj() Handles MoiKDrugo2.DodeliOdObj
        With MoiKDrugo2
            txtSifra.Text = SrediSifra(Convert.ToString(.Sifra), 4)
            txtIme.Text = .Ime
            ' SlobRabat is loaded into its box even when the field was not added to the form.
            txtSlobRabat.Text = .SlobRabat
        End With
    End Sub
#End Region

#Region "Validacija"

    Private Sub txtIme_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MoiKDrugo2.Ime = txtIme.Text
    End Sub

    Private Sub txtSlobRabat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSlobRabat.Validated
        ' The slob-rabat value is copied back to the object only after the box passes validation.
        MoiKDrugo2.SlobRabat = txtSlobRabat.Text
    End Sub
#End Region

    ''' <summary>
    ''' All four forms return the same one-entry left menu.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-komint"}
    End Function
End Class
