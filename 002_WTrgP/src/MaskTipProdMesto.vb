' Edits one record held in a BazaTipProdMesto object, with two fields: a three-character key box
' and a name box. The object's DodeliOdObj event copies the code and name into the form, and the
' name box writes back to the object on Validated. OdPocetok resets the object, refreshes the
' controls and returns focus to the key.
Partial Public Class MaskTipProdMesto

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private WithEvents txtImeTipProdM As New StrTextBox(30, "", False, GreskaProv)
    Private WithEvents MojTipProdMesto As BazaTipProdMesto
    Private WithEvents txtSifra As Kluc
    Private lblSifra As New System.Windows.Forms.Label
    Private lblIme As New System.Windows.Forms.Label
    Private grboxOsn As New System.Windows.Forms.GroupBox

    Public Sub New(ByVal LokObj As BazaTipProdMesto, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        '
        MojTipProdMesto = LokObj
        ' Built in the constructor because it needs LokObj and the navigation buttons.
        txtSifra = New Kluc("TipProdMesto", 3, MojTipProdMesto, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)
    End Sub


    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-Nal", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)
        NovGroup(grboxOsn)
        DodPole("m-sifra", 3, lblSifra, txtSifra)
        DodPole("m-imetipprodm", 30, lblIme, txtImeTipProdM)
        ZavrsiGroup(624)
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
    End Sub

    Protected Overrides Sub OdPocetok()
        MojTipProdMesto.Odnovo()
        ' Called directly after the reset so the form shows the reset values.
        MojTipProdMesto_DodeliOdObj()
        If txtSifra.Visible And txtSifra.Enabled Then
            Me.ActiveControl = txtSifra
        End If
    End Sub

    Private Sub MojTipProdMesto_DodeliOdObj() Handles MojTipProdMesto.DodeliOdObj
        With MojTipProdMesto
            ' The code is converted to text with Konv.ObjVoStr before being shown in the key box.
            txtSifra.Text = Konv.ObjVoStr(.Sif_TipProdM)
            txtImeTipProdM.Text = .ImeTipProdM
        End With
    End Sub

    Private Sub txtIme_TipProdM_Validated(ByVal sender As Object _
            , ByVal e As System.EventArgs) Handles txtImeTipProdM.Validated
        ' Only a validated name reaches the object, so an edit still in progress is not copied.
        MojTipProdMesto.ImeTipProdM = txtImeTipProdM.Text
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        DefMeniLevo = New String() _
          {"a-tipdok", "a-pregtipkup"}
    End Function

End Class
