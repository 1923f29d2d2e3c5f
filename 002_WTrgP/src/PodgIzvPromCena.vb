' Defines a report-parameter form built on PodgOpst. The constructor creates the controls,
' NacrtajEkran lays them out in a left and a right panel, and DrugoLoad sets defaults and fills
' the lists. IzvrsiPrikaz then turns the control states into filter values and passes them to
' IzvMater. The KojIzv property switches the form into a "NEAZUR" mode that drops most right-panel
' fields and calls PreglNeazurNivelacii instead of IzvRazlCeni, so it has to be set before the
' base class runs the layout and load overrides. The Validated and CheckedChanged handlers keep
' the org-unit and group fields exclusive and show or hide the fields that depend on them.
Option Strict Off
Option Explicit On

Public Class PodgIzvPromCena
    Inherits WTrgP.PodgOpst

#Region "Windows Form Designer generated code"

    ''' <summary>
    ''' Builds every control before InitializeComponent. Each TugaSifra receives a key string, a
    ''' length and the name label created just before it, so that label must already exist when the
    ''' field is constructed.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)

        MyBase.New("", AktMoznost)

        ' The error provider is created first because txtOrgEd and txtSifNal receive it in their
        ' constructors. Its ContainerControl is only set later, in NacrtajEkran.
        GreskaProv = New System.Windows.Forms.ErrorProvider
        lblOrgEd = New System.Windows.Forms.Label
        lblImeOrgEd = New System.Windows.Forms.Label
        txtOrgEd = New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)

        lblGOrgEd = New System.Windows.Forms.Label
        lblGImeOrgEd = New System.Windows.Forms.Label
        ' The group field uses a different TugaSifra overload, with True and Nothing in place of
        ' the error provider.
        txtGOrgEd = New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)

        opt902 = New OpstCheckBox
        opt903 = New OpstCheckBox
        opt904 = New OpstCheckBox
        lblOd = New System.Windows.Forms.Label
        lblDo = New System.Windows.Forms.Label
        lblCh = New System.Windows.Forms.Label
        txtOd = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        txtDo = New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
        chSite = New OpstCheckBox
        lblArt = New System.Windows.Forms.Label
        lblImeArt = New System.Windows.Forms.Label
        txtArtOd = New TugaSifra("KatArt", 6, lblImeArt, Nothing)

        lblArtDo = New System.Windows.Forms.Label
        lblImeArtDo = New System.Windows.Forms.Label
        txtArtDo = New TugaSifra("KatArt", 6, lblImeArtDo, Nothing)

        lblKom = New System.Windows.Forms.Label
        lblImeKom = New System.Windows.Forms.Label
        txtKom = New TugaSifra("Komint", 6, lblImeKom, Nothing)

        lblGr = New System.Windows.Forms.Label
        lblImeGr = New System.Windows.Forms.Label
        txtGr = New TugaSifra("Grupi", 3, lblImeGr, Nothing)

        lblPodg = New System.Windows.Forms.Label
        lblImePodg = New System.Windows.Forms.Label
        txtPodg = New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)

        lblLok = New System.Windows.Forms.Label
        txtLok = New OpstTextBox()

        lblPodr = New System.Windows.Forms.Label
        lstPodr = New OpstListBox
        lblSamoNaZal = New System.Windows.Forms.Label
        chSamoNaZal = New OpstCheckBox
        lblZgol = New System.Windows.Forms.Label
        lblNamal = New System.Windows.Forms.Label
        lblSoDanok = New System.Windows.Forms.Label
        lblStavki = New System.Windows.Forms.Label
        chZgol = New OpstCheckBox
        chNamal = New OpstCheckBox
        chSoDanok = New OpstCheckBox
        chStavki = New OpstCheckBox
        lblStrana = New System.Windows.Forms.Label
        chStrana = New OpstCheckBox
        lblPretar = New System.Windows.Forms.Label
        chPretar = New OpstCheckBox
        optSite = New OpstRadioButton
        optNeNula = New OpstRadioButton
        optPoz = New OpstRadioButton
        optNeg = New OpstRadioButton
        optNula = New OpstRadioButton
        grboxKojaKolic = New System.Windows.Forms.GroupBox

        lblPrikKup = New System.Windows.Forms.Label
        chPrikKup = New OpstCheckBox
        lblOper = New System.Windows.Forms.Label
        lstOper = New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SamoIme, False, 3)
        lblOrig_Dok = New System.Windows.Forms.Label
        txtOrig_Dok = New OpstTextBox
        lblOrig_Broj = New System.Windows.Forms.Label
        txtOrig_Broj = New OpstTextBox
        lblBrRazl = New System.Windows.Forms.Label
        txtBrRazl = New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
        grboxKoiArt = New System.Windows.Forms.GroupBox

        lblBrNal = New System.Windows.Forms.Label
        lblImeNal = New System.Windows.Forms.Label
        lblSifNal = New System.Windows.Forms.Label
        txtBrNal = New NumTextBox(True)
        txtSifNal = New TugaSifra("TipNal", 3, lblImeNal, GreskaProv)

        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Defaults to an empty string, so the form runs in the ordinary mode unless KojIzv is
    ''' assigned.
    ''' </summary>
    Dim sKojIzv As String = ""

    ''' <summary>
    ''' Returns a title only in NEAZUR mode. Any other mode yields an empty string.
    ''' </summary>
    Protected Overrides Function ImeIzvestaj() As String
        If sKojIzv = "NEAZUR" Then
            Return "PREGLED NA NEA@URIRANI RAZLIKI VO CENI"
        Else
            Return ""
        End If
    End Function

    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-zal_po_oe", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01F)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        ' The field is added only when Drzava is "BH". IzvrsiPrikaz reads txtBrRazl under the same
        ' test, so in every other case sBrRazl stays "".
        If TekParam.Drzava = "BH" Then
            DodPoleMe("broj-razl", 6, lblBrRazl, txtBrRazl)
        End If
        ' chStrana gets a row only outside NEAZUR mode. DrugoLoad hides it, and
        ' txtGOrgEd_Validated shows it again once a group is entered.
        If Not sKojIzv = "NEAZUR" Then
            DodPoleMe("prazen", 18, lblStrana, chStrana)
            NadoluTekMe(1)
        End If
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 15, lblCh, chSite)
        If sKojIzv = "NEAZUR" Then
            DodPoleMe("prazen", 20, lblSoDanok, chSoDanok)
        Else
            DodPoleMe("prazen", 12, lblStavki, chStavki)
        End If
        ZavrsiNovBezGroup()
        NovGroupCheckBox(grboxKoiArt, pnlLev, "p-sif_prom")
        DodPoleCheckBox("p-902", opt902)
        DodPoleCheckBox("p-903", opt903)
        DodPoleCheckBox("p-904", opt904)
        ' 902 is pre-checked, and 903 and 904 are also pre-checked when DM5 is "D". IzvrsiPrikaz
        ' refuses to run if all three end up unchecked.
        opt902.CheckState = 1
        If TekParam.DM5 = "D" Then
            opt903.CheckState = 1
            opt904.CheckState = 1
        End If
        ZavrsiGroupCheckBox(190)
        ' The operator combo and the sort list exist only outside NEAZUR mode, and IzvrsiPrikaz
        ' reads lstPodr only in that mode as well.
        If Not sKojIzv = "NEAZUR" Then
            NovBezGroup()
            DodPoleMe("p-operator", 12, lblOper, lstOper)
            DodPoleMe("p-podr", 16, lblPodr, lstPodr)
            ZavrsiNovBezGroup()
        End If
        NovContainer(pnlDesen)
        If Not sKojIzv = "NEAZUR" Then
            NovBezGroup()
            NadoluTekMe(0.01F)
            DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 15)
            DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15)
            DodPoleOpisMe("komint", 6, lblKom, txtKom, lblImeKom, 10)
            DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
            ' This label key comes from AltIm.NajdiOpcImeMaska rather than a fixed resource key.
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
            DodPoleMe("Lokacija", 10, lblLok, txtLok)
            DodPoleMe("m-orig_dok", 10, lblOrig_Dok, txtOrig_Dok)
            DodPoleMe("m-orig_broj", 10, lblOrig_Broj, txtOrig_Broj)
            DodPoleOpisMe("m-SifNal", 5, lblSifNal, txtSifNal, lblImeNal, 10)
            DodPoleMe("m-brnal", 5, lblBrNal, txtBrNal)
            DodPoleMe("prazen", 10, lblZgol, chZgol)
            DodPoleMe("prazen", 10, lblNamal, chNamal)
            DodPoleMe("prazen", 20, lblSoDanok, chSoDanok)
            DodPoleMe("prazen", 20, lblPrikKup, chPrikKup)
            ' chPretar sits on the row that uses lblSamoNaZal as its label. Its CheckedChanged
            ' handler hides other fields.
            DodPoleMe("prazen", 18, lblSamoNaZal, chPretar)
            ZavrsiNovBezGroup()
            ' The quantity radio group. DrugoLoad selects optNeNula by default.
            NovGroupRadio(grboxKojaKolic, pnlDesen, "p-prik_kolic")
            DodPoleRadio("m-za_site", optSite)
            DodPoleRadio("p-kol_razlnula", optNeNula)
            DodPoleRadio("p-kol_ednnula", optNula)
            DodPoleRadio("p-kol_pognula", optPoz)
            DodPoleRadio("p-kol_pomnula", optNeg)
            ZavrsiGroupRadio(210)
        End If
        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        chNamal.Text = resTek.GetStrRob("p-namal")
        chZgol.Text = resTek.GetStrRob("p-zgol")
        chSoDanok.Text = resTek.GetStrRob("mp-So_danok")
        chNamal.CheckState = 1
        chZgol.CheckState = 1
        chSoDanok.CheckState = 1
        chSite.Text = resTek.GetStrRob("p-check")
        ' The start date comes from DatVre.PrvDatumGod applied to the current time. The end date
        ' keeps whatever value it had at construction.
        txtOd.Value = DatVre.PrvDatumGod(Now)
        ' Only the first match in this order applies. A forced org unit fills the field and locks
        ' both org fields. Otherwise the default org is used, then the default group, and
        ' otherwise "1". Only one of the two fields is ever prefilled, which matches the
        ' exclusivity kept by the Validated handlers.
        If Zemi.OgraniciSamoNaOrgedIzv <> "" Then
            txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedIzv
            txtOrgEd.ReadOnly = True
            txtGOrgEd.ReadOnly = True
        ElseIf TekParam.DefOrg <> "" Then
            txtOrgEd.Text = TekParam.DefOrg
        ElseIf TekParam.DefGrOrg <> "" Then
            txtGOrgEd.Text = TekParam.DefGrOrg
        Else
            txtOrgEd.Text = "1"
        End If
        chStavki.CheckState = 1
        chStavki.Text = resTek.GetStrRob("p-stavki")
        chSamoNaZal.Text = resTek.GetStrRob("p-kolic_razl_odnula")
        With lstPodr
            .Height = .Height + 5
        End With
        ' Must run before any report: IzvrsiPrikaz maps list positions of lstPodr to sort orders.
        PopolniListi()
        chStrana.Text = resTek.GetStrRob("p-strana")
        ' Hidden until a group is validated, because splitting by pages only applies to a group's
        ' org units.
        chStrana.Visible = False
        optNeNula.Checked = True
        With chPretar
            .Width = .Width + 25
        End With
        chPrikKup.Text = resTek.GetStrRob("p-prik_komint")
        chPretar.Text = resTek.GetStrRob("p-izv_pretar")
        ' Filled here only outside NEAZUR mode. lstOper_Enter refills it whenever the combo gains
        ' focus, so it follows later date changes.
        If sKojIzv <> "NEAZUR" Then
            NapolniOper()
        End If
        ' The document-number fields stay hidden until txtOrig_Dok receives text (see
        ' txtOrig_Dok_Validated).
        lblSifNal.Visible = False
        txtSifNal.Visible = False
        lblImeNal.Visible = False
        lblBrNal.Visible = False
        txtBrNal.Visible = False
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    ''' <summary>
    ''' Adds seven entries, all with empty codes, so only the position identifies the chosen sort.
    ''' IzvrsiPrikaz maps positions 0 to 6 onto Podreduvanje. For example, position 4 ("datum +
    ''' p-sif_prom") becomes PoDatNal.
    ''' </summary>
    Private Sub PopolniListi()
        Dim pom As System.Collections.ArrayList = New System.Collections.ArrayList
        lstPodr.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)
        With pom
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-azbucen"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("datum"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("p-sif_prom"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("datum") & " + " & resTek.GetStrRob("p-sif_prom"), ""))

            .Add(New ArrListBox(resTek.GetStrRob("fakt-br-stavk"), ""))
            .Add(New ArrListBox(resTek.GetStrRob("fakt-br-bez-stavk"), ""))
        End With
        With lstPodr
            .DataSource = pom
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()
        ' Comparing each Checked value with bIzvrsi (True) is the same as testing Checked
        ' directly.
        Dim bIzvrsi As Boolean = True 'Do izmena
        Dim sNaOd As String, sNaDo As String, sNaOrgEd() As String, i As Integer, nit As Integer
        Dim sNaOrgEd2 As String
        Dim sNaGrOrgEd2 As String '19.9.07
        Dim sNaOrgEd1 As String
        Dim sVnSifRazl As String
        Dim sBrRazl As String = ""
        Dim izv As String = ""
        Dim DaliSoDanok As DaNe = DaNe.Da

        Dim podr As Podreduvanje = Podreduvanje.PoSifra
        Dim DaliNaslovOrgEd As DaNe = DaNe.Ne
        Dim DaliTipIzv As DaNe = DaNe.Ne
        ' Stays Site when optSite is selected, because none of the branches below assigns it.
        Dim Koja As KojaZaliha = KojaZaliha.Site
        Dim DaliStavki As DaNe
        Dim DaliPretar As DaNe = DaNe.Ne
        Dim DaliKP As DaNe = DaNe.Ne
        If chPretar.Checked = bIzvrsi Then DaliPretar = DaNe.Da
        If optNeNula.Checked = bIzvrsi Then
            Koja = KojaZaliha.NeNula
        ElseIf optPoz.Checked = bIzvrsi Then
            Koja = KojaZaliha.Pozitivni
        ElseIf optNula.Checked = bIzvrsi Then
            Koja = KojaZaliha.Nula
        ElseIf optNeg.Checked = bIzvrsi Then
            Koja = KojaZaliha.Negativni
        End If
        If chZgol.CheckState = 0 And chNamal.CheckState = 0 Then Msg.Por("OdbZgNam") : Exit Sub
        If opt902.CheckState = 0 And opt903.CheckState = 0 And opt904.CheckState = 0 Then Msg.Por("VnSifRazl") : Exit Sub

        ' The date range is taken only when chSite is unchecked. Otherwise sNaOd and sNaDo are
        ' passed on without being assigned.
        If Not chSite.Checked Then
            sNaDo = Convert.ToString(txtDo.Value)
            sNaOd = Convert.ToString(txtOd.Value)
        End If
        If opt902.Checked = bIzvrsi Then sVnSifRazl = "'" & opt902.Text.Trim & "',"
        If opt903.Checked = bIzvrsi Then sVnSifRazl = sVnSifRazl & "'" & opt903.Text.Trim & "',"
        If opt904.Checked = bIzvrsi Then sVnSifRazl = sVnSifRazl & "'" & opt904.Text.Trim & "',"
        sVnSifRazl = sVnSifRazl.Remove(Len(sVnSifRazl) - 1, 1)
        If chSoDanok.CheckState = 1 Then
            DaliSoDanok = DaNe.Da
        Else
            DaliSoDanok = DaNe.Ne
        End If

        Dim ZgNam As ZgolemNamal
        If chZgol.CheckState = 1 And chNamal.CheckState = 1 Then
            ZgNam = ZgolemNamal.ZgolNamal
        ElseIf chZgol.CheckState = 1 And chNamal.CheckState = 0 Then
            ZgNam = ZgolemNamal.Zgolemuvanje
        ElseIf chZgol.CheckState = 0 And chNamal.CheckState = 1 Then
            ZgNam = ZgolemNamal.Namaluvanje
        End If
        ' PoSifra is kept when list position 0 is in effect.
        podr = Podreduvanje.PoSifra
        If chStavki.CheckState = 1 Then
            DaliStavki = DaNe.Da
        Else
            DaliStavki = DaNe.Ne
        End If
        If chPrikKup.Checked = bIzvrsi Then DaliKP = DaNe.Da
        ' Without page splitting, a typed org unit goes to sNaOrgEd1. Otherwise a group's org list
        ' from DajNizaOrgEd goes to sNaOrgEd2, loaded only if Podigni succeeds, and the group code
        ' plus its displayed name go to sNaGrOrgEd2. If both fields are empty, none of the three
        ' is assigned.
        If Not chStrana.Checked Then 'ne e po stranici
            If txtOrgEd.Text.Trim <> "" Then
                sNaOrgEd1 = txtOrgEd.Text.Trim : sNaOrgEd2 = "" : sNaGrOrgEd2 = ""
            Else
                If txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then
                    Dim GrOrgEd As New BazaGrOrg '19.9.07
                    Dim GElem As Greski
                    With GrOrgEd
                        If .Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, GElem) = bIzvrsi Then sNaOrgEd2 = .DajNizaOrgEd
                    End With
                    sNaGrOrgEd2 = txtGOrgEd.Text.Trim & " " & lblGImeOrgEd.Text.Trim
                    sNaOrgEd1 = ""
                End If
            End If
        Else 'e po stranici
            If txtOrgEd.Text <> "" Then
                sNaOrgEd2 = txtOrgEd.Text
            Else
                If txtGOrgEd.Text <> "" Then
                    Dim GrOrgEd As New BazaGrOrg
                    Dim GElem As Greski
                    With GrOrgEd
                        If .Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, GElem) = bIzvrsi Then sNaOrgEd2 = .DajNizaOrgEd
                    End With
                End If
            End If
            sNaOrgEd = Split(sNaOrgEd2, ",")

        End If
        If Not sKojIzv = "NEAZUR" Then
            ' The sort is chosen from TopIndex, the first visible list item, and that item is
            ' marked as selected. Positions 5 and 6 also set DaliTipIzv.
            nit = lstPodr.TopIndex : lstPodr.SetSelected(nit, True)
            If lstPodr.TopIndex = 1 Then
                podr = Podreduvanje.PoIme
            ElseIf lstPodr.TopIndex = 2 Then
                podr = Podreduvanje.PoDatum
            ElseIf lstPodr.TopIndex = 3 Then
                podr = Podreduvanje.PoKonto
            ElseIf lstPodr.TopIndex = 4 Then
                podr = Podreduvanje.PoDatNal
            ElseIf lstPodr.TopIndex = 5 Then
                podr = Podreduvanje.PoBrFra
                DaliTipIzv = DaNe.Da
            ElseIf lstPodr.TopIndex = 6 Then
                podr = Podreduvanje.PoBrFraGrp
                DaliTipIzv = DaNe.Da

            End If
        End If
        If TekParam.Drzava = "BH" Then sBrRazl = txtBrRazl.Text.Trim
        If sKojIzv = "NEAZUR" Then
            ' The NEAZUR path passes the raw text of the org and group fields. It does not use the
            ' org resolution or the sort chosen above.
            IzvMater.PreglNeazurNivelacii(Me.KadeIzv, txtOrgEd.Text, sNaOd, sNaDo, sVnSifRazl, DaliSoDanok, txtGOrgEd.Text)
        Else

            ' The operator passed on is the selected entry's name, trimmed.
            izv = lstOper.SelektiranoIme.Trim
            If Not chStrana.Checked Then
                IzvMater.IzvRazlCeni(Me.KadeIzv, sNaOrgEd1, sNaOd, sNaDo, txtArtOd.Text.Trim, txtArtDo.Text.Trim, txtKom.Text.Trim, podr, txtGr.Text.Trim, txtPodg.Text.Trim, txtLok.Text.Trim, sVnSifRazl, _
                      ZgNam, DaliSoDanok, DaliStavki, sNaOrgEd2, sNaGrOrgEd2, DaliNaslovOrgEd, DaliPretar, Koja, DaliKP, izv, txtOrig_Dok.Text.Trim, txtOrig_Broj.Text.Trim, DaliTipIzv, sBrRazl, txtSifNal.Text, txtBrNal.Text)
            Else
                ' One call per org unit, with empty group arguments. Unlike the single call above,
                ' the article, client, group and subgroup texts are passed here without trimming.
                For i = 0 To UBound(sNaOrgEd)
                    IzvMater.IzvRazlCeni(Me.KadeIzv, sNaOrgEd(i), sNaOd, sNaDo, txtArtOd.Text, txtArtDo.Text, txtKom.Text, podr, txtGr.Text, txtPodg.Text, txtLok.Text.Trim, sVnSifRazl, _
                          ZgNam, DaliSoDanok, DaliStavki, "", "", DaliNaslovOrgEd, DaliPretar, Koja, DaliKP, izv, txtOrig_Dok.Text.Trim, txtOrig_Broj.Text.Trim, DaliTipIzv, sBrRazl, txtSifNal.Text, txtBrNal.Text)
                Next
            End If
        End If
    End Sub


    ''' <summary>
    ''' If the org unit loads, chSoDanok follows its CeniSoDanok flag ("D" checks it). If the lookup
    ''' fails, the box is left as it was. Entering an org unit clears the group field.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        Dim b As New BazaOrgEd
        Dim GElem As Greski
        If b.Podigni(txtOrgEd.Text.Trim, PodigniOpcii.Postoecki, GElem) Then
            If b.CeniSoDanok = "D" Then
                chSoDanok.CheckState = 1
            Else
                chSoDanok.CheckState = 0
            End If
        End If
        If txtOrgEd.Text.Trim <> "" Then txtGOrgEd.Text = ""
    End Sub

    ''' <summary>
    ''' A group clears the org unit and makes page splitting available. Clearing the group also
    ''' unchecks chStrana, so page mode cannot stay on without a group.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
            chStrana.Visible = True
        Else
            chStrana.Checked = False
            chStrana.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Checking chPretar hides the 902-904 group and the original-document fields, then unchecks
    ''' and hides chPrikKup so that DaliKP stays Ne. The 902-904 boxes keep their states and are
    ''' still read by IzvrsiPrikaz.
    ''' </summary>
    Private Sub chPretar_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPretar.CheckedChanged
        Dim bIsclIzmena As Boolean = True
        grboxKoiArt.Visible = Not chPretar.Checked
        lblOrig_Dok.Visible = Not chPretar.Checked
        txtOrig_Dok.Visible = Not chPretar.Checked
        lblOrig_Broj.Visible = Not chPretar.Checked
        txtOrig_Broj.Visible = Not chPretar.Checked
        If chPretar.Checked = bIsclIzmena Then
            chPrikKup.Checked = False
            chPrikKup.Visible = False
            lblPrikKup.Visible = False
        Else
            chPrikKup.Visible = True
            lblPrikKup.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Refills the operator combo on each entry, so it reflects the current date range.
    ''' </summary>
    Private Sub lstOper_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstOper.Enter
        NapolniOper()
    End Sub

    Private Sub NapolniOper()
        UnvOper.OperRazlCeniZemi(lstOper, txtOd.Value, txtDo.Value)
    End Sub

    ''' <summary>
    ''' Selects the report mode. It must be assigned before layout, because NacrtajEkran, DrugoLoad
    ''' and IzvrsiPrikaz all branch on it.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            Return Me.sKojIzv
        End Get
        Set(ByVal value As String)
            Me.sKojIzv = value
        End Set
    End Property

    ''' <summary>
    ''' Supplies the left-menu keys, with an empty first entry.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-promcen", "a-pregorg", "a-pregart", "a-kartart", "a-pregtipdok", "a-analmatdok", _
                                    "a-ispfakt", "a-kalk"}

    End Function

    ''' <summary>
    ''' The order-code and number fields show only when an original document is given. Clearing the
    ''' document also empties them, so stale values are not passed to IzvRazlCeni.
    ''' </summary>
    Private Sub txtOrig_Dok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrig_Dok.Validated
        If txtOrig_Dok.Text <> "" Then
            lblSifNal.Visible = True
            txtSifNal.Visible = True
            lblImeNal.Visible = True
            lblBrNal.Visible = True
            txtBrNal.Visible = True
        Else
            lblSifNal.Visible = False
            txtSifNal.Visible = False
            lblImeNal.Visible = False
            lblBrNal.Visible = False
            txtBrNal.Visible = False
            txtSifNal.Text = ""
            txtBrNal.Text = ""
        End If
    End Sub

End Class
