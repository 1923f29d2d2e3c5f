' Binds a BazaKartKor record to an entry form. The constructor wires the record and a Kluc key
' field to the record-navigation buttons. NacrtajEkran lays out three field groups, and DrugoLoad
' and OdPocetok set focus and input limits. Each time the record raises DodeliOdObj its values are
' copied into the controls, and each text box's Validated handler writes its text back to the
' matching property, so data moves record to screen in bulk and screen to record one field at a
' time. Card types that require personal details are refused by TipKartickaSoDetaliE checks, both
' when a stored record is shown and before the action is accepted.
Imports MK.Validacija
Imports MK.Pecatenje
Imports MK.Podatoci
Imports MK.Proizvod

Imports MK.WindowsUI.Docs

Partial Public Class MaskKartKor

    ''' <summary>
    ''' Declared WithEvents so MojKartKor_DodeliOdObj can handle the record's DodeliOdObj event
    ''' through its Handles clause.
    ''' </summary>
    Friend WithEvents MojKartKor As BazaKartKor
    ''' <summary>
    ''' Read once per form instance. "D" means the unit code is typed by the user; any other value
    ''' hides that choice and fixes the unit to FiksnaOE.
    ''' </summary>
    Protected KorSoOE As String = TekParam.ZemiStr("korsooe")
    Protected FiksnaOE As String = "1"
    ''' <summary>
    ''' Only "S" turns on the card-type check when a record is loaded from the database.
    ''' </summary>
    Protected PodTipMaska As String = "S"
    ''' <summary>
    ''' When "D", the third name field holds an e-mail: it is relabelled, and its input is
    ''' lowercased on validation.
    ''' </summary>
    Protected EmailIme3 As String = TekParam.ZemiStr("kartkor_email_ime3")

    Sub New(ByVal LokObj As BazaKartKor, ByVal AktMoznost As String)
        MyBase.new(LokObj, AktMoznost, False)
        InitializeComponent()
        MojKartKor = LokObj
        ' Replaces the designer's key box with a Kluc bound to the record and to the first,
        ' previous, next and last buttons.
        txtSifKor = New Kluc("KartKor", TekParam.KartKor_Dolz_Sifra, MojKartKor, _
                                 cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-obj", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        ' Prva grupa
        NovGroup(grboxOsn)
        ' The unit field is only laid out when units are typed by hand.
        If KorSoOE = "D" Then
            DodPoleOpis("p-OE", 6, lblSifOe, txtSifOe, lblImeOe, 30)
        End If
        ' The key field's size is the configured key length minus 2; for example, a length of 8 is
        ' passed as 6.
        DodPole("p-korisnik", TekParam.KartKor_Dolz_Sifra - 2, lblSifKor, txtSifKor)
        ZavrsiGroup(624)

        ' Vtora grupa
        NovGroup(grboxDrPod)
        DodPole("Ime", 30, lblImeKor, txtImeKor)
        DodPole("m-adresa", 30, lblAdresa, txtAdresa)
        DodPole("m-posta", 5, lblPosta, txtPosta)
        DodPoleDesno("m-mesto", 15, lblMesto, txtMesto)
        DodPole("m-tel", 11, lblTel, txtTel)
        DodPoleDesno("m-mobil", 11, lblTelmobil, txtTelmobil)
        DodPole("m-matic", 10, lblLK, txtLK)
        DodPoleDesno("p-regbr", 8, lblRegBrLK, txtRegBrLK)

        DodPole("m-ime-matbr1", 20, lblImeKor2, txtImeKor2)
        ' Matic number and registration number sit on the same row as name 2 without labels of
        ' their own. They are positioned after lblImeKor2 at offsets 35 and 45, and the same
        ' pattern is repeated for name 3.
        DodPoleDesnoBezLbl(10, txtMatBr2, lblImeKor2, 35)
        DodPoleDesnoBezLbl(8, txtRegBrKor2, lblImeKor2, 45)

        DodPole("m-ime-matbr", 20, lblImeKor3, txtImeKor3)
        DodPoleDesnoBezLbl(10, txtMatBr3, lblImeKor3, 35)
        DodPoleDesnoBezLbl(8, txtRegBrKor3, lblImeKor3, 45)

        ' Both rows share a resource label, so a suffix tells them apart.
        lblImeKor2.Text &= " 2"
        lblImeKor3.Text &= " 3"
        ZavrsiGroup(624)

        ' Treta grupa
        NovGroup(grboxKraj)
        DodPoleOpis("m-kupuvac", 6, lblSifKup, txtSifKup, lblImeKup, 30)
        DodPole("m-limit", 8, lblLimit, txtLimit)
        DodPoleOpis("m-tipkor", 4, lblSifra_TipKartKor, txtSifra_TipKartKor, lblIme_TipKartKor, 30)
        DodPole("m-pocpopust", 4, lblPoc_Popust, txtPoc_Popust)
        DodPole("m-aktiven", 2, lblAktiven, txtAktiven, lblDodAktiven, "m-dod-dane")
        DodPoleDesno("tuzen", 2, lblTuzen, txtTuzen, lblDodTuzen, "m-dod-dane")
        ZavrsiGroup(624)


    End Sub
    Protected Overrides Sub DrugoLoad()

        ' za da izgleda lepo so razmak vo visina
        lblMesto.Width -= 60
        txtMesto.Left -= 60

        If KorSoOE = "D" Then
            ActiveControl = txtSifOe
        Else
            ActiveControl = txtSifKor
            ' With fixed units the hidden unit box gets "1", and txtSifKor_Validated later copies
            ' it into the record.
            txtSifOe.Text = FiksnaOE
        End If

        ' The layout drew these boxes 8 wide, but input is allowed up to 10 characters.
        txtRegBrKor2.MaxLength = 10
        txtRegBrKor3.MaxLength = 10
        If EmailIme3 = "D" Then
            lblImeKor3.Text = resTek.GetStrRob("m-email-matbr")
            txtImeKor3.Font = New Font(TekProm.fontTekNum, 9)
        End If
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 600
    End Function
    Protected Overrides Sub OdPocetok()
        ' Resets the record and then repaints the controls from it directly, so the screen matches
        ' the cleared record.
        MojKartKor.Odnovo()
        Me.MojKartKor_DodeliOdObj()

        If KorSoOE = "D" Then
            If txtSifOe.Visible And txtSifOe.Enabled Then
                Me.ActiveControl = txtSifOe
            End If
        Else
            If txtSifKor.Visible And txtSifKor.Enabled Then
                Me.ActiveControl = txtSifKor
            End If
        End If
        ' Reapplied on every restart, including txtRegBrLK, which DrugoLoad does not set.
        txtRegBrLK.MaxLength = 10
        txtRegBrKor2.MaxLength = 10
        txtRegBrKor3.MaxLength = 10
    End Sub
    Protected Sub MojKartKor_DodeliOdObj() Handles MojKartKor.DodeliOdObj
        With MojKartKor
            txtSifKor.Text = .Sifra_Kor
            If KorSoOE = "D" Then
                ' With fixed units, txtSifOe is left alone so that it keeps "1".
                txtSifOe.Text = .Sifra_OE
            End If
            txtImeKor.Text = .ImeKor
            txtImeKor2.Text = .ImeKor2
            txtImeKor3.Text = .ImeKor3
            txtAdresa.Text = .Adresa
            txtPosta.Text = .Posta
            txtMesto.Text = .SMesto
            txtTel.Text = .Telefon
            txtLK.Text = .LK
            txtMatBr2.Text = .MaticenBr2
            txtMatBr3.Text = .MaticenBr3
            ' Numeric values are shown with ToString and parsed back with Konv.TxtVoDec in their
            ' Validated handlers.
            txtLimit.Text = .Nov_limit.ToString
            txtAktiven.Text = .Aktiven
            txtSifKup.Text = .Sifra_Kup
            lblImeKup.Text = .ImeKup
            txtSifra_TipKartKor.Text = .Sifra_TipKartKor
            lblIme_TipKartKor.Text = .ImeKartKor
            txtPoc_Popust.Text = .Poc_Popust.ToString
            txtRegBrLK.Text = .RegBrLK
            txtRegBrKor2.Text = .RegBrKor2
            txtRegBrKor3.Text = .RegBrKor3
            txtTelmobil.Text = .TelMobil
            txtTuzen.Text = .Tuzen
            ' Only records read from the database are checked; a card type that requires personal
            ' details shows "nesoodv-tipkor" and cancels the action.
            If .SostObj = SostDataObj.DefiniranOdBaza Then
                If PodTipMaska = "S" AndAlso TipKartickaSoDetaliE(.Sifra_TipKartKor) Then
                    Msg.Kazi("nesoodv-tipkor")
                    Ponisti_Akc(True)
                End If
            End If

        End With
    End Sub
    Private Sub txtSifKor_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifKor.Validated
        ' With fixed units this is where the record gets its unit code, taken from the preset
        ' hidden box.
        If Not KorSoOE = "D" Then
            MojKartKor.Sifra_OE = txtSifOe.Text
        End If
    End Sub
    Private Sub txtSifOe_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOe.Validated
        MojKartKor.Sifra_OE = txtSifOe.Text
    End Sub
    Private Sub txtImeKor_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImeKor.Validated
        MojKartKor.ImeKor = txtImeKor.Text
    End Sub
    Private Sub txtImeKor2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImeKor2.Validated
        MojKartKor.ImeKor2 = txtImeKor2.Text
    End Sub
    Private Sub txtImeKor3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImeKor3.Validated
        If EmailIme3 = "D" Then
            MojKartKor.ImeKor3 = txtImeKor3.Text.Trim.ToLower
        Else
            MojKartKor.ImeKor3 = txtImeKor3.Text.Trim
        End If
    End Sub
    Private Sub txtAdresa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAdresa.Validated
        MojKartKor.Adresa = txtAdresa.Text
    End Sub
    Private Sub txtPosta_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPosta.Validated
        MojKartKor.Posta = txtPosta.Text
    End Sub

    Private Sub txtMesto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMesto.Validated
        MojKartKor.SMesto = txtMesto.Text
    End Sub
    Private Sub txtLK_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLK.Validated
        MojKartKor.LK = txtLK.Text
    End Sub
    Private Sub txtMatBr2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMatBr2.Validated
        MojKartKor.MaticenBr2 = txtMatBr2.Text
    End Sub
    Private Sub txtMatBr3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMatBr3.Validated
        MojKartKor.MaticenBr3 = txtMatBr3.Text
    End Sub
    Private Sub txtTel_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTel.Validated
        MojKartKor.Telefon = txtTel.Text
    End Sub
    Private Sub txtSifKup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifKup.Validated
        MojKartKor.Sifra_Kup = txtSifKup.Text
    End Sub
    Private Sub txtAktiven_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAktiven.Validated
        MojKartKor.Aktiven = txtAktiven.Text
    End Sub
    Private Sub txtLimit_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLimit.Validated
        MojKartKor.Nov_limit = Konv.TxtVoDec(txtLimit.Text)
    End Sub
    Private Sub txtSifra_TipKartKor_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_TipKartKor.Validated
        MojKartKor.Sifra_TipKartKor = txtSifra_TipKartKor.Text
    End Sub
    Private Sub txtPoc_Popust_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPoc_Popust.Validated
        MojKartKor.Poc_Popust = Konv.TxtVoDec(txtPoc_Popust.Text)
    End Sub
    Private Sub txtRegBrLK_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRegBrLK.Validated
        MojKartKor.RegBrLK = txtRegBrLK.Text
    End Sub
    Private Sub txtRegBrKor2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRegBrKor2.Validated
        MojKartKor.RegBrKor2 = txtRegBrKor2.Text.Trim
    End Sub
    Private Sub txtRegBrKor3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRegBrKor3.Validated
        MojKartKor.RegBrKor3 = txtRegBrKor3.Text.Trim
    End Sub

    Private Sub txtTelmobil_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTelmobil.Validated
        MojKartKor.TelMobil = txtTelmobil.Text
    End Sub
    Private Sub txtProf_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProfes.Validated
        MojKartKor.Profesija = txtProfes.Text.Trim
    End Sub
    Private Sub txtTuzen_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTuzen.Validated
        MojKartKor.Tuzen = txtTuzen.Text.Trim
    End Sub
    Protected Overrides Function DefMeniLevo() As String()
        ' Returns a new array of menu resource keys on each call; the blank entries are kept
        ' exactly as given.
        Dim wRes() As String = {"a-vnes_kor", "a-tipkartkor", " ", _
                                  "a-nivocenikartkor", "a-cenkartkor", " ", _
                                  "a-pregl_kor", "", "a-dnizv_kor", "a-spec_kor", _
                                  "a-kart_kor", "a-kart_kontr_pregl", " ", _
                                  "a-kartprom", "a-kartupl", "a-grpuplkor"
                                  }
        Return wRes
    End Function
    Private Function TipKartickaSoDetaliE(ByVal wTipKart As String) As Boolean
        ' A blank or whitespace-only type returns False without a lookup.
        If wTipKart.Trim = "" Then Return False
        Dim wBaz As New BazaTipKartKor
        Dim wGr As Greski
        ' Returns True only when the type loads as an existing record and its DaliPersDetali is
        ' "D"; a failed load returns False.
        If wBaz.Podigni(wTipKart, PodigniOpcii.Postoecki, wGr) Then
            If wBaz.DaliPersDetali = "D" Then Return True
        End If
        Return False
    End Function
    Protected Overrides Function DrugoProveriAkc() As Boolean
        ' This final check runs whatever the value of PodTipMaska, so the card type is always
        ' tested before the action is accepted.
        If TipKartickaSoDetaliE(MojKartKor.Sifra_TipKartKor) Then
            Msg.Kazi("nesoodv-tipkor")
            Return False
        End If
        Return True
    End Function
End Class
