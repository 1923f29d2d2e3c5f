''' <summary>
''' Edits a single BazaKartKor1 object on a form that is laid out in three field groups. The
''' object's DodeliOdObj event copies its properties into the text boxes, and each box's Validated
''' handler writes its text back to the matching property, so data moves field by field as the user
''' leaves each box. The KorSoOE parameter decides whether the OE code is a visible field that gets
''' first focus, or a fixed FiksnaOE value passed in through the txtSifKor handler. OdPocetok resets
''' the object and refills the form, and DefMeniLevo supplies the keys for the left-hand menu.
''' </summary>
Public Class MaskKartKor1
    Inherits WTrgP.MaskOpst

    ''' <summary>
    ''' Declared WithEvents so that MojKartKor_DodeliOdObj runs whenever the object raises
    ''' DodeliOdObj; the constructor sets it only after InitializeComponent has created the text
    ''' boxes the handler writes to.
    ''' </summary>
    Private WithEvents MojKartKor As WTrgP.BazaKartKor1

    Public Sub New(ByVal LokObj As WTrgP.BazaKartKor1, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MojKartKor = LokObj
    End Sub


    Protected Overrides Sub NacrtajEkran()
        ' Points GreskaProv at this form before any fields are added by the calls below.
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-obj", 550, TekProm.fontTekNum, 9)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)

        ' The OE field is laid out only when KorSoOE is "D"; in every other case txtSifOe is never
        ' added as a field here.
        If KorSoOE = "D" Then
            DodPoleOpis("p-OE", 6, lblSifOe, txtSifOe, lblImeOe, 30)
        End If

        DodPole("p-korisnik", 8, lblSifKor, txtSifKor)

        ZavrsiGroup(624)


        NovGroup(grboxDrPod)

        DodPole("Ime", 30, lblImeKor, txtImeKor)

        DodPole("prazen", 30, lblImeKor2, txtImeKor2)

        DodPole("prazen", 30, lblImeKor2, txtImeKor3)

        ' VB's "/" is floating-point division, so NadoluTek receives 0.5, not the 0 that integer
        ' division "\" would give.
        NadoluTek(1 / 2)

        DodPole("m-adresa", 30, lblAdresa, txtAdresa)

        DodPole("m-posta", 5, lblPosta, txtPosta)

        DodPoleDesno("m-mesto", 15, lblMesto, txtMesto)

        DodPole("m-tel", 11, lblTel, txtTel)

        DodPole("m-lk", 10, lblLK, txtLK)

        DodPole("m-matic", 10, lblMatBr, txtMatBr2)

        DodPole("prazen", 10, lblMatBr2, txtMatBr3)

        ZavrsiGroup(624)

        NovGroup(grboxKraj)

        DodPoleOpis("m-kupuvac", 6, lblSifKup, txtSifKup, lblImeKup, 30)

        DodPole("m-limit", 8, lblLimit, txtLimit)

        DodPoleOpis("m-tipkor", 4, lblSifra_TipKartKor, txtSifra_TipKartKor, lblIme_TipKartKor, 30)

        DodPole("m-pocpopust", 4, lblPoc_Popust, txtPoc_Popust)

        DodPole("m-aktiven", 2, lblAktiven, txtAktiven, lblDodAktiven, "m-dod-dane")

        ZavrsiGroup(624)

        ' Both key fields get DelOdKluc, and txtSifOe gets it even when it was not laid out.
        txtSifOe.DelOdKluc = True
        txtSifKor.DelOdKluc = True
    End Sub

    Protected Overrides Sub DrugoLoad()
        With lblMesto
            ' The label is narrowed by 60 and txtMesto is moved left by the same 60, so the box
            ' follows the label's shorter width.
            .Width = .Width - 60
        End With
        txtMesto.Left = txtMesto.Left - 60
        If KorSoOE = "D" Then
            Me.ActiveControl = txtSifOe
        Else
            Me.ActiveControl = txtSifKor
            ' When OE is not entered by hand, the box is filled with the fixed code so that
            ' txtSifKor_Validated can copy it into the object.
            txtSifOe.Text = FiksnaOE
        End If
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = 560
    End Function

    Protected Overrides Sub OdPocetok()
        ' Odnovo resets the object, and the handler is then called directly, not through the
        ' event, so the boxes show the reset values at once.
        MojKartKor.Odnovo()
        MojKartKor_DodeliOdObj()
        If KorSoOE = "D" Then
            ' Visible and Enabled are checked so that focus is set only on a control that can take
            ' it.
            If txtSifOe.Visible And txtSifOe.Enabled Then
                Me.ActiveControl = txtSifOe
            End If
        Else
            If txtSifKor.Visible And txtSifKor.Enabled Then
                Me.ActiveControl = txtSifKor
            End If
        End If
    End Sub

    Private Sub MojKartKor_DodeliOdObj() Handles MojKartKor.DodeliOdObj
        With MojKartKor
            txtSifKor.Text = .Sifra_Kor
            ' A blank Sifra_OE from the object leaves the current OE text in place, so a reset
            ' does not clear a code the user has already typed.
            If KorSoOE = "D" AndAlso .Sifra_OE <> "" Then txtSifOe.Text = .Sifra_OE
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
            ' Numeric properties are shown with ToString, and the txtLimit and txtPoc_Popust
            ' handlers parse them back with Konv.TxtVoDec.
            txtLimit.Text = .Nov_limit.ToString
            txtAktiven.Text = .Aktiven
            txtSifKup.Text = .Sifra_Kup
            txtSifra_TipKartKor.Text = .Sifra_TipKartKor
            txtPoc_Popust.Text = .Poc_Popust.ToString
        End With

    End Sub


    Private Sub txtSifKor_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifKor.Validated
        ' When OE is not a laid-out field, this handler is where the OE value, FiksnaOE from
        ' DrugoLoad, reaches the object, and it does so before the user code is stored.
        If KorSoOE <> "D" Then
            MojKartKor.Sifra_OE = txtSifOe.Text
        End If


        ' The code is normalized to the box's MaxLength and written back to the box first, so the
        ' box and the object hold the same text.
        txtSifKor.Text = TekProm.SrediSifra(txtSifKor.Text, txtSifKor.MaxLength)
        MojKartKor.Sifra_Kor = txtSifKor.Text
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
        MojKartKor.ImeKor3 = txtImeKor3.Text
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

    Private sPoraka As String = ""
    ''' <summary>
    ''' Read once, when the form instance is created; every KorSoOE branch in this class compares it
    ''' with "D".
    ''' </summary>
    Private KorSoOE As String = TekParam.ZemiStr("korsooe")
    ''' <summary>
    ''' The OE code used when KorSoOE is not "D".
    ''' </summary>
    Private FiksnaOE As String = "1"


    Protected Overrides Function DefMeniLevo() As String()
        ' OVAA FUNKCIJA TREBA DA GO DEFINIRA MENIJOT LEVO
        Const BrAv = 15
        ' With BrAv = 15 the array has indexes 0 to 15, which makes 16 entries, and each one is
        ' assigned below.
        Dim MT(BrAv) As String
        MT(0) = "a-vnes_kor"
        MT(1) = "a-tipkartkor"
        MT(2) = " "
        MT(3) = "a-nivocenikartkor"
        MT(4) = "a-cenkartkor"
        MT(5) = " "
        MT(6) = "a-pregl_kor"
        MT(7) = ""
        MT(8) = "a-dnizv_kor"
        MT(9) = "a-spec_kor"
        MT(10) = "a-kart_kor"
        MT(11) = "a-kart_kontr_pregl"
        MT(12) = " "
        MT(13) = "a-kartprom"
        MT(14) = "a-kartupl"
        MT(15) = "a-grpuplkor"
        Return MT

    End Function


End Class
