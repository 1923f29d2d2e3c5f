' A data-entry form for one BazaPocNabCeni object, holding an OE code, an article code, a price
' and a document date. NacrtajEkran lays these fields out in two groups. When the object raises
' DodeliOdObj, the form copies the price and date into their controls. Each field's Validated
' handler writes the control's value back to the object. OdPocetok resets the object with Odnovo,
' refills the controls and returns focus to the OE code box.
Imports WTrgP.TextBoxPlus

Public Class MaskPocNabCeni

    Dim sPoraka As String = ""
    ''' <summary>
    ''' WithEvents lets the DodeliOdObj handler be wired here; the field is set only after
    ''' InitializeComponent in the constructor.
    ''' </summary>
    Dim WithEvents MojPocNabCeni As BazaPocNabCeni

    Public Sub New(ByVal LokObj As BazaPocNabCeni, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MojPocNabCeni = LokObj
    End Sub

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-obj", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(CType(grboxOsn, Control))
        DodPoleOpis("p-OE", 3, lblSifra_Oe, txtSifra_Oe, lblImeOrg, 30)
        DodPoleOpis("m-sifart", 12, lblSifra_Art, txtSifra_Art, lblImeArt, 30)
        ZavrsiGroup(624)

        NovGroup(CType(grboxDrPod, Control))
        DodPole("m-netonabc", 5, lblNabCena, CType(txtNabCena, Control))
        DodPole("datum", 8, lblDatum_Dok, CType(txtDatum_Dok, Control))
        ZavrsiGroup(624)

        txtSifra_Oe.DelOdKluc = True
        txtSifra_Art.DelOdKluc = True
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra_Oe
    End Sub


    Protected Overrides Function TocnaVisina() As Integer
        ' Matches the 550 passed to OpstiPodatociForma in NacrtajEkran.
        Return 550
    End Function

    Protected Overrides Sub OdPocetok()
        MojPocNabCeni.Odnovo()
        ' Called directly so the price and date boxes show the values just reset by Odnovo.
        MoiPocNabCeni_DodeliOdObj()
        ' Focus moves only when the OE box is visible and enabled.
        If txtSifra_Oe.Visible And txtSifra_Oe.Enabled Then
            Me.ActiveControl = txtSifra_Oe
        End If
    End Sub

    ''' <summary>
    ''' Only price and date are copied from the object; the two code boxes keep their text.
    ''' </summary>
    Private Sub MoiPocNabCeni_DodeliOdObj() Handles MojPocNabCeni.DodeliOdObj
        With MojPocNabCeni
            txtNabCena.Text = Konv.ObjVoStr(.NabCena)
            txtDatum_Dok.Value = Konv.ObjVoDate(.Datum_Dok)
        End With
    End Sub

    Private Sub txtSifra_Oe_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Oe.Validated
        MojPocNabCeni.Sifra_Oe = txtSifra_Oe.Text
    End Sub

    Private Sub txtSifra_Art_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Art.Validated
        MojPocNabCeni.Sifra_Art = txtSifra_Art.Text
    End Sub

    Private Sub txtNabCena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNabCena.Validated
        MojPocNabCeni.NabCena = Konv.ObjVoDec(txtNabCena.Text)
    End Sub

    Private Sub txtDatum_Dok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum_Dok.Validated
        ' Reads the date from Text, while the fill step above sets Value.
        MojPocNabCeni.Datum_Dok = Konv.ObjVoDate(txtDatum_Dok.Text)
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"h-F8p", "h-F11", "h-F12"}
    End Function


End Class
