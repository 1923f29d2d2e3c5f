' Pulls data from the wTrgSrv web service and writes it into the local database, reporting
' progress on the form's bars and labels. ZemiFinDok runs in two passes: it first runs
' sp_BrisiAnFinDok for every row of the order table, then saves each financial row through
' BazaFinDok, creating its BazaNalozi record first when none is found. Each handled document goes
' into a result DataSet built by InicDataSet and filled by dsNovRed, which OznaciPrateniFinDok can
' send back to the service. Failed rows are listed in lvwStatus by DodajProblemi. The Vnesi*
' functions each fetch one named lookup table for the day count in txtBrDena, then load-or-create
' and save each row.
Imports System.Data.SqlClient

Partial Public Class PrefDokVoDrFirma
    Inherits System.Windows.Forms.Form

#Region " PRIVATE Dimensions "
    ''' <summary>
    ''' Running row number for lvwStatus, shared by every DodajProblemi call; it only ever
    ''' increases, so numbering continues across import runs on the same form.
    ''' </summary>
    Private s As Integer
#End Region

    ''' <summary>
    ''' Appends one problem row to lvwStatus: the running number as item text, then six subitems in
    ''' the order OE, document code, document number, receiver, status, description.
    ''' </summary>
    Private Sub DodajProblemi(ByVal Sifra_OE As String, ByVal Sifra_Dok As String, ByVal Broj_Dok As String, ByVal Sifra_prim As String, ByVal Status As String, ByVal Opis As String)
        Dim lstItem As ListViewItem

        ' Incremented before use, so the first problem row shown is numbered 1.
        s = s + 1
        lstItem = New ListViewItem(s.ToString)

        lvwStatus.Items.Add(lstItem)
        With lstItem
            .SubItems.Add(Sifra_OE)
            .SubItems.Add(Sifra_Dok)
            .SubItems.Add(Broj_Dok)
            .SubItems.Add(Sifra_prim)
            .SubItems.Add(Status)
            .SubItems.Add(Opis)
        End With

        ' The import loops keep the UI thread busy, so this lets the new row paint before the next
        ' document is processed.
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Returns True only if the service call succeeds and every financial row is saved; a failed
    ''' row sets the result to False but the loop goes on, so dsRezul still holds every document
    ''' that was handled. dsRezul is ByRef because InicDataSet replaces it with a new DataSet.
    ''' </summary>
    Private Function ZemiFinDok(ByRef dsRezul As DataSet, ByVal bSifOE As String, ByVal bSifDok As String) As Boolean

        Dim daNar, daFin As DataSet
        Dim sc As SqlCommand
        Dim db As DataTable
        Dim i, brojac, Rok As Integer
        Dim SifOE, SifDok, SifDokFin, Nal_Dok_OE, BrDok, BrDokFin, SifNal As String
        Dim BrNal As Integer
        Dim BazaNal As BazaNalozi
        Dim DatumNal As Date
        Dim DatumDok As Date
        Dim Greska As Greski
        Dim StrGreska As String
        Dim BrojacNeuspesni As Integer = 0
        Dim BazaFin As BazaFinDok
        Dim Dolzi, Pobaruva, DevDol, DevPob, PlatDol, PlatPob As Decimal
        Dim VnesiVo As Boolean
        Dim Kup As String
        Dim Poraka As New Greski
        Dim Svrska As String
        Dim bExc As Boolean

        bExc = False
        ' Assigning the function name sets the default result; later failures overwrite it with
        ' False without leaving the function.
        ZemiFinDok = True
        daFin = New DataSet
        daNar = New DataSet
        sc = New SqlCommand
        BazaNal = New BazaNalozi

        ' Any DataSet the caller passed in is discarded here, so results from an earlier run never
        ' mix with this one.
        InicDataSet(dsRezul)
        Try
            Dim objTrgAg As New WTrgP.WebRefSrv.wTrgSrv
            ' The service fills both daFin and daNar; if it reports failure or throws, the
            ' function returns before any local change is made.
            If (objTrgAg.ZemiFinDok(bSifOE, bSifDok, TekParam.ImeOvojObj, daFin, daNar) = False) Then
                MessageBox.Show("NE DOBIV FinDok")
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try


        ' One command object is reused for every delete; ExecuteNonQuery needs cn to be open when
        ' the loop runs.
        sc.Connection = cn

        ' First pass: each row of daNar names a document (OE, Dok, BrDok) passed to
        ' sp_BrisiAnFinDok before the financial rows are inserted.
        Dim ObjNar As DataTable = daNar.Tables(0)
        brojac = ObjNar.Rows.Count
        stsNar.Maximum = brojac
        stsNar.Value = 0
        For i = 0 To ObjNar.Rows.Count - 1
            Try


                BrojacNeuspesni = BrojacNeuspesni + 1

                Nal_Dok_OE = ObjNar.Rows(i).Item("OE").ToString
                SifDok = ObjNar.Rows(i).Item("Dok").ToString
                BrDok = ObjNar.Rows(i).Item("BrDok").ToString
                lblTekIOS.Text = Kup & "/" & BrDok
                Application.DoEvents()

                With sc
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_BrisiAnFinDok"
                    ' Clearing is required because sc is reused; without it each iteration would
                    ' add a second set of parameters with the same names.
                    .Parameters.Clear()
                    .Parameters.Add(New sqlparameter("@Sifra_OE", Nal_Dok_OE))
                    .Parameters.Add(New sqlparameter("@Sifra_Dok", SifDok))
                    .Parameters.Add(New sqlparameter("@Broj_Dok", BrDok))
                    .ExecuteNonQuery()
                End With

                ' Deleted documents are recorded with ImaDodatna "B" and Status "U", which sets
                ' them apart from saved documents, written later with an empty ImaDodatna. An
                ' exception in this pass skips the row with no status entry.
                Call dsNovRed(dsRezul, Nal_Dok_OE, SifDok, BrDok, TekParam.ImeOvojObj, "B", "U", "")

            Catch ex As Exception
            End Try
            ' The bar is set to the zero-based index while the label shows the one-based count,
            ' e.g. for 4 rows the last pass shows bar 3 and label "4/4".
            stsNar.Value = i
            lblStsNar.Text = (i + 1).ToString & "/" & brojac.ToString
        Next

        ObjNar = Nothing

        ' Second pass: each daFin row becomes one financial document, saved after its BazaNalozi
        ' record exists.
        Dim ObjFin As DataTable = daFin.Tables(0)

        brojac = ObjFin.Rows.Count
        stsNar.Maximum = brojac
        stsNar.Value = 0
        For i = 0 To ObjFin.Rows.Count - 1
            Try

                BrojacNeuspesni = BrojacNeuspesni + 1


                Kup = ObjFin.Rows(i).Item("Kup").ToString
                Nal_Dok_OE = ObjFin.Rows(i).Item("OE").ToString
                SifDok = ObjFin.Rows(i).Item("Dok").ToString
                BrDok = ObjFin.Rows(i).Item("BrDok").ToString
                Svrska = ObjFin.Rows(i).Item("SZa").ToString

                SifNal = ObjFin.Rows(i).Item("SifNal").ToString
                ' BrNal goes through its string form, so an empty or non-numeric value throws; the
                ' row's Catch then reports "Ne e vnesen dok." and the result becomes False.
                BrNal = Convert.ToInt32(ObjFin.Rows(i).Item("BrNal").ToString)
                DatumNal = ObjVoDate(ObjFin.Rows(i).Item("DatNal"))
                DatumDok = ObjVoDate(ObjFin.Rows(i).Item("Dat"))
                Rok = ObjVoInt(ObjFin.Rows(i).Item("Rok"))

                Dolzi = ObjVoDec(ObjFin.Rows(i).Item("Dol"))
                Pobaruva = ObjVoDec(ObjFin.Rows(i).Item("Pob"))

                DevDol = ObjVoDec(ObjFin.Rows(i).Item("DevDol"))
                DevPob = ObjVoDec(ObjFin.Rows(i).Item("DevPob"))

                PlatDol = ObjVoDec(ObjFin.Rows(i).Item("PlDol"))
                PlatPob = ObjVoDec(ObjFin.Rows(i).Item("PlPob"))

                lblTekIOS.Text = Kup & "/" & BrDok
                Application.DoEvents()


                Dim Stat As Greski
                VnesiVo = True
                ' BazaNal is a single object reused for every row; Odnovo runs before each Podigni
                ' so the lookup starts again for this row.
                BazaNal.Odnovo()
                Dim Opc As PodigniOpcii
                ' When Podigni returns False, a record is built from SifNal, BrNal and DatumNal
                ' and saved; if that save fails VnesiVo turns False and the financial row is
                ' skipped. A record that Podigni finds is used unchanged.
                If BazaNal.Podigni(SifNal, BrNal, Opc.Postoecki, Stat) = False Then
                    BazaNal.Sifra_Nal = SifNal
                    BazaNal.Broj_Nal = BrNal
                    BazaNal.Datum_Nal = DatumNal

                    If BazaNal.Zacuvaj(Greska) = False Then
                        VnesiVo = False
                    End If

                End If

                ' A fresh BazaFinDok per row keeps values from the previous document from carrying
                ' over.
                BazaFin = New BazaFinDok

                If VnesiVo = True Then

                    With BazaFin

                        .ProveriGLK = False

                        .Sifra_OE = Nal_Dok_OE
                        .Sifra_Dok = SifDok
                        .Broj_dok = BrDok

                        .ProveriGLK = False
                        .ProveriZatv = False

                        ' Brojdok (column BrojDok) is a different property from Broj_dok (column
                        ' BrDok) above; both are read from the same daFin table that ObjFin points
                        ' to.
                        .Brojdok = daFin.Tables(0).Rows(i).Item("BrojDok").ToString
                        .Sifra_Nal = SifNal
                        .Broj_Nal_BezProv = BrNal
                        .Datum_Nal = DatumNal
                        .Kto = daFin.Tables(0).Rows(i).Item("Kto").ToString
                        .Sifra_Kup = Kup

                        ' When bTDDev is "D", Iznos holds the foreign-currency sum and Kurs is the
                        ' local sum divided by it, rounded to 6 decimals: Dol 6150, Pob 0, DevDol
                        ' 100, DevPob 0 gives Kurs 61.5, Iznos 100, DenIznosOdDev 6150.
                        If .bTDDev = "D" Then
                            ' Decimal division by zero throws, so Kurs is only set when the
                            ' foreign sum is non-zero; otherwise it keeps whatever value the new
                            ' BazaFinDok holds.
                            If DevDol + DevPob <> 0 Then .Kurs = Math.Round((Dolzi + Pobaruva) / (DevDol + DevPob), 6)
                            .Iznos = DevDol + DevPob
                            .DenIznosOdDev = Dolzi + Pobaruva
                        Else
                            ' Otherwise only the local-currency sum of both sides is stored.
                            .Iznos = Dolzi + Pobaruva
                        End If

                        .PlatDolzi = PlatDol
                        .PlatPobar = PlatPob

                        .Dev_Plat_Dol = ObjVoDec(daFin.Tables(0).Rows(i).Item("DevPlDol"))
                        .Dev_Plat_Pob = ObjVoDec(daFin.Tables(0).Rows(i).Item("DevPlPob"))
                        .KojaVal = ObjVoStr(daFin.Tables(0).Rows(i).Item("Val"))
                        .Sifra_pat = ObjVoStr(daFin.Tables(0).Rows(i).Item("Pat"))
                        .Datum_Dok = DatumDok
                        .Rok = Rok
                        .Opis = ObjVoStr(daFin.Tables(0).Rows(i).Item("Opis"))
                        .Sifra_Nivo = ObjVoStr(daFin.Tables(0).Rows(i).Item("Nivo"))

                        ' Poraka is one object shared by every row, so its text is cleared before
                        ' each save to drop any message from the previous document.
                        Poraka.Poraka = ""

                        ' A successful save adds the document to dsRezul with Status "U"; a failed
                        ' one goes to lvwStatus and marks the whole run failed.
                        If .Zacuvaj(Poraka) = True Then
                            dsNovRed(dsRezul, Nal_Dok_OE, SifDok, BrDok, TekParam.ImeOvojObj, "", "U", "")
                        Else
                            DodajProblemi(Nal_Dok_OE, SifDok, BrDok, "", "N", "Ne e vnesen fin.dok.")
                            ZemiFinDok = False
                        End If

                    End With

                Else
                    ' Reached when the BazaNalozi record could neither be found nor saved; the
                    ' message names its SifNal and BrNal, e.g. "Ne e vnesen nalog AB/12".
                    DodajProblemi(Nal_Dok_OE, SifDok, BrDok, "", "N", "Ne e vnesen nalog " & SifNal & "/" & BrNal)
                    ZemiFinDok = False
                End If


            Catch ex As Exception
                ' Any exception while reading or saving the row lands here, so one bad row does
                ' not stop the remaining ones.
                DodajProblemi(Nal_Dok_OE, SifDok, BrDok, "", "N", "Ne e vnesen dok.")
                ZemiFinDok = False
            End Try


            stsNar.Value = i
            lblStsNar.Text = (i + 1).ToString & "/" & brojac.ToString

        Next


        ObjFin = Nothing
    End Function

    ''' <summary>
    ''' Builds a fresh DataSet whose first table, "Dok", has seven string columns; dsNovRed writes
    ''' to Tables(0) by these column names, so renaming or reordering tables here breaks it.
    ''' </summary>
    Private Sub InicDataSet(ByRef dsRez As DataSet)
        Dim db As DataTable
        Dim dc As DataColumn
        dsRez = New DataSet
        db = dsRez.Tables.Add("Dok")
        dc = New DataColumn("Sifra_OE", System.Type.GetType("System.String"))
        db.Columns.Add(dc)
        dc = New DataColumn("Sifra_Dok", System.Type.GetType("System.String"))
        db.Columns.Add(dc)
        dc = New DataColumn("Broj_Dok", System.Type.GetType("System.String"))
        db.Columns.Add(dc)
        dc = New DataColumn("Sifra_Prim", System.Type.GetType("System.String"))
        db.Columns.Add(dc)
        dc = New DataColumn("ImaDodatna", System.Type.GetType("System.String"))
        db.Columns.Add(dc)


        dc = New DataColumn("Status", System.Type.GetType("System.String"))
        db.Columns.Add(dc)

        dc = New DataColumn("Opis", System.Type.GetType("System.String"))
        db.Columns.Add(dc)
    End Sub

    ''' <summary>
    ''' Adds one result row to the first table of dsRez; the DataSet is a reference type, so the
    ''' caller's object receives the row even though it is passed ByVal.
    ''' </summary>
    Private Sub dsNovRed(ByVal dsRez As DataSet, ByVal SifOE As String, ByVal SifDok As String, ByVal BrDok As String, ByVal SifPrima As String, ByVal ImaDod As String, ByVal Status As String, ByVal Opis As String)
        Dim dRow As System.Data.DataRow

        dRow = dsRez.Tables(0).NewRow
        ' The row is added before its values are set; this works because the columns allow nulls,
        ' and the values are then written into the added row in place.
        dsRez.Tables(0).Rows.Add(dRow)

        dRow("Sifra_OE") = SifOE
        dRow("Sifra_Dok") = SifDok
        dRow("Broj_Dok") = BrDok
        dRow("Sifra_Prim") = SifPrima
        dRow("ImaDodatna") = ImaDod
        dRow("Status") = Status
        dRow("Opis") = Opis

    End Sub

    ''' <summary>
    ''' Sends the result DataSet back to the service; returns False after a message if the service
    ''' reports failure, or silently if the call throws.
    ''' </summary>
    Private Function OznaciPrateniFinDok(ByVal dsRezul As DataSet) As Boolean
        Dim Poraka As String = ""
        Dim uspesni As Boolean
        Try
            Dim objTrgAg As New WTrgP.WebRefSrv.wTrgSrv
            If (objTrgAg.OznaciPrateniFinDok(dsRezul, Poraka) = False) Then
                MessageBox.Show("Greska vo oznacuvanje prateni Fin.Dok.")
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Loads the Patnici table for the chosen day count and saves each row through one reused
    ''' BazaPatnici object. A failed save sets the result to False and the loop continues, while an
    ''' exception stops the remaining rows and returns False.
    ''' </summary>
    Private Function VnesiPatnik() As Boolean
        Dim i, prva, brojac, BrojacVneseni, Podelba As Integer
        Dim BazaPat As New BazaPatnici
        Dim BrojacNeuspesni As Integer = 0
        Dim Sifra As String
        Dim VnesiVo, Uspesno As Boolean
        Dim Poraka As New Greski
        Dim dsPodatoci As DataSet
        Dim ImaPodatoci As Boolean


        dsPodatoci = New DataSet

        Uspesno = False
        VnesiPatnik = False

        ' Every Vnesi* function reads the same txtBrDena value as the day count it sends with its
        ' table name.
        Podelba = TxtVoInt(txtBrDena.Text)

        Try
            Dim objTrgAg As New WTrgP.WebRefSrv.wTrgSrv
            If (objTrgAg.ZemiPodelbi("Patnici", Podelba, dsPodatoci) = False) Then
                MessageBox.Show("NE DOBIV PATNICI")
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        brojac = dsPodatoci.Tables(0).Rows.Count
        stsDrZaKom.Maximum = brojac
        stsDrZaKom.Value = 0


        Try
            Dim rTabela As DataTable = dsPodatoci.Tables(0)
            Uspesno = True
            For i = 0 To rTabela.Rows.Count - 1
                BrojacNeuspesni = BrojacNeuspesni + 1
                Sifra = rTabela.Rows(i).Item("Sifra_Pat").ToString
                lblTekRazl.Text = "Patnici " & Sifra
                Application.DoEvents()

                ' The same field assignments and Zacuvaj follow whether or not Podigni found the
                ' record, so existing records are overwritten and new ones created by one path.
                If BazaPat.Podigni(Sifra, PodigniOpcii.PostoiNepostoi, Poraka) = True Then
                    ImaPodatoci = True
                Else
                    ImaPodatoci = False
                End If


                With BazaPat
                    .Ime = ObjVoStr(rTabela.Rows(i).Item("ImePat"))
                    .Adresa = ObjVoStr(rTabela.Rows(i).Item("Adresa"))
                    .Adresa2 = ObjVoStr(rTabela.Rows(i).Item("Adresa2"))
                    .SMesto = ObjVoStr(rTabela.Rows(i).Item("SMesto"))
                    .Posta = ObjVoStr(rTabela.Rows(i).Item("Posta"))
                    .Zemja = ObjVoStr(rTabela.Rows(i).Item("Zemja"))
                    .Aktiven = ObjVoStr(rTabela.Rows(i).Item("Aktiven"))
                    .Telefon = ObjVoStr(rTabela.Rows(i).Item("Telefon"))
                    .Telmobil = ObjVoStr(rTabela.Rows(i).Item("TelMobil"))
                    .Fax = ObjVoStr(rTabela.Rows(i).Item("Fax"))
                    .Email = ObjVoStr(rTabela.Rows(i).Item("EMail"))
                    .LK = ObjVoStr(rTabela.Rows(i).Item("LK"))
                    .Sopst_mat = ObjVoStr(rTabela.Rows(i).Item("Sopst_Mat"))
                End With


                If BazaPat.Zacuvaj(Poraka) = False Then
                    Uspesno = False
                End If
                ' Setting i + 1 makes the bar reach its Maximum on the last row, e.g. 5 rows give
                ' values 1 through 5.
                stsDrZaKom.Value = i + 1
                lblstsDrZaKom.Text = (i + 1).ToString & "/" & brojac.ToString
            Next
            rTabela = Nothing


        Catch ex As Exception
            Uspesno = False
            ' The exception ends the loop, so rows after the failing one are not imported in this
            ' run.
            MsgBox(ex.Message)
        End Try

        Return Uspesno
    End Function

    ''' <summary>
    ''' Same load-or-create pattern as VnesiPatnik for the DrgPodel table, writing Ime and
    ''' Sifra_Drg1 through one reused BazaBrand object.
    ''' </summary>
    Private Function VnesiBrandovi() As Boolean
        Dim i, prva, brojac, BrojacVneseni, Podelba As Integer
        Dim BazaBrand As New BazaBrand
        Dim BrojacNeuspesni As Integer = 0
        Dim Sifra As String
        Dim VnesiVo, Uspesno As Boolean
        Dim Poraka As New Greski
        Dim dsPodatoci As DataSet
        Dim ImaPodatoci As Boolean

        dsPodatoci = New DataSet
        Uspesno = False

        ' The day count is converted with TxtVoInt before the service call.
        Podelba = TxtVoInt(txtBrDena.Text)

        Try
            Dim objTrgAg As New WTrgP.WebRefSrv.wTrgSrv
            If (objTrgAg.ZemiPodelbi("DrgPodel", Podelba, dsPodatoci) = False) Then
                MessageBox.Show("NE DOBIV BRANDOVI")
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        brojac = dsPodatoci.Tables(0).Rows.Count


        stsDrZaArt.Maximum = brojac


        Try
            Dim rTabela As DataTable = dsPodatoci.Tables(0)
            Uspesno = True
            For i = 0 To rTabela.Rows.Count - 1
                BrojacNeuspesni = BrojacNeuspesni + 1
                Sifra = rTabela.Rows(i).Item("Sifra_Drg").ToString
                lblTekDok.Text = "brand " & Sifra
                Application.DoEvents()

                If BazaBrand.Podigni(Sifra, PodigniOpcii.PostoiNepostoi, Poraka) = True Then
                    ImaPodatoci = True
                Else
                    ImaPodatoci = False
                End If


                With BazaBrand
                    .ImeBrend = ObjVoStr(rTabela.Rows(i).Item("Ime"))
                    .Sif_Zbiren = ObjVoStr(rTabela.Rows(i).Item("Sifra_Drg1"))
                End With


                If BazaBrand.Zacuvaj(Poraka) = False Then
                    Uspesno = False
                End If
                ' Progress here is shown only in lblStsDok as a one-based "n/total" count.
                lblStsDok.Text = (i + 1).ToString & "/" & brojac.ToString
            Next
            rTabela = Nothing


        Catch ex As Exception
            Uspesno = False
            MsgBox(ex.Message)
        End Try

        Return Uspesno

    End Function

    ''' <summary>
    ''' Overwrites subitem index 7 of the given row, so the row must already have at least eight
    ''' subitems, then lets the list repaint.
    ''' </summary>
    Private Sub PrikaziStatus(ByVal TekItem As ListViewItem, ByVal Poraka As String)
        TekItem.SubItems(7).Text = Poraka
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Both date boxes share MojKeyPress so Enter behaves the same in each.
    ''' </summary>
    Private Sub txtDatOd_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDatOd.KeyPress
        MojKeyPress(sender, e)
    End Sub

    Private Sub txtDatDo_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDatDo.KeyPress
        MojKeyPress(sender, e)
    End Sub

    ''' <summary>
    ''' Enter is turned into a Tab keystroke to move focus to the next control; Handled = True stops
    ''' the Enter character itself from reaching the text box.
    ''' </summary>
    Private Sub MojKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If e.KeyChar = Chr(13) Then
            SendKeys.Send(vbTab)
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Same load-or-create pattern for the Grad table, keyed by Sifra_Grad and writing only
    ''' ImeGrad; progress shares stsDrZaKom with VnesiPatnik.
    ''' </summary>
    Private Function VnesiGrad() As Boolean
        Dim i, brojac, BrojacVneseni, Podelba As Integer
        Dim BazaGrad As New BazaGrad
        Dim BrojacNeuspesni As Integer = 0
        Dim Sifra As String
        Dim VnesiVo, Uspesno As Boolean
        Dim Poraka As New Greski
        Dim dsPodatoci As DataSet
        Dim ImaPodatoci As Boolean

        dsPodatoci = New DataSet
        Uspesno = False
        VnesiGrad = False

        Podelba = TxtVoInt(txtBrDena.Text)

        Try
            Dim objTrgAg As New WTrgP.WebRefSrv.wTrgSrv
            If (objTrgAg.ZemiPodelbi("Grad", Podelba, dsPodatoci) = False) Then
                MessageBox.Show("NE DOBIV GRADOVI")
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        brojac = dsPodatoci.Tables(0).Rows.Count
        stsDrZaKom.Maximum = brojac
        ' The bar is reset to 0 because stsDrZaKom may still show the end of the previous import
        ' that used it.
        stsDrZaKom.Value = 0


        Try
            Dim rTabela As DataTable = dsPodatoci.Tables(0)
            Uspesno = True
            For i = 0 To rTabela.Rows.Count - 1
                BrojacNeuspesni = BrojacNeuspesni + 1
                Sifra = rTabela.Rows(i).Item("Sifra_Grad").ToString
                lblTekRazl.Text = "grad " & Sifra
                Application.DoEvents()

                If BazaGrad.Podigni(Sifra, PodigniOpcii.PostoiNepostoi, Poraka) = True Then
                    ImaPodatoci = True
                Else
                    ImaPodatoci = False
                End If


                With BazaGrad
                    .ImeGrad = ObjVoStr(rTabela.Rows(i).Item("ImeGrad"))
                End With


                If BazaGrad.Zacuvaj(Poraka) = False Then
                    Uspesno = False
                End If
                stsDrZaKom.Value = i + 1
                lblstsDrZaKom.Text = (i + 1).ToString & "/" & brojac.ToString
            Next

            rTabela = Nothing
        Catch ex As Exception

            Uspesno = False
            MsgBox(ex.Message)
        End Try

        Return Uspesno

    End Function

    ''' <summary>
    ''' Same load-or-create pattern for the GRegion table, keyed by Sifra_Reg and writing only
    ''' ImeRegion through one reused BazaGRegion object.
    ''' </summary>
    Private Function VnesiGRegion() As Boolean
        Dim i, brojac, BrojacVneseni, Podelba As Integer
        Dim BazaGRegion As New BazaGRegion
        Dim BrojacNeuspesni As Integer = 0
        Dim Sifra As String
        Dim VnesiVo, Uspesno As Boolean
        Dim Poraka As New Greski
        Dim dsPodatoci As DataSet
        Dim ImaPodatoci As Boolean

        dsPodatoci = New DataSet
        Uspesno = False
        VnesiGRegion = False

        Podelba = TxtVoInt(txtBrDena.Text)

        Try
            Dim objTrgAg As New WTrgP.WebRefSrv.wTrgSrv
            If (objTrgAg.ZemiPodelbi("GRegion", Podelba, dsPodatoci) = False) Then
                MessageBox.Show("NE DOBIV Regioni")
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        brojac = dsPodatoci.Tables(0).Rows.Count
        stsDrZaKom.Maximum = brojac
        stsDrZaKom.Value = 0

        Try
            Dim rTabela As DataTable = dsPodatoci.Tables(0)
            Uspesno = True
            For i = 0 To rTabela.Rows.Count - 1
                BrojacNeuspesni = BrojacNeuspesni + 1
                Sifra = rTabela.Rows(i).Item("Sifra_Reg").ToString
                lblTekRazl.Text = "Region " & Sifra
                Application.DoEvents()

                If BazaGRegion.Podigni(Sifra, PodigniOpcii.PostoiNepostoi, Poraka) = True Then
                    ImaPodatoci = True
                Else
                    ImaPodatoci = False
                End If

                With BazaGRegion
                    .ImeRegion = ObjVoStr(rTabela.Rows(i).Item("ImeRegion"))
                End With

                ' A failed save only clears Uspesno; the loop goes on to the next region.
                If BazaGRegion.Zacuvaj(Poraka) = False Then
                    Uspesno = False
                End If
                stsDrZaKom.Value = i + 1
                lblstsDrZaKom.Text = (i + 1).ToString & "/" & brojac.ToString
            Next

            rTabela = Nothing
        Catch ex As Exception
            Uspesno = False
            MsgBox(ex.Message)
        End Try

        Return Uspesno

    End Function

    ''' <summary>
    ''' Same load-or-create pattern for the GTipKup table, keyed by TipKup and writing only
    ''' ImeTipKup through one reused BazaGTipKup object.
    ''' </summary>
    Private Function VnesiGTipKup() As Boolean
        Dim i, brojac, BrojacVneseni, Podelba As Integer
        Dim BazaGTipKup As New BazaGTipKup
        Dim BrojacNeuspesni As Integer = 0
        Dim Sifra As String
        Dim VnesiVo, Uspesno As Boolean
        Dim Poraka As New Greski
        Dim dsPodatoci As DataSet
        Dim ImaPodatoci As Boolean

        dsPodatoci = New DataSet
        Uspesno = False
        VnesiGTipKup = False

        Podelba = TxtVoInt(txtBrDena.Text)

        Try
            Dim objTrgAg As New WTrgP.WebRefSrv.wTrgSrv
            If (objTrgAg.ZemiPodelbi("GTipKup", Podelba, dsPodatoci) = False) Then
                MessageBox.Show("NE DOBIV Tip Kup.")
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        brojac = dsPodatoci.Tables(0).Rows.Count
        stsDrZaKom.Maximum = brojac
        stsDrZaKom.Value = 0

        Try
            Dim rTabela As DataTable = dsPodatoci.Tables(0)
            Uspesno = True
            For i = 0 To rTabela.Rows.Count - 1
                BrojacNeuspesni = BrojacNeuspesni + 1
                Sifra = rTabela.Rows(i).Item("TipKup").ToString
                lblTekRazl.Text = "GTipKup " & Sifra
                Application.DoEvents()

                If BazaGTipKup.Podigni(Sifra, PodigniOpcii.PostoiNepostoi, Poraka) = True Then
                    ImaPodatoci = True
                Else
                    ImaPodatoci = False
                End If

                With BazaGTipKup
                    .ImeTipKup = ObjVoStr(rTabela.Rows(i).Item("ImeTipKup"))
                End With

                If BazaGTipKup.Zacuvaj(Poraka) = False Then
                    Uspesno = False
                End If
                stsDrZaKom.Value = i + 1
                lblstsDrZaKom.Text = (i + 1).ToString & "/" & brojac.ToString
            Next

            rTabela = Nothing
        Catch ex As Exception
            Uspesno = False
            MsgBox(ex.Message)
        End Try

        ' True only if every row was saved and no exception occurred; an empty table also returns
        ' True, since Uspesno is set before the loop.
        Return Uspesno

    End Function
End Class
