''' <summary>
''' A data-entry form for a BazaFiskProm object. It lays out fields for organisational unit, date
''' and register number, then tariff amounts with optional tax fields, payment fields and an
''' optional turnover group. Each control writes its value back into the object when it validates.
''' The object's DodeliOdObj event goes the other way and refills every control. The rates in
''' bProcDDV1 and bProcDDV2 are shared state: NajdiDanStapki loads them after a fill or a date
''' change, and both the computed tax labels and the save check in DrugoProveriAkc read them.
''' </summary>
Public Class MaskFiskProm
    Inherits MaskOpst

    ''' <summary>
    ''' Read from TekParam once per form instance; only the value "D" makes DrugoLoad show the
    ''' grboxOpc group.
    ''' </summary>
    Dim DopProm As String = TekParam.ZemiStr("FiskProm_Promet")
    ''' <summary>
    ''' When "D", NacrtajEkran adds the tax labels and fields beside both tariffs and
    ''' DrugoProveriAkc checks them on save; any other value skips both.
    ''' </summary>
    Dim FiscProm_DDV_Mask As String = TekParam.ZemiStr("FiscProm_DDV_Mask")
    ''' <summary>
    ''' Any value other than "N" adds the payment, bill-count and line-count fields to the layout.
    ''' </summary>
    Dim FiscProm_Got_Mask As String = TekParam.ZemiStr("FiscProm_Got_Mask")

    ''' <summary>
    ''' WithEvents lets MoiFiskProm_DodeliOdObj handle the object's DodeliOdObj event once this
    ''' field is assigned in the constructor.
    ''' </summary>
    Private WithEvents MojFiskProm As BazaFiskProm
    ''' <summary>
    ''' Percentage rates for tariffs 1 and 2, refreshed by NajdiDanStapki and read by PresmDan and
    ''' DrugoProveriAkc.
    ''' </summary>
    Private bProcDDV1, bProcDDV2 As Decimal

    Public Sub New(ByVal LokObj As BazaFiskProm, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call
        MojFiskProm = LokObj
    End Sub


    ''' <summary>
    ''' Fields are appended in call order inside each NovGroup/ZavrsiGroup pair, so the If blocks
    ''' decide which rows appear and where they fall.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-obj", 550, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovGroup(grboxOsn)
        DodPoleOpis("p-OE", 3, lblSifra_Oe, txtSifra_Oe, lblImeOrg, 30)
        DodPole("datum", 8, lblDatum_Dok, txtDatum_Dok)
        DodPole("m-brkasa", 3, lblBrKasa, txtBrKasa)
        ZavrsiGroup(824)
        NovGroup(grboxDrPod)
        DodPole("m-tar1", 10, lblTar1, txtTar1)
        If FiscProm_DDV_Mask = "D" Then
            ' An empty, fixed-width, right-aligned label that PresmDan later fills with the
            ' computed tax; the tax field's label is then moved 70 to the right to clear it.
            DodLabelaDesno(1, 7, lblPresmDanok1, "", 0)
            lblPresmDanok1.TextAlign = ContentAlignment.MiddleRight
            lblPresmDanok1.AutoSize = False
            DodPoleDesno("DDV", 10, lblDanok1, txtDanok1)
            lblDanok1.AutoSize = True
            lblDanok1.Left += 70
        End If
        DodPole("m-tar2", 10, lblTar2, txtTar2)
        If FiscProm_DDV_Mask = "D" Then
            DodLabelaDesno(1, 7, lblPresmDanok2, "", 0)
            lblPresmDanok2.TextAlign = ContentAlignment.MiddleRight
            lblPresmDanok2.AutoSize = False
            DodPoleDesno("DDV", 10, lblDanok2, txtDanok2)
            lblDanok2.AutoSize = True
            lblDanok2.Left += 70
        End If
        DodPole("m-tar3", 10, lblTar0, txtTar0)
        If FiscProm_Got_Mask <> "N" Then
            DodPole("m-gotovina", 10, lblGotovina, txtGotovina)
            DodPole("m-cek", 10, lblCek, txtCek)
            DodPole("m-kredit", 10, lblKredit, txtKredit)
            DodPole("m-brski", 5, lblBr_Smetki, txtBr_Smetki)
            DodPoleDesno("m-linii", 5, lblLinii, txtLinii)
        End If
        ZavrsiGroup(624)
        NovGroup(grboxOpc)
        DodPole("m-vkupenp", 10, lblPromet, txtPromet)
        DodPole("m-predadprom", 10, lblPredadeno, txtPredadeno)
        DodPole("m-pocetno", 10, lblPocetno, txtPocetno)
        DodPole("m-ostvokasa", 10, lblOstVoKasa, txtOstVoKasa)
        DodPole("m-drizl", 10, lblDr_Izlezi, txtDr_Izlezi)
        DodPole("m-vntrgkn", 2, lblVnTrgKn, chkVnTrgKn)
        ZavrsiGroup(624)
        ' The first three fields are flagged DelOdKluc; no other field is.
        txtSifra_Oe.DelOdKluc = True
        txtDatum_Dok.DelOdKluc = True
        txtBrKasa.DelOdKluc = True
    End Sub

    Protected Overrides Sub DrugoLoad()
        ActiveControl = txtSifra_Oe
        ' Only the visibility changes: the hidden group's controls are still filled by
        ' MoiFiskProm_DodeliOdObj.
        If DopProm <> "D" Then grboxOpc.Visible = False Else grboxOpc.Visible = True
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 570
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function

#Region "Emitiranje na kontroli"

    ''' <summary>
    ''' Resets the object, then calls the fill handler directly so the controls reflect the reset
    ''' values before focus returns to the first field.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        With MojFiskProm
            .Odnovo()
            MoiFiskProm_DodeliOdObj()
            If txtSifra_Oe.Visible And txtSifra_Oe.Enabled Then ActiveControl = txtSifra_Oe
        End With
    End Sub

#End Region

    ''' <summary>
    ''' Copies every property into its control, then reloads the rates before the two labels are
    ''' computed, because PresmDan reads bProcDDV1 and bProcDDV2 as they stand.
    ''' </summary>
    Private Sub MoiFiskProm_DodeliOdObj() Handles MojFiskProm.DodeliOdObj
        With MojFiskProm
            txtTar1.Text = Konv.ObjVoStr(.Tar1)
            txtTar2.Text = Konv.ObjVoStr(.Tar2)
            txtTar0.Text = Konv.ObjVoStr(.Tar0)
            txtGotovina.Text = Konv.ObjVoStr(.Gotovina)
            txtCek.Text = Konv.ObjVoStr(.Cek)
            txtKredit.Text = Konv.ObjVoStr(.Kredit)
            txtPosn1.Text = Konv.ObjVoStr(.POsn1)
            txtPosn2.Text = Konv.ObjVoStr(.POsn2)
            txtBr_Smetki.Text = Konv.ObjVoStr(.Br_Smetki)
            txtLinii.Text = Konv.ObjVoStr(.Linii)
            txtPromet.Text = Konv.ObjVoStr(.Promet)
            txtPredadeno.Text = Konv.ObjVoStr(.Predadeno)
            txtPocetno.Text = Konv.ObjVoStr(.Pocetno)
            txtOstVoKasa.Text = Konv.ObjVoStr(.OstVoKasa)
            txtDr_Izlezi.Text = Konv.ObjVoStr(.Dr_Izlezi)
            txtDanok1.Text = Konv.ObjVoStr(.Danok1)
            txtDanok2.Text = Konv.ObjVoStr(.Danok2)
            ' The check box is ticked only for the stored value "D".
            chkVnTrgKn.Checked = (.VnVoTrgKn = "D")
            NajdiDanStapki()
            PresmDan(lblPresmDanok1, MojFiskProm.Tar1, bProcDDV1)
            PresmDan(lblPresmDanok2, MojFiskProm.Tar2, bProcDDV2)
        End With
    End Sub

#Region "Geteri"
    Private Sub txtSifra_Oe_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifra_Oe.Validated
        MojFiskProm.Sifra_OE = txtSifra_Oe.Text
    End Sub
    ''' <summary>
    ''' A new date can change the valid rates, so both labels are recomputed after the reload, not
    ''' just the one for the edited tariff.
    ''' </summary>
    Private Sub txtDatum_Dok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatum_Dok.Validated
        MojFiskProm.Datum = txtDatum_Dok.Value
        NajdiDanStapki()
        PresmDan(lblPresmDanok1, MojFiskProm.Tar1, bProcDDV1)
        PresmDan(lblPresmDanok2, MojFiskProm.Tar2, bProcDDV2)
    End Sub
    Private Sub txtBrKasa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBrKasa.Validated
        MojFiskProm.BrKasa = Konv.ObjVoInt(txtBrKasa.Text)
    End Sub
    Private Sub txtTar1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTar1.Validated
        MojFiskProm.Tar1 = Konv.ObjVoDec(txtTar1.Text)
        ' The label is recomputed with the rates valid for the current document date.
        PresmDan(lblPresmDanok1, MojFiskProm.Tar1, bProcDDV1)
    End Sub
    ''' <summary>
    ''' Recomputes the second label with the rate last loaded for the current date.
    ''' </summary>
    Private Sub txtTar2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTar2.Validated
        MojFiskProm.Tar2 = Konv.ObjVoDec(txtTar2.Text)
        PresmDan(lblPresmDanok2, MojFiskProm.Tar2, bProcDDV2)
    End Sub
    Private Sub txtTar0_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTar0.Validated
        MojFiskProm.Tar0 = Konv.ObjVoDec(txtTar0.Text)
    End Sub
    Private Sub txtGotovina_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGotovina.Validated
        MojFiskProm.Gotovina = Konv.ObjVoDec(txtGotovina.Text)
    End Sub
    Private Sub txtCek_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCek.Validated
        MojFiskProm.Cek = Konv.ObjVoDec(txtCek.Text)
    End Sub
    Private Sub txtKredit_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKredit.Validated
        MojFiskProm.Kredit = Konv.ObjVoDec(txtKredit.Text)
    End Sub
    Private Sub txtPosn1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPosn1.Validated
        MojFiskProm.POsn1 = Konv.ObjVoDec(txtPosn1.Text)
    End Sub
    Private Sub txtPosn2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPosn2.Validated
        MojFiskProm.POsn2 = Konv.ObjVoDec(txtPosn2.Text)
    End Sub
    Private Sub txtDanok1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDanok1.Validated
        MojFiskProm.Danok1 = Konv.ObjVoDec(txtDanok1.Text)
    End Sub
    Private Sub txtDanok2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDanok2.Validated
        MojFiskProm.Danok2 = Konv.ObjVoDec(txtDanok2.Text)
    End Sub
    Private Sub txtBr_Smetki_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBr_Smetki.Validated
        MojFiskProm.Br_Smetki = Konv.ObjVoInt(txtBr_Smetki.Text)
    End Sub
    Private Sub txtLinii_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLinii.Validated
        MojFiskProm.Linii = Konv.ObjVoInt(txtLinii.Text)
    End Sub
    Private Sub txtPromet_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPromet.Validated
        MojFiskProm.Promet = Konv.ObjVoDec(txtPromet.Text)
    End Sub
    Private Sub txtPredadeno_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPredadeno.Validated
        MojFiskProm.Predadeno = Konv.ObjVoDec(txtPredadeno.Text)
    End Sub
    Private Sub txtPocetno_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPocetno.Validated
        MojFiskProm.Pocetno = Konv.ObjVoDec(txtPocetno.Text)
    End Sub
    Private Sub txtOstVoKasa_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOstVoKasa.Validated
        MojFiskProm.OstVoKasa = Konv.ObjVoDec(txtOstVoKasa.Text)
    End Sub
    Private Sub txtDr_Izlezi_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDr_Izlezi.Validated
        MojFiskProm.Dr_Izlezi = Konv.ObjVoDec(txtDr_Izlezi.Text)
    End Sub
    ''' <summary>
    ''' Stores "D" when ticked and "N" otherwise, matching the test used when filling.
    ''' </summary>
    Private Sub chkVnTrgKn_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkVnTrgKn.Validated
        If chkVnTrgKn.Checked Then MojFiskProm.VnVoTrgKn = "D" Else MojFiskProm.VnVoTrgKn = "N"
    End Sub
    ''' <summary>
    ''' Extracts the tax contained in a gross amount: the amount is divided by (1 + rate/100) to get
    ''' the base, and the base is multiplied by rate/100. For example, 110 at rate 10 gives 110 /
    ''' 1.1 = 100 and 100 × 0.1 = 10.00. A zero amount blanks the label instead of showing 0.00.
    ''' </summary>
    Private Sub PresmDan(ByVal wlblPrik As Label, ByVal wIzn As Decimal, ByVal wProc As Decimal)
        If wIzn = 0 Then wlblPrik.Text = "" Else wlblPrik.Text = ((wIzn / (1 + wProc / 100)) * wProc / 100).ToString("0.00")
    End Sub
    ''' <summary>
    ''' Seeds rates 1 and 2 with 18 and 5, then asks BazaDDVStapki for the rates valid on the
    ''' document date. The rates are read here, when the object fills the screen or the date changes,
    ''' so they must be loaded before PresmDan or DrugoProveriAkc use them.
    ''' </summary>
    Private Sub NajdiDanStapki()
        bProcDDV1 = 18
        bProcDDV2 = 5
        BazaDDVStapki.VazeckiStapkiZaDatum(MojFiskProm.Datum, bProcDDV1, bProcDDV2)
    End Sub
#End Region

    ''' <summary>
    ''' The save check runs only when the tax fields are shown. It recomputes each tariff's tax with
    ''' the same formula as PresmDan and rejects the save when the entered tax differs by more than
    ''' 1.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        If FiscProm_DDV_Mask = "D" Then
            With MojFiskProm
                ' For example, Tar1 110 at rate 10 expects 10: a Danok1 of 11.5 differs by 1.5 and
                ' fails with the " (A)" suffix, while 11 differs by exactly 1 and passes.
                If Math.Abs(.Tar1 / (1 + bProcDDV1 / 100) * bProcDDV1 / 100 - .Danok1) > 1 Then Msg.Kazi("promet-neodg-ddv", " (A)") : Return False
                If Math.Abs(.Tar2 / (1 + bProcDDV2 / 100) * bProcDDV2 / 100 - .Danok2) > 1 Then Msg.Kazi("promet-neodg-ddv", " (B)") : Return False
            End With
        End If
        ' Also reached when the tax fields are off, so no tax comparison happens then.
        Return True
    End Function


End Class
