''' <summary>
''' Lets the user load customers with their quantities for one unit, article and date into a grid,
''' edit the quantities, and save each changed row as its own single-item document of type
''' DefSifDok. cmdPrik_Click fills the grid from a stored procedure and keeps each row's document ID
''' and number in hidden columns. txtKolicina_Izlez flags a row with "D" when its quantity differs
''' from the value recorded by lstStavki_VoNovaRedica on entering the row. IzvrsiObrabotka then
''' passes every flagged row to VnesiEdenDok, which creates, updates or deletes the document and
''' returns its number by reference. bGridAktiven records whether focus is in the header fields or
''' the grid, and preview navigation is allowed only outside the grid.
''' </summary>
Public Class ObrOtkupMleko
#Region "Init"
    ''' <summary>
    ''' Document type code used as the stored procedure filter and as Sifra_dok for every document
    ''' loaded, saved or deleted here.
    ''' </summary>
    Private DefSifDok As String = "88"
    ''' <summary>
    ''' Set to True on entering the grid's customer or quantity box and to False on entering a
    ''' header OpstTextBox; read by MozePreviewNavig.
    ''' </summary>
    Private bGridAktiven As Boolean = False

    ''' <summary>
    ''' The current row's quantity as it was on entering the row, or after the last exit from the
    ''' quantity box; the next exit compares against it to decide whether the row changed.
    ''' </summary>
    Private wBeseKolic As Decimal
    ''' <summary>
    ''' Total of the kol column, recomputed from zero on every row change.
    ''' </summary>
    Private SumaKolic As Decimal = 0
#End Region
#Region "Definicija na Pocetna Forma"

    Public Sub New(ByVal AktMoznost As String)
        MyBase.New("", AktMoznost)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Protected Overrides Function ImeObrabotka() As String

        Return ""

    End Function

    Protected Overrides Function ImaDodOpc() As Boolean

        Return False

    End Function

    Protected Overrides Sub NacrtajEkran()
        Dim wFont As Font = New Font(TekProm.fontTekNum, 10)
        Dim wFontInd As Font = New Font(TekProm.fontTek, 10)

        GreskaProv.ContainerControl = Me


        OpstiPodatociForma("", TocnaVisina(), TekProm.fontTekNum, 9, 1280)
        SetirajParamForma(TekProm.TipoviMaski.Gusta)

        NovContainer(pnlLev)


        NovGroup(grboxOsn)

        DodPoleOpis("p-OE", 3, lblOrgEd, txtOrgEd, lblImeOrgEd, 10)
        DodPoleOpis("p-art", 6, lblSifArt, txtSifraArt, lblImeArt, 20)
        DodPole("datum", 8, lblDatum, txtDatum)

        DodPoleOpis(AltIm.NajdiOpcImeMaska("meni-kdr1"), 15, lblDrugo1, txtDrugo1, lblIme_1, 10)

        DodPoleMeDesnoTxt(2, 8, lblIme_1, cmdPrik)

        NadoluTekMe(1)

        DodPoleDesno("m-vkupno", 6, lblImeSumaKolic, lblSumaKolic)
        cmdPrik.Text = resTek.GetStrRob("p-prik")

        ZavrsiGroup(624)

        ' dokrid, brdok and cepnat have width 0, so they stay hidden but carry each row's document
        ' ID, document number and change flag; only kol gets an exit callback.
        lstStavki = New NasLstEd("otkup", 5, lblImeSumaKolic.Top + 60, 570 + 200, 200, Nothing, True, wFont, wFontInd)
        With lstStavki
            .PocniCrtanje()
            .DodajKolona("sifkup", resTek.GetStrRob("komint"), txtSifraKup, 80, True, Nothing)
            .DodajKolona("imekup", resTek.GetStrRob("Ime"), txtImeKup, 180, True, Nothing)
            .DodajKolona("kol", resTek.GetStrRob("p-kolicina"), txtKolicina, 70, False, AddressOf txtKolicina_Izlez)
            .DodajKolona("dokrid", "", txtDokrID, 0, True, Nothing)
            .DodajKolona("brdok", "", txtBrDok, 0, True, Nothing)
            .DodajKolona("cepnat", "", txtCepnat, 0, True, Nothing)
            ' An empty row is added so the grid has a row to work with before anything is loaded.
            .DodajRedica()
            .ZavrsiCrtanje()
            .Pocni()
        End With
        Me.Controls.AddRange(New Control() {lstStavki, txtSifraKup, txtImeKup, txtKolicina, txtDokrID, txtBrDok, txtCepnat})

        NovContainer(pnlDesen)
        DefContainer()

        DodajHandleri()

    End Sub

    Protected Overrides Sub DrugoLoad()

        Me.Width = grboxOsn.Width + 170

        With TekstPoraki
            .Font = New Font(TekProm.fontTekNum, 9)
            .Height = .Height - 90
        End With

        lblSumaKolic.Font = New Font(TekProm.fontTekNum, 12)

        ' Rows cannot be removed from the grid; a saved document is deleted instead by setting its
        ' quantity to zero (see VnesiEdenDok).
        lstStavki.MozeBrisenjeRed = False

        cmdPrik.BringToFront()
        lblImeSumaKolic.Left = cmdPrik.Left - 60

        Me.ActiveControl = txtOrgEd

    End Sub

    Protected Overrides Function TocnaVisina() As Integer
        Return 580      'za 1024x768
    End Function

    Private Sub Pole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = False
    End Sub

    Private Sub Pole_Enter1(ByVal sender As Object, ByVal e As System.EventArgs)
        bGridAktiven = True
    End Sub

    ''' <summary>
    ''' Navigation preview is allowed only while focus is outside the grid.
    ''' </summary>
    Protected Overrides Function MozePreviewNavig() As Boolean

        Select Case bGridAktiven
            Case True
                Return False
            Case False
                Return True
        End Select
    End Function

    Private Sub DodajHandleri()
        DodajHandleriBlok(grboxOsn)
        AddHandler txtSifraKup.Enter, AddressOf Pole_Enter1
        AddHandler txtKolicina.Enter, AddressOf Pole_Enter1


    End Sub

    Private Sub DodajHandleriBlok(ByVal MojBlok As Control)
        Dim kojKontrola As Control

        ' Only direct children of the block are scanned, so an OpstTextBox nested in another
        ' container gets no Enter handler.
        For Each kojKontrola In MojBlok.Controls
            If TypeOf kojKontrola Is OpstTextBox Then
                AddHandler kojKontrola.Enter, AddressOf Pole_Enter
            End If
        Next

    End Sub

#End Region
#Region "Obrabotka"
    ''' <summary>
    ''' Saves every flagged row. The button is disabled for the run and re-enabled on each exit
    ''' path, and an article code plus a loadable document type are required before any row is
    ''' touched.
    ''' </summary>
    Protected Overrides Sub IzvrsiObrabotka()
        Dim i, wBrNev, wBrAzu, wBrDok As Integer
        Dim wCena, wPosn As Decimal
        Dim wSifTar, wDanCena As String
        Dim Konto As String
        Dim wPor As String

        cmdObrabotka.Enabled = False

        If txtSifraArt.Text = "" Then
            Por("VnArt")
            cmdObrabotka.Enabled = True
            Exit Sub
        End If

        ' Price, tax code and base are looked up once for the article and shared by every row's
        ' document.
        OdrediPodZaArt(txtSifraArt.Text, wPosn, wSifTar, wCena, wDanCena)
        ' Konto is the first account of the document type; it goes into each new document's
        ' header.
        If Not ProvTipDok(Konto) Then
            cmdObrabotka.Enabled = True
            Exit Sub
        End If

        ' wBrNev counts rows saved or deleted, wBrAzu counts rows whose document call failed.
        wBrNev = 0
        wBrAzu = 0

        With lstStavki
            For i = 1 To .BrojNaRedici
                ' Rows without a customer code or without the "D" flag are skipped, so a loaded
                ' row with a quantity is not saved until its quantity is edited.
                If .Pole("sifkup", i).Trim <> "" AndAlso .Pole("cepnat", i) = "D" Then
                    wBrDok = TxtVoInt(.Pole("brdok", i))
                    If VnesiEdenDok(.Pole("sifkup", i).Trim, TxtVoDec(.Pole("kol", i)), wBrDok, Konto, wCena, wPosn, wSifTar) Then
                        wBrNev = wBrNev + 1
                        ' A saved row takes its document's number (none once deleted) and drops its
                        ' flag, so a retry after another row failed does not save it again.
                        .Stavi("brdok", i, IIf(wBrDok > 0, wBrDok.ToString, ""))
                        .Stavi("cepnat", i, "")
                    Else
                        wBrAzu = wBrAzu + 1
                    End If
                End If
            Next
            ' The current row's edit boxes take the new values too, or leaving it would write the
            ' old ones back.
            .OsveziOdLista()
        End With

        ' The result message wording depends on TekParam.Drzava.
        If TekParam.Drzava = "SR" Then
            wPor = "Uneti su " + wBrNev.ToString + " dok."
            If wBrAzu > 0 Then wPor = wPor + " neuspeli zapisi " + wBrAzu.ToString
        Else
            wPor = "Vneseni se " + wBrNev.ToString + " dok."
            If wBrAzu > 0 Then wPor = wPor + " neuspesni zapisi " + wBrAzu.ToString
        End If
        MessageBox.Show(wPor)

        ' The grid and edit boxes are cleared only when no row failed. Example: with three flagged
        ' rows and one failure the message reports 2 documents and 1 failed record, and the list
        ' stays so the failed row can be retried.
        If wBrAzu < 1 Then
            lstStavki.BrisiLista()
            txtSifraKup.Text = ""
            txtImeKup.Text = ""
            txtKolicina.Text = ""
            txtDokrID.Text = ""
            txtBrDok.Text = ""
            txtCepnat.Text = ""
        End If

        cmdObrabotka.Enabled = True
        Me.ActiveControl = txtOrgEd
    End Sub

    Protected Overrides Sub NaknPoPotv()
    End Sub

    ''' <summary>
    ''' Unlike the clearing after processing, this also empties the unit and article fields.
    ''' </summary>
    Private Sub OdPocetok()
        txtOrgEd.Text = ""
        txtSifraArt.Text = ""
        lstStavki.BrisiLista()
        txtSifraKup.Text = ""
        txtImeKup.Text = ""
        txtKolicina.Text = ""
        txtDokrID.Text = ""
        txtBrDok.Text = ""
        txtCepnat.Text = ""

    End Sub

    ''' <summary>
    ''' Reloads the grid for the chosen unit, document type, date and article, optionally narrowed
    ''' by the code selected in txtDrugo1.
    ''' </summary>
    Private Sub cmdPrik_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrik.Click
        Dim PomRed() As String
        Dim rdr As SqlClient.SqlDataReader
        Dim MySqlCmd As New SqlClient.SqlCommand

        lstStavki.PocniCrtanje()
        lstStavki.BrisiLista()
        Try
            With MySqlCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajKomintZaOtkup"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", CType(txtOrgEd.Text, Object)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", CType(DefSifDok, Object)))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok", CType(txtDatum.Value, Object)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", CType(txtSifraArt.Text, Object)))
                ' A blank selection is sent as DBNull rather than an empty string.
                .Parameters.Add(New SqlClient.SqlParameter("@KDrugo1", IIf(txtDrugo1.SelektiranaSifra.Trim = "", DBNull.Value, txtDrugo1.SelektiranaSifra.Trim)))

                rdr = .ExecuteReader
            End With

            With rdr
                Do While .Read()
                    ' Each loaded row starts with an empty change flag; the hidden columns receive
                    ' the row's document ID and number so later saves update or delete that
                    ' document.
                    PomRed = New String() {Convert.ToString(.Item("Sifra_Kup")), Convert.ToString(.Item("ImeKup")), ObjVoStr(.Item("Kolic")), ObjVoStr(.Item("DokrID")), ObjVoStr(.Item("Broj_Dok")), ""}

                    lstStavki.DodajRedica(PomRed)
                Loop
                .Close()
            End With

            ' A trailing empty row follows the data rows.
            lstStavki.DodajRedica()

            lstStavki.ZavrsiCrtanjeBezFokus()
            lstStavki.PocniBezFokus()

            txtKolicina.SelectAll()
        Catch istr As Exception
            MessageBox.Show(istr.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Exit callback for the quantity box; it always returns True, so leaving the box is never
    ''' blocked. Example: entering a row with 12, typing 15 and leaving sets "D" and records 15;
    ''' typing 12 back differs from 15 and sets "D" again, and nothing here clears the flag.
    ''' </summary>
    Private Function txtKolicina_Izlez() As Boolean
        Dim wKolic As Decimal = TxtVoDec(txtKolicina.Text)

        If wBeseKolic <> wKolic Then     'promenil kolicina, pa zatoa cepnato
            txtCepnat.Text = "D"
        End If
        wBeseKolic = wKolic

        Return True
    End Function

    Private Sub OdrediPodZaArt(ByVal wSifArt As String, ByRef wPOsn As Decimal, ByRef wSifTar As String, _
            ByRef wCena As Decimal, ByRef wDanCena As String)
        Dim wDanMagCena As String
        Dim wPriv As String

        UnvMater.NajdiCeniITar(txtOrgEd.Text, txtSifraArt.Text, wCena, wSifTar, wPOsn, wPriv, wDanMagCena, wDanCena)

    End Sub

    ''' <summary>
    ''' Fails with a message when the document type cannot be loaded; otherwise returns its first
    ''' account through Konto.
    ''' </summary>
    Private Function ProvTipDok(ByRef Konto As String) As Boolean
        Dim greska As Greski
        Dim BazaTD As New BazaTipDok

        If Not BazaTD.Podigni(DefSifDok, PodigniOpcii.Postoecki, greska) Then
            Por("NemaDok")
            Return False
        End If
        Konto = BazaTipDok.PrvoKonto(DefSifDok)
        Return True
    End Function

    ''' <summary>
    ''' Handles one grid row. A zero quantity with no document counts as success with nothing done;
    ''' a zero quantity with a document deletes it and sets wBrDok to 0. Any other quantity saves a
    ''' one-item document, reusing the existing one when wBrDok is above 0.
    ''' </summary>
    Private Function VnesiEdenDok(ByVal wSifKup As String, ByVal wKolic As Decimal, ByRef wBrDok As Integer, _
                        ByVal wKonto As String, ByVal wCena As Decimal, ByVal wPosn As Decimal, ByVal wSifTar As String) As Boolean
        Dim KojaDok As New BazaDokr
        Dim greska As New Greski
        Dim RedNiza() As Stavr
        Dim wDanDokCena As String = "N"
        Dim wDanMagCena As String = "N"

        If wKolic = 0 AndAlso wBrDok < 1 Then
            Return (True)
        ElseIf wKolic = 0 AndAlso wBrDok > 0 Then
            ' Deletion needs the document to load first; either failure reports the unit, type and
            ' number and counts as a failed row.
            If KojaDok.Podigni(txtOrgEd.Text, DefSifDok, wBrDok.ToString, "", "", PodigniOpcii.Postoecki, greska) Then
                If KojaDok.Brisi(greska) Then
                    wBrDok = 0
                    Return (True)
                Else
                    Por("doknemen", UnvFormat.OeDokBroj(txtOrgEd.Text, DefSifDok, wBrDok.ToString))
                    Return (False)
                End If
            Else
                Por("doknepost", UnvFormat.OeDokBroj(txtOrgEd.Text, DefSifDok, wBrDok.ToString))
                Return (False)
            End If
        End If

        Try
            ' A single item numbered 1 for the header article, with the same price used as
            ' document, stock and purchase price and the direction flag "V".
            ReDim RedNiza(0)
            With RedNiza(0)
                .STRBr = 1
                .STSifra_Art = txtSifraArt.Text
                .STKolic = wKolic
                .STDokCena = wCena
                .STMagCena = wCena
                .STNabCena = wCena
                .STVlIzl = "V"
                .STPTar = wSifTar
                .STPOsn = wPosn
                .STPOsnPren = wPosn
                .STDobav = ""
                .STDanDokCena = wDanDokCena
                .STDanMagCena = wDanMagCena
                .STCenaIznos = "N"
                .STKod_Danok = "D"
                .STKontrSer = ""
                .STTros = ""
                .STImeMat = ""
                .STEdMera = ""
                .STUces = 0

                ' An existing document keeps its loaded header and only its items are replaced; a
                ' new one gets a header built by SmestiVoBazaDokr.
                If wBrDok > 0 Then
                    If Not KojaDok.Podigni(txtOrgEd.Text, DefSifDok, wBrDok.ToString, "", "", PodigniOpcii.Postoecki, greska) Then
                        Por("doknepost", UnvFormat.OeDokBroj(txtOrgEd.Text, DefSifDok, wBrDok.ToString))
                        Return False
                    End If
                Else
                    SmestiVoBazaDokr(KojaDok, wKonto, wSifKup, txtOrgEd.Text, txtDatum.Value, wDanMagCena, wDanDokCena)
                End If

                KojaDok.Stavki = RedNiza

                ' Totals are recomputed from the new item before saving.
                KojaDok.NajdiSmestiZbirovi(wDanDokCena, wDanMagCena, "")

                KojaDok.Znak = 1
                If KojaDok.Zacuvaj(greska) Then
                    ' The number is read back after saving so a new document's number reaches the
                    ' grid through the ByRef parameter.
                    wBrDok = TxtVoInt(KojaDok.Broj_dok)
                    Return True
                Else
                    ' After a failed save the function reaches its end without a Return, so it
                    ' yields False, the default Boolean.
                    TekstPoraki.Text = TekstPoraki.Text + resTek.GetStrRob("nevneseno") + " za " + wSifKup
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
            TekstPoraki.Text = TekstPoraki.Text + resTek.GetStrRob("nevneseno") + " za " + wSifKup
            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' Fills a new document's header: ForsNov is set, the number comes from SledenBroj, customer,
    ''' date, account and price flags come from the arguments, the rate is 1, and the remaining
    ''' fields are blank or zero.
    ''' </summary>
    Private Sub SmestiVoBazaDokr( _
    ByVal KojDokr As BazaDokr, ByVal wKto As String, ByVal wSifKup As String, _
    ByVal SifOE As String, ByVal Datum As Date, ByVal wDanMagCena As String, _
    ByVal wDanDokCena As String)
        'ova parametrite se popolnuvaat od otkako kje se znae parametri
        With KojDokr
            .ForsNov = True
            .Sifra_oe = SifOE
            .Sifra_dok = DefSifDok

            .Broj_dok = .SledenBroj

            .Sifra_prim = ""
            .Imadodatna = ""
            .Broj_nal = 0
            .Identif_Br = ""
            .Ispratnica = ""
            .Opis = ""
            .Sifra_Kup = wSifKup   'ova e sifra na sebe
            .Sifra_Obj = ""
            .Datum_dok = Datum

            .Uces = 0
            .Kasa = 0
            .KasaPoDDV = 0
            .Rok = 0
            .Sifra_Pat = ""

            .SerBr = ""
            .Kto = wKto
            .Kurs = 1
            .KojaVal = ""

            .Marza = 0
            .Magvr = 0
            .MagVrDan = 0
            .Danok1 = 0
            .Danok2 = 0
            .Pdanok1 = 0
            .Pdanok2 = 0
            .PTrosok = 0
            .DanDokCena = wDanDokCena
            .DanMagCena = wDanMagCena
            .CenaIznos = ""
            .ProcMarza = 0
            .TekstPosle = ""
            .TekstPred = ""
            .Kod_Danok = ""

        End With
    End Sub

    ''' <summary>
    ''' On entering a row its quantity becomes the baseline for txtKolicina_Izlez, and the total
    ''' label is refreshed.
    ''' </summary>
    Private Sub lstStavki_VoNovaRedica(ByVal KojaRedica As Integer) Handles lstStavki.VoNovaRedica
        wBeseKolic = TxtVoDec(txtKolicina.Text)
        PresmSumaKolic()
    End Sub

    ''' <summary>
    ''' Re-sums kol across all rows rather than adjusting by the last change; for example, rows
    ''' holding 10 and 12.5 show 22.5.
    ''' </summary>
    Private Sub PresmSumaKolic()
        SumaKolic = 0
        With lstStavki
            For i As Integer = 1 To .BrojNaRedici
                SumaKolic = SumaKolic + TxtVoDec(.Pole("kol", i))
            Next
        End With
        lblSumaKolic.Text = SumaKolic.ToString
    End Sub


#End Region
End Class
