''' <summary>
''' Binds a BazaTrosVCeni object to an entry form with three fields: a code checked through
''' TugaSifra with its description shown in a label, a valid-from date and a price. Each field's
''' Validated handler writes its converted value into the object. The object's DodeliOdObj event,
''' which OdPocetok also calls directly, writes the object's values back into the fields. OdPocetok
''' resets the object with Odnovo before it repopulates the form.
''' </summary>
Public Class MaskTrosVCeni

    Private WithEvents MojTrosVCeni As BazaTrosVCeni

    Dim bGridAktiven As Boolean = False

    Dim GreskaProv As New ErrorProvider
    Dim lblSifra_TrosV As New Label
    Dim lblImeSifra_TrosV As New Label
    Dim lblVaziOd As New Label
    Dim lblCena As New Label
    ''' <summary>
    ''' VB runs field initializers in declaration order, so the description label and error provider
    ''' passed here already exist.
    ''' </summary>
    Private WithEvents txtSifra_TrosV As New TugaSifra("TrosokVid", 6, lblImeSifra_TrosV, GreskaProv)
    Private WithEvents txtVazi_Od As New DatumTextBox
    Private WithEvents txtCena As New NumTextBox
    Dim grboxOsn As New GroupBox

    Dim sPoraka As String = ""

    Sub New(ByVal LokObj As BazaTrosVCeni, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)

        InitializeComponent()

        ' Assigning the WithEvents field is what attaches MojTrosVCeni_DodeliOdObj to the object's
        ' DodeliOdObj event.
        MojTrosVCeni = LokObj

    End Sub


    Protected Overrides Sub NacrtajEkran()
        Dim Font1 As New Font(TekProm.fontTekNum, 10)
        Dim Font2 As New Font(TekProm.fontTek, 10)

        ' The error provider shows its error icons on this form.
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-lpopis", 570, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        NovGroup(grboxOsn)

        DodPoleOpis("m-sifTros", 4, lblSifra_TrosV, txtSifra_TrosV, lblImeSifra_TrosV, 30)
        DodPole("m-datvaziod", 10, lblVaziOd, txtVazi_Od)
        NadoluTek(0.4)
        DodPole("m-cena", 6, lblCena, txtCena)
        NadoluTek(1)
        ZavrsiGroup(520)
        NovBezGroup()

        txtSifra_TrosV.DelOdKluc = True
        txtVazi_Od.DelOdKluc = True

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra_TrosV
        ' Moves the group box 10 units below the position the layout helpers gave it.
        grboxOsn.Top += 10
    End Sub

    ''' <summary>
    ''' ProveriStavki returns True, so this override adds no condition to the form's own checks.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean

        Dim bOK As Boolean

        bOK = ProveriStavki()

        DrugoProveriAkc = bOK

    End Function

    Private Function ProveriStavki() As Boolean
        Return True
    End Function

    Protected Overrides Sub OdPocetok()

        MojTrosVCeni.Odnovo()
        MojTrosVCeni_DodeliOdObj()

        ' Runs after DodeliOdObj, so its blanks override whatever the object held for code and
        ' price; the date field is left untouched.
        resetControls()

        Me.ActiveControl = txtSifra_TrosV
    End Sub

    Private Sub resetControls()
        txtCena.Text = ""
        lblImeSifra_TrosV.Text = ""
        txtSifra_TrosV.Text = ""

    End Sub


    ''' <summary>
    ''' The code, date and price fields are refreshed from the object.
    ''' </summary>
    Private Sub MojTrosVCeni_DodeliOdObj() Handles MojTrosVCeni.DodeliOdObj
        txtSifra_TrosV.Text = Konv.ObjVoStr(MojTrosVCeni.Sifra_TrosV)
        ' After Odnovo the date is Date.MinValue, which the picker cannot show; the field then
        ' keeps its text.
        If MojTrosVCeni.Vazi_Od <> CDate(Nothing) Then txtVazi_Od.Value = MojTrosVCeni.Vazi_Od
        txtCena.Text = Konv.ObjVoStr(MojTrosVCeni.Cena)
    End Sub

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return True
    End Function

    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then Return False
        Return True
    End Function


    Private Sub txtSifra_TrosV_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_TrosV.Validated
        ' The code is stored trimmed.
        MojTrosVCeni.Sifra_TrosV = txtSifra_TrosV.Text.Trim
    End Sub

    Private Sub txtVazi_Od_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVazi_Od.Validated
        MojTrosVCeni.Vazi_Od = txtVazi_Od.Value
    End Sub

    Private Sub txtCena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCena.Validated
        ' The price text is converted to a decimal through Konv before it is stored.
        MojTrosVCeni.Cena = Konv.ObjVoDec(txtCena.Text)
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 300
    End Function

    Protected Overrides Sub CistPregled()
        IzvMatic.PreglTrosVCeni("G")
    End Sub

End Class
