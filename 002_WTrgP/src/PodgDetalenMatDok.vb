''' <summary>
''' Collects report filters on a form and passes them, in one call, to IzvMater.DetalenMatDok.
''' NacrtajEkran places the controls in a left panel, two right-hand groups and a bottom row.
''' DrugoLoad fills in defaults, list contents and captions. Event handlers keep paired inputs
''' consistent while the user edits them: unit versus unit group, each date range versus its
''' all-dates box, items versus subreport-only, and the client code versus its object list.
''' IzvrsiPrikaz turns the state of the controls into the codes and flags that the report call
''' takes.
''' </summary>
Public Class PodgDetalenMatDok

    Inherits WTrgP.PodgOpst

    ''' <summary>
    ''' Shared by txtVlIz and txtDivizija. NacrtajEkran binds it to this form through
    ''' ContainerControl.
    ''' </summary>
    Private GreskaProv As New ErrorProvider

    Private lblOrgEd As New Label
    Private lblImeOrgEd As New Label
    ''' <summary>
    ''' txtOrgEd holds one unit code and txtGOrgEd holds a unit-group code. Their Validated handlers
    ''' clear one when the other gets a value. If both still hold text, IzvrsiPrikaz gives txtOrgEd
    ''' precedence.
    ''' </summary>
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd)

    Private lblGOrgEd As New Label
    Private lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True)

    Private lblOd As New Label
    Private lblDo As New Label
    ''' <summary>
    ''' Changing either date raises ValueChanged, which clears chSite, so picking a date switches
    ''' off the all-dates option.
    ''' </summary>
    Private WithEvents txtOd As New DatumTextBox
    Private WithEvents txtDo As New DatumTextBox

    Private chSite As New OpstCheckBox
    Private chDatVnes As New OpstCheckBox

    Private lblTipDok As New Label
    Private lblImeTipDok As New Label
    Private WithEvents txtTipDok As New TugaSifra("TipDok", 6, lblImeTipDok)

    Private lblVlIz As New Label
    Private WithEvents txtVlIz As New StrTextBox(1, "VI", False, GreskaProv)
    Private lblOpisVlIz As New Label

    Private lblTipNal As New Label
    Private lblImeTipNal As New Label
    Private WithEvents txtTipNal As New TugaSifra("TipNal", 6, lblImeTipNal)

    Private lblBrNalOd As New Label
    Private lblBrNalDo As New Label
    Private WithEvents txtBrNalOd As New OpstTextBox
    Private WithEvents txtBrNalDo As New OpstTextBox

    Private lblDatNalOd As New Label
    Private lblDatNalDo As New Label
    Private WithEvents txtDatNalOd As New DatumTextBox
    Private WithEvents txtDatNalDo As New DatumTextBox

    Private chSite1 As New OpstCheckBox


    Private lblBrDok As New Label
    Private WithEvents txtBrDokOd As New OpstTextBox
    Private WithEvents txtBrDokDo As New OpstTextBox

    Private lblKomint As New Label
    Private lblImeKomint As New Label
    Private WithEvents txtKomint As New TugaSifra("Komint", 6, lblImeKomint)

    ''' <summary>
    ''' Emptied and refilled by txtKomint_Validated for the current client. In IzvrsiPrikaz a
    ''' selected code of "" or "0" means no object filter.
    ''' </summary>
    Private WithEvents lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Private lblSifra_Obj As New Label

    Private lblPrOrgEd As New Label
    Private lblPrImeOrgEd As New Label
    ''' <summary>
    ''' A second unit/group pair, kept exclusive in the same way as txtOrgEd/txtGOrgEd. Both values
    ''' go to the report as typed, with no group expansion.
    ''' </summary>
    Private WithEvents txtPrOrgEd As New TugaSifra("OrgEd", 6, lblPrImeOrgEd)

    Private lblPrGOrgEd As New Label
    Private lblPrGImeOrgEd As New Label
    Private WithEvents txtPrGOrgEd As New TugaSifra("GrOrg", 6, lblPrGImeOrgEd, True)

    Private lblTipKomint As New Label
    ''' <summary>
    ''' IzvrsiPrikaz derives the client-type code from this list's top visible row, not from the
    ''' ValueMember codes.
    ''' </summary>
    Private WithEvents lstTipKomint As New OpstListBox

    Private lblch As New Label
    Private lblch1 As New Label

    Private lblChArt As New Label
    Private lblUsl As New Label
    Private chArt As New OpstCheckBox
    Private chUsl As New OpstCheckBox

    Private lblRabat As New Label
    Private chRabat As New OpstCheckBox

    Private lblStavki As New Label
    Private WithEvents chStavki As New OpstCheckBox

    Private lblArt As New Label
    Private lblImeArt As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArt)

    Private lblArtDo As New Label
    Private lblImeArtDo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtDo)

    Private lblKom As New Label
    Private lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Anal", 10, lblImeKom)

    Private lblGr As New Label
    Private lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr)

    Private lblPodg As New Label
    Private lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg)

    Private lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox

    Private lblKto As New Label
    Private lblImeKto As New Label
    Private WithEvents txtKto As New TugaSifra("Anal", 10, lblImeKto, Nothing, True)

    '-----GroupBoxes 
    Private grboxPodr As New GroupBox
    Private grboxSelect As New GroupBox
    Private grboxOpcii As New GroupBox

    Private grboxDesnoDrugo As New GroupBox
    Private grboxPodArt As New GroupBox

    Private lblPodr As New Label
    ''' <summary>
    ''' Ordering choice: top row 1 sends "B" and any other row sends "D".
    ''' </summary>
    Private WithEvents lstPodr As New OpstListBox

    '-------------------
    'Divizija
    Private lblDivizija As New Label
    Private lblImeDivizija As New Label
    Private WithEvents txtDivizija As New TugaSifra("Divizii", 4, lblImeDivizija, GreskaProv)

    Dim Koment() As String
    Dim sKade As String
    Dim sKoment As String
    Dim sImeRep As String
    Dim sNsl As String

    Private AMDStavr As String = TekParam.ZemiStr("AnalMatStavki").Trim

    'za filter po subReport
    Dim lblSamoSubrep As New Label

    ''' <summary>
    ''' chSamoSubRep and chStavki uncheck each other, so after any user change at most one of them
    ''' is checked.
    ''' </summary>
    Dim WithEvents chSamoSubRep As New OpstCheckBox

    '------------------------------------------------------------
    Public Sub New(ByVal AktMoznost As String)
        ' Passes an empty first argument and the menu option to the base, then creates the
        ' designer controls.
        MyBase.New("", AktMoznost)

        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    'Ovaa procedura treba da se napolni so kontroli i labeli kakvi sto ke bidat rasporedeni na formata
    Protected Overrides Sub NacrtajEkran()
        ' Lets GreskaProv show its error icons on this form's controls.
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-anal_mat_dok", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        '------------------------------------------------
        NovContainer(pnlLev)

        ' The left panel fields are laid out without a surrounding group box.
        NovBezGroup()
        'Sledniov red napravi go za da prefrli eden mm
        NadoluTekMe(0.01)

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' Passes lblOd again, so the to-date sits beside the from-date under one caption. The
        ' other From/To pairs below follow the same pattern.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 9, lblch, chSite)
        DodPoleMeDesnoTxt(1, 9, lblch, chDatVnes)

        DodPoleOpisMe("p-TD", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)
        DodPoleOpisMe("p-TN", 6, lblTipNal, txtTipNal, lblImeTipNal, 10)

        DodPoleOpisMe("p-VlIz", 2, lblVlIz, txtVlIz, lblOpisVlIz, 15)
        ' chRabat is placed here, but DrugoLoad hides it until txtVlIz holds "I".
        DodPoleMe("prazen", 11, lblRabat, chRabat)

        DodPoleMe("p-podr", 12, lblPodr, lstPodr)
        ZavrsiNovBezGroup()


        '-------------------------------
        NovContainer(pnlDesen)

        NovGroup(grboxPodr, "prazen")

        DodPole("m-brnal", 8, lblBrNalOd, txtBrNalOd)
        DodPoleDesnoTxt(1, 8, lblBrNalOd, txtBrNalDo)
        DodPole("m-datnal", 8, lblDatNalOd, txtDatNalOd)
        DodPoleDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo)
        DodPole("prazen", 10, lblch1, chSite1)
        ' Closes the order-number/order-date group at width 400. The second right-hand group below
        ' uses the same width.
        ZavrsiGroup(400)


        '---- Desen - Drugi podatoci ------------------------
        NovGroup(grboxDesnoDrugo, "prazen")
        DodPole("m-brdok", 6, lblBrDok, txtBrDokOd)
        DodPoleDesnoTxt(1, 6, lblBrDok, txtBrDokDo)

        ' The caption key comes from AltIm.NajdiOpcImeMaska rather than being a fixed key like the
        ' other fields.
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)

        DodPoleOpis("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)

        DodPole("m-obj", 18, lblSifra_Obj, lstObj)
        DodPoleOpis("m-kto_anal", 8, lblKto, txtKto, lblImeKto, 10)

        DodPoleOpis("p-org_ed_prim", 6, lblPrOrgEd, txtPrOrgEd, lblPrImeOrgEd, 10)
        DodPoleOpis("p-gr_orged", 6, lblPrGOrgEd, txtPrGOrgEd, lblPrGImeOrgEd, 10)
        DodPole("p-TipKom", 15, lblTipKomint, lstTipKomint)
        NadoluTekMe(2)
        ZavrsiGroup(400)

        '-------- Kraj na Desen ---------------------------------

        NovBezGroup()
        ' These bottom-row checkboxes sit outside both panels' groups.
        DodPoleMe("prazen", 12, lblStavki, chStavki)
        DodPoleMe("prazen", 15, lblSamoSubrep, chSamoSubRep)

        ZavrsiNovBezGroup()

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()

        ' Default unit precedence: a forced restriction first, then TekParam.DefOrg, then
        ' TekParam.DefGrOrg, then unit "1". Under a restriction the unit field is locked and the
        ' group field is locked and hidden, so the user cannot widen the report to another unit or
        ' group.
        If Zemi.OgraniciSamoNaOrgedIzv <> "" Then
            txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedIzv
            txtOrgEd.ReadOnly = True
            txtGOrgEd.ReadOnly = True
            txtGOrgEd.Visible = False
            lblGOrgEd.Visible = False
        ElseIf TekParam.DefOrg <> "" Then
            txtOrgEd.Text = TekParam.DefOrg
        ElseIf TekParam.DefGrOrg <> "" Then
            txtGOrgEd.Text = TekParam.DefGrOrg
        Else
            txtOrgEd.Text = "1"

        End If
        Me.ActiveControl = txtOrgEd

        chSite.Text = resTek.GetStrRob("p-check")
        lblOpisVlIz.Text = resTek.GetStrRob("p-lblVI")

        chSite1.Text = resTek.GetStrRob("p-check")
        ' Both start dates come from the same DatVre.PrvDatumGod(Now) call on the current time.
        txtDatNalOd.Value = DatVre.PrvDatumGod(Now)
        txtOd.Value = DatVre.PrvDatumGod(Now)

        ' chSite1 is checked only after txtDatNalOd.Value is assigned. A ValueChanged raised by
        ' that assignment runs txtDatNalOd_ValueChanged, which clears chSite1. chSite gets no such
        ' step, so the document date range starts active.
        chSite1.CheckState = CheckState.Checked

        ' Moves the client-type label and list down 10 pixels, together, so they stay aligned.
        lblTipKomint.Top = lblTipKomint.Top + 10
        lstTipKomint.Top = lstTipKomint.Top + 10

        lblImeArt.Left = lblArt.Left

        ' Fills the client-type and ordering lists before their captions and defaults are used.
        PopolniListi()
        PopolniListiPodr()
        chArt.CheckState = CheckState.Checked
        chUsl.CheckState = CheckState.Checked

        chArt.Text = resTek.GetStrRob("meni-art")
        chUsl.Text = resTek.GetStrRob("p-usl")
        chRabat.Text = resTek.GetStrRob("p-odob_rabat")
        chStavki.Text = resTek.GetStrRob("p-stavki")
        ' Checking chStavki raises chStavki_CheckedChanged, which also clears chSamoSubRep.
        chStavki.CheckState = CheckState.Checked

        ' Starts in "V" mode, which matches chRabat being hidden just below. txtVlIz_Validated
        ' shows chRabat only for "I".
        txtVlIz.Text = "V"

        chRabat.Visible = False
        ' Lines chDatVnes up under the to-date box, the same column it was placed beside chSite.
        chDatVnes.Left = txtDo.Left
        chDatVnes.Text = resTek.GetStrRob("p-po_datvnes")


        lstPodr.Height = lstPodr.Height + 10

        chSamoSubRep.Text = resTek.GetStrRob("samosubrep")

    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2)
    End Function

    Private Sub PopolniListi()
        Dim lista As New ArrayList

        ' Sets the same font that the form setup passes to OpstiPodatociForma.
        lstTipKomint.Font = New Font(TekProm.fontTekNum, 9)

        With lista
            ' Five rows. IzvrsiPrikaz maps their positions, not these codes, to the report value:
            ' row 0 gives "", row 4 gives "9", and rows 1 to 3 give "1" to "3".
            .Add(New ArrListBox(resTek.GetStrRob("m-za_site"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("m-kupuvac"), "Kupuva~"))
            .Add(New ArrListBox(resTek.GetStrRob("m-dobavuvac"), "Dobavuva~"))
            .Add(New ArrListBox(resTek.GetStrRob("m-prenosnica"), "Prenosnica"))
            .Add(New ArrListBox(resTek.GetStrRob("m-int_dok"), "Interen dokument"))
        End With

        With lstTipKomint
            .DataSource = lista
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With

        lstTipKomint.BorderStyle = BorderStyle.FixedSingle
        ' Starts on the all-types row, which IzvrsiPrikaz turns into an empty code.
        lstTipKomint.SelectedIndex = 0

    End Sub
    Private Sub PopolniListiPodr()
        Dim lista As New ArrayList

        lstPodr.Font = New Font(TekProm.fontTekNum, 9)

        With lista
            ' Both rows carry the same empty code, so only the row position matters for the
            ' ordering flag.
            .Add(New ArrListBox(resTek.GetStrRob("m-datdok"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("m-brdok"), ""))
        End With

        With lstPodr
            .DataSource = lista
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With

    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        Dim sDatOd As String
        Dim sDatDo As String
        Dim sDatNalOd As String
        Dim sDatNalDo As String

        Dim sOrgEd, sNazOrgEd As String
        Dim bRezTip As DaNe = DaNe.Ne
        Dim sTipKomint As String
        Dim sSaka As String
        Dim sKade As String
        Dim sPodred As String
        Dim sSoStavki As DaNe
        Dim vlIz As VlezIzlez
        Dim sObj As String = ""

        ' Defaults: no item detail, date basis "D" (changed to "V" by chDatVnes), ordering "D",
        ' and an empty object code.
        sSoStavki = DaNe.Ne

        sSaka = "D"
        sPodred = "D"
        If lstObj.SelektiranaSifra <> "" AndAlso lstObj.SelektiranaSifra <> "0" Then sObj = lstObj.SelektiranaSifra

        ' Only "V" or "I" sets a direction. Any other text leaves vlIz at its default enum value.
        If txtVlIz.Text = "V" Then vlIz = VlezIzlez.Vlez Else If txtVlIz.Text = "I" Then vlIz = VlezIzlez.Izlez

        ' When an all-dates box is checked, its pair of strings stays Nothing and is passed that
        ' way. Otherwise the control values are converted to strings.
        If chSite.CheckState = CheckState.Unchecked Then sDatOd = txtOd.Value : sDatDo = txtDo.Value
        If chSite1.CheckState = CheckState.Unchecked Then sDatNalOd = txtDatNalOd.Value : sDatNalDo = txtDatNalDo.Value

        If chDatVnes.Checked = True Then sSaka = "V"
        ' Selects the row currently shown at the top of the list, then derives the code from that
        ' same position. Example: with the third row on top (index 2) the code becomes "2" by
        ' implicit Integer-to-String conversion, and the last row (index 4) gives "9".
        Dim pin As Integer = ((lstTipKomint.TopIndex)) : lstTipKomint.SetSelected(pin, True)
        If lstTipKomint.TopIndex = 0 Then
            sTipKomint = ""
        ElseIf lstTipKomint.TopIndex = 4 Then
            sTipKomint = "9"
        Else
            sTipKomint = lstTipKomint.TopIndex
        End If

        ' A single unit wins over a group. For a group, BazaGrOrg is loaded, and DajNizaOrgEd
        ' supplies the unit list in sKade only if that load succeeds. sNazOrgEd becomes the group
        ' code followed by the group name. If both fields are empty, sOrgEd, sNazOrgEd and sKade
        ' all stay Nothing.
        If txtOrgEd.Text.Trim <> "" Then
            sOrgEd = txtOrgEd.Text.Trim
            sNazOrgEd = ""
            sKade = ""
        ElseIf txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then
            Dim bgo As New BazaGrOrg

            With bgo
                If .Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki) = True Then

                    sKade = .DajNizaOrgEd

                End If
            End With

            sOrgEd = ""
            sNazOrgEd = txtGOrgEd.Text & " " & bgo.ImeGrOrg
        End If

        ' Can only be checked while visible, because txtVlIz_Validated unchecks it whenever it
        ' hides it.
        If chRabat.CheckState = CheckState.Checked Then bRezTip = DaNe.Da

        If chStavki.Checked = True Then sSoStavki = DaNe.Da
        ' Nisto from the subreport-only box overrides Da because it is tested second. The
        ' CheckedChanged handlers normally leave only one of the two boxes checked anyway.
        If chSamoSubRep.Checked = True Then sSoStavki = DaNe.Nisto

        If lstPodr.TopIndex = 1 Then sPodred = "B"

        ' Every filter ends up in this single call, so the argument order must match
        ' DetalenMatDok's parameter list. The secondary unit and group, account and division are
        ' passed as raw text.
        IzvMater.DetalenMatDok(KadeIzv, txtTipNal.Text, txtTipDok.Text, sOrgEd, txtPrOrgEd.Text, txtBrNalOd.Text, txtBrNalDo.Text,
                               txtBrDokOd.Text, txtBrDokDo.Text, sDatOd, sDatDo, sDatNalOd, sDatNalDo, txtKomint.Text, vlIz, sTipKomint,
                               sKade, sNazOrgEd, bRezTip, sSoStavki, sObj, sSaka, sPodred, txtPrGOrgEd.Text, txtKto.Text, txtDivizija.Text)


    End Sub

    ''' <summary>
    ''' Handles both ends of the range.
    ''' </summary>
    Private Sub txtOd_ValueChanged(sender As Object, e As EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.Checked = False
    End Sub

    Private Sub txtDatNalOd_ValueChanged(sender As Object, e As EventArgs) Handles txtDatNalOd.ValueChanged, txtDatNalDo.ValueChanged
        chSite1.Checked = False
    End Sub

    ''' <summary>
    ''' Each of these four handlers clears its partner field, so a unit and a unit group are never
    ''' both set by the user.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
        End If

    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
        End If

    End Sub

    Private Sub txtPrGOrgEd_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtPrGOrgEd.Validated
        If txtPrGOrgEd.Text.Trim <> "" Then
            txtPrOrgEd.Text = ""
        End If
    End Sub

    Private Sub txtPrOrgEd_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtPrOrgEd.Validated
        If txtPrOrgEd.Text.Trim <> "" Then
            txtPrGOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' chRabat is offered only for "I". Leaving that mode unchecks it first, so a hidden box can
    ''' never send the rebate flag.
    ''' </summary>
    Private Sub txtVlIz_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtVlIz.Validated
        If txtVlIz.Text.Trim = "I" Then
            chRabat.Visible = True
        Else
            chRabat.CheckState = CheckState.Unchecked
            chRabat.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' When the document type loads, its Vl_Izl value is copied only if it is exactly "V" or "I";
    ''' any other value gives "I". An unknown type leaves txtVlIz unchanged. txtVlIz_Validated is
    ''' then called directly, because assigning Text in code does not raise Validated and chRabat
    ''' must follow the new value.
    ''' </summary>
    Private Sub txtTipDok_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtTipDok.Validated
        Dim btd As New BazaTipDok

        If btd.Podigni(txtTipDok.Text, PodigniOpcii.Postoecki) Then
            If btd.Vl_Izl = "V" Or btd.Vl_Izl = "I" Then
                txtVlIz.Text = btd.Vl_Izl.Trim
            Else
                txtVlIz.Text = "I"
            End If
            txtVlIz_Validated(txtVlIz, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>
    ''' Holds the last client code for which lstObj was filled, so txtKomint_Validated can skip
    ''' reloading when the code has not changed. Example: validating "123" twice fills the list
    ''' once, and clearing the field empties the list and resets this to "".
    ''' </summary>
    Private bBeseKom As String
    Private Sub txtKomint_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtKomint.Validated
        Dim sTrKomint As String = txtKomint.Text.Trim()

        If bBeseKom <> sTrKomint Then

            lstObj.BrisiCelaLista()

            If sTrKomint <> "" Then
                UnvKomObj.KomObjZemi(sTrKomint, lstObj)

                bBeseKom = txtKomint.Text.Trim()
            Else
                bBeseKom = ""
            End If

        End If

    End Sub

    Private Sub chSamoSubRep_CheckedChanged(sender As Object, e As EventArgs) Handles chSamoSubRep.CheckedChanged
        If chSamoSubRep.Checked = True Then
            chStavki.Checked = False
        End If
    End Sub

    Private Sub chStavki_CheckedChanged(sender As Object, e As EventArgs) Handles chStavki.CheckedChanged
        If chStavki.Checked = True Then
            chSamoSubRep.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Eleven menu keys for the left side, with index 0 left empty.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim niza(10) As String
        niza(0) = ""
        niza(1) = "a-pregorg"
        niza(2) = "a-pregart"
        niza(3) = "a-kartart"
        niza(4) = "a-pregtipdok"
        niza(5) = "a-analmatdok"
        niza(6) = "a-ispfakt"
        niza(7) = "a-kalk"
        niza(8) = "h-F8p"
        niza(9) = "h-F11"
        niza(10) = "h-F12"

        Return niza
    End Function

End Class
