' Builds a report-parameter screen that works in one of three modes chosen by the KojIzv string:
' "KF", "KOMP" or "DFI". NacrtajEkran lays out only the controls that mode needs. DrugoLoad then
' fills in default values, captions, positions and the tip-nal list. IzvrsiPrikaz reads the
' controls back into flags and strings and sends them to IzvNal.KngFkt, IzvNal.KompAfdGk or
' IzvFin.DnFiskIzv. Every control is created as a field whether or not the mode places it, so
' controls that are not shown are read at their initial values. The event handlers keep the "all
' dates" checkboxes, the org unit and org group fields, and the tip-nal list in step with user
' edits.
Partial Public Class PodgKnigaFakt
    Inherits PodgOpst

#Region "Dekl"
    Private GreskaProv As New ErrorProvider
    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    ''' <summary>
    ''' txtOrgEd and txtGOrgEd are kept mutually exclusive by their Validated handlers, so filling
    ''' one clears the other.
    ''' </summary>
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblLstOE As New Label
    Private WithEvents lstOrgEd As New OpstChkListBox

    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    ''' <summary>
    ''' When checked, no document-date range is sent to the report. Any edit of txtOd or txtDo
    ''' clears it.
    ''' </summary>
    Private chSite As New OpstCheckBox

    Private lblTipNal As New Label
    Private lblImeTipNal As New Label
    Private WithEvents txtTipNal As New TugaSifra("TipNal", 6, lblImeTipNal, Nothing)
    Private lblTipDok As New Label
    Private lblImeTipDok As New Label
    Public WithEvents txtTipDok As New TugaSifra("TipDok", 3, lblImeTipDok, Nothing)

    Private lblDatNalOd As New Label
    Private lblDatNalDo As New Label
    Private WithEvents txtDatNalOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatNalDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    ''' <summary>
    ''' Does the same as chSite, but for the txtDatNalOd and txtDatNalDo range.
    ''' </summary>
    Private chSite1 As New OpstCheckBox

    Private lblKto As New Label
    Private lblImeKto As New Label
    Private WithEvents txtKto As New TugaSifra("Anal", 10, lblImeKto, Nothing)

    Private lblch As New Label
    Private lblch1 As New Label

    Private grboxVlIzl As New GroupBox
    Private WithEvents optVlez As New OpstRadioButton
    Private WithEvents optIzlez As New OpstRadioButton
    Private WithEvents optTros As New OpstRadioButton
    Private lblSoSaldo As New Label
    Private WithEvents chSoSaldo As New OpstCheckBox
    Private WithEvents optPoDatDok As New OpstRadioButton
    Private WithEvents optPoDatFisk As New OpstRadioButton

    Private grboxOpt As New GroupBox
    Private lblBrNal As New Label
    Private WithEvents txtBrNal As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    Private lblPecKorica As New Label
    Private WithEvents chPecKorica As New OpstCheckBox
    Private lblStrana As New Label
    Private WithEvents chStrana As New OpstCheckBox
    Private lblStavki As New Label
    Private WithEvents chStavki As New OpstCheckBox

    Private WithEvents optGrpNe As New OpstRadioButton
    Private WithEvents optGrpTipNal As New OpstRadioButton
    Private WithEvents optGrpTipBrNal As New OpstRadioButton
    Private WithEvents optGrpRedovna As New OpstRadioButton
    Private WithEvents optGrpAvansna As New OpstRadioButton
    Private WithEvents optGrpNerezidenti As New OpstRadioButton
    Private WithEvents optGrpCarina As New OpstRadioButton

    Private grboxGrpBy As New GroupBox
    Private grboxKojaKng As New GroupBox

    Private lblTipNalLst As New Label
    Private lstTipNal As New OpstChkListBox
    Private WithEvents optInvest As New OpstRadioButton
    ''' <summary>
    ''' The comma-separated parameter values are split when the form object is built. The resulting
    ''' codes are checked in lstTipNal when optTros is selected, and ListTipNalInvest is used the
    ''' same way for optInvest.
    ''' </summary>
    Private ListTipNalTros() As String = Split(TekParam.ZemiStr(("listtipnaltros")), ",", , CompareMethod.Binary)
    Private ListTipNalInvest() As String = Split(TekParam.ZemiStr(("listtipnalinvest")), ",", , CompareMethod.Binary)

    ''' <summary>
    ''' Every override below branches on this value. It is set only through KojIzv.
    ''' </summary>
    Private sKojIzv As String

#End Region

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region "Override-Nasledeni"
    Protected Overrides Function ImeIzvestaj() As String
        If sKojIzv = "KOMP" Then
            Return ""
        ElseIf sKojIzv = "KF" Then
            Return ""
        Else
            Return ""
        End If
    End Function
    Protected Overrides Function ImeInterno() As String
        ' Example: with ImeNaUserot "U1" in mode "KF" the result is "U1KFKnigaFakt", so each mode
        ' gets its own internal name.
        Return (ImeNaUserot & sKojIzv & "KnigaFakt")
    End Function

    Protected Overrides Sub NacrtajEkran()
        ' The error provider must be tied to the form before txtOrgEd uses it to show validation
        ' errors.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("p-kniganasl", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        ' Modes "KF" and "KOMP" share this left-panel layout. "DFI" builds its own in the Else
        ' branch.
        If sKojIzv <> "DFI" Then
            If sKojIzv = "KF" Then
                NovGroupRadio(grboxVlIzl, pnlLev, "prazen")
                DodPoleRadio("p-vlez", optVlez)
                DodPoleRadio("p-izlez", optIzlez)

                ' The Drzava value is trimmed, so padded codes still match. Because optTros is
                ' never added under HR, it stays unchecked, and IzvrsiPrikaz then passes False for
                ' it.
                If TekParam.Drzava.Trim <> "HR" Then
                    'ne se pokazuvaat za HR
                    DodPoleRadio("m-trosok", optTros)
                End If

                If TekParam.Drzava.Trim = "KS" Then
                    'novo za Investicii
                    DodPoleRadio("m-invest", optInvest)
                End If

                ZavrsiGroupRadio(190)
            End If
            NovBezGroup()

            ' "KOMP" swaps the document-date range for an account field, and its later fields drop
            ' the org unit and the second "all dates" box.
            If sKojIzv <> "KOMP" Then
                DodPoleMe("m-datdok", 8, lblOd, txtOd)
                DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
                DodPoleMe("prazen", 10, lblch, chSite)
            Else
                NadoluTekMe(0.01)
                DodPoleMe("m-kto_anal", 8, lblKto, txtKto)
            End If

            DodPoleMe("m-datnal", 8, lblDatNalOd, txtDatNalOd)
            DodPoleMeDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo)
            If sKojIzv <> "KOMP" Then DodPoleMe("prazen", 10, lblch1, chSite1)

            If sKojIzv <> "KOMP" Then DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

            DodPoleOpisMe("p-TN", 6, lblTipNal, txtTipNal, lblImeTipNal, 10)

            If sKojIzv = "KOMP" Then
                'Sakav da avansi, doma itn 
                DodPoleMe("prazen", 12, lblSoSaldo, chSoSaldo)
            Else
                DodPoleMe("m-brnal", 6, lblBrNal, txtBrNal)
                If sKojIzv = "KF" Then DodPoleMe("prazen", 15, lblStavki, chStavki)
            End If
            ZavrsiNovBezGroup()
            If sKojIzv = "KF" Then
                NovGroupRadio(grboxGrpBy, pnlLev, "p-grp_po")
                DodPoleRadio("p-ne", optGrpNe)
                DodPoleRadio("p-TN", optGrpTipNal)
                DodPoleRadio("p-TN", optGrpTipBrNal)
                ZavrsiGroupRadio(190)

                ' This comparison has no Trim, unlike the ones above. When the filter group is
                ' built, Redovna is preselected, so sKngRedAvans starts as "R".
                If TekParam.Drzava = "BH" Then
                    NovGroupRadio(grboxKojaKng, pnlLev, "p-filter")
                    DodPoleRadio("m-redovna", optGrpRedovna)
                    DodPoleRadio("m-avans", optGrpAvansna)
                    DodPoleRadio("m-nerezidentni", optGrpNerezidenti)
                    DodPoleRadio("m-carina1", optGrpCarina)
                    ZavrsiGroupRadio(190)
                    optGrpRedovna.Checked = True
                End If
            End If
        Else    'DFI
            ' "DFI" has both org unit and org group fields, plus chStrana. When chStrana is
            ' checked, IzvrsiPrikaz runs one report per org unit.
            NovBezGroup()
            NadoluTekMe(0.01)
            DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
            DodPoleMe("prazen", 18, lblStrana, chStrana)
            NadoluTekMe(1)
            DodPoleMe("m-datdok", 8, lblOd, txtOd)
            DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
            DodPoleMe("prazen", 10, lblch, chSite)
            DodPoleOpisMe("p-TD", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)
            DodPoleOpisMe("p-TN", 6, lblTipNal, txtTipNal, lblImeTipNal, 10)
            DodPoleMe("prazen", 12, lblPecKorica, chPecKorica)
            ZavrsiNovBezGroup()

        End If
        ' The right panel holds the account field and the tip-nal list for "KF", or the
        ' document-date versus fiscal-date choice for "DFI". Other modes leave it empty.
        NovContainer(pnlDesen)
        If sKojIzv = "KF" Then
            NovBezGroup()
            NadoluTekMe(0.01)
            DodPoleMe("m-kto_anal", 8, lblKto, txtKto)
            DodPoleMe("m-tipnal-skr", 16, lblTipNalLst, lstTipNal)
            ZavrsiNovBezGroup()
        ElseIf sKojIzv = "DFI" Then
            NovGroupRadio(grboxOpt, pnlDesen, "prazen")
            DodPoleRadio("p-po_datdok", optPoDatDok)
            DodPoleRadio("p-po_datfisk", optPoDatFisk)
            ZavrsiGroupRadio(190)
        End If
        DefContainer()

    End Sub
    Protected Overrides Sub DrugoLoad()
        If sKojIzv = "KF" Then
            ActiveControl = optVlez

        ElseIf sKojIzv = "KOMP" Then
            ActiveControl = txtKto

        Else
            ActiveControl = txtOrgEd
        End If

        'ovde 18.04.2008 Pravam izmena za da moze da vrati ako nema ovlaseno nivo OO
        If Zemi.OgraniciSamoNaOrgedIzv <> "" Then
            ' If the user is restricted to one org unit, that code is fixed and the group field is
            ' hidden. This stops the group from widening the report beyond the allowed unit.
            txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedIzv
            txtOrgEd.ReadOnly = True
            txtGOrgEd.ReadOnly = True 'A dodadeno 12.11.2008
            txtGOrgEd.Visible = False
            lblGOrgEd.Visible = False
        Else
            If TekParam.DefOrg <> "" Then
                txtOrgEd.Text = TekParam.DefOrg
            ElseIf TekParam.DefGrOrg <> "" Then
                txtGOrgEd.Text = TekParam.DefGrOrg
            Else
                txtOrgEd.Text = ""
            End If
        End If

        chSite.Text = resTek.GetStrRob("p-check")
        lblch.Top = chSite.Top
        chSite1.Text = resTek.GetStrRob("p-check")
        lblch1.Top = chSite1.Top
        ' Setting a date here may fire the ValueChanged handlers, which clear chSite1 and chSite.
        ' chSite1 is never re-checked, so the nal-date range starts active from the first day of
        ' the year.
        txtDatNalOd.Value = DatVre.PrvDatumGod(Now)
        If sKojIzv <> "DFI" Then
            txtOd.Value = DatVre.PrvDatumGod(Now)
        Else
            txtOd.Value = DatVre.PrvDatumMesec(Now)
        End If
        ' This is checked only after txtOd is assigned, so the default "all document dates"
        ' survives any ValueChanged that assignment raises.
        chSite.Checked = True

        chSoSaldo.Checked = True
        chSoSaldo.Text = resTek.GetStrRob("p-samo_sosaldo")
        optPoDatDok.Checked = True

        chPecKorica.Text = resTek.GetStrRob("p-pec_korica")
        chStrana.Text = resTek.GetStrRob("p-strana")
        chStavki.Text = resTek.GetStrRob("p-stavki")
        chStavki.Checked = True
        ' The text is appended, not replaced. Running DrugoLoad twice on the same form would add
        ' the suffix twice.
        optGrpTipBrNal.Text &= " + " & resTek.GetStrRob("broj")
        optGrpNe.Checked = True
        ' The shift is relative, so it also assumes a single run. The filter group is then aligned
        ' with the grouping group.
        grboxGrpBy.Top -= 140 'promeneto 030808na 140 posto go skrativ na 150
        grboxKojaKng.Top = grboxGrpBy.Top
        ' Example: with grboxGrpBy at Left 10 and Width 190, grboxKojaKng is placed at Left 205,
        ' five pixels to its right.
        grboxKojaKng.Left = grboxGrpBy.Left + grboxGrpBy.Width + 5
        lstTipNal.Height = 110
        lstTipNal.Width = 200
        ' The list is filled from the stored procedure with "sifra_nal" as the key column. This
        ' must happen before optTros or optInvest can check items by code.
        lstTipNal.PopolLstOdProcedura(("sp_PodigniDDVTipNal"), "sifra_nal", "-1")
        IminjataPostavi()
    End Sub
    Private Sub IminjataPostavi()
        ' Gives the main controls fixed Name strings, set independently of their field names. It
        ' runs last in DrugoLoad.
        txtOrgEd.Name = "tOrgEd"
        txtTipDok.Name = "tTipDok"
        txtTipNal.Name = "tTipNal"
        txtKto.Name = "tKto"
        optVlez.Name = "oVlez"
        optIzlez.Name = "oIzlez"
        chSoSaldo.Name = "cSoSaldo"
        optPoDatDok.Name = "optPoDatDok"
        optPoDatFisk.Name = "optPoDatFisk"
        chPecKorica.Name = "cPecKorica"
        chStavki.Name = "cStavki"
        optGrpTipNal.Name = "oGrpTipNal"
        optGrpNe.Name = "oGrpNe"
        optGrpTipBrNal.Name = "oGrpTipBrNal"
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return (ZgolemenaVisina(3))
    End Function
    Protected Overrides Sub NaknPoPotv()
        If sKojIzv = "KF" Then
            ' After confirmation "KF" focuses the start date, whereas on load it focuses optVlez.
            ActiveControl = txtOd
        ElseIf sKojIzv = "KOMP" Then
            ActiveControl = txtKto
        Else
            ActiveControl = txtOrgEd
        End If
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        ' Gathers every control into plain values first, then makes exactly one report call, or
        ' one call per org unit in "DFI" with chStrana checked.
        Dim bNumer As Boolean = True
        Dim slDatDok As String
        Dim slDatFisk As String
        Dim slDatNalOd As String
        Dim slDatNalDo As String
        Dim asOrgEd() As String
        Dim sOrgEd As String
        Dim i As Integer
        Dim sGrOrg As String
        Dim slSoSaldo As DaNe = DaNe.Da
        Dim slSoSaldo1 As DaNe = DaNe.Da        'za TM sKngKomp SAMO sosaldo
        Dim slPecKorica As DaNe = DaNe.Da
        Dim slGrpTipnalBrNal As String
        sGrOrg = ""         'zosto se filuva da ne se prakja so dadeno sgrorg
        Dim sTipNalLst As String
        Dim slSoStavki As DaNe = DaNe.Da
        slGrpTipnalBrNal = "X"
        ' The checked tip-nal codes are read in every mode, but only the "KF" call uses them.
        sTipNalLst = lstTipNal.DajCekiraniPoNovo
        If sKojIzv = "KOMP" Then
            ' "KOMP" cannot run without an account. The method returns after showing the message,
            ' and no report is called.
            If txtKto.Text = "" Then
                Msg.Por("VnKto")
                Exit Sub
            End If
        ElseIf sKojIzv = "DFI" Then
            ' An org unit takes precedence over a group. A group is expanded through BazaGrOrg
            ' into its org unit string, which is split on commas below. If the group is not found,
            ' sGrOrg stays empty.
            If txtOrgEd.Text.Trim <> "" Then
                sGrOrg = txtOrgEd.Text.Trim
            ElseIf txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then
                Dim osif As New BazaGrOrg
                If osif.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki) = True Then
                    sGrOrg = osif.DajNizaOrgEd
                End If
                osif = Nothing
            End If
            ' Splitting an empty string yields one empty element, so the chStrana loop still runs
            ' once, with an empty org unit.
            asOrgEd = Split(sGrOrg, ",")
        End If
        Dim sKngVlez As VlezIzlez
        ' Anything other than optVlez, including optTros, maps to Izlez. optInvest then overrides
        ' both.
        If optVlez.Checked = True Then sKngVlez = VlezIzlez.Vlez Else sKngVlez = VlezIzlez.Izlez
        If optInvest.Checked = True Then sKngVlez = VlezIzlez.Invest
        Dim sKngRedAvans As String
        ' If the filter group was never built, none of these is checked and sKngRedAvans stays
        ' Nothing.
        If optGrpRedovna.Checked = True Then sKngRedAvans = "R"
        If optGrpAvansna.Checked = True Then sKngRedAvans = "A"
        If optGrpNerezidenti.Checked = True Then sKngRedAvans = "N"
        If optGrpCarina.Checked = True Then sKngRedAvans = "C"
        ' A checked "all dates" box sends empty strings instead of the two dates.
        If chSite.Checked = False Then
            slDatDok = Convert.ToString(txtOd.Value)
            slDatFisk = Convert.ToString(txtDo.Value)
        Else
            slDatDok = ""
            slDatFisk = ""
        End If
        If chSite1.Checked = False Then
            slDatNalOd = Convert.ToString(txtDatNalOd.Value)
            slDatNalDo = Convert.ToString(txtDatNalDo.Value)
        Else
            slDatNalOd = ""
            slDatNalDo = ""
        End If
        If chSoSaldo.Checked = False Then slSoSaldo = DaNe.Ne
        ' For "DFI", slSoSaldo1 carries the date-basis choice rather than chSoSaldo: Da for
        ' document date, Ne for fiscal date.
        If optPoDatFisk.Checked = True Then slSoSaldo1 = DaNe.Ne

        If chPecKorica.Checked = False Then slPecKorica = DaNe.Ne
        If chStavki.Checked = False Then slSoStavki = DaNe.Ne
        ' Grouping codes are "TN" for by type, "BR" for by type plus number, and "X" when no
        ' grouping is selected.
        If optGrpTipNal.Checked = True Then
            slGrpTipnalBrNal = "TN"
        ElseIf optGrpTipBrNal.Checked = True Then
            slGrpTipnalBrNal = "BR"
        End If
        Dim sLista As String = ""
        If sKojIzv = "KF" Then
            IzvNal.KngFkt(KadeIzv, sKngVlez, slDatDok, slDatFisk, slDatNalOd, slDatNalDo, _
                            txtOrgEd.Text, txtTipNal.Text, txtKto.Text.Trim, _
                            txtBrNal.Text, slSoStavki, slGrpTipnalBrNal, optTros.Checked, sKngRedAvans, sTipNalLst)
        ElseIf sKojIzv = "KOMP" Then
            IzvNal.KompAfdGk(KadeIzv, slDatNalOd, slDatNalDo, txtKto.Text.Trim, txtTipNal.Text, slSoSaldo)
        Else
            ' The parameter list of document types is used only when both type filters are blank.
            If txtTipDok.Text.Trim = "" AndAlso txtTipNal.Text.Trim = "" Then
                sLista = TekParam.ZemiStr(("KDFI_ListaDok")).Trim
            End If
            ' The per-unit loop passes an empty group, because each unit is already resolved. The
            ' single call passes the raw txtGOrgEd text instead.
            If chStrana.Checked = True Then
                For i = 0 To UBound(asOrgEd)
                    IzvFin.DnFiskIzv(KadeIzv, asOrgEd(i), slDatDok, slDatFisk, txtTipDok.Text, txtTipNal.Text, slSoSaldo1, slPecKorica, "", sLista)
                Next i
            Else
                IzvFin.DnFiskIzv(KadeIzv, txtOrgEd.Text, slDatDok, slDatFisk, txtTipDok.Text, txtTipNal.Text, slSoSaldo1, slPecKorica, txtGOrgEd.Text, sLista)
            End If
        End If
    End Sub

#End Region 'Override-Nasledeni


#Region "Nastan"

    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged
        ' Picking a specific date means the user wants a range, so the "all dates" box is cleared.
        chSite.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub
    Private Sub txtDatNalOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalOd.ValueChanged
        chSite1.CheckState = CheckState.Unchecked
    End Sub
    Private Sub txtDatNalDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalDo.ValueChanged
        chSite1.CheckState = CheckState.Unchecked
    End Sub
    Private Sub optIzlez_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optIzlez.CheckedChanged
        ' This runs on every state change of optIzlez. If Carina or Nerezidenti was selected, it
        ' is cleared and none of the four filter options stays checked.
        optGrpCarina.Visible = False
        optGrpCarina.Checked = False
        optGrpNerezidenti.Visible = False
        optGrpNerezidenti.Checked = False
    End Sub

    Private Sub optVlez_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optVlez.CheckedChanged
        ' Makes the two options visible again but does not re-check any of them.
        optGrpCarina.Visible = True
        optGrpNerezidenti.Visible = True
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        ' Trimmed text is tested here, while the group handler below tests untrimmed text.
        If txtOrgEd.Text.Trim <> "" Then txtGOrgEd.Text = ""
    End Sub
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text <> "" Then txtOrgEd.Text = ""
    End Sub
    Private Sub opttros_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optTros.CheckedChanged
        If optTros.Checked = True Then
            ' CheckedChanged also fires when optTros is deselected, so switching to another option
            ' clears all checks in lstTipNal, including ones the user set by hand.
            lstTipNal.CekirajOdLista(ListTipNalTros)
        Else
            lstTipNal.Decekiraj()
        End If
    End Sub
    Private Sub optinvest_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optInvest.CheckedChanged
        If optInvest.Checked = True Then
            lstTipNal.CekirajOdLista(ListTipNalInvest)
        Else
            lstTipNal.Decekiraj()
        End If

    End Sub

#End Region  'Nastan

#Region "Odluki"


    Protected Overrides Function DefMeniLevo() As String()
        ' Returns a fixed array of menu keys for the left menu.
        Dim Pom() As String = New String() {"", "a-ispfakt", "a-kalk", "a-pregtipnal", "a-pregkomint", "a-pregart", "a-pregtipdok", _
                                                "h-F8p", "h-F11", "h-F12"}
        Return Pom
    End Function
#End Region 'Odluki
    Public Property KojIzv() As String
        Get
            KojIzv = sKojIzv
        End Get
        Set(ByVal Value As String)
            ' This must be set before the form is laid out and loaded, because NacrtajEkran and
            ' DrugoLoad branch on it.
            sKojIzv = Value
        End Set
    End Property

End Class
