' Prints two kinds of document through the IzvPreglMater report viewer: a loan contract in one of
' several forms, and a control list or identification card for a single document. Both methods
' follow the same path. They read settings from TekParam, choose a report name and stored
' procedure from the TipObrazec value, and collect header, font and coordinate values from
' NajdiPodZaDok. They then give the viewer its main command, its subreports and its formatting
' values before calling Startuvaj. Every command uses the shared connection cn, and the viewer is
' shown on screen only when EkranPrinter is "E" or "G".
Imports System.Data.SqlClient
Partial Public Class IzvMater


    Public Shared Sub PecDogKredit(ByVal EkranPrinter As String, _
    ByVal SifOrgEd As String, ByVal BrDok As String, ByVal KojObrazec As TipObrazec, ByVal PoOpseg As Boolean, ByVal BrojNaKopii As Integer)

        ' Zero or negative copy counts end the call before any database work, so nothing is
        ' printed.
        If BrojNaKopii < 1 Then
            Exit Sub
        End If

        Dim cmdPodig As New SqlClient.SqlCommand
        Dim cmd As New SqlClient.SqlCommand
        Dim TipTrans, DatumDok, PredmetDok, Sifra_Tran, JPKreditor, Sifra_Kor, ImeKor, ImeTran As String
        Dim RE_Mesec, RE_Mesec2, OE_Izv, ImeOE_OE, TipNaOrg, TipNaOrg2 As String
        Dim FntLogoPlus, FntLogoNaz, FntLogoBroevi, FntLogoMail, FntTekst1, FntTekst2, FntTekst3, FntTekst4 As Font
        Dim KoordZgol1, KoordZgol2, KoordZgol3, Koord1, Koord2, Koord3, Koord4, KoordLogo As Koordinati
        Dim LogoID, BrGrLog, PageWidth, LogoPar1, LogoPar2 As Integer
        Dim PrBrza, RegBrFakt, DBrFakt, RegBrO, TelFakturi, AdresaFakt, BrojMagacin, ImeLog, Sifra_Val, Fak, NazBrFakt As String
        Dim Greska As Greski
        Dim BrRata, PlatenoRati As Integer
        Dim Kurs, Qualerex, VkupnaGlavnica, VkupnaKamata, PlatenoVednas As Decimal
        Dim PatekaTxt, PatekaTxt1 As String
        Const ImeRepKreditIzvRep As String = "crDogKredit"
        Const ImeSPKreditIzvRep As String = "sp_PodigniKreditStavki"
        Const ImeSPRatiIzvRep As String = "sp_PodigniKreditStavki"
        Const NaslovDogIzvRep As String = "DOGOVOR BROJ"
        Const NaslovDogIspIzvRep As String = "ISPRATNICA PO DOGOVOR"

        Dim ImeRepKredit As String = ImeRepKreditIzvRep
        Dim ImeSPRati As String = ImeSPRatiIzvRep
        Dim ImeSPKredit As String = ImeSPKreditIzvRep
        Dim NaslovDog As String = NaslovDogIzvRep
        Dim PredmetDog As String = ""
        Dim ImeKup As String = ""
        Dim CiraNaStranaTmp As String = ""
        Dim TipDogovor As String = "DG"
        Dim NazivOE As String = ""
        Dim DatumDog As String = ""
        Dim IspratnicaBezVrednost As String = "N"
        ' CijKredit is appended to every report name chosen below. For example, a value of "2"
        ' turns "crDogKredit" into "crDogKredit2".
        Dim CijKredit As String = TekParam.ZemiStr("CijKredit").Trim

        PatekaTxt = TekParam.ZemiStr("KadeDogTxt").Trim
        ' The template text path is built here but is used only for the Faktura form, in
        ' DogKreditTekst near the end.
        PatekaTxt1 = UnvFunkcii.ZemiCelTXT(PatekaExe, PatekaTxt)

        SifOrgEd = SifOrgEd.Trim
        BrDok = BrDok.Trim

        Dim baz As New BazaOrgEd
        ' If the unit lookup fails, NazivOE stays empty and printing still goes on.
        If baz.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) = True Then
            NazivOE = baz.ImeOE.Trim
        End If

        ' Each form chooses its report, title and TipDogovor code, which NajdiPodZaDok later uses
        ' to pick the header. Only Izjava changes both stored procedures. Any form not listed
        ' keeps the default contract report with TipDogovor "DG".
        If KojObrazec = TipObrazec.Faktura Then

            ImeRepKredit = ImeRepKreditIzvRep & CijKredit

        ElseIf KojObrazec = TipObrazec.IspratnicaSoVrednost Then

            ImeRepKredit = "crDogIsprKom" & CijKredit
            NaslovDog = NaslovDogIspIzvRep
            TipDogovor = "DI"

        ElseIf KojObrazec = TipObrazec.IspratnicaBezVrednost Then

            ImeRepKredit = "crDogIsprKom" & CijKredit
            NaslovDog = NaslovDogIspIzvRep
            TipDogovor = "DI"
            IspratnicaBezVrednost = "D"

        ElseIf KojObrazec = TipObrazec.Izjava Then

            ImeRepKredit = "crDogRati" & CijKredit
            NaslovDog = NaslovDogIzvRep
            TipDogovor = "DR"
            ImeSPRati = "sp_PodigniKreditRati"
            ImeSPKredit = "sp_PodigniKreditTransakc"

        End If

        Dim dr As SqlClient.SqlDataReader

        With cmdPodig
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniKredit"
            .Parameters.Clear()
            ' Convert.ToInt16 and Convert.ToInt32 throw on non-numeric codes, so SifOrgEd and
            ' BrDok must hold digits.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Kredit", Convert.ToInt32(BrDok)))
            dr = .ExecuteReader()
            If dr.Read Then
                ' For Izjava only the customer line is built. PredmetDog and DatumDog then stay
                ' empty and are passed on that way.
                ImeKup = "Kupuva~: " & UCase(Konv.ObjVoStr(dr.Item("Sifra_Kor")) & "  " & Konv.ObjVoStr(dr.Item("ImeKor")).Trim)
                If Not KojObrazec = TipObrazec.Izjava Then
                    ImeKup = ImeKup & vbNewLine & "vraboten vo: " & Konv.ObjVoStr(dr.Item("Sifra_Kup")) & "  " & _
                                     Konv.ObjVoStr(dr.Item("ImeKup")).Trim
                    ImeKup = ImeKup & vbNewLine & "`ivee na ul.: " & Konv.ObjVoStr(dr.Item("Adresa")).Trim & ", " & _
                    Konv.ObjVoStr(dr.Item("SMesto")).Trim
                    PredmetDog = "broj na lk.: " & Konv.ObjVoStr(dr.Item("RegBrLK")).Trim
                    PredmetDog = PredmetDog & vbNewLine & "tel.broj: " & Konv.ObjVoStr(dr.Item("Telefon")).Trim
                    PredmetDog = PredmetDog & vbNewLine & "mati~en broj: " & Konv.ObjVoStr(dr.Item("LK")).Trim
                    PredmetDog = PredmetDog & vbNewLine & "mobilen broj: " & Konv.ObjVoStr(dr.Item("TelMobil")).Trim
                    DatumDog = "Datum na sklu~uvawe na dogovorot: " & Konv.ObjVoDate(dr.Item("Datum_Kredit"))
                End If

                ' These totals are read only from the first row and are later handed to DogKredit
                ' on the viewer.
                Kurs = Konv.ObjVoDec(dr.Item("Kurs"))
                Qualerex = Konv.ObjVoDec(dr.Item("ProcQualerex"))
                VkupnaGlavnica = Konv.ObjVoDec(dr.Item("VkupnaGlavnica"))
                VkupnaKamata = Konv.ObjVoDec(dr.Item("VkupnaKamata"))
                PlatenoVednas = Konv.ObjVoDec(dr.Item("PlatenoVednas"))
                BrRata = Konv.ObjVoInt(dr.Item("Broj_rati"))
                PlatenoRati = Konv.ObjVoInt(dr.Item("PlatenoRati"))

                dr.Close()
            Else
                ' A missing loan shows a message only for single printing. In range printing
                ' (PoOpseg) it is skipped silently, so the other documents are not interrupted.
                If PoOpseg = False Then
                    Msg.Por("NemaDok")
                End If
                dr.Close()
                Exit Sub
            End If

            ' The same command object is reused. Its text and parameters are switched to the rate
            ' procedure, and CommandType stays StoredProcedure. After this block the command no
            ' longer runs sp_PodigniKredit; it becomes the main data command passed to PostTekRep.
            .CommandText = ImeSPRati
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Kredit", Convert.ToInt32(BrDok)))
        End With

        ' The header is looked up by TipDogovor ("DG", "DI" or "DR") with a zero document type.
        ' Its results fill every ByRef variable declared at the top, including LogoID and the
        ' fonts.
        Call NajdiPodZaDok(TipDogovor, Convert.ToInt32(SifOrgEd), 0, TipTrans, DatumDok, PredmetDok, Sifra_Tran, JPKreditor, Sifra_Kor, ImeKor, ImeTran, _
                           RE_Mesec, RE_Mesec2, OE_Izv, ImeOE_OE, TipNaOrg, TipNaOrg2, _
                           FntLogoPlus, FntLogoNaz, FntLogoBroevi, FntLogoMail, FntTekst1, FntTekst2, FntTekst3, FntTekst4, _
                           KoordZgol1, KoordZgol2, KoordZgol3, LogoID, PrBrza, RegBrFakt, DBrFakt, RegBrO, TelFakturi, AdresaFakt, _
                           BrGrLog, PageWidth, BrojMagacin, Koord1, Koord2, Koord3, Koord4, ImeLog, Sifra_Val, LogoPar1, LogoPar2, Fak, KoordLogo, _
                           "", "", NazBrFakt, "", "", "")

        ' ImeSPKredit is given to the constructor. For Izjava it is "sp_PodigniKreditTransakc";
        ' otherwise it is the stock-items procedure.
        With New IzvPreglMater(ImeRepKredit, ImeSPKredit, NaslovDog, PredmetDog.Trim, ImeKup.Trim)
            .KolkuKopii = BrojNaKopii
            .Text = NaslovDog
            .OutPutNa = EkranPrinter

            .PostTekRep(cmdPodig)

            With cmd
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutStd()
                ' LogoID comes from NajdiPodZaDok, so this query must run after that call to
                ' select the matching Logo row.
                .CommandText = "Select Picture, PrikPakuv, PrikKomint, AltSifArt, AltImeArt, " & _
                "DecKolic, DecCena, Kasa, IznSoBukvi, PrikSubPoTarifi, MemoGore, MemoDolu, " & _
                "PresmPak, PrikNeispArt, PrikKontrBr, PrikVremePec, DopTekst from Logo where LogoID=" & CStr(LogoID)
            End With

            .PostSubReport(cmd, "Logo")

            ' Only the Faktura form adds the rate schedule as a second subreport, named
            ' "sp_PodigniKreditTransakc" while running sp_PodigniKreditRati.
            If KojObrazec = TipObrazec.Faktura Then

                Dim CMD4 As New SqlClient.SqlCommand()

                With CMD4
                    .Connection = cn
                    .CommandTimeout = TekOpc.TimeOutGolem
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_PodigniKreditRati"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Broj_Kredit", Convert.ToInt32(BrDok)))
                End With

                .PostSubReport(CMD4, "sp_PodigniKreditTransakc")

            End If

            ' IspratnicaBezVrednost is "D" only for the dispatch note without value; every other
            ' form passes "N".
            .DevFakt(NazivOE, DatumDog, "", "", TipTrans, DatumDok, PredmetDok, Sifra_Tran, JPKreditor, Sifra_Kor, ImeKor, ImeTran, "", _
                     RE_Mesec2, OE_Izv, ImeOE_OE, TipNaOrg, TipNaOrg2, "", "", "", "", "", CiraNaStranaTmp, "", BrojMagacin, "", 0, Sifra_Val, "", IspratnicaBezVrednost)

            .DogKredit(BrRata, Qualerex, VkupnaGlavnica, VkupnaKamata, PlatenoRati, PlatenoVednas, Kurs)

            .FormatFaktLogo(FntLogoPlus, FntLogoNaz, FntLogoBroevi, FntLogoMail, FntTekst1, FntTekst2, FntTekst3, FntTekst4, _
                            KoordZgol1, KoordZgol2, KoordZgol3, PrBrza, _
                            Koord1, Koord2, Koord3, Koord4, "", LogoPar1, LogoPar2, KoordLogo)

            If KojObrazec = TipObrazec.Faktura Then

                .DogKreditTekst(PatekaTxt1)

            End If

            ' Startuvaj runs after all commands, subreports and formatting values have been set on
            ' the viewer.
            .Startuvaj()

            If EkranPrinter = "E" Or EkranPrinter = "G" Then
                .Show()

            End If

        End With

    End Sub

    Public Shared Sub KontrListPriemOdma(ByVal EkranPrinter As String, ByVal SifOe As String, _
                                       ByVal SifTipDok As String, ByVal BrDok As String, ByVal KojObrazec As TipObrazec, _
                                       ByVal PoOpseg As Boolean, ByVal BrKopii As Integer, _
                                       ByVal ImaDodatnaOdDok As String, _
                                       ByVal IdentifKart As DaNe, Optional ByVal wSpecOzn As String = "",
                                       Optional ByVal wLot As String = "",
                                       Optional ByVal wImeArt As String = "",
                                       Optional ByVal wIsporacatel As String = "",
                                       Optional ByVal wKolic As Decimal = Decimal.Zero,
                                       Optional ByVal wSifArt As String = "",
                                       Optional ByVal wDatum As Date = #1/1/1900#)

        ' This is compared with TekParam.PecCustomPaperSize below, so the custom paper branch runs
        ' only when that setting is True.
        Dim DaCustom As Boolean = True

        ' Only a count of exactly zero stops here. Any other value continues, and is also handed
        ' to CustomPaperPrinter.
        If BrKopii = 0 Then
            Exit Sub
        End If

        Dim cmd3 As New SqlClient.SqlCommand
        Dim cmdMagac As New SqlClient.SqlCommand
        Dim TipTrans, DatumDok, PredmetDok, Sifra_Tran, JPKreditor, Sifra_Kor, ImeKor, ImeTran As String
        Dim RE_Mesec, RE_Mesec2, OE_Izv, ImeOE_OE, TipNaOrg, TipNaOrg2 As String
        Dim FntLogoPlus, FntLogoNaz, FntLogoBroevi, FntLogoMail, FntTekst1, FntTekst2, FntTekst3, FntTekst4 As Font
        Dim KoordZgol1, KoordZgol2, KoordZgol3, Koord1, Koord2, Koord3, Koord4, KoordLogo As Koordinati
        Dim LogoID, BrGrLog, PageWidth, LogoPar1, LogoPar2 As Integer
        Dim PrBrza, RegBrFakt, DBrFakt, RegBrO, TelFakturi, AdresaFakt, BrojMagacin, ImeLog, Sifra_Val, Fak As String
        Dim Greska As Greski
        Dim NazivTipDok, Vlez, Izlez, GrDodatna, TipKonto, TipDok, sufixSeria, IdBarkod, PrikCeni As String
        Dim ColVal() As String
        Dim Kolku, j As Integer
        Const ImeRepobrazecIzvRep As String = "crKontrList"
        Const ImeSPKontrListIzvRep As String = "sp_KontrolenList_Priem"
        Dim ImeRepobrazec As String = ImeRepobrazecIzvRep
        Dim ImeSPKontrList As String = ImeSPKontrListIzvRep
        Dim TipPr As String = "P"
        Dim Adresser As String = ""
        Dim NazvKomp As String = ""
        Dim baz As New BazaOrgEd
        Dim baztd As New BazaTipDok
        Dim Komint As String = ""
        Dim KomBr As String = ""
        Dim SifVal As String = ""
        Dim IznosVal As Decimal = 0
        Dim FraDat As String = "S"
        Dim PrefixSeria As String = ""
        Dim IznosMemioSubRep As Decimal = 0
        Dim IznosStOsnRata As Decimal = 0
        Dim SobirajZbir As String = "N"
        Dim JPSubMati As String = ""
        Dim OznVal As String = ""
        Dim PrCenaSoDDV As String = ""
        Dim TipLogo As String = "L"
        Dim PecBezKontr As String = "N"
        Dim DopTekst As String = ""
        Dim PrDele As String = "N"
        Dim CijFakt As String = ""
        Dim PrSoPop As String = ""
        Dim PrIm1 As String = "N"
        Dim PrIm2 As String = "N"
        Dim PrefFakt As String = ""
        Dim SufFakt As String = ""
        Dim SostojbaBarkod As String = "N"
        Dim PrPriemProdKal As String = ""
        Dim FaktTekst1 As String = ""
        Dim FaktTekst2 As String = ""

        IdBarkod = TekParam.ZemiStr("IDKart_Barkod").Trim
        PrikCeni = TekParam.ZemiStr("TipDok_KList_Ceni").Trim
        ' This turns the comma-separated list of document types into PrikCeni "D" or "N". With
        ' "10,20" and SifTipDok "20", j=0 sets "N", then j=1 matches and sets "D" before Exit For.
        ' An empty setting splits into one empty element, so any non-empty type code ends as "N".
        ColVal = Split(PrikCeni, ",")
        If Not ColVal Is Nothing Then
            Kolku = UBound(ColVal)
            For j = 0 To Kolku
                If SifTipDok = ColVal(j) Then
                    PrikCeni = "D"
                    Exit For
                End If
                PrikCeni = "N"
            Next
        End If

        ' CijFakt and PecBezKontr passed here are read again below, for the report name and for
        ' Fakt and FormatFaktLogo.
        InicParamFaktOdKonfig(TipLogo, PecBezKontr, DopTekst, PrDele, CijFakt, PrSoPop, PrIm1, PrIm2, PrefFakt, SufFakt, FaktTekst1, FaktTekst2, "", "", "")

        Dim NabavnaProcMarza As String = ""
        Dim IznosPLATENOTekst As String = ""
        Dim IdentifIznBukv As String = ""
        Dim IndBrGA As String = "N"
        Dim IdentifKartaOznObr As String = ""

        SifOe = SifOe.Trim
        SifTipDok = SifTipDok.Trim
        BrDok = BrDok.Trim

        ' All three keys must be non-empty after trimming. The message is suppressed during range
        ' printing, as in PecDogKredit.
        If SifOe = "" Or SifTipDok = "" Or BrDok = "" Then
            If PoOpseg = False Then
                Msg.Por("MoraOrgSifBrDok")
            End If
            Exit Sub
        End If

        If baz.Podigni(SifOe, PodigniOpcii.Postoecki, Greska) Then
            IndBrGA = baz.Nabavni
        End If

        ' An unknown document type ends the call with no message, whatever PoOpseg is.
        If baztd.Podigni(SifTipDok, PodigniOpcii.Postoecki, Greska) = False Then
            Exit Sub
        End If
        NazivTipDok = baztd.NaslovKlist

        IdentifKartaOznObr = baztd.Oznaka_Obrazec
        Vlez = baztd.Vl_Izl
        ' An identification card is never produced for a document type whose Vl_Izl is "I".
        If IdentifKart = DaNe.Da AndAlso Vlez = "I" Then
            Exit Sub
        End If

        Izlez = baztd.Sifra_Za
        PrPriemProdKal = ImaDodatnaOdDok.Trim

        ' GrDodatna is assigned only when the extra marker is non-empty. PrPriemProdKal keeps the
        ' trimmed value and drives the checks under Izlez = "3".
        If ImaDodatnaOdDok.Trim <> "" Then
            GrDodatna = ImaDodatnaOdDok
        End If

        ' TipKonto is set only here, so TipKonto = "F" below is true exactly when the form is
        ' Faktura.
        If KojObrazec = TipObrazec.Faktura Then
            TipKonto = "F"

            ImeRepobrazec = ImeRepobrazecIzvRep & CijFakt.Trim
            FraDat = Konv.ObjVoStr(TekParam.FraPodr)
            PrefixSeria = TekParam.PrefixFri
            sufixSeria = TekParam.SufixFri
        End If

        ' This runs after the invoice branch, so the card report replaces even an invoice report
        ' name chosen above.
        If IdentifKart = DaNe.Da Then
            ImeRepobrazec = "crIdentifKart"
            NazivTipDok = "IDENTIFIKACIONA KARTICA ZA MATERIJAL"
        End If

        ' For example, an empty prefix, SifOe "1", SifTipDok "20", BrDok "55" and no suffix give
        ' "BR. 1-20/55". For other forms sufixSeria is Nothing, which & joins as empty text.
        KomBr = "BR. " & PrefixSeria & SifOe.Trim & "-" & SifTipDok.Trim & "/" & BrDok & sufixSeria

        With cmd3
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_KontrolenList_Priem_Odma"

            .Parameters.Clear()
            ' Empty filters and a zero quantity are sent as DBNull. The date is always sent, and
            ' when the caller gives none it defaults to 1/1/1900.
            .Parameters.Add(New SqlClient.SqlParameter("@SpecOzn", IIf(wSpecOzn = "", DBNull.Value, wSpecOzn)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", IIf(SifOe = "", DBNull.Value, SifOe)))
            .Parameters.Add(New SqlClient.SqlParameter("@Lot", IIf(wLot = "", DBNull.Value, wLot)))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeArt", IIf(wImeArt = "", DBNull.Value, wImeArt)))
            .Parameters.Add(New SqlClient.SqlParameter("@Isporacatel", IIf(wIsporacatel = "", DBNull.Value, wIsporacatel)))
            .Parameters.Add(New SqlClient.SqlParameter("@Kolic", IIf(wKolic = 0, DBNull.Value, wKolic)))
            .Parameters.Add(New SqlClient.SqlParameter("@SifArt", IIf(wSifArt = "", DBNull.Value, wSifArt)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum", Konv.ObjVoDate(wDatum)))
            ' For document types whose Sifra_Za is "3", the marker must agree with the form group.
            ' Output forms reject "P", and receipt forms reject "D". Both show a message and
            ' return before any report is created.
            If Izlez = "3" Then
                If KojObrazec = TipObrazec.Faktura Or KojObrazec = TipObrazec.IspratnicaBezVrednost Or
                    KojObrazec = TipObrazec.IspratnicaSoVrednost Or KojObrazec = TipObrazec.Trebuvanje Then
                    If PrPriemProdKal = "P" Then
                        Msg.Por("SamoPriemKalk")
                        Exit Sub
                    End If
                End If
                If KojObrazec = TipObrazec.Kalkulacija OrElse _
                    KojObrazec = TipObrazec.PList OrElse KojObrazec = TipObrazec.PLT OrElse KojObrazec = TipObrazec.Priemnica Then
                    If PrPriemProdKal = "D" Then
                        Msg.Por("SamoIspFakt")
                        Exit Sub
                    End If
                End If
            End If

        End With

        ' Header, fonts, coordinates and LogoID are loaded only for invoices and dispatch notes. For
        ' other forms they keep their defaults, so LogoID stays 0.
        If TipKonto = "F" Or KojObrazec = TipObrazec.IspratnicaBezVrednost Or
            KojObrazec = TipObrazec.IspratnicaSoVrednost Then
            TipDok = "KL"

            ' Unlike PecDogKredit, this passes the real document type code with "KL", so the
            ' header can differ by document type.
            NajdiPodZaDok(TipDok, _
                         Convert.ToInt32(SifOe), _
                         Convert.ToInt32(SifTipDok), _
                         TipTrans, _
                        DatumDok, _
                        PredmetDok, _
                        Sifra_Tran, _
                        JPKreditor, _
                        Sifra_Kor, _
                        ImeKor, _
                        ImeTran, _
                        RE_Mesec, _
                        RE_Mesec2, _
                        OE_Izv, _
                        ImeOE_OE, _
                        TipNaOrg, TipNaOrg2, _
                        FntLogoPlus, FntLogoNaz, FntLogoBroevi, FntLogoMail, FntTekst1, FntTekst2, FntTekst3, FntTekst4, _
                        KoordZgol1, KoordZgol2, KoordZgol3, _
                        LogoID, PrBrza, _
                        RegBrFakt, DBrFakt, _
                        RegBrO, _
                        TelFakturi, AdresaFakt, _
                        BrGrLog, PageWidth, BrojMagacin, _
                        Koord1, Koord2, Koord3, Koord4, _
                        ImeLog, Sifra_Val, LogoPar1, LogoPar2, Fak, KoordLogo, _
                        "", "", "", "", "", "")

            ' A non-empty IDKart_Barkod setting replaces the currency code from the header. That
            ' value then reaches Fakt as its Sifra_Val argument.
            If IdBarkod <> "" Then
                Sifra_Val = IdBarkod
            End If
        End If


        Dim saver As New IzvPreglMater(ImeRepobrazec, ImeSPKontrList, NazivTipDok, Adresser, NazvKomp)
        saver.Text = NazivTipDok
        saver.OutPutNa = EkranPrinter
        saver.Orientacija = TipPr
        ' With custom paper enabled, CustomPaperPrinter receives the unit and document type and
        ' supplies the printer and paper size for the viewer. BrKopii is passed to it as well,
        ' before KolkuKopii is set from it below.
        If TekParam.PecCustomPaperSize = DaCustom Then

            Dim Printer As String
            Dim PaperSize As String

            Printer = ""
            PaperSize = ""

            Call UnvFunkcii.CustomPaperPrinter(SifOe, SifTipDok, PaperSize, Printer, BrKopii)
            saver.CustomPrn = Printer
            saver.PaperFormat = PaperSize

        End If
        ' For an Integer, Nothing means 0, so this is a check against zero.
        If BrKopii <> Nothing Then
            saver.KolkuKopii = BrKopii
        End If

        ' cmd3 is passed as built above, whether or not the header branch ran.
        saver.PostTekRep(cmd3)

        ' This uses the same three forms as the header branch, so LogoID and the fonts are filled
        ' in whenever they are used here.
        If KojObrazec = TipObrazec.Faktura Or KojObrazec = TipObrazec.IspratnicaBezVrednost Or
            KojObrazec = TipObrazec.IspratnicaSoVrednost Then

            With cmdMagac
                .Connection = cn
                .CommandTimeout = 50
                ' This Logo query differs from the one in PecDogKredit: it reads PrikTezina
                ' instead of DopTekst, and it uses a fixed 50-second timeout.
                .CommandText = "Select Picture, PrikPakuv, PrikKomint, AltSifArt, AltImeArt, " & _
              "DecKolic, DecCena, Kasa, IznSoBukvi, PrikSubPoTarifi, MemoGore, MemoDolu, " & _
              "PresmPak, PrikNeispArt, PrikKontrBr, PrikVremePec, PrikTezina from Logo where LogoID=" & _
              CStr(LogoID)
            End With

            saver.PostSubReport(cmdMagac, "Logo")
            saver.Fakt(KomBr.Trim, SifVal.Trim, IznosVal, Komint.Trim, FraDat, IznosMemioSubRep, SobirajZbir, KojObrazec, _
                       TipTrans, DatumDok, PredmetDok, Sifra_Tran, JPKreditor, Sifra_Kor, ImeKor, ImeTran, JPSubMati, _
                       RE_Mesec2, OE_Izv, ImeOE_OE, TipNaOrg, TipNaOrg2, IznosStOsnRata, NabavnaProcMarza, PrCenaSoDDV, BrojMagacin, _
                       IznosPLATENOTekst, IdentifIznBukv, PecBezKontr, OznVal, SostojbaBarkod, Sifra_Val, "")

            saver.FormatFaktLogo(FntLogoPlus, FntLogoNaz, FntLogoBroevi, FntLogoMail, FntTekst1, FntTekst2, FntTekst3, FntTekst4, _
                                 KoordZgol1, KoordZgol2, KoordZgol3, PrBrza, Koord1, Koord2, Koord3, Koord4, _
                                 PecBezKontr, LogoPar1, LogoPar2, KoordLogo)
            ' PrikCeni is the "D"/"N" flag worked out from the TipDok_KList_Ceni list at the
            ' start.
            saver.PrikCena(PrikCeni)
            If IdentifKart = DaNe.Da Then
                ' The form marker is applied only to identification cards. It comes from the
                ' document type's Oznaka_Obrazec.
                saver.OznObr(IdentifKartaOznObr)
            End If

        End If

        ' For forms outside the three handled above, the viewer starts with only the main command
        ' and its title, without Logo, Fakt or formatting.
        saver.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            saver.Show()
        End If

    End Sub

End Class
