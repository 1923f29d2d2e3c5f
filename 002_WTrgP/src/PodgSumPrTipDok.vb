' Collects the parameters for a summary report by document type and passes them to
' IzvMater.SumPrTipDok. The warehouse can come from a single code, a warehouse group or a checked
' list. A date range can be set, or the "all" box ticked instead. An operator and two
' document-kind flags can also be given. NacrtajEkran places the controls and DrugoLoad fills in
' defaults. IzvrsiPrikaz turns the control state into arguments. The Validated handlers keep the
' three warehouse sources exclusive, and editing a date unticks the "all" and entry-date boxes.
Imports WTrgP.modPrv
Imports System.Windows.Forms

Public Class PodgSumPrTipDok
    Inherits PodgOpst

    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Trimmed once when the form is built. DrugoLoad compares it with one fixed value to decide
    ''' whether filtering by entry date starts ticked.
    ''' </summary>
    Private KojaFirma As String = TekParam.KojaFirma.Trim

    'Магацин на издавање
    Private lblOrgEd As Label = New Label
    Private lblImeOrgEd As Label = New Label
    ''' <summary>
    ''' Field initializers run in declaration order, so lblImeOrgEd already exists when it is passed
    ''' here.
    ''' </summary>
    Private WithEvents txtOrgEd As TugaSifra = New TugaSifra("OrgEd", 6, _
               lblImeOrgEd, GreskaProv)

    '(Групен) Магацин на издавање 
    Private lblGOrgEd As Label = New Label
    Private lblGImeOrgEd As Label = New Label
    ''' <summary>
    ''' Unlike txtOrgEd, this field is given no error provider (Nothing).
    ''' </summary>
    Private WithEvents txtGOrgEd As TugaSifra = New TugaSifra( _
               "GrOrg", 6, lblGImeOrgEd, True, Nothing)

    Private lblLstOE As New Label
    ''' <summary>
    ''' WithEvents is needed so the Validated handler below can attach to this list.
    ''' </summary>
    Private WithEvents lstOrgEd As New OpstChkListBox
    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    Private chSite As New OpstCheckBox
    Private lblch As New Label
    Private chDatVnes As New OpstCheckBox
    Private lblMDok As New Label
    Private chMDok As New OpstCheckBox
    Private lblFDok As New Label
    Private chFDok As New OpstCheckBox
    Private lblOperator As New Label
    Private WithEvents txtOperator As New OpstTextBox


    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
    Protected Overrides Function ImeIzvestaj() As String

        Return ""

    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("a-promtar", 550, TekProm.fontTekNum, _
                                      9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)

        NovBezGroup()
        Me.NadoluTekMe(0.05)

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleMe("p-OE", 15, lblLstOE, lstOrgEd)
        ' Leaves a larger gap than after single-line fields, because the list box above is taller;
        ' DrugoLoad sets its height to 60.
        Me.NadoluTekMe(1.6)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' Places txtDo to the right of txtOd on the same row, under lblOd's caption.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblch, chSite)
        ' Puts the entry-date box on the same row as chSite; DrugoLoad later aligns its Left with
        ' txtDo.
        DodPoleMeDesnoTxt(1, 9, lblch, chDatVnes)
        DodPoleMe("p-operator", 8, lblOperator, txtOperator)
        DodPoleMe("prazen", 15, lblMDok, chMDok)
        DodPoleMe("prazen", 15, lblFDok, chFDok)

        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        chSite.Text = resTek.GetStrRob("p-check")
        ' Defaults the start date to the first date of the current year, as computed by
        ' DatVre.PrvDatumGod.
        txtOd.Value = DatVre.PrvDatumGod(Now)
        lstOrgEd.PopolniLista("OrgEd")
        lstOrgEd.Height = 60
        chFDok.Checked = True
        chMDok.Checked = True
        chFDok.Text = resTek.GetStrRob("meni-findok")
        chMDok.Text = resTek.GetStrRob("meni-matdok")
        chDatVnes.Left = txtDo.Left
        chDatVnes.Text = resTek.GetStrRob("p-po_datvnes")
        If KojaFirma = "CALNOREL" Then
            ' This runs after txtOd has been set, so any ValueChanged raised by that assignment
            ' cannot clear the tick.
            chDatVnes.Checked = True
        Else
            txtOd.Value = DatVre.PrvDatumGod(Now)
        End If
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        'ptgSumPrTipDok
        Return ZgolemenaVisina(2.8)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        ' Kept True throughout; it is used only as the value that checks and results are compared
        ' against.
        Dim ImaNasl As Boolean = True
        Dim OdD As String
        Dim DoD As String
        Dim wOrgEd As String = ""
        Dim wNizaOrgEd As String = ""
        ' "D" is sent by default; ticking chDatVnes switches it to "V".
        Dim wPoDatVn As String = "D"
        Dim wMDo As DaNe = DaNe.Da
        Dim wFdo As DaNe = DaNe.Da
        Dim GrpOE As BazaGrOrg
        Dim Greski As Greski

        ' Priority is single warehouse, then group, then checked list. For example, txtOrgEd "01"
        ' with group "G1" gives wOrgEd "01" and an empty wNizaOrgEd.
        If txtOrgEd.Text.Trim <> "" Then
            'ако е зададен магацин
            wOrgEd = txtOrgEd.Text.Trim
            wNizaOrgEd = ""
        ElseIf txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then
            'ако е зададена група магацини
            GrpOE = New BazaGrOrg
            ' If the group cannot be loaded, the report is not run and focus returns to the group
            ' field. ImaNasl is always True here.
            If GrpOE.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, Greski) = ImaNasl Then
                ' The group's warehouses are sent as one string, and wOrgEd is left empty.
                wNizaOrgEd = GrpOE.DajNizaOrgEd
            Else
                Me.ActiveControl = txtGOrgEd
                Exit Sub
            End If
            wOrgEd = ""
        Else
            wOrgEd = ""
            ' With no code and no group, the checked list items are used. If nothing is checked,
            ' both warehouse arguments carry whatever DajCekirani returns.
            wNizaOrgEd = lstOrgEd.DajCekirani
        End If

        ' When chSite is ticked, OdD and DoD are never assigned and reach SumPrTipDok as Nothing,
        ' so no date bounds are sent.
        If Not chSite.Checked Then
            DoD = Convert.ToString(txtDo.Value)
            OdD = Convert.ToString(txtOd.Value)
        End If


        If chDatVnes.Checked = ImaNasl Then
            wPoDatVn = "V"
        End If
        If Not chMDok.Checked Then
            wMDo = DaNe.Ne
        End If
        If Not chFDok.Checked Then
            wFdo = DaNe.Ne
        End If

        ' KadeIzv, the output target, comes from the base form. The operator code is trimmed
        ' before it is passed.
        IzvMater.SumPrTipDok(KadeIzv, wOrgEd, wNizaOrgEd, OdD, DoD, wPoDatVn, _
                             txtOperator.Text.Trim, wMDo, wFdo)


    End Sub


    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged
        ' Typing a date means a range is wanted, so both "all" and "by entry date" are cleared.
        chSite.CheckState = CheckState.Unchecked
        chDatVnes.Checked = False
    End Sub

    Private Sub txtDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
        chDatVnes.Checked = False
    End Sub
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        ' A non-blank warehouse code wins: the group and every list tick are cleared.
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        ' This compares the untrimmed text, so a group field holding only spaces still clears the
        ' other two sources.
        If txtGOrgEd.Text <> "" Then
            txtOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub

    Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
        ' Ticking any warehouse in the list clears both code fields, leaving the list as the only
        ' source.
        If lstOrgEd.DaliECekirano = True Then
            txtOrgEd.Text = ""
            txtGOrgEd.Text = ""
        End If
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' Left-menu codes, with an empty first entry.
        Return New String() {"", _
                              "a-ispfakt", _
                              "a-kalk", _
                              "a-pregtipnal", _
                              "a-pregkomint", _
                              "a-pregart", _
                              "a-pregtipdok", _
                              "a-analmatdok"}
    End Function
End Class
