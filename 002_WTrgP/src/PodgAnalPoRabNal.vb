' Collects the options for a production analysis by work orders and passes them to
' IzvMater.IzvAnalPoRabNal. NacrtajEkran lays out the fields, and DrugoLoad then fills them with
' defaults read from TekParam when the form is built. The form offers two ways to pick document
' types: free-text boxes, or checked lists filled from a stored procedure. The Validated handlers
' keep these two sources apart: checking a list clears its boxes, and typing in a box unchecks its
' list. IzvrsiPrikaz merges whatever remains into comma-separated strings before the report call.
Partial Public Class PodgAnalPoRabNal

    Dim GreskaProv As New ErrorProvider

    ''' <summary>
    ''' These values are read once, when the form instance is created, so parameters changed later
    ''' are not seen by an open form.
    ''' </summary>
    Dim KojaFirma As String = TekParam.KojaFirma.Trim

    Dim DefProizOrgTrosok As Integer = TekParam.ZemiInt("proiz_org_trosok")
    Dim DefProizOrgProizv As Integer = TekParam.ZemiInt("proiz_org_proizv")
    Dim DefProizTipdTrosok As Integer = TekParam.ZemiInt("proiz_tipd_trosok")
    Dim DefProizTipdProizv As Integer = TekParam.ZemiInt("proiz_tipd_proizv")
    Dim DefProizTipdProizv2 As Integer = TekParam.ZemiInt("proiz_tipd_proizv2")

#Region " I M E N A    F I L E S "
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, False)
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
    End Sub

    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & "PodgAnalPoRabNal"
    End Function
    Protected Overrides Function ImeIzvestaj() As String
        Return "ANALIZA NA PROIZVODSTVO PO RABOTNI NALOZI"
    End Function
#End Region
#Region " N A C R T U V A N J E   N A   E K R A N "
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-art", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(1)
        DodPoleOpisMe("p-orged_tros", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-orged_proiz", 6, lblOrgEdPvo, txtOrgEdPvo, lblImeOrgEdPvo, 10)

        DodPoleOpisMe("p-TD_tros", 6, lblTipDokTros, txtTipDokTros, lblImeTipDokTros, 10)
        ' The second box gives a second cost document type next to the first. Unlike the other
        ' code boxes, it gets no default in DrugoLoad.
        DodPoleOpisMe("prazen", 6, lblTipDokTros2, txtTipDokTros2, lblImeTipDokTros2, 10)

        DodPoleOpisMe("p-TD_pvo", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)
        DodPoleOpisMe("prazen", 6, lblTDPvo2, txtTDPvo2, lblImeTDPvo2, 10)

        DodPoleOpisMe("p-art", 6, lblSifArt, txtSifArt, lblImeArt, 20)

        DodPoleMe("p-br_rabnal", 5, lblBrDok, txtBrDok)
        DodPoleMeDesnoTxt(1, 5, lblBrDok, txtBrDokDo)


        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)


        ZavrsiNovBezGroup()
        NovGroup(grpKg)
        ' The checkbox text is set in DrugoLoad from resources, so an empty label key is used
        ' here.
        DodPole("prazen", 18, lblKg, chKg)
        DodPoleCheckBox("m-kol-kg", chKg)
        ZavrsiGroup(190)
        NovContainer(pnlDesen)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleMe("p-TD_tros", 16, lblTipDokProd, lstTipDokProd)
        NadoluTekMe(5)
        DodPoleMe("p-TD_pvo", 16, lblTipDokNab, lstTipDokNab)
        NadoluTekMe(5)
        ZavrsiNovBezGroup()

        NovBezGroup()
        DodPoleOpisMe("Podgrupa", 6, lblPodg, txtPodg, lblImePodg, 20)
        DodPoleOpisMe("Grupa", 3, lblGr, txtGr, lblImeGr, 20)
        ZavrsiNovBezGroup()

        DefContainer()
    End Sub

#End Region

    Protected Overrides Sub DrugoLoad()
        DefKontrola()
        chKg.Text = resTek.GetStrRob("m-kol-kg")
        chKg.Checked = True
        ' Both lists come from the same procedure. Only the "sifra_za" argument differs: "2" fills
        ' lstTipDokNab and "1" fills lstTipDokProd.
        lstTipDokNab.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "2")
        lstTipDokProd.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        lstTipDokNab.Height = 150
        lstTipDokNab.Width = 200
        lstTipDokProd.Height = 150
        lstTipDokProd.Width = 200

        ' The lists and their labels are hidden, so unless something else shows them, only the
        ' text boxes can supply document types.
        lstTipDokProd.Visible = False
        lstTipDokNab.Visible = False
        lblTipDokProd.Visible = False
        lblTipDokNab.Visible = False

        txtSifArt.Visible = True
        txtPodg.Visible = False
        txtGr.Visible = False
        lblSifArt.Visible = True
        lblPodg.Visible = False
        lblGr.Visible = False

        ' The integer defaults are written as text, so a missing parameter shows whatever ZemiInt
        ' returned, such as 0, rather than an empty box.
        txtOrgEd.Text = DefProizOrgTrosok.ToString
        txtOrgEdPvo.Text = DefProizOrgProizv.ToString
        txtTipDok.Text = DefProizTipdProizv.ToString
        txtTDPvo2.Text = DefProizTipdProizv2.ToString
        txtTipDokTros.Text = DefProizTipdTrosok.ToString

        btnEkran.Checked = True

    End Sub


    Protected Overrides Function TocnaVisina() As Integer
        Return 590
    End Function


    ''' <summary>
    ''' After each confirmation, focus goes back to the first field.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        DefKontrola()
    End Sub

    Private Sub DefKontrola()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        Dim pkrTD As String
        Dim pkrTDIzvor As String
        Dim cela As String = ""
        Dim pom As String

        pkrTD = lstTipDokProd.DajCekiraniPoNovo()
        pkrTDIzvor = lstTipDokNab.DajCekiraniPoNovo()

        ' The last report argument is a flag: "D" when the kg box is checked, otherwise "N".
        ' DrugoLoad checks the box, so "D" is the default.
        pom = "N"
        If chKg.Checked Then pom = "D"

        cela = Konv.ObjVoStr(txtOd.Value)
        ' The first text box is appended directly to the list result. The second box then adds a
        ' comma only if something was already collected. For example, with no list result, "5" and
        ' "7" give "5,7", and an empty first box with "7" gives "7".
        If txtTipDokTros.Text <> "" Then pkrTD &= txtTipDokTros.Text.Trim

        If txtTipDokTros2.Text <> "" Then
            If pkrTD <> "" Then
                pkrTD = pkrTD & "," & txtTipDokTros2.Text.Trim
            Else
                pkrTD = txtTipDokTros2.Text.Trim
            End If
        End If

        ' The production document types are built the same way as the cost ones above, from the
        ' checked list plus the two boxes.
        If txtTipDok.Text <> "" Then pkrTDIzvor &= txtTipDok.Text.Trim
        If txtTDPvo2.Text <> "" Then
            If pkrTDIzvor <> "" Then
                pkrTDIzvor = pkrTDIzvor & "," & txtTDPvo2.Text.Trim
            Else
                pkrTDIzvor = txtTDPvo2.Text.Trim
            End If
        End If

        ' Dates are passed as the raw control values. Codes and number ranges are trimmed, and
        ' empty strings are passed as they are.
        IzvMater.IzvAnalPoRabNal(KadeIzv, txtOrgEd.Text.Trim, txtOrgEdPvo.Text.Trim, pkrTD, pkrTDIzvor, txtOd.Value, txtDo.Value, _
                          txtSifArt.Text.Trim, Me.txtBrDok.Text.Trim, txtBrDokDo.Text.Trim, pom)
    End Sub

    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged

    End Sub

    ''' <summary>
    ''' The two date-basis boxes exclude each other only when one is checked; unchecking either
    ''' leaves the other alone, so both may end up unchecked.
    ''' </summary>
    Private Sub chPoDatumDok_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPoDatumDok.CheckedChanged
        If chPoDatumDok.Checked = True Then chPoDatumRabNal.Checked = False
    End Sub

    Private Sub chPoDatumRabNal_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPoDatumRabNal.CheckedChanged
        If chPoDatumRabNal.Checked = True Then chPoDatumDok.Checked = False
    End Sub

    ''' <summary>
    ''' Checking any entry clears both production boxes, so a typed code is not added on top of the
    ''' list choice in IzvrsiPrikaz.
    ''' </summary>
    Private Sub lstTipDokNab_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTipDokNab.Validated
        If lstTipDokNab.DaliECekirano() = True Then
            txtTipDok.Text = ""
            txtTDPvo2.Text = ""
        End If
    End Sub

    Private Sub lstTipDokProd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTipDokProd.Validated
        If lstTipDokProd.DaliECekirano() = True Then
            txtTipDokTros.Text = ""
            txtTipDokTros2.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' The reverse rule: a non-empty box unchecks the whole list. An emptied box leaves the list as
    ''' it is.
    ''' </summary>
    Private Sub txtTipDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipDok.Validated
        If txtTipDok.Text <> "" Then lstTipDokNab.Decekiraj()
    End Sub

    Private Sub txtTDPvo2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTDPvo2.Validated
        If txtTDPvo2.Text <> "" Then lstTipDokNab.Decekiraj()

    End Sub

    Private Sub txtTipDokTros_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipDokTros.Validated
        If txtTipDokTros.Text <> "" Then lstTipDokProd.Decekiraj()
    End Sub


    Private Sub txtTipDokTros2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipDokTros2.Validated
        If txtTipDokTros2.Text <> "" Then lstTipDokProd.Decekiraj()

    End Sub

    ''' <summary>
    ''' The keys are returned in display order as the left-side menu of this form.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim Neto() As String = {"a-proiz", "a-otv-rabnal", "a-treb-proiz", "a-priem-proiz", "a-anal_rabnal", _
                                "a-pec_rabnal", "a-potr_sur", _
                                "-", _
                                "a-sostav", "a-pr_sostav", "a-semi_fix", "a-plan_pvosur", "a-potr_repro", "a-pvopo_rabnal", "a-pregl_fixtros", "a-potr_norm", _
                                "a-proizv_votek"}

        Return Neto
    End Function

End Class
