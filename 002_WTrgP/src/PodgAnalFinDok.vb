''' <summary>
''' Collects filter settings for a financial document analysis and runs one of two reports from
''' IzvFin. The layout depends on sKojFin, set through KojFinDok: the value Standardna builds a
''' screen with extra filter fields, tabs and a group of report options, while any other value
''' builds a smaller screen with a checked list of scale values. NacrtajEkran places the controls,
''' DrugoLoad fills lists, sets defaults and applies privilege filters, and IzvrsiPrikaz reads the
''' controls, normalises their values and calls AnalFinDok or AnalFinDokNaplata. KojFinDok has to be
''' assigned before the screen is drawn, because NacrtajEkran and DrugoLoad both branch on it.
''' Validated and change handlers keep companion checkboxes in step with the fields they belong to.
''' </summary>
Public Class PodgAnalFinDok

    Inherits WTrgP.PodgOpst

    ''' <summary>
    ''' AktMoznost goes to the base constructor together with an empty string and True; the designer
    ''' controls are created only after the base class is set up.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub
    ''' <summary>
    ''' Created in PostaviPrivFilt and kept so that the privilege filter object lives as long as the
    ''' form.
    ''' </summary>
    Dim cPrivFilt As WTrgP.PrivFilt
    ''' <summary>
    ''' Read once, when the form is constructed, and trimmed; when it is not empty, the non-standard
    ''' layout pre-fills the two document type boxes in DrugoLoad.
    ''' </summary>
    Dim StoricMaxSifArt As String = TekParam.StoricMaxSifArt.Trim
    Dim KakovKomint As String
    Dim Koment() As String
    Dim sKade As String
    Dim sKoment As String
    Dim sImeRep As String
    Dim sNsl As String
    ''' <summary>
    ''' Layout and report selector, read and written through KojFinDok. Standardna picks the full
    ''' screen and AnalFinDok; Naplata also fills lstTipKup; any other value, including an unset
    ''' one, gets the short layout and AnalFinDokNaplata.
    ''' </summary>
    Dim sKojFin As String

    Protected Overrides Function ImeIzvestaj() As String

    End Function

    Protected Overrides Function PregledKadeDef() As String

        Return "G"


    End Function


    ''' <summary>
    ''' The order of the Dod* calls sets the on-screen order, because each call places its control
    ''' below the previous one in the current container. Conditional blocks add or leave out whole
    ''' rows depending on sKojFin.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()


        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-anal_fin_dok", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        ' Left panel: unit, document date range and document types, plus the report option group
        ' in standard mode.
        NovContainer(pnlLev)

        NovBezGroup()
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleMe("prazen", 10, lblch, chSite)

        ' The level filter and its companion checkbox exist only in standard mode; the checkbox
        ' starts hidden and Proveri reveals it.
        If sKojFin = "Standardna" Then
            DodPoleOpisMe("m-nivo", 6, lblNivo, txtNivo, lblImeNivo, 10)
            DodPoleMe("prazen", 15, lblKFNivo, chNivo)
        End If

        DodPoleOpisMe("p-TD", 6, lblTipDok, txtTipDok, lblImeTipDok, 10)
        DodPoleOpisMe("p-TD2", 6, lblTipDok2, txtTipDok2, lblImeTipDok2, 10)
        ZavrsiNovBezGroup()

        ' The radio group maps one to one onto the KakovReport values chosen in IzvrsiPrikaz;
        ' chStavki is added hidden and is shown only by the option handlers.
        If sKojFin = "Standardna" Then
            NovGroupRadio(grboxSelect, pnlLev, "prazen")
            DodPoleRadio("p-detalno", optDetalno)
            DodPoleRadio("p-po_den", optPoDen)
            DodPoleRadio("p-po_komint", optPoKomint)
            DodPoleRadio("p-po_den_i_komint", optPoDenPoKomint)
            DodPoleRadio("p-zb_ponal", optZbirPoNalozi)
            DodPoleRadio("p-zb_podatum", optZbirPoDatum)
            DodPoleRadio("p-po_orged", optPoOrgEd)
            DodPoleRadio("zb-po-kpodel1", optZbirPoKPodel1)
            DodPoleCheckBox("p-stavki", chStavki)
            ZavrsiGroupRadio(190)
        End If


        ' Right panel: a tab control whose first tab holds the partner range and the secondary
        ' filters.
        NovContainer(pnlDesen)
        NovTabCelAnchorGore(MojTabCel, 7 * 80)
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)

        NovContainer(MojTabOsnoven)

        NovGroup(grboxKomint, MojTabOsnoven, "komint")
        DodPoleOpis("od", 6, lblKomint, txtKomint, lblImeKomint, 10)
        DodPole("prazen", 15, lblChKomint, chKomint)
        NadoluTek(0.5)
        DodPoleOpis("do", 6, lblKomintDo, txtKomintDo, lblImeKomintDo, 10)
        DodPole("Ime", 6, lblIme, txtImeOd)
        DodPoleDesnoTxt(1, 6, lblIme, txtImeDo)
        ZavrsiGroup(400)


        NovGroup(grboxPodr, MojTabOsnoven, "prazen")
        ' txtPat is placed here only outside standard mode; standard mode places the same control
        ' on the extra filters tab instead, so it appears exactly once in either layout.
        If sKojFin <> "Standardna" Then
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-komerc"), 4, lblPatnik, txtPat, lblImePat, 10)
        End If
        DodPoleOpis("prazen", 4, lblSifraTip, txtSifraTip, lblImeSifraTip, 10)
        ' Standard mode takes a single customer type code in a text box, the other mode a checked
        ' list, which is read with DajCekiraniSoNavodnici in IzvrsiPrikaz.
        If sKojFin = "Standardna" Then
            DodPoleOpis(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
        Else
            DodPole(AltIm.NajdiOpcImeMaska("p-tip_kup"), 10, lblTipKup1, lstTipKup)
        End If
        ' The gap before chTipKup differs because the control above it is a one-line text box in
        ' one mode and a taller list in the other.
        If sKojFin = "Standardna" Then
            NadoluTekMe(0.3)
        Else
            NadoluTekMe(1.5)
        End If
        DodPole("prazen", 15, lblChTipKup, chTipKup)
        ' Only standard mode gets the order type, order number and order date filters; the other
        ' mode shows the scale list that IzvrsiPrikaz requires six checks in.
        If sKojFin = "Standardna" Then
            NadoluTek(0.5)
            DodPoleOpis("p-TN", 6, lblTipNal, txtTipNal, lblImeTipNal, 10)
            DodPole("m-brnal", 8, lblBrNalOd, txtBrNalOd)
            DodPoleDesnoTxt(1, 8, lblBrNalOd, txtBrNalDo)
            DodPole("m-datnal", 8, lblDatNalOd, txtDatNalOd)
            DodPoleDesnoTxt(1, 8, lblDatNalOd, txtDatNalDo)
            DodPole("prazen", 10, lblch1, chSite1)
        Else
            DodPole("p-vrem_skala", 10, lblSkala, lstSkala)
            NadoluTekMe(3)
        End If


        ZavrsiGroup(400)

        If sKojFin = "Standardna" Then
            NovBezGroup()
            DodPoleMe("m-brdok", 6, lblBrDok, txtBrDokOd)
            DodPoleMeDesnoTxt(1, 6, lblBrDok, txtBrDokDo)
            DodPoleOpisMe("m-kto", 8, lblKto, txtKto, lblImeKto, 10)
            DodPoleMe("prazen", 20, lblBezExt, chBezExt)
            DodPoleMe("prazen", 15, lblSoDDV, chSoDDV)
            DodPoleOpisMe("p-TipKom", 2, lblTipKomint, txtTipKomint, lblOpisTipKomint, 10)
            ZavrsiNovBezGroup()
        End If

        ' The document type tab exists in both modes; its list is combined with txtTipDok and
        ' txtTipDok2 in IzvrsiPrikaz.
        NovTabEden("p-TD", MojTabVtor, MojTabCel)
        NovContainer(MojTabVtor)
        NovBezGroup()
        DodPoleMe("p-TD", 16, lblTipDokLst, lstTipDok)
        ZavrsiNovBezGroup()

        ' Extra filters tab, standard mode only: salesperson, source, division, unit group and a
        ' multi-select list of units. The unit text box, the group box and this list are kept
        ' mutually exclusive by the Validated handlers.
        If sKojFin = "Standardna" Then
            NovTabEden("p-dr_filtri", MojTabOrgEd, MojTabCel)
            NovContainer(MojTabOrgEd)
            NovBezGroup()

            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 4, lblPatnik, txtPat, lblImePat, 10)
            DodPoleOpisMe("prazen", 2, lblIstTek, txtIstTek, lblOpisIstTek, 10)
            DodPoleMe("prazen", 15, lblNemaDiv, chNemaDiv)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-divizija"), 3, lblDivizija, txtDivizija, lblImeDivizija, 20)
            DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
            DodPoleMe("p-po_izbor", 10, lblLstOE, lstOrgEd)

            ZavrsiNovBezGroup()
        End If

        ' Five division code filters, each with a hidden companion checkbox that Proveri shows
        ' once a code is entered.
        NovTabEden("podelba", MojTabPodelba, MojTabCel)
        NovContainer(MojTabPodelba)
        NovBezGroup()
        DodPoleOpisMe("meni-kdr1", 6, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleMe("prazen", 15, lblChPod1, chPod1)
        NadoluTekMe(0.5)
        DodPoleOpisMe("meni-kdr2", 6, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleMe("prazen", 15, lblChPod2, chPod2)
        NadoluTekMe(0.5)
        DodPoleOpisMe("meni-kdr3", 6, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleMe("prazen", 15, lblChPod3, chPod3)
        NadoluTekMe(0.5)
        DodPoleOpisMe("podelba4", 6, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleMe("prazen", 15, lblChPod4, chPod4)
        NadoluTekMe(0.5)
        DodPoleOpisMe("podelba5", 6, lblPod5, txtPod5, lblImePod5, 10)
        DodPoleMe("prazen", 15, lblChPod5, chPod5)
        ZavrsiNovBezGroup()

        DefContainer()


    End Sub


    ''' <summary>
    ''' Runs after the controls exist: sets texts, defaults and list contents, then applies
    ''' privileges last so they act on the finished controls.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        ActiveControl = txtOrgEd

        chSite.Text = resTek.GetStrRob("p-check")
        chSite1.Text = resTek.GetStrRob("p-check")

        'lblOpisTipKomint 
        lblOpisTipKomint.Location = New Point(txtTipKomint.Left + 20, txtTipKomint.Top)
        lblOpisTipKomint.Text = resTek.GetStrRob("p-lblTipKom")

        ' The date is assigned before chSite1 is checked, because a change of txtDatNalOd runs the
        ' handler that clears chSite1; setting the check afterwards leaves it on, so order dates
        ' start unfiltered. txtOd gets no such follow-up, so the document date range starts active
        ' from the first day of the current year.
        txtDatNalOd.Value = DatVre.PrvDatumGod(Now)
        txtOd.Value = DatVre.PrvDatumGod(Now)
        chSite1.CheckState = 1

        optDetalno.Checked = True

        chKomint.Text = resTek.GetStrRob("p-kontra")
        chPod1.Text = resTek.GetStrRob("p-kontra")
        chPod2.Text = resTek.GetStrRob("p-kontra")
        chPod3.Text = resTek.GetStrRob("p-kontra")
        chPod4.Text = resTek.GetStrRob("p-kontra")
        chPod5.Text = resTek.GetStrRob("p-kontra")
        chTipKup.Text = resTek.GetStrRob("p-kontra")
        chBezExt.Text = resTek.GetStrRob("p-bez_ext")

        ' All companion checkboxes start hidden; Proveri and lstTipKup_Validated show them once
        ' their field has a value.
        chKomint.Visible = False

        chPod1.Visible = False
        chPod2.Visible = False
        chPod3.Visible = False
        chPod4.Visible = False
        chPod5.Visible = False
        chTipKup.Visible = False
        chNivo.Visible = False

        If sKojFin = "Naplata" Then
            lstTipKup.Height = 50
            lstTipKup.Width = 200
            lstTipKup.PopolniLista("Gtipkup")
        End If


        chNivo.Text = resTek.GetStrRob("p-kontra")

        ' Standard mode fills the document type list from the stored procedure sp_Matic_Pregled;
        ' the other mode fills it from the TipDok list source.
        If sKojFin = "Standardna" Then
            lstTipDok.PopolLstOdProcedura("sp_Matic_Pregled", "AnalKupDob", "D")
            lstOrgEd.Height = 100
            lstOrgEd.Width = 200
            lstOrgEd.PopolniLista("OrgEd")
        Else
            lstTipDok.PopolniLista("TipDok")
            If StoricMaxSifArt.Trim <> "" Then
                txtTipDok.Text = "301"
                txtTipDok2.Text = "306"
            End If
        End If
        lstTipDok.Height = 150
        lstTipDok.Width = 200

        chSoDDV.Text = resTek.GetStrRob("p-prik_danok")

        lstSkala.Height = 120
        ' PopolniListi must run before the SetItemChecked calls below, since the indexes refer to
        ' the items it adds.
        PopolniListi()

        chNemaDiv.Text = resTek.GetStrRob("p-bez_divizija")
        lblOpisIstTek.Text = resTek.GetStrRob("p-ist_tek")

        ' The source filter defaults to I.
        txtIstTek.Text = "I"
        chStavki.Visible = False

        ' Pre-checks exactly six scale items, the count IzvrsiPrikaz demands. With the order in
        ' PopolniListi, indexes 2, 10, 12, 13, 14 and 15 are the items with codes 3, 15, 35, 45,
        ' 60 and 75.
        If sKojFin <> "Standardna" Then
            lstSkala.SetItemChecked(2, True)
            lstSkala.SetItemChecked(10, True)
            lstSkala.SetItemChecked(12, True)
            lstSkala.SetItemChecked(13, True)
            lstSkala.SetItemChecked(14, True)
            lstSkala.SetItemChecked(15, True)
        End If

        grboxSelect.Top = grboxSelect.Top - 10

        PostaviPrivFilt()

    End Sub
    ''' <summary>
    ''' Puts focus back on txtOrgEd, the same control DrugoLoad focuses at load.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        ActiveControl = txtOrgEd
    End Sub

    ''' <summary>
    ''' Binds 25 items to lstSkala, each pairing a display text with a numeric code; getIme is shown
    ''' and getKod is the value. Three items (150, 210 and 240) use the code itself as text instead
    ''' of a resource string.
    ''' </summary>
    Private Sub PopolniListi()

        Dim MySkala As ArrayList
        MySkala = New ArrayList
        Dim lstskalaSIF As OpstChkListBox

        lstSkala.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)

        With MySkala
            .Add(New ArrListBox(resTek.GetStrRob("p-1"), "1"))
            .Add(New ArrListBox(resTek.GetStrRob("p-2"), "2"))
            .Add(New ArrListBox(resTek.GetStrRob("p-3"), "3"))
            .Add(New ArrListBox(resTek.GetStrRob("p-4"), "4"))
            .Add(New ArrListBox(resTek.GetStrRob("p-5"), "5"))
            .Add(New ArrListBox(resTek.GetStrRob("p-6"), "6"))
            .Add(New ArrListBox(resTek.GetStrRob("p-7"), "7"))
            .Add(New ArrListBox(resTek.GetStrRob("p-8"), "8"))
            .Add(New ArrListBox(resTek.GetStrRob("p-9"), "9"))
            .Add(New ArrListBox(resTek.GetStrRob("p-10"), "10"))
            .Add(New ArrListBox(resTek.GetStrRob("p-15"), "15"))
            .Add(New ArrListBox(resTek.GetStrRob("p-30"), "30"))
            .Add(New ArrListBox(resTek.GetStrRob("p-35"), "35"))
            .Add(New ArrListBox(resTek.GetStrRob("p-45"), "45"))
            .Add(New ArrListBox(resTek.GetStrRob("p-60"), "60"))
            .Add(New ArrListBox(resTek.GetStrRob("p-75"), "75"))
            .Add(New ArrListBox(resTek.GetStrRob("p-90"), "90"))
            .Add(New ArrListBox(resTek.GetStrRob("p-120"), "120"))
            .Add(New ArrListBox("150", "150"))
            .Add(New ArrListBox(resTek.GetStrRob("p-180"), "180"))
            .Add(New ArrListBox("210", "210"))
            .Add(New ArrListBox("240", "240"))
            .Add(New ArrListBox(resTek.GetStrRob("p-270"), "270"))
            .Add(New ArrListBox(resTek.GetStrRob("p-365"), "365"))
            .Add(New ArrListBox(resTek.GetStrRob("p-720"), "720"))
        End With

        lstskalaSIF = lstSkala
        With lstskalaSIF
            .DataSource = MySkala
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
            ' The same ArrayList is also handed to the list through DodeliEksternoArr, alongside
            ' the DataSource binding.
            .DodeliEksternoArr(MySkala)
        End With
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    ''' <summary>
    ''' Turns the screen state into report arguments. Checkboxes become DaNe flags (CheckState 1
    ''' means checked), ticked all checkboxes replace date ranges with empty strings, and the chosen
    ''' option becomes a KakovReport value. Only then is one of the two IzvFin calls made.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()

        Const Da As Boolean = True
        Dim PreztavNaKomint As DaNe = DaNe.Ne
        Dim Od As String
        Dim Do1 As String
        Dim DatNalOd As String
        Dim DatNalDo As String
        Dim i As Integer
        Dim ImeDo As String
        Dim MultiTipKup As DaNe = DaNe.Ne
        Dim C1 As DaNe = DaNe.Ne
        Dim C2 As DaNe = DaNe.Ne
        Dim C3 As DaNe = DaNe.Ne
        Dim C4 As DaNe = DaNe.Ne
        Dim C5 As DaNe = DaNe.Ne
        Dim NemaNivo As DaNe = DaNe.Ne
        Dim NemaDiv As DaNe = DaNe.Ne
        Dim BezExt As DaNe = DaNe.Ne
        ' Starts from the checked items of the document type list; the two single document type
        ' boxes are appended below.
        Dim TipDok As String = lstTipDok.DajCekirani
        Dim OrgEd As String = ""
        Dim DrOrgEd As String = ""
        Dim Nivo As String
        Dim GOrgEd As String = ""
        Dim DrKos As String = ""
        Dim SoDDV As DaNe = DaNe.Ne
        Dim sSkala As String = ""
        Dim StavkiPoew As DaNe = DaNe.Ne
        Dim StPrvaStrTabTrg As DaNe = DaNe.Ne
        Dim Dopolni As String = ""
        Dim Greska As Greski

        ' Outside standard mode the report refuses to run unless exactly six scale items are
        ' checked; with 5 or 7 a message is shown and nothing is called.
        If sKojFin <> "Standardna" Then
            'dali se odbrani 6-postavi
            If lstSkala.KolkuImaCekirani <> 6 Then
                Msg.Por("Odb6Stavki")
                Exit Sub
            Else
                sSkala = lstSkala.DajCekiraniPoNovo
            End If
        End If

        'True = da ima nekoja tip dok checked
        If lstTipDok.DaliECekirano = True Then
            ' With list items checked, each non-empty box is appended after a comma and space:
            ' list result plus 301 and 306 gives that result followed by ", 301, 306". With
            ' nothing checked the boxes alone build the string, so only 306 filled gives just 306.
            If txtTipDok.Text.Trim <> "" Then
                TipDok &= ", " & txtTipDok.Text.Trim
            End If
            If txtTipDok2.Text.Trim <> "" Then
                TipDok &= ", " & txtTipDok2.Text.Trim
            End If
        Else
            If txtTipDok.Text.Trim <> "" Then
                TipDok = txtTipDok.Text.Trim
                If txtTipDok2.Text.Trim <> "" Then
                    TipDok &= ", " & txtTipDok2.Text.Trim
                End If
            ElseIf txtTipDok2.Text.Trim <> "" Then
                TipDok = txtTipDok2.Text.Trim
            End If
        End If

        If chKomint.CheckState = 1 Then
            PreztavNaKomint = DaNe.Da
        End If
        If chTipKup.CheckState = 1 Then
            MultiTipKup = DaNe.Da
        End If
        If chPod1.CheckState = 1 Then
            C1 = DaNe.Da
        End If
        If chPod2.CheckState = 1 Then
            C2 = DaNe.Da
        End If
        If chPod3.CheckState = 1 Then
            C3 = DaNe.Da
        End If
        If chPod4.CheckState = 1 Then
            C4 = DaNe.Da
        End If
        If chPod5.CheckState = 1 Then
            C5 = DaNe.Da
        End If
        If chNivo.CheckState = 1 Then
            NemaNivo = DaNe.Da
        End If
        If chSoDDV.Checked = Da Then
            SoDDV = DaNe.Da
        End If
        If chStavki.Checked = Da Then
            StavkiPoew = DaNe.Da
        End If

        ' Ticking chNemaDiv also empties txtDivizija, so both values passed on agree.
        If chNemaDiv.Checked = Da Then
            NemaDiv = DaNe.Da
            txtDivizija.Text = ""
        End If

        ' CheckState 0 means the all box is off and the date range is passed as text; when it is
        ' on, both bounds are empty strings.
        If chSite.CheckState = 0 Then
            Od = Convert.ToString(txtOd.Value)
            Do1 = Convert.ToString(txtDo.Value)
        Else
            Od = ""
            Do1 = ""
        End If

        If chSite1.CheckState = 0 Then
            DatNalOd = Convert.ToString(txtDatNalOd.Value)
            DatNalDo = Convert.ToString(txtDatNalDo.Value)
        Else
            DatNalOd = ""
            DatNalDo = ""
        End If

        ' Codes 1, 2 and 9 select a specific partner type; any other text, including an empty box,
        ' selects Site.
        Dim mKakovTipKomint As WTrgP.SpecTipKomint
        If txtTipKomint.Text.Trim = "1" Then
            mKakovTipKomint = WTrgP.SpecTipKomint.Kupuvac
        ElseIf txtTipKomint.Text.Trim = "2" Then
            mKakovTipKomint = WTrgP.SpecTipKomint.Dobavuvac
        ElseIf txtTipKomint.Text.Trim = "9" Then
            mKakovTipKomint = WTrgP.SpecTipKomint.InterenDokument
        Else
            mKakovTipKomint = WTrgP.SpecTipKomint.Site
        End If

        ' If none of the options is checked, Vid keeps its default value.
        Dim Vid As WTrgP.KakovReport
        If optDetalno.Checked = Da Then
            Vid = WTrgP.KakovReport.Detalen
        ElseIf optPoDen.Checked = Da Then
            Vid = WTrgP.KakovReport.PoDen
        ElseIf optPoKomint.Checked = Da Then
            Vid = WTrgP.KakovReport.PoKomintent
        ElseIf optPoDenPoKomint.Checked = Da Then
            Vid = WTrgP.KakovReport.PoDenIPoKomintent
        ElseIf optZbirPoDatum.Checked = Da Then
            Vid = WTrgP.KakovReport.ZbirPoDatum
        ElseIf optZbirPoNalozi.Checked = Da Then
            Vid = WTrgP.KakovReport.ZbirPoNalozi
        ElseIf optPoOrgEd.Checked = Da Then
            Vid = WTrgP.KakovReport.PoOrgEd
        ElseIf optZbirPoKPodel1.Checked = Da Then
            Vid = WTrgP.KakovReport.PoPodelba1
        End If

        If chBezExt.CheckState = 1 Then
            BezExt = DaNe.Da
        End If

        'Namenet za regulirano popolnuvanje na praznatatr na imeto nazad do CMen
        If txtImeDo.Text.Trim <> "" Then
            ' Pads the upper name bound with z up to 25 characters so a range comparison includes
            ' every name starting with it; Abc becomes Abc followed by 22 z. A name of 25 or more
            ' characters gets no padding because the loop does not run.
            For i = 1 To (25 - Len(txtImeDo.Text.Trim()))
                Dopolni = Dopolni & "z"
            Next
        End If
        If txtImeDo.Text.Trim <> "" Then
            ImeDo = txtImeDo.Text.Trim & Dopolni

        ElseIf txtImeOd.Text.Trim <> "" Then
            ' With only a lower name given, the upper bound becomes that name padded the same way,
            ' so the range covers names beginning with it.
            For i = 1 To (25 - Len(txtImeOd.Text.Trim()))
                Dopolni = Dopolni & "z"
            Next
            ImeDo = txtImeOd.Text.Trim & Dopolni
        Else
            ImeDo = ""
        End If

        ' Only the non-standard call uses this list of checked customer types.
        Dim DrugastrTipKup As String = lstTipKup.DajCekiraniSoNavodnici()

        'izbor na dolgo prvo orged
        If lstOrgEd.DaliECekirano = True Then
            ' Checked units in the list take priority: both text boxes are emptied so the branch
            ' below falls through to the list.
            txtOrgEd.Text = ""
            txtGOrgEd.Text = ""
        End If

        ' Priority is a single unit code, then a unit group, then the checked list. For a group,
        ' DrOrgEd gets the units loaded by BazaGrOrg and DrKos the group code and name; if Podigni
        ' does not succeed, DrOrgEd stays empty but DrKos is still set.
        If txtOrgEd.Text.Trim <> "" Then
            OrgEd = txtOrgEd.Text.Trim
            DrOrgEd = ""
        ElseIf txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then
            Dim bazGrOrg As New BazaGrOrg
            With bazGrOrg
                If .Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, Greska) = Da Then
                    DrOrgEd = .DajNizaOrgEd
                End If
            End With
            DrKos = txtGOrgEd.Text.Trim & " " & lblGImeOrgEd.Text.Trim
            OrgEd = ""
        Else 'medju orgedinicite i checkirana
            OrgEd = ""
            DrOrgEd = lstOrgEd.DajCekirani
        End If

        If sKojFin = "Standardna" Then

            IzvFin.AnalFinDok(KadeIzv, OrgEd, Od, Do1, txtTipNal.Text.Trim, txtBrNalOd.Text.Trim, txtBrNalDo.Text.Trim, DatNalOd, DatNalDo, txtBrDokOd.Text.Trim, txtBrDokDo.Text.Trim, txtKto.Text.Trim, txtKomint.Text.Trim, PreztavNaKomint, mKakovTipKomint, Vid, txtTipKup.Text, MultiTipKup, txtPod1.Text, C1, txtPod2.Text, C2, BezExt, txtKomintDo.Text.Trim, txtImeOd.Text.Trim, ImeDo, txtNivo.Text.Trim, NemaNivo, txtPat.Text.Trim, TipDok, DrOrgEd, DrKos, txtPod3.Text, C3, txtPod4.Text, C4, txtPod5.Text, C5, txtSifraTip.Text, SoDDV, txtDivizija.Text, NemaDiv, txtIstTek.Text, StavkiPoew)

        Else 'ako e naplata
            ' This call takes txtOrgEd directly rather than the resolved OrgEd and DrOrgEd values,
            ' and passes the scale codes in sSkala.
            IzvFin.AnalFinDokNaplata(KadeIzv, txtOrgEd.Text.Trim, Od, Do1, txtKomint.Text.Trim, PreztavNaKomint, txtKomintDo.Text.Trim, txtImeOd.Text.Trim, ImeDo, DrugastrTipKup, MultiTipKup, txtPod1.Text, C1, txtPod2.Text, C2, txtPod3.Text, C3, txtNivo.Text.Trim, txtPat.Text.Trim, TipDok, txtPod4.Text, C4, txtPod5.Text, C5, txtSifraTip.Text, sSkala)
        End If


    End Sub

    ''' <summary>
    ''' Picking a document date unticks the all dates box so the chosen range takes effect.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged
        chSite.CheckState = 0
    End Sub

    Private Sub txtDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDo.ValueChanged
        chSite.CheckState = 0
    End Sub
    ''' <summary>
    ''' Same rule for the order date range and chSite1.
    ''' </summary>
    Private Sub txtDatNalOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalOd.ValueChanged
        chSite1.CheckState = 0
    End Sub

    Private Sub txtDatNalDo_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatNalDo.ValueChanged
        chSite1.CheckState = 0
    End Sub
    ''' <summary>
    ''' Returns eight entries for the base class's left menu; the first one is empty.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim sVrednostMeni(7) As String

        sVrednostMeni(0) = ""
        sVrednostMeni(1) = "a-ispfakt"
        sVrednostMeni(2) = "a-kalk"
        sVrednostMeni(3) = "a-analmatdok"
        sVrednostMeni(4) = "a-napl"

        sVrednostMeni(5) = "h-F8p"
        sVrednostMeni(6) = "h-F11"
        sVrednostMeni(7) = "h-F12"
        Return sVrednostMeni
    End Function
    ''' <summary>
    ''' Each of these handlers shows or hides the companion checkbox through Proveri when its field
    ''' loses focus.
    ''' </summary>
    Private Sub txtKomint_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKomint.Validated
        Proveri(txtKomint, chKomint)
    End Sub

    Private Sub txtPod1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod1.Validated
        Proveri(txtPod1, chPod1)
    End Sub

    Private Sub txtPod2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod2.Validated
        Proveri(txtPod2, chPod2)
    End Sub

    Private Sub txtPod3_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod3.Validated
        Proveri(txtPod3, chPod3)
    End Sub

    Private Sub txtPod4_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod4.Validated
        Proveri(txtPod4, chPod4)
    End Sub

    Private Sub txtPod5_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPod5.Validated
        Proveri(txtPod5, chPod5)
    End Sub
    Private Sub txtTipKup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipKup.Validated
        Proveri(txtTipKup, chTipKup)
    End Sub
    Private Sub txtNivo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtNivo.Validated
        Proveri(txtNivo, chNivo)
    End Sub
    ''' <summary>
    ''' Entering a unit group clears the single unit code and unchecks the unit list, so only one
    ''' unit filter is active; txtOrgEd_Validated does the reverse.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text.Trim <> "" Then
            txtOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text.Trim <> "" Then
            txtGOrgEd.Text = ""
            lstOrgEd.Decekiraj()
        End If
    End Sub
    ''' <summary>
    ''' Keeps the division code empty whenever the no-division box is ticked; IzvrsiPrikaz clears it
    ''' again before running.
    ''' </summary>
    Private Sub chNemaDiv_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chNemaDiv.Validated
        Const da As Boolean = True
        If chNemaDiv.Checked = da Then
            txtDivizija.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' A filled text box makes the checkbox visible without changing its state; an empty one
    ''' unchecks and hides it, so a hidden checkbox never passes Da. Nothing is returned.
    ''' </summary>
    Private Function Proveri(ByVal txt As System.Windows.Forms.TextBox, ByVal ch As OpstCheckBox) As String

        If txt.Text.Trim <> "" Then
            ch.Visible = True
        Else
            ch.CheckState = 0
            ch.Visible = False
        End If

    End Function
    ''' <summary>
    ''' Must be set before the form is drawn; any value other than Standardna or Naplata behaves as
    ''' the non-standard layout without the customer type list.
    ''' </summary>
    Public Property KojFinDok() As String
        Get
            Return sKojFin
        End Get

        Set(ByVal Value As String)
            sKojFin = Value
        End Set
    End Property
    ''' <summary>
    ''' Shows chTipKup, unchecked, as soon as any customer type is checked and stops looking; with
    ''' none checked it ends hidden.
    ''' </summary>
    Private Sub lstTipKup_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTipKup.Validated
        Dim i As Integer
        Const da As Boolean = True

        For i = 0 To lstTipKup.Items.Count - 1
            If lstTipKup.GetItemChecked(i) = da Then
                chTipKup.CheckState = 0
                chTipKup.Visible = True
                Exit For
            Else
                chTipKup.Visible = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Unlike the by-partner options, this shows the checkbox without checking it. Leaving the
    ''' option hides and unchecks it.
    ''' </summary>
    Private Sub optPoOrgEd_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPoOrgEd.CheckedChanged
        If optPoOrgEd.Checked = False Then
            chStavki.Visible = False
            chStavki.Checked = False
        Else
            chStavki.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Gives the five division boxes their privilege names first, because RazresiPrivil reads them
    ''' when it applies privileges to this form for AktMoznost.
    ''' </summary>
    Private Sub PostaviPrivFilt()

        txtPod1.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup1
        txtPod2.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup2
        txtPod3.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup3
        txtPod4.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup4
        txtPod5.PrivFiltIme = PrivFilt.IminjaPrivil.PodelKup5

        cPrivFilt = New WTrgP.PrivFilt
        cPrivFilt.RazresiPrivil(Me, AktMoznost)

    End Sub

    ''' <summary>
    ''' Choosing by partner shows chStavki already checked; leaving the option hides and unchecks
    ''' it.
    ''' </summary>
    Private Sub optPoKomint_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPoKomint.CheckedChanged
        If optPoKomint.Checked = False Then
            chStavki.Visible = False
            chStavki.Checked = False
        Else
            chStavki.Visible = True
            chStavki.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Same behaviour as optPoKomint_CheckedChanged, for the by-day-and-partner option.
    ''' </summary>
    Private Sub optPoDenPoKomint_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optPoDenPoKomint.CheckedChanged
        If optPoDenPoKomint.Checked = False Then
            chStavki.Visible = False
            chStavki.Checked = False
        Else
            chStavki.Visible = True
            chStavki.Checked = True
        End If
    End Sub

End Class
