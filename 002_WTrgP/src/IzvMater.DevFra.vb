' Prints or previews one foreign-currency sales document in one of several forms (invoice, packing
' list, statement, quality certificate, conformity statement, declaration or specification).
' DevFra checks the key and the document type, then picks a report name and an item procedure from
' the form kind, the language and the CenaVal parameter. It reads the header row with
' sp_PodigniDevfSite and builds the payer, reference/date and instruction text blocks from it.
' SqlCmdFakt is then pointed at the item procedure and handed to an IzvPreglMater page, together
' with layout data from NajdiPodZaDok, optional bank-account data and a Logo subreport. Each
' reader is closed before the next command runs on the shared connection cn, and Startuvaj runs
' only after the page is fully set up.
Imports System.Data.SqlClient
Partial Public Class IzvMater

   ''' <summary>
   ''' EkranPrinter "E" or "G" makes the finished page show at the end. PoOpseg True silences the
   ''' user messages for a missing key or a missing document. KojJazik, CenaVal and PrikCena
   ''' together choose the report variant and the label wording.
   ''' </summary>
   Public Shared Sub DevFra(ByVal EkranPrinter As String, _
                            ByVal SifOrgEd As String, _
                            ByVal BrDok As String, _
                            ByVal KojObrazec As TipObrazec, _
                            ByVal PoOpseg As Boolean, _
                            ByVal BrojNaKopii As Integer, _
                            ByVal KojJazik As String, _
                            ByVal SifraDok As String, _
                            ByVal DatPec As String, _
                            ByVal PrikCena As PrikaziSto, _
                            ByVal GrpBy As GrupirajPo, _
                            Optional ByVal DaliPoStilovi As DaNe = DaNe.Ne, _
                            Optional ByVal LoadingDate As String = "", _
                            Optional ByVal PrikKontrBr As String = "N")

      ' A copy count of zero or less returns before any database or parameter work.
      If BrojNaKopii < 1 Then
         Exit Sub
      End If

      ' SqlCmdFakt is used twice. It first reads the header, and is then reconfigured for the item
      ' procedure and passed unexecuted to the report page.
      Dim SqlCmdFakt As New SqlCommand
      Dim SqlCmdNal As New SqlCommand
      Dim SqlCmdLogo As New SqlCommand
      Dim SoKlient As String
      Dim SoAdresa As String
      Dim SoDeviznIznos As String
      Dim SoZiro As String
      Dim SoBanka As String
      Dim SoBankaAdr As String
      Dim SoKorBanka As String
      Dim SoKorSwift As String
      Dim SoPartner As String
      Dim SoRokPlakjanje As String
      Dim SoDatumPl As String
      Dim SoDatumIsprak As String
      Dim SoVaziOd As String
      Dim SoVaziDo As String
      Dim Font1 As Font
      Dim Font2 As Font
      Dim Font3 As Font
      Dim Font4 As Font
      Dim Font5 As Font
      Dim Font6 As Font
      Dim Font7 As Font
      Dim Font8 As Font
      Dim Koord1 As Koordinati
      Dim Koord2 As Koordinati
      Dim Koord3 As Koordinati
      Dim Koord4 As Koordinati
      Dim Koord5 As Koordinati
      Dim Koord6 As Koordinati
      Dim Koord7 As Koordinati
      Dim Koord8 As Koordinati
      Dim LogoID As Integer
      Dim SoFormat As String
      Dim SoDop1 As String
      Dim SoDop2 As String
      Dim SoDop3 As String
      Dim SoDop4 As String
      Dim SoDop5 As String
      Dim SoDop6 As String
      Dim SoDop7 As String
      Dim ZgolemiPrevozSt As Integer
      Dim VostrokHeight As Integer
      Dim SoUslovi As String
      Dim SoDatumDosp As String
      Dim Broj1 As Integer
      Dim Broj2 As Integer
      Dim AltAdresaDali As String
      Dim SoSwift As String
      Dim SoIBAN As String
      Dim SoIncoterm As String
      Dim BrKolet As String
      Dim Bruto As String
      Dim Neto As String
      Dim SoVozilo As String
      Dim SoPaleti As String
      Dim AltNazKup As String
      Dim AltAdrKup As String
      Dim Opis As String
      Dim NarBr As String
      Dim NarSif As String
      Dim SoBrojNar As String
      Dim Naslov As String
      Dim SifraZa As String
      ' An empty string keeps the statement check below from failing when no customer is found
      Dim KontrolBroj As String = ""
      Dim SoKoefVal As String
      Dim SoEndSelect As String
      Dim Danocen As String
      Dim DatumDok As Date
      Dim SotipP As String
      Dim pamDriv As String
      Dim Strana As IzvPreglMater
      Dim Citac As SqlDataReader
      Dim Greska As Greski
      ' These defaults stay in effect when KojObrazec matches none of the branches below. The
      ' report is then crDevFaktura with the sp_StavkiPoDevFDok items, in portrait.
      Dim ImeObrazec As String = "crDevFaktura"
      Dim ImeProc As String = "sp_StavkiPoDevFDok"
      Dim Orientacija As String = "P"
      Dim SoPayerTad As String = ""
      Dim SoKolNaKnigovodstvo As String = ""
      Dim SoOrgEd As New BazaOrgEd
      Dim SoTipDok As New BazaTipDok
      Dim NazKup As String = ""
      Dim NazKup2 As String = ""
      Dim AdrKup As String = ""
      Dim Mesto As String = ""
      Dim Zemja As String = ""
      Dim SoInstrukcii As String = " "
      Dim SoKoefConv As String = " "
      Dim DatDosp As String = ""
      Dim OpsegOE As String = "S"
      Dim SoKliens As String = ""
      Dim SoSmetka As String = ""
      Dim SoTekstPosl As String = ""
      Dim SoTekstPred As String = ""
      Dim NazVal As String = "EUR"
      Dim SoValuta As String = ""
      ' This is the home-currency code. Matching it against the document currency selects the
      ' domestic service layout and labels.
      Dim SifValuta As String = TekParam.ZemiStr("SifraDenar").Trim()
      Dim SifKomint As String = ""
      Dim SoNazivDokHead As String = ""
      Dim SoIspZemja As String = ""
      Dim SoMesto As String = ""
      Dim SoSifDok As String = ""
      Dim SoPrikUos As String = ""
      ' Prefix for the printed document number. It is stripped again in one CenaVal variant (see
      ' the Replace further down).
      Dim KolNaKop As String = "No "
      ' When this parameter is "D", the printed number is BrDok alone instead of the composed
      ' prefix-unit-type/number form.
      Dim KF As String = TekParam.ZemiStr("Samo_BrDok")
      Dim Fir As String = TekParam.KojaFirma.Trim
      Dim CenaVal As String = TekParam.ZemiStr("CijaDevFakt").Trim
      Dim SoDevIzjavaTekst As String = TekParam.ZemiStr("DevIzjavaTekst").Trim()
      Dim SoDevIzjavaTekst2 As String = TekParam.ZemiStr("DevIzjavaTekst2").Trim()
      Dim SoQualCert As String = TekParam.ZemiStr("DevQualCert").Trim()
      Dim SoDeklaracija As String = TekParam.ZemiStr("DevDeklTekst").Trim()
      Dim PoIat As String = TekParam.ZemiStr("DevIzjGrpBy").Trim()
      Dim Cena As Decimal = 0
      Dim FMLRaboti As String = "D"
      Dim Ispratnica As String = ""
      Dim Telefon As String = ""
      Dim Fax As String = ""
      Dim SoIzjava As String = ""
      Dim SoPriloziNaFak As String = ""
      Dim PrikazPoCont As String = "K"
      Dim SoOpisZbir As String = ""
      Dim SoRef As String = ""
      Dim SoDop8 As String = ""
      Dim SoDop9 As String = ""
      Dim DaliVoIzjava As String = TekParam.ZemiStr("dalivoizjava").Trim()
      Dim SoDopDokPod As String = TekParam.ZemiStr("dopdok_devfakt").Trim()
      Dim SoGroupConsignee As String = ""
      Dim KomInt As New BazaKomint

      ' Consignee grouping ("C") is used only when the dopdok_devfakt parameter contains "P" and
      ' the caller groups by customs number. The flag reaches Strana.GrpBy only for packing lists.
      If SoDopDokPod.IndexOf("P") > -1 AndAlso GrpBy = GrupirajPo.PoCarinskiBroj Then
         SoGroupConsignee = "C"
      End If

      ' The values are trimmed before the emptiness test, so a whitespace-only unit or number
      ' counts as missing. SifraDok is not trimmed.
      SifOrgEd = SifOrgEd.Trim()
      BrDok = BrDok.Trim()

      ' With a missing key and PoOpseg True, the whole body is skipped silently and nothing is
      ' printed.
      If SifOrgEd = "" Or BrDok = "" Or SifraDok = "" Then
         If PoOpseg = False Then
            Msg.Por("MoraOrgSifBrDok")
            Exit Sub
         End If
      Else

         With SoOrgEd
            ' SoRef comes from the organisational unit's AltKolicDali. If the lookup fails it
            ' stays "", and it can be replaced later for one CenaVal variant.
            If .Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) Then
               SoRef = .AltKolicDali
            End If
         End With

         ' If the document type is not found, SifraZa stays Nothing. VB compares Nothing as "", so
         ' the check below also rejects unknown types with the NePriemnKalk message.
         If SoTipDok.Podigni(SifraDok, PodigniOpcii.Postoecki, Greska) Then
            SoNazivDokHead = SoTipDok.ImeDok
            SifraZa = SoTipDok.Sifra_Za
         End If

         If SifraZa <> "1" Then
            Msg.Por("NePriemnKalk")
            Exit Sub
         End If

         ' Any other PrikCena keeps the default "K". The letter is passed to Strana.DevFakt2 for
         ' invoices.
         If PrikCena = PrikaziSto.BTezina Then
            PrikazPoCont = "B"
         ElseIf PrikCena = PrikaziSto.NTezina Then
            PrikazPoCont = "N"
         ElseIf PrikCena = PrikaziSto.KomPakuv Then
            PrikazPoCont = "P"
         ElseIf PrikCena = PrikaziSto.TranspPakuv Then
            PrikazPoCont = "T"
         End If

         ' SotipP is fixed to "F", so the header-formatting block and the layout-key block below
         ' always run.
         SotipP = "F"


         ' The report name is a prefix plus the CenaVal parameter. For example, language "R" with
         ' CenaVal "ABC" gives "crDevFakturaRABC". The net-weight suffix applies only to one
         ' variant in the default language.
         If KojObrazec = TipObrazec.Faktura Then
            If KojJazik = "R" Then
               ImeObrazec = "crDevFakturaR" & CenaVal
            ElseIf KojJazik = "S" Then
               ImeObrazec = "crDevFakturaS" & CenaVal
            Else
               If CenaVal = "PRILENO" And PrikCena = PrikaziSto.NTezina Then
                  ImeObrazec = "crDevFaktura" & CenaVal & "_NT"
               Else
                  ImeObrazec = "crDevFaktura" & CenaVal
               End If

            End If
            ' Only invoices take the number prefix and suffix. Other forms leave SoKliens "" and
            ' SoEndSelect Nothing, which concatenate as empty text in the composed number.
            OpsegOE = Konv.ObjVoStr(TekParam.FraPodr)
            SoKliens = TekParam.PrefixFri
            SoEndSelect = TekParam.SufixFri
         ElseIf KojObrazec = TipObrazec.PakingLista Then
            If KojJazik = "S" Then
               ImeObrazec = "crDevPakListaS" & CenaVal
            Else
               ImeObrazec = "crDevPakLista" & CenaVal
            End If
            ' Packing lists and specifications read their items through the lot-level procedure
            ' instead of the default one.
            ImeProc = "sp_StavkiPoDevFDokSoLotovi"
            OpsegOE = Konv.ObjVoStr(TekParam.FraPodr)
            If CenaVal = "OBBEVIA" Then
               OpsegOE = "C"
            End If

         ElseIf KojObrazec = TipObrazec.Izjava Then
            ImeObrazec = "crDevIzjava" & CenaVal

            ' Statements use the DevIzjGrpBy parameter as the range code only when it is set.
            ' Otherwise the default "S" remains.
            If PoIat <> "" Then
               OpsegOE = PoIat
            End If

         ElseIf KojObrazec = TipObrazec.QualCertif Then
            ' Quality certificates and conformity statements share one report. They differ only in
            ' the title set from the header row below.
            ImeObrazec = "crDevQualCert" & CenaVal
         ElseIf KojObrazec = TipObrazec.ConfirmStatement Then
            ImeObrazec = "crDevQualCert" & CenaVal
         ElseIf KojObrazec = TipObrazec.Deklaracija Then
            ImeObrazec = "crDevDeklaracija" & CenaVal
         ElseIf KojObrazec = TipObrazec.Specifikacija Then
            ImeProc = "sp_StavkiPoDevFDokSoLotovi"
            ImeObrazec = "crDevSpecif" & CenaVal
            If CenaVal = "OBBEVIA" Then
               OpsegOE = "C"
            End If
         End If


         With SqlCmdFakt
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniDevfSite"
            .Parameters.Clear()
            ' Convert.ToInt16 and Convert.ToInt32 throw on a non-numeric key or on a unit code
            ' above 32767. Such exceptions leave this method before any reader is opened.
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            .Parameters.Add(New SqlParameter("@Broj_DevF", Convert.ToInt32(BrDok)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", Konv.ObjVoInt(SifraDok)))

            Citac = .ExecuteReader

            ' When no header row exists, the user gets NemaDok (unless PoOpseg is set), the reader
            ' is closed, and nothing is printed.
            If Citac.Read Then
               ' Only invoices take their title from the header row. Language "E" uses NaslovDok,
               ' "S" uses NaslovPrIme falling back to NaslovDok, and any other language uses
               ' NaslovObicPr. Later steps can still replace Naslov.
               If KojObrazec = TipObrazec.Faktura Then
                  If KojJazik = "E" Then
                     Naslov = UCase(Convert.ToString(Citac("NaslovDok")))
                  ElseIf KojJazik = "S" Then
                     Naslov = UCase(Convert.ToString(Citac("NaslovPrIme"))).Trim
                     If Naslov = "" Then
                        Naslov = UCase(Convert.ToString(Citac("NaslovDok")))
                     End If

                  Else
                     Naslov = UCase(Convert.ToString(Citac("NaslovObicPr")))
                  End If
               ElseIf KojObrazec = TipObrazec.PakingLista Then
                  If KojJazik = "S" Then
                     Naslov = "PAKING LISTA"
                  Else
                     Naslov = "PACKING LIST"
                  End If
               ElseIf KojObrazec = TipObrazec.Izjava Then
                  Naslov = "IZJAVA"
               ElseIf KojObrazec = TipObrazec.QualCertif Then
                  Naslov = "QUALITY CERTIFICATE"
               ElseIf KojObrazec = TipObrazec.ConfirmStatement Then
                  Naslov = "CONFORMITY STATEMENT"
               ElseIf KojObrazec = TipObrazec.Deklaracija Then
                  Naslov = "DECLARATION"
               ElseIf KojObrazec = TipObrazec.Specifikacija Then
                  Naslov = "SPECIFICATION"

               End If

               SifKomint = Konv.ObjVoStr(Citac!Sifra_Kup)
               SoSifDok = Konv.ObjVoStr(Citac!Sifra_Dok)

               SoSmetka = Konv.ObjVoStr(Citac!KojaSmetka)
               SoBanka = Konv.ObjVoStr(Citac!Banka)

               SoIncoterm = Konv.ObjVoStr(Citac!Paritet)
               BrKolet = Konv.ObjVoStr(Citac!Koleti)
               Bruto = Konv.ObjVoStr(Citac!Bruto)
               Neto = Konv.ObjVoStr(Citac!Neto)
               SoSwift = Konv.ObjVoStr(Citac!Swift)
               SoVozilo = Konv.ObjVoStr(Citac!Vozilo)
               SoTekstPosl = Konv.ObjVoStr(Citac!TekstPosle)
               SoTekstPred = Konv.ObjVoStr(Citac!TekstPred)
               SoPaleti = Konv.ObjVoStr(Citac!Paleti)

               SoPrikUos = Konv.ObjVoStr(Citac!Usluzna)
               SoIspZemja = Konv.ObjVoStr(Citac!IspZemja)
               SoMesto = Konv.ObjVoStr(Citac!IspMesto)

               ' DevIznos is the document total. It is passed to DevFakt and, for language "S",
               ' spelled out in words below.
               Cena = Konv.ObjVoDec(Citac!DevIznos)

               ' A DenLogo value of "D" switches the reference label, the date label and the
               ' layout key to the domestic ("DM") style further down.
               FMLRaboti = Konv.ObjVoStr(Citac!DenLogo)

               AltNazKup = Konv.ObjVoStr(Citac!Alt_ImeKup)
               AltAdrKup = Konv.ObjVoStr(Citac!Alt_Adresa).Trim

               Opis = Konv.ObjVoStr(Citac!Opis).Trim
               Ispratnica = Konv.ObjVoStr(Citac!Ispratnica).Trim

               ' The sales-person text is "code  name" only when Sifra_Pat is present.
               ' SoPriloziNaFak keeps the bare ImePat regardless.
               SoIzjava = Konv.ObjVoStr(Citac!Sifra_Pat).Trim
               If SoIzjava <> "" Then
                  SoIzjava = SoIzjava + "  " + Konv.ObjVoStr(Citac!ImePat).Trim

               End If
               SoPriloziNaFak = Konv.ObjVoStr(Citac!ImePat).Trim

               NarBr = Konv.ObjVoStr(Citac!Sifra_Nar).Trim
               NarSif = Konv.ObjVoStr(Citac!Sifra_OeNar).Trim
               SoBrojNar = Konv.ObjVoStr(Citac!Broj_Nar).Trim
               ' The order reference is formatted through UnvFormat.OeDokBroj only when the header
               ' names an order.
               If NarBr <> "" Then
                  NarBr = UnvFormat.OeDokBroj(NarSif, NarBr, SoBrojNar)
               End If



               If SotipP = "F" Then


                  ' Language "R" takes the buyer name and address from the alternate columns.
                  ' Every part after the name starts with vbCrLf, so the later concatenation puts
                  ' one part per line and empty parts add no blank lines.
                  If KojJazik <> "R" Then
                     If Convert.ToString(Citac("ImeKup")).Trim <> "" Then
                        NazKup = Convert.ToString(Citac("ImeKup")).Trim
                     End If


                     If Convert.ToString(Citac("Adresa")).Trim <> "" Then
                        AdrKup = vbCrLf + Convert.ToString(Citac("Adresa")).Trim
                     End If
                  Else
                     If Convert.ToString(Citac("Alt_ImeKup")).Trim <> "" Then
                        NazKup = Convert.ToString(Citac("Alt_ImeKup")).Trim
                     End If

                     If Convert.ToString(Citac("Alt_Adresa")).Trim <> "" Then
                        AdrKup = vbCrLf + Convert.ToString(Citac("Alt_Adresa")).Trim
                     End If

                  End If

                  ' When there is no separate alternate address, AltAdrKup falls back to the main
                  ' address, which already starts with a line break.
                  If AltAdrKup <> "" Then
                     AltAdrKup = vbCrLf + AltAdrKup
                  Else
                     AltAdrKup = AdrKup
                  End If

                  If Convert.ToString(Citac("ImeKup2")).Trim <> "" Then
                     NazKup2 = vbCrLf + Convert.ToString(Citac("ImeKup2")).Trim
                  End If


                  ' For example, Posta "1000" and SMesto "Town" give a line break followed by
                  ' "1000  Town". With an empty Posta, the inner Trim drops the leading spaces,
                  ' leaving just "Town".
                  If Convert.ToString(Citac("Posta")).Trim <> "" Or Convert.ToString(Citac("SMesto")).Trim <> "" Then
                     Mesto = vbCrLf + (Convert.ToString(Citac("Posta")).Trim + "  " + Convert.ToString(Citac("SMesto"))).Trim
                  End If

                  If Konv.ObjVoStr(Citac("Zemja")).Trim <> "" Then
                     Zemja = vbCrLf + Convert.ToString(Citac("Zemja")).Trim
                  End If

                  ' The tax number line is labelled "PIB" for language "S" and "Vat No."
                  ' otherwise. For one FirmaRPT value it is left out in the non-"S" case, and
                  ' Danocen stays Nothing, which concatenates as empty text.
                  If Konv.ObjVoStr(Citac("Danocen")).Trim <> "" Then
                     If KojJazik = "S" Then
                        Danocen = vbCrLf + "PIB: " + Convert.ToString(Citac("Danocen")).Trim
                     Else
                        If TekParam.FirmaRPT <> "PRILENO" Then
                           Danocen = vbCrLf + "Vat No.: " + Convert.ToString(Citac("Danocen")).Trim
                        End If

                     End If

                  End If


                  Telefon = Konv.ObjVoStr(Citac("Telefon")).Trim
                  If Telefon <> "" Then
                     Telefon = "Tel.: " + Telefon
                  End If

                  Fax = Konv.ObjVoStr(Citac("Fax")).Trim
                  If Fax <> "" Then
                     Fax = "Fax: " + Fax
                  End If

               End If

               ' DatPec, when given, overrides the stored document date. The due date adds Rok
               ' days, so a Rok of 30 prints a date 30 days later in dd.MM.yyyy form. Any
               ' conversion failure, including a null Rok, closes the reader before the exception
               ' is rethrown.
               Try
                  If DatPec = "" Then
                     DatumDok = Convert.ToDateTime(Citac("Datum_Dok"))
                  Else
                     DatumDok = Convert.ToDateTime(DatPec)
                  End If

                  DatDosp = Format(DateAdd(DateInterval.Day, Convert.ToInt16(Citac("Rok")), DatumDok), "dd.MM.yyyy")
               Catch
                  Citac.Close()
                  Throw
               End Try

               ' With KF not "D", the number is composed from its parts. For example, prefix "P",
               ' unit "12", type "5", number "340" and an empty suffix give "No P12-5/340".
               If KF <> "D" Then


                  SoKoefConv = KolNaKop & SoKliens & SifOrgEd.Trim & "-" & SifraDok & "/" & _
                        BrDok & SoEndSelect

                  If CenaVal = "DRALAZO" Then
                     SoKoefConv = SoKoefConv + "   " + Konv.ObjVoStr(Ispratnica)
                  End If

               Else
                  SoKoefConv = BrDok
               End If


               ' Delivery instructions stay a single space when the header has no object code.
               ' Otherwise they read "(code) name", followed by the address and place on separate
               ' lines when these are present.
               If Citac("Sifra_Obj") IsNot DBNull.Value Then
                  SoInstrukcii = "(" + Convert.ToString(Citac("Sifra_Obj")).Trim + ") " + _
                                 Convert.ToString(Citac("ImeObj")).Trim


                  If Convert.ToString(Citac("OAdresa")).Trim <> "" Then
                     SoInstrukcii = SoInstrukcii + vbCrLf + Convert.ToString(Citac("OAdresa")).Trim
                  End If

                  If Convert.ToString(Citac("OSMesto")).Trim <> "" Then
                     SoInstrukcii = SoInstrukcii + vbCrLf + Convert.ToString(Citac("OSMesto")).Trim
                  End If
               End If

               SoValuta = Konv.ObjVoStr(Citac!KojaVal)


               ' Service documents (Usluzna "D") switch to the service report. The domestic "UMK"
               ' variant, with the document-type name as title, is chosen when the currency is the
               ' home currency or the dispatch country is "mk" in any case.
               If SoPrikUos = "D" Then
                  If SoValuta = SifValuta _
                     OrElse LCase(SoIspZemja) = "mk" Then
                     ImeObrazec = "crDevFakturaUMK" & CenaVal
                     Naslov = SoNazivDokHead
                  Else
                     ImeObrazec = "crDevFakturaU" & CenaVal
                  End If

               End If

               ' The reference block starts with a customer-code label. Its wording depends on the
               ' domestic service case, on DenLogo and on the language.
               If SoPrikUos = "D" AndAlso SoValuta = SifValuta Then
                  SoKolNaKnigovodstvo = "Pov. na br.:" + Convert.ToString(Citac("Sifra_Kup"))
               ElseIf FMLRaboti = "D" Then
                  SoKolNaKnigovodstvo = "Pov. na br.:" + Convert.ToString(Citac("Sifra_Kup"))
               Else
                  If KojJazik = "S" Then
                     SoKolNaKnigovodstvo = "Poz. na br.: " + Convert.ToString(Citac("Sifra_Kup"))
                  Else
                     SoKolNaKnigovodstvo = "Ref. No.: " + Convert.ToString(Citac("Sifra_Kup"))
                  End If
               End If

               ' The order-number line ends the first line of the block. When an order exists but
               ' one FirmaRPT value suppresses it, no line break is added there.
               If NarBr <> "" Then
                  If TekParam.FirmaRPT <> "OBBEVIA" Then
                     If KojJazik = "S" Then
                        SoKolNaKnigovodstvo = SoKolNaKnigovodstvo + "        Naru|benica broj: " + NarBr + vbCrLf
                     Else
                        SoKolNaKnigovodstvo = SoKolNaKnigovodstvo + "        Order number: " + NarBr + vbCrLf
                     End If
                  End If
               Else
                  SoKolNaKnigovodstvo = SoKolNaKnigovodstvo + vbCrLf
               End If

               ' All header fields have been read into locals by now. The reader is closed before
               ' the currency and customer lookups run.
               Citac.Close()

               ' NazVal keeps "EUR" when the header has no currency or the currency lookup fails.
               If SoValuta <> "" Then
                  Dim OVal As New BazaValuti
                  If OVal.Podigni(SoValuta, PodigniOpcii.Postoecki, Greska) Then
                     NazVal = OVal.ImeVal
                  End If
               End If

               ' This is the default payer block. The CenaVal and AltAdresaDali branches after
               ' NajdiPodZaDok can replace it.
               SoPayerTad = NazKup & NazKup2 & AdrKup & Mesto & Zemja & Danocen

               ' Domestic service documents always use the Macedonian date labels. Otherwise
               ' language "R" uses "Data" with a slash date format. The due-date line is left out
               ' for one CenaVal variant in both paths.
               If SoPrikUos = "D" AndAlso SoValuta = SifValuta Then

                  SoKolNaKnigovodstvo = SoKolNaKnigovodstvo + "   Datum: " + Convert.ToString(Format(DatumDok, "dd.MM.yyyy")).Trim + vbCrLf

                  If DatDosp.Trim <> "" Then

                     If CenaVal <> "DORBEVEX" Then
                        SoKolNaKnigovodstvo = SoKolNaKnigovodstvo + "Dospeva na: " + DatDosp
                     End If

                  End If

               Else

                  If KojJazik <> "R" Then
                     If FMLRaboti = "D" Then
                        SoKolNaKnigovodstvo = SoKolNaKnigovodstvo + "    Datum: " + Convert.ToString(Format(DatumDok, "dd.MM.yyyy")).Trim
                     Else
                        If KojJazik = "S" Then
                           SoKolNaKnigovodstvo = SoKolNaKnigovodstvo + "    Datum: " + Convert.ToString(Format(DatumDok, "dd.MM.yyyy")).Trim
                        Else
                           SoKolNaKnigovodstvo = SoKolNaKnigovodstvo + "    Date: " + Convert.ToString(Format(DatumDok, "dd.MM.yyyy")).Trim
                        End If

                     End If
                  Else
                     SoKolNaKnigovodstvo = SoKolNaKnigovodstvo + "    Data: " + Convert.ToString(Format(DatumDok, "dd/MM/yyyy")).Trim + vbCrLf
                  End If

                  If DatDosp.Trim <> "" Then

                     If CenaVal <> "DORBEVEX" Then
                        If KojJazik = "S" Then
                           SoKolNaKnigovodstvo = SoKolNaKnigovodstvo + "        Dospeva na: " + DatDosp
                        Else
                           SoKolNaKnigovodstvo = SoKolNaKnigovodstvo + "        Due on: " + DatDosp
                        End If
                     End If
                  End If
               End If

               ' The sales-person line is added only for some FirmaRPT values. The wording depends
               ' on the language.
               If SoIzjava <> "" Then
                  If TekParam.FirmaRPT <> "OBBEVIA" Then
                     If KojJazik = "S" Then
                        SoKolNaKnigovodstvo = SoKolNaKnigovodstvo + vbCrLf + "Putnik: " + SoIzjava
                     Else

                        If TekParam.FirmaRPT <> "PRILENO" And TekParam.FirmaRPT <> "OBDEDOR" Then
                           SoKolNaKnigovodstvo = SoKolNaKnigovodstvo + vbCrLf + "Sales person: " + SoIzjava
                        End If
                     End If

                  End If
               End If

               ' Where the description and the delivery-note number go depends on CenaVal. They
               ' can go into the reference block or into the total text SoOpisZbir. The variant
               ' that already appended the delivery note to the document number does not repeat it
               ' here.
               If CenaVal <> "IXVORO" Then
                  If CenaVal = "FENRALOR" Then
                     SoOpisZbir = Opis.Trim
                  Else
                     SoKolNaKnigovodstvo = SoKolNaKnigovodstvo + vbCrLf + Opis

                     If KojJazik = "S" Then
                        SoOpisZbir = UnvFunkcii.IznosSoBukviSR(Cena)
                     End If
                  End If

                  If CenaVal <> "DRALAZO" Then
                     If Ispratnica <> "" Then
                        SoKolNaKnigovodstvo = SoKolNaKnigovodstvo + vbCrLf + Ispratnica
                     End If
                  End If

               Else

                  If Ispratnica <> "" Then
                     SoOpisZbir = Ispratnica + vbCrLf
                  End If
                  SoOpisZbir = SoOpisZbir + Opis
               End If

            Else

               If PoOpseg = False Then
                  Msg.Por("NemaDok")
               End If
               Citac.Close()
               Exit Sub

            End If

            ' The customer lookup runs after the header reader is closed. Its KDrugo2 value
            ' decides the statement text for one variant below.
            If KomInt.Podigni(SifKomint, PodigniOpcii.Postoecki, Greska) Then
               KontrolBroj = KomInt.KDrugo2
            End If

            ' The command is only reconfigured here and not run. PostTekRep receives it with these
            ' parameters. @Sifra_Kup is sent only when the header named a customer, and
            ' @PrikVoIzjava only for statements when the dalivoizjava parameter is "D".
            .CommandText = ImeProc
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            .Parameters.Add(New SqlParameter("@Broj_DevF", Convert.ToInt32(BrDok)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", Konv.ObjVoInt(SifraDok)))
            If SifKomint <> "" Then
               .Parameters.Add(New SqlParameter("@Sifra_Kup", SifKomint))
            End If

            If KojObrazec = TipObrazec.Izjava Then
               If DaliVoIzjava = "D" Then
                  .Parameters.Add(New SqlParameter("@PrikVoIzjava", "D"))
               End If
            End If

         End With

         ' SoKoefVal is the layout key for NajdiPodZaDok: "DM" for domestic, "DF" for foreign, and
         ' "FA" for statements whatever the other choice. One variant in English clears DenLogo so
         ' that it always gets "DF".
         If SotipP = "F" Then
            If SoPrikUos = "D" AndAlso SoValuta = SifValuta Then
               SoKoefVal = "DM"
            Else
               If CenaVal = "PELMETOR" And KojJazik = "E" Then
                  FMLRaboti = ""
               End If

               If FMLRaboti = "D" Then
                  SoKoefVal = "DM"
                  ImeObrazec = "crDevFakturaUMK" & CenaVal
                  Naslov = SoNazivDokHead
               Else
                  SoKoefVal = "DF"

               End If
            End If
            If KojObrazec = TipObrazec.Izjava Then
               SoKoefVal = "FA"
            End If

            ' Variables passed here are read later without any other assignment: LogoID, the
            ' fonts, coordinates, formats, AltAdresaDali and SoDatumDosp. Their values therefore
            ' come from this lookup. The bank-account query below can still overwrite SoZiro,
            ' SoBanka and SoSwift.
            NajdiPodZaDok(SoKoefVal, Convert.ToInt32(SifOrgEd), Convert.ToInt32(SifraDok), SoKlient, SoAdresa, SoDeviznIznos, _
                          SoZiro, SoBanka, SoBankaAdr, SoKorBanka, SoKorSwift, SoPartner, SoRokPlakjanje, SoDatumPl, _
                          SoDatumIsprak, SoVaziOd, SoVaziDo, Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8, _
                          Koord1, Koord2, Koord3, LogoID, SoFormat, SoDop1, SoDop2, SoDop3, SoDop4, SoDop5, _
                          ZgolemiPrevozSt, VostrokHeight, SoUslovi, Koord4, Koord5, Koord6, Koord7, SoDop6, SoDatumDosp, _
                          Broj1, Broj2, SoDop7, Koord8, "", SoDop8, AltAdresaDali, "", SoDop9, "")


            ' Only the first matching branch rebuilds the payer block. The AltAdresaDali setting
            ' from the layout applies only when CenaVal matches none of the named variants.
            If CenaVal = "DORBEVEX" And SoKoefVal = "DF" Then
               If AltNazKup <> "" Then
                  SoPayerTad = AltNazKup & NazKup2 & AdrKup & Mesto & Zemja
               Else
                  SoPayerTad = NazKup & NazKup2 & AdrKup & Mesto & Zemja
               End If

            ElseIf CenaVal = "FENRALOR" Then
               SoPayerTad = (NazKup & AdrKup & vbCrLf & Mesto.Trim & ", " & Zemja.Trim & vbCrLf & Telefon & vbCrLf & Fax).Trim
               SoPayerTad += Danocen
            ElseIf CenaVal = "PELMETOR" Then
               ' This variant shortens the reference block to the bare date, removes the "No "
               ' number prefix and takes SoRef from the sales-person name. Language "M" then
               ' switches to the domestic report and the document-type title.
               SoPayerTad = (AltNazKup & AltAdrKup & vbCrLf & SoMesto & " " & SoIspZemja).Trim
               SoKolNaKnigovodstvo = Format(DatumDok, "dd.MM.yyyy")
               SoDatumDosp = DatDosp
               SoKoefConv = Replace(SoKoefConv, KolNaKop, "")
               Naslov += " Nr."
               SoRef = SoPriloziNaFak
               If KojJazik = "M" Then
                  Naslov += " Br."
                  SoPayerTad = NazKup & AdrKup & Mesto & Zemja
                  ImeObrazec = "crDevFakturaUMK" & CenaVal
                  Naslov = SoNazivDokHead
               End If

            ElseIf AltAdresaDali = "D" Then
               If AltNazKup <> "" Then
                  SoPayerTad = AltNazKup & NazKup2 & AltAdrKup & Mesto & Zemja & Danocen
               Else
                  SoPayerTad = NazKup & NazKup2 & AdrKup & Mesto & Zemja & Danocen
               End If
            End If

            ' For non-invoice forms, the preface text comes from parameters and replaces the
            ' header's TekstPred. Statements take the second text only for one variant whose
            ' customer KDrugo2 is "3".
            If KojObrazec = TipObrazec.Izjava Then
               If CenaVal = "FENRALOR" And KontrolBroj.Trim = "3" Then
                  SoTekstPred = SoDevIzjavaTekst2
               Else
                  SoTekstPred = SoDevIzjavaTekst
               End If

            ElseIf KojObrazec = TipObrazec.ConfirmStatement OrElse _
                   KojObrazec = TipObrazec.QualCertif Then
               SoTekstPred = SoQualCert
            ElseIf KojObrazec = TipObrazec.Deklaracija Then
               SoTekstPred = SoDeklaracija
            End If
         End If

         ' When the header names a bank account, its row overrides the account, bank and SWIFT
         ' values. A non-empty IBAN is added on its own line under the SWIFT code.
         If SoSmetka.Trim <> "" Then
            With SqlCmdNal
               .Connection = cn
               .CommandTimeout = TekOpc.TimeOutStd
               .CommandType = CommandType.StoredProcedure
               .CommandText = "sp_PodigniMatic"
               .Parameters.Clear()
               .Parameters.Add(New SqlParameter("@Sifra", SoSmetka))
               .Parameters.Add(New SqlParameter("@Tabela", "BankSmetki"))
               Citac = .ExecuteReader
               If Citac.Read Then
                  SoZiro = Convert.ToString(Citac("Smetka")).Trim + ", "
                  SoBanka = Convert.ToString(Citac("Banka")).Trim
                  SoSwift = Convert.ToString(Citac("Swift")).Trim
                  SoIBAN = Konv.ObjVoStr(Citac("IBAN")).Trim
                  If SoIBAN <> "" Then
                     SoSwift = SoSwift + vbCrLf + SoIBAN

                  End If
               End If
            End With
            Citac.Close()
         End If

         ' The style flag replaces whatever report name was chosen above.
         If DaliPoStilovi = DaNe.Da Then
            ImeObrazec = "crDevFakturaStil"
         End If
         ' The payer and reference blocks are trimmed, so leading and trailing line breaks from
         ' the concatenations do not print.
         Strana = New IzvPreglMater(ImeObrazec, ImeProc, Naslov, SoPayerTad.Trim, SoKolNaKnigovodstvo.Trim)

         Strana.KolkuKopii = BrojNaKopii
         Strana.Text = Naslov
         Strana.OutPutNa = EkranPrinter
         Strana.Orientacija = Orientacija
         Strana.PostTekRep(SqlCmdFakt)


         With SqlCmdLogo
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            ' The Logo row is chosen by the LogoID the layout lookup returned. The command keeps
            ' the default text CommandType.
            .CommandText = "Select Picture, PrikPakuv, PrikKomint" & _
            ", AltSifArt, AltImeArt, DecKolic, DecCena" & _
            ", Kasa, IznSoBukvi, PrikSubPoTarifi, MemoGore, MemoDolu, PresmPak, PrikNeispArt, PrikKontrBr, PrikVremePec, DopTekst" & _
            " from Logo where LogoID=" & LogoID
         End With

         ' The driver text reuses the sales-person value and is used only by the net-weight and
         ' packing-list extensions below.
         pamDriv = "Driver: " + SoIzjava

         Strana.PostSubReport(SqlCmdLogo, "Logo")

         ' Invoices get the PrikazPoCont display letter. Packing lists get the consignee grouping
         ' flag only when dopdok_devfakt contains "P", and the flag is empty unless grouping was
         ' by customs number.
         If KojObrazec = TipObrazec.Faktura Then

            Strana.DevFakt2(PrikazPoCont)

            If TekParam.FirmaRPT = "PRILENO" And PrikazPoCont = "N" Then
               Strana.DevFaktPRILENO_NT(LoadingDate, pamDriv, SoTekstPosl)
            End If

         ElseIf SoDopDokPod.IndexOf("P") > -1 AndAlso KojObrazec = TipObrazec.PakingLista Then

            Strana.GrpBy(SoGroupConsignee)

         End If

         If TekParam.FirmaRPT = "PRILENO" And KojObrazec = TipObrazec.PakingLista Then

            Strana.DevPLSWL_NT(LoadingDate, pamDriv, SoTekstPosl, PrikKontrBr)

         End If

         ' The serial-number subreport is added only when serial numbers are enabled, the form is
         ' an invoice and FirmaRPT matches. Sifra_Dok from the header must fit Int16.
         If TekParam.MatDokSoSerBr = "D" Then
            If KojObrazec = TipObrazec.Faktura Then
               If TekParam.FirmaRPT = "EVS" Then
                  Dim SqlCmdSer As New SqlCommand
                  With SqlCmdSer
                     .Connection = cn
                     .CommandTimeout = TekOpc.TimeOutGolem
                     .CommandType = CommandType.StoredProcedure
                     .CommandText = "sp_PodigniMagStavrKatSerKlas"
                     .Parameters.Clear()
                     .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                     .Parameters.Add(New SqlParameter("@Sifra_Dok", Convert.ToInt16(SoSifDok)))
                     .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))

                  End With
                  Strana.PostSubReport(SqlCmdSer, "sp_PodigniMagStavrKatSerKlas")
               End If
            End If
         End If

         If TekParam.FirmaRPT = "OBBEVIA" And ImeObrazec = "crDevFakturaUVITAM" Then
            Strana.DevFra_OBBEVIA(KojJazik, SoSifDok)
         End If


         ' DevFakt hands every collected text block, the total and SoRef to the page before the
         ' layout fonts and coordinates are applied.
         Strana.DevFakt(SoKoefConv, SoInstrukcii, OpsegOE, NazVal, SoKlient, SoAdresa, SoDeviznIznos, SoZiro, SoBanka, _
                        SoBankaAdr, SoKorBanka, SoKorSwift, SoTekstPosl, SoRokPlakjanje, SoDatumPl, SoDatumIsprak, SoVaziOd, SoVaziDo, _
                        BrKolet, Bruto, Neto, SoSwift, SoVozilo, SoOpisZbir, SoPaleti, SoUslovi, SoTekstPred, Cena, SoDatumDosp, _
                        SoIncoterm, SoRef)

         Strana.FormatFaktLogo(Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8, Koord1, Koord2, _
                               Koord3, SoFormat, Koord4, Koord5, Koord6, Koord7, "", Broj1, Broj2, Koord8)

         ' Startuvaj runs after every report, subreport and format call. The page is shown only
         ' for output targets "E" and "G".
         Strana.Startuvaj()

         If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Strana.Show()
         End If

      End If

   End Sub


End Class
