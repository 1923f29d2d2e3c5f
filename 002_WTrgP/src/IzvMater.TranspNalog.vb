' Builds the transport order report for one stored document and either shows it on screen or sends
' it to the printer. Configuration values and the org-unit and document-type records are read
' first, and the document type is checked against the requested outgoing or incoming form. The
' header is then read through sp_PodigniDokrSite and turned into text blocks for the recipient,
' the dates, the order lines and the carrier. The same SqlC command is then set up for the item
' lines, and the print layout comes from NajdiPodZaDok. Everything is handed to an IzvPreglMater
' form in a fixed order: the constructor, PostTekRep, PostSubReport, Fakt, FormatFaktLogo, then
' optional Ambalaza, DodOpis and finally Startuvaj.
Partial Public Class IzvMater

    Public Shared Sub TranspNalog(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal SifTipDok As String, ByVal BrDok As String, _
                                  ByVal SegaIgraOrgEdPrima As String, ByVal KojObrazec As TipObrazec, ByVal PoOpseg As Boolean, _
                                  ByVal Smetka As DaNe, ByVal BrojNaKopii As Integer, ByVal dKojaCena1 As KojaCena, ByVal dKojaCena2 As KojaCena, _
                                  ByVal TrebCenaSoDanok As String, ByVal DaliRazdrobi As DaNe, ByVal DaliPecKomint As DaNe)
        ' A copy count of zero or less ends the call at once, with no message and no database
        ' access.
        If BrojNaKopii < 1 Then Exit Sub

        Dim Adresa As String, NacinPec As String, VidProd As String, MemoDolu As String, SpecPDV As String, MemoGore As String
        Dim AmbPoDok As String, Tekst2 As String, Banka As String, Dali_SodrziEd As String, NarNasl As String, NNaridba As String
        Dim BrDok4 As String, Pusto As String
        Dim TezinaAmbal As Decimal
        Dim CijTranspNalog As String
        Dim SqlC As New SqlClient.SqlCommand, SqlCBanka As New SqlClient.SqlCommand, SqlCLogo As New SqlClient.SqlCommand
        Dim DajTezAmb As String, PecKomint As String, Ddv As String, VoDDV As String, VkupnoDanokFakt As String, StavDanPrenos As String, Danocen As String
        Dim Datum As Date
        Dim DatumSoEnd As String, DataIsporaka As String, PrimPos As String, BrFaktura As String
        Dim DecCena As Integer, DecKolic As Integer
        Dim DogovorBroj As String
        Dim DokrID As Integer
        Dim Toc200 As Decimal
        Dim DataDogovor As String
        Dim Font1 As Font, Font2 As Font, Font3 As Font, Font4 As Font, Font5 As Font, Font6 As Font, Font7 As Font, Font8 As Font
        Dim FormIzv As IzvPreglMater
        Dim ProcesirMat As String
        Dim LogoID As Integer
        Dim ImeKup As String, ImeObrazec As String, VidPod As String
        Dim BrojPor As Integer
        Dim ImeObj As String, BrIspr As String, IzrabDod As String, SifOper As String, Nacin_Pecatenje As String
        Dim KasaProm As Decimal
        Dim PrikNeispArtik As String
        Dim VkKasa As Decimal
        Dim Ziro2 As String, PripremilTotalDanok As String, Kontakt As String
        Dim Koord1 As Koordinati, Koord2 As Koordinati, Koord3 As Koordinati, Koord4 As Koordinati
        Dim Koord5 As Koordinati, Koord6 As Koordinati, Koord7 As Koordinati, Koord8 As Koordinati
        Dim LogoSpecForma As String, MatBrNaKup As String, MestoFa As String, PlNac_NazivI As String
        Dim BOrgEd As BazaOrgEd
        Dim BTipDok As BazaTipDok
        Dim TekstFakt As String, Sif_Nivo As String, PripremilDod As String, BrNarDod As String, OpisPrevenzen As String, Opis_Za_Prev As String, TablaKup As String
        Dim Gr As Greski
        Dim ImeDok As String, PrikPatnik As String, Plat_PerDan As String, PListPOsnPren As String, Oslobod_Ddv As String, PrefixFri As String
        Dim Sifra_za As String, PrevoznikTekst As String, PrikAmbal As String, PrikKontrBr As String, DodDanocenFakt As String, SifraDobavuvac As String
        Dim PrikSubPoTarifi As String, PrikKPod1Fakt As String, Tekst_Prod As String, PecatiNaDebelHartija As String, DaliPakuv As String
        Dim DaliSoDDVVoFakt As String, DodArtSifra As String, PrikVremePec As String
        Dim ZemiObj As Zemi
        Dim Rernd As String, PrimPlatKurs As String, ViskiteMeseci As String, RacFiz As String, ImePrimDod As String, SifPrim As String
        Dim TipSifraZa As String, VidDok As String, DOB_Sif As String, SifMest As String
        Dim SifObj As Integer
        Dim SifPaten As String, SifraPrev As String, SifZa As String, DaliObrazec1 As String, VkupnoDanok As String, tefs As String, teff As String
        ' This is the default report name. It is rebuilt further down once the org unit is loaded,
        ' by appending the CijTranspNalog parameter and the unit's Rabati3 text. For example, a
        ' parameter "2" and an empty Rabati3 give "crTranspNal2".
        Dim teg As String = "crTranspNal"
        ' tefs names the stored procedure that the shared command is switched to for the item
        ' lines. teff is passed to the form constructor together with the report name.
        tefs = "sp_StavkiPoDok"
        teff = "sp_StavkiPoDok"
        TekstFakt = "TRANSPORTEN NALOG"
        Dim IznosBukvi As String, VkIznBuk As String, PrevTotalBrojka As String, Marza As String, SmetkaPec As String, VidFakt As String
        Dim Orient As String = "P"
        Dim ReplaceCitacWords As String = ""
        PripremilTotalDanok = ""
        Tekst2 = ""
        BOrgEd = New BazaOrgEd
        BTipDok = New BazaTipDok
        ImeKup = ""
        Adresa = ""
        MestoFa = ""
        ImeObj = ""
        BrDok4 = ""
        BrIspr = ""
        Marza = ""
        Toc200 = 0
        DatumSoEnd = ""
        Sifra_za = ""
        Oslobod_Ddv = "S"
        PrefixFri = ""
        KasaProm = 0
        VkKasa = 0
        Ziro2 = ""
        Dim DatPromTekst As String, SpecForm As String, PrikTezina As String, Spremil As String, SufixFri As String, FraPodrDok As String
        Dim dd As SqlClient.SqlDataReader
        Dim DP As String, Ambal_ImePrimaMp As String, Smeto_BZ As String, SmetkaOdZbir As String, DodatnaSiferBorder As String, TrekPriem As String, PrikIznBukvi As String
        Dim TekstPosle As String = ""
        Dim TekstPred As String = ""
        SifPaten = ""
        DatPromTekst = ""
        DaliObrazec1 = "N"
        VkupnoDanok = "N"
        VoDDV = "N"
        VkupnoDanokFakt = "N"
        Pusto = ""
        Nacin_Pecatenje = "L"
        DaliSoDDVVoFakt = "N"
        PecKomint = "N"
        RacFiz = "N"
        CijTranspNalog = TekParam.ZemiStr("CijTranspNalog")
        VidProd = ""
        ZemiObj = New Zemi
        StavDanPrenos = "N"
        SifMest = ""
        Dim Telefon As String, Dogov As String
        Dim TezinaAmb As Decimal
        Dim AltNazArt As String, Usluzna As String
        Dim TopPosMargina As Integer, LeftPos As Integer
        Dim VlIzl As String = ""
        DodArtSifra = "N"
        DaliPakuv = "N"
        PrimPlatKurs = "N"
        ImePrimDod = ""
        SifPrim = ""
        PrimPos = ""
        AltNazArt = "N"
        PecatiNaDebelHartija = "N"
        ImeObrazec = ""
        SifOper = ""
        Danocen = ""
        Kontakt = ""
        Rernd = ""
        SifraDobavuvac = ""
        Ddv = "N"
        Dim PtProm As String
        Dim Patnik As BazaPatnici
        Dim Prevoznik As BazaPrevoznik
        Dim PomTekst As String
        Dim OrEdNaprPrim As BazaOrgEd
        Dim Pecatenje As String, TekPrik As String, PrikazPoseb As String, Datoteka_Pot As String
        Dim Korisnik_Pot As String = ""
        Datoteka_Pot = ""
        PrikazPoseb = ""
        TekPrik = ""
        Pecatenje = ""
        ' Several variables filled by this call are read later, such as RacFiz for the document
        ' number, SifraDobavuvac for @DajDobav and DaliSoDDVVoFakt for the form. Pecatenje,
        ' TekPrik and PrikazPoseb are cleared again before NajdiPodZaDok.
        InicParamFaktOdKonfig(Nacin_Pecatenje, DaliSoDDVVoFakt, PecKomint, RacFiz, Korisnik_Pot, Datoteka_Pot, PrikazPoseb, VidProd, DodArtSifra, TekPrik, PrimPos, AltNazArt, PecatiNaDebelHartija, Pecatenje, SifraDobavuvac)
        VkIznBuk = ""
        IznosBukvi = ""
        Spremil = ""
        NarNasl = ""
        NNaridba = ""
        PripremilDod = ""
        BrNarDod = ""
        TablaKup = "N"
        IzrabDod = ""
        DataIsporaka = ""
        ProcesirMat = ""
        DogovorBroj = ""
        ViskiteMeseci = ""
        Telefon = ""
        DOB_Sif = ""
        SpecForm = ""
        PrikTezina = ""
        Usluzna = "N"
        SifraPrev = ""
        PrevoznikTekst = ""
        AmbPoDok = TekParam.ZemiStr("AmbalPoDok").Trim
        PrikAmbal = TekParam.ZemiStr("PrikAmbal").Trim
        ImeDok = ""
        VidFakt = ""
        Plat_PerDan = ""
        SifObj = 0
        Sif_Nivo = ""
        PListPOsnPren = TekParam.ZemiStr("PList_POsnPren").Trim
        LogoSpecForma = TekParam.ZemiStr("LogoSpecForma")
        DodDanocenFakt = TekParam.ZemiStr("PrikDanocenFakt")
        PrikKPod1Fakt = TekParam.ZemiStr("PrikKPod1Fakt")
        MatBrNaKup = ""
        DajTezAmb = TekParam.ZemiStr("DajTezAmb").Trim
        TezinaAmbal = 0
        TezinaAmb = 0
        SpecPDV = ""

        ' The keys are trimmed because they are later tested against "" and converted with
        ' Convert.ToInt16/ToInt32. Those conversions throw on non-numeric text or on values
        ' outside the type's range, such as an org code above 32767.
        SifOrgEd = SifOrgEd.Trim : SifTipDok = SifTipDok.Trim : BrDok = BrDok.Trim
        Dali_SodrziEd = TekParam.ZemiStr("Dali_SodrziEd")
        'ako se bara da se izvadat i razdrobite, da zeme ja postavenata vrednost
        If DaliRazdrobi = DaNe.Da Then PrimPlatKurs = "D"
        'ako se bara da se izvadat i razdrobite, i postoi vo parametar da se ne zemaat, da zeme kolku so vo parametarot
        If DaliRazdrobi = DaNe.Da AndAlso Dali_SodrziEd <> "" AndAlso Dali_SodrziEd <> "D" Then PrimPlatKurs = Dali_SodrziEd

        ' If any key is empty and PoOpseg is set, nothing happens, because the whole report is
        ' built only in the Else branch. When PoOpseg is not set, a message is shown first.
        If SifOrgEd = "" Or SifTipDok = "" Or BrDok = "" Then
            If Not PoOpseg Then Msg.Por("MoraOrgSifBrDok") : Exit Sub
        Else
            With BOrgEd
                ' If loading the org unit fails, the call goes on. TablaKup stays "N" and Rernd
                ' stays "", so the report name gets no unit suffix.
                If .Podigni(SifOrgEd, PodigniOpcii.Postoecki, Gr) Then
                    TablaKup = .Nabavni : ImeObrazec = .ImeOE : Rernd = Konv.ObjVoStr(.Rabati3) : SpecPDV = .AltKolicDali
                End If
            End With

            With BTipDok
                ' An unknown document type ends the call silently.
                If Not .Podigni(SifTipDok, PodigniOpcii.Postoecki, Gr) Then Exit Sub
                ImeDok = .Oznaka_Obrazec : Ddv = .Dev : VidFakt = .Obrazec : TipSifraZa = .Sifra_Za
            End With

            ' Sifra_Za "1" is only accepted for the outgoing form and "2" only for the incoming
            ' form. Any other value passes here, and "3" is checked later against the header's
            ' Imadodatna value.
            If TipSifraZa = "1" Then
                If KojObrazec <> TipObrazec.TranspNal_Izlez Then
                    Msg.Por("NePriemnKalk") : Exit Sub
                End If
            ElseIf TipSifraZa = "2" AndAlso KojObrazec <> TipObrazec.TranspNal_Vlez Then
                Msg.Por("NeIspFakt") : Exit Sub
            End If

            If dKojaCena1 = KojaCena.DogCena Then DaliObrazec1 = TekParam.CenaNaslov1.ToString.Trim : VoDDV = TekParam.Cena1SoDanok.ToString.Trim
            If dKojaCena2 = KojaCena.MalCena Then VkupnoDanok = TekParam.CenaNaslov2.ToString.Trim : VkupnoDanokFakt = TekParam.Cena2SoDanok.ToString.Trim

            ' VidDok decides which header fields become the recipient block. "F" uses the customer
            ' and object fields, and "K" uses the supplier or issuing-unit fields.
            If KojObrazec = TipObrazec.TranspNal_Izlez Then
                VidDok = "F"
            Else : VidDok = "K"
            End If

            teg = "crTranspNal" + CijTranspNalog.Trim + Rernd
            ' This is the default exemption text. A non-empty FraPodrDok returned by NajdiPodZaDok
            ' replaces it later.
            Oslobod_Ddv = Konv.ObjVoStr(TekParam.FraPodr)
            PrefixFri = TekParam.PrefixFri : SufixFri = TekParam.SufixFri

            With SqlC
                ' The header procedure gets the long timeout. Only the first returned row is used.
                .Connection = cn : .CommandTimeout = TekOpc.TimeOutGolem() : .CommandType = CommandType.StoredProcedure : .CommandText = "sp_PodigniDokrSite"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))

                ' The weight flag is sent only when weights are wanted. The TezinaAmb column is
                ' read under the same condition, so the two must stay in step.
                If DajTezAmb = "D" Then .Parameters.Add(New SqlClient.SqlParameter("@DajTezinaAmb", DajTezAmb))

                dd = .ExecuteReader()
                If dd.Read Then

                    DOB_Sif = Konv.ObjVoStr(dd("Sifra_Kup"))

                    Usluzna = Konv.ObjVoStr(dd("Usluzna"))

                    SifraPrev = Konv.ObjVoStr(dd("Sifra_Prev")).Trim() : VlIzl = Konv.ObjVoStr(dd("VlIzl"))

                    ' A missing receiving unit leaves SifPrim and ImePrimDod empty, which later
                    ' sends DBNull for both matching parameters of the item procedure.
                    If dd("Sifra_prim") Is DBNull.Value Then
                        SifPrim = "" : ImePrimDod = ""
                    Else
                        SifPrim = Convert.ToString(dd("Sifra_prim")) : ImePrimDod = Convert.ToString(dd("Imadodatna"))
                    End If

                    KasaProm = Konv.ObjVoDec(dd("Kasa"))
                    VkKasa = Konv.ObjVoDec(dd("KasaPoDDV"))

                    Ziro2 = Konv.ObjVoStr(dd("KojaSmetka"))

                    TekstPred = Konv.ObjVoStr(dd("TekstPred"))

                    TekstPosle = Konv.ObjVoStr(dd("TekstPosle"))

                    Spremil = Konv.ObjVoStr(dd("Spremil"))

                    If Spremil.Trim <> "" Then
                        PripremilDod = modPrv.resOpisi.GetStrRob("fa-spremil") + Spremil
                    End If

                    ' The order reference is built as OE-type/number. The separators are then
                    ' stripped into NNaridba only to test for emptiness: when all three parts are
                    ' empty, "-/" reduces to "" and no order label is added. For example, 1, 5 and
                    ' 120 give "1-5/120".
                    NarNasl = Konv.ObjVoStr(dd("Sifra_OeNar")) + "-" + Konv.ObjVoStr(dd("Sifra_Nar")) + "/" + Konv.ObjVoStr(dd("Broj_Nar"))

                    NNaridba = Replace(NarNasl, "-", "")
                    NNaridba = Replace(NNaridba, "/", "")

                    If NNaridba.Trim <> "" Then
                        BrNarDod = modPrv.resOpisi.GetStrRob("fa-brnar") + NarNasl
                    End If
                    ' BrNarDod collects several labelled lines joined by vbNewLine, so it can
                    ' start with a newline when there is no order number. It is trimmed when
                    ' passed to Fakt.
                    IzrabDod = Konv.ObjVoStr(dd("Izrab_Nar"))
                    If IzrabDod.Trim <> "" Then
                        BrNarDod = BrNarDod + vbNewLine + modPrv.resOpisi.GetStrRob("fa-izrab") + IzrabDod
                    End If

                    ProcesirMat = Konv.ObjVoStr(dd("Identif_Br")).Trim

                    DokrID = Konv.ObjVoInt(dd("DokrId"))

                    SpecForm = Konv.ObjVoStr(dd("Spec_Forma_Pec"))

                    ' For package weights, the print-form field is read as a decimal and later
                    ' passed to Ambalaza together with TezinaAmb.
                    If DajTezAmb = "D" Then TezinaAmbal = Konv.ObjVoDec(SpecForm)

                    Opis_Za_Prev = Konv.ObjVoStr(dd("Opis"))
                    OpisPrevenzen = Konv.ObjVoStr(dd("Opis_Ispratnici"))

                    Danocen = Konv.ObjVoStr(dd("Danocen")).Trim
                    If Danocen <> "" Then Danocen = modPrv.resOpisi.GetStrRob("fa-danbr") + Danocen
                    MatBrNaKup = Konv.ObjVoStr(dd("MatBr")).Trim
                    ' MatBrNaKup gets a leading space here, but every later use trims it.
                    If MatBrNaKup <> "" Then MatBrNaKup = " " + modPrv.resOpisi.GetStrRob("fa-matbr") + MatBrNaKup

                    Kontakt = Konv.ObjVoStr(dd("Kontakt")).Trim
                    If DajTezAmb = "D" Then TezinaAmb = Konv.ObjVoDec(dd("TezinaAmb"))
                    Plat_PerDan = Konv.ObjVoStr(dd("Plat_PerDan"))

                    'za da go prikaze imeto od nivo
                    Sif_Nivo = Konv.ObjVoStr(dd("Sifra_Nivo")).Trim
                    If Sif_Nivo <> "" Then
                        BrNarDod = BrNarDod + vbNewLine + modPrv.resOpisi.GetStrRob("p-nacplak") + ":" + Sif_Nivo + " " + Konv.ObjVoStr(dd("ImeNivo")).Trim
                    End If

                    If VidDok = "F" Then
                        DogovorBroj = Konv.ObjVoStr(dd("DogovorBroj"))

                        ' The second customer name goes on its own line. If only ImeKup2 is
                        ' filled, ImeKup starts with a newline.
                        If Convert.ToString(dd("ImeKup")).Trim <> "" Then
                            ImeKup = Convert.ToString(dd("ImeKup")).Trim
                        End If
                        If Konv.ObjVoStr(dd("ImeKup2")).Trim <> "" Then
                            ImeKup = ImeKup + vbNewLine + Konv.ObjVoStr(dd("ImeKup2")).Trim
                        End If

                        If Convert.ToString(dd("Adresa")).Trim <> "" Then
                            Adresa = Convert.ToString(dd("Adresa"))
                        End If
                        ' Postal code and place are joined with two spaces and then trimmed, so a
                        ' missing part leaves no padding. For example, "1000" and "Skopje" give
                        ' "1000  Skopje".
                        If Convert.ToString(dd("Posta")).Trim <> "" Or Convert.ToString(dd("SMesto")).Trim <> "" Then
                            MestoFa = (Convert.ToString(dd("Posta")).Trim + "  " + Convert.ToString(dd("SMesto")).Trim).Trim
                        End If

                        ' The object block starts with a newline and holds the code in
                        ' parentheses, the name, and then the address and place when present. It
                        ' is trimmed before it goes to Fakt.
                        If Not dd("Sifra_Obj") Is DBNull.Value Then
                            SifObj = Konv.ObjVoInt(dd("Sifra_Obj"))
                            ImeObj = vbNewLine + "(" + Convert.ToString(dd("Sifra_Obj")).Trim + ") " + Convert.ToString(dd("ImeObj")).Trim
                            If Convert.ToString(dd("OAdresa")).Trim <> "" Then
                                ImeObj = ImeObj + vbNewLine + Convert.ToString(dd("OAdresa")).Trim
                            End If
                            If Convert.ToString(dd("OSMesto")).Trim <> "" Then
                                ImeObj = ImeObj + vbNewLine + Convert.ToString(dd("OSMesto")).Trim
                            End If
                        End If

                        Telefon = Konv.ObjVoStr(dd("Telefon"))

                    Else
                        ' For incoming documents with Sifra_Za other than "3", the supplier is
                        ' shown. For "3", the issuing unit Sifra_Prim/ImePrim is shown instead. In
                        ' both cases the receiving org unit is the address, and the invoice number
                        ' from Identif_Br appears only when the type's Dev flag is not "D".
                        Sifra_za = Convert.ToString(dd("Sifra_Za"))

                        If Sifra_za <> "3" Then
                            ImeKup = modPrv.resOpisi.GetStrRob("fa-dob") + Convert.ToString(dd("Sifra_Kup")) + " " + Convert.ToString(dd("ImeKup")).Trim
                            Adresa = modPrv.resOpisi.GetStrRob("fa-priem_vo") + Convert.ToString(dd("Sifra_OE")).Trim + "  " + Convert.ToString(dd("ImeOrg")).Trim
                            If Ddv <> "D" Then
                                MestoFa = modPrv.resOpisi.GetStrRob("fa-brfakt") + ProcesirMat
                            End If
                        Else
                            ImeKup = modPrv.resOpisi.GetStrRob("fa-izdad_od") + Convert.ToString(dd("Sifra_Prim")).Trim + "  " + Convert.ToString(dd("ImePrim")).Trim
                            Adresa = modPrv.resOpisi.GetStrRob("fa-priem_vo") + Convert.ToString(dd("Sifra_OE")).Trim + "  " + Convert.ToString(dd("ImeOrg")).Trim
                            If Ddv <> "D" Then
                                MestoFa = modPrv.resOpisi.GetStrRob("fa-brfakt") + ProcesirMat
                            End If
                        End If

                    End If

                    If Convert.ToString(dd("Ispratnica")) <> "" Then
                        BrIspr = modPrv.resOpisi.GetStrRob("fa-po") + Convert.ToString(dd("Ispratnica")).Trim
                    End If

                    ' The due date is the document date plus Rok days, so a Rok of 15 gives a date
                    ' 15 days after Datum_Dok. A null or non-numeric Rok or date throws. The
                    ' reader is closed before rethrowing so the open reader does not stay on the
                    ' connection.
                    Try
                        Datum = Convert.ToDateTime(dd("Datum_Dok"))

                        DatumSoEnd = Format(DateAdd(DateInterval.Day, Convert.ToInt16(dd("Rok")), Datum), "dd/MM/yyyy")
                    Catch
                        dd.Close()
                        Throw
                    End Try

                    BrojPor = Konv.ObjVoInt(dd("Rok"))
                    SifPaten = Konv.ObjVoStr(dd("Sifra_Pat")).Trim()

                    ' Unless RacFiz is "D", the shown number is prefix + OE-type/number + suffix,
                    ' such as "1-5/120" with empty prefix and suffix. With "D", only the plain
                    ' number is shown.
                    If RacFiz <> "D" Then
                        BrDok4 = modPrv.resOpisi.GetStrRob("fa-br") + PrefixFri + SifOrgEd.Trim + "-" + SifTipDok.Trim + "/" + BrDok + SufixFri
                    Else
                        BrDok4 = modPrv.resOpisi.GetStrRob("fa-br") + BrDok
                    End If

                    Marza = Convert.ToString(dd("Marza"))
                    Toc200 = Konv.ObjVoDec(dd("Toc200"))
                    ' The document total Toc200 is written out in words, using the HR variant when
                    ' the report language is HR.
                    If Zemi.JazikIzv = "HR" Then
                        IznosBukvi = UnvFunkcii.IznosSoBukviHR(Konv.ObjVoDec(dd("Toc200")))
                    Else
                        IznosBukvi = UnvFunkcii.IznosSoBukvi(Konv.ObjVoDec(dd("Toc200")))
                    End If

                    ViskiteMeseci = Konv.ObjVoStr(dd("Rok"))
                    ' In the closing text, %r is replaced by the Rok value and %i by the total.
                    ' For example, "due in %r days" with Rok 30 becomes "due in 30 days".
                    If TekstPosle <> "" Then
                        TekstPosle = Replace(TekstPosle, "%r", ViskiteMeseci)
                        TekstPosle = Replace(TekstPosle, "%i", Konv.ObjVoStr(Toc200))
                    End If

                    'Da go dade kodot za natprevoznica
                    SifZa = Convert.ToString(dd("Sifra_za"))

                    SifMest = Convert.ToString(dd("Sifra_Mest"))
                    SifOper = Konv.ObjVoStr(dd("Sifra_Oper"))

                    If SifMest.Trim <> "" Then SifMest = " #" + SifMest

                    ' The header reader must be closed here, before the org unit lookup below and
                    ' before the command is reused for the item lines. The not-found branch closes
                    ' it as well.
                    dd.Close()

                    If Sifra_za = "3" Then
                        If TekParam.ZemiStr("Prenosnica_PrenDanok") = "D" Then
                            StavDanPrenos = "D"
                        Else
                            StavDanPrenos = "N"
                        End If
                    End If

                    ' When printing only for a given receiving unit, a Sifra_Za "3" document for a
                    ' different unit ends silently.
                    If SifZa = "3" AndAlso SegaIgraOrgEdPrima <> "" Then
                        If SifPrim <> SegaIgraOrgEdPrima Then Exit Sub
                    End If

                    ' For an outgoing document without a customer, the receiving org unit is
                    ' loaded into BOrgEd, replacing the unit loaded earlier. Its code and name
                    ' become the padded recipient line, and the address lines are cleared.
                    If DOB_Sif = "" AndAlso SifZa = "3" AndAlso KojObrazec = TipObrazec.TranspNal_Izlez Then
                        OrEdNaprPrim = BOrgEd
                        With BOrgEd
                            If .Podigni(SifPrim, PodigniOpcii.Postoecki, Gr) Then
                                ImeKup = "             " + CStr(.Sifra_OE) + " " + .ImeOE
                                Adresa = ""
                                MestoFa = ""
                            End If
                        End With
                        OrEdNaprPrim = Nothing
                    End If

                    ' The document type set in TipdBezImeKup gets no recipient block at all.
                    If SifTipDok.Trim <> TekParam.TipdBezImeKup Then

                        ' Address and place each move to their own line only when non-empty, so
                        ' the block never has blank lines in between.
                        If Adresa.Trim <> "" Then
                            Adresa = vbNewLine + Adresa.Trim
                        End If
                        If MestoFa.Trim > "" Then
                            MestoFa = vbNewLine + MestoFa.Trim
                        End If
                        ' DodDanocenFakt picks the extra line under the recipient. "D" adds the
                        ' tax number, "M" adds the registration number, and "2" puts both on one
                        ' line separated by two spaces, or whichever one exists. Any other value
                        ' adds nothing.
                        If DodDanocenFakt = "D" Then
                            PripremilTotalDanok = ImeKup + Adresa + MestoFa
                            If Danocen.Trim <> "" Then
                                PripremilTotalDanok = PripremilTotalDanok + vbNewLine + Danocen
                            End If
                        ElseIf DodDanocenFakt = "M" Then
                            PripremilTotalDanok = ImeKup + Adresa + MestoFa
                            If MatBrNaKup.Trim <> "" Then
                                PripremilTotalDanok = PripremilTotalDanok + vbNewLine + MatBrNaKup
                            End If
                        ElseIf DodDanocenFakt = "2" Then
                            PripremilTotalDanok = ImeKup + Adresa + MestoFa
                            PtProm = ""
                            If Danocen.Trim <> "" Then
                                PtProm = vbNewLine + Danocen.Trim
                            End If
                            If PtProm = "" Then
                                If MatBrNaKup.Trim <> "" Then
                                    PtProm = vbNewLine + MatBrNaKup.Trim
                                End If
                            Else
                                If MatBrNaKup.Trim <> "" Then
                                    PtProm = PtProm + "  " + MatBrNaKup.Trim
                                End If
                            End If
                            PripremilTotalDanok = PripremilTotalDanok + PtProm
                        Else
                            PripremilTotalDanok = ImeKup + Adresa + MestoFa
                        End If
                    Else : PripremilTotalDanok = ""
                    End If

                    ' The delivery heading is added only when a recipient block exists, so hidden
                    ' or empty recipients print nothing.
                    If PripremilTotalDanok <> "" Then PripremilTotalDanok = modPrv.resOpisi.GetStrRob("fa-ispor_na") + vbNewLine + PripremilTotalDanok

                    ' Tekst2 collects the date lines, each starting with a newline. It is trimmed
                    ' when given to the form constructor.
                    DataIsporaka = Convert.ToString(Format(Datum, "dd/MM/yyyy")).Trim
                    If DataIsporaka.Trim <> "" Then
                        Tekst2 = Tekst2 + vbNewLine + modPrv.resOpisi.GetStrRob("fa-dat") + DataIsporaka
                    End If

                    If VidDok = "F" Then
                        If DatumSoEnd.Trim <> "" Then
                            Tekst2 = Tekst2 + vbNewLine + modPrv.resOpisi.GetStrRob("fa-dat_dosp") + DatumSoEnd
                        End If
                    Else
                        If DatumSoEnd.Trim <> "" Then
                            Tekst2 = Tekst2 + vbNewLine + modPrv.resOpisi.GetStrRob("fa-dat_dosp") + DatumSoEnd
                        End If
                        ' The per-day payment line appears only for incoming documents and only
                        ' when Plat_PerDan reads as a non-zero number.
                        If Konv.ObjVoDec(Plat_PerDan.Trim) <> 0 Then
                            Tekst2 = Tekst2 + vbNewLine + modPrv.resOpisi.GetStrRob("persdan") + Plat_PerDan
                        End If

                    End If

                    If BrIspr.Trim <> "" Then Tekst2 = Tekst2 + vbNewLine + BrIspr

                Else
                    ' A missing document gets a message only outside range printing. Either way
                    ' the reader is closed and nothing is shown.
                    If PoOpseg = False Then Msg.Por("NemaDok")
                    dd.Close() : Exit Sub
                End If

                ' The header command is reused for the item procedure. Clearing the parameters is
                ' required because the header's parameters, including the optional weight flag,
                ' would otherwise stay. The command is not run here but handed to the form through
                ' PostTekRep.
                .CommandText = tefs
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))

                If SifPrim = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", DBNull.Value))
                    .Parameters.Add(New SqlClient.SqlParameter("@Imadodatna", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", Convert.ToInt16(SifPrim)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Imadodatna", ImePrimDod))
                End If

                ' IIf returns an Object, so an empty supplier code is sent as DBNull and not as an
                ' empty string.
                .Parameters.Add(New SqlClient.SqlParameter("@DajDobav", IIf(SifraDobavuvac = "", DBNull.Value, SifraDobavuvac)))

                'ja zema sifrata na dobavuvacot
                If VidDok = "F" AndAlso DOB_Sif <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", DOB_Sif))
                End If

                ' Outgoing forms ask the procedure for the special "S" mode whenever a series
                ' prefix is configured.
                If KojObrazec = TipObrazec.TranspNal_Izlez Then
                    If TekParam.PrefixForsSer <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@SpecFra", "S"))
                    End If
                End If

                ' For Sifra_Za "3" types, the header's Imadodatna value limits the form: "P" may
                ' not be printed as outgoing and "D" may not be printed as incoming. The check
                ' runs before any layout or form work.
                If TipSifraZa = "3" Then
                    If KojObrazec = TipObrazec.TranspNal_Izlez AndAlso ImePrimDod = "P" Then
                        Msg.Por("SamoPriemKalk") : Exit Sub
                    End If
                    If KojObrazec = TipObrazec.TranspNal_Vlez AndAlso ImePrimDod = "D" Then
                        Msg.Por("SamoIspFakt") : Exit Sub
                    End If
                End If
            End With

            ' These three are cleared so NajdiPodZaDok starts from empty values for the "TN"
            ' layout of this unit and type. That call supplies the fonts, coordinates, account,
            ' margins and LogoID used below.
            Pecatenje = "" : TekPrik = "" : PrikazPoseb = ""
            NajdiPodZaDok("TN", Convert.ToInt32(SifOrgEd), Convert.ToInt32(SifTipDok), VidPod, NacinPec, PlNac_NazivI, SmetkaPec, Banka, BrFaktura, Dogov, DataDogovor, DP, Ambal_ImePrimaMp, Smeto_BZ, SmetkaOdZbir, DodatnaSiferBorder, TrekPriem, Font5, Font7, Font4, Font8, Font6, Font3, Font1, Font2, Koord7, Koord6, Koord8, LogoID, PrevTotalBrojka, Tekst_Prod, PrikSubPoTarifi, MemoGore, MemoDolu, PrikNeispArtik, DecKolic, DecCena, PrikIznBukvi, Koord1, Koord2, Koord3, Koord4, PrikPatnik, PrikKontrBr, LeftPos, TopPosMargina, PrikVremePec, Koord5, PrikTezina, FraPodrDok, Pecatenje, TekPrik, PrikazPoseb, "")

            If FraPodrDok <> "" Then Oslobod_Ddv = FraPodrDok

            ' Whether the traveller line appears depends on PrikPatnik. "D" shows code and name,
            ' "S" shows the code only, and any other value shows nothing.
            If SifPaten.Trim <> "" Then
                Patnik = New BazaPatnici
                If Patnik.Podigni(SifPaten, PodigniOpcii.Postoecki, Gr) Then
                    If PrikPatnik = "D" Then
                        BrNarDod = BrNarDod + vbNewLine + modPrv.resOpisi.GetStrRob("fa-patnik") + SifPaten + " " + Patnik.Ime
                    ElseIf PrikPatnik = "S" Then
                        BrNarDod = BrNarDod + vbNewLine + modPrv.resOpisi.GetStrRob("fa-patnik") + SifPaten
                    End If
                End If
            End If

            DatPromTekst = DatPromTekst + modPrv.resOpisi.GetStrRob("fa-dat_prom") + Convert.ToString(Format(Datum, "dd/MM/yyyy")).Trim

            ' The carrier block holds the code, name, address, and postal code with place. It is
            ' prefixed by a fixed heading and trimmed, so an empty address or postal code leaves
            ' no blank line.
            If SifraPrev.Trim <> "" Then
                Prevoznik = New BazaPrevoznik
                If Prevoznik.Podigni(SifraPrev, PodigniOpcii.Postoecki, Gr) Then
                    PrevoznikTekst = SifraPrev + vbNewLine + Prevoznik.ImePrev.Trim
                    PomTekst = Prevoznik.Adresa.Trim
                    If PomTekst <> "" Then
                        PrevoznikTekst = PrevoznikTekst + vbNewLine + PomTekst
                    End If
                    PomTekst = Prevoznik.Posta
                    If PomTekst <> "" Then
                        PrevoznikTekst = PrevoznikTekst + vbNewLine + PomTekst + ", "
                        PrevoznikTekst += Prevoznik.SMesto
                    Else
                        PrevoznikTekst = PrevoznikTekst + vbNewLine + Prevoznik.SMesto
                    End If
                    PrevoznikTekst = "Nalog za: " + vbNewLine + PrevoznikTekst.Trim
                End If
            End If

            ' The bank account row is looked up only for outgoing forms with an account code.
            ' Otherwise SmetkaPec and Banka keep what NajdiPodZaDok gave, and they also keep it
            ' when no row is found.
            If KojObrazec = TipObrazec.TranspNal_Izlez AndAlso Ziro2.Trim <> "" Then
                With SqlCBanka
                    .Connection = cn
                    .CommandTimeout = TekOpc.TimeOutStd()
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_PodigniMatic"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra", Ziro2))
                    .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "BankSmetki"))
                    dd = .ExecuteReader()
                    If dd.Read Then
                        SmetkaPec = modPrv.resOpisi.GetStrRob("fa-ska_br") + Convert.ToString(dd("Smetka")).Trim
                        Banka = Convert.ToString(dd("Banka")).Trim
                    End If
                End With
                dd.Close()
            End If

            ' The constructor takes the report name, the item procedure name, the title and the
            ' two prepared text blocks.
            FormIzv = New IzvPreglMater(teg, teff, TekstFakt, PripremilTotalDanok.Trim, Tekst2.Trim)

            FormIzv.KolkuKopii = BrojNaKopii
            FormIzv.Text = TekstFakt
            FormIzv.OutPutNa = EkranPrinter
            FormIzv.Orientacija = Orient
            ' The form gets the configured item command, which still uses the shared connection
            ' cn.
            FormIzv.PostTekRep(SqlC)

            With SqlCLogo
                .Connection = cn
                .CommandTimeout = 50
                ' The logo and display settings row is chosen by the LogoID that the layout
                ' returned.
                .CommandText = "Select Picture, PrikPakuv, PrikKomint, AltSifArt, AltImeArt, DecKolic, DecCena, Kasa, IznSoBukvi, PrikSubPoTarifi, MemoGore, MemoDolu, PresmPak, PrikNeispArt, PrikKontrBr, PrikVremePec, PrikTezina from Logo where LogoID=" + CStr(LogoID)
            End With

            FormIzv.PostSubReport(SqlCLogo, "Logo")
            FormIzv.Fakt(BrDok4.Trim, Marza.Trim, Toc200, ImeObj.Trim, Oslobod_Ddv, KasaProm, "", KojObrazec, VidPod, NacinPec, PlNac_NazivI, SmetkaPec, Banka, BrFaktura, Dogov, DataDogovor, TekstPosle, Ambal_ImePrimaMp, Smeto_BZ, SmetkaOdZbir, DodatnaSiferBorder, TrekPriem, VkKasa, IznosBukvi, DatPromTekst, PrikIznBukvi, PripremilDod.Trim, BrNarDod.Trim, DaliSoDDVVoFakt, TekstPred, PrimPlatKurs, PrikKontrBr, OpisPrevenzen)
            FormIzv.FormatFaktLogo(Font5, Font7, Font4, Font8, Font6, Font3, Font1, Font2, Koord7, Koord6, Koord8, PrevTotalBrojka, Koord1, Koord2, Koord3, Koord4, DaliSoDDVVoFakt, LeftPos, TopPosMargina, Koord5)

            ' Package weights go to the form only when the DajTezAmb parameter is "D", the same
            ' condition under which they were read.
            If DajTezAmb = "D" Then FormIzv.Ambalaza(TezinaAmbal, TezinaAmb)

            FormIzv.DodOpis(PrevoznikTekst, "")
            ' Startuvaj runs only after all data and formatting calls. The form window is shown
            ' only for the screen modes "E" and "G", and any other output value skips Show.
            FormIzv.Startuvaj()

            If EkranPrinter = "E" Or EkranPrinter = "G" Then FormIzv.Show()
        End If

    End Sub


End Class
