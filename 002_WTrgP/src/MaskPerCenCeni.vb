' Maintains the prices of one price list held in a BazaPerCenCeni object: a header with the
' price-list type, date range and a bulk margin, and a grid of article rows with margin, new
' price, current price and purchase price. The object's DodeliOdObj event fills the header and
' grid, the Validated handlers write header values back to it one by one, and on save
' DrugoProveriAkc checks for duplicate articles and for clashes reported by a stored procedure,
' then rebuilds Stavki and assigns it to the object. Rows can also be copied from another stored
' price list or imported from the first sheet of an Excel workbook, and each imported row is then
' completed with its current prices through a second stored procedure. The margin and price
' columns are recalculated from each other when a grid cell is left, using the parameter flags
' read from TekParam when the form is created.
Imports MK.Validation
Imports System.Data.SqlClient

''' <summary>
''' The overridden routines below split the form's lifecycle: NacrtajEkran builds the layout,
''' DrugoLoad adds the side buttons, OdPocetok resets the data, and DrugoProveriAkc validates before
''' the data object is saved.
''' </summary>
Public Class MaskPerCenCeni

    ''' <summary>
    ''' Declared WithEvents so that the object's DodeliOdObj event runs MojPerCenCeni_DodeliOdObj
    ''' and refills the header and grid.
    ''' </summary>
    Private WithEvents MojPerCenCeni As BazaPerCenCeni
    ''' <summary>
    ''' True while one of the grid editors has focus and False while a header field has focus, as
    ''' set by Pole_Enter1 and Pole_Enter; MozePreviewNavig reads it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    Private GreskaProv As New ErrorProvider
    Private lblSifOE As New Label
    Private lblImeOE As New Label
    Private lblDatumOd As New Label
    Private lblDatumDo As New Label
    Private lblTipPerCen As New Label
    Private lblImeTipPerCen As New Label
    Private lblDanCeni As New Label
    Private lblZaokr As New Label

    ''' <summary>
    ''' The organisational unit code writes its description into lblImeOE, and its value is copied
    ''' to Sifra_OE in txtSifOE_Validated.
    ''' </summary>
    Private WithEvents txtSifOE As TugaSifra = New TugaSifra("OrgEd", 3, lblImeOE, Nothing)
    Private WithEvents txtDatumOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    Private WithEvents txtDatumDo As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)

    ''' <summary>
    ''' Folder in which cmdPecEtik_Click looks for the Golema.xml label layout.
    ''' </summary>
    Private Shared PatekaXML As String = "C:\ib\wtrg\Etiketi\"
    Private Shared Pateka As String = ""
    ''' <summary>
    ''' Unlike the other code fields, this one reports lookup errors through GreskaProv.
    ''' </summary>
    Private WithEvents txtTipPerCen As TugaSifra = New TugaSifra("TipPerCenovnik", 4, lblImeTipPerCen, GreskaProv)
    'Grid lista kontroli
    Private WithEvents lstPerCenCeni As NasLstEd
    ''' <summary>
    ''' Receives the article name looked up by txtSifArt; the column is read-only in the grid.
    ''' </summary>
    Private txtImeArt As New OpstTextBox
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, txtImeArt, Nothing)
    Private WithEvents txtMarzaArt As New NumTextBox
    Private WithEvents txtCena As New NumTextBox
    Private txtTekCena As New NumTextBox
    Private txtTekNabCena As New NumTextBox
    Private txtPOsn As New NumTextBox
    Private txtNovaNabCena As New NumTextBox
    Private grboxOsn As New GroupBox
    Private WithEvents btnPresSoMarza As New Button
    Private lblMarza As New Label
    Private WithEvents txtMarza As New NumTextBox
    ''' <summary>
    ''' Working copy of the price-list items; it is filled from the object in DodeliOdObj and
    ''' rebuilt from the grid in ProveriStavki before being assigned back.
    ''' </summary>
    Private Stavki() As StavkiCeni
    Private sPoraka As String = ""
    Private WithEvents cmdNajdiArt As New Button
    Private WithEvents cmdPrevzOdDrugPerCen As New Button
    ''' <summary>
    ''' Format strings passed to Decimal.ToString when prices are written into the grid.
    ''' </summary>
    Private bCenaFormat As String
    Private bCenaFormatNC As String
    ''' <summary>
    ''' When the value is "D" and lblDanCeni does not show "N", purchase prices are multiplied by (1
    ''' + POsn/100) before any margin is calculated.
    ''' </summary>
    Private bNabCKatArtBezDDV As String = TekParam.ZemiStr("NabCKatArtBezDDV")
    Private bZaokrKlk As String = "0"
    Private WithEvents cmdPecEtik As New Button
    ''' <summary>
    ''' An upper-case "D" turns the new purchase price column into an editable column 90 wide and
    ''' widens the form by 90 in DrugoLoad.
    ''' </summary>
    Private PerCenDaliNab As String = TekParam.ZemiStr("PerCenDaliNab")
    Private tPerCenDaliNab As Boolean = False
    ''' <summary>
    ''' A value of "D" (trimmed, any case) adds the Excel import button below the grid.
    ''' </summary>
    Private PerCenCeniImpExcel As String = TekParam.ZemiStr("PerCenCeniImpExcel")
    Private WithEvents cmdImpExcel As New Button
    Private dirBrowser As New OpenFileDialog
    ''' <summary>
    ''' Rows read from the Excel sheet, each holding only an article code and a price.
    ''' </summary>
    Private wImport() As StructExcel
    Private wArtikli() As StructExcel
    ''' <summary>
    ''' Receives each imported row as string columns sifra and cena; it is replaced with the table
    ''' built by FormirajSporedbenaTabela on every import.
    ''' </summary>
    Private wTabela As New DataTable

    ''' <summary>
    ''' The data object is passed to the base form together with True and the menu option, and is
    ''' also kept here in a typed field so that its events are handled.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaPerCenCeni, ByVal AktMoznost As String)
        MyBase.New(LokObj, True, AktMoznost)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        MojPerCenCeni = LokObj
        'Podatoci
        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' Grid columns are declared in a fixed order (art, imeart, marza, cena, tekcena, teknabcena,
    ''' posn, novanabcena), and every routine that fills rows passes string arrays in that same
    ''' positional order.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        'Inicijalizacija na nekoi lokalni promenlivi
        Dim tFontNum As New Font(TekProm.fontTekNum, 10)
        Dim tFont As New Font(TekProm.fontTek, 10)
        GreskaProv.ContainerControl = Me
        'Osnoven Group
        OpstiPodatociForma("meni-PerCenCeni", 570, TekProm.fontTekNum, 9)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPoleOpis("m-tippercen", 4, lblTipPerCen, txtTipPerCen, lblImeTipPerCen, 20)
        DodPole("m-datod", 8, lblDatumOd, txtDatumOd)
        DodLabelaDesno(1, 20, lblDanCeni, "", 80)
        DodPole("m-datdo", 8, lblDatumDo, txtDatumDo)
        DodLabelaDesno(1, 20, lblZaokr, "", 80)
        DodButton("m-predlpomarza", 18, btnPresSoMarza)
        DodPoleDesno("marza", 6, lblMarza, txtMarza)
        ' Moves the margin label and field 40 pixels left so they sit next to the button, and
        ' keeps the button out of the tab order.
        lblMarza.Left -= 40 : txtMarza.Left -= 40 : btnPresSoMarza.TabStop = False
        ZavrsiGroup(624)

        NovBezGroup()
        'Main red so podatoci
        lstPerCenCeni = New NasLstEd("perceni", 12, 150, 570, 340, Nothing, True, tFontNum, tFont)
        With lstPerCenCeni
            .PocniCrtanje()
            ' The last argument is the exit callback: leaving the article, margin or price cell
            ' runs txtSifraArt_Izlez, Marza_Izlez or Cena_Izlez, which keep price and margin
            ' consistent.
            .DodajKolona("art", resTek.GetStrRob("p-art"), txtSifArt, 80, False, AddressOf txtSifraArt_Izlez)
            .DodajKolona("imeart", resTek.GetStrRob("Ime"), txtImeArt, 280, True, Nothing)
            .DodajKolona("marza", resTek.GetStrRob("m-procmarza"), txtMarzaArt, 70, False, AddressOf Marza_Izlez)
            .DodajKolona("cena", resTek.GetStrRob("novacena"), txtCena, 90, False, AddressOf Cena_Izlez)
            .DodajKolona("tekcena", resTek.GetStrRob("tekcena"), txtTekCena, 90, True, Nothing)
            .DodajKolona("teknabcena", resTek.GetStrRob("dogcena"), txtTekNabCena, 90, True, Nothing)
            ' A zero-width, read-only column that carries the POsn percentage per row, which the
            ' margin calculations and the Excel refresh read back by name.
            .DodajKolona("posn", "", txtPOsn, 0, True, Nothing)
            If PerCenDaliNab.ToUpper = "D" Then tPerCenDaliNab = True
            ' IIf returns Object, hence ObjVoInt; the column is 90 wide and editable only when
            ' tPerCenDaliNab is set, and otherwise 0 wide and read-only.
            .DodajKolona("novanabcena", resTek.GetStrRob("nova-nabcena"), txtNovaNabCena, ObjVoInt(IIf(tPerCenDaliNab, 90, 0)), Not tPerCenDaliNab, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed runs on every row change.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            .MozeBrisenjeRed = True
            ' The Enter handlers are attached before Pocni starts the grid.
            DodajHandleri()
            .Pocni()
        End With

        ' The column editors are added to the form's own controls alongside the grid.
        Me.Controls.AddRange(New System.Windows.Forms.Control() {lstPerCenCeni, txtSifArt, txtImeArt, txtMarzaArt, txtCena, txtTekCena, txtTekNabCena, txtPOsn, txtNovaNabCena})
        txtTipPerCen.DelOdKluc = True 'Ako iskoristime delimicen validated, da vodi racuna za posleden red vo stavki
        txtDatumOd.DelOdKluc = True

    End Sub
    ''' <summary>
    ''' Enter on header fields clears bGridAktiven and Enter on grid editors sets it, so
    ''' MozePreviewNavig can tell which area has focus.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtSifOE.Enter, AddressOf Pole_Enter
        AddHandler txtDatumOd.Enter, AddressOf Pole_Enter
        AddHandler txtDatumDo.Enter, AddressOf Pole_Enter
        AddHandler txtTipPerCen.Enter, AddressOf Pole_Enter
        AddHandler txtMarza.Enter, AddressOf Pole_Enter
        AddHandler txtSifArt.Enter, AddressOf Pole_Enter1
        AddHandler txtCena.Enter, AddressOf Pole_Enter1
        AddHandler txtMarzaArt.Enter, AddressOf Pole_Enter1
        AddHandler txtNovaNabCena.Enter, AddressOf Pole_Enter1

    End Sub
    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub
    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub
    ''' <summary>
    ''' Calls ForsCepnat on the data object each time the grid moves to another row, and always
    ''' allows the move by returning True.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        MojPerCenCeni.ForsCepnat()
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()
        Me.ActiveControl = txtTipPerCen
        txtTekCena.PostaviFormat(2, 2, 100000000)
        txtCena.PostaviFormat(2, 2, 100000000)
        txtTekNabCena.PostaviFormat(2, 4, 100000000)
        Me.Width += 150

        With cmdNajdiArt
            .Location = New System.Drawing.Point(650, 70)
            .Size = New System.Drawing.Size(120, 33)
            .Text = resTek.GetStrRob("cmd-najdiart")
            .TabStop = False
            .BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
            .FlatStyle = Windows.Forms.FlatStyle.Popup
            .TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        End With
        Me.Controls.Add(cmdNajdiArt)
        With cmdPrevzOdDrugPerCen
            .Location = New System.Drawing.Point(650, 30)
            .Size = New System.Drawing.Size(120, 33)
            .Text = resTek.GetStrRob("prevz-od-cen")
            .TabStop = False
            .BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
            .FlatStyle = Windows.Forms.FlatStyle.Popup
            .TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        End With
        Me.Controls.Add(cmdPrevzOdDrugPerCen)
        With cmdPecEtik
            .Location = New System.Drawing.Point(650, 110)
            .Size = New System.Drawing.Size(120, 33)
            .Text = resTek.GetStrRob("p-pec_etik")
            .TabStop = False
            .BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
            .FlatStyle = Windows.Forms.FlatStyle.Popup
            .TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        End With
        Me.Controls.Add(cmdPecEtik)
        ' The "M" value is chosen only for the "BH" country setting.
        If TekParam.Drzava = "BH" Then bZaokrKlk = "M"

        If PerCenDaliNab.ToUpper = "D" Then
            Me.Width += 90
        End If

        If PerCenCeniImpExcel.Trim.ToUpper = "D" Then
            With cmdImpExcel
                ' Right-aligns the import button with the grid, 6 pixels below its bottom edge.
                .Location = New Point(lstPerCenCeni.Right - 120, lstPerCenCeni.Top + lstPerCenCeni.Height + 6)
                .Size = New System.Drawing.Size(120, 33)
                .Text = resTek.GetStrRob("import-excel")
                .TabStop = False
                .BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
                .FlatStyle = Windows.Forms.FlatStyle.Popup
                .TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            End With
            Me.Controls.Add(cmdImpExcel)
        End If
    End Sub
    ''' <summary>
    ''' Odnovo resets the object, and DodeliOdObj is then called directly so the header and grid
    ''' show the reset state even without the event.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojPerCenCeni.Odnovo()
        MojPerCenCeni_DodeliOdObj()
        If txtTipPerCen.Visible And txtTipPerCen.Enabled Then Me.ActiveControl = txtTipPerCen
    End Sub
    ''' <summary>
    ''' Copies the object's header values into the fields and labels, copies its items into Stavki,
    ''' and redraws the grid with one row per item plus an empty row at the end.
    ''' </summary>
    Private Sub MojPerCenCeni_DodeliOdObj() Handles MojPerCenCeni.DodeliOdObj
        Dim i, iMaks As Integer
        Dim cLokPodatoci As String()
        Dim nPrNC As Decimal

        txtTipPerCen.Text = MojPerCenCeni.Sifra_TipC
        txtDatumOd.Value = MojPerCenCeni.Datum_Od
        txtDatumDo.Value = MojPerCenCeni.Datum_Do
        txtSifOE.Text = MojPerCenCeni.Sifra_OE
        lblDanCeni.Text = MojPerCenCeni.DanCeni
        lblZaokr.Text = MojPerCenCeni.Zaokr_ZC
        With MojPerCenCeni
            ' With no items UBound is -1, so Stavki becomes empty, the loop does not run and only
            ' the empty row is added.
            iMaks = UBound(.StavkiPerCenCeni)
            ReDim Stavki(iMaks)
            ' Copies iMaks + 1 elements, which is the whole source array.
            Array.Copy(.StavkiPerCenCeni, Stavki, iMaks + 1)
        End With
        With lstPerCenCeni
            .PocniCrtanje()
            .BrisiLista()
            For i = 0 To iMaks
                ' The margin percent compares Iznos with CenaR in four ways, depending on the
                ' bNabCKatArtBezDDV flag and the lblDanCeni text. For example, with Iznos 120,
                ' CenaR 100 and POsn 18, the plain branches give 20, and the branches that divide
                ' by 1.18 give 12000/118 - 100 = 1.69.
                If Stavki(i).CenaR <> 0 Then
                    If bNabCKatArtBezDDV = "D" Then
                        If lblDanCeni.Text = "N" Then
                            nPrNC = Math.Round((Stavki(i).Iznos * 100 / Stavki(i).CenaR) - 100, 2)
                        Else
                            nPrNC = Math.Round((Stavki(i).Iznos * 100 / (Stavki(i).CenaR * (1 + (Stavki(i).POsn / 100)))) - 100, 2)
                        End If
                    ElseIf lblDanCeni.Text = "N" Then
                        nPrNC = Math.Round(((Stavki(i).Iznos * 100 / Stavki(i).CenaR) / (1 + (Stavki(i).POsn / 100))) - 100, 2)
                    Else
                        nPrNC = Math.Round((Stavki(i).Iznos * 100 / Stavki(i).CenaR) - 100, 2)
                    End If
                Else
                    ' A zero CenaR would divide by zero, so the margin is shown as 0.
                    nPrNC = 0
                End If
                ' Iznos goes into the new price column, StarIzn into the current price column and
                ' CenaR into the purchase price column; the arrays must keep the column order set
                ' in NacrtajEkran.
                cLokPodatoci = New String() {Stavki(i).Sifra, Stavki(i).Ime, nPrNC.ToString, _
                                             Stavki(i).Iznos.ToString(bCenaFormat), Stavki(i).StarIzn.ToString(bCenaFormat), _
                                             Stavki(i).CenaR.ToString, Stavki(i).POsn.ToString, Stavki(i).NovaNabCena.ToString}
                .DodajRedica(cLokPodatoci)
            Next
            ' Adds the empty entry row, then finishes without moving focus into the grid, so the
            ' header field keeps focus.
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
        End With
    End Sub

    ''' <summary>
    ''' Duplicate articles are checked first, and the item check with its database calls runs only
    ''' when there are none.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        If ProveriArtikli() Then
            Return ProveriStavki()
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Grid rows are numbered from 1. The checks run only when there is more than one row, then
    ''' Stavki is rebuilt from the rows that have both an article code and a positive price.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim i As Integer
        Dim cSifra As String
        Dim nCena, nPOsn As Decimal
        Dim bGoImaVoCen() As GoImaVoCen
        Dim iBrGoImaVoCen As Integer, cImiPer As String, nStBr As Integer
        Dim iBrDok As Integer = lstPerCenCeni.BrojNaRedici

        GreskaProv.SetError(lstPerCenCeni, "")
        oForm.staPrv.Panels(0).Text = ""

        If iBrDok > 1 Then
            For i = 1 To iBrDok
                cSifra = lstPerCenCeni.Pole("art", i).Trim
                nCena = TxtVoDec(lstPerCenCeni.Pole("cena", i)) 'Cena
                ' A price with no article code stops the save and reports the row number in the
                ' error provider and the status bar.
                If cSifra = "" And nCena <> 0 Then
                    Me.ActiveControl = lstPerCenCeni
                    sPoraka = i & ": " & resTek.GetStrRob("p-art") & " ?!"
                    GreskaProv.SetError(lstPerCenCeni, sPoraka)
                    oForm.staPrv.Panels(0).Text = sPoraka
                    Return False
                End If
                ' Any row returned for the article stops the save, and the message lists each
                ' clash. For a blank code the lookup is skipped and the array keeps its value from
                ' earlier rows, which is Nothing or empty because any earlier hit has already
                ' returned.
                ProveriVoDrugPerCenovnik(cSifra, txtTipPerCen.Text.Trim, bGoImaVoCen)
                If Not bGoImaVoCen Is Nothing AndAlso UBound(bGoImaVoCen, 1) >= 0 Then
                    Me.ActiveControl = lstPerCenCeni
                    sPoraka = i & ": " & resTek.GetStrRob("p-art") & " ?!"
                    GreskaProv.SetError(lstPerCenCeni, sPoraka)
                    oForm.staPrv.Panels(0).Text = sPoraka
                    cImiPer = ""
                    For iBrGoImaVoCen = 0 To UBound(bGoImaVoCen)
                        cImiPer &= resTek.GetStrRob("m-skrart") & " " & bGoImaVoCen(iBrGoImaVoCen).Sifra_Art & " " & _
                            resTek.GetStrRob("m-skrpercen") & " " & bGoImaVoCen(iBrGoImaVoCen).Sifra_TipC & " " & _
                            resTek.GetStrRob("m-skrdatumod") & " " & bGoImaVoCen(iBrGoImaVoCen).Datum_Od & vbCrLf
                    Next
                    Msg.Por("m-goimavopercen", cImiPer)
                    Return False
                End If
            Next
        End If

        'Pravenje na StavkiFaktura
        ReDim Stavki(-1)
        ' Stavki gets iBrDok + 1 slots, nStBr counts the rows kept, and ReDim Preserve trims the
        ' array to that count; when no row qualifies nStBr stays -1 and the array is empty. With
        ' no grid rows at all, the object's items are not replaced.
        If iBrDok > 0 Then
            ReDim Stavki(iBrDok)
            nStBr = -1
            For i = 0 To iBrDok - 1
                cSifra = lstPerCenCeni.Pole("art", i + 1).Trim
                nCena = TxtVoDec(lstPerCenCeni.Pole("cena", i + 1)) 'Cena
                ' Here nPOsn holds the value of the novanabcena column, which is stored as
                ' NovaNabCena.
                nPOsn = TxtVoDec(lstPerCenCeni.Pole("novanabcena", i + 1)) 'Nova NabCena
                If cSifra <> "" And nCena > 0 Then
                    nStBr += 1
                    Stavki(nStBr).Sifra = cSifra
                    Stavki(nStBr).Iznos = nCena
                    Stavki(nStBr).NovaNabCena = nPOsn
                End If
            Next
            ReDim Preserve Stavki(nStBr)
            MojPerCenCeni.StavkiPerCenCeni = Stavki
        End If
        Return True
    End Function
    ''' <summary>
    ''' Calls sp_ArtEVoPerCenovnikZaOrgEd on the shared connection cn with the article, the type as
    ''' an integer and the header dates. Each result row is appended to the ByRef array, which is
    ''' kept only when the procedure's return value is 0. Exceptions are shown in a message box.
    ''' </summary>
    Private Function ProveriVoDrugPerCenovnik(ByVal Sifra_Art As String, ByVal Sifra_TipC As String, ByRef acGoImaVoCen() As GoImaVoCen) As Boolean
        Dim bPostoi As Boolean = False
        Dim iBrGoImaVoCen As Integer = -1
        Dim drGoImaVoCen As SqlDataReader
        If Sifra_Art <> "" Then
            Dim cmd As New SqlCommand
            Try
                With cmd
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .Parameters.Clear()
                    .CommandText = "sp_ArtEVoPerCenovnikZaOrgEd"
                    .Parameters.Add(New SqlParameter("@Sifra_Art", Sifra_Art))
                    ' The type code is sent as an integer, so it is converted with ObjVoInt.
                    .Parameters.Add(New SqlParameter("@Sifra_TipC", ObjVoInt(Sifra_TipC)))
                    .Parameters.Add(New SqlParameter("@DatumOd", ObjVoDate(txtDatumOd.Value)))
                    .Parameters.Add(New SqlParameter("@DatumDo", ObjVoDate(txtDatumDo.Value)))
                    .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                    .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                    drGoImaVoCen = .ExecuteReader()
                    Do While drGoImaVoCen.Read
                        iBrGoImaVoCen += 1
                        ' The array grows by one element per row, so its upper bound always equals
                        ' the last row index read.
                        ReDim Preserve acGoImaVoCen(iBrGoImaVoCen)
                        With acGoImaVoCen(iBrGoImaVoCen)
                            .Sifra_TipC = ObjVoStr(drGoImaVoCen("Sifra_TipC"))
                            .Sifra_Oe = ObjVoStr(drGoImaVoCen("Sifra_Oe"))
                            .Sifra_Art = ObjVoStr(drGoImaVoCen("Sifra_Art"))
                            .Datum_Od = ObjVoDate(drGoImaVoCen("Datum_Od"))
                            .Datum_Do = ObjVoDate(drGoImaVoCen("Datum_Do"))
                            .Cena = ObjVoDec(drGoImaVoCen("Cena"))
                        End With
                    Loop
                    drGoImaVoCen.Close()
                    ' Clash rows count only when the procedure returns 0; the return value is set
                    ' only after the reader is closed.
                    If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                        bPostoi = True
                    Else
                        bPostoi = False
                        acGoImaVoCen = Nothing
                    End If
                End With
            Catch exc As Exception
                bPostoi = False
                MessageBox.Show(exc.GetBaseException.ToString & " " & exc.Message)
                ' Closes the reader if the exception happened after it was opened.
                If Not drGoImaVoCen Is Nothing AndAlso Not drGoImaVoCen.IsClosed Then
                    drGoImaVoCen.Close()
                End If
            End Try
        End If
    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function
    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False
    End Function
    Protected Overrides Function MozePreviewNavig() As Boolean
        ' Preview navigation is refused while a grid editor has focus.
        If bGridAktiven Then Return False Else Return True
    End Function
    ''' <summary>
    ''' Each header Validated handler copies its field into the matching property of the data
    ''' object.
    ''' </summary>
    Private Sub txtSifOE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSifOE.Validated
        MojPerCenCeni.Sifra_OE = txtSifOE.Text
    End Sub
    Private Sub txtDatumDo_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatumDo.Validated
        MojPerCenCeni.Datum_Do = txtDatumDo.Value
    End Sub
    Private Sub txtDatumOd_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDatumOd.Validated
        MojPerCenCeni.Datum_Od = txtDatumOd.Value
    End Sub

    ''' <summary>
    ''' A type is accepted only when it loads and its TipCen is "1" or empty. Any other TipCen shows
    ''' a message and returns focus to the field; in that case, and when the load fails, Sifra_TipC
    ''' is left unchanged.
    ''' </summary>
    Private Sub txtTipPerCen_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTipPerCen.Validated
        Dim cLokTipPerCen As String = txtTipPerCen.Text.Trim
        If cLokTipPerCen = "" Then Exit Sub
        Dim LokTipPerCenObj As New BazaTipPerCenovnik
        Dim LokGreski As Greski
        If LokTipPerCenObj.Podigni(cLokTipPerCen, PodigniOpcii.PostoiNepostoi, LokGreski) Then
            If LokTipPerCenObj.TipCen <> "1" AndAlso LokTipPerCenObj.TipCen <> "" Then
                Msg.Por("PerCenovnikTip1")
                txtTipPerCen.Focus()
            Else
                MojPerCenCeni.Sifra_TipC = cLokTipPerCen
            End If
        End If
    End Sub

    Protected Overrides Sub PecatiTekObjekt()
        ' Prints the report for the current type and start date with the "P" option and the
        ' remaining filters blank.
        IzvMatic.PregPerCen("P", MojPerCenCeni.Sifra_TipC, MojPerCenCeni.Datum_Od.ToString, "", "", "", "", "")
    End Sub
    ''' <summary>
    ''' Seven entries for the left menu, the first of them empty.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()
        Dim sRob(6) As String
        sRob(0) = ""
        sRob(1) = "a-CenGrOrg"
        sRob(2) = "a-ceni_po_grorged"
        sRob(3) = "a-tippercen"
        sRob(4) = "a-sostart"
        sRob(5) = "a-tekzal"
        sRob(6) = "a-kartart"
        Return sRob
    End Function
    ''' <summary>
    ''' Runs when the article cell is left: it refreshes the current prices for the row being edited
    ''' (TekRed 0) and always returns True, so leaving the cell is never blocked.
    ''' </summary>
    Private Function txtSifraArt_Izlez() As Boolean
        PrikTekCena(txtSifArt.ImaPromena, False, 0, "")
        Return True
    End Function
    ''' <summary>
    ''' The same refresh, run when the article field reports a temporary value.
    ''' </summary>
    Private Sub txtSifraArt_ImamVrednost() Handles txtSifArt.ImamPrivrVrednost
        PrikTekCena(txtSifArt.ImaPromena, True, 0, "")
    End Sub
    ''' <summary>
    ''' Reads the current price, purchase price and POsn for one article from sp_DajTekCenaZaPerCen.
    ''' With TekRed 0 the values go to the editors and the current grid row. With a row number they
    ''' go to that row by index, and that row's margin is recalculated from its cena cell.
    ''' </summary>
    Private Sub PrikTekCena(ByVal ImaPromena As Boolean, ByVal OdUpDn As Boolean, _
                            ByVal TekRed As Integer, ByVal wSifArt As String)
        ' Skips the database call when a current price is already shown and the code has not
        ' changed; the Excel import passes True so it always runs.
        If TxtVoDec(txtTekCena.Text) = 0 OrElse ImaPromena Then
            Dim bTrans As Boolean
            Dim cmd As New SqlCommand
            Dim nCena, nNabCena, nPOsn, nMarza As Decimal
            bTrans = False
            Try
                With cmd
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_DajTekCenaZaPerCen"
                    .Connection = cn
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@sifra_tipc", txtTipPerCen.Text))
                    ' An explicit article code from the import takes priority over the editor
                    ' text.
                    If wSifArt = "" Then
                        .Parameters.Add(New SqlParameter("@sifra_art", txtSifArt.Text))
                    Else
                        .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
                    End If
                    ' The output parameters have scales 2, 4 and 2 and start at 0.
                    .Parameters.Add(New SqlParameter("@Cena", SqlDbType.Decimal))
                    .Parameters("@Cena").Direction = ParameterDirection.Output
                    .Parameters("@Cena").Scale = 2
                    .Parameters("@Cena").Value = 0
                    .Parameters.Add(New SqlParameter("@NabCena", SqlDbType.Decimal))
                    .Parameters("@NabCena").Direction = ParameterDirection.Output
                    .Parameters("@NabCena").Scale = 4
                    .Parameters("@NabCena").Value = 0
                    .Parameters.Add(New SqlParameter("@POsn", SqlDbType.Decimal))
                    .Parameters("@POsn").Direction = ParameterDirection.Output
                    .Parameters("@POsn").Scale = 2
                    .Parameters("@POsn").Value = 0

                    .ExecuteNonQuery()
                    nCena = ObjVoDec(cmd.Parameters("@cena").Value)
                    nNabCena = ObjVoDec(cmd.Parameters("@NabCena").Value)
                    nPOsn = ObjVoDec(cmd.Parameters("@POsn").Value)
                    If TekRed = 0 Then
                        txtTekCena.Text = nCena.ToString(bCenaFormat)
                        lstPerCenCeni.Stavi("tekcena", txtTekCena.Text)
                        txtTekNabCena.Text = nNabCena.ToString
                        lstPerCenCeni.Stavi("teknabcena", txtTekNabCena.Text)
                        txtPOsn.Text = nPOsn.ToString
                        lstPerCenCeni.Stavi("posn", txtPOsn.Text)
                    Else
                        lstPerCenCeni.Stavi("tekcena", TekRed, nCena.ToString)
                        lstPerCenCeni.Stavi("teknabcena", TekRed, nNabCena.ToString)
                        lstPerCenCeni.Stavi("posn", TekRed, nPOsn.ToString)
                        ' The margin is set only for a positive purchase price; for example, a
                        ' purchase price of 80 and a price of 100 give (100/80 - 1) * 100 = 25.
                        If nNabCena > 0 Then
                            nMarza = Presm_1_Marza(nNabCena, ObjVoDec(lstPerCenCeni.Pole("cena", TekRed)))
                            lstPerCenCeni.Stavi("marza", TekRed, nMarza.ToString)
                        End If
                    End If
                End With
            Catch exc As Exception
                MessageBox.Show(exc.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Applies the header margin to every row that has an article code and a positive purchase
    ''' price, rounding with the rule shown in lblZaokr. For example, 80 at 25% gives 100, or 80 *
    ''' 1.18 = 94.4 at 25% gives 118 when the POsn gross-up applies.
    ''' </summary>
    Private Sub btnPresSoMarza_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPresSoMarza.Click
        Dim nMarza As Decimal = TxtVoDec(txtMarza.Text)
        ' A zero margin leaves every price unchanged.
        If nMarza = 0 Then Exit Sub
        Dim nNabCena, nCena As Decimal
        Dim i, iBrDok As Integer
        Dim cLokSifArt As String

        iBrDok = lstPerCenCeni.BrojNaRedici
        For i = 1 To iBrDok
            cLokSifArt = lstPerCenCeni.Pole("art", i).Trim
            If cLokSifArt <> "" Then
                nNabCena = TxtVoDec(lstPerCenCeni.Pole("teknabcena", i).Trim)
                If bNabCKatArtBezDDV = "D" AndAlso lblDanCeni.Text <> "N" Then nNabCena = nNabCena * (1 + (TxtVoDec(lstPerCenCeni.Pole("posn", i)) / 100)) 'Ja zema vistinskata nabavna cena so zgolemuvanje so POsn
                If nNabCena > 0 Then
                    nCena = UnvZaokr.Zaokr(nNabCena * (1 + (nMarza / 100)), lblZaokr.Text)
                    lstPerCenCeni.Stavi("cena", i, nCena.ToString)
                End If
            End If
        Next
        ' Redraws the grid after the prices are written directly into its rows.
        lstPerCenCeni.OsveziOdLista()
    End Sub
    ''' <summary>
    ''' Runs when the margin cell is left: it sets the row's price from its purchase price and
    ''' margin through the same gross-up and rounding as the bulk button. A zero purchase price
    ''' gives 0 before rounding.
    ''' </summary>
    Private Function Marza_Izlez() As Boolean
        If txtSifArt.Text.Trim <> "" Then
            Dim nMarza As Decimal = TxtVoDec(txtMarzaArt.Text)
            Dim nNabCena As Decimal = TxtVoDec(txtTekNabCena.Text)
            If bNabCKatArtBezDDV = "D" AndAlso lblDanCeni.Text <> "N" Then nNabCena = nNabCena * (1 + (TxtVoDec(txtPOsn.Text) / 100)) 'Ja zema vistinskata nabavna cena so zgolemuvanje so POsn
            txtCena.Text = UnvZaokr.Zaokr((nNabCena * (1 + (nMarza / 100))), lblZaokr.Text).ToString
        End If
        Return True
    End Function
    ''' <summary>
    ''' The reverse of Marza_Izlez: it recalculates the margin from the entered price and is skipped
    ''' when the purchase price is zero, leaving the margin as it was.
    ''' </summary>
    Private Function Cena_Izlez() As Boolean
        If txtSifArt.Text.Trim <> "" Then
            Dim nCena As Decimal = TxtVoDec(txtCena.Text)
            Dim nNabCena As Decimal = TxtVoDec(txtTekNabCena.Text)
            If bNabCKatArtBezDDV = "D" AndAlso lblDanCeni.Text <> "N" Then nNabCena = nNabCena * (1 + (TxtVoDec(txtPOsn.Text) / 100)) 'Ja zema vistinskata nabavna cena so zgolemuvanje so POsn
            If nNabCena <> 0 Then
                txtMarzaArt.Text = Presm_1_Marza(nNabCena, nCena).ToString
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Returns the percent by which wNovaCena exceeds wNabCena, rounded to 2 decimals, for example
    ''' (118 / 94.4 - 1) * 100 = 25; a zero purchase price returns 0.
    ''' </summary>
    Private Function Presm_1_Marza(ByVal wNabCena As Decimal, ByVal wNovaCena As Decimal) As Decimal
        If wNabCena <> 0 Then Return Math.Round((((wNovaCena / wNabCena) - 1) * 100), 2)
        Return 0
    End Function
    ''' <summary>
    ''' Compares every pair of non-blank article cells. At the first equal pair it shows both row
    ''' numbers (the later row first), moves to the later row and returns False.
    ''' </summary>
    Private Function ProveriArtikli() As Boolean
        Dim iBrDok As Integer = lstPerCenCeni.BrojNaRedici
        Dim i, j As Integer
        Dim cTekOpis, cOpis As String
        Dim bVratiLista As Boolean = False
        If iBrDok > 1 Then
            For i = 1 To iBrDok - 1
                cTekOpis = lstPerCenCeni.Pole("art", i)
                If cTekOpis.Trim <> "" Then
                    For j = i + 1 To iBrDok
                        cOpis = lstPerCenCeni.Pole("art", j)
                        If cOpis.Trim <> "" Then
                            ' Codes are compared as stored, without trimming; only the blank test
                            ' trims.
                            If cTekOpis = cOpis Then
                                Msg.Por("isti-artikli", j.ToString & " i " & i.ToString)
                                bVratiLista = lstPerCenCeni.OdiNaRedicaKolona(j, "art")
                                Return False
                            End If
                        End If
                    Next
                End If
            Next
            Return True
        End If
        Return True
    End Function
    ''' <summary>
    ''' Asks for an article code through the search dialog and moves to the first grid row whose
    ''' cell equals it exactly, reporting the row number. If no row matches, it shows a message
    ''' instead.
    ''' </summary>
    Private Sub NajdiArtiklPoSifra()
        Dim i As Integer
        Dim cSifra, cSifraArt As String
        If Izbor.Opcii("prebaraj", "artikl", cSifra, "KatArt", 5) Then
            If cSifra.Trim = "" Then Exit Sub
            With lstPerCenCeni
                For i = 1 To lstPerCenCeni.BrojNaRedici
                    cSifraArt = .Pole("art", i)
                    If cSifraArt = cSifra Then
                        Msg.Por("red", i.ToString)
                        lstPerCenCeni.OdiNaRedicaKolona(i, "art")
                        Exit Sub
                    End If
                Next
                Msg.Por("artnedok")
            End With
        End If
    End Sub
    Private Sub cmdNajdiArt_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNajdiArt.Click
        ' The button is disabled during the search so it cannot be started again.
        cmdNajdiArt.Enabled = False
        NajdiArtiklPoSifra()
        cmdNajdiArt.Enabled = True
    End Sub
    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' F5 runs the same search as the button.
        If e.KeyCode = Keys.F5 Then 'Find
            NajdiArtiklPoSifra()
            e.Handled = True
        End If
    End Sub
    Private Sub cmdPrevzOdDrugPerCen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrevzOdDrugPerCen.Click
        cmdPrevzOdDrugPerCen.Enabled = False
        PrevzOdDrugPerCenovnik()
        cmdPrevzOdDrugPerCen.Enabled = True
    End Sub
    ''' <summary>
    ''' Fills an empty grid with the items of another stored price list chosen by type and start
    ''' date. It refuses when any row already has an article or the current object is still
    ''' Nedefiniran.
    ''' </summary>
    Private Sub PrevzOdDrugPerCenovnik()
        If DaliPolnaLista() Then
            Msg.Por("prevznovcenov")
            Exit Sub
        End If
        If MojPerCenCeni.SostObj = SostDataObj.Nedefiniran Then
            Msg.Por("prvozapnovdok")
            Exit Sub
        End If
        Dim i As Integer
        Dim iBrDok As Integer

        Dim LokGreski As Greski
        Dim cLokPodatoci As String()
        Dim cImeTipPerCen As String
        Dim dDatumOd As Date
        Dim nPr As Decimal
        Dim PerCenobj As BazaPerCenCeni

        cImeTipPerCen = ""
        dDatumOd = Date.Today
        If Not Izbor.OpciiDat("prevz-dok", "tippercen", cImeTipPerCen, "TipPerCenovnik", 4, _
                            "m-datod", dDatumOd, 8) Then
            Msg.Por("neizbra")
            Exit Sub
        End If
        PerCenobj = New BazaPerCenCeni
        PerCenobj.Sifra_TipC = cImeTipPerCen
        PerCenobj.Datum_Od = dDatumOd
        ' A failed load leaves the grid untouched and reports that the price list does not exist.
        If Not PerCenobj.Podigni(cImeTipPerCen, dDatumOd, PodigniOpcii.Postoecki, LokGreski) Then
            Msg.Por("cen-ne-postoi")
            Exit Sub
        End If
        With lstPerCenCeni
            .PocniCrtanje()
            .BrisiLista()
            i = 0
            iBrDok = UBound(PerCenobj.StavkiPerCenCeni)
            For i = 0 To iBrDok
                With PerCenobj.StavkiPerCenCeni(i)
                    If .CenaR <> 0 Then
                        ' Only the plain formula is used here, regardless of the flags; for
                        ' example, Iznos 120 and CenaR 100 give 20.
                        nPr = Math.Round(((.Iznos * 100 / .CenaR) - 100), 2)
                    Else
                        nPr = 0
                    End If
                    ' The new purchase price is left blank for copied rows.
                    cLokPodatoci = New String() {.Sifra, .Ime, nPr.ToString, _
                                                .Iznos.ToString(bCenaFormat), .StarIzn.ToString(bCenaFormat), _
                                                .CenaR.ToString, .POsn.ToString, ""}
                End With
                lstPerCenCeni.DodajRedica(cLokPodatoci)
            Next
            .DodajRedica()
            .ZavrsiCrtanje()
            .Pocni()
        End With
    End Sub
    ''' <summary>
    ''' Returns True as soon as any article cell is not an empty string.
    ''' </summary>
    Private Function DaliPolnaLista() As Boolean
        Dim i, iBrDok As Integer
        iBrDok = lstPerCenCeni.BrojNaRedici
        For i = 1 To iBrDok
            If lstPerCenCeni.Pole("art", i) <> String.Empty Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Builds one PecEtikNov for each row that has an article code, passing its price as Double and
    ''' the Golema.xml layout; the objects are not kept.
    ''' </summary>
    Private Sub cmdPecEtik_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPecEtik.Click
        Dim i As Integer
        Dim iBrDok As Integer = lstPerCenCeni.BrojNaRedici
        For i = 0 To iBrDok - 1
            Dim cArtSif As String = lstPerCenCeni.Pole("art", i + 1)
            Dim cArtCena As String = lstPerCenCeni.Pole("cena", i + 1)
            If cArtSif.Trim <> "" Then
                Dim etik As New PecEtikNov(Me, cArtSif, ObjVoDouble(cArtCena), PatekaXML & "Golema.xml")
            End If

        Next
    End Sub

    ''' <summary>
    ''' Import requires a defined object. Cancelling the file dialog changes nothing; otherwise the
    ''' sheet is read and the grid is replaced with its rows.
    ''' </summary>
    Private Sub cmdImpExcel_Click(sender As Object, e As System.EventArgs) Handles cmdImpExcel.Click
        If MojPerCenCeni.SostObj = SostDataObj.Nedefiniran Then
            Msg.Por("prvozapnovdok") : Exit Sub
        End If
        Dim dsTabela As DataSet
        With dirBrowser
            .RestoreDirectory = True
            .FileName = ""
            .Filter = "Excel files (*.xls;*.xlsx)|*.xls*;*.xlsx*"

            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                FormirajSporedbenaTabela("ImpArt", dsTabela)
                ReDim wImport(-1)
                ProtrcajZapameti(.FileName, dsTabela, wImport)
                ZapisiVoGrid(wImport)
            End If
        End With

    End Sub

    ''' <summary>
    ''' Replaces the grid rows with the imported code and price only, then runs PrikTekCena for each
    ''' row to fill the current price, purchase price, POsn and margin. An empty import leaves the
    ''' grid as it was.
    ''' </summary>
    Private Sub ZapisiVoGrid(wImport() As StructExcel)

        Dim iMaks As Integer = UBound(wImport)
        If iMaks < 0 Then Exit Sub
        Dim i As Integer
        Dim cLokPodatoci As String()
        With lstPerCenCeni
            .PocniCrtanje()
            .BrisiLista()
            For i = 0 To iMaks
                With lstPerCenCeni
                    cLokPodatoci = New String() {wImport(i).SifraArt.ToString, "", "", wImport(i).Cena.ToString(bCenaFormat), "", "", "", ""}
                    .DodajRedica(cLokPodatoci)
                End With
            Next
            .DodajRedica()
            .ZavrsiCrtanjeBezFokus()
            .PocniBezFokus()
            ' The lookups run after drawing because PrikTekCena writes into rows by index.
            For i = 1 To lstPerCenCeni.BrojNaRedici
                If lstPerCenCeni.Pole("art", i).Trim <> "" Then PrikTekCena(True, False, i, lstPerCenCeni.Pole("art", i).Trim)
            Next
            lstPerCenCeni.OsveziOdLista()
        End With
    End Sub
    ''' <summary>
    ''' Opens the workbook through Excel automation and reads column 1 (code) and column 2 (price)
    ''' of the first sheet, starting at row 2 and stopping after row 300. Valid rows go to acImp and
    ''' to wTabela. The thread culture is en-US during the read and is restored in Finally.
    ''' </summary>
    Private Function ProtrcajZapameti(ByVal wImeFile As String, ByVal dsTabela As DataSet, _
                                        ByRef acImp() As StructExcel) As Boolean
        Dim i, j As Integer
        Dim nIzrasen As Integer = -1
        Dim oCeli As Excel.Range
        Dim oBook As Excel.Workbook
        Dim oSheet As Excel.Worksheet
        Dim oExcel As New Excel.Application
        Dim net As System.Globalization.CultureInfo
        ' Capacity grows in steps of 1000 and is trimmed to the rows found at the end, becoming
        ' empty when none were found.
        Dim nMaksIzrasen As Integer = 1000
        ReDim acImp(nMaksIzrasen)
        Dim StartRow As Integer = 3
        wTabela = dsTabela.Tables(0)
        net = System.Threading.Thread.CurrentThread.CurrentCulture
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        Try
            Dim iRedovi, iKoloni As Integer
            Dim iKolUnitMera As Integer
            Dim GolemaTabakaNaziv As String
            Dim cRedUnitMera As String
            Dim BrKoloniUsvoeni As Integer
            Dim MaksNivoA As Integer
            Dim iSifraArt As String

            oBook = oExcel.Workbooks.Open(wImeFile)
            oSheet = oBook.Worksheets(1)
            iRedovi = oSheet.Rows.Count
            iKoloni = oSheet.Columns.Count
            iKolUnitMera = 2
            GolemaTabakaNaziv = ""
            cRedUnitMera = ""
            BrKoloniUsvoeni = 1
            MaksNivoA = 50
            Dim aBukvi(MaksNivoA) As StructExcel
            Dim lokRow As DataRow
            For i = 2 To iRedovi
                If i > 300 Then Exit For
                oCeli = oSheet.Cells(i, 1)
                iSifraArt = ObjVoStr(oCeli.Value).Trim
                ' A row counts only when its code starts with a digit. StartRow counts consecutive
                ' skipped rows: it starts at 3, so a third leading invalid row (sheet row 4) ends
                ' the read, and after a valid row the sixth invalid row in a row ends it.
                If iSifraArt = "" OrElse Not (Char.IsDigit(Convert.ToChar(iSifraArt.Substring(0, 1)))) Then
                    'Ova kako ne finaliziran zapis
                    StartRow += 1
                    If StartRow > 5 Then Exit For
                    Continue For
                Else
                    StartRow = 0
                End If
                nIzrasen += 1
                If nIzrasen > nMaksIzrasen Then
                    nMaksIzrasen += 1000
                    ReDim Preserve acImp(nMaksIzrasen)
                End If

                ' With iKolUnitMera at 2, only the code and price cells are read.
                For j = 1 To iKolUnitMera
                    oCeli = oSheet.Cells(i, j)
                    DodajPoleVoAc_Tip2(acImp(nIzrasen), j, oCeli.Value)
                Next
                lokRow = wTabela.NewRow
                With lokRow
                    .Item("sifra") = acImp(nIzrasen).SifraArt
                    .Item("cena") = acImp(nIzrasen).Cena
                End With
                wTabela.Rows.Add(lokRow)
                ' Lets the UI process messages between rows.
                Application.DoEvents()
            Next
            ReDim Preserve acImp(nIzrasen)
            ' Closes without saving, releases the workbook and application COM objects, and forces
            ' a collection so the Excel process can exit.
            oBook.Close(False)
            NAR(oBook)
            oExcel.Quit()
            NAR(oExcel)
            GC.Collect()
            GC.WaitForPendingFinalizers()
        Catch exc As Exception
            MessageBox.Show(exc.Message)
            ' On failure the result is emptied, and closing and quitting are each attempted in
            ' their own Try so one failure does not skip the rest.
            ReDim acImp(-1)
            Try
                If Not oBook Is Nothing Then oBook.Close(False)
            Catch
            End Try
            If Not oBook Is Nothing Then NAR(oBook)
            Try
                oExcel.Quit()
            Catch
            End Try
            NAR(oExcel)
        Finally
            System.Threading.Thread.CurrentThread.CurrentCulture = net
        End Try
    End Function
    ''' <summary>
    ''' Calls ReleaseComObject until the reference count reaches zero, ignoring any exception.
    ''' </summary>
    Private Sub NAR(ByVal o As Object)
        Try
            Do While (System.Runtime.InteropServices.Marshal.ReleaseComObject(o) > 0)
            Loop
        Catch
        Finally
            o = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Creates a new DataSet with a single table named wImeTabela and the string columns sifra and
    ''' cena, which ProtrcajZapameti fills.
    ''' </summary>
    Private Sub FormirajSporedbenaTabela(ByVal wImeTabela As String, ByRef dsTekTabela As DataSet)
        dsTekTabela = New DataSet()
        Dim dt As DataTable
        Dim Col As DataColumn
        dt = New DataTable(wImeTabela)
        dsTekTabela.Tables.Add(dt)
        Col = New DataColumn("sifra", GetType(System.String)) : dt.Columns.Add(Col)
        Col = New DataColumn("cena", GetType(System.String)) : dt.Columns.Add(Col)
    End Sub
    ''' <summary>
    ''' Column 1 sets the code and column 2 sets the price; any other column index is ignored. The
    ''' element is passed ByRef, so the values land in the caller's array.
    ''' </summary>
    Private Function DodajPoleVoAc_Tip2(ByRef wImpArt As StructExcel, ByVal wKoePole As Integer, ByVal wVredn As Object) As Boolean
        If wKoePole = 1 Then
            wImpArt.SifraArt = ObjVoStr(wVredn)
        ElseIf wKoePole = 2 Then
            wImpArt.Cena = ObjVoDec(wVredn)
        End If
    End Function
    ''' <summary>
    ''' One imported Excel row.
    ''' </summary>
    Public Structure StructExcel
        Dim SifraArt As String
        Dim Cena As Decimal
    End Structure

End Class
