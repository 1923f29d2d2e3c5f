' A parameter form for three production reports, selected by KojIzv. The value "SUR" gives
' raw-material turnover, "GOT" gives finished-product turnover, and any other value gives the
' yield report titled RANDEMAN. NacrtajEkran, DrugoLoad, NaknPoPotv, IzvrsiPrikaz and ImeIzvestaj
' all branch on KojIzv, so it must be set before they run. For "RAN" the screen shows a plant
' combo and a one-character flag field in place of the organisational-unit code. IzvrsiPrikaz
' gathers the period, article range and unit and passes them to IzvProizvodstvo.Randeman or
' IzvProizvodstvo.PromSurGotPr.
Partial Public Class PodgProizv
    Inherits PodgOpst

    ''' <summary>
    ''' Shared by the unit-code and flag fields. NacrtajEkran binds it to this form, so their errors
    ''' appear here.
    ''' </summary>
    Private GreskaProv As New ErrorProvider

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblGrOrg As New Label
    Private WithEvents lstGrOrg As New OpstTugaComboBox("GrOrg", True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme, False)
    Private lblArt As New Label
    Private lblImeArt As New Label
    ''' <summary>
    ''' The article-range lookups get no error provider. Each writes the found name into its own
    ''' label.
    ''' </summary>
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Private lblArtDo As New Label
    Private lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)

    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    ''' <summary>
    ''' When checked, IzvrsiPrikaz sends empty date strings instead of the period. Editing either
    ''' date unchecks it.
    ''' </summary>
    Private chSite As New OpstCheckBox
    Private lblch As New Label
    Private lblVlIz As New Label
    Private lblOpisVlIz As New Label
    Private WithEvents txtVlIz As New StrTextBox(1, "IV", False, GreskaProv)
    Private sKojIzv As String

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Any value other than "SUR" or "GOT" falls through to RANDEMAN, including an unset KojIzv.
    ''' </summary>
    Protected Overrides Function ImeIzvestaj() As String
        If Me.sKojIzv = "SUR" Then
            Return "PROMET NA SUROVINI"
        ElseIf Me.sKojIzv = "GOT" Then
            Return "PROMET NA GOTOV PROIZVOD"
        Else
            Return "RANDEMAN"
        End If
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-zal_po_oe", 750, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.01F)

        ' For the yield report the plant combo replaces the unit code, followed by an extra 1.2
        ' downward step before the date row.
        If Me.sKojIzv = "RAN" Then
            DodPoleMe("p-pogon", 20, lblGrOrg, lstGrOrg)
            NadoluTekMe(1.2F)
        Else
            DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        End If

        DodPoleMe("datum", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblch, chSite)

        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
        DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)

        ' The flag field exists only on the yield report. It is the only value IzvrsiPrikaz passes
        ' to Randeman but not to PromSurGotPr.
        If Me.sKojIzv = "RAN" Then
            DodPoleOpisMe("prazen", 2, lblVlIz, txtVlIz, lblOpisVlIz, 15)
        End If

        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        If Me.sKojIzv = "RAN" Then
            Me.ActiveControl = lstGrOrg
        Else
            Me.ActiveControl = txtOrgEd
        End If


        ' Reset to "V" on every load, even when the field is not shown.
        txtVlIz.Text = "V"
        lblOpisVlIz.Text = modPrv.resTek.GetStrRob("p-lblVI")
        chSite.Text = modPrv.resTek.GetStrRob("p-check")
        ' Only the start date is preset, to the date DatVre.PrvDatumGod returns for today. The end
        ' date keeps its control default.
        txtOd.Value = DatVre.PrvDatumGod(Now)
    End Sub

    ''' <summary>
    ''' After confirmation, focus returns to the first field of the current layout, the same choice
    ''' DrugoLoad makes.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        If Me.sKojIzv = "RAN" Then
            Me.ActiveControl = lstGrOrg
        Else
            Me.ActiveControl = txtOrgEd
        End If
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9F)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim dOd As String = ""
        Dim dDo As String = ""
        Dim OE As String
        Dim CelGodina As DaNe = DaNe.Da

        ' Read from the plant combo in every case, but used only in the Randeman call.
        OE = Me.lstGrOrg.SelektiranaSifra.Trim
        ' With the box checked, both dates stay "", so each report receives empty period bounds.
        If chSite.Checked = False Then
            dOd = Convert.ToString(Me.txtOd.Value)
            dDo = Convert.ToString(Me.txtDo.Value)
        End If
        ' The whole-year flag is Da for "SUR" and Ne for "GOT". It reaches only PromSurGotPr.
        If sKojIzv = "GOT" Then
            CelGodina = DaNe.Ne
        End If

        If sKojIzv = "RAN" Then

            IzvProizvodstvo.Randeman(Me.KadeIzv, OE, dOd, dDo, txtArtOd.Text, txtArtDo.Text, txtVlIz.Text)

        Else

            IzvProizvodstvo.PromSurGotPr(Me.KadeIzv, txtOrgEd.Text, dOd, dDo, txtArtOd.Text, txtArtDo.Text, CelGodina)

        End If
    End Sub

    ''' <summary>
    ''' A date edit means a concrete period was chosen, so the whole-period box is cleared. The end
    ''' date does the same below.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged
        chSite.Checked = False
    End Sub

    Private Sub txtDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged
        chSite.Checked = False
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' An upper bound of 25 gives 26 slots, matching the 26 keys listed, the first of them
        ' empty. Adding a key means raising the bound as well.
        DefMeniLevo = New String(25) {"", "a-otv-rabnal", "a-treb-proiz", "a-priem-proiz", "a-anal_rabnal", _
        "a-pec_rabnal", "a-pec_rnal_per", "a-sostav", "a-pr_sostav", "a-semi_fix", "a-plan_pvosur", _
        "a-potr_repro", "a-pvopo_rabnal", "a-pregl_fixtros", "a-potr_norm", "a-potr_sur", "a-proizv_votek", _
        "a-pregl_sema_fixtros", "a-kalo_razl", "a-ceni_otst", _
        "a-prom_sur", "a-prom_gotpr", "a-rand", "h-F8p", "h-F11", "h-F12"}
    End Function

    ''' <summary>
    ''' Read by the layout, title and report branching. Assign it before the form builds its screen.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            Return Me.sKojIzv
        End Get
        Set(ByVal Value As String)
            Me.sKojIzv = Value
        End Set
    End Property

End Class
