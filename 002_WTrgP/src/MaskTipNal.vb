''' <summary>
''' Edits one BazaTipNal record through a form with a code field, a name, one-character option
''' fields, a country-dependent book option and an account field with a description label. The
''' object's DodeliOdObj event copies each property into its control, and each control's Validated
''' event copies its text back into one property. NacrtajEkran decides which controls appear. The
''' refresh handler repeats the same country test, so only the book control on screen is loaded.
''' OdPocetok resets the object, refreshes the controls and refocuses the code field.
''' </summary>
Public Class MaskTipNal

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private WithEvents txtIme As New StrTextBox(30, "", False, GreskaProv)
    ''' <summary>
    ''' All option fields share one ErrorProvider, whose container becomes this form in
    ''' NacrtajEkran.
    ''' </summary>
    Private WithEvents txtKnizi As New StrTextBox(1, "DN", False, GreskaProv)
    Private WithEvents txtSvojNalog As New StrTextBox(1, "DN", False, GreskaProv)
    Private WithEvents txtMoraSubAn As New StrTextBox(1, "ND", False, GreskaProv)
    Private WithEvents txtNorrelorDanok As New StrTextBox(1, "DN", False, GreskaProv)
    Private WithEvents txtNorrelorDanokDev As New StrTextBox(1, "DN", False, GreskaProv)
    Private WithEvents txtPredlDatNaDok As New StrTextBox(1, "ND", False, GreskaProv)
    Private WithEvents txtVoDDVKnig As New StrTextBox(1, "ND", False, GreskaProv)
    ''' <summary>
    ''' Two controls back the same KojaKnigaFakt property, each with its own character string, and
    ''' NacrtajEkran places at most one of them, chosen by TekParam.Drzava.
    ''' </summary>
    Private WithEvents txtKojaKnigaFakt As New StrTextBox(1, "XCNAR ", False, GreskaProv)
    Private WithEvents txtKojaKnigaFaktKS As New StrTextBox(1, "XISHD ", False, GreskaProv)
    Private WithEvents txtPredlNarNal As New StrTextBox(1, "ND", False, GreskaProv)
    Private WithEvents txtSifra As Kluc
    Private WithEvents MoiNalozi As BazaTipNal

    Private lblSifra As New System.Windows.Forms.Label
    Private lblIme As New System.Windows.Forms.Label
    Private lblKnizi As New System.Windows.Forms.Label
    Private lblDod_Knizi As New System.Windows.Forms.Label

    Private lblSvojNalog As New System.Windows.Forms.Label
    Private lblDod_SvojNalog As New System.Windows.Forms.Label

    Private lblMoraSubAn As New System.Windows.Forms.Label
    Private lblDod_MoraSubAn As New System.Windows.Forms.Label

    Private lblNorrelorDanok As New System.Windows.Forms.Label
    Private lblNorrelorDanokDev As New System.Windows.Forms.Label

    Private lblDod_NorrelorDanok As New System.Windows.Forms.Label
    Private lblDod_NorrelorDanokDev As New System.Windows.Forms.Label

    Private lblPredlDatNaDok As New System.Windows.Forms.Label
    Private lblPredlDatNaDokDN As New System.Windows.Forms.Label

    Private lblVoDDVKnig As New System.Windows.Forms.Label
    Private lblVoDDVKnigDN As New System.Windows.Forms.Label

    Private lblKojaKnigaFakt As New System.Windows.Forms.Label
    Private lblKojaKnigaFaktOpis As New System.Windows.Forms.Label

    Private lblPredlNarNal As New System.Windows.Forms.Label
    Private lblPredlNarNalDN As New System.Windows.Forms.Label

    Private lblKto As New System.Windows.Forms.Label()
    Private lblImeKto As New System.Windows.Forms.Label()

    ''' <summary>
    ''' The lblImeKto label goes both to this control and, in NacrtajEkran, to DodPoleOpis as the
    ''' label beside the account code.
    ''' </summary>
    Private WithEvents txtKto As New TugaSifra("Anal", 10, lblImeKto, GreskaProv)

    Private grboxOsn As New System.Windows.Forms.GroupBox

    Private sPoraka As String = ""

    Public Sub New(ByVal LokObj As BazaTipNal, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Assigning the WithEvents field attaches the DodeliOdObj handler. The key control then
        ' gets width 3, matching the code field in NacrtajEkran, along with the record object and
        ' the four navigation buttons.
        MoiNalozi = LokObj
        'Add any initialization after the InitializeComponent() call
        txtSifra = New Kluc("TipNal", 3, MoiNalozi, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-Nal", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)
        NovGroup(grboxOsn)
        ' The order of the DodPole calls between NovGroup and ZavrsiGroup sets the order of the
        ' fields on screen. For option fields, the last two arguments pass the side label and a
        ' key string for its text.
        DodPole("m-SifNal", 3, lblSifra, txtSifra)
        DodPole("m-ImeNal", 30, lblIme, txtIme)
        DodPole("m-Knizi", 2, lblKnizi, txtKnizi, lblDod_Knizi, "m-dod-dane")
        DodPole("m-SvojNal", 2, lblSvojNalog, txtSvojNalog, lblDod_SvojNalog, "m-dod-dane")
        DodPole("m-MoraSubAn", 2, lblMoraSubAn, txtMoraSubAn, lblDod_MoraSubAn, "m-dod-neda")
        DodPole("m-NorrelorDanok", 2, lblNorrelorDanok, txtNorrelorDanok, lblDod_NorrelorDanok, "m-dod-dane")
        DodPole("m-NorrelorDanokDev", 2, lblNorrelorDanokDev, txtNorrelorDanokDev, lblDod_NorrelorDanokDev, "m-dod-dane")
        DodPole("m-predldat", 2, lblPredlDatNaDok, txtPredlDatNaDok, lblPredlDatNaDokDN, "m-dod-neda")
        DodPole("m-DDVKn", 2, lblVoDDVKnig, txtVoDDVKnig, lblVoDDVKnigDN, "m-dod-neda")

        ' Only BH and KS add a book field. For any other country neither control is on the form,
        ' so neither Validated handler can fire, and KojaKnigaFakt keeps whatever the object
        ' holds.
        If TekParam.Drzava = "BH" Then
            DodPole("m-koja_kniga_fakt", 2, lblKojaKnigaFakt, txtKojaKnigaFakt, lblKojaKnigaFaktOpis, "m-kojakniga_opis")
        ElseIf TekParam.Drzava = "KS" Then
            DodPole("m-koja_kniga_fakt_ks", 2, lblKojaKnigaFakt, txtKojaKnigaFaktKS, lblKojaKnigaFaktOpis, "m-kojakniga_opis_ks")
        End If
        DodPoleOpis("m-ktoblg", 6, lblKto, txtKto, lblImeKto, 15)

        DodPole("predl-nar-nal", 2, lblPredlNarNal, txtPredlNarNal, lblPredlNarNalDN, "m-dod-neda")
        ZavrsiGroup(624)
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
    End Sub

    Protected Overrides Sub OdPocetok()
        MoiNalozi.Odnovo()
        ' Calling the handler directly after Odnovo fills the controls from the reset object,
        ' whether or not Odnovo itself raises DodeliOdObj.
        MoiNalozi_DodeliOdObj()
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra
    End Sub

    Private Sub MoiNalozi_DodeliOdObj() Handles MoiNalozi.DodeliOdObj
        With MoiNalozi
            ' Convert.ToString turns Sifra_Nal into text for the key control, and no handler in
            ' this form writes the code back.
            txtSifra.Text = Convert.ToString(.Sifra_Nal)
            txtIme.Text = .ImeNal
            txtKnizi.Text = .Knizi
            txtSvojNalog.Text = .SvojNal
            txtMoraSubAn.Text = .MoraSubAn
            txtNorrelorDanok.Text = .NorrelorDanok
            txtNorrelorDanokDev.Text = .NorrelorDanokDev
            txtPredlDatNaDok.Text = .PredlDatNaDok
            txtVoDDVKnig.Text = .VoDDV_Knig
            ' This test must stay in step with the one in NacrtajEkran. Without it, the control
            ' that is actually on the form would not be refreshed and would show a stale value.
            If TekParam.Drzava = "BH" Then
                txtKojaKnigaFakt.Text = .KojaKnigaFakt
            ElseIf TekParam.Drzava = "KS" Then
                txtKojaKnigaFaktKS.Text = .KojaKnigaFakt
            End If

            txtKto.Text = .Kto_Blag
            txtPredlNarNal.Text = .Predl_Nar_Nal
        End With
    End Sub

    ''' <summary>
    ''' Each Validated handler copies one control's text into one property after the control passes
    ''' validation on losing focus, so an edited field the user never leaves is not yet written
    ''' back.
    ''' </summary>
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MoiNalozi.ImeNal = txtIme.Text
    End Sub

    Private Sub txtKnizi_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKnizi.Validated
        MoiNalozi.Knizi = txtKnizi.Text
    End Sub
    Private Sub txtMoraSubAn_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMoraSubAn.Validated
        MoiNalozi.MoraSubAn = txtMoraSubAn.Text
    End Sub
    Private Sub txtNorrelorDanok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNorrelorDanok.Validated
        MoiNalozi.NorrelorDanok = txtNorrelorDanok.Text
    End Sub
    Private Sub txtNorrelorDanokDev_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNorrelorDanokDev.Validated
        MoiNalozi.NorrelorDanokDev = txtNorrelorDanokDev.Text
    End Sub
    Private Sub txtPredlDatNaDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPredlDatNaDok.Validated
        MoiNalozi.PredlDatNaDok = txtPredlDatNaDok.Text
    End Sub
    Private Sub txtSvojNalog_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSvojNalog.Validated
        MoiNalozi.SvojNal = txtSvojNalog.Text
    End Sub
    Private Sub txtVoDDVKnig_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVoDDVKnig.Validated
        MoiNalozi.VoDDV_Knig = txtVoDDVKnig.Text
    End Sub
    ''' <summary>
    ''' Both book controls write KojaKnigaFakt, so the stored value comes from whichever of the two
    ''' the form shows.
    ''' </summary>
    Private Sub txtKojaKnigaFakt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKojaKnigaFakt.Validated
        MoiNalozi.KojaKnigaFakt = txtKojaKnigaFakt.Text
    End Sub
    Private Sub txtKojaKnigaFaktKS_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKojaKnigaFaktKS.Validated
        MoiNalozi.KojaKnigaFakt = txtKojaKnigaFaktKS.Text
    End Sub
    Private Sub txtKto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKto.Validated
        ' Only the account code text is stored; the description label beside it is not written
        ' into the object.
        MoiNalozi.Kto_Blag = txtKto.Text
    End Sub
    Private Sub txtPredlNarNal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPredlNarNal.Validated
        MoiNalozi.Predl_Nar_Nal = txtPredlNarNal.Text
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' Dim Slika(1) declares upper bound 1, so the array holds exactly the two menu keys
        ' assigned on the next line.
        Dim Slika(1) As String
        Slika(0) = "a-tipdok" : Slika(1) = "a-pregtipkup"
        Return Slika
    End Function
End Class
