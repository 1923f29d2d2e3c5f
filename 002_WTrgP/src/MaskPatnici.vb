''' <summary>
''' A form for viewing and editing one record held by a BazaPatnici object. NacrtajEkran builds the
''' fields in two groups, and some fields are added only when parameter settings allow them. When
''' the object raises DodeliOdObj, its values are copied into the text boxes. Each box except the
''' key box has a Validated handler that writes its text back to the object, so the object and the
''' form share state through MoiPatnici. OdPocetok resets the object and then refreshes the boxes,
''' and CistPregled opens a grid view only under certain settings.
''' </summary>
Public Class MaskPatnici
    Inherits MaskOpst

    ''' <summary>
    ''' These settings are read once, when the form is built. OSB_OE_Pat "D" adds an extra field.
    ''' MaskPatnikPlata "N" hides the salary fields. PreglGridPatn "D" enables the grid view in
    ''' CistPregled.
    ''' </summary>
    Private OSB_OE_Pat As String = TekParam.ZemiStr("OSB_OE_Pat")
    Private MaskPatnikPlata As String = TekParam.ZemiStr("Mask_Patnik_Plata")
    Private PreglGridPatn As String = TekParam.ZemiStr("Pregl_Grid_Patn")

    ''' <summary>
    ''' WithEvents is needed so that MoiPatnici_DodeliOdObj can handle the object's DodeliOdObj
    ''' event.
    ''' </summary>
    Private WithEvents MoiPatnici As BazaPatnici

    Public Sub New(ByVal LokObj As BazaPatnici, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call

        'Lociraj data base
        ' Set data object
        MoiPatnici = LokObj
        ' The key box is replaced by a Kluc bound to the data object and the four navigation
        ' buttons. It must come after MoiPatnici is assigned, or Kluc would receive Nothing.
        txtSifra = New Kluc("Patnici", 3, MoiPatnici, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)

    End Sub

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma(AltIm.NajdiOpcImeMaska("m-patnik"), 550, TekProm.fontTekNum, 9)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPole("Sifra", 4, lblSifra, txtSifra)
        DodPole("Ime", 30, lblIme, txtIme)

        DodPole("m-adresa", 30, lblAdresa, txtAdresa)
        DodPole("m-adresa2", 30, lblAdresa2, txtAdresa2)
        DodPole("m-mesto", 20, lblSMesto, txtSMesto)
        DodPole("m-posta", 5, lblPosta, txtPosta)
        DodPole("m-zemja", 20, lblZemja, txtZemja)
        ' The division field is left out when the OTKUP special masks are on, when DM5 is "D" or
        ' when UpMalArt is set.
        If TekParam.PosebniMaski <> PosebniMaskiMozni.OTKUP AndAlso TekParam.DM5 <> "D" AndAlso Not TekParam.UpMalArt Then
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)
        End If

        ' The cost-centre field appears only when DivizSpec is "T".
        If TekParam.DivizSpec = "T" Then
            DodPoleDesnoOpis("m-imetrosm", 6, lblTrosM, txtSifra_TrosM, lblImeTrosM, 20)
        End If

        ZavrsiGroup(624)

        NovGroup(grboxDrug)
        DodPole("m-aktiven", 2, lblAktiven, txtAktiven, lblDod_Akt, "m-akt_neakt")
        DodPole("m-tel", 20, lblTelefon, txtTelefon)
        DodPole("m-mobil", 20, lblTelmobil, txtTelmobil)
        DodPole("m-fax", 20, lblFax, txtFax)
        DodPole("m-mail", 25, lblEmail, txtEmail)
        DodPole("m-lk", 13, lblLK, txtLK)
        DodPole("m-matic", 13, lblSopst_mat, txtSopst_mat)
        ' These branches exclude each other. In DM5 or UpMalArt mode the form moves down a row and
        ' shows the two extra fields, and the salary fields never appear. Otherwise the salary
        ' fields appear unless MaskPatnikPlata is "N".
        If TekParam.DM5 = "D" OrElse TekParam.UpMalArt Then
            NadoluTek(1)
            DodPole("man-ref", 2, lblDaliMan, txtDaliMan, lblDaliManDod, "man-ref-dod")
            DodPole("kade-rab", 2, lblKadeRab, txtKadeRab, lblKadeRabDod, "kade-rab-dod")
        ElseIf MaskPatnikPlata <> "N" Then
            DodPole("m-osnplata", 9, lblOsnPlata, txtOsnPlata)
            DodPoleDesno("m-procnagr", 6, lblProcNagr, txtProcNagr)
        End If

        ' Unlike the cached settings above, this one is read each time the form is drawn.
        If TekParam.ZemiStr("prikoerekmat") = "D" Then
            DodPole("m-oeos", 3, lblOE_OS, txtOE_OS)
            DodPoleDesno("m-oerek", 3, lblOE_REK, txtOE_REK)
            DodPoleDesno("m-oerep", 3, lblOE_REP, txtOE_REP)
        End If

        If OSB_OE_Pat = "D" Then
            DodPoleOpis("m-osb_oe_pat", 3, lblOE_OSB, txtOE_OSB, lblImeOE_OSB, 15)
        End If
        ZavrsiGroup(630)
    End Sub

    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtSifra

        ' The labels are narrowed first, and then each control is placed 5 pixels after the right
        ' edge of the one before it. For example, if lblOE_OS has Left 10 and Width 150 after
        ' shrinking, txtOE_OS.Left becomes 165.
        lblOE_OS.Width -= 100
        lblOE_REK.Width -= 60
        lblOE_REP.Width -= 60

        txtOE_OS.Left = lblOE_OS.Left + lblOE_OS.Width + 5
        lblOE_REK.Left = txtOE_OS.Left + txtOE_OS.Width + 5
        txtOE_REK.Left = lblOE_REK.Left + lblOE_REK.Width + 5
        lblOE_REP.Left = txtOE_REK.Left + txtOE_REK.Width + 5
        txtOE_REP.Left = lblOE_REP.Left + lblOE_REP.Width + 5

    End Sub

    ''' <summary>
    ''' The height is fixed at 600 whichever optional fields were added.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 600
    End Function

    ''' <summary>
    ''' The object is reset first, and then the handler is called directly so the boxes show the
    ''' reset values. Focus goes to the key box only when the user can reach it.
    ''' </summary>
    Protected Overrides Sub OdPocetok()

        MoiPatnici.Odnovo()
        MoiPatnici_DodeliOdObj()
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra

    End Sub

    ''' <summary>
    ''' Every property is copied, including ones whose boxes were not added to the layout, so every
    ''' box holds the object's current value. Numbers are turned into text with ToString, so their
    ''' format follows the current culture.
    ''' </summary>
    Private Sub MoiPatnici_DodeliOdObj() Handles MoiPatnici.DodeliOdObj
        With MoiPatnici
            txtSifra.Text = Convert.ToString(.Sifra_Pat)
            txtIme.Text = .Ime

            txtAdresa.Text = .Adresa
            txtAdresa2.Text = .Adresa2
            txtSMesto.Text = .SMesto
            txtPosta.Text = .Posta
            txtZemja.Text = .Zemja
            txtAktiven.Text = .Aktiven
            txtTelefon.Text = .Telefon
            txtTelmobil.Text = .Telmobil
            txtFax.Text = .Fax
            txtEmail.Text = .Email
            txtLK.Text = .LK
            txtSopst_mat.Text = .Sopst_mat

            txtOsnPlata.Text = .OsnovnaPlata.ToString
            txtProcNagr.Text = .ProcNagr.ToString

            txtDivizija.Text = .Sifra_Div
            txtSifra_TrosM.Text = .Sifra_TrosM

            ' The division name label is cleared rather than looked up, so it stays blank after
            ' each load until something else fills it.
            lblImeDivizija.Text = ""


            txtOE_OS.Text = .OE_OS
            txtOE_REK.Text = .OE_REK
            txtOE_REP.Text = .OE_REP

            txtDaliMan.Text = .Dali_Man
            txtKadeRab.Text = .Kade_Rab

            txtOE_OSB.Text = .OE_OSB
        End With

    End Sub

    ''' <summary>
    ''' The Validated handlers run after focus leaves a box that passed validation. Each one copies
    ''' the text as it stands into the matching property, with no checks here.
    ''' </summary>
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MoiPatnici.Ime = txtIme.Text

    End Sub

    Private Sub txtAdresa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAdresa.Validated
        MoiPatnici.Adresa = txtAdresa.Text
    End Sub

    Private Sub txtAdresa2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAdresa2.Validated
        MoiPatnici.Adresa2 = txtAdresa2.Text
    End Sub

    Private Sub txtSMesto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSMesto.Validated
        MoiPatnici.SMesto = txtSMesto.Text

    End Sub

    Private Sub txtPosta_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPosta.Validated
        MoiPatnici.Posta = txtPosta.Text

    End Sub

    Private Sub txtZemja_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZemja.Validated
        MoiPatnici.Zemja = txtZemja.Text
    End Sub

    Private Sub txtAktiven_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAktiven.Validated
        MoiPatnici.Aktiven = txtAktiven.Text
    End Sub


    Private Sub txtTelefon_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTelefon.Validated
        MoiPatnici.Telefon = txtTelefon.Text

    End Sub

    Private Sub txtTelmobil_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTelmobil.Validated
        MoiPatnici.Telmobil = txtTelmobil.Text

    End Sub

    Private Sub txtfax_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFax.Validated
        MoiPatnici.Fax = txtFax.Text

    End Sub

    Private Sub txtEmail_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmail.Validated
        MoiPatnici.Email = txtEmail.Text
    End Sub

    Private Sub txtlk_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLK.Validated
        MoiPatnici.LK = txtLK.Text
    End Sub

    Private Sub txtSopst_mat_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSopst_mat.Validated
        MoiPatnici.Sopst_mat = txtSopst_mat.Text
    End Sub

    ''' <summary>
    ''' The two numeric fields go through Konv.TxtVoDec to become decimals before they are stored,
    ''' unlike the text fields, which are copied as they are.
    ''' </summary>
    Private Sub txtOsnPlata_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOsnPlata.Validated
        MoiPatnici.OsnovnaPlata = Konv.TxtVoDec(txtOsnPlata.Text)
    End Sub

    Private Sub txtProcNagr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProcNagr.Validated
        MoiPatnici.ProcNagr = Konv.TxtVoDec(txtProcNagr.Text)
    End Sub

    Private Sub txtDivizija_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDivizija.Validated
        MoiPatnici.Sifra_Div = txtDivizija.Text
    End Sub

    Private Sub txtSifra_TrosM_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_TrosM.Validated
        MoiPatnici.Sifra_TrosM = txtSifra_TrosM.Text
    End Sub

    ''' <summary>
    ''' The OE_OS, OE_REK and OE_REP handlers write back values that appear on the form only when
    ''' prikoerekmat is "D".
    ''' </summary>
    Private Sub txtoe_os_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOE_OS.Validated
        MoiPatnici.OE_OS = txtOE_OS.Text
    End Sub

    Private Sub txtOE_REK_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOE_REK.Validated

        MoiPatnici.OE_REK = txtOE_REK.Text
    End Sub

    Private Sub txtOE_REP_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOE_REP.Validated
        MoiPatnici.OE_REP = txtOE_REP.Text
    End Sub

    ''' <summary>
    ''' The DaliMan and KadeRab fields are laid out only in DM5 or UpMalArt mode, but their handlers
    ''' are always attached.
    ''' </summary>
    Private Sub txtDaliMan_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDaliMan.Validated
        MoiPatnici.Dali_Man = txtDaliMan.Text
    End Sub

    Private Sub txtKadeRab_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKadeRab.Validated
        MoiPatnici.Kade_Rab = txtKadeRab.Text
    End Sub

    Private Sub txtoe_osB_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOE_OSB.Validated
        MoiPatnici.OE_OSB = txtOE_OSB.Text
    End Sub

    ''' <summary>
    ''' The grid view opens only in DM5 or UpMalArt mode or when PreglGridPatn is "D". Otherwise
    ''' this override does nothing.
    ''' </summary>
    Protected Overrides Sub CistPregled()
        If TekParam.DM5 = "D" OrElse TekParam.UpMalArt OrElse PreglGridPatn = "D" Then
            IzvMater.PregledMatic("G", "Patnici")

        End If
    End Sub

End Class
