''' <summary>
''' Binds a BazaTipKartKor object to the form's text boxes in both directions. When the object
''' raises DodeliOdObj, every property is copied into its field. Each field's Validated handler
''' writes its text back to the matching property, so an edit reaches the object only after the
''' field passes validation and loses focus. The constructor must call InitializeComponent before it
''' stores the object and rebuilds txtSifra as a Kluc wired to the navigation buttons. NacrtajEkran
''' lays out the fields, OdPocetok resets the object and refreshes the screen, and DefMeniLevo
''' supplies the side menu keys.
''' </summary>
Public Class MaskTipKartKor
    Inherits MaskOpst

    Private sPoraka As String = ""

    ''' <summary>
    ''' WithEvents is needed for the Handles clause on MoiTipKartKor_DodeliOdObj. This is the same
    ''' instance the base class receives as BazaOpstObj.
    ''' </summary>
    Private WithEvents MoiTipKartKor As BazaTipKartKor

    Sub New(ByVal LokObj As BazaTipKartKor, ByVal AktMoznost As String)
        MyBase.New(CType(LokObj, BazaOpstObj), AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        MoiTipKartKor = LokObj
        ' Replaces the designer's txtSifra with a Kluc that holds the object and the four
        ' navigation buttons. It has to come after InitializeComponent, otherwise the buttons
        ' would still be Nothing.
        txtSifra = New Kluc("TipKartKor", 4, MoiTipKartKor, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
        'Add any initialization after the InitializeComponent() call
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-kdr1", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovGroup(grboxOsn)

        DodPole("Sifra", 3, lblSifra, txtSifra)
        DodPole("Ime", 30, lblIme, txtIme)
        ' This call has two extra arguments beyond the plain fields: a second label and the key
        ' "p-da_ne".
        DodPole("m-kredit", 2, lblDaliKredit, txtDaliKredit, lblDodDaliKredit, "p-da_ne")
        ' The key field for the price level is added through DodPoleOpis, which takes a
        ' description label and a width of 10.
        DodPoleOpis("m-nivoceni", 3, lblImeKartKor, txtSifra_CeniKartKor, lblDodImeKartKor, 10)
        DodPole("m-popust", 5, lblFix_Popust, txtFix_Popust)
        DodPole("m-pers_detali", 5, lblPersDetal, txtPersDetali)
        DodPole("m-zaed_pf_kod", 5, lblPrefixKod, txtPrefixKod)

        ZavrsiGroup(624)

    End Sub

    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtSifra

    End Sub

    Protected Overrides Sub OdPocetok()
        MoiTipKartKor.Odnovo()
        MoiTipKartKor_DodeliOdObj()
        ' Focus returns to the key field only when it can take it. Because both tests are plain
        ' properties, using And instead of AndAlso changes nothing.
        If txtSifra.Visible And txtSifra.Enabled Then ActiveControl = txtSifra
    End Sub

    ''' <summary>
    ''' Runs when the object raises the event, and OdPocetok also calls it directly after Odnovo.
    ''' </summary>
    Private Sub MoiTipKartKor_DodeliOdObj() Handles MoiTipKartKor.DodeliOdObj
        With MoiTipKartKor
            txtSifra.Text = .Sifra
            txtIme.Text = .Ime
            txtDaliKredit.Text = .DaliKredit
            txtSifra_CeniKartKor.Text = .Sifra_CeniKartKor
            ' Numeric and flag properties are turned into text through Konv.ObjVoStr. Fix_Popust
            ' is boxed to Object first.
            txtFix_Popust.Text = Konv.ObjVoStr(CType(.Fix_Popust, Object))
            txtPersDetali.Text = Konv.ObjVoStr(.DaliPersDetali)
            txtPrefixKod.Text = Konv.ObjVoStr(.PrefixKod)
        End With
    End Sub

    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MoiTipKartKor.Ime = txtIme.Text
    End Sub

    Private Sub txtDaliKredit_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDaliKredit.Validated
        MoiTipKartKor.DaliKredit = txtDaliKredit.Text
    End Sub

    Private Sub txtSifra_CeniKartKor_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_CeniKartKor.Validated
        MoiTipKartKor.Sifra_CeniKartKor = txtSifra_CeniKartKor.Text
    End Sub

    Private Sub txtFix_Popust_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFix_Popust.Validated
        MoiTipKartKor.Fix_Popust = Konv.ObjVoDec(txtFix_Popust.Text)
    End Sub

    Private Sub txtPrefixKod_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPrefixKod.Validated
        MoiTipKartKor.PrefixKod = Konv.ObjVoStr(txtPrefixKod.Text)
    End Sub
    Private Sub txtPersDetali_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPersDetali.Validated
        MoiTipKartKor.DaliPersDetali = Konv.ObjVoStr(txtPersDetali.Text)
    End Sub


    Protected Overrides Function DefMeniLevo() As String()
        ' The upper bound is 14, so the array has 15 slots, 0 through 14, and each one is filled
        ' below. The "-" entries sit between groups of keys.
        Dim stavki(14) As String
        stavki(0) = "a-vnes_kor" : stavki(1) = "a-tipkartkor"
        stavki(2) = "-"
        stavki(3) = "a-nivocenikartkor" : stavki(4) = "a-cenkartkor"
        stavki(5) = "-"
        stavki(6) = "a-pregl_kor" : stavki(7) = "-"
        stavki(8) = "a-dnizv_kor" : stavki(9) = "a-spec_kor" : stavki(10) = "a-kart_kor"
        stavki(11) = "-" : stavki(12) = "a-kartprom" : stavki(13) = "a-kartupl"
        stavki(14) = "a-grpuplkor"

        DefMeniLevo = stavki
    End Function

End Class
