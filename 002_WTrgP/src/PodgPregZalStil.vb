' Collects options for a stock-by-style report and runs it as a silent Excel export. The user
' picks an org unit, subgroup, style text, a listing mode, a stock filter and a price basis.
' IzvrsiPrikaz turns the checked radio buttons into one-letter codes and passes them to IzvAfter
' routines. NacrtajEkran lays out the controls that the constructor creates, and DrugoLoad then
' sets the start state. A list group, shown only while optNamalCeni is checked, lets the user
' import a style list from Excel, pick an existing list, or bulk-change style prices from an
' imported sheet. txtListaBroj is kept in step with the last list number stored by
' BazaTenokStilList.
Option Explicit On
Option Strict On

Public Class PodgPregZalStil

    Private GreskaProv As New ErrorProvider
    ''' <summary>
    ''' Read once when the form is built, trimmed, and passed as the first argument to both report
    ''' routines in IzvrsiPrikaz.
    ''' </summary>
    Private ExpExcelTivko As String = TekParam.ZemiStr("exp_excel_tivko").Trim
    ''' <summary>
    ''' Caption for the style-text field, used in NacrtajEkran after EkranOpst.PrefixNeKod.
    ''' </summary>
    Private bAltIme2_Opis As String = TekParam.ZemiStr("altime2_opis").Trim

    ''' <summary>
    ''' Every control that NacrtajEkran places is created here, so the layout helpers get real
    ''' objects rather than Nothing.
    ''' </summary>
    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost, True)

        optSite = New OpstRadioButton
        optNeNula = New OpstRadioButton
        optPoz = New OpstRadioButton
        optNeg = New OpstRadioButton
        optNula = New OpstRadioButton
        optKartica = New OpstRadioButton
        optKarticaStil = New OpstRadioButton
        optNamalCeni = New OpstRadioButton
        optPregledSken = New OpstRadioButton
        optTekKat = New OpstRadioButton
        optCena1 = New OpstRadioButton
        optCena2 = New OpstRadioButton
        grboxKoiArt = New GroupBox
        lblOrgEd = New Label
        lblImeOrgEd = New Label
        ' Each name label is created before the TugaSifra that receives it, so the box gets a live
        ' label rather than Nothing.
        txtOrgEd = New TugaSifra("OrgEd", 6, lblImeOrgEd, True, Nothing)
        lblPodgr = New Label
        lblImePodgGr = New Label
        txtPodgGr = New TugaSifra("Podgrupi", 6, lblImePodgGr)
        lblStilTXT = New Label
        lblImeStilTXT = New Label
        txtStilTXT = New TugaSifra("StilTXT", 20, lblImeStilTXT, True, Nothing, True)
        grboxOpt = New GroupBox
        optPoStilovi = New OpstRadioButton
        optDetalnoArt = New OpstRadioButton
        optBrokenSizes = New OpstRadioButton
        optSumarnoOrgEd = New OpstRadioButton
        cmdImportLista = New Button
        btnIzborLista = New Button
        btnOpasPromCena = New Button
        btnOpasPromCenaPoList = New Button

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The left panel holds the org unit, the listing-mode radios and the price-basis radios. The
    ''' right panel holds style text and subgroup, the stock-filter radios and the list group.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("meni-art", 550, TekProm.fontTekNum, 9, 880)

        SetirajParamForma(TekProm.TipoviMaski.Mala)

        NovContainer(pnlLev)
        NadoluTekMe(0.01)
        NovGroup(grpBox, pnlLev)

        DodPoleOpis("p-OE", 4, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)

        ZavrsiGroup(400)

        NovGroupRadio(grboxOpt, pnlLev, "m-prikazi")
        DodPoleRadio("p-po-stilovi", optPoStilovi)
        DodPoleRadio("p-detalno-po-art", optDetalnoArt)
        DodPoleRadio("p-broken-sizes", optBrokenSizes)

        DodPoleRadio("p-sum-orged", optSumarnoOrgEd)
        DodPoleRadio("p-kart", optKarticaStil)
        DodPoleRadio("p-kart-detalna", optKartica)
        DodPoleRadio("predlog-namal-ceni", optNamalCeni)
        DodPoleRadio("pregled-sken", optPregledSken)
        ' Made 70 units wider than the width the radio helper gives it.
        With optNamalCeni
            .Width += 70
        End With

        ZavrsiGroupRadio(300)

        NovGroupRadio(grpBoxCeni, pnlLev, "spored")
        DodPoleRadio("tek-kat-cena", optTekKat)
        ' Both price options start with a placeholder caption; DrugoLoad replaces it with
        ' TekParam.CenaNaslov1 and CenaNaslov2.
        DodPoleRadio("prazen", optCena1)
        DodPoleRadio("prazen", optCena2)
        ZavrsiGroupRadio(300)


        NadoluTekMe(0.5)
        NovContainer(pnlDesen)
        NovGroup(grpBoxD, pnlDesen)

        DodPoleOpis(EkranOpst.PrefixNeKod & bAltIme2_Opis, 10, lblStilTXT, txtStilTXT, lblImeStilTXT, 5)
        txtStilTXT.FontLatinSet()

        DodPoleOpis("Podgrupa", 5, lblPodgr, txtPodgGr, lblImePodgGr, 10)
        ZavrsiGroup(400)

        NovGroupRadio(grboxKoiArt, pnlDesen, "prazen")
        DodPoleRadio("m-za_site", optSite)
        DodPoleRadio("p-nenula", optNeNula)
        DodPoleRadio("p-basnula", optNula)
        DodPoleRadio("p-poz", optPoz)
        DodPoleRadio("p-neg", optNeg)
        ZavrsiGroupRadio(190)

        'izbor od lista
        NovGroup(grpBoxLista)
        DodPole("m-brlista", 5, lblListaBroj, txtListaBroj)
        DodPole("m-proczgol", 5, lblProcZgol, txtProcZgol)
        DodButton("import-excel", 16, cmdImportLista)

        ' Setting Left puts btnIzborLista to the right of cmdImportLista with a 5-unit gap,
        ' replacing the position the helper gave it.
        DodPoleDesnoBezLbl(16, btnIzborLista, lblProcZgol, 20)
        With btnIzborLista
            .Left = cmdImportLista.Left + cmdImportLista.Width + 5
            .Text = resTek.GetStrRob("izbor-od-lista")
        End With

        'promcena
        DodButton("meni-promcena", 16, btnOpasPromCena)
        ' Marked in salmon and left out of the tab order, like the list-based price button below.
        With btnOpasPromCena
            .BackColor = Color.LightSalmon
            .TabStop = False
        End With

        ' Uses the same Left as btnIzborLista, so both sit in one column to the right of
        ' cmdImportLista.
        DodPoleDesnoBezLbl(16, btnOpasPromCenaPoList, lblProcZgol, 20)
        With btnOpasPromCenaPoList
            .Left = cmdImportLista.Left + cmdImportLista.Width + 5
            .Text = resTek.GetStrRob("promc-od-lista")
            .BackColor = Color.LightSalmon
            .TabStop = False
        End With

        ZavrsiGroup(400)

        NadoluTekMe(0.5)
        ZavrsiGroup(400)

        DefContainer()
        ' Checking optPoStilovi raises its CheckedChanged handler, which shows grpBoxCeni.
        ' Together with optSite, this makes "by styles, all stock" the default.
        optPoStilovi.Checked = True
        optSite.Checked = True
    End Sub


    ''' <summary>
    ''' The list group stays hidden until optNamalCeni is checked. txtListaBroj is filled with the
    ''' last stored list number, and the price options get their real captions.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()

        grpKadePrikazi.Visible = False
        grpBoxLista.Visible = False
        DefKontrola()

        Me.Width = 900

        'treba da prikazam posledna
        PrikPoslStilLista()
        optTekKat.Checked = True
        optCena1.Text = UnvMakKodnaStr.CistoKonv_UTF8_MK(TekParam.CenaNaslov1)
        optCena2.Text = UnvMakKodnaStr.CistoKonv_UTF8_MK(TekParam.CenaNaslov2)
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 500
    End Function

    Private Sub DefKontrola()
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Sub NaknPoPotv()
        DefKontrola()
    End Sub


    ''' <summary>
    ''' Example: with optBrokenSizes and optPoz checked, Prik is "B" and kojaZal is Pozitivni, so
    ''' PregZalStil runs. prikCena stays "" unless the mode is by styles. If no mode is checked,
    ''' Prik stays "".
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        Dim ok As Boolean = True
        Dim Prik, prikCena As String
        Dim kojaZal As KojaZaliha
        Prik = ""
        prikCena = ""

        If optPoStilovi.Checked Then
            Prik = "S"

            ' Here ok is True, so the comparison is just a Checked test. When neither named price
            ' is chosen, the code "K" is sent.
            If optCena1.Checked = ok Then
                prikCena = "1"
            ElseIf optCena2.Checked = ok Then
                prikCena = "2"
            Else
                'rakovodi od tekst-kategorija
                prikCena = "K"
            End If
        ElseIf optDetalnoArt.Checked Then
            Prik = "D"
        ElseIf optBrokenSizes.Checked Then
            Prik = "B"
        ElseIf optSumarnoOrgEd.Checked Then
            Prik = "O"
        ElseIf optKartica.Checked Then
            Prik = "K"
        ElseIf optKarticaStil.Checked Then
            Prik = "L"
        ElseIf optNamalCeni.Checked Then
            Prik = "C"
        ElseIf optPregledSken.Checked Then
            Prik = "N"
        End If

        ' The last branch catches everything else, so Negativni is chosen whenever none of the
        ' first four filters is checked.
        If optSite.Checked = ok Then
            kojaZal = KojaZaliha.Site
        ElseIf optNeNula.Checked = ok Then
            kojaZal = KojaZaliha.NeNula
        ElseIf optPoz.Checked = ok Then
            kojaZal = KojaZaliha.Pozitivni
        ElseIf optNula.Checked = ok Then
            kojaZal = KojaZaliha.Nula
        Else
            kojaZal = KojaZaliha.Negativni
        End If

        Dim excParam As New WTrgP.OfficeExcel.ExcelGenerator.ExcelParamStru
        excParam.SamoVoExcel = "D"
        excParam.SkrijRepDali = True 'DA ne go pitame dali sakat da go snimat
        excParam.ZacuvajVoTisina = True 'DA ne go pitame dali ke go zacuvaat na odredena lokacija vo tisina

        ' The two card modes send today as both start and end date. They do not use the stock
        ' filter, the list number or the percent.
        If Prik = "K" OrElse Prik = "L" Then
            '20120427 se menuva nov vo novite
            IzvAfter.PregKartStil(ExpExcelTivko, excParam, "C:\", True, Today, Today, txtOrgEd.Text.Trim, txtPodgGr.Text.Trim, Prik, txtStilTXT.Text.Trim)
        Else
            ' The list number and percent are converted with Konv and always sent, even when the
            ' list group is hidden.
            IzvAfter.PregZalStil(ExpExcelTivko, excParam, "C:\", txtOrgEd.Text.Trim, txtPodgGr.Text.Trim, Prik, kojaZal, txtStilTXT.Text.Trim, Konv.TxtVoInt(txtListaBroj.Text), Konv.TxtVoDec(txtProcZgol.Text), prikCena)
        End If

    End Sub


    ''' <summary>
    ''' Each row's Pole1C value is saved as a style under a new list number, one above the last
    ''' stored one, with 1-based item order and a single server date. Example: if the last list is
    ''' 41 and the sheet has 3 rows, list 42 gets items 1 to 3.
    ''' </summary>
    Private Sub cmdImportLista_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdImportLista.Click
        Dim dd1 As DataSet
        Dim ImportOKO As ObrImpTxtKalk
        Dim PostKojaTab As String = "liststil"
        Dim PoKoiFormat As ObrImpTxtKalk.ImportFormati = ObrImpTxtKalk.ImportFormati.Excel_F
        ImportOKO = New ObrImpTxtKalk("a-qwe", PostKojaTab, PoKoiFormat)

        ImportOKO.ShowDialog()

        dd1 = ImportOKO.VratiData
        ImportOKO.Dispose()

        If dd1 Is Nothing OrElse dd1.Tables Is Nothing OrElse dd1.Tables.Count <= 0 Then Return

        Dim dt1 As DataTable


        dt1 = dd1.Tables(0)

        If dt1 Is Nothing OrElse dt1.Rows.Count <= 0 Then Return

        Dim brRed, BrStavkKons As Integer
        brRed = dt1.Rows.Count

        ' Refreshed from the store before the base number is computed, so a number the user typed
        ' is replaced whenever DajPoslStilLista succeeds.
        PrikPoslStilLista()

        'treba da se snimi prethodno brListaFromControl+1
        Dim BaznoLT As Integer
        Dim OdredenStil As String
        Dim datum_is As Date
        Dim Uspeh As Boolean
        '20130801 dodadeno
        BaznoLT = Konv.TxtVoInt(txtListaBroj.Text) + 1
        datum_is = DatVre.DatumNaServerot(True)

        For BrStavkKons = 0 To brRed - 1

            OdredenStil = Konv.ObjVoStr(dt1.Rows(BrStavkKons)("Pole1C"))
            Uspeh = BazaTenokStilList.ZacuvajStilListi(BaznoLT, OdredenStil, BrStavkKons + 1, datum_is)
            ' Saving stops at the first failure; rows saved before it stay in list BaznoLT, and
            ' the refresh below then shows the new last number.
            If Not Uspeh Then Exit For

        Next
        PrikPoslStilLista()

    End Sub

    ''' <summary>
    ''' txtListaBroj changes only when DajPoslStilLista returns True; otherwise its current text
    ''' stays.
    ''' </summary>
    Private Sub PrikPoslStilLista()
        Dim PosLista As Integer
        If BazaTenokStilList.DajPoslStilLista(PosLista) Then txtListaBroj.Text = PosLista.ToString("0")

    End Sub

    Private Sub optNamalCeni_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optNamalCeni.CheckedChanged
        grpBoxLista.Visible = optNamalCeni.Checked
    End Sub

    ''' <summary>
    ''' The textbox changes only if pom1 holds a value that converts to a number above zero after
    ''' the call.
    ''' </summary>
    Private Sub btnIzborLista_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnIzborLista.Click
        Dim pom1 As String = ""
        IzvAfter.IzborLista(pom1)
        If Konv.ObjVoInt(pom1) > 0 Then txtListaBroj.Text = pom1
    End Sub


    ''' <summary>
    ''' The button stays disabled while the modal price dialog is open, and that dialog receives the
    ''' current style text.
    ''' </summary>
    Private Sub btnOpasPromCena_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOpasPromCena.Click
        btnOpasPromCena.Enabled = False
        Dim oc As New ObrPromCStil("a-prom-cena-stil", txtStilTXT.Text.Trim)
        oc.ShowDialog()
        oc.Dispose()
        btnOpasPromCena.Enabled = True

    End Sub

    ''' <summary>
    ''' The Finally block turns the button back on for every exit, including the early Return and
    ''' Exit Sub paths.
    ''' </summary>
    Private Sub btnOpasPromCenaPoList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOpasPromCenaPoList.Click
        btnOpasPromCenaPoList.Enabled = False
        Try
            Dim dd1 As DataSet
            Dim ImportOKO As ObrImpTxtKalk
            Dim PostKojaTab As String = "promclist"
            Dim PoKoiFormat As ObrImpTxtKalk.ImportFormati = ObrImpTxtKalk.ImportFormati.Excel_F
            ImportOKO = New ObrImpTxtKalk("a-qwe", PostKojaTab, PoKoiFormat)

            ImportOKO.ShowDialog()

            dd1 = ImportOKO.VratiData
            ImportOKO.Dispose()

            If dd1 Is Nothing OrElse dd1.Tables Is Nothing OrElse dd1.Tables.Count <= 0 Then Return

            Dim dt1 As DataTable

            dt1 = dd1.Tables(0)
            If dt1 Is Nothing OrElse dt1.Rows.Count <= 0 Then Return

            ' The imported data is passed to IzvBrz.NoviC_Stil_List before the confirmation, which
            ' defaults to No. Declining leaves every price unchanged.
            IzvBrz.NoviC_Stil_List(dd1, "")
            If Not Msg.Norrelor("prom-ceni-stil", DaNe.Ne) Then Exit Sub

            Dim brRed, BrStavkKons As Integer
            brRed = dt1.Rows.Count
            Dim sto As String
            Dim vo_koi_cena As Decimal
            Dim ok, uspeh As Boolean
            Dim VredF As OpstTextBox
            uspeh = True

            For BrStavkKons = 0 To brRed - 1

                ' Each row must supply a Stil column and a NovaCena column.
                sto = Konv.ObjVoStr(dt1.Rows(BrStavkKons)("Stil"))
                vo_koi_cena = Konv.ObjVoDec(dt1.Rows(BrStavkKons)("NovaCena"))

                ' A new OpstTextBox is made for each row and passed to PromCenaStil.
                VredF = New OpstTextBox

                ok = ObrPromCStil.PromCenaStil(sto, vo_koi_cena, 0, 0, VredF, 1)
                ' The first failure shows "neuspesno" and stops the loop; rows already changed
                ' keep their new prices. "uspesno" appears only if every row succeeds.
                If Not ok Then
                    Msg.Kazi("neuspesno")
                    uspeh = ok
                    Exit For
                End If

            Next

            If uspeh Then Msg.Kazi("uspesno")
        Finally
            btnOpasPromCenaPoList.Enabled = True
        End Try

    End Sub

    ''' <summary>
    ''' The price-basis group is shown only in by-styles mode, the one mode where IzvrsiPrikaz reads
    ''' the price options.
    ''' </summary>
    Private Sub optPoStilovi_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optPoStilovi.CheckedChanged
        Dim ok As Boolean = True

        If optPoStilovi.Checked = ok Then
            grpBoxCeni.Visible = True
        Else
            grpBoxCeni.Visible = False
        End If
    End Sub
End Class
