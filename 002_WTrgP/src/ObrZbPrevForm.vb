' Builds summary invoices by merging several not-yet-invoiced documents into one saved summary
' document, then optionally prints them. On load, PopolniTipDok reads a configuration table into
' bSiteKombAccr. That table maps a source org unit and document type to a target org unit, a
' target document type and an account, and it also pre-fills up to four document-type fields.
' ZemiIspratnici loads matching documents into the grid, where the user marks rows with "+".
' IzvrsiObrabotka then walks the marked rows and calls Form1Fra, which groups consecutive
' compatible rows, saves one document per group through ZacuvajEdnaZbirnaFaktura and prints it.
' Focus moves set bGridAktiven, which controls preview navigation.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Partial Public Class ObrZbPrevForm
	Inherits ObrOpst
	
    ''' <summary>
    ''' Set to True when focus enters an editor inside pnlStavki and to False when it enters a
    ''' header control. MozePreviewNavig reads it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' Read once when the form is created. DrugoLoad copies it into the group org-unit field.
    ''' </summary>
    Private DefGrOrg As String = TekParam.ZemiStr("dokrzb_defgrorg")
	''' <summary>
	''' IzvrsiObrabotka compares this with "D" to choose which options dialog to show.
	''' </summary>
	Private bDaliSodrziEd As String = TekParam.ZemiStr("Dali_SodrziEd")
	''' <summary>
	''' Passed to the summary document as DoBrojSleden only when it is greater than 0.
	''' </summary>
	Private bDoBrojSleden As Integer = TekParam.ZemiInt("OgrBrojDokZb")
    ''' <summary>
    ''' Format string used for the amount column text in ZemiIspratnici. Form1Fra parses that text
    ''' back with TxtVoDec for the first row of each group.
    ''' </summary>
    Private bIznosFormat As String
    ''' <summary>
    ''' Holds the configuration rows loaded by PopolniTipDok, indexed from 0 up to the last row
    ''' read. The two document-type validators and OdiVoKombAccr search it linearly.
    ''' </summary>
    Private bSiteKombAccr() As KombinacAccr
    ''' <summary>
    ''' Comma-separated customer codes. The whole string is trimmed, but Form1Fra compares each
    ''' split entry exactly with the customer code, so spaces after commas stay part of an entry.
    ''' </summary>
    Private Komint_CALNOREL_3Kopii As String = TekParam.ZemiStr("Komint_CALNOREL_3Kopii").Trim
    ''' <summary>
    ''' One configuration row: a source org unit and document type, the target org unit and document
    ''' type of the summary document, and Kto, which PopolniTipDok fills from the first account of
    ''' the target type.
    ''' </summary>
    Private Structure KombinacAccr
        Dim Sifra_Oe As String
        Dim Sifra_Dok As String
        Dim Sifra_Oe_Acc As String
        Dim Sifra_dok_Acc As String
        Dim Kto As String
    End Structure

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        InitializeComponent()
    End Sub

    Protected Overrides Function ImeObrabotka() As String
        Return "FORMIRAWE NA ZBIRNI FAKTURI"
    End Function
    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function
    Protected Overrides Function ImaPonisti() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Lays out the header group first and then the grid panel. Columns added with width 0 are
    ''' hidden but still carry the values that Form1Fra reads back by column key.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("prazen", TocnaVisina, TekProm.fontTekNum, 9, 880)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)
        NovGroup(grboxOsn)
        DodPoleOpis("p-gr_orged", 6, lblSifGOe, txtSifGOe, lblImeGOrg, 30)
        DodPoleOpis("prevoznik", 6, lblSifraPrev, txtSifraPrev, lblImePrev, 30)
        DodPoleOpis("m-SifDok", 3, lblSifDok, txtSifDok, lblImeDok, 30)
        DodPoleDesnoOpis("prazen", 3, lblSifDok2, txtSifDok2, lblImeDok2, 30)
        DodPoleOpis("m-SifDok", 3, lblSifDok3, txtSifDok3, lblImeDok3, 30)
        DodPoleDesnoOpis("prazen", 3, lblSifDok4, txtSifDok4, lblImeDok4, 30)
        DodPole("datum", 8, lblDatumOd, txtDatumOd)
        DodPoleDesnoTxt(1, 8, lblDatumOd, txtDatumDo)
        DodPoleDesnoBezLbl(10, cmdRaspr, lblDatumDo, 27)
        cmdRaspr.Text = resTek.GetStrRob("cmd-predlozi") + " (F4)"

        ' Shifts the suggest button 80 pixels right of where DodPoleDesnoBezLbl placed it.
        Me.cmdRaspr.Left = Me.cmdRaspr.Left + 80
        DodPole("m-dat-ispor", 8, lblDatumIspor, txtDatumIspor)
        DodPoleDesnoTxt(1, 10, lblDatumIspor, cmdSite)
        cmdSite.Text = resTek.GetStrRob("site")
        DodPoleDesnoBezLbl(10, cmdNiedno, lblDatumIspor, 40)
        cmdNiedno.Text = resTek.GetStrRob("nieden")

        ZavrsiGroup(26 * 24)

        NovBezGroup()
        Dim fonNPromJos As New Font(TekProm.fontTek, 10)
        Dim fonNTekstBoldVal As New Font(TekProm.fontTekNum, 10)
        Dim fonAktivGrid As New Font(TekProm.fontTekNum, 10)
        Dim fonNeaktivGrid As New Font(TekProm.fontTekNum, 9)
        ' Places the grid panel below the header group.
        pnlStavki.Location = New System.Drawing.Point(5, 172 + 28)
        pnlStavki.Size = New Size(830, 320)

        txtOeDokBroj.Font = fonNTekstBoldVal
        txtDatum.Font = fonNTekstBoldVal
        txtPlus.Font = fonNTekstBoldVal
        txtIznos.Font = fonNTekstBoldVal
        txtOeNarBroj.Font = fonNTekstBoldVal

        MojList = New NasLstEd("MojListZbFakt", 2, 5, 820, 300, Nothing, True, fonAktivGrid, fonNPromJos)
        MojList.TabIndex = 0
        MojList.MozeBrisenjeRed = True

        MojList.PocniCrtanje()
        MojList.SpecFontKoloni = True
        ' The order of these columns must match the positional string array built in
        ' ZemiIspratnici. Both have 21 entries, from "plus" at index 0 to "loknar" at index 20.
        MojList.DodajKolona("plus", "", txtPlus, 20, False, Nothing)
        MojList.DodajKolona("oedokbroj", resTek.GetStrRob("p-ispr"), txtOeDokBroj, 100, True, Nothing)
        MojList.DodajKolona("datum", resTek.GetStrRob("datum"), txtDatum, 100, True, Nothing)
        MojList.DodajKolona("iznos", resTek.GetStrRob("m-iznos"), txtIznos, 110, True, Nothing)
        MojList.DodajKolona("sifkup", "", txtSifKup, 0, True, Nothing)
        MojList.DodajKolona("sifobj", "", txtSifObj, 0, True, Nothing)
        MojList.DodajKolona("imekup", resTek.GetStrRob("m-komint"), txtImeKup, 160, True, Nothing)
        MojList.DodajKolona("imegrad", resTek.GetStrRob("p-grad"), txtImeGrad, 110, True, Nothing)
        MojList.DodajKolona("patnik", resTek.GetStrRob("p-komerc"), txtPatnik, 30, True, Nothing)
        MojList.DodajKolona("danok1", "", txtDanok1, 0, True, Nothing)
        MojList.DodajKolona("danok2", "", txtDanok2, 0, True, Nothing)
        MojList.DodajKolona("rok", "", txtRok, 0, True, Nothing)
        MojList.DodajKolona("kasa", "", txtKasa, 0, True, Nothing)
        MojList.DodajKolona("kojasmetka", "", txtKojaSmetka, 0, True, Nothing)
        MojList.DodajKolona("specformapec", "", txtSpecFormaPec, 0, True, Nothing)
        MojList.DodajKolona("sifoe", "", txtOe, 0, True, Nothing)
        MojList.DodajKolona("sifdok", "", txtDok, 0, True, Nothing)
        MojList.DodajKolona("brdok", "", txtBroj, 0, True, Nothing)
        MojList.DodajKolona("dokrid", "", txtDokrID, 0, True, Nothing)
        MojList.DodajKolona("oenarbroj", resTek.GetStrRob("m-naracki"), txtOeNarBroj, 100, True, Nothing)
        MojList.DodajKolona("loknar", resTek.GetStrRob("Lokacija"), txtLokaciiNar, 55, True, Nothing)
        ' Adds one empty row so the grid has a row to edit before anything is loaded.
        MojList.DodajRedica()
        MojList.ZavrsiCrtanje()
        ' After this, every row change goes through OdiVoNovRed.
        MojList.PostaviCallBackRutini(AddressOf OdiVoNovRed)

        ' DodajHandleri walks pnlStavki.Controls. Only the editors added here get the Enter
        ' handler that sets bGridAktiven to True.
        pnlStavki.Controls.AddRange(New Control() {MojList, txtPlus, txtOeDokBroj, txtDatum, txtDatum.DatumBox, txtIznos, txtImeKup, txtImeGrad, txtOe, txtDok, txtBroj, txtDokrID, txtOeNarBroj, txtLokaciiNar})
        Me.Controls.AddRange(New Control() {pnlStavki})

        ZavrsiNovBezGroup()
        ' Must run after the header group and the panel are filled, because it attaches handlers
        ' only to controls that already exist.
        DodajHandleri()
        MojList.Pocni()
        ' The marker column holds a single character: "+" for marked or " " for unmarked.
        txtPlus.MaxLength = 1
    End Sub

    ''' <summary>
    ''' PopolniTipDok runs after the group org unit is set and fills any empty document-type fields
    ''' from the configuration. The delivery date defaults to tomorrow, so a load on the 9th shows
    ''' the 10th.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        txtSifGOe.Text = DefGrOrg
        PopolniTipDok()

        Me.ForsirajNajlevo()

        pnlStavki.BackColor = pnlLev.BackColor
        Me.Width = Me.Width + 380
        TekstPoraki.Visible = False
        Me.ActiveControl = txtSifGOe
        txtDatumIspor.Value = Date.Today.AddDays(1)
    End Sub
    ''' <summary>
    ''' Reads every configuration row. Each new distinct Sifra_Dok goes into the first empty field
    ''' of txtSifDok through txtSifDok4. For example, rows with types 10, 10, 20, 30 give 10, 20, 30
    ''' and an empty fourth field.
    ''' </summary>
    Private Sub PopolniTipDok()
        Dim dr As SqlDataReader
        Dim cmd As New SqlCommand
        Dim j, MaxKomb As Integer
        Dim wSifra_Dok, wKto As String

        ' Starting at -1 makes the first row land at index 0.
        j = -1
        MaxKomb = 30
        ' ReDim with 30 creates 31 slots, 0 to 30.
        ReDim bSiteKombAccr(MaxKomb)

        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniKonfAccr"
                .Parameters.Clear()
                dr = .ExecuteReader
            End With

            While dr.Read()
                j = j + 1
                ' Grows the array by 10 slots each time it is full. For example, when j reaches 31
                ' the upper bound becomes 40.
                If j > MaxKomb Then
                    MaxKomb = MaxKomb + 10
                    ReDim Preserve bSiteKombAccr(MaxKomb)
                End If
                wSifra_Dok = ObjVoStr(dr("Sifra_Dok"))
                If txtSifDok.Text = "" Then
                    txtSifDok.Text = wSifra_Dok
                ElseIf txtSifDok2.Text = "" AndAlso wSifra_Dok <> txtSifDok.Text Then
                    txtSifDok2.Text = wSifra_Dok
                ElseIf txtSifDok3.Text = "" AndAlso wSifra_Dok <> txtSifDok.Text AndAlso wSifra_Dok <> txtSifDok2.Text Then
                    txtSifDok3.Text = wSifra_Dok
                ElseIf txtSifDok4.Text = "" AndAlso wSifra_Dok <> txtSifDok.Text AndAlso wSifra_Dok <> txtSifDok2.Text AndAlso wSifra_Dok <> txtSifDok3.Text Then
                    txtSifDok4.Text = wSifra_Dok
                End If

                bSiteKombAccr(j).Sifra_Oe = ObjVoStr(dr("Sifra_OE"))
                bSiteKombAccr(j).Sifra_Dok = wSifra_Dok
                bSiteKombAccr(j).Sifra_Oe_Acc = ObjVoStr(dr("Sifra_OE_Acc"))
                bSiteKombAccr(j).Sifra_dok_Acc = ObjVoStr(dr("Sifra_Dok_Acc"))
                bSiteKombAccr(j).Kto = ""
            End While
            dr.Close()

            ' Shrinks the array to the rows actually read. With no rows j stays -1, which leaves
            ' an empty array, so the loop below does nothing and the validators find no match.
            MaxKomb = j
            ReDim Preserve bSiteKombAccr(MaxKomb)
            For j = 0 To MaxKomb
                ' Fills Kto in a second pass, after the reader is closed, once for each loaded
                ' entry.
                wKto = BazaTipDok.PrvoKonto(bSiteKombAccr(j).Sifra_dok_Acc)
                bSiteKombAccr(j).Kto = wKto
            Next
        Catch ex As Exception
            ' If the error occurs before the trim above, the array keeps its larger size, and
            ' slots that were never read hold empty fields.
            MessageBox.Show(ex.Message)
            ' dr is still Nothing if ExecuteReader itself failed. The inner Try keeps that Close
            ' failure from raising a second error.
            Try
                dr.Close()
            Catch
            End Try
        End Try
    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 24 * 26 - 4
    End Function

    ''' <summary>
    ''' Header controls clear bGridAktiven and grid-panel text boxes set it, so the flag reflects
    ''' which area last received focus.
    ''' </summary>
    Private Sub DodajHandleri()

        Dim wCntrl As Control

        DodajHandleriBlok(grboxOsn)

        For Each wCntrl In Me.pnlStavki.Controls
            If TypeOf wCntrl Is OpstTextBox Then
                AddHandler wCntrl.Enter, AddressOf Me.Pole_Enter1
            End If
        Next
    End Sub

    Private Sub DodajHandleriBlok(ByVal MojBlok As Control)
        Dim wCntrl As Control
        For Each wCntrl In MojBlok.Controls
            ' Only text boxes, date boxes and buttons in the header block get the handler. Other
            ' control types leave the flag unchanged.
            If TypeOf wCntrl Is OpstTextBox OrElse TypeOf wCntrl Is DatumTextBox OrElse TypeOf wCntrl Is Button Then
                AddHandler wCntrl.Enter, AddressOf Me.Pole_Enter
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
    ''' Preview navigation is refused while the grid area holds focus. The flag keeps its last value
    ''' until another handled control is entered.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean
        If bGridAktiven Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub MojList_VoNovaRedica(ByVal Kojaredica As Integer) Handles MojList.VoNovaRedica
        PrikSumi(False)
    End Sub
    Private Sub PrikSumi(ByVal SoVkupno As Boolean)
    End Sub

    Private Sub PostaviNumParam()
        txtIznos.PostaviFormat(2, 2, 1000000000, bIznosFormat)
    End Sub

    ''' <summary>
    ''' Called on each move to a new row. It resets the row colour to 0 and always returns True.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        Dim boja As Integer
        boja = 0
        MojList.PostaviBoja(boja)
        Return True
    End Function

    ''' <summary>
    ''' Checks the group org unit, at least one document type and a carrier, in that order. The
    ''' first missing value shows a message and returns, leaving the grid unchanged.
    ''' </summary>
    Private Sub ZemiIspratnici()
        Dim dr As SqlDataReader
        Dim cmd As New SqlCommand
        Dim wRaspDok As Integer
        Dim sqlSpecStavki As String = "sp_Daj_Dok_NeFakt"
        Dim wIznos, wDanok1, wDanok2, wKasa As Decimal
        Dim wDatumDok As Date
        Dim wSifraKup, wNazivKup, wNazivMesto, wImePat As String
        Dim wDatNarac, wLokNaracka As String

        If txtSifGOe.Text = "" Then
            Msg.Por("VnGOrgEd")
            Exit Sub
        End If
        ' Four slots, 0 to 3, one for each document-type field, all starting empty.
        Dim wSifraDok(3) As String
        For j As Integer = 0 To 3
            wSifraDok(j) = ""
        Next
        ' wRaspDok starts at -1 and is passed with the array to ObrZbMarkPrev.DodajTipd for each
        ' of the four fields. The check below needs only slot 0 to be filled.
        wRaspDok = -1
        ObrZbMarkPrev.DodajTipd(txtSifDok.Text, wSifraDok, wRaspDok)
        ObrZbMarkPrev.DodajTipd(txtSifDok2.Text, wSifraDok, wRaspDok)
        ObrZbMarkPrev.DodajTipd(txtSifDok3.Text, wSifraDok, wRaspDok)
        ObrZbMarkPrev.DodajTipd(txtSifDok4.Text, wSifraDok, wRaspDok)
        If wSifraDok(0) = "" Then
            Msg.Por("VnTipDok")
            Exit Sub
        End If

        If txtSifraPrev.Text = "" Then
            Msg.Por("VnPrev")
            Exit Sub
        End If

        Try
            With cmd
                .Connection = cn
                ' The timeout is 500 seconds, because the procedure may scan a wide date range.
                .CommandTimeout = 500
                .CommandType = CommandType.StoredProcedure
                .Parameters.Clear()
                .CommandText = sqlSpecStavki
                .Parameters.Add(New SqlParameter("@Sifra_GrOrg", txtSifGOe.Text))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", wSifraDok(0)))
                ' An extra document type is sent only when its text converts to an integer above
                ' 0. Empty or non-numeric slots add no parameter.
                If TxtVoInt(wSifraDok(1)) > 0 Then .Parameters.Add(New SqlParameter("@Sifra_Dok2", wSifraDok(1)))
                If TxtVoInt(wSifraDok(2)) > 0 Then .Parameters.Add(New SqlParameter("@Sifra_Dok3", wSifraDok(2)))
                If TxtVoInt(wSifraDok(3)) > 0 Then .Parameters.Add(New SqlParameter("@Sifra_Dok4", wSifraDok(3)))
                .Parameters.Add(New SqlParameter("@Datum_Od", txtDatumOd.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", txtDatumDo.Value))
                .Parameters.Add(New SqlParameter("@SoAnalizaNarac", "D"))
                .Parameters.Add(New SqlParameter("@Sifra_Prev", txtSifraPrev.Text))
                dr = .ExecuteReader()
            End With

            ' The list is cleared and refilled between PocniCrtanje and ZavrsiCrtanjeBezFokus, so
            ' the old rows are gone before new ones are added.
            MojList.PocniCrtanje()
            MojList.BrisiLista()

            While dr.Read()

                wIznos = ObjVoDec(dr("Toc200"))
                wDanok1 = ObjVoDec(dr("Danok1"))
                wDanok2 = ObjVoDec(dr("Danok2"))
                wKasa = ObjVoDec(dr("Kasa"))
                Dim wRok As Integer = ObjVoInt(dr("Rok"))
                Dim wSpecFormaPec As String = ObjVoStr(dr("spec_forma_pec"))
                Dim wKojaSmek As String = ObjVoStr(dr("kojasmetka"))
                wDatumDok = ObjVoDate(dr("Datum_Dok"))
                Dim wSifra_oe As String = ObjVoStr(dr("Sifra_oe"))
                Dim wSifra_Dok As String = ObjVoStr(dr("Sifra_Dok"))
                Dim wBroj_Dok As String = ObjVoStr(dr("Broj_Dok"))
                ' The combined display key goes into a visible column. Its three parts are also
                ' stored in hidden columns so Form1Fra can use them separately.
                Dim wOED As String = WTrgP.UnvFormat.OeDokBroj(wSifra_oe, wSifra_Dok, wBroj_Dok)
                Dim wDokrId As Integer = ObjVoInt(dr("DokrId"))
                wSifraKup = ObjVoStr(dr("Sifra_Kup"))
                Dim wSifraObj As String = ObjVoStr(dr("Sifra_Obj"))
                wNazivKup = ObjVoStr(dr("ImeKup"))
                Dim wNazivObj As String = ObjVoStr(dr("ImeObj"))
                ' Joins the customer and object names and trims the result, so an empty object
                ' name adds no trailing space.
                wNazivKup = (wNazivKup.Trim + " " + wNazivObj).Trim
                wNazivMesto = ObjVoStr(dr("ImeGrad"))
                wImePat = ObjVoStr(dr("Sifra_Pat"))
                ' The order key shown in the grid is built the same way as the document key.
                wDatNarac = WTrgP.UnvFormat.OeDokBroj(ObjVoStr(dr("Sifra_OeNar")), ObjVoStr(dr("Sifra_Nar")), ObjVoStr(dr("Broj_Nar")))
                wLokNaracka = ObjVoStr(dr("Lokacii_Nar"))

                ' Each row starts unmarked (" "). The date text uses dd/MM/yyyy and Form1Fra
                ' parses it back with TxtVoDate.
                Dim wStavkaList As String() = New String() {" ", wOED, Format(wDatumDok, "dd/MM/yyyy").ToString, wIznos.ToString(bIznosFormat), wSifraKup, wSifraObj, wNazivKup, wNazivMesto, wImePat, wDanok1.ToString, wDanok2.ToString, wRok.ToString, wKasa.ToString, wKojaSmek, wSpecFormaPec, wSifra_oe, wSifra_Dok, wBroj_Dok, wDokrId.ToString, wDatNarac, wLokNaracka}
                MojList.DodajRedica(wStavkaList)
            End While
            dr.Close()
            ' Adds the empty trailing row again. It has no DokrID, so marking and processing skip
            ' it.
            MojList.DodajRedica()
            MojList.ZavrsiCrtanjeBezFokus()
            MojList.PocniBezFokus()
        Catch ex As Exception
            Try
                dr.Close()
            Catch
            End Try
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' F4 runs the same reload as the suggest button.
    ''' </summary>
    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.F4 Then
            Raspredelba()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Reacts only on rows that have a positive DokrID. "+", "." or a space marks the row and locks
    ''' the header. "-" unmarks the row but leaves the header locked. Both move to the next row, and
    ''' any other key passes through.
    ''' </summary>
    Private Sub txtPlus_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPlus.KeyPress
        Dim wOpis As String = e.KeyChar
        If TxtVoInt(txtDokrID.Text) > 0 Then
            If wOpis = "+" Or wOpis = "." Or wOpis = " " Then
                txtPlus.Text = "+"
                Cepnato()
                e.Handled = True
                MojList.OdiVoNarednaRedica()
            ElseIf wOpis = "-" Then
                txtPlus.Text = " "
                e.Handled = True
                MojList.OdiVoNarednaRedica()
            End If
        End If
    End Sub


    Protected Overrides Function DefMeniLevo() As String()
        Return New String() {"a-zb-mark-prev", "a-zb-prev-form", "-", "a-pregl-zbdok", "a-pregl-obicdokr", "-", "a-KontrZbDok", "a-zatv-den-isp", "-", "a-otvzbfra"}
    End Function

    Private Sub cmdRaspr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRaspr.Click
        Raspredelba()
    End Sub
    ''' <summary>
    ''' Reloads the grid and puts focus on the marker column so rows can be marked from the keyboard
    ''' at once.
    ''' </summary>
    Private Sub Raspredelba()
        ZemiIspratnici()
        PrikSumi(True)
        Me.ActiveControl = txtPlus
    End Sub

    ''' <summary>
    ''' Marks every loaded document and locks the header, as keyboard marking does.
    ''' </summary>
    Private Sub cmdSite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSite.Click
        MarkSite("+")
        Cepnato()
        Me.ActiveControl = txtPlus
    End Sub

    ''' <summary>
    ''' Clears every mark but does not unlock the header. IzvrsiPonistuvanje or IzvrsiObrabotka
    ''' unlock it.
    ''' </summary>
    Private Sub cmdNiedno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNiedno.Click
        MarkSite(" ")
        Me.ActiveControl = txtPlus
    End Sub

    ''' <summary>
    ''' Grid rows are numbered from 1. Rows without a positive DokrID, such as the empty trailing
    ''' row, are left unchanged.
    ''' </summary>
    Private Sub MarkSite(ByVal wZnak As String)
        Dim j As Integer
        Dim wDokrId As Integer

        For j = 1 To MojList.BrojNaRedici
            wDokrId = TxtVoInt(MojList.Pole("dokrid", j))
            If wDokrId > 0 Then
                MojList.Stavi("plus", j, wZnak)
            End If
        Next
        MojList.OsveziOdLista()
    End Sub

    Private Sub Cepnato()
        OvozmoziKontroli(False)
    End Sub
    ''' <summary>
    ''' The carrier field's Enabled state stands for the whole set, so nothing is toggled when it
    ''' already matches. The delivery date, the mark-all button and the clear-all button are never
    ''' toggled here.
    ''' </summary>
    Private Sub OvozmoziKontroli(ByVal Ovozm As Boolean)
        If Me.txtSifraPrev.Enabled <> Ovozm Then
            Me.txtSifraPrev.Enabled = Ovozm
            Me.txtSifGOe.Enabled = Ovozm
            Me.txtSifDok.Enabled = Ovozm
            Me.txtSifDok2.Enabled = Ovozm
            Me.txtSifDok3.Enabled = Ovozm
            Me.txtSifDok4.Enabled = Ovozm
            Me.txtDatumOd.Enabled = Ovozm
            Me.txtDatumDo.Enabled = Ovozm
            Me.cmdRaspr.Enabled = Ovozm
        End If
    End Sub

    ''' <summary>
    ''' Clears the carrier and the grid and unlocks the header. The group org unit, the document
    ''' types and the dates keep their values.
    ''' </summary>
    Protected Overrides Sub IzvrsiPonistuvanje()
        Me.txtSifraPrev.Text = ""
        MojList.PocniCrtanje()
        MojList.BrisiLista()
        MojList.DodajRedica()
        MojList.ZavrsiCrtanjeBezFokus()
        MojList.PocniBezFokus()
        OvozmoziKontroli(True)
        Me.ActiveControl = txtSifGOe
    End Sub


    ''' <summary>
    ''' Asks for the number of copies (default 2), then processes marked rows from top to bottom. At
    ''' the end it re-enables the header and reloads the grid.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        OvozmoziKontroli(False)
        Me.ActiveControl = txtSifGOe
        Dim wKolkuFakturi As Integer
        Dim wMnRazbTipdok As String
        Dim wMnogubrTipdok As Boolean
        Dim wDokID, wBrojRedici, iw, wVidSoObr As Integer
        Dim wDaliRazdrobi As DaNe = DaNe.Ne

        wBrojRedici = MojList.BrojNaRedici
        wKolkuFakturi = 2
        wVidSoObr = wKolkuFakturi
        wDaliRazdrobi = DaNe.Ne
        ' With this setting the dialog also offers a split option. Its default is "N", or "D" when
        ' the configured firm code matches one specific value. Any answer starting with "D" or "d"
        ' turns splitting on.
        If bDaliSodrziEd = "D" Then
            wMnRazbTipdok = "N"
            If TekParam.KojaFirma.Trim = "CALNOREL" Then
                wMnRazbTipdok = "D"
            End If
            wMnogubrTipdok = Izbor.Opcii("pec-dokumenti", "kolku-fakturi", wVidSoObr, AltIm.MaloprEdNorrelor("vo-malopr-ed"), wMnRazbTipdok)
            If wMnRazbTipdok <> "" AndAlso wMnRazbTipdok.Substring(0, 1).ToUpper = "D" Then
                wDaliRazdrobi = DaNe.Da
            End If
        Else
            wMnogubrTipdok = Izbor.Opcii("pec-dokumenti", "kolku-fakturi", wVidSoObr)
        End If
        ' A False result from the dialog sets the copy count to 0, so invoices are still saved but
        ' never printed.
        If wMnogubrTipdok = False Then wVidSoObr = 0

        ' The row count is fixed before the loop. Form1Fra receives iw ByRef and moves it to the
        ' last row it consumed, so the loop continues after the group. For example, if rows 1 to 3
        ' form one group, iw comes back as 3 and the next pass starts at row 4.
        For iw = 1 To wBrojRedici
            Dim wPrejdiRed As String
            wPrejdiRed = MojList.Pole("plus", iw)
            wDokID = TxtVoInt(MojList.Pole("dokrid", iw))
            If wPrejdiRed = "+" AndAlso wDokID > 0 Then
                Me.Form1Fra(iw, wBrojRedici, wVidSoObr, wDaliRazdrobi)
            End If
        Next
        Me.OvozmoziKontroli(True)
        Raspredelba()
    End Sub

    ''' <summary>
    ''' Takes row iW as the reference row and scans forward through marked rows. Each compatible row
    ''' is added to the group. The first marked row that differs ends the group, even if later rows
    ''' would match again. Unmarked rows in between are skipped and do not end it.
    ''' </summary>
    Private Function Form1Fra(ByRef iW As Integer, ByVal wKolku As Integer, ByVal KolkuFakturi As Integer, ByVal DaliRazdrobi As DaNe) As Boolean
        Dim wDokrId() As Integer
        Dim wNizaSifKomint() As String
        Dim wValjaNa As Boolean
        Dim wDatumD, wDatumDI As Date
        Dim wIznos, wDanok1, wDanok2, wKasa As Decimal
        Dim wSifraKup, wSifObj, wSifPat As String
        Dim wRokDosp As Integer
        Dim wSpecFormaPec, wPatnikKomint As String
        Dim wKasaG As Decimal
        Dim wRokDospG As Integer
        Dim wSpecFormaPecG, wKojaSmetka As String
        Dim wLokacii, wSifraOE, wSifraDok, wBroj_Dok, wOeNarBroj As String
        Dim SestVnationPrevoz, wOEDokBroj, KtoAccr, SifraAccrOe, SifraAccrDok As String
        Dim wFormOe, wFormDok, wFormBroj As String
        Dim DatumIspor As Date

        Dim wPlus As String = "+"

        ' The date starts from the reference row. It is raised to the latest date among the
        ' grouped rows.
        wDatumD = TxtVoDate(MojList.Pole("datum", iW))
        wSifraKup = MojList.Pole("sifkup", iW)
        wSifObj = MojList.Pole("sifobj", iW)
        wSifPat = MojList.Pole("patnik", iW)
        wKasaG = TxtVoDec(MojList.Pole("kasa", iW))
        wRokDospG = TxtVoInt(MojList.Pole("rok", iW))
        wSpecFormaPecG = MojList.Pole("specformapec", iW)
        wKojaSmetka = MojList.Pole("kojasmetka", iW)
        ' The reference row's amounts come from the grid text. The amounts of added rows are
        ' loaded from the database through BazaDokr.
        wIznos = TxtVoDec(MojList.Pole("iznos", iW))
        wDanok1 = TxtVoDec(MojList.Pole("danok1", iW))
        wDanok2 = TxtVoDec(MojList.Pole("danok2", iW))
        wSifraOE = MojList.Pole("sifoe", iW)
        wSifraDok = MojList.Pole("sifdok", iW)
        wBroj_Dok = MojList.Pole("brdok", iW)
        wLokacii = MojList.Pole("loknar", iW)
        wOEDokBroj = MojList.Pole("oedokbroj", iW)
        wOeNarBroj = MojList.Pole("oenarbroj", iW)
        DatumIspor = txtDatumIspor.Value

        ' If no configuration exists for the reference row, the function returns False with iW
        ' unchanged, so the caller moves on to the very next row.
        If OdiVoKombAccr(wSifraOE, wSifraDok, SifraAccrOe, SifraAccrDok, KtoAccr) = False Then
            MessageBox.Show("Nema definicija vo koj zbiren dok odi")
            Return False
        End If

        SestVnationPrevoz = txtSifraPrev.Text.Trim

        Dim wIw As Integer
        ' wIw records the last row included in the group. At the end it is written back to iW so
        ' the caller resumes after that row.
        wIw = iW

        ReDim wDokrId(0)
        ReDim wNizaSifKomint(0)
        Dim wJ, wDokid As Integer
        Dim wSifKomint, wStSifKomint, SifraOE, wSifraDokR, wBrojDokR As String
        Dim wAccrOeR, wAccrDokR, wKtoAccrR As String

        wJ = 0
        wDokrId(wJ) = TxtVoInt(MojList.Pole("dokrid", iW))
        ' Collects the org-unit code of each grouped document for the location check. Codes of
        ' rows after the first are trimmed.
        wNizaSifKomint(wJ) = wSifraOE
        iW = iW + 1

        While iW <= wKolku
            wPlus = MojList.Pole("plus", iW)
            wDokid = TxtVoInt(MojList.Pole("dokrid", iW))
            If wPlus = "+" AndAlso wDokid > 0 Then

                wSifKomint = MojList.Pole("sifkup", iW)
                wStSifKomint = MojList.Pole("sifobj", iW)
                wPatnikKomint = MojList.Pole("patnik", iW)
                wKasa = TxtVoDec(MojList.Pole("kasa", iW))
                wRokDosp = TxtVoInt(MojList.Pole("rok", iW))
                wSpecFormaPec = MojList.Pole("specformapec", iW)
                SifraOE = MojList.Pole("sifoe", iW)
                wDatumDI = TxtVoDate(MojList.Pole("datum", iW))
                wSifraDokR = MojList.Pole("sifdok", iW)
                wBrojDokR = MojList.Pole("brdok", iW)

                ' The return value is ignored. If no configuration is found, the outputs are empty
                ' strings, so this row ends the group unless the reference row's target codes are
                ' also empty.
                OdiVoKombAccr(SifraOE, wSifraDokR, wAccrOeR, wAccrDokR, wKtoAccrR)

                ' The grouping key is customer, object, field agent, cash flag, payment term,
                ' print format, and target org unit and document type. Date, tax and the
                ' account-choice field are not compared.
                If wSifKomint <> wSifraKup OrElse _
                        wStSifKomint <> wSifObj OrElse _
                        wPatnikKomint <> wSifPat OrElse _
                        wKasa <> wKasaG OrElse _
                        wRokDosp <> wRokDospG OrElse _
                        wSpecFormaPec <> wSpecFormaPecG OrElse _
                        SifraAccrOe <> wAccrOeR OrElse SifraAccrDok <> wAccrDokR Then
                    Exit While
                End If
                If wDatumDI > wDatumD Then wDatumD = wDatumDI
                Dim wRed As New BazaDokr
                With wRed
                    .Sifra_oe = SifraOE
                    .Sifra_dok = wSifraDokR
                    .Broj_dok = wBrojDokR
                    ' Loads the document's unrounded totals. Its Toc200, Danok1 and Danok2 are
                    ' then added to the running sums.
                    .NajdiSmestiZbiroviBezZaokr(.DanDokCena, .DanMagCena, .Kod_Danok)

                    wIznos = wIznos + .Toc200
                    wDanok1 = wDanok1 + .Danok1
                    wDanok2 = wDanok2 + .Danok2
                End With

                wJ = wJ + 1
                ReDim Preserve wDokrId(wJ)
                wDokrId(wJ) = wDokid
                ReDim Preserve wNizaSifKomint(wJ)
                wNizaSifKomint(wJ) = SifraOE.Trim

                wIw = iW
            End If
            iW = iW + 1
        End While

        wValjaNa = False


        ' If the user declines the missing-location prompt, nothing is saved. iW still moves past
        ' the group, so its rows are skipped in this run.
        If ProvSiteLokac(wLokacii, wNizaSifKomint, wOeNarBroj) Then
            lblIzberi.Text = UnvFormat.OeDokBroj(wSifraOE, wSifraDok, wBroj_Dok)
            ' Lets the label repaint before the save, which may take a while.
            Application.DoEvents()
            wValjaNa = ZacuvajEdnaZbirnaFaktura(wSifraKup, wSifObj, wSifPat, wKasaG, wRokDospG, wSpecFormaPecG, wDatumD, wIznos, wDanok1, wDanok2, wKojaSmetka, wDokrId, wFormOe, wFormDok, wFormBroj, SestVnationPrevoz, SifraAccrOe, SifraAccrDok, KtoAccr, DatumIspor)

            ' Printing happens only after a successful save and when the copy count is above 0.
            If wValjaNa AndAlso KolkuFakturi > 0 Then
                lblIzberi.Text = "Pec " + UnvFormat.OeDokBroj(wFormOe, wFormDok, wFormBroj)
                Application.DoEvents()
                Dim wKopii As Integer
                wKopii = KolkuFakturi
                ' Three copies are printed only when the base count is 2, the firm code matches
                ' that specific value, and the customer code appears exactly in the configured
                ' list.
                If KolkuFakturi = 2 AndAlso TekParam.KojaFirma = "CALNOREL" Then
                    If Array.IndexOf(Komint_CALNOREL_3Kopii.Split(","c), wSifraKup) >= 0 Then wKopii = 3

                End If
                ' An ArithmeticException gets one identical retry. If the retry throws too, its
                ' message is only shown. Other exceptions are only shown, and the invoice stays
                ' saved.
                Try
                    IzvMater.FakturaKalkulacija("P", wFormOe, wFormDok, wFormBroj, "", TipObrazec.Faktura, False, DaNe.Ne, wKopii, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaliRazdrobi, DaNe.Da, DaNe.Ne)
                Catch ex As ArithmeticException
                    Try
                        IzvMater.FakturaKalkulacija("P", wFormOe, wFormDok, wFormBroj, "", TipObrazec.Faktura, False, DaNe.Ne, wKopii, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaliRazdrobi, DaNe.Da, DaNe.Ne)
                    Catch ex2 As Exception
                        MsgBox(ex2.Message, MsgBoxStyle.Information, "Greska pri pecatenje-izlez")
                    End Try
                Catch ex As Exception
                    MsgBox(ex.Message, MsgBoxStyle.Information, "Greska pri pecatenje-izlez")
                End Try
            End If
        End If
        iW = wIw

        Form1Fra = wValjaNa
    End Function

    ''' <summary>
    ''' Splits the comma-separated location list of the reference row. It collects every non-empty
    ''' trimmed location that is not among the grouped org-unit codes. For example, "01, 02,03"
    ''' against {"01","03"} leaves "02". Any missing location triggers a prompt that defaults to No.
    ''' An empty list yields no missing locations and returns True.
    ''' </summary>
    Private Function ProvSiteLokac(ByVal wLokNar As String, ByVal acLokac() As String, ByVal wOeNarBroj As String) As Boolean
        Dim ni() As String = wLokNar.Split(","c)
        Dim j, UB As Integer
        Dim wLok, wNesite As String

        If ni Is Nothing Then Return True

        UB = UBound(ni)

        wNesite = ""

        For j = 0 To UB
            wLok = ni(j).Trim
            If wLok <> "" Then
                If Array.IndexOf(acLokac, wLok) < 0 Then
                    If wNesite <> "" Then wNesite = wNesite + ","
                    wNesite = wNesite + wLok
                End If
            End If
        Next
        If wNesite <> "" Then
            If Msg.Norrelor("nar-ne-site-mag", "Nar:" + wOeNarBroj + " Lokac:" + wNesite, DaNe.Ne) = False Then
                Return False
            End If
        End If
        Return True
    End Function

#Region "lll"
    ''' <summary>
    ''' Creates the summary document in the target org unit and document type and takes the next
    ''' free number. Fields are filled only when the object reports it is DefiniranNov. On a
    ''' successful save, the document's key is returned through the three ByRef outputs for
    ''' printing.
    ''' </summary>
    Private Function ZacuvajEdnaZbirnaFaktura(ByVal wSifKup As String, ByVal wSifObj As String, ByVal wSifPat As String, ByVal wKasa As Decimal, ByVal wRok As Integer, ByVal wSpecFormaPec As String, ByVal wDatum As Date, ByVal wToc200 As Decimal, ByVal wDanok1 As Decimal, ByVal wDanok2 As Decimal, ByVal wKojaSmetka As String, ByVal acDokrID() As Integer, ByRef FormOe As String, ByRef FormDok As String, ByRef FormBroj As String, ByVal wSifraPrev As String, ByVal VoSifra_Oe As String, ByVal VoSifra_Dok As String, ByVal KtoAccr As String, ByVal wDatumIspor As Date) As Boolean
        Dim wValjaNa As Boolean = False
        Dim FakturaZb As New BazaDokrZb()
        With FakturaZb
            .Sifra_oe = VoSifra_Oe
            .Sifra_dok = VoSifra_Dok
            If Me.bDoBrojSleden > 0 Then
                .DoBrojSleden = bDoBrojSleden
            End If
            .Broj_Dok = .SledenBroj(cn)
            If .SostObj = SostDataObj.DefiniranNov Then
                .Datum_dok = wdatum
                .Rok_Dosp = wrok
                .Sifra_Kup = wsifkup
                .Sifra_Obj = wSifObj
                .Sifra_Pat = wSifPat
                .Kasa = wKasa
                .Kto = KtoAccr

                ' Decimal.Round rounds to even. The total is rounded to whole units, so 1234.56
                ' becomes 1235 and 1234.5 becomes 1234. Taxes are rounded to 2 decimals.
                .Toc200 = Decimal.Round(wToc200, 0)
                .Danok1 = Decimal.Round(wDanok1, 2)
                .Danok2 = Decimal.Round(wDanok2, 2)

                .Identif_Br = ""
                .Opis = ""
                .KojaSmetka = wKojaSmetka
                .SpecFormaPec = wSpecFormaPec
                .Sifra_Prev = wSifraPrev

                Dim j, i As Integer
                ' One item per grouped document, numbered from 1 in group order, each pointing to
                ' its DokrID.
                Dim wStavki(UBound(acDokrID)) As BazaDokrZb.DokrZbStav
                For j = 0 To UBound(acDokrID)
                    i = j
                    wStavki(i).StRbr = j + 1
                    wStavki(i).StDokrId = acDokrID(j)
                Next
                .DokrZbStavki = wStavki
                .Datum_Ispor = wDatumIspor
                Dim wGreski As Greski
                wValjaNa = .Zacuvaj(wGreski)
                If wValjaNa Then
                    FormOe = FakturaZb.Sifra_oe
                    FormDok = FakturaZb.Sifra_dok
                    FormBroj = FakturaZb.Broj_Dok
                End If
            Else
                MsgBox("Greska - formiranje na dokument za komintent " + wSifKup)
            End If
        End With
        Return wValjaNa
    End Function
#End Region

    ''' <summary>
    ''' The first document type must match a configured Sifra_Dok. An invalid value is cleared and a
    ''' message is shown. An empty value is rejected unless the configuration itself contains an
    ''' empty type.
    ''' </summary>
    Private Sub txtSifDok_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDok.Validated
        Dim j As Integer
        Dim wTextSifra As String
        Dim dozvolen As Boolean

        wTextSifra = txtSifDok.Text
        dozvolen = False

        For j = 0 To UBound(bSiteKombAccr)
            If wTextSifra = bSiteKombAccr(j).Sifra_Dok Then
                dozvolen = True
                Exit For
            End If
        Next

        If dozvolen = False Then
            txtSifDok.Text = ""
            Msg.Por("NeDozvTipDok")
        End If
    End Sub

    ''' <summary>
    ''' Same check as the first field, except that an empty value is accepted, so the second type is
    ''' optional.
    ''' </summary>
    Private Sub txtSifDok2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifDok2.Validated
        Dim j As Integer
        Dim wTextSifra As String
        Dim dozvolen As Boolean

        wTextSifra = txtSifDok2.Text
        dozvolen = (wTextSifra = "")

        For j = 0 To UBound(bSiteKombAccr)
            If wTextSifra = bSiteKombAccr(j).Sifra_Dok Then
                dozvolen = True
                Exit For
            End If
        Next

        If dozvolen = False Then
            txtSifDok2.Text = ""
            Msg.Por("NeDozvTipDok")
        End If
    End Sub

    ''' <summary>
    ''' Returns the first configuration entry whose source org unit and document type both match.
    ''' The two target codes are cleared first, but Kto keeps the caller's value when nothing
    ''' matches.
    ''' </summary>
    Private Function OdiVoKombAccr(ByVal Sifra_Oe As String, ByVal Sifra_dok As String, _
    ByRef Sifra_Oe_Accr As String, ByRef Sifra_Dok_Accr As String, ByRef Kto As String) As Boolean
        Dim wIndex As Integer

        Sifra_Oe_Accr = ""
        Sifra_Dok_Accr = ""

        For wIndex = 0 To UBound(Me.bSiteKombAccr)
            If Sifra_dok = bSiteKombAccr(wIndex).Sifra_Dok AndAlso Sifra_Oe = bSiteKombAccr(wIndex).Sifra_Oe Then
                Sifra_Oe_Accr = bSiteKombAccr(wIndex).Sifra_Oe_Acc
                Sifra_Dok_Accr = bSiteKombAccr(wIndex).Sifra_dok_Acc
                Kto = bSiteKombAccr(wIndex).Kto
                Return True
            End If
        Next
        Return False
    End Function

End Class
