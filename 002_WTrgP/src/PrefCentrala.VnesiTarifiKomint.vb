' Copies reference data from the wTrgSrv web service into local storage: subgroups, packaging
' types, five numbered "Drugo" classifications, tariffs and business partners. Each method reads
' the branch number from txtBrDena and fetches a DataSet. It then walks the first table row by
' row, pushing each row through the matching Baza* object's Podigni and Zacuvaj pair. A failed
' fetch returns False at once, while a failed save only clears the result flag and the loop
' carries on. Subgroups and packaging share stsGr, lblTekGr and lblStsGr, and the Drugo and tariff
' imports share stsDrZaArt, lblTekDok and lblStsDok. VnesiKomint also collects the codes it saved
' and, when ZapisiKonfObjMatic is positive, reports them back to the service.
Partial Public Class PrefCentrala
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

    ''' <summary>
    ''' Returns True only when the fetch succeeds and no save fails or throws; an empty subgroup
    ''' table still returns True because the flag is set before the loop.
    ''' </summary>
    Private Function VnesiPodgrupi() As Boolean
        Dim Greska As Greski
        Dim BrPodg As Integer
        Dim tk As Integer
        Dim Podigni As Boolean
        Dim DSPodg As DataSet
        Dim BPodg As BazaPodgrupi
        Dim elg As Integer

        elg = 0
        BPodg = New BazaPodgrupi
        Dim TekEl As String
        Dim TekGranka As Integer

        VnesiPodgrupi = False
        DSPodg = New DataSet()
        ' The branch number is read from the text box on every call, so it must be filled in
        ' before the import runs.
        TekGranka = TxtVoInt(txtBrDena.Text)

        Dim WebSrv As WebRefSrv.wTrgSrv
        Try
            WebSrv = New WebRefSrv.wTrgSrv
            If Not WebSrv.ZemiPodelbi("Podgrupi", TekGranka, DSPodg) Then
                MessageBox.Show("NE DOBIV PODGRUPI")
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        ' This line is outside both Try blocks, so an exception from reading Tables(0) goes to the
        ' caller instead of becoming a message box.
        BrPodg = DSPodg.Tables(0).Rows.Count
        ' The bar gets the zero-based index while the label shows tk + 1; with 3 rows the bar ends
        ' at 2 of Maximum 3 and the label reads 3/3.
        stsGr.Maximum = BrPodg
        stsGr.Value = 0
        Try
            With DSPodg.Tables(0)
                VnesiPodgrupi = True
                For tk = 0 To .Rows.Count - 1
                    elg = elg + 1
                    TekEl = .Rows(tk).Item("Sifra_Podg").ToString
                    lblTekGr.Text = TekEl
                    ' DoEvents repaints the code and counter during a long import, and it also
                    ' lets other form events run in the middle of the loop.
                    Application.DoEvents()
                    ' The same BPodg instance serves every row, and Podigni runs with the row's
                    ' code before the fields are assigned, so the assignments and Zacuvaj act on
                    ' the state Podigni leaves for that code.
                    If BPodg.Podigni(TekEl, PodigniOpcii.PostoiNepostoi, Greska) = True Then
                        Podigni = True
                    Else
                        Podigni = False
                    End If
                    BPodg.ImePodGr = ObjVoStr(.Rows(tk).Item("Ime_Podg"))
                    BPodg.ImePodGr2 = ObjVoStr(.Rows(tk).Item("Ime_Podg2"))
                    BPodg.Sifra_Gru = ObjVoStr(.Rows(tk).Item("Sifra_Gr"))


                    ' A failed save marks the whole import as failed but does not stop the loop,
                    ' so the later rows are still written.
                    If BPodg.Zacuvaj(Greska) = False Then
                        VnesiPodgrupi = False
                    End If
                    stsGr.Value = tk
                    lblStsGr.Text = (tk + 1).ToString + "/" + BrPodg.ToString
                Next
            End With
        Catch ex As Exception
            ' An exception ends the loop at the current row; rows saved before it stay saved and
            ' the method returns False.
            VnesiPodgrupi = False
            MsgBox(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same pattern as VnesiPodgrupi for packaging types from the "KatAmb" division,
    ''' and writes the same progress controls.
    ''' </summary>
    Private Function VnesiAmbalazi() As Boolean
        Dim Greska As Greski
        Dim BrPodg As Integer
        Dim tk As Integer
        Dim Podigni As Boolean
        Dim DSPodg As DataSet
        Dim BPodg As BazaAmbal
        Dim elg As Integer

        elg = 0
        BPodg = New BazaAmbal
        Dim TekEl As String
        Dim TekGranka As Integer

        VnesiAmbalazi = False
        DSPodg = New DataSet()
        TekGranka = TxtVoInt(txtBrDena.Text)

        Dim WebSrv As WebRefSrv.wTrgSrv
        Try
            WebSrv = New WebRefSrv.wTrgSrv
            If Not WebSrv.ZemiPodelbi("KatAmb", TekGranka, DSPodg) Then
                MessageBox.Show("NE DOBIV AMBALAZI")
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        BrPodg = DSPodg.Tables(0).Rows.Count
        stsGr.Maximum = BrPodg
        stsGr.Value = 0
        Try
            With DSPodg.Tables(0)
                VnesiAmbalazi = True
                For tk = 0 To .Rows.Count - 1
                    elg = elg + 1
                    ' The packaging code in Sifra_Amb is the key given to Podigni for each row.
                    TekEl = .Rows(tk).Item("Sifra_Amb").ToString
                    lblTekGr.Text = TekEl
                    Application.DoEvents()
                    If BPodg.Podigni(TekEl, PodigniOpcii.PostoiNepostoi, Greska) = True Then
                        Podigni = True
                    Else
                        Podigni = False
                    End If
                    BPodg.ImeAmb = ObjVoStr(.Rows(tk).Item("ImeAmb"))
                    ' SodrziArt, VoGAmb and Tezina_Amb are converted with ObjVoDec, and the text
                    ' columns with ObjVoStr.
                    BPodg.SodrziArt = ObjVoDec(.Rows(tk).Item("SodrziArt"))
                    ' Only these three text values are trimmed before storing; ImeAmb is stored as
                    ' the service returns it.
                    BPodg.Sifra_GAmb = ObjVoStr(.Rows(tk).Item("Sifra_GAmb")).Trim
                    BPodg.VoGAmb = ObjVoDec(.Rows(tk).Item("VoGAmb"))
                    BPodg.Povratna = ObjVoStr(.Rows(tk).Item("Povratna")).Trim
                    BPodg.Plastika = ObjVoStr(.Rows(tk).Item("DaliPlastika")).Trim
                    BPodg.PlastTez = ObjVoDec(.Rows(tk).Item("Tezina_Amb"))


                    If BPodg.Zacuvaj(Greska) = False Then
                        VnesiAmbalazi = False
                    End If
                    stsGr.Value = tk
                    lblStsGr.Text = (tk + 1).ToString + "/" + BrPodg.ToString
                Next
            End With
        Catch ex As Exception
            VnesiAmbalazi = False
            MsgBox(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Imports five classifications in turn, from the divisions "Drugo1" to "Drugo5". The result is
    ''' set True before the loop, and any failed fetch returns False at once, leaving the
    ''' classifications already imported in place.
    ''' </summary>
    Private Function VnesiDrugoArt() As Boolean
        Dim Greska As Greski
        Dim BrPodg As Integer
        Dim j As Integer
        Dim tk As Integer
        Dim PolaSif As String
        Dim PajtonIme As String

        Dim Podigni As Boolean
        Dim DSPodg As DataSet
        Dim BPodg As BazaDrugoX
        Dim elg As Integer

        elg = 0
        BPodg = New BazaDrugoX
        Dim TekEl As String
        Dim TekGranka As Integer

        VnesiDrugoArt = False
        DSPodg = New DataSet()
        TekGranka = TxtVoInt(txtBrDena.Text)
        VnesiDrugoArt = True
        ' For j = 3 the division requested is "Drugo3", and each row's code and name come from the
        ' columns "Sifra_3" and "Ime_3".
        For j = 1 To 5
            PolaSif = "Sifra_" + j.ToString
            PajtonIme = "Ime_" + j.ToString

            Dim WebSrv As WebRefSrv.wTrgSrv

            Try
                WebSrv = New WebRefSrv.wTrgSrv
                ' The same DSPodg is passed on every pass and Tables(0) is read each time, so the
                ' loop relies on ZemiPodelbi putting the current classification's rows in the
                ' first table.
                If Not WebSrv.ZemiPodelbi("Drugo" + j.ToString, TekGranka, DSPodg) Then
                    MessageBox.Show("NE DOBIV PODELBA" + j.ToString)
                    Return False
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message)
                Return False
            End Try

            BrPodg = DSPodg.Tables(0).Rows.Count
            stsDrZaArt.Maximum = BrPodg
            stsDrZaArt.Value = 0
            ' A fresh object is created for each classification, and KoeDrugo is set to j so every
            ' saved row is tagged with the list it belongs to.
            BPodg = New BazaDrugoX
            BPodg.KoeDrugo = j.ToString
            Try
                With DSPodg.Tables(0)
                    For tk = 0 To .Rows.Count - 1
                        elg = elg + 1
                        TekEl = .Rows(tk).Item(PolaSif).ToString
                        ' The label prefixes the code with the classification number, for example
                        ' "pod.2 15".
                        lblTekDok.Text = "pod." + j.ToString + " " + TekEl
                        Application.DoEvents()
                        If BPodg.Podigni(TekEl, PodigniOpcii.PostoiNepostoi, Greska) = True Then
                            Podigni = True
                        Else
                            Podigni = False
                        End If
                        BPodg.Ime = ObjVoStr(.Rows(tk).Item(PajtonIme))

                        If BPodg.Zacuvaj(Greska) = False Then
                            VnesiDrugoArt = False
                        End If
                        stsDrZaArt.Value = tk
                        lblStsDok.Text = (tk + 1).ToString + "/" + BrPodg.ToString
                    Next
                End With
            Catch ex As Exception
                ' An exception inside one classification's rows marks the result False and moves
                ' on to the next j, unlike a fetch failure, which returns at once.
                VnesiDrugoArt = False
                MsgBox(ex.Message)
            End Try
        Next

    End Function
    ''' <summary>
    ''' Imports tariffs through the same fetch-loop-save pattern and reuses the progress controls of
    ''' VnesiDrugoArt.
    ''' </summary>
    Private Function VnesiTarifi() As Boolean
        Dim Greska As Greski
        Dim BrPodg As Integer
        Dim tk As Integer
        Dim Podigni As Boolean
        Dim DSPodg As DataSet
        Dim BPodg As BazaTarifi
        Dim elg As Integer

        elg = 0
        BPodg = New BazaTarifi
        Dim TekEl As String
        Dim TekGranka As Integer

        VnesiTarifi = False
        DSPodg = New DataSet()
        TekGranka = TxtVoInt(txtBrDena.Text)

        Dim WebSrv As WebRefSrv.wTrgSrv
        Try
            WebSrv = New WebRefSrv.wTrgSrv
            If Not WebSrv.ZemiPodelbi("Tarifi", TekGranka, DSPodg) Then
                MessageBox.Show("NE DOBIV TARIFI")
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        BrPodg = DSPodg.Tables(0).Rows.Count
        stsDrZaArt.Maximum = BrPodg
        stsDrZaArt.Value = 0
        Try
            With DSPodg.Tables(0)
                VnesiTarifi = True
                For tk = 0 To .Rows.Count - 1
                    elg = elg + 1
                    TekEl = .Rows(tk).Item("Sifra_Tar").ToString
                    lblTekDok.Text = "tarifa " + TekEl
                    Application.DoEvents()
                    If BPodg.Podigni(TekEl, PodigniOpcii.PostoiNepostoi, Greska) = True Then
                        Podigni = True
                    Else
                        Podigni = False
                    End If
                    BPodg.ImeTarifa = ObjVoStr(.Rows(tk).Item("ImeTar"))
                    ' ProcOsn is converted with ObjVoDec and stored beside the tariff name for
                    ' each Sifra_Tar code.
                    BPodg.ProcOsn = ObjVoDec(.Rows(tk).Item("ProcOsn"))

                    If BPodg.Zacuvaj(Greska) = False Then
                        VnesiTarifi = False
                    End If
                    stsDrZaArt.Value = tk
                    lblStsDok.Text = (tk + 1).ToString + "/" + BrPodg.ToString
                Next
            End With
        Catch ex As Exception
            VnesiTarifi = False
            MsgBox(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Imports business partners and records the codes that saved, so that in the matic mode the
    ''' service can be told which partners were transferred.
    ''' </summary>
    Private Function VnesiKomint() As Boolean
        Dim Greska As Greski
        Dim DtObjTmp As DataTable
        Dim BrKomint As Integer
        Dim tk As Integer
        Dim Podigni As Boolean
        Dim DSKomint As DataSet
        Dim DSObj As DataSet
        Dim BKomint As BazaKomint
        Dim elg As Integer
        Dim VoLista As String
        elg = 0
        BKomint = New BazaKomint
        Dim TekEl As String
        Dim TekGranka As Integer
        Dim HadSamoOsn As String

        VnesiKomint = False
        DSKomint = New DataSet()
        TekGranka = TxtVoInt(txtBrDena.Text)
        VoLista = ""
        DSObj = New DataSet
        ' DSObj and DtObjTmp collect the code of each partner that saves; the table is later found
        ' again by DtObjTmp.TableName.
        FormirajDataSet(DSObj, DtObjTmp)
        ' The flag is inverted from the checkbox: a checked chSamoOsnPod gives "N" and an
        ' unchecked one gives "D".
        HadSamoOsn = "D"
        If chSamoOsnPod.Checked = True Then
            HadSamoOsn = "N"
        End If
        Dim WebSrv As WebRefSrv.wTrgSrv
        Try
            WebSrv = New WebRefSrv.wTrgSrv
            ' A positive ZapisiKonfObjMatic selects ZemiKomintPoNovo, keyed by this object's name
            ' TekParam.ImeOvojObj; otherwise ZemiKomint is called with the branch number and
            ' HadSamoOsn.
            If ZapisiKonfObjMatic > 0 Then
                If Not WebSrv.ZemiKomintPoNovo(DSKomint, TekParam.ImeOvojObj, VoLista) Then
                    MessageBox.Show("NE DOBIV KOMINTENTI")
                    Return False
                End If
            Else
                If Not WebSrv.ZemiKomint("", DSKomint, TekGranka, HadSamoOsn, "", "") Then
                    MessageBox.Show("NE DOBIV KOMINTENTI")
                    Return False
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        ' Like the other imports, this reads Tables(0) outside any Try, so an exception here goes
        ' to the caller.
        BrKomint = DSKomint.Tables(0).Rows.Count
        stsKomint.Maximum = BrKomint
        stsKomint.Value = 0
        VnesiKomint = True
        Try
            With DSKomint.Tables(0)
                For tk = 0 To .Rows.Count - 1
                    elg = elg + 1
                    ' The partner code in Sifra_Kup is both the Podigni key and the value later
                    ' added to DSObj.
                    TekEl = .Rows(tk).Item("Sifra_Kup").ToString
                    lblTekKom.Text = TekEl
                    Application.DoEvents()
                    If BKomint.Podigni(TekEl, PodigniOpcii.PostoiNepostoi, Greska) = True Then
                        Podigni = True
                    Else
                        Podigni = False
                    End If
                    BKomint.ImeKup = ObjVoStr(.Rows(tk).Item("ImeKup"))
                    BKomint.Adresa = ObjVoStr(.Rows(tk).Item("Adresa"))
                    BKomint.SMesto = ObjVoStr(.Rows(tk).Item("SMesto"))
                    BKomint.Posta = ObjVoStr(.Rows(tk).Item("Posta"))
                    BKomint.Telefon = ObjVoStr(.Rows(tk).Item("Telefon"))
                    BKomint.Sifra_Nivo = ObjVoStr(.Rows(tk).Item("Sifra_Nivo"))
                    BKomint.Rok_Dosp = ObjVoInt(.Rows(tk).Item("Rok_Dosp"))
                    BKomint.Kasa = ObjVoDec(.Rows(tk).Item("Kasa"))
                    BKomint.KojaCenaKom = ObjVoStr(.Rows(tk).Item("KojaCena"))
                    BKomint.MozeIsporaka = ObjVoStr(.Rows(tk).Item("MozeIsporaka"))
                    ' HadSamoOsn is tested in both fetch modes, although only ZemiKomint receives
                    ' it. With "N" these columns are not read, so the table need not contain them,
                    ' and these properties keep whatever the shared BKomint holds after Podigni.
                    If HadSamoOsn = "D" Then
                        BKomint.ImeKup2 = ObjVoStr(.Rows(tk).Item("ImeKup2"))
                        BKomint.Adresa2 = ObjVoStr(.Rows(tk).Item("Adresa2"))
                        BKomint.Zemja = ObjVoStr(.Rows(tk).Item("Zemja"))
                        BKomint.IspZemja = ObjVoStr(.Rows(tk).Item("IspZemja"))
                        BKomint.Telefon1 = ObjVoStr(.Rows(tk).Item("Tel1"))
                        BKomint.Fax = ObjVoStr(.Rows(tk).Item("Fax"))
                        BKomint.EMail = ObjVoStr(.Rows(tk).Item("EMail"))
                        BKomint.Web = ObjVoStr(.Rows(tk).Item("AdrWeb"))
                        BKomint.Ziro = ObjVoStr(.Rows(tk).Item("Ziro"))
                        BKomint.Banka = ObjVoStr(.Rows(tk).Item("Banka"))
                        BKomint.Ziro2 = ObjVoStr(.Rows(tk).Item("Ziro2"))
                        BKomint.Banka2 = ObjVoStr(.Rows(tk).Item("Banka2"))
                        BKomint.Danocen = ObjVoStr(.Rows(tk).Item("Danocen"))
                        BKomint.Sopstvenik = ObjVoStr(.Rows(tk).Item("Sopstvenik"))
                        BKomint.Sifra_pat = ObjVoStr(.Rows(tk).Item("Sifra_Pat"))
                        BKomint.Sifra_pat2 = ObjVoStr(.Rows(tk).Item("Sifra_Pat2"))
                        BKomint.Sifra_grad = ObjVoStr(.Rows(tk).Item("Sifra_Grad"))
                        BKomint.TipKup = ObjVoStr(.Rows(tk).Item("TipKup"))
                        BKomint.Sifra_Reg = ObjVoStr(.Rows(tk).Item("Sifra_Reg"))
                        BKomint.KojaSmetka = ObjVoStr(.Rows(tk).Item("KojaSmetka"))
                        BKomint.KDrugo1 = ObjVoStr(.Rows(tk).Item("KDrugo1"))
                        BKomint.KDrugo2 = ObjVoStr(.Rows(tk).Item("KDrugo2"))
                        BKomint.KDrugo3 = ObjVoStr(.Rows(tk).Item("KDrugo3"))
                        BKomint.KDrugo4 = ObjVoStr(.Rows(tk).Item("KDrugo4"))
                        BKomint.KDrugo5 = ObjVoStr(.Rows(tk).Item("KDrugo5"))
                        BKomint.UcesKom = ObjVoDec(.Rows(tk).Item("Uces"))
                        BKomint.BrPoseti = ObjVoInt(.Rows(tk).Item("BrPoseti"))
                        BKomint.DirDistr = ObjVoStr(.Rows(tk).Item("DirDistr"))

                        BKomint.ZemaOd = ObjVoStr(.Rows(tk).Item("ZemaOd"))
                        BKomint.Kontakt = ObjVoStr(.Rows(tk).Item("Kontakt"))
                        BKomint.Zabeleska = ObjVoStr(.Rows(tk).Item("Zabeleska"))
                        BKomint.Aktiven = ObjVoStr(.Rows(tk).Item("Aktiven"))
                        BKomint.DogovorBroj = ObjVoStr(.Rows(tk).Item("DogovorBroj"))
                        BKomint.BrProdM = ObjVoInt(.Rows(tk).Item("BrProdMesta"))
                        BKomint.BrAktProdM = ObjVoInt(.Rows(tk).Item("BrAktProdMesta"))
                        BKomint.ImaBanka = ObjVoStr(.Rows(tk).Item("ImaBanka"))
                        BKomint.AltImeKup = ObjVoStr(.Rows(tk).Item("Alt_ImeKup"))
                        BKomint.AltAdresa = ObjVoStr(.Rows(tk).Item("Alt_Adresa"))
                        BKomint.Garancija = ObjVoStr(.Rows(tk).Item("Garancija"))
                        BKomint.MatBr = ObjVoStr(.Rows(tk).Item("MatBr"))
                        BKomint.LimitDolzi = ObjVoDec(.Rows(tk).Item("Limit_Dolzi"))
                    End If
                    ' Every partner gets the same Prenesen value, VoLista, which is set before the
                    ' fetch and passed only to ZemiKomintPoNovo.
                    BKomint.Prenesen = VoLista
                    ' Only a partner whose save succeeds is added to DSObj, so a partner that
                    ' failed to save is never reported back as transferred.
                    If BKomint.Zacuvaj(Greska) = True Then
                        DodajVoDataSet(DSObj, DtObjTmp, TekEl)
                    Else
                        VnesiKomint = False
                    End If
                    stsKomint.Value = tk
                    lblStsKom.Text = (tk + 1).ToString + "/" + BrKomint.ToString
                Next
            End With
        Catch ex As Exception
            VnesiKomint = False
            MsgBox(ex.Message)
        End Try
        ' This runs even after failed saves or an exception in the loop, and it reports whatever
        ' codes were collected up to that point.
        If ZapisiKonfObjMatic > 0 Then
            If DSObj.Tables(DtObjTmp.TableName).Rows.Count > 0 Then
                Try
                    Dim NVOJO As Integer
                    Dim WebSrvZOM As WebRefSrv.wTrgSrv
                    NVOJO = 0
                    WebSrvZOM = New WebRefSrv.wTrgSrv
                    ' NVOJO starts at 0 and is shown after the call; if it comes back as 12 with
                    ' 15 collected codes, the label reads "O12/15".
                    If WebSrvZOM.OznaciPreneseniMatic(DSObj, TekParam.ImeOvojObj, "komint", NVOJO) = False Then
                        MessageBox.Show("GRESKA PRI OZNACUVANJE NA PRENESENI KOMINTENTI")
                        ' A failure to mark the transferred partners returns False even when every
                        ' partner saved.
                        Return False
                    End If
                    lblStsKom.Text = "O" + NVOJO.ToString + "/" + DSObj.Tables(DtObjTmp.TableName).Rows.Count.ToString
                    Application.DoEvents()
                Catch ex As Exception
                    MessageBox.Show(ex.Message)
                    Return False
                End Try
            End If
        End If
    End Function
End Class
