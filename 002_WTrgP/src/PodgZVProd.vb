' Builds and runs a parameter form for several stock and sales reports, with the variant chosen by
' the KojIzv string. NacrtajEkran lays out the filter fields for that variant, DrugoLoad fills the
' lists and sets defaults, and IzvrsiPrikaz reads the fields and passes them to one of three
' report routines. The variant string is state shared by all three, so it has to hold its value
' before they run. Validated and CheckedChanged handlers keep related fields consistent while the
' user edits.
Imports WTrgP
Imports Microsoft.Win32

Namespace Global.WTrgP
Public Class PodgZVProd
    Inherits PodgOpst

    ''' <summary>
    ''' Comma-separated codes read from program parameters and split into arrays. DrugoLoad passes
    ''' them to CekirajOdLista to pre-check the subgroup and document-type lists, so a parameter of
    ''' "01,05" gives the array {"01", "05"}.
    ''' </summary>
    Private sPodgrupi As String() = Split(TekParam.ZemiStr("ZV_Cek_Podg"), ",")
    Private sTipDokInt As String() = Split(TekParam.ZemiStr("ZV_Cek_TipDokInt"), ",")
    Private sTipDokEkst As String() = Split(TekParam.ZemiStr("ZV_Cek_TipDokEkst"), ",")

    ''' <summary>
    ''' Report variant. The code tests for "EkstInt", "ZalPoMes", "ProizPoMes" and "Realiz"; any
    ''' other value takes the Case Else path in IzvrsiPrikaz.
    ''' </summary>
    Private sKojIzv As String

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return ""
    End Function

    Protected Overrides Function ImeInterno() As String
        ' Joins the user name, the variant and a fixed suffix, so each user and variant pair gets
        ' its own value; for the Realiz variant the result ends in "RealizZVProd".
        Return ImeNaUserot & sKojIzv & "ZVProd"
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-zal_po_oe", 750, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)

        NovContainer(pnlLev)

#Region " Tab Osnoven"

        NovTabCelAnchorGore(MojTabCel, 370)
        NovTabEden("prazen", MojTabOsnoven, MojTabCel)

        NovContainer(MojTabOsnoven)
        NovBezGroup()

        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpisMe("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)

        ' EkstInt filters by a from/to date pair. Every other variant uses the single picker
        ' txtGodMes, whose month or year format DrugoLoad sets.
        If sKojIzv = "EkstInt" Then
            DodPoleMe("m-datdok", 8, lblOd, txtOd) : DodPoleMeDesnoTxt(1, 8, lblOd, txtDo)
        Else   'imaat drukcija dlabocina mesecite
            DodPoleMe("p-mes_god", 7, lblGodMes, txtGodMes)
        End If
        DodPoleMe(AltIm.NajdiOpcImeMaska("Podgrupa"), 17, lblPodg, lstPodg)


        ZavrsiNovBezGroup()

        ' Realiz gets no display group, so optPodg and optArt keep their DrugoLoad defaults and
        ' IzvrsiPrikaz groups by subgroup.
        If sKojIzv <> "Realiz" Then  'Prikazi  ne trebe za izvestajot po realizacija

            NovGroupRadio(grboxPrik, MojTabOsnoven, "p-prik")

            ' EkstInt chooses the measure (quantity, weight or value), while the other variants
            ' choose between grouping by subgroup or by article. ProizPoMes gets no tax checkbox,
            ' so chDanok stays checked from DrugoLoad and bDanok stays Da.
            If sKojIzv = "EkstInt" Then
                DodPoleRadio("p-kolicina", optKolic)
                DodPoleRadio("tezina", optTez)
                DodPoleRadio("p-vrednosti", optVredn)
                DodPoleCheckBox("mp-So_danok", chDanok)
            Else
                DodPoleRadio("meni-podgr", optPodg)
                DodPoleRadio("meni-art", optArt)
                If sKojIzv <> "ProizPoMes" Then
                    DodPoleCheckBox("mp-So_danok", chDanok)
                End If
            End If
            ZavrsiGroupRadio(190)
        End If

        ' The document-type tab is built for EkstInt, Realiz and any unrecognised variant.
        ' External types are placed only for EkstInt and Realiz; for the fallback variant the
        ' external list is still filled and pre-checked in DrugoLoad and passed to the report.
        If sKojIzv <> "ZalPoMes" AndAlso sKojIzv <> "ProizPoMes" Then   'zatoa shto ne e izbrana za ova
            NovTabEden("meni-TD", MojTabPrv, MojTabCel)

            NovContainer(MojTabPrv)
            NovBezGroup()
            NadoluTekMe(0.01)
            If sKojIzv = "EkstInt" OrElse sKojIzv = "Realiz" Then
                DodPoleMe("eksterni", 16, lblTipDokEkst, lstTipDokEkst)
                NadoluTekMe(4)
            End If

            DodPoleMe("interni", 16, lblTipDokInt, lstTipDokInt)
            ZavrsiNovBezGroup()
        End If

#End Region


        NovContainer(pnlDesen)

        NovBezGroup()
        NadoluTekMe(0.01)

        DodPoleOpisMe("p-art_od", 10, lblArtOd, txtArtOd, lblImeArtOd, 10)
        DodPoleOpisMe("p-art_do", 10, lblArtDo, txtArtDo, lblImeArtdo, 10)

        DodPoleOpisMe("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpisMe(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)
        DodPoleOpisMe("zbbrand", 6, lblSifZbiren, txtSifZbiren, lblImeSifZbiren, 10)
        DodPoleOpisMe("m-dobavuvac", 6, lblDob, txtDob, lblImeDob, 10)

        DodPoleMe("Lokacija", 10, lblLok, txtLok)
        DodPoleMe("prazen", 15, lblChLok, chLok)

        DodPoleOpisMe("tarifa", 3, lblTar, txtTar, lblImeTar, 10)

        DodPoleMe("prazen", 14, lblPrikIskl, chPrikIskl)

        ZavrsiNovBezGroup()


        ' Five extra article attributes, each with its label taken from AltIm.NajdiOpcImeMaska.
        NovGroup(grboxSelect, "p-pod_art")
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)
        ZavrsiGroup(390)

        DefContainer()
    End Sub

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd

        ' The location checkbox starts hidden, and txtLok_Validated shows it only while a location
        ' is entered.
        chLok.Text = resTek.GetStrRob("p-kontra")
        chLok.Visible = False

        ' Start date defaults to PrvDatumGod of today. IzvrsiPrikaz rejects ranges whose ends fall
        ' in different years.
        txtOd.Value = PrvDatumGod(Now)
        chPrikIskl.Checked = True
        chPrikIskl.Text = resTek.GetStrRob("p-prikiskl")

        ' Both document-type lists are filled by the same stored procedure with the same argument,
        ' then each is pre-checked from its own parameter array.
        lstTipDokEkst.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")
        lstTipDokInt.PopolLstOdProcedura("sp_PodigniMatTipDok", "sifra_za", "1")

        lstTipDokEkst.Height = 130 : lstTipDokEkst.Width = 200
        lstTipDokEkst.CekirajOdLista(sTipDokEkst)

        lstTipDokInt.Height = 130 : lstTipDokInt.Width = 200
        lstTipDokInt.CekirajOdLista(sTipDokInt)

        ' Tax is included by default. For EkstInt the box is hidden because weight is the default
        ' measure; optVredn_CheckedChanged shows it only while value is selected.
        chDanok.Checked = True
        If sKojIzv = "EkstInt" Then chDanok.Visible = False

        optTez.Checked = True
        ' When the PodrComboPoIme setting contains "P", subgroups are listed as name plus code.
        If TekParam.PodrComboPoIme.IndexOf("P") >= 0 Then
            lstPodg.PopolniLista("Podgrupi", OpstSifrovnik.KakovSifrovnikString.ImePaSifra)
        Else
            lstPodg.PopolniLista("Podgrupi")
        End If
        lstPodg.Height = 100 : lstPodg.CekirajOdLista(sPodgrupi)

        grboxPrik.Top += 60

        txtGodMes.Format = DateTimePickerFormat.Custom
        ' ZalPoMes uses only the year, so the picker shows "yyyy" and its label changes. Every
        ' other variant shows month and year.
        If sKojIzv <> "ZalPoMes" Then

            txtGodMes.CustomFormat = "MM/yyyy"
        Else
            lblGodMes.Text = resTek.GetStrRob("m-godina")
            txtGodMes.CustomFormat = "yyyy"
            ' ZalPoMes output goes to the screen only: the screen button is forced on and the
            ' preview, print and XLS buttons are hidden.
            btnEkran.Checked = True
            btnPreview.Visible = False : btnPrint.Visible = False : btnXLS.Visible = False  'Zosto vo prv i drug ne mora mesec

        End If
        txtGodMes.ShowUpDown = True

        ' Grouping defaults to subgroup, which IzvrsiPrikaz keeps unless optArt is checked.
        optPodg.Checked = True

        IminjataPostavi()

    End Sub


    ''' <summary>
    ''' Gives the filter controls fixed short names at run time, after the lists have been filled
    ''' and the defaults set.
    ''' </summary>
    Private Sub IminjataPostavi()
        txtOrgEd.Name = "tOrgEd"
        txtArtOd.Name = "tArtOd"
        txtArtDo.Name = "tArtDo"
        txtGr.Name = "tGr"
        txtDob.Name = "tDob"
        txtLok.Name = "tLok"

        txtTar.Name = "tTar"

        txtBrandOd.Name = "tBrandOd"
        txtSifZbiren.Name = "tSifZbiren"

        txtDrugo1.Name = "tDrugo1"
        txtDrugo2.Name = "tDrugo2"
        txtDrugo3.Name = "tDrugo3"
        txtDrugo4.Name = "tDrugo4"
        txtDrugo5.Name = "tDrugo5"

        txtOd.Name = "dtOd"
        txtDo.Name = "dtDo"

        lstTipDokEkst.Name = "chkTipDokEkst"
        lstTipDokInt.Name = "chkTipDokInt"

        chDanok.Name = "cDanok"
        optKolic.Name = "oKolic"
        optTez.Name = "oTez"
        optVredn.Name = "oVredn"

        lstPodg.Name = "chkPodg"

        optPodg.Name = "oPodg"
        optArt.Name = "oArt"

    End Sub


    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub IzvrsiPrikaz()
        Dim dat1, dat2 As String
        Dim GrupiraPo As GrupirajPo
        Dim PecatiLok As DaNe
        Dim PrikIskl As DaNe
        Dim TipDokEkst, TipDokInt, Podgrupi As String
        Dim PrikaziKakov As PrikaziSto
        Dim bDanok As DaNe

        ' Every check below compares against this True value, so "= da" is the same as testing
        ' Checked directly.
        Dim da As Boolean = True

        dat1 = Convert.ToString(txtOd.Value) : dat2 = Convert.ToString(txtDo.Value)
        ' Each flag gets a default first, so it has a value even when its control is not placed
        ' for this variant.
        PecatiLok = DaNe.Ne
        PrikIskl = DaNe.Da : bDanok = DaNe.Da

        TipDokEkst = lstTipDokEkst.DajCekiraniPoNovo()
        TipDokInt = lstTipDokInt.DajCekiraniPoNovo()
        Podgrupi = lstPodg.DajCekiraniPoNovo()
        PrikaziKakov = PrikaziSto.Kolicina
        GrupiraPo = GrupirajPo.PoPodgrupa

        ' The year check runs for every variant, including those whose layout has no txtOd or
        ' txtDo. A range spanning two years shows the IstaGodina message and no report runs.
        If Not DaliIstaGodina(txtOd.Value, txtDo.Value) Then
            Msg.Por("IstaGodina")
            Exit Sub
        End If

        If Not chPrikIskl.Checked Then PrikIskl = DaNe.Ne
        If chLok.Checked = da Then PecatiLok = DaNe.Da
        If Not chDanok.Checked Then bDanok = DaNe.Ne
        ' This is a single-line If, so weight takes priority over value, and quantity stays when
        ' neither option is checked.
        If optTez.Checked = da Then PrikaziKakov = PrikaziSto.BTezina Else If optVredn.Checked = da Then PrikaziKakov = PrikaziSto.Vrednost
        If optArt.Checked = da Then GrupiraPo = GrupirajPo.PoArtkl


        ' Dispatches on the variant. All calls share the same leading filter arguments; they
        ' differ in the period passed and in the trailing arguments.
        Select Case sKojIzv
            Case "EkstInt"
                ProdPoMesEkstInt(KadeIzv, txtOrgEd.Text, txtGOrgEd.Text, txtArtOd.Text, txtArtDo.Text, txtDob.Text, txtGr.Text, Podgrupi, _
                                   txtLok.Text, PecatiLok, txtBrandOd.Text, txtSifZbiren.Text, PrikIskl, _
                                   txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, txtTar.Text, _
                                   dat1, dat2, bDanok, PrikaziKakov, TipDokEkst, TipDokInt)
            ' ZalPoMes and ProizPoMes call the same routine with only the year of txtGodMes. The
            ' final flag is Da for ZalPoMes and Ne for ProizPoMes.
            Case "ZalPoMes"
                Call ZV_Zaliha_Proiz_PoMes(KadeIzv, txtOrgEd.Text, txtGOrgEd.Text, txtArtOd.Text, txtArtDo.Text, txtDob.Text, txtGr.Text, Podgrupi, _
                                   txtLok.Text, PecatiLok, txtBrandOd.Text, txtSifZbiren.Text, PrikIskl, _
                                   txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, txtTar.Text, _
                                   txtGodMes.Value.Year.ToString, bDanok, GrupiraPo, DaNe.Da)

            Case "ProizPoMes"
                Call ZV_Zaliha_Proiz_PoMes(KadeIzv, txtOrgEd.Text, txtGOrgEd.Text, txtArtOd.Text, txtArtDo.Text, txtDob.Text, txtGr.Text, Podgrupi, _
                                   txtLok.Text, PecatiLok, txtBrandOd.Text, txtSifZbiren.Text, PrikIskl, _
                                   txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, txtTar.Text, _
                                   txtGodMes.Value.Year.ToString, bDanok, GrupiraPo, DaNe.Ne)

            ' Realiz and the fallback both call InterRealiz with the year and with the month
            ' passed through TekProm.SrediSifra with length 2. Internal types come before external
            ' here, the reverse of the EkstInt call, and the final flag is Ne for Realiz and Da
            ' otherwise.
            Case "Realiz"
                Call InterRealiz(KadeIzv, txtOrgEd.Text, txtGOrgEd.Text, txtArtOd.Text, txtArtDo.Text, txtDob.Text, txtGr.Text, Podgrupi, _
                                  txtLok.Text, PecatiLok, txtBrandOd.Text, txtSifZbiren.Text, PrikIskl, _
                                  txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, txtTar.Text, _
                                  txtGodMes.Value.Year.ToString, TekProm.SrediSifra(txtGodMes.Value.Month.ToString, 2), _
                                  bDanok, TipDokInt, TipDokEkst, GrupiraPo, DaNe.Ne)

            Case Else
                Call InterRealiz(KadeIzv, txtOrgEd.Text, txtGOrgEd.Text, txtArtOd.Text, txtArtDo.Text, txtDob.Text, txtGr.Text, Podgrupi, _
                                   txtLok.Text, PecatiLok, txtBrandOd.Text, txtSifZbiren.Text, PrikIskl, _
                                   txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, txtTar.Text, _
                                   txtGodMes.Value.Year.ToString, TekProm.SrediSifra(txtGodMes.Value.Month.ToString, 2), _
                                  bDanok, TipDokInt, TipDokEkst, GrupiraPo, DaNe.Da)

        End Select


    End Sub

    Private Sub txtLok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLok.Validated
        ' Keeps the location checkbox shown only when the location field holds non-blank text.
        If txtLok.Text.Trim <> "" Then chLok.Visible = True Else chLok.Visible = False
    End Sub

    Private Sub txtOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd.Validated
        ' Org unit and org-unit group are mutually exclusive. Entering one clears the other when
        ' the field loses focus.
        If txtOrgEd.Text <> "" Then txtGOrgEd.Text = ""
    End Sub

    Private Sub txtGOrgEd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGOrgEd.Validated
        If txtGOrgEd.Text <> "" Then txtOrgEd.Text = ""
    End Sub

    Private Sub optVredn_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optVredn.CheckedChanged
        ' The tax option matters only for values, so it is shown exactly while the value option is
        ' checked.
        chDanok.Visible = optVredn.Checked
    End Sub

    ''' <summary>
    ''' Must be set before NacrtajEkran, DrugoLoad and IzvrsiPrikaz run, because all three branch on
    ''' it.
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
    ''' Resource keys for the left menu: seven report entries followed by three key-help entries.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim s As String() = {"a-prodZV_ekst_int", "a-intreal_mes", "a-zv_perfinizv", "a-zv_zalpomes", "a-zv_proizpomes", "a-zv_opstitros", "a-zv_realizacija", "h-F8p", "h-F11", "h-F12"}
        Return s
    End Function


End Class
End Namespace
