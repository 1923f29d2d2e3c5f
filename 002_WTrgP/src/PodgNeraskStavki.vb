''' <summary>
''' Builds the filter form for a report and passes its values to IzvMater.NeraskStavki together with
''' KadeIzv. The base class drives the overridden hooks: NacrtajEkran lays out the controls on
''' pnlLev, DrugoLoad fills in defaults, and IzvrsiPrikaz reads the controls and runs the report.
''' The organisational filter takes either an "OrgEd" code or a "GrOrg" code, and the Validated
''' handlers keep only the last non-blank one. The date range counts only while chSite is unchecked,
''' and editing either date unchecks it. The article range runs from a looked-up code to a typed end
''' code.
''' </summary>
Public Class PodgNeraskStavki

#Region "Dekl"

    '' Konstruktor
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)


        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call
    End Sub

    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    Private lblOrgEd As New System.Windows.Forms.Label
    Private lblImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblGOrgEd As New System.Windows.Forms.Label
    Private lblGImeOrgEd As New System.Windows.Forms.Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True)
    Private lblOd As New System.Windows.Forms.Label
    Private lblDo As New System.Windows.Forms.Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblCh As New System.Windows.Forms.Label
    Private chSite As New OpstCheckBox
    Private lblArt As New System.Windows.Forms.Label
    Private lblImeArt As New System.Windows.Forms.Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt)
    Private lblArtDo As New System.Windows.Forms.Label
    Private WithEvents txtArtDo As New OpstTextBox

    ''' <summary>
    ''' Read once when the form is created. It caps the length of txtArtDo and is the width that
    ''' SrediSifra receives when it formats the end code.
    ''' </summary>
    Private ArtSir As Integer = Konv.ObjVoInt(TekParam.ArtSir)
#End Region

    Protected Overrides Function ImeIzvestaj() As String
        Return "PREGLED NA NERASKNI@ENI STAVKI"
    End Function

    ''Postavuvanje na labeli i oznaki na tekst boksovi
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-prom_art", 550, TekProm.fontTekNum, 9, 880)

        ''postavuvanje na dolzini na mask boksovi prema parametri
        SetirajParamForma(TekProm.TipoviMaski.Sredna)
        ''Dodavanje na labeli i maskboksovi
        NovContainer(pnlLev)
        NovBezGroup()

        NadoluTekMe(0.01F)

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' Passes lblOd instead of a label of its own, so txtDo sits to the right of the start date
        ' on the same row.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 12, lblCh, chSite)
        DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
        DodPoleMe("p-art_do", 6, lblArtDo, txtArtDo)

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        ''Default vrednosti
        Me.ActiveControl = txtOrgEd

        chSite.Text = resTek.GetStrRob("p-check")

        txtOd.Value = DatVre.PrvDatumGod(Now)
        ' If assigning the start date raises ValueChanged, that handler unchecks chSite. Checking
        ' it after the assignment keeps the box checked by default.
        chSite.CheckState = CheckState.Checked
        txtArtDo.MaxLength = ArtSir
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = ZgolemenaVisina(2.8)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()

        Dim sOd, sDo As String

        ' While chSite is checked, sOd and sDo stay Nothing, so the report receives no date bounds
        ' even if dates are shown on the form.
        If chSite.Checked = False Then
            sOd = Konv.ObjVoStr(txtOd.Value)
            sDo = Konv.ObjVoStr(txtDo.Value)
        End If

        ' Only the end article code is trimmed. The organisational codes and the start article
        ' code are passed exactly as the controls hold them.
        IzvMater.NeraskStavki(KadeIzv, txtOrgEd.Text, txtGOrgEd.Text, sOd, sDo, txtArtOd.Text, txtArtDo.Text.Trim)

    End Sub

    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated

        ' Clearing the group field when a unit is entered, and the reverse in the next handler,
        ' means at most one organisational filter reaches the report.
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
        End If

    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated

        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
        End If

    End Sub

    Private Sub txtArtDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtArtDo.Validated
        ' A blank end code is left blank, so the report gets an open upper bound. Otherwise the
        ' code is reformatted to ArtSir characters.
        If txtArtDo.Text.Trim <> "" Then
            txtArtDo.Text = TekProm.SrediSifra(txtArtDo.Text.Trim, ArtSir)
        End If
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' A bound of 10 gives eleven entries, 0 through 10. Entry 0 is left empty.
        Dim strRes(10) As String

        strRes(0) = ""
        strRes(1) = "a-cengrorg1"
        strRes(2) = "a-gotovsurovorg"
        strRes(3) = "a-sostav"
        strRes(4) = "a-gsostav"
        strRes(5) = "a-raskn-norm"
        strRes(6) = "a-raskn-norm-prom"
        strRes(7) = "a-ceni_po_grorged"
        strRes(8) = "a-pr_sostav"
        strRes(9) = "a-pregl_norm_gorged"
        strRes(10) = "a-nerask_stavki"


        Return strRes
    End Function

End Class
