''' <summary>
''' A report-parameter form that collects an organisational unit or a unit group, a date range and
''' two check boxes, plus article filters held in the pop-up PU, and passes them to
''' IzvDM5.SpannaDM5. NacrtajEkran builds the layout. DrugoLoad then sets the default values. The
''' unit and group fields clear each other when validated. IzvrsiPrikaz checks the pop-up's article
''' code list before running the report.
''' </summary>
Public Class PodgSpannaDM5
    Inherits PodgOpst

    ''' <summary>
    ''' Passed to txtOrgEd's constructor. Its container is set to this form at the start of
    ''' NacrtajEkran.
    ''' </summary>
    Dim GreskaProv As New System.Windows.Forms.ErrorProvider
    Dim lblOrgEd, lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv, False)
    Dim lblGOrgEd, lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Dim lblOd, lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim chSite As New OpstCheckBox
    Dim lblch As New Label
    Dim lblGr, lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Dim lblPodg, lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Dim lblOblast, lblImeOblast As New Label
    Private WithEvents txtOblast As New TugaSifra("Oblast", 10, lblImeOblast, Nothing)
    Dim lblAsort, lblImeAsort As New Label
    Private WithEvents txtAsort As New TugaSifra("Asortiman", 10, lblImeAsort, Nothing)
    Dim lblStatusArt As New Label
    Private WithEvents txtStatusArt As New OpstTextBox
    Dim lblArt, lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt, Nothing)
    Dim lblArtDo, lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)
    Dim lblDob, lblImeDob As New Label
    Private WithEvents txtDob As New TugaSifra("Komint", 6, lblImeDob, Nothing)
    Dim lblPodOblast, lblImePodOblast As New Label
    Private WithEvents txtPodOblast As New TugaSifra("PodOblast", 10, lblImePodOblast, Nothing)
    Dim lblBrand, lblImeBrand As New Label
    Private WithEvents txtBrand As New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)
    Dim lblZBrand, lblImeZBrand As New Label
    Private WithEvents txtZBrand As New TugaSifra("DrgPodel1", 4, lblImeZBrand, Nothing, True)
    Private WithEvents btnArt As New System.Windows.Forms.Button
    Dim PU As New NasPanelPopUpArtikli
    Dim lblPrikPoObj As New Label
    Private WithEvents chPrikPoObj As New OpstCheckBox

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Each NovBezGroup is paired with ZavrsiNovBezGroup inside the panel chosen by NovContainer.
    ''' The right panel gets an empty group, and DefContainer closes the layout.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("prazen", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        ' The button goes straight into the form's Controls at a fixed position rather than into
        ' either panel.
        DodajCMDArt()

        NovContainer(pnlLev)

        NovBezGroup()

        NadoluTekMe(0.01)

        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-OE"), 6, lblOrgEd, txtOrgEd, _
                           lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, _
                        lblGImeOrgEd, 10)

        DodPoleMe("prazen", 15, lblPrikPoObj, chPrikPoObj)
        chPrikPoObj.Text = resTek.GetStrRob("p-po_orged")
        chPrikPoObj.Width += 50

        NadoluTekMe(1)

        DodPoleMe("datum", 8, lblOd, txtOd)

        ' The end date sits to the right of the start date and shares its label lblOd.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)

        DodPoleMe("prazen", 10, lblch, chSite)

        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)

        NovBezGroup()

        ZavrsiNovBezGroup()

        PU.Nacrtaj(5, 50)

        DefContainer()

    End Sub

Protected Overrides Sub DrugoLoad()

        Me.ActiveControl = txtOd


        ' Assigning these values raises ValueChanged, which unchecks chSite, so chSite always
        ' starts unchecked after loading.
        txtOd.Value = DatVre.PrvDatumGod(Date.Today)
        txtDo.Value = Date.Today


        ' The check box caption is set here, after the layout is built.
        chSite.Text = resTek.GetStrRob("p-check")


        ' The inherited grpKadePrikazi group is hidden on this form.
        Me.grpKadePrikazi.Visible = False

    End Sub

    Private Sub DodajCMDArt()

        btnArt.Size = New System.Drawing.Size(200, 40)
        btnArt.Location = New System.Drawing.Point(40, 200)
        btnArt.Text = resTek.GetStrRob("dod-filt-art")

        Me.Controls.Add(btnArt)
    End Sub

    Protected Overrides Sub NaknPoPotv()
        ' After confirmation, focus returns to the start date, just as it does on load.
        Me.ActiveControl = txtOd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' The form always reports a fixed height of 500.
        Return 500
    End Function

    Protected Overrides Sub IzvrsiPrikaz()

        With PU

            ' An empty code list skips the check. A non-empty list must pass
            ' gSqlKom.DozvolenTextLista, or a message is shown and no report runs.
            If .ListaSifArt <> "" Then
                If Not gSqlKom.DozvolenTextLista(.ListaSifArt) Then
                    Msg.Kazi("nedozv-tekst-sql")
                    Exit Sub
                End If
            End If

            ' The unit, group, per-unit flag, dates and chSite come from this form. Every other
            ' filter comes from PU, with "G" and an empty string passed as fixed arguments.
            IzvDM5.SpannaDM5("G", txtOrgEd.Text, txtGOrgEd.Text, chPrikPoObj.Checked, txtOd.Value, txtDo.Value, chSite.Checked, .Podgrupa, .Grupa, .Asortiman, .Oblast, .PodOblast, .ArtOd, .ArtDo, .Dobavuvac, .Brand, .ZBrand, "", .Lokacija, _
                             .Drugo1, .Drugo2, .Drugo3, .Drugo4, .Drugo5, .Drugo6, .Drugo7, .LayOutUnit, .ListaSifArt, .Sifra_Pat_Man, .Sifra_Pat_Ref)
        End With

    End Sub

    ''' <summary>
    ''' Editing either date clears chSite, so that box has to be ticked after the dates are chosen.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.Checked = False
    End Sub

    Private Sub btnArt_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnArt.Click

        ' Modal. The button caption is refreshed only after the pop-up closes, marking whether any
        ' article filter is set.
        PU.ShowDialog()

        SrediImeBtn(PU.ImaNekojFilter())

    End Sub

    ''' <summary>
    ''' The "*" marker is stripped from the button's caption first, so repeated calls never stack
    ''' it. For example, a caption of "Articles" with a filter set becomes "*  Articles", and
    ''' without a filter stays "Articles".
    ''' </summary>
    Private Sub SrediImeBtn(ByVal wImaNekojFilter As Boolean)
        Dim wIme As String = btnArt.Text.Replace("*", "").TrimStart()

        If wImaNekojFilter Then
            wIme = "*  " & wIme
        End If

        btnArt.Text = wIme

    End Sub

    ''' <summary>
    ''' A unit group and a single unit are mutually exclusive. A non-blank group clears the unit
    ''' code and its name. A blank group clears only its own name label.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
            lblImeOrgEd.Text = ""
        Else
            lblGImeOrgEd.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' This mirrors txtGOrgEd_Validated. A non-blank unit clears the group and its name, and a
    ''' blank unit clears its own name label.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
            lblGImeOrgEd.Text = ""
        Else
            lblImeOrgEd.Text = ""
        End If

    End Sub
End Class
