' Imports customer sites, articles and barcodes from the wTrgSrv web service into the local
' database, updating progress bars and labels as it goes. Each import fetches a DataSet, walks its
' first table row by row, copies columns onto a reused business object (BazaKObj or BazaArtikl)
' and saves it. The code of each saved row goes into a one-column "prevz" table built by
' FormirajDataSet and filled by DodajVoDataSet. When ZapisiKonfObjMatic is positive, the "PoNovo"
' fetch calls are used, and afterwards that table is sent back through OznaciPreneseniMatic so the
' service can mark those records. Barcode rows bypass the business objects and go straight to the
' stored procedure sp_ZacuvajABarKod over the shared connection cn, which must already be open.
Partial Public Class PrefCentrala
    Inherits System.Windows.Forms.Form
#Region " Windows Form Designer generated code "

#End Region

    ''' <summary>
    ''' Returns False when the fetch fails, when any save fails, when the loop throws, or when
    ''' marking fails. Otherwise it returns True. Because the Try wraps the whole For, an exception
    ''' stops the remaining rows, while a failed Zacuvaj only skips that row.
    ''' </summary>
    Private Function VnesiKObjekti() As Boolean
        Dim rez As Integer = 0
        ' One instance is reused for every row. GrupirajMalAd is fixed for the whole call, so in
        ' "N" mode the extended properties are never assigned and keep whatever BazaKObj starts
        ' with.
        Dim Objekt As New BazaKObj
        Dim dsObj As New DataSet
        Dim brKupObj As Integer
        Dim i As Integer
        Dim n As Integer
        Dim brDenPodat As Integer
        Dim ImePCProm As String = ""
        Dim tabelaPrevzeti As DataTable
        Dim dsPrevzeti As New DataSet
        Dim Sifra_Kup As String
        Dim Sifra_Obj As String
        Dim greska As Greski
        VnesiKObjekti = False
        Dim GrupirajMalAd As String

        ' The day count only reaches the service in the non-matic branch (ZemiObjekti). The PoNovo
        ' call does not take it.
        brDenPodat = TxtVoInt(txtBrDena.Text)
        FormirajDataSet(dsPrevzeti, tabelaPrevzeti)

        ' The flag is sent to ZemiObjekti and also decides whether the loop below reads the
        ' extended columns. Checking chSamoOsnPod turns it to "N".
        GrupirajMalAd = "D"
        If chSamoOsnPod.Checked = True Then GrupirajMalAd = "N"

        Try
            Dim wSrv As New WebRefSrv.wTrgSrv

            ' A positive ZapisiKonfObjMatic selects the fetch by TekParam.ImeOvojObj plus the
            ' marking step at the end. Otherwise rows come from ZemiObjekti using the day count,
            ' and nothing is marked.
            If ZapisiKonfObjMatic > 0 Then
                If Not wSrv.ZemiObjektiPoNovo(dsObj, TekParam.ImeOvojObj, ImePCProm) Then
                    MessageBox.Show("NE DOBIV OBJEKTI")
                    Return False
                End If
            Else
                If Not wSrv.ZemiObjekti("", dsObj, brDenPodat, GrupirajMalAd, "", "") Then
                    MessageBox.Show("NE DOBIV Objekti")
                    Return False
                End If

            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try


        ' The bar's Maximum is the row count, but Value is later set to the zero-based n. With 10
        ' rows it therefore ends at 9. With 0 rows the loop never runs, the function returns True,
        ' and marking is skipped because prevz stays empty.
        brKupObj = dsObj.Tables(0).Rows.Count
        stsKomint.Maximum = brKupObj
        stsKomint.Value = 0
        ' The result is set True before the loop so that a failed save can lower it without
        ' stopping the import.
        VnesiKObjekti = True
        Try
            With dsObj.Tables(0)
                For n = 0 To .Rows.Count - 1
                    rez = rez + 1
                    Sifra_Kup = .Rows(n)("Sifra_Kup").ToString
                    Sifra_Obj = ObjVoStr(.Rows(n)("Sifra_Obj"))
                    lblTekKom.Text = Sifra_Kup
                    ' DoEvents lets the label and bar repaint during a long import. It also lets
                    ' other form events run while the loop is in progress.
                    Application.DoEvents()
                    Objekt.Sifra_Kup = Sifra_Kup
                    Objekt.Sifra_Obj = Sifra_Obj
                    Objekt.ImeObj = ObjVoStr(.Rows(n)("ImeObj"))
                    Objekt.Adresa = ObjVoStr(.Rows(n)("Adresa"))
                    Objekt.SMesto = ObjVoStr(.Rows(n)("SMesto"))
                    Objekt.Posta = ObjVoStr(.Rows(n)("Posta"))
                    Objekt.Telefon = ObjVoStr(.Rows(n)("Telefon"))
                    Objekt.TelMobil = ObjVoStr(.Rows(n)("TelMobil"))
                    Objekt.Kontakt = ObjVoStr(.Rows(n)("Kontakt"))
                    If GrupirajMalAd = "D" Then
                        Objekt.ImeObj2 = ObjVoStr(.Rows(n)("ImeObj2"))
                        Objekt.Adresa2 = ObjVoStr(.Rows(n)("Adresa2"))
                        Objekt.Zemja = ObjVoStr(.Rows(n)("Zemja"))
                        Objekt.Telefon1 = ObjVoStr(.Rows(n)("Tel1"))
                        Objekt.Fax = ObjVoStr(.Rows(n)("Fax"))
                        Objekt.EMail = ObjVoStr(.Rows(n)("EMail"))
                        Objekt.Sifra_Pat = ObjVoStr(.Rows(n)("Sifra_Pat"))
                        Objekt.Sifra_Pat2 = ObjVoStr(.Rows(n)("Sifra_Pat2"))
                        Objekt.Sifra_grad = ObjVoStr(.Rows(n)("Sifra_Grad"))
                        Objekt.TipKup = ObjVoStr(.Rows(n)("TipKup"))
                        Objekt.Sifra_Reg = ObjVoStr(.Rows(n)("Sifra_Reg"))
                        Objekt.Sifra_KD1 = ObjVoStr(.Rows(n)("KDrugo1"))
                        Objekt.Sifra_KD2 = ObjVoStr(.Rows(n)("KDrugo2"))
                        Objekt.Sifra_KD3 = ObjVoStr(.Rows(n)("KDrugo3"))
                        Objekt.Sifra_KD4 = ObjVoStr(.Rows(n)("KDrugo4"))
                        Objekt.Sifra_Nivo = ObjVoStr(.Rows(n)("Sifra_Nivo"))
                        Objekt.Zabeleska = ObjVoStr(.Rows(n)("Zabeleska"))
                        Objekt.Aktiven = ObjVoStr(.Rows(n)("Aktiven"))
                        Objekt.BrProdM = ObjVoInt(.Rows(n)("BrProdMesta"))
                        Objekt.BrAktProdM = ObjVoInt(.Rows(n)("BrAktProdMesta"))
                    End If

                    ' ImePCProm starts as "" and is passed to ZemiObjektiPoNovo before being
                    ' stored on every saved object.
                    Objekt.Prenesen = ImePCProm
                    If Objekt.Zacuvaj(greska) Then
                        ' The code recorded for marking is the customer code followed by
                        ' SrediSifra(Sifra_Obj, 3). Sifra_Kup is overwritten only after the label
                        ' has already shown the plain value.
                        Sifra_Kup = Sifra_Kup & TekProm.SrediSifra(Sifra_Obj, 3)
                        DodajVoDataSet(dsPrevzeti, tabelaPrevzeti, Sifra_Kup)
                    Else
                        ' A row that fails to save is not added to prevz, so it is never sent for
                        ' marking.
                        VnesiKObjekti = False
                    End If
                    stsKomint.Value = n
                    lblStsKom.Text = CStr(n + 1) & "/" & CStr(brKupObj)
                Next
            End With
        Catch ex As Exception
            ' Rows saved before the exception are still in prevz and are still marked below.
            VnesiKObjekti = False
            MsgBox(ex.Message)
        End Try
        ' Marking runs only in matic mode and only when at least one row was saved. The label then
        ' reads "O" + marked count + "/" + sent count, e.g. "O12/15" when the service reports 12
        ' of 15 codes.
        If ZapisiKonfObjMatic > 0 Then
            If dsPrevzeti.Tables(tabelaPrevzeti.TableName).Rows.Count > 0 Then
                Dim BrOznac As Integer
                Try
                    BrOznac = 0
                    Dim wSrv As New WebRefSrv.wTrgSrv
                    If Not wSrv.OznaciPreneseniMatic(dsPrevzeti, TekParam.ImeOvojObj, "kobjekti", BrOznac) Then
                        MessageBox.Show("GRESKA PRI OZNACUVANJE NA PRENESENI OBJEKTI")
                        Return False
                    End If
                    lblStsKom.Text = "O" & BrOznac.ToString & "/" & dsPrevzeti.Tables(tabelaPrevzeti.TableName).Rows.Count.ToString
                    Application.DoEvents()
                Catch ex As Exception
                    MessageBox.Show(ex.Message)
                    Return False
                End Try
            End If
        End If
    End Function
    ''' <summary>
    ''' Follows the same fetch, save and mark sequence as VnesiKObjekti, with one addition. In matic
    ''' mode it also writes the barcode rows returned in dsDrg, between the article loop and the
    ''' marking step.
    ''' </summary>
    Private Function VnesiArtikli() As Boolean
        Dim rez As Integer = 0
        Dim Artikal As New BazaArtikl
        Dim dsArt As New DataSet
        Dim dsDrg As New DataSet
        Dim brZapisi As Integer
        Dim i As Integer
        Dim n As Integer
        Dim brDenPodat As Integer
        Dim ImePCProm As String = ""
        Dim tabelaPrevzeti As DataTable
        Dim dsPrevzeti As New DataSet
        Dim Sifra_Art As String
        Dim greska As Greski
        Dim shm As Boolean
        Dim abk() As ABarKod
        Dim ok As Boolean

        VnesiArtikli = False

        brDenPodat = TxtVoInt(txtBrDena.Text)
        FormirajDataSet(dsPrevzeti, tabelaPrevzeti)
        Try
            Dim wSrv As New WebRefSrv.wTrgSrv
            If ZapisiKonfObjMatic > 0 Then
                ' Only this call fills dsDrg. The barcode phase below runs under the same
                ' ZapisiKonfObjMatic condition, so it never reads an unfilled dataset.
                If Not wSrv.ZemiArtikliPoNovo(dsArt, dsDrg, TekParam.ImeOvojObj, ImePCProm) Then
                    MessageBox.Show("NE DOBIV ARTIKLI")
                    Return False
                End If
            Else
                If Not wSrv.ZemiArtikli(dsArt, brDenPodat) Then
                    MessageBox.Show("NE DOBIV ARTIKLI")
                    Return False
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        brZapisi = dsArt.Tables(0).Rows.Count
        stsKatArt.Maximum = brZapisi
        stsKatArt.Value = 0
        VnesiArtikli = True
        Try
            With dsArt.Tables(0)
                For n = 0 To .Rows.Count - 1
                    rez = rez + 1
                    Sifra_Art = .Rows(n)("Sifra_Art").ToString
                    lblTekArt.Text = Sifra_Art
                    Application.DoEvents()
                    ' Artikal is a single instance reused across rows. Podigni with
                    ' PodigniOpcii.PostoiNepostoi is called on it for the row's code before the
                    ' columns below are copied onto it.
                    ok = Artikal.Podigni(Sifra_Art, PodigniOpcii.PostoiNepostoi, greska)
                    If ok Then
                        shm = True
                    Else
                        shm = False
                    End If

                    Artikal.ImeArt = ObjVoStr(.Rows(n)("ImeArt"))
                    Artikal.EdM = ObjVoStr(.Rows(n)("EdMera"))
                    Artikal.AltIme = ObjVoStr(.Rows(n)("Alt_ime"))
                    Artikal.Sifra_podg = ObjVoStr(.Rows(n)("Sifra_podg"))
                    Artikal.Sifra_Tar = ObjVoStr(.Rows(n)("Sifra_Tar"))
                    Artikal.Kto = ObjVoStr(.Rows(n)("Kto"))
                    Artikal.SMatUsl = ObjVoStr(.Rows(n)("SMatUsl"))
                    Artikal.DrgPodel = ObjVoStr(.Rows(n)("Sifra_Drg"))
                    Artikal.KolkuDrg = ObjVoDec(.Rows(n)("KolkuDrg"))
                    Artikal.Drugo1 = ObjVoStr(.Rows(n)("Drugo1"))
                    Artikal.Drugo2 = ObjVoStr(.Rows(n)("Drugo2"))
                    Artikal.Drugo3 = ObjVoStr(.Rows(n)("Drugo3"))
                    Artikal.Drugo4 = ObjVoStr(.Rows(n)("Drugo4"))
                    Artikal.Drugo5 = ObjVoStr(.Rows(n)("Drugo5"))

                    ' ReDim without Preserve allocates a fresh one-element array for each row.
                    ' Each article is therefore saved with exactly one barcode, the row's Nom, and
                    ' never shares the array with the previous article.
                    ReDim abk(0)
                    abk(0).Nom = ObjVoStr(.Rows(n)("Nom"))

                    Artikal.BarKodovi = abk
                    ' Price columns are copied only when wNePrevzCeniArt is "D". Otherwise the
                    ' five price properties are left as they are on the object.
                    If wNePrevzCeniArt = "D" Then
                        Artikal.Fakturna = ObjVoDec(.Rows(n)("Fakturna"))
                        Artikal.Dogcena = ObjVoDec(.Rows(n)("DogCena"))
                        Artikal.Malcena = ObjVoDec(.Rows(n)("MalCena"))
                        Artikal.Gotcena = ObjVoDec(.Rows(n)("GotCena"))
                        Artikal.Specena = ObjVoDec(.Rows(n)("SpeCena"))
                    End If
                    Artikal.Marza = ObjVoDec(.Rows(n)("Proc_Marza"))
                    Artikal.SMin_Sost = ObjVoDec(.Rows(n)("SMin_Sost"))
                    Artikal.SMax_Sost = ObjVoDec(.Rows(n)("SMax_Sost"))
                    Artikal.SOpt_Sost = ObjVoDec(.Rows(n)("SOpt_Sost"))
                    Artikal.Lokacija = ObjVoStr(.Rows(n)("Lokacija"))
                    Artikal.Imabroevi = ObjVoInt(.Rows(n)("ImaBroevi"))
                    Artikal.Imakomerc = ObjVoInt(.Rows(n)("ImaKomerc"))
                    Artikal.Tezina = ObjVoDec(.Rows(n)("Tezina"))
                    Artikal.PopusMar = ObjVoStr(.Rows(n)("PopusMar"))
                    Artikal.AltSifra = ObjVoStr(.Rows(n)("Alt_Sifra"))
                    Artikal.Iskluci = ObjVoStr(.Rows(n)("Iskluci"))
                    Artikal.SpecRabat = ObjVoDec(.Rows(n)("SpecRabat"))

                    Artikal.SpecRabatOd = ObjVoDate(.Rows(n)("SpecRabatOd"))
                    Artikal.SpecRabatDo = ObjVoDate(.Rows(n)("SpecRabatDo"))
                    Artikal.BrutoTezina = ObjVoDec(.Rows(n)("BTezina"))
                    Artikal.Volumen = ObjVoDec(.Rows(n)("Volumen"))
                    Artikal.RabatDali = ObjVoStr(.Rows(n)("Rabat_Dali"))
                    Artikal.SodrziEd = ObjVoDec(.Rows(n)("SodrziEd"))
                    Artikal.ProcAlkoh = ObjVoDec(.Rows(n)("ProcAlk"))
                    Artikal.RokKontrDali = ObjVoStr(.Rows(n)("RokKontrDali"))
                    Artikal.Kto_Anal = ObjVoStr(.Rows(n)("Kto_Anal"))
                    ' Reading Sifra_Amb has its own empty Catch. If that column read fails, the
                    ' row is still saved with the remaining fields.
                    Try
                        Artikal.Sifra_Amb = ObjVoStr(.Rows(n)("Sifra_Amb"))
                    Catch
                    End Try

                    ' ProveriIstBarKod is set to DaNe.Ne before every save.
                    Artikal.ProveriIstBarKod = DaNe.Ne
                    Artikal.Prenesen = ImePCProm
                    ' As with the sites, only successfully saved article codes are recorded in
                    ' prevz for later marking.
                    If Artikal.Zacuvaj(greska) Then
                        DodajVoDataSet(dsPrevzeti, tabelaPrevzeti, Sifra_Art)
                    Else
                        VnesiArtikli = False
                    End If
                    stsKatArt.Value = n
                    lblStsArt.Text = CStr(n + 1) & "/" & CStr(brZapisi)
                Next
            End With
        Catch ex As Exception
            VnesiArtikli = False
            MsgBox(ex.Message)
        End Try
        ' In this phase one command object is reused for every dsDrg row, and its parameters are
        ' cleared each time. Each row has its own Try, so a failing row sets the result False but
        ' the loop continues with the next one.
        If ZapisiKonfObjMatic > 0 Then
            Dim sqlComI As SqlClient.SqlCommand
            Dim Drugo2, Nom As String
            brZapisi = dsDrg.Tables(0).Rows.Count
            stsDrZaArt.Maximum = brZapisi
            stsDrZaArt.Value = 0
            rez = 0

            sqlComI = New SqlClient.SqlCommand
            With sqlComI
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ZacuvajABarKod"
            End With

            With dsDrg.Tables(0)
                For n = 0 To .Rows.Count - 1
                    Try
                        rez = rez + 1
                        Sifra_Art = .Rows(n)("Sifra_Art").ToString
                        Nom = .Rows(n)("Nom").ToString
                        Drugo2 = ObjVoStr(.Rows(n)("Drugo2").ToString)
                        lblTekDok.Text = Sifra_Art & "/" & Nom
                        Application.DoEvents()
                        sqlComI.Parameters.Clear()
                        sqlComI.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", Sifra_Art))
                        sqlComI.Parameters.Add(New SqlClient.SqlParameter("@Nom", Nom))
                        ' An empty Drugo2 is sent as DBNull.Value, and any other value is passed
                        ' through. For example, "" becomes NULL and "A1" stays "A1".
                        sqlComI.Parameters.Add(New SqlClient.SqlParameter("@Drugo2", IIf(Drugo2 = "", DBNull.Value, Drugo2)))
                        sqlComI.ExecuteNonQuery()

                        ' The same zero-based progress convention as the article bar applies: with
                        ' N rows the bar stops at N-1, while the label shows N/N.
                        stsDrZaArt.Value = n
                        lblStsDok.Text = CStr(n + 1) & "/" & CStr(brZapisi)
                    Catch ex As Exception
                        VnesiArtikli = False
                        MsgBox(ex.Message)
                    End Try
                Next
            End With
        End If
        ' Only article codes from prevz are marked, under the "katart" table name. Barcode rows
        ' written above are not recorded in prevz.
        If ZapisiKonfObjMatic > 0 Then
            If dsPrevzeti.Tables(tabelaPrevzeti.TableName).Rows.Count > 0 Then
                Dim BrOznac As Integer
                Try
                    BrOznac = 0
                    Dim wSrv As New WebRefSrv.wTrgSrv
                    If Not wSrv.OznaciPreneseniMatic(dsPrevzeti, TekParam.ImeOvojObj, "katart", BrOznac) Then
                        MessageBox.Show("GRESKA PRI OZNACUVANJE NA PRENESENI ARTIKLI")
                        Return False
                    End If
                    lblStsArt.Text = "O" & BrOznac.ToString & "/" & dsPrevzeti.Tables(tabelaPrevzeti.TableName).Rows.Count.ToString
                    Application.DoEvents()
                Catch ex As Exception
                    MessageBox.Show(ex.Message)
                    Return False
                End Try
            End If
        End If
    End Function
    ''' <summary>
    ''' A new DataTable named "prevz" is created, but only its name is used. Tables.Add(String) adds
    ''' a separate table with that name to the dataset, and the column is added to that table. Later
    ''' lookups must therefore go through the dataset by name. Calling this twice on the same
    ''' DataSet would throw on the duplicate table name.
    ''' </summary>
    Private Sub FormirajDataSet(ByRef dsPrevz As DataSet, ByRef Tabela1 As DataTable)
        Tabela1 = New DataTable("prevz")
        dsPrevz.Tables.Add(Tabela1.TableName)
        With dsPrevz.Tables(Tabela1.TableName).Columns
            .Add("Sifra", Type.GetType("System.String"))
        End With
    End Sub
    ''' <summary>
    ''' The row is appended to the table found by name in the dataset, not to the Tabela1 object
    ''' itself. Duplicate codes are accepted.
    ''' </summary>
    Private Sub DodajVoDataSet(ByRef dsPrevz As DataSet, ByRef Tabela1 As DataTable, ByVal Sifra As String)
        Dim drow As DataRow = dsPrevz.Tables(Tabela1.TableName).NewRow
        drow.Item("Sifra") = Sifra
        dsPrevz.Tables(Tabela1.TableName).Rows.Add(drow)
    End Sub
    ''' <summary>
    ''' Fetches barcodes with ZemiBarKodovi using the day count, then writes each row through
    ''' sp_ZacuvajABarKod. It returns False at once if the fetch fails or throws. After that it
    ''' returns True unless some row throws; such rows are reported and skipped.
    ''' </summary>
    Private Function VnesiBarKodovi() As Boolean
        Dim sqlComI As SqlClient.SqlCommand
        Dim Drugo2, Nom, Sifra_Art As String

        Dim rez As Integer = 0
        Dim i, n, brZapisi, brDenPodat As Integer
        Dim shm As Boolean
        Dim ImePCProm As String = ""
        Dim dsDrg As New DataSet

        brDenPodat = TxtVoInt(txtBrDena.Text)
        sqlComI = New SqlClient.SqlCommand
        Try
            Dim wSrv As New WebRefSrv.wTrgSrv

            If Not wSrv.ZemiBarKodovi(dsDrg, brDenPodat) Then
                MessageBox.Show("NE DOBIV BAR KODOVI")
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        brZapisi = dsDrg.Tables(0).Rows.Count
        stsDrZaArt.Maximum = brZapisi
        stsDrZaArt.Value = 0
        VnesiBarKodovi = True

        ' The command is set up only after a successful fetch. It is reused for every row, with
        ' parameters rebuilt per row.
        With sqlComI
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_ZacuvajABarKod"
        End With

        With dsDrg.Tables(0)
            For n = 0 To .Rows.Count - 1
                Try
                    rez = rez + 1
                    Sifra_Art = .Rows(n)("Sifra_Art").ToString
                    Nom = .Rows(n)("Nom").ToString
                    Drugo2 = ObjVoStr(.Rows(n)("Drugo2").ToString)
                    lblTekDok.Text = Sifra_Art & "/" & Nom
                    Application.DoEvents()
                    sqlComI.Parameters.Clear()
                    sqlComI.Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", Sifra_Art))
                    sqlComI.Parameters.Add(New SqlClient.SqlParameter("@Nom", Nom))
                    sqlComI.Parameters.Add(New SqlClient.SqlParameter("@Drugo2", IIf(Drugo2 = "", DBNull.Value, Drugo2)))
                    sqlComI.ExecuteNonQuery()

                    stsDrZaArt.Value = n
                    lblStsDok.Text = CStr(n + 1) & "/" & CStr(brZapisi)
                Catch ex As Exception
                    VnesiBarKodovi = False
                    MsgBox(ex.Message)
                End Try
            Next
        End With

    End Function
    ''' <summary>
    ''' Shared, so it needs no form instance. It runs sp_OznPratenaNarac on cn with the three values
    ''' as parameters. Any database exception goes to the caller, since nothing is caught here.
    ''' </summary>
    Public Shared Sub OznaciPratenaNar(ByVal Sifra_OE As String, ByVal Sifra_nar As String, ByVal Broj_Nar As String)
        Dim sqlCom As New SqlClient.SqlCommand
        With sqlCom
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_OznPratenaNarac"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Sifra_OE))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", Sifra_nar))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar", Broj_Nar))
            .ExecuteNonQuery()
        End With
    End Sub

End Class
