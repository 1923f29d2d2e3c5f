' Builds and displays or prints a Ponuda report for one order, identified by org unit, order type
' and order number. The header is read with sp_PodigniNaracSite and turned into text blocks:
' customer, validity and date lines, document number, and amount in words. The same smSqlPar
' command is then reconfigured for sp_StavkiPoNarac without being executed here. It is handed to
' IzvPreglMater.PostTekRep, which fills the item rows, followed by the Logo subreport and the
' layout from NajdiPodZaDok. The header reader must be closed before the @Usluzna output value is
' read and before the command is reused.
Imports System.Data.SqlClient

Partial Public Class IzvMater

#Region "Documents - Рабен лист"

#Region "Documents - Понуди"

    '================================================================== Печатење понуди =================
    Public Shared Sub Ponuda(ByVal EkranPrinter As String, ByVal SifOrgEd As String, _
                             ByVal TipNaracka As String, ByVal BrNaracka As String, _
                             ByVal PoOpseg As Boolean, ByVal Lokacija As String, _
                             ByVal PrikCena As DaNe, _
                             ByVal PrikSlika As DaNe, ByVal PrikDeklArt As DaNe, _
                             ByVal PrikKolic As DaNe, ByVal PrikVredn As DaNe)

        ' Compared with View.PraznaTabela after the items are posted; while both are True the
        ' routine ends without showing anything.
        Dim PrazenIzlez As Boolean = True
        Dim KupAdr, TelefonFirma, ImeFirma, MestoFirma, DatVazn, ImeBanka, DatIzrab, Secilo, KojaPonuda As String
        Dim smSqSubReport As SqlCommand
        Dim smSqlPar As New SqlCommand
        Dim smSqlSubPar As New SqlCommand
        smSqSubReport = New SqlCommand
        Dim CustomPrn, TrebaKol, TrebaVredn As String
        Dim DatumNar, DatVazno As Date
        Dim DatumPodg, EdbFirma As String
        Dim SirinaLogo, VisinaLogo As Integer
        Dim Iznos As Decimal
        Dim EmailFirma As String
        Dim FontDatum, FontBroj, FontTekst, FontAdresa, FontNaslov, FontStavki, FontFirma, FontKupuvac As Font
        Dim View As IzvPreglMater
        Dim SifNasoka As String
        Dim LogoID As Integer
        Dim ImeKup, AdresaFirma, OOEE, Valuta, sfif, FazaOznaka, SifOper As String
        Dim KupRaBr As Decimal
        Dim Faksimil, KojaSmetka As String
        Dim KojObrazec As TipObrazec
        Dim KomiPoraka As String
        Dim KoordNaslov, KoordDatum, KoordBroj, KoordTekst, KoordPotpis, KoordFirma, KoordLogo, KoordKupuvac As Koordinati
        Dim SifRabObr, KupGrad, FaksFirma As String
        Dim ed As BazaOrgEd
        Dim TN As BazaTipNar
        Dim SifIBarKod, SpecNaracki, Nasl, NivoOznaka, Rast, SpremilStr, ZabeleskaVoNar As String
        Dim Greska As Greski
        Dim KodPoraka, PrikPatnik, FraNizPodr, ImeOrgED, BrNaracka_IBarKod, PrikMemo, Podnozje, SekoNarac, Zaglavie, OznakaValuta As String
        Dim Zemi As Zemi
        Dim rabati, MozeAmbal, SamoBrDoc, TermIsp, Referent, SifraKup As String
        Dim Objekt As Integer
        Dim SifraPatnik As String
        Dim SqlKomanda As String = "sp_StavkiPoNarac"
        Dim CrReport, Tabela, LogoPateka, StrCijaPoor, SmetkaNaDobitnik As String
        Dim PrintOrientir As String = "P" 'P-portrait, L-landscape
        KomiPoraka = ""
        DatVazn = ""
        ed = New BazaOrgEd
        TN = New BazaTipNar
        ' The report name is assembled in steps. For example, CijaPonuda "2" gives "crPonuda2",
        ' which the price/quantity choice below may change to "crPonudaK2", and the org unit's
        ' rabati suffix is then appended.
        KojaPonuda = TekParam.ZemiStr("CijaPonuda").Trim
        CrReport = "crPonuda" & KojaPonuda
        ' These fields start as a single space, and the header checks below overwrite them only
        ' when the column holds non-blank text, so a missing address stays " ".
        Rast = " "
        ImeKup = " "
        KupAdr = " "
        KupGrad = " "
        OOEE = " "
        Secilo = " "
        Valuta = " "
        StrCijaPoor = " "
        Iznos = 0
        BrNaracka_IBarKod = ""
        ' This default never reaches the report: it is overwritten unconditionally from
        ' TekParam.FraPodr, and then by PodrazbDok when that is non-empty.
        FraNizPodr = "S" 'Prikaz na podeleno ili zbirno.
        KupRaBr = 0
        SifraPatnik = ""
        Dim PaperSizeNaracka As String
        Dim ImePat As String = ""
        SifRabObr = ""
        SifOper = ""
        FazaOznaka = ""
        SifNasoka = ""
        sfif = ""
        DatumPodg = ""
        Dim Spremil, Tirazi, Odobr, PodrazbDok As String
        Dim reader As SqlDataReader
        Dim WebFirma, TekstLinija1, TekstLinija2, TekstLinija3, TekstLinija4, TekstLinija5, Potpis, TekstPosleKolic, Tekstpred As String
        Dim Telefon As String = ""
        MozeAmbal = "N"
        Zemi = New Zemi
        CustomPrn = Konv.ObjVoStr(Zemi.ZemiKonfig("CustomPrn"))
        PaperSizeNaracka = Konv.ObjVoStr(Zemi.ZemiKonfig("Naracka_PaperSize"))
        SamoBrDoc = TekParam.ZemiStr("Samo_BrDok")
        DatIzrab = TekParam.ZemiStr("DatNarDatIspor")
        TekstPosleKolic = ""
        Tekstpred = ""
        KojaSmetka = ""
        Dim MbFirma, VidDok As String
        Dim VrstaRasp As String = ""
        Dim DecCena, DecKolic As Integer
        Dim VrstaIzl As String = "V"
        Odobr = "X"
        Objekt = 0
        KodPoraka = ""
        TermIsp = ""
        Referent = ""
        ' Only this line assigns KojObrazec, so both IspratnicaSoVrednost branches below run on
        ' every call that gets past the header read.
        KojObrazec = TipObrazec.IspratnicaSoVrednost
        Tabela = ""
        SpremilStr = ""
        ZabeleskaVoNar = ""
        rabati = ""
        SifIBarKod = TekParam.ZemiStr("Narac_SiteBarKod")
        SpecNaracki = TekParam.ZemiStr("Narac_PrikNasiPodat")
        ' Converted to "D"/"N" here and passed to View.Prikazi just before the report starts.
        Tirazi = Konv.ObjVoStr(IIf(PrikDeklArt = DaNe.Da, "D", "N"))
        TrebaKol = ""
        TrebaVredn = ""
        ' The three keys are trimmed because they are later passed through Convert.ToInt16/ToInt32
        ' and joined into the document number. They must be numeric and within those ranges, or
        ' the conversion throws.
        SifOrgEd = SifOrgEd.Trim
        TipNaracka = TipNaracka.Trim
        BrNaracka = BrNaracka.Trim

        ' When the org unit loads, its Rabati3 becomes the report-name suffix and ImeOrgED the
        ' fallback customer line. Otherwise rabati stays "" and ImeOrgED stays Nothing.
        If SifOrgEd <> "" AndAlso ed.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) Then
            rabati = ed.Rabati3
            ImeOrgED = SifOrgEd & " " & ed.ImeOE.Trim & vbCrLf
        End If
        If TipNaracka <> "" AndAlso TN.Podigni(TipNaracka, PodigniOpcii.Postoecki, Greska) Then
            TrebaKol = TN.DaliKolic
            TrebaVredn = TN.DaliVredn
        End If

        ' The first matching branch wins. With price, quantity shown and value hidden, the result
        ' is "C" and the K report, not "K". Only the first two branches switch to the K report;
        ' the other cases leave the quantity flag empty. Every branch overwrites the TrebaKol
        ' loaded from the order type.
        If PrikCena = DaNe.Da AndAlso PrikVredn = DaNe.Ne Then
            TrebaKol = "C"
            CrReport = "crPonudaK" & KojaPonuda
        ElseIf PrikKolic = DaNe.Da AndAlso PrikVredn = DaNe.Ne Then
            TrebaKol = "K"
            CrReport = "crPonudaK" & KojaPonuda
        ElseIf PrikKolic = DaNe.Da AndAlso PrikCena = DaNe.Da Then
            TrebaKol = ""
        Else
            TrebaKol = ""
        End If

        FraNizPodr = Konv.ObjVoStr(TekParam.FraPodr)
        ' The suffix is appended after the K decision, giving names such as "crPonudaK2" followed
        ' by rabati.
        CrReport = CrReport & rabati
        VidDok = "NA"
        Dim Patnik As BazaPatnici

        '------------------------ PODIGNI PODATOCI OD NARACKA
        With smSqlPar

            .Connection = modPrv.cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure

            .CommandText = "sp_PodigniNaracSite"

            'PARAMETRI
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            .Parameters.Add(New SqlParameter("@Sifra_Nar", Convert.ToInt16(TipNaracka)))
            .Parameters.Add(New SqlParameter("@Broj_Nar", Convert.ToInt32(BrNaracka)))

            ' The output parameter is declared as Char(1) and pre-set to ""; its value is only
            ' read after the header reader is closed.
            .Parameters.Add(New SqlParameter("@Usluzna", SqlDbType.Char, 1))
            .Parameters("@Usluzna").Direction = ParameterDirection.Output
            .Parameters("@Usluzna").Value = ""

            'izvrsi i procitaj
            reader = .ExecuteReader

            ' Only the first header row is used.
            If reader.Read Then

                SifraKup = Konv.ObjVoStr(reader("Sifra_Kup"))
                Nasl = UCase(Convert.ToString(reader("Naslov")))

                ' The customer line is the trimmed code, two spaces, then the name, e.g. "105
                ' Name". With a blank code it falls back to the org unit line ending in vbCrLf.
                If Convert.ToString(reader("Sifra_Kup")).Trim <> "" Then
                    ImeKup = Convert.ToString(reader("Sifra_Kup")).Trim
                End If

                If ImeKup.Trim <> "" Then
                    If Convert.ToString(reader("ImeKup")).Trim <> "" Then
                        ImeKup = ImeKup & "  " & Convert.ToString(reader("ImeKup")).Trim
                    End If
                Else
                    ImeKup = ImeOrgED
                End If

                If Convert.ToString(reader("Adresa")).Trim <> "" Then
                    KupAdr = Convert.ToString(reader("Adresa"))
                End If

                ' City line is Posta, two spaces, SMesto, written when either part is non-blank.
                If Convert.ToString(reader("Posta")).Trim <> "" Or Convert.ToString(reader("SMesto")).Trim <> "" Then
                    KupGrad = Convert.ToString(reader("Posta")) & "  " & Convert.ToString(reader("SMesto"))
                End If

                ' With no delivery object the customer phone is used. Otherwise OOEE becomes a
                ' three-line delivery block (label with object name, address, place) and the
                ' object's phone is used.
                If reader("Sifra_Obj") Is DBNull.Value Then
                    Telefon = Konv.ObjVoStr(reader("Telefon")).Trim
                Else 'Za ispratnicata
                    Objekt = Konv.ObjVoInt(reader("Sifra_Obj")) 'OVA NE E POTREBNO
                    OOEE = resOpisi.GetStrRob("fa-ispor_na") & Convert.ToString(reader("ImeObj")).Trim & vbCrLf
                    OOEE = OOEE & Convert.ToString(reader("OAdresa")).Trim & vbCrLf
                    OOEE = OOEE & Convert.ToString(reader("OSMesto")).Trim
                    Telefon = Konv.ObjVoStr(reader("OTelefon")).Trim
                End If

                DatumNar = Convert.ToDateTime(reader("Datum_Nar"))
                ' Rok is added as days to the order date, e.g. Rok 15 gives a date 15 days after
                ' Datum_Nar. A null Rok would make Convert.ToInt16 throw.
                DatVazno = DateAdd(DateInterval.Day, Convert.ToInt16(reader("Rok")), DatumNar)

                ' Document number is the uppercased label followed by org unit, type and number,
                ' e.g. "1", "20", "345" give "1-20/345".
                Secilo = resOpisi.GetStrRob("fa-br").ToUpper & SifOrgEd.Trim & "-" & TipNaracka.Trim & "/" & BrNaracka
                StrCijaPoor = "0"
                ' Tabela carries the amount-in-words text, built with the HR variant when the
                ' report language is "HR".
                Iznos = Konv.ObjVoDec(reader("Toc200"))
                If Zemi.JazikIzv = "HR" Then
                    Tabela = UnvFunkcii.IznosSoBukviHR(Konv.ObjVoDec(reader("Toc200")))
                Else
                    Tabela = UnvFunkcii.IznosSoBukvi(Konv.ObjVoDec(reader("Toc200")))
                End If

                KupRaBr = Konv.ObjVoDec(reader("Kasa"))
                Spremil = Konv.ObjVoStr(reader("Spremil"))

                SifOper = Konv.ObjVoStr(reader("Sifra_Oper"))
                SifraPatnik = Konv.ObjVoStr(reader("Sifra_Pat"))
                NivoOznaka = Konv.ObjVoStr(reader("Sifra_Nivo"))
                SifOper = Konv.ObjVoStr(reader("Sifra_Oper"))
                SifraPatnik = Konv.ObjVoStr(reader("Sifra_Pat"))
                Odobr = Konv.ObjVoStr(reader("Stat_Dok_Nar"))
                FazaOznaka = Konv.ObjVoStr(reader("Sifra_Opiz"))

                SifNasoka = Konv.ObjVoStr(reader("Identif_Br")).Trim
                ' SpremilStr is later replaced entirely, not appended to, when Identif_Br is
                ' non-blank.
                If Spremil.Trim <> "" Then
                    SpremilStr = "Spremil: " & Spremil & vbCrLf
                End If
                SifRabObr = Konv.ObjVoStr(reader("Obrazec")).Trim
                sfif = Konv.ObjVoStr(reader("Smena")).Trim 'morav vo broj koristam SMena namesto Sifra_Oj

                TekstPosleKolic = Konv.ObjVoStr(reader("TekstPosle")).Trim
                Tekstpred = Konv.ObjVoStr(reader("TekstPred")).Trim

                DatumPodg = Format(reader("Datum_Vnes"), "dd.MM.yyyy HH:mm")

                KojaSmetka = Konv.ObjVoStr(reader("KojaSmetka"))
                VrstaIzl = Konv.ObjVoStr(reader("VlIzl"))
                KodPoraka = Konv.ObjVoStr(reader("Oznaka_Obrazec")).Trim
                ' The three-line customer block is left empty for the order type held in
                ' TekParam.TipdBezImeKup.
                If TipNaracka.Trim <> TekParam.TipdBezImeKup Then
                    KomiPoraka = ImeKup & vbCrLf & KupAdr & vbCrLf & KupGrad
                Else
                    KomiPoraka = ""
                End If
                If SifNasoka.Trim <> "" Then
                    SpremilStr = resOpisi.GetStrRob("p-opis") & SifNasoka
                End If
                ' The validity line is added when DatNarDatIspor is "D" or the order's VlIzl is
                ' "I". The order date line is appended in every case.
                If DatIzrab = "D" Then
                    DatVazn = DatVazn & resOpisi.GetStrRob("p-vazn_do") & Convert.ToString(Format(DatVazno, "dd/MM/yyyy")).Trim & vbCrLf
                ElseIf Convert.ToString(reader("VlIzl")).Trim = "I" Then
                    DatVazn = DatVazn & resOpisi.GetStrRob("p-vazn_do") & Convert.ToString(Format(DatVazno, "dd/MM/yyyy")).Trim & vbCrLf
                End If
                ' SqlClient fills output parameters only once the reader is closed, so the close
                ' must come before @Usluzna is read.
                reader.Close()
                VrstaRasp = Konv.ObjVoStr(smSqlPar.Parameters("@Usluzna").Value)

                DatVazn = DatVazn & resOpisi.GetStrRob("fa-dat") & Format(DatumNar, "dd/MM/yyyy").Trim

                ' Operator and change lines appear only when Narac_PrikNasiPodat is not "N" and
                ' @Usluzna did not return "D".
                If SpecNaracki <> "N" Then
                    If SifOper.Trim <> "" AndAlso VrstaRasp <> "D" Then
                        DatVazn = DatVazn & vbCrLf & resOpisi.GetStrRob("fa-izrab") & SifOper
                    End If

                    If FazaOznaka.Trim <> "" AndAlso VrstaRasp <> "D" Then
                        DatVazn = DatVazn & vbCrLf & resOpisi.GetStrRob("p-izmenil") & FazaOznaka
                    End If
                End If

                If NivoOznaka.Trim <> "" Then
                    ZabeleskaVoNar = ZabeleskaVoNar & NivoOznaka & vbCrLf
                End If

                ' "X" and blank both count as no location; any other value sets SekoNarac to "D".
                If Lokacija = "X" OrElse Lokacija.Trim = "" Then
                    SekoNarac = "N"
                Else
                    SekoNarac = "D"
                End If
            Else
                'Ova vo slucaj na opseg naracki
                If Not PoOpseg Then
                    ' When PoOpseg is True a missing order returns silently; only a single-order
                    ' call shows the NemaDok message.
                    Msg.Por("NemaDok")
                End If
                reader.Close()
                Exit Sub
            End If

            '------------------------ PODIGNI STAVKI OD NARACKA
            .CommandText = SqlKomanda

            'PARAMETRI
            .Parameters.Clear()
            ' Clearing the parameters drops the header's output parameter. The three keys are
            ' re-added, and this command is only executed later by View.PostTekRep.
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            .Parameters.Add(New SqlParameter("@Sifra_Nar", Convert.ToInt16(TipNaracka)))
            .Parameters.Add(New SqlParameter("@Broj_Nar", Convert.ToInt32(BrNaracka)))

            ' Only an empty Lokacija becomes DBNull; "X" is passed through unchanged.
            If Lokacija = "" Then
                .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Lokacija", Lokacija))
            End If

            If SifraKup <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", SifraKup))
            End If

            .Parameters.Add(New SqlParameter("@SiteBarKodovi", SifIBarKod))

            ' This flag is added only when its value is "D"; otherwise the parameter is omitted.
            If TekParam.TrebaZaKolicVoAbarKod = "D" Then
                .Parameters.Add(New SqlParameter("@TrebaZaKolicVoAbarKod", TekParam.TrebaZaKolicVoAbarKod))
            End If

        End With

        If KojObrazec = TipObrazec.IspratnicaSoVrednost Then
            ' The company, font, coordinate and logo variables are filled by this call. They are
            ' forwarded unchanged to View.Naracka and View.FormatFaktLogo, and LogoID selects the
            ' subreport row.
            NajdiPodZaDok(VidDok, Convert.ToInt32(SifOrgEd), Convert.ToInt32(TipNaracka), _
                          AdresaFirma, TelefonFirma, FaksFirma, SmetkaNaDobitnik, ImeBanka, _
                          EdbFirma, MbFirma, EmailFirma, WebFirma, _
                          TekstLinija1, TekstLinija2, TekstLinija3, TekstLinija4, TekstLinija5, _
                          FontNaslov, FontFirma, FontAdresa, FontKupuvac, FontStavki, FontTekst, FontDatum, FontBroj, _
                          KoordLogo, KoordFirma, KoordKupuvac, LogoID, LogoPateka, _
                          Zaglavie, Podnozje, MestoFirma, ImeFirma, Faksimil, VisinaLogo, SirinaLogo, Potpis, _
                          KoordNaslov, KoordDatum, KoordBroj, KoordTekst, PrikPatnik, PrikMemo, _
                          DecKolic, DecCena, OznakaValuta, KoordPotpis, "", PodrazbDok, "", "", "", "")

            ' A non-empty PodrazbDok from the document settings takes precedence over
            ' TekParam.FraPodr.
            If PodrazbDok <> "" Then
                FraNizPodr = PodrazbDok
            End If

            ' PrikPatnik "D" shows code and name, "S" the code only. Any other value, or a failed
            ' load, leaves ImePat empty.
            If SifraPatnik.Trim <> "" Then
                Patnik = New BazaPatnici
                If Patnik.Podigni(SifraPatnik, PodigniOpcii.Postoecki, Greska) Then
                    If PrikPatnik = "D" Then
                        ImePat = ImePat & SifraPatnik & " " & Patnik.Ime
                    ElseIf PrikPatnik = "S" Then
                        ImePat = ImePat & SifraPatnik
                    End If
                End If
            End If
        End If

        ' A KojaSmetka on the order replaces the account and bank returned by NajdiPodZaDok with
        ' the BankSmetki row. With no row, the earlier values stay.
        If KojaSmetka.Trim <> "" Then
            With smSqlSubPar
                .Connection = modPrv.cn
                .CommandTimeout = TekOpc.TimeOutStd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniMatic"

                'PARAMETRI
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra", KojaSmetka))
                .Parameters.Add(New SqlParameter("@Tabela", "BankSmetki"))

                reader = .ExecuteReader

                If reader.Read Then
                    ' The account text ends with ", " before being passed on with the bank name.
                    SmetkaNaDobitnik = Convert.ToString(reader("Smetka")).Trim & ", "
                    ImeBanka = Convert.ToString(reader("Banka")).Trim
                End If

            End With
            reader.Close()
        End If

        ' One of two status words is appended, depending only on whether Stat_Dok_Nar is "N".
        If TekParam.SistemNarNalozuv = "D" Then
            If Odobr = "N" Then
                ZabeleskaVoNar = ZabeleskaVoNar & "nalo`ena"
            Else
                ZabeleskaVoNar = ZabeleskaVoNar & "nenalo`ena"
            End If
        End If

        ' Customer and date blocks are trimmed, so their trailing line breaks are dropped.
        View = New IzvPreglMater(CrReport, SqlKomanda, Nasl, KomiPoraka.Trim, DatVazn.Trim)
        View.Text = Nasl

        View.OutPutNa = EkranPrinter
        View.Orientacija = PrintOrientir
        View.PaperFormat = PaperSizeNaracka
        View.IzlezPriPrazen = True
        ' smSqlPar now holds the item procedure, and posting it runs the item query. An empty
        ' result ends the routine here because IzlezPriPrazen is set and PrazenIzlez is True.
        View.PostTekRep(smSqlPar)
        If View.PraznaTabela = PrazenIzlez Then
            Exit Sub
        End If

        If KojObrazec = TipObrazec.IspratnicaSoVrednost Then
            With smSqSubReport
                .Connection = modPrv.cn
                .CommandTimeout = TekOpc.TimeOutStd

                ' LogoID is an Integer, so the concatenated filter can only contain a number.
                .CommandText = "Select Picture, PrikPakuv, PrikKomint, " & _
                "AltSifArt, AltImeArt, " & _
                "DecKolic, DecCena, Kasa, IznSoBukvi, PrikSubPoTarifi, " & _
                "MemoGore, MemoDolu, PresmPak, PrikNeispArt, PrikKontrBr, PrikVremePec, " & _
                "DopTekst, PrikTezina" & _
                " from Logo where LogoID=" & LogoID
            End With
            View.PostSubReport(smSqSubReport, "Logo")
            View.Naracka(Secilo, StrCijaPoor, Iznos, OOEE, FraNizPodr, KupRaBr, KodPoraka, KojObrazec, _
                         AdresaFirma, TelefonFirma, FaksFirma, SmetkaNaDobitnik, ImeBanka, EdbFirma, MbFirma, EmailFirma, _
                         TekstPosleKolic, TekstLinija1, TekstLinija2, TekstLinija3, TekstLinija4, TekstLinija5, _
                         0, Tabela, ImePat, Potpis, SpremilStr, ZabeleskaVoNar, SekoNarac, Tekstpred, MozeAmbal, PrikMemo)
            View.FormatFaktLogo(FontNaslov, FontFirma, FontAdresa, FontKupuvac, FontStavki, FontTekst, FontDatum, FontBroj, _
                                KoordLogo, KoordFirma, KoordKupuvac, LogoPateka, _
                                KoordNaslov, KoordDatum, KoordBroj, KoordTekst, "", DecKolic, DecCena, KoordPotpis)
        End If

        ' Price and value flags are passed empty; only the quantity flag carries the "C"/"K"/""
        ' choice made above.
        View.Prikazi(Tirazi)
        View.PrikCena("")
        View.PrikKolic(TrebaKol)
        View.PrikVredn("")
        View.Startuvaj()
        ' The form is shown only for "E" or "G"; for any other EkranPrinter value View.Show is not
        ' called.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            View.Show()
        End If
    End Sub

#End Region

#End Region

End Class
