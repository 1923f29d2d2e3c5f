' Builds a report form whose title comes from ImeIzvestaj and which collects stock filters before
' running that report. NacrtajEkran lays out the filter controls in a left and a right panel.
' DrugoLoad then fills their captions and defaults, and DrugoLoadPoUserPref applies the saved
' brand bounds. IzvrsiPrikaz turns the checkbox, radio and list states into DaNe, KojaCena and
' Podreduvanje values and passes them, with the filter texts, to IzvMater.BrandZaliha. Two pairs
' of controls are linked through event handlers: the date field shows only while chNaDatum is
' checked, and chLok shows only while txtLok has text.
Imports ADODB
Imports System.Data.SqlClient
Imports System.Drawing.Printing

Partial Public Class PodgZalPoBrand

    ''' <summary>
    ''' Read and trimmed once, when the form is created. If it is non-empty, DrugoLoad uses it as
    ''' the default upper article bound in txtArtDo.
    ''' </summary>
    Private StoricMaxSifArt As String = TekParam.StoricMaxSifArt.Trim
    ''' <summary>
    ''' Compared against a literal in DrugoLoad to decide whether chRazbij starts checked.
    ''' </summary>
    Private KojaFirma As String = TekParam.KojaFirma

    ''' <summary>
    ''' The base constructor gets an empty first argument and AktMoznost, and it runs before
    ''' InitializeComponent creates the controls.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub

    Protected Overrides Function ImeIzvestaj() As String
        Return "ZALIHA PO BRANDOVI"
    End Function


    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-zal_po_oe", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovBezGroup()
        NadoluTekMe(0.01)
        ' The date field sits in the layout but stays hidden until chNaDatum is checked (see
        ' DrugoLoad and chNaDatum_CheckStateChanged).
        DodPoleMe("prazen", 17, lblNaDatum, chNaDatum)
        DodPoleMe("datum", 10, lblDatum, txtDatum)
        ZavrsiNovBezGroup()

        NovGroup(grboxSelect, "p-gr-orged")
        DodPoleOpis("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("p-gr_orged", 6, lblGOrgEd, txtGOrgEd, lblGImeOrgEd, 10)
        DodPole("p-OE", 10, lblLstOE, lstOrgEd)
        NadoluTekMe(1)
        ZavrsiGroup(400)

        ' These radio buttons choose the price kind that IzvrsiPrikaz maps to KojaCena. optNPS is
        ' checked by default, so a price kind is always selected when the form opens.
        NovGroupRadio(grboxKoiCeni, pnlLev, "meni-cena")
        DodPoleRadio("qwe", optSoDDV)
        DodPoleRadio("qwe", optBezDDV)
        DodPoleRadio("qwe", optBezRab)
        DodPoleRadio("qwe", optNPS)
        ZavrsiGroupRadio(220)
        optNPS.Checked = True

        NovBezGroup()
        ' lstPodr chooses the ordering. Its entries come from PopolniListi, not from this layout
        ' call.
        DodPoleMe("p-podr", 10, lblPodr, lstPodr)
        ZavrsiNovBezGroup()

        NovContainer(pnlDesen)

        NovGroup(grboxArt, "meni-art")
        DodPoleOpis("od", 6, lblArtOd, txtArtOd, lblImeArtOd, 10)
        DodPoleOpis("do", 6, lblArtDo, txtArtDo, lblImeArtdo, 10)

        ' These captions go through AltIm.NajdiOpcImeMaska, so their labels can differ from the
        ' keys shown here.
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)

        DodPoleOpis("Grupa", 6, lblGr, txtGr, lblImeGr, 10)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)
        ZavrsiGroup(400)

        NovGroup(grboxKoiArt, AltIm.NajdiOpcImeMaska("brand"))
        DodPoleOpis("od", 6, lblBrand, txtBrandOd, lblImeBrand, 15)
        DodPoleOpis("do", 6, lblBrandDo, txtBrandDo, lblImeBrand2, 15)
        ZavrsiGroup(400)

        NovBezGroup()
        DodPoleOpisMe("komint", 6, lblKom, txtKom, lblImeKom, 10)
        DodPoleMe("Lokacija", 10, lblLok, txtLok)

        DodPoleMe("prazen", 15, lblChLok, chLok)
        DodPoleMe("prazen", 15, lblstavki, chStavki)
        DodPoleMe("prazen", 15, lblRazbij, chRazbij)
        DodPoleMe("prazen", 14, lblPrikIskl, chPrikIskl)
        ZavrsiNovBezGroup()

        DefContainer()
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtOrgEd
        chNaDatum.Text = resTek.GetStrRob("p-ceni_na_datum")
        txtDatum.Visible = False
        lblDatum.Visible = False

        ' Sets the starting unit in order of precedence: an enforced restriction first, which also
        ' locks both unit boxes; then the default unit; then the default group; otherwise unit
        ' "1". Because IzvrsiPrikaz prefers txtOrgEd whenever it has text, a default unit always
        ' outranks a group.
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

        chStavki.CheckState = CheckState.Checked
        chStavki.Text = resTek.GetStrRob("p-stavki")

        chDanok.CheckState = CheckState.Checked
        chDanok.Text = resTek.GetStrRob("mp-So_danok")

        PopolniListi()

        lstOrgEd.Height = 50
        lstOrgEd.Width = 200
        lstOrgEd.PopolniLista("OrgEd")

        optSoDDV.Text = resTek.GetStrRob("mp-So_danok")
        optBezDDV.Text = resTek.GetStrRob("p-bez_ddv")
        optBezRab.Text = resTek.GetStrRob("p-bez_rab")
        optNPS.Text = resTek.GetStrRob("p-nps")
        optUl.Text = resTek.GetStrRob("kolkubrand")

        chLok.Text = resTek.GetStrRob("p-kontra")
        chLok.Visible = False

        ' An empty value leaves txtArtDo as it is.
        If StoricMaxSifArt <> "" Then
            txtArtDo.Text = StoricMaxSifArt
        End If

        If KojaFirma = "WELBEVIO" Then chRazbij.Checked = True

        chRazbij.Text = resTek.GetStrRob("p-razbij")

        chPrikIskl.Checked = True
        chPrikIskl.Text = resTek.GetStrRob("p-prikiskl")

    End Sub
    ''' <summary>
    ''' Runs after the main load and sets both brand bounds from user preferences, which can
    ''' overwrite whatever the load left there.
    ''' </summary>
    Protected Overrides Sub DrugoLoadPoUserPref()
        PostaviDefSifBrand(txtBrandOd)
        PostaviDefSifBrand(txtBrandDo)
    End Sub
    Protected Overrides Sub NaknPoPotv()
        Me.ActiveControl = txtOrgEd
    End Sub

    ''' <summary>
    ''' Binds lstPodr to an ArrayList of ArrListBox items. getIme is the shown text and getKod the
    ''' value. Index 0 is the article-code entry and index 1 is the name entry, and IzvrsiPrikaz
    ''' relies on that order.
    ''' </summary>
    Private Sub PopolniListi()
        Const ImeEl As String = "ime", kodEl As String = "artikli"
        Dim Temp As New ArrayList

        lstPodr.Font = New System.Drawing.Font(TekProm.fontTekNum, 9)

        With Temp
            .Add(New ArrListBox(resTek.GetStrRob("meni-art"), kodEl))
            .Add(New ArrListBox(resTek.GetStrRob("Ime"), ImeEl))
        End With

        With lstPodr
            .DataSource = Temp
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With

    End Sub
    ''' <summary>
    ''' Reads every filter control, translates it into the arguments that IzvMater.BrandZaliha
    ''' expects and makes that single call. Nothing is checked or trimmed beyond what is done here.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        'variables
        Dim SoStavki As DaNe = DaNe.Da
        Dim DodNovaCena As DaNe = DaNe.Ne
        Dim OrgEdBaz As String = ""
        Dim OrgEd As String = ""
        Dim GrOrgEd As String = ""
        Dim VoCeni As KojaCena
        Dim NaDat As DaNe = DaNe.Ne
        Dim DatNa As String = ""
        Dim NaKonLst As DaNe = DaNe.Ne
        Dim NoveCeni As DaNe = DaNe.Da
        Dim SoDanok As DaNe = DaNe.Da
        Dim PodredVo As Podreduvanje
        Dim GrOrg As BazaGrOrg
        Dim GrOrgGreski As Greski

        ' Maps the selected list position to a Podreduvanje value: 0 gives PoSifra, 1 gives PoIme.
        ' With no selection (-1), no branch matches and PodredVo keeps its default value.
        If lstPodr.SelectedIndex = 0 Then
            PodredVo = Podreduvanje.PoSifra
        ElseIf lstPodr.SelectedIndex = 1 Then
            PodredVo = Podreduvanje.PoIme
        ElseIf lstPodr.SelectedIndex = 2 Then
            PodredVo = Podreduvanje.PoGrupa
        ElseIf lstPodr.SelectedIndex = 3 Then
            PodredVo = Podreduvanje.PoPodgr
        ElseIf lstPodr.SelectedIndex = 4 Then
            PodredVo = Podreduvanje.PoLokacija
        ElseIf lstPodr.SelectedIndex = 5 Then
            PodredVo = Podreduvanje.PoKomintent
        End If

        If chStavki.CheckState = CheckState.Unchecked Then
            SoStavki = DaNe.Ne
        End If

        ' Resolves which units to report. A unit typed in txtOrgEd wins and leaves OrgEdBaz empty.
        ' Otherwise a typed group is loaded through BazaGrOrg.Podigni, and its unit list becomes
        ' OrgEdBaz, which stays empty if Podigni fails. With both boxes empty, the units checked
        ' in lstOrgEd are used. Example: txtOrgEd empty and txtGOrgEd "3" gives OrgEd "" and
        ' OrgEdBaz set to group 3's list.
        If txtOrgEd.Text.Trim <> "" Then
            OrgEd = txtOrgEd.Text.Trim
            OrgEdBaz = ""
        ElseIf txtGOrgEd.Text.Trim <> "" And txtOrgEd.Text.Trim = "" Then
            GrOrg = New BazaGrOrg
            If GrOrg.Podigni(txtGOrgEd.Text, PodigniOpcii.Postoecki, GrOrgGreski) = True Then
                OrgEdBaz = GrOrg.DajNizaOrgEd
            End If
            OrgEd = ""
        Else
            OrgEd = ""
            OrgEdBaz = lstOrgEd.DajCekirani
        End If


        ' optSoDDV maps to Krajna, optBezDDV to SoRabat, optBezRab to Osnovna and optNPS to
        ' DeviznaNPS.
        If optSoDDV.Checked = True Then
            VoCeni = KojaCena.Krajna
        ElseIf optBezDDV.Checked = True Then
            VoCeni = KojaCena.SoRabat
        ElseIf optBezRab.Checked = True Then
            VoCeni = KojaCena.Osnovna
        ElseIf optNPS.Checked = True Then
            VoCeni = KojaCena.DeviznaNPS
        End If

        ' The date is passed as txtDatum.Value.ToString, so its text format follows the current
        ' culture. DodNovaCena is set only when both the date box and optSoDDV are checked.
        If chNaDatum.Checked = True Then
            NaDat = DaNe.Da
            DatNa = txtDatum.Value.ToString
            If optSoDDV.Checked = True Then DodNovaCena = DaNe.Da
        End If

        ' chLok is unchecked whenever it is hidden, so only a shown checked box sets NaKonLst.
        If chLok.CheckState = CheckState.Checked Then
            NaKonLst = DaNe.Da
        End If

        '####################################################################################################
        '##  Proverka dali da se razbivat zalihi i relacii od fakturi kolku ima istiot artikal vo faktura ##
        '####################################################################################################
        If chRazbij.Checked = False Then
            ' SoDanok follows chRazbij, not chDanok: an unchecked chRazbij sends DaNe.Ne.
            SoDanok = DaNe.Ne
        End If

        If chPrikIskl.Checked = False Then
            ' NoveCeni follows chPrikIskl, which DrugoLoad checks by default.
            NoveCeni = DaNe.Ne
        End If

        ' Location and article bounds are trimmed here, while the brand, group, subgroup, customer
        ' and extra-field texts are passed exactly as typed.
        Call IzvMater.BrandZaliha(KadeIzv, OrgEd, txtBrandOd.Text, txtBrandDo.Text, txtGr.Text, txtPodg.Text, _
                                  txtKom.Text, PodredVo, SoStavki, OrgEdBaz, _
                                    VoCeni, NaDat, DatNa, DodNovaCena, _
                                    txtLok.Text.Trim, NaKonLst, _
                                    txtArtOd.Text.Trim, txtArtDo.Text.Trim, SoDanok, NoveCeni, _
                                    txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text)

    End Sub

    Private Sub chNaDatum_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chNaDatum.CheckStateChanged
        ' Keeps the date field and its label visible only while date-based pricing is requested.
        ' IzvrsiPrikaz reads txtDatum only in that case.
        If chNaDatum.CheckState = CheckState.Checked Then
            txtDatum.Visible = True
            lblDatum.Visible = True
        Else
            txtDatum.Visible = False
            lblDatum.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' The checkbox is offered only once a location is entered. Clearing the location hides and
    ''' unchecks it.
    ''' </summary>
    Private Sub txtLok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLok.Validated
        If txtLok.Text.Trim <> "" Then
            chLok.Visible = True
        Else
            chLok.Visible = False
            chLok.CheckState = CheckState.Unchecked
        End If
    End Sub
    ''' <summary>
    ''' Returns the keys for the side menu, with an empty string as the first entry.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"", "a-pregorg", "a-pregart", "a-kartart", "a-pregtipdok", "a-analmatdok", "a-ispfakt", "a-kalk", "h-F8p", "h-F11", "h-F12"}
    End Function


End Class
