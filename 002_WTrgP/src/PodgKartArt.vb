''' <summary>
''' Builds a parameter form and turns its settings into one call to an IzvMater routine that writes
''' to KadeIzv. The KojIzv, SM_SM and SM_NAB properties decide which controls NacrtajEkran adds, so
''' they must be set before the layout is drawn. DrugoLoad then fills in defaults and applies the
''' privilege limits. CheckedChanged, ValueChanged and Validated handlers show, hide, check or clear
''' dependent controls as options change, and DrugoLoad's own assignments can trigger them.
''' IzvrsiPrikaz reads the controls into DaNe flags, date strings and codes, and chooses the routine
''' by sKojIzv, txtSerBr, chPoFaktNar and the checked radio option.
''' </summary>
Public Class PodgKartArt

    'Declarations
    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Created in PostaviPrivFilt and handed to txtArt as its filter object. It stays Nothing until
    ''' DrugoLoad has run.
    ''' </summary>
    Private cPrivFilt As PrivFilt

    ''' <summary>
    ''' Read and trimmed once, when the form object is built. NacrtajEkran compares it with a fixed
    ''' string as one of the conditions for adding txtSerBr.
    ''' </summary>
    Private KojaFirma As String = TekParam.KojaFirma.Trim

    Dim lblOrgEd As New Label
    Dim lblImeOrgEd As New Label
    ''' <summary>
    ''' txtOrgEd and txtGOrgEd exclude each other: validating either one with text empties the
    ''' other.
    ''' </summary>
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, GreskaProv)
    Dim lblGOrgEd As New Label
    Dim lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Dim lblArt As New Label
    Dim lblImeArt As New Label
    Private WithEvents txtArt As New TugaSifra("KatArt", 6, lblImeArt, GreskaProv)
    Dim lblGrNar As New Label
    Dim lblImeGrNar As New Label
    Private WithEvents txtGrNar As New TugaSifra("GrNar", 6, lblImeGrNar, Nothing)
    Dim lblKomint As New Label
    Dim lblImeKomint As New Label
    Private WithEvents txtKomint As New TugaSifra("Komint", 6, lblImeKomint, Nothing)
    ''' <summary>
    ''' Lists the objects for the code in txtKomint. It is filled by UnvKomObj.KomObjZemi in
    ''' txtKomint_Validated and emptied when that code changes or when chRazCeni is checked.
    ''' </summary>
    Private WithEvents lstObj As New OpstSifComboBox(True, OpstSifrovnik.KakovSifrovnikString.SifraPaIme)
    Dim lblSifra_Obj As New Label
    ''' <summary>
    ''' Holds the last trimmed txtKomint value for which lstObj was loaded, so the list is reloaded
    ''' only when the code really changes.
    ''' </summary>
    Dim bBeseKom As String
    Dim lblOd As New Label
    Dim lblDo As New Label
    ''' <summary>
    ''' Editing either date unchecks chSite, so the typed range is used instead of all dates.
    ''' </summary>
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    ''' <summary>
    ''' When checked, IzvrsiPrikaz leaves DatOd and DatDo as Nothing. chSite1 does the same for the
    ''' txtDatNalOd/txtDatNalDo range.
    ''' </summary>
    Dim chSite As New OpstCheckBox
    Dim lblDatNalOd As New Label
    Dim lblDatNalDo As New Label
    Private WithEvents txtDatNalOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatNalDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Dim chSite1 As New OpstCheckBox
    Private WithEvents chDanok As New OpstCheckBox
    Private WithEvents chRazCeni As New OpstCheckBox
    Private WithEvents chDokCena As New OpstCheckBox
    Dim rbOpagjacki As New OpstRadioButton
    Dim rbRastecki As New OpstRadioButton
    Dim lblch As New Label
    Dim lblch1 As New Label
    Dim lblChDan As New Label
    Dim lblRazCeni As New Label
    Dim lblChDokCena As New Label
    Dim lblNabavna As New Label
    Dim lblNabCeni As New Label
    Private WithEvents optStandard As New OpstRadioButton
    Private WithEvents optNabVProdI As New OpstRadioButton
    Private WithEvents optNabCeni As New OpstRadioButton
    Private WithEvents optMagCeni As New OpstRadioButton
    Private WithEvents optMetg As New OpstRadioButton
    Dim lblPoFaktNar As New Label
    Private WithEvents chPoFaktNar As New OpstCheckBox
    Dim lblPrikZbFakt As New Label
    Private WithEvents chPrikZbFakt As New OpstCheckBox
    Dim iTopSel As Integer
    Dim sKupDob As String
    Dim lblSerBr As New Label
    ''' <summary>
    ''' A non-empty value switches IzvrsiPrikaz to KartArtSerBr, which takes only txtArt and the
    ''' document date range. txtSerBr_Validated hides the inputs that this path ignores.
    ''' </summary>
    Private WithEvents txtSerBr As New NumTextBox(NumTextBox.FormatirackiOpcii.NulaKakoBlank)
    ''' <summary>
    ''' Read once. Its value ("", "R", "K", "2" or anything else) decides which control fields
    ''' NacrtajEkran adds, which of them VidiNevidiKontrSer shows, and which prefix NapraviKontrSer
    ''' writes.
    ''' </summary>
    Dim RokKontr As String = TekParam.RokKontr
    Dim lblPrikKontrSer As New Label
    Private WithEvents chPrikKontrSer As New OpstCheckBox
    Dim lblKontrSer As New Label
    Dim txtKontrSer As New OpstTextBox
    Dim lblDatKontr As New Label
    Private WithEvents txtDatKontr As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    ''' <summary>
    ''' Rebuilt on every IzvrsiPrikaz run and passed only to the final KarticaArtikal call.
    ''' </summary>
    Dim KontrSer As String = ""
    Dim lblSiteRok As New Label
    Private WithEvents chSiteRok As New OpstCheckBox
    Private WithEvents chVredn As New OpstCheckBox
    Private WithEvents chAltKolic As New OpstCheckBox
    Dim lblNePrikPren As New Label
    Private WithEvents chNePrikPren As New OpstCheckBox
    Dim grboxDoluGore As New GroupBox
    Dim grboxKojIzv As New GroupBox
    Dim grboxCh As New GroupBox


    ''' <summary>
    ''' "D" makes DrugoLoad check chNePrikPren by default.
    ''' </summary>
    Dim DefPrenKartArt As String = TekParam.ZemiStr("Def_Pren_Kart_Art")

    ''' <summary>
    ''' "D" is one of the three conditions under which NacrtajEkran adds txtSerBr for sKojIzv "K".
    ''' </summary>
    Dim SerBrIzv As String = TekParam.ZemiStr("SerBrIzv")

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return Nothing
    End Function

    Protected Overrides Function ImeInterno() As String
        ' The name depends on both the user and the kind. For example, sKojIzv "KAMB" gives
        ' ImeNaUserot followed by "KAMBKartArt".
        Return ImeNaUserot & sKojIzv & "KartArt"
    End Function

    Protected Overrides Function PregledKadeDef() As String
        ' IzvrsiPrikaz changes a target of "G" to "E" in the optMetg branch and in the chRazCeni
        ' branch.
        Return "G"
    End Function

    ''' <summary>
    ''' Set through SM_SM. When true, NacrtajEkran gives grboxKojIzv three radio options and locks
    ''' chDanok, and DrugoLoad preselects btnEkran.
    ''' </summary>
    Dim bSM_SM As Boolean

    ''' <summary>
    ''' Set through SM_NAB. When true, optNabCeni is the only radio option, chDanok is locked and
    ''' unchecked, and DrugoLoad preselects btnPreview.
    ''' </summary>
    Dim bSM_NAB As Boolean

    ''' <summary>
    ''' Set through KojIzv. The code tests it against "K", "SAMB", "KAMB" and "SPAMB".
    ''' </summary>
    Private sKojIzv As String


    ''' <summary>
    ''' Adds controls to pnlLev and pnlDesen using the base form helpers, chosen by sKojIzv, bSM_SM,
    ''' bSM_NAB, RokKontr and TekParam. Controls not added here still exist, and the handlers and
    ''' IzvrsiPrikaz still set and read them.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-kart_art", 380, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        'Lev del

        NovContainer(Me.pnlLev)
        'Prv red - gore
        NovBezGroup()
        NadoluTekMe(0.01)
        ' chPoFaktNar is offered only for "K" when neither SM_SM nor SM_NAB is set.
        If sKojIzv = "K" AndAlso Not bSM_SM AndAlso Not bSM_NAB Then
            DodPoleMe("prazen", 17, lblPoFaktNar, chPoFaktNar)
        End If
        ' "SAMB" gets no organisational fields, which is why DrugoLoad and NaknPoPotv give focus
        ' to txtArt for it.
        If sKojIzv <> "SAMB" Then
            DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
            ' The group field goes in the left column only when neither flag is set. Under bSM_SM
            ' it is added in the right column further down, and under bSM_NAB it is not added at
            ' all.
            If Not bSM_SM AndAlso Not bSM_NAB Then DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        End If
        DodPoleOpisMe("p-art", 10, lblArt, txtArt, lblImeArt, 10)
        If sKojIzv = "K" Then
            ' Any one of the three settings is enough to add txtSerBr.
            If KojaFirma = "SOLROZO" OrElse TekParam.SerBrDali = "D" OrElse SerBrIzv = "D" Then DodPoleMe("p-serbr", 13, lblSerBr, txtSerBr)
        End If
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblch, chSite)
        ' txtGrNar is added here, but DrugoLoad hides it until chPoFaktNar is checked.
        If sKojIzv <> "SAMB" AndAlso sKojIzv <> "SPAMB" Then DodPoleOpisMe("m-grnar", 6, lblGrNar, txtGrNar, lblImeGrNar, 10)
        ' These three kinds take txtKomint and lstObj in the left column; "K" gets them in the
        ' right column instead.
        If sKojIzv = "SAMB" OrElse sKojIzv = "KAMB" OrElse sKojIzv = "SPAMB" Then
            DodPoleOpisMe("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)
            DodPoleMe("m-obj", 18, lblSifra_Obj, lstObj)
        End If

        ZavrsiNovBezGroup()

        'Lev Vtor red - Levo
        If sKojIzv = "K" Then

            ' The grboxKojIzv options depend on the mode: three under bSM_SM, only optNabCeni
            ' under bSM_NAB, and five otherwise.
            NovGroupRadio(grboxKojIzv, pnlLev, "meni-cena")

            If bSM_SM Then
                DodPoleRadio("kart-prod-ceni", optStandard)
                DodPoleRadio("kart-komerc", optNabVProdI)
                DodPoleRadio("p-Metg", optMetg)
            ElseIf bSM_NAB Then
                DodPoleRadio("p-po_nabceni", optNabCeni)
            Else
                DodPoleRadio("p-magv_prodi", optStandard)
                DodPoleRadio("p-so_nabavna", optNabVProdI)
                DodPoleRadio("p-po_nabceni", optNabCeni)
                DodPoleRadio("p-planski_ceni", optMagCeni)
                DodPoleRadio("p-Metg", optMetg)
            End If

            ZavrsiGroupRadio(190)

            'Lev Vtor red - Desno
            NovGroupCheckBox(grboxCh, pnlLev, "p-prik")
            ' chDanok is shown for every "K" layout, but is locked under either flag. Under
            ' bSM_NAB it is also cleared, so CeniDDV ends up as DaNe.Ne.
            DodPoleCheckBox("mp-So_danok", chDanok)
            If bSM_SM Then
                chDanok.Enabled = False
            ElseIf bSM_NAB Then
                chDanok.Enabled = False
                chDanok.Checked = False
            Else
                DodPoleCheckBox("p-prod_cena", chDokCena)
            End If
            DodPoleCheckBox("m-razlceni", chRazCeni)
            ' chVredn, chPrikZbFakt and chAltKolic exist only when neither flag is set.
            If Not bSM_SM AndAlso Not bSM_NAB Then
                DodPoleCheckBox("sto", chVredn)
                DodPoleCheckBox("p-zb_fakt", chPrikZbFakt)
                DodPoleCheckBox("p-broevi", chAltKolic)
            End If
            ZavrsiGroupCheckBox(190)

        End If

        ' Desen del

        NovContainer(Me.pnlDesen)
        ' "K" and "KAMB" get the rbOpagjacki/rbRastecki group. Only "K" gets the second right-hand
        ' block with txtKomint, lstObj and the txtDatNalOd/txtDatNalDo range.
        If sKojIzv <> "SAMB" AndAlso sKojIzv <> "SPAMB" Then
            NovContainer(Me.pnlDesen)
            NovGroupRadio(grboxDoluGore, pnlDesen, "prazen")
            DodPoleRadio("p-opagjacki", rbOpagjacki)
            DodPoleRadio("p-rastecki", rbRastecki)
            ZavrsiGroupRadio(190)

            If sKojIzv <> "KAMB" Then

                'Desen red 1
                NovBezGroup()
                NadoluTekMe(0.1)
                ' Under bSM_SM the group field is placed here instead of in the left column.
                If bSM_SM Then
                    DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
                    NadoluTekMe(1)
                End If
                DodPoleOpisMe("komint", 6, lblKomint, txtKomint, lblImeKomint, 10)
                DodPoleMe("m-obj", 18, lblSifra_Obj, lstObj)
                DodPoleMe("m-datnal", 8, lblDatNalOd, txtDatNalOd)
                DodPoleMeDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo)
                DodPoleMe("prazen", 10, lblch1, chSite1)
                ZavrsiNovBezGroup()
            End If
        End If

        'Lev Tret red
        If sKojIzv = "K" Then
            ' Third block, for "K" only. chNePrikPren is always added; the control fields follow
            ' RokKontr: "R" adds the date only, "K" the number only (captioned by KontrEBoja), and
            ' any other non-empty value adds both.
            NovBezGroup()
            DodPoleMe("prazen", 15, lblNePrikPren, chNePrikPren)
            If RokKontr <> "" Then
                DodPoleMe("prazen", 15, lblPrikKontrSer, chPrikKontrSer)
                If RokKontr = "R" Then
                    DodPoleMe("m-rok", 8, lblDatKontr, txtDatKontr)
                    DodPoleMe("prazen", 10, lblSiteRok, chSiteRok)
                ElseIf RokKontr = "K" Then
                    If TekParam.KontrEBoja = "D" Then
                        DodPoleMe("boja", 18, lblKontrSer, txtKontrSer)
                    Else
                        DodPoleMe("p-kontr_br", 18, lblKontrSer, txtKontrSer)
                    End If
                Else
                    DodPoleMe("p-kontr_br", 10, lblKontrSer, txtKontrSer)
                    DodPoleMe("m-rok", 8, lblDatKontr, txtDatKontr)
                    DodPoleMe("prazen", 10, lblSiteRok, chSiteRok)
                End If
            End If
            ZavrsiNovBezGroup()
        End If

        DefContainer()
    End Sub

    ''' <summary>
    ''' Sets the defaults once the layout exists. Many of these assignments can raise this form's
    ''' handlers, so the order matters: later lines restore or override what an earlier handler
    ''' changed.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        If sKojIzv <> "SAMB" Then Me.ActiveControl = txtOrgEd Else Me.ActiveControl = txtArt

        chSite.Text = resTek.GetStrRob("p-check")
        chSite1.Text = resTek.GetStrRob("p-check")
        ' Both date ranges start at PrvDatumGod(Now).
        txtDatNalOd.Value = PrvDatumGod(Now)
        txtOd.Value = PrvDatumGod(Now)
        ' The boxes are checked after the dates are assigned, so they stay checked even if that
        ' assignment raised ValueChanged, whose handlers uncheck them. For "K", chSite is not
        ' checked here, so the range from PrvDatumGod(Now) applies by default.
        If sKojIzv <> "K" Then chSite.CheckState = CheckState.Checked
        chSite1.CheckState = CheckState.Checked
        If bSM_NAB Then
            chDanok.Checked = False
        Else
            chDanok.CheckState = CheckState.Checked
        End If
        chRazCeni.CheckState = CheckState.Unchecked
        chDokCena.CheckState = CheckState.Checked

        ' Organisational default, in order of priority: a forced restriction (made read-only
        ' together with the group field), then DefOrg, then DefGrOrg, then "1".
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

        ' This default makes VoBroevi RastiOpagja.Rastecki in IzvrsiPrikaz.
        rbRastecki.Checked = True
        txtArt.VoForma = Me
        lblGrNar.Visible = False
        txtGrNar.Visible = False
        chPoFaktNar.Text = resTek.GetStrRob("p-pofaktnar")

        ' Moves grboxCh to the right of grboxKojIzv with a 10-pixel gap, overriding its layout
        ' position.
        grboxCh.Top = grboxKojIzv.Top
        grboxCh.Left = grboxKojIzv.Left + grboxKojIzv.Width + 10

        ' Under bSM_NAB, optNabCeni is the only radio option added, so it is the one checked.
        ' Checking it also runs optNabceni_CheckedChanged, which unchecks chDanok.
        If bSM_NAB Then
            optNabCeni.Checked = True
        Else
            optStandard.Checked = True
        End If

        ' Shows the control fields that match RokKontr and sets their captions from resources.
        ' When RokKontr is empty, none of these controls were added.
        If RokKontr <> "" Then
            VidiNevidiKontrSer(DaNe.Da)
            If TekParam.KontrEBoja = "D" Then
                chPrikKontrSer.Text = resTek.GetStrRob("p-so_boja")
            Else
                chPrikKontrSer.Text = resTek.GetStrRob("p-so_kontrser")
            End If
            chSiteRok.Text = resTek.GetStrRob("p-site_rokovi")
        End If


        ' Sets the same state as optStandard_CheckedChanged, so chVredn and chAltKolic are right
        ' whether or not checking optStandard above raised that event.
        If optStandard.Checked = True Then
            chVredn.Checked = True
        Else
            chVredn.Checked = False
            chVredn.Visible = False
            chAltKolic.Checked = False
            chAltKolic.Visible = False
        End If

        ' Re-applies the privilege limit after the defaults above, which can turn chVredn back on.
        AdjCheckedVredn()

        chNePrikPren.Text = resTek.GetStrRob("p-neprik_pren")
        If DefPrenKartArt = "D" Then
            chNePrikPren.Checked = True
        End If

        IminjataPostavi()

        PostaviPrivFilt()

        ' bSM_SM defaults the output to btnEkran and bSM_NAB to btnPreview; otherwise the base
        ' form's choice stands.
        If bSM_SM Then
            btnEkran.Checked = True
        ElseIf bSM_NAB Then
            btnEkran.Checked = False
            btnPreview.Checked = True
        End If

        ' Without the NabavniCeni privilege ("N"), optNabCeni and optMagCeni are hidden. If
        ' KartVoBroeviAktPrivil is "D", only optStandard remains, with chAltKolic forced on.
        ' Otherwise optStandard goes too, leaving optNabVProdI when DaliAvic is "D" and optMetg
        ' when it is not.
        If TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" Then
            If TekParam.KartVoBroeviAktPrivil = "D" Then
                optStandard.Checked = True
                optNabCeni.Visible = False
                optNabVProdI.Visible = False
                optMagCeni.Visible = False
                chVredn.Checked = False
                chVredn.Enabled = False
                chAltKolic.Checked = True
            Else
                If TekParam.DaliAvic = "D" Then
                    optNabVProdI.Checked = True
                Else
                    optNabVProdI.Visible = False
                    optMetg.Checked = True
                End If
                optStandard.Visible = False
                optNabCeni.Visible = False
                optMagCeni.Visible = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Gives fixed Name strings to the inputs and to the output buttons. Called once, from
    ''' DrugoLoad.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtGOrgEd.Name = "tGOrgEd"
        txtKomint.Name = "tKomint"
        txtArt.Name = "tArt"
        txtGrNar.Name = "tGrNar"

        chDanok.Name = "cDanok"

        chRazCeni.Name = "cRazCeni"
        chDokCena.Name = "cDokCena"

        rbOpagjacki.Name = "oOpagjacki"
        rbRastecki.Name = "oRastecki"

        optStandard.Name = "oStandard"
        optNabVProdI.Name = "oNabVProdI"
        optNabCeni.Name = "oNabCeni"
        optMagCeni.Name = "oMagCeni"

        chPoFaktNar.Name = "cPoFaktNar"

        btnEkran.Name = "bEkran"
        btnPreview.Name = "bPreview"
        btnPrint.Name = "bPrint"

        chPrikZbFakt.Name = "cPrikZbFakt"
    End Sub

    ''' <summary>
    ''' Sets focus after a run. txtOrgEd is hidden while txtSerBr holds a value, so focus goes to
    ''' txtArt in that case, and also for "SAMB", which has no txtOrgEd.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        If sKojIzv <> "SAMB" Then
            If txtSerBr.Text = "" Then
                Me.ActiveControl = txtOrgEd
            Else
                Me.ActiveControl = txtArt
            End If
        Else
            Me.ActiveControl = txtArt
        End If
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 620
    End Function

    ''' <summary>
    ''' Reads the controls into flags and codes, then calls one IzvMater routine, or none if a check
    ''' at the top fails. The flags start at the values used when their control is unchanged;
    ''' NePrikPren works in reverse, because checking chNePrikPren makes it DaNe.Ne.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()

        'KarticaArtikal Promenlivi
        Dim PrDatDok As DaNe = DaNe.Da, CeniGM As DaNe = DaNe.Ne, PaKupDob As DaNe = DaNe.Ne, KolDobav As DaNe = DaNe.Ne
        Dim CeniDDV As DaNe = DaNe.Da
        Dim CPNabavna As DaNe = DaNe.Da, VoBroevi As RastiOpagja = RastiOpagja.Opagjacki
        Dim MagVredni As DaNe = DaNe.Ne, NabVProdI As DaNe = DaNe.Ne, PrikMetg As DaNe = DaNe.Ne
        Dim AltKolic As DaNe = DaNe.Ne, NePrikPren As DaNe = DaNe.Da

        Dim Objekt As String
        Dim Gr As Greski


        ' When a brand code is set, an article that loads but has a different DrgPodel ends the
        ' run without any message. An article that does not load does not stop it.
        If TekParam.DefSifBrand <> "" Then
            Dim Art As New BazaArtikl
            If Art.Podigni(txtArt.Text, PodigniOpcii.Postoecki, Gr) _
                    AndAlso Art.DrgPodel <> TekParam.DefSifBrand Then
                Exit Sub
            End If
        End If

        If optMetg.Checked = True Then PrikMetg = DaNe.Da
        If chPrikZbFakt.Checked = True Then PaKupDob = DaNe.Da
        If chAltKolic.Checked = True Then AltKolic = DaNe.Da
        If chNePrikPren.Checked = True Then NePrikPren = DaNe.Ne

        ' Both "" and "0" count as no object selected.
        Objekt = ""
        If lstObj.SelektiranaSifra <> "" AndAlso lstObj.SelektiranaSifra <> "0" Then
            Objekt = lstObj.SelektiranaSifra
        End If
        If chRazCeni.Checked = False Then PrDatDok = DaNe.Ne
        If chDanok.Checked = False Then CeniDDV = DaNe.Ne
        If chDokCena.Checked = False Then CPNabavna = DaNe.Ne
        If optMagCeni.Checked = True Then CeniGM = DaNe.Da
        If rbRastecki.Checked = True Then VoBroevi = RastiOpagja.Rastecki

        If chVredn.Checked = True Then MagVredni = DaNe.Da
        ' Reset on every run so an earlier filter cannot carry over. With chPrikKontrSer checked,
        ' MagVredni is forced off and KolDobav on, and if chSiteRok is unchecked the filter is
        ' built from txtDatKontr and txtKontrSer. For example, RokKontr "K" with number "A1" gives
        ' "KK>A1".
        KontrSer = ""
        If chPrikKontrSer.Checked = True Then
            MagVredni = DaNe.Ne
            KolDobav = DaNe.Da
            If chSiteRok.Checked = False Then
                NapraviKontrSer(KontrSer, txtDatKontr.Value, txtKontrSer.Text)
            Else
                KontrSer = ""
            End If
        End If

        ' Left as Nothing when chSite is checked, and passed on that way.
        Dim DatOd As String
        Dim DatDo As String
        If chSite.Checked = False Then
            DatOd = Convert.ToString(txtOd.Value)
            DatDo = Convert.ToString(txtDo.Value)
        End If

        Dim DatNalogOd As String
        Dim DatNalogDo As String
        If chSite1.Checked = False Then
            DatNalogOd = Convert.ToString(txtDatNalOd.Value)
            DatNalogDo = Convert.ToString(txtDatNalDo.Value)
        End If

        ' The "K" branches are tested in this order: chPoFaktNar, then txtSerBr, then the radio
        ' option. optMetg reaches KartArtNabCeni only while KolDobav is DaNe.Ne; with
        ' chPrikKontrSer checked it falls through to the last KarticaArtikal call, as optStandard
        ' does.
        If sKojIzv = "K" Then
            If chPoFaktNar.Checked = False Then

                If txtSerBr.Text <> "" Then
                    IzvMater.KartArtSerBr(KadeIzv, txtArt.Text, DatOd, DatDo, txtSerBr.Text)
                Else
                    ' A local copy lets the branches below change "G" to "E" without altering
                    ' KadeIzv.
                    Dim Kade As String = KadeIzv
                    ' optMagCeni passes CeniGM as DaNe.Da, fixed DaNe.Ne for the CPNabavna and
                    ' KolDobav positions, an empty filter and DaNe.Da last. Because of this,
                    ' chDokCena, chPrikKontrSer and chNePrikPren have no effect on this call.
                    If optMagCeni.Checked Then
                        IzvMater.KarticaArtikal(Kade, txtArt.Text, txtOrgEd.Text, CeniDDV, PrDatDok, _
                        DatOd, DatDo, DatNalogOd, DatNalogDo, DaNe.Ne, _
                        VoBroevi, txtGOrgEd.Text.Trim, txtKomint.Text, CeniGM, _
                        Objekt, DaNe.Ne, "", MagVredni, PaKupDob, AltKolic, DaNe.Da)
                    ElseIf optNabCeni.Checked _
                    OrElse (optMetg.Checked AndAlso KolDobav = DaNe.Ne) Then
                        If optMetg.Checked AndAlso Kade = "G" Then Kade = "E"
                        IzvMater.KartArtNabCeni(Kade, txtArt.Text, txtOrgEd.Text, CeniDDV, DaNe.Ne, _
                        DatOd, DatDo, DatNalogOd, DatNalogDo, DaNe.Ne, _
                        VoBroevi, txtGOrgEd.Text.Trim, txtKomint.Text, _
                        Objekt, PrikMetg, PaKupDob, NePrikPren)
                    ElseIf optNabVProdI.Checked = True Then
                        ' Same routine as the "KAMB" run below, but with DaNe.Ne as the ninth
                        ' argument where that run passes DaNe.Da. It uses KadeIzv rather than
                        ' Kade.
                        IzvMater.KarticaArt(KadeIzv, txtOrgEd.Text.Trim, txtArt.Text.Trim, _
                        txtKomint.Text, DatOd, DatDo, VoBroevi, txtGOrgEd.Text.Trim, DaNe.Ne, Objekt, DaNe.Ne)
                    Else
                        ' With chRazCeni checked (PrDatDok is DaNe.Da), a "G" target becomes "E".
                        If PrDatDok = DaNe.Da AndAlso Kade = "G" Then Kade = "E"
                        IzvMater.KarticaArtikal(Kade, txtArt.Text, txtOrgEd.Text, CeniDDV, PrDatDok, _
                    DatOd, DatDo, DatNalogOd, DatNalogDo, CPNabavna, _
                    VoBroevi, txtGOrgEd.Text.Trim, txtKomint.Text, CeniGM, _
                    Objekt, KolDobav, KontrSer, MagVredni, PaKupDob, AltKolic, _
                    NePrikPren)
                    End If
                End If

            Else
                ' Passes txtGrNar, which chPoFaktNar_CheckedChanged shows in this mode. Neither
                ' txtKomint nor the second date range is passed.
                IzvMater.KarArtPoFaktNar(Me.KadeIzv, txtOrgEd.Text, txtGOrgEd.Text, txtArt.Text, DatOd, DatDo, txtGrNar.Text, CeniDDV)
            End If

        Else
            ' For the non-"K" kinds, a given article must load and have Drugo5 equal to "2".
            ' Otherwise Msg.Por("NeAmbalaza") is shown and nothing runs. An article that fails to
            ' load leaves KMarker as "" and is refused too; an empty txtArt skips the check.
            Dim KMarker As String = ""
            If txtArt.Text <> "" Then
                Dim Art As New BazaArtikl
                If Art.Podigni(txtArt.Text, PodigniOpcii.Postoecki, Gr) Then KMarker = Art.Drugo5
                If KMarker <> "2" Then
                    Msg.Por("NeAmbalaza")
                    Exit Sub
                End If
            End If
            ' Any kind other than "KAMB" and "SAMB" reaches SpecAmb. SostAmb is the only one of
            ' these three calls that takes no organisational codes.
            If sKojIzv = "KAMB" Then
                IzvMater.KarticaArt(KadeIzv, txtOrgEd.Text.Trim, txtArt.Text.Trim, _
                txtKomint.Text, DatOd, DatDo, VoBroevi, txtGOrgEd.Text.Trim, DaNe.Da, Objekt, DaNe.Ne)
            ElseIf sKojIzv = "SAMB" Then
                IzvMater.SostAmb(KadeIzv, txtArt.Text, txtKomint.Text, DatOd, DatDo, Objekt)
            Else
                IzvMater.SpecAmb(KadeIzv, txtArt.Text, txtKomint.Text, DatOd, DatDo, txtOrgEd.Text, txtGOrgEd.Text, Objekt)
            End If
        End If

    End Sub


    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.CheckState = CheckState.Unchecked
    End Sub

    Private Sub txtDatNalOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalOd.ValueChanged, txtDatNalDo.ValueChanged
        chSite1.CheckState = CheckState.Unchecked
    End Sub

    ''' <summary>
    ''' Checking optNabCeni hides chRazCeni, chDokCena and the txtDatNalOd/txtDatNalDo range, shows
    ''' chNePrikPren and clears chDanok. Unchecking reverses all of this and checks chDanok again,
    ''' whatever its state was before.
    ''' </summary>
    Private Sub optNabceni_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optNabCeni.CheckedChanged
        If optNabCeni.Checked = True Then
            chRazCeni.Visible = False
            chDokCena.Visible = False
            txtDatNalOd.Visible = False
            txtDatNalDo.Visible = False
            lblDatNalOd.Visible = False
            chSite1.Visible = False
            chNePrikPren.Visible = True
            chDanok.Checked = False
        Else
            chRazCeni.Visible = True
            chDokCena.Visible = True
            txtDatNalOd.Visible = True
            txtDatNalDo.Visible = True
            lblDatNalOd.Visible = True
            chSite1.Visible = True
            chNePrikPren.Visible = False
            chDanok.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Hides the same controls as optNabCeni, plus chVredn. chVredn becomes visible again through
    ''' optStandard_CheckedChanged.
    ''' </summary>
    Private Sub optMetg_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optMetg.CheckedChanged
        If optMetg.Checked = True Then
            chRazCeni.Visible = False
            chDokCena.Visible = False
            txtDatNalOd.Visible = False
            txtDatNalDo.Visible = False
            lblDatNalOd.Visible = False
            chSite1.Visible = False
            chVredn.Visible = False
        Else
            chRazCeni.Visible = True
            chDokCena.Visible = True
            txtDatNalOd.Visible = True
            txtDatNalDo.Visible = True
            lblDatNalOd.Visible = True
            chSite1.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' The KarticaArt call takes no PaKupDob, so chPrikZbFakt is cleared and hidden while this
    ''' option is checked.
    ''' </summary>
    Private Sub optNabVProdI_Checkedchanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optNabVProdI.CheckedChanged
        If optNabVProdI.Checked = True Then
            chRazCeni.Visible = False
            chDokCena.Visible = False
            chPrikZbFakt.Checked = False
            chPrikZbFakt.Visible = False
        Else
            chRazCeni.Visible = True
            chDokCena.Visible = True
            chPrikZbFakt.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Only a non-blank code empties txtGOrgEd; clearing txtOrgEd leaves the group field as it is.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then txtGOrgEd.Text = ""
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then txtOrgEd.Text = ""
    End Sub

    ''' <summary>
    ''' A komint code unchecks chRazCeni, and checking chRazCeni empties the komint code, so the two
    ''' exclude each other. The comparison uses trimmed text, so entering "12 " after "12" keeps the
    ''' loaded list.
    ''' </summary>
    Private Sub txtKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKomint.Validated
        If txtKomint.Text <> "" Then
            chRazCeni.Checked = False
        End If
        Dim Be As String = txtKomint.Text.Trim
        If bBeseKom <> Be Then
            lstObj.BrisiCelaLista()
            If Be <> "" Then
                Call UnvKomObj.KomObjZemi(Be, lstObj)
                bBeseKom = txtKomint.Text.Trim
            Else
                bBeseKom = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checking empties the komint code, lstObj and bBeseKom, so the next code entered reloads the
    ''' list. It also hides and clears the control-serial options. Unchecking brings the control
    ''' fields back only while optStandard is checked.
    ''' </summary>
    Private Sub chRazCeni_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chRazCeni.CheckedChanged
        If chRazCeni.Checked = True Then
            txtKomint.Text = ""
            lstObj.BrisiCelaLista()
            bBeseKom = txtKomint.Text.Trim
            VidiNevidiKontrSer(DaNe.Ne)
            chPrikKontrSer.Checked = False
        Else
            If optStandard.Checked = True Then
                VidiNevidiKontrSer(DaNe.Da)
                chPrikKontrSer.Visible = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' chRazCeni depends on chVredn: clearing chVredn clears chRazCeni too.
    ''' </summary>
    Private Sub chVredn_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chVredn.CheckedChanged
        If chVredn.Checked = False Then chRazCeni.Checked = False
    End Sub

    ''' <summary>
    ''' Switches between the KarArtPoFaktNar inputs (txtGrNar shown; txtKomint emptied and hidden;
    ''' grboxKojIzv and grboxDoluGore hidden) and the normal ones. Each side empties the field that
    ''' only the other side uses, so an old code is not passed.
    ''' </summary>
    Private Sub chPoFaktNar_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPoFaktNar.CheckedChanged
        If chPoFaktNar.Checked = True Then
            grboxDoluGore.Visible = False
            grboxKojIzv.Visible = False
            chDokCena.Visible = False
            chRazCeni.Visible = False
            lblGrNar.Visible = True
            txtGrNar.Visible = True
            lblKomint.Visible = False
            txtKomint.Text = ""
            txtKomint.Visible = False
            chVredn.Checked = False
            chVredn.Visible = False
            chPrikKontrSer.Checked = False
            chAltKolic.Checked = False
            chAltKolic.Visible = False
        Else
            grboxDoluGore.Visible = True
            grboxKojIzv.Visible = True
            chDokCena.Visible = True
            chRazCeni.Visible = True
            lblGrNar.Visible = False
            txtGrNar.Text = ""
            txtGrNar.Visible = False
            lblKomint.Visible = True
            txtKomint.Visible = True
            If optStandard.Checked = True Then
                chVredn.Visible = True
                chAltKolic.Visible = True
            End If
            If RokKontr <> "" Then
                VidiNevidiKontrSer(DaNe.Da)
                chPrikKontrSer.Visible = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Forces chRazCeni and chDokCena off and chVredn on. AdjCheckedVredn can then turn chVredn off
    ''' again when the privilege limit applies.
    ''' </summary>
    Private Sub optMagCeni_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optMagCeni.CheckedChanged
        If optMagCeni.Checked = True Then
            chRazCeni.Checked = False
            chRazCeni.Visible = False
            chDokCena.Checked = False
            chDokCena.Visible = False
            chVredn.Visible = True
            chVredn.Checked = True
            AdjCheckedVredn()
        Else
            chRazCeni.Visible = True
            chDokCena.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' A value hides every input that KartArtSerBr does not take. chPoFaktNar is unchecked because
    ''' IzvrsiPrikaz tests it before txtSerBr and would otherwise run KarArtPoFaktNar.
    ''' </summary>
    Private Sub txtSerBr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSerBr.Validated
        If txtSerBr.Text <> "" Then
            grboxKojIzv.Visible = False
            grboxCh.Visible = False
            chPoFaktNar.Checked = False
            chPoFaktNar.Visible = False
            lblOrgEd.Visible = False
            txtOrgEd.Visible = False
            lblImeOrgEd.Visible = False
            lblGImeOrgEd.Visible = False
            lblGOrgEd.Visible = False
            txtGOrgEd.Visible = False
            grboxDoluGore.Visible = False
            lblKomint.Visible = False
            txtKomint.Visible = False
            lblImeKomint.Visible = False
            lblSifra_Obj.Visible = False
            lstObj.Visible = False
            lblDatNalOd.Visible = False
            txtDatNalOd.Visible = False
            lblDatNalOd.Visible = False
            txtDatNalDo.Visible = False
            chSite1.Visible = False
        Else
            grboxKojIzv.Visible = True
            grboxCh.Visible = True
            chPoFaktNar.Visible = True
            lblOrgEd.Visible = True
            txtOrgEd.Visible = True
            lblImeOrgEd.Visible = True
            lblGImeOrgEd.Visible = True
            lblGOrgEd.Visible = True
            txtGOrgEd.Visible = True
            grboxDoluGore.Visible = True
            lblKomint.Visible = True
            txtKomint.Visible = True
            lblImeKomint.Visible = True
            lblSifra_Obj.Visible = True
            lstObj.Visible = True
            lblDatNalOd.Visible = True
            txtDatNalOd.Visible = True
            lblDatNalOd.Visible = True
            txtDatNalDo.Visible = True
            chSite1.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' chSiteRok is checked first, but for RokKontr "K" VidiNevidiKontrSer then unchecks it, so the
    ''' number is used. chVredn and chAltKolic are turned off, matching IzvrsiPrikaz, which forces
    ''' MagVredni to DaNe.Ne in this mode.
    ''' </summary>
    Private Sub chPrikKontrSer_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chPrikKontrSer.CheckedChanged
        If chPrikKontrSer.Checked = True Then
            chSiteRok.Checked = True
            VidiNevidiKontrSer(DaNe.Da)
            chVredn.Checked = False
            chAltKolic.Checked = False
            chAltKolic.Visible = False
        Else
            VidiNevidiKontrSer(DaNe.Ne)
            If optStandard.Checked = True Then
                chAltKolic.Visible = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only optStandard shows chVredn, chAltKolic and chNePrikPren, and checking it turns chVredn
    ''' and chDokCena on before AdjCheckedVredn applies the privilege limit. Leaving optStandard
    ''' clears and hides chVredn and chAltKolic.
    ''' </summary>
    Private Sub optStandard_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optStandard.CheckedChanged
        If optStandard.Checked = True Then
            chVredn.Visible = True
            chVredn.Checked = True
            chDokCena.Checked = True
            chAltKolic.Visible = True
            chNePrikPren.Visible = True
            AdjCheckedVredn()
        Else
            chVredn.Checked = False
            chVredn.Visible = False
            chAltKolic.Checked = False
            chAltKolic.Visible = False
            chNePrikPren.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Writes the filter into KontrSer by reference. It leaves KontrSer untouched when RokKontr is
    ''' empty or unrecognised, or when the "K" number is blank, so the caller resets it first. "R"
    ''' gives "RR&gt;" plus DatumVoStrDMY(Rok); "2" gives "DD&gt;" plus that date followed directly
    ''' by the number.
    ''' </summary>
    Private Sub NapraviKontrSer(ByRef KontrSer As String, ByVal Rok As Date, ByVal KontrBr As String)
        If RokKontr = "" Then Exit Sub
        If RokKontr = "R" Then
            KontrSer = "RR>" & DatumVoStrDMY(Rok)
        ElseIf RokKontr = "K" Then
            If KontrBr <> "" Then
                KontrSer = "KK>" & KontrBr
            End If
        ElseIf RokKontr = "2" Then
            KontrSer = "DD>" & DatumVoStrDMY(Rok) & KontrBr
        End If
    End Sub

    ''' <summary>
    ''' For "R" the number field is emptied and hidden; for "K" the date and chSiteRok are hidden;
    ''' for "2" everything is shown. An empty or unknown RokKontr hides everything even when showing
    ''' is requested. Hiding always empties txtKontrSer and unchecks chSiteRok.
    ''' </summary>
    Private Sub VidiNevidiKontrSer(ByVal Prikazi As DaNe)
        If Prikazi = DaNe.Da Then
            If RokKontr = "R" Then
                lblDatKontr.Visible = True
                txtDatKontr.Visible = True
                lblKontrSer.Visible = False
                txtKontrSer.Text = ""
                txtKontrSer.Visible = False
                chSiteRok.Visible = True
            ElseIf RokKontr = "K" Then
                lblDatKontr.Visible = False
                txtDatKontr.Visible = False
                lblKontrSer.Visible = True
                txtKontrSer.Visible = True
                chSiteRok.Checked = False
                chSiteRok.Visible = False
            ElseIf RokKontr = "2" Then
                lblDatKontr.Visible = True
                txtDatKontr.Visible = True
                lblKontrSer.Visible = True
                txtKontrSer.Visible = True
                chSiteRok.Visible = True
            Else
                lblDatKontr.Visible = False
                txtDatKontr.Visible = False
                lblKontrSer.Visible = False
                txtKontrSer.Text = ""
                txtKontrSer.Visible = False
                chSiteRok.Checked = False
                chSiteRok.Visible = False
            End If
        Else
            lblDatKontr.Visible = False
            txtDatKontr.Visible = False
            lblKontrSer.Visible = False
            txtKontrSer.Text = ""
            txtKontrSer.Visible = False
            chSiteRok.Checked = False
            chSiteRok.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Picking a date unchecks chSiteRok, so IzvrsiPrikaz builds the filter from that date.
    ''' </summary>
    Private Sub txtDatKontr_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatKontr.ValueChanged
        chSiteRok.Checked = False
    End Sub

    ''' <summary>
    ''' Must be set before the layout is drawn, because NacrtajEkran, DrugoLoad, IzvrsiPrikaz,
    ''' ImeInterno and DefMeniLevo all branch on it. Any value other than "K", "SAMB" or "KAMB"
    ''' takes the SpecAmb path in IzvrsiPrikaz.
    ''' </summary>
    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    ''' <summary>
    ''' If both SM_SM and SM_NAB are true, the bSM_SM branch wins in NacrtajEkran's If/ElseIf
    ''' chains.
    ''' </summary>
    Public Property SM_SM() As Boolean
        Get
            Return bSM_SM
        End Get
        Set(ByVal Value As Boolean)
            bSM_SM = Value
        End Set
    End Property

    ''' <summary>
    ''' DrugoLoad also tests this flag on its own when setting the chDanok default and the checked
    ''' radio option.
    ''' </summary>
    Public Property SM_NAB() As Boolean
        Get
            Return bSM_NAB
        End Get
        Set(ByVal Value As Boolean)
            bSM_NAB = Value
        End Set
    End Property

    ''' <summary>
    ''' "K" gets one list of keys and every other kind gets a second list; both lists start with an
    ''' empty entry.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        If sKojIzv = "K" Then
            Return New String() {"", "a-pregorg", "a-pregart", "a-tekzal", _
            "a-sostart", "a-pregtipdok", "a-analmatdok", _
            "a-ispfakt", "a-kalk"}
        Else
            Return New String() {"", "a-sost_ambalaza", "a-kart_ambalaza", _
            "a-spec_sostamb"}
        End If
    End Function

    ''' <summary>
    ''' Applies only when the user lacks the NabavniCeni privilege and KartVoBroeviAktPrivil is "D".
    ''' It leaves optStandard with chAltKolic checked and chVredn locked off, and hides the other
    ''' options and checkboxes. DrugoLoad, optStandard_CheckedChanged and optMagCeni_CheckedChanged
    ''' call it after turning chVredn on, so this limit is applied last.
    ''' </summary>
    Private Sub AdjCheckedVredn()
        If TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" _
            AndAlso TekParam.KartVoBroeviAktPrivil = "D" Then
            optNabCeni.Visible = False
            optNabVProdI.Visible = False
            optMagCeni.Visible = False
            chVredn.Checked = False
            chVredn.Enabled = False
            chAltKolic.Checked = True
            chRazCeni.Visible = False
            chPrikZbFakt.Visible = False
            chDanok.Visible = False
            chDokCena.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' txtArt gets the filter name first, then the PrivFilt object after RazresiPrivil has run for
    ''' this form and AktMoznost.
    ''' </summary>
    Private Sub PostaviPrivFilt()
        txtArt.PrivFiltIme = PrivFilt.IminjaPrivil.Artikl
        cPrivFilt = New PrivFilt
        cPrivFilt.RazresiPrivil(Me, AktMoznost)
        txtArt.PrivFiltObjekt = cPrivFilt
    End Sub


End Class
