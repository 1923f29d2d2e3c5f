' Builds and outputs one report, by default crTovarenList, for the document keyed by SifOrgEd,
' SifTipDok and BrDok. It checks the document's Likvid mark and then reads the header through
' CmdMatDok. Next it resolves the customer, recipient and carrier text blocks and the document
' number shown on the report. It then reuses CmdMatDok for the item procedure and hands everything
' to an IzvPreglMater object along with several subreports. The header reader must be closed
' before any other command runs on the shared connection cn. The Decimali flag is decided in
' stages, and the packaging and serial subreports can still change it just before Fakt is called.
Partial Public Class IzvMater

    ''' <summary>
    ''' Several cases end without output: fewer than one copy, a Likvid mark of "M", a missing key
    ''' without PoOpseg, an unknown document type, no header row, or a recipient filter that doesn't
    ''' match. When a key part is empty and PoOpseg is True, the method ends silently, because all
    ''' report work sits in the Else branch.
    ''' </summary>
    Public Shared Sub TovarenList(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal SifTipDok As String, ByVal BrDok As String, ByVal SegaIgraOrgEdPrima As String, ByVal PoOpseg As Boolean, ByVal BrojNaKopii As Integer, ByVal DaliRazdrobi As DaNe, ByVal DaliPecKomint As DaNe)
        ' Napravil stays True throughout. It only serves as the value compared with the
        ' empty-table checks of the packaging and serial subreports.
        Dim Napravil As Boolean = True
        ' Zero or negative copy counts stop before any database work is done.
        If BrojNaKopii < 1 Then Exit Sub

        Dim OznakaKupacAdresa, PodDAdresa, DdvKasaOpc, AlternKatBroj, PodDBroj, AltKolicDali, PodDTelefon, AmbalOdDok, NazPrevoznik, PodDKurs, KalkSoNiza, KotaZa, KodNaBrojNar, PodNaslovno As String
        Dim TezinaAmbForma As Decimal
        Dim ProgramOzn, CijaFaktNizaOrgEd, CijaFaktOrgEd As String
        Dim CmdLogo As SqlClient.SqlCommand
        Dim CmdMatDok As SqlClient.SqlCommand = New SqlClient.SqlCommand
        Dim CmdPrevoznik As SqlClient.SqlCommand = New SqlClient.SqlCommand
        CmdLogo = New SqlClient.SqlCommand
        Dim DaliTezinaAmb, DaliPecLogo, DaliDev, IskPoFakTip, TipDokOzn, DaliIspratiAkoImaNZal As String
        Dim DaliZbirna As DaNe
        Dim Danocen As String
        Dim Datum As DateTime
        Dim VaznostDo, DatumStr, DatumIspor, DaliPecKontrBr, PodDOznaka As String
        Dim PodDBrKol, PodDBrRed, DokrId As Integer
        Dim ProcMarzaGratisApp As Decimal
        Dim PodDBrData As String
        Dim FontTekst, FontPotpis, FontStavki, FontMesto, FontNaziv, FontPodNaslov, FontAdresa, FontNaslov As System.Drawing.Font
        Dim TekRepDoc As IzvPreglMater
        Dim BelESIdent As String
        Dim IDLogo As Integer
        Dim OznakaKupacNaziv, NazivOrgEd, PodDNazivPartner As String
        Dim RokVaznost As Integer
        Dim OznakaKupacObj, SegaMat As String
        Dim GotovinaKasa As Decimal
        Dim PodDFaks As String
        Dim DDVKasa As Decimal
        Dim KojaSmetka, PrimacNaziv, KontaktKupac As String
        Dim KoordNaslov, KoordKupac, KoordDatum, KoordBroj, KoordPotpis, KoordAdresa, KoordNaziv, KoordMesto As Koordinati
        Dim MatBrKup, OznakaKupacPS, OtpremiZaMesto, OznakaKupacMesto, AdresaMestoKupOtpremnica, PodDMesto, OtpremiNaMesto As String
        Dim TekBazaOrgEd As BazaOrgEd
        Dim TekBazaTipDok As BazaTipDok
        Dim PrebijOEkup, TitlulnaStrana, SpremilKor, SegaRegVozila, PodTekstOpisIspr, PodTekstOpis, DaliNabavni As String
        Dim Greska As Greski
        Dim OznakaObrazec, PodDTekst1, SegaFraPodr, ZaFirmaPrimacAdresa, PrefixPodr, SegaPlac, DaliAmbPoDok, PodDTekst2, PodDBanka, PodDSmetka, DaliKontrolen, DaliPecPotpis, PodDEmail As String
        Dim TekZemi As Zemi
        Dim Decimali, RokPlakjanje, DaliNaslovVoStav, ImaOdPrimacL, OESoOmloz, SegaZa, SpecFra, OznakaKupac As String
        Dim SifraObjKupac As Integer
        Dim SegaPat, OEPrimac, OrgEzma, CmdStavZaDokPO, CmdStavZaDokProc As String
        ' The default report name is replaced by "crFakturaVoz" plus ProgramOzn for form "V". It
        ' is replaced by "crTovarenListTAmb" when DajTezAmb is "D", and that later assignment wins
        ' over the form "V" name.
        Dim ReportName As String = "crTovarenList"
        ' CmdStavZaDokPO is the item procedure run on CmdMatDok, with summary and serial variants.
        ' CmdStavZaDokProc is the name passed to the IzvPreglMater constructor and changes only
        ' for form "V".
        CmdStavZaDokPO = "sp_StavkiPoDok"
        CmdStavZaDokProc = "sp_StavkiPoDok"
        TitlulnaStrana = resOpisi.GetStrRob("naslov_tov_list")
        PrimacNaziv = "" : NazPrevoznik = ""
        TekBazaOrgEd = New BazaOrgEd
        TekBazaTipDok = New BazaTipDok
        OznakaKupacNaziv = "" : OznakaKupacAdresa = "" : OznakaKupacPS = "" : OznakaKupacObj = "" : PodNaslovno = "" : SegaMat = ""
        Dim PodDNapomena As String
        Dim MarzaGratisVoApp As String = ""
        ProcMarzaGratisApp = 0 : VaznostDo = "" : SegaPlac = "" : SegaFraPodr = "S" : PrefixPodr = ""
        PrebijOEkup = "N" : IskPoFakTip = "N" : KojaSmetka = ""
        Dim PodDValuta, SegObrKonv, SpecFormaPec, PodDDrzava, Spremil, SufixPodr, PlatenoDo As String
        Dim TabPod As SqlClient.SqlDataReader
        Dim PodDDatNaStav, PodDVreme, PodDKasa, PodDrugaP, PodDNazivDrugaP, PodDAdresaDrugaP, PodDZiro As String
        Dim TekstPosleTabela As String = ""
        Dim TekstPredTabela As String = ""
        DaliPecPotpis = "N" : DaliPecLogo = "N" : DaliNaslovVoStav = "N" : ProgramOzn = "" : DdvKasaOpc = ""
        TekZemi = New Zemi
        Dim TelefonKupac, PodDPosta As String
        Dim TezinaAmbLista As Decimal
        Dim InitKonStrPorak As String
        Dim PodDGore, PodDLevo As Integer
        Dim VlIzl As String = ""
        DaliIspratiAkoImaNZal = "N" : DaliKontrolen = "N" : Decimali = "N" : ImaOdPrimacL = "" : OESoOmloz = ""
        DaliPecKontrBr = "" : NazivOrgEd = "" : Danocen = "" : KontaktKupac = "" : DaliDev = "N" : AlternKatBroj = ""
        Dim ZbirnaFaktGrpStr As String
        Dim CmdNeisporArt, CmdAmbalaza, CmdSerKlas As SqlClient.SqlCommand

        ' The "N" and empty defaults set above stand unless this configuration call changes them.
        ' The empty-string arguments fill slots this report does not use.
        InicParamFaktOdKonfig("", DaliPecPotpis, DaliPecLogo, DaliNaslovVoStav, ProgramOzn, "", "", DdvKasaOpc, "", DaliIspratiAkoImaNZal, DaliPecKontrBr, "", "", "", "")
        SpremilKor = "" : SegaRegVozila = "" : DaliNabavni = "N" : DatumStr = "" : BelESIdent = "" : RokPlakjanje = ""
        TelefonKupac = "" : OznakaKupac = "" : SpecFormaPec = "" : PodDDrzava = "" : DaliZbirna = DaNe.Ne : OEPrimac = ""
        ZbirnaFaktGrpStr = TekParam.ZemiStr("ZbirnaFakt_Grp")
        AmbalOdDok = TekParam.ZemiStr("AmbalPoDok").Trim
        DaliAmbPoDok = TekParam.ZemiStr("PrikAmbal").Trim
        OznakaObrazec = "" : SegObrKonv = "" : SifraObjKupac = 0 : MatBrKup = ""
        CijaFaktOrgEd = TekParam.ZemiStr("CijaFakt_OrgEd").Trim
        CijaFaktNizaOrgEd = TekParam.ZemiStr("CijaFakt_NizaOrgEd").Trim
        OtpremiZaMesto = "" : OtpremiNaMesto = "" : AdresaMestoKupOtpremnica = "" : OznakaKupacMesto = "" : SegaPat = ""
        GotovinaKasa = 0 : DDVKasa = 0
        DaliTezinaAmb = TekParam.ZemiStr("DajTezAmb").Trim
        TezinaAmbForma = 0 : TezinaAmbLista = 0
        AltKolicDali = "" : ZaFirmaPrimacAdresa = "" : Spremil = "" : KotaZa = "" : KodNaBrojNar = "" : DatumIspor = ""

        ' Trimming the keys lets the empty checks and the later Convert calls see the bare values.
        SifOrgEd = SifOrgEd.Trim : SifTipDok = SifTipDok.Trim : BrDok = BrDok.Trim
        ' The document's Likvid mark: "M" while it waits to be liquidated.
        With New SqlClient.SqlCommand("SELECT Likvid FROM Dokr WHERE Sifra_oe = @Sifra_OE AND Sifra_dok = @Sifra_Dok AND Broj_dok = @Broj_Dok", modPrv.cn)
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.TxtVoInt(SifOrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Konv.TxtVoInt(SifTipDok)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Konv.TxtVoInt(BrDok)))
            TipDokOzn = Konv.ObjVoStr(.ExecuteScalar)
        End With
        If TipDokOzn = "M" Then Msg.Por("DokNeLikvid") : Exit Sub
        KalkSoNiza = TekParam.ZemiStr("Dali_SodrziEd")
        ' Decimali starts as "N" and ends up passed to Fakt. Splitting sets it to "D" here, and a
        ' non-empty Dali_SodrziEd can replace that below. For example, with splitting requested,
        ' "X" gives "X", while "" or "D" leaves "D".
        If DaliRazdrobi = DaNe.Da Then Decimali = "D"
        ' For SOLROZO, document types 85 and 86 force "D" even when no splitting is requested. In
        ' that case the Dali_SodrziEd replacement below does not apply.
        If ProgramOzn = "SOLROZO" Then
            If SifTipDok = "85" OrElse SifTipDok = "86" Then
                Decimali = "D"
            End If
        End If
        ' This runs after the SOLROZO check. When splitting is requested, a non-empty
        ' Dali_SodrziEd other than "D" replaces the "D" set above.
        If DaliRazdrobi = DaNe.Da AndAlso Not KalkSoNiza = "" AndAlso Not KalkSoNiza = "D" Then Decimali = KalkSoNiza

        ' Or evaluates all three tests. Any single empty key part sends control here.
        If SifOrgEd = "" Or SifTipDok = "" Or BrDok = "" Then
            If Not PoOpseg Then
                Msg.Por("MoraOrgSifBrDok")
                Exit Sub
            End If
        Else
            ' An unknown unit does not stop printing: DaliNabavni stays "N", and NazivOrgEd and
            ' AltKolicDali stay empty. An unknown document type on the next line does end the
            ' method.
            If TekBazaOrgEd.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) Then
                DaliNabavni = TekBazaOrgEd.Nabavni
                NazivOrgEd = TekBazaOrgEd.ImeOE
                AltKolicDali = TekBazaOrgEd.AltKolicDali
            End If
            If Not TekBazaTipDok.Podigni(SifTipDok, PodigniOpcii.Postoecki, Greska) Then Exit Sub
            ' A Dali_Accru of "D" switches to the summary variants. These are sp_PodigniDokrZbSite
            ' for the header and sp_StavkiPoDokZbirna for the items. The weight and recipient
            ' parameters and the second customer name line are then left out.
            If TekBazaTipDok.Dali_Accru = "D" Then
                CmdStavZaDokPO = "sp_StavkiPoDokZbirna"
                DaliZbirna = DaNe.Da
            End If
            OznakaObrazec = TekBazaTipDok.Oznaka_Obrazec
            DaliDev = TekBazaTipDok.Dev
            SegObrKonv = TekBazaTipDok.Obrazec
            SegaZa = TekBazaTipDok.Sifra_Za
            ' A Sifra_Za of "1" does nothing extra. A value of "2" shows the NeIspFakt message,
            ' but printing still continues.
            If SegaZa = "1" Then
            ElseIf SegaZa = "2" Then
                Msg.Por("NeIspFakt")
            End If
            ' CijaFaktOrgEd keeps its value only when SifOrgEd equals one comma-separated entry
            ' exactly. For example, the list "1,5" keeps it for unit "5", but the list "1, 5" does
            ' not, because entries are not trimmed. An empty list always clears it.
            If Not CijaFaktNizaOrgEd = "" Then
                If Not Array.IndexOf(CijaFaktNizaOrgEd.Split(","c), SifOrgEd) >= 0 Then CijaFaktOrgEd = ""
            Else
                CijaFaktOrgEd = ""
            End If

            ' SpecFra is fixed at "F". SegaFraPodr can still be replaced by PlatenoDo after
            ' NajdiPodZaDok.
            SpecFra = "F" : SegaFraPodr = ObjVoStr(TekParam.FraPodr) : PrefixPodr = TekParam.PrefixFri : SufixPodr = TekParam.SufixFri
            With CmdMatDok
                ' The same command object first returns the header. It then gets the item
                ' procedure text and parameters, and is finally handed to PostTekRep as the main
                ' data source.
                .Connection = cn : .CommandTimeout = TekOpc.TimeOutGolem : .CommandType = CommandType.StoredProcedure
                If DaliZbirna = DaNe.Da Then
                    .CommandText = "sp_PodigniDokrZbSite"
                Else
                    .CommandText = "sp_PodigniDokrSite"
                End If

                .Parameters.Clear()
                ' Convert.ToInt16 throws on non-numeric text or values above 32767, so unit and
                ' type codes must fit. The document number uses Int32.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))
                If DaliZbirna = DaNe.Ne Then
                    ' The weight flag is sent only for non-summary documents and only when
                    ' DajTezAmb is "D".
                    If DaliTezinaAmb = "D" Then .Parameters.Add(New SqlClient.SqlParameter("@DajTezinaAmb", DaliTezinaAmb))
                End If
                TabPod = .ExecuteReader
                ' Finally closes the reader on every path, including the Exit Sub on the recipient
                ' filter. Closing it again after the explicit Close calls has no further effect.
                Try
                If TabPod.Read() Then
                    ' Sifra_Prev becomes OEPrimac and drives the carrier lookup further down.
                    OznakaKupac = ObjVoStr(TabPod("Sifra_Kup")) : OEPrimac = ObjVoStr(TabPod("Sifra_Prev"))
                    VlIzl = ObjVoStr(TabPod("VlIzl")) : OtpremiZaMesto = ObjVoStr(TabPod("MestoIsporaka"))
                    OtpremiNaMesto = OtpremiZaMesto
                    ' A null Sifra_prim means no recipient unit. Both values then stay empty, and
                    ' the item procedure later receives DBNull for @Sifra_Prim and @Imadodatna.
                    If TabPod("Sifra_prim") Is DBNull.Value Then
                        OESoOmloz = "" : ImaOdPrimacL = ""
                    Else
                        OESoOmloz = Convert.ToString(TabPod("Sifra_prim")) : ImaOdPrimacL = Convert.ToString(TabPod("Imadodatna"))
                    End If
                    KojaSmetka = ObjVoStr(TabPod("KojaSmetka"))
                    TekstPredTabela = ObjVoStr(TabPod("TekstPred")) : TekstPosleTabela = ObjVoStr(TabPod("TekstPosle"))
                    Spremil = ObjVoStr(TabPod("Spremil"))
                    If Not Spremil.Trim = "" Then SpremilKor = resOpisi.GetStrRob("fa-spremil") & Spremil
                    ' For example, Sifra_OeNar 2, Sifra_Nar 10 and Broj_Nar 345 give KotaZa
                    ' "2-10/345" and KodNaBrojNar "210345".
                    KotaZa = ObjVoStr(TabPod("Sifra_OeNar")) & "-" & ObjVoStr(TabPod("Sifra_Nar")) & "/" & ObjVoStr(TabPod("Broj_Nar"))
                    KodNaBrojNar = Replace(KotaZa, "-", "") : KodNaBrojNar = Replace(KodNaBrojNar, "/", "")
                    BelESIdent = ObjVoStr(TabPod("Identif_Br")).Trim
                    DokrId = ObjVoInt(TabPod("DokrId"))
                    SpecFormaPec = ObjVoStr(TabPod("Spec_Forma_Pec"))
                    If DaliZbirna = DaNe.Ne Then
                        If DaliTezinaAmb = "D" Then TezinaAmbForma = ObjVoDec(SpecFormaPec)
                    End If
                    PodTekstOpis = ObjVoStr(TabPod("Opis")) : PodTekstOpisIspr = ObjVoStr(TabPod("Opis_Ispratnici"))
                    Danocen = ObjVoStr(TabPod("Danocen")).Trim
                    AlternKatBroj = ObjVoStr(TabPod("AltBroj")).Trim
                    MatBrKup = ObjVoStr(TabPod("MatBr")).Trim
                    ' A non-empty registration number gets a leading space and the fa-matbr label,
                    ' so it can follow other text directly.
                    If Not MatBrKup = "" Then MatBrKup = " " & resOpisi.GetStrRob("fa-matbr") & MatBrKup
                    KontaktKupac = ObjVoStr(TabPod("Kontakt")).Trim
                    If DaliZbirna = DaNe.Ne Then
                        If DaliTezinaAmb = "D" Then TezinaAmbLista = ObjVoDec(TabPod("TezinaAmb"))
                    End If
                    ' ImeKup becomes the first name line. ImeKup2 is added as a second line only
                    ' for non-summary documents.
                    If Not Convert.ToString(TabPod("ImeKup")).Trim = "" Then OznakaKupacNaziv = Convert.ToString(TabPod("ImeKup")).Trim
                    If DaliZbirna = DaNe.Ne Then
                        If Not ObjVoStr(TabPod("ImeKup2")).Trim = "" Then OznakaKupacNaziv = OznakaKupacNaziv & vbNewLine & ObjVoStr(TabPod("ImeKup2")).Trim
                    End If
                    If Not Convert.ToString(TabPod("Adresa")).Trim = "" Then OznakaKupacAdresa = Convert.ToString(TabPod("Adresa"))
                    If Not Convert.ToString(TabPod("SMesto")).Trim = "" Then OznakaKupacMesto = Convert.ToString(TabPod("SMesto")).Trim
                    ' The postal code and place are joined with two spaces and trimmed. For
                    ' example, "1000" and "Town" give "1000  Town", and "1000" with an empty place
                    ' gives "1000".
                    If Not (Convert.ToString(TabPod("Posta")).Trim = "") Or Not (Convert.ToString(TabPod("SMesto")).Trim = "") Then
                        OznakaKupacPS = (Convert.ToString(TabPod("Posta")).Trim & "  " & Convert.ToString(TabPod("SMesto")).Trim).Trim
                    End If
                    ' When the customer has an object, its name, address and place form separate
                    ' lines. The object place also becomes the ship-to place chosen further down.
                    If Not TabPod("Sifra_Obj") Is DBNull.Value Then
                        SifraObjKupac = ObjVoInt(TabPod("Sifra_Obj"))
                        OznakaKupacObj = Convert.ToString(TabPod("ImeObj")).Trim
                        If Not Convert.ToString(TabPod("OAdresa")).Trim = "" Then OznakaKupacObj = OznakaKupacObj & vbNewLine & Convert.ToString(TabPod("OAdresa")).Trim
                        If Not Convert.ToString(TabPod("OSMesto")).Trim = "" Then
                            OznakaKupacObj = OznakaKupacObj & vbNewLine & Convert.ToString(TabPod("OSMesto")).Trim
                            AdresaMestoKupOtpremnica = Convert.ToString(TabPod("OSMesto")).Trim
                        End If
                    End If
                    TelefonKupac = ObjVoStr(TabPod("Telefon"))
                    Datum = Convert.ToDateTime(TabPod("Datum_Dok"))
                    ' Rok is added as days to Datum_Dok. Convert.ToInt16 throws if Rok is null or
                    ' outside the Int16 range.
                    VaznostDo = Format(DateAdd(DateInterval.Day, Convert.ToInt16(TabPod("Rok")), Datum), "dd/MM/yyyy")
                    RokVaznost = ObjVoInt(TabPod("Rok"))
                    SegaPat = ObjVoStr(TabPod("Sifra_Pat")).Trim
                    ' The number shown depends on these flags. Take PrefixPodr "", unit 5, type
                    ' 20, number 123 and SufixPodr "". That gives "5-20/123". Flag "A" with
                    ' AltBroj "X9" shows "X9" and keeps "5-20/123" in SegaMat. SOLROZO unit 5 with
                    ' Sifra_Pat "P1" gives "P1-20/123". Flag "D" shows only "123".
                    If Not (DaliNaslovVoStav = "D") Then
                        PodNaslovno = PrefixPodr & SifOrgEd.Trim & "-" & SifTipDok.Trim & "/" & BrDok & SufixPodr
                        If DaliNaslovVoStav = "A" AndAlso Not AlternKatBroj = "" Then
                            SegaMat = PrefixPodr & SifOrgEd.Trim & "-" & SifTipDok.Trim & "/" & BrDok & SufixPodr
                            PodNaslovno = AlternKatBroj
                        End If
                        If ProgramOzn = "SOLROZO" AndAlso SifOrgEd.Trim = "5" AndAlso Not SegaPat = "" Then
                            PodNaslovno = SegaPat.Trim & "-" & SifTipDok.Trim & "/" & BrDok
                        End If
                        ' SpecFra is always "F" at this point. For KAV this restores the
                        ' standard number and overrides the "A" alternative number and the
                        ' SOLROZO form.
                        If ProgramOzn = "KAV" AndAlso SpecFra = "F" Then PodNaslovno = PrefixPodr & SifOrgEd.Trim & "-" & SifTipDok.Trim & "/" & BrDok & SufixPodr
                    Else
                        PodNaslovno = BrDok
                    End If
                    MarzaGratisVoApp = Convert.ToString(TabPod("Marza"))
                    ProcMarzaGratisApp = ObjVoDec(TabPod("Toc200"))
                    ' The Rok column is read again as text to fill the %r placeholder. The %i
                    ' placeholder takes the Toc200 percentage.
                    RokPlakjanje = ObjVoStr(TabPod("Rok"))
                    If Not TekstPosleTabela = "" Then
                        ' For example, "Pay in %r days" with Rok 15 becomes "Pay in 15 days".
                        TekstPosleTabela = Replace(TekstPosleTabela, "%r", RokPlakjanje)
                        TekstPosleTabela = Replace(TekstPosleTabela, "%i", ObjVoStr(ProcMarzaGratisApp))
                    End If
                    OrgEzma = Convert.ToString(TabPod("Sifra_za"))
                    GotovinaKasa = ObjVoDec(TabPod("Kasa"))
                    DDVKasa = ObjVoDec(TabPod("KasaPoDDV"))
                    ' The delivery date is formatted only when present, and it uses dots, unlike
                    ' the slash format used for the other dates.
                    If Not ObjVoStr(TabPod("Datum_Ispor")) = "" Then DatumIspor = Format(TabPod("Datum_Ispor"), "dd.MM.yyyy")
                    ' The reader is closed before the carrier command or anything else uses the
                    ' same connection.
                    TabPod.Close()

                    ' With Sifra_za "3" and a requested recipient SegaIgraOrgEdPrima, a document
                    ' for a different recipient ends here without output.
                    If OrgEzma = "3" AndAlso Not SegaIgraOrgEdPrima = "" AndAlso Not OESoOmloz = SegaIgraOrgEdPrima Then Exit Sub
                    ' Each non-empty part gets a leading line break. As a result, PrimacNaziv
                    ' stacks name, address and postal code with place, with blank parts left out.
                    If Not OznakaKupacAdresa.Trim = "" Then OznakaKupacAdresa = vbNewLine & OznakaKupacAdresa.Trim
                    If OznakaKupacPS.Trim > "" Then OznakaKupacPS = vbNewLine & OznakaKupacPS.Trim
                    PrimacNaziv = OznakaKupacNaziv & OznakaKupacAdresa & OznakaKupacPS
                    ' The ship-to place prefers the object's place over the customer's own place.
                    If Not AdresaMestoKupOtpremnica = "" Then
                        OtpremiZaMesto = AdresaMestoKupOtpremnica
                    Else
                        OtpremiZaMesto = OznakaKupacMesto
                    End If
                    DatumStr = Convert.ToString(Format(Datum, "dd/MM/yyyy")).Trim
                Else
                    ' When no header row is found, the NemaDok message appears only when not
                    ' printing by range. Otherwise the method ends silently.
                    If Not PoOpseg Then Msg.Por("NemaDok")
                    TabPod.Close() : Exit Sub
                End If
                Finally
                    TabPod.Close()
                End Try

                ' The serial item procedure replaces any earlier choice, including the summary
                ' one, when serial numbers are enabled and the form is "V".
                If TekParam.MatDokSoSerBr = "D" AndAlso SpecFormaPec = "V" Then CmdStavZaDokPO = "sp_StavkiPoDok_Ser"
                .CommandText = CmdStavZaDokPO
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))
                ' Recipient parameters go only to the non-summary procedures. The recipient code
                ' must fit Int16.
                If DaliZbirna = DaNe.Ne Then
                    If OESoOmloz = "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", DBNull.Value))
                        .Parameters.Add(New SqlClient.SqlParameter("@Imadodatna", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", Convert.ToInt16(OESoOmloz)))
                        .Parameters.Add(New SqlClient.SqlParameter("@Imadodatna", ImaOdPrimacL))
                    End If
                End If

                ' The customer code is sent only when the header supplied one.
                If Not OznakaKupac = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", OznakaKupac))
                ' For vehicle form "V" the report name is built from the program tag. For
                ' example, ProgramOzn "QUALEREX" gives "crFakturaVozQUALEREX".
                If SpecFormaPec = "V" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@SpecFra", "V"))
                    If TekParam.MatDokSoSerBr = "D" Then
                        ' Empty vehicle serial or article values are sent as DBNull.
                        .Parameters.Add(New SqlClient.SqlParameter("@KontrSer", IIf(KontrSerVozilo = "", DBNull.Value, KontrSerVozilo)))
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", IIf(SifArtVozilo = "", DBNull.Value, SifArtVozilo)))
                    End If
                    CmdStavZaDokProc = "sp_StavkiPoDok_V"
                    ReportName = "crFakturaVoz" & ProgramOzn
                ElseIf Not TekParam.PrefixForsSer = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@SpecFra", "S"))
                End If
            End With

            ' Without a carrier code the lookup is skipped, so NazPrevoznik and SegaRegVozila stay
            ' empty.
            If OEPrimac.Trim = "" Then GoTo PreskokPodPrimac
            With CmdPrevoznik
                .Connection = cn : .CommandTimeout = TekOpc.TimeOutStd() : .CommandType = CommandType.StoredProcedure : .CommandText = "sp_PodigniMatic"
                .Parameters.Clear() : .Parameters.Add(New SqlClient.SqlParameter("@Sifra", OEPrimac)) : .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "Prevoznik"))
                TabPod = .ExecuteReader
                If TabPod.Read() Then
                    ' The carrier block is the name, then the address line when present. The next
                    ' line adds postal code and place.
                    NazPrevoznik = Convert.ToString(TabPod("ImePrev")).Trim : ZaFirmaPrimacAdresa = Convert.ToString(TabPod("Adresa")).Trim : If Not ZaFirmaPrimacAdresa = "" Then NazPrevoznik = NazPrevoznik & vbNewLine & ZaFirmaPrimacAdresa
                    ' The post and place line always contains the two-space separator, so it is
                    ' always added. When both parts are blank, the trailing whitespace is removed
                    ' by the Trim at the constructor call.
                    ZaFirmaPrimacAdresa = Convert.ToString(TabPod("Posta")).Trim & "  " & Convert.ToString(TabPod("Smesto")).Trim : If Not ZaFirmaPrimacAdresa = "" Then NazPrevoznik = NazPrevoznik & vbNewLine & ZaFirmaPrimacAdresa
                    SegaRegVozila = Convert.ToString(TabPod("Vozilo")).Trim
                End If
            End With : TabPod.Close()
PreskokPodPrimac:

            If OrgEzma = "3" AndAlso Not SegaIgraOrgEdPrima = "" AndAlso Not OESoOmloz = SegaIgraOrgEdPrima Then Exit Sub
            ' A document with no customer and Sifra_za "3" shows the recipient unit code and name
            ' instead. These are followed by the unit's delivery place or, if that is blank,
            ' TekParam.MestoPret. This replaces PrimacNaziv.
            If OznakaKupac = "" AndAlso OrgEzma = "3" Then
                With TekBazaOrgEd
                    If .Podigni(OESoOmloz, PodigniOpcii.Postoecki, Greska) Then
                        PrimacNaziv = .Sifra_OE & " " & .ImeOE
                        If Not .MestoIsporaka.Trim = "" Then
                            PrimacNaziv = PrimacNaziv & vbNewLine & .MestoIsporaka.Trim
                        Else
                            PrimacNaziv = PrimacNaziv & vbNewLine & TekParam.MestoPret.Trim
                        End If
                    End If
                End With
            End If
            ' The prefix picks which header settings NajdiPodZaDok reads: "PR" for Sifra_za "3",
            ' "IS" when IskPoFakTip is "D", otherwise "FA".
            If OrgEzma = "3" Then
                InitKonStrPorak = "PR"
            ElseIf IskPoFakTip = "D" Then
                InitKonStrPorak = "IS"
            Else
                InitKonStrPorak = "FA"
            End If

            ' The fonts, coordinates, company texts, IDLogo and PlatenoDo used after this call
            ' come from it, for the chosen prefix, unit and type.
            NajdiPodZaDok(InitKonStrPorak, Convert.ToInt32(SifOrgEd), Convert.ToInt32(SifTipDok), PodDNazivPartner, PodDAdresa, PodDMesto, PodDValuta, PodDKurs, PodDOznaka, PodDPosta, PodDBrData, PodDDatNaStav, PodDVreme, PodDKasa, PodDrugaP, PodDNazivDrugaP, PodDAdresaDrugaP, _
                FontNaziv, FontAdresa, FontMesto, FontNaslov, FontPodNaslov, FontStavki, FontTekst, FontPotpis, KoordNaziv, KoordAdresa, KoordMesto, IDLogo, PodDNapomena, PodDSmetka, PodDBanka, PodDTelefon, PodDBroj, PodDFaks, PodDBrRed, PodDBrKol, PodDZiro, _
                KoordNaslov, KoordKupac, KoordDatum, KoordBroj, PodDTekst1, PodDTekst2, PodDLevo, PodDGore, PodDEmail, KoordPotpis, PodDDrzava, PlatenoDo, "", "", "", "")
            ' A non-empty PlatenoDo replaces the SegaFraPodr value taken from TekParam.FraPodr.
            If Not PlatenoDo = "" Then SegaFraPodr = PlatenoDo
            ' Blank company name, address and place fall back to the Zemi defaults.
            If PodDNazivPartner.Trim = "" Then PodDNazivPartner = Zemi.ImePret.Trim
            If PodDAdresa.Trim = "" Then PodDAdresa = Zemi.AdresaPret.Trim
            If PodDMesto.Trim = "" Then PodDMesto = Zemi.MestoPret.Trim

            ' For PP, the header's KasaPoDDV amount is replaced. It becomes zero when the type's
            ' Dev flag is "D", and otherwise the configured DdvKasaOpc.
            If ProgramOzn = "PP" Then
                If DaliDev = "D" Then
                    DDVKasa = ObjVoDec(0)
                Else
                    DDVKasa = ObjVoDec(DdvKasaOpc)
                End If
            End If
            If DaliTezinaAmb = "D" Then ReportName = "crTovarenListTAmb"
            ' The constructor receives the final report name, the item procedure name, the title,
            ' and the trimmed recipient and carrier blocks.
            TekRepDoc = New IzvPreglMater(ReportName, CmdStavZaDokProc, TitlulnaStrana, PrimacNaziv.Trim, NazPrevoznik.Trim)
            ' At this point CmdMatDok holds the item procedure and its parameters, not the header
            ' query.
            TekRepDoc.KolkuKopii = BrojNaKopii : TekRepDoc.Text = TitlulnaStrana : TekRepDoc.OutPutNa = EkranPrinter : TekRepDoc.PostTekRep(CmdMatDok)

            With CmdLogo
                .Connection = cn : .CommandTimeout = 50
                ' IDLogo is an Integer, so only a number is concatenated into the query text.
                .CommandText = "Select Picture, PrikPakuv, PrikKomint, AltSifArt, AltImeArt, DecKolic, DecCena, Kasa, IznSoBukvi, PrikSubPoTarifi, MemoGore, MemoDolu, PresmPak, PrikNeispArt, PrikKontrBr, PrikVremePec, PrikTezina from Logo where LogoID=" & IDLogo
            End With : TekRepDoc.PostSubReport(CmdLogo, "Logo")

            ' The unsent-items subreport is attached only when DaliIspratiAkoImaNZal is "D", and
            ' it is keyed by the header's DokrId.
            If Not DaliIspratiAkoImaNZal = "D" Then DokrId = 0
            If DaliIspratiAkoImaNZal = "D" Then
                CmdNeisporArt = New SqlClient.SqlCommand
                With CmdNeisporArt
                    .Connection = cn : .CommandTimeout = TekOpc.TimeOutGolem : .CommandType = CommandType.StoredProcedure
                    .Parameters.Clear() : .CommandText = "sp_NeisporArt_PoDokrID"
                    .Parameters.Add(New SqlClient.SqlParameter("@DokrID", DokrId))
                End With
                TekRepDoc.PostSubReport(CmdNeisporArt, "sp_NeisporArt_PoDokrID")
            End If

            ' For these programs or when PrikAmbal is "D", Decimali is forced to "N". It becomes
            ' "D" only if the packaging subreport comes back empty. This overrides the earlier
            ' splitting logic.
            If ProgramOzn = "PP" OrElse ProgramOzn = "PIVV" OrElse ProgramOzn = "PIVO" OrElse DaliAmbPoDok = "D" Then
                Decimali = "N"
                TekRepDoc.IzlezPriPrazen = True
                CmdAmbalaza = New SqlClient.SqlCommand
                With CmdAmbalaza
                    .Connection = cn : .CommandTimeout = TekOpc.TimeOutGolem : .CommandType = CommandType.StoredProcedure : .CommandText = "sp_AmbalazaPoDok"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))
                    If Not AmbalOdDok = "" Then .Parameters.Add(New SqlClient.SqlParameter("@DaliAmbOdDok", AmbalOdDok))
                End With : TekRepDoc.PostSubReport(CmdAmbalaza, "sp_AmbalazaPoDok")
                If TekRepDoc.PraznaTabela = Napravil Then Decimali = "D"
            End If

            ' This check runs after the packaging one. An empty serial-class subreport therefore
            ' turns Decimali to "D" even when packaging left it at "N".
            If TekParam.MatDokSoSerBr = "D" Then
                CmdSerKlas = New SqlClient.SqlCommand
                With CmdSerKlas
                    .Connection = cn : .CommandTimeout = TekOpc.TimeOutGolem : .CommandType = CommandType.StoredProcedure : .CommandText = "sp_PodigniMagStavrKatSerKlas"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))
                End With
                TekRepDoc.PostSubReport(CmdSerKlas, "sp_PodigniMagStavrKatSerKlas")
                If TekRepDoc.ProveriPraznaTabela("sp_PodigniMagStavrKatSerKlas") = Napravil Then Decimali = "D"
            End If

            ' Fakt receives the assembled header texts, amounts and the final Decimali value, all
            ' before the report is started.
            TekRepDoc.Fakt(PodNaslovno.Trim, OtpremiZaMesto, ProcMarzaGratisApp, OznakaKupacObj.Trim, SegaFraPodr, GotovinaKasa, IskPoFakTip, TipObrazec.Faktura, _
                PodDNazivPartner, PodDAdresa, PodDMesto, PodDValuta, PodDKurs, PodDOznaka, PodDPosta, PodDBrData, TekstPosleTabela, PodDVreme, PodDKasa, PodDrugaP, PodDNazivDrugaP, PodDAdresaDrugaP, _
                DDVKasa, DatumIspor, OznakaKupacNaziv, PodDZiro, OtpremiNaMesto.Trim, SegaRegVozila.Trim, DaliPecPotpis, TekstPredTabela, Decimali, PodDTekst2, PodTekstOpisIspr)

            If ProgramOzn = "QUALEREX" Then TekRepDoc.Podreduvanje(SegaFraPodr)
            ' The form weight and the list weight are passed only when DajTezAmb is "D". This
            ' matches the crTovarenListTAmb report chosen above.
            If DaliTezinaAmb = "D" Then TekRepDoc.Ambalaza(TezinaAmbForma, TezinaAmbLista)
            TekRepDoc.Startuvaj()

            If ReportName = "crFakturaTELROLOR" OrElse ReportName = "crFakturBezVredTELROLOR" Then resOpisi = ResNasi.ResOpisiDaj(Zemi.JazikIzv)
            ' The report window is shown only for output codes "E" and "G". The same code was
            ' already given to OutPutNa.
            If EkranPrinter = "E" Or EkranPrinter = "G" Then TekRepDoc.Show()
        End If
    End Sub

End Class
