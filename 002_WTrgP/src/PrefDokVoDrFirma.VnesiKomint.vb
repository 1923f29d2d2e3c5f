' Copies customer records and customer object records from the wTrgSrv web service into the local
' database, with one function for each record kind and the same flow in both. Each function
' fetches a table of rows in one of two modes. When ZapisiKonfObjMatic is above zero it asks by
' this site's name, and otherwise it sends the day count from txtBrDena. It then copies each row's
' columns into one reused record object and saves it. Keys of saved rows are collected in DsPrenos
' and, only in the site-name mode, sent back to the service after the loop. The chSamoOsnPod check
' box limits the copy to the basic columns.
Imports System.Data.SqlClient

Partial Public Class PrefDokVoDrFirma
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "


#End Region


#Region "                  ДЕЛ 4   ЗАЕДНИЧКА ПРОЦЕДУРА ЗА ПРЕНОС ОД МАТИЧНА ФИРМА"




    ''' <summary>
    ''' Returns True once the loop ends without an exception and every row saved. Returns False when
    ''' the fetch fails or the report back fails. A row that fails to save does not stop the loop.
    ''' </summary>
    Private Function VnesiKomint() As Boolean
        ' ===================================================
        ' 3. KOMINTENTI
        ' ===================================================
        Dim BrKup As Integer = 0, IEloc As Integer = 0, i As Integer, Pom As String
        Dim tblEloc As System.Data.DataTable
        Dim BLok As Greski, KupP As BazaKomint, Postoi As Boolean
        Dim ireKom As String
        KupP = New BazaKomint()
        Dim vlErrSave As Boolean, Naraci As Integer, OvojLic As String, Vo As String
        VnesiKomint = False ' ime na funkcija
        Dim DsMatic As New System.Data.DataSet()
        Dim DsPrenos As New System.Data.DataSet()
        Dim Pregledani As Integer, BrPossDena As Integer, PrenDokum As String


        ' Day count typed by the user; it is sent only in the branch where ZapisiKonfObjMatic is
        ' zero or less.
        BrPossDena = Konv.TxtVoInt(Me.txtBrDena.Text)
        Pom = ""


        ' Builds the DsPrenos table that collects keys of saved rows; tblEloc is later read only
        ' through its TableName, so this call is what must set it before the report back step.
        FormirajDataSet(DsPrenos, tblEloc)

        ' D means copy every column and N only the basic block; the flag is sent to ZemiKomint and
        ' also decides which columns the loop reads.
        OvojLic = "D"
        If Me.chSamoOsnPod.Checked Then OvojLic = "N"


        ' --- zemi gi podatocite od matica ---------------
        Try
            Dim WebServ As New WebRefSrv.wTrgSrv()
            ' Above zero the service is asked by this site's name (TekParam.ImeOvojObj) and keys
            ' are reported back after the loop; otherwise the day count and the D/N flag select
            ' the rows and nothing is reported back.
            If ZapisiKonfObjMatic > 0 Then
                If WebServ.ZemiKomintPoNovo(DsMatic, TekParam.ImeOvojObj, Pom) Then
                Else
                    MessageBox.Show("NE DOBIV KOMINTENTI")
                    Return False
                End If
            Else
                If Not WebServ.ZemiKomint("", DsMatic, BrPossDena, OvojLic, "", "") Then
                    MessageBox.Show("NE DOBIV KOMINTENTI")
                    Return False
                End If
            End If
        Catch ex As Exception
            ' A thrown call ends the function the same way as a False result, before any record is
            ' touched.
            MessageBox.Show(ex.Message)
            Return False
        End Try


        ' Only the first table of the returned DataSet is read; its row count sizes the progress
        ' bar.
        Naraci = DsMatic.Tables(0).Rows.Count
        Me.stsKomint.Maximum = Naraci
        Me.stsKomint.Value = 0

        Dim StavkiKupci As System.Data.DataTable
        StavkiKupci = DsMatic.Tables(0)
        Try

            ' Set before the loop so that a fetch with zero rows still returns True.
            VnesiKomint = True
            For i = 0 To StavkiKupci.Rows.Count - 1
                BrKup += 1
                ireKom = StavkiKupci.Rows(i).Item("Sifra_Kup").ToString()
                ' DoEvents lets the form repaint the label and progress bar while this loop runs
                ' on the UI thread.
                Me.lblTekKom.Text = ireKom : Application.DoEvents()

                ' KupP is one object reused for every row; Podigni is called with the row's key
                ' before the columns are copied in, and the save below runs whether it returns
                ' True or False.
                If KupP.Podigni(ireKom, PodigniOpcii.PostoiNepostoi, BLok) Then
                    Postoi = True
                Else ' greska pri preveruvanje dali fajlot postoi
                    Postoi = False
                End If


                KupP.ImeKup = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("ImeKup"))
                KupP.Adresa = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Adresa"))
                KupP.SMesto = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("SMesto"))
                KupP.Posta = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Posta"))
                KupP.Telefon = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Telefon"))

                KupP.Sifra_Nivo = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Sifra_Nivo"))

                KupP.Rok_Dosp = Konv.ObjVoInt(StavkiKupci.Rows(i).Item("Rok_Dosp"))
                KupP.Kasa = Konv.ObjVoDec(StavkiKupci.Rows(i).Item("Kasa"))
                KupP.KojaCenaKom = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("KojaCena"))
                KupP.MozeIsporaka = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("MozeIsporaka"))

                ' Extended columns are read only in D mode. Each name must exist in the fetched
                ' table, since DataRow.Item throws on an unknown column and that exception ends
                ' the whole loop. In N mode these properties are not assigned and keep what KupP
                ' already holds.
                If OvojLic = "D" Then
                    KupP.ImeKup2 = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("ImeKup2"))
                    KupP.Adresa2 = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Adresa2"))
                    KupP.Zemja = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Zemja"))
                    KupP.IspZemja = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("IspZemja"))
                    KupP.Telefon1 = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Tel1"))
                    KupP.Fax = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Fax"))
                    KupP.EMail = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("EMail"))
                    KupP.Web = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("AdrWeb"))
                    KupP.Ziro = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Ziro"))
                    KupP.Banka = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Banka"))
                    KupP.Ziro2 = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Ziro2"))
                    KupP.Banka2 = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Banka2"))

                    KupP.Danocen = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Danocen"))
                    KupP.Sopstvenik = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Sopstvenik"))
                    KupP.Sifra_pat = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Sifra_Pat"))
                    KupP.Sifra_pat2 = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Sifra_Pat2"))
                    KupP.Sifra_grad = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Sifra_Grad"))
                    KupP.TipKup = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("TipKup"))

                    KupP.Sifra_Reg = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Sifra_Reg"))
                    KupP.KojaSmetka = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("KojaSmetka"))
                    KupP.KDrugo1 = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("KDrugo1"))
                    KupP.KDrugo2 = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("KDrugo2"))
                    KupP.KDrugo3 = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("KDrugo3"))
                    KupP.KDrugo4 = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("KDrugo4"))
                    KupP.KDrugo5 = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("KDrugo5"))
                    KupP.UcesKom = Konv.ObjVoDec(StavkiKupci.Rows(i).Item("Uces"))
                    KupP.BrPoseti = Konv.ObjVoInt(StavkiKupci.Rows(i).Item("BrPoseti"))
                    KupP.DirDistr = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("DirDistr"))
                    KupP.ZemaOd = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("ZemaOd"))
                    KupP.Kontakt = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Kontakt"))
                    KupP.Zabeleska = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Zabeleska"))
                    KupP.Aktiven = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Aktiven"))
                    KupP.DogovorBroj = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("DogovorBroj"))
                    KupP.BrProdM = Konv.ObjVoInt(StavkiKupci.Rows(i).Item("BrProdMesta"))
                    KupP.BrAktProdM = Konv.ObjVoInt(StavkiKupci.Rows(i).Item("BrAktProdMesta"))


                    KupP.ImaBanka = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("ImaBanka"))

                    KupP.AltImeKup = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Alt_ImeKup"))
                    KupP.AltAdresa = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Alt_Adresa"))
                    KupP.Garancija = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Garancija"))
                    KupP.MatBr = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("MatBr"))
                    KupP.LimitDolzi = Konv.ObjVoDec(StavkiKupci.Rows(i).Item("Limit_Dolzi"))

                End If

                ' Every saved record gets the same Prenesen value, Pom as it stands after being
                ' passed to the fetch call.
                KupP.Prenesen = Pom


                ' Only rows saved without error add their key to DsPrenos, so a row that fails to
                ' save is left out of the report back.
                If KupP.Zacuvaj(BLok) Then
                    DodajVoDataSet(DsPrenos, tblEloc, ireKom)

                Else
                    VnesiKomint = False
                End If
                ' The bar takes the zero-based index while the label shows the one-based count:
                ' with 5 rows the last pass sets the bar to 4 and the label to 5/5.
                Me.stsKomint.Value = i
                Me.lblStsKom.Text = CInt(i + 1).ToString + "/" + Naraci.ToString
            Next


            StavkiKupci = Nothing

        Catch ex As Exception
            ' An exception stops the loop but not the function: keys of rows saved before it are
            ' still in DsPrenos and are reported below.
            VnesiKomint = False
            MsgBox(ex.Message)

        End Try


        ' Runs after the loop whatever its outcome, but only in the site-name mode.
        If ZapisiKonfObjMatic > 0 Then
            ' ====================================================
            ' ----- oznaci gi veke preneseni dodeleniot broj denovi
            Dim iRetBr As Integer
            ' Skipped when nothing was saved, so an empty key table is never sent.
            If DsPrenos.Tables(tblEloc.TableName).Rows.Count > 0 Then
                Try
                    iRetBr = 0
                    Dim WebServ As New WebRefSrv.wTrgSrv()
                    ' Sends the collected keys tagged komint; the count in iRetBr after the call
                    ' is shown against the sent total, so 40 keys with iRetBr at 38 read O38/40.
                    If WebServ.OznaciPreneseniMatic(DsPrenos, TekParam.ImeOvojObj, "komint", iRetBr) Then
                    Else
                        MessageBox.Show("GRESKA PRI OZNACUVANJE NA PRENESENI KOMINTENTI")
                        ' A failed report returns False even when every row saved; the records
                        ' already saved are not undone here.
                        Return False
                    End If
                    Me.lblStsKom.Text = "O" + iRetBr.ToString() + "/" + DsPrenos.Tables(tblEloc.TableName).Rows.Count.ToString()
                    Application.DoEvents()
                Catch ex As Exception
                    MessageBox.Show(ex.Message)
                    Return False
                End Try
            End If
            ' ====================================================
        End If
    End Function



    ''' <summary>
    ''' Same flow as VnesiKomint for customer objects: True when the loop ends without an exception
    ''' and every row saved, False when the fetch or the report back fails. It does not call Podigni
    ''' and sets both key fields on KupP directly.
    ''' </summary>
    Private Function VnesiKObjekti() As Boolean
        ' ===================================================
        ' 3a. KOMINTENTI OBJEKTI
        ' ===================================================
        Dim BrKup As Integer = 0, IEloc As Integer = 0, i As Integer, Pom As String
        Dim tblEloc As System.Data.DataTable
        Dim BLok As Greski, KupP As BazaKObj
        Dim ireKom, IreObj As String
        Dim NivoID As String
        Dim Postoi As Boolean
        Dim vlErrSave As Boolean, Naraci As Integer, OvojLic As String, Vo As String
        KupP = New BazaKObj()
        VnesiKObjekti = False ' ime na funkcija

        Dim BrPossDena As Integer, DsMatic As New System.Data.DataSet(), DsPrenos As New System.Data.DataSet(), PrenDokum As String
        Dim Pregledani As Integer = 0
        BrPossDena = Konv.TxtVoInt(Me.txtBrDena.Text)

        Pom = ""


        FormirajDataSet(DsPrenos, tblEloc)

        OvojLic = "D"
        If Me.chSamoOsnPod.Checked Then OvojLic = "N"


        ' --- zemi gi podatocite od matica ---------------
        Try
            Dim WebServ As New WebRefSrv.wTrgSrv()
            If ZapisiKonfObjMatic > 0 Then
                ' Same two fetch modes as VnesiKomint, using the object calls of the service and
                ' the same D/N flag and day count.
                If WebServ.ZemiObjektiPoNovo(DsMatic, TekParam.ImeOvojObj, Pom) Then
                Else
                    MessageBox.Show("NE DOBIV OBJEKTI")
                    Return False
                End If
            Else
                If Not WebServ.ZemiObjekti("", DsMatic, BrPossDena, OvojLic, "", "") Then
                    MessageBox.Show("NE DOBIV Objekti")
                    Return False
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try


        Naraci = DsMatic.Tables(0).Rows.Count
        Me.stsKomint.Maximum = Naraci
        Me.stsKomint.Value = 0

        Dim StavkiKupci As System.Data.DataTable
        StavkiKupci = DsMatic.Tables(0)
        Try

            VnesiKObjekti = True
            For i = 0 To StavkiKupci.Rows.Count - 1
                BrKup += 1
                ireKom = StavkiKupci.Rows(i).Item("Sifra_Kup").ToString()
                ' An object row is identified by the pair of customer code and object code, and
                ' both go onto KupP before the save.
                IreObj = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Sifra_Obj"))

                Me.lblTekKom.Text = ireKom : Application.DoEvents()
                KupP.Sifra_Kup = ireKom
                KupP.Sifra_Obj = IreObj


                KupP.ImeObj = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("ImeObj"))
                KupP.Adresa = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Adresa"))
                KupP.SMesto = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("SMesto"))
                KupP.Posta = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Posta"))
                KupP.Telefon = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Telefon"))
                KupP.TelMobil = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("TelMobil"))
                KupP.Kontakt = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Kontakt"))

                ' In D mode the KDrugo1 to KDrugo4 columns go into Sifra_KD1 to Sifra_KD4, and
                ' Sifra_Nivo is read only here, while VnesiKomint reads it in both modes.
                If OvojLic = "D" Then
                    KupP.ImeObj2 = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("ImeObj2"))
                    KupP.Adresa2 = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Adresa2"))
                    KupP.Zemja = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Zemja"))
                    KupP.Telefon1 = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Tel1"))
                    KupP.Fax = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Fax"))
                    KupP.EMail = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("EMail"))
                    KupP.Sifra_Pat = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Sifra_Pat"))
                    KupP.Sifra_Pat2 = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Sifra_Pat2"))
                    KupP.Sifra_grad = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Sifra_Grad"))

                    KupP.TipKup = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("TipKup"))
                    KupP.Sifra_Reg = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Sifra_Reg"))
                    KupP.Sifra_KD1 = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("KDrugo1"))
                    KupP.Sifra_KD2 = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("KDrugo2"))
                    KupP.Sifra_KD3 = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("KDrugo3"))
                    KupP.Sifra_KD4 = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("KDrugo4"))
                    KupP.Sifra_Nivo = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Sifra_Nivo"))
                    KupP.Zabeleska = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Zabeleska"))
                    KupP.Aktiven = Konv.ObjVoStr(StavkiKupci.Rows(i).Item("Aktiven"))

                    KupP.BrProdM = Konv.ObjVoInt(StavkiKupci.Rows(i).Item("BrProdMesta"))
                    KupP.BrAktProdM = Konv.ObjVoInt(StavkiKupci.Rows(i).Item("BrAktProdMesta"))

                End If

                KupP.Prenesen = Pom

                If KupP.Zacuvaj(BLok) Then
                    ' The reported key joins the customer code with the object code passed through
                    ' SrediSifra with argument 3; this runs after the save, so the label above
                    ' showed only the customer code.
                    ireKom = ireKom + TekProm.SrediSifra(IreObj, 3) ' ima i kup+obj = kobjekt
                    DodajVoDataSet(DsPrenos, tblEloc, ireKom)
                Else
                    VnesiKObjekti = False
                End If

                Me.stsKomint.Value = i
                ' The progress count goes to lblStsDok here, while the report back result below
                ' goes to lblStsKom.
                Me.lblStsDok.Text = CInt(i + 1).ToString + "/" + Naraci.ToString
            Next

            StavkiKupci = Nothing

        Catch ex As Exception
            ' As in VnesiKomint, keys saved before the exception are still reported below.
            VnesiKObjekti = False
            MsgBox(ex.Message)

        End Try

        If ZapisiKonfObjMatic > 0 Then
            ' ====================================================
            ' ----- oznaci gi veke preneseni dodeleniot broj denovi
            Dim iRetBr As Integer
            If DsPrenos.Tables(tblEloc.TableName).Rows.Count > 0 Then
                Try
                    iRetBr = 0
                    Dim WebServ As New WebRefSrv.wTrgSrv()
                    ' Same report back as VnesiKomint, but tagged kobjekti and carrying the
                    ' combined customer and object keys.
                    If WebServ.OznaciPreneseniMatic(DsPrenos, TekParam.ImeOvojObj, "kobjekti", iRetBr) Then
                    Else
                        MessageBox.Show("GRESKA PRI OZNACUVANJE NA PRENESENI OBJEKTI")
                        Return False
                    End If
                    Me.lblStsKom.Text = "O" + iRetBr.ToString() + "/" + DsPrenos.Tables(tblEloc.TableName).Rows.Count.ToString()
                    Application.DoEvents()
                Catch ex As Exception
                    MessageBox.Show(ex.Message)
                    Return False
                End Try
            End If
            ' ====================================================
        End If

    End Function
#End Region


End Class
