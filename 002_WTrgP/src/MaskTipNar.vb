' A data-entry form that edits one BazaTipNar object held in MoiNaracki. NacrtajEkran lays out the
' fields on two tab pages. When the object raises DodeliOdObj, each field is copied into its box.
' As each box passes validation, its Validated handler writes the text back to the matching
' property of the object. All of the StrTextBox fields share the one GreskaProv error provider.
Option Strict On
Option Explicit On 

Public Class MaskTipNar
    ''' <summary>
    ''' Field initializers run in the order they are declared, so this provider must stay above the
    ''' boxes that take it as a constructor argument; otherwise they would receive Nothing.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Not created here because its constructor needs MoiNaracki and the navigation buttons. The
    ''' constructor builds it after InitializeComponent has run.
    ''' </summary>
    Private WithEvents txtSifra As Kluc
    Private WithEvents txtIme As New StrTextBox(25, "", False, GreskaProv)
    Private WithEvents txtVlIzl As New StrTextBox(1, "VI", False, GreskaProv)
    Private WithEvents txtNaslov As New StrTextBox(50, "", True, GreskaProv)
    Private WithEvents txtPlusMinus As New StrTextBox(1, "-+", False, GreskaProv)
    Private WithEvents txtNacinZatv As New StrTextBox(1, "CEDN", True, GreskaProv)
    Private WithEvents txtObrazec As New StrTextBox(1, "PKS", True, GreskaProv)
    Private WithEvents txtDaliDev As New StrTextBox(1, "DN", True, GreskaProv)
    Private WithEvents txtDaliVredn As New StrTextBox(1, "ND", True, GreskaProv)
    Private WithEvents txtDaliBO As New StrTextBox(1, "DN", True, GreskaProv)
    Private WithEvents txtOznObr As New StrTextBox(40, "", True, GreskaProv)
    Private WithEvents txtDaliKolic As New StrTextBox(1, "KCS", True, GreskaProv)
    Private WithEvents txtVleziRabati As New StrTextBox(1, "DN", True, GreskaProv)
    Private WithEvents txtVleziCena As New StrTextBox(1, "DN", True, GreskaProv)
    Private WithEvents txtVleziMCena As New StrTextBox(1, "DN", True, GreskaProv)

    Private lblSifra As New Label
    Private lblImeKup As New Label
    Private lblVlIzl As New Label
    Private lblNaslov As New Label
    Private lblPlusMinus As New Label
    Private lblNacinZatv As New Label
    Private lblOpisNacinZatv As New Label
    Private lblObrazec As New Label
    Private lblOpisObrazec As New Label
    Private lblDaliDev As New Label
    Private lblDod_Dev As New Label
    Private lblDaliVredn As New Label
    Private lblDod_Vredn As New Label
    Private lblDaliBO As New Label
    Private lblDod_BO As New Label
    Private lblOznObr As New Label
    Private lblDaliKolic As New Label
    Private lblDod_Kolic As New Label
    Private lblVleziRabati As New Label
    Private lblVleziCena As New Label
    Private lblVleziMCena As New Label
    Private lblGrNar As New Label
    Private lblImeGrNar As New Label
    ''' <summary>
    ''' Declared after lblImeGrNar because that label is passed in; a field initializer that runs
    ''' earlier would see Nothing.
    ''' </summary>
    Private WithEvents txtGrNar As New TugaSifra("GrNar", 3, lblImeGrNar, GreskaProv, True)

    Private WithEvents MojTabOsn As OpstEdenTabPage = New OpstEdenTabPage("")
    Private WithEvents MojTabDrugo As OpstEdenTabPage = New OpstEdenTabPage("")
    Private grboxDrugoOsn As New GroupBox
    Private lblTipNar As New Label
    Private lblImeTipNar As New Label
    ''' <summary>
    ''' Unlike the other boxes, this one is given Nothing instead of GreskaProv, and the label it
    ''' receives is declared just above it.
    ''' </summary>
    Private WithEvents txtTipNar As New TugaSifra("TipNarac", 6, lblImeTipNar, Nothing)
    Private lblProvLimit As New Label
    Private lblProvLimitOpis As New Label
    Private WithEvents txtProvLimit As New StrTextBox(1, "ND", False, GreskaProv)
    Private lbldef3Kade As New Label
    Private lbldef3KadeOpis As New Label
    Private WithEvents txtdef3Kade As New StrTextBox(1, "EP", False, GreskaProv)
    Private lblDefTekstDolu As New Label
    Private WithEvents txtDefTekstDolu As New OpstTextMultBox("")
    Private grboxOsn As New GroupBox
    Private grboxDrPod As New GroupBox
    Private grboxKraj As New GroupBox

    Private WithEvents MoiNaracki As BazaTipNar
    Private sPoraka As String = ""

    ''' <summary>
    ''' The base constructor receives the same object and option before InitializeComponent runs.
    ''' MoiNaracki is set before the Kluc box is built, because Kluc is handed that object.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaTipNar, ByVal AktMoznost As String)
        MyBase.New(LokObj, AktMoznost)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        MoiNaracki = LokObj
        txtSifra = New Kluc("TipNarac", 6, MoiNaracki, cmdNazad, cmdNapred, cmdPrv, cmdPosleden)

    End Sub

    Protected Overrides Sub NacrtajEkran()
        ' Binds the shared error provider to this form so it can show its icons next to the form's
        ' controls.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-komint", 550, TekProm.fontTekNum, 9)

        SetirajParamForma(TekProm.TipoviMaski.gusta)

        NovTabCelAnchorGore(MojTabCel, 540)

        NovTabEden("nisto", MojTabOsn, MojTabCel)
        NovContainer(MojTabOsn)
        NovGroup(grboxOsn)

        DodPole("m-SifDok", 6, lblSifra, txtSifra)
        DodPole("m-ImeDok", 25, lblImeKup, txtIme)
        DodPole("p-VlIz", 2, lblVlIzl, txtVlIzl)
        DodPole("m-NaslovDok", 37, lblNaslov, txtNaslov)
        DodPole("m-Pl_Min", 2, lblPlusMinus, txtPlusMinus)
        NadoluTek(0.5)
        DodPoleOpis("m-grnar", 3, lblGrNar, txtGrNar, lblImeGrNar, 10)

        DodPole("m-nacin-zatv", 2, lblNacinZatv, txtNacinZatv, lblOpisNacinZatv, "m-nacin-zatv-opis")
        DodPole("m-obrazec", 2, lblObrazec, txtObrazec, lblOpisObrazec, "m-obrazec-nar")
        DodPole("m-DDev", 2, lblDaliDev, txtDaliDev, lblDod_Dev, "m-dod-dane")
        DodPole("p-vrednosti", 2, lblDaliVredn, txtDaliVredn, lblDod_Vredn, "m-dod-neda")
        DodPole("p-prik", 2, lblDaliKolic, txtDaliKolic, lblDod_Kolic, "kolic-cena-se")
        DodPole("nakn-ispor", 2, lblDaliBO, txtDaliBO, lblDod_BO, "m-dod-dane")
        DodPole("p-ozn_obr", 25, lblOznObr, txtOznObr)
        DodPoleOpis("p-tipnar", 6, lblTipNar, txtTipNar, lblImeTipNar, 10)
        DodPole("m-vlezrab", 2, lblVleziRabati, txtVleziRabati)

        ' The price boxes add no label of their own and take lblVleziRabati as their reference.
        ' They therefore have to be added after the rebate row that sets up that label.
        DodPoleDesnoBezLbl(2, txtVleziCena, lblVleziRabati, 20)
        DodPoleDesnoBezLbl(2, txtVleziMCena, lblVleziRabati, 25)

        NadoluTek(0.5)

        DodPoleOpis("m-provlimit", 2, lblProvLimit, txtProvLimit, lblProvLimitOpis, 5)
        DodPoleOpis("m-def3kade", 2, lbldef3Kade, txtdef3Kade, lbldef3KadeOpis, 5)

        ZavrsiGroup(624)
        NovTabEden("p-drugo", MojTabDrugo, MojTabCel)
        NovContainer(MojTabDrugo)
        NovGroup(grboxDrugoOsn)
        DodPole("p-slob_tekst", 13, lblDefTekstDolu, txtDefTekstDolu)
        ' Sets the size after DodPole has placed the box, replacing whatever size DodPole gave it.
        ' The box is then moved 50 pixels left and brought to the front so it draws over
        ' neighbouring controls.
        txtDefTekstDolu.Size = New Size(300, 230)
        txtDefTekstDolu.Left -= 50
        txtDefTekstDolu.BringToFront()
        ZavrsiGroup(624)
    End Sub
    ''' <summary>
    ''' Gives focus to the code box, then adds 5 to the height of the rebate label and 10 to the
    ''' height of the main group box.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtSifra
        lblVleziRabati.Height += 5
        grboxOsn.Height += 10
    End Sub
    ''' <summary>
    ''' A fixed form height that does not depend on how many fields were laid out.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 700
    End Function
    ''' <summary>
    ''' The object is reset first, and then the boxes are refilled by calling the load handler
    ''' directly rather than waiting for an event.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MoiNaracki.Odnovo()
        MoiNaracki_DodeliOdObj()
        ' WinForms raises an exception when ActiveControl is set to a hidden or disabled control,
        ' so focus moves only when both checks pass.
        If txtSifra.Visible And txtSifra.Enabled Then
            Me.ActiveControl = txtSifra
        End If
    End Sub

    ''' <summary>
    ''' Copies every field of the object into its box. This is the only path from the object to the
    ''' screen. It does not touch the visibility of the DaliKolic row, which changes only in
    ''' txtObrazec_Validated.
    ''' </summary>
    Private Sub MoiNaracki_DodeliOdObj() Handles MoiNaracki.DodeliOdObj
        With MoiNaracki
            ' Sifra_Nar is the only value converted explicitly; Option Strict rules out an
            ' implicit conversion to Text.
            txtSifra.Text = Convert.ToString(.Sifra_Nar)
            txtIme.Text = .ImeNar
            txtVlIzl.Text = .VlIzl
            txtNaslov.Text = .Naslov
            txtPlusMinus.Text = .PlusMinus
            txtGrNar.Text = .Sifra_GrNar
            txtNacinZatv.Text = .NacinZatv
            txtObrazec.Text = .Obrazec
            txtDaliDev.Text = .DaliDev
            txtDaliVredn.Text = .DaliVredn
            txtDaliBO.Text = .DaliBO
            txtOznObr.Text = .Oznaka_Obrazec
            txtTipNar.Text = .SifNar_Otkaz
            txtDaliKolic.Text = .DaliKolic
            txtVleziRabati.Text = .VleziRabati
            txtVleziCena.Text = .VleziCena
            txtVleziMCena.Text = .VleziMCena
            txtProvLimit.Text = .ProvLimit
            txtdef3Kade.Text = .def3Kade
            txtDefTekstDolu.Text = .DefTekstDolu
        End With
    End Sub

    ''' <summary>
    ''' Validated fires only when the Validating step was not cancelled. Text that fails validation
    ''' is therefore never copied into the object.
    ''' </summary>
    Private Sub txtIme_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIme.Validated
        MoiNaracki.ImeNar = txtIme.Text
    End Sub
    Private Sub txtVlIzl_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVlIzl.Validated
        MoiNaracki.VlIzl = txtVlIzl.Text
    End Sub
    Private Sub txtNaslov_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNaslov.Validated
        MoiNaracki.Naslov = txtNaslov.Text
    End Sub
    Private Sub txtPlusMinus_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPlusMinus.Validated
        MoiNaracki.PlusMinus = txtPlusMinus.Text
    End Sub
    Private Sub txtNacinZatv_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNacinZatv.Validated
        MoiNaracki.NacinZatv = txtNacinZatv.Text
    End Sub
    Private Sub txtObrazec_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtObrazec.Validated
        MoiNaracki.Obrazec = txtObrazec.Text
        ' The comparison is exact and case-sensitive, so only the text "P" shows the DaliKolic
        ' row. Any other value, including an empty box, hides it.
        If txtObrazec.Text = "P" Then
            lblDaliKolic.Visible = True
            txtDaliKolic.Visible = True
            lblDod_Kolic.Visible = True
        Else
            lblDaliKolic.Visible = False
            ' The hidden value is cleared in both the box and the object so a stale entry is not
            ' kept. For example, changing the form type from P to K sets DaliKolic to "".
            txtDaliKolic.Text = ""
            MoiNaracki.DaliKolic = ""
            txtDaliKolic.Visible = False
            lblDod_Kolic.Visible = False
        End If

    End Sub
    Private Sub txtGrNar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrNar.Validated
        MoiNaracki.Sifra_GrNar = txtGrNar.Text
    End Sub
    Private Sub txtDaliDev_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDaliDev.Validated
        MoiNaracki.DaliDev = txtDaliDev.Text
    End Sub
    Private Sub txtDaliVredn_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDaliVredn.Validated
        MoiNaracki.DaliVredn = txtDaliVredn.Text
    End Sub
    Private Sub txtDaliBO_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDaliBO.Validated
        MoiNaracki.DaliBO = txtDaliBO.Text
    End Sub

    Private Sub txtOznObr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOznObr.Validated
        ' This is the only write-back that trims the text, so leading and trailing spaces are
        ' never stored for this field.
        MoiNaracki.Oznaka_Obrazec = txtOznObr.Text.Trim
    End Sub
    Private Sub txtTipNar_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipNar.Validated
        MoiNaracki.SifNar_Otkaz = txtTipNar.Text
    End Sub
    Private Sub txtDaliKolic_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDaliKolic.Validated
        MoiNaracki.DaliKolic = txtDaliKolic.Text
    End Sub
    Private Sub txtVleziRabati_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVleziRabati.Validated
        MoiNaracki.VleziRabati = txtVleziRabati.Text
    End Sub
    Private Sub txtVleziCena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVleziCena.Validated
        MoiNaracki.VleziCena = txtVleziCena.Text
    End Sub
    Private Sub txtVlezimcena_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVleziMCena.Validated
        MoiNaracki.VleziMCena = txtVleziMCena.Text
    End Sub
    Private Sub txtProvLimit_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProvLimit.Validated
        MoiNaracki.ProvLimit = txtProvLimit.Text
    End Sub
    Private Sub txtdef3Kade_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtdef3Kade.Validated
        MoiNaracki.def3Kade = txtdef3Kade.Text
    End Sub
    Private Sub txtDefTekstDolu_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDefTekstDolu.Validated
        MoiNaracki.DefTekstDolu = txtDefTekstDolu.Text
    End Sub
    ''' <summary>
    ''' Returns a single menu key for the base class to use.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-grnar"}
    End Function

End Class
