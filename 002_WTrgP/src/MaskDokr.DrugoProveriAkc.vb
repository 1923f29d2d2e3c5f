' Checks and finishes a document before it is accepted, using the on-screen fields, MatStavki (the
' item rows) and MojDokr (the document object). The work runs in a fixed order: blocking checks
' first, then price and discount adjustments and copying the rows into MojDokr, then totals,
' amount confirmation and credit limits, and finally saving serial numbers. Any failed check or
' declined question returns False. By then MojDokr may already hold changes from earlier steps,
' such as Sifra_Div, SpecFormaPec or the copied rows.
Partial Public Class MaskDokr : Inherits MaskOpst
    ''' <summary>
    ''' Returns True only when every step below passes; the first failing step returns False at
    ''' once.
    ''' </summary>
    Protected Overrides Function DrugoProveriAkc() As Boolean
        ' Records whether the document was new when confirmation began, and does so before any
        ' check can return.
        If MojDokr.SostObj = SostDataObj.DefiniranNov Then bBeseNovDokr = True Else bBeseNovDokr = False
        If ZabrVnesDokPoPopis = "D" Then
            ' Rejects a date earlier than the last closed inventory; when a recipient code is
            ' entered, the recipient's own last inventory date is checked too.
            If txtDatum_dok.Value < MojDokr.bDat_Zatv_PoslPopis Then
                Msg.Por("DatDokPomalDatPoslPop")
                Return False
            End If
            If txtSifra_prim.Text.Trim <> "" Then
                If txtDatum_dok.Value < MojDokr.bDat_Zatv_PoslPopisPrim Then
                    Msg.Por("DatDokPomalDatPoslPop")
                    Return False
                End If
            End If
        End If
        ' Parallel documents need a recipient; otherwise, when the analytic-account flag is not
        ' "N", the partner code is required and the message names it as customer for Sifra_Za "1"
        ' and as supplier otherwise.
        If MojDokr.ImaParalDok = True Then
            If MojDokr.Sifra_prim.Trim = "" Then
                Msg.Por("nevnorgprim")
                Return False
            End If
        ElseIf MojDokr.DaliAnalKto <> "N" Then
            If MojDokr.Sifra_Kup = "" Then
                Msg.Por("nevnesen", IIf(MojDokr.Sifra_Za = "1", resTek.GetStrRob("mp-Sifra_kup"), resTek.GetStrRob("mp-Sifra_dob")).ToString)
                Return False
            End If
        End If
        ' A missing Spremil blocks only when AutoRelax is off.
        If TekParam.SifAvtoDel = "D" Then
            If MojDokr.Spremil.Trim = "" Then
                If TekParam.AutoRelax = False Then
                    Msg.Por("nevnspremil")
                    Return False
                End If
            End If
        End If
        If MojDokr.Sifra_Za = "1" Then
            If TekParam.KojaFirma.Trim = "MKINV" Then
                ' Overwrites Ispratnica on every confirmation, so anything the user typed is
                ' replaced by the text for type "6" or cleared.
                If KomintTipKup = "6" Then MojDokr.Ispratnica = "/6/ my market" Else MojDokr.Ispratnica = ""
            End If
        End If
        If ProvMonitorUslovi() = False Then Return False
        ' TxtVoInt must give a positive number, so a blank or non-numeric Sifra_Pat counts as
        ' missing.
        If TekParam.DaliAvic = "D" Then
            If TekParam.AvicLab <> "D" Then
                If TxtVoInt(MojDokr.Sifra_Pat) <= 0 Then
                    Msg.Por("nevnkom")
                    Return False
                End If
            End If
        End If
        ' "D", or the listed mask/org-unit/type combination, always requires Sifra_Pat. "I"
        ' requires it only for outgoing Sifra_Za "1" documents that are analytic or have
        ' DivOdPatZaAzur "M". "S" requires it for every outgoing Sifra_Za "1" document.
        If (bForsKomerc = "D") OrElse _
            (TekParam.PosebniMaski = PosebniMaskiMozni.Telnevex AndAlso MojDokr.Sifra_oe = "5" AndAlso MojDokr.Sifra_Za = "1") Then
            If TxtVoInt(MojDokr.Sifra_Pat) <= 0 Then
                Msg.Por("nevnkom")
                Return False
            End If
        Else
            If bForsKomerc = "I" Then
                If (TxtVoInt(MojDokr.Sifra_Pat) <= 0 AndAlso _
                    MojDokr.Sifra_Za = "1" AndAlso MojDokr.VlIzl = "I") Then
                    If MojDokr.DaliAnalKto <> "N" OrElse DivOdPatZaAzur = "M" Then
                        Msg.Por("nevnkom")
                        Return False
                    End If
                End If
            End If
            If bForsKomerc = "S" Then
                If TxtVoInt(MojDokr.Sifra_Pat) <= 0 AndAlso _
                    MojDokr.Sifra_Za = "1" AndAlso MojDokr.VlIzl = "I" Then
                    Msg.Por("nevnkom")
                    Return False
                End If
            End If
        End If
        If MojDokr.DozvKta <> "" Then
            Dim arrDozvKta(15) As String
            ' Split with no arguments breaks on whitespace, and its result replaces the 16-slot
            ' array, so the declared size has no effect; Kto must equal one of the allowed entries
            ' after trimming.
            arrDozvKta = MojDokr.DozvKta.Trim.Split()
            Dim fImaKto As Boolean = False
            Dim iSKt As Integer
            For iSKt = 0 To UBound(arrDozvKta)
                If MojDokr.Kto.Trim = arrDozvKta(iSKt).Trim Then
                    fImaKto = True
                    Exit For
                End If
            Next
            If fImaKto = False Then
                Msg.Kazi("neokkonto-cisto")
                Return False
            End If
        End If
        ' Blocks outgoing documents with positive Znak when VoMinusVlegol reports negative stock;
        ' no message is shown here.
        If MojDokr.RealOe <> "" AndAlso MojDokr.PreduprNeg = "Z" AndAlso _
                MojDokr.VlIzl = "I" AndAlso bForsZabrNegPrevz = "D" AndAlso MojDokr.Znak > 0 AndAlso _
                MatStavki.VoMinusVlegol(0.55) Then
            Return False
        End If
        If DaliDivizii = "D" Then
            Dim divStav As String = ""
            Dim brStavkiImatIstaDiv As Integer = 0
            ' IstaDivizija fails when the items span several divisions; divStav receives the
            ' common division and is stored even if the org-unit comparison below then rejects the
            ' document.
            If MatStavki.IstaDivizija(divStav, brStavkiImatIstaDiv) = False Then Return False
            MojDokr.Sifra_Div = divStav
            If brStavkiImatIstaDiv > 0 AndAlso MojDokr.Sifra_Div_OE <> "" AndAlso divStav <> MojDokr.Sifra_Div_OE Then
                Msg.Por("org-div", MojDokr.Sifra_Div_OE)
                Return False
            End If
        End If
        ' Org-unit codes 800–899 are allowed only up to the cut-off in datZabrPresOvde, and all
        ' other codes only after it. For example, code 850 on a document dated after the cut-off
        ' is refused. Codes listed in OrgEdWild skip this check; the split does not trim, so list
        ' entries must have no spaces.
        If TekParam.PosebniMaski = PosebniMaskiMozni.MiA Then
            Dim iSifOE As Integer = Konv.ObjVoInt(MojDokr.Sifra_oe)
            Dim iSifPrim As Integer = Konv.ObjVoInt(MojDokr.Sifra_prim)
            Dim fDozvOrgEd As Boolean = True
            Dim datZabrPresOvde As Date = DatVre.NapraviDatumVreme("30/06/2007", "00:00:00")
            Dim arrOrgEdBezKontrCodeTest As String()
            arrOrgEdBezKontrCodeTest = OrgEdWild.Split(",")
            If Array.IndexOf(arrOrgEdBezKontrCodeTest, iSifOE.ToString) < 0 Then
                If iSifOE < 800 OrElse iSifOE >= 900 Then
                    If MojDokr.Datum_dok > datZabrPresOvde Then fDozvOrgEd = False
                End If
                If iSifOE >= 800 AndAlso iSifOE < 900 AndAlso MojDokr.Datum_dok <= datZabrPresOvde Then fDozvOrgEd = False
            End If

            ' For Sifra_Za "3" the recipient code goes through the same cut-off rule, and either
            ' check alone can refuse the document.
            If iSifPrim > 0 AndAlso MojDokr.Sifra_Za = "3" Then
                If Array.IndexOf(arrOrgEdBezKontrCodeTest, iSifPrim.ToString) < 0 Then
                    If iSifPrim < 800 OrElse iSifPrim >= 900 Then
                        If MojDokr.Datum_dok > datZabrPresOvde Then fDozvOrgEd = False
                    End If
                    If iSifPrim >= 800 AndAlso iSifPrim < 900 AndAlso MojDokr.Datum_dok <= datZabrPresOvde Then fDozvOrgEd = False
                End If
            End If
            If Not fDozvOrgEd Then
                Msg.Kazi("nedozv-org-dat")
                Return False
            End If
        End If
        If BrRabNalVoDokr = "D" Then
        End If
        If MojDokr.AmbDali = "D" AndAlso MatStavki.ImaArtSoAmbal Then
            If NorrelorSrediAmb() = False Then Return False
        End If
        If TekParam.Zemjod = "D" AndAlso bTipDRaspr <> "" Then
            Dim arrTipD As String()
            arrTipD = bTipDRaspr.Split(",")
            If Array.IndexOf(arrTipD, MojDokr.Sifra_dok) >= 0 Then
                If NorrelorSrediDokRaspr() = False Then Return False
            End If
        End If
        ' Document types listed in bTipDMas cannot be confirmed without txtSifMas.
        If bTipDMas <> "" Then
            Dim arrTipD As String()
            arrTipD = bTipDMas.Split(",")
            If Array.IndexOf(arrTipD, MojDokr.Sifra_dok) >= 0 Then
                If txtSifMas.Text = "" Then
                    Msg.Por("moramas")
                    Return False
                End If
            End If
        End If
        ' A document taken over from another type must carry the source document's ID.
        If MojDokr.PrevzOdSifDok <> "" Then
            If MojDokr.DokrIDDrFirma = "" Then
                Msg.Por("moradaseprevoddok")
                Return False
            End If
        End If
        If MoraDaImaPlanCena = "D" AndAlso MojDokr.VleciPlanskaC = "D" Then
            If MatStavki.ProvPlanC = False Then Return False
        End If
        ' An incoming Sifra_Za "2" document from a partner of type "3" with VAT-paid ticked asks
        ' for confirmation, defaulting to No.
        If MojDokr.VlIzl = "V" AndAlso MojDokr.Sifra_Za = "2" AndAlso KomintPrivLice = "3" Then
            If chkPlatenDDV.Checked Then
                If Msg.Norrelor("komint-neddv", DaNe.Ne) = False Then
                    Return False
                End If
            End If
        End If
        Dim strSoDanok, strMagSoDanok, strPlatenDDV As String
        If chkSoDanok.CheckState = CheckState.Checked Then strSoDanok = "D" Else strSoDanok = "N"
        If chkMagSoDanok.CheckState = CheckState.Checked Then strMagSoDanok = "D" Else strMagSoDanok = "N"
        ' The VAT-paid flag is inverted: ticked gives "", unticked gives "C". This value goes to
        ' both ZacuvajStavkiVoObj and NajdiSmestiZbirovi.
        If chkPlatenDDV.CheckState = CheckState.Checked Then strPlatenDDV = "" Else strPlatenDDV = "C"
        If TekParam.AkciiProdTab Then
            If MojDokr.VlIzl = "I" AndAlso MojDokr.Sifra_Za = "1" Then
                ' Sets are expanded before discounts and conditional prices are applied, and all
                ' of this happens before ZacuvajStavkiVoObj copies the rows into MojDokr.
                If MatStavki.RazvijSetoviAkoTreba(MojDokr) = False Then Return False
            End If
        End If
        MatStavki.PrimeniUsnUslRabatAkoTreba(MojDokr)
        MatStavki.PrimeniKolicRabatAkoTreba(MojDokr)
        If MatStavki.PrimeniKolicUslCeniAkoTreba(MojDokr) = False Then Return False
        ' SpecFormaPec is assigned several times and the last matching rule wins; with AutoAuto it
        ' always ends as "V".
        MojDokr.SpecFormaPec = ProvSpecFormaPec(MojDokr)
        If DajTezAmb = "D" AndAlso CenaPlastAmb > 0 AndAlso ImaKlauzulaTipD(MojDokr.Sifra_dok) Then
            MojDokr.SpecFormaPec = CenaPlastAmb.ToString
        End If
        If TekParam.ProdAvto = "D" AndAlso MojDokr.Sifra_Za = "1" Then
            If MatStavki.ProvPodgVozila(SifPodgVozila) Then
                MojDokr.SpecFormaPec = "V"
            End If
        End If
        If TekParam.AutoAuto Then MojDokr.SpecFormaPec = "V"
        MatStavki.ZacuvajStavkiVoObj(MojDokr, strPlatenDDV)
        MatStavki.ZacuvajAmbVoObj(MojDokr)
        MatStavki.ZacuvajDokRasprVoObj(MojDokr)
        ' Vehicles are linked to the customer only after the rows are in MojDokr.Stavki.
        If TekParam.AutoAuto AndAlso MojDokr.Sifra_dok = "1" Then SrvAvto.VrziVozilaSoKup(MojDokr.Stavki, MojDokr.Sifra_Kup)
        If bPocOeTend <> "" Then
            If ProvTend() = False Then Return False
        End If
        ' "K" from LikvidMag is replaced by "M" when the document type appears in acTipDokLikv.
        If LikvidMag = "D" Then
            MojDokr.Likvid = "K"
        End If
        If TipDokZaLikvid <> "" Then
            If Array.IndexOf(acTipDokLikv, MojDokr.Sifra_dok) >= 0 Then
                MojDokr.Likvid = "M"
            End If
        End If
        Dim strUsluzna As String
        strUsluzna = "N"
        ' Marked as a service document only for Sifra_Za "1" when every item is a service;
        ' otherwise "N" is written, clearing any earlier value.
        If MojDokr.Sifra_Za = "1" AndAlso MatStavki.SiteUsluzni Then
            strUsluzna = "D"
        End If
        MojDokr.Usluzna = strUsluzna
        ' Only new documents can get "D"; for documents loaded from the database it is always
        ' cleared.
        If bTipMaska = MaskDokr.TipoviMaskaDokr.IzlFriFix AndAlso MojDokr.SostObj = SostDataObj.DefiniranNov Then
            MojDokr.ParcZatvNar = "D"
        ElseIf NarZatvSekogas = "D" AndAlso MojDokr.SostObj = SostDataObj.DefiniranNov Then
            MojDokr.ParcZatvNar = "D"
        Else
            MojDokr.ParcZatvNar = ""
        End If
        ' Negative-stock and zero-price checks on outgoing items apply to every direction except
        ' "V"; incoming zero prices are checked separately below.
        If MojDokr.VlIzl <> "V" Then
            If MojDokr.PreduprNeg = "Z" AndAlso MojDokr.Znak > 0 AndAlso MojDokr.SostObj = SostDataObj.DefiniranNov Then
                If ProvNegZal() = False Then Return False
            End If
        End If
        If MojDokr.VlIzl <> "V" Then
            If MozeC0Izlez = "Z" OrElse MozeC0Izlez = "N" Then
                If ProvC0Izl() = False Then Return False
            End If
        End If
        If MojDokr.VlIzl = "V" Then
            If MozeC0Vlez = "Z" OrElse MozeC0Vlez = "N" Then
                If ProvC0Vl() = False Then Return False
            End If
        End If
        If ProveriPoLotovi(OrgEdMoraLotovi, acOrgEdMoraLotovi, MojDokr, acTipDGenMagStavr) = False Then Return False
        Dim tblSeriskiBroevi As BazaKatSerKlas.KatSerKlasStru() = New BazaKatSerKlas.KatSerKlasStru() {}
        ' tblSeriskiBroevi is filled by this check and saved further down only if all the steps in
        ' between pass, so a later failure leaves the serial numbers unsaved.
        If SrvKatSerKlas.ProveriPoSeriskiBroevi(MojDokr, tblSeriskiBroevi, MojDokr.Sifra_oe) = False Then Return False

        MojDokr.DaliCenaSoa = "D"
        ' "X" keeps current prices without asking. For Sifra_Za "2" or "3", the question is asked
        ' for documents loaded from the database or when Norrelor_Tek_Ceni is "D". The default is No
        ' when Norrelor_Tek_Ceni is "D" or "I".
        If MojDokr.Norrelor_Tek_Ceni = "X" Then
            MojDokr.DaliCenaSoa = "N"
        ElseIf MojDokr.SostObj = SostDataObj.DefiniranOdBaza OrElse _
            MojDokr.Norrelor_Tek_Ceni = "D" OrElse (MojDokr.SostObj = SostDataObj.DefiniranOdBaza AndAlso MojDokr.Norrelor_Tek_Ceni = "I") Then
            If MojDokr.Sifra_Za = "2" OrElse MojDokr.Sifra_Za = "3" Then
                Dim strDaNe As DaNe = DaNe.Da
                If MojDokr.Norrelor_Tek_Ceni = "D" OrElse MojDokr.Norrelor_Tek_Ceni = "I" Then strDaNe = DaNe.Ne
                If Msg.Norrelor("prifati-ceni-izm", EkranOpst.PrefixDaKod & "da-stanat-tek", strDaNe, False, "KopceDA", "") = False Then
                    MojDokr.DaliCenaSoa = "N"
                End If
            End If
        End If
        Dim strStavOde As String
        If CeniPoPodgrupiIma(strStavOde) Then
            If StaviCeniOdPodgrupi(strStavOde) = False Then
                Return False
            End If
        End If
        If OdbOpis = "D" Then
            ' Ticking sets the description to "ODB". Unticking clears it only when it is exactly
            ' "ODB", so other text the user wrote is kept.
            If chkOdbOpis.Checked Then MojDokr.Opis = "ODB" Else If MojDokr.Opis = "ODB" Then MojDokr.Opis = ""
        End If
        ' Totals are computed once prices and rows are final; they are computed again after a
        ' points discount.
        MojDokr.NajdiSmestiZbirovi(strSoDanok, strMagSoDanok, strPlatenDDV)
        If MojDokr.Sifra_Za = "2" Then
            ' The suggested supplier amount is Toc200 plus PTrosok when DepozAmbDali is "T". For a
            ' document loaded from the database it is the previously stored BeseToc200.
            Dim dTosdDDV As Decimal = MojDokr.Toc200
            If DepozAmbDali = "T" Then dTosdDDV = dTosdDDV + MojDokr.PTrosok
            If MojDokr.SostObj = SostDataObj.DefiniranOdBaza Then dTosdDDV = MojDokr.BeseToc200
            Dim fDaPrimDAli As Boolean
            ' Repeats until the user accepts an amount or cancels the entry, which aborts.
            ' Example: Toc200 1000 with 1003 entered gives a difference of 3, accepted silently;
            ' 1010 gives 10, which is over 5 and asks, defaulting to No.
            Do While True
                If Izbor.Opcii("prov-iznos", "nas-iznos", MojDokr.Toc200, False, "fra-iznos", dTosdDDV, True) = False Then
                    Return False
                End If
                Dim decRaz As Decimal = Math.Abs(Math.Abs(dTosdDDV) - Math.Abs(MojDokr.Toc200))
                fDaPrimDAli = True
                If decRaz > 5 Then
                    If Msg.Norrelor("razl-iznos", decRaz.ToString & " den", DaNe.Ne) = False Then fDaPrimDAli = False
                End If
                If fDaPrimDAli Then
                    ' The entered amount replaces Toc200 with the document's sign, so a typed
                    ' minus sign has no effect.
                    If MojDokr.Znak >= 0 Then MojDokr.Toc200 = Math.Abs(dTosdDDV) Else MojDokr.Toc200 = -Math.Abs(dTosdDDV)
                    Exit Do
                End If
            Loop
            If TipDZaPerDan <> "" AndAlso Array.IndexOf(acTipDZaPerDan, MojDokr.Sifra_dok) >= 0 Then
                ' Works back from Toc200 to the gross amount. Example: Toc200 1000, wProcOslPDan
                ' 20, wProcPerDan 10 gives a divisor of 1 − 80·10/10000 = 0.92, so bezPD ≈ 1086.96
                ' and Plat_PerDan = round((1086.96 − 217.39)·0.10) = 87, and 1086.96 − 87 ≈ 1000.
                Dim bezPD As Decimal = MojDokr.Toc200 / (1 - (100 - wProcOslPDan) * wProcPerDan / 10000)
                MojDokr.Plat_PerDan = Math.Round(((bezPD - (bezPD * wProcOslPDan / 100)) * wProcPerDan / 100), 0)
                MojDokr.Proc_PerDan = wProcPerDan
            End If
        End If
        ' "Z" and "S" block when a limit is exceeded; "D" asks and lets the user continue, with No
        ' as the default.
        If bVednasLimit = "D" OrElse bVednasLimit = "Z" OrElse bVednasLimit = "S" Then
            If MojDokr.Sifra_Za = "1" AndAlso MojDokr.Znak > 0 AndAlso MojDokr.ProvLimit = "D" AndAlso MojDokr.Sifra_Kup <> "" Then
                If SegaKomintLimit > 0 OrElse SegaImaLimitPoDiv Then
                    ' With "K" and a limit from 1 to 100, the limit is a count of open invoices.
                    ' Example: limit 3 with 3 open invoices blocks or asks.
                    If bPrikSaldoVednas = "K" AndAlso SegaKomintLimit > 0 AndAlso SegaKomintLimit < 101 Then
                        Dim iBrotvf As Integer
                        UnvFin.BrOtvFakKup(MojDokr.Sifra_Kup, iBrotvf)
                        If iBrotvf >= SegaKomintLimit Then
                            If bVednasLimit = "Z" OrElse bVednasLimit = "S" Then
                                Msg.Por("nadminat-brotvf", "(otv.fakt.=" & iBrotvf.ToString & ") Limit " & SegaKomintLimit.ToString)
                                Return False
                            Else
                                If Msg.Norrelor("nadminat-brotvf", "(limit=(otv.fakt.=" & iBrotvf.ToString & ") Limit " & SegaKomintLimit.ToString, DaNe.Ne, True) = False Then
                                    Return False
                                End If
                            End If
                        End If
                    ElseIf SegaImaLimitPoDiv Then
                        Dim dSaldo, dPDVSaldo As Decimal
                        UnvFin.SaldoKup(MojDokr.Sifra_Kup, False, dSaldo, dPDVSaldo, -1)
                        ' Any outstanding overdue balance above 0.9 blocks the division-limit path
                        ' outright.
                        If dPDVSaldo > 0.9 Then
                            Msg.Por("imadospdol")
                            Return False
                        End If
                        Dim divStav As String
                        Dim brStavkiImatIstaDiv As Integer = 0
                        If MatStavki.IstaDivizija(divStav, brStavkiImatIstaDiv) = False Then Return False
                        If divStav = "" Then
                            Msg.Por("imaartbezdiv")
                            Return False
                        End If
                        MojDokr.Sifra_Div = divStav
                        Dim dLimDiv As Decimal : dLimDiv = 0
                        UnvFin.DajLimitZaDivizija(MojDokr.Sifra_Kup, TxtVoInt(divStav), dLimDiv, dSaldo)
                        ' Blocks when balance plus this document exceeds the division limit by
                        ' more than 1.
                        If dSaldo + MojDokr.Toc200 - dLimDiv > 1 Then Msg.Por("nadminat-limit", "(limit=" & dLimDiv.ToString & ") za " & (dSaldo + MojDokr.Toc200 - dLimDiv).ToString) : Return False
                    Else
                        Dim dSaldo, dPDVSaldo As Decimal
                        UnvFin.SaldoKup(MojDokr.Sifra_Kup, False, dSaldo, dPDVSaldo)
                        Dim decDefic As Decimal
                        ' "O" compares the overdue balance and other values compare the full
                        ' balance. Example: balance 5000, document 1000, limit 5500 gives a
                        ' deficit of 500, which is over 0.9.
                        If bPrikSaldoVednas = "O" Then
                            decDefic = dPDVSaldo + MojDokr.Toc200 - SegaKomintLimit
                        Else
                            decDefic = dSaldo + MojDokr.Toc200 - SegaKomintLimit
                        End If
                        If decDefic > 0.9 Then
                            If bVednasLimit = "Z" OrElse bVednasLimit = "S" Then
                                Msg.Por("nadminat-limit", "(limit=" & SegaKomintLimit.ToString & ") za " & decDefic.ToString)
                                Return False
                            Else
                                If Msg.Norrelor("nadminat-limit", "(limit=" & SegaKomintLimit.ToString & ") za " & decDefic.ToString & " den", DaNe.Ne, True) = False Then
                                    Return False
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        If VnesKlientVoDokOdOE <> "" Then
            Dim iPoeni As Integer = TxtVoInt(txtVnesPoeni.Text)

            Dim iMargaVred As Integer = TxtVoInt(lblMargVred.Text)
            If iPoeni > 0 OrElse iMargaVred > 0 Then
                Dim decPoeni As Decimal
                ' Each 10 points are worth 61.5; for example, 20 points give 123.
                decPoeni = ObjVoDec(iPoeni / 10 * 61.5)

                ' Points plus the margin value may not exceed the document total; the second check
                ' only adds a message with the largest point count still allowed.
                If decPoeni + iMargaVred > MojDokr.Toc200 Then
                    Msg.Por("poenite-nadmin-vred")
                    Return False
                End If
                If decPoeni > MojDokr.Toc200 Then
                    System.Windows.Forms.MessageBox.Show("Iznosot na dok. e " & MojDokr.Toc200.ToString & ", popustot po poeni iznesuva " & decPoeni.ToString & vbCrLf & _
                        "Maximum moze uste " & Math.Round(MojDokr.Toc200 / 61.5 * 10, 0) & " poeni")
                    Return False
                End If
                Dim decProcPoeni As Decimal
                ' Discount as a percentage of the total, rounded to 2 places; for example, 123
                ' against 500 gives 24.6.
                decProcPoeni = Math.Round(decPoeni / MojDokr.Toc200 * 100, 2)
                'zemi u predvid sterno ako zaokruzeno pogolemo od 99 da go sviva na 100,
                'ako razlikata od 1 posto bi bila pomala od ~6 Denari
                If decProcPoeni > 99 AndAlso MojDokr.Toc200 * (1 - decProcPoeni / 100) < 6.15 Then decProcPoeni = 100
                MojDokr.AltBroj = txtVnesPoeni.Text
                MojDokr.Kasa = decProcPoeni
                ' Totals are recomputed so that Kasa, set to the points percentage, takes effect.
                MojDokr.NajdiSmestiZbirovi(strSoDanok, strMagSoDanok, strPlatenDDV)
            End If
        End If
        ' Cleared on every call so a value from an earlier confirmation cannot remain.
        bSegaImaUplOdmaDokrKasa = False
        If UplOdmaDokrKasa = "D" AndAlso MojDokr.Sifra_Za = "1" AndAlso MojDokr.Znak > 0 Then
            If MojDokr.Sifra_dok = "1" OrElse MojDokr.Sifra_dok = "3" Then
                If MojDokr.Sifra_Kup <> KomintNeKasa Then
                    If ProvUplOdmaDokrKasa() = False Then Return False
                End If
            End If
        End If
        With MojDokr
            ' IznosKP is zeroed every time. Only new documents with a positive total and an OdmaKP
            ' number ask for the cash receipt, with Toc200 as the suggested amount.
            .IznosKP = 0
            If .SostObj = SostDataObj.DefiniranNov AndAlso .Toc200 > 0 AndAlso TxtVoInt(.OdmaKP) > 0 Then
                Dim decIznKP As Decimal = .Toc200, strBrKP As String = ""
                If Izbor.Opcii("kasov-dok", "upl-vednas", decIznKP, "broj-kasov-dok", strBrKP) Then
                    .IznosKP = decIznKP
                    .BrojKP = strBrKP
                End If
            End If
        End With
        If Not ProvZatvNarStav() Then Return False
        TekProm.KoiOeZalF12 = ""
        If SrvKatSerKlas.ZacuvajSeriskiBroevi(MojDokr, tblSeriskiBroevi) = False Then Return False
        ' For new Sifra_Za "3" documents ordered by location, the unrealised quantities computed
        ' from acArtKolic are stored, and if computing them fails the document is refused.
        If NarPoLokac = "D" AndAlso MojDokr.Sifra_Za = "3" AndAlso MojDokr.SostObj = SostDataObj.DefiniranNov AndAlso Not acArtKolic Is Nothing Then
            Dim tblNemaStavr As BazaDokr.NemaStavr()
            If UnvMater.NapraviStaNeReal(MojDokr, acArtKolic, tblNemaStavr) Then
                MojDokr.NemaStavki = tblNemaStavr
            Else
                Return False
            End If
        End If
        Dim fNaSlobVrz As Boolean = True
        ' "Z" always blocks when ProvMinusDokr fails; "D" lets the user continue after confirming,
        ' with No as the default.
        If TekParam.ZabrMinusFors = "D" AndAlso (MojDokr.PreduprNeg = "D" OrElse MojDokr.PreduprNeg = "Z") Then
            fNaSlobVrz = ProvMinusJako.ProvMinusDokr(MojDokr, MojDokr.SostObj = SostDataObj.DefiniranNov, False, True)
            If fNaSlobVrz = False AndAlso MojDokr.PreduprNeg = "D" AndAlso Msg.Norrelor("prodolzi", DaNe.Ne, True) Then fNaSlobVrz = True
            If fNaSlobVrz = False Then Return False
        End If
        If TekParam.DaliPelveLin = "D" AndAlso MatStavki.wImaArtikalBezBojaVel = True Then
            Msg.Por("artikli-bezPelveLin")
            Return False
        End If
        If ProveriMozeLiPotvrdaZaradiProknizenDok() = False Then Return False
        ' Row-count and contract text are added to the description only after every check has
        ' passed.
        If DokrPopolniBrojStavki = "D" OrElse DokrPopolniDogovor = "D" Then Me.DodajBrojStavkiOpis()
        Return True
    End Function
End Class
