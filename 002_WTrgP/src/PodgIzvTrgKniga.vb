' Builds and runs a trade book report from a parameter form that comes in two layouts, picked by
' comparing sKojIzv with "Disk". NacrtajEkran places the controls for the current mode, and
' DrugoLoad fills in their defaults and captions. The Validated handlers keep only one source of
' org units active at a time: the code box, the group box or the checked list. IzvrsiPrikaz then
' reads every control and passes the values to IzvMater.TrgKniga, TrgKniga2 or ETU, or to
' FormirajBroevi, which calls a stored procedure. Layout, loading and printing all branch on
' sKojIzv, so its value when each of them runs decides what the user sees and which report is
' produced.
Imports System.Data.SqlClient
Public Class PodgIzvTrgKniga
    Inherits PodgOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Error provider handed to txtOrgEd. NacrtajEkran sets its container to this form.
    ''' </summary>
    Dim GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Read once when the form is built. In the "Disk" mode any value other than "N" makes
    ''' DrugoLoad pre-check chPrikMarza.
    ''' </summary>
    Dim Marza_FaktTrg As String = TekParam.ZemiStr("PrikMarza_FaktTrgKng").Trim
    Dim lblProba As New Label
    Dim txtProba As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim lblOrgEd As New Label, lblImeOrgEd As New Label
    Dim WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Dim lblGOrgEd As New Label, lblGImeOrgEd As New Label
    ''' <summary>
    ''' Group code box. The units of the group it names replace the single code or the list when the
    ''' report is built.
    ''' </summary>
    Dim WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Dim lblLstOE As New Label
    Dim WithEvents lstOrgEd As New OpstChkListBox
    Dim lbl902 As New Label, lbl903 As New Label, lbl904 As New Label
    Dim WithEvents opt902 As New OpstCheckBox
    Dim WithEvents opt903 As New OpstCheckBox
    Dim WithEvents opt904 As New OpstCheckBox
    Dim lblOtv As New Label, lblPoc As New Label, lblKraj As New Label
    Dim WithEvents txtOtv As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim WithEvents txtPoc As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim WithEvents txtKraj As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim lblPrenSVlez As New Label
    Dim chPrenSVlez As New OpstCheckBox
    Dim lblOd As New Label
    Dim lblDo As New Label
    Dim lblCh As New Label
    Dim WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim chSite As New OpstCheckBox
    Dim lblUsl As New Label
    Dim WithEvents chUsl As New OpstCheckBox
    Dim lblPrikMarza As New Label
    Dim WithEvents chPrikMarza As New OpstCheckBox
    Dim lblFormBr As New Label
    Dim WithEvents chFormBr As New OpstCheckBox
    ''' <summary>
    ''' Passed to TrgKniga. IzvrsiPrikaz turns any value other than "D" into "N", and because this
    ''' is a field that change stays for later runs.
    ''' </summary>
    Dim KnTrgPecFisc As String = TekParam.ZemiStr("KnTrg_PecFisc").Trim
    Dim grboxSelect As New GroupBox
    Protected Overrides Function ImeIzvestaj() As String
        ' The title shown depends on the mode: "Disk" adds the DISKONT suffix.
        If sKojIzv = "Disk" Then
            Return "TRGOVSKA KNIGA - DISKONT"
        Else
            Return "TRGOVSKA KNIGA"
        End If
    End Function
    Protected Overrides Function ImeInterno() As String
        ' Joins the user name, the mode and "TrgKniga", so the internal name is different for each
        ' user and each mode.
        Return modPrv.ImeNaUserot & sKojIzv & "TrgKniga"
    End Function
    ''' <summary>
    ''' In "Disk" mode the left panel gets the group box and the margin and numbering check boxes.
    ''' In any other mode it gets the service switch, the carry-over check box and the 902/903/904
    ''' group, and the group box moves to the right panel.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-zal_po_oe", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)
        ' The service switch exists only outside "Disk" mode. Checking it swaps the form to the
        ' txtOd/txtDo layout in chUsl_CheckedChanged.
        If sKojIzv <> "Disk" Then
            DodPoleMe("prazen", 10, lblUsl, chUsl)
        End If
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        If sKojIzv = "Disk" Then
            DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        End If
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' txtDo sits on the same row as txtOd, under lblOd.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 9, lblCh, chSite)

        DodPoleMe("p-dat_otv", 8, lblOtv, txtOtv)
        DodPoleMe("p-dat_poc", 8, lblPoc, txtPoc)
        DodPoleMe("p-dat_kraj", 8, lblKraj, txtKraj)
        If sKojIzv = "Disk" Then
            DodPoleMe("prazen", 15, lblPrikMarza, chPrikMarza)
            NadoluTekMe(1)
            DodPoleMe("prazen", 15, lblFormBr, chFormBr)
        Else
            DodPoleMe("prazen", 18, lblPrenSVlez, chPrenSVlez)
        End If
        ZavrsiNovBezGroup()

        If sKojIzv <> "Disk" Then
            NovGroupCheckBox(grboxSelect, pnlLev, "p-sif_prom")
            DodPoleCheckBox("p-902", opt902)
            DodPoleCheckBox("p-903", opt903)
            DodPoleCheckBox("p-904", opt904)
            ' The "only trade book documents" box is placed only when DM5 is not "D". The control
            ' still exists otherwise and is still read by IzvrsiPrikaz.
            If TekParam.DM5 <> "D" Then
                DodPoleCheckBox("m-samotrgkniga", chSamoDokTrgKniga)
            End If
            ZavrsiGroupCheckBox(190)
        End If
        NovContainer(pnlDesen)
        NovBezGroup()
        NadoluTekMe(0.01)
        If sKojIzv <> "Disk" Then
            DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        End If
        DodPoleMe("p-OE", 10, lblLstOE, lstOrgEd)
        ZavrsiNovBezGroup()

        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        ' Each of the first three characters of this parameter controls one box: 902, 903, 904. An
        ' "N" unchecks that box. For example, "DND" leaves 902 and 904 checked and unchecks 903. A
        ' value shorter than three characters leaves all three checked.
        Dim pom As String = TekParam.ZemiStr("trg_kniga_90234")
        ActiveControl = txtOrgEd
        ' When the user is restricted to one org unit, that code is fixed and read-only. The group
        ' box and the list are hidden, so only that unit can be reported.
        If Zemi.OgraniciSamoNaOrgedIzv <> "" Then
            txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedIzv
            txtOrgEd.ReadOnly = True : txtGOrgEd.ReadOnly = True
            txtGOrgEd.Visible = False : lblGOrgEd.Visible = False
            lblLstOE.Visible = False : lstOrgEd.Visible = False
        Else
            ' With no restriction, the default org unit is used, or "1" when there is none.
            If TekParam.DefOrg <> "" Then
                txtOrgEd.Text = TekParam.DefOrg
            Else
                txtOrgEd.Text = "1"
            End If
        End If
        opt902.CheckState = CheckState.Checked
        opt903.CheckState = CheckState.Checked
        opt904.CheckState = CheckState.Checked
        If pom.Length >= 3 Then
            If pom.Substring(0, 1) = "N" Then
                opt902.CheckState = CheckState.Unchecked
            End If
            If pom.Substring(1, 1) = "N" Then
                opt903.CheckState = CheckState.Unchecked
            End If
            If pom.Substring(2, 1) = "N" Then
                opt904.CheckState = CheckState.Unchecked
            End If
        End If
        ' The opening and start dates default to the first day of the current year. txtKraj is
        ' left unset.
        txtOtv.Value = DatVre.PrvDatumGod(Now)
        txtPoc.Value = DatVre.PrvDatumGod(Now)
        chPrenSVlez.Text = resTek.GetStrRob("p-pren_svlez")
        chPrenSVlez.Checked = True

        lstOrgEd.Height = 100 : lstOrgEd.Width = 200
        lstOrgEd.PopolniLista("OrgEd")

        chUsl.Text = resTek.GetStrRob("p-usl")
        chSite.Text = resTek.GetStrRob("p-check")

        txtOd.Value = DatVre.PrvDatumGod(Now)
        ' The document date range and its check box stay hidden until chUsl is checked.
        lblOd.Visible = False : txtOd.Visible = False
        txtDo.Visible = False : chSite.Visible = False
        chPrikMarza.Text = resTek.GetStrRob("p-prik_somarza")
        chFormBr.Text = resTek.GetStrRob("p-form_br")
        ' In "Disk" mode the labels are swapped for store/group captions, and the margin box
        ' follows Marza_FaktTrg.
        If sKojIzv = "Disk" Then
            lblOrgEd.Text = resTek.GetStrRob("p-orged_disk")
            lblGOrgEd.Text = resTek.GetStrRob("p-grorg_mag")
            lblLstOE.Text = resTek.GetStrRob("p-grorg_mag")
            If Marza_FaktTrg <> "N" Then
                chPrikMarza.Checked = True
            End If

        End If
        ' Screen and XLS output are hidden. Only when Drzava is "BH" is screen output shown and
        ' pre-selected.
        btnEkran.Visible = False : btnXLS.Visible = False
        If TekParam.Drzava = "BH" Then
            btnEkran.Checked = True : btnEkran.Visible = True
        End If
        IminjataPostavi()

    End Sub
    Private Sub IminjataPostavi()
        ' Gives the parameter controls fixed names, independent of the field names.
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        chPrikMarza.Name = "cPrikMarza"
        chPrenSVlez.Name = "cPrenSVlez"
        opt902.Name = "o902"
        opt903.Name = "o903"
        opt904.Name = "o904"
        chUsl.Name = "cUsl"
        chFormBr.Name = "cFormBr"
    End Sub
    Protected Overrides Sub NaknPoPotv()
        ' After confirmation, focus returns to the org unit code box.
        ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.5)
    End Function

    ''' <summary>
    ''' Collects every option as DaNe values and dates as strings, works out which org units to use,
    ''' and then chooses the report from the mode and the check boxes.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim DaTRUE As Boolean = True
        Dim PromOd As String
        Dim PromDo As String
        Dim OtvDo As String
        Dim PocDo As String
        Dim KrajDo As String
        Dim OrgEd() As String
        Dim p As Integer
        Dim txtOrgEdNiza As String
        Dim StepenAk As DaNe = DaNe.Da
        Dim txtOrgEdDef As String = ""
        Dim PrikMarza As DaNe = DaNe.Da

        ' The checked list as a string. Only the "Disk" path uses this value; the group can
        ' overwrite it there.
        txtOrgEdNiza = lstOrgEd.DajCekiraniPoNovo()
        OtvDo = Convert.ToString(txtOtv.Value)
        PocDo = Convert.ToString(txtPoc.Value)
        KrajDo = Convert.ToString(txtKraj.Value)

        ' The document range is read only when chSite is unchecked. Otherwise PromOd and PromDo
        ' stay Nothing when they reach ETU.
        If chSite.CheckState = CheckState.Unchecked Then
            PromOd = Convert.ToString(txtOd.Value)
            PromDo = Convert.ToString(txtDo.Value)
        End If
        Dim Izb902 As DaNe
        If opt902.Checked = DaTRUE Then
            Izb902 = DaNe.Da
        Else
            Izb902 = DaNe.Ne
        End If
        Dim Izb903 As DaNe
        If opt903.Checked = DaTRUE Then
            Izb903 = DaNe.Da
        Else
            Izb903 = DaNe.Ne
        End If
        Dim Izb904 As DaNe
        If opt904.Checked = DaTRUE Then
            Izb904 = DaNe.Da
        Else
            Izb904 = DaNe.Ne
        End If
        Dim SamoDokTrgKniga As DaNe
        If chSamoDokTrgKniga.Checked = True Then
            SamoDokTrgKniga = DaNe.Da
        Else
            SamoDokTrgKniga = DaNe.Ne
        End If

        ' Unchecked carry-over gives StepenAk = Ne. The default is Da.
        If Not chPrenSVlez.Checked Then
            StepenAk = DaNe.Ne
        End If
        If Not chPrikMarza.Checked Then
            PrikMarza = DaNe.Ne
        End If

        ' Outside "Disk", the org unit source is chosen by priority: the code box first, then the
        ' group's unit list, then the checked list.
        If sKojIzv <> "Disk" Then
            If txtOrgEd.Text.Trim <> "" Then
                txtOrgEdDef = txtOrgEd.Text.Trim
            Else
                If txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then
                    Dim BGO As New WTrgP.BazaGrOrg
                    ' If the group cannot be loaded, txtOrgEdDef stays empty, and the check below
                    ' stops with the VnOrgEd message.
                    If BGO.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki) = DaTRUE Then
                        txtOrgEdDef = BGO.DajNizaOrgEd
                    End If
                    BGO = Nothing

                Else

                    txtOrgEdDef = lstOrgEd.DajCekirani()
                End If
            End If

            If txtOrgEdDef = "" Then
                Msg.Por("VnOrgEd")
                Exit Sub
            End If

            ' The comma-separated list becomes an array. For example, "1,4,7" gives three
            ' elements, and the loop below prints three separate books.
            OrgEd = Split(txtOrgEdDef, ",")
        Else
            ' "Disk" mode always needs a code in txtOrgEd. A non-empty group that loads replaces
            ' the checked list string with the group's units.
            If txtOrgEd.Text = "" Then
                Msg.Por("VnOrgEd")
                Exit Sub
            Else
                If txtGOrgEd.Text.Trim = "" Then
                Else
                    Dim BGO As New WTrgP.BazaGrOrg
                    If BGO.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki) = DaTRUE Then
                        txtOrgEdNiza = BGO.DajNizaOrgEd
                    End If
                    BGO = Nothing
                End If
            End If
        End If

        If KnTrgPecFisc <> "D" Then
            KnTrgPecFisc = "N"
        End If
        If sKojIzv = "Disk" Then
            ' In "Disk" mode, checking chFormBr writes document numbers instead of printing the
            ' report.
            If chFormBr.Checked = DaTRUE Then
                FormirajBroevi()
            Else
                IzvMater.TrgKniga2(KadeIzv, txtOrgEd.Text, txtOrgEdNiza, OtvDo, PocDo, KrajDo, PrikMarza)
            End If
        Else
            If chUsl.Checked = False Then
                ' One TrgKniga call for each selected org unit, all with the same dates and
                ' options.
                For p = 0 To UBound(OrgEd)
                    IzvMater.TrgKniga(KadeIzv, OrgEd(p), OtvDo, PocDo, KrajDo, _
                    Izb902, Izb903, Izb904, StepenAk, KnTrgPecFisc, SamoDokTrgKniga)
                Next p
            Else
                ' The service report uses only the single code box, because the group box and the
                ' list are hidden in that layout.
                If txtOrgEd.Text.Trim = "" Then
                    Msg.Por("VnOrgEd")
                    Exit Sub
                End If
                IzvMater.ETU(KadeIzv, txtOrgEd.Text, PromOd, PromDo)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Checking anything in the list clears the group code and, outside "Disk", the single code, so
    ''' the list becomes the source IzvrsiPrikaz uses.
    ''' </summary>
    Private Sub lstOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOrgEd.Validated
        Dim DaTRue As Boolean = True
        If lstOrgEd.DaliECekirano() = DaTRue Then
            If sKojIzv <> "Disk" Then txtOrgEd.Text = ""
            txtGOrgEd.Text = ""
        End If
    End Sub
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        ' Outside "Disk", a non-empty single code clears the group and the list. In "Disk" the
        ' code is always required and is kept alongside them.
        If sKojIzv <> "Disk" Then
            If txtOrgEd.Text.Trim <> "" Then
                txtGOrgEd.Text = ""
                lstOrgEd.Decekiraj()
            End If
        End If
    End Sub
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        ' A non-empty group code unchecks the list and, outside "Disk", clears the single code.
        If txtGOrgEd.Text.Trim <> "" Then
            If sKojIzv <> "Disk" Then txtOrgEd.Text = ""

            lstOrgEd.Decekiraj()
        End If
    End Sub

    Private Sub chUsl_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chUsl.CheckedChanged
        Dim DaTRue As Boolean = True
        ' Switches between the service layout, which shows only the document date range, and the
        ' book layout, which shows the opening, start and end dates, carry-over and the
        ' 902/903/904 group.
        If chUsl.Checked = DaTRue Then
            lblOd.Visible = True
            txtOd.Visible = True
            txtDo.Visible = True
            chSite.Visible = True

            grboxSelect.Visible = False
            lblGOrgEd.Visible = False
            lblGImeOrgEd.Visible = False
            txtGOrgEd.Visible = False
            lstOrgEd.Visible = False
            lblLstOE.Visible = False
            lblOtv.Visible = False
            txtOtv.Visible = False
            lblPoc.Visible = False
            txtPoc.Visible = False
            lblKraj.Visible = False
            txtKraj.Visible = False
            lblPrenSVlez.Visible = False
            chPrenSVlez.Visible = False
        Else
            lblOd.Visible = False
            txtOd.Visible = False
            txtDo.Visible = False
            chSite.Visible = False

            grboxSelect.Visible = True
            lblGImeOrgEd.Visible = True
            ' The group box and the list come back only when the user is not restricted to one org
            ' unit, matching DrugoLoad.
            If Zemi.OgraniciSamoNaOrgedIzv = "" Then
                lblGOrgEd.Visible = True
                txtGOrgEd.Visible = True
                lstOrgEd.Visible = True
                lblLstOE.Visible = True
            End If
            lblOtv.Visible = True
            txtOtv.Visible = True
            lblPoc.Visible = True
            txtPoc.Visible = True
            lblKraj.Visible = True
            txtKraj.Visible = True
            lblPrenSVlez.Visible = True
            chPrenSVlez.Visible = True
        End If
    End Sub
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged
        ' Editing either date unchecks chSite, so IzvrsiPrikaz reads the range instead of ignoring
        ' it.
        chSite.Checked = False
    End Sub
    Private Sub txtDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged
        chSite.Checked = False
    End Sub

    ''' <summary>
    ''' Runs sp_ZapisiBroeviNaDok on the shared connection cn. It passes the org unit code as an
    ''' integer, the group's unit list when there is one, and the opening, start and end dates.
    ''' </summary>
    Private Sub FormirajBroevi()
        Dim DaTRue As Boolean = True
        Dim PromOd As String
        Dim PromDo As String
        Dim OtvDo As String
        Dim PocDo As String
        Dim KrajDo As String
        Dim NizaOe As String
        Dim cSQL As New SqlClient.SqlCommand
        OtvDo = Convert.ToString(txtOtv.Value)
        PocDo = Convert.ToString(txtPoc.Value)
        KrajDo = Convert.ToString(txtKraj.Value)

        If chSite.CheckState = CheckState.Unchecked Then
            PromOd = Convert.ToString(txtOd.Value)
            PromDo = Convert.ToString(txtDo.Value)
        End If
        ' Stops with the same VnOrgEd message as IzvrsiPrikaz when no org unit code is entered.
        If txtOrgEd.Text = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        Else
            If txtGOrgEd.Text.Trim = "" Then
            Else
                Dim BGO As New WTrgP.BazaGrOrg
                If BGO.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki) = DaTRue Then
                    NizaOe = BGO.DajNizaOrgEd
                End If
                BGO = Nothing
            End If
        End If
        With cSQL
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_ZapisiBroeviNaDok"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", Konv.ObjVoInt(txtOrgEd.Text)))
            ' DBNull is sent when the group box is empty or the group could not be loaded.
            .Parameters.Add(New SqlClient.SqlParameter("@Koi_Oe_Diskont", IIf(NizaOe <> "", NizaOe, DBNull.Value)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Otv", Convert.ToDateTime(OtvDo)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Convert.ToDateTime(PocDo)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(KrajDo)))
            .ExecuteNonQuery()
        End With
    End Sub
    ''' <summary>
    ''' Defaults to "", which selects the non-"Disk" layout and the TrgKniga/ETU path.
    ''' </summary>
    Dim sKojIzv As String = ""
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property
    Dim lblSamoDokTrgKniga As New Label
    Dim WithEvents chSamoDokTrgKniga As New OpstCheckBox
    Protected Overrides Function DefMeniLevo() As String()
        ' Eleven left-menu entries; the first entry is empty.
        Dim s(10) As String
        s(0) = "" : s(1) = "a-trg_kniga" : s(2) = "a-trg_kniga_disk"
        s(3) = "a-promcen" : s(4) = "a-pregorg" : s(5) = "a-pregart"
        s(6) = "a-kartart" : s(7) = "a-pregtipdok" : s(8) = "a-analmatdok"
        s(9) = "a-ispfakt"
        s(10) = "a-kalk"
        Return s
    End Function

End Class
