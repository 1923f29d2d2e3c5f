' Prints payment slips in four forms (PP10, PP30, PP40, PP50) and produces a report of stored
' slips, using whichever tab accepts focus. IzvrsiPrikaz first picks a checked printer. It then
' gathers the payer, recipient, amount, dates and bank codes for one tab, calls
' IzvVirmani.Koordinati to choose the form layout and passes each slip to IzvVirmani.PP. On the
' document-list tab the rows come from the stored procedure sp_DokZaNalozi. PodigniXML and
' PromeniXML load and save a grid's DataSet through the shared oDS field (oDSF for the F pair), so
' each save needs an earlier load. The option handlers show only the inputs that each form uses.
Imports System.Data.SqlClient

Partial Public Class PodgVirman
    Inherits WTrgP.PodgOpst

    ''' <summary>
    ''' Runs one print or report job for the active tab, then clears the save-only and delete flags;
    ''' the ID-range branch calls it again for each ID.
    ''' </summary>
    Protected Overrides Sub IzvrsiPrikaz()
        ' bStav stays True, so every "= bStav" test below is simply a check for True.
        Dim bStav As Boolean = True
        Dim sDatum, sDatVal, sIznos, sPrimac As String
        Dim Koj As KojVirman
        sDatum = "" : sDatVal = "" : sIznos = "" : sPrimac = ""
        Dim SBanka, SPBanka As String 'sifra na banka
        Dim SpecSmet, SpecBanka, SpecIme As String
        SpecIme = txtSpecImePrimac.Text.Trim : SpecSmet = txtSpecSmetka.Text.Trim
        SpecBanka = txtSpecBanka.Text.Trim
        'setiranje na vistinska Stampac
        Dim i As Integer

        ' Each checked printer is selected in turn and copied into Stampac, so when several are
        ' checked the last one wins. Stampac is not cleared first, so when none is checked it
        ' keeps the value from an earlier run.
        For i = 0 To lstStampac.Items.Count - 1
            If lstStampac.GetItemChecked(i) = bStav Then
                lstStampac.SetSelected(i, True)
                Stampac = Convert.ToString(lstStampac.SelectedItem)
            End If
        Next i

        ' With an empty printer name the job stops before any slip is built or printed.
        If Stampac = "" Then
            Msg.Por("OdbPec")
            Return
        End If

        ' Focus() tries to move input focus to the tab and returns whether that worked; the first
        ' tab for which it succeeds chooses the branch.
        If MojTabOsnoven.Focus = bStav Then

            ' PP40 takes the recipient from txtImePrim because the opt40 handler hides txtPrimac;
            ' PP50 is the fallback when no other option is checked.
            If opt10.Checked = bStav Then
                Koj = KojVirman.PP10 : sPrimac = txtPrimac.Text.Trim
            ElseIf opt30.Checked = bStav Then
                Koj = KojVirman.PP30 : sPrimac = txtPrimac.Text.Trim
            ElseIf opt40.Checked = bStav Then
                Koj = KojVirman.PP40 : sPrimac = txtImePrim.Text.Trim
            Else : Koj = KojVirman.PP50 : sPrimac = txtPrimac.Text.Trim
            End If

            ' These formatted dates are replaced further down, before printing.
            If chIsklDatum.CheckState = CheckState.Checked Then sDatum = Format(txtDatum.Value, "dd/MM/yyyy").ToString()
            If chIsklDatVal.CheckState = CheckState.Checked Then sDatVal = Format(txtDatVal.Value, "dd/MM/yyyy").ToString()


            ' A blank amount leaves sIznos empty; text that is not a number makes
            ' Convert.ToDecimal throw.
            If txtIznos.Text.Trim() <> "" Then
                sIznos = SrediIznos(Convert.ToDecimal(txtIznos.Text.Trim))
            End If
            ' Unless KomBanSif is "D", the two option pairs give bank codes "1" or "2"; with "D"
            ' the codes come from the bank lists.
            If KomBanSif <> "D" Then
                If optBanka1.Checked = bStav Then
                    SBanka = "1"
                Else
                    SBanka = "2"
                End If
                If optPBanka1.Checked = bStav Then
                    SPBanka = "1"
                Else
                    SPBanka = "2"
                End If
            Else
                Dim SBan, SPBan As String
                SBan = ""
                ' An empty or "0" list code leaves SBanka unassigned (Nothing), and that is what
                ' reaches PP.
                If (lstBan.SelektiranaSifra <> "") AndAlso (lstBan.SelektiranaSifra <> "0") Then SBanka = lstBan.SelektiranaSifra
                SPBan = ""
                If (lstPBan.SelektiranaSifra <> "") AndAlso (lstPBan.SelektiranaSifra <> "0") Then SPBanka = lstPBan.SelektiranaSifra
            End If

            ' Layout index by form: 0 for PP10, 1 for PP30, 2 for PP40 and 3 for PP50, set before
            ' any slip is printed.
            If Koj = KojVirman.PP10 Then
                IzvVirmani.Koordinati(0)
            ElseIf Koj = KojVirman.PP30 Then
                IzvVirmani.Koordinati(1)
            ElseIf Koj = KojVirman.PP40 Then
                IzvVirmani.Koordinati(2)
            Else
                IzvVirmani.Koordinati(3)
            End If

            i = 0 'setiranje na brojac na odstampani virmani

            ' Both dates are taken from the pickers whatever the checkboxes say; leaving a date
            ' off is signalled to PP separately by chIsklDatum.Checked and chIsklDatVal.Checked.
            sDatVal = Konv.ObjVoStr(txtDatVal.Value)
            sDatum = Konv.ObjVoStr(txtDatum.Value)

            ' Prints the same slip once per copy: "3" gives three slips, "0" gives none, and blank
            ' text makes Convert.ToInt32 throw.
            For i = 0 To Convert.ToInt32(txtBrKopii.Text.Trim) - 1

                ' The three "0" arguments fill the slots that the document-list branch fills with
                ' the organisational unit, document type and document number.
                IzvVirmani.PP(KadeIzv, sDatVal, txtNalog.Text.Trim, sPrimac, txtCel.Text.Trim(), sIznos, txtPovNal.Text.Trim, _
                txtPovPrim.Text.Trim, _
                txtSifra.Text.Trim, txtNacin.Text.Trim, sDatum, txtMesto.Text.Trim, Koj, Stampac, txtUpla.Text.Trim, txtUplb.Text.Trim, _
                txtUplc.Text.Trim, txtBuga.Text.Trim, txtBugb.Text.Trim, _
                txtBugc.Text.Trim, txtPriha.Text.Trim, txtPrihb.Text.Trim, txtImePrim.Text.Trim, txtBrLK.Text.Trim, _
                SBanka, SPBanka, "0", "0", "0", sDatum, lblVirID.Text, SamoSave, txtPrioritet.Text, SamoBrisi, chIsklDatum.Checked, chIsklDatVal.Checked, SpecIme, SpecSmet, SpecBanka)
            Next i

            ' After all copies are printed, the ID label is set to "prazen" and the delete box is
            ' unchecked.
            lblVirID.Text = "prazen" : chBrisi.Checked = False


        ElseIf MojTabIOS.Focus = bStav Then

            ' This tab always prints PP30 with no value date.
            If chIsklDatum_IOS.Checked = bStav Then sDatum = Format(txtDatum_IOS.Value, "dd/MM/yyyy")
            sDatVal = ""
            Koj = KojVirman.PP30
            Dim BrKasaKP As String
            BrKasaKP = txtNalIOS.Text

            ' KupDob "D" makes txtNalIOS the payer and txtSifra_kup the recipient. Otherwise the
            ' two swap, and so do the bank codes taken from the payer and customer controls.
            If txtKupDob.Text = "D" Then
                sPrimac = txtSifra_kup.Text
                If KomBanSif <> "D" Then
                    If optBanNalIOS1.Checked = bStav Then
                        SBanka = "1"
                    Else
                        SBanka = "2"
                    End If

                    If optBanKupIOS1.Checked = bStav Then
                        SPBanka = "1"
                    Else
                        SPBanka = "2"
                    End If
                Else
                    Dim SBan, SPBan As String
                    SBan = ""
                    If (lstBanNalIOS.SelektiranaSifra <> "") AndAlso (lstBanNalIOS.SelektiranaSifra <> "0") Then SBanka = lstBanNalIOS.SelektiranaSifra
                    SPBan = ""
                    If (lstBanKupIOS.SelektiranaSifra <> "") AndAlso (lstBanKupIOS.SelektiranaSifra <> "0") Then SPBanka = lstBanKupIOS.SelektiranaSifra
                End If
            Else
                ' Swapped roles: txtNalIOS becomes the recipient and its bank goes to SPBanka.
                sPrimac = txtNalIOS.Text : BrKasaKP = txtSifra_kup.Text
                If KomBanSif <> "D" Then
                    If optBanNalIOS1.Checked = bStav Then
                        SPBanka = "1"
                    Else
                        SPBanka = "2"
                    End If
                    If optBanKupIOS1.Checked = bStav Then
                        SBanka = "1"
                    Else
                        SBanka = "2"
                    End If
                Else
                    Dim SBan, SPBan As String
                    SBan = ""
                    If (lstBanNalIOS.SelektiranaSifra <> "") AndAlso (lstBanNalIOS.SelektiranaSifra <> "0") Then SPBanka = lstBanNalIOS.SelektiranaSifra
                    SPBan = ""
                    If (lstBanKupIOS.SelektiranaSifra <> "") AndAlso (lstBanKupIOS.SelektiranaSifra <> "0") Then SBanka = lstBanKupIOS.SelektiranaSifra

                End If
            End If

            ' Index 1 is the PP30 layout, matching Koj.
            IzvVirmani.Koordinati(1)
            Dim iIOS, jIOS As Integer

            If chPosebniV.Checked = bStav Then

                Dim dgStavIOS() As StavkiIOS
                ' ReDim to -1 makes an empty array, so if DajStavkiIOS adds nothing, UBound is -1
                ' and the loop below does not run.
                ReDim dgStavIOS(-1)
                DajStavkiIOS(dgStavIOS)

                If Not dgStavIOS Is Nothing Then
                    jIOS = UBound(dgStavIOS)
                    For iIOS = 0 To jIOS
                        ' KupDob "D" prints the credit column (dPobaruva) of each item; otherwise
                        ' it prints the debit column (dDolzi).
                        If txtKupDob.Text = "D" Then
                            sIznos = SrediIznos(dgStavIOS(iIOS).dPobaruva)
                        Else
                            sIznos = SrediIznos(dgStavIOS(iIOS).dDolzi)
                        End If

                        IzvVirmani.PP(KadeIzv, sDatVal, BrKasaKP, sPrimac, txtCel_IOS.Text.Trim(), sIznos, dgStavIOS(iIOS).sPovNal, _
                              dgStavIOS(iIOS).sPovPrim, txtSifra_IOS.Text, txtNacin_IOS.Text, sDatum, txtMesto.Text.Trim, Koj, Stampac, "", "", _
                              "", "", "", "", "", "", "", "", SBanka, SPBanka, "0", "0", "0", "", lblVirID.Text, SamoSave, txtPrioritet.Text, SamoBrisi, chIsklDatum_IOS.Checked, False, SpecIme, SpecSmet, SpecBanka)
                        ' Only the first slip of the batch gets the current ID; later items are
                        ' passed an empty ID.
                        lblVirID.Text = ""

                    Next iIOS
                End If


            Else
                'Eden nalog
                Dim sPNal As String
                Dim sPNPri As String
                sPNal = ""
                sPNPri = ""

                ' The reference from DajPovIOS is cut to its first 30 characters and trimmed, then
                ' placed on the side opposite txtPovik_IOS: recipient reference when KupDob is
                ' "D", payer reference otherwise.
                If txtKupDob.Text = "D" Then
                    sPNPri = DajPovIOS()
                    sPNPri = Mid(sPNPri, 1, 30).Trim
                    sPNal = txtPovik_IOS.Text.Trim
                Else
                    sPNal = DajPovIOS()
                    sPNal = Mid(sPNal, 1, 30).Trim
                    sPNPri = txtPovik_IOS.Text.Trim
                End If
                ' The single slip carries the total from the credit or debit label, chosen by the
                ' same KupDob rule.
                If txtKupDob.Text = "D" Then
                    sIznos = SrediIznos(Konv.ObjVoDec(lblsPobaruva.Text))
                Else
                    sIznos = SrediIznos(Konv.ObjVoDec(lblsDolzi.Text))
                End If
                IzvVirmani.PP(KadeIzv, sDatVal, BrKasaKP, sPrimac, txtCel_IOS.Text.Trim, sIznos, sPNal, sPNPri, txtSifra_IOS.Text, txtNacin_IOS.Text, _
                    sDatum, txtMesto.Text.Trim, Koj, Stampac, "", "", "", "", "", "", "", "", "", "", SBanka, SPBanka, "0", "0", "0", "", lblVirID.Text, _
                    SamoSave, txtPrioritet.Text, SamoBrisi, chIsklDatum_IOS.Checked, False, SpecIme, SpecSmet, SpecBanka)
                lblVirID.Text = ""

            End If
            Deplusiraj()


        ElseIf MojTabPrv.Focus() = bStav Then

            ' Organisational unit and document type are required; each missing one reports its own
            ' message key and stops the job.
            If txtOrgEd.Text = "" Then Msg.Por("VnOrgEd") : Return
            If txtSifDok.Text = "" Then Msg.Por("VnTipDok") : Return

            Koj = KojVirman.PP30
            Dim SBanNal As String
            SBanNal = ""
            ' Only the payer bank is chosen here; the recipient bank goes to PP as a fixed "1".
            If KomBanSif <> "D" Then
                If optBankaA1.Checked = bStav Then
                    SBanka = "1"
                Else
                    SBanka = "2"
                End If
            Else
                Dim SBan As String
                SBan = ""
                If (lstBan1.SelektiranaSifra <> "") AndAlso (lstBan1.SelektiranaSifra <> "0") Then SBanka = lstBan1.SelektiranaSifra
            End If

            If chIsklDatum1.CheckState = CheckState.Checked Then sDatum = Format(txtDatum1.Value, "dd/MM/yyyy").ToString()

            'Zema podatoci za kupuvacite
            Dim myCmd As New SqlCommand
            ' ExecuteReader below needs cn to be open already. Blank document-number bounds and a
            ' blank level are sent as DBNull.
            With myCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DokZaNalozi"
                ' Now add the parameters one by one.
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.TxtVoInt16(txtOrgEd.Text.Trim)))
                .Parameters.Add(New SqlParameter("@Sifra_dok", Konv.TxtVoInt16(txtSifDok.Text.Trim)))
                If txtBrDokOd.Text.Trim <> "" Then
                    .Parameters.Add(New SqlParameter("@Broj_Dok_Od", Konv.TxtVoInt(txtBrDokOd.Text.Trim)))
                Else
                    .Parameters.Add(New SqlParameter("@Broj_Dok_Od", DBNull.Value))
                End If

                If txtBrDokDo.Text.Trim <> "" Then
                    .Parameters.Add(New SqlParameter("@Broj_Dok_Do", Konv.TxtVoInt(txtBrDokDo.Text.Trim)))
                Else
                    .Parameters.Add(New SqlParameter("@Broj_Dok_Do", DBNull.Value))
                End If

                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(txtDatOd.Value)))
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(txtDatDo.Value)))

                If txtNivo.Text.Trim <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Nivo", txtNivo.Text.Trim))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Nivo", DBNull.Value))
                End If
            End With

            Dim nRed, nloc As Integer

            ' nRed counts rows from -1. ReDim(100) makes 101 slots (0 to 100). On row index 101
            ' nloc grows to 200 and the array is resized while keeping its contents.
            nRed = -1
            nloc = 100
            ReDim DokZaNal(nloc)
            ' The reader is closed in Finally even when reading a row throws.
            Dim SqlReader As SqlDataReader = myCmd.ExecuteReader
            Try
            While SqlReader.Read()
                nRed = nRed + 1
                If nRed > nloc Then
                    nloc = nloc + 100
                    ReDim Preserve DokZaNal(nloc)
                End If
                With DokZaNal(nRed)
                    .Sifra_kup = Convert.ToString(SqlReader("Sifra_Kup")).Trim
                    .Iznos = Konv.ObjVoStr(SqlReader("Iznos")).Trim
                    ' An amount read as "0" prints as an empty field; any other value goes through
                    ' SrediIznos.
                    If Not (.Iznos = "0") Then
                        .Iznos = SrediIznos(Convert.ToDecimal(.Iznos))
                    Else : .Iznos = ""
                    End If

                    If chIsklDatVal1.CheckState = CheckState.Checked Then
                        .Datum = ""
                    Else
                        ' The value date is the document date plus Rok days, e.g. 10/03/2020 with
                        ' Rok 15 gives "25/03/2020"; excluding the value date leaves it empty.
                        .Datum = Format(DateAdd(DateInterval.Day, Convert.ToDouble(SqlReader("Rok")), Convert.ToDateTime(SqlReader("Datum_Dok"))), "dd/MM/yyyy")
                    End If

                    .EkstBroj = Konv.ObjVoStr(SqlReader("BrojDok"))
                    .Broj_Dok = Konv.ObjVoStr(SqlReader("Broj_Dok"))
                    .Datum_Dok = Konv.ObjVoStr(SqlReader("Datum_Dok"))
                End With
            End While
            Finally
            SqlReader.Close()
            End Try

            ' The array is trimmed to the rows read. With no rows nRed stays -1, the array becomes
            ' empty and the print loop is skipped.
            nloc = nRed
            ReDim Preserve DokZaNal(nloc)

            ' With 302 rows nloc is 301, so the "Pov300" message appears, and all rows are still
            ' printed afterwards.
            If nloc > 300 Then
                Msg.Por("Pov300")
            End If

            IzvVirmani.Koordinati(1)
            IzvVirmani.KontHartija = True
            For nRed = 0 To nloc
                ' Each row becomes one PP30 slip with the standard PP30 purpose text, the customer
                ' as recipient and the external document number as recipient reference.
                IzvVirmani.PP(KadeIzv, DokZaNal(nRed).Datum, txtNalog1.Text.Trim, DokZaNal(nRed).Sifra_kup, _
                    tekstPP30, DokZaNal(nRed).Iznos, "", DokZaNal(nRed).EkstBroj, _
                    txtSifra1.Text.Trim, txtNacin1.Text.Trim, sDatum, txtMesto1.Text.Trim, _
                    Koj, Stampac, "", "", "", "", "", "", "", "", "", "", SBanka, "1", txtOrgEd.Text, txtSifDok.Text, DokZaNal(nRed).Broj_Dok, _
                    DokZaNal(nRed).Datum_Dok, lblVirID.Text, SamoSave, txtPrioritet.Text, SamoBrisi, chIsklDatum1.Checked, Not chIsklDatVal1.Checked, SpecIme, SpecSmet, SpecBanka)

                ' DoEvents lets the window repaint and handle input between slips of a long run.
                System.Windows.Forms.Application.DoEvents()

            Next nRed

            ' The ID label is cleared only after all document slips have been printed.
            lblVirID.Text = ""

        ElseIf MojTabIzv.Focus = bStav Then
            'SELEKCIJA ZA EDEN ILI POVEKE ID-JA
            If txtIDOd.Text.Trim = "" Then
                ' Each date range left as "" sets no bound in the report.
                Dim sDatPecOd, sDatPecDo, sDatUplOd, sDatUplDo, _
                sDatValOd, sDatValDo, sDatDokOd, sDatDokDo, sBanNal, sBanKup As String
                sDatPecOd = "" : sDatPecDo = "" : sDatUplOd = "" : sDatUplDo = ""
                sDatValOd = "" : sDatValDo = "" : sDatDokOd = "" : sDatDokDo = ""

                If KomBanSif <> "D" Then
                    If optBanKupIzv1.Checked = bStav Then
                        sBanKup = "1"
                    ElseIf optBanKupIzv2.Checked = bStav Then
                        sBanKup = "2"
                    End If
                    If optBanNalIzv1.Checked = bStav Then
                        sBanNal = "1"
                    ElseIf optBanNalIzv2.Checked = bStav Then
                        sBanNal = "2"
                    End If
                Else
                    Dim SBanN, SBanK As String
                    SBanN = ""
                    If (lstBanNalIzv.SelektiranaSifra <> "") AndAlso (lstBanNalIzv.SelektiranaSifra <> "0") Then sBanNal = lstBanNalIzv.SelektiranaSifra
                    SBanK = ""
                    If (lstBanKupIzv.SelektiranaSifra <> "") AndAlso (lstBanKupIzv.SelektiranaSifra <> "0") Then sBanKup = lstBanKupIzv.SelektiranaSifra
                End If

                ' Checked = Nothing compares with False, so a range is sent only when its "all"
                ' box is unchecked.
                If chPecSite.Checked = Nothing Then
                    sDatPecOd = txtDatPecOd.Value.Date.ToString()
                    sDatPecDo = txtDatPecDo.Value.Date.ToString()
                End If
                If chUplSite.Checked = Nothing Then
                    sDatUplOd = txtDatUplOd.Value.Date.ToString : sDatUplDo = txtDatUplDo.Value.Date.ToString()
                End If
                If chValSite.Checked = Nothing Then
                    sDatValOd = txtDatValOd.Value.Date.ToString : sDatValDo = txtDatValDo.Value.Date.ToString()
                End If
                If chDokSite.Checked = Nothing Then
                    sDatDokOd = txtDatDokOd.Value.Date.ToString() : sDatDokDo = txtDatDokDo.Value.Date.ToString()
                End If

                Dim sKluc As String

                Dim nInd As Integer
                ' TopIndex is the entry shown in the one-row list. The indexes follow the order
                ' PopolniListi adds the entries: 0 is PP30, 1 the empty entry (every form, sKluc
                ' empty), 2 PP10, 3 PP40 and 4 PP50.
                nInd = lstKoiVirm.TopIndex
                lstKoiVirm.SetSelected(nInd, True)

                sKluc = ""
                If lstKoiVirm.TopIndex = 2 Then
                    sKluc = "PP10"
                ElseIf lstKoiVirm.TopIndex = 0 Then
                    sKluc = "PP30"
                ElseIf lstKoiVirm.TopIndex = 3 Then
                    sKluc = "PP40"
                ElseIf lstKoiVirm.TopIndex = 4 Then
                    sKluc = "PP50"
                End If
                ' ZemiVirmId is passed as a callback together with all filters and the printer.
                IzvExcel.VirmanIzv("G", sDatPecOd, sDatPecDo, sDatUplOd, sDatUplDo, sDatValOd, sDatValDo, sDatDokOd, sDatDokDo, _
                txtINalog.Text.Trim, txtIPrimac.Text.Trim, txtIznosOd.Text.Trim, txtIznosDo.Text.Trim, _
                 txtOrgEd.Text.Trim, txtSifDok.Text.Trim, txtIBrDokOd.Text.Trim, sKluc, AddressOf ZemiVirmId, sBanNal, sBanKup, Stampac)
            Else
                Dim nID As Integer

                ' The range is inclusive (5 to 7 gives three IDs); when txtIDDo is below txtIDOd
                ' nothing runs.
                For nID = Konv.ObjVoInt(txtIDOd.Text) To Konv.ObjVoInt(txtIDDo.Text)
                    ZemiVirmId(nID)
                    ' Each recursive call runs the whole method again, so the branch it prints
                    ' from depends on which tab's Focus() succeeds after ZemiVirmId.
                    IzvrsiPrikaz()
                Next nID
            End If

        End If

        ' Reached after every branch except the early returns. Inside the ID loop the first ID
        ' that reaches these lines clears the save-only and delete flags, so later IDs run without
        ' them.
        chSamoSave.Checked = False
        SamoSave = DaNe.Ne : chSamoSave.Text = " " & modPrv.resTek.GetStrRob("priv-vnes")

        chBrisi.Checked = False : chBrisi.Visible = False : SamoBrisi = DaNe.Ne
    End Sub

    ''' <summary>
    ''' Returns True whatever row is given.
    ''' </summary>
    Private Function OdiVoNovRed(ByVal OdRed As Int32) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Resets the list colour to 0 before returning True.
    ''' </summary>
    Private Function OdiVoNovRedIOS(ByVal OdRed As Int32) As Boolean
        Dim nBoja As Integer
        nBoja = 0
        MojList.PostaviBoja(nBoja)

        Return True
    End Function

    ''' <summary>
    ''' Each call discards the previous DataSet and binds a new one read from PatekaVirmani joined
    ''' to KojXML.
    ''' </summary>
    Private Sub PodigniXML(ByVal KojXML As String, ByVal grd As DataGrid)
        If IsNothing(oDS) Then
            oDS = New DataSet()
        Else
            oDS.Dispose()
            oDS = Nothing
            oDS = New DataSet()
        End If

        ' A failed read is ignored, which leaves an empty DataSet bound to the grid.
        Try
            oDS.ReadXml(PatekaVirmani & KojXML)
        Catch

        End Try

        ' Clearing DataSource first makes the grid drop its old bindings before the new set is
        ' attached.
        If IsNothing(grd.DataSource) Then
            grd.DataSource = oDS
        Else
            grd.DataSource = Nothing
            grd.DataSource = oDS
        End If

        ' -1 expands every row of the grid. Mono's Expand(-1) throws (it reads row -1); the tables then stay collapsed.
        Try
            grd.Expand(-1)
        Catch ex As IndexOutOfRangeException
        End Try

    End Sub
    ''' <summary>
    ''' Works like PodigniXML but keeps its data in oDSF, so both grids can stay loaded at the same
    ''' time.
    ''' </summary>
    Private Sub PodigniXMLF(ByVal KojXML As String, ByVal grd As DataGrid)
        If IsNothing(oDSF) Then
            oDSF = New DataSet()
        Else
            oDSF.Dispose()
            oDSF = Nothing
            oDSF = New DataSet()
        End If

        Try
            oDSF.ReadXml(PatekaVirmani & KojXML)
        Catch

        End Try

        If IsNothing(grd.DataSource) Then
            grd.DataSource = oDSF
        Else
            grd.DataSource = Nothing
            grd.DataSource = oDSF
        End If

        ' Mono's Expand(-1) throws (it reads row -1); the tables then stay collapsed.
        Try
            grd.Expand(-1)
        Catch ex As IndexOutOfRangeException
        End Try

    End Sub


    ''' <summary>
    ''' Needs an earlier PodigniXML: oDS is disposed and set to Nothing here whether or not the
    ''' write works, so a second save without a new load fails on AcceptChanges.
    ''' </summary>
    Private Sub PromeniXML(ByVal KojXML As String)
        oDS.AcceptChanges()
        Try
            ' Write failures are shown to the user.
            oDS.WriteXml(PatekaVirmani & KojXML)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        oDS.Dispose() : oDS = Nothing
    End Sub
    ''' <summary>
    ''' Same as PromeniXML, for the oDSF set loaded by PodigniXMLF.
    ''' </summary>
    Private Sub PromeniXMLF(ByVal KojXML As String)
        oDSF.AcceptChanges()
        Try
            oDSF.WriteXml(PatekaVirmani & KojXML)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
        oDSF.Dispose() : oDSF = Nothing
    End Sub



    ''' <summary>
    ''' Decimal compared with Nothing means zero, so an amount of 0 prints as an empty field.
    ''' </summary>
    Public Overloads Shared Function SrediIznos(ByVal sIznos As Decimal) As String

        If sIznos = Nothing Then Return ""
        ' Pads the amount with asterisks for the slip field. Lengths under 17 get "**" in front,
        ' 17 gets "*", 18 stays as it is, and over 18 become asterisks only. For example, 1234.5 gives
        ' "**1,234.50", while "12,345,678,901.00" has 17 characters and gets one "*".
        Dim sIzn As String = Format(sIznos, "###,###,###,##0.00")

        If Len(sIzn) > 18 Then
            Return "************"
        ElseIf Len(sIzn) < 17 Then
            sIzn = "**" & sIzn
        ElseIf Len(sIzn) = 17 Then
            sIzn = "*" & sIzn
        End If

        ' Format inserts the current culture's symbols, while these lines remove literal "." and
        ' "," characters. With a blank DecSep and "." as decimal symbol, "**1,234.50" becomes
        ' "**1,23450".
        If DecSep.Trim = "" Then
            sIzn = Replace(sIzn, ".", "")
        End If
        If ThouSep.Trim = "" Then
            sIzn = Replace(sIzn, ",", "")
        End If

        Return sIzn

    End Function

    ''' <summary>
    ''' Rewrites the typed amount with grouping and two decimals when the box loses focus, e.g.
    ''' "1234.5" becomes "1,234.50"; non-numeric text makes Convert.ToDecimal throw.
    ''' </summary>
    Private Sub txtIznos_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtIznos.Validated
        Dim sIznos As Decimal = 0
        If txtIznos.Text.Trim <> "" Then sIznos = Convert.ToDecimal(txtIznos.Text.Trim)
        ' Zero and blank both leave the box empty.
        If sIznos <> Nothing Then
            txtIznos.Text = Convert.ToString(Format(sIznos, "###,###,###,##0.00"))
        Else
            txtIznos.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' CheckedChanged fires for the button being cleared as well as the one being set, so the
    ''' handler acts only when opt10 is now checked. PP10 hides the recipient reference but shows
    ''' method, recipient and recipient bank.
    ''' </summary>
    Private Sub opt10_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles opt10.CheckedChanged
        Dim bTocno As Boolean = True
        If opt10.Checked = bTocno Then
            grboxPP50.Visible = False
            grboxPP40.Visible = False
            txtCel.Text = tekstPP10
            txtPovPrim.Visible = False
            txtNacin.Visible = True : txtPrimac.Visible = True : lblPrimac.Visible = True
            lblPBanka.Visible = True : optPBanka1.Visible = True : optPBanka2.Visible = True
            lblPSifra_Ban.Visible = True : lstPBan.Visible = True
            PrikaziCistoNaslov()
        End If

    End Sub

    ''' <summary>
    ''' PP30 shows the recipient reference as well as the recipient fields, and loads the PP30
    ''' purpose text.
    ''' </summary>
    Private Sub opt30_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles opt30.CheckedChanged
        If opt30.Checked = True Then
            txtPovPrim.Visible = True : lblPovPrim.Visible = True
            grboxPP50.Visible = False
            grboxPP40.Visible = False
            txtPovPrim.Visible = True : txtNacin.Visible = True : txtPrimac.Visible = True : lblPrimac.Visible = True
            lblPBanka.Visible = True : optPBanka1.Visible = True : optPBanka2.Visible = True
            txtCel.Text = tekstPP30
            lblPSifra_Ban.Visible = True : lstPBan.Visible = True
            PrikaziCistoNaslov()
        End If
    End Sub

    ''' <summary>
    ''' PP40 shows its own group and hides the method, recipient and recipient-bank controls. That
    ''' is why IzvrsiPrikaz reads the PP40 recipient from txtImePrim.
    ''' </summary>
    Private Sub opt40_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles opt40.CheckedChanged
        Dim bTocno As Boolean = True
        If opt40.Checked = bTocno Then
            grboxPP50.Visible = False
            grboxPP40.Visible = True
            txtPovPrim.Visible = False
            txtCel.Text = tekstPP40
            txtNacin.Visible = False : txtPrimac.Visible = False : lblPrimac.Visible = False
            lblPBanka.Visible = False : optPBanka1.Visible = False : optPBanka2.Visible = False
            lblPSifra_Ban.Visible = False : lstPBan.Visible = False

            PrikaziCistoNaslov()
        End If
    End Sub


End Class
