''' <summary>
''' Builds a parameter form, lays out its fields in NacrtajEkran, fills lists and defaults in
''' DrugoLoad, and in IzvrsiPrikaz turns the chosen controls into DaNe flags and strings that all go
''' to IzvNal.BrutoBilans. BaziParal and FirmiParal are filled by UnvFunkcii.DajFirParal and feed
''' the parallel list. The event handlers keep pairs of choices exclusive: org unit against org
''' group, a division code against chBezDiv, and chStranski against both chPoDivizii and chKratok.
''' </summary>
Public Class PodgBrutoBilans

    ''' <summary>
    ''' Filled together by DajFirParal; element i here is the value and FirmiParal(i) the displayed
    ''' text of one list row.
    ''' </summary>
    Private BaziParal() As String
    Private FirmiParal() As String
    ''' <summary>
    ''' Passed as both of the last two outputs of DajFirParal; nothing here reads it.
    ''' </summary>
    Private Prazno() As String

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Function ImeIzvestaj() As String
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-brutobilans", 550, tekProm.fontTekNum, 9, 880)
        SetirajParamForma(tekProm.TipoviMaski.Sredna)

        ' Left panel: classes, account prefix, date range, org unit and org group, then the radio
        ' group and the check box group.
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.1)
        DodPoleMe("m-klas", 18, lblKlasi, lstKlasi)
        NadoluTekMe(2.0)
        DodPoleMe("p-pocnuva_so", 8, lblSifKtoDel, txtSifKtoDel)
        DodPoleMe("m-datnal", 8, lblDatNalOd, txtDatNalOd)
        ' The to-date sits to the right of the from-date and shares its label.
        DodPoleMeDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        ZavrsiNovBezGroup()

        NovGroupRadio(grboxOpt, pnlLev, "p-prik")
        DodPoleRadio("meni-brutobilans", optBB)
        DodPoleRadio("p-zakl_list", optZakl)
        DodPoleRadio("p-samo_klasi", optSamoKlasi)
        DodPoleRadio("p-po_grupi", optPoGrupi)
        optBB.Checked = True
        ZavrsiGroupRadio(190)
        ' chPoDivizii is added only when DivizSpec is "D" or "T", and chDonos only when DaliAvic
        ' is "D".
        NovGroupCheckBox(grboxCh, pnlLev, "prazen")
        DodPoleCheckBox("p-po_orged", chPoOrgEd)
        DodPoleCheckBox("p-skraten", chKratok)
        If tekParam.DivizSpec = "D" OrElse tekParam.DivizSpec = "T" Then DodPoleCheckBox(AltIm.NajdiOpcImeMaska("p-podiv"), chPoDivizii)
        If tekParam.DaliAvic = "D" Then DodPoleCheckBox("p-donos", chDonos)
        ZavrsiGroupRadio(190)

        ' Right panel: chStranski and rate, accounts, division, chBezDiv, the parallel list, then
        ' cost lists that depend on parameters.
        NovContainer(pnlDesen)
        NovBezGroup()
        NadoluTekMe(0.01)
        DodPoleMe("prazen", 15, lblStranski, chStranski)
        DodPoleMe("m-kurs", 6, lblKurs, txtKurs)

        DodPoleOpisMe("m-sint", 4, lblSKto, txtSKto, lblSImeKto, 10)
        DodPoleMe("m-granal", 3, lblGKto, txtGKto)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)
        DodPoleMe("prazen", 15, lblBezDiv, chBezDiv)
        DodPoleMe("p-par_baza", 15, lblFirParal, lstFirParal)

        If tekParam.DivizSpec = "T" OrElse tekParam.AnalMestoTros = "D" Then
            NadoluTekMe(2.2)
            DodPoleMe(AltIm.NajdiOpcImeMaska("m-imetrosm"), 14, lblMstTros, lstMstTros)
        End If
        If tekParam.DivizSpec = "T" Then
            NadoluTekMe(2.0)
            DodPoleMe(AltIm.NajdiOpcImeMaska("m-imetrosv"), 14, lblVidTros, lstVidTros)
            NadoluTekMe(2.0)
            DodPoleMe(AltIm.NajdiOpcImeMaska("drugtros"), 14, lbl4VidTros, lst4VidTros)
        End If

        ZavrsiNovBezGroup()
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        ActiveControl = lstKlasi
        txtDatNalOd.Value = DatVre.PrvDatumGod(Now)
        lstKlasi.Height = 100
        lstKlasi.PopolniLista("Klas")
        txtGKto.MaxLength = 2
        chBezDiv.Text = resTek.GetStrRob("p-bez_divizija")
        Dim OrgEd As String
        ' A non-empty group from the user's privilege locks the org fields: the unit is emptied,
        ' the group is forced to that value, and both become read-only, so the report is limited
        ' to that group.
        OrgEd = TekKorisnik.ProvPrivKonceptTuga(WTrgP.Korisnik.PrivKoncept.GrOrgIzv).Trim
        If OrgEd <> "" Then
            txtOrgEd.Text = ""
            txtOrgEd.ReadOnly = True
            txtGOrgEd.Text = OrgEd
            txtGOrgEd.ReadOnly = True
        End If

        ' The parallel list stays hidden unless DajFirParal returns bases.
        lblFirParal.Visible = False
        lstFirParal.Visible = False

        UnvFunkcii.DajFirParal(BaziParal, FirmiParal, Prazno, Prazno)
        If Not BaziParal Is Nothing Then
            lblFirParal.Visible = True
            lstFirParal.Visible = True
            lstFirParal.Height = 120
            Dim Lista As New ArrayList
            Dim i As Integer
            lstFirParal.Font = New System.Drawing.Font(tekProm.fontTekNum, 9)
            ' UBound of BaziParal sets the loop, so FirmiParal must have at least as many
            ' elements.
            For i = 0 To UBound(BaziParal)
                Lista.Add(New ArrListBox(FirmiParal(i), BaziParal(i)))
            Next
            With lstFirParal
                .DataSource = Lista
                .DisplayMember = "getIme"
                .ValueMember = "getKod"
            End With
        End If
        ' Places the check box group 10 pixels to the right of the radio group, aligned with its
        ' top.
        grboxCh.Top = grboxOpt.Top
        grboxCh.Left = grboxOpt.Left + grboxOpt.Width + 10
        ' The three cost lists start hidden and appear only when chPoDivizii is checked.
        lblMstTros.Visible = False
        lstMstTros.Visible = False
        lblVidTros.Visible = False
        lstVidTros.Visible = False
        lbl4VidTros.Visible = False
        lst4VidTros.Visible = False
        lstMstTros.PopolniLista("TrosokMesto")
        lstVidTros.PopolniLista("TrosokVid")
        lst4VidTros.PopolniLista("Trosok4Tip")
        lstMstTros.Height = 100
        lstMstTros.Width = 200
        lstVidTros.Height = 100
        lstVidTros.Width = 200
        lst4VidTros.Height = 100
        lst4VidTros.Width = 200
        chStranski.Text = resTek.GetStrRob("str-bbilans")
    End Sub

    Protected Overrides Sub NaknPoPotv()
        ActiveControl = lstKlasi
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        TocnaVisina = ZgolemenaVisina(2.5)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()

        ' Compared with each control's Checked value to set the DaNe flags.
        Const ac = True
        Dim aSamoKlasi As DaNe
        Dim p As String
        Dim pdo As String
        Dim klasi As String = lstKlasi.DajCekirani()
        Dim aPoGrupi As DaNe
        Dim aKratok As DaNe = DaNe.Ne
        Dim aZakl As DaNe = DaNe.Ne
        Dim aPoOrgEd As DaNe = DaNe.Ne
        Dim aKratokKonto As DaNe
        Dim aBezDiv As DaNe = DaNe.Ne
        Dim fPar As String
        Dim mtros As String
        Dim vtros As String
        Dim vtros4 As String
        Dim aStrana As DaNe
        Dim SpT As SrvTxt.SpecStaviVoTxt
        ' Checked codes arrive quoted and the quotes are stripped. A non-empty result gets a
        ' trailing comma, so "01,02" is passed on as "01,02,".
        fPar = Konv.ObjVoStr(Replace(lstFirParal.DajCekiraniSoNavodnici, "'", ""))
        aKratokKonto = DaNe.Ne
        mtros = lstMstTros.DajCekiraniPoNovo
        vtros = lstVidTros.DajCekiraniPoNovo
        vtros4 = lst4VidTros.DajCekiraniPoNovo
        aStrana = DaNe.Ne
        If fPar.Trim <> "" Then fPar = fPar & ","
        If chPoDivizii.Checked = ac Then aKratokKonto = DaNe.Da
        If chStranski.Checked = ac Then aStrana = DaNe.Da
        ' The range must lie in one year. Otherwise a message is shown and no report runs.
        If Not UnvFunkcii.DaliIstaGodina(txtDatNalOd.Value, txtDatNalDo.Value) Then
            Msg.Por("IstaGodina")
            Exit Sub
        End If
        If optZakl.Checked = ac Then aZakl = DaNe.Da

        ' The four radios exclude each other, so optBB leaves both aSamoKlasi and aPoGrupi as Ne.
        ' aZakl is also set only by its own radio.
        If optSamoKlasi.Checked = ac Then
            aSamoKlasi = DaNe.Da
        Else
            aSamoKlasi = DaNe.Ne
        End If
        If optPoGrupi.Checked = ac Then
            apogrupi = DaNe.Da
        Else
            apogrupi = DaNe.Ne
        End If
        If chPoOrgEd.Checked = ac Then aPoOrgEd = DaNe.Da
        If chKratok.Checked = ac Then aKratok = DaNe.Da
        If chBezDiv.Checked = ac Then aBezDiv = DaNe.Da
        p = Convert.ToString(txtDatNalOd.Value)
        pdo = Convert.ToString(txtDatNalDo.Value)
        SpT = Nothing

        ' AndAlso means Msg.Norrelor is called only when KadeIzv is "T". SpT gets
        ' SrvTxt.BBilSkraten only if that call returns True; otherwise it stays Nothing.
        If KadeIzv = "T" AndAlso Msg.Norrelor("skraten-bbil", DaNe.Da) Then SpT = New SrvTxt.SpecStaviVoTxt(AddressOf SrvTxt.BBilSkraten)

        ' The rate text is converted by Konv.ObjVoDec. chDonos.Checked goes as a Boolean, unlike
        ' the DaNe flags.
        IzvNal.BrutoBilans(KadeIzv, SpT,
            klasi, p, pdo, txtOrgEd.Text.Trim,
            aSamoKlasi, aZakl, aPoOrgEd, apogrupi, aKratok, txtGOrgEd.Text,
            txtSKto.Text,
            txtGKto.Text, txtDivizija.Text, aBezDiv, fPar.Trim, aKratokKonto, txtSifKtoDel.Text.Trim, mtros, vtros, vtros4,
            aStrana, Konv.ObjVoDec(txtKurs.Text), chDonos.Checked)

    End Sub

    ''' <summary>
    ''' Org unit and org group exclude each other: filling one clears the other.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then txtGOrgEd.Text = ""
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then txtOrgEd.Text = ""
    End Sub

    ''' <summary>
    ''' Each radio change refreshes the title through PrikaziCistoNaslov.
    ''' </summary>
    Private Sub optZakl_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optZakl.CheckedChanged
        PrikaziCistoNaslov()
    End Sub

    Private Sub optBB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optBB.CheckedChanged
        PrikaziCistoNaslov()
    End Sub

    Private Sub optSamoKlasi_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optSamoKlasi.CheckedChanged
        PrikaziCistoNaslov()
    End Sub

    Private Sub optPoGrupi_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPoGrupi.CheckedChanged
        PrikaziCistoNaslov()
    End Sub

    ''' <summary>
    ''' Checking chBezDiv clears the division code and its name. txtDivizija_Validated undoes the
    ''' check when a code is typed.
    ''' </summary>
    Private Sub chBezDiv_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chBezDiv.CheckedChanged
        If chBezDiv.Checked = True Then
            txtDivizija.Text = ""
            lblImeDivizija.Text = ""
        End If
    End Sub

    Private Sub txtDivizija_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDivizija.Validated
        If txtDivizija.Text <> "" Then chBezDiv.Checked = False
    End Sub

    ''' <summary>
    ''' Unchecking clears the selections of the three cost lists so hidden choices are not sent to
    ''' the report. Checking also unchecks and hides chStranski, which in turn makes its own handler
    ''' show chPoDivizii and chKratok again.
    ''' </summary>
    Private Sub chPoDivizii_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPoDivizii.CheckedChanged
        lblMstTros.Visible = chPoDivizii.Checked
        lstMstTros.Visible = chPoDivizii.Checked
        lblVidTros.Visible = chPoDivizii.Checked
        lstVidTros.Visible = chPoDivizii.Checked
        lbl4VidTros.Visible = chPoDivizii.Checked
        lst4VidTros.Visible = chPoDivizii.Checked
        If chPoDivizii.Checked = False Then
            lstMstTros.Decekiraj()
            lstVidTros.Decekiraj()
            lst4VidTros.Decekiraj()
            chStranski.Visible = True
        Else
            chStranski.Checked = False
            chStranski.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' The to-date is recomputed by DatVre.DatumDoIntelGLK from both the new from-date and the
    ''' current to-date.
    ''' </summary>
    Private Sub txtDatNalOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalOd.Validated
        txtDatNalDo.Value = DatVre.DatumDoIntelGLK(txtDatNalOd.Value, txtDatNalDo.Value)
    End Sub

    ''' <summary>
    ''' Checking chStranski unchecks and hides chPoDivizii and chKratok. Unchecking chPoDivizii this
    ''' way fires its handler, which sets chStranski visible again.
    ''' </summary>
    Private Sub chStranski_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chStranski.CheckedChanged
        If chStranski.Checked = False Then
            chPoDivizii.Visible = True
            chKratok.Visible = True
        Else
            chPoDivizii.Checked = False
            chPoDivizii.Visible = False
            chKratok.Checked = False
            chKratok.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Mirrors chStranski_CheckedChanged: chKratok and chStranski cannot both be checked.
    ''' </summary>
    Private Sub chKratok_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chKratok.CheckedChanged
        If chKratok.Checked = False Then
            chStranski.Visible = True
        Else
            chStranski.Checked = False
            chStranski.Visible = False
        End If
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        DefMeniLevo = New String() {"a-gknal", "", "a-preglnalog", "a-kartanal", "a-kartsint", "a-pregl_nalozi", "a-brutobilans", "", "a-pregtipnal", "a-ktoan", "h-F8p", "h-F12"}
    End Function

End Class
