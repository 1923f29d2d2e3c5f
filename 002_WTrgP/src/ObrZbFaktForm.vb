' Builds aggregate invoices from documents that a stored procedure lists for a chosen org group,
' document type and date range. On load, PopolniTipDok reads the mapping from source unit/type to
' aggregate unit/type/account into bSiteKombAccr, which later validates the type and routes each
' invoice. Raspredelba (button or F4) fills the grid through ZemiIspratnici, which also sets the
' one-customer flags from the current type. The user marks rows with "+", which locks the filter
' fields. IzvrsiObrabotka then walks the grid in order: Form1Fra merges each marked row with the
' following marked rows that match it, saves one invoice through ZacuvajEdnaZbirnaFaktura and
' prints it, so grid order decides the grouping.
Imports System.Data.SqlClient
Public Class ObrZbFaktForm
    Inherits WTrgP.ObrOpst

    Sub New(AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' True while focus is in a grid-panel text box and False in the header group; MozePreviewNavig
    ''' reads it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' These parameters are read once when the form is built, and the "D"/"N" flags are compared as
    ''' exact strings, so other values act as neither.
    ''' </summary>
    Private DefGrOrg As String = TekParam.ZemiStr("dokrzb_defgrorg")
    ''' <summary>
    ''' "D" adds an extra choice to the print-options dialog in IzvrsiObrabotka, and its answer
    ''' decides DaliRazdrobi.
    ''' </summary>
    Private bDaliSodrziEd As String = TekParam.ZemiStr("Dali_SodrziEd")
    ''' <summary>
    ''' "D" takes the due days from the customer record and uses that value for every row of the
    ''' group, so due days never split a group.
    ''' </summary>
    Private ZbZemiRokOdKom As String = TekParam.ZemiStr("ZbZemiRokOdKom")
    ''' <summary>
    ''' Comma-separated document types; when the chosen type is listed, all marked rows of one unit
    ''' go to the org unit's own customer.
    ''' </summary>
    Private ZbFakSifDokZbirno1Kup As String = TekParam.ZemiStr("ZbFakSifDokZbirno1Kup")
    ''' <summary>
    ''' Comma-separated document types that also set OdatNaEdenKupPosebno, which gives one invoice
    ''' per marked row.
    ''' </summary>
    Private ZbFakSifDok1Kup As String = TekParam.ZemiStr("ZbFakSifDok1Kup")
    ''' <summary>
    ''' "D" makes the customer object part of the grouping key and stores it on the invoice.
    ''' </summary>
    Private ZbFakPoObj As String = TekParam.ZemiStr("ZbFakPoObj")
    ''' <summary>
    ''' Passed to BazaDokrZb.DoBrojSleden only when it is greater than zero.
    ''' </summary>
    Private bDoBrojSleden As Integer = TekParam.ZemiInt("OgrBrojDokZb")
    ''' <summary>
    ''' "N" stops the salesman from being compared when rows are grouped; any other value keeps the
    ''' comparison.
    ''' </summary>
    Private ZbFakPoPatnik As String = TekParam.ZemiStr("ZbFakPoPatnik")

    ''' <summary>
    ''' Both flags are reset and set on each fetch. OdatNaEdenKupPosebno is never True unless
    ''' OdatNaEdenKup is too.
    ''' </summary>
    Private OdatNaEdenKup As Boolean = False
    Private OdatNaEdenKupPosebno As Boolean = False

    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me

        ' The height comes from TocnaVisina, which returns 620.
        OpstiPodatociForma("prazen", TocnaVisina, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        '**************** Revers group prvenstveno zatoa sto txtSifKup mora da moze da se skokne po Y-oska
        NovGroup(grboxOsn)
        DodPoleOpis("p-gr_orged", 6, lblSifGOe, txtSifGOe, lblImeGOrg, 30)
        DodPoleOpis("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 30)
        DodPole("datum", 8, lblDatumOd, txtDatumOd)
        DodPoleDesnoTxt(1, 8, lblDatumOd, txtDatumDo)
        ' The suggest button goes to the right of the date-to field and is then moved 80 pixels
        ' further.
        DodPoleDesnoBezLbl(1 + 9, cmdRaspr, lblDatumDo, 27)
        cmdRaspr.Text = resTek.GetStrRob("cmd-predlozi")
        cmdRaspr.Left = cmdRaspr.Left + 80

        DodPole("mp-Datum_dok", 8, lblDatFakt, txtDatFakt)
        DodPoleDesnoBezLbl(1 + 9, cmdSite, lblDatFakt, 23)
        cmdSite.Text = resTek.GetStrRob("site")
        DodPoleDesnoBezLbl(1 + 9, cmdNiedno, lblDatFakt, 34)
        cmdNiedno.Text = resTek.GetStrRob("nieden")

        ZavrsiGroup(624)

        '******* Nova modelska Grupa bez danocni analitiki 
        NovBezGroup()
        Dim fontPanelika As New Font(TekProm.fontTek, 10)
        Dim fontTekNum As New Font(TekProm.fontTekNum, 10)
        Dim fontLister As New Font(TekProm.fontTekNum, 10)
        Dim fontTekNumMali As New Font(TekProm.fontTekNum, 9)

        pnlStavki.Location = New Point(5, 160)
        pnlStavki.Size = New Size(830, 358)
        txtOeDokBroj.Font = fontTekNum
        txtDatum.Font = fontTekNum
        txtPlus.Font = fontTekNum
        txtIznos.Font = fontTekNum
        txtOeNarBroj.Font = fontTekNum

        ' The column order must match the positional acRed array built in ZemiIspratnici.
        ' Zero-width columns are hidden but carry the codes, taxes and ids that Form1Fra reads
        ' back with Pole.
        MojList = New NasLstEd("MojListZbFakt", 2, 5, 820, 300, Nothing, True, fontLister, fontPanelika)
        MojList.TabIndex = 0
        MojList.MozeBrisenjeRed = True
        MojList.PocniCrtanje()
        MojList.SpecFontKoloni = True
        MojList.DodajKolona("plus", "", txtPlus, 20)
        MojList.DodajKolona("oedokbroj", resTek.GetStrRob("p-ispr"), txtOeDokBroj, 100, True)
        MojList.DodajKolona("Ispratnica", resTek.GetStrRob("m-opis"), txtIspratnica, 100, True)
        MojList.DodajKolona("datum", resTek.GetStrRob("datum"), txtDatum, 100, True)
        MojList.DodajKolona("iznos", resTek.GetStrRob("m-iznos"), txtIznos, 110, True)
        MojList.DodajKolona("sifkup", "", txtSifKup, 0, True)
        MojList.DodajKolona("sifobj", "", txtSifObj, 0, True)
        MojList.DodajKolona("imekup", resTek.GetStrRob("m-komint"), txtImeKup, 160, True)
        MojList.DodajKolona("imegrad", resTek.GetStrRob("p-grad"), txtImeGrad, 110, True)
        MojList.DodajKolona("patnik", resTek.GetStrRob("p-komerc"), txtPatnik, 30, True)
        MojList.DodajKolona("danok1", "", txtDanok1, 0, True)
        MojList.DodajKolona("danok2", "", txtDanok2, 0, True)
        MojList.DodajKolona("rok", "", txtRok, 0, True)
        MojList.DodajKolona("kasa", "", txtKasa, 0, True)
        MojList.DodajKolona("kojasmetka", "", txtKojaSmetka, 0, True)
        MojList.DodajKolona("specformapec", "", txtSpecFormaPec, 0, True)
        MojList.DodajKolona("sifoe", "", txtOe, 0, True)
        MojList.DodajKolona("sifdok", "", txtDok, 0, True)
        MojList.DodajKolona("brdok", "", txtBroj, 0, True)
        MojList.DodajKolona("dokrid", "", txtDokrID, 0, True)
        MojList.DodajKolona("oenarbroj", resTek.GetStrRob("m-naracki"), txtOeNarBroj, 100, True)
        MojList.DodajKolona("loknar", resTek.GetStrRob("Lokacija"), txtLokaciiNar, 55, True)
        ' An empty editing row is added before drawing ends; a row like this has no dokrid, so
        ' marking and processing skip it.
        MojList.DodajRedica()
        MojList.ZavrsiCrtanje()
        MojList.PostaviCallBackRutini(AddressOf OdiVoNovRed)

        ' DodajHandleri later scans pnlStavki.Controls, so only the OpstTextBox controls added
        ' here get the handler that sets bGridAktiven.
        pnlStavki.Controls.AddRange(New Control() {MojList, txtPlus, txtOeDokBroj, txtIspratnica, _
        txtDatum, txtDatum.DatumBox, txtIznos, txtImeKup, txtImeGrad, txtOe, txtDok, _
        txtBroj, txtDokrID, txtOeNarBroj, txtLokaciiNar})
        Me.Controls.AddRange(New Control() {pnlStavki})

        '******** Zavrssi nova modelska Grupa vo Druga modelska Grupa
        ZavrsiNovBezGroup()

        'Pokraj ova da mora da se napravai new na Kontrol listot
        DodajHandleri()
        MojList.Pocni()
        ' One character only; txtPlus_KeyPress reads the key.
        txtPlus.MaxLength = 1
    End Sub
    Protected Overrides Sub DrugoLoad()
        ' The default org group comes from a parameter. PopolniTipDok fills txtSifDok with the
        ' first configured type only when it is still empty.
        txtSifGOe.Text = DefGrOrg
        PopolniTipDok()
        ForsirajNajlevo()
        Me.pnlStavki.BackColor = pnlLev.BackColor
        Me.Width = Me.Width + 380
        TekstPoraki.Visible = False
        Me.ActiveControl = txtSifGOe
    End Sub

    ''' <summary>
    ''' One row of sp_PodigniKonfAccr: a source unit and type mapped to the aggregate unit,
    ''' aggregate type and its first account.
    ''' </summary>
    Private Structure KombinacAccr
        Public Sifra_Oe As String
        Public Sifra_Dok As String
        Public Sifra_Oe_Acc As String
        Public Sifra_dok_Acc As String
        Public Kto As String
    End Structure
    ''' <summary>
    ''' Filled by PopolniTipDok. It is searched linearly by txtSifDok_Validated and OdiVoKombAccr.
    ''' </summary>
    Private bSiteKombAccr() As KombinacAccr
    Private Sub PopolniTipDok()
        Dim dr As SqlDataReader
        Dim cm As New SqlCommand
        Dim I1 As Integer = -1
        Dim CGolemML As Integer = 30
        ' Starts with 31 slots (0 to 30) and grows by 10: the 32nd row, I1 = 31, extends it to
        ' index 40.
        ReDim bSiteKombAccr(CGolemML)

        Try
            With cm
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniKonfAccr"
                .Parameters.Clear()
                dr = .ExecuteReader
            End With

            With dr
                Dim MojaSifra As String
                Do While .Read = True
                    I1 = I1 + 1
                    If I1 > CGolemML Then
                        CGolemML = CGolemML + 10
                        ReDim Preserve bSiteKombAccr(CGolemML)
                    End If
                    MojaSifra = ObjVoStr(.Item("Sifra_Dok"))
                    If txtSifDok.Text = "" Then txtSifDok.Text = MojaSifra
                    bSiteKombAccr(I1).Sifra_Oe = ObjVoStr(.Item("Sifra_OE"))
                    bSiteKombAccr(I1).Sifra_Dok = MojaSifra
                    bSiteKombAccr(I1).Sifra_Oe_Acc = ObjVoStr(.Item("Sifra_OE_Acc"))
                    bSiteKombAccr(I1).Sifra_dok_Acc = ObjVoStr(.Item("Sifra_Dok_Acc"))
                    bSiteKombAccr(I1).Kto = ""
                Loop
                .Close()
            End With

            ' Trimmed to the rows actually read. With no rows I1 stays -1, the array becomes
            ' empty, every later loop does nothing, and any typed document type is rejected.
            CGolemML = I1
            ReDim Preserve bSiteKombAccr(CGolemML)
            Dim sP1 As String
            ' A second pass, run once the reader is closed, sets each entry's account from
            ' BazaTipDok.PrvoKonto for its aggregate type.
            For I1 = 0 To CGolemML
                sP1 = BazaTipDok.PrvoKonto(bSiteKombAccr(I1).Sifra_dok_Acc)
                bSiteKombAccr(I1).Kto = sP1
            Next I1
        Catch ex2 As Exception
            ' On error the array keeps whatever was filled so far and is not trimmed.
            MessageBox.Show(ex2.Message)
            Try
                dr.Close()
            Catch ex4 As Exception

            End Try
        End Try
    End Sub

    Protected Overloads Overrides Function TocnaVisina() As Integer
        Return 620
    End Function

    ''' <summary>
    ''' Header controls clear the grid flag on Enter, and grid-panel text boxes set it.
    ''' </summary>
    Private Sub DodajHandleri()
        DodajHandleriBlok(grboxOsn)
        Dim bNow As Control
        For Each bNow In pnlStavki.Controls
            If TypeOf bNow Is OpstTextBox Then
                AddHandler bNow.Enter, AddressOf Pole_Enter1
            End If
        Next
    End Sub
    Private Sub DodajHandleriBlok(ByVal MojBlok As Control)
        Dim bNow As Control
        For Each bNow In MojBlok.Controls
            If TypeOf bNow Is OpstTextBox OrElse TypeOf bNow Is DatumTextBox _
               OrElse TypeOf bNow Is Button Then
                AddHandler bNow.Enter, AddressOf Pole_Enter
            End If
        Next
    End Sub
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Preview navigation is refused while the grid has focus.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven = True Then Return False
        Return True
    End Function

    Private Sub MojList_VoNovaRedica(ByVal Kojaredica As Integer) Handles MojList.VoNovaRedica
        PrikSumi(False)
    End Sub
    Private Sub PrikSumi(ByVal SoVkupno As Boolean)

    End Sub
    Private bIznosFormat As String
    Private Sub PostaviNumParam()
        txtIznos.PostaviFormat(2, 2, 1000000000, bIznosFormat)
    End Sub
    ''' <summary>
    ''' Always returns True, so a move to another row is never refused.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Dim CRed As Integer = 0
        MojList.PostaviBoja(CRed)
        Return True
    End Function

    Private Sub ZemiIspratnici()
        Dim sOm As String = "sp_Daj_Dok_NeFaktBezPrev"
        Dim dr1 As SqlDataReader
        Dim cm1 As New SqlCommand

        Dim bSamoSite As String = "N"

        ' An org group is required. The message key is shown and the grid is left untouched.
        If txtSifGOe.Text = "" Then
            Msg.Por("VnGOrgEd")
            Exit Sub
        End If

        ' DodajTipd splits the typed type into up to three parts; only element 0 is sent and
        ' checked.
        Dim acSifDok(2) As String
        acSifDok(0) = ""
        acSifDok(1) = ""
        acSifDok(2) = ""
        ObrZbMarkPrev.DodajTipd(txtSifDok.Text, acSifDok, -1)
        If acSifDok(0) = "" Then
            Msg.Por("VnTipDok")
            Exit Sub
        End If
        ' An empty parameter splits into one empty item, which cannot match because acSifDok(0)
        ' was checked to be non-empty.
        Dim aQoEdenKup() As String = ZbFakSifDokZbirno1Kup.Split(",")
        Dim aQoEdenKupPos() As String = ZbFakSifDok1Kup.Split(",")
        ' The flags are recomputed for the current type. A type found only in the second list sets
        ' both flags.
        OdatNaEdenKup = False
        OdatNaEdenKupPosebno = False
        Dim rr001 As Integer
        For rr001 = 0 To UBound(aQoEdenKup)
            If aQoEdenKup(rr001) = acSifDok(0) Then
                OdatNaEdenKup = True
                Exit For
            End If
        Next
        For rr001 = 0 To UBound(aQoEdenKupPos)
            If aQoEdenKupPos(rr001) = acSifDok(0) Then
                OdatNaEdenKup = True
                OdatNaEdenKupPosebno = True
                Exit For
            End If
        Next

        Dim dDanok1 As Decimal, dDanok2 As Decimal, dIznos As Decimal
        Dim dKasa As Decimal
        Dim iRok As Integer

        Dim MojDok1 As String, MojOE1 As String
        Dim dDatum1 As Date
        Dim MojNar1 As String
        Dim sMoraSoPEF As String
        Dim MojiSifSpecObl As String
        Dim MojDokr As Integer
        Dim sSifNar As String
        Dim sSifLokNar As String
        Try
            With cm1
                .Connection = cn
                ' A 500-second timeout allows for long date ranges.
                .CommandTimeout = 500
                .CommandType = CommandType.StoredProcedure
                .Parameters.Clear()
                .CommandText = sOm
                .Parameters.Add(New SqlParameter("@Sifra_GrOrg", txtSifGOe.Text))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", acSifDok(0)))
                .Parameters.Add(New SqlParameter("@Datum_Od", txtDatumOd.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", txtDatumDo.Value))
                .Parameters.Add(New SqlParameter("@SoAnalizaNarac", "N"))
                ' The extra @Podr parameter is sent only in one-customer mode.
                If OdatNaEdenKup = True Then .Parameters.Add(New SqlParameter("@Podr", "O"))
                dr1 = .ExecuteReader
            End With

            MojList.PocniCrtanje()
            MojList.BrisiLista()
            Dim acRed() As String
            Do While dr1.Read = True
                dIznos = ObjVoDec(dr1.Item("Toc200"))
                dDanok1 = ObjVoDec(dr1.Item("Danok1"))
                dDanok2 = ObjVoDec(dr1.Item("Danok2"))
                dKasa = ObjVoDec(dr1.Item("Kasa"))
                iRok = ObjVoInt(dr1.Item("Rok"))
                MojiSifSpecObl = ObjVoStr(dr1.Item("spec_forma_pec"))
                sMoraSoPEF = ObjVoStr(dr1.Item("kojasmetka"))

                dDatum1 = ObjVoDate(dr1.Item("Datum_Dok"))
                MojOE1 = ObjVoStr(dr1.Item("Sifra_oe"))
                MojDok1 = ObjVoStr(dr1.Item("Sifra_Dok"))
                MojNar1 = ObjVoStr(dr1.Item("Broj_Dok"))
                ' The visible document number is composed from unit, type and number; the raw
                ' parts go into hidden columns for later lookups.
                Dim MojaOeDok1 As String = UnvFormat.OeDokBroj(MojOE1, MojDok1, MojNar1)
                MojDokr = ObjVoInt(dr1.Item("DokrId"))
                Dim MojKup As String = ObjVoStr(dr1.Item("Sifra_Kup"))
                Dim MojObjekt As String = ObjVoStr(dr1.Item("Sifra_Obj"))
                Dim MojImeKor As String = ObjVoStr(dr1.Item("ImeKup"))
                Dim MojImeObj As String = ObjVoStr(dr1.Item("ImeObj"))
                Dim MojIspratnica As String = ObjVoStr(dr1.Item("Ispratnica"))
                ' Customer and object names joined and trimmed, so "ABC " with an empty object
                ' gives "ABC".
                MojImeKor = (MojImeKor.Trim & " " & MojImeObj).Trim
                Dim MojImeGr As String = ObjVoStr(dr1.Item("ImeGrad"))
                Dim MojSifraPat As String = ObjVoStr(dr1.Item("Sifra_Pat"))

                sSifNar = UnvFormat.OeDokBroj(ObjVoStr(dr1.Item("Sifra_OeNar")), ObjVoStr(dr1.Item("Sifra_Nar")), ObjVoStr(dr1.Item("Broj_Nar")))
                sSifLokNar = ObjVoStr(dr1.Item("Lokacii_Nar"))

                ' There are 22 values, matching the 22 columns in the order of DodajKolona. "plus"
                ' starts as a space, meaning unmarked. The date is written as dd/MM/yyyy and
                ' parsed back by TxtVoDate in Form1Fra.
                acRed = New String() {" ", MojaOeDok1, MojIspratnica, Format(dDatum1, "dd/MM/yyyy").ToString, _
                                      dIznos.ToString(bIznosFormat), MojKup, MojObjekt, MojImeKor, MojImeGr, MojSifraPat, _
                                      dDanok1.ToString, dDanok2.ToString, iRok.ToString, dKasa.ToString, sMoraSoPEF, _
                                      MojiSifSpecObl, MojOE1, MojDok1, MojNar1, MojDokr.ToString, _
                                      sSifNar, sSifLokNar}

                MojList.DodajRedica(acRed)
            Loop
            dr1.Close()
            ' Adds a trailing empty row with no dokrid; MarkSite, txtPlus_KeyPress and
            ' IzvrsiObrabotka ignore it because they require dokrid > 0.
            MojList.DodajRedica()
            MojList.ZavrsiCrtanjeBezFokus()
            MojList.PocniBezFokus()
        Catch ex1 As Exception
            Try
                ' The reader is closed before the message so the connection can be used again.
                dr1.Close()
            Catch
            End Try
            MessageBox.Show(ex1.Message)
        End Try


    End Sub

    ''' <summary>
    ''' F4 anywhere on the form does the same as the suggest button.
    ''' </summary>
    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Windows.Forms.Keys.F4 Then
            Raspredelba()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Acts only on real document rows. "+", "." or a space marks the row and locks the filters,
    ''' and "-" unmarks it; both then move to the next row. Other keys go to the one-character box
    ''' unhandled.
    ''' </summary>
    Private Sub txtPlus_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPlus.KeyPress
        Dim myChar As String = e.KeyChar
        If TxtVoInt(txtDokrID.Text) > 0 Then
            If myChar = "+" Or myChar = "." Or myChar = " " Then
                txtPlus.Text = "+"
                Cepnato()
                e.Handled = True
                MojList.OdiVoNarednaRedica()
            ElseIf myChar = "-" Then
                txtPlus.Text = " "
                e.Handled = True
                MojList.OdiVoNarednaRedica()
            End If
        End If
    End Sub
    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-zb-mark-prev", "a-zb-prev-form", "-", "a-pregl-zbdok", "a-pregl-obicdokr", "a-KontrZbDok"}
    End Function
    Private Sub cmdRaspr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRaspr.Click
        Raspredelba()
    End Sub
    ''' <summary>
    ''' Refetches with the current filters, which also clears all marks, then puts focus on the mark
    ''' column.
    ''' </summary>
    Private Sub Raspredelba()
        ZemiIspratnici()
        PrikSumi(True)
        Me.ActiveControl = txtPlus
    End Sub

    ''' <summary>
    ''' Marking all rows locks the filters, but clearing all marks leaves them locked; only cancel
    ''' or processing unlocks them.
    ''' </summary>
    Private Sub cmdSite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSite.Click
        MarkSite("+")
        Cepnato()
        Me.ActiveControl = txtPlus
    End Sub
    Private Sub cmdNiedno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNiedno.Click
        MarkSite(" ")
        Me.ActiveControl = txtPlus
    End Sub
    ''' <summary>
    ''' Rows are 1-based, and rows without a positive dokrid keep their mark.
    ''' </summary>
    Private Sub MarkSite(ByVal wZnak As String)
        Dim bSite As Integer, kk As Integer
        For bSite = 1 To MojList.BrojNaRedici
            kk = TxtVoInt(MojList.Pole("dokrid", bSite))
            If kk > 0 Then
                MojList.Stavi("plus", bSite, wZnak)
            End If
        Next
        ' Redraws the grid from the values set with Stavi.
        MojList.OsveziOdLista()
    End Sub
    Private Sub Cepnato()
        OvozmoziKontroli(False)
    End Sub

    ''' <summary>
    ''' The current state is judged from txtSifDok alone, so calling this again with the same value
    ''' does nothing.
    ''' </summary>
    Private Sub OvozmoziKontroli(ByVal Ovozm As Boolean)
        If txtSifDok.Enabled = Ovozm Then Exit Sub
        txtSifGOe.Enabled = Ovozm
        txtSifDok.Enabled = Ovozm

        txtDatumOd.Enabled = Ovozm
        txtDatumDo.Enabled = Ovozm
        cmdRaspr.Enabled = Ovozm
    End Sub

    ''' <summary>
    ''' Cancel empties the grid the same way a fetch ends, then unlocks the filters.
    ''' </summary>
    Protected Overrides Sub IzvrsiPonistuvanje()
        MojList.PocniCrtanje()
        MojList.BrisiLista()
        MojList.DodajRedica()
        MojList.ZavrsiCrtanjeBezFokus()
        MojList.PocniBezFokus()
        OvozmoziKontroli(True)
        Me.ActiveControl = txtSifGOe
    End Sub
    Protected Overrides Sub IzvrsiObrabotka()
        OvozmoziKontroli(False)
        Me.ActiveControl = txtPlus
        Dim kolku As Integer = MojList.BrojNaRedici
        ' Two print copies is the default offered in the dialog.
        Dim Kolku1Fak As Integer = 2
        Dim DaliRazdrobi As DaNe = DaNe.Ne

        Dim f As Boolean
        ' The default for the extra choice is "D" only for one TekParam.KojaFirma value. Any
        ' answer starting with "D" or "d" sets DaliRazdrobi.
        If bDaliSodrziEd = "D" Then
            Dim sDefSoPef As String = "N"
            If TekParam.KojaFirma.Trim = "CALNOREL" Then sDefSoPef = "D"
            f = Izbor.Opcii("pec-dokumenti", "kolku-fakturi", Kolku1Fak, AltIm.MaloprEdNorrelor("vo-malopr-ed"), sDefSoPef)
            If sDefSoPef <> "" AndAlso sDefSoPef.Substring(0, 1).ToUpper = "D" Then
                DaliRazdrobi = DaNe.Da
            End If
        Else
            f = Izbor.Opcii("pec-dokumenti", "kolku-fakturi", Kolku1Fak)
        End If
        ' If the dialog is declined, copies become 0: invoices are still saved but Form1Fra prints
        ' none.
        If f = False Then Kolku1Fak = 0
        Dim bRedN As Integer
        ' bRedN is passed ByRef, and Form1Fra leaves it on the last row it merged, so Next
        ' continues after the group. For example, rows 1 to 3 merged return 3, and the loop
        ' resumes at 4.
        For bRedN = 1 To kolku
            Dim bPlus As String, iDokrIn As Integer
            bPlus = MojList.Pole("plus", bRedN)
            iDokrIn = TxtVoInt(MojList.Pole("dokrid", bRedN))
            If bPlus = "+" AndAlso iDokrIn > 0 Then
                Form1Fra(bRedN, kolku, Kolku1Fak, DaliRazdrobi)
            End If
        Next
        ' Unlocks the filters and refetches the list with the same filters, which clears the
        ' marks.
        OvozmoziKontroli(True)
        Raspredelba()
    End Sub

    ''' <summary>
    ''' Starts an invoice at marked row iW and scans forward. Marked rows that match the first row's
    ''' key are merged, unmarked rows are skipped, and the first mismatching marked row ends the
    ''' group. It returns True only if an invoice was saved, and leaves iW on the last merged row.
    ''' </summary>
    Private Function Form1Fra(ByRef iW As Integer, ByVal WKolku As Integer, ByVal KolkuFakturi As Integer, ByVal DaliRazdrobi As DaNe) As Boolean
        Dim bnVrati As Boolean = True

        Dim ac() As Integer
        Dim sOeDok() As String
        Dim bFormNov As Boolean

        Dim tVraboj As String

        Dim dDanok1 As Decimal, dDanok2 As Decimal, dtDatumFakt As Date

        Dim sBroj As String, sImeKup As String, TipGOe As String

        Dim NowKasa As Decimal
        Dim cDomOd As String

        Dim dNewDat As Date, MojKojOe As String, MojIOe As String
        Dim MojKojaDok As String, MojIDok As String
        Dim MojiGOeDok As String
        Dim MojOeDokBroj As String
        Dim MojKto As String, MojOeAccr As String, MojDokAccr As String
        Dim NowOeAccr As String, NowDokAccr As String, NowKto As String
        Dim MojPlus As String, MojKasa As Decimal, MojiRok As Integer, MojSpecForma As String
        Dim MojOeDok As String, MojDok As String, MojBrDok As String
        Dim idIndx As Integer
        Dim iPocFak As Integer

        dtDatumFakt = txtDatFakt.Value
        Dim sSifKup As String = MojList.Pole("sifkup", iW)
        sImeKup = MojList.Pole("imekup", iW)
        Dim sSifObj As String = MojList.Pole("sifobj", iW)
        Dim cPatnik As String = MojList.Pole("patnik", iW)
        NowKasa = TxtVoDec(MojList.Pole("kasa", iW))
        Dim NowiRok As Integer = TxtVoInt(MojList.Pole("rok", iW))
        Dim sSpecFormaPec As String = MojList.Pole("specformapec", iW)
        Dim sMoraSoPEF As String
        ' When the customer record loads, its due days replace the grid value for the whole group.
        If ZbZemiRokOdKom = "D" Then
            Dim bKomint As New BazaKomint
            Dim bGr As Greski
            If bKomint.Podigni(sSifKup, PodigniOpcii.Postoecki, bGr) = True Then
                NowiRok = bKomint.Rok_Dosp
            End If
        End If

        sMoraSoPEF = MojList.Pole("kojasmetka", iW)
        Dim ZbirnoIznos As Decimal = TxtVoDec(MojList.Pole("iznos", iW))
        dDanok1 = TxtVoDec(MojList.Pole("danok1", iW))
        dDanok2 = TxtVoDec(MojList.Pole("danok2", iW))

        Dim SifGOe As String = MojList.Pole("sifoe", iW)
        TipGOe = MojList.Pole("sifdok", iW)
        sBroj = MojList.Pole("brdok", iW)
        Dim SifSiteLok As String = MojList.Pole("loknar", iW)
        MojOeDokBroj = MojList.Pole("oedokbroj", iW)
        MojiGOeDok = MojList.Pole("oenarbroj", iW)

        ' The first row needs a mapping. On failure iW is unchanged, so the outer loop goes on to
        ' the next row.
        If OdiVoKombAccr(SifGOe, TipGOe, MojOeAccr, MojDokAccr, MojKto) = False Then
            MessageBox.Show("Nema definicija vo koj zbiren dok odi")
            Return False
        End If

        ' iPocFak follows the last row actually merged; it becomes the returned position.
        iPocFak = iW
        ReDim ac(0)
        ReDim sOeDok(0)
        idIndx = 0
        ac(idIndx) = TxtVoInt(MojList.Pole("dokrid", iW))
        sOeDok(idIndx) = SifGOe.Trim

        tVraboj = ""
        ' In per-row mode the identifier is the first 10 characters of the name, padded to 30 so
        ' Substring cannot fail ("ABC" gives "ABC" plus 7 spaces).
        If OdatNaEdenKup = True AndAlso OdatNaEdenKupPosebno = True Then
            tVraboj = sImeKup.PadRight(30).Substring(0, 10)
        End If
        iW = iW + 1
        Dim bDokrId As Integer
        Do While iW <= WKolku
            MojPlus = MojList.Pole("plus", iW)
            bDokrId = TxtVoInt(MojList.Pole("dokrid", iW))
            If MojPlus = "+" AndAlso bDokrId > 0 Then
                MojIOe = MojList.Pole("sifkup", iW)
                MojKojaDok = MojList.Pole("sifobj", iW)
                cDomOd = MojList.Pole("patnik", iW)
                MojKasa = TxtVoDec(MojList.Pole("kasa", iW))
                MojiRok = TxtVoInt(MojList.Pole("rok", iW))
                MojSpecForma = MojList.Pole("specformapec", iW)
                MojKojOe = MojList.Pole("sifoe", iW)
                dNewDat = TxtVoDate(MojList.Pole("datum", iW))
                MojIDok = MojList.Pole("sifdok", iW)
                Dim MojBroj As String = MojList.Pole("brdok", iW)
                ' The return value is ignored; when no mapping is found, the aggregate codes come
                ' back empty and differ from the first row's, which ends the group.
                OdiVoKombAccr(MojKojOe, MojIDok, NowOeAccr, NowDokAccr, NowKto)

                ' With due days taken from the customer, every row gets the first row's value, so
                ' the due-days check below always passes.
                If ZbZemiRokOdKom = "D" Then
                    MojiRok = NowiRok
                End If

                ' In one-customer mode the customer is not compared; the unit, cash flag and
                ' aggregate mapping must match, and per-row mode always stops at the next marked
                ' row.
                If OdatNaEdenKup = True Then
                    'Da se prebara edna fakt za eden kup, ne zema predvid dali e PP ili nesto drugo
                    If OdatNaEdenKupPosebno = True OrElse _
                        MojKojOe <> SifGOe OrElse MojKasa <> NowKasa OrElse _
                        MojOeAccr <> NowOeAccr OrElse MojDokAccr <> NowDokAccr Then
                        Exit Do
                    End If
                Else
                    Dim bKojaOeObj As Boolean = False, bCPatnik As Boolean = True

                    If ZbFakPoObj = "D" Then bKojaOeObj = True
                    If ZbFakPoPatnik = "N" Then bCPatnik = False
                    ' Otherwise customer, cash flag, due days, print form and mapping must match,
                    ' plus the object and salesman when their parameters allow. MojIOe, MojKojaDok
                    ' and cDomOd hold the customer, object and salesman of the row.
                    If MojIOe <> sSifKup OrElse (bKojaOeObj = True AndAlso MojKojaDok <> sSifObj) OrElse _
                        (bCPatnik = True AndAlso cDomOd <> cPatnik) OrElse _
                        MojKasa <> NowKasa OrElse MojiRok <> NowiRok OrElse MojSpecForma <> sSpecFormaPec OrElse _
                        MojOeAccr <> NowOeAccr OrElse MojDokAccr <> NowDokAccr Then
                        Exit Do
                    End If
                End If

                dtDatumFakt = txtDatFakt.Value
                ' Totals of merged rows are added from BazaDokr after NajdiSmestiZbiroviBezZaokr,
                ' while the first row's totals came from the grid text.
                Dim fDokr As New BazaDokr
                With fDokr
                    .Sifra_oe = MojKojOe
                    .Sifra_dok = MojIDok
                    .Broj_dok = MojBroj
                    .NajdiSmestiZbiroviBezZaokr(.DanDokCena, .DanMagCena, .Kod_Danok)
                    ZbirnoIznos = ZbirnoIznos + .Toc200
                    dDanok1 = dDanok1 + .Danok1
                    dDanok2 = dDanok2 + .Danok2
                End With
                idIndx = idIndx + 1
                ReDim Preserve ac(idIndx)
                ac(idIndx) = bDokrId
                ReDim Preserve sOeDok(idIndx)
                sOeDok(idIndx) = MojKojOe.Trim
                iPocFak = iW
            End If
            iW = iW + 1
        Loop

        bFormNov = False

        ' Checks the first row's order locations against the units of all merged documents. If the
        ' user declines, nothing is saved, yet iW still moves past the merged rows.
        If ProvSiteLokac(SifSiteLok, sOeDok, MojiGOeDok) Then
            lblIzberi.Text = UnvFormat.OeDokBroj(SifGOe, TipGOe, sBroj)
            Application.DoEvents()
            ' bnVrati is still True here, so this branch is one-customer mode: the invoice goes to
            ' the org unit's own customer, with no object and zero due days.
            If OdatNaEdenKup = bnVrati Then
                Dim bOrgEd As New BazaOrgEd
                Dim bG1 As Greski
                If bOrgEd.Podigni(SifGOe, PodigniOpcii.Postoecki, bG1) = True Then
                    sSifKup = bOrgEd.Sifra_Kup
                End If
                sSifObj = ""
                NowiRok = 0
            End If

            bFormNov = ZacuvajEdnaZbirnaFaktura(sSifKup, sSifObj, cPatnik, NowKasa, NowiRok, sSpecFormaPec, _
                    dtDatumFakt, ZbirnoIznos, dDanok1, dDanok2, sMoraSoPEF, ac, MojOeDok, MojDok, MojBrDok, _
                    MojOeAccr, MojDokAccr, MojKto, tVraboj)

            ' Printing happens only for a saved invoice and a positive number of copies.
            If bFormNov AndAlso KolkuFakturi > 0 Then
                lblIzberi.Text = "Pec " & UnvFormat.OeDokBroj(MojOeDok, MojDok, MojBrDok)
                Application.DoEvents()
                Dim iPokolkuPec As Integer = KolkuFakturi
                ' With the default two copies and one TekParam.KojaFirma value, certain customer
                ' codes get three copies.
                If KolkuFakturi = 2 AndAlso TekParam.KojaFirma = "CALNOREL" Then
                    If sSifKup = "002156" OrElse sSifKup = "007251" OrElse sSifKup = "004913" Then iPokolkuPec = 3
                End If
                ' An ArithmeticException leads to one retry with the same arguments; other
                ' exceptions only show a message, and the invoice stays saved.
                Try
                    IzvMater.FakturaKalkulacija("P", MojOeDok, MojDok, MojBrDok, _
                         "", TipObrazec.Faktura, False, DaNe.Ne, iPokolkuPec, KojaCena.Osnovna, KojaCena.Osnovna, _
                         "X", DaliRazdrobi, DaNe.Da, DaNe.Ne)
                Catch ex2 As ArithmeticException
                    IzvMater.FakturaKalkulacija("P", MojOeDok, MojDok, MojBrDok, _
                        "", TipObrazec.Faktura, False, DaNe.Ne, iPokolkuPec, KojaCena.Osnovna, KojaCena.Osnovna, _
                        "X", DaliRazdrobi, DaNe.Da, DaNe.Ne)
                Catch ex9 As Exception
                    MsgBox(ex9.Message, MsgBoxStyle.Information, "Greska pri pecatenje-izlez")
                End Try
            End If
        End If
        ' Sends the caller back to the last merged row.
        iW = iPocFak
        Return bFormNov
    End Function

    ''' <summary>
    ''' wLokNar is a comma-separated location list, and each entry must appear among the unit codes
    ''' in acLokac. For example, "01, 02,03" against {"01","03"} reports "02". Blank entries are
    ''' skipped, so an empty list passes.
    ''' </summary>
    Private Function ProvSiteLokac(ByVal wLokNar As String, ByVal acLokac() As String, ByVal wOeNarBroj As String) As Boolean
        Dim sI As String
        Dim ListaLok() As String = wLokNar.Split(",")
        If ListaLok Is Nothing Then Return True
        Dim srLok2 As String = ""
        Dim iMAx As Integer = UBound(ListaLok)
        For iI As Integer = 0 To iMAx
            sI = ListaLok(iI).Trim
            If sI <> "" Then
                If Array.IndexOf(acLokac, sI) < 0 Then
                    If srLok2 <> "" Then srLok2 = srLok2 & ","
                    srLok2 = srLok2 & sI
                End If
            End If
        Next
        If srLok2 <> "" Then
            ' The user may accept the missing locations; only a refusal returns False.
            Dim bSurova As Boolean = Msg.Norrelor("nar-ne-site-mag", "Nar:" & wOeNarBroj & " Lokac:" & srLok2, DaNe.Ne)
            If bSurova = False Then Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Creates a new aggregate document in the mapped unit and type, with the next number, and
    ''' stores the listed documents as its items. It returns True only when Zacuvaj succeeds, and
    ''' only then fills the ByRef unit, type and number.
    ''' </summary>
    Private Function ZacuvajEdnaZbirnaFaktura(ByVal wSifKup As String, ByVal wSifObj As String, _
    ByVal wSifPat As String, ByVal wKasa As Decimal, ByVal wRok As Integer, ByVal wSpecFormaPec As String, ByVal wDatum As Date, _
    ByVal wToc200 As Decimal, ByVal wDanok1 As Decimal, ByVal wDanok2 As Decimal, _
    ByVal wKojaSmetka As String, ByVal acDokrID() As Integer, ByRef FormOe As String, ByRef FormDok As String, ByRef FormBroj As String, _
    ByVal VoSifra_Oe As String, ByVal VoSifra_Dok As String, ByVal KtoAccr As String, ByVal wIdentifBr As String) As Boolean

        Dim bNapr As Boolean = False
        Dim MojDokrZb As New BazaDokrZb
        Dim DokrZbSta() As BazaDokrZb.DokrZbStav

        With MojDokrZb
            .Sifra_oe = VoSifra_Oe
            .Sifra_dok = VoSifra_Dok
            If bDoBrojSleden > 0 Then .DoBrojSleden = bDoBrojSleden
            .Broj_Dok = .SledenBroj(cn)
            ' Fields are set and the document saved only when SledenBroj leaves it defined as new;
            ' otherwise a message names the customer and False is returned.
            If .SostObj = SostDataObj.DefiniranNov Then
                .OdrediParamSporedTipdok()
                .Datum_dok = wDatum
                .Rok_Dosp = wRok
                .Sifra_Kup = wSifKup
                If ZbFakPoObj = "D" Then
                    .Sifra_Obj = wSifObj
                Else
                    .Sifra_Obj = ""
                End If
                .Sifra_Pat = wSifPat
                .Kasa = wKasa
                .Kto = KtoAccr
                ' Math.Round uses banker's rounding here: 1234.5 gives 1234 and 1235.5 gives 1236.
                ' Taxes keep 2 decimals.
                .Toc200 = Math.Round(wToc200, 0)
                .Danok1 = Math.Round(wDanok1, 2)
                .Danok2 = Math.Round(wDanok2, 2)
                .Identif_Br = wIdentifBr
                .Opis = ""
                .KojaSmetka = wKojaSmetka
                .SpecFormaPec = wSpecFormaPec
                .Sifra_Prev = ""

                Dim ai, ab2 As Integer
                ' Items are numbered from 1 in the order the rows were merged, which is grid
                ' order.
                ReDim DokrZbSta(UBound(acDokrID))
                For ai = 0 To UBound(acDokrID)
                    ab2 = ai
                    DokrZbSta(ab2).StRbr = ai + 1
                    DokrZbSta(ab2).StDokrId = acDokrID(ai)
                Next
                .DokrZbStavki = DokrZbSta
                Dim bGr As Greski
                bNapr = .Zacuvaj(bGr)
                If bNapr = True Then
                    FormOe = .Sifra_oe
                    FormDok = .Sifra_dok
                    FormBroj = .Broj_Dok
                End If
            Else
                MsgBox("Greska - formiranje na dokument za komintent " & wSifKup)
            End If
        End With
        Return bNapr
    End Function

    ''' <summary>
    ''' Accepts only document types present in the mapping. Anything else, including an empty box,
    ''' is cleared and a message is shown.
    ''' </summary>
    Private Sub txtSifDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDok.Validated
        Dim bSifDok As String = txtSifDok.Text, bProv As Integer
        Dim bTipNasloven As Boolean = False
        For bProv = 0 To UBound(bSiteKombAccr)
            If bSifDok = bSiteKombAccr(bProv).Sifra_Dok Then
                bTipNasloven = True
                Exit For
            End If
        Next
        If bTipNasloven = False Then
            txtSifDok.Text = ""
            Msg.Por("NeDozvTipDok")
        End If
    End Sub
    ''' <summary>
    ''' Returns the first entry matching both type and unit. On a miss, both aggregate codes are set
    ''' to empty and Kto keeps the caller's value.
    ''' </summary>
    Private Function OdiVoKombAccr(ByVal Sifra_Oe As String, ByVal Sifra_dok As String, ByRef Sifra_Oe_Accr As String, ByRef Sifra_Dok_Accr As String, ByRef Kto As String) As Boolean
        Sifra_Oe_Accr = ""
        Sifra_Dok_Accr = ""
        Dim bProv As Integer
        For bProv = 0 To UBound(bSiteKombAccr)
            If Sifra_dok = bSiteKombAccr(bProv).Sifra_Dok AndAlso Sifra_Oe = bSiteKombAccr(bProv).Sifra_Oe Then
                Sifra_Oe_Accr = bSiteKombAccr(bProv).Sifra_Oe_Acc
                Sifra_Dok_Accr = bSiteKombAccr(bProv).Sifra_dok_Acc
                Kto = bSiteKombAccr(bProv).Kto
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' The invoice date follows the date-to after each validation and can still be changed
    ''' afterwards.
    ''' </summary>
    Private Sub txtDatumDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatumDo.Validated
        txtDatFakt.Value = txtDatumDo.Value
    End Sub
End Class
