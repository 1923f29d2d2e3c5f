' Edit form for a BazaMerenjaZaArt record: two decimal values stored under a Sifra_Kup, Datum and
' Sifra_Art key. NacrtajEkran builds the key group and the value group. Each box's Validated
' handler writes back to the object, while DodeliOdObj refills only the two value boxes from it.
' OdPocetok clears the two code boxes, resets the object and refreshes the values.
Partial Public Class MaskMerenjaZaArt
    Inherits MaskOpst

    Private WithEvents MojMerenjaZaArt As BazaMerenjaZaArt
    Private sPoraka As String = ""

    Sub New(ByVal LokObj As BazaMerenjaZaArt, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MojMerenjaZaArt = LokObj

    End Sub
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-popis", 550, tekprom.FontTekNum, 9)
        SetirajParamForma(tekprom.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPoleOpis("komint", 7, lblSifra_Kup, txtSifra_Kup, lblImeKup, 30)
        DodPole("m-datpopis", 8, lblDatum, txtDatum)
        DodPoleOpis("p-art", 7, lblSifra_Art, txtSifra_Art, lblImeArt, 30)
        ZavrsiGroup(624)

        NovGroup(grboxDr)
        DodPole("m-maslenost", 7, lblVrednost, txtVrednost)
        DodPole("m-proteini", 7, lblProteini, txtProteini)
        ZavrsiGroup(624)

        ' All three boxes of the first group are flagged DelOdKluc.
        txtSifra_Kup.DelOdKluc = True
        txtDatum.DelOdKluc = True
        txtSifra_Art.DelOdKluc = True
    End Sub

    ''' <summary>
    ''' Both MozeKopce overrides answer False unconditionally, whatever the record state.
    ''' </summary>
    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra_Kup
    End Sub

    Protected Overrides Sub OdPocetok()
        ' Only the two code boxes are cleared; txtDatum keeps its value, and the value boxes are
        ' refilled from the reset object.
        txtSifra_Kup.Text = ""
        txtSifra_Art.Text = ""

        MojMerenjaZaArt.Odnovo()

        MojMerenjaZaArt_DodeliOdObj(konv.ObjVoDec(txtVrednost.Text))
        If txtSifra_Kup.Visible And txtSifra_Art.Enabled Then Me.ActiveControl = Me.txtSifra_Kup
    End Sub

    Private Sub MojMerenjaZaArt_DodeliOdObj(ByVal Vrednost As Decimal) Handles MojMerenjaZaArt.DodeliOdObj
        With MojMerenjaZaArt

            ' konv.ObjVoStr turns the decimal values into display text.
            txtVrednost.Text = konv.ObjVoStr(.Vrednost)
            txtProteini.Text = konv.ObjVoStr(.Proteini)


        End With
    End Sub

    Private Sub txtSifra_Kup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Kup.Validated
        ' Trim keeps leading and trailing spaces out of the codes stored on the object.
        MojMerenjaZaArt.Sifra_Kup = txtSifra_Kup.Text.Trim
    End Sub


    Private Sub txtDatum_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum.Validated
        ' The date is taken from Value, not Text, so the object receives the control's typed
        ' value.
        MojMerenjaZaArt.Datum = txtDatum.Value
    End Sub


    Private Sub txtSifra_Art_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Art.Validated
        MojMerenjaZaArt.Sifra_Art = txtSifra_Art.Text.Trim
    End Sub

    Private Sub txtVrednost_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVrednost.Validated
        ' Both value boxes are converted with konv.ObjVoDec, matching the decimal display above.
        MojMerenjaZaArt.Vrednost = konv.ObjVoDec(txtVrednost.Text)
    End Sub
    Private Sub txtProteini_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProteini.Validated
        MojMerenjaZaArt.Proteini = konv.ObjVoDec(txtProteini.Text)
    End Sub
    Protected Overrides Function DefMeniLevo() As String()
        ' rez(1) allocates two elements, indices 0 and 1, and both are set to empty strings.
        Dim rez(1) As String

        rez(0) = ""
        rez(1) = ""

        Return rez
    End Function
End Class
