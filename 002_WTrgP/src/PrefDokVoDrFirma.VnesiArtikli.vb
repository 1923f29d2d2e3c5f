' Copies article master data and barcodes from the web service into the local database, and sends
' local documents to another database through the same service. VnesiArtikli picks one of two
' fetch modes from ZapisiKonfObjMatic. It saves each article through BazaArtikl and lists the
' saved codes in a one-column "prevz" table. In the first mode it also stores barcodes and reports
' the saved codes back to the service. VnesiBarKodovi runs the barcode step alone, and PratiDokum
' flags, reads, sends and then marks Dokr documents; all database work goes through the shared
' connection modPrv.cn.
Imports WTrgP.WebRefSrv

Partial Public Class PrefDokVoDrFirma
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

    ''' <summary>
    ''' Returns True only if every article save and every barcode insert succeeds; an early fetch or
    ''' report failure returns False at once.
    ''' </summary>
    Private Function VnesiArtikli() As Boolean
        Dim tst As Integer = 0
        Dim b As BazaArtikl = New BazaArtikl
        Dim Sifra As String
        Dim dsKatArt As DataSet = New DataSet
        Dim dsDrZaArt As DataSet = New DataSet
        Dim TabelaVrv As DataTable
        ' The day count comes from the form text box and is used only by the ZemiArtikli fetch
        ' path.
        Dim Vo_dena As Integer = Konv.TxtVoInt(txtBrDena.Text)
        Dim i, BrRedovi As Integer
        Dim NazMesto As String = ""
        Dim ds As New DataSet
        Dim Gr As Greski
        ' Must run before the save loop, because DodajVoDataSet looks up the "prevz" table and its
        ' "Sifra" column by name.
        FormirajDataSet(ds, TabelaVrv)
        Dim Popravi_kategorii As Boolean
        Try
            Dim Servis As New WTrgP.WebRefSrv.wTrgSrv
            ' A positive ZapisiKonfObjMatic selects the per-object mode, which fills both the
            ' article set and the barcode set and passes NazMesto. Zero or less fetches only
            ' articles by day count, so dsDrZaArt stays empty in that mode.
            If ZapisiKonfObjMatic > 0 Then
                If Servis.ZemiArtikliPoNovo(dsKatArt, dsDrZaArt, TekParam.ImeOvojObj, NazMesto) = False Then
                    System.Windows.Forms.MessageBox.Show("NE DOBIV ARTIKLI")
                    Return False
                End If
            Else
                If Servis.ZemiArtikli(dsKatArt, Vo_dena) = False Then
                    System.Windows.Forms.MessageBox.Show("NE DOBIV ARTIKLI")
                    Return False
                End If
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message)
            Return False
        End Try

        ' The progress bar maximum equals the row count, but the loop sets Value to i, so with 250
        ' rows it stops at 249 while the label reads "250/250".
        BrRedovi = dsKatArt.Tables(0).Rows.Count
        Me.stsKatArt.Maximum = BrRedovi
        Me.stsKatArt.Value = 0
        Try
            With dsKatArt.Tables(0)
                ' The result starts as True and a failed save only flips it to False, so the
                ' remaining rows are still processed.
                VnesiArtikli = True
                For i = 0 To .Rows.Count - 1
                    tst += 1
                    Sifra = .Rows(i).Item("Sifra_Art").ToString
                    lblTekArt.Text = Sifra
                    ' DoEvents lets the label and progress bar repaint during a long import; it
                    ' also lets other UI events run mid-loop.
                    System.Windows.Forms.Application.DoEvents()
                    ' The same BazaArtikl instance is reused for every row, and Podigni is called
                    ' with the row's code before any field is overwritten; its result is kept in
                    ' Popravi_kategorii.
                    If b.Podigni(Sifra, PodigniOpcii.PostoiNepostoi, Gr) = True Then
                        Popravi_kategorii = True
                    Else
                        Popravi_kategorii = False
                    End If

                    b.ImeArt = Konv.ObjVoStr(.Rows(i).Item("ImeArt"))
                    b.EdM = Konv.ObjVoStr(.Rows(i).Item("EdMera"))
                    b.AltIme = Konv.ObjVoStr(.Rows(i).Item("Alt_ime"))
                    b.Sifra_podg = Konv.ObjVoStr(.Rows(i).Item("Sifra_podg"))
                    b.Sifra_Tar = Konv.ObjVoStr(.Rows(i).Item("Sifra_Tar"))
                    b.Kto = Konv.ObjVoStr(.Rows(i).Item("Kto"))
                    b.SMatUsl = Konv.ObjVoStr(.Rows(i).Item("SMatUsl"))
                    b.DrgPodel = Konv.ObjVoStr(.Rows(i).Item("Sifra_Drg"))
                    b.KolkuDrg = CSng(Konv.ObjVoDec(.Rows(i).Item("KolkuDrg")))
                    b.Drugo1 = Konv.ObjVoStr(.Rows(i).Item("Drugo1"))
                    b.Drugo2 = Konv.ObjVoStr(.Rows(i).Item("Drugo2"))
                    b.Drugo3 = Konv.ObjVoStr(.Rows(i).Item("Drugo3"))
                    b.Drugo4 = Konv.ObjVoStr(.Rows(i).Item("Drugo4"))
                    b.Drugo5 = Konv.ObjVoStr(.Rows(i).Item("Drugo5"))
                    ' Each imported article gets a one-element barcode array built from the row's
                    ' Nom column.
                    Dim bbb(0) As ABarKod
                    bbb(0).Nom = Konv.ObjVoStr(.Rows(i).Item("Nom"))
                    b.BarKodovi = bbb
                    b.Fakturna = Konv.ObjVoDec(.Rows(i).Item("Fakturna"))
                    b.Dogcena = Konv.ObjVoDec(.Rows(i).Item("DogCena"))
                    b.Malcena = Konv.ObjVoDec(.Rows(i).Item("MalCena"))
                    b.Gotcena = Konv.ObjVoDec(.Rows(i).Item("GotCena"))
                    b.Specena = Konv.ObjVoDec(.Rows(i).Item("SpeCena"))
                    b.Marza = Konv.ObjVoDec(.Rows(i).Item("Proc_Marza"))
                    b.SMin_Sost = Konv.ObjVoDec(.Rows(i).Item("SMin_Sost"))
                    b.SMax_Sost = Konv.ObjVoDec(.Rows(i).Item("SMax_Sost"))
                    b.SOpt_Sost = Konv.ObjVoDec(.Rows(i).Item("SOpt_Sost"))
                    b.Lokacija = Konv.ObjVoStr(.Rows(i).Item("Lokacija"))
                    b.Imabroevi = Konv.ObjVoInt(.Rows(i).Item("ImaBroevi"))
                    b.Imakomerc = Konv.ObjVoInt(.Rows(i).Item("ImaKomerc"))
                    b.Tezina = CSng(Konv.ObjVoDec(.Rows(i).Item("Tezina")))
                    b.PopusMar = Konv.ObjVoStr(.Rows(i).Item("PopusMar"))
                    b.AltSifra = Konv.ObjVoStr(.Rows(i).Item("Alt_Sifra"))
                    b.Iskluci = Konv.ObjVoStr(.Rows(i).Item("Iskluci"))
                    b.SpecRabat = Konv.ObjVoDec(.Rows(i).Item("SpecRabat"))
                    b.SpecRabatOd = Konv.ObjVoDate(.Rows(i).Item("SpecRabatOd"))
                    b.SpecRabatDo = Konv.ObjVoDate(.Rows(i).Item("SpecRabatDo"))
                    b.BrutoTezina = Konv.ObjVoDec(.Rows(i).Item("BTezina"))
                    b.Volumen = Konv.ObjVoDec(.Rows(i).Item("Volumen"))
                    b.RabatDali = Konv.ObjVoStr(.Rows(i).Item("Rabat_Dali"))
                    b.SodrziEd = Konv.ObjVoDec(.Rows(i).Item("SodrziEd"))
                    b.ProcAlkoh = Konv.ObjVoDec(.Rows(i).Item("ProcAlk"))
                    b.RokKontrDali = Konv.ObjVoStr(.Rows(i).Item("RokKontrDali"))
                    b.ProveriIstBarKod = DaNe.Ne
                    ' Every article saved in this run gets the same NazMesto value in Prenesen.
                    b.Prenesen = NazMesto
                    ' Only codes that saved successfully go into the prevz table, so only those
                    ' are reported back to the service later.
                    If b.Zacuvaj(Gr) = True Then
                        DodajVoDataSet(ds, TabelaVrv, Sifra)
                    Else
                        VnesiArtikli = False
                    End If
                    stsKatArt.Value = i
                    lblStsArt.Text = (i + 1).ToString & "/" & BrRedovi.ToString
                Next i
            End With
        Catch ex As Exception
            VnesiArtikli = False
            MsgBox(ex.Message)
        End Try
        ' Barcodes are stored only in the per-object mode, because only ZemiArtikliPoNovo fills
        ' dsDrZaArt.
        If ZapisiKonfObjMatic > 0 Then
            BrRedovi = dsDrZaArt.Tables(0).Rows.Count
            Me.stsDrZaArt.Maximum = BrRedovi
            Me.stsDrZaArt.Value = 0
            tst = 0
            ' One stored-procedure command is built once and reused; its parameters are cleared
            ' for each row.
            Dim cmdBarKod As New SqlClient.SqlCommand
            With cmdBarKod
                .Connection = modPrv.cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ZacuvajABarKod"
            End With
            With dsDrZaArt.Tables(0)
                For i = 0 To .Rows.Count - 1
                    ' The try sits inside the loop, so a failing barcode row marks the result
                    ' False and the loop moves on to the next row.
                    Try
                        tst += 1
                        Sifra = .Rows(i).Item("Sifra_Art").ToString
                        Dim Barkod As String = .Rows(i).Item("Nom").ToString
                        Dim Artpodg As String = Konv.ObjVoStr(.Rows(i).Item("Drugo2").ToString)
                        lblTekDok.Text = Sifra & "/" & Barkod
                        System.Windows.Forms.Application.DoEvents()
                        With cmdBarKod
                            .Parameters.Clear()
                            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", Sifra))
                            .Parameters.Add(New SqlClient.SqlParameter("@Nom", Barkod))
                            ' An empty Drugo2 is sent as DBNull, so the procedure receives NULL
                            ' rather than an empty string.
                            .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", IIf(Artpodg = "", DBNull.Value, Artpodg)))
                            .ExecuteNonQuery()
                        End With
                        stsDrZaArt.Value = i
                        lblStsDok.Text = (i + 1).ToString & "/" & BrRedovi.ToString
                    Catch ex As Exception
                        VnesiArtikli = False
                        MsgBox(ex.Message)
                    End Try
                Next
            End With
        End If
        ' Reporting happens only in the per-object mode and only when at least one article was
        ' saved; with zero saved rows the service is not called.
        If ZapisiKonfObjMatic > 0 Then
            If ds.Tables(TabelaVrv.TableName).Rows.Count > 0 Then
                Try
                    Dim IspratenMatic As Integer = 0
                    Dim S As New WebRefSrv.wTrgSrv
                    ' The service gets the prevz dataset, this object's name and the table name
                    ' "katart", and returns a count through IspratenMatic.
                    If S.OznaciPreneseniMatic(ds, TekParam.ImeOvojObj, "katart", IspratenMatic) = False Then
                        System.Windows.Forms.MessageBox.Show("GRESKA PRI OZNACUVANJE NA PRENESENI ARTIKLI")
                        Return False
                    Else
                        ' The label shows the service count against the local count, for example
                        ' "O48/50" when the service confirmed 48 of 50 saved codes.
                        Me.lblStsArt.Text = "O" & IspratenMatic.ToString & "/" & ds.Tables(TabelaVrv.TableName).Rows.Count.ToString
                        System.Windows.Forms.Application.DoEvents()
                    End If
                Catch ex As Exception
                    System.Windows.Forms.MessageBox.Show(ex.Message)
                    Return False
                End Try
            End If
        End If
    End Function
    ''' <summary>
    ''' Only the name of Tabela1 is used: Tables.Add(String) creates a separate table with that
    ''' name, and all later access goes through dsPrevz.Tables(name).
    ''' </summary>
    Private Sub FormirajDataSet(ByRef dsPrevz As DataSet, ByRef Tabela1 As DataTable)
        Dim TabelaCol1 As DataColumnCollection
        Tabela1 = New DataTable("prevz")
        dsPrevz.Tables.Add(Tabela1.TableName)
        With dsPrevz.Tables(Tabela1.TableName)
            TabelaCol1 = .Columns
            TabelaCol1.Add("Sifra", GetType(System.String))
        End With
    End Sub
    ''' <summary>
    ''' Appends one row holding the article code to the named table in the dataset; the Tabela1
    ''' parameter is used only for its TableName.
    ''' </summary>
    Private Sub DodajVoDataSet(ByRef dsPrevz As DataSet, ByRef Tabela1 As DataTable, ByVal Sifra As String)
        Dim Redica As DataRow
        Redica = dsPrevz.Tables(Tabela1.TableName).NewRow
        Redica.Item("Sifra") = Sifra
        dsPrevz.Tables(Tabela1.TableName).Rows.Add(Redica)
    End Sub
    ''' <summary>
    ''' Fetches barcodes changed within the given day count and stores each one through
    ''' sp_ZacuvajABarKod. It returns True unless the fetch fails or any row throws.
    ''' </summary>
    Private Function VnesiBarKodovi() As Boolean
        Dim Sifra As String
        Dim Barkod, Artpodg As String
        Dim dsDrZaArt As DataSet = New DataSet
        Dim Vo_dena As Integer = Konv.TxtVoInt(txtBrDena.Text)
        Dim j, BrRedovi As Integer
        Dim ok As Boolean
        Dim tst As Integer = 0
        Dim cmdBarKod As New SqlClient.SqlCommand
        Try
            Dim Servis As New WTrgP.WebRefSrv.wTrgSrv
            If Servis.ZemiBarKodovi(dsDrZaArt, Vo_dena) = False Then
                System.Windows.Forms.MessageBox.Show("NE DOBIV BAR KODOVI")
                Return False
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message)
            Return False
        End Try

        BrRedovi = dsDrZaArt.Tables(0).Rows.Count
        Me.stsDrZaArt.Maximum = BrRedovi
        Me.stsDrZaArt.Value = 0

        With cmdBarKod
            .Connection = modPrv.cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_ZacuvajABarKod"
        End With
        With dsDrZaArt.Tables(0)
            ' The result is set True only after a successful fetch; each row failure clears it,
            ' and processing continues.
            VnesiBarKodovi = True
            For j = 0 To .Rows.Count - 1
                Try
                    tst += 1
                    Sifra = .Rows(j).Item("Sifra_Art").ToString
                    Barkod = .Rows(j).Item("Nom").ToString
                    Artpodg = Konv.ObjVoStr(.Rows(j).Item("Drugo2").ToString)
                    lblTekDok.Text = Sifra & "/" & Barkod
                    System.Windows.Forms.Application.DoEvents()
                    With cmdBarKod
                        .Parameters.Clear()
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", Sifra))
                        .Parameters.Add(New SqlClient.SqlParameter("@Nom", Barkod))
                        .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", IIf(Artpodg = "", DBNull.Value, Artpodg)))
                        .ExecuteNonQuery()
                    End With
                    stsDrZaArt.Value = j
                    lblStsDok.Text = (j + 1).ToString & "/" & BrRedovi.ToString
                Catch ex As Exception
                    VnesiBarKodovi = False
                    MsgBox(ex.Message)
                End Try
            Next
        End With
    End Function
    ''' <summary>
    ''' Calls sp_OznPratenaNarac with the unit, order code and order number; any database error goes
    ''' to the caller.
    ''' </summary>
    Private Sub OznaciPratenaNar(ByVal Sifra_OE As String, ByVal Sifra_nar As String, ByVal Broj_Nar As String)
        Dim cmd As New SqlClient.SqlCommand
        With cmd
            .Connection = modPrv.cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_OznPratenaNarac"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Sifra_OE))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", Sifra_nar))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar", Broj_Nar))
            .ExecuteNonQuery()
        End With
    End Sub
    ''' <summary>
    ''' Works in two phases: an UPDATE flags eligible Dokr rows with 'T', then headers and items
    ''' carrying that flag are read and sent together. The per-document status returned by the
    ''' service decides whether each one is marked as sent.
    ''' </summary>
    Private Function PratiDokum(ByVal NajdiKoiDokOdKonfig As SrvKonfObj.NasKonfDokPrenDrBaza) As Boolean
        Dim StatusNar, org_oe, Sifra_Dok, Broj_Dok, Sifra_Prim, ImaDod, OpisProblem As String
        Dim Prakaj As Boolean = False
        Dim brprenesen, brproblem, brvekeprenesen As Integer
        Dim dsMatGlv As DataSet = New DataSet
        Dim dsMatStavki As DataSet = New DataSet
        Dim dsProblem As DataSet = New DataSet
        Dim cmd As New SqlClient.SqlCommand
        Dim da As New SqlClient.SqlDataAdapter
        Dim i As Integer
        lblNar.Text = modPrv.resTek.GetStrRob("p-matdok")
        Try
            ' Eligible rows are not yet 'D', have ImaDodatna NULL, empty, a single space or 'D',
            ' and are dated on or before the chosen date.
            Dim QueryStr As String = "UPDATE Dokr SET PrenDrFirma='T'" & _
                " WHERE (PrenDrFirma IS NULL OR PrenDrFirma<>'D')" & _
                " AND (ImaDodatna IS NULL OR ImaDodatna IN ('', ' ', 'D'))" & _
                " AND Datum_Dok<=@DatDo "
            ' Numeric config filters apply only when above zero and are joined into the SQL text;
            ' the customer code goes through a parameter.
            If NajdiKoiDokOdKonfig.ISifra_Oe > 0 Then QueryStr = QueryStr & " AND Sifra_OE = " & NajdiKoiDokOdKonfig.ISifra_Oe
            If NajdiKoiDokOdKonfig.ISifra_Dok > 0 Then QueryStr = QueryStr & " AND Sifra_Dok = " & NajdiKoiDokOdKonfig.ISifra_Dok
            If NajdiKoiDokOdKonfig.ISifra_Kup <> "" Then QueryStr = QueryStr & " AND Sifra_Kup = @Sifra_Kup"
            ' When no object is configured, the UPDATE keeps only rows with no object or object 0,
            ' so object-specific documents are not flagged.
            If NajdiKoiDokOdKonfig.ISifra_Obj > 0 Then
                QueryStr = QueryStr & " AND Sifra_obj = " & NajdiKoiDokOdKonfig.ISifra_Obj
            Else
                QueryStr = QueryStr & " AND (Sifra_Obj IS NULL OR Sifra_Obj=0) "
            End If
            With cmd
                .Connection = modPrv.cn
                .CommandType = CommandType.Text
                .CommandText = QueryStr
                .Parameters.Add(New SqlClient.SqlParameter("@DatDo", VoSqlDatMe(txtDatDo.Value)))
                If NajdiKoiDokOdKonfig.ISifra_Kup <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", NajdiKoiDokOdKonfig.ISifra_Kup))
                .ExecuteNonQuery()
            End With
            ' The SELECT filters only on the 'T' flag and the date, not on the config filters.
            ' Every row carrying 'T' on or before that date is read, whichever filter flagged it.
            QueryStr = "SELECT DokrID, Sifra_oe, Sifra_Dok, Broj_Dok, Sifra_Prim, ImaDodatna, Identif_br, Ispratnica, Opis, Sifra_kup, Sifra_obj, Datum_Dok, Uces, Kasa, Rok, Sifra_Pat, " & _
            "Kto, KojaVal, Kurs, DanDokCena, DanMagCena, TekstPosle, TekstPred, Sifra_Mest, KasaPoDDV, Usluzna, Spremil, Toc200 " & _
            "FROM Dokr "
            ' The same WHERE text is reused in the item subquery, so the items match exactly the
            ' headers read here.
            Dim pom1 As String = "WHERE PrenDrFirma ='T' AND Datum_Dok<=@DatDo "
            QueryStr = QueryStr & pom1 & " ORDER BY VlIzl DESC, DokrID ASC"
            With cmd
                .CommandText = QueryStr
            End With
            ' The command keeps its parameter collection from the UPDATE, which supplies @DatDo to
            ' both SELECTs.
            da.SelectCommand = cmd
            da.Fill(dsMatGlv)
            Me.lblStatus.Text = "Spremeni " & dsMatGlv.Tables(0).Rows.Count & " dokumenti"
            System.Windows.Forms.Application.DoEvents()
            ' With no flagged headers the method returns True without calling the service.
            If dsMatGlv.Tables(0).Rows.Count > 0 Then
                stsNar.Maximum = dsMatGlv.Tables(0).Rows.Count
                cmd.CommandText = "SELECT S.Sifra_oe, S.Sifra_Dok, S.Broj_DOk, S.Sifra_Prim, S.ImaDodatna, S.Rbr, S.Sifra_Art, S.Kolic, S.DokCena, S.MagCena, S.NabCena, " & _
                        "S.POsnPren, S.POsn, S.PTar, S.Uces, S.DanDokCena, S.DanMagCena, S.CenaIznos, S.Kod_danok, S.Tros, S.ImeMat, S.EdMera, S.KontrSer, " & _
                        "A.Alt_Sifra " & _
                        "FROM Stavr S INNER JOIN KatArt A ON S.Sifra_Art=A.Sifra_Art WHERE S.DokrID IN (SELECT DokrID FROM Dokr " & pom1 & ") " & _
                        "ORDER BY S.DokrID, S.DokID"
                da.SelectCommand = cmd
                da.Fill(dsMatStavki)
            Else
                Me.lblTekNar.Text = "0/0"
                Return True
            End If
            lblStatus.Text = lblStatus.Text & " i " & dsMatStavki.Tables(0).Rows.Count & " stavki"
            System.Windows.Forms.Application.DoEvents()
            Dim MatSrv As New WTrgP.WebRefSrv.wTrgSrv
            ' The proxy Timeout is in milliseconds, so 500000 allows 500 seconds for the upload.
            MatSrv.Timeout = 500000
            Me.lblStatus.Text = "PRAKAM " & dsMatGlv.Tables(0).Rows.Count & " dok./" & dsMatStavki.Tables(0).Rows.Count & " stavki"
            System.Windows.Forms.Application.DoEvents()
            ' The service receives headers, items and the target settings from the config. It
            ' fills dsProblem with one status row per document, and that table is read below.
            Prakaj = MatSrv.PratiDokumVoDrBaza(dsMatGlv, dsMatStavki, dsProblem, _
                            NajdiKoiDokOdKonfig.PImeBaza, _
                            NajdiKoiDokOdKonfig.PSifra_Oe, _
                            NajdiKoiDokOdKonfig.PSifra_Dok, _
                            NajdiKoiDokOdKonfig.PSifra_Kup, _
                            NajdiKoiDokOdKonfig.PGolMal)
            Me.lblTekNar.BackColor = Color.AntiqueWhite
            For i = 0 To dsProblem.Tables(0).Rows.Count - 1
                StatusNar = Konv.ObjVoStr(dsProblem.Tables(0).Rows(i).Item("Status"))
                org_oe = Konv.ObjVoStr(dsProblem.Tables(0).Rows(i).Item("Sifra_oe"))
                Sifra_Dok = Konv.ObjVoStr(dsProblem.Tables(0).Rows(i).Item("Sifra_dok"))
                Broj_Dok = Konv.ObjVoStr(dsProblem.Tables(0).Rows(i).Item("Broj_Dok"))
                Sifra_Prim = Konv.ObjVoStr(dsProblem.Tables(0).Rows(i).Item("Sifra_Prim"))
                ImaDod = Konv.ObjVoStr(dsProblem.Tables(0).Rows(i).Item("ImaDodatna"))
                OpisProblem = Konv.ObjVoStr(dsProblem.Tables(0).Rows(i).Item("Opis"))
                Me.lblTekNar.Text = UnvFormat.OeDokBroj(org_oe, Sifra_Dok, Broj_Dok)
                System.Windows.Forms.Application.DoEvents()
                ' "N" counts a problem and only logs it. "P" marks the document as sent, counts it
                ' as already transferred and logs it with a fixed text. Any other status marks it
                ' sent and counts it as transferred.
                If StatusNar = "N" Or StatusNar = "P" Then
                    If StatusNar = "N" Then
                        brproblem += 1
                    Else
                        OznaciPrateniDok(org_oe, Sifra_Dok, Broj_Dok, Sifra_Prim, ImaDod)
                        brvekeprenesen += 1
                        OpisProblem = "Veke bese vnesen"
                    End If
                    DodajProblemi(org_oe, Sifra_Dok, Broj_Dok, Sifra_Prim, StatusNar, OpisProblem)
                Else
                    OznaciPrateniDok(org_oe, Sifra_Dok, Broj_Dok, Sifra_Prim, ImaDod)
                    brprenesen += 1
                End If
                stsNar.Value = i + 1
                System.Windows.Forms.Application.DoEvents()
            Next i
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message)
            ' Setting Prakaj to True makes the method return False after an exception at any step.
            Prakaj = True
        End Try
        Return Not Prakaj
    End Function
    Private Sub OznaciPrateniDok(ByVal Sifra_OE As String, ByVal Sifra_Dok As String, ByVal Broj_Dok As String, ByVal Sifra_Prim As String, ByVal ImaDod As String)
        Dim cmd As New SqlClient.SqlCommand
        With cmd
            .Connection = modPrv.cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_OznPrateniDok"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Sifra_OE))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Sifra_Dok))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Broj_Dok))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", IIf(Sifra_Prim = "", DBNull.Value, Sifra_Prim)))
            .Parameters.Add(New SqlClient.SqlParameter("@ImaDodatna", IIf(ImaDod = "", DBNull.Value, ImaDod)))
            .Parameters.Add(New SqlClient.SqlParameter("@Prenesen", "F"))
            .ExecuteNonQuery()
        End With
    End Sub
End Class
