' Edits the rows of a periodic price list. The header holds a start date and a price-list type,
' and each grid row holds an article, its current purchase and sale prices, a margin percent and
' the new purchase and sale prices. OdPocetok resets the bound BazaPerCenCeniRedov object, and its
' DodeliOdObj event fills the header and grid, computing each row's margin. Header fields write
' back on Validated, while grid rows go back into the object only when DrugoProveriAkc passes the
' duplicate and missing-article checks. Leaving the article column fetches current prices through
' the stored procedure sp_DajTekCenaZaPerCen, and leaving a margin or new price column recomputes
' the other side of the price/margin pair. Rows can also be filled from another existing price
' list or from the first three columns of an Excel sheet, after which current prices are fetched
' row by row.
Option Explicit On 

Public Class MaskPerCenCeniRedov
    Inherits MaskOpst

    Shared Pateka As String = ""

    ''' <summary>
    ''' Business object this form edits; it is assigned in the constructor, and its DodeliOdObj
    ''' event refills the whole screen from it.
    ''' </summary>
    Private WithEvents MojPerCenCeniRedov As BazaPerCenCeniRedov

    ''' <summary>
    ''' True while a grid editor box was entered last and False after a header field;
    ''' MozePreviewNavig reads it.
    ''' </summary>
    Private bGridAktiven As Boolean = False
    ''' <summary>
    ''' Shows validation errors; ProveriStavki attaches its message to the grid and clears it at the
    ''' start of each check, and txtTipPerCen is also given this provider.
    ''' </summary>
    Private GreskaProv As New ErrorProvider
    Private lblSifOE, lblImeOE, lblDatumOd, lblTipPerCen, lblImeTipPerCen, lblDanCeni, lblZaokr As New  _
        Label
    Private WithEvents txtDatumOd As New DatumTextBox(DatumTextBox.OgranicuvanjaDatum.Nema)
    ''' <summary>
    ''' Accepted by txtTipPerCen_Validated only when the loaded type's TipCen is "2".
    ''' </summary>
    Private WithEvents txtTipPerCen As New TugaSifra("TipPerCenovnik", 4, lblImeTipPerCen, GreskaProv)
    Private txtImeArt As New OpstTextBox
    ''' <summary>
    ''' Editor for the grid's art column, with txtImeArt passed to it as the companion box for the
    ''' name column; both its exit callback and its ImamPrivrVrednost event lead to PrikStariCeni.
    ''' </summary>
    Private WithEvents txtSifArt As New TugaSifra("KatArt", 6, txtImeArt, Nothing)

    Private grboxOsn As New GroupBox

#Region "Globalni Promenlivi"

    ''' <summary>
    ''' Working copy of the rows: filled from the business object in DodeliOdObj and rebuilt from
    ''' the grid in ProveriStavki before being handed back.
    ''' </summary>
    Private Stavki() As BazaPerCenCeniRedov.PromCeniOdDat

    Private sPoraka As String = ""
    ''' <summary>
    ''' Used together with bCenaFormatNC as ToString formats throughout; in this class both are only
    ''' passed to PostaviFormat in DrugoLoad.
    ''' </summary>
    Private bCenaFormat As String 'prodajnata cena
    Private bCenaFormatNC As String 'nabavnata cena


    Private OsnOrgEdC As Integer = TekParam.ZemiInt("tx_org_osn_prodc")
    Private CenaGrupaPredl As String = TekParam.ZemiStr("Cena_Grupa_Predl")
    ''' <summary>
    ''' Parameter switching every margin formula below; "D" selects the branch that raises the
    ''' purchase price by the row's POsn percent before comparing it with the sale price.
    ''' </summary>
    Private bNabCKatArtBezDDV As String = TekParam.ZemiStr("NabCKatArtBezDDV")
    ''' <summary>
    ''' Set to "M" in DrugoLoad when the country parameter is "BH"; otherwise it stays "0".
    ''' </summary>
    Private bZaokrKlk As String = "0"

#End Region

    Private WithEvents cmdPrevzOdDrugPerCen As New System.Windows.Forms.Button
    ''' <summary>
    ''' Read once at construction; only a trimmed, case-insensitive "D" adds the Excel import button
    ''' in DrugoLoad.
    ''' </summary>
    Private PerCenCeniImpExcel As String = TekParam.ZemiStr("PerCenCeniImpExcel")

    ''' <summary>
    ''' Passes the object to MaskOpst together with True and the action code, builds the designer
    ''' controls, then keeps the typed reference so its events are handled here.
    ''' </summary>
    Public Sub New(ByVal LokObj As BazaPerCenCeniRedov, ByVal AktMoznost As String)

        MyBase.New(LokObj, True, AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        MojPerCenCeniRedov = LokObj
    End Sub

    ''' <summary>
    ''' Builds the layout: a header group with the date, two value labels side by side and the type
    ''' field, then the article grid whose eight columns are filled by position wherever rows are
    ''' added.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        Dim fontTekstNum As New Font(TekProm.fontTekNum, 10)
        Dim fontTekst As New Font(TekProm.fontTek, 10)

        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-PerCenCeniRedov", 570, TekProm.fontTekNum, 9, 900)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovGroup(grboxOsn)
        DodPole("m-vazoddat", 8, lblDatumOd, txtDatumOd)
        DodLabelaDesno(1, 20, lblDanCeni, "", 60)
        DodLabelaDesno(2, 20, lblZaokr, "", 60)
        ' Moves the rounding label 30 pixels to the right of the DanCeni label, away from the spot
        ' DodLabelaDesno gave it.
        lblZaokr.Left = lblDanCeni.Left + lblDanCeni.Width + 30
        DodPoleOpis("m-tippercen", 4, lblTipPerCen, txtTipPerCen, lblImeTipPerCen, 20)
        ZavrsiGroup(624)




        NovBezGroup()


        lstPerCenCeniRedov = New NasLstEd("perceni", 12, 120, 480, 340, Nothing, True, fontTekstNum, _
            fontTekst)

        With lstPerCenCeniRedov
            .PocniCrtanje()
            ' Exit callbacks: leaving art fetches current prices, leaving marza or nabcenanova
            ' recomputes the new sale price, and leaving prodcenanova recomputes the margin.
            .DodajKolona("art", resTek.GetStrRob("p-art"), txtSifArt, 80, False, AddressOf txtSifraArt_Izlez)
            .DodajKolona("imeart", resTek.GetStrRob("Ime"), txtImeArt, 280, True, Nothing)
            .DodajKolona("nabcenastara", resTek.GetStrRob("m-nabcenasta"), txtNabCenaStara, 90, True, Nothing)
            .DodajKolona("prodcenastara", resTek.GetStrRob("m-prodcenasta"), txtProdCenaStara, 90, True, Nothing)
            .DodajKolona("marza", resTek.GetStrRob("m-procmarza"), txtProcMarza, 70, False, AddressOf PresmNovaCena)
            .DodajKolona("nabcenanova", resTek.GetStrRob("m-nabcenanova"), txtNabCenaNova, 90, False, AddressOf PresmNovaCena)
            .DodajKolona("prodcenanova", resTek.GetStrRob("m-prodcenanova"), txtProdCenaNova, 90, False, AddressOf txtProdCenaNova_Izlez)
            ' Zero-width column holding the row's POsn percent, which the margin formulas read
            ' through txtPOsn.
            .DodajKolona("posn", "", txtPOsn, 0, True, Nothing)
            .DodajRedica()
            .ZavrsiCrtanje()
            ' OdiVoNovRed runs whenever the cursor moves to another row.
            .PostaviCallBackRutini(AddressOf OdiVoNovRed)
            .MozeBrisenjeRed = True
            DodajHandleri()
            .Pocni()

        End With

        Controls.AddRange(New Control() {lstPerCenCeniRedov, txtSifArt, txtImeArt, txtNabCenaStara, txtProdCenaStara, txtProcMarza, txtNabCenaNova, txtProdCenaNova, txtPOsn})

        txtTipPerCen.DelOdKluc = True
        txtDatumOd.DelOdKluc = True

    End Sub

    ''' <summary>
    ''' Header fields clear bGridAktiven on Enter and every grid editor sets it, so the flag
    ''' reflects which part of the screen was entered last.
    ''' </summary>
    Private Sub DodajHandleri()
        AddHandler txtDatumOd.Enter, AddressOf Pole_Enter
        AddHandler txtTipPerCen.Enter, AddressOf Pole_Enter
        AddHandler txtSifArt.Enter, AddressOf Pole_Enter1
        AddHandler txtNabCenaStara.Enter, AddressOf Pole_Enter1
        AddHandler txtProdCenaStara.Enter, AddressOf Pole_Enter1
        AddHandler txtProcMarza.Enter, AddressOf Pole_Enter1
        AddHandler txtNabCenaNova.Enter, AddressOf Pole_Enter1
        AddHandler txtProdCenaNova.Enter, AddressOf Pole_Enter1

    End Sub

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As EventArgs)
        bGridAktiven = True
    End Sub


    ''' <summary>
    ''' Calls ForsCepnat on the business object and then returns True, so the move to the new row is
    ''' always allowed.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Integer) As Boolean
        MojPerCenCeniRedov.ForsCepnat()
        Return True
    End Function

    Protected Overrides Sub DrugoLoad()

        'ova go dodav bidejki mi se slucuva da ne go pusta kursorot
        'vo prvoTextBox kaj master de ne e sostoj ins
        Me.ActiveControl = txtDatumOd

        ' The old-price boxes receive bCenaFormat and bCenaFormatNC; the purchase-price boxes
        ' differ from the others only in the second argument, 4 instead of 2.
        txtProdCenaStara.PostaviFormat(2, 2, 100000000, bCenaFormat)
        txtProdCenaNova.PostaviFormat(2, 2, 100000000)
        txtNabCenaStara.PostaviFormat(2, 4, 100000000, bCenaFormatNC)
        txtNabCenaNova.PostaviFormat(2, 4, 100000000)
        txtProcMarza.PostaviFormat(2, 2, 100000000)

        If TekParam.Drzava = "BH" Then bZaokrKlk = "M"

        ' The copy-from-another-price-list button is created at run time at a fixed position and
        ' kept out of the tab order.
        With Me.cmdPrevzOdDrugPerCen
            .Location = New System.Drawing.Point(650, 50)
            .Size = New System.Drawing.Size(120, 35)
            .Text = resTek.GetStrRob("prevz-od-cen")
            .TabStop = False
            .BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
            .FlatStyle = Windows.Forms.FlatStyle.Popup
            .TextAlign = Drawing.ContentAlignment.MiddleCenter
        End With
        Me.Controls.Add(Me.cmdPrevzOdDrugPerCen)

        ' The import button is aligned to the grid's right edge, 6 pixels below it, so it follows
        ' the grid size set in NacrtajEkran.
        If PerCenCeniImpExcel.Trim.ToUpper = "D" Then
            With cmdImpExcel
                .Location = New System.Drawing.Point(lstPerCenCeniRedov.Right - 120, lstPerCenCeniRedov.Top + lstPerCenCeniRedov.Height + 6)
                .Size = New System.Drawing.Size(120, 33)
                .Text = resTek.GetStrRob("import-excel")
                .TabStop = False
                .BackColor = System.Drawing.Color.FromArgb(CType(189, Byte), CType(189, Byte), CType(214, Byte))
                .FlatStyle = Windows.Forms.FlatStyle.Popup
                .TextAlign = Drawing.ContentAlignment.MiddleCenter
            End With
            Me.Controls.Add(Me.cmdImpExcel)

        End If

    End Sub


    ''' <summary>
    ''' Resets the object and repaints from it directly instead of waiting for its event, then moves
    ''' focus to the date when the type field is visible and enabled.
    ''' </summary>
    Protected Overrides Sub OdPocetok()
        MojPerCenCeniRedov.Odnovo()

        MojPerCenCeniRedov_DodeliOdObj()
        If Me.txtTipPerCen.Visible And Me.txtTipPerCen.Enabled Then _
           Me.ActiveControl = Me.txtDatumOd
    End Sub

    ''' <summary>
    ''' Copies the header values to the controls, then rebuilds the grid from a copy of the object's
    ''' rows plus one empty row for new input.
    ''' </summary>
    Private Sub MojPerCenCeniRedov_DodeliOdObj() Handles MojPerCenCeniRedov.DodeliOdObj
        txtTipPerCen.Text = MojPerCenCeniRedov.Sifra_TipC
        txtDatumOd.Value = MojPerCenCeniRedov.Datum_Od
        lblDanCeni.Text = MojPerCenCeniRedov.DanCeni
        lblZaokr.Text = MojPerCenCeniRedov.Zaokr_ZC

        Dim UB As Integer
        With MojPerCenCeniRedov
            ' An empty row array gives UB = -1, so Stavki becomes empty, nothing is copied and the
            ' grid ends with only the blank row.
            UB = UBound(.StavkiPerCenCeniRedov)
            ReDim Stavki(UB)
            Array.Copy(.StavkiPerCenCeniRedov, Stavki, UB + 1)
        End With

        lstPerCenCeniRedov.PocniCrtanje()
        lstPerCenCeniRedov.BrisiLista()
        Dim I As Integer
        Dim wStrs() As String
        Dim cenMarza As String
        Dim vMarza As Decimal

        For I = 0 To UB
            cenMarza = ""
            ' The margin stays blank when the purchase price is zero, which avoids a division by
            ' zero. With the "D" parameter and DanCeni other than "N", the purchase price is first
            ' raised by POsn: Cena 120, NabCena 80 and POsn 18 give 80 × 1.18 = 94.4 and (120 /
            ' 94.4 − 1) × 100 ≈ 27.12; otherwise the margin is (120 / 80 − 1) × 100 = 50.
            If Stavki(I).NabCena <> 0 Then
                If bNabCKatArtBezDDV = "D" And MojPerCenCeniRedov.DanCeni <> "N" Then
                    vMarza = ((Stavki(I).Cena / (Stavki(I).NabCena * (1 + (Stavki(I).POsn / 100)))) - 1) _
                        * 100
                    cenMarza = vMarza.ToString(bCenaFormat)
                Else
                    vMarza = ((Stavki(I).Cena / Stavki(I).NabCena) - 1) * 100
                    cenMarza = vMarza.ToString(bCenaFormat)
                End If


            End If
            ' The order must match the column order in NacrtajEkran: art, imeart, old purchase,
            ' old sale, margin, new purchase, new sale, posn.
            wStrs = New String() {Stavki(I).Sifra_Art, Stavki(I).ImeArt, Stavki(I).StNabCena.ToString(bCenaFormatNC), Stavki(I).StCena.ToString(bCenaFormat), cenMarza, Stavki(I).NabCena.ToString(bCenaFormatNC), Stavki(I).Cena.ToString(bCenaFormat), Stavki(I).POsn.ToString()}





            lstPerCenCeniRedov.DodajRedica(wStrs)
        Next
        ' Trailing empty row where a new article can be entered.
        lstPerCenCeniRedov.DodajRedica()
        lstPerCenCeniRedov.ZavrsiCrtanjeBezFokus()
        lstPerCenCeniRedov.PocniBezFokus()

        ' A loaded price list whose Resen flag is "D" shows a message and cancels the current
        ' action through Ponisti_Akc.
        If MojPerCenCeniRedov.Resen = "D" Then
            Msg.Por("cenovnikreal")
            Me.Ponisti_Akc(True)
        End If
    End Sub

    ''' <summary>
    ''' Duplicate articles are checked first; ProveriStavki, which also writes the rows back to the
    ''' object, runs only if that check passes.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        If ProveriArtikli() = True Then
            Return ProveriStavki()
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Grid rows are numbered from 1. A row with no article but a non-zero new sale price is an
    ''' error: its row number is shown next to the grid and in the status bar, and nothing is
    ''' written back.
    ''' </summary>
    Private Function ProveriStavki() As Boolean
        Dim sifraArt As String
        Dim nb As Integer = lstPerCenCeniRedov.BrojNaRedici
        Dim PCena As Decimal
        GreskaProv.SetError(lstPerCenCeniRedov, "")
        modPrv.oForm.staPrv.Panels(0).Text = ""
        Dim wI As Integer
        ' The missing-article loop runs only when the grid has at least two rows.
        If nb > 1 Then
            For wI = 1 To nb
                sifraArt = lstPerCenCeniRedov.Pole("art", wI).Trim
                PCena = Konv.TxtVoDec(lstPerCenCeniRedov.Pole("prodcenanova", wI))
                If sifraArt = "" And PCena <> 0 Then
                    Me.ActiveControl = lstPerCenCeniRedov
                    sPoraka = Convert.ToString(wI) & ": " & resTek.GetStrRob("p-art") & " ?!"
                    GreskaProv.SetError(lstPerCenCeniRedov, sPoraka)
                    modPrv.oForm.staPrv.Panels(0).Text = sPoraka
                    Return False
                End If
            Next wI
        End If
        ' Rows with an article are packed to the front, so blank rows drop out: rows A, blank, B
        ' give Stavki(0) = A and Stavki(1) = B, and ReDim Preserve trims the array to two entries.
        ' Only the code and the four prices are copied. A grid of only blank rows hands an empty
        ' array to the object, while nb = 0 leaves the object's rows unchanged.
        ReDim Stavki(-1)
        If nb > 0 Then
            ReDim Stavki(nb)
            Dim pom As Integer = -1

            For I As Integer = 0 To nb - 1
                If lstPerCenCeniRedov.Pole("art", I + 1).Trim <> "" Then
                    pom = pom + 1
                    Stavki(pom).Sifra_Art = lstPerCenCeniRedov.Pole("art", I + 1).Trim
                    Stavki(pom).StNabCena = Konv.TxtVoDec(lstPerCenCeniRedov.Pole("nabcenastara", I + 1))
                    Stavki(pom).StCena = Konv.TxtVoDec(lstPerCenCeniRedov.Pole("prodcenastara", I + 1))
                    Stavki(pom).NabCena = Konv.TxtVoDec(lstPerCenCeniRedov.Pole("nabcenanova", I + 1))
                    Stavki(pom).Cena = Konv.TxtVoDec(lstPerCenCeniRedov.Pole("prodcenanova", I + 1))
                End If
            Next I
            ReDim Preserve Stavki(pom)
            MojPerCenCeniRedov.StavkiPerCenCeniRedov = Stavki
        End If
        Return True
    End Function

    Protected Overrides Function MozeKopceNavig() As Boolean
        Return False
    End Function

    Protected Overrides Function MozeKopcePregled() As Boolean
        Return False

    End Function

    ''' <summary>
    ''' Preview navigation is refused while a grid editor was entered last, and allowed again once a
    ''' header field is entered.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean

        If bGridAktiven Then Return False
        Return True
    End Function

    Private Sub txtDatumOd_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtDatumOd.Validated


        ' Pushes the date into the object as soon as the field validates, not only when saving.
        MojPerCenCeniRedov.Datum_Od = txtDatumOd.Value

        Return
    End Sub

#Region "Delovi za TipPerCen i PerCen"


    ''' <summary>
    ''' Blank input, or a type that Podigni cannot load, leaves Sifra_TipC unchanged. A type whose
    ''' TipCen is not "2" shows a message and returns focus to the field; only a type "2" is stored
    ''' in the object.
    ''' </summary>
    Private Sub txtTipPerCen_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtTipPerCen.Validated
        Dim wTipPerCen As String = txtTipPerCen.Text.Trim

        Dim wGreska As Greski
        If wTipPerCen = "" Then Exit Sub
        Dim MTipPerCen As New BazaTipPerCenovnik

        If Not MTipPerCen.Podigni(wTipPerCen, PodigniOpcii.PostoiNepostoi, wGreska) Then Exit Sub
        If MTipPerCen.TipCen <> "2" Then
            Msg.Por("PerCenovnikTip2")

            txtTipPerCen.Focus()
        Else
            MojPerCenCeniRedov.Sifra_TipC = wTipPerCen
        End If

        Return
    End Sub
#End Region

    Protected Overrides Sub PecatiTekObjekt()

    End Sub
    ''' <summary>
    ''' Entries for the left-hand menu; the first one is empty.
    ''' </summary>
    Protected Overrides Function DefMeniLevo() As String()

        Return New String() { _
            "", _
            "a-CenGrOrg", _
            "a-ceni_po_grorged", _
            "a-tippercen", _
            "a-sostart", _
            "a-tekzal", _
            "a-kartart"}


    End Function

    ''' <summary>
    ''' Both this exit callback and the ImamPrivrVrednost handler pass the editor's ImaPromena flag
    ''' and work on the current row (TekRed 0); they differ only in OdUpDn.
    ''' </summary>
    Private Function txtSifraArt_Izlez() As Boolean
        PrikStariCeni(txtSifArt.ImaPromena, False, 0, "")
        Return True
    End Function

    Private Sub txtSifraArt_ImamVrednost() Handles txtSifArt.ImamPrivrVrednost
        PrikStariCeni(txtSifArt.ImaPromena, True, 0, "")
    End Sub

    ''' <summary>
    ''' Gets the article's current sale price, purchase price, POsn percent and DanCena flag for the
    ''' selected type. With TekRed 0 it fills the editor boxes and the current grid row, and it
    ''' computes the margin from the old prices. With TekRed above 0 it writes that row directly and
    ''' derives the margin from the row's new prices. A non-blank wSifArt replaces the editor's
    ''' code.
    ''' </summary>
    Private Sub PrikStariCeni(ByVal ImaPromena As Boolean, ByVal OdUpDn As Boolean, ByVal TekRed As Integer, ByVal wSifArt As String)
        Dim wNCena As Decimal
        Dim KolClel As Decimal
        Dim cKomanda As New System.Data.SqlClient.SqlCommand
        Dim wDanCena As String
        Dim Vr As Boolean = False
        Dim wProcPOsn, StNCena, StCena, Marza As Decimal

        ' The guard reads the editor's old-price boxes: the query runs only when one of them is
        ' zero or ImaPromena is set, and even then only if at least one of the two boxes is blank.
        If Konv.TxtVoDec(txtNabCenaStara.Text) = Decimal.Zero OrElse _
            Konv.TxtVoDec(txtProdCenaStara.Text) = Decimal.Zero OrElse _
            ImaPromena Then
            If txtNabCenaStara.Text.Trim <> "" And txtProdCenaStara.Text.Trim <> "" Then
                Exit Sub
            End If
            Try
                With cKomanda
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_DajTekCenaZaPerCen"
                    .Connection = cn
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@sifra_tipc", txtTipPerCen.Text))

                    If wSifArt.Trim = "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@sifra_art", txtSifArt.Text))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@sifra_art", wSifArt))
                    End If
                    ' Output parameters: sale price with scale 2, purchase price with scale 6,
                    ' percent with scale 2, and a one-character flag.
                    .Parameters.Add(New SqlClient.SqlParameter("@Cena", SqlDbType.Decimal))
                    .Parameters("@Cena").Direction = ParameterDirection.Output
                    .Parameters("@Cena").Scale = 2
                    .Parameters("@Cena").Value = 0
                    .Parameters.Add(New SqlClient.SqlParameter("@NabCena", SqlDbType.Decimal))
                    .Parameters("@NabCena").Direction = ParameterDirection.Output
                    .Parameters("@NabCena").Scale = 6
                    .Parameters("@NabCena").Value = 0
                    .Parameters.Add(New SqlClient.SqlParameter("@POsn", SqlDbType.Decimal))
                    .Parameters("@POsn").Direction = ParameterDirection.Output
                    .Parameters("@POsn").Scale = 2
                    .Parameters("@POsn").Value = 0
                    .Parameters.Add(New SqlClient.SqlParameter("@DanCena", SqlDbType.Char, 1))
                    .Parameters("@DanCena").Direction = ParameterDirection.Output
                    .ExecuteNonQuery()

                    KolClel = Konv.ObjVoDec(cKomanda.Parameters("@cena").Value)
                    wNCena = Konv.ObjVoDec(cKomanda.Parameters("@NabCena").Value)
                    wProcPOsn = Konv.ObjVoDec(cKomanda.Parameters("@POsn").Value)
                    wDanCena = Konv.ObjVoStr(cKomanda.Parameters("@DanCena").Value)

                    If TekRed = 0 Then
                        txtProdCenaStara.Text = KolClel.ToString(bCenaFormat)
                        lstPerCenCeniRedov.Stavi("prodcenastara", txtProdCenaStara.Text)
                        txtNabCenaStara.Text = wNCena.ToString()
                        lstPerCenCeniRedov.Stavi("nabcenastara", txtNabCenaStara.Text)
                        txtPOsn.Text = wProcPOsn.ToString
                        lstPerCenCeniRedov.Stavi("posn", txtPOsn.Text)

                        ' No margin is shown when the purchase price is zero. With parameter "D",
                        ' a DanCena of "N" compares the prices directly and any other flag raises
                        ' the purchase price by POsn. Without "D" the roles swap, so DanCena "N"
                        ' lowers the purchase price: sale 118, purchase 100 and POsn 18 give 100 /
                        ' 1.18 ≈ 84.75 and (118 / 84.75 − 1) × 100 ≈ 39.24.
                        If wNCena <> 0 Then

                            If bNabCKatArtBezDDV = "D" Then

                                If wDanCena = "N" Then
                                    txtProcMarza.Text = (((KolClel / wNCena) - 1) * 100).ToString(bCenaFormat)

                                Else
                                    txtProcMarza.Text = (((KolClel / (wNCena * (1 + (wProcPOsn / 100)))) - 1) _
                                        * 100).ToString(bCenaFormat)
                                End If

                            Else

                                If wDanCena = "N" Then
                                    txtProcMarza.Text = (((KolClel / (wNCena / (1 + (wProcPOsn / 100)))) - _
                                        1) * 100).ToString(bCenaFormat)

                                Else
                                    txtProcMarza.Text = (((KolClel / wNCena) - 1) * 100).ToString(bCenaFormat)
                                End If

                            End If

                        End If
                    Else

                        ' Row mode, used by the Excel import: old values go straight into row
                        ' TekRed without the price formats, and the margin is refreshed only when
                        ' the row already has a new purchase price above zero.
                        lstPerCenCeniRedov.Stavi("prodcenastara", TekRed, KolClel.ToString())
                        lstPerCenCeniRedov.Stavi("nabcenastara", TekRed, wNCena.ToString())
                        lstPerCenCeniRedov.Stavi("posn", TekRed, wProcPOsn.ToString())

                        StNCena = Konv.ObjVoDec(lstPerCenCeniRedov.Pole("nabcenanova", TekRed))
                        If StNCena > Decimal.Zero Then
                            StCena = Konv.ObjVoDec(lstPerCenCeniRedov.Pole("prodcenanova", TekRed))

                            Marza = Presm_1_Marza(StNCena, StCena)

                            lstPerCenCeniRedov.Stavi("marza", TekRed, Marza.ToString())

                        End If
                    End If
                End With
            Catch ex As Exception
                ' Any database or conversion error is shown in a message box, and the controls
                ' keep whatever was filled before the failing step.
                MessageBox.Show(ex.Message)
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Plain ratio without POsn, rounded to 2 decimals: purchase 80 and sale 100 give 25.00; a zero
    ''' purchase price gives 0.
    ''' </summary>
    Private Function Presm_1_Marza(ByVal wNabCena As Decimal, ByVal wNovaCena As Decimal) As Decimal
        If wNabCena <> Decimal.Zero Then
            Return Math.Round(((wNovaCena / wNabCena) - 1) * 100, 2)
        End If
        Return Decimal.Zero
    End Function


    ''' <summary>
    ''' Runs on leaving marza or nabcenanova. The new sale price is purchase × (1 + margin / 100),
    ''' rounded by UnvZaokr with the mode shown in lblZaokr. Purchase 100 and margin 25 give 125
    ''' before rounding, or 147.5 when the "D" parameter first raises the purchase price by POsn 18.
    ''' If either input is zero, the sale price is kept.
    ''' </summary>
    Private Function PresmNovaCena() As Boolean
        Dim ProcMarza As Decimal = Konv.ObjVoDec(txtProcMarza.Text)
        Dim NabCena As Decimal = Konv.ObjVoDec(txtNabCenaNova.Text)

        If bNabCKatArtBezDDV = "D" AndAlso lblDanCeni.Text <> "N" Then _
            NabCena = NabCena * (1 + (Konv.TxtVoDec(txtPOsn.Text) / 100))
        If ProcMarza <> Decimal.Zero AndAlso NabCena <> Decimal.Zero Then
            txtProdCenaNova.Text = UnvZaokr.Zaokr(NabCena * (1 + (ProcMarza / 100)), lblZaokr.Text _
                ).ToString(bCenaFormat)
        End If
        Return True
    End Function
    ''' <summary>
    ''' Reverse of PresmNovaCena on leaving prodcenanova: the margin is recomputed from the entered
    ''' sale price and the same, possibly raised, purchase price, and it is written only when it
    ''' differs. Purchase 100 and sale 130 give 30. A zero purchase price leaves the margin as it
    ''' is.
    ''' </summary>
    Private Function txtProdCenaNova_Izlez() As Boolean

        Dim ProcMarza, NabCena As Decimal
        Dim PresmMarza As Decimal = Decimal.Zero
        ProcMarza = Konv.ObjVoDec(txtProcMarza.Text)
        NabCena = Konv.ObjVoDec(txtNabCenaNova.Text)
        If bNabCKatArtBezDDV = "D" AndAlso lblDanCeni.Text <> "N" Then _
            NabCena = NabCena * (1 + (Konv.TxtVoDec(txtPOsn.Text) / 100))

        If NabCena <> Decimal.Zero Then
            PresmMarza = ((Konv.ObjVoDec(txtProdCenaNova.Text) / NabCena) - 1) * 100
            If PresmMarza <> ProcMarza Then txtProcMarza.Text = PresmMarza.ToString( _
                bCenaFormat)
        End If
        Return True
    End Function


    ''' <summary>
    ''' Compares every pair of non-blank article codes, rows i &lt; j, as entered without trimming.
    ''' On the first match it names both rows, moves the cursor to the later row's art cell and
    ''' fails; with one row or fewer there is nothing to compare.
    ''' </summary>
    Private Function ProveriArtikli() As Boolean
        Dim UB As Integer = lstPerCenCeniRedov.BrojNaRedici
        Dim wI, I As Integer
        Dim wArt1, wArt2 As String
        Dim wVoRedica As Boolean = False

        If UB > 1 Then
            For wI = 1 To UB - 1
                wArt1 = lstPerCenCeniRedov.Pole("art", wI)
                If wArt1.Trim <> "" Then
                    For I = wI + 1 To UB
                        wArt2 = lstPerCenCeniRedov.Pole("art", I)
                        If wArt2.Trim <> "" Then
                            If wArt1 = wArt2 Then
                                Msg.Por("isti-artikli", CStr(I) & " i " & CStr(wI))
                                wVoRedica = lstPerCenCeniRedov.OdiNaRedicaKolona(I, "art")
                                Return False
                            End If
                        End If
                    Next I
                End If
            Next
            Return True
        Else
            Return True
        End If
    End Function


    Private Sub cmdPrevzOdDrugPerCen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _
        cmdPrevzOdDrugPerCen.Click
        ' Disabled while the copy runs, so a second click cannot start another copy.
        cmdPrevzOdDrugPerCen.Enabled = False
        PrevzOdDrugPerCenovnik()
        cmdPrevzOdDrugPerCen.Enabled = True
        Return
    End Sub

    ''' <summary>
    ''' Copying goes only into an empty grid and only when SostObj is not Nedefiniran. The user
    ''' picks a type and start date. If that price list does not exist, the grid is untouched;
    ''' otherwise the grid is cleared and refilled with the other list's rows plus a blank row.
    ''' </summary>
    Private Sub PrevzOdDrugPerCenovnik()
        If DaliPolnaLista() Then
            Msg.Por("prevznovcenov")
            Exit Sub
        End If
        If MojPerCenCeniRedov.SostObj = SostDataObj.Nedefiniran Then
            Msg.Por("prvozapnovdok")
            Exit Sub
        End If

        Dim wTipC As String = ""
        Dim wDatum As Date = Date.Today
        If Not Izbor.OpciiDat("prevz-dok", "tippercen", wTipC, "TipPerCenovnik", _
            4, "m-datod", wDatum, 8) Then
            Msg.Por("neizbra")
            Exit Sub
        End If
        Dim MojaPerCen As New BazaPerCenCeniRedov
        MojaPerCen.Sifra_TipC = wTipC
        MojaPerCen.Datum_Od = wDatum
        Dim wGreska As Greski
        If Not MojaPerCen.Podigni(wTipC, wDatum, PodigniOpcii.Postoecki, wGreska) Then

            Msg.Por("cen-ne-postoi")
            Exit Sub
        End If

        lstPerCenCeniRedov.PocniCrtanje()
        lstPerCenCeniRedov.BrisiLista()
        Dim I As Integer = 0
        Dim wStrs() As String
        With MojaPerCen
            For I = 0 To UBound(.StavkiPerCenCeniRedov)
                With .StavkiPerCenCeniRedov(I)
                    ' Values are placed into the eight grid columns by position.
                    wStrs = New String() {.Sifra_Art, .ImeArt, .Cena.ToString(bCenaFormat), _
                        .StCena.ToString(bCenaFormat), .NabCena.ToString(bCenaFormat), .StNabCena.ToString(), .Rabat.ToString(), .POsn.ToString()}
                End With
                lstPerCenCeniRedov.DodajRedica(wStrs)
            Next I
        End With
        lstPerCenCeniRedov.DodajRedica()
        lstPerCenCeniRedov.ZavrsiCrtanje()
        lstPerCenCeniRedov.Pocni()


    End Sub

    ''' <summary>
    ''' Returns True as soon as any row's art cell is not an empty string; the value is not trimmed,
    ''' so whitespace counts as filled.
    ''' </summary>
    Private Function DaliPolnaLista() As Boolean
        Dim nb As Integer = lstPerCenCeniRedov.BrojNaRedici
        Dim I As Integer
        For I = 1 To nb
            If lstPerCenCeniRedov.Pole("art", I) <> String.Empty Then
                Return True
            End If
        Next I
        Return False
    End Function

    ''' <summary>
    ''' Like the copy, the import requires SostObj to be other than Nedefiniran. A chosen file is
    ''' read into wImport and written to the grid; cancelling the dialog changes nothing.
    ''' </summary>
    Private Sub cmdImpExcel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdImpExcel.Click

        If MojPerCenCeniRedov.SostObj = SostDataObj.Nedefiniran Then
            Msg.Por("prvozapnovdok")
            Exit Sub
        End If

        Dim tl As DataSet

        With dirBrowser
            .RestoreDirectory = True
            .FileName = ""
            .Filter = "Excel files (*.xls;*.xlsx)|*.xls*;*.xlsx*"
            If .ShowDialog = DialogResult.OK Then

                ' tl receives a new DataSet through the ByRef parameter, and ProtrcajZapameti adds
                ' each imported row to its first table.
                FormirajSporedbenaTabela("ImpArt", tl)

                ReDim wImport(-1)
                ProtrcajZapameti(.FileName, tl, wImport)
                ZapisiVoGrid(wImport)
            End If
        End With

    End Sub

    ''' <summary>
    ''' An empty import leaves the grid as it was. Otherwise the grid is replaced with the code, new
    ''' purchase price and new sale price of each row. Each row that has a code then gets its old
    ''' prices and margin from PrikStariCeni in row mode, and the grid is refreshed from its list.
    ''' </summary>
    Private Sub ZapisiVoGrid(ByVal wImport() As StructExcel)
        Dim I, UB As Integer

        UB = UBound(wImport)

        If UB < 0 Then Exit Sub
        lstPerCenCeniRedov.PocniCrtanje()
        lstPerCenCeniRedov.BrisiLista()

        For I = 0 To UB
            With lstPerCenCeniRedov
                Dim wStrs() As String = {wImport(I).SifraArt.ToString(), "", "", "", "", wImport(I).NabCena.ToString(bCenaFormatNC), wImport(I).ProdCena.ToString(bCenaFormat), ""}
                lstPerCenCeniRedov.DodajRedica(wStrs)
            End With
        Next I
        lstPerCenCeniRedov.DodajRedica()
        lstPerCenCeniRedov.ZavrsiCrtanjeBezFokus()
        lstPerCenCeniRedov.PocniBezFokus()


        For I = 1 To lstPerCenCeniRedov.BrojNaRedici
            If lstPerCenCeniRedov.Pole("art", I).Trim <> "" Then
                PrikStariCeni(True, False, I, lstPerCenCeniRedov.Pole("art", I).Trim)
            End If
        Next I

        lstPerCenCeniRedov.OsveziOdLista()

    End Sub


    Private dirBrowser As New OpenFileDialog

    ''' <summary>
    ''' One imported sheet row: column A is the code, B the purchase price and C the sale price.
    ''' </summary>
    Structure StructExcel
        Dim SifraArt As String
        Dim NabCena As Decimal
        Dim ProdCena As Decimal
    End Structure

    Private wImport() As StructExcel
    Private wArtikli() As StructExcel
    Private wTabela As New DataTable

    ''' <summary>
    ''' Reads the first worksheet of wImeFile through Excel automation into acImp and into the first
    ''' table of dsTabela. The thread culture is en-US while reading and is restored in Finally,
    ''' even after an error, which is only shown in a message box.
    ''' </summary>
    Private Function ProtrcajZapameti(ByVal wImeFile As String, ByVal dsTabela As DataSet, ByRef acImp _
        () As  StructExcel) As Boolean

        Dim wExcel As New Excel.Application()
        Dim wBook As Excel.Workbook
        Dim wSheet As Excel.Worksheet
        Dim wRange As Excel.Range
        Dim I, J, UB, UK As Integer
        Dim wNovaSt, wNovaKolona As Boolean
        Dim wNastan, wZapametiDaliNaslov As Boolean
        Dim wVrednost As Object
        Dim wBrKol As Integer


        Dim kultura As System.Globalization.CultureInfo

        Dim wLinija, wSifra As String
        Dim wParam As String
        Dim wKol As Integer

        Dim wNastavi As Boolean

        Dim Rko As Integer = 1000
        Dim Expk As Integer = 1000
        Dim Redica As Integer = 1000
        Dim ProcentRabat As Decimal = 0
        Dim Kolic As Decimal
        Dim CenaE As Decimal
        Dim Sifra_Art As String = ""
        Dim SifraE As String = ""

        Dim wPrazno As String = ""

        Dim Zapateni As Integer = -1
        ' Initial capacity is 1001 entries, grown by 1000 whenever the count passes Expk and
        ' trimmed to the real count after the loop.
        ReDim acImp(Rko)

        Dim R As Integer

        Dim wnew

        ' Counts consecutive rows without a code. Starting at 3 means three such rows before the
        ' first code end the read: rows 2, 3 and 4 take it to 4, 5 and 6. After a code resets it
        ' to 0, six such rows in a row are needed.
        Dim iNovaSt As Integer = 3

        wTabela = dsTabela.Tables(0)
        kultura = System.Threading.Thread.CurrentThread.CurrentCulture

        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")

        Try

            wBook = wExcel.Workbooks.Open(wImeFile)
            wSheet = wBook.Worksheets(1)

            UB = wSheet.Rows.Count
            UK = wSheet.Columns.Count
            Dim IKol As Integer = 3

            Dim imeArtikal As String = ""
            Dim StraG As String = ""
            Dim DALISETOVA As Boolean = False
            Dim PVr As String = ""

            Dim MB As Integer = 0
            Dim NB As Integer
            Dim wStrs() As String
            Dim MojaNovaRedica As DataRow

            NB = 50
            ReDim wArtikli(NB)

            ' Row 1 is skipped, and reading stops after row 300 whatever the sheet holds.
            For I = 2 To UB

                If I > 300 Then

                    Exit For

                End If

                wRange = wSheet.Cells(I, 1)

                wLinija = (Konv.ObjVoStr(wRange.Value)).Trim
                ' A row counts as data only when column A, trimmed, starts with a digit.
                If wLinija = "" OrElse Char.IsDigit(Convert.ToChar(wLinija.Substring(0, 1))) = False Then

                    iNovaSt = iNovaSt + 1
                    If iNovaSt > 5 Then Exit For

                Else
                    iNovaSt = 0


                    Zapateni = Zapateni + 1


                    If Zapateni > Expk Then
                        Expk = Expk + 1000
                        ReDim Preserve acImp(Expk)
                    End If

                    ' IKol is 3, so columns A to C are read, and DodajPoleVoAc_Tip2 maps each
                    ' column to its field.
                    For J = 1 To IKol
                        wRange = wSheet.Cells(I, J)

                        DodajPoleVoAc_Tip2(acImp(Zapateni), J, wRange.Value)

                    Next J

                    MojaNovaRedica = wTabela.NewRow

                    With MojaNovaRedica
                        .Item("sifra") = acImp(Zapateni).SifraArt
                        .Item("nabcena") = acImp(Zapateni).NabCena
                        .Item("prodcena") = acImp(Zapateni).ProdCena
                    End With

                    wTabela.Rows.Add(MojaNovaRedica)
                    ' Lets the form process pending messages during a long read.
                    Application.DoEvents()


                End If


            Next I


            ' With no data rows Zapateni is -1, so acImp becomes empty, which ZapisiVoGrid treats
            ' as nothing to import.
            ReDim Preserve acImp(Zapateni)

            ' The workbook is closed without saving, the COM references are released and Excel
            ' quits; the forced collection lets the remaining runtime wrappers be finalized.
            wBook.Close(False)

            NAR(wBook)
            wExcel.Quit()
            NAR(wExcel)

            GC.Collect()
            GC.WaitForPendingFinalizers()

        Catch ex As Exception

            MessageBox.Show(ex.Message)
        Finally
            System.Threading.Thread.CurrentThread.CurrentCulture = kultura
        End Try


    End Function

    ''' <summary>
    ''' Calls ReleaseComObject until the reference count reaches zero; any exception is swallowed.
    ''' </summary>
    Private Sub NAR(ByVal o As Object)
        Try
            While (System.Runtime.InteropServices.Marshal.ReleaseComObject(o) > 0)
            End While
        Catch

        Finally
            o = Nothing

        End Try
    End Sub


    ''' <summary>
    ''' Replaces dsTekTabela with a new DataSet holding one table named wImeTabela with three string
    ''' columns, sifra, nabcena and prodcena, which are the names ProtrcajZapameti writes to.
    ''' </summary>
    Private Sub FormirajSporedbenaTabela(ByVal wImeTabela As String, ByRef dsTekTabela As System.Data.DataSet)

        dsTekTabela = New DataSet
        Dim dcKolona As DataColumn
        Dim dtTabela As DataTable

        dtTabela = New DataTable(wImeTabela)
        dsTekTabela.Tables.Add(dtTabela)
        dcKolona = New DataColumn("sifra", GetType(String))
        dtTabela.Columns.Add(dcKolona)
        dcKolona = New DataColumn("nabcena", GetType(String))
        dtTabela.Columns.Add(dcKolona)
        dcKolona = New DataColumn("prodcena", GetType(String))
        dtTabela.Columns.Add(dcKolona)
    End Sub

    ''' <summary>
    ''' Updates the array element in place through ByRef: column 1 sets the code, 2 the purchase
    ''' price and 3 the sale price, and any other column number is ignored.
    ''' </summary>
    Private Function DodajPoleVoAc_Tip2(ByRef wImpArt As StructExcel, ByVal wKoePole As Integer, ByVal wVredn As Object) As Boolean
        If wKoePole = 1 Then
            wImpArt.SifraArt = Konv.ObjVoStr(wVredn)
        ElseIf wKoePole = 2 Then
            wImpArt.NabCena = Konv.ObjVoDec(wVredn)
        ElseIf wKoePole = 3 Then
            wImpArt.ProdCena = Konv.ObjVoDec(wVredn)
        End If

    End Function


End Class
