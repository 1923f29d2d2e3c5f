' Builds the filter form for the contract-price reports and runs the report chosen by the variant
' string held in sKojIzv, which is set through KojIzv. NacrtajEkran lays out fields by variant,
' DrugoLoad fills defaults and short control names, and IzvrsiPrikaz hands the entered filters to
' IzvEdnost or IzvMater. All three read the variant, so KojIzv must be set before they run. A
' variant of "Anal", "Dok" or anything else picks the analysis, print or specification path.
Option Strict Off
Option Explicit On 
Public Class PodgCenDog
    Inherits PodgOpst

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    'Promenlivi -naslov na Form
#Region "Definicija na promenlivi"
    ''' <summary>
    ''' Variant selector: "Anal" and "Dok" get their own layout and report call, "Spec" gets the
    ''' right-hand panel, and any other value falls through to SpecCenDog.
    ''' </summary>
    Private sKojIzv As String

#End Region

    'Metodi -naslov na Form
#Region "MetodiForm"
    Protected Overrides Function ImeInterno() As String
        ' Appending the variant keeps each user's variants apart, e.g. variant "Anal" gives the
        ' user name followed by "AnalCenDog".
        Return modPrv.ImeNaUserot & sKojIzv & "CenDog"
    End Function

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function


    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-prom_art", 550, fontTekNum, 9, 880)
        '-------------------- Sozdavanje TextBoxXPolinja ------------------------------

        Me.SetirajParamForma(TipoviMaski.Gusta)

        'Prv del levo
        NovContainer(Me.pnlLev)
        NovBezGroup()
        NadoluTekMe()
        DodPoleMe("p-dog_br", 11, lblDogBr, txtDogBr)
        DodPoleOpisMe("komint", 7, lblKom, txtKom, lblImeKom, 10)
        DodPoleOpisMe("m-tipkup", 12, lblTipKup, txtTipKup, lblImeTipKup, 30)
        ' The print variant drops the validity date range and its "all" box and asks for a copy
        ' count instead.
        If sKojIzv <> "Dok" Then
            DodPoleMe("poc-na-vaznost", 8, lblOd, txtOd)
            DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
            DodPoleMe("prazen", 10, lblch, chSite)
        Else
            DodPoleMe("p-br_kopii", 2, lblBrKopii, txtBrKopii)
        End If
        If sKojIzv = "Anal" Then
            DodPoleMe("prazen", 15, lblVkupnoPoDogovor, chVkupnoPoDogovor)
        End If
        ZavrsiNovBezGroup()

        'Vtor del desno

        NovContainer(Me.pnlDesen)

        ' The right panel is built only for exactly "Anal" or "Spec"; otherwise it stays empty.
        If sKojIzv = "Anal" OrElse sKojIzv = "Spec" Then
            NovBezGroup()
            NadoluTekMe()
            If sKojIzv = "Anal" Then
                DodPoleMe("prazen", 18, lblPrikPromet, chPrikPromet)

                ' Turnover range and its own "all" box are separate from the validity range above.
                DodPoleMe("o-datpromet", 8, lblPromet, txtPrometOd)
                DodPoleMeDesnoTxt(1, 8, lblPromet, txtPrometDo)
                DodPoleMe("prazen", 10, lblchPromet, chSitePromet)

                DodPoleMe("prazen", 18, lblProdBezDog, chProdBezDog)
                NadoluTekMe(1)
            End If

            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("p-komerc"), 6, lblPatnik, txtPat, lblImePat, 20)
            DodPoleMe("m-aktiven", 2, lblAktiven, txtAktiven, lblOpisAktiven, "p-dane_site")
            NadoluTekMe(1)
            DodPoleOpisMe("p-art_od", 6, lblArt, txtArtOd, lblImeArt, 10)
            DodPoleOpisMe("p-art_do", 6, lblArtDo, txtArtDo, lblImeArtDo, 10)
            DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
            DodPoleOpisMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
            ZavrsiNovBezGroup()
        End If

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtDogBr

        chSite.Text = resTek.GetStrRob("p-check")
        chSitePromet.Text = resTek.GetStrRob("p-check")

        ' Both ranges start one year before the date DatVre.PrvDatumGod gives for today and end
        ' today.
        txtOd.Value = DatVre.PrvDatumGod(Date.Today).AddYears(-1)
        txtDo.Value = Date.Today
        txtPrometOd.Value = DatVre.PrvDatumGod(Date.Today).AddYears(-1)
        txtPrometDo.Value = Date.Today

        chSitePromet.Checked = True

        txtAktiven.Text = "D"
        ' txtAktivenS and txtTipCen are never laid out by NacrtajEkran, so these fixed values are
        ' what reach the report calls.
        txtAktivenS.Text = "D"
        txtTipCen.Text = "S"
        txtBrKopii.Text = "1"

        ' Print variant cannot show on screen, so preview becomes the default output.
        If sKojIzv = "Dok" Then
            btnEkran.Visible = False
            btnPreview.Checked = True
        Else
            btnEkran.Checked = True
        End If

        btnXLS.Visible = False
        chProdBezDog.Text = resTek.GetStrRob("prod-bez-dog")
        chPrikPromet.Text = resTek.GetStrRob("prik-promet")
        chVkupnoPoDogovor.Text = resTek.GetStrRob("vkupno_po_dogovor")

        Me.IminjataPostavi()
    End Sub

    ''' <summary>
    ''' Gives the filter controls fixed short names, set after load so they replace any earlier
    ''' names.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtKom.Name = "tKom"
        txtGr.Name = "tGr"
        txtPodg.Name = "tPodg"
        txtPat.Name = "tPat"

        txtTipKup.Name = "tTipKup"
        txtTipCen.Name = "tTipCen"
        txtAktiven.Name = "tAktiven"
        txtAktivenS.Name = "tAktivenS"
        txtBrKopii.Name = "tBrKopii"

        chProdBezDog.Name = "cProdBezDog"
        chVkupnoPoDogovor.Name = "cVkupnoPoDogovor"
    End Sub

    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtDogBr
    End Sub

    ''' <summary>
    ''' Fixed form height, independent of how many fields the variant added.
    ''' </summary>
    Protected Overrides Function TocnaVisina() As Integer
        Return 450
    End Function

    Protected Overrides Sub IzvrsiPrikaz()

        Dim BrDogovor, OdDat, DoDat As String
        Dim KojReport As KakovReport = KakovReport.Detalen
        Dim ProdBezDog As DaNe = DaNe.Da

        ' Trimmed contract number goes to the print and specification calls; the analysis call
        ' trims txtDogBr itself.
        BrDogovor = txtDogBr.Text.Trim
        If BrDogovor <> "" Then
            BrDogovor = BrDogovor
        End If
        If Not chSite.Checked Then
            OdDat = Convert.ToString(txtOd.Value)
            DoDat = Convert.ToString(txtDo.Value)
        End If

        ' Defaults to Da and turns to Ne only when the box is unchecked.
        If Not chProdBezDog.Checked Then
            ProdBezDog = DaNe.Ne
        End If

        If sKojIzv = "Anal" Then
            ' Raw dates go together with the chSite flag, leaving it to the report whether the
            ' range applies.
            IzvEdnost.AnalCenDog(KadeIzv, txtOd.Value, txtDo.Value, chSite.Checked, txtKom.Text, _
                txtTipKup.Text, txtPat.Text, txtTipCen.Text, txtAktiven.Text, txtDogBr.Text.Trim, _
                txtArtOd.Text, txtArtDo.Text, txtPodg.Text, txtGr.Text, txtAktivenS.Text, _
                ProdBezDog, chPrikPromet.Checked, txtPrometOd.Value, txtPrometDo.Value, chSitePromet.Checked, chVkupnoPoDogovor.Checked)
        ElseIf sKojIzv = "Dok" Then
            ' Copy count text is converted with Konv.ObjVoInt; load sets it to "1".
            IzvMater.PecCenDog(KadeIzv, txtKom.Text, txtTipKup.Text, BrDogovor, Konv.ObjVoInt(txtBrKopii.Text))
        Else
            IzvEdnost.SpecCenDog(KadeIzv, chSite.Checked, txtOd.Value, txtDo.Value, txtKom.Text, _
                    txtTipKup.Text, txtPat.Text, txtTipCen.Text, txtAktiven.Text, BrDogovor)
        End If
    End Sub


    ''' <summary>
    ''' Editing either date clears "all", so a typed range is not ignored.
    ''' </summary>
    Private Sub txtOd_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOd.ValueChanged, txtDo.ValueChanged
        chSite.Checked = False
    End Sub

    Public Property KojIzv() As String
        Get
            Return sKojIzv
        End Get
        Set(ByVal Value As String)
            sKojIzv = Value
        End Set
    End Property

    ''' <summary>
    ''' Menu keys for the left side: the four contract-price actions and three hotkey entries.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-vnes_cenpokomint_dog", "a-preg_cenpokomint_dog", "a-spec_cenpokomint_dog", "a-pec_cenpokomint_dog", _
                                "h-F8p", "h-F11", "h-F12"}
    End Function

#End Region 'Metodi -naslov na Form

End Class
