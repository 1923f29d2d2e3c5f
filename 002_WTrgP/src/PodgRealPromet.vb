''' <summary>
''' A report-parameter screen that collects filters for a sales-realisation report by groups and
''' articles and passes them to IzvKomerc.RealizGrupArt. NacrtajEkran lays out a left panel plus a
''' right tab control with two tabs, DrugoLoad fills defaults, the sort list, control names and
''' privilege filters, and IzvrsiPrikaz reads every control back into the report call. Validated
''' handlers keep the organisational-unit and unit-group codes mutually exclusive, show the location
''' checkbox only when a location is entered, and switch on prefix matching for short subgroup
''' codes. PocnuvaSo, read once from TekParam, decides whether the prefix controls exist on screen
''' at all.
''' </summary>
Public Class PodgRealPromet
    Inherits PodgOpst

    ''' <summary>
    ''' Shared error provider passed to txtDrugo1–5 and txtKolkuMesta; NacrtajEkran binds it to this
    ''' form before any field is laid out.
    ''' </summary>
    Dim GreskaProv As New ErrorProvider
    Private WithEvents MojTabOsnoven As New OpstEdenTabPage("", TipoviEkrani.Podg)
    Private WithEvents MojTabPrv As New OpstEdenTabPage("", TipoviEkrani.Podg)

    Dim cPrivFilt As PrivFilt
    ''' <summary>
    ''' Both parameters are read and trimmed once, when the form is constructed, so later changes to
    ''' TekParam do not affect an open screen.
    ''' </summary>
    Dim StoricMaxSifArt As String = TekParam.StoricMaxSifArt.Trim
    Dim KojaFirma As String = TekParam.KojaFirma.Trim
    Private lblOrgEd, lblImeOrgEd As New Label
    ''' <summary>
    ''' txtOrgEd and txtGOrgEd are used as alternatives: validating a non-empty value in either
    ''' clears the other.
    ''' </summary>
    Private WithEvents txtOrgEd As New TugaSifra("OrgEd", 6, lblImeOrgEd, Nothing)
    Private lblGOrgEd, lblGImeOrgEd As New Label
    Private WithEvents txtGOrgEd As New TugaSifra("GrOrg", 6, lblGImeOrgEd, True, Nothing)
    Private lblOd As New Label
    Private lblDo As New Label
    Private WithEvents txtOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private lblPodr As New Label
    Private WithEvents lstPodr As New OpstListBox
    Private lblArtOd, lblImeArtOd As New Label
    Private WithEvents txtArtOd As New TugaSifra("KatArt", 6, lblImeArtOd, Nothing)
    Private lblArtDo, lblImeArtdo As New Label
    Private WithEvents txtArtDo As New TugaSifra("KatArt", 6, lblImeArtdo, Nothing)
    Private lblKom, lblImeKom As New Label
    Private WithEvents txtKom As New TugaSifra("Komint", 6, lblImeKom, Nothing)
    Private lblGr, lblImeGr As New Label
    Private WithEvents txtGr As New TugaSifra("Grupi", 3, lblImeGr, Nothing)
    Private lblPodg, lblImePodg As New Label
    Private WithEvents txtPodg As New TugaSifra("Podgrupi", 6, lblImePodg, Nothing)
    Private lblLok As New Label
    Private WithEvents txtLok As New OpstTextBox
    Private grboxSelect As New GroupBox
    Private grboxKoiArt As New GroupBox
    Private lblImeTar As New Label
    Private lblTar As New Label
    Private WithEvents txtTar As New TugaSifra("Tarifi", 3, lblImeTar, Nothing, True)
    Private lblBrands As New Label
    Private lblImeBrand As New Label
    Private WithEvents txtBrandOd As New TugaSifra("DrgPodel", 4, lblImeBrand, Nothing, True)
    Private lblSifZbiren As New Label
    Private lblImeSifZbiren As New Label
    Private WithEvents txtSifZbiren As New TugaSifra("DrgPodel1", 4, lblImeSifZbiren, Nothing, True)
    Private lblImeDr1 As New Label
    Private lblImeDr2 As New Label
    Private lblImeDr3 As New Label
    Private lblImeDr4 As New Label
    Private lblImeDr5 As New Label

    Private lblDr1 As New Label
    Private lblDr2 As New Label
    Private lblDr3 As New Label
    Private lblDr4 As New Label
    Private lblDr5 As New Label

    Private WithEvents txtDrugo1 As New TugaSifra("Drugo1", 4, lblImeDr1, GreskaProv, True)
    Private WithEvents txtDrugo2 As New TugaSifra("Drugo2", 4, lblImeDr2, GreskaProv, True)
    Private WithEvents txtDrugo3 As New TugaSifra("Drugo3", 4, lblImeDr3, GreskaProv, True)
    Private WithEvents txtDrugo4 As New TugaSifra("Drugo4", 4, lblImeDr4, GreskaProv, True)
    Private WithEvents txtDrugo5 As New TugaSifra("Drugo5", 4, lblImeDr5, GreskaProv, True)

    Private lblChLok As New Label
    Private WithEvents chLok As New OpstCheckBox
    Private lblKolkuMesta As New Label
    ''' <summary>
    ''' Holds the number of code positions sent to the report as MorePomesto; DrugoLoad sets it to
    ''' "6", and it is only added to the layout when PocnuvaSo is "D".
    ''' </summary>
    Private WithEvents txtKolkuMesta As New StrTextBox(1, "23456", False, GreskaProv)
    Private lblOpisKolkuMesta As New Label
    Private lblPocnuvaSo As New Label
    Private WithEvents chPocnuvaSo As New OpstCheckBox
    ''' <summary>
    ''' When this is "D", chPocnuvaSo and txtKolkuMesta are laid out, and txtPodg_Validated may tick
    ''' chPocnuvaSo; otherwise both stay off screen and unchecked.
    ''' </summary>
    Private PocnuvaSo As String = TekParam.ZemiStr("PodgPocnuvaSo").Trim
    Private lblPrikIskl As New Label
    Private WithEvents chPrikIskl As New OpstCheckBox

    ''' <summary>
    ''' AktMoznost is handed to the base form, and PostaviPrivFilt later reads it for privilege
    ''' resolution.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)

        MyBase.New("", AktMoznost, True)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return "PREGLED NA REALIZACIJA PO GRUPACII I ARTIKLI"
    End Function

    Protected Overrides Function ImeInterno() As String
        ' The internal name is prefixed with the current user's name, so the value differs from
        ' user to user.
        Return modPrv.ImeNaUserot & "RealPromet"
    End Function

    ''' <summary>
    ''' Field order matters because each DodPole call places its control below the previous one in
    ''' the current container; the left panel holds unit, dates and the article range, and the right
    ''' tab control holds the main filters and the five article-division codes.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-zal_po_oe", 750, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Sredna)

        '*****  LEVO   ****
        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01F)
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPoleMe("m-datdok", 8, lblOd, txtOd)
        ' Puts txtDo on the same row to the right of txtOd, reusing lblOd, so the date range
        ' shares one caption.
        DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        DodPoleOpisMe("p-art_od", 10, lblArtOd, txtArtOd, lblImeArtOd, 10)
        DodPoleOpisMe("p-art_do", 10, lblArtDo, txtArtDo, lblImeArtdo, 10)

        ZavrsiNovBezGroup()
        '*****  DESNO   ****
        NovContainer(pnlDesen)
        NovTabCelAnchorGore(MojTabCel, 570)
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)
        '**************OSNOVEN*****************************
        NovContainer(MojTabOsnoven)
        NovBezGroup()
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
        DodPoleOpisMe("zbbrand", 6, lblSifZbiren, txtSifZbiren, lblImeSifZbiren, 10)
        DodPoleOpisMe("komint", 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleMe("Lokacija", 10, lblLok, txtLok)
        DodPoleMe("prazen", 15, lblChLok, chLok)
        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        ' The prefix checkbox and the digit-count field are added only when PocnuvaSo is "D"; when
        ' they are skipped, the controls still exist and keep their default values.
        If PocnuvaSo = "D" Then
            DodPoleMe("prazen", 10, lblPocnuvaSo, chPocnuvaSo)
        End If
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        If PocnuvaSo = "D" Then
            DodPoleOpisMe("broj", 2, lblKolkuMesta, txtKolkuMesta, lblOpisKolkuMesta, 10)
        End If
        DodPoleOpisMe("tarifa", 3, lblTar, txtTar, lblImeTar, 10)
        DodPoleMe("p-podr", 10, lblPodr, lstPodr)
        DodPoleMe("prazen", 14, lblPrikIskl, chPrikIskl)
        ZavrsiNovBezGroup()
        '**************DETALEN*****************************
        NovTabEden("p-pod_art", MojTabPrv, MojTabCel)
        NovContainer(MojTabPrv)
        NovGroup(grboxSelect, "prazen")

        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        ZavrsiGroup(390)

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        ' When reports are restricted to one organisational unit, that code is forced into
        ' txtOrgEd and both unit fields become read-only, so the user cannot widen the selection.
        If Zemi.OgraniciSamoNaOrgedIzv <> "" Then
            txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedIzv
            txtOrgEd.ReadOnly = True
            txtGOrgEd.ReadOnly = True
            ActiveControl = txtOd
        Else
            ActiveControl = txtOrgEd
        End If


        chLok.Text = modPrv.resTek.GetStrRob("p-kontra") 'OVA JA IGNORIRAME ZA POCETOK
        chLok.Visible = False
        ' For one specific KojaFirma value the start date is left unset; every other value
        ' defaults it from DatVre.PrvDatumGod applied to the current time.
        If KojaFirma <> "CALNOREL" Then txtOd.Value = DatVre.PrvDatumGod(Now)

        If StoricMaxSifArt <> "" Then txtArtDo.Text = StoricMaxSifArt
        ' Checked by default, so IzvrsiPrikaz sends PrikPodr as Da unless the user clears it.
        chPrikIskl.Checked = True
        chPrikIskl.Text = modPrv.resTek.GetStrRob("p-prikiskl")

        chPocnuvaSo.Text = modPrv.resTek.GetStrRob("p-pocnuva_so")

        ' Same default as MorePomesto in IzvrsiPrikaz, so ticking the prefix box without editing
        ' the field still sends 6.
        txtKolkuMesta.Text = "6"
        lblOpisKolkuMesta.Text = modPrv.resTek.GetStrRob("p-kolku_mesta")
        PopolniListi()
        IminjataPostavi()
        ' PostaviPrivFilt assigns PrivFiltIme to the five division fields before RazresiPrivil
        ' runs over the form, so that order inside it must be kept.
        PostaviPrivFilt()

    End Sub

    Protected Overrides Sub DrugoLoadPoUserPref()
        ' Presets the brand field from user preferences through UnvFunkcii.PostaviDefSifBrand.
        UnvFunkcii.PostaviDefSifBrand(txtBrandOd)
    End Sub
    ''' <summary>
    ''' Gives the filter controls fixed Name values; txtGOrgEd, chLok and chPocnuvaSo are not named
    ''' here.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"

        txtPodg.Name = "tPodg"
        txtGr.Name = "tGr"
        txtKom.Name = "tKom"
        txtLok.Name = "tLok"

        txtTar.Name = "tTar"

        txtBrandOd.Name = "tBrandOd"
        txtSifZbiren.Name = "tSifZbiren"
        txtDrugo1.Name = "tDrugo1"
        txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"

        txtKolkuMesta.Name = "tKolkuMesta"


        lstPodr.Name = "olbPodr"

        chPrikIskl.Name = "cPrikIskl"
        txtOd.Name = "dtOd"
        txtDo.Name = "dtDo"

    End Sub

    ''' <summary>
    ''' Repeats the single-unit restriction from DrugoLoad so it holds again after a confirmation.
    ''' </summary>
    Protected Overrides Sub NaknPoPotv()
        If Zemi.OgraniciSamoNaOrgedIzv <> "" Then
            txtOrgEd.Text = Zemi.OgraniciSamoNaOrgedIzv
            txtOrgEd.ReadOnly = True
            txtGOrgEd.ReadOnly = True
            ActiveControl = txtOd
        Else
            ActiveControl = txtOrgEd
        End If
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        ' Form height comes from the base ZgolemenaVisina helper with a factor of 2.5.
        Return ZgolemenaVisina(2.5F)
    End Function

#Region "  Popolnuvanje"
    ''' <summary>
    ''' The sort list gets two entries, code first and name second; IzvrsiPrikaz maps them by index,
    ''' so reordering these Add calls swaps the sort order.
    ''' </summary>
    Private Sub PopolniListi()
        Dim aList As New ArrayList

        lstPodr.Font = New Font(TekProm.fontTekNum, 9)

        With aList
            .Add(New ArrListBox(modPrv.resTek.GetStrRob("Sifra"), "artikli"))
            .Add(New ArrListBox(modPrv.resTek.GetStrRob("Ime"), "ime"))
        End With

        With lstPodr
            .DataSource = aList
            ' getIme supplies the visible text and getKod the value of each ArrListBox entry.
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With

    End Sub

#End Region

#Region "  Prikaz"
    Protected Overrides Sub IzvrsiPrikaz()

        Dim MorePomesto As String

        ' Starts at "6" and is replaced by txtKolkuMesta only when chPocnuvaSo is ticked, so an
        ' edited digit count is ignored unless prefix matching is on.
        MorePomesto = "6"
        Dim PopustOd, PopustDo As String

        Dim PrikaziLok As DaNe = DaNe.Ne
        Dim bPocnuvaSo As DaNe = DaNe.Ne

        Dim PodredniSo As Podreduvanje
        Dim PrikPodr As DaNe
        PrikPodr = DaNe.Da

        Dim bPrikazIsklucen As Boolean
        bPrikazIsklucen = chPrikIskl.Checked

        ' An unchecked chPrikIskl turns PrikPodr into Ne; otherwise it stays Da.
        If bPrikazIsklucen = False Then
            PrikPodr = DaNe.Ne
        End If

        If chPocnuvaSo.Checked = True Then
            bPocnuvaSo = DaNe.Da
            MorePomesto = txtKolkuMesta.Text
        End If
        If chLok.Checked = True Then
            PrikaziLok = DaNe.Da
        End If

        ' Index 0 sorts by code and index 1 by name, matching the entry order built in
        ' PopolniListi.
        If lstPodr.SelectedIndex = 0 Then
            PodredniSo = Podreduvanje.PoSifra
        ElseIf lstPodr.SelectedIndex = 1 Then
            PodredniSo = Podreduvanje.PoIme
        End If

        ' The date values are converted to strings and passed as the last date-range arguments of
        ' the report call.
        PopustOd = System.Convert.ToString(txtOd.Value)
        PopustDo = System.Convert.ToString(txtDo.Value)

        ' Arguments are positional, so their order has to match the RealizGrupArt signature
        ' exactly; the unit-group code goes last, after the date range.
        IzvKomerc.RealizGrupArt(KadeIzv, txtOrgEd.Text, PodredniSo, txtArtOd.Text, txtArtDo.Text, _
        txtKom.Text, txtGr.Text, txtPodg.Text, txtLok.Text, PrikaziLok, txtBrandOd.Text, txtSifZbiren.Text, PrikPodr, _
        txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, bPocnuvaSo, MorePomesto, txtTar.Text, PopustOd, PopustDo, txtGOrgEd.Text)
    End Sub

    ''' <summary>
    ''' Blanking the location also hides and unchecks chLok, so IzvrsiPrikaz does not read a
    ''' hidden checked box.
    ''' </summary>
    Private Sub txtLok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLok.Validated
        If txtLok.Text.Trim <> "" Then
            chLok.Visible = True
        Else
            chLok.Visible = False
            chLok.Checked = False
        End If
    End Sub
    ''' <summary>
    ''' A non-empty subgroup code shorter than 6 characters, such as "12", ticks chPocnuvaSo when
    ''' PocnuvaSo is "D"; a full 6-character code or a blank leaves the checkbox as it is, and the
    ''' handler never unticks it.
    ''' </summary>
    Private Sub txtPodg_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPodg.Validated
        If txtPodg.Text.Trim <> "" Then
            If Len(txtPodg.Text.Trim) < 6 Then
                If PocnuvaSo = "D" Then
                    chPocnuvaSo.Checked = True
                End If


            End If


        End If

    End Sub

#End Region


    ''' <summary>
    ''' Entering a unit clears the unit group, so only one of the two reaches the report.
    ''' </summary>
    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        If txtOrgEd.Text <> "" Then
            txtGOrgEd.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' The reverse of txtOrgEd_Validated: a non-empty group clears the single unit.
    ''' </summary>
    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text <> "" Then
            txtOrgEd.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Each division field is tagged with its privilege name first, then a new PrivFilt applies the
    ''' privileges for this form and AktMoznost.
    ''' </summary>
    Private Sub PostaviPrivFilt()
        txtDrugo1.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt1
        txtDrugo2.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt2
        txtDrugo3.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt3
        txtDrugo4.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt4
        txtDrugo5.PrivFiltIme = PrivFilt.IminjaPrivil.PodelArt5
        cPrivFilt = New PrivFilt
        cPrivFilt.RazresiPrivil(Me, AktMoznost)
    End Sub

    Protected Overrides Function DefMeniLevo() As String()
        ' New String(10) gives eleven elements, indices 0 to 10, and every one of them is filled
        ' below.
        Dim aLoklMeni() As String = New String(10) {}
        ' The first left-menu entry is an empty string.
        aLoklMeni(0) = ""
        aLoklMeni(1) = "a-pregorg"
        aLoklMeni(2) = "a-pregart"
        aLoklMeni(3) = "a-kartart"
        aLoklMeni(4) = "a-pregtipdok"
        aLoklMeni(5) = "a-analmatdok"
        aLoklMeni(6) = "a-ispfakt"
        aLoklMeni(7) = "a-kalk"
        aLoklMeni(8) = "h-F8p"
        aLoklMeni(9) = "h-F11"
        aLoklMeni(10) = "h-F12"


        Dim AktLevMeni() As String = aLoklMeni
        Return AktLevMeni
    End Function

End Class
