' Prints the food-of-animal-origin commercial document for one issued document, identified by org
' unit, document type and number. It loads the org unit and document type, reads the document
' header through a stored procedure, and assembles the recipient, carrier, place and number texts.
' It then re-points the same command at the report procedure and builds an IzvPreglMater report
' with a Logo subreport. The header reader must be closed before the command is reused or the
' carrier query runs on the shared modPrv.cn connection. Nothing is printed when BrojNaKopii is
' below 1, a key is missing, the type cannot be loaded or the document is not found.
Option Strict Off
Option Explicit On 

Imports System.Data.SqlClient
Imports System.Data
Imports WTrgP.Konv
Imports WTrgP.Msg
Imports WTrgP.TekOpc
Imports WTrgP.TekParam
Partial Public Class IzvMater

    ''' <summary>
    ''' EkranPrinter picks the output target, and only "E" or "G" also opens the report window at
    ''' the end. PoOpseg marks a call made over a range of documents, which suppresses the
    ''' missing-key and not-found messages.
    ''' </summary>
    Public Shared Sub KomercDokHrana(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal SifTipDok As String, ByVal BrDok As String, ByVal PoOpseg As Boolean, ByVal BrojNaKopii As Integer)
        ' A copy count of zero or less returns before any database work, so no report is built.
        If BrojNaKopii < 1 Then Exit Sub
        Dim Adresa As String, AdrPret As String, KodValuta As String, AltBroj As String, Pod5 As String, AltKolicDali As String, Pod4 As String, AmbalPoDok As String, ImePrev As String, Opis As String, BrNar As String, BrNarBezZnaci As String, BrDokCelo As String
        Dim KolicAmb As Decimal
        Dim KodFirma As String, NizaOrgEdCija As String, CijaOrgEd As String
        Dim cmLogo As SqlCommand
        Dim cmT As New SqlCommand()
        Dim cmP As New SqlCommand()
        cmLogo = New SqlCommand()
        Dim DajTezAmb As String, DaliValuta As String, Dev As String, PrikRabat As String, DaliPopust As String
        Dim Zbirna As DaNe
        Dim Danocen As String
        Dim DatDok As DateTime
        Dim DatValuta As String, DatDokStr As String, DatIspor As String, ParamFakt As String, EDB As String
        Dim Br2 As Integer, Br1 As Integer, IdDokr As Integer
        Dim Toc200 As Decimal
        Dim ZiroSmetka As String
        Dim Font1 As Font, Font2 As Font, Font3 As Font, Font4 As Font, Font5 As Font, Font6 As Font, Font7 As Font, Font8 As Font
        Dim Izv As IzvPreglMater
        Dim IdentifBr As String
        Dim LogoID As Integer
        Dim ImeKup As String, ImeOE As String, ImePret As String
        Dim Rok As Integer
        Dim NazivObjekt As String, BrDokOrig As String
        Dim Kasa As Decimal
        Dim Pod6 As String
        Dim KasaPoDDV As Decimal
        Dim KojaSmetka As String, Primac As String, Kontakt As String
        Dim Koord1 As Koordinati, Koord2 As Koordinati, Koord3 As Koordinati, Koord4 As Koordinati, Koord5 As Koordinati, Koord6 As Koordinati, Koord7 As Koordinati, Koord8 As Koordinati
        Dim MatBr As String, AdrPosta As String, MestoIsporaka As String, SMestoKup As String, MestoObjekt As String, MestoPret As String, SpecListaMesto As String
        Dim ZaOE As BazaOrgEd
        Dim ZaTD As BazaTipDok
        Dim DaliKopija As String, Naslov As String, KorSpremil As String, VoziloPrevoznik As String, OpisIspratnici As String, OpisDok As String, Nabavni As String
        Dim Greska As Greski
        Dim ObrazecOzn As String, Pod7 As String, FraPodr As String, AdrPrev As String, PrefixFri As String, NazivPriem As String, PrikAmbal As String, Pod3 As String, Pod2 As String, PrikTezina As String, DaliDDV As String, DopTekst As String, Pod8 As String
        Dim Zem As Zemi
        Dim PrikMemo As String, RokStr As String, NacinBroj As String, PrimanieOpis As String, PrimanieSifra As String, SifraZa As String, PoPrevzem As String, SifraKup As String
        Dim BrObjekt As Integer
        Dim SifraPat As String, SifraPrev As String, SifraZaDok As String, NazivSPRep As String
        Dim NazivRep As String = "crKomercDokHrana"
        NazivSPRep = "sp_KomercDokZaHrana"
        Naslov = "KOMERCIJALEN DOKUMENT ZA HRANA OD @IVOTINSKO POTEKLO ZA VNATRE[EN PROMET"
        Primac = ""
        ImePrev = ""
        ZaOE = New BazaOrgEd()
        ZaTD = New BazaTipDok()
        ImeKup = ""
        Adresa = ""
        AdrPosta = ""
        NazivObjekt = ""
        BrDokCelo = ""
        BrDokOrig = ""
        Dim Pod1 As String
        Dim Marza As String = ""
        Toc200 = Decimal.Zero
        DatValuta = ""
        NazivPriem = ""
        FraPodr = "S"
        PrefixFri = ""
        DaliKopija = "N"
        PrikRabat = "N"
        KojaSmetka = ""
        Dim TelPret As String, Obrazec As String, SpecFormaPec As String, Pod9 As String, Spremil As String, SufixFri As String, Pod10 As String
        Dim dr As SqlDataReader
        Dim Tekst1 As String, Tekst2 As String, Tekst3 As String, Tekst4 As String, Tekst5 As String, Tekst6 As String, Potpisal As String
        Dim TekstPosle As String = ""
        Dim TekstPred As String = ""
        DaliDDV = "N"
        DaliValuta = "N"
        NacinBroj = "N"
        KodFirma = ""
        KodValuta = ""
        Zem = New Zemi()
        Dim TelObj As String, DDVBroj As String
        Dim TezAmb As Decimal
        Dim Jazik As String, TipSledlivost As String
        Dim Br4 As Integer, Br3 As Integer
        Dim VlIzl As String = ""
        DaliPopust = "N"
        PrikTezina = "N"
        PrikMemo = "N"
        PrimanieOpis = ""
        PrimanieSifra = ""
        ParamFakt = ""
        ImeOE = ""
        Danocen = ""
        Kontakt = ""
        Dev = "N"
        AltBroj = ""
        Dim ZbirnaFaktGrp As String

        ' The flags passed here are given defaults just above, and the later numbering,
        ' firm-specific and VAT logic reads NacinBroj, KodFirma and DaliDDV after this call.
        InicParamFaktOdKonfig("", DaliDDV, DaliValuta, NacinBroj, KodFirma, "", "", KodValuta, "", DaliPopust, ParamFakt, "", "", "", "")

        KorSpremil = ""
        VoziloPrevoznik = ""
        Nabavni = "N"
        DatDokStr = ""
        IdentifBr = ""
        RokStr = ""
        TelObj = ""
        SifraKup = ""
        SpecFormaPec = ""
        Pod9 = ""
        Zbirna = DaNe.Ne
        SifraPrev = ""
        ZbirnaFaktGrp = TekParam.ZemiStr("ZbirnaFakt_Grp")
        AmbalPoDok = TekParam.ZemiStr("AmbalPoDok").Trim
        PrikAmbal = TekParam.ZemiStr("PrikAmbal").Trim
        ObrazecOzn = ""
        Obrazec = ""
        BrObjekt = 0
        MatBr = ""
        CijaOrgEd = TekParam.ZemiStr("CijaFakt_OrgEd").Trim
        NizaOrgEdCija = TekParam.ZemiStr("CijaFakt_NizaOrgEd").Trim
        MestoIsporaka = ""
        SpecListaMesto = ""
        MestoObjekt = ""
        SMestoKup = ""
        SifraPat = ""
        Kasa = Decimal.Zero
        KasaPoDDV = Decimal.Zero
        DajTezAmb = TekParam.ZemiStr("DajTezAmb").Trim
        KolicAmb = Decimal.Zero
        TezAmb = Decimal.Zero
        AltKolicDali = ""
        AdrPrev = ""
        Spremil = ""
        BrNar = ""
        BrNarBezZnaci = ""
        DatIspor = ""
        TipSledlivost = "M"

        SifOrgEd = SifOrgEd.Trim
        SifTipDok = SifTipDok.Trim
        BrDok = BrDok.Trim

        ' With any key blank and PoOpseg True, the whole Else block is skipped and the sub ends
        ' silently; only a single-document call shows the message.
        If SifOrgEd = "" Or SifTipDok = "" Or BrDok = "" Then
            If PoOpseg = False Then
                Msg.Por("MoraOrgSifBrDok")
                Exit Sub
            End If
        Else
            ' A failed org unit load is tolerated: Nabavni, ImeOE and AltKolicDali keep their
            ' defaults and printing continues.
            If ZaOE.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) Then
                Nabavni = ZaOE.Nabavni
                ImeOE = ZaOE.ImeOE
                AltKolicDali = ZaOE.AltKolicDali
            End If

            ' Unlike the org unit, the document type is required, because its flags choose the
            ' procedure and numbering below.
            If Not ZaTD.Podigni(SifTipDok, PodigniOpcii.Postoecki, Greska) Then Exit Sub

            ' Dali_Accru "D" marks a summary document, which switches to sp_PodigniDokrZbSite and
            ' disables the second customer name and the packaging weight.
            If ZaTD.Dali_Accru = "D" Then
                Zbirna = DaNe.Da
            End If

            ObrazecOzn = ZaTD.Oznaka_Obrazec
            Dev = ZaTD.Dev
            Obrazec = ZaTD.Obrazec

            SifraZa = ZaTD.Sifra_Za

            ' Only Sifra_Za "2" is refused with a message; "1" and every other value carry on.
            If SifraZa <> "1" Then
                If SifraZa = "2" Then
                    Msg.Por("NeIspFakt")
                    Exit Sub
                End If
            End If

            If NizaOrgEdCija <> "" Then
                ' NizaOrgEdCija is a comma list of unit codes, for example "1,3,5". Unit "3" keeps
                ' CijaOrgEd, while unit "4" or an empty list clears it.
                If Array.IndexOf(NizaOrgEdCija.Split(CType(",", Char)), SifOrgEd) < 0 Then
                    CijaOrgEd = ""
                End If
            Else
                CijaOrgEd = ""
            End If

            ' PoPrevzem is fixed to "F" here, so the firm check in the numbering below depends
            ' only on KodFirma.
            PoPrevzem = "F"

            FraPodr = ObjVoStr(TekParam.FraPodr)
            PrefixFri = TekParam.PrefixFri
            SufixFri = TekParam.SufixFri

            With cmT
                .Connection = modPrv.cn
                .CommandTimeout = TekOpc.TimeOutGolem
                .CommandType = CommandType.StoredProcedure

                If Zbirna = DaNe.Da Then
                    .CommandText = "sp_PodigniDokrZbSite"
                Else
                    .CommandText = "sp_PodigniDokrSite"
                End If

                .Parameters.Clear()
                ' The keys are converted to Int16, Int16 and Int32, so non-numeric or out-of-range
                ' text raises an exception here.
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
                .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))

                ' The packaging weight parameter is sent only for non-summary documents with
                ' DajTezAmb "D", matching the two places below that read KolicAmb and TezAmb.
                If Zbirna = DaNe.Ne AndAlso DajTezAmb = "D" Then
                    .Parameters.Add(New SqlParameter("@DajTezinaAmb", DajTezAmb))
                End If

                dr = .ExecuteReader()

                ' The Finally closes the reader even when a column conversion throws or the
                ' not-found branch exits, so the connection is free for later commands.
                Try
                If dr.Read() Then
                    SifraKup = ObjVoStr(dr("Sifra_Kup"))
                    SifraPrev = ObjVoStr(dr("Sifra_Prev"))
                    VlIzl = ObjVoStr(dr("VlIzl"))
                    MestoIsporaka = ObjVoStr(dr("MestoIsporaka"))
                    SpecListaMesto = MestoIsporaka

                    ' A null receiving code blanks both fields; PrimanieSifra is used later as the
                    ' receiving org unit for internal transfers.
                    If dr("Sifra_prim") Is DBNull.Value Then
                        PrimanieSifra = ""
                        PrimanieOpis = ""
                    Else
                        PrimanieSifra = Convert.ToString(dr("Sifra_prim"))
                        PrimanieOpis = Convert.ToString(dr("Imadodatna"))
                    End If

                    KojaSmetka = ObjVoStr(dr("KojaSmetka"))
                    TekstPred = ObjVoStr(dr("TekstPred"))
                    TekstPosle = ObjVoStr(dr("TekstPosle"))
                    Spremil = ObjVoStr(dr("Spremil"))
                    If Spremil.Trim <> "" Then
                        KorSpremil = modPrv.resOpisi.GetStrRob("fa-spremil") & Spremil
                    End If

                    ' Builds the order reference as unit-type/number. For example, "3", "20" and
                    ' "100" give "3-20/100", and stripping the separators gives "320100".
                    BrNar = ObjVoStr(dr("Sifra_OeNar")) & "-" & ObjVoStr(dr("Sifra_Nar")) & "/" & ObjVoStr(dr("Broj_Nar"))
                    BrNarBezZnaci = Replace(BrNar, "-", "") : BrNarBezZnaci = Replace(BrNarBezZnaci, "/", "")

                    IdentifBr = ObjVoStr(dr("Identif_Br")).Trim
                    IdDokr = ObjVoInt(dr("DokrId"))

                    SpecFormaPec = ObjVoStr(dr("Spec_Forma_Pec"))
                    If Zbirna = DaNe.Ne AndAlso DajTezAmb = "D" Then
                        ' In this mode the packaging quantity is parsed from the Spec_Forma_Pec
                        ' text, and it stays zero otherwise.
                        KolicAmb = ObjVoDec(SpecFormaPec)
                    End If

                    OpisDok = ObjVoStr(dr("Opis"))
                    OpisIspratnici = ObjVoStr(dr("Opis_Ispratnici"))
                    Danocen = ObjVoStr(dr("Danocen")).Trim
                    AltBroj = ObjVoStr(dr("AltBroj")).Trim
                    MatBr = ObjVoStr(dr("MatBr")).Trim
                    If MatBr <> "" Then
                        MatBr = " " & modPrv.resOpisi.GetStrRob("fa-matbr") & MatBr
                    End If
                    Kontakt = ObjVoStr(dr("Kontakt")).Trim

                    If Zbirna = DaNe.Ne AndAlso DajTezAmb = "D" Then
                        TezAmb = ObjVoDec(dr("TezinaAmb"))
                    End If

                    If Convert.ToString(dr("ImeKup")).Trim <> "" Then
                        ImeKup = Convert.ToString(dr("ImeKup")).Trim
                    End If

                    ' Summary documents never get the second customer name line.
                    If Zbirna = DaNe.Ne AndAlso ObjVoStr(dr("ImeKup2")).Trim <> "" Then
                        ImeKup = ImeKup & vbCrLf & ObjVoStr(dr("ImeKup2")).Trim
                    End If

                    If Convert.ToString(dr("Adresa")).Trim <> "" Then
                        Adresa = Convert.ToString(dr("Adresa"))
                    End If

                    If Convert.ToString(dr("SMesto")).Trim <> "" Then
                        SMestoKup = Convert.ToString(dr("SMesto")).Trim
                    End If

                    ' Post code and place are joined by two spaces and trimmed. Post "1000" with
                    ' an empty place gives "1000".
                    If Not Convert.ToString(dr("Posta")).Trim = "" Or Not Convert.ToString(dr("SMesto")).Trim = "" Then
                        AdrPosta = (Convert.ToString(dr("Posta")).Trim & "  " & Convert.ToString(dr("SMesto")).Trim).Trim
                    End If

                    ' The delivery object block is filled only when the document has an object
                    ' code. Its address and place are appended on new lines, and its place is kept
                    ' separately for MestoIsporaka.
                    If Not dr("Sifra_Obj") Is DBNull.Value Then
                        BrObjekt = ObjVoInt(dr("Sifra_Obj"))
                        NazivObjekt = Convert.ToString(dr("ImeObj")).Trim
                        If Convert.ToString(dr("OAdresa")).Trim <> "" Then
                            NazivObjekt = NazivObjekt & vbCrLf & Convert.ToString(dr("OAdresa")).Trim
                        End If
                        If Convert.ToString(dr("OSMesto")).Trim <> "" Then
                            NazivObjekt = NazivObjekt & vbCrLf & Convert.ToString(dr("OSMesto")).Trim
                            MestoObjekt = Convert.ToString(dr("OSMesto")).Trim
                        End If
                    End If

                    TelObj = ObjVoStr(dr("Telefon"))
                    DatDok = Convert.ToDateTime(dr("Datum_Dok"))
                    ' The due date is the document date plus Rok days, in dd/MM/yyyy, while the
                    ' delivery date below uses dd.MM.yyyy.
                    DatValuta = Format(DateAdd(DateInterval.Day, Convert.ToInt16(dr("Rok")), DatDok), "dd/MM/yyyy")
                    Rok = ObjVoInt(dr("Rok"))

                    SifraPat = ObjVoStr(dr("Sifra_Pat")).Trim

                    ' NacinBroj "D" prints the bare number. Otherwise the number is prefix,
                    ' unit-type/number and suffix, so PrefixFri "P", unit "3", type "12", number
                    ' "45" and an empty suffix give "P3-12/45". With "A" and an AltBroj, the
                    ' alternate number is printed and the composed one is kept in BrDokOrig.
                    If NacinBroj <> "D" Then
                        BrDokCelo = PrefixFri & SifOrgEd.Trim & "-" & SifTipDok.Trim & "/" & BrDok & SufixFri
                        If NacinBroj = "A" AndAlso AltBroj <> "" Then
                            BrDokOrig = PrefixFri & SifOrgEd.Trim & "-" & SifTipDok.Trim & "/" & BrDok & SufixFri
                            BrDokCelo = AltBroj
                        End If
                        ' For this firm code and unit "5", the route code replaces the unit and
                        ' the prefix and suffix are dropped. SifraPat "R7" gives "R7-12/45".
                        If KodFirma = "ALMA" AndAlso SifOrgEd.Trim = "5" AndAlso SifraPat <> "" Then
                            BrDokCelo = SifraPat.Trim & "-" & SifTipDok.Trim & "/" & BrDok
                        End If
                        ' For this firm code the composed number is rebuilt and overrides any
                        ' alternate number chosen above.
                        If KodFirma = "KAV" AndAlso PoPrevzem = "F" Then
                            BrDokCelo = PrefixFri & SifOrgEd.Trim & "-" & SifTipDok.Trim & "/" & BrDok & SufixFri
                        End If
                    Else
                        BrDokCelo = BrDok
                    End If

                    Marza = Convert.ToString(dr("Marza"))
                    Toc200 = ObjVoDec(dr("Toc200"))

                    RokStr = ObjVoStr(dr("Rok"))

                    ' Placeholders in the closing text are filled from the header: "%r" becomes
                    ' the Rok value and "%i" becomes Toc200. "Pay in %r days" with Rok 15 becomes
                    ' "Pay in 15 days".
                    If TekstPosle <> "" Then
                        TekstPosle = Replace(TekstPosle, "%r", RokStr)
                        TekstPosle = Replace(TekstPosle, "%i", ObjVoStr(Toc200))
                    End If
                    SifraZaDok = Convert.ToString(dr("Sifra_za"))

                    Kasa = ObjVoDec(dr("Kasa"))
                    KasaPoDDV = ObjVoDec(dr("KasaPoDDV"))

                    If ObjVoStr(dr("Datum_Ispor")) <> "" Then
                        DatIspor = Format(dr("Datum_Ispor"), "dd.MM.yyyy")
                    End If

                    ' The reader is closed as soon as the header is copied, before the carrier
                    ' query opens another reader on the same connection.
                    dr.Close()

                    ' A leading line break is added to non-empty address parts, so joining them
                    ' into Primac puts each part on its own line.
                    If Adresa.Trim <> "" Then
                        Adresa = vbCrLf & Adresa.Trim
                    End If

                    If AdrPosta.Trim > "" Then
                        AdrPosta = vbCrLf & AdrPosta.Trim
                    End If

                    ' With a delivery object, the recipient is the customer name followed by the
                    ' object number and the object text. Without one, it is the customer name,
                    ' address and post line.
                    If BrObjekt > 0 Then
                        Primac = ImeKup & vbCrLf & ObjVoStr(BrObjekt) & " " & NazivObjekt
                    Else
                        Primac = ImeKup & Adresa & AdrPosta
                    End If

                    ' The delivery place prefers the object's place and falls back to the
                    ' customer's place. This overwrites the value read from the header, which
                    ' survives only in SpecListaMesto.
                    If MestoObjekt <> "" Then
                        MestoIsporaka = MestoObjekt
                    Else
                        MestoIsporaka = SMestoKup
                    End If

                    DatDokStr = Convert.ToString(Format(DatDok, "dd/MM/yyyy")).Trim
                Else
                    If Not PoOpseg Then
                        Msg.Por("NemaDok")
                    End If
                    dr.Close()
                    Exit Sub
                End If
                Finally
                    If Not dr.IsClosed Then dr.Close()
                End Try

                ' The traceability mode sent to the report procedure is "W" when Whm is "D", "K"
                ' for RokKontr "K", "R" or "2", and "M" otherwise.
                If TekParam.Whm = "D" Then
                    TipSledlivost = "W"
                ElseIf TekParam.RokKontr = "K" OrElse TekParam.RokKontr = "R" OrElse TekParam.RokKontr = "2" Then
                    TipSledlivost = "K"
                Else
                    TipSledlivost = "M"
                End If

                ' The same command is re-pointed at the report procedure with the same keys; it is
                ' not executed here but handed to the report through PostTekRep.
                .CommandText = NazivSPRep
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
                .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))
                ' An empty mode would be sent as DBNull instead of an empty string.
                .Parameters.Add(New SqlParameter("@TipSledlivost", IIf(TipSledlivost = "", DBNull.Value, TipSledlivost)))
            End With

            ' The carrier block is built as the name, then the address, then post and place, each
            ' on its own line. The vehicle text is kept for the report's footer arguments.
            If SifraPrev.Trim <> "" Then
                With cmP
                    .Connection = modPrv.cn
                    .CommandTimeout = TekOpc.TimeOutStd
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_PodigniMatic"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra", SifraPrev))
                    .Parameters.Add(New SqlParameter("@Tabela", "Prevoznik"))
                    dr = .ExecuteReader()
                    If dr.Read() Then
                        ImePrev = Convert.ToString(dr("ImePrev")).Trim
                        AdrPrev = Convert.ToString(dr("Adresa")).Trim
                        If AdrPrev <> "" Then
                            ImePrev = ImePrev & vbCrLf & AdrPrev
                        End If
                        AdrPrev = Convert.ToString(dr("Posta")).Trim & "  " & Convert.ToString(dr("Smesto")).Trim
                        If AdrPrev <> "" Then
                            ImePrev = ImePrev & vbCrLf & AdrPrev
                        End If
                        VoziloPrevoznik = Convert.ToString(dr("Vozilo")).Trim
                    End If
                End With
                dr.Close()
            End If

            ' A document with no customer and type code "3" is addressed to the receiving org
            ' unit. It shows that unit's code and name and its delivery place, or the issuer's
            ' place when that is blank. Reusing ZaOE is harmless because its earlier values were
            ' copied at load time.
            If SifraKup = "" AndAlso SifraZaDok = "3" Then
                With ZaOE
                    If .Podigni(PrimanieSifra, PodigniOpcii.Postoecki, Greska) Then
                        Primac = CStr(.Sifra_OE) & " " & .ImeOE
                        If .MestoIsporaka.Trim <> "" Then
                            Primac = Primac & vbCrLf & .MestoIsporaka.Trim
                        Else
                            Primac = Primac & vbCrLf & TekParam.MestoPret.Trim
                        End If
                    End If
                End With
            End If

            Jazik = "HR"
            ' This call is the only source of LogoID, DDVBroj, ZiroSmetka, TelPret, Potpisal and
            ' Tekst2 to Tekst6 used later, looked up for the document's unit and type.
            NajdiPodZaDok(Jazik, Convert.ToInt32(SifOrgEd), Convert.ToInt32(SifTipDok), ImePret, AdrPret, MestoPret, TelPret, Opis, EDB, DDVBroj, ZiroSmetka, Tekst1, Tekst2, Tekst3, Tekst4, Tekst5, Tekst6, Font5, Font7, Font4, Font8, Font6, Font3, Font1, Font2, Koord7, Koord6, Koord8, LogoID, Pod1, Pod2, Pod3, Pod4, Pod5, Pod6, Br1, Br2, Potpisal, Koord1, Koord2, Koord3, Koord4, Pod7, "", Br3, Br4, Pod8, Koord5, Pod9, Pod10, "", "", "", "")

            ' These parameter values replace the issuer name, address, place, EDB and description
            ' just obtained, so the parameters take precedence on this document.
            ImePret = TekParam.ImePret.Trim
            AdrPret = TekParam.AdresaPret.Trim
            MestoPret = TekParam.MestoPret.Trim
            EDB = TekParam.EDB.Trim
            Opis = TekParam.ZemiStr("Opis_DokZaHrana").Trim

            ' The report is created with the recipient and carrier texts already assembled, and
            ' the copy count and output target come from the caller.
            Izv = New IzvPreglMater(NazivRep, NazivSPRep, Naslov, Primac.Trim, ImePrev.Trim)
            Izv.KolkuKopii = BrojNaKopii
            Izv.Text = Naslov
            Izv.OutPutNa = EkranPrinter
            Izv.PostTekRep(cmT)

            With cmLogo
                .Connection = modPrv.cn
                .CommandTimeout = 50
                ' The selected Logo row supplies the picture and display switches for the "Logo"
                ' subreport. LogoID is an Integer, so only digits are concatenated into the query.
                .CommandText = "Select Picture, PrikPakuv, PrikKomint, AltSifArt, AltImeArt, DecKolic, DecCena, Kasa, IznSoBukvi, PrikSubPoTarifi, MemoGore, MemoDolu, PresmPak, PrikNeispArt, PrikKontrBr, PrikVremePec, PrikTezina from Logo where LogoID=" & CStr(LogoID)
            End With
            Izv.PostSubReport(cmLogo, "Logo")

            ' The header texts computed above are passed in one call, including the composed
            ' number, the totals and the closing text with its placeholders already filled.
            Izv.Fakt(BrDokCelo.Trim, Danocen, Toc200, NazivObjekt.Trim, "", Kasa, PrikRabat, TipObrazec.Faktura, ImePret, AdrPret, MestoPret, TelPret, Opis, EDB, DDVBroj, ZiroSmetka, TekstPosle, Tekst2, Tekst3, Tekst4, Tekst5, Tekst6, KasaPoDDV, DatIspor, ImeKup, Potpisal, KorSpremil.Trim, VoziloPrevoznik.Trim, DaliDDV, TekstPred, PrikMemo, DopTekst, OpisIspratnici)

            ' Sub-grouping is applied only for KodFirma "QUALEREX", using FraPodr from TekParam.
            If KodFirma = "QUALEREX" Then
                Izv.Podreduvanje(FraPodr)
            End If

            ' Packaging is shown whenever DajTezAmb is "D". For summary documents both values stay
            ' zero because they were never read.
            If DajTezAmb = "D" Then
                Izv.Ambalaza(KolicAmb, TezAmb)
            End If

            ' The report is generated first, and the window is shown only for the "E" and "G"
            ' targets; other targets get no window.
            Izv.Startuvaj()
            If EkranPrinter = "E" Or EkranPrinter = "G" Then
                Izv.Show()
            End If
        End If

    End Sub

End Class
