''' <summary>
''' Data-entry form for one currency record held in a BazaValuti object. The constructor keeps the
''' object and builds the key field txtSifra, which is tied to the object and the four navigation
''' buttons. NacrtajEkran lays out a single group of five labelled fields. Values reach the screen
''' in MojaValuta_DodeliOdObj, which runs on the object's DodeliOdObj event or from OdPocetok after
''' Odnovo resets the object. Values go back through each field's Validated handler, so the object
''' only sees an edit once focus leaves that field.
''' </summary>
Public Class MaskValuti

    Private GreskaProv As New ErrorProvider
    Private lblSifra As New Label, lblImeVal As New Label, lblBankKod As New Label, lblZemja As New Label, lblFaktor As New Label
    Private WithEvents txtImeVal As New StrTextBox(20, "", False, GreskaProv)
    Private WithEvents txtBankKod As New StrTextBox(3, "", True, GreskaProv)
    Private WithEvents txtZemja As New StrTextBox(20, "", True, GreskaProv)
    Private WithEvents txtFaktor As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private grboxOsn As New GroupBox
    Private WithEvents MojaValuta As BazaValuti
    Private WithEvents txtSifra As Kluc
    Private sPoraka As String = ""

    Public Sub New(ByVal LokObj As BazaValuti, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call
        MojaValuta = LokObj
        ' The key field is built only after MojaValuta is assigned, because it is handed that
        ' object; built earlier it would receive Nothing.
        txtSifra = New Kluc("KrsLista", 3, MojaValuta, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub
    Protected Overrides Sub NacrtajEkran()
        ' The error provider is shared by the three StrTextBox fields, so its container is set
        ' before any field is added.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-podgr", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Mala)
        NovGroup(grboxOsn)
        DodPole("m-SifVal", 3, lblSifra, txtSifra)
        DodPole("m-ImeVal", 20, lblImeVal, txtImeVal)
        DodPole("m-bank_kod", 3, lblBankKod, txtBankKod)
        DodPole("m-zemja", 20, lblZemja, txtZemja)
        DodPole("m-faktor", 4, lblFaktor, txtFaktor)
        ZavrsiGroup(624)
    End Sub
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
        txtImeVal.Font = New Font(TekProm.fontTekNum, txtImeVal.Font.Size)
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 420
    End Function

    Protected Overrides Sub OdPocetok()
        ' The object is reset first and then copied to the screen, so the fields show the cleared
        ' record.
        MojaValuta.Odnovo()
        MojaValuta_DodeliOdObj()
        ' Focus moves to the key field only when that field can take it.
        If txtSifra.Visible And txtSifra.Enabled Then Me.ActiveControl = txtSifra
    End Sub
    Private Sub MojaValuta_DodeliOdObj() Handles MojaValuta.DodeliOdObj
        With MojaValuta
            txtSifra.Text = .Sifra_Val
            txtImeVal.Text = .ImeVal
            txtBankKod.Text = .BankKod
            txtZemja.Text = .Zemja
            txtFaktor.Text = .Faktor.ToString
        End With
    End Sub
    Private Sub txtImeVal_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtImeVal.Validated
        MojaValuta.ImeVal = txtImeVal.Text
    End Sub


    Private Sub txtBankKod_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBankKod.Validated
        MojaValuta.BankKod = txtBankKod.Text
    End Sub
    Private Sub txtZemja_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtZemja.Validated
        MojaValuta.Zemja = txtZemja.Text
    End Sub
    Private Sub txtFaktor_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFaktor.Validated
        ' The factor is stored as an integer through Konv.TxtVoInt, while MojaValuta_DodeliOdObj
        ' shows it again with Faktor.ToString.
        MojaValuta.Faktor = Konv.TxtVoInt(txtFaktor.Text)
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-pregpgr", "a-grupi", "a-pregpgr"}
    End Function

End Class
