' Fills the rows of a document from a weighing scale and prints labels for the weighed goods. The
' button handler first checks that a document has been started, then reads a scale-type value from
' an XML configuration file and opens the matching scale dialog. Each Vaga* method moves the
' cursor to the row after the last filled article row, preloads the dialog with that row's
' article, name and lot, and shows it modally. While the dialog is open, its Stabilizirano event
' handler copies a positive weight into the entry fields, can print a label, adds and moves to a
' new row, and hands the next row's article back to the dialog. The flag bTrosIliProiz is "T" or
' otherwise, and it decides throughout whether the lot lives in the lot field or the
' control-series field.
Imports System.IO
Imports System.Drawing.Printing
Imports WTrgP.BazaGlavn
Imports TugaDLL

Partial Public Class MaskDokRabNal
    Inherits MaskOpst

    ''' <summary>
    ''' Sets PCena to the planned price of an article for an organisational unit on a date,
    ''' converting it by the percentage wPOsn so that it matches what wBaraDan asks for. If the
    ''' lookup fails, PCena is left exactly as the caller passed it.
    ''' </summary>
    Private Sub NajdiPlanskaC(ByVal wPOsn As Decimal, ByVal wSifArt As String, ByVal wSifOe As String, ByVal wDatum As Date, _
        ByRef PCena As Decimal, ByVal wBaraDan As Boolean)
        Dim PlCena As Decimal
        ' The price starts at zero so that a lookup which writes nothing does not carry stale
        ' data.
        PlCena = New Decimal(0)
        Dim wBeleska As String
        ' The flag starts as "D", and the conversion below uses whatever value it holds after the
        ' lookup.
        wBeleska = "D"
        If UnvMater.NajdiPlanskaCena(wSifOe, wSifArt, wDatum, PlCena, wBeleska) Then
            PCena = PlCena
            ' Only the two mismatched cases convert. For example, a price of 118 with wPOsn 18,
            ' flag "D" and wBaraDan False gives 118 / 1.18 = 100. Flag "N" with wBaraDan True
            ' turns 100 into 118, and any other flag value leaves the price unchanged.
            If wBeleska = "D" And Not wBaraDan Then
                PCena = PCena / (1 + (wPOsn / 100))
            ElseIf wBeleska = "N" And wBaraDan Then
                PCena = PCena * (1 + (wPOsn / 100))
            End If
        End If
    End Sub


#Region "Citanje additionalen podatok od vaga"

    Private Sub cmdOdVaga_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOdVaga.Click

        Try
            ' Scale input needs a started document, because the handlers below write straight into
            ' its rows.
            If MojDokRabNal.SostObj = SostDataObj.Nedefiniran Then
                MsgBox("Ne e zapocnat Dokument")
                Exit Sub
            End If
            Dim SlovoVaga As String
            Dim NorrelorKonf As String
            SlovoVaga = ""
            NorrelorKonf = ""
            ' If the configuration file is missing, SlovoVaga stays empty and the Else branch
            ' opens the generic dialog.
            If File.Exists(PatekaKonfig & "VagaKonfig.xml") Then
                SlovoVaga = Zemi.ZemiDrugXML(PatekaKonfig, "VagaKonfig.xml", "KojaFirmaVaga").Trim()
            End If

            ' The comparison is exact and case-sensitive on the trimmed value, so any unrecognised
            ' value falls through to VagaLanravanCalnorel.
            If SlovoVaga = "ZV" Then
                VagaZV()
            ElseIf SlovoVaga = "LANRAVAN" Then
                VagaLANRAVAN()
            ElseIf SlovoVaga = "CALNOREL" Then
                VagaCALNOREL()
            Else
                VagaLanravanCalnorel()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub VagaLanravanCalnorel()
        ' The cursor is moved to the first row after the filled ones before any fields are read,
        ' so TekRed below refers to that row.
        OdiNaPrvaPraznaStavka()
        lstStavki2.KolkuNaednasPrazni(1)

        ' If any field read throws, the catch generates a new lot from the document date instead
        ' of using the row's lot.
        Try
            frmOdVaga.SifraArt = lstStavki2.Pole("sifart", lstStavki2.TekRed)
            frmOdVaga.ImeArt = lstStavki2.Pole("imeart", lstStavki2.TekRed)

            ' For "T" documents the lot comes from the lot column, and for all others from the
            ' control-series column. The Stabilizirano handler writes it back to the matching text
            ' box.
            If bTrosIliProiz = "T" Then
                frmOdVaga.Lot = lstStavki2.Pole("lot", lstStavki2.TekRed)
            Else
                frmOdVaga.Lot = lstStavki2.Pole("kontrser", lstStavki2.TekRed)
            End If

            ' An expiry date is passed to the dialog only when the WHMNov10 parameter is on.
            If TekParam.WHMNov10 Then frmOdVaga.Rok = lstStavki2.Pole("rokred", lstStavki2.TekRed)
        Catch ex As Exception
            frmOdVaga.Lot = BazaMagStavr.GenerirajLot(txtDatDok.Value, "")
        End Try
        frmOdVaga.Pak = "1"
        ' The call blocks until the dialog closes, and each stabilised weight is handled meanwhile
        ' by frmOdVaga_Stabilizirano.
        frmOdVaga.ShowDialog()
        ' The weight is cleared after closing so that a stale reading cannot be taken up when the
        ' dialog is opened again.
        frmOdVaga.Tezina = ""
        lstStavki2.KolkuNaednasPrazni(10)
    End Sub

    Private Sub VagaLANRAVAN()

        OdiNaPrvaPraznaStavka()
        lstStavki2.KolkuNaednasPrazni(1)
        Try
            frmOdVagaLANRAVAN.SifraArt = lstStavki2.Pole("sifart", lstStavki2.TekRed)
            frmOdVagaLANRAVAN.ImeArt = lstStavki2.Pole("imeart", lstStavki2.TekRed)

            If bTrosIliProiz = "T" Then
                frmOdVagaLANRAVAN.Lot = lstStavki2.Pole("lot", lstStavki2.TekRed)
            Else
                frmOdVagaLANRAVAN.Lot = lstStavki2.Pole("kontrser", lstStavki2.TekRed)
            End If
        Catch ex As Exception
            frmOdVagaLANRAVAN.Lot = BazaMagStavr.GenerirajLot(txtDatDok.Value, "")
        End Try
        ' Unlike the other dialogs, this one also receives the tare selection KojaTara and gets no
        ' expiry date.
        frmOdVagaLANRAVAN.KojaTara = KojaTara
        frmOdVagaLANRAVAN.Pak = "1"
        frmOdVagaLANRAVAN.ShowDialog()
        frmOdVagaLANRAVAN.Tezina = ""
        lstStavki2.KolkuNaednasPrazni(10)
    End Sub

    Private Sub VagaZV()
        Dim ima As Boolean = True
        OdiNaPrvaPraznaStavka()
        lstStavki2.KolkuNaednasPrazni(1)

        Try
            ' Mirrors the checkbox into the dialog's bPrevzemisoKopce flag. ima is simply True
            ' here.
            If chCitajVagaF5.Checked = ima Then
                frmOdVagaZV.bPrevzemisoKopce = True
            Else : frmOdVagaZV.bPrevzemisoKopce = False
            End If

            ' Odnovo is called before any property is set, so the values assigned after it are not
            ' reset.
            frmOdVagaZV.Odnovo()
            frmOdVagaZV.Sifra_Oe = MojDokRabNal.Sifra_oe
            frmOdVagaZV.LotoviEvid = MojDokRabNal.LotoviEvid
            frmOdVagaZV.VlIzl = MojDokRabNal.VlIzl
            frmOdVagaZV.Znak = MojDokRabNal.Znak
            ' Row values are read only when a current row exists, so with TekRed 0 the dialog
            ' keeps what Odnovo left.
            If lstStavki2.TekRed > 0 Then
                frmOdVagaZV.SifraArt = lstStavki2.Pole("sifart", lstStavki2.TekRed)
                frmOdVagaZV.ImeArt = lstStavki2.Pole("imeart", lstStavki2.TekRed)
                If bTrosIliProiz = "T" Then
                    frmOdVagaZV.Lot = lstStavki2.Pole("lot", lstStavki2.TekRed)
                Else
                    frmOdVagaZV.Lot = lstStavki2.Pole("kontrser", lstStavki2.TekRed)
                End If
                If TekParam.WHMNov10 Then frmOdVagaZV.Rok = lstStavki2.Pole("rokred", lstStavki2.TekRed)
            End If


            frmOdVagaZV.WHM_DefLok = MojDokRabNal.WHM_DefLok
            ' When the parameter is "D", the work order number is forced as the lot and the
            ' dialog's lot is locked.
            If wPredlLotBrRN = "D" Then
                frmOdVagaZV.Lot = MojDokRabNal.BrojRabN
                frmOdVagaZV.SetLotReadOnly(True)
            End If
            ' A non-empty bLotOdRabNal is applied after the work-order lot, so it wins if both are
            ' set, and it is also fixed in the dialog. The lot is unlocked only when neither rule
            ' applies.
            If bLotOdRabNal <> "" Then
                frmOdVagaZV.Lot = bLotOdRabNal
                frmOdVagaZV.SetLotReadOnly(True)
                frmOdVagaZV.SetFixLot(bLotOdRabNal)
            ElseIf wPredlLotBrRN <> "D" Then
                frmOdVagaZV.SetLotReadOnly(False)
            End If
            If bTrosIliProiz = "P" And TekParam.KojaFirma = "LANRAVAN" Then
                frmOdVagaZV.bForsProcKalo = True
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            If Not TekParam.WHMNov10 Then frmOdVagaZV.Lot = BazaMagStavr.GenerirajLot(txtDatDok.Value, "")
        End Try

        ' The date, pack count and dialog call sit outside the Try, so the dialog opens even after
        ' an error.
        frmOdVagaZV.DatumDok = txtDatDok.Value
        frmOdVagaZV.Pak = "1"
        frmOdVagaZV.ShowDialog()
        frmOdVagaZV.Tezina = ""
        lstStavki2.KolkuNaednasPrazni(10)
    End Sub

    Private Sub VagaCALNOREL()

        OdiNaPrvaPraznaStavka()
        lstStavki2.KolkuNaednasPrazni(1)

        Try
            frmOdVagaCALNOREL.SifraArt = lstStavki2.Pole("sifart", lstStavki2.TekRed)
            frmOdVagaCALNOREL.ImeArt = lstStavki2.Pole("imeart", lstStavki2.TekRed)

            If bTrosIliProiz = "T" Then
                frmOdVagaCALNOREL.Lot = lstStavki2.Pole("lot", lstStavki2.TekRed)
            Else
                frmOdVagaCALNOREL.Lot = lstStavki2.Pole("kontrser", lstStavki2.TekRed)
            End If

            If TekParam.WHMNov10 Then frmOdVagaCALNOREL.Rok = lstStavki2.Pole("rokred", lstStavki2.TekRed)
        Catch ex As Exception
            frmOdVagaCALNOREL.Lot = BazaMagStavr.GenerirajLot(txtDatDok.Value, "")
        End Try
        frmOdVagaCALNOREL.Pak = "1"
        frmOdVagaCALNOREL.ShowDialog()
        frmOdVagaCALNOREL.Tezina = ""
        lstStavki2.KolkuNaednasPrazni(10)
    End Sub

    ''' <summary>
    ''' Rows are numbered from 1, and the loop remembers the last row with a non-blank article code,
    ''' not the first blank one. For example, with five rows where rows 1, 2 and 4 are filled,
    ''' lPrazni ends at 4 and the cursor goes to row 5.
    ''' </summary>
    Private Sub OdiNaPrvaPraznaStavka()
        Dim ii As Integer
        Dim vkred As Integer
        vkred = lstStavki2.BrojNaRedici
        Dim lPrazni As Integer
        lPrazni = -1
        For ii = 1 To vkred
            If lstStavki2.Pole("sifart", ii).Trim() <> "" Then
                lPrazni = ii
            End If
        Next
        ' When no row has an article, lPrazni stays -1 and the cursor is not moved.
        If lPrazni > 0 Then
            ' If the last filled row is also the last row, a row is added first so that lPrazni +
            ' 1 exists.
            If lPrazni = lstStavki2.BrojNaRedici Then
                lstStavki2.DodajRedica()
            End If
            lstStavki2.OdiNaRedicaKolona(lPrazni + 1, "sifart")
        End If
    End Sub

    Private Sub frmOdVaga_Stabilizirano() Handles frmOdVaga.Stabilizirano
        Dim wTez As Decimal
        wTez = Konv.TxtVoDec(frmOdVaga.Tezina)
        ' Zero, negative or unparsable readings change nothing, but Pak and Tezina are still reset
        ' at the end.
        If wTez > 0 Then
            txtSifArt2.Text = frmOdVaga.SifraArt
            txtImeArt2.Text = frmOdVaga.ImeArt
            txtKolic2.Text = frmOdVaga.Tezina
            If bTrosIliProiz = "T" Then
                txtLot.Text = frmOdVaga.Lot
            Else
                txtPloviKontrSer.Text = frmOdVaga.Lot
            End If
            ' For "T" documents the trimmed lot is written back to the dialog so the next weighing
            ' keeps it.
            If bTrosIliProiz = "T" Then frmOdVaga.Lot = txtLot.Text.Trim()

            ' Printing happens before moving rows, because PecatiOdmaEtiketa reads the entry
            ' fields of the current item.
            If chAvtPecEtik.Checked Then PecatiOdmaEtiketa()

            lstStavki2.OdiVoNarednaRedica()
            lstStavki2.DodajRedica()
            ' Hands the new row's article code to the dialog for the next weighing. A failed read
            ' is ignored and leaves the previous code in place.
            Try
                frmOdVaga.SifraArt = lstStavki2.Pole("sifart", lstStavki2.TekRed)
            Catch ex As Exception
            End Try
        End If
        frmOdVaga.Pak = "1"
        frmOdVaga.Tezina = ""
    End Sub

    Private Sub frmOdVagaZv_Stabilizirano() Handles frmOdVagaZV.Stabilizirano

        Dim wTez As Decimal
        wTez = Konv.TxtVoDec(frmOdVagaZV.Tezina)
        Dim ima As Boolean = True
        ' Under WHMNov10 a positive weight needs an expiry date. Without one, ima becomes False
        ' and nothing is copied into the row.
        If TekParam.WHMNov10 Then
            If wTez > 0 Then
                If frmOdVagaZV.Rok = "" Then
                    Beep()
                    Msg.Por("mora-ggmmdd")
                    ima = False
                End If
                If frmOdVagaZV.Lot = "" Then
                    frmOdVaga.Lot = frmOdVaga.Lot
                End If
            End If

        End If
        If wTez > 0 Then
            If ima Then
                txtSifArt2.Text = frmOdVagaZV.SifraArt
                txtImeArt2.Text = frmOdVagaZV.ImeArt
                txtKolic2.Text = frmOdVagaZV.Tezina
                If txtPloviLokac.Text.Trim() = "" Then
                    txtPloviLokac.Text = frmOdVagaZV.Lokacija
                End If
                ' A lot from the work order overrides the lot returned by the dialog.
                If bLotOdRabNal = "" Then
                    If bTrosIliProiz = "T" Then
                        txtLot.Text = frmOdVagaZV.Lot
                    Else
                        txtPloviKontrSer.Text = frmOdVagaZV.Lot
                    End If
                Else
                    If bTrosIliProiz = "T" Then
                        txtLot.Text = bLotOdRabNal
                    Else
                        txtPloviKontrSer.Text = bLotOdRabNal
                    End If
                End If
                txtPloviRokRed.Text = frmOdVagaZV.Rok


                If (TekParam.WHMNov10 AndAlso TekParam.PocDatWHM10 > Konv.DefDatum AndAlso Not MojDokRabNal.LotoviEvid = "X") Then
                    txtPloviTipEtiketa.Text = frmOdVagaZV.TipEtiketa
                    ' For production documents, PredlStsWHM is either a single status or a comma
                    ' list of unit=status pairs. With "01=A,02=B" and Sifra_oe "02", the field
                    ' gets "B". If no pair matches, the field keeps its value, and a leading "="
                    ' at index 0 makes the whole string count as a single status.
                    If bTrosIliProiz = "P" AndAlso PredlStsWHM <> "" Then
                        Dim niz() As String
                        If PredlStsWHM.IndexOf("=") > 0 Then

                            niz = PredlStsWHM.Split(","c)
                            Dim ip As Integer
                            For ip = 0 To UBound(niz)
                                Dim tek As String
                                tek = niz(ip)
                                Dim sif As String
                                Dim ste As String
                                sif = ""
                                ste = ""
                                If (tek.IndexOf("="c) > 0) Then
                                    sif = tek.Split("="c)(0)
                                    ste = tek.Split("="c)(1)
                                    ' Only the unit code read from the list is trimmed before the
                                    ' comparison, not Sifra_oe.
                                    If sif.Trim() = MojDokRabNal.Sifra_oe Then
                                        txtPloviKatSts.Text = ste.Trim()
                                        Exit For
                                    End If
                                End If
                            Next
                        Else : txtPloviKatSts.Text = PredlStsWHM
                        End If
                    Else
                        ' Otherwise the status and location come from the dialog, replacing a
                        ' location set earlier.
                        txtPloviKatSts.Text = frmOdVagaZV.KatStatus
                        txtPloviLokac.Text = frmOdVagaZV.Lokacija
                    End If

                End If


                ' Called after all fields are filled and before label printing and the row change,
                ' so it sees the values of the weighed item.
                NajdiDodPolinja(txtSifArt2.Text, txtSifArt2.ImaPromena, txtLot.Text)
                If chAvtPecEtik.Checked Then PecatiOdmaEtiketa()

                lstStavki2.OdiVoNarednaRedica()
                lstStavki2.DodajRedica()
                Try
                    frmOdVagaZV.SifraArt = lstStavki2.Pole("sifart", lstStavki2.TekRed)
                Catch ex As Exception

                End Try
            End If
        End If
        frmOdVagaZV.Pak = "1"
        frmOdVagaZV.Tezina = ""
    End Sub

    Private Sub frmOdVagaLANRAVAN_Stabilizirano() Handles frmOdVagaLANRAVAN.Stabilizirano
        Dim wTez As Decimal
        wTez = Konv.TxtVoDec(frmOdVagaLANRAVAN.Tezina)
        If wTez > 0 Then
            txtSifArt2.Text = frmOdVagaLANRAVAN.SifraArt
            txtImeArt2.Text = frmOdVagaLANRAVAN.ImeArt
            txtKolic2.Text = frmOdVagaLANRAVAN.Tezina
            If bTrosIliProiz = "T" Then
                txtLot.Text = frmOdVagaLANRAVAN.Lot
            Else
                txtPloviKontrSer.Text = frmOdVagaLANRAVAN.Lot
            End If
            If bTrosIliProiz = "T" Then frmOdVagaLANRAVAN.Lot = txtLot.Text.Trim()

            If chAvtPecEtik.Checked Then PecatiOdmaEtiketa()

            lstStavki2.OdiVoNarednaRedica()
            lstStavki2.DodajRedica()
            Try
                frmOdVagaLANRAVAN.SifraArt = lstStavki2.Pole("sifart", lstStavki2.TekRed)
            Catch ex As Exception
            End Try
        End If
        frmOdVagaLANRAVAN.Pak = "1"
        frmOdVagaLANRAVAN.Tezina = ""
    End Sub

    Private Sub frmOdVagaCALNOREL_Stabilizirano() Handles frmOdVagaCALNOREL.Stabilizirano
        Dim wTez As Decimal
        wTez = Konv.TxtVoDec(frmOdVagaCALNOREL.Tezina)
        If wTez > 0 Then
            txtSifArt2.Text = frmOdVagaCALNOREL.SifraArt
            txtImeArt2.Text = frmOdVagaCALNOREL.ImeArt
            txtKolic2.Text = frmOdVagaCALNOREL.Tezina
            ' This dialog also supplies the pack count, and it is copied before Pak is reset to
            ' "1" below.
            txtPakuv2.Text = frmOdVagaCALNOREL.Pak

            If bTrosIliProiz = "T" Then
                txtLot.Text = frmOdVagaCALNOREL.Lot
            Else
                txtPloviKontrSer.Text = frmOdVagaCALNOREL.Lot
            End If
            If TekParam.WHMNov10 Then txtPloviRokRed.Text = frmOdVagaCALNOREL.Rok
            If bTrosIliProiz = "T" Then frmOdVagaCALNOREL.Lot = txtLot.Text.Trim()
            If chAvtPecEtik.Checked Then PecatiOdmaEtiketa()

            lstStavki2.OdiVoNarednaRedica()
            lstStavki2.DodajRedica()
            Try
                frmOdVagaCALNOREL.SifraArt = lstStavki2.Pole("sifart", lstStavki2.TekRed)
            Catch ex As Exception
            End Try
        End If
        frmOdVagaCALNOREL.Pak = "1"
        frmOdVagaCALNOREL.Tezina = ""
    End Sub

    ''' <summary>
    ''' Builds and prints a label from the current entry fields. An empty or zero pack count is
    ''' treated as 1.
    ''' </summary>
    Private Sub PecatiOdmaEtiketa()
        Dim sifraart As String = txtSifArt2.Text.Trim
        Dim tezina As Decimal = Konv.TxtVoDec(txtKolic2.Text)
        Dim pakuvanje As Decimal = Konv.TxtVoDec(txtPakuv2.Text)
        If pakuvanje = 0 Then pakuvanje = 1
        Dim tf As Decimal = bTekFaktor2
        Dim SpecOzn As String = ""
        Dim greska As Greski
        ' With weight labels selected, a scale barcode is built from the article and weight. If it
        ' comes back empty, no label object is created. The object is constructed with the
        ' BarVaga.xml template and is not used further here.
        If chPecTezEtik.Checked Then
            Dim wBarKod As String
            BarKod.NapraviBarKodVaga(sifraart, tezina, wBarKod)
            If wBarKod <> "" Then
                Dim etikVaga As String = PatekaExe & "Etiketi\BarVaga.xml"
                Dim petik As PecEtikNov = New PecEtikNov(Me, sifraart, txtImeArt2.Text, tezina, wBarKod, etikVaga)
            End If
        Else
            Dim lotpec As String
            If bTrosIliProiz = "T" Then
                lotpec = txtLot.Text
            Else
                lotpec = txtPloviKontrSer.Text
            End If
            ' The special marking depends on the mode. In GS1-128 mode it is built from the lot,
            ' weight, pack and expiry date. For production with LotVoZPrerab "D", the control
            ' series is appended to the marking built from the lot field. In all other cases the
            ' control series alone is used.
            If TekParam.PosebniMaski = PosebniMaskiMozni.GS1_128 Then
                SpecOzn = BazaMagStavr.OdLotVoSpecOzn(lotpec, sifraart, tezina, tf, pakuvanje, "", txtPloviRokRed.Text, False)
            Else
                If LotVoZPrerab = "D" AndAlso bTrosIliProiz = "P" Then
                    SpecOzn = BazaMagStavr.OdLotVoSpecOzn(txtLot.Text, sifraart, tezina, tf, pakuvanje, "", "", False) & txtPloviKontrSer.Text.Trim
                Else
                    SpecOzn = txtPloviKontrSer.Text.Trim
                End If
            End If

            Dim rodenovo As String = ""
            Dim odgledanovo As String = ""
            Dim zaklanovo As String = ""
            Dim daliKLasif As String = ""
            Dim rasecenovo As String = "", uvoznik As String = ""
            Dim brclen As String = ""
            Dim deklaracija As String = ""
            Dim datZakol As Date
            Dim datRacek2 As Date
            Dim datRagj As Date
            Dim rasa As String = ""
            Dim BMajka As String = ""
            Dim BroSer As String = ""
            ' These origin fields stay empty, or at the default Date, unless the lot's record is
            ' found below. daliKLasif and brclen are always passed empty.
            If TekParam.PosebniMaski = PosebniMaskiMozni.GS1_128 Then
                Dim ba As BazaArtikl = New BazaArtikl()
                Dim tipetik As String = ""
                Dim PatekaEtik As String = PatekaExe & "Etiketi\GS1\"
                Dim KojaEtik As String = "GS128"
                Dim ArtImeZaEken As String = ""
                ' The label type comes from the article record, but a non-empty type on the form
                ' overrides it.
                If ba.Podigni(sifraart, PodigniOpcii.Postoecki, greska) Then
                    tipetik = ba.TipEtiketa
                    deklaracija = ba.DeklArt
                    ArtImeZaEken = ba.ImeArt.Trim
                End If
                If txtPloviTipEtiketa.Text.Trim <> "" Then tipetik = txtPloviTipEtiketa.Text.Trim
                ' Origin data is loaded only for a typed label. The type is appended to the
                ' template name, so type "B" selects GS1\GS128B.xml, while no type selects
                ' GS128.xml.
                If tipetik <> "" Then
                    Dim bpo As BazaPodZStoka = New BazaPodZStoka
                    If bpo.Podigni(lotpec, PodigniOpcii.Postoecki, greska) Then
                        rodenovo = bpo.RodenoVo
                        odgledanovo = bpo.OdgledanoVo
                        zaklanovo = bpo.ZaklanoVo
                        datZakol = bpo.DatumKol
                        rasecenovo = bpo.RasecenoVo
                        datRacek2 = bpo.Dat_Rasekuv
                        uvoznik = bpo.Uvoznik
                        datRagj = bpo.DatumRagj
                        rasa = bpo.Rasa.Trim
                        BMajka = bpo.BrMarkMajka.Trim
                        BroSer = bpo.BrSertifZdr.Trim
                    End If
                    KojaEtik = KojaEtik & tipetik
                End If
                SpecOzn = BazaMagStavr.OdLotVoSpecOzn(lotpec, sifraart, tezina, tf, pakuvanje, "", txtPloviRokRed.Text, True)
                If tipetik = "" Then
                    Dim etik2 As PecEtikGS1 = New PecEtikGS1(Me, sifraart, ArtImeZaEken, SpecOzn, lotpec, txtPloviRokRed.Text.Trim, 1, tezina, _
                    PatekaEtik & KojaEtik & ".xml")
                Else
                    Dim petik As PecEtikGS1 = New PecEtikGS1(Me, sifraart, ArtImeZaEken, SpecOzn, lotpec, txtPloviRokRed.Text.Trim, 1, tezina, _
                    PatekaEtik & KojaEtik & ".xml", rodenovo, odgledanovo, zaklanovo, datZakol, daliKLasif, _
                    rasecenovo, datRacek2, uvoznik, brclen, deklaracija, datRagj, rasa, BMajka, BroSer)
                End If

            Else
                ' Outside GS1-128 mode, the plain label uses the lot field and the pack count
                ' converted to an integer.
                Dim obrEt As PecEtik = New PecEtik(Me, sifraart, SpecOzn, txtLot.Text.Trim, Konv.ObjVoInt(pakuvanje))
            End If
        End If
    End Sub

    Private Sub cmdPoSostav_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPoSostav.Click
        ' Consumption documents compute rows from the recipe, using the DaliPelveLin variant when
        ' that parameter is "D". Production documents propose rows from the work order.
        If bTrosIliProiz = "T" Then
            If TekParam.ZemiStr("DaliPelveLin") = "D" Then
                PresmPoSostavPelveLin()
            Else
                PresmPoSostav()
            End If
        Else
            PredlPoRabNal()
        End If
    End Sub

#End Region
End Class
