' Imports customer orders from the first worksheet of an Excel file and saves them as order
' documents. The form's screen holds a path box and a browse button, and running the processing
' passes the trimmed path to ProtrcajZapameti. That method reads rows through Excel interop under
' the en-US culture, maps each article code through a stored procedure, and buffers only the rows
' that resolve to a known article. It then groups the buffered rows by IntBr, checks each group's
' customer and outlet, prices the items with SrediStavki and saves one order per group. Every
' rejected row and every saved document is reported in TekstPoraki.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Globalization
Imports System.Threading

Public Class ObrExcelNarLanleno
    Inherits WTrgP.ObrOpst

    ''' <summary>
    ''' One buffered spreadsheet row: IntBr groups rows into one order, SifArt holds the mapped
    ''' article code, and Kolic holds the quantity after the article's pack factor is applied.
    ''' </summary>
    Structure NaracES
        Dim IntBr As String
        Dim SifKup As String
        Dim SifObj As String
        Dim DatNar As Date
        Dim rbrStavka As String
        Dim SifArt As String
        Dim Kolic As Decimal
    End Structure
    ''' <summary>
    ''' In the shown code only PrevZapisi changes, and it counts the orders that were saved.
    ''' </summary>
    Private Structure UvozRezult
        Friend IzvTabela As String
        Friend KrTabela As String
        Friend Uspeh As Boolean
        Friend VkZapisi As Integer
        Friend PrevZapisi As Integer
    End Structure


    Private GreskaProv As New System.Windows.Forms.ErrorProvider
    ''' <summary>
    ''' Initial text of the path box, and so also the browse dialog's first starting folder.
    ''' </summary>
    Private PatekaZaFajlovi As String = "C:\"
    Dim dirBrowser As New OpenFileDialog

    Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)
        InitializeComponent()
    End Sub
    Protected Overrides Function ImeObrabotka() As String
        Return ""
    End Function

    Protected Overrides Function ImaDodOpc() As Boolean
        Return True
    End Function
    Protected Overrides Function DaliMozePak() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' The options group is opened with NovGroup and closed with ZavrsiGroup(430), inside the
    ''' NovBezGroup/ZavrsiNovBezGroup block, and DefContainer is called after both are closed.
    ''' </summary>
    Protected Overrides Sub NacrtajEkran()
        GreskaProv.ContainerControl = Me
        OpstiPodatociForma("meni-rasknkasa", 380, fontTekNum, 9, 880)
        SetirajParamForma(TipoviMaski.Gusta)
        NovContainer(pnlLev)
        NovBezGroup()

        KonfPrvGoreY = 30
        NovGroup(grboxOpc)
        DodPole("prazen", 22, lblPateka, txtPatekaXLS)
        lblPateka.Text = "File :"
        lblPateka.AutoSize = True
        txtPatekaXLS.Font = New Font(fontTekNum, 9.0!)
        txtPatekaXLS.Text = PatekaZaFajlovi
        ' Moves the path box 100 pixels left of the position DodPole gave it, before the browse
        ' button is placed beside the label.
        txtPatekaXLS.Location = New System.Drawing.Point(txtPatekaXLS.Location.X - 100, txtPatekaXLS.Location.Y)
        DodPoleDesnoBezLbl(6, cmdBrowFile, lblPateka, 30)
        With cmdBrowFile
            .Text = "..."
            .BackColor = System.Drawing.Color.LightGray
            .TabStop = False
        End With
        NadoluTek(1)
        ZavrsiGroup(430)

        NadoluTekMe(1)
        NadoluTekMe(1)
        ZavrsiNovBezGroup()

        DefContainer()
    End Sub
    Protected Overrides Sub DrugoLoad()
        TekstPoraki.Font = New Font(fontTekNum, 10.0!)

        DefKontrola()
    End Sub
    Protected Overrides Function TocnaVisina() As Integer
        Return 400
    End Function
    ''' <summary>
    ''' The message box is reset to white here, and ProtrcajZapameti turns it red on any rejected
    ''' row. Focus returns to the path box afterwards.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        TekstPoraki.Clear()
        TekstPoraki.BackColor = System.Drawing.Color.White
        ProtrcajZapameti(txtPatekaXLS.Text.Trim)
        DefKontrola()
    End Sub

    Private Sub DefKontrola()
        Me.ActiveControl = txtPatekaXLS

    End Sub


    ''' <summary>
    ''' The dialog opens at whatever the path box holds. The box is only overwritten when the user
    ''' confirms with OK.
    ''' </summary>
    Private Sub cmdBrowFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowFile.Click
        With dirBrowser
            .RestoreDirectory = True
            .InitialDirectory = txtPatekaXLS.Text
            .FileName = ""
            .Filter = "Excel files (*.xls)|*.xls"
            If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                txtPatekaXLS.Text = .FileName
            End If
        End With
    End Sub
    ''' <summary>
    ''' Runs in two passes. The first reads and filters the sheet rows into NoviNarackii, and the
    ''' second builds and saves the orders. Excel is quit in Finally whatever happens.
    ''' </summary>
    Private Function ProtrcajZapameti(ByVal wImeFile As String) As Boolean
        Dim ExcApp As Excel.Application = New Excel.ApplicationClass
        Dim xrgRaboten As Excel.Range
        Dim xwbRabf As Excel.Workbook
        Dim xwsRabStrana As Excel.Worksheet
        Dim Brc As Integer


        Dim BrImaPrevz As Integer = 0


        Dim NoviNarackii() As NaracES
        Dim i, r As Integer
        Dim smesten As Boolean = False
        Dim MojNar As New BazaNaracki
        Dim NaracBaza As New BazaNaracki
        Dim smestenIntBr As String
        Dim wGreska As Greski
        Dim Rez As UvozRezult
        Dim wSifArtNasa As String
        TekstPoraki.BackColor = Control.DefaultBackColor
        ' Fixed to unit "1" and order type "20". SledenBroj is read again for each saved order, so
        ' each order gets its own number.
        NaracBaza.Sifra_oe = "1"
        NaracBaza.Sifra_Nar = "20"
        smestenIntBr = NaracBaza.SledenBroj

        ' Cell values are converted under en-US so that ObjVoDate and ObjVoDec see one fixed
        ' format. The user's culture is restored after the workbook closes, or in Catch.
        Dim myRegionalInfo As CultureInfo = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
        Try
            xwbRabf = ExcApp.Workbooks.Open(wImeFile)
            xwsRabStrana = xwbRabf.Worksheets(1)
            Dim wTotRows As Integer
            Dim wTotCols As Integer
            ' Rows.Count is the whole sheet's row count, not the used range, so the loop relies on
            ' the blank-row stop below to end early.
            wTotRows = xwsRabStrana.Rows.Count
            wTotCols = xwsRabStrana.Columns.Count
            Dim widx As Integer = 1

            ' Slot 0 is never filled, and buffered rows start at index 1.
            ReDim NoviNarackii(wTotRows)
            Dim wrbr As Integer
            Dim wIntBr As String
            Dim wSifKup As String
            Dim wSifObj As String
            Dim wDatNar As Date
            Dim wrbrStavka As String
            Dim wSifArt As String
            Dim wKolic As Decimal
            ' Row 1 is treated as a header. Columns 1 to 7 are IntBr, customer, outlet, date, line
            ' number, article and quantity.
            For wrbr = 2 To wTotRows
                xrgRaboten = xwsRabStrana.Cells(wrbr, 1)
                wIntBr = ObjVoStr(xrgRaboten.Value).Trim
                If wIntBr = "" Then
                    BrImaPrevz = BrImaPrevz + 1
                    ' Example: a single blank row is skipped and the counter resets on the next
                    ' data row. Six consecutive blank rows end the read at the sixth.
                    If BrImaPrevz > 5 Then
                        Exit For
                    Else
                        Continue For
                    End If
                End If

                BrImaPrevz = 0
                xrgRaboten = xwsRabStrana.Cells(wrbr, 1)
                wIntBr = ObjVoStr(xrgRaboten.Value).Trim
                xrgRaboten = xwsRabStrana.Cells(wrbr, 2)
                wSifKup = ObjVoStr(xrgRaboten.Value).Trim
                xrgRaboten = xwsRabStrana.Cells(wrbr, 3)
                wSifObj = ObjVoStr(xrgRaboten.Value).Trim
                xrgRaboten = xwsRabStrana.Cells(wrbr, 4)
                wDatNar = ObjVoDate(xrgRaboten.Value)

                xrgRaboten = xwsRabStrana.Cells(wrbr, 5)
                wrbrStavka = ObjVoStr(xrgRaboten.Value).Trim
                xrgRaboten = xwsRabStrana.Cells(wrbr, 6)
                wSifArt = ObjVoStr(xrgRaboten.Value).Trim
                xrgRaboten = xwsRabStrana.Cells(wrbr, 7)
                wKolic = ObjVoDec(xrgRaboten.Value)
                Brc = Brc + 1

                ' Only the mapped code goes into the order. A row whose mapping fails or whose mapped
                ' code is not a known article is reported and dropped, and the rest of its order
                ' still imports.
                If Not MapirajArtikal(wSifArt, wSifArtNasa) Then wSifArtNasa = ""
                Dim wBArt As New BazaArtikl
                Dim kol As Integer
                ' The article is loaded by the mapped code, so a row whose mapping failed is
                ' looked up with an empty code.
                If wBArt.Podigni(wSifArtNasa) Then
                    r = widx
                    NoviNarackii(r).IntBr = wIntBr
                    NoviNarackii(r).SifKup = wSifKup
                    NoviNarackii(r).SifObj = wSifObj
                    NoviNarackii(r).DatNar = wDatNar
                    NoviNarackii(r).rbrStavka = wrbrStavka
                    NoviNarackii(r).SifArt = wSifArtNasa
                    kol = wBArt.Imakomerc
                    ' Example: a quantity of 3 for an article whose Imakomerc is 12 is stored as
                    ' 36. With a factor of 0 or less, the 3 is kept as is.
                    If kol > 0 Then
                        NoviNarackii(r).Kolic = wKolic * kol
                    Else
                        NoviNarackii(r).Kolic = wKolic
                    End If
                    widx = widx + 1
                Else
                    TekstPoraki.Text = TekstPoraki.Text & "Artikal " & ObjVoStr(wSifArt) & " ne e mapiran " & vbCrLf
                    TekstPoraki.BackColor = System.Drawing.Color.Red
                End If

                ' Keeps the array one slot beyond the last filled row. That spare slot has an
                ' empty IntBr, so the IntBr <> "" checks below skip it.
                ReDim Preserve NoviNarackii(widx)

            Next
            xwbRabf.Close()
            Thread.CurrentThread.CurrentCulture = myRegionalInfo
            Dim SpisIntBroj As New List(Of String)
            ' The buffer length is used as the upper bound on items per order, since no order can
            ' hold more rows than were buffered.
            Dim BrojStavkiPom As Integer = NoviNarackii.Length
            Dim br As Integer = 0
            Dim mns As New BazaKomint
            Dim pove As Boolean
            Dim MojaKO As New BazaKObj
            ' A new order starts at each row whose IntBr is not among the orders already built.
            ' SpisIntBroj grows only after the customer and outlet checks pass, so every row of
            ' a rejected order is checked and reported again.
            For i = 1 To UBound(NoviNarackii)
                If Not SpisIntBroj.Contains(NoviNarackii(i).IntBr) AndAlso NoviNarackii(i).IntBr <> "" Then
                    ' The customer code is normalised with SrediSifra at width 6 and written back
                    ' into the group's first row, which supplies the order's header values.
                    NoviNarackii(i).SifKup = SrediSifra(NoviNarackii(i).SifKup, 6)
                    ' An outlet code that converts to 0 or less becomes empty, so the outlet check
                    ' is skipped and the order is saved without an outlet.
                    If ObjVoInt(NoviNarackii(i).SifObj) <= 0 Then NoviNarackii(i).SifObj = ""
                    With NoviNarackii(i)
                        If Not mns.Podigni(.SifKup) Then
                            TekstPoraki.Text = TekstPoraki.Text & "Komintentot " & ObjVoStr(NoviNarackii(i).SifKup) & " ne postoi" & vbCrLf
                            TekstPoraki.BackColor = System.Drawing.Color.Red
                            Continue For
                        End If
                        If .SifObj <> "" Then
                            If Not MojaKO.Podigni(.SifKup, .SifObj) Then
                                TekstPoraki.Text = TekstPoraki.Text & "Objektot " & ObjVoStr(NoviNarackii(i).SifKup) & " " _
                               & ObjVoStr(NoviNarackii(i).SifObj) & " ne postoi" & vbCrLf
                                TekstPoraki.BackColor = System.Drawing.Color.Red
                                Continue For
                            End If
                        End If
                    End With

                    ' MojNar is reused for every order, so Odnovo must reset it first. The date,
                    ' customer and outlet all come from the group's first row.
                    MojNar.Odnovo()
                    MojNar.ForsNov = True
                    MojNar.Sifra_oe = "1"
                    MojNar.Sifra_Nar = "20"
                    MojNar.Broj_Nar = NaracBaza.SledenBroj
                    MojNar.Datum_dok = NoviNarackii(i).DatNar
                    MojNar.Identif_Br = ""
                    MojNar.Sifra_Kup = NoviNarackii(i).SifKup
                    MojNar.Sifra_Obj = NoviNarackii(i).SifObj
                    MojNar.Uces = 0
                    MojNar.Rok = 0
                    MojNar.Sifra_Pat = ""
                    MojNar.DanDokCena = "D"
                    MojNar.DanMagCena = "D"
                    MojNar.CenaIznos = ""
                    SpisIntBroj.Add(NoviNarackii(i).IntBr)
                    ' br starts at -1 so the first match lands at index 0. Row i always matches
                    ' itself, so an order has at least one item. Example: three rows with IntBr
                    ' "A" give StEden(0..2).
                    br = -1
                    Dim StEden() As StaNaracki = Nothing
                    ReDim StEden(BrojStavkiPom)
                    For m = 1 To UBound(NoviNarackii)


                        If NoviNarackii(m).IntBr = NoviNarackii(i).IntBr AndAlso NoviNarackii(m).IntBr <> "" Then
                            br = br + 1
                            StEden(br).STSifra_Art = NoviNarackii(m).SifArt
                            StEden(br).STKolic = NoviNarackii(m).Kolic
                        End If
                    Next
                    ReDim Preserve StEden(br)
                    ' If any item cannot be priced, the whole order is skipped and nothing is
                    ' written to TekstPoraki.
                    pove = SrediStavki(StEden, "1")
                    If pove Then

                        MojNar.Stavki = StEden

                        MojNar.NajdiSmestiZbirovi("D", "D", "")

                        ' When saving fails, no message is written, and the IntBr is already in
                        ' SpisIntBroj, so its rows are not tried again.
                        If MojNar.Zacuvaj(wGreska) Then
                            Rez.PrevZapisi = Rez.PrevZapisi + 1
                            TekstPoraki.Text = TekstPoraki.Text & "Prevzemeno vo dokument " & UnvFormat.OeDokBroj(MojNar.Sifra_oe, MojNar.Sifra_Nar, MojNar.Broj_Nar) & vbCrLf
                        End If

                    End If
                End If


            Next
            Application.DoEvents()
        Catch ex As Exception
            ' The exception message is shown and the import stops. Orders saved before the failure
            ' stay saved.
            MessageBox.Show(ex.Message)
            Thread.CurrentThread.CurrentCulture = myRegionalInfo
        Finally
            xwbRabf = Nothing
            ' Errors from Quit are swallowed so that cleanup cannot replace the outcome of the
            ' import.
            Try
                ExcApp.Quit()
            Catch exQ As Exception
            End Try
            ExcApp = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Calls the per-article check for each item of an order, using the order's unit.
    ''' </summary>
    Private Sub ProveriOptDozv(ByVal MojNar As BazaNaracki)
        ' za da proveri dali brojki vo optimalna zaliha
        If MojNar.Stavki Is Nothing Then Exit Sub
        For i As Integer = 0 To UBound(MojNar.Stavki)
            Dim wStavka As StaNaracki = MojNar.Stavki(i)
            ProvEdenOeArtDozv(MojNar.Sifra_oe, wStavka.STSifra_Art, wStavka.STImeArt)
        Next
    End Sub
    ''' <summary>
    ''' Asks SP_OptZal_Dozv whether an article is allowed under the optimal stock rule for a unit.
    ''' When the answer is "N", the question is repeated to the user until it is accepted. Returns
    ''' True only when the procedure's return value is 0.
    ''' </summary>
    Private Function ProvEdenOeArtDozv(ByVal wSifOe As String, ByVal wSifArt As String, ByVal wImeArt As String) As Boolean

        Dim objcmd As SqlCommand
        Dim Izraz As String
        Dim opK As Boolean
        Dim wDozvoleno As String
        Dim wKolOpt As Decimal = 0
        ' With an empty article or unit code, nothing is checked and True is returned.
        If wSifArt.Trim = "" OrElse wSifOe.Trim = "" Then Return True
        objcmd = New SqlCommand

        Izraz = "SP_OptZal_Dozv"

        Try

            With objcmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = Izraz
                .Connection = cn
                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@Sifra_Oe", wSifOe))
                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
                .Parameters.Add(New SqlParameter("@OptDozvoleno", SqlDbType.Char, 1))
                .Parameters("@OptDozvoleno").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                ' Any nonzero return value from the procedure skips the allowance check and makes
                ' the function return False.
                If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                    opK = True
                Else
                    opK = False
                End If

                If opK = True Then
                    wDozvoleno = ObjVoStr(objcmd.Parameters("@OptDozvoleno").Value)
                    If wDozvoleno = "N" Then
                        ' The question is shown again until Msg.Norrelor returns True.
                        While Not Msg.Norrelor("art-opt-nedozv", "Art:" & wSifArt & "-" & wImeArt, DaNe.Ne, True)
                        End While
                    End If
                End If


            End With
        Catch ex As Exception
            ' A database error is shown and treated as a failed check.
            opK = False
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)

        End Try

        Return opK
    End Function
    ''' <summary>
    ''' Fills price, tariff, unit of measure and fixed flags into each item with a non-empty
    ''' article, through UnvMater.NajdiCeniITar. It stops at the first article that call rejects and
    ''' returns False, leaving later items unfilled. If every article is empty, it returns True.
    ''' </summary>
    Private Shared Function SrediStavki(ByVal Stavki() As StaNaracki, ByVal wSifOe As String) As Boolean
        Dim i As Integer
        Dim wCena As Decimal
        Dim wDokCena As Decimal
        Dim wSifVal As String
        Dim wPopust As Decimal
        Dim wPTar, wsetmera As String
        Dim PoStavki As Boolean = True
        For i = 0 To UBound(Stavki)
            If Stavki(i).STSifra_Art <> "" Then
                PoStavki = UnvMater.NajdiCeniITar(wSifOe, Stavki(i).STSifra_Art, wCena, wPTar, wPopust, wSifVal, wsetmera, "", "", wDokCena)
                If Not PoStavki Then Exit For
                Stavki(i).STImeArt = wSifVal
                Stavki(i).STSEdmera = wsetmera
                Stavki(i).STRBr = i + 1
                Stavki(i).STPTar = wPTar
                Stavki(i).STPOsn = wPopust
                Stavki(i).STPOsnPren = Stavki(i).STPOsn
                Stavki(i).STDokCena = wDokCena
                Stavki(i).STMagCena = wDokCena
                Stavki(i).STUces = 0
                Stavki(i).STDanDokCena = "D"
                Stavki(i).STDanMagCena = "D"
                Stavki(i).STCenaIznos = "N"
                Stavki(i).STImeMat = ""
                Stavki(i).STEdMera = ""
                Stavki(i).STNarIdOdNar = 0
                Stavki(i).STKutijaBr = ""
                Stavki(i).STLokacija = ""
                Stavki(i).STKontrSer = ""
                Stavki(i).STPaketi = 0

            End If
        Next
        Return PoStavki
    End Function
    ''' <summary>
    ''' Prints an order through IzvMater.Naracka as many times as wKolku says. The count starts from
    ''' TekParam.F3FriFri and is passed to Izbor.Opcii, and nothing is printed when Opcii returns
    ''' False.
    ''' </summary>
    Private Sub ProbajPecati(ByVal wSifOe As String, ByVal wSifNar As String, ByVal wBrojNar As String)
        Dim wKolku As Integer
        wKolku = TekParam.F3FriFri
        If Izbor.Opcii("pec-dokumenti", "kolku-dokumenti", wKolku) Then
            Application.DoEvents()
            For i As Integer = 1 To wKolku
                IzvMater.Naracka("P", wSifOe, wSifNar, wBrojNar, False, "", DaNe.Da, DaNe.Ne, DaNe.Ne, TipObrazec.Nisto)
            Next
        End If

    End Sub
    ''' <summary>
    ''' Looks up the local article code for an imported code through sp_NajdiMapArtImport. Returns
    ''' False only when the call throws. A code with no mapping still returns True, with an empty
    ''' result.
    ''' </summary>
    Private Function MapirajArtikal(ByVal SifArtPiv As String, ByRef SifArtES As String) As Boolean
        ' za da mapira artikal od prezemanje vo nasa sifra ako ima

        Dim cmMap As New SqlCommand
        Try
            With cmMap
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_NajdiMapArtImport"
                .Connection = modPrv.cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@SifArtImport", SifArtPiv))
                .Parameters.Add(New SqlParameter("@SifArtNasa", SqlDbType.VarChar, 20))
                .Parameters("@SifArtNasa").Direction = ParameterDirection.Output
                ' The output starts empty, and Convert.ToString turns a DBNull result into an
                ' empty string, so SifArtES is never Nothing after a successful call.
                .Parameters("@SifArtNasa").Value = ""
                .ExecuteNonQuery()


                SifArtES = Convert.ToString(.Parameters("@SifArtNasa").Value).Trim

            End With

        Catch ex As Exception
            TekstPoraki.AppendText("GRESKA : " & ex.Message)
            ' The error is appended without a line break, and SifArtES is left unchanged. The
            ' caller then clears it.
            Return False

        End Try
        Return True

    End Function
End Class
