' Builds and displays database-backed reports. Each Shared Sub validates its arguments, looks up
' display names to build two header strings (Upat and TekstUp), and configures a stored-procedure
' SqlCommand on the shared connection cn. It then hands the report name, procedure name, title,
' headers and command to a new IzvPreglWHM form. On that form it calls PostTekRep before
' Startuvaj, with any extra setters in between, and calls Show only when EkranPrinter is "E" or
' "G". No state is kept between calls: each Sub creates its own command and form.
Imports System.Data.SqlClient
Public Class IzvWHM

   ''' <summary>
   ''' Chooses the procedure, report layout and grouping code from the flags, then sends one of two
   ''' parameter sets. The set depends on whether Datum is empty. Empty strings become DBNull.Value.
   ''' The lookup objects that fill the header strings write any failure into Greska, but only a
   ''' successful Podigni adds text.
   ''' </summary>
   Shared Sub SostPoLot(ByVal EkranPrinter As String, ByVal LotBr As String, ByVal OrgEd As String, ByVal Art As String, ByVal Lok As String, _
                        ByVal RokOd As String, ByVal RokDo As String, ByVal Status As String, ByVal GrpBy As GrupirajPo, ByVal KoiArt As KojaZaliha, _
                        ByVal Gr As String, ByVal Podg As String, ByVal Datum As String, ByVal ArtDo As String, _
                        ByVal wWhm10 As Boolean, ByVal SamoEdenArt As Boolean, ByVal wKomintKto As String, ByVal wDivizija As String, ByVal wIzvExpDate As Boolean, ByVal RzD As String, _
                        ByVal Zbirno As String, Optional ByVal SSCC_Oznaka As String = "")
      Dim Comm As New SqlCommand
      Dim VvF As IzvPreglWHM
      Dim Upat, Naslov, CrRep, NazivSP As String
      Dim Greska As Greski
      Dim GrupBy, TekstUp As String
      ' These defaults hold unless the flags below replace them. The report and procedure names
      ' also decide which parameter names are sent further down.
      CrRep = "crWHM_Sost"
      NazivSP = "sp_SostojbaMag_po_Lotovi_Lokacii"

      Naslov = "SOSTOJBA NA MAGACIN PO LOTOVI I LOKACII"
      ' The "10" procedure is chosen when either wWhm10 or wIzvExpDate is set. A non-empty Datum
      ' below replaces it again. For example, wWhm10 = True with Datum = "" keeps the "10" name,
      ' but the same flag with a date gives sp_SoMag_Datum.
      If wWhm10 OrElse wIzvExpDate Then
         NazivSP = "sp_SostojbaMag_po_Lotovi_Lokacii10"
      End If

      ' GrupBy starts as "A". It is the grouping code later passed to both VvF.GrpBy and
      ' VvF.Startuvaj.
      Upat = "" : TekstUp = "" : GrupBy = "A"



      ' The "E" suffix survives only if none of the branches below assign GrupBy. For example,
      ' wIzvExpDate = True with GrpBy = PoLokacija ends as "L", not "AE".
      If wIzvExpDate Then
         GrupBy = GrupBy & "E"
      End If


      Dim sKoiArtikli As String = ""

      ' A report date switches to the dated layout and procedure. It also appends the converted
      ' date to the title, and it selects the second parameter set inside the With block.
      If Datum <> "" Then
         CrRep = "crWHM_Sost_Datum"
         NazivSP = "sp_SoMag_Datum"
         Naslov = "SOSTOJBA NA MAGACIN PO LOTOVI I LOKACII NA " & Konv.TxtVoDate(Datum)
      End If

      ' SamoEdenArt takes precedence over GrpBy. A GrpBy value not matched by any branch leaves
      ' GrupBy at "A" or "AE".
      If SamoEdenArt Then
         GrupBy = "eden"
      Else
         If GrpBy = GrupirajPo.PoLokacija Then
            GrupBy = "L"
         ElseIf GrpBy = GrupirajPo.PoGrupa Then
            GrupBy = "G"
         ElseIf GrpBy = GrupirajPo.PoPodgrupa Then
            GrupBy = "P"
         ElseIf GrpBy = GrupirajPo.PoKonto Then
            GrupBy = "K"
         ElseIf GrpBy = GrupirajPo.PoDivizii Then
            GrupBy = "D"
         End If
      End If


      ' Each stock filter maps to one letter sent as @KoiArt or @Koi_Artikli, with its wording
      ' added to Upat. Any other KoiArt leaves sKoiArtikli empty, so the parameter becomes
      ' DBNull.Value.
      If KoiArt = KojaZaliha.NeNula Then
         Upat = "SOSTOJBA <> O"
         sKoiArtikli = "R"
      ElseIf KoiArt = KojaZaliha.Pozitivni Then
         Upat = "POZITIVNA SOSTOJBA"
         sKoiArtikli = "P"
      ElseIf KoiArt = KojaZaliha.Negativni Then
         Upat = "NEGATIVNA SOSTOJBA"
         sKoiArtikli = "N"
      ElseIf KoiArt = KojaZaliha.Nula Then
         Upat = "SOSTOJBA = O"
         sKoiArtikli = "0"
      End If

      ' The article and the upper article bound are appended only when their lookup succeeds. An
      ' unknown code adds nothing to the header but is still sent as a filter. ArtDo is sent only
      ' in the dated parameter set.
      If Art <> "" Then
         Dim SifAr As New BazaArtikl
         If SifAr.Podigni(Art, PodigniOpcii.Postoecki, Greska) Then
            Upat = Upat & vbCrLf & Art & " " & SifAr.ImeArt
         End If
      End If
      If ArtDo <> "" Then
         Dim SifArDo As New BazaArtikl
         If SifArDo.Podigni(ArtDo, PodigniOpcii.Postoecki, Greska) Then
            Upat = Upat & " do " & ArtDo & " " & SifArDo.ImeArt
         End If
      End If

      If OrgEd <> "" Then
         Dim SifOE As New BazaOrgEd
         If SifOE.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) Then
            Upat = Upat & vbCrLf & OrgEd & " " & SifOE.ImeOE
         End If
      End If

      ' Without a report date, today's date in dd/MM/yyyy form marks the header. With a date, the
      ' title already carries it.
      If Datum = "" Then
         Upat = Upat & vbCrLf & Format(Today, "dd/MM/yyyy")
      End If

      If Gr <> "" Then
         Dim SifG As New BazaGrupi
         If SifG.Podigni(Gr, PodigniOpcii.Postoecki, Greska) Then
            TekstUp = TekstUp & vbCrLf & Gr & " " & SifG.ImeGrupa
         End If
      End If

      ' The partner and division names come from shared lookup helpers, not from Podigni. They are
      ' added whenever the codes are non-empty.
      If wKomintKto <> "" Then
         TekstUp = TekstUp & vbCrLf & UnvKomObj.KomDajIme(wKomintKto)
      End If
      If wDivizija <> "" Then
         TekstUp = TekstUp & vbCrLf & BazaDivizii.DajIme(wDivizija)
      End If
      ' The location is tested after trimming, but the untrimmed Lok is what is appended here and
      ' sent as @Lokacija.
      If Lok.Trim <> "" Then
         TekstUp = TekstUp & vbCrLf & Lok
      End If

      If RokOd <> "" Then
         TekstUp = TekstUp & vbCrLf & "od " & RokOd
      End If
      If RokDo <> "" Then
         TekstUp = TekstUp & " do " & RokDo
      End If
      If Podg <> "" Then
         Dim SifP As New BazaPodgrupi
         If SifP.Podigni(Podg, PodigniOpcii.Postoecki, Greska) Then
            TekstUp = TekstUp & vbCrLf & Podg & " " & SifP.ImePodGr
         End If
      End If


      ' The command uses the largest configured timeout from TekOpc. Parameter names differ
      ' between the two procedures, so the branch on Datum must stay aligned with the NazivSP
      ' choice above.
      With Comm
         .Connection = cn
         .CommandTimeout = TekOpc.TimeOutOgromen
         .CommandType = CommandType.StoredProcedure
         .CommandText = NazivSP
         ' Without a date, the lot, shelf-life range, single article, stock letter, SSCC and a
         ' fixed "D" for @SoProsProd are sent. With a date, only the date, the article range and
         ' the stock letter are sent.
         If Datum = "" Then
            .Parameters.Add(New SqlParameter("@LotBr", IIf(LotBr = "", DBNull.Value, LotBr)))

            .Parameters.Add(New SqlParameter("@RokRed_Od", IIf(RokOd = "", DBNull.Value, RokOd)))
            .Parameters.Add(New SqlParameter("@RokRed_Do", IIf(RokDo = "", DBNull.Value, RokDo)))

            .Parameters.Add(New SqlParameter("@Sifra_Art", IIf(Art = "", DBNull.Value, Art)))
            .Parameters.Add(New SqlParameter("@KoiArt", IIf(sKoiArtikli = "", DBNull.Value, sKoiArtikli)))
            .Parameters.Add(New SqlParameter("@SoProsProd", "D"))
            .Parameters.Add(New SqlParameter("@SSCC_Oznaka", IIf(SSCC_Oznaka = "", DBNull.Value, SSCC_Oznaka)))

         Else
            ' Inside this branch Datum is never empty, so the IIf always yields
            ' Konv.ObjVoDate(Datum).
            .Parameters.Add(New SqlParameter("@Datum", IIf(Datum = "", DBNull.Value, Konv.ObjVoDate(Datum))))

            .Parameters.Add(New SqlParameter("@Sifra_Od", IIf(Art = "", DBNull.Value, Art)))
            .Parameters.Add(New SqlParameter("@Sifra_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))
            .Parameters.Add(New SqlParameter("@Koi_Artikli", IIf(sKoiArtikli = "", DBNull.Value, sKoiArtikli)))
         End If


         ' VB's IIf evaluates both arms, so Konv.ObjVoInt runs even when OrgEd or Status is empty.
         ' Only the selected value reaches the parameter.
         .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
         .Parameters.Add(New SqlParameter("@Lokacija", IIf(Lok = "", DBNull.Value, Lok)))

         .Parameters.Add(New SqlParameter("@Sifra_KatStatus", IIf(Status = "", DBNull.Value, Konv.ObjVoInt(Status))))
         .Parameters.Add(New SqlParameter("@Sifra_Gr", IIf(Gr = "", DBNull.Value, Gr)))
         .Parameters.Add(New SqlParameter("@Sifra_Podg", IIf(Podg = "", DBNull.Value, Podg)))
         .Parameters.Add(New SqlParameter("@Kto", IIf(wKomintKto = "", DBNull.Value, wKomintKto)))
         .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(wDivizija = "", DBNull.Value, wDivizija)))
         ' @RazlMax is left out of the parameter list entirely when RzD is empty, rather than sent
         ' as NULL.
         If RzD <> "" Then
            .Parameters.Add(New SqlParameter("@RazlMax", RzD))
         End If
         ' @Zbirno is added only for the "10" procedure. That procedure is chosen when Datum is
         ' empty and either wWhm10 or wIzvExpDate is set.
         If NazivSP = "sp_SostojbaMag_po_Lotovi_Lokacii10" Then
            .Parameters.Add(New SqlParameter("@Zbirno", Zbirno))
         End If
      End With
      ' gSifraOe, Text and OutPutNa are set before PostTekRep receives the command. GrpBy is then
      ' given the same code as Startuvaj.
      VvF = New IzvPreglWHM(CrRep, NazivSP, Naslov, Upat, TekstUp)
      VvF.gSifraOe = OrgEd
      VvF.Text = Naslov
      VvF.OutPutNa = EkranPrinter
      VvF.PostTekRep(Comm)
      VvF.GrpBy(GrupBy)
      VvF.Startuvaj(GrupBy)

      ' For any other EkranPrinter value, the form is configured and started but not shown here.
      If EkranPrinter = "E" Or EkranPrinter = "G" Then
         VvF.Show()
      End If


   End Sub
   ''' <summary>
   ''' Lists critical stock for one organisational unit against a minimum package count. Optional
   ''' partner and division filters are added only when given.
   ''' </summary>
   Shared Sub WMSKritZal(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal wPaketi As Decimal, ByVal wKomintKto As String, ByVal wDivizija As String)
      Dim Comm As New SqlCommand
      Dim VvF As IzvPreglWHM
      Dim Naslov, Upat, NazivSP, CrRep, UpatAnal As String
      CrRep = "crNemaTakov"
      NazivSP = "sp_WHM_Kontrola_Pick_Desktop"


      Naslov = "KRITI^NA SOSTOJBA NA MAGACIN VO PIKING ZONA"
      Upat = "" : UpatAnal = ""

      ' A blank unit ends the Sub silently, with no message and no form, unlike most other Subs
      ' that call Msg.Por first.
      If OrgEd.Trim = "" Then Exit Sub

      Upat = OrgEd & " " & BazaOrgEd.ImeDaj(OrgEd)
      ' "0.##" drops trailing zeros and keeps at most two decimals. For example, 12.50 prints as
      ' "Min.pak:12.5" and 3 prints as "Min.pak:3".
      UpatAnal = "Min.pak:" & wPaketi.ToString("0.##")
      If wKomintKto.Trim <> "" Then
         UpatAnal = UpatAnal & " Komintent : " & BazaKomint.ImeDaj(wKomintKto)
      End If
      If wDivizija.Trim <> "" Then
         UpatAnal = UpatAnal & " Divizija : " & BazaDivizii.DajIme(wDivizija)
      End If


      With Comm
         .Connection = cn
         .CommandTimeout = TekOpc.TimeOutOgromen
         .CommandType = CommandType.StoredProcedure
         .CommandText = NazivSP
         ' @Sifra_Oe_WHM and @MinZalPak are always sent. @Kto and @Sifra_Div are sent only when
         ' the trimmed value is non-blank, but the untrimmed string is what is passed.
         .Parameters.Add(New SqlParameter("@Sifra_Oe_WHM", OrgEd))
         .Parameters.Add(New SqlParameter("@MinZalPak", wPaketi))
         If wKomintKto.Trim <> "" Then
            .Parameters.Add(New SqlParameter("@Kto", wKomintKto))
         End If
         If wDivizija.Trim <> "" Then
            .Parameters.Add(New SqlParameter("@Sifra_Div", wDivizija))
         End If
      End With

      ' UpatAnal, with the package minimum, partner and division, is passed in the second header
      ' position. Startuvaj is called without a grouping argument.
      VvF = New IzvPreglWHM(CrRep, NazivSP, Naslov, Upat, UpatAnal)
      VvF.gSifraOe = OrgEd
      VvF.Text = Naslov
      VvF.OutPutNa = EkranPrinter
      VvF.PostTekRep(Comm)
      VvF.Startuvaj()


      If EkranPrinter = "E" Or EkranPrinter = "G" Then
         VvF.Show()
      End If
   End Sub
   ''' <summary>
   ''' Shows one document identified by unit, number and document type. The document type's print
   ''' title replaces the generic title when one is defined. The Promena and PecCeni flags choose
   ''' between the location/status layout, the priced layout and the plain one.
   ''' </summary>
   Shared Sub PreglMaterDok(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal BrDok As String, ByVal SifraDok As String, ByVal Promena As DaNe, ByVal PecCeni As DaNe)
      Dim Comm As New SqlCommand
      Dim VvF As IzvPreglWHM
      Dim Naslov, OznObr As String
      Dim Upat, CrRep, NazivSP, BrDokRepFinal, InstrSP, TekstUp As String
      Dim Greska As Greski
      CrRep = "crWHM_MatDok"
      NazivSP = "sp_PodigniMagStavr_Oe_Dok_Broj"
      InstrSP = "sp_PodigniMagStavr_Oe_Dok_Broj"
      Upat = "" : TekstUp = "" : BrDokRepFinal = ""
      Dim Promeni As String = "N"
      Dim NaslovPrint As String = ""

      ' All three keys are mandatory. A missing key shows its message through Msg.Por and returns
      ' before any command is built.
      If SifOrgEd = "" Then Msg.Por("VnOrgEd") : Exit Sub
      If BrDok = "" Then Msg.Por("VnBrDok") : Exit Sub
      If SifraDok = "" Then Msg.Por("VnTipDok") : Exit Sub

      Dim TipCurDok As New BazaTipDok
      ' The document type supplies OznObr and an upper-cased print title. When the lookup fails,
      ' both keep their initial state.
      If TipCurDok.Podigni(SifraDok, PodigniOpcii.Postoecki, Greska) Then
         OznObr = TipCurDok.Oznaka_Obrazec.Trim
         NaslovPrint = TipCurDok.NaslovKlist.Trim.ToUpper
         If NaslovPrint <> "" Then Naslov = NaslovPrint
      End If

      ' BrDokRepFinal is the formatted document identifier. It is used in the title, in Upat and
      ' in VvF.BrDok.
      BrDokRepFinal = UnvFormat.OeDokBroj(SifOrgEd, SifraDok, BrDok)


      ' The priced report and procedure apply only when prices are requested and Promena is Ne. A
      ' Promena of Da replaces only the report below, so the original procedure stays.
      If Promena = DaNe.Ne AndAlso PecCeni = DaNe.Da Then
         CrRep = "crWHM_MatDokCeni"
         NazivSP = "sp_PodigniMagStavr_OeDokBroj_Ceni"
      End If

      ' For "G", the document number is appended to the title. For example, a print title
      ' "PRIEMNICA" gives "PRIEMNICA" followed directly by the formatted number, with no
      ' separator.
      If EkranPrinter = "G" Then
         If NaslovPrint <> "" Then
            Naslov = NaslovPrint & BrDokRepFinal
         Else
            Naslov = "MAGACINSKI DOKUMENT " & BrDokRepFinal
         End If
         Upat = "Dokument: " & BrDokRepFinal
      End If

      ' This block runs after the "G" block, so its title wins for location/status changes.
      ' Promeni = "D" is then passed to Startuvaj.
      If Promena = DaNe.Da Then
         CrRep = "crWHM_PromLokStat"
         Naslov = "PROMENA NA LOKACIJA / STATUS"
         Promeni = "D"
      End If

      With Comm
         .Connection = cn
         .CommandTimeout = TekOpc.TimeOutStd
         .CommandType = CommandType.StoredProcedure
         .CommandText = NazivSP
         .Parameters.Clear()
         ' Convert.ToInt16 and Convert.ToInt32 throw FormatException on non-numeric text and
         ' OverflowException out of range. For example, a unit code above 32767 fails here.
         .Parameters.Add(New SqlParameter("@Sifra_OE", System.Convert.ToInt16(SifOrgEd)))
         .Parameters.Add(New SqlParameter("@Broj_Dok", System.Convert.ToInt32(BrDok)))
         .Parameters.Add(New SqlParameter("@Sifra_Dok", Konv.ObjVoInt(SifraDok)))
      End With

      VvF = New IzvPreglWHM(CrRep, NazivSP, Naslov, Upat, TekstUp)
      VvF.Text = Naslov
      VvF.OutPutNa = EkranPrinter
      VvF.PostTekRep(Comm)
      VvF.BrDok(BrDokRepFinal)
      ' OznObr is applied after Startuvaj, and only to documents that are not location/status
      ' changes.
      VvF.Startuvaj(Promeni)
      If Promena = DaNe.Ne Then VvF.OznObr(OznObr)
      If EkranPrinter = "E" Or EkranPrinter = "G" Then
         VvF.Show()
      End If


  End Sub
   ''' <summary>
   ''' Builds a movement card for an article or a lot. The command is executed once here to read two
   ''' decimal output totals, and those totals are then handed to the form with the same command.
   ''' </summary>
   Shared Sub KartArtLot(ByVal EkranPrinter As String, ByVal SifArtikal As String, ByVal OrgEd As String, ByVal KoiOE As String, ByVal DatDokOd As String, ByVal DatDokDo As String, _
                         ByVal LotBr As String, ByVal Lok As String, ByVal RokOd As String, ByVal RokDo As String, ByVal Status As String, ByVal Komint As String, Optional ByVal SSCC_Oznaka As String = "")
      Dim Comm As New SqlCommand
      Dim Comm2 As New SqlCommand
      Dim VvF As IzvPreglWHM
      Dim Naslov As String
      Dim VlezKol, IzlezKol As Decimal
      Dim Upat, CrRep, NazivSP, TekstUp As String
      Dim Greska As Greski

      CrRep = "crWHM_KartArt"
      NazivSP = "sp_Kartica_Artikal_SoLotBroj"
      Naslov = "KARTI^KA NA ARTIKAL PO LOTOVI I LOKACII"

      Upat = "" : TekstUp = "" : VlezKol = 0 : IzlezKol = 0


      ' The "MagSerBr" setting decides, near the end, whether Startuvaj receives "ser" or an empty
      ' string.
      Dim PrvPodSer As String = TekParam.ZemiStr("MagSerBr").Trim
      ' At least one of article code or lot number is required, otherwise the report would have no
      ' anchor.
      If SifArtikal = "" AndAlso LotBr = "" Then
         Msg.Por("mora-lot-ili-art")
         Exit Sub
      End If
      ' OrgEd takes precedence over KoiOE in the header. Both are still sent below, each as
      ' DBNull.Value when empty.
      If OrgEd <> "" Then
         Dim SifOE As New BazaOrgEd
         If SifOE.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) Then
            TekstUp = OrgEd & " " & SifOE.ImeOE & vbCrLf
         End If
      ElseIf KoiOE <> "" Then
         Dim SifOEobj As New BazaGrOrg
         If SifOEobj.Podigni(KoiOE, PodigniOpcii.Postoecki, Greska) Then
            TekstUp = KoiOE & " " & SifOEobj.ImeGrOrg & vbCrLf
         End If
      End If

      ' DatDokDo is formatted alongside DatDokOd whenever DatDokOd is given, even if DatDokDo is
      ' empty.
      If DatDokOd <> "" Then
         TekstUp = TekstUp & "dokumenti od " & Konv.DateTimeVoDat(DatDokOd) & " do " & Konv.DateTimeVoDat(DatDokDo)
      End If

      If Lok.Trim <> "" Then
         TekstUp = TekstUp & Lok
      End If
      If RokOd <> "" Then
         TekstUp = TekstUp & vbCrLf & "od " & RokOd
      End If
      If RokDo <> "" Then
         TekstUp = TekstUp & " do " & RokDo
      End If
      ' The article line starts Upat. The partner line is appended on a new line only when its
      ' lookup succeeds.
      If SifArtikal <> "" Then
         Dim SifAr As New BazaArtikl
         If SifAr.Podigni(SifArtikal, PodigniOpcii.Postoecki, Greska) Then
            Upat = SifArtikal & " " & SifAr.ImeArt
         End If
      End If

      If Komint <> "" Then
         Dim SifK As New BazaKomint
         If SifK.Podigni(Komint, PodigniOpcii.Postoecki, Greska) Then
            Upat = Upat & vbCrLf & Komint & " " & SifK.ImeKup
         End If
      End If

      With Comm
         .Connection = cn
         .CommandTimeout = TekOpc.TimeOutStd
         .CommandType = CommandType.StoredProcedure
         .CommandText = NazivSP
         .Parameters.Clear()
         If OrgEd = "" Then
            .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
         Else
            .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
         End If
         If KoiOE = "" Then
            .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
         Else
            .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
         End If
         If SifArtikal = "" Then
            .Parameters.Add(New SqlParameter("@Sifra_Art", DBNull.Value))
         Else
            .Parameters.Add(New SqlParameter("@Sifra_Art", SifArtikal))
         End If
         ' Convert.ToDateTime parses with the current culture and throws FormatException on text
         ' it cannot read.
         If DatDokOd <> "" Then
            .Parameters.Add(New SqlParameter("@Datum_Od", System.Convert.ToDateTime(DatDokOd)))
         Else
            .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
         End If
         If DatDokDo <> "" Then
            .Parameters.Add(New SqlParameter("@Datum_Do", System.Convert.ToDateTime(DatDokDo)))
         Else
            .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
         End If
         If Komint = "" Then
            .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
         Else
            .Parameters.Add(New SqlParameter("@Sifra_Kup", Komint))
         End If

         .Parameters.Add(New SqlParameter("@LotBroj", IIf(LotBr = "", DBNull.Value, LotBr)))
         .Parameters.Add(New SqlParameter("@Lokacija", IIf(Lok = "", DBNull.Value, Lok)))
         .Parameters.Add(New SqlParameter("@RokRed_Od", IIf(RokOd = "", DBNull.Value, RokOd)))
         .Parameters.Add(New SqlParameter("@RokRed_Do", IIf(RokDo = "", DBNull.Value, RokDo)))
         .Parameters.Add(New SqlParameter("@Sifra_KatStatus", IIf(Status = "", DBNull.Value, Konv.ObjVoInt(Status))))
         ' Both output parameters are decimals with scale 4 and start as DBNull.Value. Their
         ' values are readable only after ExecuteNonQuery returns.
         .Parameters.Add(New SqlParameter("@PrethVlez", SqlDbType.Decimal))
         .Parameters("@PrethVlez").Value = DBNull.Value
         .Parameters("@PrethVlez").Scale = 4
         .Parameters("@PrethVlez").Direction = ParameterDirection.Output
         .Parameters.Add(New SqlParameter("@PrethIzlez", SqlDbType.Decimal))
         .Parameters("@PrethIzlez").Value = DBNull.Value
         .Parameters("@PrethIzlez").Scale = 4
         .Parameters("@PrethIzlez").Direction = ParameterDirection.Output
         .Parameters.Add(New SqlParameter("@SSCC_Oznaka", IIf(SSCC_Oznaka = "", DBNull.Value, SSCC_Oznaka)))

         ' This runs the procedure synchronously on cn before any form exists. It needs cn to be
         ' open, and the report later runs the same command again through PostTekRep.
         .ExecuteNonQuery()
         VlezKol = Konv.ObjVoDec(.Parameters("@PrethVlez").Value)
         IzlezKol = Konv.ObjVoDec(.Parameters("@PrethIzlez").Value)

      End With

      ' KarticaArtLot receives the two totals, read through Konv.ObjVoDec, after the command is
      ' posted and before Startuvaj.
      VvF = New IzvPreglWHM(CrRep, NazivSP, Naslov, Upat, TekstUp)
      VvF.Text = Naslov
      VvF.OutPutNa = EkranPrinter
      VvF.PostTekRep(Comm)
      VvF.KarticaArtLot(VlezKol, IzlezKol, "")
      Dim BrParam As String = ""
      ' Startuvaj gets "ser" only when the setting is exactly "D" after trimming.
      If PrvPodSer = "D" Then BrParam = "ser"
      VvF.Startuvaj(BrParam)

      If EkranPrinter = "E" Or EkranPrinter = "G" Then
         VvF.Show()
      End If
   End Sub
   ''' <summary>
   ''' Compares two sets of records for a unit. The procedure and the unit parameter names depend on
   ''' whether the unit uses the old system and on the WHMNov10 setting. PoArt and SamoRazl become
   ''' "D"/"N" flags.
   ''' </summary>
   Shared Sub SporMagMater(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal Art As String, ByVal DatDokOd As String, ByVal DatDokDo As String, _
                           ByVal TipDok As String, ByVal PoArt As DaNe, ByVal BrDok As String, ByVal SamoRazl As DaNe, ByVal OrgEdMat As String)
      Dim Comm As New SqlCommand
      Dim VvF As IzvPreglWHM
      Dim Naslov As String
      Dim Upat, CrRep, NazivSP, TekstUp, PoArtStr, SamoRazliki As String
      Dim Greska As Greski

      CrRep = "crWHM_Sporedba"
      NazivSP = "sp_Sporedba_Magacinsko_Materijalno"
      Naslov = "SPOREDBA NA MAGACIN SO MATERIJALNO KNIGOVODSTVO"
      Upat = "" : TekstUp = ""
      PoArtStr = "N" : SamoRazliki = "N"


      If PoArt = DaNe.Da Then PoArtStr = "D"
      If SamoRazl = DaNe.Da Then SamoRazliki = "D"
      ' The D/N flags are computed before this check, but nothing is built when the unit is
      ' missing.
      If OrgEd = "" Then Msg.Por("VnOrgEd") : Exit Sub

      ' The three cases are: old system gives the base procedure with @Sifra_Oe; new system with
      ' WHMNov10 gives the _WHM procedure with @Sifra_Oe_Whm and @Sifra_Oe_Mat; new system without
      ' WHMNov10 gives the base procedure with @Sifra_Oe.
      Dim StarSistem As Boolean = MaskMagStavr.WHM_Star_Sistem(OrgEd)
      If Not StarSistem AndAlso TekParam.WHMNov10 Then
         NazivSP = "sp_Sporedba_Magacinsko_Materijalno_WHM"
      End If

      Dim SifOE As New BazaOrgEd
      If SifOE.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) Then
         Upat = OrgEd & " " & SifOE.ImeOE
      End If
      If Art <> "" Then
         Dim SifAr As New BazaArtikl
         If SifAr.Podigni(Art, PodigniOpcii.Postoecki, Greska) Then
            Upat = Upat & vbCrLf & Art & " " & SifAr.ImeArt
         End If
      End If
      ' The date-range header is built only from DatDokOd being present. The two date parameters
      ' below are checked separately.
      If DatDokOd <> "" Then
         TekstUp = "dokumenti od " & Konv.DateTimeVoDat(DatDokOd) & " do " & Konv.DateTimeVoDat(DatDokDo)
      End If
      If TipDok <> "" Then
         TekstUp = TekstUp & vbCrLf & "Tipovi na dokumenti: " & TipDok
      End If

      With Comm
         .Connection = cn
         .CommandTimeout = TekOpc.TimeOutOgromen
         .CommandType = CommandType.StoredProcedure
         .CommandText = NazivSP
         .Parameters.Add(New SqlParameter("@PoArt", PoArtStr))
         .Parameters.Add(New SqlParameter("@SamoRazliki", SamoRazliki))
         .Parameters.Add(New SqlParameter("@Sifra_Art", IIf(Art = "", DBNull.Value, Art)))
         ' This branch must mirror the NazivSP choice above, because the _WHM procedure expects
         ' the two unit parameters instead of @Sifra_Oe.
         If StarSistem Then
            .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
         ElseIf TekParam.WHMNov10 Then
            .Parameters.Add(New SqlParameter("@Sifra_Oe_Whm", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@Sifra_Oe_Mat", IIf(OrgEdMat = "", DBNull.Value, Konv.ObjVoInt(OrgEdMat))))
         Else
            .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
         End If
         .Parameters.Add(New SqlParameter("@TipDok", IIf(TipDok = "", DBNull.Value, TipDok)))
         .Parameters.Add(New SqlParameter("@Broj_Dok", IIf(BrDok = "", DBNull.Value, Konv.ObjVoInt(BrDok))))
         If DatDokOd <> "" Then
            .Parameters.Add(New SqlParameter("@Datum_Od", System.Convert.ToDateTime(DatDokOd)))
         Else
            .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
         End If
         If DatDokDo <> "" Then
            .Parameters.Add(New SqlParameter("@Datum_Do", System.Convert.ToDateTime(DatDokDo)))
         Else
            .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
         End If

      End With

      VvF = New IzvPreglWHM(CrRep, NazivSP, Naslov, Upat, TekstUp)
      VvF.Text = Naslov
      VvF.OutPutNa = EkranPrinter
      VvF.PostTekRep(Comm)
      ' Stavki receives the same D/N article flag that was sent as @PoArt, so the form and the
      ' procedure agree on the level of detail.
      VvF.Stavki(PoArtStr)

      VvF.Startuvaj()


      If EkranPrinter = "E" Or EkranPrinter = "G" Then
         VvF.Show()
      End If
   End Sub

   ''' <summary>
   ''' Lists scan lists of one unit by date and number range. The title suffix depends on TipDok,
   ''' which is also sent as an integer list type.
   ''' </summary>
   Shared Sub AnalSkanLista(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal DatDokOd As String, ByVal DatDokDo As String, _
                           ByVal TipDok As String, ByVal RegDatum As String, ByVal BrDokOd As String, ByVal BrDokDo As String)
      Dim Comm As New SqlCommand
      Dim VvF As IzvPreglWHM
      Dim Naslov As String
      Dim Upat, CrRep, NazivSP, TekstUp As String
      Dim Greska As Greski

      CrRep = "crWHM_AnalScanLista"
      NazivSP = "sp_PreglScanListiPoDat"
      Naslov = "ANALITIKA NA SKAN LISTI -"
      Upat = "" : TekstUp = ""
      If OrgEd = "" Then Msg.Por("VnOrgEd") : Exit Sub

      ' Only the exact string "1" selects the IZLEZNI suffix. Any other value, including an empty
      ' one, gives VLEZNI.
      If TipDok = "1" Then
         Naslov = Naslov & " IZLEZNI"
      Else
         Naslov = Naslov & " VLEZNI"
      End If

      Dim SifOE As New BazaOrgEd
      If SifOE.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) Then
         Upat = OrgEd & " " & SifOE.ImeOE
      End If

      ' The header's end date is taken from RegDatum, while the @Datum_Do filter comes from
      ' DatDokDo.
      TekstUp = "listi od " & Konv.DateTimeVoDat(DatDokOd) & " do " & Konv.DateTimeVoDat(RegDatum)
      ' The number header has three shapes. With both bounds, for example "10" and "20", it reads
      ' "listi od 10 do 20". With only the lower bound it reads "listi od 10", and with only the
      ' upper bound "listi do 20".
      If BrDokOd <> "" Then
         TekstUp = TekstUp & vbCrLf & "listi od " & BrDokOd
         If BrDokDo <> "" Then
            TekstUp = TekstUp & " do " & BrDokDo
         End If
      Else
         If BrDokDo <> "" Then
            TekstUp = TekstUp & vbCrLf & "listi do " & BrDokDo
         End If

      End If

      With Comm
         .Connection = cn
         .CommandTimeout = TekOpc.TimeOutOgromen
         .CommandType = CommandType.StoredProcedure
         .CommandText = NazivSP
         .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
         ' TipDok is converted without an empty check, unlike the list-number bounds below.
         .Parameters.Add(New SqlParameter("@Tip_Lista", Konv.ObjVoInt(TipDok)))
         If DatDokOd <> "" Then
            .Parameters.Add(New SqlParameter("@Datum_Od", System.Convert.ToDateTime(DatDokOd)))
         Else
            .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
         End If
         If DatDokDo <> "" Then
            .Parameters.Add(New SqlParameter("@Datum_Do", System.Convert.ToDateTime(DatDokDo)))
         Else
            .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
         End If
         .Parameters.Add(New SqlParameter("@Broj_Lista_Od", IIf(BrDokOd = "", DBNull.Value, Konv.ObjVoInt(BrDokOd))))
         .Parameters.Add(New SqlParameter("@Broj_Lista_Do", IIf(BrDokDo = "", DBNull.Value, Konv.ObjVoInt(BrDokDo))))
      End With
      VvF = New IzvPreglWHM(CrRep, NazivSP, Naslov, Upat, TekstUp)
      VvF.Text = Naslov
      VvF.OutPutNa = EkranPrinter
      VvF.PostTekRep(Comm)
      VvF.Startuvaj()
      If EkranPrinter = "E" Or EkranPrinter = "G" Then
         VvF.Show()
      End If
   End Sub

   ''' <summary>
   ''' Reports negative article cards for a unit over a DateTime range. The optional article bounds
   ''' are trimmed before use.
   ''' </summary>
   Shared Sub MinusKartLista(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal DatDokOd As DateTime, ByVal DatDokDo As DateTime, _
                             ByVal wPocArt As String, ByVal wKrArt As String)
      Dim Comm As New SqlCommand
      Dim VvF As IzvPreglWHM
      Dim Naslov As String
      Dim Upat, CrRep, NazivSP, TekstUp As String
      Dim Greska As Greski

      CrRep = "cr_NemaTakov"
      NazivSP = "sp_zal_nekoj_minus_na_kart_imali"
      Naslov = "PREGLED NA NEGATIVNI KARTICI NA ARTIKLI"

      Upat = "" : TekstUp = ""

      Dim SifOE As New BazaOrgEd
      If SifOE.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) Then
         Upat = OrgEd & " " & SifOE.ImeOE
      End If
      ' Trimming happens before both the header and the parameters, so a bound of only spaces
      ' counts as absent.
      wPocArt = wPocArt.Trim
      wKrArt = wKrArt.Trim
      If wPocArt <> "" OrElse wKrArt <> "" Then
         ' With only one bound, the other side of the dash is empty. For example, wPocArt "100"
         ' with no wKrArt shows "Artikli:100-".
         Upat = Upat & vbCrLf & "Artikli:" & wPocArt & "-" & wKrArt
      End If


      ' ToShortDateString follows the current culture's short date pattern.
      TekstUp = DatDokOd.ToShortDateString & " - " & DatDokDo.ToShortDateString

      With Comm
         .Connection = cn
         .CommandTimeout = TekOpc.TimeOutOgromen
         .CommandType = CommandType.StoredProcedure
         .CommandText = NazivSP
         .Parameters.Add(New SqlParameter("@Sifra_Oe", Konv.ObjVoInt(OrgEd)))
         .Parameters.Add(New SqlParameter("@Datum_Od", DatDokOd))
         .Parameters.Add(New SqlParameter("@Datum_Do", DatDokDo))
         ' Absent bounds are left out of the parameter list rather than sent as DBNull.Value.
         If wPocArt <> "" Then
            .Parameters.Add(New SqlParameter("@Sifra_Art_Od", wPocArt))
         End If
         If wKrArt <> "" Then
            .Parameters.Add(New SqlParameter("@Sifra_Art_Do", wKrArt))
         End If
      End With

      VvF = New IzvPreglWHM(CrRep, NazivSP, Naslov, Upat, TekstUp)
      VvF.gSifraOe = OrgEd
      VvF.Text = Naslov
      VvF.OutPutNa = EkranPrinter
      VvF.PostTekRep(Comm)
      VvF.Startuvaj()

      If EkranPrinter = "E" Or EkranPrinter = "G" Then
         VvF.Show()
      End If
   End Sub

   ''' <summary>
   ''' Compares stock up to one date for a unit, optionally limited to articles with records in the
   ''' first set. The date is required in practice, because it is converted without a check.
   ''' </summary>
   Shared Sub SporZalMagMater(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal Art As String, ByVal DatDokDo As String, ByVal SamoArtSoMag As DaNe)
      Dim Comm As New SqlCommand
      Dim VvF As IzvPreglWHM
      Dim Naslov As String
      Dim Upat, CrRep, NazivSP, TekstUp As String
      Dim Greska As Greski

      CrRep = "crWHM_Sporedba"
      NazivSP = "sp_Sporedba_Magacinsko_Materijalno_Zaliha"
      Naslov = "SPOREDBA NA ZALIHA PO MAGACINSKO I MATERIJALNO RABOTEWE"
      Upat = "" : TekstUp = ""
      Dim SamoArtSoMagStr As String = "N"
      If OrgEd = "" Then Msg.Por("VnOrgEd") : Exit Sub

      ' Both statements run only when the flag is Da, because a single-line If covers every
      ' statement after Then.
      If SamoArtSoMag = DaNe.Da Then SamoArtSoMagStr = "D" : Upat = "Samo artikli so magacinska evidencija"
      Dim SifOE As New BazaOrgEd
      If SifOE.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) Then
         ' When the flag is Ne, Upat starts with a line break here. The Trim at form creation
         ' removes it.
         Upat = Upat & vbCrLf & OrgEd & " " & SifOE.ImeOE
      End If

      If Art <> "" Then
         Dim SifArt As New BazaArtikl
         If SifArt.Podigni(Art, PodigniOpcii.Postoecki, Greska) Then
            TekstUp = Art & " " & SifArt.ImeArt
         End If
      End If

      ' Konv.DateTimeVoDat and Convert.ToDateTime below both receive DatDokDo. An empty or
      ' unparseable value makes Convert.ToDateTime throw.
      TekstUp = TekstUp & vbCrLf & "do " & Konv.DateTimeVoDat(DatDokDo)

      With Comm
         .Connection = cn
         .CommandTimeout = TekOpc.TimeOutOgromen
         .CommandType = CommandType.StoredProcedure
         .CommandText = NazivSP
         .Parameters.Add(New SqlParameter("@SamoArtSoMag", SamoArtSoMagStr))
         .Parameters.Add(New SqlParameter("@Sifra_Art", IIf(Art = "", DBNull.Value, Art)))
         .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
         .Parameters.Add(New SqlParameter("@Datum_Do", System.Convert.ToDateTime(DatDokDo)))
      End With

      ' String.Trim removes leading and trailing CR and LF, so neither header starts or ends with
      ' a blank line.
      VvF = New IzvPreglWHM(CrRep, NazivSP, Naslov, Upat.Trim, TekstUp.Trim)
      VvF.Text = Naslov
      VvF.OutPutNa = EkranPrinter
      VvF.PostTekRep(Comm)
      VvF.Startuvaj()

      If EkranPrinter = "E" Or EkranPrinter = "G" Then
         VvF.Show()
      End If
   End Sub
   ''' <summary>
   ''' Compares two sets of stock for a required unit, with optional filters for unit or unit group,
   ''' article, classification codes and seven Drugo codes. It can add a per-location subreport when
   ''' PoLokacii is "D".
   ''' </summary>
   Shared Sub SporLanvenexMagStavr(ByVal EkranPrinter As String, ByVal Sifra_Oe_WHM As String, ByVal Sifra_Oe As String, ByVal KoiOE As String, _
                                ByVal Sifra_Art As String, ByVal Sifra_Grp As String, ByVal Sifra_Podg As String, _
                              ByVal Kto As String, ByVal Sifra_Div As String, ByVal Sifra_Drg As String, _
                     ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, _
                    ByVal Drugo5 As String, ByVal Drugo6 As String, ByVal Drugo7 As String, _
                    ByVal GrpBy As String, ByVal KoiArtikli As String, ByVal PoLokacii As String)
      Dim Comm As New SqlCommand
      Dim VvF As IzvPreglWHM
      Dim Naslov As String
      Dim Upat, TekstUp, CrRep, NazivSP As String
      Dim Greska As Greski


      CrRep = "crWHM_Sporedba_MagStavr_Stavr"
      NazivSP = "sp_Sporedba_MagStavr_Stavr"
      Naslov = "SPOREDBA NA MGACINSKA I MATERIJALNA ZALIHA"
      Upat = "" : TekstUp = ""
      If Sifra_Oe_WHM = "" Then Msg.Por("VnOrgEd") : Exit Sub

      ' KoiArtikli is normalised to "E", "R" or "S". Any other input, including empty, becomes
      ' "S".
      If KoiArtikli = "E" Then
         Upat = "Samo artikli so EDNAKVA sotojba"
      ElseIf KoiArtikli = "R" Then
         Upat = "Samo artikli so RAZLI^NA sotojba"
      Else
         Upat = "SITE SOSTOJBI"
         KoiArtikli = "S"
      End If

      ' One BazaOrgEd instance serves both unit lookups, so ImeOE is read right after each
      ' Podigni, before the next lookup overwrites it.
      Dim SifOE As New BazaOrgEd
      If SifOE.Podigni(Sifra_Oe_WHM, PodigniOpcii.Postoecki, Greska) Then
         Upat = Upat & vbCrLf & "OE MAGAC.:" & Sifra_Oe_WHM & " " & SifOE.ImeOE
      End If
      ' A specific unit takes precedence over the unit group KoiOE in the header. Both are still
      ' sent as parameters.
      If Sifra_Oe <> "" Then
         If SifOE.Podigni(Sifra_Oe, PodigniOpcii.Postoecki, Greska) Then
            Upat = Upat & vbCrLf & "OE MATERIJALNO:" & Sifra_Oe & " " & SifOE.ImeOE
         End If
      ElseIf KoiOE <> "" Then
         Dim SifGroOrg As New BazaGrOrg
         If SifGroOrg.Podigni(KoiOE, PodigniOpcii.Postoecki, Greska) Then
            Upat = Upat & vbCrLf & "OE MATERIJALNO:(" & SifGroOrg.ImeGrOrg & ")"
         End If
      End If

      ' Each filter name is added only after a successful lookup. The codes themselves are sent
      ' below regardless.
      If Sifra_Art <> "" Then
         Dim SifArt As New BazaArtikl
         If SifArt.Podigni(Sifra_Art, PodigniOpcii.Postoecki, Greska) Then
            TekstUp = Sifra_Art & " " & SifArt.ImeArt & vbCrLf
         End If
      End If
      If Sifra_Podg <> "" Then
         Dim SifPodG As New BazaPodgrupi
         If SifPodG.Podigni(Sifra_Podg, PodigniOpcii.Postoecki, Greska) Then
            TekstUp = TekstUp & " " & Sifra_Podg & " " & SifPodG.ImePodGr
         End If
      End If

      If Sifra_Grp <> "" Then
         Dim SifGr As New BazaGrupi
         If SifGr.Podigni(Sifra_Grp, PodigniOpcii.Postoecki, Greska) Then
            TekstUp = TekstUp & " " & Sifra_Grp & " " & SifGr.ImeGrupa
         End If
      End If


      If Kto <> "" Then
         Dim SifKom As New BazaKomint
         If SifKom.Podigni(Kto, PodigniOpcii.Postoecki, Greska) Then
            TekstUp = TekstUp & " " & Kto & " " & SifKom.ImeKup
         End If
      End If

      If Sifra_Div <> "" Then
         Dim SifDiv As New BazaDivizii
         If SifDiv.Podigni(Sifra_Div, PodigniOpcii.Postoecki, Greska) Then
            TekstUp = TekstUp & " " & Sifra_Div & " " & SifDiv.Ime
         End If
      End If

      If Sifra_Drg <> "" Then
         Dim SifBrend As New BazaBrand
         If SifBrend.Podigni(Sifra_Drg, PodigniOpcii.Postoecki, Greska) Then
            TekstUp = TekstUp & " " & Sifra_Drg & " " & SifBrend.ImeBrend
         End If
      End If
      ' One BazaDrugoX instance is reused. KoeDrugo must be set before each Podigni so that the
      ' lookup targets the matching Drugo list.
      Dim SifDrugo As New BazaDrugoX

      If Drugo1 <> "" Then
         SifDrugo.KoeDrugo = "1"
         If SifDrugo.Podigni(Drugo1, PodigniOpcii.Postoecki, Greska) Then
            TekstUp = TekstUp & " " & Drugo1 & " " & SifDrugo.Ime
         End If
      End If
      If Drugo2 <> "" Then
         SifDrugo.KoeDrugo = "2"
         If SifDrugo.Podigni(Drugo2, PodigniOpcii.Postoecki, Greska) Then
            TekstUp = TekstUp & " " & Drugo2 & " " & SifDrugo.Ime
         End If
      End If
      If Drugo3 <> "" Then
         SifDrugo.KoeDrugo = "3"
         If SifDrugo.Podigni(Drugo3, PodigniOpcii.Postoecki, Greska) Then
            TekstUp = TekstUp & " " & Drugo3 & " " & SifDrugo.Ime
         End If
      End If
      If Drugo4 <> "" Then
         SifDrugo.KoeDrugo = "4"
         If SifDrugo.Podigni(Drugo4, PodigniOpcii.Postoecki, Greska) Then
            TekstUp = TekstUp & " " & Drugo4 & " " & SifDrugo.Ime
         End If
      End If
      If Drugo5 <> "" Then
         SifDrugo.KoeDrugo = "5"
         If SifDrugo.Podigni(Drugo5, PodigniOpcii.Postoecki, Greska) Then
            TekstUp = TekstUp & " " & Drugo5 & " " & SifDrugo.Ime
         End If
      End If

      If Drugo6 <> "" Then
         SifDrugo.KoeDrugo = "6"
         If SifDrugo.Podigni(Drugo6, PodigniOpcii.Postoecki, Greska) Then
            TekstUp = TekstUp & " " & Drugo6 & " " & SifDrugo.Ime
         End If
      End If

      If Drugo7 <> "" Then
         SifDrugo.KoeDrugo = "7"
         If SifDrugo.Podigni(Drugo7, PodigniOpcii.Postoecki, Greska) Then
            TekstUp = TekstUp & " " & Drugo7 & " " & SifDrugo.Ime
         End If
      End If


      ' The test compares against a single space. An empty GrpBy therefore still adds the
      ' "GRUPIRANO PO :" heading, but with no label, while the parameter below sends "A".
      If GrpBy <> " " Then
         TekstUp = TekstUp & vbCrLf & " GRUPIRANO PO : "
         If GrpBy = "KTO" Then
            TekstUp = TekstUp & " DOBAVUVAC"
         ElseIf GrpBy = "B" Then
            TekstUp = TekstUp & " BREND"
         ElseIf GrpBy = "DIV" Then
            TekstUp = TekstUp & " DIVIZII"
         ElseIf GrpBy = "GRP" Then
            TekstUp = TekstUp & " GRUPI"
         ElseIf GrpBy = "POD" Then
            TekstUp = TekstUp & " PODGRUPI"
         ElseIf GrpBy = "D1" Then
            TekstUp = TekstUp & " PODELBA1"
         ElseIf GrpBy = "D2" Then
            TekstUp = TekstUp & " PODELBA2"
         ElseIf GrpBy = "D3" Then
            TekstUp = TekstUp & " PODELBA3"
         ElseIf GrpBy = "D4" Then
            TekstUp = TekstUp & " PODELBA4"
         ElseIf GrpBy = "D5" Then
            TekstUp = TekstUp & " PODELBA5"
         ElseIf GrpBy = "D6" Then
            TekstUp = TekstUp & " PODELBA6"
         ElseIf GrpBy = "D7" Then
            TekstUp = TekstUp & " PODELBA7"
         End If
      End If
      With Comm
         .Connection = cn
         .CommandTimeout = TekOpc.TimeOutOgromen
         .CommandType = CommandType.StoredProcedure
         .CommandText = NazivSP
         .Parameters.Add(New SqlParameter("@Sifra_Oe_WHM", Konv.ObjVoInt(Sifra_Oe_WHM)))
         .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(Sifra_Oe.Trim = "", DBNull.Value, Konv.ObjVoInt(Sifra_Oe))))
         .Parameters.Add(New SqlParameter("@KoiOE", IIf(KoiOE.Trim = "", DBNull.Value, KoiOE)))
         ' After the normalisation above, KoiArtikli is always "E", "R" or "S", so @Razlicni is
         ' always sent.
         If KoiArtikli.Trim <> "" Then
            .Parameters.Add(New SqlParameter("@Razlicni", KoiArtikli))
         End If
         .Parameters.Add(New SqlParameter("@Sifra_Art", IIf(Sifra_Art = "", DBNull.Value, Sifra_Art)))
         .Parameters.Add(New SqlParameter("@Kto", IIf(Kto = "", DBNull.Value, Kto)))
         ' IIf evaluates both arms, so Konv.ObjVoInt also runs for empty division, brand and Drugo
         ' codes. DBNull.Value is what gets sent in that case.
         .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(Sifra_Div = "", DBNull.Value, Konv.ObjVoInt(Sifra_Div))))
         .Parameters.Add(New SqlParameter("@Sifra_Drg", IIf(Sifra_Drg = "", DBNull.Value, Konv.ObjVoInt(Sifra_Drg))))
         .Parameters.Add(New SqlParameter("@Sifra_Gr", IIf(Sifra_Grp = "", DBNull.Value, Sifra_Grp)))
         .Parameters.Add(New SqlParameter("@Sifra_Podg", IIf(Sifra_Podg = "", DBNull.Value, Sifra_Podg)))
         .Parameters.Add(New SqlParameter("@Drugo1", IIf(Drugo1 = "", DBNull.Value, Konv.ObjVoInt(Drugo1))))
         .Parameters.Add(New SqlParameter("@Drugo2", IIf(Drugo2 = "", DBNull.Value, Konv.ObjVoInt(Drugo2))))
         .Parameters.Add(New SqlParameter("@Drugo3", IIf(Drugo3 = "", DBNull.Value, Konv.ObjVoInt(Drugo3))))
         .Parameters.Add(New SqlParameter("@Drugo4", IIf(Drugo4 = "", DBNull.Value, Konv.ObjVoInt(Drugo4))))
         .Parameters.Add(New SqlParameter("@Drugo5", IIf(Drugo5 = "", DBNull.Value, Konv.ObjVoInt(Drugo5))))
         .Parameters.Add(New SqlParameter("@Drugo6", IIf(Drugo6 = "", DBNull.Value, Konv.ObjVoInt(Drugo6))))
         .Parameters.Add(New SqlParameter("@Drugo7", IIf(Drugo7 = "", DBNull.Value, Konv.ObjVoInt(Drugo7))))
         ' An empty GrpBy is sent as "A". Any other value, including a single space, is passed
         ' through unchanged.
         If GrpBy = "" Then
            .Parameters.Add(New SqlParameter("@Grupiraj", "A"))
         Else
            .Parameters.Add(New SqlParameter("@Grupiraj", GrpBy))
         End If
      End With

      VvF = New IzvPreglWHM(CrRep, NazivSP, Naslov, Upat.Trim, TekstUp.Trim)
      VvF.gSifraOe = Sifra_Oe_WHM
      VvF.Text = Naslov
      VvF.OutPutNa = EkranPrinter
      VvF.PostTekRep(Comm)

      ' The subreport command uses the "10" procedure with only four parameters: the unit code and
      ' the fixed article, stock and sales values. It is posted under the procedure's name.
      If PoLokacii = "D" Then
         Dim Comm1 As New SqlCommand
         With Comm1
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = "sp_SostojbaMag_po_Lotovi_Lokacii10"
            .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(Sifra_Oe_WHM = "", DBNull.Value, Konv.ObjVoInt(Sifra_Oe_WHM))))
            .Parameters.Add(New SqlParameter("@Sifra_Art", DBNull.Value))
            .Parameters.Add(New SqlParameter("@KoiArt", "P"))
            .Parameters.Add(New SqlParameter("@SoProsProd", "D"))
         End With
         VvF.PostSubReport(Comm1, "sp_SostojbaMag_po_Lotovi_Lokacii10")
      End If

      ' Lokacija receives the flag whether or not a subreport was posted.
      VvF.Lokacija(PoLokacii)
      VvF.Startuvaj()

      If EkranPrinter = "E" Or EkranPrinter = "G" Then
         VvF.Show()
      End If
   End Sub
   ''' <summary>
   ''' Locations, optionally limited to one section. OrgEd and Solsalix are passed as text, not
   ''' converted. Landscape orientation is set before the command is posted.
   ''' </summary>
   Shared Sub LokaciiVoMagacin(ByVal EkranPrinter As String, OrgEd As String, ByVal Solsalix As String)
      ' Follows the same form sequence as the other Subs, setting the orientation before
      ' PostTekRep.
      Dim Comm As New SqlCommand
      Dim VvF As IzvPreglWHM
      Dim Naslov As String
      Dim Upat, CrRep, NazivSP, TekstUp As String

      CrRep = "crWHMLokaciiMag"
      NazivSP = "sp_Pregl_WhmLokacii"
      Naslov = "PREGLED NA LOKACII VO MAGACIN"

      Upat = "" : TekstUp = ""

      ' BazaOrgEd.ImeDaj is called even for an empty OrgEd, in which case Upat is just " " and
      ' trims to an empty header.
      Upat = OrgEd & " " & BazaOrgEd.ImeDaj(OrgEd)


      With Comm
         .Connection = cn
         .CommandTimeout = TekOpc.TimeOutOgromen
         .CommandType = CommandType.StoredProcedure
         .CommandText = NazivSP
         .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(OrgEd = "", DBNull.Value, OrgEd)))
         .Parameters.Add(New SqlParameter("@Solsalix_ID", IIf(Solsalix = "", DBNull.Value, Solsalix)))
      End With
      VvF = New IzvPreglWHM(CrRep, NazivSP, Naslov, Upat.Trim, TekstUp.Trim)
      VvF.Text = Naslov
      VvF.OutPutNa = EkranPrinter
      VvF.Orientacija = "L"
      VvF.PostTekRep(Comm)
      VvF.Startuvaj()

      If EkranPrinter = "E" Or EkranPrinter = "G" Then
         VvF.Show()
      End If
   End Sub

   ''' <summary>
   ''' Lists sections for one unit in landscape layout, using the same empty-to-DBNull rule for the
   ''' unit code.
   ''' </summary>
   Shared Sub SekciiVoMagacin(ByVal EkranPrinter As String, ByVal OrgEd As String)
      Dim Comm As New SqlCommand
      Dim VvF As IzvPreglWHM
      Dim Naslov As String
      Dim Upat, CrRep, NazivSP, TekstUp As String

      CrRep = "crNemaTekov"
      NazivSP = "sp_Pregl_WhmSekcii"
      Naslov = "PREGLED NA SEKCII VO MAGACIN"

      Upat = "" : TekstUp = ""

      ' As in the location list, an empty OrgEd still calls ImeDaj and leaves a header that trims
      ' to empty.
      Upat = OrgEd & " " & BazaOrgEd.ImeDaj(OrgEd)

      With Comm
         .Connection = cn
         .CommandTimeout = TekOpc.TimeOutOgromen
         .CommandType = CommandType.StoredProcedure
         .CommandText = NazivSP
         .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(OrgEd = "", DBNull.Value, OrgEd)))
      End With

      VvF = New IzvPreglWHM(CrRep, NazivSP, Naslov, Upat.Trim, TekstUp.Trim)
      VvF.Text = Naslov
      VvF.OutPutNa = EkranPrinter
      VvF.Orientacija = "L"
      VvF.PostTekRep(Comm)
      VvF.Startuvaj()

      If EkranPrinter = "E" Or EkranPrinter = "G" Then
         VvF.Show()
      End If
   End Sub
    ''' <summary>
    ''' Builds the analysis report for documents, or the specification report when Specifikacija is
    ''' Da. It uses filters for the main unit, a unit or unit group, an article range, dates, lot,
    ''' location, shelf life, status, partner, document type, operator and SSCC.
    ''' </summary>
    Shared Sub AnalWMSDok(ByVal EkranPrinter As String, ByVal SifArtikal As String, ByVal SifArtikalDo As String, ByVal OrgEd As String, ByVal KoiOE As String, _
                            ByVal OrgEdWHM As String, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal LotBr As String, _
                          ByVal Lok As String, ByVal RokOd As String, ByVal RokDo As String, ByVal Status As String, ByVal Komint As String, _
                          ByVal TipDok As String, ByVal Oper As String, ByVal Specifikacija As DaNe, Optional ByVal SSCC_Oznaka As String = "")
        Dim TessKol As Boolean = True
        Dim Comm As New SqlCommand
        Dim Comm2 As New SqlCommand
        Dim VvF As IzvPreglWHM
        Dim Naslov As String
        Dim Upat, CrRep, NazivSP, TekstUp As String
        Dim Greska As Greski

        CrRep = "crNemaTakov"
        NazivSP = "sp_Anal_WMS_Dok"

        Naslov = "ANALITIKA NA WMS DOKUMENTI"
        Upat = "" : TekstUp = ""

        ' Specifikacija swaps both the procedure and the title. The parameter list stays the same
        ' for both procedures.
        If Specifikacija = DaNe.Da Then
            NazivSP = "sp_Specif_WMS_Dok"
            Naslov = "SPECIFIKACIJA NA WMS DOKUMENTI"
        End If

        ' TessKol is fixed at True, so the main unit is required only when TekParam.WHMNov10 is
        ' True.
        If OrgEdWHM = "" AndAlso TekParam.WHMNov10 = TessKol Then Msg.Por("VnOrgEd") : Exit Sub

        Dim SifOE As New BazaOrgEd
        If SifOE.Podigni(OrgEdWHM, PodigniOpcii.Postoecki, Greska) Then
            Upat = OrgEdWHM & " " & SifOE.ImeOE & vbCrLf
        End If

        ' The header shows one article when only one bound is set, or "A do B" when both are set.
        ' SifAr is reused, so the second Podigni replaces the name read by the first.
        If SifArtikal <> "" OrElse SifArtikalDo <> "" Then
            Dim SifAr As New BazaArtikl
            If SifArtikal <> "" AndAlso SifArtikalDo = "" Then
                If SifAr.Podigni(SifArtikal, PodigniOpcii.Postoecki, Greska) Then
                    Upat = Upat & vbCrLf & SifArtikal & " " & SifAr.ImeArt
                End If
            ElseIf SifArtikal = "" AndAlso SifArtikalDo <> "" Then
                If SifAr.Podigni(SifArtikalDo, PodigniOpcii.Postoecki, Greska) Then
                    Upat = Upat & vbCrLf & SifArtikalDo & " " & SifAr.ImeArt
                End If
            ElseIf SifArtikal <> "" AndAlso SifArtikalDo <> "" Then
                If SifAr.Podigni(SifArtikal, PodigniOpcii.Postoecki, Greska) Then
                    Upat = Upat & vbCrLf & SifArtikal & " " & SifAr.ImeArt
                End If
                If SifAr.Podigni(SifArtikalDo, PodigniOpcii.Postoecki, Greska) Then
                    Upat = Upat & " do " & SifArtikalDo & " " & SifAr.ImeArt
                End If
            End If
        End If
        If Komint <> "" Then
            Dim SifKom As New BazaKomint
            If SifKom.Podigni(Komint, PodigniOpcii.Postoecki, Greska) Then
                Upat = Upat & vbCrLf & Komint & " " & SifKom.ImeKup
            End If
        End If
        If TipDok <> "" Then
            Upat = Upat & vbCrLf & "Tip dok.: " & TipDok
        End If
        If Oper <> "" Then
            Upat = Upat & vbCrLf & "Operator: " & Oper
        End If

        ' OrgEd takes precedence over KoiOE in TekstUp, and both start the header on their own
        ' line.
        If OrgEd <> "" Then
            Dim SifOE1 As New BazaOrgEd
            If SifOE1.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) Then
                TekstUp = OrgEd & " " & SifOE1.ImeOE & vbCrLf
            End If

        ElseIf KoiOE <> "" Then
            Dim SifGOE1 As New BazaGrOrg
            If SifGOE1.Podigni(KoiOE, PodigniOpcii.Postoecki, Greska) Then
                TekstUp = KoiOE & " " & SifGOE1.ImeGrOrg & vbCrLf
            End If
        End If

        If DatDokOd <> "" Then
            TekstUp = TekstUp & "dokumenti od " & Konv.DateTimeVoDat(DatDokOd) & " do " & Konv.DateTimeVoDat(DatDokDo)
        End If

        If Lok.Trim <> "" Then
            TekstUp = TekstUp & Lok
        End If
        If RokOd <> "" Then
            TekstUp = TekstUp & vbCrLf & "od " & RokOd
        End If
        If RokDo <> "" Then
            TekstUp = TekstUp & " do " & RokDo
        End If

        With Comm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = NazivSP
            .Parameters.Clear()
            ' @Sifra_OE_WHM is always sent through Konv.ObjVoInt, even when the earlier check
            ' allowed an empty OrgEdWHM.
            .Parameters.Add(New SqlParameter("@Sifra_OE_WHM", Konv.ObjVoInt(OrgEdWHM)))
            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            End If
            If KoiOE = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOE))
            End If
            If SifArtikal = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", SifArtikal))
            End If
            If SifArtikalDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", SifArtikalDo))
            End If
            If DatDokOd <> "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", System.Convert.ToDateTime(DatDokOd)))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            End If
            If DatDokDo <> "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", System.Convert.ToDateTime(DatDokDo)))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            End If
            If Komint = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Komint))
            End If
            .Parameters.Add(New SqlParameter("@LotBroj", IIf(LotBr = "", DBNull.Value, LotBr)))
            .Parameters.Add(New SqlParameter("@Lokacija", IIf(Lok = "", DBNull.Value, Lok)))
            ' Shelf-life bounds are sent as the raw strings, not converted to dates.
            .Parameters.Add(New SqlParameter("@RokRed_Od", IIf(RokOd = "", DBNull.Value, RokOd)))
            .Parameters.Add(New SqlParameter("@RokRed_Do", IIf(RokDo = "", DBNull.Value, RokDo)))
            .Parameters.Add(New SqlParameter("@Sifra_KatStatus", IIf(Status = "", DBNull.Value, Konv.ObjVoInt(Status))))
            .Parameters.Add(New SqlParameter("@Sifra_oper", IIf(Oper = "", DBNull.Value, Oper)))
            .Parameters.Add(New SqlParameter("@TipDok", IIf(TipDok = "", DBNull.Value, TipDok)))
            .Parameters.Add(New SqlParameter("@SSCC_Oznaka", IIf(SSCC_Oznaka = "", DBNull.Value, SSCC_Oznaka)))

        End With
        VvF = New IzvPreglWHM(CrRep, NazivSP, Naslov, Upat, TekstUp)
        VvF.Text = Naslov
        VvF.OutPutNa = EkranPrinter
        VvF.PostTekRep(Comm)
        VvF.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            VvF.Show()
        End If
    End Sub
    ''' <summary>
    ''' Prints labels for one article. A logo image is read from a configured file path into a
    ''' one-row DataTable. That table is attached to the form, which also receives the copy count
    ''' and the DaliMK flag that inverts AltIme.
    ''' </summary>
    Shared Sub CREtikWHM(ByVal EkranPrinter As String, ByVal SifArt As String, ByVal SifKatPak As String, _
                         ByVal Rok As String, ByVal LotBr As String, ByVal AltIme As DaNe, ByVal BrKopii As Integer, ByVal Kolic As Integer)
        Dim Comm As New SqlCommand
        Dim VvF As IzvPreglWHM
        Dim Naslov, GoLogoPat, DaliMK As String
        Dim Upat, CrRep, NazivSP, TekstUp As String
        Dim Sprogot As DataTable
        Dim RedSpro As DataRow
        Dim fs As System.IO.FileStream
        Dim br As System.IO.BinaryReader
        Dim GoLogo() As Byte

        CrRep = "crEtikWHM"
        NazivSP = "sp_DajPodatArtZaWHMEtik"
        Naslov = ""
        Upat = "" : TekstUp = ""
        ' DaliMK is the inverse of AltIme: Da gives "N" and any other value gives "D". The same
        ' flag goes to the procedure and to VvF.Prikazi.
        DaliMK = Konv.ObjVoStr(IIf(AltIme = DaNe.Da, "N", "D"))


        ' The logo path comes from the "LogoEtikWHM" setting. It is read before the article check,
        ' but the file is only opened after that check passes.
        GoLogoPat = TekParam.ZemiStr("LogoEtikWHM").Trim
        If SifArt = "" Then Msg.Por("VnArtikl") : Exit Sub

        Sprogot = New System.Data.DataTable("Logo")
        Sprogot.Columns.Add("Logo", System.Type.GetType("System.Byte[]"))
        RedSpro = Sprogot.NewRow()
        ' The file is opened only if File.Exists reports it at this moment. Otherwise fs stays
        ' Nothing and no file is read.
        If System.IO.File.Exists(GoLogoPat) Then
            fs = New System.IO.FileStream(GoLogoPat, System.IO.FileMode.Open)
        Else
            fs = Nothing
        End If
        ' Without a file, GoLogo is the short zero-filled array created by ReDim. The ReadBytes
        ' call in the other branch replaces the ReDim array with the file's bytes.
        If fs Is Nothing Then
            ReDim GoLogo(Konv.ObjVoByte(1))
        Else
            br = New System.IO.BinaryReader(fs)
            ReDim GoLogo(Konv.ObjVoByte(fs.Length))
            GoLogo = br.ReadBytes(System.Convert.ToInt32(fs.Length))
            br.Close()
            fs.Close()

        End If
        ' The row always receives a byte array, so the "Logo" column, typed System.Byte[], never
        ' holds DBNull.
        RedSpro(0) = GoLogo
        Sprogot.Rows.Add(RedSpro)


        With Comm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = NazivSP
            .Parameters.Add(New SqlParameter("@Sifra_Art", IIf(SifArt = "", DBNull.Value, SifArt)))
            .Parameters.Add(New SqlParameter("@Sifra_KatPak", IIf(SifKatPak = "", DBNull.Value, SifKatPak)))
            ' Unlike the article and package codes, Rok and LotBr are sent as given, so an empty
            ' string reaches the procedure as an empty string rather than NULL.
            .Parameters.Add(New SqlParameter("@Rok", Rok))
            .Parameters.Add(New SqlParameter("@LotBr", LotBr))
            .Parameters.Add(New SqlParameter("@DaliMK", DaliMK))
            .Parameters.Add(New SqlParameter("@Kolic", Kolic))
        End With

        VvF = New IzvPreglWHM(CrRep, NazivSP, Naslov, Upat, TekstUp)
        VvF.Text = Naslov
        VvF.OutPutNa = EkranPrinter
        VvF.PostTekRep(Comm)
        ' The logo table, copy count and DaliMK display flag are all set on the form before
        ' Startuvaj runs.
        VvF.DodajTabela(Sprogot)
        VvF.KolkuKopii = BrKopii
        VvF.Prikazi(DaliMK)
        VvF.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            VvF.Show()
        End If
    End Sub
End Class
