''' <summary>
''' Gathers the filter settings for a delivery report and passes them to IzvMater.PreglIsporSoPren.
''' NacrtajEkran lays out the left-panel fields. DrugoLoad then fills the defaults: the start of the
''' current year, the tax box ticked and the fourth sort option. IzvrsiPrikaz reads the controls
''' into the call arguments. Editing either date unticks the all-dates box, and dates are only
''' passed on while that box is unticked. The org unit and group fields stay exclusive, because
''' validating a non-blank value in one of them blanks the other.
''' </summary>
Public Class PodgIsporSoPren
    Inherits WTrgP.PodgOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'VO DESIGNER
        InitializeComponent()

        'VO KONSTRUKTOR

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Function ImeInterno() As String
        Return ImeNaUserot & "IsporSoPren"
    End Function

    ''' <summary>
    ''' Shared with txtOrgEd. NacrtajEkran binds it to this form before any field is used.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True)
    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox
    Private WithEvents txtDo As New DatumTextBox
    Private chSite As New OpstCheckBox
    Private lblch As New Label
    Private lblDanok As New Label
    Private chDanok As New OpstCheckBox
    Private lblPodr As New Label
    Private WithEvents lstPodr As New OpstListBox
    ''' <summary>
    ''' Fields are stacked top to bottom in call order. txtDo sits to the right of txtOd on the same
    ''' row and reuses lblOd instead of its own label.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        'vo osnovna klasa
        OpstiPodatociForma("meni-prom_art", 550, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 9, lblch, chSite)
        DodPoleMe("prazen", 12, lblDanok, chDanok)
        DodPoleMe("p-podr", 11, lblPodr, lstPodr)
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        txtOd.Value = PrvDatumGod(Now())
        chSite.Text = resTek.GetStrRob("p-check")
        chDanok.Text = resTek.GetStrRob("mp-So_danok")
        chDanok.Checked = True
        lstPodr.Height += 5
        ' PopolniListi must run before SetSelected, because index 3 needs four items in the list.
        ' Index 3 is the last entry, so the default ordering is PoVrednost.
        PopolniListi()
        lstPodr.SetSelected(3, True)
    End Sub

    Private Sub PopolniListi()
        Dim ArrLst As New ArrayList


        lstPodr.Font = New Font(fontTekNum, 9)


        With ArrLst
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-azbucen"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-kolicina"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("sto"), ""))
        End With

        With lstPodr
            ' Every entry gets an empty code, so IzvrsiPrikaz chooses the ordering from
            ' SelectedIndex, not from SelectedValue.
            .DataSource = ArrLst
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With


    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(3)
    End Function


    Protected Overrides Sub IzvrsiPrikaz()
        Dim D1, D2 As String
        Dim PomPodr As PodreduvanjeKomerc
        Dim PomDanoc As DaNe = DaNe.Da

        ' This default also covers index 0 and the case where nothing is selected (index -1).
        PomPodr = PodreduvanjeKomerc.PoSifra

        ' If the box is ticked, D1 and D2 keep the String default of Nothing and are passed to the
        ' report that way.
        If chSite.CheckState = CheckState.Unchecked Then
            D1 = Convert.ToString(txtOd.Value)
            D2 = Convert.ToString(txtDo.Value)
        End If

        ' Indexes follow the order of PopolniListi. For example, index 2 ("p-kolicina") gives
        ' PoKolic.
        If lstPodr.SelectedIndex = 1 Then
            PomPodr = PodreduvanjeKomerc.PoIme
        ElseIf lstPodr.SelectedIndex = 2 Then
            PomPodr = PodreduvanjeKomerc.PoKolic
        ElseIf lstPodr.SelectedIndex = 3 Then
            PomPodr = PodreduvanjeKomerc.PoVrednost
        End If

        ' The tax flag starts as Da and becomes Ne only when the box is unticked.
        If chDanok.Checked = False Then
            PomDanoc = DaNe.Ne
        End If

        IzvMater.PreglIsporSoPren(KadeIzv, txtOrgEd.Text, txtGOrgEd.Text, D1, D2, PomDanoc, PomPodr)
    End Sub

    ''' <summary>
    ''' Handles both date pickers. Any date edit unticks the all-dates box, so the dates just chosen
    ''' are actually sent.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.Checked = False
    End Sub

    ''' <summary>
    ''' Entering an org unit clears the group. txtGOrgEd_Validated does the reverse, so at most one
    ''' of the two is filled after validation.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub
End Class
