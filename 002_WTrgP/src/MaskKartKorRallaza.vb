''' <summary>
''' A data-entry form for one card-holder record held in MojKartKor, a BazaKartKor object. Values
''' travel both ways: MojJalvarexKartKor_DodeliOdObj copies the object into the controls, and each
''' control's Validated handler writes its value back into the object. DrugoLoad fills the six
''' lookup lists that those two paths select codes from and read codes out of. Before the record is
''' accepted, DrugoProveriAkc checks the card type against the card code. Two focus flags decide
''' whether MozePreviewNavig lets preview navigation run.
''' </summary>
Public Class MaskKartKorRallaza

    ''' <summary>
    ''' Only the Pole_Enter handlers set these flags. Pole_Enter clears both, and Pole_Enter1 or
    ''' Pole_Enter2 sets exactly one. While either flag is True, MozePreviewNavig returns False.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private bGridAktiven2 As Boolean = False

    ' moi izmeni
    Private bSifraKupZaRallaza As String = TekParam.ZemiStr("Sifra_KupZaRallaza")
    ''' <summary>
    ''' Both parameters are read once per form instance. bTipKartKorJalvarex becomes the card type
    ''' of a new record, and bSifraKupZaRallaza replaces an empty customer code in
    ''' txtSifKup_Validated.
    ''' </summary>
    Private bTipKartKorJalvarex As String = TekParam.ZemiStr("TipKartKor_Jalvarex")


    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' MojKartKor must be assigned before the Kluc is built, because the new key control for
    ''' txtSifKor is bound to that object and to the four navigation buttons. The Kluc replaces the
    ''' txtSifKor instance that the designer created in InitializeComponent.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaKartKor, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call

        MojKartKor = LokObj

        ' SOZDAVAME POPUP EKRANI
        txtSifKor = New Kluc("KartKor", 8, CType(MojKartKor, BazaOpstObj), Me.cmdNazad, Me.cmdNapred, cmdPrv, cmdPosleden)

        PodTipMaska = "C"

    End Sub


    ''' <summary>
    ''' The form is built in two groups, and each is closed with ZavrsiGroup(624).
    ''' DodajHandleriGlavni runs last, after every control it attaches Enter handlers to has been
    ''' placed.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        ' Go zemame setiranjeto na greskate
        GreskaProv.ContainerControl = CType(Me, ContainerControl)

        OpstiPodatociForma("meni-obj", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPole("p-korisnik", 8, lblSifKor, txtSifKor)
        DodPole("m-obnova", 14, lblObnova, lstObnova)
        DodPoleOpis("m-tipkor", 4, lblSifra_TipKartKor, txtSifra_TipKartKor, lblIme_TipKartKor, 20)
        ZavrsiGroup(624)


        NovGroup(grboxDrPod)
        DodPoleOpis("m-kupuvac", 6, lblSifKup, txtSifKup, lblImeKup, 30)
        DodPole("m-ggg", 6, lblPol, lstPol)
        DodPole("m-imeSredPrez", 10, lblPrvoImeKor, txtPrvoImeKor)
        ' The surname box sits to the right of the first-name box and has no label of its own. It
        ' is positioned against lblPrvoImeKor.
        DodPoleDesnoBezLbl(27, txtPrezime, lblPrvoImeKor, 25)


        DodPole("m-datrag", 8, lblDatumRag, txtDatumRag)
        DodPole("m-adresa", 38, lblAdresa, txtAdresa)
        DodPole("m-opstina", 10, lblOpstina, txtOpstina)
        DodPole("m-pkod", 5, lblPosta, txtPosta)
        DodPoleDesno("p-grad", 13, lblMesto, txtMesto)
        DodPole("m-tel", 10, lblTel, txtTel)
        DodPole("m-mobil", 10, lblGlavaTelMobil, txtGlavaTelMobil)
        DodPole("m-mail", 20, lblEmail, txtEmail)

        DodPole("m-prof", 20, lblProfesija, lstProfesija)
        DodPole("m-sopstv", 8, lblSopstvenik, lstSopstvenik)
        DodPole("m-prestoj", 8, lblPrestoj, lstPrestoj)
        DodPole("m-ziveetevo", 12, lblZiveeteVo, lstZiveetevo)
        DodPole("p-zabel", 38, lblZabelKart, txtZabelKart)


        ZavrsiGroup(624)

        DodajHandleriGlavni()


    End Sub

    ''' <summary>
    ''' The fixed OE code is put into txtSifOe, and the form is widened by 40 beyond the size set by
    ''' the base class. The email, ID, postal code and phone fields get the numeric font. The
    ''' first-name and surname fields get the 11-point text font.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtSifKor
        txtSifOe.Text = FiksnaOE
        Me.Width = Me.Width + 40
        Dim MajFont As System.Drawing.Font
        Dim bNumFont As New System.Drawing.Font(TekProm.fontTekNum, TekProm.fontGol)
        txtEmail.Font = bNumFont
        txtLK.Font = bNumFont
        txtPosta.Font = bNumFont
        txtTel.Font = bNumFont
        txtGlavaTelMobil.Font = bNumFont
        txtGlavaTel2.Font = bNumFont
        MajFont = New System.Drawing.Font(TekProm.fontTek, 11)
        txtPrvoImeKor.Font = MajFont
        txtPrezime.Font = MajFont

        ' These fill calls give the lists their entries. The exact-code selections in
        ' MojJalvarexKartKor_DodeliOdObj and the SelektiranaSifra reads in the Validated handlers
        ' depend on those entries.
        NapolniObnova()
        NapolniPol()
        NapolniProfesija()
        NapolniSopstvenik()
        NapolniPrestoj()
        NapolniZiveeteVo()

    End Sub

    ''' <summary>
    ''' Each Napolni method creates its list's handler with "S" and lets the handler fill that one
    ''' list control.
    ''' </summary>
    Private Sub NapolniObnova()
        Dim hObn As New hndObnova("S")
        hObn.NapolniLista(lstObnova)
    End Sub

    Private Sub NapolniPol()
        Dim hGgg As New hndGgg("S")
        hGgg.NapolniLista(lstPol)
    End Sub
    Private Sub NapolniProfesija()
        Dim hGgg As New hndProfesija("S")
        hGgg.NapolniLista(lstProfesija)
    End Sub

    Private Sub NapolniSopstvenik()
        Dim hGgg As New hndSopstvenik("S")
        hGgg.NapolniLista(lstSopstvenik)
    End Sub
    Private Sub NapolniPrestoj()
        Dim hGgg As New hndPrestoj("S")
        hGgg.NapolniLista(lstPrestoj)
    End Sub

    Private Sub NapolniZiveeteVo()
        Dim hGgg As New hndZiveetevo("S")
        hGgg.NapolniLista(lstZiveetevo)
    End Sub


    ''' <summary>
    ''' The form's height is fixed at 620.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 620
    End Function

    ''' <summary>
    ''' When any of these fields gains focus, both grid flags are cleared, so MozePreviewNavig
    ''' returns True again.
    ''' </summary>
    Private Sub DodajHandleriGlavni()
        AddHandler txtSifKor.Enter, AddressOf Pole_Enter
        AddHandler txtPrvoImeKor.Enter, AddressOf Pole_Enter
        AddHandler txtPrezime.Enter, AddressOf Pole_Enter
        AddHandler txtDatumRag.Enter, AddressOf Pole_Enter
        AddHandler txtAdresa.Enter, AddressOf Pole_Enter
        AddHandler txtPosta.Enter, AddressOf Pole_Enter
        AddHandler txtMesto.Enter, AddressOf Pole_Enter
        AddHandler txtEmail.Enter, AddressOf Pole_Enter

        AddHandler txtRegBrLK.Enter, AddressOf Pole_Enter

        AddHandler lstObnova.Enter, AddressOf Pole_Enter
        AddHandler lstPol.Enter, AddressOf Pole_Enter
        AddHandler lstBrStatus.Enter, AddressOf Pole_Enter
        AddHandler lstProfesija.Enter, AddressOf Pole_Enter

        AddHandler txtTel.Enter, AddressOf Pole_Enter
        AddHandler txtGlavaTelMobil.Enter, AddressOf Pole_Enter

        AddHandler txtSifKup.Enter, AddressOf Pole_Enter
        AddHandler txtSifra_TipKartKor.Enter, AddressOf Pole_Enter
        AddHandler txtSifra_oe_Podigni.Enter, AddressOf Pole_Enter
        AddHandler txtZabelKart.Enter, AddressOf Pole_Enter


    End Sub

    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean



        Return True
    End Function

    ''' <summary>
    ''' The object is reset with Odnovo, and the controls are then refreshed from it explicitly.
    ''' Focus moves to the card code field only if that field is enabled.
    ''' </summary>
    Protected Overrides Sub OdPocetok()

        MojKartKor.Odnovo()
        MojJalvarexKartKor_DodeliOdObj()

        If txtSifKor.Enabled Then Me.ActiveControl = txtSifKor

    End Sub


    ''' <summary>
    ''' lstObnova selects by RegBrLK, the same property that fills txtRegBrLK. The other lists
    ''' select by the object's code property that matches their own Validated handler.
    ''' </summary>
    Protected Sub MojJalvarexKartKor_DodeliOdObj() Handles MojKartKor.DodeliOdObj

        Dim b As BazaKartKor = CType(MojKartKor, BazaKartKor)

        txtSifKor.Text = b.Sifra_Kor
        txtRegBrLK.Text = b.RegBrLK
        txtSifra_TipKartKor.Text = b.Sifra_TipKartKor
        lblIme_TipKartKor.Text = b.ImeKartKor


        lstObnova.OdberiZapisTocnaSifra(b.RegBrLK)
        lstPol.OdberiZapisTocnaSifra(b.Pol)

        txtPrvoImeKor.Text = b.Ime
        txtSrednoIme.Text = b.SrednoIme
        txtPrezime.Text = b.Prezime
        txtDatumRag.Value = b.Datum_Rag
        txtAdresa.Text = b.Adresa
        txtOpstina.Text = b.ImeKor3

        txtPosta.Text = b.Posta
        txtMesto.Text = b.SMesto
        txtTel.Text = b.Telefon
        txtGlavaTelMobil.Text = b.TelMobil
        txtEmail.Text = b.Email
        lstProfesija.OdberiZapisTocnaSifra(b.MaticenBr3)
        lstSopstvenik.OdberiZapisTocnaSifra(b.RegBrKor2)
        lstPrestoj.OdberiZapisTocnaSifra(b.RegBrKor3)
        lstZiveetevo.OdberiZapisTocnaSifra(b.MaticenBr2)
        txtZabelKart.Text = b.ZabelKart

        txtSifKup.Text = b.Sifra_Kup
        lblImeKup.Text = b.ImeKup

        ' For a record in state DefiniranNov, each default is written to both the control and the
        ' object. The Validated handlers only run when the user leaves a field, so an untouched
        ' default would otherwise never reach the object. The defaults are the type code parameter
        ' with its looked-up name, the place from TekParam.MestoPret, postal code "1000", and the
        ' date DatVre.PrvDatumGod returns for "01/01/1900".
        If b.SostObj = SostDataObj.DefiniranNov Then
            txtSifra_TipKartKor.Text = bTipKartKorJalvarex
            MojKartKor.Sifra_TipKartKor = bTipKartKorJalvarex
            lblIme_TipKartKor.Text = BazaTipKartKor.ImeDaj(bTipKartKorJalvarex)
            txtMesto.Text = TekParam.MestoPret
            b.SMesto = txtMesto.Text
            txtPosta.Text = "1000"
            b.Posta = txtPosta.Text
            txtDatumRag.Value = DatVre.PrvDatumGod("01/01/1900")
            b.Datum_Rag = txtDatumRag.Value
        End If

    End Sub


    ''' <summary>
    ''' The checks run in order and stop at the first failure. Each failure shows a message, moves
    ''' focus to the type field if it is enabled, and returns False. For example, card code "R0012"
    ''' with type text "R5" passes the first-character check, and a prefix of "R0" then also passes.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        Dim br As Greski
        Dim bOK As Boolean = True

        Dim bOkVoTekMetod As Boolean = True

        ' ------------------ NOVA KARTICKA --------------------

        Dim b As New BazaTipKartKor

        With MojKartKor

            ' An empty type code skips Podigni and falls straight through to the "nepostoi-tipkor"
            ' message. The same happens when Podigni cannot load the code as an existing type.
            If .Sifra_TipKartKor <> "" Then
                If b.Podigni(.Sifra_TipKartKor, PodigniOpcii.Postoecki, br) Then GoTo OK_Continue
            End If

            Msg.Kazi("nepostoi-tipkor")
            If txtSifra_TipKartKor.Enabled Then Me.ActiveControl = txtSifra_TipKartKor
            Return False
' Reached only when the type code is non-empty and loads as an existing type. The next check
' compares just the first character of the card code text with the type code text; an empty text
' gives an empty first character.
OK_Continue:
            ' 1. Dali tipot e soodveten 
            '2. Dali ima prefix pocetniot karakter 

            If Microsoft.VisualBasic.Strings.Left(txtSifKor.Text, 1) <> Microsoft.VisualBasic.Strings.Left(txtSifra_TipKartKor.Text, 1) Then
                Msg.Kazi("nesoodv-tipkor")
                If txtSifra_TipKartKor.Enabled Then Me.ActiveControl = txtSifra_TipKartKor
                Return False
            End If

            ' The prefix check reads the object's Sifra_Kor, not the text box. A type whose
            ' PrefixKod is empty skips this check.
            If b.PrefixKod <> "" AndAlso Not .Sifra_Kor.StartsWith(b.PrefixKod) Then
                Msg.Kazi("zaed_prefix")
                If txtSifra_TipKartKor.Enabled = bOK Then Me.ActiveControl = txtSifra_TipKartKor
                Return False
            End If

        End With

        ' Only a record that passed all three checks reaches this line, and bOkVoTekMetod is still
        ' True here.
        Return bOkVoTekMetod

    End Function

    ''' <summary>
    ''' ImeKor is the first name, a space, then the surname; the middle name is never included. For
    ''' example, "Ana" with an empty surname gives "Ana ". The first-name, middle-name and surname
    ''' handlers all rebuild ImeKor after storing their own part.
    ''' </summary>
    Private Sub ZalepiZaImeKor()
        MojKartKor.ImeKor = txtPrvoImeKor.Text + " " + txtPrezime.Text


    End Sub

    ''' <summary>
    ''' RegBrLK is written both here and in lstObnova_Validated, so the value from whichever control
    ''' validates last is the one kept.
    ''' </summary>
    Private Sub txtRegBrLk_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRegBrLK.Validated
        MojKartKor.RegBrLK = txtRegBrLK.Text
    End Sub
    Private Sub txtPrvoImeKor_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPrvoImeKor.Validated
        MojKartKor.Ime = txtPrvoImeKor.Text
        ZalepiZaImeKor()
    End Sub

    Private Sub txtSrednoIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSrednoIme.Validated
        MojKartKor.SrednoIme = txtSrednoIme.Text
        ZalepiZaImeKor()
    End Sub
    Private Sub txtPrezime_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPrezime.Validated
        MojKartKor.Prezime = txtPrezime.Text
        ZalepiZaImeKor()
    End Sub
    Private Sub lstObnova_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstObnova.Validated
        MojKartKor.RegBrLK = lstObnova.SelektiranaSifra
    End Sub
    Private Sub lstPol_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPol.Validated
        MojKartKor.Pol = lstPol.SelektiranaSifra
    End Sub
    Private Sub txtDatumRag_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatumRag.Validated
        MojKartKor.Datum_Rag = txtDatumRag.Value
    End Sub
    Private Sub txtAdresa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAdresa.Validated
        MojKartKor.Adresa = txtAdresa.Text
    End Sub
    Private Sub txtOpstina_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOpstina.Validated
        MojKartKor.ImeKor3 = txtOpstina.Text
    End Sub

    Private Sub txtmesto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMesto.Validated
        MojKartKor.SMesto = txtMesto.Text
    End Sub

    Private Sub txtTel_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTel.Validated
        MojKartKor.Telefon = txtTel.Text
    End Sub

    Private Sub txtGlavaTelMobil_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGlavaTelMobil.Validated
        MojKartKor.TelMobil = txtGlavaTelMobil.Text
    End Sub

    Private Sub txtEmail_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmail.Validated
        MojKartKor.Email = txtEmail.Text
    End Sub
    ''' <summary>
    ''' This handler and lstZiveetevo_Validated store both the selected code and the selected name.
    ''' The remaining lists store only the code.
    ''' </summary>
    Private Sub lstprofecija_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstProfesija.Validated
        MojKartKor.MaticenBr3 = lstProfesija.SelektiranaSifra
        MojKartKor.Profesija = lstProfesija.SelektiranoIme
    End Sub
    Private Sub lstsSopstvenik_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSopstvenik.Validated
        MojKartKor.RegBrKor2 = lstSopstvenik.SelektiranaSifra
    End Sub
    Private Sub lstPrestoj_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstPrestoj.Validated
        MojKartKor.RegBrKor3 = lstPrestoj.SelektiranaSifra
    End Sub
    Private Sub lstZiveetevo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstZiveetevo.Validated
        MojKartKor.MaticenBr2 = lstZiveetevo.SelektiranaSifra
        MojKartKor.ImeKor2 = lstZiveetevo.SelektiranoIme
    End Sub
    Private Sub txtSifra_Oe_podigni_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSifra_oe_Podigni.Validated
        MojKartKor.Sifra_Oe_POdigni = txtSifra_oe_Podigni.Text
    End Sub
    ''' <summary>
    ''' Preview navigation is refused while either grid flag is set by Pole_Enter1 or Pole_Enter2.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean

        If bGridAktiven OrElse bGridAktiven2 Then Return False

        Return True

    End Function

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)

        bGridAktiven = False
        bGridAktiven2 = False

    End Sub

    ''' <summary>
    ''' Setting one flag and clearing the other keeps the two flags exclusive. Pole_Enter clears
    ''' both.
    ''' </summary>
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)

        bGridAktiven = True
        bGridAktiven2 = False

    End Sub


    Private Sub Pole_Enter2(ByVal sender As Object, ByVal e As System.EventArgs)

        bGridAktiven2 = True
        bGridAktiven = False

    End Sub


    ''' <summary>
    ''' These key handlers have empty bodies and do nothing when called.
    ''' </summary>
    Private Sub Pole_KeyDown1(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    End Sub

    Private Sub Pole_KeyDown2(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    End Sub

    ''' <summary>
    ''' The note field is copied to the object unchanged, including an empty text.
    ''' </summary>
    Private Sub txtZabelKart_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZabelKart.Validated
        MojKartKor.ZabelKart = txtZabelKart.Text
    End Sub


    ''' <summary>
    ''' An empty customer code is replaced by the Sifra_KupZaRallaza parameter, so the object never
    ''' keeps an empty code from this field.
    ''' </summary>
    Private Sub txtSifKup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifKup.Validated
        If txtSifKup.Text = "" Then
            MojKartKor.Sifra_Kup = bSifraKupZaRallaza
        Else
            MojKartKor.Sifra_Kup = txtSifKup.Text
        End If
    End Sub

End Class
