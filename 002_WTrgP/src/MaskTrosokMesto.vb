''' <summary>
''' Shows one BazaTrosokMesto record as a form, built the same way as the other mask but with more
''' fields. NacrtajEkran always lays out code and name. The unit, capacity, measure, irrigation and
''' type boxes are added only when TekParam.Zemjod is "D". Every box is filled from the object on
''' DodeliOdObj, and each Validated handler writes one box back to one property.
''' </summary>
Public Class MaskTrosokMesto

    Public Sub New(ByVal LokObj As BazaTrosokMesto, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        MojTrosokMesto = LokObj
        ' Replaces the designer's txtSifra with a Kluc tied to MojTrosokMesto and the navigation
        ' buttons, so it must follow InitializeComponent.
        txtSifra = New Kluc("TrosokMesto", 3, MojTrosokMesto, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

    Private WithEvents MojTrosokMesto As BazaTrosokMesto

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma(" ", 550, TekProm.fontTekNum, 9)

        SetirajParamForma(TipoviMaski.Sredna)
        NovGroup(grboxOsn)
        DodPole("m-sifra", 4, lblSifra, txtSifra)

        DodPole(AltIm.NajdiOpcImeMaska("m-imetrosm"), 36, lblImeTrosM, txtImeTrosM)
        ' When Zemjod is not "D" these boxes are never added to the group, yet DodeliOdObj still
        ' writes into them.
        If TekParam.Zemjod = "D" Then
            DodPoleOpis("m-oe", 6, lblSifra_Oe, txtSifra_Oe, lblImeSifra_Oe, 10)
            DodPole("kolic-kapac", 5, lblKapacitet, txtKapacitet)
            DodPole("edm", 5, lblEdMera, txtEdMera)
            DodPoleOpis("nav", 2, lblNavodnuvanje, txtNavodnuvanje, lblNavOpis, 30)
            lblNavOpis.Text = resTek.GetStrRob("nav-opis")
            DodPoleOpis("m-vid", 2, lblVid, txtVid, lblVidOpis, 30)
            ' The three resource strings are joined with line breaks, so the label needs the fixed
            ' height set after the group is closed.
            lblVidOpis.Text = resTek.GetStrRob("vid-opis1") & vbNewLine
            lblVidOpis.Text &= resTek.GetStrRob("vid-opis2") & vbNewLine
            lblVidOpis.Text &= resTek.GetStrRob("vid-opis3")
            NadoluTek(4)
        End If
        ZavrsiGroup(624)
        ' Runs whether or not the "D" branch placed the label.
        lblVidOpis.Height = 110
        lblVidOpis.AutoSize = False

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 560
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
    End Sub

    Protected Overrides Sub OdPocetok()
        MojTrosokMesto.Odnovo()
        MojTrosokMesto_DodeliOdObj()

        ' Focus moves to the code box only if it is both visible and enabled.
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra
    End Sub

    Private Sub MojTrosokMesto_DodeliOdObj() Handles MojTrosokMesto.DodeliOdObj
        With MojTrosokMesto
            txtSifra.Text = Convert.ToString(.Sifra_TrosM)
            txtImeTrosM.Text = .ImeTrosM
            txtSifra_Oe.Text = .Sifra_OE
            ' Kapacitet and Vid are converted to text with Konv.ObjVoStr, while the other
            ' properties are assigned directly as strings.
            txtKapacitet.Text = Konv.ObjVoStr(.Kapacitet)
            txtEdMera.Text = .EdMera
            txtVid.Text = Konv.ObjVoStr(.Vid)
            txtNavodnuvanje.Text = .Navodnuvanje
        End With
    End Sub


    Private Sub txtImeTrosM_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImeTrosM.Validated
        MojTrosokMesto.ImeTrosM = txtImeTrosM.Text
    End Sub

    Private Sub txtSifra_Oe_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Oe.Validated
        MojTrosokMesto.Sifra_OE = txtSifra_Oe.Text
    End Sub

    Private Sub txtKapacitet_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKapacitet.Validated
        ' Text is turned back into a decimal with Konv.ObjVoDec, matching the ObjVoStr used when
        ' filling the box.
        MojTrosokMesto.Kapacitet = Konv.ObjVoDec(txtKapacitet.Text)
    End Sub

    Private Sub txtEdMera_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEdMera.Validated
        MojTrosokMesto.EdMera = txtEdMera.Text
    End Sub

    Private Sub txtVid_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVid.Validated
        ' Vid is stored as an integer through Konv.ObjVoInt, mirroring its display conversion.
        MojTrosokMesto.Vid = Konv.ObjVoInt(txtVid.Text)
    End Sub

    Private Sub txtNavodnuvanje_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNavodnuvanje.Validated
        MojTrosokMesto.Navodnuvanje = txtNavodnuvanje.Text
    End Sub
End Class
