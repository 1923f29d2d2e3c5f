''' <summary>
''' Builds a filter screen that runs a customer listing or, when KojIzv is "ETIK", prints customer
''' labels. NacrtajEkran lays out the filter fields for that mode and the TekParam settings.
''' DrugoLoad then fills the list boxes and sets the starting captions and visibility. The check and
''' Validated handlers show, hide or clear the dependent options as fields change. IzvrsiPrikaz
''' reads every filter, picks sort order, report kind and grouping, and passes them to
''' IzvMatic.PregKomint; in label mode it passes them to PecEtik instead, either as filters or as
''' label texts gathered from the lstKom grid into KojTekstEtiketa.
''' </summary>
Public Class PodgPregKomint

    Public Sub New(ByVal AktMoznost As String)
        ' Passes an empty first argument and AktMoznost to the base form; InitializeComponent then
        ' creates the designer controls that every method below uses.
        MyBase.New("", AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region " Deklaracii "

    ''' <summary>
    ''' Error provider that NacrtajEkran binds to this form.
    ''' </summary>
    Private GreskaProv As New ErrorProvider

    Private ProcitajKonfig As New Zemi


#Region " Static polinja "

    Private Shared sItem() As String

#End Region

    ''' <summary>
    ''' Label capacity of one sheet: the configured horizontal count times the vertical count, read
    ''' once when the form is built. With 3 across and 8 down it is 24, and IzvrsiPrikaz refuses a
    ''' starting label number above that.
    ''' </summary>
    Private MaxBrEtik As Integer = Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikHorK")) * Konv.TxtVoInt(Zemi.ZemiKonfig("BrEtikVertK"))

    ''' <summary>
    ''' Report mode set through KojIzv; "ETIK" switches layout, load and IzvrsiPrikaz into label
    ''' printing, and any other value gives the customer listing.
    ''' </summary>
    Private sKojPregl As String
#End Region

    ''' <summary>
    ''' Label texts collected from the lstKom grid when chPoIzbor is checked; PopolniObj appends to
    ''' it and IzvrsiPrikaz empties it after handing it to PecEtik.
    ''' </summary>
    Private KojTekstEtiketa() As TxtEtik

#Region " Datatype za prenos na tekstovite na etiketite "
    ''' <summary>
    ''' Texts for one label; PopolniObj fills only bImeart, bSif_bar and bImeObj, so the other
    ''' members keep their default empty or zero values.
    ''' </summary>
    Structure TxtEtik
        Dim bSif_art As String
        Dim bImeart As String
        Dim bSif_bar As String
        Dim bSifraKup As String
        Dim bImeObj As String
        Dim bCena As Double
        Dim bCenaBezDDV As Double
        Dim bCenaSoDDV As Double
        Dim bCenaPak As Double
        Dim bImaKomerc As Double
        Dim bDDVProc As Double
    End Structure
#End Region

    ''' <summary>
    ''' True while txtSifKom or txtObj has focus; MozePreviewNavig reads it.
    ''' </summary>
    Private bGridAktiven As Boolean = False

    ''' <summary>
    ''' Adds rows in a fixed order: the left panel with the main filter tab and the partition tab,
    ''' then the right panel with the period and activity options, the column and grouping lists for
    ''' the listing, and the customer selection grid in label mode. sKojPregl, TekParam.PosebniMaski
    ''' and TekParam.KomintPat decide which rows are added.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        Dim TipNumFontGolem As New Font(TekProm.fontTekNum, 10)
        Dim TipTxtFontGolem As New Font(TekProm.fontTek, 10)
        OpstiPodatociForma("meni-art", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        If sKojPregl = "ETIK" Then
            ' The printer caption and the cmdExcel button are added to the form only in label
            ' mode.
            Me.Controls.AddRange(New Control() {lblStampac, cmdExcel})
        End If

        'PRVA LINIJA
        NovContainer(pnlLev)
        NovTabCelFixSir(MojTabCel, 390, 420)
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        NovContainer(MojTabOsnoven)
        NovBezGroup()
        NadoluTekMe()
        DodPoleMe("meni-komint", 6, lblKomint, txtKomintOd)
        DodPoleMeDesnoTxt(1, 6, lblKomint, txtKomintDo)
        DodPoleMe("prazen", 30, lblImeKomintOd, lblImeKomintOd)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-grad"), 4, lblGrad, txtGrad, lblImeGrad, 10)
        DodPoleOpisMe("m-region", 4, lblRegion, txtRegion, lblImeRegion, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("m-patnik"), 6, lblPatnik, txtPat, lblImePat, 10)

        ' This row exists only for labels; txtPat_Validated shows the box once txtPat holds a
        ' value.
        If sKojPregl = "ETIK" Then
            DodPoleMe("prazen", 20, lblPatOdObj, chPatOdObj)
        End If

        ' The OTKUP variant leaves out the p-tip_kup filter and the chPoObj option.
        If TekParam.PosebniMaski <> PosebniMaskiMozni.OTKUP Then
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-tip_kup"), 11, lblTipKup, txtTipKup, lblImeKup, 10)
            DodPoleMe("prazen", 20, lblPoObj, chPoObj)
        End If

        ' Listing mode gets the change-date range, the sort list and the price and chKomStr
        ' options; label mode gets the margin, the label count and the starting label number
        ' instead.
        If sKojPregl <> "ETIK" Then
            DodPoleMe("dat_izm", 8, lblDatIzmOd, txtDatIzmOd)
            DodPoleMeDesnoTxt(1, 8, lblDatIzmOd, txtDatIzmDo)
            DodPoleMe("prazen", 10, lblch1, chSite1)

            If TekParam.PosebniMaski = PosebniMaskiMozni.OTKUP Then
                DodPoleMe("p-podr", 10, lblPodr, lstPodr)

            Else
                DodPoleMe("mp-KojaCena", 5, lblKojaCena, txtKojaCena)
                DodPoleMe("p-podr", 10, lblPodr, lstPodr)


                DodPoleMe("prazen", 20, lblKomStr, chKomStr)

            End If
        Else
            DodPoleMe("p-lmarg", 5, lblLMarg, txtLMarg)
            DodPoleMe("p-br_lab", 5, lblBrEtik, txtBrEtik)
            DodPoleMe("p-poc_od", 5, lblOdEtikBr, txtOdEtikBr)

        End If

        ZavrsiNovBezGroup()
        ' Seven partition filters, each followed by its p-kontra checkbox; DrugoLoad hides each
        ' checkbox until Proveri finds text in the paired field.
        NovTabEden("p-pod_kom", MojTabPodelba, MojTabCel)
        NovContainer(MojTabPodelba)
        NovBezGroup()
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr1"), 4, lblPod1, txtPod1, lblImePod1, 10)
        DodPoleMe("prazen", 15, lblChPod1, chKPod1)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr2"), 4, lblPod2, txtPod2, lblImePod2, 10)
        DodPoleMe("prazen", 15, lblChPod2, chKPod2)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("meni-kdr3"), 4, lblPod3, txtPod3, lblImePod3, 10)
        DodPoleMe("prazen", 15, lblChPod3, chKPod3)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba4"), 4, lblPod4, txtPod4, lblImePod4, 10)
        DodPoleMe("prazen", 15, lblChPod4, chKPod4)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba5"), 4, lblPod5, txtPod5, lblImePod5, 10)
        DodPoleMe("prazen", 15, lblChPod5, chKPod5)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba6"), 4, lblPod6, txtPod6, lblImePod6, 10)
        DodPoleMe("prazen", 15, lblChPod6, chKPod6)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("podelba7"), 4, lblPod7, txtPod7, lblImePod7, 10)
        DodPoleMe("prazen", 15, lblChPod7, chKPod7)

        ZavrsiNovBezGroup()
        NovContainer(pnlDesen)
        NovBezGroup()



        NadoluTekMe()
        ' txtOd and txtDo start hidden; chKlMesec_CheckStateChanged shows them.
        DodPoleMe("prazen", 20, lblKlMesec, chKlMesec)
        DodPoleMe("p-mes_oddo", 3, lblOd, txtOd)
        DodPoleMeDesnoTxt(1, 3, lblOd, txtDo)

        DodPoleMe("prazen", 20, lblSamoAkt, chSamoAkt)

        DodPoleMe("p-period_od", 10, lblDatum, txtDatum)
        If TekParam.KomintPat = "K" Then
            DodPoleMe("prazen", 20, lblKomKomerc, chKomKomerc)
        End If
        ZavrsiNovBezGroup()
        ' The column list and the group-by list exist only in listing mode; IzvrsiPrikaz reads
        ' both through DajCekirani.
        If sKojPregl <> "ETIK" Then
            NovGroup(grboxDesno, "prazen")
            DodPole("p-prik", 10, lblItems, lstItems)
            NadoluTekMe(5)
            DodPole("p-group_by", 10, lblGroupBy, lstGroupBy)
            ZavrsiGroup(390)


        End If

        NovBezGroup()

        If sKojPregl <> "ETIK" Then

            NadoluTekMe(1.8)

        End If

        DodPoleOpisMe("m-kanalprod", 4, lblSifraTip, txtSifraTip, lblImeSifraTip, 10)

        DodPoleOpisMe("m-nivo", 4, lblNivo, txtNivo, lblImeNivo, 10)

        If sKojPregl <> "ETIK" Then

            DodPoleMe(AltIm.NajdiOpcImeMaska("m-vidprodobj"), 19, lblVidProdObj, lstVidProdObj)

        End If
        DodPoleMe("m-aktiven", 2, lblAktKom, txtAktKom, lblDodAktKom, "m-dod-dane")
        If sKojPregl = "ETIK" Then
            DodPoleMe("p-aktivni", 2, lblAktObj, txtAktObj, lblDodAktObj, "m-dod-dane")
        End If
        DodPoleMe("mp-moze-ispor", 2, lblMozeIspor, txtMozeIspor, lblDodMozeIspor, "m-dod-dane")
        ' In label mode an editable four-column grid lets the user pick customers and objects, one
        ' per row. Each column is edited through the text box given to DodajKolona, and those
        ' editors are added to pnlDesen along with the grid.
        If sKojPregl = "ETIK" Then

            DodPoleMe("meni-komint", 10, lblPoIzbor, chPoIzbor)
            lstKom = New NasLstEd("lpop", 10, 320, 385, 200, Nothing, True, TipNumFontGolem, TipTxtFontGolem)
            With lstKom
                .PocniCrtanje()
                .DodajKolona("Sifra", resTek.GetStrRob("Sifra"), txtSifKom, 60, False, Nothing)
                .DodajKolona("Ime", resTek.GetStrRob("Ime"), txtImeKom, 160, True, Nothing)
                .DodajKolona("Obj", resTek.GetStrRob("m-obj"), txtObj, 35, False, Nothing)
                .DodajKolona("ImeObj", resTek.GetStrRob("prazen"), txtImeObj, 110, True, Nothing)
                .DodajRedica()
                .ZavrsiCrtanje()
                .PostaviCallBackRutini(AddressOf OdiVoNovRed)
                ' Focus handlers are attached after the row callback is registered and before the
                ' grid is started.
                DodajHandleri()
                .Pocni()
            End With
            lstKom.MozeBrisenjeRed = True
            pnlDesen.Controls.AddRange(New Control() {lstKom, txtSifKom, txtImeKom, txtObj})
        End If
        ZavrsiNovBezGroup()

        DefContainer()
    End Sub
    ''' <summary>
    ''' Only the code editor and the object editor track focus; the name editors leave bGridAktiven
    ''' unchanged.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtSifKom.Enter, AddressOf Pole_Enter1
        AddHandler txtObj.Enter, AddressOf Pole_Enter1
        AddHandler txtSifKom.Leave, AddressOf Pole_Enter
        AddHandler txtObj.Leave, AddressOf Pole_Enter
    End Sub

    ''' <summary>
    ''' Attached to the Leave event of both editors, so leaving either one allows preview navigation
    ''' again.
    ''' </summary>
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = False

    End Sub
    ''' <summary>
    ''' Attached to the Enter event of both editors.
    ''' </summary>
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = True

    End Sub
    ''' <summary>
    ''' Returns False while a grid code or object field is active, since Pole_Enter1 sets the
    ''' flag on enter and Pole_Enter clears it on leave.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If

    End Function
    ''' <summary>
    ''' Row-change callback for lstKom; it returns True for every row index.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Runs after the layout. It fills the sort and column lists, sets captions from resources and
    ''' sets the starting visibility that the check and Validated handlers later toggle.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtKomintOd

        PopolniPodr()
        PopolniItems()
        lstItems.Width = 200
        lstItems.Height = 150

        lstGroupBy.Width = 200
        lstGroupBy.Height = 75

        chPrikSlika.Text = resTek.GetStrRob("prik-slika")
        lblImeKomintOd.Left = txtKomintOd.Left
        chSamoAkt.Text = resTek.GetStrRob("p-klient_soprom_od")
        chKomStr.Text = resTek.GetStrRob("p-komint_strana")
        ' The active-since date defaults to the first date of the current year and stays hidden
        ' until chSamoAkt is checked.
        txtDatum.Value = PrvDatumGod(Now)
        txtDatum.Visible = False
        lblDatum.Visible = False
        chKlMesec.Text = resTek.GetStrRob("p-kl_sekoj_mes")
        grboxDesno.Height = 270
        lblImeKomintOd.Left = lblKomint.Left
        lblOd.Visible = False
        txtOd.Visible = False
        txtDo.Visible = False

        ' Label mode turns the run button into a print button with an icon from the program
        ' folder, sets txtBrEtik to 1 and the margin to 0, and shows the configured printer name
        ' 30 pixels above the print button.
        If sKojPregl = "ETIK" Then
            cmdPrikazi.Image = Image.FromFile(PatekaExe + "printers2.ico")
            cmdPrikazi.Text = resTek.GetStrRob("p-pecati")
            txtBrEtik.Text = "1"
            txtLMarg.Text = "0"
            grpKadePrikazi.Visible = False
            With lblStampac
                .Text = Zemi.ZemiKonfig("Stampac")
                .Left = cmdPrikazi.Left
                .Top = cmdPrikazi.Top - 30
                .BackColor = Color.FromArgb(204, 232, 214)
                .Font = New Font("Tahoma", 10, FontStyle.Bold)
                .Width = 200
                .Height = 20
            End With
            With cmdExcel
                ' The Excel button sits 10 pixels to the right of cmdKraj and has the same size.
                .Location = New System.Drawing.Point(cmdKraj.Left + cmdKraj.Width + 10, cmdKraj.Top)
                .Size = New System.Drawing.Size(cmdKraj.Width, cmdKraj.Height)
                .Text = resTek.GetStrRob("ekran")
                .TabStop = False
                .BackColor = Color.FromArgb(189, 189, 214)
                .FlatStyle = FlatStyle.Popup
                .TextAlign = ContentAlignment.MiddleCenter
            End With
        End If
        chPoIzbor.Text = resTek.GetStrRob("p-po_izbor")
        If sKojPregl = "ETIK" Then
            chPoObj.Text = resTek.GetStrRob("p-barkod_soobj")
        Else
            chPoObj.Text = resTek.GetStrRob("p-po_obj")
        End If
        lblPoObj.Visible = False
        lblKomStr.SendToBack()
        ' In the Telnevex variant chKomStr is forced off and hidden, so IzvrsiPrikaz never chooses
        ' the detailed report there.
        If TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex Then
            chKomStr.Checked = False
            chKomStr.Visible = False
            lblKomStr.Visible = False
        End If
        chKPod1.Text = resTek.GetStrRob("p-kontra")
        chKPod2.Text = resTek.GetStrRob("p-kontra")
        chKPod3.Text = resTek.GetStrRob("p-kontra")
        chKPod4.Text = resTek.GetStrRob("p-kontra")
        chKPod5.Text = resTek.GetStrRob("p-kontra")


        chKPod6.Text = resTek.GetStrRob("p-kontra")

        chKPod7.Text = resTek.GetStrRob("p-kontra")
        chKomKomerc.Text = resTek.GetStrRob("p-komkomerc")
        ' These stay hidden until Proveri sees a value in the paired partition field.
        chKPod1.Visible = False
        chKPod2.Visible = False
        chKPod3.Visible = False
        chKPod4.Visible = False
        chKPod5.Visible = False
        chKPod6.Visible = False
        chKPod7.Visible = False


        ' Screen output is preselected for the OTKUP variant or when the maska_grid_pregl setting
        ' is "G".
        If TekParam.PosebniMaski = PosebniMaskiMozni.OTKUP OrElse TekParam.ZemiStr("maska_grid_pregl") = "G" Then

            btnEkran.Checked = True

        End If

        ' Setting txtDatIzmOd fires txtDatIzmDo_ValueChanged, which clears chSite1, so chSite1
        ' must be checked after the date is set.
        txtDatIzmOd.Value = PrvDatumGod(Now)
        chSite1.Text = resTek.GetStrRob("p-check")
        chSite1.CheckState = CheckState.Checked


        chPrikSlika.Text = resTek.GetStrRob("prik-slika")

        With lblAktObj
            .Text += "  " + resTek.GetStrRob("meni-obj")
        End With
        chPatOdObj.Text = resTek.GetStrRob("pat-odobj")
        ' Stays hidden until txtPat_Validated sees a value in label mode.
        chPatOdObj.Visible = False

    End Sub

    Protected Overrides Sub NaknPoPotv()
        ' Focus returns to the first customer code after confirmation.
        Me.ActiveControl = txtKomintOd

    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)

    End Function
    ''' <summary>
    ''' Sort choices with the values Sifra, Ime and Grad; IzvrsiPrikaz maps positions 0, 1 and 2 to
    ''' sort by code, name and city.
    ''' </summary>
    Private Sub PopolniPodr()
        Dim arrIzvor As New ArrayList
        lstPodr.Font = New Font(TekProm.fontTekNum, 9)
        With arrIzvor
            .Add(New ArrListBox(resTek.GetStrRob("Sifra"), "Sifra"))
            .Add(New ArrListBox(resTek.GetStrRob("Ime"), "Ime"))
            .Add(New ArrListBox(resTek.GetStrRob("p-grad"), "Grad"))
        End With
        With lstPodr
            .DataSource = arrIzvor
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With

    End Sub

    ''' <summary>
    ''' Fills two sources: the output columns and a shorter group-by set. Each entry's value
    ''' (getKod) is what DajCekirani writes into the selection string, and getIme is the caption
    ''' shown.
    ''' </summary>
    Private Sub PopolniItems()
        Dim arrIzvor, arrGroupBY As New ArrayList
        With arrIzvor
            .Add(New ArrListBox("Sopstvenik", "Sopstvenik"))
            .Add(New ArrListBox("Ime 2", "ImeKup2"))
            .Add(New ArrListBox("Adresa", "Adresa"))
            .Add(New ArrListBox("Po{ta", "Posta"))
            .Add(New ArrListBox("Mesto", "SMesto"))
            .Add(New ArrListBox("Zemja", "Zemja"))
            .Add(New ArrListBox("Telefon", "Telefon"))
            .Add(New ArrListBox("Telefon 2", "Tel1"))
            .Add(New ArrListBox("Faks", "Fax"))
            .Add(New ArrListBox("El. po{ta", "EMail"))
            .Add(New ArrListBox("Internet strana", "AdrWeb"))
            .Add(New ArrListBox("Dano~en broj", "Danocen"))
            .Add(New ArrListBox("Banka", "Banka"))
            .Add(New ArrListBox("Banka 2", "Banka2"))
            .Add(New ArrListBox("@iro smetka", "Ziro"))
            .Add(New ArrListBox("@iro smetka 2", "Ziro2"))
            .Add(New ArrListBox("Patnik", "ImePat"))
            .Add(New ArrListBox("Grad", "ImeGrad"))
            .Add(New ArrListBox("Tip na kupuva~", "ImeTipKup"))
            .Add(New ArrListBox("Region", "ImeRegion"))
            .Add(New ArrListBox("Nivo", "ImeNivo"))
            .Add(New ArrListBox("Podelba 1", "Ime_1K"))
            .Add(New ArrListBox("Podelba 2", "Ime_2K"))
            .Add(New ArrListBox("Podelba 3", "Ime_3K"))
            .Add(New ArrListBox("Podelba 4", "Ime_4K"))
            .Add(New ArrListBox("Podelba 5", "Ime_5K"))

            .Add(New ArrListBox("Rabat", "Uces"))

            .Add(New ArrListBox("Cenovnik", "KojaCena"))
            .Add(New ArrListBox("Broj na poseti", "BrPoseti"))
            .Add(New ArrListBox("Direkten distributer", "DirDistr"))
            .Add(New ArrListBox("Zema od", "ZemaOd"))
            .Add(New ArrListBox("Zabele{ka", "Zabeleska"))
            .Add(New ArrListBox("Aktiven", "Aktiven"))
            .Add(New ArrListBox("Br. na prod. mesta", "BrProdMesta"))
            .Add(New ArrListBox("Br. na aktivni prod. mesta", "BrAktProdMesta"))
            .Add(New ArrListBox("Mo`e isporaka", "MozeIsporaka"))
            .Add(New ArrListBox("Kasa", "Kasa"))
            .Add(New ArrListBox("Rok", "Rok_Dosp"))

            .Add(New ArrListBox("Dogovor broj", "DogovorBroj"))
            .Add(New ArrListBox("Dogovor za sorabotka", "BRIZJAVA"))
            .Add(New ArrListBox("Patnik 2", "ImePat2"))
            .Add(New ArrListBox("Mati~en broj", "MatBr"))
            .Add(New ArrListBox("Limit na dolg", "Limit_Dolzi"))
            .Add(New ArrListBox("Aneks1", "Aneks1"))
            .Add(New ArrListBox("Aneks2", "Aneks2"))
            .Add(New ArrListBox("m2", "m2"))
            .Add(New ArrListBox("Skr. oznaka", "SkrOznaka"))


        End With
        With arrGroupBY
            .Add(New ArrListBox("Sopstvenik", "Sopstvenik"))
            .Add(New ArrListBox("Mesto", "SMesto"))
            .Add(New ArrListBox("Zemja", "Zemja"))
            .Add(New ArrListBox("Banka", "Banka"))
            .Add(New ArrListBox("Banka 2", "Banka2"))
            .Add(New ArrListBox("Patnik", "ImePat"))
            .Add(New ArrListBox("Grad", "ImeGrad"))
            .Add(New ArrListBox("Tip na kupuva~", "ImeTipKup"))
            .Add(New ArrListBox("Region", "ImeRegion"))
            .Add(New ArrListBox("Nivo", "ImeNivo"))
            .Add(New ArrListBox("Podelba 1", "Ime_1K"))
            .Add(New ArrListBox("Podelba 2", "Ime_2K"))
            .Add(New ArrListBox("Podelba 3", "Ime_3K"))
            .Add(New ArrListBox("Podelba 4", "Ime_4K"))
            .Add(New ArrListBox("Podelba 5", "Ime_5K"))
            .Add(New ArrListBox("Podelba 6", "Ime_6K"))
            .Add(New ArrListBox("Podelba 7", "Ime_7K"))
            .Add(New ArrListBox("Rabat", "Uces"))
            .Add(New ArrListBox("Rok", "Rok_Dosp"))
            .Add(New ArrListBox("Kasa", "Kasa"))
            .Add(New ArrListBox("Cenovnik", "KojaCena"))
            .Add(New ArrListBox("Broj na poseti", "BrPoseti"))
            .Add(New ArrListBox("Direkten distributer", "DirDistr"))

            .Add(New ArrListBox("Aktiven", "Aktiven"))
            .Add(New ArrListBox("Br. na prod. mesta", "BrProdMesta"))
            .Add(New ArrListBox("Br. na aktivni prod. mesta", "BrAktProdMesta"))
            .Add(New ArrListBox("Mo`e isporaka", "MozeIsporaka"))
            .Add(New ArrListBox("Rok", "Rok_Dosp"))

            .Add(New ArrListBox("Skr. oznaka", "SkrOznaka"))

        End With
        With lstItems
            .DataSource = arrIzvor
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
        With lstGroupBy
            .DataSource = arrGroupBY
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With

    End Sub

    ''' <summary>
    ''' Reads all filters and runs either the listing or label printing. A failed check shows a
    ''' message and returns before anything runs.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        ' redis and RowItem are passed to PregKomint as they are; RowItem equals the number of
        ' 60-character blocks DajCekirani writes into RCheck.
        Dim redis As Integer = 9
        Dim RowItem As Integer = lstItems.Items.Count
        Dim RCheck As String
        Dim KakoPodreduvaj As Podreduvanje
        Dim KakovPregled As KakovReport
        Dim DoDatumIzmena, OdDatumIzmena As String
        Dim DaliKlMesec As DaNe
        Dim txDodGroup As String = ""
        Dim LeftMargin As Integer
        Dim BrEtik As Integer


        Dim DaliPotvPoObj As DaNe = DaNe.Ne
        Dim PoVidProd As String = lstVidProdObj.SelektiranaSifra.Trim
        Dim VidProdObj As String = Konv.ObjVoStr(cboUDF.SelectedValue)
        Dim DaliKontra1 As DaNe = DaNe.Ne
        Dim DaliKontra2 As DaNe = DaNe.Ne
        Dim DaliKontra3 As DaNe = DaNe.Ne
        Dim DaliKontra4 As DaNe = DaNe.Ne
        Dim DaliKontra5 As DaNe = DaNe.Ne
        Dim DaliKontra6 As DaNe = DaNe.Ne
        Dim DaliKontra7 As DaNe = DaNe.Ne
        Dim DaliKomKomerc As String = "N"
        Dim PatDaliObj As DaNe = DaNe.Ne

        If sKojPregl <> "ETIK" Then


            ' The item at TopIndex is selected, and TopIndex 0, 1 or 2 picks sort by code, name or
            ' city. Any other value leaves KakoPodreduvaj at its default.
            Dim NewIYPodr As Integer = lstPodr.TopIndex
            lstPodr.SetSelected(NewIYPodr, True)
            If lstPodr.TopIndex = 0 Then
                KakoPodreduvaj = Podreduvanje.PoSifra
            ElseIf lstPodr.TopIndex = 1 Then
                KakoPodreduvaj = Podreduvanje.PoIme
            ElseIf lstPodr.TopIndex = 2 Then
                KakoPodreduvaj = Podreduvanje.PoGrad
            End If
            ' No checked columns gives the standard report, or the detailed one when chKomStr is
            ' checked. Any checked column gives the dynamic report, and RCheck then describes the
            ' columns.
            If Not lstItems.DaliECekirano Then
                If chKomStr.Checked = False Then
                    KakovPregled = KakovReport.Standarden
                Else
                    KakovPregled = KakovReport.Detalen
                End If
            Else
                KakovPregled = KakovReport.Dinamicki
                RCheck = DajCekirani(lstItems)

            End If

            ' Only one group-by column is allowed. Choosing one changes the report kind to grouped
            ' and requires at least one output column.
            If lstGroupBy.KolkuImaCekirani > 1 Then
                Msg.Por("OdbEdenGroup")
                Exit Sub
            ElseIf lstGroupBy.KolkuImaCekirani = 1 Then
                KakovPregled = KakovReport.DinamickiGrupiran
                txDodGroup = DajCekirani(lstGroupBy)
                ' DajCekirani separates blocks with commas and fills unchecked ones with spaces,
                ' so removing the commas and trimming leaves only the checked block. For value
                ' "SMesto" and caption "Mesto" the result is "SMesto", then 49 spaces, then
                ' "Mesto".
                txDodGroup = Replace(txDodGroup, ",", "").Trim
                If lstItems.KolkuImaCekirani < 1 Then
                    Msg.Por("OdbBaremEden")
                    Exit Sub
                End If

            Else
                txDodGroup = ""
            End If

        Else
            ' In label mode the margin and the label count are read from text. A starting label
            ' beyond MaxBrEtik is rejected, for example 25 on a 24-label sheet.
            LeftMargin = Konv.ObjVoInt(txtLMarg.Text)
            BrEtik = Konv.ObjVoInt(txtBrEtik.Text)
            If Konv.ObjVoInt(txtOdEtikBr.Text) > MaxBrEtik Then
                Msg.Por("PomalBroj")
                Exit Sub
            End If
        End If

        'Podgotovi gi inputs-ite

        Dim AktivniKomint As String = "N"
        ' Both flags stay "N" unless chSamoAkt is checked; then the first becomes "D" and the
        ' chosen date text replaces "N" in the second.
        Dim DatumKomintAkt As String = "N"
        If chSamoAkt.CheckState = CheckState.Checked Then
            AktivniKomint = "D"
            DatumKomintAkt = txtDatum.Value.ToString
        End If

        If chKlMesec.CheckState = CheckState.Checked Then
            DaliKlMesec = DaNe.Da
        Else
            DaliKlMesec = DaNe.Ne
        End If
        ' In the listing this is sent as DaliPotvPoObj. In label mode its caption is
        ' p-barkod_soobj, and PopolniObj also reads it directly to build the barcode text.
        If chPoObj.Checked = True Then
            DaliPotvPoObj = DaNe.Da
        End If


        ' Each p-kontra checkbox sets its own DaNe flag. Proveri unchecks a box whenever its
        ' partition field is left blank, so a flag is Da only when that field has a value.
        If chKPod1.Checked = True Then
            DaliKontra1 = DaNe.Da
        End If

        If chKPod2.Checked = True Then
            DaliKontra2 = DaNe.Da
        End If

        If chKPod3.Checked = True Then
            DaliKontra3 = DaNe.Da
        End If

        If chKPod4.Checked = True Then
            DaliKontra4 = DaNe.Da
        End If

        If chKPod5.Checked = True Then
            DaliKontra5 = DaNe.Da
        End If

        If chKPod6.Checked = True Then
            DaliKontra6 = DaNe.Da
        End If

        If chKPod7.Checked = True Then
            DaliKontra7 = DaNe.Da
        End If

        ' When chSite1 is checked the change dates stay unset, so PregKomint receives no
        ' change-date range.
        If chSite1.Checked = False Then
            OdDatumIzmena = txtDatIzmOd.Value.ToString
            DoDatumIzmena = txtDatIzmDo.Value.ToString

        End If
        If chKomKomerc.Checked = True Then
            DaliKomKomerc = "D"
        End If
        If chPatOdObj.Checked = True Then
            PatDaliObj = DaNe.Da
        End If
        ' In the listing every filter goes to IzvMatic.PregKomint, together with KadeIzv from the
        ' base form.
        If sKojPregl <> "ETIK" Then
            IzvMatic.PregKomint(KadeIzv, txtKomintOd.Text.Trim, txtKomintDo.Text.Trim, _
            txtPod1.Text.Trim, txtPod2.Text.Trim, txtGrad.Text.Trim, KakoPodreduvaj, _
            RCheck, KakovPregled, redis, RowItem, txDodGroup, AktivniKomint, _
            DatumKomintAkt, DaliKlMesec, txtOd.Text.Trim, _
            txtDo.Text.Trim, txtPat.Text.Trim, txtTipKup.Text.Trim, txtPod3.Text, _
            txtPod4.Text, txtPod5.Text, txtSifraTip.Text, _
            txtKojaCena.Text, txtRegion.Text, txtNivo.Text, txtAktKom.Text, _
            txtMozeIspor.Text, DaliPotvPoObj, PoVidProd, VidProdObj, txtPod6.Text, _
            txtPod7.Text, DaliKontra1, DaliKontra2, DaliKontra3, DaliKontra4, _
            DaliKontra5, DaliKontra6, DaliKontra7, OdDatumIzmena, DoDatumIzmena, DaliKomKomerc)
        Else


            ' Without chPoIzbor, PecEtik receives the same filters as the listing and selects the
            ' customers itself.
            If chPoIzbor.Checked = False Then
                Dim pe As PecEtik = New PecEtik(Me, LeftMargin, BrEtik, "k", _
                txtKomintOd.Text, txtKomintDo.Text, _
                txtPod1.Text, txtPod2.Text, _
                txtGrad.Text, txtPat.Text, _
                txtTipKup.Text, txtPod3.Text, _
                txtPod4.Text, txtPod5.Text, _
                txtSifraTip.Text, txtKojaCena.Text, _
                txtRegion.Text, txtNivo.Text, _
                txtAktKom.Text, _
                txtMozeIspor.Text, _
                AktivniKomint, DatumKomintAkt, _
                txtOdEtikBr.Text, _
                DaliPotvPoObj, txtAktObj.Text, PatDaliObj)
            Else


                ' With chPoIzbor the labels come from lstKom rows, and nothing is printed if no
                ' row produced a label.
                PolniKomStruktura()
                If KojTekstEtiketa Is Nothing Then
                    Exit Sub
                End If
                Dim pe As PecEtik = New PecEtik(Me, "k", KojTekstEtiketa, _
                txtLMarg.Text, txtOdEtikBr.Text)
                ' Resets the array to empty so the next print does not repeat these labels, since
                ' PopolniObj appends after the current upper bound.
                ReDim KojTekstEtiketa(-1)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Sends the label filters, with "G" as the first argument, to IzvMatic.PregKomintEtikPec
    ''' instead of printing. The margin, label count and starting number are not used here.
    ''' </summary>
    Private Sub cmdExcel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdExcel.Click
        Dim AktivniKomint As String = "N"
        Dim DatumKomintAkt As String = "N"
        Dim DanaPat As DaNe = DaNe.Ne
        If chSamoAkt.CheckState = CheckState.Checked Then
            AktivniKomint = "D"
            DatumKomintAkt = txtDatum.Value.ToString
        End If
        If chPatOdObj.Checked = True Then
            DanaPat = DaNe.Da
        End If

        IzvMatic.PregKomintEtikPec("G", txtKomintOd.Text, txtKomintDo.Text, txtPod1.Text, txtPod2.Text, txtGrad.Text, _
           txtPat.Text, txtTipKup.Text, txtPod3.Text, _
                txtPod4.Text, txtPod5.Text, _
                txtSifraTip.Text, txtKojaCena.Text, txtRegion.Text, txtNivo.Text, _
                txtAktKom.Text, _
                txtMozeIspor.Text, _
                AktivniKomint, DatumKomintAkt, txtAktObj.Text, DanaPat)

    End Sub

#Region " Vrakji Kodovi od ComboBox "


    ''' <summary>
    ''' Builds a fixed-width string with one 60-character block per list item, joined by commas. A
    ''' checked item gives its value padded right to 30 plus its caption padded left to 30, and an
    ''' unchecked item gives 60 spaces. With three items and only the second checked, the result is
    ''' 60 spaces, a comma, the item block, a comma and 60 spaces, 182 characters in all. Checked
    ''' items are also selected in the list, because SelectedValue supplies the value.
    ''' </summary>
    Private Shared Function DajCekirani(ByVal lst As OpstChkListBox) As String
        Dim ret As String
        ReDim sItem(30)
        ret = ""
        Dim i As Integer
        For i = 0 To lst.Items.Count - 1
            ' After the first block ret is never empty, since even an unchecked block is spaces,
            ' so every later block is preceded by a comma.
            If ret <> "" Then ret &= ","
            If lst.GetItemChecked(i) = True Then
                lst.SetSelected(i, True)
                ret &= Convert.ToString(lst.SelectedValue).PadRight(30) & lst.GetItemText(lst.SelectedItem).PadLeft(30)
            Else
                ret &= "".PadRight(60)
            End If
        Next
        Return ret
    End Function


#End Region

    ''' <summary>
    ''' Checking resets the active-since date to the start of the year and shows it; unchecking only
    ''' hides it, and IzvrsiPrikaz then sends "N" instead of the date.
    ''' </summary>
    Private Sub chSamoAkt_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chSamoAkt.CheckStateChanged
        If chSamoAkt.CheckState = CheckState.Checked Then
            txtDatum.Value = PrvDatumGod(Now)
            txtDatum.Visible = True
            lblDatum.Visible = True

        Else
            txtDatum.Visible = False
            lblDatum.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Month-by-month mode hides the column lists, the sort list and the active-only option and
    ''' shows the month range; it also clears chKomStr so the detailed report cannot be combined
    ''' with it. Unchecking restores those controls and shows the date only if chSamoAkt is still
    ''' checked.
    ''' </summary>
    Private Sub chKlMesec_CheckStateChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chKlMesec.CheckStateChanged
        If chKlMesec.CheckState = CheckState.Checked Then
            grboxDesno.Visible = False
            lblPodr.Visible = False
            lstPodr.Visible = False
            chSamoAkt.Visible = False
            lblDatum.Visible = False
            txtDatum.Visible = False
            lblOd.Visible = True
            txtOd.Visible = True
            txtDo.Visible = True
            chKomStr.Checked = False
            chKomStr.Visible = False

        Else
            grboxDesno.Visible = True
            lblPodr.Visible = True
            lstPodr.Visible = True
            chSamoAkt.Visible = True
            lblDatum.Visible = chSamoAkt.Checked
            txtDatum.Visible = chSamoAkt.Checked
            lblOd.Visible = False
            txtOd.Visible = False
            txtDo.Visible = False
            chKomStr.Visible = True

        End If

    End Sub
    ''' <summary>
    ''' The counterpart of the handler above: checking chKomStr clears and hides chKlMesec, so the
    ''' two exclude each other. chPoObj is hidden but keeps its checked state.
    ''' </summary>
    Private Sub chKomStr_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chKomStr.CheckedChanged
        If chKomStr.Checked = True Then
            chKlMesec.Checked = False
            chKlMesec.Visible = False
            chPoObj.Visible = False
        Else
            chKlMesec.Visible = True
            chPoObj.Visible = True

        End If
    End Sub

    ''' <summary>
    ''' The Validated event of each partition field shows or hides its own p-kontra box through
    ''' Proveri.
    ''' </summary>
    Private Sub txtPod1_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtPod1.Validated
        Proveri(txtPod1, chKPod1)

    End Sub
    Private Sub txtPod2_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtPod2.Validated
        Proveri(txtPod2, chKPod2)

    End Sub
    Private Sub txtPod3_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtPod3.Validated
        Proveri(txtPod3, chKPod3)

    End Sub
    Private Sub txtPod4_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtPod4.Validated
        Proveri(txtPod4, chKPod4)

    End Sub
    Private Sub txtPod5_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtPod5.Validated
        Proveri(txtPod5, chKPod5)

    End Sub
    Private Sub txtPod6_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtPod6.Validated
        Proveri(txtPod6, chKPod6)

    End Sub

    Private Sub txtPod7_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtPod7.Validated
        Proveri(txtPod7, chKPod7)

    End Sub
    ''' <summary>
    ''' A non-blank field shows the box; a blank one unchecks and hides it, so a hidden box never
    ''' stays checked.
    ''' </summary>
    Private Function Proveri(ByVal txt As TextBox, ByVal ch As OpstCheckBox) As String
        If txt.Text.Trim <> "" Then
            ch.Visible = True
        Else
            ch.CheckState = CheckState.Unchecked
            ch.Visible = False
        End If
    End Function

    Private Sub txtOd_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtOd.Validated
        ' A month outside 1 to 12 resets the start to 1, so 13 becomes 1; txtDo_Validated resets
        ' the end to 12 instead.
        If Konv.ObjVoInt(txtOd.Text.Trim) < 1 Or Konv.ObjVoInt(txtOd.Text.Trim) > 12 Then
            txtOd.Text = "1"
        End If
    End Sub

    Private Sub txtDo_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtDo.Validated
        If Konv.ObjVoInt(txtDo.Text.Trim) < 1 Or Konv.ObjVoInt(txtDo.Text.Trim) > 12 Then
            txtDo.Text = "12"
        End If

    End Sub

    ''' <summary>
    ''' Walks every lstKom row and passes each row that has a customer code to PopolniObj; rows with
    ''' a blank code are skipped. Pole rows are 1-based, hence id + 1.
    ''' </summary>
    Private Function PolniKomStruktura() As Boolean
        Dim vk As Integer = lstKom.BrojNaRedici - 1
        Dim KomKup As Integer
        Dim validno As Boolean
        Dim id As Integer
        Dim ako As String = ""
        Dim BrRed As Integer

        Dim sif, name, ObjKup, ImeObj As String
        sif = "" : name = "" : ObjKup = "" : ImeObj = ""


        BrRed = 0
        If vk >= 0 Then
            BrRed = -1
            KomKup = -1
            For id = 0 To vk
                If lstKom.Pole("Sifra", id + 1).Trim <> "" Then
                    KomKup += 1
                    'pozitivna proverka, ke napravam popolnuvanje
                    sif = lstKom.Pole("Sifra", id + 1).Trim
                    name = lstKom.Pole("Ime", id + 1).Trim
                    ObjKup = lstKom.Pole("Obj", id + 1).Trim
                    ImeObj = lstKom.Pole("ImeObj", id + 1).Trim
                    If sif <> "" Then
                        PopolniObj(sif, name, ObjKup, ImeObj)

                    End If

                End If

            Next
        End If

        Return validno

    End Function

    ''' <summary>
    ''' Appends txtBrEtik copies of one row's label to KojTekstEtiketa, growing it by one slot per
    ''' copy from its current upper bound. With 2 copies and three filled rows the array ends with
    ''' six entries. With chPoObj checked the barcode text is the customer code followed by the
    ''' object code formatted by SrediSifra to 3; otherwise it is the customer code alone. An empty
    ''' object code adds nothing to the barcode text.
    ''' </summary>
    Private Sub PopolniObj(ByVal SifraKomint As String, ByVal ImeKom As String, _
    ByVal SifObj As String, ByVal ImeObj As String)
        Dim i, j As Integer
        Dim ArtSif As String

        j = -1
        If KojTekstEtiketa Is Nothing Then
            j = -1
        Else
            j = UBound(KojTekstEtiketa)
        End If

        ' A count of 0 or less adds nothing. On a first run that leaves KojTekstEtiketa Nothing,
        ' and IzvrsiPrikaz then returns without printing.
        For i = 1 To Konv.ObjVoInt(txtBrEtik.Text)
            j += 1
            If KojTekstEtiketa Is Nothing Then
                ReDim KojTekstEtiketa(j)
            Else
                ReDim Preserve KojTekstEtiketa(j)
            End If
            If SifObj <> "" Then
                ArtSif = TekProm.SrediSifra(SifObj, 3)
            End If
            KojTekstEtiketa(j).bImeart = ImeKom

            If chPoObj.Checked = True Then
                KojTekstEtiketa(j).bSif_bar = SifraKomint & ArtSif
            Else
                KojTekstEtiketa(j).bSif_bar = SifraKomint
            End If
            KojTekstEtiketa(j).bImeObj = ImeObj


        Next
    End Sub
    ''' <summary>
    ''' Any change in either change-date picker clears chSite1 so that the range is applied.
    ''' </summary>
    Private Sub txtDatIzmDo_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtDatIzmDo.ValueChanged, txtDatIzmOd.ValueChanged
        chSite1.Checked = False
    End Sub

    ''' <summary>
    ''' Set this before NacrtajEkran runs, because NacrtajEkran, DrugoLoad and IzvrsiPrikaz each
    ''' branch on "ETIK".
    ''' </summary>
    Public Property KojIzv() As String
        Get
            Return sKojPregl
        End Get
        Set(ByVal value As String)
            sKojPregl = value
        End Set
    End Property


    ''' <summary>
    ''' When the object editor is validated on a row that has both codes, the object is loaded by
    ''' customer code and object code. Its name fills ImeObj, and if it is not found both Obj and
    ''' ImeObj are cleared. Grid rows are addressed as TekRed + 1.
    ''' </summary>
    Private Sub txtObj_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtObj.Validated

        Dim Kup As BazaKObj
        Dim sif As String
        Dim ObjKup As String
        Dim Greski As Greski

        If lstKom.Pole("Sifra", lstKom.TekRed + 1).Trim <> "" AndAlso lstKom.Pole("Obj", lstKom.TekRed + 1).Trim <> "" Then
            Kup = New BazaKObj
            sif = lstKom.Pole("Sifra", lstKom.TekRed + 1).Trim
            ObjKup = lstKom.Pole("Obj", lstKom.TekRed + 1).Trim

            If Kup.Podigni(sif, ObjKup, PodigniOpcii.Postoecki, Greski) = True Then
                lstKom.Stavi("ImeObj", lstKom.TekRed + 1, Kup.ImeObj.Trim)
            Else
                lstKom.Stavi("Obj", lstKom.TekRed + 1, "")
                lstKom.Stavi("ImeObj", lstKom.TekRed + 1, "")
            End If
        End If
    End Sub


    ''' <summary>
    ''' In label mode chPatOdObj is offered only while txtPat has text. Emptying txtPat also
    ''' unchecks the box, so IzvrsiPrikaz and cmdExcel_Click then send Ne.
    ''' </summary>
    Private Sub txtPat_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtPat.Validated
        If sKojPregl = "ETIK" Then
            If txtPat.Text <> "" Then
                chPatOdObj.Visible = True

            Else
                chPatOdObj.Checked = False
                chPatOdObj.Visible = False
            End If
        End If
    End Sub
End Class
