' A report-options form for a blank inventory count list. NacrtajEkran builds the controls and
' DrugoLoad sets their defaults. The two radio handlers and the Validated handler then keep the
' visible fields, the date boxes and the sort list in line with the chosen mode. IzvrsiPrikaz
' reads every control and sends them to one of three report routines, depending on whether current
' stock, the special period mode, or stock on a date is selected. The settings read from TekParam
' at construction decide which optional controls exist.
Option Strict Off
Option Explicit On

Partial Public Class PodgBlanPopLista
    Inherits PodgOpst

#Region " Windows Form Designer generated code "

    Public Sub New(ByVal AktMoznost As String)

        ' The empty first argument and True are fixed for this form, and AktMoznost is passed
        ' through unchanged.
        MyBase.New("", AktMoznost, True)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#End Region

    '-------------------------------------------------------------------------------------------
    ' Deklarircija
    '-------------------------------------------------------------------------------------------
    Private SpecPopLista As String = TekParam.ZemiStr("Spec_Pop_Lista").Trim
    ''' <summary>
    ''' These fields are read once, when the form is created. SpecPopLista equal to "D" turns on the
    ''' special period mode. SpecPopListaIme is passed only to IzvCD.BlnPopListaProPer. KojaFirma
    ''' decides whether the chPrikLok row is laid out.
    ''' </summary>
    Private SpecPopListaIme As String = TekParam.ZemiStr("Spec_Pop_Lista_Ime").Trim
    Private KojaFirma As String = TekParam.KojaFirma.Trim


    '--------------------------------------------------------------------------------------------
    '  Override-ovi na osnovnata procedura
    '--------------------------------------------------------------------------------------------

    Protected Overrides Function ImeIzvestaj() As String
        Return "BLANKO POPISNA LISTA"
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-zal_po_oe", 550, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)
        NovBezGroup()
        NadoluTekMe(0.01)

        'Prvo lice
        DodPoleOpisMe("p-OE", 6, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

        DodPoleMe("prazen", 18, lblOdSifArt, chOdSifArt)

        'Prvo lice
        DodPoleMe("p-podr", 10, lblPodr, lstPodr)

        DodPoleMe("prazen", 15, lblDaliCeni, chDaliCeni)

        DodPoleMe("prazen", 10, lblDanok, chDanok)

        ' For "JPAU" and "AGRO" the chPrikLok row is not laid out here. btnTekZal_CheckedChanged
        ' applies the same test before showing it.
        If KojaFirma <> "JPAU" And KojaFirma <> "AGRO" Then
            DodPoleMe("prazen", 18, lblPrikLok, chPrikLok)
        End If

        ZavrsiNovBezGroup()

        '#Region "Kriterium"

        NovGroupRadio(grboxKoiArt, pnlLev, "prazen")

        DodPoleRadio("m-za_site", optSite)

        DodPoleRadio("p-nenula", optNeNula)

        DodPoleRadio("p-poz", optPoz)

        DodPoleRadio("p-neg", optNeg)


        ' The non-zero stock filter is the default choice in the first radio group.
        optNeNula.Checked = True

        ZavrsiGroupRadio(190)

        '#End Region

        NovGroupRadio(grboxZal, pnlLev, "opcii")

        DodPoleRadio("tekzal", btnTekZal)

        DodPoleRadio("zalnadat", btnZalDat)

        ' In special mode the group gets a third radio and a date range on one row. txtPocDat
        ' comes first, and txtDatSost sits to its right under the shared lblDatSost. The taller
        ' height of 325 makes room for the extra row.
        If SpecPopLista = "D" Then
            DodPoleRadio("p-specijalen", btnSpecPop)

            DodPole("p-za_period", 8, lblDatSost, txtPocDat)

            DodPoleDesnoTxt(1, 8, lblDatSost, txtDatSost)
            ZavrsiGroupRadio(325)

        Else

            DodPole("prazen", 8, lblDatSost, txtDatSost)
            ZavrsiGroupRadio(190)
        End If

        '#Region "Desen

        NovContainer(pnlDesen)
        NovGroup(grboxSelect, pnlDesen, "meni-art")

        'Vtor red
        DodPoleOpis("od", 6, lblArt, txtArtOd, lblImeArt, 15) 'KatArt

        'Treto lice
        DodPoleOpis("do", 6, lblArtDo, txtArtDo, lblImeArtDo, 15) 'KatArt

        ' The five extra article filters take their captions from AltIm keys. Their texts go, in
        ' this order, as the last filter arguments to every report call.
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art1"), 4, lblDr1, txtDrugo1, lblImeDr1, 15)
        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art2"), 4, lblDr2, txtDrugo2, lblImeDr2, 15)


        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art3"), 4, lblDr3, txtDrugo3, lblImeDr3, 15)

        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art4"), 4, lblDr4, txtDrugo4, lblImeDr4, 15)

        DodPoleOpis(AltIm.NajdiOpcImeMaska("p-pod_art5"), 4, lblDr5, txtDrugo5, lblImeDr5, 15)

        'Cetvrto lice
        DodPoleOpis("Grupa", 6, lblGr, txtGr, lblImeGr, 10)

        'Petto lice
        DodPoleOpis(AltIm.NajdiOpcImeMaska("Podgrupa"), 6, lblPodg, txtPodg, lblImePodg, 10)

        'Sesto lice
        DodPoleOpis(AltIm.NajdiOpcImeMaska("brand"), 4, lblBrands, txtBrandOd, lblImeBrand, 10)

        'Sedmto lice
        DodPoleOpis("zbbrand", 6, lblSifZbiren, txtSifZbiren, lblImeSifZbiren, 10)

        ZavrsiGroup(400)

        '#End Region

        'Vtor red vo pocetok
        DodPoleOpisMe("m-dobavuvac", 6, lblKom, txtKom, lblImeKom, 10)

        'Desno od Dob
        DodPoleMe("Lokacija", 10, lblLok, txtLok)

        'Treto lice
        DodPoleOpisMe("tarifa", 3, lblTar, txtTar, lblImeTar, 10)

        DefContainer()

    End Sub

    Protected Overrides Sub DrugoLoad()

        ActiveControl = txtOrgEd

        '--------------------------------------------------------------------------------------------
        ' Inicijalizacija na defaltna vrednost na objektot org. edinica
        '--------------------------------------------------------------------------------------------
        If TekParam.DefOrg <> "" Then
            ' If no default org unit is configured, "1" is used.
            txtOrgEd.Text = TekParam.DefOrg
        Else
            txtOrgEd.Text = "1"
        End If

        chDanok.CheckState = CheckState.Checked
        chDanok.Text = modPrv.resTek.GetStrRob("mp-So_danok")

        chDaliCeni.Text = modPrv.resTek.GetStrRob("p-so_ceni")

        chOdSifArt.Text = modPrv.resTek.GetStrRob("p-od_sifart")

        ' In special mode the label is widened to 100. Each date box is placed 2 pixels after the
        ' control before it. Otherwise the label shrinks to 5 and txtDatSost sits 10 pixels right
        ' of btnZalDat's left edge.
        If SpecPopLista = "D" Then
            btnSpecPop.Checked = True
            lblDatSost.Width = 100
            txtPocDat.Left = lblDatSost.Left + lblDatSost.Width + 2

            txtDatSost.Left = txtPocDat.Left + txtPocDat.Width + 2

            btnEkran.Checked = True
        Else
            btnTekZal.Checked = True
            lblDatSost.Width = 5
            txtDatSost.Left = btnZalDat.Left + 10
        End If

        txtDatSost.Value = Today
        txtPocDat.Value = DatVre.PrvDatumGod(Today)

        grboxZal.Height += 10

        ' Sets the sort list directly, because the CheckedChanged handlers run only when a radio's
        ' state actually changes.
        If btnTekZal.Checked Then PopolniListi() Else PopolniListi1()

        UnvFunkcii.PostaviDefSifBrand(txtBrandOd)

        chPrikLok.Text = modPrv.resTek.GetStrRob("prik-lok")


    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return ZgolemenaVisina(2.9)
    End Function

    Protected Overrides Sub NaknPoPotv()
        ' Puts focus back on the org unit field, the same field DrugoLoad focuses first.
        ActiveControl = txtOrgEd
    End Sub

    ''' <summary>
    ''' Binds three sort choices, with getIme displayed and getKod as the value. IzvrsiPrikaz
    ''' depends on their positions, so index 2 here means sorting by location.
    ''' </summary>
    Private Sub PopolniListi()
        Dim lstPodrobnosti As New ArrayList

        lstPodr.Font = New Drawing.Font(TekProm.fontTekNum, 9)

        With lstPodrobnosti
            .Add(New ArrListBox(modPrv.resTek.GetStrRob("meni-art"), "artikli"))
            .Add(New ArrListBox(modPrv.resTek.GetStrRob("Ime"), "ime"))
            .Add(New ArrListBox(modPrv.resTek.GetStrRob("Lokacija"), "lokacija"))
        End With

        With lstPodr
            .DataSource = lstPodrobnosti
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    ''' <summary>
    ''' Same as PopolniListi, except that the third entry is price. IzvrsiPrikaz maps index 2 to
    ''' PoKasa when current stock is not selected.
    ''' </summary>
    Private Sub PopolniListi1()
        Dim lstPodrobnosti As New ArrayList

        lstPodr.Font = New Drawing.Font(TekProm.fontTekNum, 9)

        With lstPodrobnosti
            .Add(New ArrListBox(modPrv.resTek.GetStrRob("meni-art"), "artikli"))
            .Add(New ArrListBox(modPrv.resTek.GetStrRob("Ime"), "ime"))
            .Add(New ArrListBox(modPrv.resTek.GetStrRob("m-cena"), "cena"))
        End With

        With lstPodr
            .DataSource = lstPodrobnosti
            .DisplayMember = "getIme"
            .ValueMember = "getKod"
        End With
    End Sub

    Protected Overrides Sub IzvrsiPrikaz()

        Dim KojaZal As KojaZaliha
        Dim Poredenje As Podreduvanje
        Dim Ok As Boolean
        ' The tax flag starts as Da and is cleared only when the box is fully unchecked. The price
        ' flag becomes Da only when its box is fully checked.
        Dim DaliDanok As DaNe = DaNe.Da
        Dim DaliCeni As DaNe = DaNe.Ne
        Dim OdSifArt As DaNe = DaNe.Ne
        Dim DaliPrikLok As DaNe = DaNe.Ne

        Ok = True

        If optSite.Checked Then
            KojaZal = KojaZaliha.Site
        ElseIf optNeNula.Checked Then
            KojaZal = KojaZaliha.NeNula
        ElseIf optPoz.Checked Then
            KojaZal = KojaZaliha.Pozitivni
        Else
            KojaZal = KojaZaliha.Negativni
        End If

        ' Sorting is chosen by list position. If nothing is selected, Poredenje keeps the enum's
        ' zero default.
        If lstPodr.SelectedIndex = 0 Then
            Poredenje = Podreduvanje.PoSifra
        ElseIf lstPodr.SelectedIndex = 1 Then
            Poredenje = Podreduvanje.PoIme
        ElseIf lstPodr.SelectedIndex = 2 Then
            ' Ok is always True here, so this tests whether current stock is selected. For
            ' example, index 2 with current stock gives PoLokacija, and the same index in the
            ' dated or special mode gives PoKasa.
            If btnTekZal.Checked = Ok Then Poredenje = Podreduvanje.PoLokacija Else Poredenje = Podreduvanje.PoKasa
        End If

        If chDanok.CheckState = CheckState.Unchecked Then DaliDanok = DaNe.Ne

        If chDaliCeni.CheckState = CheckState.Checked Then DaliCeni = DaNe.Da

        If chOdSifArt.Checked = True Then OdSifArt = DaNe.Da

        If chPrikLok.Checked = True Then DaliPrikLok = DaNe.Da

        ' Only the current stock call receives OdSifArt and DaliPrikLok. Only the special call
        ' receives SpecPopListaIme and both dates. The dated call receives txtDatSost as a string.
        ' Tariff, brand and group code are trimmed, while the other texts are passed as typed.
        If btnTekZal.Checked = True Then
            'NOTA: Na proveriii moze i da ne e P/K/T/O dovolno P
            'NOTA: Pazi visliki prosledeni preku svrzan objekt kradenje vreme
            IzvMater.BlankoPopLista(KadeIzv, txtOrgEd.Text, txtArtOd.Text, txtArtDo.Text, txtGr.Text, txtPodg.Text, txtLok.Text, txtKom.Text, Poredenje, KojaZal, DaliDanok, txtTar.Text.Trim, txtBrandOd.Text.Trim, txtSifZbiren.Text.Trim, DaliCeni, OdSifArt, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, DaliPrikLok)

        ElseIf btnSpecPop.Checked = True Then 'Period
            ' The special period call receives the start and end dates as date values, together
            ' with the configured name.
            IzvCD.BlnPopListaProPer(KadeIzv, txtOrgEd.Text, SpecPopListaIme, txtArtOd.Text, txtArtDo.Text, txtGr.Text, txtPodg.Text, txtLok.Text, txtKom.Text, Poredenje, KojaZal, DaliDanok, txtTar.Text.Trim, txtBrandOd.Text.Trim, txtSifZbiren.Text.Trim, txtPocDat.Value, txtDatSost.Value, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, DaliCeni)

        Else
            IzvMater.BlPopListaDatum(KadeIzv, txtOrgEd.Text, txtArtOd.Text, txtArtDo.Text, txtGr.Text, txtPodg.Text, txtLok.Text, txtKom.Text, Poredenje, KojaZal, DaliDanok, txtTar.Text.Trim, txtBrandOd.Text.Trim, txtSifZbiren.Text.Trim, txtDatSost.Value.ToString, txtDrugo1.Text, txtDrugo2.Text, txtDrugo3.Text, txtDrugo4.Text, txtDrugo5.Text, DaliCeni)
        End If

    End Sub

    ''' <summary>
    ''' Runs when focus leaves the checkbox, not on every click. Hidden controls keep their values,
    ''' so IzvrsiPrikaz still reads chDanok and the radio group while they are hidden.
    ''' </summary>
    Private Sub chOdSifArt_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles chOdSifArt.Validated
        If chOdSifArt.CheckState = CheckState.Checked Then
            chDanok.Visible = False
            grboxKoiArt.Visible = False
        Else
            chDanok.Visible = True
            grboxKoiArt.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Leaving current stock enables the date, hides chOdSifArt and swaps in the price-based sort
    ''' list. It also clears chPrikLok before hiding it, so a hidden location option is never passed
    ''' as Da. Returning to current stock reverses this, except that chOdSifArt keeps whatever it
    ''' last held.
    ''' </summary>
    Private Sub btnTekZal_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTekZal.CheckedChanged
        'Datum ne moze druge osven tekoven

        If btnTekZal.Checked = False Then
            txtDatSost.Enabled = True
            chOdSifArt.Visible = False
            PopolniListi1()
            chPrikLok.Checked = False
            chPrikLok.Visible = False
        Else
            txtDatSost.Enabled = False
            chOdSifArt.Visible = True
            PopolniListi()
            If KojaFirma <> "JPAU" And KojaFirma <> "AGRO" Then chPrikLok.Visible = True
        End If

    End Sub


    Protected Overrides Function DefMeniLevo() As String()

        Return New String() {"", "a-pregart", "a-kartart", _
   "a-pregtipdok", "a-analmatdok", "a-ispfakt", "a-kalk"}
    End Function
    ''' <summary>
    ''' The start date can be edited only while the special period mode is selected.
    ''' </summary>
    Private Sub btnSpecPop_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSpecPop.CheckedChanged
        If btnSpecPop.Checked = True Then
            txtPocDat.Enabled = True
        Else
            txtPocDat.Enabled = False
        End If

    End Sub

End Class
