' Moves data between this database and a remote side in both directions, driven by the checkboxes
' on the form. Raboti is the entry point: it clears the progress bars and labels, calls ZemiOdCen
' for "Z" or PratiSe for any other value, and colors lblStatus by the returned
' RezultatiPrefrlanje. Both directions go through their checkboxes in a fixed order and call one
' routine per kind of data. They report through a ByRef message that becomes GOTOVO on success and
' otherwise holds the last error text. The shown Vnesi routines share one pattern: fetch a DataSet
' from wTrgSrv.ZemiPodelbi, then load and save each row through a Baza object while a progress bar
' advances.
Imports System.Data.SqlClient
Imports WTrgP.Konv

Partial Public Class PrefDokVoDrFirma
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

#Region "****** Raboti ****"

    ''' <summary>
    ''' Called with "Z" to import and with anything else to export. The value it returns is the same
    ''' one that picks the status color.
    ''' </summary>
    Private Function Raboti(ByVal ZemiPrati As String) As RezultatiPrefrlanje
        Dim cmd As SqlCommand = New SqlCommand
        Dim CelaPoraka As String
        Dim Rezultat As RezultatiPrefrlanje
        ' Progress bars and labels are zeroed before each run so counts from a previous run do not
        ' remain. DoEvents lets the form repaint before the transfer blocks the UI thread.
        stsGr.Value = 0 : stsKomint.Value = 0 : stsKatArt.Value = 0 : stsDrZaArt.Value = 0
        stsNar.Value = 0 : stsDrZaKom.Value = 0
        lblStsGr.Text = "" : lblStsKom.Text = "" : lblStsArt.Text = "" : lblStsDok.Text = ""
        lblStsNar.Text = "" : lblstsDrZaKom.Text = ""
        lblTekGr.Text = "" : lblTekKom.Text = "" : lblTekArt.Text = "" : lblTekDok.Text = ""
        lblTekNar.Text = "" : lblTekRazl.Text = ""
        Application.DoEvents()
        Try
            lblStatus.Text = "aktiviram vrska..."
            Application.DoEvents()
            lblStatus.Text = "prenos..."
            If ZemiPrati = "Z" Then
                ' CelaPoraka is passed ByRef and filled by the called routine with GOTOVO or the
                ' last error text. That text is then shown in lblStatus.
                Rezultat = ZemiOdCen(CelaPoraka)
            Else
                Rezultat = PratiSe(CelaPoraka)
            End If

            lblStatus.Text = CelaPoraka
            ' Yellow marks NemaNisto and green marks Gotovo. Red covers every other result,
            ' including Neuspeh.
            If Rezultat = RezultatiPrefrlanje.NemaNisto Then
                lblStatus.BackColor = Color.Yellow
            ElseIf Rezultat = RezultatiPrefrlanje.Gotovo Then
                lblStatus.BackColor = Color.LightGreen
            Else
                lblStatus.BackColor = Color.Red
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            ' An exception from either direction is shown to the user and turned into Neuspeh with
            ' a red status.
            Rezultat = RezultatiPrefrlanje.Neuspeh
            lblStatus.BackColor = Color.Red
        Finally
            Try
                ' cnCen is closed after every run, whatever the outcome. Any error from Close is
                ' swallowed so it cannot replace the result being returned.
                cnCen.Close()
            Catch
            End Try
        End Try
        Return Rezultat
    End Function

#End Region

#Region "****** Zemi od cen. ****"

    ''' <summary>
    ''' Fills Poraka with GOTOVO when every selected import step succeeds, or with the text of the
    ''' last failing step.
    ''' </summary>
    Private Function ZemiOdCen(ByRef Poraka As String) As RezultatiPrefrlanje
        Dim Uspeh As Boolean = True

        Try
            Poraka = ""

            ' Customer code lists run in this order, and each step runs even when an earlier one
            ' failed. Poraka is overwritten by each failure, so if gradovi and nivo both fail it
            ' ends as "greska-nivo". This checkbox is cleared even when a step failed.
            If chZemiPodSifrKom.Checked = True Then
                If VnesiGrad() = False Then
                    Poraka = "greska-gradovi"
                End If

                If VnesiGRegion() = False Then
                    Poraka = "greska-region"
                End If
                If VnesiGTipKup() = False Then
                    Poraka = "greska-tipkup"
                End If

                If VnesiKDrugo1() = False Then
                    Poraka = "greska-kdrugo1"
                End If
                If VnesiKDrugo2() = False Then
                    Poraka = "greska-kdrugo2"
                End If
                If VnesiKDrugo3() = False Then
                    Poraka = "greska-kdrugo3"
                End If
                If VnesiKDrugo4() = False Then
                    Poraka = "greska-kdrugo4"
                End If
                If VnesiKDrugo5() = False Then
                    Poraka = "greska-kdrugo5"
                End If
                If VnesiNivo() = False Then
                    Poraka = "greska-nivo"
                End If
                If VnesiPatnik() = False Then
                    Poraka = "greska-komercijalisti"
                End If
                chZemiPodSifrKom.Checked = False
            End If

            ' Customers and their objects are both attempted. The checkbox is cleared only when
            ' both succeed, so a failed import stays selected for the next run.
            If chZemiKom.Checked = True Then
                Dim Uspej As Boolean = True
                If VnesiKomint() = False Then
                    Poraka = "greska-komintenti" : Uspej = False
                End If
                If VnesiKObjekti() = False Then
                    Poraka = "greska-objekti" : Uspej = False
                End If
                If Uspej = True Then chZemiKom.Checked = False
            End If

            ' As with the customer code lists, this checkbox is cleared even after a failed step;
            ' only Poraka reports the failure.
            If chZemiPodSifrArt.Checked = True Then
                If VnesiGrupi() = False Then
                    Poraka = "greska-grupi"
                End If
                If VnesiPodgrupi() = False Then
                    Poraka = "greska-podgrupi"
                End If
                If VnesiBrandovi() = False Then
                    Poraka = "greska-brandovi"
                End If
                If VnesiDrugoArt() = False Then
                    Poraka = "greska-dr.podelbi za art."
                End If
                If VnesiTarifi() = False Then
                    Poraka = "greska-tarifi"
                End If
                chZemiPodSifrArt.Checked = False
            End If

            If chZemiArt.Checked = True Then
                Dim Uspej As Boolean = True
                If VnesiArtikli() = False Then
                    Poraka = "greska-artikli" : Uspej = False
                End If

                ' Bar codes are imported only when ZapisiKonfObjMatic is below 1. Otherwise the
                ' article import alone decides whether the checkbox stays checked.
                If ZapisiKonfObjMatic < 1 Then
                    If VnesiBarKodovi() = False Then
                        Poraka = "greska-bar kodovi" : Uspej = False
                    End If
                End If
                If Uspej = True Then chZemiArt.Checked = False
            End If

            If chFinDok.Checked = True Then
                ' The Boolean from ZemiFinDokSe is not checked. Its failures show message boxes
                ' but leave Poraka and the result unchanged.
                ZemiFinDokSe()
            End If


            ' GOTOVO is reported only when none of the steps above set an error text.
            If String.IsNullOrEmpty(Poraka) Then
                Poraka = "GOTOVO"

                ZemiOdCen = RezultatiPrefrlanje.Gotovo
            Else
                ZemiOdCen = RezultatiPrefrlanje.Neuspeh
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            ' An exception jumps to Greska and gives Neuspeh. Poraka keeps whatever text it held
            ' when the exception occurred, which may still be empty.
            GoTo Greska
        End Try
        ' Reached only on the normal path, so the Greska assignment cannot overwrite a result
        ' already set.
        Exit Function
Greska:
        ZemiOdCen = RezultatiPrefrlanje.Neuspeh
    End Function

#End Region

#Region "****** PratiSe ****"

    ''' <summary>
    ''' Export counterpart of ZemiOdCen, with the same ByRef message. Only the document step writes
    ''' error text into Poraka.
    ''' </summary>
    Private Function PratiSe(ByRef Poraka As String) As RezultatiPrefrlanje
        Dim i, LimitRedica As Integer
        Dim Zapisano As Boolean = False
        Dim NajdiKoiDokPrenesi() As SrvKonfObj.NasKonfDokPrenDrBaza
        Dim Septe As Boolean
        Dim KonigStr As String
        Dim NajdiOE, NajdiSifDok, NajdiSifObj As Integer

        Try
            Poraka = ""
            If chPratiPodSifr.Checked = True Then
                ' The checkbox clears only when PratiSitePodSifr succeeds. Failures here and in
                ' the customer and article steps do not set Poraka, so they leave the final result
                ' as it was.
                If PratiSitePodSifr() = True Then chPratiPodSifr.Checked = False
            End If
            If chPratiKom.Checked = True Then
                ' PratiKomint's result is kept in Septe so that PratiKObjekti is still called. The
                ' checkbox clears only when both succeed.
                Septe = PratiKomint()
                If PratiKObjekti() = True Then
                    If Septe = True Then chPratiKom.Checked = False
                End If
            End If
            If chPratiArt.Checked = True Then
                If PratiArtikli() = True Then chPratiArt.Checked = False
            End If


            If chPratiDok.Checked = True Then
                ' Returns only "dokr" documents whose configuration names TekParam.ImeOvojObj as
                ' source with Turni equal to D, each paired with its target codes.
                Call NajdiKombinacii(NajdiKoiDokPrenesi, "dokr", "T")

                ' Nothing means ZapisiKonfObj was below 1. LimitRedica -1 then takes the same
                ' no-documents branch as an empty array, for which UBound also gives -1.
                If NajdiKoiDokPrenesi Is Nothing Then
                    NajdiOE = 0
                    NajdiSifDok = 0
                    NajdiSifObj = 0
                    KonigStr = ""
                    i = 0
                    LimitRedica = -1
                    Zapisano = True
                Else
                    LimitRedica = UBound(NajdiKoiDokPrenesi)
                End If

                If LimitRedica < 0 Then
                    lblNar.Text = resTek.GetStrRob("p-matdok")
                    lblTekNar.Text = "NEMA novi dok."
                Else
                    ' Each document is sent even when an earlier one failed. Any failure leaves
                    ' the error text set, so the whole run ends as Neuspeh.
                    For i = 0 To LimitRedica
                        If Zapisano = False Then
                            NajdiOE = NajdiKoiDokPrenesi(i).ISifra_Oe
                            NajdiSifDok = NajdiKoiDokPrenesi(i).ISifra_Dok
                            KonigStr = NajdiKoiDokPrenesi(i).ISifra_Kup
                            NajdiSifObj = NajdiKoiDokPrenesi(i).ISifra_Obj
                        End If
                        If PratiDokum(NajdiKoiDokPrenesi(i)) = False Then
                            Poraka = "greska - mat.dokumenti"
                        End If
                    Next
                End If
            End If

            If chPratiNar.Checked = True Then
            End If

            ' Only an empty Poraka yields Gotovo. Every other path, including a caught exception,
            ' falls through to Neuspeh below.
            If String.IsNullOrEmpty(Poraka) Then
                Poraka = "GOTOVO"

                PratiSe = RezultatiPrefrlanje.Gotovo
                Exit Function
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        PratiSe = RezultatiPrefrlanje.Neuspeh
    End Function

#End Region


    ''' <summary>
    ''' Fills the ByRef array with rows of ImeTabela dated up to txtDatDo that the transfer
    ''' configuration allows in direction TurniVleci ("T" or "V"). Each row also gets the
    ''' partner-side codes, database name and URL from the configuration. Leaves Nothing when
    ''' ZapisiKonfObj is below 1, and an empty array when no row qualifies.
    ''' </summary>
    Private Sub NajdiKombinacii(ByRef NajdiKoiDokOdKonfig() As SrvKonfObj.NasKonfDokPrenDrBaza, ByVal ImeTabela As String, ByVal TurniVleci As String)
        NajdiKoiDokOdKonfig = Nothing
        If ZapisiKonfObj < 1 Then Exit Sub
        ' Lowercased so the comparisons with "dokr" and "naracki" below match however the caller
        ' spells the name. The lowered name is also what the stored procedure and the
        ' configuration lookup receive.
        ImeTabela = ImeTabela.ToLower

        Dim dr As SqlDataReader : Dim cmd As New SqlCommand
        Dim Konig As SrvKonfObj.NasKonfDokPrenDrBaza, BrDod As Integer

        Dim j As Integer = -1
        ' The read buffer starts with 31 slots (indices 0 to 30) and grows by 10 whenever the row
        ' index passes its bound. For 35 rows, index 31 raises the bound to 40, and the trim after
        ' the loop cuts it back to 0 to 34.
        Const LimitLotovi As Integer = 30
        Dim BrRed As Integer = LimitLotovi
        Dim ZaSop(BrRed) As SrvKonfObj.NasKonfDokPrenDrBaza
        Try
            With cmd
                .Connection = cn : .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_NajdiDokZaPrenDrBaza"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@ImeTabela", ImeTabela))
                .Parameters.Add(New SqlParameter("@Datum_Do", txtDatDo.Value))
                dr = .ExecuteReader()
            End With
            With dr
                Do While .Read
                    j += 1
                    If j > BrRed Then
                        BrRed += 10 : ReDim Preserve ZaSop(BrRed)
                    End If
                    ZaSop(j).ISifra_Oe = System.Convert.ToInt32(.Item("Sifra_OE"))
                    ' For "dokr" the customer and object codes are read as well. For "naracki"
                    ' only Sifra_OE and Sifra_Nar are filled, the latter into ISifra_Dok.
                    If ImeTabela = "dokr" Then
                        ZaSop(j).ISifra_Dok = System.Convert.ToInt32(.Item("Sifra_Dok"))
                        ZaSop(j).ISifra_Kup = Konv.ObjVoStr(.Item("Sifra_Kup"))
                        ZaSop(j).ISifra_Obj = Konv.ObjVoInt(.Item("Sifra_Obj"))
                    ElseIf ImeTabela = "naracki" Then
                        ZaSop(j).ISifra_Dok = System.Convert.ToInt32(.Item("Sifra_Nar"))
                    End If
                Loop
                .Close()
            End With
            ' With no rows j is still -1, so both arrays become empty and the loop below does not
            ' run.
            BrRed = j
            ReDim Preserve ZaSop(BrRed)
            ReDim NajdiKoiDokOdKonfig(BrRed)
            BrDod = -1
            For j = 0 To BrRed
                ' Rows with no matching configuration entry are dropped. Matches are packed from
                ' index 0 using BrDod, so the result can be shorter than ZaSop.
                If SrvKonfObj.NajdiOdKonfDokPrenos(ImeTabela, ZaSop(j).ISifra_Oe, ZaSop(j).ISifra_Dok, ZaSop(j).ISifra_Kup, ZaSop(j).ISifra_Obj, Konig) = True Then
                    If TurniVleci = "T" Then
                        ' Direction "T": the configured Izvor must equal TekParam.ImeOvojObj and
                        ' Turni must be D.
                        If Konig.Izvor = TekParam.ImeOvojObj AndAlso Konig.Turni = "D" Then
                            BrDod += 1
                            NajdiKoiDokOdKonfig(BrDod).ISifra_Oe = ZaSop(j).ISifra_Oe
                            NajdiKoiDokOdKonfig(BrDod).ISifra_Dok = ZaSop(j).ISifra_Dok
                            NajdiKoiDokOdKonfig(BrDod).ISifra_Kup = ZaSop(j).ISifra_Kup
                            NajdiKoiDokOdKonfig(BrDod).ISifra_Obj = ZaSop(j).ISifra_Obj
                            NajdiKoiDokOdKonfig(BrDod).PSifra_Oe = Konig.PSifra_Oe
                            NajdiKoiDokOdKonfig(BrDod).PSifra_Dok = Konig.PSifra_Dok
                            NajdiKoiDokOdKonfig(BrDod).PSifra_Kup = Konig.PSifra_Kup
                            NajdiKoiDokOdKonfig(BrDod).PGolMal = Konig.PGolMal
                            NajdiKoiDokOdKonfig(BrDod).PImeBaza = Konig.PImeBaza
                            NajdiKoiDokOdKonfig(BrDod).PUrl = Konig.PUrl
                        End If
                    ElseIf TurniVleci = "V" Then
                        ' Direction "V": TekParam.ImeOvojObj must occur anywhere inside
                        ' PrenosVoObj, as a substring match, and Vleci must be D.
                        If Konig.PrenosVoObj.IndexOf(TekParam.ImeOvojObj) > -1 AndAlso Konig.Vleci = "D" Then
                            BrDod += 1
                            NajdiKoiDokOdKonfig(BrDod).ISifra_Oe = ZaSop(j).ISifra_Oe
                            NajdiKoiDokOdKonfig(BrDod).ISifra_Dok = ZaSop(j).ISifra_Dok
                            NajdiKoiDokOdKonfig(BrDod).ISifra_Kup = ZaSop(j).ISifra_Kup
                            NajdiKoiDokOdKonfig(BrDod).ISifra_Obj = ZaSop(j).ISifra_Obj
                            NajdiKoiDokOdKonfig(BrDod).PSifra_Oe = Konig.PSifra_Oe
                            NajdiKoiDokOdKonfig(BrDod).PSifra_Dok = Konig.PSifra_Dok
                            NajdiKoiDokOdKonfig(BrDod).PSifra_Kup = Konig.PSifra_Kup
                            NajdiKoiDokOdKonfig(BrDod).PGolMal = Konig.PGolMal
                            NajdiKoiDokOdKonfig(BrDod).PImeBaza = Konig.PImeBaza
                            NajdiKoiDokOdKonfig(BrDod).PUrl = Konig.PUrl
                        End If
                    End If
                End If
            Next
            ' Trims the unused slots. BrDod -1 leaves an empty array, which PratiSe treats as no
            ' new documents.
            ReDim Preserve NajdiKoiDokOdKonfig(BrDod)
        Catch ex As Exception
            Try
                ' The reader is closed before rethrowing so that connection cn can run later
                ' commands. If the failure came before dr was assigned, the Close error is
                ' swallowed and the original exception still propagates.
                dr.Close()
            Catch ex2 As Exception
            End Try
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Gets from the web service the list of "AnFinDok" documents up to txtDatDo for this object in
    ''' direction "V", imports each with ZemiFinDok, and marks the imported rows with
    ''' OznaciPrateniFinDok. Returns False only when the list cannot be obtained or an exception
    ''' escapes. A failure on one document shows a message, unchecks chFinDok and moves on.
    ''' </summary>
    Private Function ZemiFinDokSe() As Boolean
        Dim i As Integer : Dim ObjDt As DataSet

        Dim servis As WTrgP.WebRefSrv.wTrgSrv : Dim DtIos As DataSet

        Try
            servis = New WTrgP.WebRefSrv.wTrgSrv
            If servis.NajdiKombinacii(ObjDt, txtDatDo.Value, "AnFinDok", TekParam.ImeOvojObj, "V") = False Then
                MessageBox.Show("NE DOBIV fin.dok.")
                Return False
            End If
            ' An empty list counts as success: the label says there are no new documents and True
            ' is returned.
            If ObjDt.Tables(0).Rows.Count < 1 Then lblTekIOS.Text = "NEMA novi dok." : Return True

            For i = 0 To ObjDt.Tables(0).Rows.Count - 1
                DtIos = New DataSet
                ' A fresh DataSet per document means each marking call sees only that document's
                ' rows. Both ids are passed as strings taken from the Sifra_OE and Sifra_Dok
                ' columns.
                If ZemiFinDok(DtIos, ObjDt.Tables(0).Rows(i).Item("Sifra_OE").ToString, ObjDt.Tables(0).Rows(i).Item("Sifra_Dok").ToString) = False Then
                    MessageBox.Show("greska-fin.dok.") : chFinDok.Checked = False
                End If
                ' DtIos is read even after ZemiFinDok fails. If it holds no table, Tables(0)
                ' throws and the catch ends the whole pass with False.
                If DtIos.Tables(0).Rows.Count > 0 Then
                    lblStatus.Text = "Oznacuvam preneseni fin.dok. " & DtIos.Tables(0).Rows.Count
                    Application.DoEvents()
                    If OznaciPrateniFinDok(DtIos) = False Then
                        MsgBox("Greska pri oznacuvanje na preneseni fin.dok.")
                    End If
                End If

            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try
        Return True
    End Function

#Region " ZEMI GRUPI  ***** "

    ''' <summary>
    ''' Imports groups from the service's "Grupi" list, using the day count from txtBrDena. Returns
    ''' False when the list cannot be fetched, any save fails or an exception occurs. An empty list
    ''' returns True.
    ''' </summary>
    Private Function VnesiGrupi() As Boolean
        Dim U As Integer = 0
        Dim BazaG As New BazaGrupi
        Dim GreskaZacuvaj As Boolean = False
        Dim LimArt, i, BrDena As Integer
        Dim PostojiG As String
        Dim Dozvoli As Boolean
        Dim Greski As Greski
        Dim Dozvola As Boolean = False
        Dim ObjDt As New DataSet

        BrDena = TxtVoInt(txtBrDena.Text)
        Dim servis As WTrgP.WebRefSrv.wTrgSrv
        Try
            servis = New WTrgP.WebRefSrv.wTrgSrv
            If servis.ZemiPodelbi("Grupi", BrDena, ObjDt) = False Then
                MessageBox.Show("NE DOBIV GRUPI") : Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message) : Return False
        End Try

        LimArt = ObjDt.Tables(0).Rows.Count
        stsGr.Maximum = LimArt : stsGr.Value = 0
        Try
            With ObjDt.Tables(0)
                For i = 0 To .Rows.Count - 1
                    U = U + 1
                    PostojiG = .Rows(i).Item("Sifra_Gr").ToString()
                    lblTekGr.Text = PostojiG : Application.DoEvents()
                    ' One BazaG object is reused for every row. For each row, Podigni runs for
                    ' that row's code before the name is set and Zacuvaj is called.
                    If BazaG.Podigni(PostojiG, PodigniOpcii.PostoiNepostoi, Greski) = True Then
                        Dozvoli = True
                    Else
                        Dozvoli = False
                    End If
                    BazaG.ImeGrupa = Konv.ObjVoStr(.Rows(i).Item("Ime_Gr"))
                    ' A failed save sets GreskaZacuvaj and processing continues with the next row,
                    ' so one bad group does not stop the rest.
                    If BazaG.Zacuvaj(Greski) = False Then
                        GreskaZacuvaj = True : GoTo ProdolzhiVoIf
                    End If
ProdolzhiVoIf:
                    ' The bar lags one step behind the label. With 3 rows the bar shows 0, 1, 2
                    ' while the label reads 1/3, 2/3, 3/3.
                    stsGr.Value = i : lblStsGr.Text = (i + 1).ToString & "/" & LimArt.ToString
                Next
                ' Dozvola becomes True once the loop ends only if every Zacuvaj succeeded. A failed
                ' save or an exception makes the function return False.
                Dozvola = Not GreskaZacuvaj
            End With
        Catch ex As Exception
            Dozvola = False
            MsgBox(ex.Message)
        End Try
        Return Dozvola
    End Function

#End Region

#Region "   *****  ZEMI PODGRUPI  *****"

    ''' <summary>
    ''' Follows the VnesiGrupi pattern for the "Podgrupi" list, with the same success rules. It also
    ''' reuses the stsGr bar and the group labels for its progress.
    ''' </summary>
    Private Function VnesiPodgrupi() As Boolean
        Dim U As Integer = 0

        Dim BazaG As New BazaPodgrupi
        Dim GreskaZacuvaj As Boolean = False
        Dim LimArt, i, BrDena As Integer
        Dim PostojiG As String
        Dim Dozvoli As Boolean
        Dim Greski As Greski
        Dim Dozvola As Boolean = False
        Dim ObjDt As New DataSet

        BrDena = TxtVoInt(txtBrDena.Text)
        Dim servis As WTrgP.WebRefSrv.wTrgSrv
        Try
            servis = New WTrgP.WebRefSrv.wTrgSrv
            If servis.ZemiPodelbi("Podgrupi", BrDena, ObjDt) = False Then
                MessageBox.Show("NE DOBIV PODGRUPI") : Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message) : Return False
        End Try

        LimArt = ObjDt.Tables(0).Rows.Count
        stsGr.Maximum = LimArt : stsGr.Value = 0
        Try
            With ObjDt.Tables(0)
                For i = 0 To .Rows.Count - 1
                    U = U + 1
                    PostojiG = .Rows(i).Item("Sifra_Podg").ToString()
                    lblTekGr.Text = PostojiG : Application.DoEvents()
                    If BazaG.Podigni(PostojiG, PodigniOpcii.PostoiNepostoi, Greski) = True Then
                        Dozvoli = True
                    Else
                        Dozvoli = False
                    End If
                    BazaG.ImePodGr = Konv.ObjVoStr(.Rows(i).Item("Ime_Podg"))
                    BazaG.ImePodGr2 = Konv.ObjVoStr(.Rows(i).Item("Ime_Podg2"))
                    ' The parent group code comes from the row. In ZemiOdCen, VnesiGrupi runs just
                    ' before this, so groups fetched in the same run are saved first.
                    BazaG.Sifra_Gru = Konv.ObjVoStr(.Rows(i).Item("Sifra_Gr"))
                    If BazaG.Zacuvaj(Greski) = False Then
                        GreskaZacuvaj = True : GoTo ProdolzhiVoIf
                    End If
ProdolzhiVoIf:
                    stsGr.Value = i : lblStsGr.Text = (i + 1).ToString & "/" & LimArt.ToString
                Next
                Dozvola = Not GreskaZacuvaj
            End With
        Catch ex As Exception
            Dozvola = False
            MsgBox(ex.Message)
        End Try
        Return Dozvola
    End Function

#End Region

#Region "*** ZEMI Drugoart ***"

    ''' <summary>
    ''' Imports five divisions in turn, fetching "Drugo1" to "Drugo5" and reading columns Sifra_n
    ''' and Ime_n for division n. All five share the stsDrZaArt bar and lblStsDok.
    ''' </summary>
    Private Function VnesiDrugoArt() As Boolean
        Dim U As Integer = 0
        Dim BazaG As New BazaDrugoX
        Dim LimArt, BrDena, j As Integer
        Dim PostojiG As String
        Dim KoeDrugo As Integer
        Dim GreskaPodelba As Boolean = False
        Dim Dozvoli As Boolean
        Dim Greski As Greski
        Dim Dozvola As Boolean = False
        Dim ObjDt As New DataSet
        Dim SifraD As String
        Dim ImeD As String

        BrDena = TxtVoInt(txtBrDena.Text)
        For KoeDrugo = 1 To 5
            SifraD = "Sifra_" & KoeDrugo.ToString()
            ImeD = "Ime_" & KoeDrugo.ToString()
            Try
                Dim servis As WTrgP.WebRefSrv.wTrgSrv
                servis = New WTrgP.WebRefSrv.wTrgSrv
                ' A fetch failure returns False at once, so the remaining divisions are not
                ' imported in that run.
                If servis.ZemiPodelbi("Drugo" & KoeDrugo.ToString(), BrDena, ObjDt) = False Then
                    MessageBox.Show("NE DOBIV PODELBA" & KoeDrugo.ToString()) : Return False
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message) : Return False
            End Try

            LimArt = ObjDt.Tables(0).Rows.Count
            stsDrZaArt.Maximum = LimArt
            stsDrZaArt.Value = 0
            ' A new BazaDrugoX is created for each division and given KoeDrugo as text. It is then
            ' reused for every row of that division.
            BazaG = New BazaDrugoX : BazaG.KoeDrugo = KoeDrugo.ToString
            Try
                With ObjDt.Tables(0)
                    For j = 0 To .Rows.Count - 1
                        U = U + 1
                        PostojiG = .Rows(j).Item(SifraD).ToString
                        lblTekDok.Text = "pod." & KoeDrugo.ToString & " " & PostojiG
                        Application.DoEvents()
                        If BazaG.Podigni(PostojiG, PodigniOpcii.PostoiNepostoi, Greski) = True Then
                            Dozvoli = True
                        Else
                            Dozvoli = False
                        End If
                        BazaG.Ime = Konv.ObjVoStr(.Rows(j).Item(ImeD))
                        ' A failed save sets GreskaPodelba, but the division still finishes its
                        ' rows and Dozvola is set to True after its loop.
                        If BazaG.Zacuvaj(Greski) = False Then
                            GreskaPodelba = True : GoTo ProdolzhiVoIf
                        End If
ProdolzhiVoIf:
                        stsDrZaArt.Value = j : lblStsDok.Text = (j + 1).ToString & "/" & LimArt.ToString
                    Next
                    Dozvola = True
                End With
            Catch ex As Exception
                ' An exception ends only the current division and the outer For goes on to the
                ' next. If division 2 throws, divisions 3 to 5 still run and the function returns
                ' False.
                Dozvola = False : GreskaPodelba = True
                MsgBox(ex.Message)
            End Try
        Next
        ' Dozvola is set again by every division, and GreskaPodelba keeps a failure from any
        ' earlier division.
        Return Dozvola AndAlso Not GreskaPodelba
    End Function

#End Region

#Region "*** ZEMI TARIFA ***"

    ''' <summary>
    ''' Imports rates from the "Tarifi" list, storing the name and ProcOsn (converted with ObjVoDec)
    ''' for each code. It follows the same success rules as VnesiGrupi. It reuses stsDrZaArt and
    ''' lblStsDok, which VnesiDrugoArt has just used before it in ZemiOdCen.
    ''' </summary>
    Private Function VnesiTarifi() As Boolean
        Dim U As Integer = 0

        Dim BazaG As New BazaTarifi
        Dim GreskaZacuvaj As Boolean = False
        Dim LimArt, i, BrDena As Integer
        Dim PostojiG As String
        Dim Dozvoli As Boolean
        Dim Greski As Greski
        Dim Dozvola As Boolean = False
        Dim ObjDt As New DataSet

        BrDena = TxtVoInt(txtBrDena.Text)
        Dim servis As WTrgP.WebRefSrv.wTrgSrv
        Try
            servis = New WTrgP.WebRefSrv.wTrgSrv
            If servis.ZemiPodelbi("Tarifi", BrDena, ObjDt) = False Then
                MessageBox.Show("NE DOBIV TARIFI") : Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message) : Return False
        End Try

        LimArt = ObjDt.Tables(0).Rows.Count
        stsDrZaArt.Maximum = LimArt : stsDrZaArt.Value = 0
        Try
            With ObjDt.Tables(0)
                For i = 0 To .Rows.Count - 1
                    U = U + 1
                    PostojiG = .Rows(i).Item("Sifra_Tar").ToString()
                    lblTekDok.Text = "tarifa " & PostojiG : Application.DoEvents()
                    If BazaG.Podigni(PostojiG, PodigniOpcii.PostoiNepostoi, Greski) = True Then
                        Dozvoli = True
                    Else
                        Dozvoli = False
                    End If

                    BazaG.ImeTarifa = Konv.ObjVoStr(.Rows(i).Item("ImeTar"))
                    BazaG.ProcOsn = Konv.ObjVoDec(.Rows(i).Item("ProcOsn"))
                    If BazaG.Zacuvaj(Greski) = False Then
                        GreskaZacuvaj = True : GoTo ProdolzhiVoIf
                    End If
ProdolzhiVoIf:
                    stsDrZaArt.Value = i : lblStsDok.Text = (i + 1).ToString & "/" & LimArt.ToString
                Next
                Dozvola = Not GreskaZacuvaj
            End With
        Catch ex As Exception
            Dozvola = False
            MsgBox(ex.Message)
        End Try
        Return Dozvola
    End Function

#End Region


End Class
