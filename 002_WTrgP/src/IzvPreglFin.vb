''' <summary>
''' Configures Crystal Reports for a family of debit/credit reports, filters their result tables by
''' balance range, opens follow-up reports when a result row is picked, and saves transfer records
''' on confirmation. Most public methods follow one pattern: only for output "E", "P" or "XLS" they
''' put values into the shared pvCollection, apply them to named parameters of oRpt, and sometimes
''' rewrite formula, sort or selection text. Each such method must therefore run after oRpt holds a
''' report with those names. SpecifKomint and NenplPob register FiltSpecifKomint or FiltNenplPob in
''' gFiltTab, and both filters read the gSaldoOd/gSaldoDo bounds that callers set. The two overrides
''' dispatch on the lowercased name in sImeStProc and read rows from gTabelata, passing on the
''' public fields (gSifraOe, gKto, FinIzv_ keys, dates), which must be filled before a pick or
''' confirmation.
''' </summary>
Public Class IzvPreglFin
    ''' <summary>
    ''' Codes passed unchanged to KarticaArtikal, KartKupDob and KartIOS when a result row is
    ''' picked; they default to empty strings, which are passed as they are.
    ''' </summary>
    Public gSifraOe As String = "", gGrupaOe As String = ""
    ''' <summary>
    ''' Side used by the sp_specif_komint drill-down; when it is IKupIDob, the picked row's Sifra_za
    ''' narrows it, "1" giving Kupuvac and "2" Dobavuvac.
    ''' </summary>
    Public gKupuvacDobavuvac As KupuvacDobavuvac
    ''' <summary>
    ''' Passed unchanged to KartKupDob and KartIOS by the sp_specif_komint and sp_specios
    ''' drill-downs.
    ''' </summary>
    Public gKto As String = ""
    ''' <summary>
    ''' Filter delegate that SpecifKomint and NenplPob set to one of this class's filter methods; it
    ''' stays Nothing until one of them runs.
    ''' </summary>
    Public gFiltTab As IzvPreglOpst.FilterTabela = Nothing
    ''' <summary>
    ''' Text bounds of the balance range read by FiltSpecifKomint and FiltNenplPob; a bound that is
    ''' blank after Trim is ignored, and with both blank the filters leave the table untouched.
    ''' </summary>
    Public gSaldoOd As String, gSaldoDo As String
    ''' <summary>
    ''' Opening balance kept by BlagIzv for Crystal output, even when a draft print skips the report
    ''' parameters.
    ''' </summary>
    Public PrProm As Decimal
    ''' <summary>
    ''' Set by BlagIzv (all three) and KasaPrimi (the first two); the sp_anal_rabnal drill-down
    ''' declares its own local sBrNal, so it never changes this field.
    ''' </summary>
    Public sSifNal As String, sBrNal As String, sDatNal As String
    ''' <summary>
    ''' Date range passed to KartKupDob by the sp_specifikacijanakomintenti drill-down; the other
    ''' drill-downs pass empty dates.
    ''' </summary>
    Public sDatDokOd As String, sDatDokDo As String

    ''' <summary>
    ''' ImeParalBaza is passed to KartKupDob from the drill-downs. SifZa sets the sign rule in
    ''' FiltNenplPob: with "1" a row's Dolzi counts positive and Pobaruva negative, and any other
    ''' value reverses both.
    ''' </summary>
    Public ImeParalBaza As String = "", SifZa As String = ""

    'Klucevi za Finkontroli
    Public FinIzv_DatOd As Date, FinIzv_DatDo As Date, FinIzv_Pgr As String, FinIzv_Grupa As String
    ''' <summary>
    ''' Together with the date, Pgr and Grupa keys above, these are the starting values for the
    ''' sp_finkluc_razvij_art_org drill-down, which replaces only the key named by the picked row's
    ''' TipStavka and passes the rest unchanged to FinIzvDriv.
    ''' </summary>
    Public FinIzv_PodObl As String, FinIzv_Org As String, FinIzv_GrOrg As String, FinIzv_Konto As String, FinIzv_FiTabela As String

    ''' <summary>
    ''' All five arguments go unchanged to the base constructor; nothing else is set up here, so the
    ''' public fields keep their declared defaults until callers set them.
    ''' </summary>
    Sub New(ByVal ImeReport As String, ByVal ImeNaStoredProc As String, ByVal ReportNaslov As String, ByVal Komentar As String, ByVal Avtor As String)
        MyBase.New(ImeReport, ImeNaStoredProc, ReportNaslov, Komentar, Avtor)
    End Sub

    ''' <summary>
    ''' Reacts to a pick in the result grid: TekRedNulaBaziran is the zero-based row of gTabelata
    ''' and ImeNaPoleto the column name. The report to open is chosen first by the lowercased,
    ''' trimmed stored procedure name, then by values in the picked row. A procedure with no branch
    ''' gets the "Nema nareden izvestaj" message. Every column read below must exist in gTabelata
    ''' for the chosen procedure, or the row indexer throws.
    ''' </summary>
    Protected Overrides Sub SprovediOdNestoStoIzbra(ByVal TekRedNulaBaziran As Integer, ByVal ImeNaPoleto As String)
        Dim sSite As String
        Dim sKoe As String
        Dim ArhSoCfma As String
        Dim sProc As String

        sProc = sImeStProc.ToLower.Trim
        sKoe = ImeNaPoleto.ToLower.Trim
        ' Only the exact value "D" (after Trim) enables the archive prompt further down; the
        ' setting is read again on every pick.
        ArhSoCfma = TekParam.ZemiStr("ArhivaSoCFMA").Trim

        If sProc = "sp_lanvenex_zaliha_oe" Then
            ' The article code comes from the row's sifra_art; the article card opens as grid
            ' output filtered by gSifraOe and gGrupaOe, and the method returns without checking
            ' any other branch.
            Dim siframaterijal As String = gTabelata.Rows(TekRedNulaBaziran)("sifra_art").ToString
            IzvMater.KarticaArtikal("G", siframaterijal, gSifraOe, DaNe.Da, DaNe.Ne, _
                    "", "", "", "", DaNe.Ne, RastiOpagja.Opagjacki, gGrupaOe, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Da)
            Return
        End If


        If sProc = "sp_anal_findok" Or _
        sProc = "sp_kartios_komint" OrElse sProc = "sp_kartios_komint_dev" Then
            ' The three procedure names share the row layout read here: Sifra_Za, Dolzi, Pobaruva,
            ' Sifra_OE, Sifra_Dok and Broj_Dok.
            Dim SifraZa As String = gTabelata.Rows(TekRedNulaBaziran)("Sifra_Za").ToString
            Dim iDol As Decimal = ObjVoDec(gTabelata.Rows(TekRedNulaBaziran)("Dolzi"))
            Dim iPob As Decimal = ObjVoDec(gTabelata.Rows(TekRedNulaBaziran)("Pobaruva"))
            Dim sOrg As String = gTabelata.Rows(TekRedNulaBaziran)("Sifra_OE").ToString
            Dim iTip As String = gTabelata.Rows(TekRedNulaBaziran)("Sifra_Dok").ToString
            Dim iBr As String = gTabelata.Rows(TekRedNulaBaziran)("Broj_Dok").ToString
            ' With archive lookup on, the Norrelor prompt decides. True tries the archived
            ' document and ends the method either way, opened or with a message when it is
            ' missing. False falls through to the ordinary invoice or calculation reports below.
            If ArhSoCfma = "D" Then
                If Norrelor("x-izb-OdkadeDOK", "", DaNe.Ne, True, "x-pregl-arhDok", "x-pregl-cfmaDok") Then
                    If UnvArhDok.PodigniArhivskiDokument(sOrg, iTip, iBr, cn, "Arhivski Dokument: " & UnvFormat.OeDokBroj(sOrg, iTip, iBr)) Then
                        Return
                    Else
                        MsgBox("Nema dokument vo arhiva")
                        Exit Sub
                    End If
                End If
            End If
            ' Sifra_Za "1": an invoice report opens only for a non-zero Dolzi, and a row with
            ' Dolzi 0 gets the no-report message. The _dev procedure opens DevFra; the other two
            ' open FakturaKalkulacija as TipObrazec.Faktura.
            If SifraZa = "1" Then
                If iDol <> 0 Then
                    If sProc = "sp_kartios_komint_dev" Then
                        IzvMater.DevFra("E", sOrg, iBr, TipObrazec.Faktura, _
                                        False, 1, "", iTip, "", PrikaziSto.Kolicina, GrupirajPo.PoNisto, DaNe.Ne, "", "N")
                    Else
                        IzvMater.FakturaKalkulacija("E", sOrg, iTip, iBr, "", TipObrazec.Faktura, _
                    False, DaNe.Ne, 1, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
                    End If
                Else
                    MsgBox("Nema nareden izvestaj")
                End If
            Else 'Sifra_za=2 (dobavuvac)
                ' Every Sifra_Za other than "1" lands here, not only "2". With the OTKUP mask, the
                ' row's unit, type and number are converted to integers for OtkupnaBeleska
                ' whatever the amounts. Otherwise a non-zero Pobaruva opens the calculation form
                ' (DeviznaKalkulacija for the _dev procedure), and zero gets the no-report
                ' message.
                If TekParam.PosebniMaski = PosebniMaskiMozni.OTKUP Then
                    IzvOtkup.OtkupnaBeleska("E", ObjVoInt(sOrg), ObjVoInt(iTip), ObjVoInt(iBr))
                Else
                    If iPob <> 0 Then
                        If sProc = "sp_kartios_komint_dev" Then
                            IzvMater.DeviznaKalkulacija("E", sOrg, iTip, iBr, KojaCena.Osnovna, KojaCena.Osnovna, DaNe.Ne, DaNe.Ne)
                        Else
                            IzvMater.FakturaKalkulacija("E", sOrg, iTip, iBr, "", TipObrazec.Kalkulacija, _
                        False, DaNe.Ne, 1, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
                        End If
                    Else
                        MsgBox("Nema nareden izvestaj")
                    End If
                End If
            End If
        ElseIf sProc = "sp_specif_komint" Then
            Dim SifraKup As String = gTabelata.Rows(TekRedNulaBaziran)("Sifra_Kup").ToString
            Dim KupIDob As KupuvacDobavuvac = gKupuvacDobavuvac
            ' KupIDob starts from gKupuvacDobavuvac; only when that is IKupIDob does the row's
            ' Sifra_za narrow it. Any Sifra_za other than "1" or "2" leaves IKupIDob, and then the
            ' combined KartKupDob card is shown instead of KartIOS.
            If KupIDob = KupuvacDobavuvac.IKupIDob Then
                sSite = gTabelata.Rows(TekRedNulaBaziran)("Sifra_za").ToString
                If sSite = "1" Then
                    KupIDob = KupuvacDobavuvac.Kupuvac
                ElseIf sSite = "2" Then
                    KupIDob = KupuvacDobavuvac.Dobavuvac
                End If
            End If
            If KupIDob = KupuvacDobavuvac.IKupIDob Then
                IzvFin.KartKupDob("G", SifraKup, gSifraOe, gKto, KupuvacDobavuvac.IKupIDob, "", "", "", "", DaNe.Ne, gGrupaOe, Podreduvanje.PoDatDok, "", "", "", DaNe.Ne, DaNe.Ne, ImeParalBaza, "", "", DaNe.Ne, DaNe.Ne)
            Else
                IzvFin.KartIOS("G", SifraKup, gSifraOe, gKto, DaNe.Ne, KupIDob, "", "", "", "", DaNe.Ne, gGrupaOe, Podreduvanje.PoDatDok, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", DaNe.Ne, GrupirajPo.PoNisto, DaNe.Ne)
            End If

        ElseIf sProc = "sp_specios" OrElse sProc = "sp_speciosvirman" OrElse sProc = "sp_speciosvirmanvk" Then
            Dim SifraKup As String = gTabelata.Rows(TekRedNulaBaziran)("Sifra_Kup").ToString
            Dim sSifraZa As String = gTabelata.Rows(TekRedNulaBaziran)("Sifra_za").ToString
            ' Here the side is fixed per row, independent of gKupuvacDobavuvac: Sifra_za "2" gives
            ' Dobavuvac and every other value Kupuvac.
            Dim KupIDob As KupuvacDobavuvac = KupuvacDobavuvac.Kupuvac
            If sSifraZa = "2" Then KupIDob = KupuvacDobavuvac.Dobavuvac

            ' sKoe is lowercased, so the column name matches without regard to case. A pick in
            ' Sifra_Kup opens the partner through MeniAkt ("DirKom" plus the code); a pick in any
            ' other column opens KartIOS with DaNe.Da as its fifth argument.
            If sKoe = "sifra_kup" Then
                MeniAktSite.MeniAkt("a-komint", "DirKom" & SifraKup, "", Nothing, Me)
            Else
                IzvFin.KartIOS("G", SifraKup, gSifraOe, gKto, DaNe.Da, KupIDob, "", "", "", "", DaNe.Ne, gGrupaOe, Podreduvanje.PoDatDok, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", DaNe.Ne, GrupirajPo.PoNisto, DaNe.Ne)
            End If
        ElseIf sProc = "sp_specifikacijanakomintenti" Then
            Dim SifraKup As String = gTabelata.Rows(TekRedNulaBaziran)("Sifra_Kup").ToString
            ' No unit, account or group filter here: those arguments are empty, the date range
            ' comes from sDatDokOd/sDatDokDo, and both sides are shown through IKupIDob.
            IzvFin.KartKupDob("G", SifraKup, "", "", KupuvacDobavuvac.IKupIDob, sDatDokOd, sDatDokDo, "", "", DaNe.Ne, "", Podreduvanje.PoDatDok, "", "", "", DaNe.Ne, DaNe.Ne, ImeParalBaza, "", "", DaNe.Ne, DaNe.Ne)


        ElseIf sProc = "sp_izvzanaplata" Then
        ElseIf sProc = "sp_anal_rabnal" Then
            Dim sOrg As String = gTabelata.Rows(TekRedNulaBaziran)("Sifra_OERab").ToString
            Dim sBrNal As String = gTabelata.Rows(TekRedNulaBaziran)("Broj_RabN").ToString
            ' Both the unit and the number must be non-blank after Trim. Then the Norrelor prompt
            ' chooses: True opens the record through MeniAkt ("DirNal" plus unit, number as second
            ' argument), False prints it with PecRabNal.
            If sOrg.Trim = "" OrElse sBrNal.Trim = "" Then
                MsgBox("Nema odbran raboten nalog")
            Else
                If Norrelor("izberi-opcija", "", DaNe.Ne, True, "x-azur", "x-pregled") Then
                    MeniAktSite.MeniAkt("a-otv-rabnal", "DirNal" & sOrg, sBrNal, Nothing, Me)
                Else
                    IzvMater.PecRabNal("E", sOrg, sBrNal, "", DaNe.Ne, "D", TipObrazec.Faktura, "", "N", False)
                End If
            End If
        ElseIf sProc = "sp_finkluc_razvij_art_org" Then
            Dim TipStavka = gTabelata.Rows(TekRedNulaBaziran)("TipStavka").ToString
            Dim KlucStavka = gTabelata.Rows(TekRedNulaBaziran)("KlucStavka").ToString
            Dim KlucStavka2 = gTabelata.Rows(TekRedNulaBaziran)("KlucStavka2").ToString
            Dim OpisStavka = gTabelata.Rows(TekRedNulaBaziran)("Opis").ToString
            Dim TrosVrski As String = "KONTO"
            ' Each key starts from the FinIzv_ value kept on the object, and the branch below
            ' replaces one key (two for ARTTROS). Example: TipStavka "ARTTROS", KlucStavka "12",
            ' KlucStavka2 "3" give ArtTros 12 and OrgTros 3, while Org, GrOrg, Grupa, PodObl and
            ' Konto keep their FinIzv_ values.
            Dim Pgr As String = FinIzv_Pgr, Grupa As String = FinIzv_Grupa, PodObl As String = FinIzv_PodObl, Org As String = FinIzv_Org, GrOrg As String = FinIzv_GrOrg, Konto As String = FinIzv_Konto
            Dim ArtTros As Integer = 0, OrgTros As Integer = 0
            If TipStavka = "ORG" Then
                Org = KlucStavka
            ElseIf TipStavka = "GRORG" Then
                GrOrg = KlucStavka
            ElseIf TipStavka = "GRUPA" Then
                Grupa = KlucStavka
            ElseIf TipStavka = "PODOBLAST" Then
                PodObl = KlucStavka
            ElseIf TipStavka = "ORGTROS" Then
                OrgTros = ObjVoInt(KlucStavka)
            ElseIf TipStavka = "ARTTROS" Then
                ArtTros = ObjVoInt(KlucStavka)
                OrgTros = ObjVoInt(KlucStavka2)
            Else
                ' Any other TipStavka, an empty one included, stops with the no-report message
                ' before FinIzvDriv is called.
                MsgBox("Nema nareden izvestaj")
                Exit Sub
            End If
            ' TrosVrski is always "KONTO", and the date range and table come from the FinIzv_
            ' fields, so only the keys set above change between picks; the row's Opis goes in as
            ' the description.
            IzvFin.FinIzvDriv("G", True, False, Org, GrOrg, Konto, FinIzv_DatOd, FinIzv_DatDo, FinIzv_FiTabela, "", Grupa, PodObl, TrosVrski, OrgTros, ArtTros, OpisStavka)
        Else
            ' Procedure names without a branch end here; the sp_izvzanaplata branch above is
            ' empty, so its rows do nothing and show no message.
            MsgBox("Nema nareden izvestaj")
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Sets the Crystal parameters of this card report for output E, P or XLS; for any other
    ''' sOutput it does nothing. Text parameters are applied first, then the collection is cleared
    ''' before the decimal amounts. The amount pairs sent depend on sImeRep: paid amounts only for
    ''' crPrIOSKom and crKartKomZatvStavki, negative amounts only for crPrKartKom and
    ''' crKartKupSoOdobr, and neither for any other report.
    ''' </summary>
    Public Sub KarticaIOS(ByVal Dolzi As Decimal, ByVal Pobar As Decimal, ByVal PlDolzi As Decimal, ByVal PlPobar As Decimal, ByVal DolziNeg As Decimal, ByVal PobarNeg As Decimal, ByVal PoKojDat As Podreduvanje, ByVal KakoZatv As DaNe, ByVal sPoKonta As String, ByVal PrikDatNal As String, ByVal flaKomint As String, ByVal ImaKonto As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vid1, vid2, vid3, vid4, vid5, vid6, vid7 As CrystalDecisions.Shared.ParameterDiscreteValue
            Dim vi1, vi2, vi3 As CrystalDecisions.Shared.ParameterDiscreteValue
            vi1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi2 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi3 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid2 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid3 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid4 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid5 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid6 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid7 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi2.Value = sPoKonta
            pvCollection.Add(vi2)
            ' pvCollection is shared and not cleared between these text parameters, so each
            ' ApplyCurrentValues call receives every value added since the last Clear, with the
            ' newest one last.
            oRpt.DataDefinition.ParameterFields("PrikPoKonta").ApplyCurrentValues(pvCollection)

            vi3.Value = ImaKonto
            pvCollection.Add(vi3)
            oRpt.DataDefinition.ParameterFields("Opis1").ApplyCurrentValues(pvCollection)

            vi1.Value = PrikDatNal
            pvCollection.Add(vi1)
            oRpt.DataDefinition.ParameterFields("PrikDatNal").ApplyCurrentValues(pvCollection)

            ' Podr gets "Dok" for PoDatDok, "Nal" for PoDatNal and "Dosp" for every other
            ' Podreduvanje value.
            If PoKojDat = Podreduvanje.PoDatDok Then
                vid5.Value = "Dok"
            ElseIf PoKojDat = Podreduvanje.PoDatNal Then
                vid5.Value = "Nal"
            Else
                vid5.Value = "Dosp"
            End If
            pvCollection.Add(vid5)
            oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)


            ' After this Clear, the decimal parameters below are applied from a collection that
            ' holds none of the text values added above.
            pvCollection.Clear()
            vid1.Value = Dolzi
            pvCollection.Add(vid1)
            oRpt.DataDefinition.ParameterFields("Dolzi").ApplyCurrentValues(pvCollection)

            vid2.Value = Pobar
            pvCollection.Add(vid2)
            oRpt.DataDefinition.ParameterFields("Pobaruva").ApplyCurrentValues(pvCollection)

            If sImeRep = "crPrIOSKom" OrElse sImeRep = "crKartKomZatvStavki" Then
                vid3.Value = PlDolzi
                pvCollection.Add(vid3)
                oRpt.DataDefinition.ParameterFields("Plateno_Dolzi").ApplyCurrentValues(pvCollection)

                vid4.Value = PlPobar
                pvCollection.Add(vid4)
                oRpt.DataDefinition.ParameterFields("Plateno_Pobaruva").ApplyCurrentValues(pvCollection)
            ElseIf sImeRep = "crPrKartKom" OrElse sImeRep = "crKartKupSoOdobr" Then
                vid6.Value = DolziNeg
                pvCollection.Add(vid6)
                oRpt.DataDefinition.ParameterFields("DolziNeg").ApplyCurrentValues(pvCollection)
                vid7.Value = PobarNeg
                pvCollection.Add(vid7)
                oRpt.DataDefinition.ParameterFields("PobaruvaNeg").ApplyCurrentValues(pvCollection)
            End If
            ' The Komint formula is replaced only for a non-blank flaKomint; a blank value keeps
            ' the formula stored in the report.
            If flaKomint.Trim <> "" Then
                Dim Flas As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinitions = oRpt.DataDefinition.FormulaFields
                Dim Flaa As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition = Flas("Komint")
                Flaa.Text = flaKomint
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills this report's parameters for Crystal output. The amounts, DaliIOS, PrikDatNal, Opis1,
    ''' Opis2, KojaOpomena, DatDokDo and the Ime/Adresa/Mesto/Telefon/Ziro/Banka/DDVBroj/EMail
    ''' values go into parameters of matching names (DaliIOS to "PoIOS", Adresa to "sAdresa"). It
    ''' then sets the sort and rewrites the TekstGore, TekstDolu and optional Komint formulas.
    ''' pvCollection is never cleared here, so each parameter is applied from the growing list of
    ''' values added in this call.
    ''' </summary>
    Public Sub Opom(ByVal Dolzi As Decimal, ByVal Pobar As Decimal, ByVal PlDolzi As Decimal, ByVal PlPobar As Decimal, _
                    ByVal DolziNeg As Decimal, ByVal PobarNeg As Decimal, ByVal PoKojDat As Podreduvanje, ByVal KakoZatv As DaNe, _
    ByVal DaliIOS As String, ByVal PrikDatNal As String, ByVal Opis1 As String, ByVal TekstGore As String, ByVal TekstDolu As String, ByVal KojaOpomena As String, _
    ByVal Opis2 As String, ByVal DatDokDo As String, ByVal flaKomint As String, _
    ByVal Ime As String, ByVal Adresa As String, ByVal Mesto As String, ByVal Ziro As String, ByVal Banka As String, ByVal DDVBroj As String, _
    ByVal Telefon As String, ByVal EMail As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then

            Dim vid1, vid2, vid3, vid4, vid5, vid6, vid7, vid8 As CrystalDecisions.Shared.ParameterDiscreteValue
            Dim vid9, vid10, vid11, vid12, vid13 As CrystalDecisions.Shared.ParameterDiscreteValue
            Dim vi1, vi2, vi3, vi4, vi5 As CrystalDecisions.Shared.ParameterDiscreteValue
            vi1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi2 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi3 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi4 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi5 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid2 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid3 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid4 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid5 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid6 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid7 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid8 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid9 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid10 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid11 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid12 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid13 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid1.Value = Dolzi
            pvCollection.Add(vid1)
            oRpt.DataDefinition.ParameterFields("Dolzi").ApplyCurrentValues(pvCollection)

            vid2.Value = Pobar
            pvCollection.Add(vid2)
            oRpt.DataDefinition.ParameterFields("Pobaruva").ApplyCurrentValues(pvCollection)

            vid3.Value = PlDolzi
            pvCollection.Add(vid3)
            oRpt.DataDefinition.ParameterFields("Plateno_Dolzi").ApplyCurrentValues(pvCollection)

            vid4.Value = PlPobar
            pvCollection.Add(vid4)
            oRpt.DataDefinition.ParameterFields("Plateno_Pobaruva").ApplyCurrentValues(pvCollection)

            vi1.Value = DaliIOS
            pvCollection.Add(vi1)
            oRpt.DataDefinition.ParameterFields("PoIOS").ApplyCurrentValues(pvCollection)

            vi2.Value = PrikDatNal
            pvCollection.Add(vi2)
            oRpt.DataDefinition.ParameterFields("PrikDatNal").ApplyCurrentValues(pvCollection)

            vi3.Value = Opis1
            pvCollection.Add(vi3)
            oRpt.DataDefinition.ParameterFields("Opis1").ApplyCurrentValues(pvCollection)

            vi4.Value = Opis2
            pvCollection.Add(vi4)
            oRpt.DataDefinition.ParameterFields("Opis2").ApplyCurrentValues(pvCollection)

            vid5.Value = KojaOpomena
            pvCollection.Add(vid5)
            oRpt.DataDefinition.ParameterFields("KojaOpomena").ApplyCurrentValues(pvCollection)

            vid6.Value = DatDokDo
            pvCollection.Add(vid6)
            oRpt.DataDefinition.ParameterFields("DatDokDo").ApplyCurrentValues(pvCollection)

            vi5.Value = Ime
            pvCollection.Add(vi5)
            oRpt.DataDefinition.ParameterFields("Ime").ApplyCurrentValues(pvCollection)

            vid9.Value = Adresa
            pvCollection.Add(vid9)
            oRpt.DataDefinition.ParameterFields("sAdresa").ApplyCurrentValues(pvCollection)

            vid7.Value = Mesto
            pvCollection.Add(vid7)
            oRpt.DataDefinition.ParameterFields("Mesto").ApplyCurrentValues(pvCollection)
            vid8.Value = Telefon
            pvCollection.Add(vid8)
            oRpt.DataDefinition.ParameterFields("Telefon").ApplyCurrentValues(pvCollection)
            vid10.Value = Ziro
            pvCollection.Add(vid10)
            oRpt.DataDefinition.ParameterFields("Ziro").ApplyCurrentValues(pvCollection)

            vid11.Value = Banka
            pvCollection.Add(vid11)
            oRpt.DataDefinition.ParameterFields("Banka").ApplyCurrentValues(pvCollection)
            vid12.Value = DDVBroj
            pvCollection.Add(vid12)
            oRpt.DataDefinition.ParameterFields("DDVBroj").ApplyCurrentValues(pvCollection)

            vid13.Value = EMail
            pvCollection.Add(vid13)
            oRpt.DataDefinition.ParameterFields("EMail").ApplyCurrentValues(pvCollection)


            ' The first sort field switches to Datum_Dok or Datum_Nal of the second database table
            ' (index 1); any other ordering keeps the sort stored in the report.
            If PoKojDat = Podreduvanje.PoDatDok Then
                Dim Pole2 As CrystalDecisions.CrystalReports.Engine.FieldDefinition
                Pole2 = oRpt.Database.Tables(1).Fields("Datum_Dok")
                oRpt.DataDefinition.SortFields(0).Field = Pole2
            ElseIf PoKojDat = Podreduvanje.PoDatNal Then
                Dim Pole2 As CrystalDecisions.CrystalReports.Engine.FieldDefinition
                Pole2 = oRpt.Database.Tables(1).Fields("Datum_Nal")
                oRpt.DataDefinition.SortFields(0).Field = Pole2
            End If
            Dim Flas As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinitions
            Dim Flaa As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition
            Dim ProrTekst As String = ""
            Flas = oRpt.DataDefinition.FormulaFields

            ' TekstGore and TekstDolu go through UnvFunkcii.KreirajRTF before becoming formula
            ' text; both formula fields must exist in the report.
            Flaa = Flas("TekstGore") 'TekstGore
            Flaa.Text = UnvFunkcii.KreirajRTF(TekstGore)
            Flaa = Flas("TekstDolu") 'TekstDolu
            Flaa.Text = UnvFunkcii.KreirajRTF(TekstDolu)
            If flaKomint.Trim <> "" Then
                Flas = oRpt.DataDefinition.FormulaFields
                Dim Flaa2 As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition = Flas("Komint")
                Flaa2.Text = flaKomint
            End If
        End If
    End Sub
    ''' <summary>
    ''' Clears the shared collection first, then applies Dolzi, Pobaruva, PrethFakt and PrikFakt in
    ''' that order; grid output gets nothing.
    ''' </summary>
    Public Sub KarticaOrgEd(ByVal Dolzi As Decimal, ByVal Pobar As Decimal, ByVal PrethFakt As Decimal, ByVal sPrikFakt As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vid1, vid2, vid3, vid4 As CrystalDecisions.Shared.ParameterDiscreteValue
            vid1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid2 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid3 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid4 = New CrystalDecisions.Shared.ParameterDiscreteValue
            pvCollection.Clear()
            vid1.Value = Dolzi
            pvCollection.Add(vid1)
            oRpt.DataDefinition.ParameterFields("Dolzi").ApplyCurrentValues(pvCollection)
            vid2.Value = Pobar
            pvCollection.Add(vid2)
            oRpt.DataDefinition.ParameterFields("Pobaruva").ApplyCurrentValues(pvCollection)
            vid3.Value = PrethFakt
            pvCollection.Add(vid3)
            oRpt.DataDefinition.ParameterFields("PrethFakt").ApplyCurrentValues(pvCollection)
            vid4.Value = sPrikFakt
            pvCollection.Add(vid4)
            oRpt.DataDefinition.ParameterFields("PrikFakt").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Removes every partner whose total balance lies outside the gSaldoOd to gSaldoDo range. Rows
    ''' are taken in runs of consecutive equal Sifra_Kup, so the table must arrive ordered by that
    ''' column; a partner split into two runs is judged per run. The balance is VkVk_Dolzi minus
    ''' VkVk_Pobar summed over the run, and either bound may be set alone.
    ''' </summary>
    Public Sub FiltSpecifKomint(ByVal Tabela As DataTable)
        Dim uslovSaldoOd As Boolean = Convert.ToBoolean(IIf(Not gSaldoOd.Trim = "", True, False))
        Dim uslovSaldoDo As Boolean = Convert.ToBoolean(IIf(Not gSaldoDo.Trim = "", True, False))

        ' With both bounds blank the method returns at once and the table keeps all rows.
        If Not uslovSaldoOd AndAlso Not uslovSaldoDo Then Exit Sub

        Dim SaldoOd, SaldoDo As Decimal
        Dim SifKup As String
        Dim iBrRed, i, iBrRedKonecen, iOd As Integer
        Dim VkVk As Decimal

        Dim IzminatoNesto As Boolean
        SaldoOd = TxtVoDec(gSaldoOd)
        SaldoDo = TxtVoDec(gSaldoDo)
        iBrRed = Tabela.Rows.Count
        iBrRedKonecen = iBrRed - 1
        iOd = 0
        ' iBrRed remembers the first row of the current run and iOd moves past its last row, so
        ' after the inner loop the run spans iBrRed to iOd - 1.
        Do While iOd <= iBrRedKonecen
            IzminatoNesto = False
            iBrRed = iOd
            With Tabela.Rows(iOd)
                VkVk = ObjVoDec(.Item("VkVk_Dolzi")) - ObjVoDec(.Item("VkVk_Pobar"))
                SifKup = .Item("Sifra_Kup").ToString
            End With
            iOd += 1
            Do While iOd <= iBrRedKonecen AndAlso SifKup = Tabela.Rows(iOd).Item("Sifra_Kup").ToString
                With Tabela.Rows(iOd)
                    VkVk += (ObjVoDec(.Item("VkVk_Dolzi")) - ObjVoDec(.Item("VkVk_Pobar")))
                End With
                iOd += 1
            Loop
            ' Example: a run of 100/0 and 0/30 gives VkVk 70; with gSaldoOd "100" it is below the
            ' lower bound and both rows are deleted, while with only gSaldoDo "80" they stay. A
            ' balance equal to a bound is kept.
            If uslovSaldoOd AndAlso VkVk < SaldoOd Then
                IzminatoNesto = True
            End If
            If uslovSaldoDo AndAlso VkVk > SaldoDo Then
                IzminatoNesto = True
            End If
            If IzminatoNesto Then
                For i = iBrRed To iOd - 1
                    Tabela.Rows(i).Delete()
                Next
            End If
        Loop
        ' Commits the deletions marked inside the loop.
        Tabela.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Prepares the partner report in one of several kinds. For grid output or the Skraten kind it
    ''' registers FiltSpecifKomint as the table filter. For Crystal output it applies the unit,
    ''' side, description, grouping and order parameters. It then builds the Dinamicki column
    ''' formulas from sCelString, or sets the Standarden/Skraten grouping flags, adds amount-range
    ''' or non-zero-balance selection unless the kind is Devizen, and rewrites the GroupBy, sort and
    ''' Opis formulas.
    ''' </summary>
    Public Sub SpecifKomint(ByVal Podred As String, ByVal sOrgEd As String, ByVal SifraZa As String, ByVal SifraZaZa As String, ByVal sCelString As String, ByVal iBrTxt As Integer, ByVal iBrDB As Integer, _
    ByVal DevSpec As DaNe, ByVal sImeProc As String, ByVal dKakovReport As KakovReport, ByVal TDolziOd As String, ByVal TDolziDo As String, ByVal TPobarOd As String, ByVal TPobarDo As String, _
    ByVal VDolziOd As String, ByVal VDolziDo As String, ByVal VPobarOd As String, ByVal VPobarDo As String, _
    ByVal SaldoOd As String, ByVal SaldoDo As String, ByVal Opis1 As String, ByVal Opis2 As String, _
    ByVal simerep As String, ByVal PrikZaedno2Bazi As String, ByVal sImeProc1 As String, ByVal sPodred As String, ByVal PrvGrpBy As String, ByVal PrikDodSaldo As DaNe, ByVal SoTekPromet As DaNe, _
    ByVal KoiGradovi As String, ByVal KoiRegioni As String, ByVal SaldoRazlO As DaNe)

        If sOutput = "G" OrElse dKakovReport = KakovReport.Skraten Then
            gFiltTab = New IzvPreglOpst.FilterTabela(AddressOf FiltSpecifKomint)
        End If

        ' The two DaNe options are sent as "D"/"N" strings; any value other than DaNe.Da gives
        ' "N".
        Dim sPrikDodSaldo As String = "N"
        If PrikDodSaldo = DaNe.Da Then sPrikDodSaldo = "D"
        Dim sPrikTekPromet As String = "N"
        If SoTekPromet = DaNe.Da Then sPrikTekPromet = "D"

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vid1, vid3, vid4, vid5, vid6, vid8, vid9 As CrystalDecisions.Shared.ParameterDiscreteValue
            Dim vi1, vi2, vi3 As CrystalDecisions.Shared.ParameterDiscreteValue
            vid1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi2 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi3 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid3 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid4 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid5 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid6 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid8 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid9 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid1.Value = sOrgEd
            pvCollection.Add(vid1)
            oRpt.DataDefinition.ParameterFields("OrgEd").ApplyCurrentValues(pvCollection)

            vid5.Value = SifraZaZa
            pvCollection.Add(vid5)
            oRpt.DataDefinition.ParameterFields("SifraZaZa").ApplyCurrentValues(pvCollection)

            vid6.Value = SifraZa
            pvCollection.Add(vid6)
            oRpt.DataDefinition.ParameterFields("SifraZa").ApplyCurrentValues(pvCollection)

            vi2.Value = Opis1
            pvCollection.Add(vi2)
            oRpt.DataDefinition.ParameterFields("Opis1").ApplyCurrentValues(pvCollection)
            vi3.Value = Opis2
            pvCollection.Add(vi3)
            oRpt.DataDefinition.ParameterFields("Opis2").ApplyCurrentValues(pvCollection)
            vi1.Value = PrikZaedno2Bazi
            pvCollection.Add(vi1)
            oRpt.DataDefinition.ParameterFields("Grupiran").ApplyCurrentValues(pvCollection)


            vid4.Value = sPodred
            pvCollection.Add(vid4)
            oRpt.DataDefinition.ParameterFields("Podredi").ApplyCurrentValues(pvCollection)

            ' In the Dinamicki kind the formula fields are taken by position: the first iBrTxt are
            ' column headings, the next iBrDB are column values and the five after those are sums.
            ' The report must store its formulas in that order, since Flain is indexed by number,
            ' not by name.
            If dKakovReport = KakovReport.Dinamicki Then
                Dim Flain As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinitions = oRpt.DataDefinition.FormulaFields
                Dim FlaTxt(iBrTxt) As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition
                Dim FlaDB(iBrDB) As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition, FlaSum(5) As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition
                Dim kolkupDb As Integer = 0
                Dim kolSum As Integer = 0

                ' The arrays are declared with upper bounds iBrTxt, iBrDB and 5, and each loop
                ' stops at UBound - 1, so exactly iBrTxt, iBrDB and 5 entries are filled and the
                ' last slot of each stays Nothing.
                For ib = 0 To UBound(FlaTxt) - 1
                    FlaTxt(ib) = Flain(ib)
                Next
                For ib = 0 To UBound(FlaDB) - 1
                    FlaDB(ib) = Flain(ib + iBrTxt)
                Next
                For ib = 0 To UBound(FlaSum) - 1
                    FlaSum(ib) = Flain(ib + iBrTxt + iBrDB)
                Next

                Dim KoloniString(iBrDB) As String, KoiKoloni() As String
                ' sCelString holds comma-separated fixed-width entries: characters 1 to 30 are the
                ' procedure column name and 31 to 60 the heading. Example: "Vk_Dolzi" padded to 30
                ' characters and then a heading yields the heading formula with that text in
                ' double quotes, the value formula {proc.Vk_Dolzi} and the sum
                ' Sum({proc.Vk_Dolzi}).
                KoiKoloni = Split(sCelString, ",")
                ' The loop indexes iBrDB entries of KoiKoloni, so sCelString needs at least that
                ' many comma-separated parts. A blank entry is skipped without moving kolkupDb, so
                ' the next non-blank column fills the same formula slot.
                For ib = 0 To UBound(FlaDB) - 1
                    If Not KoiKoloni(ib).Trim = "" Then
                        ' A heading is written only while kolkupDb is below iBrTxt; later columns
                        ' still get a value formula but no heading.
                        If kolkupDb < iBrTxt Then FlaTxt(kolkupDb).Text = """" & Mid(KoiKoloni(ib), 31, 30).Trim & """"
                        ' "Saldo" is not a procedure column: it becomes VkVk_Dolzi minus
                        ' VkVk_Pobar, with a matching difference of sums. Only Saldo and the four
                        ' Vk/VkVk amount columns get a sum formula, each taking the next FlaSum
                        ' slot.
                        If Mid(KoiKoloni(ib), 1, 30).Trim = "Saldo" Then
                            FlaDB(kolkupDb).Text = "{" & sImeProc & ".VkVk_Dolzi}-{" & sImeProc & ".VkVk_Pobar}"
                            FlaSum(kolSum).Text = "Sum({" & sImeProc & ".VkVk_Dolzi})-Sum({" & sImeProc & ".VkVk_Pobar})"
                            kolSum += 1
                        ElseIf Mid(KoiKoloni(ib), 1, 30).Trim = "VkVk_Dolzi" Or Mid(KoiKoloni(ib), 1, 30).Trim = "VkVk_Pobar" Or Mid(KoiKoloni(ib), 1, 30).Trim = "Vk_Pobar" Or Mid(KoiKoloni(ib), 1, 30).Trim = "Vk_Dolzi" Then
                            FlaDB(kolkupDb).Text = "{" & sImeProc & "." & Mid(KoiKoloni(ib), 1, 30).Trim & "}"
                            FlaSum(kolSum).Text = "Sum({" & sImeProc & "." & Mid(KoiKoloni(ib), 1, 30).Trim & "})"
                            kolSum += 1
                        Else
                            FlaDB(kolkupDb).Text = "{" & sImeProc & "." & Mid(KoiKoloni(ib), 1, 30).Trim & "}"
                        End If
                        kolkupDb += 1
                    End If
                Next
            ElseIf dKakovReport = KakovReport.Standarden OrElse dKakovReport = KakovReport.Skraten Then
                ' Standarden and Skraten get no dynamic formulas; they receive the first grouping
                ' and the two "D"/"N" display flags instead.
                vid3.Value = PrvGrpBy
                pvCollection.Add(vid3)
                oRpt.DataDefinition.ParameterFields("PrvoGrupiranje").ApplyCurrentValues(pvCollection)

                vid8.Value = sPrikDodSaldo
                pvCollection.Add(vid8)
                oRpt.DataDefinition.ParameterFields("PrikDodSaldo").ApplyCurrentValues(pvCollection)
                vid9.Value = sPrikTekPromet
                pvCollection.Add(vid9)
                oRpt.DataDefinition.ParameterFields("PrikTekPromet").ApplyCurrentValues(pvCollection)
            End If
            ' The Devizen kind skips all record or group selection set here.
            If dKakovReport <> KakovReport.Devizen Then
                Dim sFla0 As String = ""
                Dim SStiot As String = "{" & sImeProc & ".Vk_Dolzi}", SStipo As String = "{" & sImeProc & ".Vk_Pobar}", SSVdo As String = "{" & sImeProc & ".VkVk_Dolzi}", SSVpo As String = "{" & sImeProc & ".VkVk_Pobar}"
                ' This group selection keeps only groups whose summed VkVk_Dolzi differs from the
                ' summed VkVk_Pobar, that is, a non-zero balance; it names sp_Specif_Komint
                ' directly instead of using sImeProc.
                Dim SaldoG As String = "Sum ({sp_Specif_Komint.VkVk_Dolzi}, {@GroupBy})<>Sum ({sp_Specif_Komint.VkVk_Pobar}, {@GroupBy})"

                ' Without SaldoRazlO the four ranges are joined with "and" by FormSelectFla; blank
                ' ranges add nothing, and with all eight bounds blank the record selection is set
                ' to an empty string.
                If SaldoRazlO = DaNe.Ne Then
                    sFla0 = FormSelectFla(sFla0, TDolziOd, TDolziDo, SStiot)
                    sFla0 = FormSelectFla(sFla0, TPobarOd, TPobarDo, SStipo)
                    sFla0 = FormSelectFla(sFla0, VDolziOd, VDolziDo, SSVdo)
                    sFla0 = FormSelectFla(sFla0, VPobarOd, VPobarDo, SSVpo)
                    oRpt.DataDefinition.RecordSelectionFormula = sFla0
                Else
                    sFla0 = SaldoG
                    oRpt.DataDefinition.GroupSelectionFormula = SaldoG
                End If
            End If

            Dim Flas As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinitions
            Dim Flaa As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition
            Flas = oRpt.DataDefinition.FormulaFields
            Flaa = Flas("GroupBy")
            ' When the two databases are shown together ("X" or "D") the group key leaves out
            ' KojaBaza, so one partner from both databases forms one group; otherwise KojaBaza is
            ' appended and they stay apart. sPodred "S" puts Sifra_Kup first in the key, any other
            ' value puts ImeKup first.
            If PrikZaedno2Bazi = "X" OrElse PrikZaedno2Bazi = "D" Then
                If sPodred = "S" Then
                    Flaa.Text = "{" & sImeProc1 & ".Sifra_Kup}"
                Else
                    Flaa.Text = "{" & sImeProc1 & ".ImeKup} + {" & sImeProc1 & ".Sifra_Kup}"
                End If
            ElseIf sPodred = "S" Then
                Flaa.Text = "{" & sImeProc1 & ".Sifra_Kup} + {" & sImeProc1 & ".ImeKup} + {" & sImeProc1 & ".KojaBaza}"
            Else
                Flaa.Text = "{" & sImeProc1 & ".ImeKup} + {" & sImeProc1 & ".Sifra_Kup} + {" & sImeProc1 & ".KojaBaza}"
            End If
            ' Podred "A" sorts by ImeKup of the first table; any other value keeps the report's
            ' sort.
            If Podred = "A" Then 'A-po abeceden red 
                Dim Pole2 As CrystalDecisions.CrystalReports.Engine.FieldDefinition
                Pole2 = oRpt.Database.Tables(0).Fields("ImeKup")
                oRpt.DataDefinition.SortFields(0).Field = Pole2
            End If

            Dim opis_1 As String
            Dim opis_2 As String
            ' VratiIminja fills opis_1 or opis_2 through its ByRef argument; with no cities or
            ' regions chosen, the variable is never assigned before it becomes formula text.
            If KoiGradovi <> "" Then
                VratiIminja(KoiGradovi, "Gradovi: ", "Grad", opis_1)
            End If
            If KoiRegioni <> "" Then
                VratiIminja(KoiRegioni, "Regioni: ", "GRegion", opis_2)
            End If

            Flas = oRpt.DataDefinition.FormulaFields
            Flaa = Flas("Opis1")
            Flaa.Text = opis_1
            Flaa = Flas("Opis2")
            Flaa.Text = opis_2
        End If

    End Sub

    ''' <summary>
    ''' Looks up names for the codes in Sifri through sp_VratiIminja on cn and appends them to
    ''' Iminja as one single-quoted string; the return value equals the updated Iminja. Example:
    ''' TekstPred "Gradovi: " with names A and B gives "Gradovi: A, B", so 'Gradovi: A, B' is
    ''' appended. With no rows the last two characters of TekstPred are cut, so "Gradovi: " becomes
    ''' "Gradovi".
    ''' </summary>
    Private Function VratiIminja(ByVal Sifri As String, ByVal TekstPred As String, ByVal ImeTabela As String, ByRef Iminja As String) As String
        Dim vratenaNaziv As String
        Dim Reader As SqlClient.SqlDataReader
        Dim Prasac As New SqlClient.SqlCommand
        vratenaNaziv = ""
        With Prasac
            ' For the "anal" table (any case) the codes are wrapped in single quotes unless they
            ' already start with one; a one-character Sifri is left as is.
            If LCase(ImeTabela) = "anal" Then
                Dim duz As Integer = Sifri.Length
                If Not Sifri.Substring(0, 1) = "'" And duz > 1 Then
                    Sifri = "'" & Sifri & "'"
                End If
            End If
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_VratiIminja"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifri", Sifri))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeTabela", ImeTabela))
            Reader = .ExecuteReader
        End With
        With Reader
            vratenaNaziv = TekstPred
            Do While .Read
                vratenaNaziv = vratenaNaziv & ObjVoStr(.Item("Ime")) & ", "
            Loop
            ' Closing the reader frees cn for the next command.
            .Close()
        End With
        vratenaNaziv = Mid(vratenaNaziv, 1, Len(vratenaNaziv) - 2)
        Iminja = Iminja & "'" & vratenaNaziv & "'"

        Return Iminja
    End Function

    ''' <summary>
    ''' Appends one amount-range condition on ImePole to the selection formula Fla. A blank pair
    ''' returns Fla unchanged; otherwise " and " joins the new part to a non-empty Fla. Example: Fla
    ''' "", IznOd "100", IznDo "" on ImePole {x.Vk_Dolzi} gives "({x.Vk_Dolzi}&gt;= 100)"; a later
    ''' call with 1 and 5 on {x.Vk_Pobar} adds " and ({x.Vk_Pobar}&gt;=1 and {x.Vk_Pobar}&lt;=5)".
    ''' The amounts are inserted as text, so they must already be valid numbers for the formula.
    ''' </summary>
    Private Function FormSelectFla(ByVal Fla As String, ByVal IznOd As String, ByVal IznDo As String, ByVal ImePole As String) As String
        Dim sFla As String

        If IznOd = "" AndAlso IznDo = "" Then
            Return Fla
        End If

        If Not Fla = "" Then
            sFla = Fla & " and "
        End If
        If Not IznOd = "" OrElse Not IznDo = "" Then
            If IznOd = "" AndAlso Not IznDo = "" Then
                sFla = sFla & "(" & ImePole & "<= " & IznDo & ")"
            ElseIf Not IznOd = "" AndAlso IznDo = "" Then
                sFla = sFla & "(" & ImePole & ">= " & IznOd & ")"
            Else
                sFla = sFla & "(" & ImePole & ">=" & IznOd & " and " & ImePole & "<=" & IznDo & ")"
            End If
        End If
        Return (sFla)
    End Function

    ''' <summary>
    ''' Only changes the sort: Podred "A" sorts on ImeArt of the first table, and no parameters are
    ''' applied.
    ''' </summary>
    Public Sub Sporedba(ByVal Podred As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vid1, vid2, vid3 As CrystalDecisions.Shared.ParameterDiscreteValue
            vid1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid2 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid3 = New CrystalDecisions.Shared.ParameterDiscreteValue

            If Podred = "A" Then 'A-po abeceden red 
                Dim Pole2 As CrystalDecisions.CrystalReports.Engine.FieldDefinition
                Pole2 = oRpt.Database.Tables(0).Fields("ImeArt")
                oRpt.DataDefinition.SortFields(0).Field = Pole2
            End If
        End If
    End Sub


    ''' <summary>
    ''' Applies OrgEd and then PrikDDV from the shared collection without clearing it first.
    ''' </summary>
    Public Sub AnalFinDok(ByVal sOrgEd As String, ByVal DaliDev As String, ByVal sPrikDDV As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vi1, vi2 As CrystalDecisions.Shared.ParameterDiscreteValue
            vi1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi2 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi1.Value = sOrgEd
            pvCollection.Add(vi1)
            oRpt.DataDefinition.ParameterFields("OrgEd").ApplyCurrentValues(pvCollection)
            vi2.Value = sPrikDDV
            pvCollection.Add(vi2)
            oRpt.DataDefinition.ParameterFields("PrikDDV").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Sends SoStavki unchanged to the parameter of the same name.
    ''' </summary>
    Public Sub Gotovina(ByVal SoStavki As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vi As CrystalDecisions.Shared.ParameterDiscreteValue
            vi = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi.Value = SoStavki
            pvCollection.Add(vi)
            oRpt.DataDefinition.ParameterFields("SoStavki").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' The order choice goes unchanged to the Podr parameter.
    ''' </summary>
    Public Sub SpecifKonta(ByVal Podred As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vi As CrystalDecisions.Shared.ParameterDiscreteValue
            vi = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi.Value = Podred
            pvCollection.Add(vi)
            oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Applies VI and Stavki; the sort switches to Sifra_Kup only for the PoFakturi kind ordered
    ''' PoKomintent with VrPodat "Z", and every other combination keeps the report's sort.
    ''' </summary>
    Public Sub KngFktNaplata(ByVal VlIzl As String, ByVal KakovRep As KakovReport, ByVal Podred As Podreduvanje, ByVal sStavki As String, ByVal VrPodat As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vid9 As CrystalDecisions.Shared.ParameterDiscreteValue
            Dim Pole2 As CrystalDecisions.CrystalReports.Engine.FieldDefinition
            Dim vid3 As CrystalDecisions.Shared.ParameterDiscreteValue
            vid9 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid3 = New CrystalDecisions.Shared.ParameterDiscreteValue

            vid9.Value = VlIzl
            pvCollection.Add(vid9)
            oRpt.DataDefinition.ParameterFields("VI").ApplyCurrentValues(pvCollection)
            vid3.Value = sStavki
            pvCollection.Add(vid3)
            oRpt.DataDefinition.ParameterFields("Stavki").ApplyCurrentValues(pvCollection)
            If KakovRep = KakovReport.PoFakturi AndAlso Podred = Podreduvanje.PoKomintent AndAlso VrPodat = "Z" Then
                Pole2 = oRpt.Database.Tables(0).Fields("Sifra_Kup")
                oRpt.DataDefinition.SortFields(0).Field = Pole2
            End If

        End If
    End Sub

    ''' <summary>
    ''' Applies the text options, clears the collection, then applies SaldoOd and SaldoDo as
    ''' decimals. It rewrites GroupBy with the same rule as SpecifKomint: "X" or "D" in sGrupiran
    ''' leaves KojaBaza out of the key, and Podr "S" puts Sifra_Kup first.
    ''' </summary>
    Public Sub SpecOtvSta(ByVal SifraZa As String, ByVal SifraZaZa As String, ByVal PrikNegSaldo As String, ByVal sPoKomint As String, ByVal sGrupiran As String, _
    ByVal sImeProc1 As String, ByVal Podr As String, ByVal Stavki As String, ByVal PrvGroupBy As String, ByVal sSamoGrupi As String, ByVal SaldoOd As Decimal, ByVal SaldoDo As Decimal)


        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vid2, vid3, vid5, vid6 As CrystalDecisions.Shared.ParameterDiscreteValue
            Dim vid1, vid4, vid7 As CrystalDecisions.Shared.ParameterDiscreteValue
            Dim vid8, vid9, vid10 As CrystalDecisions.Shared.ParameterDiscreteValue
            vid1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid2 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid3 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid4 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid5 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid6 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid7 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid8 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid9 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid10 = New CrystalDecisions.Shared.ParameterDiscreteValue

            vid1.Value = SifraZa
            pvCollection.Add(vid1)
            oRpt.DataDefinition.ParameterFields("SifraZa").ApplyCurrentValues(pvCollection)
            vid2.Value = PrikNegSaldo
            pvCollection.Add(vid2)
            oRpt.DataDefinition.ParameterFields("PrikNegSaldo").ApplyCurrentValues(pvCollection)
            vid3.Value = sPoKomint
            pvCollection.Add(vid3)
            oRpt.DataDefinition.ParameterFields("PoKomint").ApplyCurrentValues(pvCollection)
            vid4.Value = sGrupiran
            pvCollection.Add(vid4)
            oRpt.DataDefinition.ParameterFields("Grupiran").ApplyCurrentValues(pvCollection)
            vid5.Value = Stavki
            pvCollection.Add(vid5)
            oRpt.DataDefinition.ParameterFields("PrikStavki").ApplyCurrentValues(pvCollection)
            vid6.Value = Podr
            pvCollection.Add(vid6)
            oRpt.DataDefinition.ParameterFields("Podredi").ApplyCurrentValues(pvCollection)
            vid7.Value = PrvGroupBy
            pvCollection.Add(vid7)
            oRpt.DataDefinition.ParameterFields("PrvoGrupiranje").ApplyCurrentValues(pvCollection)

            vid8.Value = sSamoGrupi
            pvCollection.Add(vid8)
            oRpt.DataDefinition.ParameterFields("SamoGrupi").ApplyCurrentValues(pvCollection)

            pvCollection.Clear()
            vid10.Value = SaldoOd
            pvCollection.Add(vid10)
            oRpt.DataDefinition.ParameterFields("SaldoOd").ApplyCurrentValues(pvCollection)
            vid9.Value = SaldoDo
            pvCollection.Add(vid9)
            oRpt.DataDefinition.ParameterFields("SaldoDo").ApplyCurrentValues(pvCollection)
            Dim Flas As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinitions
            Dim Flaa As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition
            Flas = oRpt.DataDefinition.FormulaFields
            Flaa = Flas("GroupBy")
            If sGrupiran = "X" Or sGrupiran = "D" Then
                If Podr = "S" Then
                    Flaa.Text = "{" & sImeProc1 & ".Sifra_Kup}"
                Else
                    Flaa.Text = "{" & sImeProc1 & ".ImeKup} + {" & sImeProc1 & ".Sifra_Kup}"
                End If
            ElseIf Podr = "S" Then
                Flaa.Text = "{" & sImeProc1 & ".Sifra_Kup} + {" & sImeProc1 & ".ImeKup} + {" & sImeProc1 & ".KojaBaza}"
            Else
                Flaa.Text = "{" & sImeProc1 & ".ImeKup} + {" & sImeProc1 & ".Sifra_Kup} + {" & sImeProc1 & ".KojaBaza}"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets how many top groups the sort field at position GrupaTopN keeps; if that field is not a
    ''' Top/Bottom N sort, nothing changes. GrupaTopN must be a valid sort-field index.
    ''' </summary>
    Public Sub SpecOtvSta2(ByVal TopN As Integer, ByVal GrupaTopN As Integer)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            If TypeOf oRpt.DataDefinition.SortFields(GrupaTopN) Is CrystalDecisions.CrystalReports.Engine.TopBottomNSortField Then
                Dim ogr As CrystalDecisions.CrystalReports.Engine.TopBottomNSortField
                ogr = oRpt.DataDefinition.SortFields(GrupaTopN)
                ogr.NumberOfTopOrBottomNGroups = TopN
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same idea as SpecOtvSta2 but always on the first sort field; groups outside the top TopN are
    ''' gathered under the name "Resto".
    ''' </summary>
    Public Sub SpecKom2(ByVal TopN As Integer, ByVal GrupaTopN As Integer)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            If TypeOf oRpt.DataDefinition.SortFields(0) Is CrystalDecisions.CrystalReports.Engine.TopBottomNSortField Then
                Dim ogr As CrystalDecisions.CrystalReports.Engine.TopBottomNSortField
                ogr = oRpt.DataDefinition.SortFields(0)
                ogr.EnableDiscardOtherGroups = False 'za da gi prikaze site, a ne samo TopN
                ogr.NotInTopBottomNName = "Resto"
                ogr.NumberOfTopOrBottomNGroups = TopN
            End If
        End If
    End Sub

    ''' <summary>
    ''' With PrikPrethPromet "D", the earlier balance is summed from the sp_Komint_PrethPromet_Dev
    ''' table of dsTek; otherwise 0 is sent. The text parameters go first, then the collection is
    ''' cleared so the decimal PrethDenPromet is applied alone.
    ''' </summary>
    Public Sub DevKart(ByVal PrikPrethPromet As String, ByVal PrikPoKonta As String, ByVal Stavki As String, _
    ByVal flaKomint As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vid1, vid2, vid3, vid4 As CrystalDecisions.Shared.ParameterDiscreteValue
            vid1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid2 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid3 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid4 = New CrystalDecisions.Shared.ParameterDiscreteValue

            Dim PrethDenPromet As Decimal = 0

            If PrikPrethPromet = "D" Then
                PrethDenPromet = VratiOdTabela("sp_Komint_PrethPromet_Dev")
            End If

            vid1.Value = PrikPrethPromet
            pvCollection.Add(vid1)
            oRpt.DataDefinition.ParameterFields("PrikPrethPromet").ApplyCurrentValues(pvCollection)
            vid3.Value = PrikPoKonta
            pvCollection.Add(vid3)
            oRpt.DataDefinition.ParameterFields("PrikPoKonta").ApplyCurrentValues(pvCollection)
            vid4.Value = Stavki
            pvCollection.Add(vid4)
            oRpt.DataDefinition.ParameterFields("Stavki").ApplyCurrentValues(pvCollection)

            pvCollection.Clear()
            vid2.Value = PrethDenPromet
            pvCollection.Add(vid2)
            oRpt.DataDefinition.ParameterFields("PrethDenPromet").ApplyCurrentValues(pvCollection)

            If flaKomint.Trim <> "" Then
                Dim Flas As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinitions
                Dim Flaa As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition
                Flas = oRpt.DataDefinition.FormulaFields
                Flaa = Flas("Komint")
                Flaa.Text = flaKomint
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sums Dolzi minus Pobaruva over all rows of the named table in dsTek, which must already
    ''' contain that table. Example: rows 500/0 and 0/120 give 380, and an empty table gives 0. The
    ''' sum is taken on a copy, so dsTek is not changed.
    ''' </summary>
    Private Function VratiOdTabela(ByVal ImeTabela As String) As Decimal
        Dim tab As New DataTable, DebPromet As Decimal = 0
        tab = dsTek.Tables(ImeTabela).Copy
        For Each dr As DataRow In tab.Rows
            DebPromet += (ObjVoDec(dr.Item("Dolzi")) - ObjVoDec(dr.Item("Pobaruva")))
        Next
        Return DebPromet
    End Function

    ''' <summary>
    ''' Registers FiltNenplPob as the table filter for every output, grid or not, then for Crystal
    ''' output applies seven text parameters in the order shown.
    ''' </summary>
    Public Sub NenplPob(ByVal VlIzl As String, ByVal Nad As String, ByVal sPrikZaedno As String, ByVal sDospNedosp As String, ByVal soPromLanTek As String, ByVal Podr As String, ByVal RokOdKomint As String)
        gFiltTab = New IzvPreglOpst.FilterTabela(AddressOf FiltNenplPob)

        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vid1, vid2, vid3, vid4, vid5, vid6, vid7 As CrystalDecisions.Shared.ParameterDiscreteValue
            vid1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid2 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid3 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid4 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid5 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid6 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid7 = New CrystalDecisions.Shared.ParameterDiscreteValue

            vid1.Value = VlIzl
            pvCollection.Add(vid1)
            oRpt.DataDefinition.ParameterFields("VI").ApplyCurrentValues(pvCollection)
            vid2.Value = Nad
            pvCollection.Add(vid2)
            oRpt.DataDefinition.ParameterFields("Nad").ApplyCurrentValues(pvCollection)
            vid3.Value = sPrikZaedno
            pvCollection.Add(vid3)
            oRpt.DataDefinition.ParameterFields("PrikZaedno").ApplyCurrentValues(pvCollection)
            vid4.Value = sDospNedosp
            pvCollection.Add(vid4)
            oRpt.DataDefinition.ParameterFields("DospNedosp").ApplyCurrentValues(pvCollection)
            vid5.Value = soPromLanTek
            pvCollection.Add(vid5)
            oRpt.DataDefinition.ParameterFields("PromLanTek").ApplyCurrentValues(pvCollection)
            vid6.Value = Podr
            pvCollection.Add(vid6)
            oRpt.DataDefinition.ParameterFields("Podr").ApplyCurrentValues(pvCollection)

            vid7.Value = RokOdKomint
            pvCollection.Add(vid7)
            oRpt.DataDefinition.ParameterFields("RokOdKomint").ApplyCurrentValues(pvCollection)
        End If
    End Sub


    ''' <summary>
    ''' Same run-based balance filter as FiltSpecifKomint (runs of consecutive equal Sifra_Kup,
    ''' gSaldoOd/gSaldoDo as inclusive bounds), but each row's value comes from Dolzi or Pobaruva
    ''' with a sign set by SifZa. With SifZa "1", a non-zero Dolzi counts as +Dolzi, otherwise
    ''' -Pobaruva; with any other SifZa, a non-zero Dolzi counts as -Dolzi, otherwise +Pobaruva.
    ''' Pobaruva is ignored on a row whose Dolzi is non-zero.
    ''' </summary>
    Public Sub FiltNenplPob(ByVal Tabela As DataTable)
        Dim uslovSaldoOd As Boolean = Convert.ToBoolean(IIf(Not gSaldoOd.Trim = "", True, False))
        Dim uslovSaldoDo As Boolean = Convert.ToBoolean(IIf(Not gSaldoDo.Trim = "", True, False))

        If Not uslovSaldoOd AndAlso Not uslovSaldoDo Then Exit Sub

        Dim SaldoOd, SaldoDo As Decimal
        Dim SifKup As String
        Dim iBrRed, i, iBrRedKonecen, iOd As Integer
        Dim DolziPrethSost As Decimal, PobaruvaPrethSost As Decimal, RedVraboteniSaldoCena As Decimal
        Dim Sost1 As Decimal

        Dim IzminatoNesto As Boolean
        SaldoOd = TxtVoDec(gSaldoOd)
        SaldoDo = TxtVoDec(gSaldoDo)
        iBrRed = Tabela.Rows.Count
        iBrRedKonecen = iBrRed - 1
        iOd = 0
        Do While iOd <= iBrRedKonecen
            IzminatoNesto = False
            iBrRed = iOd
            With Tabela.Rows(iOd)
                DolziPrethSost = ObjVoDec(.Item("Dolzi"))
                PobaruvaPrethSost = ObjVoDec(.Item("Pobaruva"))
                '120124
                If SifZa = "1" Then
                    ' Example with SifZa "1": rows 200/0 and 0/50 give 200 and -50, a total of
                    ' 150; with gSaldoDo "100" the total is above the upper bound and both rows
                    ' are deleted.
                    If DolziPrethSost <> 0 Then
                        RedVraboteniSaldoCena = DolziPrethSost
                    Else
                        RedVraboteniSaldoCena = -PobaruvaPrethSost
                    End If
                ElseIf DolziPrethSost <> 0 Then
                    RedVraboteniSaldoCena = -DolziPrethSost
                Else
                    RedVraboteniSaldoCena = PobaruvaPrethSost
                End If
                '120124
                Sost1 = RedVraboteniSaldoCena
                SifKup = .Item("Sifra_Kup").ToString
            End With
            iOd += 1
            ' Each further row of the same Sifra_Kup adds its value, computed by the same sign
            ' rule, to Sost1.
            Do While iOd <= iBrRedKonecen AndAlso SifKup = Tabela.Rows(iOd).Item("Sifra_Kup").ToString
                With Tabela.Rows(iOd)
                    '120124
                    DolziPrethSost = ObjVoDec(.Item("Dolzi"))
                    PobaruvaPrethSost = ObjVoDec(.Item("Pobaruva"))
                    If SifZa = "1" Then
                        If DolziPrethSost <> 0 Then
                            RedVraboteniSaldoCena = DolziPrethSost
                        Else
                            RedVraboteniSaldoCena = -PobaruvaPrethSost
                        End If
                    ElseIf DolziPrethSost <> 0 Then
                        RedVraboteniSaldoCena = -DolziPrethSost
                    Else
                        RedVraboteniSaldoCena = PobaruvaPrethSost
                    End If
                    Sost1 = Sost1 + RedVraboteniSaldoCena
                End With
                iOd += 1
            Loop
            If uslovSaldoOd AndAlso Sost1 < SaldoOd Then
                IzminatoNesto = True
            End If
            If uslovSaldoDo AndAlso Sost1 > SaldoDo Then
                IzminatoNesto = True
            End If
            If IzminatoNesto Then
                For i = iBrRed To iOd - 1
                    Tabela.Rows(i).Delete()
                Next
            End If
        Loop
        ' Commits the deletions marked inside the loop.
        Tabela.AcceptChanges()
    End Sub

    ''' <summary>
    ''' Applies the six decimal amounts first, then clears the collection and applies the six
    ''' integers s1 to s6 to parameters of the same names.
    ''' </summary>
    Public Sub AnalFinDokNaplata(ByVal Neto As Decimal, ByVal DDV As Decimal, ByVal DenNapl As Decimal, ByVal DenFakt As Decimal, ByVal VkNapl As Decimal, ByVal VkFakt As Decimal, ByVal s1 As Integer, ByVal s2 As Integer, ByVal s3 As Integer, ByVal s4 As Integer, ByVal s5 As Integer, ByVal s6 As Integer)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vi1, vi2, vi3, vi4, vi5, vi6 As CrystalDecisions.Shared.ParameterDiscreteValue
            Dim vid1, vid2, vid3, vid4, vid5, vid6 As CrystalDecisions.Shared.ParameterDiscreteValue
            vi1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi2 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi3 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi4 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi5 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi6 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid2 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid3 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid4 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid5 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid6 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi1.Value = Neto
            pvCollection.Add(vi1)
            oRpt.DataDefinition.ParameterFields("Neto").ApplyCurrentValues(pvCollection)
            vi2.Value = DDV
            pvCollection.Add(vi2)
            oRpt.DataDefinition.ParameterFields("DDV").ApplyCurrentValues(pvCollection)

            vi3.Value = DenNapl
            pvCollection.Add(vi3)
            oRpt.DataDefinition.ParameterFields("DenNapl").ApplyCurrentValues(pvCollection)
            vi4.Value = DenFakt
            pvCollection.Add(vi4)
            oRpt.DataDefinition.ParameterFields("DenFakt").ApplyCurrentValues(pvCollection)
            vi5.Value = VkNapl
            pvCollection.Add(vi5)
            oRpt.DataDefinition.ParameterFields("VkNapl").ApplyCurrentValues(pvCollection)
            vi6.Value = VkFakt
            pvCollection.Add(vi6)
            oRpt.DataDefinition.ParameterFields("VkFakt").ApplyCurrentValues(pvCollection)


            pvCollection.Clear()
            vid1.Value = s1
            pvCollection.Add(vid1)
            oRpt.DataDefinition.ParameterFields("s1").ApplyCurrentValues(pvCollection)

            vid2.Value = s2
            pvCollection.Add(vid2)
            oRpt.DataDefinition.ParameterFields("s2").ApplyCurrentValues(pvCollection)

            vid3.Value = s3
            pvCollection.Add(vid3)
            oRpt.DataDefinition.ParameterFields("s3").ApplyCurrentValues(pvCollection)

            vid4.Value = s4
            pvCollection.Add(vid4)
            oRpt.DataDefinition.ParameterFields("s4").ApplyCurrentValues(pvCollection)

            vid5.Value = s5
            pvCollection.Add(vid5)
            oRpt.DataDefinition.ParameterFields("s5").ApplyCurrentValues(pvCollection)

            vid6.Value = s6
            pvCollection.Add(vid6)
            oRpt.DataDefinition.ParameterFields("s6").ApplyCurrentValues(pvCollection)

        End If
    End Sub

    ''' <summary>
    ''' BrProt is applied only when the CijaFakt setting equals one specific value, so for any other
    ''' setting the report is not asked for a BrProt parameter. DDVBroj and Opis1 to Opis5 follow in
    ''' every case.
    ''' </summary>
    Public Sub PecKomp(ByVal OpisKom1 As String, ByVal OpisKom2 As String, ByVal OpisKom3 As String, _
                ByVal OpisKom4 As String, ByVal OpisKom5 As String, ByVal DDVBroj As String, ByVal BrProt As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vind, vi1, vi2, vi3, vi4, vi5 As CrystalDecisions.Shared.ParameterDiscreteValue
            vind = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi2 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi3 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi4 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi5 = New CrystalDecisions.Shared.ParameterDiscreteValue

            If TekParam.ZemiStr("CijaFakt") = "GARMERO" Then
                Dim vind2 As CrystalDecisions.Shared.ParameterDiscreteValue
                vind2 = New CrystalDecisions.Shared.ParameterDiscreteValue
                vind2.Value = BrProt
                pvCollection.Add(vind2)
                oRpt.DataDefinition.ParameterFields("BrProt").ApplyCurrentValues(pvCollection)

            End If
            vind.Value = DDVBroj
            pvCollection.Add(vind)
            oRpt.DataDefinition.ParameterFields("DDVBroj").ApplyCurrentValues(pvCollection)
            vi1.Value = OpisKom1
            pvCollection.Add(vi1)
            oRpt.DataDefinition.ParameterFields("Opis1").ApplyCurrentValues(pvCollection)
            vi2.Value = OpisKom2
            pvCollection.Add(vi2)
            oRpt.DataDefinition.ParameterFields("Opis2").ApplyCurrentValues(pvCollection)
            vi3.Value = OpisKom3
            pvCollection.Add(vi3)
            oRpt.DataDefinition.ParameterFields("Opis3").ApplyCurrentValues(pvCollection)
            vi4.Value = OpisKom4
            pvCollection.Add(vi4)
            oRpt.DataDefinition.ParameterFields("Opis4").ApplyCurrentValues(pvCollection)
            vi5.Value = OpisKom5
            pvCollection.Add(vi5)
            oRpt.DataDefinition.ParameterFields("Opis5").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' Sends Ime, Adresa and Mesto to ImeFirma, AdresaFirma and MestoFirma, followed by TekstGore,
    ''' TekstDolu and TipObr, all as text.
    ''' </summary>
    Public Sub PecKompTekstovi(ByVal Ime As String, ByVal Adresa As String, ByVal Mesto As String, _
                ByVal TekstGore As String, ByVal TekstDolu As String, ByVal TipObr As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vin, vin2, vin3, vit1, vit2, vxx As CrystalDecisions.Shared.ParameterDiscreteValue
            vin = New CrystalDecisions.Shared.ParameterDiscreteValue
            vin2 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vin3 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vit1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vit2 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vxx = New CrystalDecisions.Shared.ParameterDiscreteValue
            vin.Value = Ime
            pvCollection.Add(vin)
            oRpt.DataDefinition.ParameterFields("ImeFirma").ApplyCurrentValues(pvCollection)
            vin2.Value = Adresa
            pvCollection.Add(vin2)
            oRpt.DataDefinition.ParameterFields("AdresaFirma").ApplyCurrentValues(pvCollection)
            vin3.Value = Mesto
            pvCollection.Add(vin3)
            oRpt.DataDefinition.ParameterFields("MestoFirma").ApplyCurrentValues(pvCollection)
            vit1.Value = TekstGore
            pvCollection.Add(vit1)
            oRpt.DataDefinition.ParameterFields("TekstGore").ApplyCurrentValues(pvCollection)
            vit2.Value = TekstDolu
            pvCollection.Add(vit2)
            oRpt.DataDefinition.ParameterFields("TekstDolu").ApplyCurrentValues(pvCollection)
            vxx.Value = TipObr
            pvCollection.Add(vxx)
            oRpt.DataDefinition.ParameterFields("TipObr").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' For Crystal output the opening balance and the three identifiers are kept in PrProm,
    ''' sSifNal, sBrNal and sDatNal. The three parameters are skipped only for a draft print
    ''' (sOutput "P" with DraftDali True); every other Crystal output applies them.
    ''' </summary>
    Public Sub BlagIzv(ByVal PrethSost As Decimal, ByVal SifNal As String, ByVal BrNal As String, ByVal DatNal As String, ByVal PrikKomint As String, ByVal sPoOrgEd As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            PrProm = PrethSost
            sSifNal = SifNal : sBrNal = BrNal : sDatNal = DatNal

            If sOutput <> "P" OrElse Not DraftDali Then
                Dim vid1, vid2, vid3 As CrystalDecisions.Shared.ParameterDiscreteValue
                vid1 = New CrystalDecisions.Shared.ParameterDiscreteValue
                vid2 = New CrystalDecisions.Shared.ParameterDiscreteValue
                vid3 = New CrystalDecisions.Shared.ParameterDiscreteValue
                vid1.Value = PrethSost
                pvCollection.Add(vid1)
                oRpt.DataDefinition.ParameterFields("PrethSost").ApplyCurrentValues(pvCollection)
                vid2.Value = PrikKomint
                pvCollection.Add(vid2)
                oRpt.DataDefinition.ParameterFields("PrikKomint").ApplyCurrentValues(pvCollection)
                vid3.Value = sPoOrgEd
                pvCollection.Add(vid3)
                oRpt.DataDefinition.ParameterFields("PoOrgEd").ApplyCurrentValues(pvCollection)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Grupiran and Podred are applied first; the collection is then cleared so the decimal
    ''' PrethSost is applied on its own.
    ''' </summary>
    Public Sub AnalKas(ByVal Grup As String, ByVal PrethSost As Decimal, ByVal sPodr As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vid1, vid2, vid3 As CrystalDecisions.Shared.ParameterDiscreteValue
            vid1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid2 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid3 = New CrystalDecisions.Shared.ParameterDiscreteValue

            vid1.Value = Grup
            pvCollection.Add(vid1)
            oRpt.DataDefinition.ParameterFields("Grupiran").ApplyCurrentValues(pvCollection)
            vid2.Value = sPodr
            pvCollection.Add(vid2)
            oRpt.DataDefinition.ParameterFields("Podred").ApplyCurrentValues(pvCollection)

            pvCollection.Clear()
            vid3.Value = PrethSost
            pvCollection.Add(vid3)
            oRpt.DataDefinition.ParameterFields("PrethSost").ApplyCurrentValues(pvCollection)

        End If
    End Sub

    ''' <summary>
    ''' Applies PrikAdresa, Podred and PrikMatBr in that order from the shared collection.
    ''' </summary>
    Public Sub SpecKor(ByVal Podr As String, ByVal PrikMatBr As String, ByVal PrikAdresa As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vid1, vid2, vid3 As CrystalDecisions.Shared.ParameterDiscreteValue
            vid1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid2 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid3 = New CrystalDecisions.Shared.ParameterDiscreteValue

            vid3.Value = PrikAdresa
            pvCollection.Add(vid3)
            oRpt.DataDefinition.ParameterFields("PrikAdresa").ApplyCurrentValues(pvCollection)
            vid1.Value = Podr
            pvCollection.Add(vid1)
            oRpt.DataDefinition.ParameterFields("Podred").ApplyCurrentValues(pvCollection)
            vid2.Value = PrikMatBr
            pvCollection.Add(vid2)
            oRpt.DataDefinition.ParameterFields("PrikMatBr").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' Podred is applied, the collection is cleared, then the integer KojDen and the text
    ''' PoFiscProm share the fresh collection.
    ''' </summary>
    Public Sub PregFiscProm(ByVal Podr As String, ByVal KojDen As Integer, ByVal PoFiscProm As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vid1, vid2, vid3 As CrystalDecisions.Shared.ParameterDiscreteValue
            vid1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid2 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid3 = New CrystalDecisions.Shared.ParameterDiscreteValue

            vid1.Value = Podr
            pvCollection.Add(vid1)
            oRpt.DataDefinition.ParameterFields("Podred").ApplyCurrentValues(pvCollection)
            pvCollection.Clear()
            vid2.Value = KojDen
            pvCollection.Add(vid2)
            oRpt.DataDefinition.ParameterFields("KojDen").ApplyCurrentValues(pvCollection)
            vid3.Value = PoFiscProm
            pvCollection.Add(vid3)
            oRpt.DataDefinition.ParameterFields("PoFiscProm").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Clears the collection first, then applies the three decimals and the KredKlub text.
    ''' </summary>
    Public Sub KartKor(ByVal PrethDolzi As Decimal, ByVal PrethPobar As Decimal, ByVal Limit As Decimal, ByVal KredKlub As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vid1, vid2, vid3, vid4 As CrystalDecisions.Shared.ParameterDiscreteValue
            vid1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid2 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid3 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid4 = New CrystalDecisions.Shared.ParameterDiscreteValue
            pvCollection.Clear()
            vid1.Value = PrethDolzi
            pvCollection.Add(vid1)
            oRpt.DataDefinition.ParameterFields("PrethDolzi").ApplyCurrentValues(pvCollection)
            vid2.Value = PrethPobar
            pvCollection.Add(vid2)
            oRpt.DataDefinition.ParameterFields("PrethPobaruva").ApplyCurrentValues(pvCollection)
            vid3.Value = Limit
            pvCollection.Add(vid3)
            oRpt.DataDefinition.ParameterFields("Limit").ApplyCurrentValues(pvCollection)
            vid4.Value = KredKlub
            pvCollection.Add(vid4)
            oRpt.DataDefinition.ParameterFields("KredKlub").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' Four text options are applied (GrpBy to the "GroupBy" parameter), then the collection is
    ''' cleared before the three decimals Izn1 to Izn3.
    ''' </summary>
    Public Sub DnProm(ByVal PrikStavki As String, ByVal GrpBy As String, ByVal Zbiren As String, _
                ByVal Analiza As String, ByVal Izn1 As Decimal, ByVal Izn2 As Decimal, ByVal Izn3 As Decimal)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vi1, vi2, vi3, vi4 As CrystalDecisions.Shared.ParameterDiscreteValue
            vi1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi2 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi3 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi4 = New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim vid1, vid2, vid3 As CrystalDecisions.Shared.ParameterDiscreteValue
            vid1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid2 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid3 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi1.Value = PrikStavki
            pvCollection.Add(vi1)
            oRpt.DataDefinition.ParameterFields("PrikStavki").ApplyCurrentValues(pvCollection)
            vi2.Value = GrpBy
            pvCollection.Add(vi2)
            oRpt.DataDefinition.ParameterFields("GroupBy").ApplyCurrentValues(pvCollection)
            vi4.Value = Zbiren
            pvCollection.Add(vi4)
            oRpt.DataDefinition.ParameterFields("Zbiren").ApplyCurrentValues(pvCollection)
            vi3.Value = Analiza
            pvCollection.Add(vi3)
            oRpt.DataDefinition.ParameterFields("Analiza").ApplyCurrentValues(pvCollection)
            pvCollection.Clear()
            vid1.Value = Izn1
            pvCollection.Add(vid1)
            oRpt.DataDefinition.ParameterFields("Izn1").ApplyCurrentValues(pvCollection)

            vid2.Value = Izn2
            pvCollection.Add(vid2)
            oRpt.DataDefinition.ParameterFields("Izn2").ApplyCurrentValues(pvCollection)
            vid3.Value = Izn3
            pvCollection.Add(vid3)
            oRpt.DataDefinition.ParameterFields("Izn3").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Sends sPoKomint to the PoKomint parameter.
    ''' </summary>
    Public Sub OcekReal(ByVal sPoKomint As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vid2 As CrystalDecisions.Shared.ParameterDiscreteValue
            vid2 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid2.Value = sPoKomint
            pvCollection.Add(vid2)
            oRpt.DataDefinition.ParameterFields("PoKomint").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Sends the price choice to the KojaCena parameter.
    ''' </summary>
    Public Sub PreglDok(ByVal sKojaCena As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vid As CrystalDecisions.Shared.ParameterDiscreteValue
            vid = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid.Value = sKojaCena
            pvCollection.Add(vid)
            oRpt.DataDefinition.ParameterFields("KojaCena").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' sPoMeseci goes to the "PoMesec" parameter, followed by DatNsl and PrethGod.
    ''' </summary>
    Public Sub PerFiTabela(ByVal sPoMeseci As String, ByVal DatNsl As String, ByVal PrethGod As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vid1, vid2, vid3 As CrystalDecisions.Shared.ParameterDiscreteValue
            vid1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid2 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vid3 = New CrystalDecisions.Shared.ParameterDiscreteValue

            vid1.Value = sPoMeseci
            pvCollection.Add(vid1)
            oRpt.DataDefinition.ParameterFields("PoMesec").ApplyCurrentValues(pvCollection)
            vid2.Value = DatNsl
            pvCollection.Add(vid2)
            oRpt.DataDefinition.ParameterFields("DatNsl").ApplyCurrentValues(pvCollection)

            vid3.Value = PrethGod
            pvCollection.Add(vid3)
            oRpt.DataDefinition.ParameterFields("PrethGod").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' Stores SifNal and BrNal, and for Crystal output may build the amount-in-words formula and
    ''' three parameters. That work runs when sKasaPrimi is "N" or empty, or when it is "D" or "C"
    ''' with sOutput "E". For "D"/"C" with P or XLS, or any other value, only the two fields are
    ''' set. The rows come from a copy of dsTek's ImeTabela table.
    ''' </summary>
    Public Sub KasaPrimi(ByVal SifNal As String, ByVal BrNal As String, ByVal ImeTabela As String, _
                            ByVal sKasaPrimi As String, ByVal PrimiIsplati As String, ByVal PrikKto As String, ByVal KasaStrana As Integer)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            sSifNal = SifNal
            sBrNal = BrNal
            Dim ImeVal As String = ""
            If sKasaPrimi = "N" OrElse sKasaPrimi = "" OrElse _
                    (sKasaPrimi = "D" AndAlso sOutput = "E") OrElse _
                    (sKasaPrimi = "C" AndAlso sOutput = "E") Then
                Dim dT As New DataTable
                Dim reczbir, reczbir1 As String, Bedzi, BedzieDev As Decimal
                Dim IznosSoBukvi As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinitions
                Dim IznosSoBukvi2 As CrystalDecisions.CrystalReports.Engine.FormulaFieldDefinition
                Dim dr As DataRow
                reczbir1 = ""
                reczbir = "" : Bedzi = 0
                dT = dsTek.Tables(ImeTabela).Copy
                Dim pomstr As String = ""
                IznosSoBukvi = oRpt.DataDefinition.FormulaFields
                IznosSoBukvi2 = IznosSoBukvi("IznosSoBukvi")

                ' Each row adds one amount in words, preceded by a comma. An empty ImeVal counts
                ' as "DEN", which uses Pobaruva when non-zero and otherwise Dolzi. Any other
                ' currency uses Dev_Pobar or Dev_Dolzi and replaces "denari" in the words with
                ' ImeVal. Example: two DEN rows give ",words1,words2", which is wrapped in single
                ' quotes as the formula text.
                For Each dr In dT.Rows
                    ImeVal = ObjVoStr(dr.Item("ImeVal"))
                    If ImeVal = "" Then ImeVal = "DEN"
                    If ImeVal = "DEN" Then
                        If ObjVoDec(dr.Item("Pobaruva")) <> 0 Then Bedzi = ObjVoDec(dr.Item("Pobaruva")) Else Bedzi = ObjVoDec(dr.Item("Dolzi"))
                        reczbir1 = reczbir1 & "," & UnvFunkcii.IznosSoBukvi(Bedzi)
                    Else
                        If ObjVoDec(dr.Item("Dev_Pobar")) <> 0 Then BedzieDev = ObjVoDec(dr.Item("Dev_Pobar")) Else BedzieDev = ObjVoDec(dr.Item("Dev_Dolzi"))
                        reczbir = UnvFunkcii.IznosSoBukvi(BedzieDev)
                        reczbir = Replace(reczbir, "denari", ImeVal)
                        reczbir1 = reczbir1 & "," & reczbir
                    End If
                Next
                IznosSoBukvi2.Text = "'" & reczbir1 & "'"

                Dim vid1, vid2, vid3, vid4 As CrystalDecisions.Shared.ParameterDiscreteValue
                vid1 = New CrystalDecisions.Shared.ParameterDiscreteValue
                vid2 = New CrystalDecisions.Shared.ParameterDiscreteValue
                vid3 = New CrystalDecisions.Shared.ParameterDiscreteValue
                vid4 = New CrystalDecisions.Shared.ParameterDiscreteValue

                vid3.Value = PrimiIsplati
                pvCollection.Add(vid3)
                oRpt.DataDefinition.ParameterFields("PrimiIsplati").ApplyCurrentValues(pvCollection)
                vid2.Value = PrikKto
                pvCollection.Add(vid2)
                oRpt.DataDefinition.ParameterFields("PrikKto").ApplyCurrentValues(pvCollection)
                ' KasaNaStrana is an integer, so the two strings are cleared from the collection
                ' before it is applied.
                pvCollection.Clear()
                vid4.Value = KasaStrana
                pvCollection.Add(vid4)
                oRpt.DataDefinition.ParameterFields("KasaNaStrana").ApplyCurrentValues(pvCollection)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opis1 and Opis2 are applied as given; sPodr goes to the "GroupBy" parameter.
    ''' </summary>
    Public Sub AZKompenz(ByVal Opis1 As String, ByVal Opis2 As String, ByVal sPodr As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vi1, vi2, vi3 As CrystalDecisions.Shared.ParameterDiscreteValue
            vi1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi2 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi3 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi1.Value = Opis1
            pvCollection.Add(vi1)
            oRpt.DataDefinition.ParameterFields("Opis1").ApplyCurrentValues(pvCollection)
            vi2.Value = Opis2
            pvCollection.Add(vi2)
            oRpt.DataDefinition.ParameterFields("Opis2").ApplyCurrentValues(pvCollection)

            vi3.Value = sPodr
            pvCollection.Add(vi3)
            oRpt.DataDefinition.ParameterFields("GroupBy").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Sends the integer Proc to the parameter of the same name without clearing the collection
    ''' first.
    ''' </summary>
    Public Sub IzvZaNaplata(ByVal Proc As Integer)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vi1 As CrystalDecisions.Shared.ParameterDiscreteValue
            vi1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi1.Value = Proc
            pvCollection.Add(vi1)
            oRpt.DataDefinition.ParameterFields("Proc").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' sPoMes goes to the "PoMeseci" parameter.
    ''' </summary>
    Public Sub SpMatFin(ByVal sPoMes As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim id As CrystalDecisions.Shared.ParameterDiscreteValue
            id = New CrystalDecisions.Shared.ParameterDiscreteValue
            id.Value = sPoMes
            pvCollection.Add(id)
            oRpt.DataDefinition.ParameterFields("PoMeseci").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' Clears the collection first, then applies EDB, Tar0, Tar1, Tar2 and sPecKorica (to
    ''' "PecKorica") as text.
    ''' </summary>
    Public Sub DFI(ByVal EDB As String, ByVal Tar0 As String, ByVal Tar1 As String, ByVal Tar2 As String, ByVal sPecKorica As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vi0, vi1, vi2, vi3, vi4 As CrystalDecisions.Shared.ParameterDiscreteValue
            vi0 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi2 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi3 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi4 = New CrystalDecisions.Shared.ParameterDiscreteValue
            pvCollection.Clear()
            vi0.Value = EDB
            pvCollection.Add(vi0)
            oRpt.DataDefinition.ParameterFields("EDB").ApplyCurrentValues(pvCollection)

            vi1.Value = Tar0
            pvCollection.Add(vi1)
            oRpt.DataDefinition.ParameterFields("Tar0").ApplyCurrentValues(pvCollection)

            vi2.Value = Tar1
            pvCollection.Add(vi2)
            oRpt.DataDefinition.ParameterFields("Tar1").ApplyCurrentValues(pvCollection)

            vi3.Value = Tar2
            pvCollection.Add(vi3)
            oRpt.DataDefinition.ParameterFields("Tar2").ApplyCurrentValues(pvCollection)

            vi4.Value = sPecKorica
            pvCollection.Add(vi4)
            oRpt.DataDefinition.ParameterFields("PecKorica").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' Skraten goes to the "DaliSkraten" parameter.
    ''' </summary>
    Public Sub PromBlag(ByVal Skraten As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vi1 As CrystalDecisions.Shared.ParameterDiscreteValue
            vi1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi1.Value = Skraten
            pvCollection.Add(vi1)
            oRpt.DataDefinition.ParameterFields("DaliSkraten").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Applies TekProm, PrethProm and VkSaldo, in that order, to parameters of the same names.
    ''' </summary>
    Public Sub SpecKomDir(ByVal TekProm As String, ByVal PrethProm As String, ByVal VkSaldo As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vi1, vi2, vi3 As CrystalDecisions.Shared.ParameterDiscreteValue
            vi1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi2 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi3 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi1.Value = TekProm
            pvCollection.Add(vi1)
            oRpt.DataDefinition.ParameterFields("TekProm").ApplyCurrentValues(pvCollection)
            vi2.Value = PrethProm
            pvCollection.Add(vi2)
            oRpt.DataDefinition.ParameterFields("PrethProm").ApplyCurrentValues(pvCollection)
            vi3.Value = VkSaldo
            pvCollection.Add(vi3)
            oRpt.DataDefinition.ParameterFields("VkSaldo").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Sends ImePodArt to the parameter of the same name.
    ''' </summary>
    Public Sub SpecKomPrinc(ByVal ImePodArt As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vi1 As CrystalDecisions.Shared.ParameterDiscreteValue
            vi1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi1.Value = ImePodArt
            pvCollection.Add(vi1)
            oRpt.DataDefinition.ParameterFields("ImePodArt").ApplyCurrentValues(pvCollection)
        End If
    End Sub


    ''' <summary>
    ''' For Crystal output the four texts go to Opis3 to Opis6. For grid output each non-blank text
    ''' is split on CR LF into lines and added with DodajOpisVoGrid, Opis3 and Opis4 with "K", Opis5
    ''' and Opis6 with "A". Any other output does nothing.
    ''' </summary>
    Public Sub Opis3456(ByVal Opis3 As String, ByVal Opis4 As String, ByVal Opis5 As String, ByVal Opis6 As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vi1, vi2, vi3, vi4 As CrystalDecisions.Shared.ParameterDiscreteValue
            vi1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi2 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi3 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi4 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi1.Value = Opis3
            pvCollection.Add(vi1)
            oRpt.DataDefinition.ParameterFields("Opis3").ApplyCurrentValues(pvCollection)
            vi2.Value = Opis4
            pvCollection.Add(vi2)
            oRpt.DataDefinition.ParameterFields("Opis4").ApplyCurrentValues(pvCollection)
            vi3.Value = Opis5
            pvCollection.Add(vi3)
            oRpt.DataDefinition.ParameterFields("Opis5").ApplyCurrentValues(pvCollection)
            vi4.Value = Opis6
            pvCollection.Add(vi4)
            oRpt.DataDefinition.ParameterFields("Opis6").ApplyCurrentValues(pvCollection)

        ElseIf sOutput = "G" Then
            If Not Opis3.Trim = "" Then
                DodajOpisVoGrid(Split(Opis3.Trim, vbCrLf), "K", DaNe.Ne)
            End If
            If Not Opis4.Trim = "" Then
                DodajOpisVoGrid(Split(Opis4.Trim, vbCrLf), "K", DaNe.Ne)
            End If


            If Not Opis5.Trim = "" Then
                DodajOpisVoGrid(Split(Opis5.Trim, vbCrLf), "A", DaNe.Ne)
            End If
            If Not Opis6.Trim = "" Then
                DodajOpisVoGrid(Split(Opis6.Trim, vbCrLf), "A", DaNe.Ne)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Clears the collection, then applies the integers Den1 and Den2 in that order.
    ''' </summary>
    Public Sub IzvDolg(ByVal Den1 As Integer, ByVal Den2 As Integer)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vi1, vi2 As CrystalDecisions.Shared.ParameterDiscreteValue
            vi1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi2 = New CrystalDecisions.Shared.ParameterDiscreteValue
            pvCollection.Clear()
            vi1.Value = Den1
            pvCollection.Add(vi1)
            oRpt.DataDefinition.ParameterFields("Den1").ApplyCurrentValues(pvCollection)
            vi2.Value = Den2
            pvCollection.Add(vi2)
            oRpt.DataDefinition.ParameterFields("Den2").ApplyCurrentValues(pvCollection)

        End If
    End Sub

    ''' <summary>
    ''' Clears the collection so the integer reaches the "PrikDolg" parameter alone.
    ''' </summary>
    Public Sub PrikZaostDolg(ByVal PrikZaostDolg As Integer)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vi1 As CrystalDecisions.Shared.ParameterDiscreteValue
            vi1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            pvCollection.Clear()
            vi1.Value = PrikZaostDolg
            pvCollection.Add(vi1)
            oRpt.DataDefinition.ParameterFields("PrikDolg").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' Clears the collection, then applies DatOd and DatDo as text.
    ''' </summary>
    Public Sub SpecKom2Dat(ByVal DatOd As String, ByVal DatDo As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vi1, vi2 As CrystalDecisions.Shared.ParameterDiscreteValue
            vi1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi2 = New CrystalDecisions.Shared.ParameterDiscreteValue
            pvCollection.Clear()
            vi1.Value = DatOd
            pvCollection.Add(vi1)
            oRpt.DataDefinition.ParameterFields("DatOd").ApplyCurrentValues(pvCollection)

            vi2.Value = DatDo
            pvCollection.Add(vi2)
            oRpt.DataDefinition.ParameterFields("DatDo").ApplyCurrentValues(pvCollection)

        End If
    End Sub
    ''' <summary>
    ''' Clears the collection so GrpBy reaches its parameter alone.
    ''' </summary>
    Public Sub GrpBy(ByVal GrpBy As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vi1 As CrystalDecisions.Shared.ParameterDiscreteValue
            vi1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            pvCollection.Clear()
            vi1.Value = GrpBy
            pvCollection.Add(vi1)
            oRpt.DataDefinition.ParameterFields("GrpBy").ApplyCurrentValues(pvCollection)

        End If
    End Sub

    ''' <summary>
    ''' Clears the collection so the decimal Kurs reaches its parameter alone.
    ''' </summary>
    Public Sub Kurs(ByVal Kurs As Decimal)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vi1 As CrystalDecisions.Shared.ParameterDiscreteValue
            vi1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            pvCollection.Clear()
            vi1.Value = Kurs
            pvCollection.Add(vi1)
            oRpt.DataDefinition.ParameterFields("Kurs").ApplyCurrentValues(pvCollection)

        End If
    End Sub

    ''' <summary>
    ''' Clears the collection so Stavki reaches its parameter alone.
    ''' </summary>
    Public Sub PrikStavki(ByVal Stavki As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vi1 As CrystalDecisions.Shared.ParameterDiscreteValue
            vi1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            pvCollection.Clear()
            vi1.Value = Stavki
            pvCollection.Add(vi1)
            oRpt.DataDefinition.ParameterFields("Stavki").ApplyCurrentValues(pvCollection)

        End If
    End Sub
    ''' <summary>
    ''' Clears the collection so PrikDDV reaches its parameter alone.
    ''' </summary>
    Public Sub PrikDDV(ByVal PrikDDV As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vi1 As CrystalDecisions.Shared.ParameterDiscreteValue
            vi1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            pvCollection.Clear()
            vi1.Value = PrikDDV
            pvCollection.Add(vi1)
            oRpt.DataDefinition.ParameterFields("PrikDDV").ApplyCurrentValues(pvCollection)

        End If
    End Sub
    ''' <summary>
    ''' Clears the collection so Prik reaches the "Prikazi" parameter alone.
    ''' </summary>
    Public Sub Prikazi(ByVal Prik As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vi1 As CrystalDecisions.Shared.ParameterDiscreteValue
            vi1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            pvCollection.Clear()
            vi1.Value = Prik
            pvCollection.Add(vi1)
            oRpt.DataDefinition.ParameterFields("Prikazi").ApplyCurrentValues(pvCollection)
        End If
    End Sub

    ''' <summary>
    ''' On confirmation, only sp_specpob and sp_speciosvirman results (any case) create transfer
    ''' records through VnesiVirmani; every other procedure gets a message that there is nothing to
    ''' do.
    ''' </summary>
    Protected Overrides Sub CistoSprovediPotvrda()
        Select Case sImeStProc.ToLower.Trim
            Case "sp_specpob", "sp_speciosvirman"
                VnesiVirmani()
            Case Else
                MsgBox("Nema sto da se raboti pri potvrda")
        End Select
    End Sub

    ''' <summary>
    ''' Builds one transfer record for each eligible result row and saves them with
    ''' sp_ZacuvajVirmani. The NorrelorZaVirman dialog supplies the date, Sifra, default Nacin and
    ''' payer code; closing it without a choice ends the method. The payer and each recipient are
    ''' loaded through BazaKomint.Podigni. Their account comes from the first KBankiSite entry when
    ''' Kom_Banki_Sifr is "D", otherwise from Ziro/Banka with bank code "1". Records are gathered in
    ''' a growing array, written one by one, and the number saved is reported.
    ''' </summary>
    Private Sub VnesiVirmani()
        Dim JaZapisaVirman As Boolean
        Dim iIndex As Integer
        Dim i, ind0, j, BrVirmani, BrMaksVirmani As Integer
        Dim kojabaza As BazaKomint
        Dim LimitMoj As Decimal
        Dim VirmaniSitePole() As IzvPreglFin.Virmani
        Dim Ziri As String = ""
        Dim ZiroSifra As String = TekParam.ZemiStr("Kom_Banki_Sifr")
        Dim DB As String = TekParam.ZemiStr("EDB")
        Dim cmdVirman As New SqlClient.SqlCommand

        Dim DatVirm As Date = Today
        Dim ImeNal, ImePrim, sProc As String
        Dim txtSifra, txtNacin, txtNal As String, sKomint As String
        Dim ZiroNalZiro, ZiroNalBanka, sifBanNal As String
        Dim ZiroPrimZiro, ZiroPrimBanka, sifBanPrim As String
        Dim iznosVirman As Decimal

        Dim frmNal As New NorrelorZaVirman("a-qwe")
        frmNal.ShowDialog()
        If Not frmNal.Izbra Then Exit Sub
        DatVirm = frmNal.txtDatVir.Value
        txtSifra = frmNal.txtSifra.Text
        txtNacin = frmNal.txtNacin.Text
        txtNal = frmNal.txtNalogodavac.Text
        kojabaza = New BazaKomint
        sProc = sImeStProc.ToLower.Trim
        With kojabaza
            If .Podigni(txtNal, PodigniOpcii.Zemi_Nalogoprimac, Nothing) Then
                If ZiroSifra = "D" Then
                    If Not .KBankiSite Is Nothing AndAlso UBound(.KBankiSite) >= 0 Then
                        ZiroNalZiro = .KBankiSite(0).Smetka
                        ZiroNalBanka = .KBankiSite(0).ImeBanka
                        sifBanNal = .KBankiSite(0).Sifra_Ban
                    Else
                        ZiroNalZiro = ""
                        ZiroNalBanka = ""
                        sifBanNal = ""
                    End If
                Else
                    ZiroNalZiro = .Ziro
                    ZiroNalBanka = .Banka
                    sifBanNal = "1"
                End If
                ImeNal = .ImeKup
            End If
        End With
        ' LimitMoj is the amount threshold used to choose Nacin below; the array starts with slots
        ' 0 to 100, and BrMaksVirmani -1 means no record yet.
        LimitMoj = 1000000
        BrVirmani = 100
        BrMaksVirmani = -1
        ReDim VirmaniSitePole(BrVirmani) 'ova e toa maksimalniot broj na redovi vo nalogot
        ' The loop stops one row before the end, so the last row of gTabelata never yields a
        ' record; rows with a blank Sifra_Kup are skipped.
        For ind0 = 0 To gTabelata.Rows.Count - 2
            sKomint = gTabelata.Rows(ind0)("Sifra_Kup").ToString.Trim
            If Not sKomint = "" Then
                iznosVirman = 0
                ' A value in iznplak that cannot be converted leaves the amount at 0, and the row
                ' is then skipped like any non-positive amount.
                Try
                    iznosVirman = ObjVoDec(gTabelata.Rows(ind0)("iznplak"))
                Catch
                End Try
                JaZapisaVirman = True
                If iznosVirman <= 0 Then JaZapisaVirman = False
                ' For sp_speciosvirman, a row with a non-zero CDolzi is skipped as well.
                If sProc = "sp_speciosvirman" Then
                    If ObjVoDec(gTabelata.Rows(ind0)("CDolzi")) <> 0 Then JaZapisaVirman = False
                End If
                If JaZapisaVirman Then
                    With kojabaza
                        ' A recipient that Podigni cannot load is dropped by the Continue For
                        ' below.
                        If .Podigni(sKomint, PodigniOpcii.Zemi_Nalogoprimac, Nothing) Then
                            If ZiroSifra = "D" Then
                                If Not .KBankiSite Is Nothing AndAlso UBound(.KBankiSite) >= 0 Then
                                    ZiroPrimZiro = .KBankiSite(0).Smetka
                                    ZiroPrimBanka = .KBankiSite(0).ImeBanka
                                    sifBanPrim = .KBankiSite(0).Sifra_Ban
                                Else
                                    ZiroPrimZiro = ""
                                    ZiroPrimBanka = ""
                                    sifBanPrim = ""
                                End If
                            Else
                                ZiroPrimZiro = .Ziro
                                ZiroPrimBanka = .Banka
                                sifBanPrim = "1"
                            End If
                            ImePrim = .ImeKup
                        Else
                            JaZapisaVirman = False
                        End If
                    End With
                    If Not JaZapisaVirman Then Continue For

                    ' Nacin is chosen in this order. Both accounts starting with "200" give "3".
                    ' Both starting with "210" give "0" up to LimitMoj and keep the dialog value
                    ' above it. Otherwise an amount above LimitMoj gives "1", and anything else
                    ' keeps the dialog value. Example: 1,500,000 from a "210" account to a "300"
                    ' account gives "1".
                    Dim sNacin As String = txtNacin
                    'vo ovoj del NacinPlak moze da go poizmeni na kakov sto saka nacin
                    If Not ZiroNalZiro = "" AndAlso ZiroNalZiro.Length >= 4 AndAlso ZiroNalZiro.StartsWith("200") AndAlso _
                        Not ZiroPrimZiro = "" AndAlso ZiroPrimZiro.Length >= 4 AndAlso ZiroPrimZiro.StartsWith("200") Then
                        'od primer: meg. SKB-NLB, estb-tut, nlb-komercijalna i sl.
                        sNacin = "3"
                    ElseIf Not ZiroNalZiro = "" AndAlso ZiroNalZiro.Length >= 4 AndAlso ZiroNalZiro.StartsWith("210") AndAlso _
                        Not ZiroPrimZiro = "" AndAlso ZiroPrimZiro.Length >= 4 AndAlso ZiroPrimZiro.StartsWith("210") Then

                        'od ista banka na svoi smetki - 
                        'ispod 1mil = naloga, nad 1 mil = kliring. Ova mozebi nema da ga ima klientov
                        If iznosVirman <= LimitMoj Then
                            sNacin = "0"
                        End If
                    ElseIf iznosVirman > LimitMoj Then
                        sNacin = "1"
                    Else
                        sNacin = txtNacin
                    End If
                    ' iIndex is the next free slot; once it passes the current upper bound the
                    ' array grows by 50 slots and keeps the filled records. Example: the 102nd
                    ' record has index 101, above 100, so the bound becomes 150.
                    iIndex = BrMaksVirmani + 1
                    BrMaksVirmani = iIndex

                    If BrMaksVirmani > BrVirmani Then
                        BrVirmani = BrVirmani + 50
                        ReDim Preserve VirmaniSitePole(BrVirmani)
                    End If
                    ' Fixed values per record: Sifra_Virman "PP30", Cel "upl.po fakturi",
                    ' Prioritet 50, print and document dates today, Pov_Nal and Pov_Prim the
                    ' current year as text, Dat_Upl and Dat_Val the dialog date. The document keys
                    ' stay 0 except for sp_speciosvirman, which copies Sifra_OE, Sifra_Dok and
                    ' Broj_Dok from the row.
                    With VirmaniSitePole(iIndex)
                        .Sifra_Virman = "PP30"
                        .Sifra_Nal = txtNal
                        .Sifra_Ban_Nal = sifBanNal
                        .Sifra_Prim = sKomint
                        .Sifra_Ban_Prim = sifBanPrim
                        .Pov_Nal = Date.Today.Year.ToString
                        .Pov_Prim = Date.Today.Year.ToString
                        .Banka_Nal = ZiroNalBanka
                        .Banka_Prim = ZiroPrimBanka
                        .Ska_Nal = ZiroNalZiro
                        .Ska_Prim = ZiroPrimZiro
                        .Iznos = iznosVirman
                        .Cel = "upl.po fakturi"
                        .Sifra = txtSifra
                        .Nacin = sNacin
                        .Dat_Pec = Today
                        .Dat_Dok = Today
                        .Dat_Upl = DatVirm
                        .Dat_Val = DatVirm
                        .Broj_Db_Lk = DB
                        .Budzet = ""
                        .Uplatna = ""
                        .Prihodna = ""
                        .Sifra_oe = 0
                        .Sifra_Dok = 0
                        .Broj_Dok = 0
                        If sProc = "sp_speciosvirman" Then
                            .Sifra_oe = ObjVoInt(gTabelata.Rows(ind0)("Sifra_OE"))
                            .Sifra_Dok = ObjVoInt(gTabelata.Rows(ind0)("Sifra_Dok"))
                            .Broj_Dok = ObjVoInt(gTabelata.Rows(ind0)("Broj_Dok"))
                        End If
                        .Prioritet = 50
                    End With
                End If
            End If
        Next

        ' Trimming to BrMaksVirmani keeps exactly the filled records; with none, the bound -1
        ' gives an empty array, so nothing is saved and no count message appears.
        ReDim Preserve VirmaniSitePole(BrMaksVirmani)
        j = 0
        Try
            With cmdVirman
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ZacuvajVirmani"
            End With

            ' One stored-procedure call per record, with the parameter list rebuilt each time; a
            ' zero Sifra_oe, Sifra_Dok or Broj_Dok is sent as DBNull.
            For i = 0 To UBound(VirmaniSitePole)
                With cmdVirman
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Virman", VirmaniSitePole(i).Sifra_Virman))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", VirmaniSitePole(i).Sifra_Nal))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Ban_Nal", VirmaniSitePole(i).Sifra_Ban_Nal))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", VirmaniSitePole(i).Sifra_Prim))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Ban_Prim", VirmaniSitePole(i).Sifra_Ban_Prim))
                    .Parameters.Add(New SqlClient.SqlParameter("@Pov_Nal", VirmaniSitePole(i).Pov_Nal))
                    .Parameters.Add(New SqlClient.SqlParameter("@Pov_Prim", VirmaniSitePole(i).Pov_Prim))
                    .Parameters.Add(New SqlClient.SqlParameter("@Banka_Nal", VirmaniSitePole(i).Banka_Nal))
                    .Parameters.Add(New SqlClient.SqlParameter("@Banka_Prim", VirmaniSitePole(i).Banka_Prim))
                    .Parameters.Add(New SqlClient.SqlParameter("@Ska_Nal", VirmaniSitePole(i).Ska_Nal))
                    .Parameters.Add(New SqlClient.SqlParameter("@Ska_Prim", VirmaniSitePole(i).Ska_Prim))
                    .Parameters.Add(New SqlClient.SqlParameter("@Iznos", VirmaniSitePole(i).Iznos))
                    .Parameters.Add(New SqlClient.SqlParameter("@Cel", VirmaniSitePole(i).Cel))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra", VirmaniSitePole(i).Sifra))
                    .Parameters.Add(New SqlClient.SqlParameter("@Nacin", VirmaniSitePole(i).Nacin))
                    .Parameters.Add(New SqlClient.SqlParameter("@Dat_Pec", VirmaniSitePole(i).Dat_Pec))
                    .Parameters.Add(New SqlClient.SqlParameter("@Dat_Dok", VirmaniSitePole(i).Dat_Dok))
                    .Parameters.Add(New SqlClient.SqlParameter("@Dat_Upl", VirmaniSitePole(i).Dat_Upl))
                    .Parameters.Add(New SqlClient.SqlParameter("@Dat_Val", VirmaniSitePole(i).Dat_Val))
                    .Parameters.Add(New SqlClient.SqlParameter("@Broj_Db_Lk", VirmaniSitePole(i).Broj_Db_Lk))
                    .Parameters.Add(New SqlClient.SqlParameter("@Budzet", VirmaniSitePole(i).Budzet))
                    .Parameters.Add(New SqlClient.SqlParameter("@Uplatna", VirmaniSitePole(i).Uplatna))
                    .Parameters.Add(New SqlClient.SqlParameter("@Prihodna", VirmaniSitePole(i).Prihodna))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oe", IIf(VirmaniSitePole(i).Sifra_oe = 0, DBNull.Value, VirmaniSitePole(i).Sifra_oe)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", IIf(VirmaniSitePole(i).Sifra_Dok = 0, DBNull.Value, VirmaniSitePole(i).Sifra_Dok)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", IIf(VirmaniSitePole(i).Broj_Dok = 0, DBNull.Value, VirmaniSitePole(i).Broj_Dok)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Prioritet", VirmaniSitePole(i).Prioritet))
                    .ExecuteNonQuery()
                    j += 1
                End With
            Next
        Catch e1 As Exception
            ' On the first failure the error and the number already saved are shown, and the
            ' remaining records are not tried; this method opens no transaction, so the saved
            ' records stay.
            MsgBox(e1.Message)
            If j > 0 Then
                MsgBox("Vneseni se " & j.ToString & " virmani")
            End If
            Exit Sub
        End Try
        If j > 0 Then
            MsgBox("Vneseni se " & j.ToString & " virmani")
        End If

    End Sub

    ''' <summary>
    ''' Sends sPrikBarKod to the "PrikBarKod" parameter.
    ''' </summary>
    Sub PrProdMesta(ByVal sPrikBarKod As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim vi1 As CrystalDecisions.Shared.ParameterDiscreteValue
            vi1 = New CrystalDecisions.Shared.ParameterDiscreteValue
            vi1.Value = sPrikBarKod
            pvCollection.Add(vi1)
            oRpt.DataDefinition.ParameterFields("PrikBarKod").ApplyCurrentValues(pvCollection)
        End If
    End Sub
    ''' <summary>
    ''' For sp_specpobmtrx only, turns the four Dolzi_ bucket values of each row into running totals
    ''' from the Nad 90 side, and relabels or hides grid columns to match. For other procedures the
    ''' table and the grid are left untouched.
    ''' </summary>
    Protected Overrides Sub DodatnaObrabVoDataSetCTAB(ByVal wTabela As DataTable, ByVal sImeStProc As String, _
                          ByRef NasRasporedKoloni As DataGridTableStyle, ByRef KoloniZaLW() As KoloniOdGridot)
        Dim aKsSpc As DataGridMojColumnStyle
        If sImeStProc.ToLower = "sp_specpobmtrx" Then
            Dim ib, iBrRed, sobrKol, NasKol As Integer
            Dim iznos0060 As Decimal
            Dim iznos0075 As Decimal
            Dim iznos0090 As Decimal
            Dim iznosn90 As Decimal

            Dim iznosgolem As Decimal
            Dim iznossrednel As Decimal
            Dim iznosmaal As Decimal
            Dim SetBTekNas As Boolean

            iBrRed = wTabela.Rows.Count
            sobrKol = wTabela.Columns.Count

            For ib = 0 To iBrRed - 1
                Dim dr As DataRow = wTabela.Rows(ib)
                iznos0060 = ObjVoDec(dr.Item("Dolzi_Do 0060"))
                iznos0075 = ObjVoDec(dr.Item("Dolzi_Do 0075"))
                iznos0090 = ObjVoDec(dr.Item("Dolzi_Do 0090"))
                iznosn90 = ObjVoDec(dr.Item("Dolzi_Nad 90"))
                ' Example: 10, 20, 30, 40 in Do 0060, Do 0075, Do 0090 and Nad 90 become 10, 90,
                ' 70, 40; Do 0060 keeps its value, but its column is hidden below.
                iznosgolem = iznos0075 + iznos0090 + iznosn90
                iznossrednel = iznos0090 + iznosn90
                iznosmaal = iznosn90
                dr.Item("Dolzi_Do 0075") = iznosgolem
                dr.Item("Dolzi_Do 0090") = iznossrednel
                dr.Item("Dolzi_Nad 90") = iznosmaal
            Next
            ' Marks the rewritten rows unchanged, so the new totals stand as the table's current
            ' data.
            wTabela.AcceptChanges()
            ' Headers are matched by their lowercased, trimmed start. Each summed bucket is
            ' relabelled one step up ("do 0075" shows "Nad 60 dena", and so on), while "do 0060"
            ' and "_pretpl" get an empty header and width 0. Only changed columns are passed to
            ' StaviNaslovKolonaId_LW, with NasKol 0 for hidden ones and -1 otherwise.
            For Each aKsSpc In NasRasporedKoloni.GridColumnStyles

                SetBTekNas = True
                NasKol = -1
                If aKsSpc.HeaderText.ToLower.Trim.StartsWith("do 0060") Then
                    aKsSpc.HeaderText = ""
                    aKsSpc.Width = 0
                    NasKol = 0
                ElseIf aKsSpc.HeaderText.ToLower.Trim.StartsWith("do 0075") Then
                    aKsSpc.HeaderText = "Nad 60 dena"
                ElseIf aKsSpc.HeaderText.ToLower.Trim.StartsWith("do 0090") Then
                    aKsSpc.HeaderText = "Nad 75 dena"
                ElseIf aKsSpc.HeaderText.ToLower.Trim.StartsWith("nad 90") Then
                    aKsSpc.HeaderText = "Nad 90 dena"
                ElseIf aKsSpc.HeaderText.ToLower.Trim.StartsWith("_pretpl") Then
                    aKsSpc.HeaderText = ""
                    aKsSpc.Width = 0
                    NasKol = 0
                Else
                    SetBTekNas = False
                End If
                If SetBTekNas Then
                    DataGridIfc.StaviNaslovKolonaId_LW(aKsSpc.ImeId, aKsSpc.HeaderText, NasKol, KoloniZaLW)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' One transfer record; its fields map one to one to the parameters of sp_ZacuvajVirmani in
    ''' VnesiVirmani, where a 0 in Sifra_oe, Sifra_Dok or Broj_Dok is saved as DBNull.
    ''' </summary>
    Public Structure Virmani
        Public Sifra_Virman, Sifra_Nal, Sifra_Ban_Nal, Sifra_Prim, Sifra_Ban_Prim As String
        Public Pov_Nal, Pov_Prim, Banka_Nal, Banka_Prim, Ska_Nal, Ska_Prim As String
        Public Iznos As Decimal, Cel As String, Sifra, Nacin As String
        Public Dat_Pec, Dat_Dok, Dat_Upl, Dat_Val As Date
        Public Broj_Db_Lk, Budzet, Uplatna, Prihodna As String
        Public Sifra_oe, Sifra_Dok, Broj_Dok, Prioritet As Integer
    End Structure
End Class
