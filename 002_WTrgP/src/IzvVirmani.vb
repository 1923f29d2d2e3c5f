' Saves payment orders through stored procedures and prints them onto preprinted forms, and also
' prints a doznaka that it loads by number, by drawing text at configured coordinates. PP looks up
' the payer's and payee's names, places, accounts and banks, inserts, updates or deletes the order
' row, and then prints it; PP30 takes ready-made texts and only prints. Both copy their data into
' shared fields. PecatiOpst hands those fields to a PrintDocument whose PrintPage handler runs
' PecatiVirman, which calls PecatiXY for each field. Positions come from Koordinati for orders and
' from KoordDozn for doznaki, and any position never loaded stays at zero. PecDoznaka fills its
' own shared fields from sp_Pecati_Doznaka and prints through pdekl, whose handler picks one of
' three page layouts.
Imports System.Data.SqlClient
Imports System.Drawing.Printing

''' <summary>
''' Every member is Shared, so the program holds one set of order data, layout and print documents.
''' Each call overwrites what the previous call left, and any field a call doesn't assign keeps its
''' earlier value.
''' </summary>
Public Class IzvVirmani

   ''' <summary>
   ''' Print document for doznaki. PecatiOpstDekl replaces it with a new instance for every print,
   ''' and because the field is WithEvents, pdekl_PrintPage stays attached to whichever instance is
   ''' current.
   ''' </summary>
   Private Shared WithEvents pdekl As PrintDocument
   ''' <summary>
   ''' Order type of the current print. PP or PP30 sets it, and PecatiVirman reads it to choose
   ''' which fields go on the page.
   ''' </summary>
   Shared sKojVirman As KojVirman
   ''' <summary>
   ''' Printer name for payment orders, taken from the Pecatar argument. Doznaki use StampDoznaka
   ''' instead.
   ''' </summary>
   Shared Stampac As String
   ''' <summary>
   ''' Position of each payment-order field. Koordinati fills these from the chosen coordinate table
   ''' and has already multiplied them by 4. PecatiVirman adds MargHor to every X and MargVert to
   ''' every Y.
   ''' </summary>
   Shared iImeNalX As Single, iImeNalY As Single
   Shared iMestoNalX As Single, iMestoNalY As Single
   Shared iBankaNalX As Single, iBankaNalY As Single
   Shared iSmetkaNalX As Single, iSmetkaNalY As Single
   Shared iDBrNalX As Single, iDBrNalY As Single
   Shared iPovNalX As Single, iPovNalY As Single
   Shared iImePrimX As Single, iImePrimY As Single
   Shared iMestoPrimX As Single, iMestoPrimY As Single
   Shared iBankaPrimX As Single, iBankaPrimY As Single
   Shared iSmetkaPrimX As Single, iSmetkaPrimY As Single
   Shared iPovPrimX As Single, iPovPrimY As Single
   Shared iIznosX As Single, iIznosY As Single
   Shared iPariX As Single, iPariY As Single
   Shared iCelX As Single, iCelY As Single
   Shared iSifraX As Single, iSifraY As Single
   Shared iNacinX As Single, iNacinY As Single
   Shared iDatUplX As Single, iDatUplY As Single
   Shared iDatValX As Single, iDatValY As Single
   Shared iMestoX As Single, iMestoY As Single
   Shared iUplaX As Single, iUplaY As Single
   Shared iUplbX As Single, iUplbY As Single
   Shared iUplcX As Single, iUplcY As Single
   Shared iBugaX As Single, iBugaY As Single
   Shared iBugbX As Single, iBugbY As Single
   Shared iBugcX As Single, iBugcY As Single
   Shared iPrihaX As Single, iPrihaY As Single
   Shared iPrihbX As Single, iPrihbY As Single
   Shared iImePrimacX As Single, iImePrimacY As Single
   Shared iBrLKX As Single, iBrLKY As Single
   ''' <summary>
   ''' Point size of both payment-order fonts. Unlike the positions, it isn't multiplied by 4.
   ''' </summary>
   Shared fontGolem As Single
   ''' <summary>
   ''' Character spacing used by PecatiXY. A value above zero prints the text one character at a
   ''' time that far apart; zero prints it as one string. RastIznos8 replaces RastIznos for amounts
   ''' longer than nine characters.
   ''' </summary>
   Shared RastTxt As Single
   Shared RastPovik As Single, RastSmetka As Single
   Shared RastIznos As Single, RastDBr As Single, RastIznos8 As Single
   Shared MargVert As Single, MargHor As Single
   ''' <summary>
   ''' Form size, scaled by 4 like the positions. VisinaVirman is also the step by which MargVert
   ''' moves for each count in BrojNaVirmani.
   ''' </summary>
   Shared VisinaVirman As Integer
   Shared SirinaVirman As Integer
   ''' <summary>
   ''' Doznaka data read by PecDoznaka. SifKup and SifBanka first hold client codes; when the
   ''' lookups succeed they are replaced by multi-line name and address texts.
   ''' </summary>
   Shared SifKup As String, SifBanka As String, MBrKup As String
   Shared MBrBan As String, NalogOpis As String, NalogBroj As String
   Shared NacPlak As String, NacSif As String, VoKorist As String
   Shared VoKoristSif As String, KojaBanka As String, KojaBankaSif As String
   Shared KojaVal As String, ImeVal As String, DatVal As String
   Shared Zabeleska As String, SifOsn1 As String, SifOsn2 As String
   Shared SifOsn3 As String, SifOsn4 As String, SifOsn5 As String
   Shared BrDok1 As String, BrDok2 As String, BrDok3 As String
   Shared BrDok4 As String, BrDok5 As String, OpisTr1 As String
   Shared OpisTr2 As String, OpisTr3 As String, OpisTr4 As String
   Shared OpisTr5 As String, TrosBanki As String, StampDoznaka As String
   ''' <summary>
   ''' Layout number given to PecDoznaka. In KoordDozn and pdekl_PrintPage, 1450 selects the first
   ''' layout and any other value selects the second.
   ''' </summary>
   Shared KojaDoznaka As Integer
   ''' <summary>
   ''' Doznaka positions filled by KoordDozn and scaled by 4. Fields ending in Off are the step
   ''' between item rows or between neighbouring check boxes.
   ''' </summary>
   Shared KomintX As Single, KomintY As Single
   Shared KMBrX As Single, KMBrY As Single, BankaX As Single
   Shared BankaY As Single, BMBrX As Single, BMBrY As Single
   Shared NalogOpisX As Single, NalogOpisY As Single, NalogBrojX As Single
   Shared NalogBrojY As Single, NacPlakX As Single, NacPlakY As Single
   Shared NacSifX As Single, NacSifY As Single, VoKoristX As Single
   Shared VoKoristY As Single, VoKoristSifX As Single, VoKoristSifY As Single
   Shared KojaBankaX As Single, KojaBankaY As Single, KojaBankaSifX As Single
   Shared KojaBankaSifY As Single, KojaValX As Single, KojaValY As Single
   Shared ImeValX As Single, ImeValY As Single, VkIzn1X As Single
   Shared VkIzn1Y As Single, DatValX As Single, DatValY As Single
   Shared SifOsnX As Single, SifOsnY As Single, BrDokX As Single
   Shared BrDokY As Single, OpisTrX As Single, OpisTrY As Single
   Shared IznX As Single, IznY As Single, VkIzn2X As Single
   Shared VkIzn2Y As Single, StavkiOff As Single, ZabeleskaX As Single
   Shared ZabeleskaY As Single, MargX As Single, MargY As Single
   Shared TrosBankiX As Single, TrosBankiY As Single, TrosBankiOff As Single
   ''' <summary>
   ''' Font sizes read only by CistoPec_DoznSlob. A size of zero or less falls back to 12, or to 8
   ''' for FontPariMal.
   ''' </summary>
   Shared FontPomosniGore As Single, FontNalog As Single, FontBanka As Single
   Shared FontVoKorist As Single, FontKBanka As Single, FontPari As Single
   Shared FontPariMal As Single, VertYNalog As Single, VertYBanka As Single
   ''' <summary>
   ''' Width and heights of the right-aligned amount boxes in CistoPec_DoznSlob. When a value is not
   ''' above zero, the defaults 180, 28 and 38 apply instead.
   ''' </summary>
   Shared VertYVoKorist As Single, VertYKBanka As Single, KvadrSir As Single
   Shared KvadrVis As Single, KvadrVisSum As Single, MestoPecX As Single
   Shared MestoPecY As Single, DatumPecX As Single, DatumPecY As Single
   Shared PodFirmaX As Single, PodFirmaY As Single
   Shared MestoX As Single, MestoY As Single
   Shared DatumX As Single, DatumY As Single
   Shared BrAkrX As Single, BrAkrY As Single
   Shared VoX As Single, VoY As Single
   Shared NeOtpAkrX As Single, NeOtpAkrY As Single
   Shared OtpAkrX As Single, OtpAkrY As Single
   Shared NePrenAkrX As Single, NePrenAkrY As Single
   Shared PrenAkrX As Single, PrenAkrY As Single
   Shared NeKonfAkrX As Single, NeKonfAkrY As Single
   Shared KonfAkrX As Single, KonfAkrY As Single
   Shared ImeKorX As Single, ImeKorY As Single
   Shared SoStoX As Single, SoStoY As Single, SoStoHOff As Single
   Shared MestoTovX As Single, MestoTovY As Single
   Shared NajkasnoDoX As Single, NajkasnoDoY As Single
   Shared PrevozDoX As Single, PrevozDoY As Single
   Shared DelumnoX As Single, DelumnoY As Single, DelumnoHOff As Single
   Shared PretovarX As Single, PretovarY As Single, PretovarHOff As Single
   Shared NacPlakHOff As Single
   Shared PrezDokX As Single, PrezDokY As Single
   Shared StrJazX As Single, StrJazY As Single
   Shared FOBX As Single, FOBY As Single, FOBVOff As Single
   Shared DenaRokX As Single, DenaRokY As Single
   Shared NalKorX As Single, NalKorY As Single, NalKorHOff As Single
   ''' <summary>
   ''' Texts for the second doznaka layout, plus the name, address and IBAN lines used by
   ''' CistoPec_DoznSlob. Flag fields such as NeOtpAkr print an X only when they equal "D".
   ''' </summary>
   Shared PodFirma As String, Mesto As String, Datum As String, BrAkr As String
   Shared Vo As String, StrBanka As String, NeOtpAkr As String, OtpAkr As String
   Shared NePrenAkr As String, PrenAkr As String, NeKonfAkr As String
   Shared KonfAkr As String, ImeKor As String, SoSto As String
   Shared MestoTov As String, NajkasnoDo As String, PrevozDo As String
   Shared Delumno As String, Pretovar As String, PrezDok As String
   Shared StrJaz As String, FOB As String, CF As String, CIF As String, DenaRok As String
   Shared NalKor As String, PosZabel As String, Nac_Plak As String
   Shared MDatum As String, RokDo As String, Ime1Nalog As String
   Shared Adr1Nalog As String, Adr2Nalog As String, IBan1Nalog As String
   Shared Ime1Banka As String, Adr1Banka As String, Adr2Banka As String, IBan1Banka As String
   Shared Ime1Kup As String, Adr1Kup As String, Adr2Kup As String, IBan1Kup As String
   Shared Ime1KBanka As String, Adr1KBanka As String, Adr2KBanka As String, IBan1KBanka As String
   Shared MestoPec As String, DatumPec As Date, MatBrNalog As String, MatBrBanka As String

   ''' <summary>
   ''' Looks up the order's parties, then saves, updates or deletes the order row, and prints it
   ''' unless SamoSave or SamoBrisi is Da. An empty Nalogodavac stops everything with a message
   ''' before any database call. The parameters Mesto, KojaBanka and DatVal have the same names as
   ''' shared fields, so inside PP those names mean the arguments.
   ''' </summary>
   Public Shared Sub PP(ByVal EkranPrinter As String, _
                        ByVal DatVal As String, _
                        ByVal Nalogodavac As String, _
                        ByVal Primac As String, _
                        ByVal Cel As String, _
                        ByVal Iznos As String, _
                        ByVal PovNal As String, _
                        ByVal PovPrim As String, _
                        ByVal Sifra As String, _
                        ByVal Nacin As String, _
                        ByVal DatUpl As String, _
                        ByVal Mesto As String, _
                        ByVal Virman As KojVirman, _
                        ByVal Pecatar As String, _
                        ByVal Upla As String, _
                        ByVal Uplb As String, _
                        ByVal Uplc As String, _
                        ByVal Buga As String, _
                        ByVal Bugb As String, _
                        ByVal Bugc As String, _
                        ByVal Priha As String, _
                        ByVal Prihb As String, _
                        ByVal ImePrim As String, _
                        ByVal BrLK As String, _
                        ByVal KojaBanka As String, _
                        ByVal PKojaBanka As String, _
                        ByVal Sifra_OE As String, _
                        ByVal Sifra_Dok As String, _
                        ByVal Broj_Dok As String, _
                        ByVal Datum_Dok As String, _
                        ByVal VirID As String, _
                        ByVal SamoSave As DaNe, _
                        ByVal Prioritet As String, _
                        ByVal SamoBrisi As DaNe, _
                        ByVal PecDatDok As Boolean, _
                        ByVal PecDatVal As Boolean, _
                        ByVal wSpecImePrimac As String, _
                        ByVal wSpecSmetka As String, _
                        ByVal wSpecBanka As String)


      ' Value saved as @Broj_Db_Lk. It starts as the BrLK argument and is replaced by the payer's
      ' tax number whenever that number is found.
      Dim sDefBrLK As String = BrLK
      Dim djservis As Greski
      Dim KomBan As String

      sKojVirman = Virman
      ' Code sent as @Sifra_Virman. PP10, PP40 and PP50 map to their own codes; every other
      ' KojVirman value, PP30 included, maps to "PP30".
      Dim sVrPri As String = "PP30"

      ' When this setting equals "D", account and bank come from per-client bank records
      ' (BazaKBanki), and the bank code is then turned into a bank name through BazaBanki.
      ' Otherwise they come straight from the client record.
      KomBan = TekParam.ZemiStr("kom_banki_sifr")

      If Virman = KojVirman.PP10 Then
         sVrPri = "PP10"
      ElseIf Virman = KojVirman.PP40 Then
         sVrPri = "PP40"
      ElseIf Virman = KojVirman.PP50 Then
         sVrPri = "PP50"
      End If

      If Nalogodavac <> "" Then
         Dim TekstKomit As New BazaKomint

         ' Payer lookup. If it fails, all payer fields are blanked, but the order is still saved
         ' with the codes that were passed in.
         If TekstKomit.Podigni(Nalogodavac, PodigniOpcii.Postoecki, djservis) = True Then

            sNalogodavac = TekstKomit.ImeKup
            sMestoNal = TekstKomit.SMesto

            If KomBan <> "D" Then
               ' For the payer, KojaBanka "1" takes the client's first account and bank and "2"
               ' takes the second. Any other value, empty included, leaves the payer without an
               ' account or bank. BezCrti strips dashes, so "300-000-01" becomes "30000001".
               If KojaBanka = "1" Then
                  sSmetkaNal = BezCrti(TekstKomit.Ziro)
                  sBankaNal = TekstKomit.Banka
               ElseIf KojaBanka = "2" Then
                  sSmetkaNal = BezCrti(TekstKomit.Ziro2)
                  sBankaNal = TekstKomit.Banka2

               Else
                  sSmetkaNal = ""
                  sBankaNal = ""
               End If
            Else
               ' Cleared first, so that an empty bank code or a failed lookup leaves both blank
               ' instead of keeping values from the previous call.
               sSmetkaNal = ""
               sBankaNal = ""
               If KojaBanka <> "" Then
                  Dim tekskb As New BazaKBanki
                  ' The record is found by client code and bank code together. If its ImeKor is
                  ' not empty, it replaces the client's place on this order.
                  If tekskb.Podigni(Nalogodavac, KojaBanka, PodigniOpcii.Postoecki, djservis) = True Then
                     sSmetkaNal = tekskb.ZiroSka
                     sBankaNal = tekskb.Sifra_Ban
                     If tekskb.ImeKor <> "" Then
                        sMestoNal = tekskb.ImeKor
                     End If
                  End If
               End If

               ' At this point sBankaNal holds a bank code. It is swapped for the bank's name, and
               ' stays as the code if no bank with that code is found.
               If sBankaNal <> "" Then
                  Dim tekbnk As New BazaBanki
                  If tekbnk.Podigni(sBankaNal, PodigniOpcii.Postoecki, djservis) = True Then
                     sBankaNal = tekbnk.ImeBan
                  End If
               End If

            End If

            ' Payer's tax number with dashes removed. Apart from printing on PP50, it overrides
            ' the BrLK value saved as @Broj_Db_Lk.
            sDBRNal = BezCrti(TekstKomit.Danocen)
         Else
            sNalogodavac = ""
            sMestoNal = ""
            sSmetkaNal = ""
            sBankaNal = ""
            sDBRNal = ""
         End If

         ' PP40 has no looked-up payee. Only sPrimac is set, to the raw Primac argument, and the
         ' other payee fields are not reset here.
         If sKojVirman <> KojVirman.PP40 Then
            Dim tekPri As New BazaKomint
            ' An empty payee code means a free-form payee. Name, account and bank come from the
            ' wSpec arguments, with only the name trimmed, and the place and tax number are left
            ' blank.
            If Primac = "" Then
               sPrimac = wSpecImePrimac.Trim
               sMestoPrim = ""
               sDBRPrim = ""
               sSmetkaPrim = wSpecSmetka
               sBankaPrim = wSpecBanka

            ElseIf tekPri.Podigni(Primac, PodigniOpcii.Postoecki, djservis) = True Then

               sPrimac = tekPri.ImeKup
               sMestoPrim = tekPri.SMesto
               sDBRPrim = BezCrti(tekPri.Danocen)
               ' Account and bank are cleared before the branch below, so a per-client bank lookup
               ' that finds nothing leaves them empty.
               sSmetkaPrim = ""
               sBankaPrim = ""

               If KomBan <> "D" Then
                  ' Unlike the payer branch, any PKojaBanka other than "2" falls back to the first
                  ' account. An empty code therefore still gives the payee an account and bank.
                  If PKojaBanka = "1" Then
                     sSmetkaPrim = BezCrti(tekPri.Ziro)
                     sBankaPrim = tekPri.Banka
                  ElseIf PKojaBanka = "2" Then
                     sSmetkaPrim = BezCrti(tekPri.Ziro2)
                     sBankaPrim = tekPri.Banka2
                  Else
                     sSmetkaPrim = BezCrti(tekPri.Ziro)
                     sBankaPrim = tekPri.Banka
                  End If
               Else

                  ' Same per-client bank lookup as for the payer. An empty PKojaBanka leaves the
                  ' payee's account and bank blank on this path.
                  If PKojaBanka <> "" Then
                     Dim tekskb As New BazaKBanki
                     If tekskb.Podigni(Primac, PKojaBanka, PodigniOpcii.Postoecki, djservis) = True Then
                        sSmetkaPrim = tekskb.ZiroSka
                        sBankaPrim = tekskb.Sifra_Ban
                        If tekskb.ImeKor <> "" Then
                           sMestoPrim = tekskb.ImeKor
                        End If
                     End If
                  End If

                  If sBankaPrim <> "" Then
                     Dim tekbnk As New BazaBanki
                     If tekbnk.Podigni(sBankaPrim, PodigniOpcii.Postoecki, djservis) = True Then
                        sBankaPrim = tekbnk.ImeBan
                     End If
                  End If

               End If
            Else
               ' A payee code that cannot be found blanks every payee field, so nothing from an
               ' earlier order leaks onto this one.
               sPrimac = ""
               sMestoPrim = ""
               sDBRPrim = ""
               sSmetkaPrim = ""
               sBankaPrim = ""
            End If
         Else
            sPrimac = Primac
         End If
      Else
         ' Without a payer the user is told so, and nothing is saved or printed.
         Call Msg.Por("VnNalogPrim")
         Exit Sub
      End If

      ' The arguments are copied into the shared fields that PecatiVirman reads during the print
      ' callback. Stampac chooses the printer used by PecatiOpst.
      sCel = Cel
      sIznos = Iznos
      sPovNal = PovNal
      sPovPrim = PovPrim
      sSifra = Sifra
      sNacin = Nacin
      sDatUpl = DatUpl
      sDatVal = DatVal
      sMstUpl = Mesto
      Stampac = Pecatar
      sUplSma = Upla
      sUplSmb = Uplb
      sUplSmc = Uplc
      sBugSma = Buga
      sBugSmb = Bugb
      sBugSmc = Bugc
      sPrihSma = Priha
      sPrihSmb = Prihb
      sImePrim = ImePrim

      sBrLK = BrLK

      ' Example: BrLK "A123" together with the payer tax number "40-30" saves "4030" as
      ' @Broj_Db_Lk.
      If sDBRNal <> "" Then
         sDefBrLK = sDBRNal
      End If

      ' Decimal-separator setting. PecatiVirman looks only at whether it is blank when it decides
      ' how to split the amount.
      DecSep = ZemiVirman.ZemiPret("DecSep")
      PecatiDatDok = PecDatDok
      PecatiDatVal = PecDatVal

      ' VirID text converted to a number. Zero or less is treated as a new order.
      Dim VId As Integer = Konv.TxtVoInt(VirID)

      Try

         Dim cmd As New SqlCommand
         With cmd
            ' Runs on the shared connection cn, which has to be open already for ExecuteNonQuery
            ' to succeed.
            .Connection = cn
            .CommandType = CommandType.StoredProcedure

            ' A positive VId updates the existing row, or deletes it when SamoBrisi is Da.
            ' Otherwise a new row is inserted.
            If VId > 0 Then
               If SamoBrisi = DaNe.Ne Then
                  .CommandText = "sp_IzmeniVirmani"
               Else
                  .CommandText = "sp_BrisiVirmani"
               End If
            Else
               .CommandText = "sp_ZacuvajVirmani"
            End If
            .Parameters.Clear()

            ' @VirID is passed only when the order already exists.
            If VId > 0 Then
               .Parameters.Add(New SqlParameter("@VirID", VId))
            End If

            ' A delete passes nothing but @VirID. Inserts and updates pass the full set of order
            ' fields.
            If SamoBrisi <> DaNe.Da Then
               .Parameters.Add(New SqlParameter("@Sifra_Virman", sVrPri))
               .Parameters.Add(New SqlParameter("@Sifra_Nal", Nalogodavac))

               ' Empty bank codes are stored as NULL, not as an empty string.
               If KojaBanka <> "" Then
                  .Parameters.Add(New SqlParameter("@Sifra_Ban_Nal", KojaBanka))
               Else
                  .Parameters.Add(New SqlParameter("@Sifra_Ban_Nal", DBNull.Value))
               End If

               .Parameters.Add(New SqlParameter("@Sifra_Prim", Primac))

               If PKojaBanka <> "" Then
                  .Parameters.Add(New SqlParameter("@Sifra_Ban_Prim", PKojaBanka))
               Else
                  .Parameters.Add(New SqlParameter("@Sifra_Ban_Prim", DBNull.Value))
               End If

               ' Nothing arguments and fields are sent as empty strings, because a parameter whose
               ' value is Nothing would carry no value to the procedure.
               If PovNal IsNot Nothing Then
                  .Parameters.Add(New SqlParameter("@Pov_Nal", PovNal))
               Else
                  .Parameters.Add(New SqlParameter("@Pov_Nal", ""))
               End If

               If PovPrim IsNot Nothing Then
                  .Parameters.Add(New SqlParameter("@Pov_Prim", PovPrim))
               Else
                  .Parameters.Add(New SqlParameter("@Pov_Prim", ""))
               End If

               If sBankaNal IsNot Nothing Then
                  .Parameters.Add(New SqlParameter("@Banka_Nal", sBankaNal))
               Else
                  .Parameters.Add(New SqlParameter("@Banka_Nal", ""))
               End If

               If sBankaPrim IsNot Nothing Then
                  .Parameters.Add(New SqlParameter("@Banka_Prim", sBankaPrim))
               Else
                  .Parameters.Add(New SqlParameter("@Banka_Prim", ""))
               End If

               If sSmetkaNal IsNot Nothing Then
                  .Parameters.Add(New SqlParameter("@Ska_Nal", sSmetkaNal))
               Else
                  .Parameters.Add(New SqlParameter("@Ska_Nal", ""))
               End If

               If sSmetkaPrim IsNot Nothing Then
                  .Parameters.Add(New SqlParameter("@Ska_Prim", sSmetkaPrim))
               Else
                  .Parameters.Add(New SqlParameter("@Ska_Prim", ""))
               End If

               ' Asterisks are removed before conversion, so a padded amount such as "***1500" is
               ' saved as 1500.
               .Parameters.Add(New SqlParameter("@Iznos", Konv.ObjVoDec(Replace(Iznos, "*", ""))))
               .Parameters.Add(New SqlParameter("@Cel", Cel))
               .Parameters.Add(New SqlParameter("@Sifra", Sifra))
               .Parameters.Add(New SqlParameter("@Nacin", Nacin))
               ' The print date is always today, whatever the order's own dates are.
               .Parameters.Add(New SqlParameter("@Dat_Pec", Konv.ObjVoDate(Date.Today)))

               ' Empty date texts become NULL. Non-empty ones are converted with Konv.ObjVoDate.
               If Datum_Dok <> "" Then
                  .Parameters.Add(New SqlParameter("@Dat_Dok", Konv.ObjVoDate(Datum_Dok)))
               Else
                  .Parameters.Add(New SqlParameter("@Dat_Dok", DBNull.Value))
               End If

               If DatUpl <> "" Then
                  .Parameters.Add(New SqlParameter("@Dat_Upl", Konv.ObjVoDate(DatUpl)))
               Else
                  .Parameters.Add(New SqlParameter("@Dat_Upl", DBNull.Value))
               End If

               If DatVal <> "" Then
                  .Parameters.Add(New SqlParameter("@Dat_Val", Konv.ObjVoDate(DatVal)))
               Else
                  .Parameters.Add(New SqlParameter("@Dat_Val", DBNull.Value))
               End If

               .Parameters.Add(New SqlParameter("@Broj_Db_Lk", sDefBrLK))
               ' The split account segments are joined in order, so "840", "123" and "45" are
               ' saved as "84012345".
               .Parameters.Add(New SqlParameter("@Budzet", Buga & Bugb & Bugc))
               .Parameters.Add(New SqlParameter("@Uplatna", Upla & Uplb & Uplc))
               .Parameters.Add(New SqlParameter("@Prihodna", Priha & Prihb))

               ' IIf evaluates both branches and returns Object, which lets an empty code become
               ' DBNull in the same expression.
               .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(Sifra_OE = "", DBNull.Value, Sifra_OE)))
               .Parameters.Add(New SqlParameter("@Sifra_Dok", IIf(Sifra_Dok = "", DBNull.Value, Sifra_Dok)))
               .Parameters.Add(New SqlParameter("@Broj_Dok", IIf(Broj_Dok = "", DBNull.Value, Broj_Dok)))
               .Parameters.Add(New SqlParameter("@Prioritet", Prioritet))
            End If
            .ExecuteNonQuery()

         End With
      Catch ex As Exception
         ' A failed database call shows the error and returns before printing, so an order is
         ' printed only after its row was written.
         MessageBox.Show(ex.Message)
         Exit Sub
      End Try

      ' SamoSave or SamoBrisi set to Da makes this a database-only call.
      If SamoSave = DaNe.Ne AndAlso SamoBrisi = DaNe.Ne Then
         PecatiOpst()
      End If

   End Sub

    ''' <summary>
    ''' Prints a PP30 order from ready-made texts, with no lookup and no database call; SamoSave or
    ''' SamoBrisi set to Da means nothing is printed. PP30 has no DatVal parameter, so sDatVal takes
    ''' the shared DatVal last set by PecDoznaka. PecatiDatDok and PecatiDatVal keep the values from
    ''' the previous PP call.
    ''' </summary>
    Public Shared Sub PP30(ByVal EkranPrinter As String, _
                         ByVal ImeNal As String, _
                         ByVal ImePrimac As String, _
                         ByVal BankaNal As String, _
                         ByVal SmetkaNal As String, _
                         ByVal BankaPrim As String, _
                         ByVal SmetkaPrim As String, _
                         ByVal Cel As String, _
                         ByVal Iznos As String, _
                         ByVal Sifra As String, _
                         ByVal Nacin As String, _
                         ByVal DatUpl As String, _
                         ByVal Mesto As String, _
                         ByVal Pecatar As String, _
                         ByVal SamoSave As DaNe, _
                         ByVal SamoBrisi As DaNe)

        sKojVirman = KojVirman.PP30
        sNalogodavac = ImeNal
        sSmetkaNal = SmetkaNal
        sBankaNal = BankaNal
        sPrimac = ImePrimac
        sSmetkaPrim = SmetkaPrim
        sBankaPrim = BankaPrim
        sCel = Cel
        sIznos = Iznos
        ' References are cleared so that a previous PP call's references don't appear on this
        ' order.
        sPovNal = ""
        sPovPrim = ""
        sSifra = Sifra
        sNacin = Nacin
        sDatUpl = DatUpl
        sDatVal = DatVal
        sMstUpl = Mesto
        Stampac = Pecatar

        DecSep = ZemiVirman.ZemiPret("DecSep")

        If SamoSave = DaNe.Ne AndAlso SamoBrisi = DaNe.Ne Then
            PecatiOpst()
        End If
    End Sub

   ''' <summary>
   ''' Scratch position and spacing for PecatiXY. Every PecatiXY call sets them to zero again at its
   ''' end.
   ''' </summary>
   Shared xKoord As Single = 0
   Shared yKoord As Single = 0
   Shared sRast As Single = 0

   ''' <summary>
   ''' Order data passed from PP or PP30 to the print handler. All fields start empty.
   ''' </summary>
   Shared sNalogodavac As String = "",
         sPrimac As String = "",
         sMestoNal As String = "",
         sMestoPrim As String = "",
         sSmetkaNal As String = "",
         sSmetkaPrim As String = "",
         sBankaNal As String = "",
         sBankaPrim As String = "",
         sDBRNal As String = "",
         sDBRPrim As String = "",
         sIznos As String = "",
         sCel As String = "",
         sPovNal As String = "",
         sPovPrim As String = "",
         sSifra As String = "",
         sNacin As String = "",
         sDatUpl As String = "",
         sDatVal As String = "",
         sMstUpl As String = "",
         sUplSma As String = "",
         sUplSmb As String = "",
         sUplSmc As String = "",
         sBugSma As String = "",
         sBugSmb As String = "",
         sBugSmc As String = "",
         sPrihSma As String = "",
         sPrihSmb As String = "",
         sImePrim As String = "",
         sBrLK As String = ""

   Shared ProcitajVirman As New ZemiVirman

   ''' <summary>
   ''' Default fonts, used until Koordinati replaces them with the table's Latin and Cyrillic fonts
   ''' at size fontGolem.
   ''' </summary>
   Shared fLatinica As New Font(TekProm.fontTekNum, 10, FontStyle.Regular)
   Shared fKirilica As New Font(TekProm.fontTek, 10, FontStyle.Regular)
   ''' <summary>
   ''' Up to five doznaka amounts, indexes 0 to 4. Their sum is printed as the total, and items
   ''' equal to zero are skipped.
   ''' </summary>
   Shared Izn(4) As Decimal
   Shared ProcitajDoznaka As New ZemiVirman

   ''' <summary>
   ''' When Da, pdekl_PrintPage draws text fields in the Mac C Swiss fonts instead of Tahoma.
   ''' </summary>
   Shared KirDoznaka As DaNe = DaNe.Ne
   Shared ProcitajPret As New ZemiVirman
   Shared DecSep As String = ""
   ''' <summary>
   ''' When 0, PecatiOpst creates a new pd before printing. PecatiVirman also moves MargVert down by
   ''' this many form heights.
   ''' </summary>
   Shared BrojNaVirmani As Integer = 0
   Public Shared KontHartija As Boolean = False
   Shared PecatiDatDok As Boolean = False
   Shared PecatiDatVal As Boolean = False
   Shared DoznSlob As Boolean = False 'ne napolnuvaj ja km poleto vo sifrata
   ''' <summary>
   ''' Print document for payment orders. PecatiXY checks this document's printer settings, so it
   ''' must be the one being printed.
   ''' </summary>
   Shared WithEvents pd As PrintDocument

   ''' <summary>
   ''' Loads a payment-order layout from table KojaTabela into the shared fields. Every position,
   ''' spacing, margin and size is multiplied by 4, so a stored 12.5 becomes 50; the font size is
   ''' used as stored. PecatiVirman and PecatiOpst read these values, so this must run before PP or
   ''' PP30, or every field prints at offset zero.
   ''' </summary>
   Public Shared Sub Koordinati(ByVal KojaTabela As Integer)

      fontGolem = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("FontGolem", KojaTabela))
      ' Both fonts are rebuilt from the font names stored in the table, at size fontGolem,
      ' replacing the defaults.
      fLatinica = New Font(ZemiVirman.ZemiKoordVirman("FontLat", KojaTabela).ToString, fontGolem, FontStyle.Regular)
      fKirilica = New Font(ZemiVirman.ZemiKoordVirman("FontKir", KojaTabela).ToString, fontGolem, FontStyle.Regular)

      RastTxt = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("RastTxt", KojaTabela)) * 4
      RastPovik = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("RastPovik", KojaTabela)) * 4
      RastSmetka = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("RastSmetka", KojaTabela)) * 4
      RastIznos = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("RastIznos", KojaTabela)) * 4
      RastIznos8 = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("RastIznos8", KojaTabela)) * 4
      RastDBr = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("RastDBr", KojaTabela)) * 4
      MargHor = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("MargHor", KojaTabela)) * 4
      MargVert = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("MargVert", KojaTabela)) * 4
      VisinaVirman = Konv.TxtVoInt(ZemiVirman.ZemiKoordVirman("VisinaVirman", KojaTabela)) * 4
      SirinaVirman = Konv.TxtVoInt(ZemiVirman.ZemiKoordVirman("SirinaVirman", KojaTabela)) * 4

      iImeNalX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("ImeNalX", KojaTabela)) * 4
      iImeNalY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("ImeNalY", KojaTabela)) * 4
      iMestoNalX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("MestoNalX", KojaTabela)) * 4
      iMestoNalY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("MestoNalY", KojaTabela)) * 4
      iBankaNalX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("BankaNalX", KojaTabela)) * 4
      iBankaNalY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("BankaNalY", KojaTabela)) * 4
      iSmetkaNalX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("SmetkaNalX", KojaTabela)) * 4
      iSmetkaNalY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("SmetkaNalY", KojaTabela)) * 4
      iPovNalX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("PovNalX", KojaTabela)) * 4
      iPovNalY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("PovNalY", KojaTabela)) * 4
      iImePrimX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("ImePrimX", KojaTabela)) * 4
      iImePrimY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("ImePrimY", KojaTabela)) * 4
      iMestoPrimX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("MestoPrimX", KojaTabela)) * 4
      iMestoPrimY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("MestoPrimY", KojaTabela)) * 4
      iBankaPrimX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("BankaPrimX", KojaTabela)) * 4
      iBankaPrimY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("BankaPrimY", KojaTabela)) * 4
      iSmetkaPrimX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("SmetkaPrimX", KojaTabela)) * 4
      iSmetkaPrimY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("SmetkaPrimY", KojaTabela)) * 4
      iPovPrimX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("PovPrimX", KojaTabela)) * 4
      iPovPrimY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("PovPrimY", KojaTabela)) * 4
      iCelX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("CelX", KojaTabela)) * 4
      iCelY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("CelY", KojaTabela)) * 4
      ' Some keys differ from the field names: DBrX feeds iDBrNal, DenariX feeds iIznos and
      ' MstUplX feeds iMesto.
      iDBrNalX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("DBrX", KojaTabela)) * 4
      iDBrNalY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("DBrY", KojaTabela)) * 4
      iIznosX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("DenariX", KojaTabela)) * 4
      iIznosY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("DenariY", KojaTabela)) * 4
      iPariX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("PariX", KojaTabela)) * 4
      iPariY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("PariY", KojaTabela)) * 4
      iDatUplX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("DatUplX", KojaTabela)) * 4
      iDatUplY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("DatUplY", KojaTabela)) * 4
      iDatValX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("DatValX", KojaTabela)) * 4
      iDatValY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("DatValY", KojaTabela)) * 4
      iMestoX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("MstUplX", KojaTabela)) * 4
      iMestoY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("MstUplY", KojaTabela)) * 4

      iSifraX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("SifraX", KojaTabela)) * 4
      iSifraY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("SifraY", KojaTabela)) * 4
      iNacinX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("NacinX", KojaTabela)) * 4
      iNacinY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("NacinY", KojaTabela)) * 4

      iUplaX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("UplSmaX", KojaTabela)) * 4
      iUplaY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("UplSmaY", KojaTabela)) * 4
      iUplbX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("UplSmbX", KojaTabela)) * 4
      iUplbY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("UplSmbY", KojaTabela)) * 4
      iUplcX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("UplSmcX", KojaTabela)) * 4
      iUplcY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("UplSmcY", KojaTabela)) * 4
      iBugaX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("BugSmaX", KojaTabela)) * 4
      iBugaY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("BugSmaY", KojaTabela)) * 4
      iBugbX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("BugSmbX", KojaTabela)) * 4
      iBugbY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("BugSmbY", KojaTabela)) * 4
      iBugcX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("BugSmcX", KojaTabela)) * 4
      iBugcY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("BugSmcY", KojaTabela)) * 4
      iPrihaX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("PrihSmaX", KojaTabela)) * 4
      iPrihaY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("PrihSmaY", KojaTabela)) * 4
      iPrihbX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("PrihSmbX", KojaTabela)) * 4
      iPrihbY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("PrihSmbY", KojaTabela)) * 4
      iImePrimacX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("ImePrimacX", KojaTabela)) * 4
      iImePrimacY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("ImePrimacY", KojaTabela)) * 4
      iBrLKX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("BrLKX", KojaTabela)) * 4
      iBrLKY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordVirman("BrLKY", KojaTabela)) * 4

   End Sub

   ''' <summary>
   ''' Loads the doznaka layout: row 0 for layout 1450 and row 1 for any other, all scaled by 4
   ''' except font sizes. The printer name always comes from row 0. Each branch loads only the
   ''' fields its own layout draws, so fields that belong to the other layout keep their earlier
   ''' values.
   ''' </summary>
   Private Shared Sub KoordDozn(ByVal KojObr As Integer)

      StampDoznaka = Konv.ObjVoStr(ZemiVirman.ZemiKoordDoznaka("Stampac", 0))

      If KojObr = 1450 Then

         MargX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("MargX", 0)) * 4
         MargY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("MargY", 0)) * 4

         KomintX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KomintX", 0)) * 4
         KomintY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KomintY", 0)) * 4
         KMBrX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KMBrX", 0)) * 4
         KMBrY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KMBrY", 0)) * 4
         BankaX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("BankaX", 0)) * 4
         BankaY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("BankaY", 0)) * 4
         BMBrX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("BMBrX", 0)) * 4
         BMBrY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("BMBrY", 0)) * 4
         VkIzn2X = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VkIzn2X", 0)) * 4
         VkIzn2Y = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VkIzn2Y", 0)) * 4
         ZabeleskaX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("ZabeleskaX", 0)) * 4
         ZabeleskaY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("ZabeleskaY", 0)) * 4
         KojaBankaX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KojaBankaX", 0)) * 4
         KojaBankaY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KojaBankaY", 0)) * 4

         DatValX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("DatValX", 0)) * 4
         DatValY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("DatValY", 0)) * 4
         NacPlakX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NacPlakX", 0)) * 4
         NacPlakY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NacPlakY", 0)) * 4
         NalogOpisX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NalogOpisX", 0)) * 4
         NalogOpisY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NalogOpisY", 0)) * 4
         NalogBrojX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NalogBrojX", 0)) * 4
         NalogBrojY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NalogBrojY", 0)) * 4
         NacSifX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NacSifX", 0)) * 4
         NacSifY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NacSifY", 0)) * 4
         VoKoristX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VoKoristX", 0)) * 4
         VoKoristY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VoKoristY", 0)) * 4
         VoKoristSifX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VoKoristSifX", 0)) * 4
         VoKoristSifY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VoKoristSifY", 0)) * 4
         KojaBankaSifX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KojaBankaSifX", 0)) * 4
         KojaBankaSifY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KojaBankaSifY", 0)) * 4
         KojaValX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KojaValX", 0)) * 4
         KojaValY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KojaValY", 0)) * 4
         ImeValX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("ImeValX", 0)) * 4
         ImeValY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("ImeValY", 0)) * 4
         VkIzn1X = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VkIzn1X", 0)) * 4
         VkIzn1Y = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VkIzn1Y", 0)) * 4

         SifOsnX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("SifOsnX", 0)) * 4
         SifOsnY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("SifOsnY", 0)) * 4
         BrDokX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("BrDokX", 0)) * 4
         BrDokY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("BrDokY", 0)) * 4
         OpisTrX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("OpisTrX", 0)) * 4
         OpisTrY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("OpisTrY", 0)) * 4
         IznX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("IznX", 0)) * 4
         IznY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("IznY", 0)) * 4
         StavkiOff = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("StavkiOff", 0)) * 4
         TrosBankiX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("TrosBankiX", 0)) * 4
         TrosBankiY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("TrosBankiY", 0)) * 4
         TrosBankiOff = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("TrosBankiOff", 0)) * 4

         ' Font sizes are stored without scaling. CistoPec_DoznSlob uses them only when they are
         ' above zero.
         FontPomosniGore = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("FontPomosniGore", 0))
         FontNalog = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("FontNalog", 0))
         FontBanka = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("FontBanka", 0))
         FontVoKorist = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("FontVoKorist", 0))
         FontKBanka = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("FontKBanka", 0))

         ' Line spacing of the stacked name and address lines in CistoPec_DoznSlob.
         VertYNalog = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VertYNalog", 0)) * 4
         VertYBanka = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VertYBanka", 0)) * 4
         VertYVoKorist = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VertYVoKorist", 0)) * 4
         VertYKBanka = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VertYKBanka", 0)) * 4

         KvadrSir = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KvadrSir", 0)) * 4
         KvadrVis = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KvadrVis", 0)) * 4
         KvadrVisSum = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KvadrVisSum", 0)) * 4

         MestoPecX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("MestoPecX", 0)) * 4
         MestoPecY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("MestoPecY", 0)) * 4
         DatumPecX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("DatumPecX", 0)) * 4
         DatumPecY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("DatumPecY", 0)) * 4


      Else

         MargX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("MargX", 1)) * 4
         MargY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("MargY", 1)) * 4

         KomintX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KomintX", 1)) * 4
         KomintY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KomintY", 1)) * 4
         KMBrX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KMBrX", 1)) * 4
         KMBrY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KMBrY", 1)) * 4
         BankaX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("BankaX", 1)) * 4
         BankaY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("BankaY", 1)) * 4
         BMBrX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("BMBrX", 1)) * 4
         BMBrY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("BMBrY", 1)) * 4
         VkIzn2X = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VkIzn2X", 1)) * 4
         VkIzn2Y = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VkIzn2Y", 1)) * 4
         ZabeleskaX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("ZabeleskaX", 1)) * 4
         ZabeleskaY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("ZabeleskaY", 1)) * 4
         KojaBankaX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KojaBankaX", 1)) * 4
         KojaBankaY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KojaBankaY", 1)) * 4
         DatValX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("DatValX", 1)) * 4
         DatValY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("DatValY", 1)) * 4
         NacPlakX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NacPlakX", 1)) * 4
         NacPlakY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NacPlakY", 1)) * 4

         PodFirmaX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("PodFirmaX", 1)) * 4
         PodFirmaY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("PodFirmaY", 1)) * 4
         MestoX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("MestoX", 1)) * 4
         MestoY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("MestoY", 1)) * 4
         DatumX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("DatumX", 1)) * 4
         DatumY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("DatumY", 1)) * 4
         BrAkrX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("BrAkrX", 1)) * 4
         BrAkrY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("BrAkrY", 1)) * 4
         VoX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VoX", 1)) * 4
         VoY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("VoY", 1)) * 4
         NeOtpAkrX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NeOtpAkrX", 1)) * 4
         NeOtpAkrY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NeOtpAkrY", 1)) * 4
         OtpAkrX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("OtpAkrX", 1)) * 4
         OtpAkrY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("OtpAkrY", 1)) * 4
         NePrenAkrX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NePrenAkrX", 1)) * 4
         NePrenAkrY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NePrenAkrY", 1)) * 4
         PrenAkrX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("PrenAkrX", 1)) * 4
         PrenAkrY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("PrenAkrY", 1)) * 4
         NeKonfAkrX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NeKonfAkrX", 1)) * 4
         NeKonfAkrY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NeKonfAkrY", 1)) * 4
         KonfAkrX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KonfAkrX", 1)) * 4
         KonfAkrY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("KonfAkrY", 1)) * 4
         ImeKorX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("ImeKorX", 1)) * 4
         ImeKorY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("ImeKorY", 1)) * 4
         SoStoX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("SoStoX", 1)) * 4
         SoStoY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("SoStoY", 1)) * 4
         ' The HOff and VOff values are distances between neighbouring check boxes.
         ' pdekl_PrintPage multiplies them by 0 to 3 to choose which box gets the X.
         SoStoHOff = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("SoStoHOff", 1)) * 4
         MestoTovX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("MestoTovX", 1)) * 4
         MestoTovY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("MestoTovY", 1)) * 4
         NajkasnoDoX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NajkasnoDoX", 1)) * 4
         NajkasnoDoY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NajkasnoDoY", 1)) * 4
         PrevozDoX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("PrevozDoX", 1)) * 4
         PrevozDoY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("PrevozDoY", 1)) * 4
         DelumnoX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("DelumnoX", 1)) * 4
         DelumnoY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("DelumnoY", 1)) * 4
         DelumnoHOff = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("DelumnoHOff", 1)) * 4
         PretovarX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("PretovarX", 1)) * 4
         PretovarY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("PretovarY", 1)) * 4
         PretovarHOff = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("PretovarHOff", 1)) * 4
         NacPlakHOff = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NacPlakHOff", 1)) * 4
         PrezDokX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("PrezDokX", 1)) * 4
         PrezDokY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("PrezDokY", 1)) * 4
         StrJazX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("StrJazX", 1)) * 4
         StrJazY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("StrJazY", 1)) * 4
         FOBX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("FOBX", 1)) * 4
         FOBY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("FOBY", 1)) * 4
         FOBVOff = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("FOBVOff", 1)) * 4
         DenaRokX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("DenaRokX", 1)) * 4
         DenaRokY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("DenaRokY", 1)) * 4
         NalKorX = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NalKorX", 1)) * 4
         NalKorY = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NalKorY", 1)) * 4
         NalKorHOff = Konv.TxtVoSingle(ZemiVirman.ZemiKoordDoznaka("NalKorHOff", 1)) * 4

      End If

   End Sub

   ''' <summary>
   ''' Sends one payment order to the printer named in Stampac. StandardPrintController prints
   ''' without a progress dialog. Print raises pd.PrintPage before it returns, so the shared order
   ''' fields must already be filled when this runs.
   ''' </summary>
   Private Shared Sub PecatiOpst()

      Dim controller As New StandardPrintController
      Dim myPaper As PaperSize

      ' A new document is made only when BrojNaVirmani is 0. Because pd is WithEvents,
      ' pd_PrintPage is attached to the new instance automatically.
      If BrojNaVirmani = 0 Then
         pd = New PrintDocument
      End If

      myPaper = New PaperSize("Custom Paper Size", SirinaVirman, VisinaVirman)
      With pd
         .PrintController = controller
         .PrinterSettings.PrinterName = Stampac
        .Print()
      End With

   End Sub

   ''' <summary>
   ''' Prints the single page. Setting HasMorePages to False ends the job after that page.
   ''' </summary>
   Public Shared Sub pd_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles pd.PrintPage

      PecatiVirman(e)
      e.HasMorePages = False

   End Sub

   ''' <summary>
   ''' Draws one payment order. It splits the amount into whole and fractional parts, prints the
   ''' fields common to all types, then the fields of the current order type, then the optional
   ''' document date and the place. Each field is drawn at its layout position plus MargHor and
   ''' MargVert.
   ''' </summary>
   Private Shared Sub PecatiVirman(ByVal e As System.Drawing.Printing.PrintPageEventArgs)

      ' DaliImaFraci is always True, so the later test against it simply checks that PecatiDatVal
      ' is True.
      Dim DaliImaFraci As Boolean = True
      Dim PariNaVirman As String

      ' An amount text of two characters or fewer prints as blank in both parts.
      If Len(sIznos) > 2 Then
         ' With a separator set, the last three characters (separator plus two decimals) form the
         ' fraction, so "1500,00" gives "1500" and ",00". Without one, dots are removed and the
         ' last two characters split off, so "1.500" becomes "1500", then "15" and "00".
         If DecSep.Trim <> "" Then
            PariNaVirman = Microsoft.VisualBasic.Strings.Right(sIznos, 3)
            sIznos = Microsoft.VisualBasic.Strings.Left(sIznos, Len(sIznos) - 3)
         Else
            sIznos = Replace(sIznos, ".", "")
            PariNaVirman = Microsoft.VisualBasic.Strings.Right(sIznos, 2)
            sIznos = Microsoft.VisualBasic.Strings.Left(sIznos, Len(sIznos) - 2)
         End If

         ' Padding to ten characters right-aligns the digits in the per-character boxes: "1500"
         ' becomes six spaces followed by "1500".
         If RastIznos > 0 Then
            sIznos = sIznos.PadLeft(10)
         End If

         ' With more than nine characters, the RastIznos8 spacing is used when it is configured.
         ' This changes the shared RastIznos, so later orders keep that spacing until Koordinati
         ' loads it again.
         If sIznos.Trim.Length > 9 Then
            If RastIznos8 > 0 Then
               RastIznos = RastIznos8
            End If
         End If
      Else
         PariNaVirman = ""
         sIznos = ""
      End If

      ' This adds to the shared MargVert, so the shift stays in place until Koordinati reloads the
      ' margin. While BrojNaVirmani is 0 it adds nothing.
      MargVert += BrojNaVirmani * VisinaVirman

      ' The value date appears only on PP30 and PP50, and only when PecatiDatVal is True.
      If sKojVirman = KojVirman.PP30 OrElse sKojVirman = KojVirman.PP50 Then

         If PecatiDatVal = DaliImaFraci Then
            PecatiXY(iDatValX + MargHor, _
                     iDatValY + MargVert, _
                     SrediDatum(sDatVal), _
                     RastPovik, fLatinica, e, DaNe.Ne)

         End If

      End If

      ' The payer's name prints on every order type, in the Cyrillic font at RastTxt spacing.
      PecatiXY(iImeNalX + MargHor, _
               iImeNalY + MargVert, _
               sNalogodavac, _
               RastTxt, fKirilica, e, DaNe.Ne)

      ' PP40 skips the payee's name and place; its payee is printed from sImePrim further down.
      If sKojVirman <> KojVirman.PP40 Then

         PecatiXY(iImePrimX + MargHor, _
                  iImePrimY + MargVert, _
                  sPrimac, _
                  RastTxt, fKirilica, e, DaNe.Ne)

      End If

      PecatiXY(iMestoNalX + MargHor, _
               iMestoNalY + MargVert, _
               sMestoNal, _
               RastTxt, fKirilica, e, DaNe.Ne)

      If sKojVirman <> KojVirman.PP40 Then

         PecatiXY(iMestoPrimX + MargHor, _
                  iMestoPrimY + MargVert, _
                  sMestoPrim, _
                  RastTxt, fKirilica, e, DaNe.Ne)

      End If

      ' BezCrti is applied again here because PP30 passes its account texts through unchanged.
      If sKojVirman = KojVirman.PP30 Then

         PecatiXY(iSmetkaNalX + MargHor, _
                  iSmetkaNalY + MargVert, _
                  BezCrti(sSmetkaNal), _
                  RastSmetka, fLatinica, e, DaNe.Ne)

         PecatiXY(iSmetkaPrimX + MargHor, _
                  iSmetkaPrimY + MargVert, _
                  BezCrti(sSmetkaPrim), _
                  RastSmetka, fLatinica, e, DaNe.Ne)

         PecatiXY(iBankaNalX + MargHor, _
                  iBankaNalY + MargVert, _
                  sBankaNal, _
                  RastTxt, fKirilica, e, DaNe.Ne)

         PecatiXY(iBankaPrimX + MargHor, _
                  iBankaPrimY + MargVert, _
                  sBankaPrim, _
                  RastTxt, fKirilica, e, DaNe.Ne)

         ' Spacing 0 with the rectangle flag makes PecatiXY wrap the purpose text inside the fixed
         ' purpose box.
         PecatiXY(iCelX + MargHor, _
                  iCelY + MargVert, _
                  sCel, _
                  0, fKirilica, e, DaNe.Da)

         ' When RastIznos is 0 no padding is added, but an amount starting with "*" is still
         ' right-aligned in the amount box by PecatiXY.
         PecatiXY(iIznosX + MargHor, _
                  iIznosY + MargVert, _
                  sIznos, _
                  RastIznos, fLatinica, e, DaNe.Ne)

         PecatiXY(iPariX + MargHor, _
                  iPariY + MargVert, _
                  PariNaVirman, _
                  RastIznos, fLatinica, e, DaNe.Ne)

         PecatiXY(iPovNalX + MargHor, _
                  iPovNalY + MargVert, _
                  sPovNal, _
                  RastPovik, fKirilica, e, DaNe.Ne)

         PecatiXY(iPovPrimX + MargHor, _
                  iPovPrimY + MargVert, _
                  sPovPrim, _
                  RastPovik, fKirilica, e, DaNe.Ne)

         PecatiXY(iSifraX + MargHor, _
                  iSifraY + MargVert, _
                  sSifra, _
                  RastSmetka, fLatinica, e, DaNe.Ne)

         PecatiXY(iNacinX + MargHor, _
                  iNacinY + MargVert, _
                  sNacin, _
                  RastSmetka, fLatinica, e, DaNe.Ne)

      ElseIf sKojVirman = KojVirman.PP50 Then

         PecatiXY(iBankaNalX + MargHor, _
                  iBankaNalY + MargVert, _
                  sBankaNal, _
                  RastTxt, fKirilica, e, DaNe.Ne)

         PecatiXY(iBankaPrimX + MargHor, _
                  iBankaPrimY + MargVert, _
                  sBankaPrim, _
                  RastTxt, fKirilica, e, DaNe.Ne)

         PecatiXY(iSmetkaNalX + MargHor, _
                  iSmetkaNalY + MargVert, _
                  BezCrti(sSmetkaNal), _
                  RastSmetka, fLatinica, e, DaNe.Ne)

         PecatiXY(iSmetkaPrimX + MargHor, _
                  iSmetkaPrimY + MargVert, _
                  BezCrti(sSmetkaPrim), _
                  RastSmetka, fLatinica, e, DaNe.Ne)

         PecatiXY(iDBrNalX + MargHor, _
                  iDBrNalY + MargVert, _
                  sDBRNal, _
                  RastSmetka, fLatinica, e, DaNe.Ne)

         PecatiXY(iIznosX + MargHor, _
                  iIznosY + MargVert, _
                  sIznos, _
                  RastIznos, fLatinica, e, DaNe.Ne)


         PecatiXY(iPariX + MargHor, _
                  iPariY + MargVert, _
                  PariNaVirman, _
                  RastIznos, fLatinica, e, DaNe.Ne)

         PecatiXY(iPovNalX + MargHor, _
                  iPovNalY + MargVert, _
                  sPovNal, _
                  RastPovik, fKirilica, e, DaNe.Ne)

         PecatiXY(iUplaX + MargHor, _
                  iUplaY + MargVert, _
                  sUplSma, _
                  RastDBr, fLatinica, e, DaNe.Ne)

         PecatiXY(iUplbX + MargHor, _
                  iUplbY + MargVert, _
                  sUplSmb, _
                  RastDBr, fLatinica, e, DaNe.Ne)

         PecatiXY(iUplcX + MargHor, _
                  iUplcY + MargVert, _
                  sUplSmc, _
                  RastDBr, fLatinica, e, DaNe.Ne)

         PecatiXY(iCelX + MargHor, _
                  iCelY + MargVert, _
                  sCel, _
                  RastTxt, fKirilica, e, DaNe.Da)

         PecatiXY(iBugaX + MargHor, _
                  iBugaY + MargVert, _
                  sBugSma, _
                  RastDBr, fLatinica, e, DaNe.Ne)

         PecatiXY(iBugbX + MargHor, _
                  iBugbY + MargVert, _
                  sBugSmb, _
                  RastDBr, fLatinica, e, DaNe.Ne)

         PecatiXY(iBugcX + MargHor, _
                  iBugcY + MargVert, _
                  sBugSmc, _
                  RastDBr, fLatinica, e, DaNe.Ne)

         PecatiXY(iPrihaX + MargHor, _
                  iPrihaY + MargVert, _
                  sPrihSma, _
                  RastDBr, fLatinica, e, DaNe.Ne)

         PecatiXY(iPrihbX + MargHor, _
                  iPrihbY + MargVert, _
                  sPrihSmb, _
                  RastDBr, fLatinica, e, DaNe.Ne)

         PecatiXY(iNacinX + MargHor, _
                  iNacinY + MargVert, _
                  sNacin, _
                  RastSmetka, fLatinica, e, DaNe.Ne)

      ElseIf sKojVirman = KojVirman.PP10 Then

         PecatiXY(iBankaNalX + MargHor, _
                  iBankaNalY + MargVert, _
                  sBankaNal, _
                  RastTxt, fKirilica, e, DaNe.Ne)

         PecatiXY(iBankaPrimX + MargHor, _
                  iBankaPrimY + MargVert, _
                  sBankaPrim, _
                  RastTxt, fKirilica, e, DaNe.Ne)


         PecatiXY(iPovNalX + MargHor, _
                  iPovNalY + MargVert, _
                  sPovNal, _
                  RastPovik, fKirilica, e, DaNe.Ne)

         PecatiXY(iSmetkaPrimX + MargHor, _
                  iSmetkaPrimY + MargVert, _
                  BezCrti(sSmetkaPrim), _
                  RastSmetka, fLatinica, e, DaNe.Ne)

         PecatiXY(iCelX + MargHor, _
                  iCelY + MargVert, _
                  sCel, _
                  RastTxt, fKirilica, e, DaNe.Da)

         PecatiXY(iIznosX + MargHor, _
                  iIznosY + MargVert, _
                  sIznos, _
                  RastIznos, fLatinica, e, DaNe.Ne)

         PecatiXY(iPariX + MargHor, _
                  iPariY + MargVert, _
                  PariNaVirman, _
                  RastIznos, fLatinica, e, DaNe.Ne)

         PecatiXY(iSifraX + MargHor, _
                  iSifraY + MargVert, _
                  sSifra, _
                  RastSmetka, fLatinica, e, DaNe.Ne)

         PecatiXY(iNacinX + MargHor, _
                  iNacinY + MargVert, _
                  sNacin, _
                  RastSmetka, fLatinica, e, DaNe.Ne)

      ElseIf sKojVirman = KojVirman.PP40 Then

         PecatiXY(iImePrimacX + MargHor, _
                  iImePrimacY + MargVert, _
                  sImePrim, _
                  RastTxt, fKirilica, e, DaNe.Ne)

         PecatiXY(iSmetkaNalX + MargHor, _
                  iSmetkaNalY + MargVert, _
                  BezCrti(sSmetkaNal), _
                  RastSmetka, fLatinica, e, DaNe.Ne)

         ' BrLK uses the Latin font but the text spacing RastTxt.
         PecatiXY(iBrLKX + MargHor, _
                  iBrLKY + MargVert, _
                  sBrLK, _
                  RastTxt, fLatinica, e, DaNe.Ne)

         PecatiXY(iPovNalX + MargHor, _
                  iPovNalY + MargVert, _
                  sPovNal, _
                  RastPovik, fKirilica, e, DaNe.Ne)

         PecatiXY(iIznosX + MargHor, _
                  iIznosY + MargVert, _
                  sIznos, _
                  RastIznos, fLatinica, e, DaNe.Ne)

         PecatiXY(iPariX + MargHor, _
                  iPariY + MargVert, _
                  PariNaVirman, _
                  RastIznos, fLatinica, e, DaNe.Ne)

         PecatiXY(iCelX + MargHor, _
                  iCelY + MargVert, _
                  sCel, _
                  RastTxt, fKirilica, e, DaNe.Da)

         PecatiXY(iSifraX + MargHor, _
                  iSifraY + MargVert, _
                  sSifra, _
                  RastSmetka, fLatinica, e, DaNe.Ne)

      End If

      ' The document date (sDatUpl) prints only when the PecDatDok flag was passed as True.
      If PecatiDatDok Then
         PecatiXY(iDatUplX + MargHor, _
                  iDatUplY + MargVert, _
                  SrediDatum(sDatUpl), _
                  RastPovik, fLatinica, e, DaNe.Ne)
      End If

      ' The place of payment prints on every order type.
      PecatiXY(iMestoX + MargHor, _
               iMestoY + MargVert, _
               sMstUpl, _
               RastTxt, fKirilica, e, DaNe.Ne)

   End Sub

   ''' <summary>
   ''' Draws one text at (x, y). With iRast above zero, each character goes at x + (position - 1) *
   ''' iRast, so x 100, spacing 8 and "ABC" put A, B and C at 100, 108 and 116. With spacing 0 the
   ''' whole string is drawn at once: right-aligned in the amount box if it starts with a space or
   ''' "*", inside the purpose box if rect is Da, otherwise at (x, y).
   ''' </summary>
   Private Shared Sub PecatiXY(ByVal x As Single, _
                               ByVal y As Single, _
                               ByVal sText As String, _
                               ByVal iRast As Single, _
                               ByVal fKojFont As System.Drawing.Font, _
                               ByVal e As System.Drawing.Printing.PrintPageEventArgs, _
                               ByVal rect As DaNe)

      ' Both boxes are built from the shared layout, not from x and y, so text routed into them
      ' lands at the purpose or amount position whatever the caller passed. Their sizes are fixed
      ' and not scaled by 4.
      Dim RectSvrzDok As RectangleF = New RectangleF(iCelX + MargHor, iCelY + MargVert, 268, 27)
      Dim RectIznos As RectangleF = New RectangleF(iIznosX + MargHor, iIznosY + MargVert, 185, 19)
      Dim strFormat, strFormatIzn As New StringFormat
      Dim strSize As SizeF
      Dim I As Integer
      Dim sString As String

      Dim StrPom As String = sText

      Dim MaxX As Single
      MaxX = xKoord

      sString = sText

      strSize = New SizeF
      strSize = e.Graphics.MeasureString(sString, fKojFont)
      strFormat.Alignment = StringAlignment.Near
      strFormatIzn.Alignment = StringAlignment.Far


      StrPom = sText
      yKoord = y
      xKoord = x
      MaxX = x
      sRast = iRast

      Try
         If sRast = 0 Then

            ' This checks pd, not the document in e, so the method serves only the payment-order
            ' document.
            If pd.PrinterSettings.IsValid Then

               ' The leading-space test catches amounts padded by PecatiVirman. Left of an empty
               ' string is empty, so empty text falls through to the later branches.
               If Microsoft.VisualBasic.Left(sText, 1) = " " Or _
                  Microsoft.VisualBasic.Left(sText, 1) = "*" Then
                  e.Graphics.DrawString(sText, _
                                         fKojFont, System.Drawing.Brushes.Black, _
                                         RectIznos, strFormatIzn)

               ElseIf rect = DaNe.Ne Then
                  e.Graphics.DrawString(sText, _
                                         fKojFont, System.Drawing.Brushes.Black, _
                                         xKoord, yKoord)
               Else

                  e.Graphics.DrawString(sText, _
                                         fKojFont, System.Drawing.Brushes.Black, _
                                         RectSvrzDok, strFormat)
               End If
            Else
               Msg.Por("PecNotOK")
            End If
         Else

            ' VB evaluates the loop bound once at the start, so reassigning sText to a single
            ' character inside the loop does not shorten it; StrPom keeps the full text.
            For I = 1 To Len(sText)
               sText = Microsoft.VisualBasic.Mid(StrPom, I, 1)
               xKoord = MaxX + (I - 1) * sRast
               If pd.PrinterSettings.IsValid Then
                  e.Graphics.DrawString(sText, _
                                         fKojFont, System.Drawing.Brushes.Black, _
                                         xKoord, yKoord)
               Else
                  ' With an invalid printer this message is raised once for every character of the
                  ' text.
                  Msg.Por("PecNotOK")
               End If
            Next

         End If
      Catch ex As Exception
         ' A drawing error is shown with its own caption instead of stopping the page. The scratch
         ' fields are reset here and again below, so the next call starts from zero.
         xKoord = 0
         yKoord = 0
         sRast = 0
         sText = ""
         MessageBox.Show(ex.Message, "Greska vo pecatenje")
      End Try
      xKoord = 0
      yKoord = 0
      sRast = 0
      sText = ""

   End Sub

   ''' <summary>
   ''' Trims the text and removes all dashes, so " 300-1-22 " becomes "300122". For Nothing or an
   ''' empty string it returns Nothing, not an empty string.
   ''' </summary>
   Private Shared Function BezCrti(ByVal sZiro As String) As String
      If sZiro <> "" Then
         Return Microsoft.VisualBasic.Replace(sZiro.Trim, "-", "")
      Else
         Exit Function
      End If
   End Function

   ''' <summary>
   ''' Removes "/" and "." separators and a "00:00:00" time part, then trims, so text shaped
   ''' "dd.MM.yyyy 00:00:00" becomes "ddMMyyyy", ready for character-by-character printing. For
   ''' Nothing or an empty string it returns Nothing.
   ''' </summary>
   Private Shared Function SrediDatum(ByVal sDatum As String) As String
      Dim sNewDatum As String

      If sDatum <> "" Then
         sNewDatum = Replace(sDatum, "/", "")
         sNewDatum = Replace(sNewDatum, ".", "")
         sNewDatum = Replace(sNewDatum, "00:00:00", "")
         Return sNewDatum.Trim
      Else
         Exit Function
      End If
   End Function

   ''' <summary>
   ''' Loads doznaka BrDoznaka with sp_Pecati_Doznaka, turns the client, bank and currency codes
   ''' into display texts, and prints through pdekl. KoordDozn runs first, so the printer and layout
   ''' for KojObr are set before the page is drawn. If the procedure returns no row, nothing is
   ''' printed and the shared fields keep their earlier values.
   ''' </summary>
   Public Shared Sub PecDoznaka(ByVal BrDoznaka As String, ByVal KojObr As Integer, ByVal Kirilica As DaNe, ByVal wDoznSlob As Boolean)

      Dim mCmd As New SqlCommand
      Dim sqlReader As SqlDataReader
      Dim DaliImaPodat As Boolean
      Dim TekstKomint As BazaKomint
      Dim TekstValuta As BazaValuti
      Dim TekstKomit As BazaKomint
      Dim djservis As Greski

      Dim NazivP As String = "sp_Pecati_Doznaka"

      KojaDoznaka = KojObr
      Call KoordDozn(KojObr)
      KirDoznaka = Kirilica
      DoznSlob = wDoznSlob   'ne napolnuvaj ja km poleto vo sifrata

      With mCmd
         .Connection = cn
         ' Uses the program's long timeout, since this procedure runs on the shared connection cn.
         .CommandTimeout = TekOpc.TimeOutGolem

         .CommandType = CommandType.StoredProcedure
         .CommandText = NazivP
         .Parameters.Clear()

         .Parameters.Add(New SqlParameter("@Broj_Doznaka", Konv.ObjVoInt(BrDoznaka)))

         sqlReader = .ExecuteReader
      End With

      DaliImaPodat = False

      ' Only the first row returned is read.
      If sqlReader.Read Then

         DaliImaPodat = True

         SifKup = Konv.ObjVoStr(sqlReader.Item("Sif_Nalogodav"))
         SifBanka = Konv.ObjVoStr(sqlReader.Item("Sif_Banka"))

         NalogOpis = Konv.ObjVoStr(sqlReader.Item("Nalog_Opis"))
         NalogBroj = Konv.ObjVoStr(sqlReader.Item("Nalog_Broj"))
         NacPlak = Konv.ObjVoStr(sqlReader.Item("Nac_Plak"))
         NacSif = Konv.ObjVoStr(sqlReader.Item("Nac_Plak_Sifra"))
         VoKorist = Konv.ObjVoStr(sqlReader.Item("Vo_Korist"))
         VoKoristSif = Konv.ObjVoStr(sqlReader.Item("Vo_Korist_Sifra"))
         KojaBanka = Konv.ObjVoStr(sqlReader.Item("Koja_Banka"))
         KojaBankaSif = Konv.ObjVoStr(sqlReader.Item("Koja_Banka_Sifra"))
         KojaVal = Konv.ObjVoStr(sqlReader.Item("KojaVal"))

         Dim Dat1 As Date
         Dat1 = Konv.ObjVoDate(sqlReader.Item("Dat_Dosp"))

         ' A date equal to Konv.DefDatum means there is no due date, and it prints blank. Any
         ' other date is formatted as day.month.year.
         If Dat1 = Konv.DefDatum Then
            DatVal = ""
         Else
            DatVal = Microsoft.VisualBasic.Format(sqlReader.Item("Dat_Dosp"), "dd.MM.yyyy")
         End If

         SifOsn1 = Konv.ObjVoStr(sqlReader.Item("Sif_Osn1"))
         SifOsn2 = Konv.ObjVoStr(sqlReader.Item("Sif_Osn2"))
         SifOsn3 = Konv.ObjVoStr(sqlReader.Item("Sif_Osn3"))
         SifOsn4 = Konv.ObjVoStr(sqlReader.Item("Sif_Osn4"))
         SifOsn5 = Konv.ObjVoStr(sqlReader.Item("Sif_Osn5"))
         BrDok1 = Konv.ObjVoStr(sqlReader.Item("Br_Dok1"))
         BrDok2 = Konv.ObjVoStr(sqlReader.Item("Br_Dok2"))
         BrDok3 = Konv.ObjVoStr(sqlReader.Item("Br_Dok3"))
         BrDok4 = Konv.ObjVoStr(sqlReader.Item("Br_Dok4"))
         BrDok5 = Konv.ObjVoStr(sqlReader.Item("Br_Dok5"))
         OpisTr1 = Konv.ObjVoStr(sqlReader.Item("Opis_Tr1"))
         OpisTr2 = Konv.ObjVoStr(sqlReader.Item("Opis_Tr2"))
         OpisTr3 = Konv.ObjVoStr(sqlReader.Item("Opis_Tr3"))
         OpisTr4 = Konv.ObjVoStr(sqlReader.Item("Opis_Tr4"))
         OpisTr5 = Konv.ObjVoStr(sqlReader.Item("Opis_Tr5"))
         Izn(0) = Konv.ObjVoDec(sqlReader.Item("Izn_Val1"))
         Izn(1) = Konv.ObjVoDec(sqlReader.Item("Izn_Val2"))
         Izn(2) = Konv.ObjVoDec(sqlReader.Item("Izn_Val3"))
         Izn(3) = Konv.ObjVoDec(sqlReader.Item("Izn_Val4"))
         Izn(4) = Konv.ObjVoDec(sqlReader.Item("Izn_Val5"))

         Zabeleska = Konv.ObjVoStr(sqlReader.Item("Zabeleska"))
         TrosBanki = Konv.ObjVoStr(sqlReader.Item("TrosNaBanki"))

         PodFirma = Konv.ObjVoStr(sqlReader.Item("Pod_Firma"))
         Mesto = Konv.ObjVoStr(sqlReader.Item("Mesto"))
         ' Datum, Rok_Do and NajkasnoDo are formatted directly, without the DefDatum check used
         ' for the due date.
         MDatum = Microsoft.VisualBasic.Format(sqlReader.Item("Datum"), "dd.MM.yyyy")
         BrAkr = Konv.ObjVoStr(sqlReader.Item("Br_Akr"))
         RokDo = Microsoft.VisualBasic.Format(sqlReader.Item("Rok_Do"), "dd.MM.yyyy")
         Vo = Konv.ObjVoStr(sqlReader.Item("Vo"))
         NeOtpAkr = Konv.ObjVoStr(sqlReader.Item("NeOtpAkr"))
         OtpAkr = Konv.ObjVoStr(sqlReader.Item("OtpAkr"))
         NePrenAkr = Konv.ObjVoStr(sqlReader.Item("NePrenAkr"))
         PrenAkr = Konv.ObjVoStr(sqlReader.Item("PrenAkr"))
         NeKonfAkr = Konv.ObjVoStr(sqlReader.Item("NeKonfAkr"))
         KonfAkr = Konv.ObjVoStr(sqlReader.Item("KonfAkr"))
         StrBanka = Konv.ObjVoStr(sqlReader.Item("StrBanka"))
         SoSto = Konv.ObjVoStr(sqlReader.Item("So_Sto"))
         ImeKor = Konv.ObjVoStr(sqlReader.Item("ImeKor"))
         MestoTov = Konv.ObjVoStr(sqlReader.Item("MestoTov"))
         NajkasnoDo = Microsoft.VisualBasic.Format(sqlReader.Item("NajkasnoDo"), "dd.MM.yyyy")
         PrevozDo = Konv.ObjVoStr(sqlReader.Item("Prevoz_Do"))
         Delumno = Konv.ObjVoStr(sqlReader.Item("Delumno"))
         Pretovar = Konv.ObjVoStr(sqlReader.Item("Pretovar"))
         Nac_Plak = Konv.ObjVoStr(sqlReader.Item("NacPlak"))
         PrezDok = Konv.ObjVoStr(sqlReader.Item("Prez_Dok"))
         StrJaz = Konv.ObjVoStr(sqlReader.Item("StrJaz"))
         FOB = Konv.ObjVoStr(sqlReader.Item("FOB"))
         CF = Konv.ObjVoStr(sqlReader.Item("C_F"))
         CIF = Konv.ObjVoStr(sqlReader.Item("CIF"))
         DenaRok = Konv.ObjVoStr(sqlReader.Item("Dena_Rok"))
         NalKor = Konv.ObjVoStr(sqlReader.Item("Proviz_Tr_Str"))
         PosZabel = Konv.ObjVoStr(sqlReader.Item("Pos_Zabel"))

         ' The name, address and IBAN fields used by CistoPec_DoznSlob are trimmed as they are
         ' read.
         Ime1Nalog = Konv.ObjVoStr(sqlReader.Item("Ime1Nalog")).Trim
         Adr1Nalog = Konv.ObjVoStr(sqlReader.Item("Adr1Nalog")).Trim
         Adr2Nalog = Konv.ObjVoStr(sqlReader.Item("Adr2Nalog")).Trim
         IBan1Nalog = Konv.ObjVoStr(sqlReader.Item("IBan1Nalog")).Trim

         Ime1Banka = Konv.ObjVoStr(sqlReader.Item("Ime1Banka")).Trim
         Adr1Banka = Konv.ObjVoStr(sqlReader.Item("Adr1Banka")).Trim
         Adr2Banka = Konv.ObjVoStr(sqlReader.Item("Adr2Banka")).Trim
         IBan1Banka = Konv.ObjVoStr(sqlReader.Item("IBan1Banka")).Trim

         Ime1Kup = Konv.ObjVoStr(sqlReader.Item("Ime1Kup")).Trim
         Adr1Kup = Konv.ObjVoStr(sqlReader.Item("Adr1Kup")).Trim
         Adr2Kup = Konv.ObjVoStr(sqlReader.Item("Adr2Kup")).Trim
         IBan1Kup = Konv.ObjVoStr(sqlReader.Item("IBan1Kup")).Trim

         Ime1KBanka = Konv.ObjVoStr(sqlReader.Item("Ime1KBanka")).Trim
         Adr1KBanka = Konv.ObjVoStr(sqlReader.Item("Adr1KBanka")).Trim
         Adr2KBanka = Konv.ObjVoStr(sqlReader.Item("Adr2KBanka")).Trim
         IBan1KBanka = Konv.ObjVoStr(sqlReader.Item("IBan1KBanka")).Trim

         MestoPec = Konv.ObjVoStr(sqlReader.Item("MestoPec")).Trim
         DatumPec = Konv.ObjVoDate(sqlReader.Item("DatumPec"))
         MatBrNalog = Konv.ObjVoStr(sqlReader.Item("MatBrNalog")).Trim
         MatBrBanka = Konv.ObjVoStr(sqlReader.Item("MatBrBanka")).Trim

      End If

      ' The reader is closed before the lookups below, which go through their own record classes.
      sqlReader.Close()

      If Not DaliImaPodat Then Exit Sub

      TekstKomit = New BazaKomint

      ' On a successful lookup, SifKup becomes a block of text. It starts with the name, then a
      ' new line with the address, then ", " and the post code, then " " and the place, then a new
      ' line with the tax number; each part is added only when not blank. On failure SifKup stays
      ' the client code, and MBrKup keeps its previous value.
      If TekstKomit.Podigni(SifKup, PodigniOpcii.Postoecki, djservis) = True Then

         SifKup = TekstKomit.ImeKup.Trim

         If TekstKomit.Adresa.Trim <> "" Then
            SifKup = SifKup & vbNewLine & TekstKomit.Adresa.Trim
         End If

         If TekstKomit.Posta.Trim <> "" Then
            SifKup = SifKup & ", " & TekstKomit.Posta.Trim
         End If

         If TekstKomit.SMesto.Trim <> "" Then
            SifKup = SifKup & " " & TekstKomit.SMesto.Trim
         End If

         If TekstKomit.Danocen.Trim <> "" Then
            SifKup = SifKup & vbNewLine & TekstKomit.Danocen.Trim
         End If

         MBrKup = TekstKomit.MatBr

      End If

      TekstKomint = New BazaKomint

      ' The bank is looked up as a client and built into the same block form as SifKup. On failure
      ' it stays a code, and MBrBan keeps its previous value.
      If TekstKomint.Podigni(SifBanka, PodigniOpcii.Postoecki, djservis) = True Then

         SifBanka = TekstKomint.ImeKup.Trim

         If TekstKomint.Adresa.Trim <> "" Then
            SifBanka = SifBanka & vbNewLine & TekstKomint.Adresa.Trim
         End If

         If TekstKomint.Posta.Trim <> "" Then
            SifBanka = SifBanka & ", " & TekstKomint.Posta.Trim
         End If

         If TekstKomint.SMesto.Trim <> "" Then
            SifBanka = SifBanka & " " & TekstKomint.SMesto.Trim
         End If

         If TekstKomint.Danocen.Trim <> "" Then
            SifBanka = SifBanka & vbNewLine & TekstKomint.Danocen.Trim
         End If


         MBrBan = TekstKomint.MatBr

      End If

      TekstValuta = New BazaValuti

      ' If the currency is not found, ImeVal keeps whatever the previous doznaka left in it.
      If TekstValuta.Podigni(KojaVal, PodigniOpcii.Postoecki, djservis) Then
         ImeVal = TekstValuta.ImeVal.Trim
      End If


      PecatiOpstDekl()

   End Sub

   ''' <summary>
   ''' Prints the doznaka on StampDoznaka using a new PrintDocument each time. Print runs
   ''' pdekl_PrintPage before it returns.
   ''' </summary>
   Private Shared Sub PecatiOpstDekl()

      Dim controller As New StandardPrintController
      Dim myPaper As PaperSize

      pdekl = New PrintDocument
      myPaper = New PaperSize("Custom Paper Size", SirinaVirman, VisinaVirman)
      With pdekl
         .PrintController = controller
         .PrinterSettings.PrinterName = StampDoznaka
      .Print()
      End With

   End Sub

   ''' <summary>
   ''' Draws a doznaka page in one of three ways. Layout 1450 with DoznSlob goes to
   ''' CistoPec_DoznSlob. Layout 1450 without it prints the order with up to five items. Any other
   ''' layout prints the second form with check boxes and the amount in words. KirDoznaka Da swaps
   ''' text fields to the Mac C Swiss fonts, while codes, numbers and amounts stay in Tahoma.
   ''' </summary>
   Private Shared Sub pdekl_PrintPage(ByVal sender As System.Object, _
                                    ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles pdekl.PrintPage


      If KojaDoznaka = 1450 AndAlso DoznSlob Then
         CistoPec_DoznSlob(sender, e)
         Exit Sub
      End If


      Dim Brojac As Integer
      Dim LenUdv As Integer
      Dim fPomosniGore As New System.Drawing.Font("Tahoma", 11, FontStyle.Regular)
      Dim fPomosniDolu As New System.Drawing.Font("Tahoma", 10, FontStyle.Regular)
      Dim fZglavje As New System.Drawing.Font("Tahoma", 11, FontStyle.Bold)
      Dim fArtikl As New System.Drawing.Font("Tahoma", 9, FontStyle.Regular)
      Dim ZbirLivkiUplati As Decimal
      Dim fPomosniGoreK As New System.Drawing.Font("Mac C Swiss", 11, FontStyle.Regular)
      Dim fPomosniDoluK As New System.Drawing.Font("Mac C Swiss", 10, FontStyle.Regular)
      Dim fZglavjeK As New System.Drawing.Font("Mac C Swiss", 11, FontStyle.Bold)
      Dim fArtiklK As New System.Drawing.Font("Mac C Swiss", 9, FontStyle.Regular)
      Dim fmtArtiklDesna As New StringFormat

      ' The total is the plain sum of the five items; unused items are zero.
      ZbirLivkiUplati = Izn(0) + Izn(1) + Izn(2) + Izn(3) + Izn(4)

      fmtArtiklDesna.Alignment = StringAlignment.Far

      Dim BrojMC As Integer = 0
      Dim PomosniNiza() As String

      ' Bank-charges mark: "K" moves the X one TrosBankiOff step right and "P" moves it two steps.
      ' Any other non-empty value leaves it at TrosBankiX, so with a step of 40, "P" lands 80 to
      ' the right.
      If TrosBanki = "K" Then
         BrojMC = 1
      ElseIf TrosBanki = "P" Then
         BrojMC = 2
      End If

      If KirDoznaka = DaNe.Da Then
         e.Graphics.DrawString(SifBanka, _
                                fPomosniGoreK, System.Drawing.Brushes.Black, _
                                MargX + BankaX, MargY + BankaY)
      Else
         e.Graphics.DrawString(SifBanka, _
                                fPomosniGore, System.Drawing.Brushes.Black, _
                                MargX + BankaX, MargY + BankaY)

      End If

      e.Graphics.DrawString(MBrKup, _
                             fPomosniGore, System.Drawing.Brushes.Black, _
                             MargX + KMBrX, MargY + KMBrY)

      e.Graphics.DrawString(MBrBan, _
                             fPomosniGore, System.Drawing.Brushes.Black, _
                             MargX + BMBrX, MargY + BMBrY)

      If KojaDoznaka = 1450 Then
         If KirDoznaka = DaNe.Da Then
            e.Graphics.DrawString(SifKup, _
                                   fPomosniGoreK, System.Drawing.Brushes.Black, _
                                   MargX + KomintX, MargY + KomintY)


            e.Graphics.DrawString(NalogOpis, _
                                   fPomosniGoreK, System.Drawing.Brushes.Black, _
                                   MargX + NalogOpisX, MargY + NalogOpisY)
         Else
            e.Graphics.DrawString(SifKup, _
                                   fPomosniGore, System.Drawing.Brushes.Black, _
                                   MargX + KomintX, MargY + KomintY)


            e.Graphics.DrawString(NalogOpis, _
                                   fPomosniGore, System.Drawing.Brushes.Black, _
                                   MargX + NalogOpisX, MargY + NalogOpisY)
         End If

         e.Graphics.DrawString(NalogBroj, _
                                fPomosniGore, System.Drawing.Brushes.Black, _
                                MargX + NalogBrojX, MargY + NalogBrojY)

         If KirDoznaka = DaNe.Da Then
            e.Graphics.DrawString(NacPlak, _
                                   fPomosniGoreK, System.Drawing.Brushes.Black, _
                                   MargX + NacPlakX, MargY + NacPlakY)
         Else
            e.Graphics.DrawString(NacPlak, _
                                   fPomosniGore, System.Drawing.Brushes.Black, _
                                   MargX + NacPlakX, MargY + NacPlakY)
         End If

         e.Graphics.DrawString(NacSif, _
                                fPomosniGore, System.Drawing.Brushes.Black, _
                                MargX + NacSifX, MargY + NacSifY)

         ' UBound of the split equals the number of line breaks. Any break makes the beneficiary
         ' print in the smaller 10-point font.
         PomosniNiza = Microsoft.VisualBasic.Split(VoKorist, vbNewLine)

         LenUdv = UBound(PomosniNiza)

         If LenUdv > 0 Then

            e.Graphics.DrawString(VoKorist, _
                                     fPomosniDolu, System.Drawing.Brushes.Black, _
                                     MargX + VoKoristX, MargY + VoKoristY)

         Else

            e.Graphics.DrawString(VoKorist, _
                                   fPomosniGore, System.Drawing.Brushes.Black, _
                                   MargX + VoKoristX, MargY + VoKoristY)

         End If


         e.Graphics.DrawString(VoKoristSif, _
                                fPomosniGore, System.Drawing.Brushes.Black, _
                                MargX + VoKoristSifX, MargY + VoKoristSifY)

         PomosniNiza = Microsoft.VisualBasic.Split(KojaBanka, vbNewLine)

         LenUdv = UBound(PomosniNiza)

         If LenUdv > 0 Then

            e.Graphics.DrawString(KojaBanka, _
                                     fPomosniDolu, System.Drawing.Brushes.Black, _
                                     MargX + KojaBankaX, MargY + KojaBankaY)

         Else

            e.Graphics.DrawString(KojaBanka, _
                                   fPomosniGore, System.Drawing.Brushes.Black, _
                                   MargX + KojaBankaX, MargY + KojaBankaY)

         End If

         e.Graphics.DrawString(KojaBankaSif, _
                                fPomosniGore, System.Drawing.Brushes.Black, _
                                MargX + KojaBankaSifX, MargY + KojaBankaSifY)


         e.Graphics.DrawString(KojaVal, _
                                fPomosniGore, System.Drawing.Brushes.Black, _
                                MargX + KojaValX, MargY + KojaValY)

         e.Graphics.DrawString(ImeVal, _
                                fPomosniGore, System.Drawing.Brushes.Black, _
                                MargX + ImeValX, MargY + ImeValY)

         ' A zero total is left off the form entirely.
         If ZbirLivkiUplati <> 0 Then

            e.Graphics.DrawString(Microsoft.VisualBasic.Format(ZbirLivkiUplati, "###,###,###,##0.00"), _
                                   fPomosniGore, System.Drawing.Brushes.Black, _
                                   MargX + VkIzn1X, MargY + VkIzn1Y)

         End If

         e.Graphics.DrawString(DatVal, _
                                fPomosniGore, System.Drawing.Brushes.Black, _
                                MargX + DatValX, MargY + DatValY)

         e.Graphics.DrawString(SifOsn1, _
                                fPomosniGore, System.Drawing.Brushes.Black, _
                                MargX + SifOsnX, MargY + SifOsnY)
         ' Document numbers longer than six characters after trimming drop to 9 points so they fit
         ' their field.
         If Microsoft.VisualBasic.Len(BrDok1.Trim) > 6 Then
            e.Graphics.DrawString(BrDok1, _
                                   fArtikl, System.Drawing.Brushes.Black, _
                                   MargX + BrDokX, MargY + BrDokY)
         Else
            e.Graphics.DrawString(BrDok1, _
                                   fPomosniGore, System.Drawing.Brushes.Black, _
                                   MargX + BrDokX, MargY + BrDokY)

         End If

         If KirDoznaka = DaNe.Da Then
            e.Graphics.DrawString(OpisTr1, _
                                   fPomosniGoreK, System.Drawing.Brushes.Black, _
                                   MargX + OpisTrX, MargY + OpisTrY)

         Else
            e.Graphics.DrawString(OpisTr1, _
                                   fPomosniGore, System.Drawing.Brushes.Black, _
                                   MargX + OpisTrX, MargY + OpisTrY)

         End If

         ' Item n prints (n - 1) times StavkiOff lower than the first, so with StavkiOff 80 the
         ' third item sits 160 below the first.
         e.Graphics.DrawString(SifOsn2, _
                                fPomosniGore, System.Drawing.Brushes.Black, _
                                MargX + SifOsnX, MargY + SifOsnY + StavkiOff)

         If Microsoft.VisualBasic.Len(BrDok2.Trim) > 6 Then
            e.Graphics.DrawString(BrDok2, _
                                   fArtikl, System.Drawing.Brushes.Black, MargX + BrDokX, _
                                   MargY + BrDokY + StavkiOff)

         Else

            e.Graphics.DrawString(BrDok2, _
                                   fPomosniGore, System.Drawing.Brushes.Black, MargX + BrDokX, _
                                   MargY + BrDokY + StavkiOff)

         End If

         If KirDoznaka = DaNe.Da Then
            e.Graphics.DrawString(OpisTr2, _
                                   fPomosniGoreK, System.Drawing.Brushes.Black, MargX + OpisTrX, _
                                   MargY + OpisTrY + StavkiOff)
         Else
            e.Graphics.DrawString(OpisTr2, _
                                   fPomosniGore, System.Drawing.Brushes.Black, MargX + OpisTrX, _
                                   MargY + OpisTrY + StavkiOff)
         End If

         e.Graphics.DrawString(SifOsn3, _
                                fPomosniGore, System.Drawing.Brushes.Black, MargX + SifOsnX, _
                                MargY + SifOsnY + 2 * StavkiOff)

         If Microsoft.VisualBasic.Len(BrDok3.Trim) > 6 Then
            e.Graphics.DrawString(BrDok3, _
                                   fArtikl, System.Drawing.Brushes.Black, MargX + BrDokX, _
                                   MargY + BrDokY + 2 * StavkiOff)

         Else

            e.Graphics.DrawString(BrDok3, _
                                   fPomosniGore, System.Drawing.Brushes.Black, MargX + BrDokX, _
                                   MargY + BrDokY + 2 * StavkiOff)

         End If

         If KirDoznaka = DaNe.Da Then
            e.Graphics.DrawString(OpisTr3, _
                                   fPomosniGoreK, System.Drawing.Brushes.Black, MargX + OpisTrX, _
                                   MargY + OpisTrY + 2 * StavkiOff)

         Else
            e.Graphics.DrawString(OpisTr3, _
                                   fPomosniGore, System.Drawing.Brushes.Black, MargX + OpisTrX, _
                                   MargY + OpisTrY + 2 * StavkiOff)

         End If

         e.Graphics.DrawString(SifOsn4, _
                                fPomosniGore, System.Drawing.Brushes.Black, MargX + SifOsnX, _
                                MargY + SifOsnY + 3 * StavkiOff)

         If Microsoft.VisualBasic.Len(BrDok4.Trim) > 6 Then
            e.Graphics.DrawString(BrDok4, _
                                   fArtikl, System.Drawing.Brushes.Black, MargX + BrDokX, _
                                   MargY + BrDokY + 3 * StavkiOff)

         Else

            e.Graphics.DrawString(BrDok4, _
                                   fPomosniGore, System.Drawing.Brushes.Black, MargX + BrDokX, _
                                   MargY + BrDokY + 3 * StavkiOff)

         End If


         If KirDoznaka = DaNe.Da Then
            e.Graphics.DrawString(OpisTr4, _
                                   fPomosniGoreK, System.Drawing.Brushes.Black, MargX + OpisTrX, _
                                   MargY + OpisTrY + 3 * StavkiOff)

         Else
            e.Graphics.DrawString(OpisTr4, _
                                   fPomosniGore, System.Drawing.Brushes.Black, MargX + OpisTrX, _
                                   MargY + OpisTrY + 3 * StavkiOff)

         End If


         e.Graphics.DrawString(SifOsn5, _
                                fPomosniGore, System.Drawing.Brushes.Black, MargX + SifOsnX, _
                                MargY + SifOsnY + 4 * StavkiOff)

         If Microsoft.VisualBasic.Len(BrDok5.Trim) > 6 Then
            e.Graphics.DrawString(BrDok5, _
                                   fArtikl, System.Drawing.Brushes.Black, MargX + BrDokX, _
                                   MargY + BrDokY + 4 * StavkiOff)

         Else

            e.Graphics.DrawString(BrDok5, _
                                   fPomosniGore, System.Drawing.Brushes.Black, MargX + BrDokX, _
                                   MargY + BrDokY + 4 * StavkiOff)


         End If


         If KirDoznaka = DaNe.Da Then
            e.Graphics.DrawString(OpisTr5, _
                                   fPomosniGoreK, System.Drawing.Brushes.Black, MargX + OpisTrX, _
                                   MargY + OpisTrY + 4 * StavkiOff)

         Else
            e.Graphics.DrawString(OpisTr5, _
                                   fPomosniGore, System.Drawing.Brushes.Black, MargX + OpisTrX, _
                                   MargY + OpisTrY + 4 * StavkiOff)

         End If

         ' Each non-zero amount prints right-aligned in a 180 by 28 box, with the currency name
         ' and two spaces in front of the value formatted to two decimals with group separators.
         For Brojac = 0 To 4

            If Izn(Brojac) <> 0 Then
               Dim RectSvrzDok As RectangleF = New RectangleF(+MargX + IznX, _
                                                              +MargY + IznY + Brojac * StavkiOff, _
                                                              180, 28)

               e.Graphics.DrawString(ImeVal & "  " & _
                                                         Microsoft.VisualBasic.Format(Izn(Brojac), "###,###,###,##0.00"), _
                                                         fPomosniGore, System.Drawing.Brushes.Black, RectSvrzDok, fmtArtiklDesna)

            End If

         Next

         If ZbirLivkiUplati <> 0 Then

            Dim RectSvrzDok As RectangleF = New RectangleF(+MargX + VkIzn2X, _
                                                           +MargY + VkIzn2Y, _
                                                           180, 38)

            e.Graphics.DrawString(ImeVal & "  " & _
                                  Microsoft.VisualBasic.Format(ZbirLivkiUplati, "###,###,###,##0.00"), _
                                  fZglavje, System.Drawing.Brushes.Black, RectSvrzDok, fmtArtiklDesna)

         End If


         ' The note switches to the smaller font only from three lines up (two or more breaks),
         ' one line later than the beneficiary and bank fields do.
         PomosniNiza = Microsoft.VisualBasic.Split(Zabeleska, vbNewLine)

         LenUdv = UBound(PomosniNiza)

         If KirDoznaka = DaNe.Da Then

            If LenUdv > 1 Then

               e.Graphics.DrawString(Zabeleska, _
                                     fPomosniDoluK, System.Drawing.Brushes.Black, _
                                     MargX + ZabeleskaX, MargY + ZabeleskaY)
            Else
               e.Graphics.DrawString(Zabeleska, _
                                     fPomosniGoreK, System.Drawing.Brushes.Black, _
                                     MargX + ZabeleskaX, MargY + ZabeleskaY)

            End If

         Else

            If LenUdv > 1 Then

               e.Graphics.DrawString(Zabeleska, _
                                      fPomosniDolu, System.Drawing.Brushes.Black, _
                                      MargX + ZabeleskaX, MargY + ZabeleskaY)
            Else
               e.Graphics.DrawString(Zabeleska, _
                                     fPomosniGore, System.Drawing.Brushes.Black, _
                                     MargX + ZabeleskaX, MargY + ZabeleskaY)

            End If

         End If


         If TrosBanki <> "" Then

            e.Graphics.DrawString("X", _
                                  fPomosniGore, System.Drawing.Brushes.Black, _
                                  MargX + BrojMC * TrosBankiOff + TrosBankiX, _
                                  MargY + TrosBankiY)

         End If
      Else

         ' Second layout: the client block is followed by PodFirma on a new line, in the smaller
         ' font.
         If KirDoznaka = DaNe.Da Then
            e.Graphics.DrawString(SifKup & vbNewLine & PodFirma, _
                                  fPomosniDoluK, System.Drawing.Brushes.Black, _
                                  MargX + KomintX, MargY + KomintY)
         Else
            e.Graphics.DrawString(SifKup & vbNewLine & PodFirma, _
                                  fPomosniDolu, System.Drawing.Brushes.Black, _
                                  MargX + KomintX, MargY + KomintY)
         End If


         If KirDoznaka = DaNe.Da Then
            e.Graphics.DrawString(Mesto, _
                                  fPomosniGoreK, System.Drawing.Brushes.Black, _
                                  MargX + MestoX, MargY + MestoY)
         Else
            e.Graphics.DrawString(Mesto, _
                                  fPomosniGore, System.Drawing.Brushes.Black, _
                                  MargX + MestoX, MargY + MestoY)

         End If

         e.Graphics.DrawString(MDatum, _
                               fPomosniGore, System.Drawing.Brushes.Black, _
                               MargX + DatumX, MargY + DatumY)

         e.Graphics.DrawString(BrAkr, _
                               fPomosniGore, System.Drawing.Brushes.Black, _
                               MargX + BrAkrX, MargY + BrAkrY)

         ' RokDo prints at the DatVal position that KoordDozn loaded for this layout.
         e.Graphics.DrawString(RokDo, _
                               fPomosniGore, System.Drawing.Brushes.Black, _
                               MargX + DatValX, MargY + DatValY)

         If KirDoznaka = DaNe.Da Then

            e.Graphics.DrawString(Vo, _
                                  fPomosniGoreK, System.Drawing.Brushes.Black, _
                                  MargX + VoX, MargY + VoY)

            e.Graphics.DrawString(StrBanka, _
                                  fPomosniGoreK, System.Drawing.Brushes.Black, _
                                  MargX + KojaBankaX, MargY + KojaBankaY)
         Else

            e.Graphics.DrawString(Vo, _
                                  fPomosniGore, System.Drawing.Brushes.Black, _
                                  MargX + VoX, MargY + VoY)

            e.Graphics.DrawString(StrBanka, _
                                  fPomosniGore, System.Drawing.Brushes.Black, _
                                  MargX + KojaBankaX, MargY + KojaBankaY)
         End If


         ' Each of these acceptance flags adds an X only when it equals "D"; any other value
         ' leaves its box empty.
         If NeOtpAkr = "D" Then
            e.Graphics.DrawString("X", _
                                  fPomosniGore, System.Drawing.Brushes.Black, _
                                  MargX + NeOtpAkrX, MargY + NeOtpAkrY)

         End If

         If OtpAkr = "D" Then
            e.Graphics.DrawString("X", _
                                  fPomosniGore, System.Drawing.Brushes.Black, _
                                  MargX + OtpAkrX, MargY + OtpAkrY)
         End If

         If NePrenAkr = "D" Then
            e.Graphics.DrawString("X", _
                                  fPomosniGore, System.Drawing.Brushes.Black, _
                                  MargX + NePrenAkrX, MargY + NePrenAkrY)
         End If

         If PrenAkr = "D" Then
            e.Graphics.DrawString("X", fPomosniGore, System.Drawing.Brushes.Black, MargX + PrenAkrX, MargY + PrenAkrY)
         End If

         If KirDoznaka = DaNe.Da Then
            e.Graphics.DrawString(ImeKor, fPomosniGoreK, System.Drawing.Brushes.Black, MargX + ImeKorX, MargY + ImeKorY)
         Else
            e.Graphics.DrawString(ImeKor, fPomosniGore, System.Drawing.Brushes.Black, MargX + ImeKorX, MargY + ImeKorY)
         End If


         If NeKonfAkr = "D" Then
            e.Graphics.DrawString("X", fPomosniGore, System.Drawing.Brushes.Black, MargX + NeKonfAkrX, MargY + NeKonfAkrY)
         End If

         If KonfAkr = "D" Then
            e.Graphics.DrawString("X", fPomosniGore, System.Drawing.Brushes.Black, MargX + KonfAkrX, MargY + KonfAkrY)
         End If

         ' So_Sto "P" marks the first box and "T" the second. Any other value, empty included,
         ' marks the third, so one box is always marked.
         If SoSto = "P" Then
            e.Graphics.DrawString("X", fPomosniGore, System.Drawing.Brushes.Black, MargX + SoStoX, MargY + SoStoY)
         ElseIf SoSto = "T" Then
            e.Graphics.DrawString("X", fPomosniGore, System.Drawing.Brushes.Black, MargX + SoStoX + SoStoHOff, MargY + SoStoY)
         Else
            e.Graphics.DrawString("X", fPomosniGore, System.Drawing.Brushes.Black, MargX + SoStoX + 2 * SoStoHOff, MargY + SoStoY)
         End If

         If ZbirLivkiUplati <> 0 Then
            Dim RectSvrzDok As RectangleF
            Dim IznosSoBukvi As String

            RectSvrzDok = New RectangleF(MargX + VkIzn2X, MargY + VkIzn2Y, 180, 38)

            e.Graphics.DrawString(ImeVal & "  " & Microsoft.VisualBasic.Format(ZbirLivkiUplati, "###,###,###,##0.00"), fZglavje, System.Drawing.Brushes.Black, RectSvrzDok, fmtArtiklDesna)

            ' The amount in words has the word "denari" replaced by the currency name. It is drawn
            ' 100 to the left of and 50 below the total box.
            IznosSoBukvi = UnvFunkcii.IznosSoBukvi(ZbirLivkiUplati)
            If KirDoznaka = DaNe.Da Then
               e.Graphics.DrawString(Microsoft.VisualBasic.Replace(IznosSoBukvi, "denari", ImeVal),
                                     fPomosniGoreK, System.Drawing.Brushes.Black, MargX + VkIzn2X - 100, MargY + VkIzn2Y + 50)
            Else
               e.Graphics.DrawString(Microsoft.VisualBasic.Replace(IznosSoBukvi, "denari", ImeVal),
                                     fPomosniGore, System.Drawing.Brushes.Black, MargX + VkIzn2X - 100, MargY + VkIzn2Y + 50)

            End If


         End If

         If KirDoznaka = DaNe.Da Then
            e.Graphics.DrawString(MestoTov, fPomosniGoreK, System.Drawing.Brushes.Black, MargX + MestoTovX, MargY + MestoTovY)
         Else
            e.Graphics.DrawString(MestoTov, fPomosniGore, System.Drawing.Brushes.Black, MargX + MestoTovX, MargY + MestoTovY)
         End If

         e.Graphics.DrawString(NajkasnoDo, fPomosniGore, System.Drawing.Brushes.Black, MargX + NajkasnoDoX, MargY + NajkasnoDoY)

         If KirDoznaka = DaNe.Da Then
            e.Graphics.DrawString(PrevozDo, fPomosniGoreK, System.Drawing.Brushes.Black, MargX + PrevozDoX, MargY + PrevozDoY)
         Else
            e.Graphics.DrawString(PrevozDo, fPomosniGore, System.Drawing.Brushes.Black, MargX + PrevozDoX, MargY + PrevozDoY)
         End If


         ' Delumno and Pretovar always mark a box: "D" marks the first, and anything else marks
         ' the one HOff further right.
         If Delumno = "D" Then
            e.Graphics.DrawString("X", fPomosniGore, System.Drawing.Brushes.Black, MargX + DelumnoX, MargY + DelumnoY)
         Else
            e.Graphics.DrawString("X", fPomosniGore, System.Drawing.Brushes.Black, MargX + DelumnoX + DelumnoHOff, MargY + DelumnoY)

         End If

         If Pretovar = "D" Then
            e.Graphics.DrawString("X", fPomosniGore, System.Drawing.Brushes.Black, MargX + PretovarX, MargY + PretovarY)
         Else
            e.Graphics.DrawString("X", fPomosniGore, System.Drawing.Brushes.Black, MargX + PretovarX + PretovarHOff, MargY + PretovarY)
         End If

         ' Payment method "V", "A" and "N" mark boxes 0, 1 and 2 steps of NacPlakHOff to the
         ' right. Any other value, empty included, marks the fourth box.
         If Nac_Plak = "V" Then
            e.Graphics.DrawString("X", fPomosniGore, System.Drawing.Brushes.Black, MargX + NacPlakX, MargY + NacPlakY)
         ElseIf Nac_Plak = "A" Then
            e.Graphics.DrawString("X", fPomosniGore, System.Drawing.Brushes.Black, MargX + NacPlakX + NacPlakHOff, MargY + NacPlakY)
         ElseIf Nac_Plak = "N" Then
            e.Graphics.DrawString("X", fPomosniGore, System.Drawing.Brushes.Black, MargX + NacPlakX + 2 * NacPlakHOff, MargY + NacPlakY)
         Else
            e.Graphics.DrawString("X", fPomosniGore, System.Drawing.Brushes.Black, MargX + NacPlakX + 3 * NacPlakHOff, MargY + NacPlakY)
         End If

         If KirDoznaka = DaNe.Da Then
            e.Graphics.DrawString(PrezDok, fPomosniGoreK, System.Drawing.Brushes.Black, MargX + PrezDokX, MargY + PrezDokY)
         Else
            e.Graphics.DrawString(PrezDok, fPomosniGore, System.Drawing.Brushes.Black, MargX + PrezDokX, MargY + PrezDokY)
         End If

         e.Graphics.DrawString(StrJaz, fPomosniGore, System.Drawing.Brushes.Black, MargX + StrJazX, MargY + StrJazY)

         e.Graphics.DrawString(FOB, fPomosniGore, System.Drawing.Brushes.Black, MargX + FOBX, MargY + FOBY)
         e.Graphics.DrawString(CF, fPomosniGore, System.Drawing.Brushes.Black, MargX + FOBX, MargY + FOBY + FOBVOff)
         e.Graphics.DrawString(CIF, fPomosniGore, System.Drawing.Brushes.Black, MargX + FOBX, MargY + FOBY + 2 * FOBVOff)

         e.Graphics.DrawString(DenaRok, fPomosniGore, System.Drawing.Brushes.Black, MargX + DenaRokX, MargY + DenaRokY)

         ' "N" marks the first commission box, and every other value marks the second.
         If NalKor = "N" Then
            e.Graphics.DrawString("X", fPomosniGore, System.Drawing.Brushes.Black, MargX + NalKorX, MargY + NalKorY)
         Else
            e.Graphics.DrawString("X", fPomosniGore, System.Drawing.Brushes.Black, MargX + NalKorX + NalKorHOff, MargY + NalKorY)
         End If

         ' The second layout prints PosZabel at the same position the first layout uses for
         ' Zabeleska.
         If KirDoznaka = DaNe.Da Then
            e.Graphics.DrawString(PosZabel, fPomosniDoluK, System.Drawing.Brushes.Black, MargX + ZabeleskaX, MargY + ZabeleskaY)
         Else
            e.Graphics.DrawString(PosZabel, fPomosniDolu, System.Drawing.Brushes.Black, MargX + ZabeleskaX, MargY + ZabeleskaY)
         End If

      End If

      ' The fonts are released here; the 1450 DoznSlob path returns before they are created.
      fPomosniGore.Dispose()
      fPomosniDolu.Dispose()
      fZglavje.Dispose()
      fArtikl.Dispose()
      fPomosniGoreK.Dispose()
      fPomosniDoluK.Dispose()
      fZglavjeK.Dispose()
      fArtiklK.Dispose()

      e.HasMorePages = False


   End Sub

   ''' <summary>
   ''' Prints layout 1450 when DoznSlob is set. It uses the name, address and IBAN lines read by
   ''' PecDoznaka instead of the SifKup and SifBanka texts. Sizes come from KoordDozn with
   ''' fallbacks, and all text is Tahoma whatever KirDoznaka holds.
   ''' </summary>
   Private Shared Sub CistoPec_DoznSlob(ByVal sender As System.Object, _
                                        ByVal e As System.Drawing.Printing.PrintPageEventArgs)


      Dim ZbirLivkiUplati As Decimal
      Dim fmtArtiklDesna As New StringFormat
      Dim fNalog As Font
      Dim fBanka As Font
      Dim fVoKorist As Font
      Dim fKbanka As Font
      Dim fPomosniGore As Font
      Dim fPari As Font
      Dim fPariMal As Font
      Dim ubnamba As Integer
      Dim iMestoBanka As Integer = 0
      Dim MestoPecDatum As String
      Dim WFont As Single
      Dim WidthKvadr As Single
      Dim HeightKvadr As Single
      Dim HeightKvadrSum As Single

      ZbirLivkiUplati = Izn(0) + Izn(1) + Izn(2) + Izn(3) + Izn(4)

      ' A configured size of zero or less falls back to 12, so FontPomosniGore 0 gives a 12-point
      ' font and 10 gives 10 points.
      WFont = 12
      If FontPomosniGore > 0 Then
         WFont = FontPomosniGore
      End If
      fPomosniGore = New Font("Tahoma", WFont, FontStyle.Regular)

      WFont = 12
      If FontNalog > 0 Then
         WFont = FontNalog
      End If
      fNalog = New Font("Tahoma", WFont, FontStyle.Regular)


      WFont = 12
      If FontBanka > 0 Then
         WFont = FontBanka
      End If
      fBanka = New Font("Tahoma", WFont, FontStyle.Regular)

      WFont = 12
      If FontVoKorist > 0 Then
         WFont = FontVoKorist
      End If
      fVoKorist = New Font("Tahoma", WFont, FontStyle.Regular)


      WFont = 12
      If FontKBanka > 0 Then
         WFont = FontKBanka
      End If
      fKbanka = New Font("Tahoma", WFont, FontStyle.Regular)

      WFont = 12
      If FontPari > 0 Then
         WFont = FontPari
      End If
      fPari = New Font("Tahoma", WFont, FontStyle.Regular)

      WFont = 8
      If FontPariMal > 0 Then
         WFont = FontPariMal
      End If
      fPariMal = New Font("Tahoma", WFont, FontStyle.Regular)

      fmtArtiklDesna.Alignment = StringAlignment.Far

      ' Payer block: name, two address lines and IBAN, stacked VertYNalog apart. A spacing of 60
      ' puts them at +0, +60, +120 and +180.
      e.Graphics.DrawString(Ime1Nalog.Trim(), fNalog, System.Drawing.Brushes.Black,
                            MargX + KomintX, MargY + KomintY)

      e.Graphics.DrawString(Adr1Nalog.Trim(), fNalog, System.Drawing.Brushes.Black,
                            MargX + KomintX, MargY + KomintY + VertYNalog)

      e.Graphics.DrawString(Adr2Nalog.Trim(), fNalog, System.Drawing.Brushes.Black,
                            MargX + KomintX, MargY + KomintY + (2 * VertYNalog))

      e.Graphics.DrawString(IBan1Nalog.Trim(), fNalog, System.Drawing.Brushes.Black,
                            MargX + KomintX, MargY + KomintY + (3 * VertYNalog))

      e.Graphics.DrawString(MatBrNalog, fPomosniGore, System.Drawing.Brushes.Black,
                             MargX + KMBrX, MargY + KMBrY)


      e.Graphics.DrawString(NacPlak, fPomosniGore, System.Drawing.Brushes.Black,
                             MargX + NacPlakX, MargY + NacPlakY)

      ' Bank block: name and two address lines, stacked VertYBanka apart.
      e.Graphics.DrawString(Ime1Banka.Trim(), fBanka, System.Drawing.Brushes.Black,
                            MargX + BankaX, MargY + BankaY)

      e.Graphics.DrawString(Adr1Banka.Trim(), fBanka, System.Drawing.Brushes.Black,
                            MargX + BankaX, MargY + BankaY + VertYBanka)

      e.Graphics.DrawString(Adr2Banka.Trim(), fBanka, System.Drawing.Brushes.Black,
                            MargX + BankaX, MargY + BankaY + (2 * VertYBanka))


      e.Graphics.DrawString(NalogOpis, fPomosniGore, System.Drawing.Brushes.Black,
                             MargX + NalogOpisX, MargY + NalogOpisY)

      e.Graphics.DrawString(MatBrBanka, fPomosniGore, System.Drawing.Brushes.Black,
                             MargX + BMBrX, MargY + BMBrY)

      e.Graphics.DrawString(NacSif, fPomosniGore, System.Drawing.Brushes.Black,
                             MargX + NacSifX, MargY + NacSifY)

      e.Graphics.DrawString(NalogBroj, fPomosniGore, System.Drawing.Brushes.Black,
                             MargX + NalogBrojX, MargY + NalogBrojY)

      ' Beneficiary block has three lines: name, first address line and IBAN, stacked
      ' VertYVoKorist apart.
      e.Graphics.DrawString(Ime1Kup, fVoKorist, System.Drawing.Brushes.Black,
                            MargX + VoKoristX, MargY + VoKoristY)

      e.Graphics.DrawString(Adr1Kup, fVoKorist, System.Drawing.Brushes.Black,
                            MargX + VoKoristX, MargY + VoKoristY + VertYVoKorist)

      e.Graphics.DrawString(IBan1Kup, fVoKorist, System.Drawing.Brushes.Black,
                            MargX + VoKoristX, MargY + VoKoristY + (2 * VertYVoKorist))

      e.Graphics.DrawString(VoKoristSif, fPomosniGore, System.Drawing.Brushes.Black,
                             MargX + VoKoristSifX, MargY + VoKoristSifY)


      ' Correspondent bank block has two lines, name and first address line, VertYKBanka apart.
      e.Graphics.DrawString(Ime1KBanka, fKbanka, System.Drawing.Brushes.Black,
                            MargX + KojaBankaX, MargY + KojaBankaY)

      e.Graphics.DrawString(Adr1KBanka, fKbanka, System.Drawing.Brushes.Black,
                            MargX + KojaBankaX, MargY + KojaBankaY + VertYKBanka)

      e.Graphics.DrawString(KojaBankaSif, fPomosniGore, System.Drawing.Brushes.Black,
                             MargX + KojaBankaSifX, MargY + KojaBankaSifY)

      e.Graphics.DrawString(KojaVal, fPari, System.Drawing.Brushes.Black,
                             MargX + KojaValX, MargY + KojaValY)

      e.Graphics.DrawString(ImeVal, fPari, System.Drawing.Brushes.Black,
                             MargX + ImeValX, MargY + ImeValY)

      If ZbirLivkiUplati <> 0 Then

         e.Graphics.DrawString(Microsoft.VisualBasic.Format(ZbirLivkiUplati, "###,###,###,##0.00"), fPari, System.Drawing.Brushes.Black,
                                MargX + VkIzn1X, MargY + VkIzn1Y)

      End If

      e.Graphics.DrawString(DatVal, fPari, System.Drawing.Brushes.Black,
                             MargX + DatValX, MargY + DatValY)

      e.Graphics.DrawString(SifOsn1, fPari, System.Drawing.Brushes.Black,
                             MargX + SifOsnX, MargY + SifOsnY)

      If Microsoft.VisualBasic.Len(BrDok1.Trim) > 6 Then
         e.Graphics.DrawString(BrDok1, fPariMal, System.Drawing.Brushes.Black,
                                MargX + BrDokX, MargY + BrDokY)
      Else
         e.Graphics.DrawString(BrDok1, fPari, System.Drawing.Brushes.Black,
                                MargX + BrDokX, MargY + BrDokY)
      End If

      e.Graphics.DrawString(OpisTr1, fPari, System.Drawing.Brushes.Black,
                             MargX + OpisTrX, MargY + OpisTrY)

      e.Graphics.DrawString(SifOsn2, fPari, System.Drawing.Brushes.Black,
                             MargX + SifOsnX, MargY + SifOsnY + StavkiOff)

      If Microsoft.VisualBasic.Len(BrDok2.Trim) > 6 Then
         e.Graphics.DrawString(BrDok2, fPariMal, System.Drawing.Brushes.Black,
                                MargX + BrDokX, MargY + BrDokY + StavkiOff)
      Else
         e.Graphics.DrawString(BrDok2, fPari, System.Drawing.Brushes.Black,
                                MargX + BrDokX, MargY + BrDokY + StavkiOff)
      End If

      e.Graphics.DrawString(OpisTr2, fPari, System.Drawing.Brushes.Black,
                             MargX + OpisTrX, MargY + OpisTrY + StavkiOff)

      e.Graphics.DrawString(SifOsn3, fPari, System.Drawing.Brushes.Black,
                             MargX + SifOsnX, MargY + SifOsnY + 2 * StavkiOff)

      If Microsoft.VisualBasic.Len(BrDok3.Trim) > 6 Then
         e.Graphics.DrawString(BrDok3, fPariMal, System.Drawing.Brushes.Black,
                                MargX + BrDokX, MargY + BrDokY + 2 * StavkiOff)
      Else
         e.Graphics.DrawString(BrDok3, fPari, System.Drawing.Brushes.Black,
                                MargX + BrDokX, MargY + BrDokY + 2 * StavkiOff)
      End If

      e.Graphics.DrawString(OpisTr3, fPari, System.Drawing.Brushes.Black,
                             MargX + OpisTrX, MargY + OpisTrY + 2 * StavkiOff)

      e.Graphics.DrawString(SifOsn4, fPari, System.Drawing.Brushes.Black,
                             MargX + SifOsnX, MargY + SifOsnY + 3 * StavkiOff)

      If Microsoft.VisualBasic.Len(BrDok4.Trim) > 6 Then
         e.Graphics.DrawString(BrDok4, fPariMal, System.Drawing.Brushes.Black,
                                MargX + BrDokX, MargY + BrDokY + 3 * StavkiOff)
      Else
         e.Graphics.DrawString(BrDok4, fPari, System.Drawing.Brushes.Black,
                                MargX + BrDokX, MargY + BrDokY + 3 * StavkiOff)
      End If


      e.Graphics.DrawString(OpisTr4, fPari, System.Drawing.Brushes.Black,
                             MargX + OpisTrX, MargY + OpisTrY + 3 * StavkiOff)


      e.Graphics.DrawString(SifOsn5, fPari, System.Drawing.Brushes.Black,
                             MargX + SifOsnX, MargY + SifOsnY + 4 * StavkiOff)

      If Microsoft.VisualBasic.Len(BrDok5.Trim) > 6 Then
         e.Graphics.DrawString(BrDok5, fPariMal, System.Drawing.Brushes.Black,
                                MargX + BrDokX, MargY + BrDokY + 4 * StavkiOff)
      Else
         e.Graphics.DrawString(BrDok5, fPari, System.Drawing.Brushes.Black,
                                MargX + BrDokX, MargY + BrDokY + 4 * StavkiOff)
      End If


      e.Graphics.DrawString(OpisTr5, fPari, System.Drawing.Brushes.Black,
                             MargX + OpisTrX, MargY + OpisTrY + 4 * StavkiOff)

      ' Box size defaults to 180 by 28 for items and 38 high for the total, unless KoordDozn
      ' loaded values above zero.
      WidthKvadr = 180
      If KvadrSir > 0 Then
         WidthKvadr = KvadrSir
      End If
      HeightKvadr = 28
      If KvadrVis > 0 Then
         HeightKvadr = KvadrVis
      End If
      HeightKvadrSum = 38
      If KvadrVisSum > 0 Then
         HeightKvadrSum = KvadrVisSum
      End If

      ' Non-zero items print right-aligned, each one row of StavkiOff below the previous; zero
      ' items leave their row empty.
      For ubnamba = 0 To 4
         If Izn(ubnamba) <> 0 Then

            Dim RectSvrzDok As RectangleF = New RectangleF(+MargX + IznX,
                                                           +MargY + IznY + ubnamba * StavkiOff,
                                                           WidthKvadr, HeightKvadr)

            e.Graphics.DrawString(ImeVal & "  " & _
                                  Microsoft.VisualBasic.Format(Izn(ubnamba), "###,###,###,##0.00"), _
                                  fPari, System.Drawing.Brushes.Black, RectSvrzDok, fmtArtiklDesna)
         End If
      Next

      If ZbirLivkiUplati <> 0 Then

         Dim RectSvrzDok As RectangleF = New RectangleF(+MargX + VkIzn2X, _
                                                        +MargY + VkIzn2Y, _
                                                        WidthKvadr, HeightKvadrSum)

         e.Graphics.DrawString(ImeVal & "  " & _
                               Microsoft.VisualBasic.Format(ZbirLivkiUplati, "###,###,###,##0.00"), _
                               fPari, System.Drawing.Brushes.Black, _
                               RectSvrzDok, fmtArtiklDesna)
      End If


      ' Same charges mark as in pdekl_PrintPage: "K" is one step right, "P" two, and any other
      ' non-empty value stays at the base position.
      If TrosBanki = "K" Then
         iMestoBanka = 1
      ElseIf TrosBanki = "P" Then
         iMestoBanka = 2
      End If

      If TrosBanki <> "" Then

         e.Graphics.DrawString("X", _
                               fPari, System.Drawing.Brushes.Black, _
                               MargX + iMestoBanka * TrosBankiOff + TrosBankiX, _
                               MargY + TrosBankiY)

      End If

      e.Graphics.DrawString(MestoPec, _
                            fPari, System.Drawing.Brushes.Black, _
                            MargX + MestoPecX, MargY + MestoPecY)

      ' The print date is formatted by DatVre.DatVreString_dd_MM_yyyy and printed at DatumPecX and
      ' DatumPecY.
      MestoPecDatum = DatVre.DatVreString_dd_MM_yyyy(DatumPec)

      e.Graphics.DrawString(MestoPecDatum, _
                            fPari, System.Drawing.Brushes.Black, _
                            MargX + DatumPecX, MargY + DatumPecY)


      e.HasMorePages = False

   End Sub

End Class
