' Builds and launches reports through IzvPreglMater, each from one stored-procedure command on the
' shared connection cn. Each routine trims or checks its inputs and turns blank filters into
' DBNull or leaves the parameter out. It builds the title and description text and creates the
' report with its file and procedure names. It then sets the output target and orientation and
' hands over the command with PostTekRep before any further setup and the final Startuvaj. The
' form is shown only when EkranPrinter is "E" or "G". The identification-card routine also loads
' document-type settings and, for invoice and delivery-note forms, attaches a Logo subreport with
' layout data.
Imports System.Data.SqlClient

Partial Public Class IzvMater

    ''' <summary>
    ''' All the work sits in the Else branch of the key check. If any of the organisational unit,
    ''' document type or number is blank and PoOpseg is True, the sub ends without a message and
    ''' without a report. A failed document-type load or one of the two refused form/ImaDodatna
    ''' combinations also ends it early.
    ''' </summary>
    Public Shared Sub PecIdentifKart(ByVal EkranPrinter As String, _
              ByVal SifOrgEd As String, ByVal SifTipDok As String, ByVal BrDok As String, ByVal KojObrazec As TipObrazec, ByVal PoOpseg As Boolean, ByVal BrKopii As Integer, _
              ByVal ImaDodatnaOdDok As String)

        ' A zero copy count returns before any configuration or database access. Negative counts
        ' are not stopped here.
        If BrKopii = 0 Then
            Exit Sub
        End If
        Dim CmdDokrKom As New SqlClient.SqlCommand
        Dim CmdZanemUtvrd As New SqlClient.SqlCommand
        Dim CmdLogo As New SqlClient.SqlCommand

        Dim Takva As IzvPreglMater
        Dim rDokr As Greski
        Dim FormStap As String
        Dim PodDokr As String
        Dim TekstFis As String
        Dim SufixFri As String
        Dim ImaDodatna As String
        Dim LogesVist As String

        Dim BrojNaDDV As String
        Dim Fiskalen As String
        Dim Elektronski As String
        Dim GenBrDDV As String
        Dim TipPartner As String
        Dim KomitentSoDDV As String
        Dim RedoslPartnera As String
        Dim SifVlez As String
        Dim SifIzlez As String
        Dim NazivOE As String
        Dim MestoIsporName As String
        Dim MestoIsporAdr As String
        Dim AltOrgName As String
        Dim AltOrgAdr As String
        Dim Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8 As Font
        Dim Koord1, Koord2, Koord3, Koord4, Koord5, Koord6, Koord7, Koord8 As Koordinati
        Dim LogoID As Integer
        Dim SoDatOpis As String
        Dim DodatniTrosoci As String
        Dim TrosoceniOpis As String
        Dim PaletiKol As String
        Dim PaletiOdgovoren As String
        Dim PaletiPotpis As String
        Dim DecKolic As Integer
        Dim DecCena As Integer
        Dim KojaKoord As String
        Dim SoPredmet As String
        Dim Fis As String
        Dim BrRedovi As Integer
        Dim PocetenBroj As Integer
        Dim TekstKnIsp As String

        Dim NazFileN As String = "crIdentifKartDokr"
        Dim StrSQlTek As String = "sp_StavkiPoDokSoKontr"
        Dim Naslov As String = "IDENTIFIKACIONA KARTICA ZA MATERIJAL"
        Dim Orient As String = "P"
        Dim OpisNaslov As String = ""
        Dim Podnaslov As String = ""
        Dim Opis As String = ""
        Dim Oe As New BazaOrgEd
        Dim DokrSar As New BazaTipDok
        Dim ArtLK As String = ""
        Dim NazivTD As String = ""
        Dim SifFaktPrim As String = ""
        Dim TekstVo As String = ""
        Dim Opis1 As String = ""
        Dim ArtSoPerGrupa As String = ""
        Dim ArtCrown As String = ""
        Dim VkupCena As Decimal = 0
        Dim IspratnicaBezV As String = ""
        Dim NabDokr As String = ""
        Dim ZaokrVoDen As String = "S"
        Dim PrefixFri As String = ""
        Dim ProcDanZgol As Decimal = 0
        Dim VkupPopust As Decimal = 0
        Dim PursDrugOR As String = "N"
        Dim NekojKol As String = "N"
        Dim Izv12 As String = ""
        Dim Vkupno As String = ""
        Dim KomentarTraga As String = ""
        Dim IspZaDrOE As String = ""
        Dim DatTransp As String = ""
        Dim PrsPar As String = "N"
        Dim AltSif As String = "N"
        Dim BrPredNab As String = "N"
        Dim DokrZaNab As String = "N"
        Dim Fakt1kol As String = ""
        Dim KojTipLoko As String = "L"
        Dim KoristiLoko As String = "N"
        Dim PrikazPop As String = ""
        Dim PrikazPromoGranka As String = "N"
        Dim ResultNumFm As String = ""
        Dim OznakaZaEn As String = ""
        Dim Alkohol As String = "N"
        Dim PrikazSoPredmet As String = "N"
        Dim PrikDatIsp As String = "N"
        Dim ZemiPar As New Zemi
        Dim AltNazPai As String = "N"
        Dim KasaOd As String = ""
        Dim RekDist As String = ""
        Dim MemoGore As String = ""
        Dim MemoDolu As String = ""
        Dim RekVlast As String = "N"
        Dim SoMoznTexKol As String = "N"
        Dim KojTesktKnDok As String = ""
        Dim NepoklopCena As String = ""
        Dim PrikazPakuvanje As String = ""
        Dim PrikazKomint As String = ""

        ' Runs before the keys are validated, so it is called even when the sub exits at the key
        ' check.
        InicParamFaktOdKonfig(KojTipLoko, KoristiLoko, PrikazPop, PrikazPromoGranka, ResultNumFm, OznakaZaEn, _
                              PrikazSoPredmet, PrikDatIsp, MemoGore, MemoDolu, PrikazPakuvanje, PrikazKomint, "", "", "")

        Dim IznosCenaSoBukvi As String = ""
        Dim SoPrevBr As String = ""
        Dim PrikIseciKol As String = ""
        Dim PrikIseciPak As String = ""
        Dim KolonaPovTar As String = ""
        Dim FaktVrDok As String = ""
        Dim GradOE As String = ""
        Dim AltNazPrimO As String = "N"
        Dim PrikKontrBr As String = ""
        Dim PrikVremePec As String = ""
        Dim PrikTezina As String = ""
        Dim ArtName As String = ""
        Dim SifAcc As String = ""
        Dim SiteTrosDist As String = ""
        Dim FiltrimanjeRemaining As String = ""
        Dim VrDok As String = ""

        ' Trimming first makes whitespace-only keys count as blank in the check below. BrDok is
        ' also trimmed before it goes into Opis1 and the integer conversion.
        SifOrgEd = SifOrgEd.Trim
        SifTipDok = SifTipDok.Trim
        BrDok = BrDok.Trim
        If SifOrgEd = "" Or SifTipDok = "" Or BrDok = "" Then
            If Not PoOpseg Then
                Msg.Por("MoraOrgSifBrDok")
                Exit Sub
            End If
        Else
            ' A failed lookup of the organisational unit is tolerated and AltNazPrimO keeps "N".
            ' Only a failed document-type lookup aborts.
            If Oe.Podigni(SifOrgEd, PodigniOpcii.Postoecki, rDokr) Then
                AltNazPrimO = Oe.Nabavni
            End If

            If Not DokrSar.Podigni(SifTipDok, PodigniOpcii.Postoecki, rDokr) Then
                Exit Sub
            End If

            ' The document type's title replaces the default heading. VrDok is passed to OznObr
            ' when the logo block runs.
            Naslov = DokrSar.NaslovKlist
            VrDok = DokrSar.Oznaka_Obrazec
            FormStap = DokrSar.Vl_Izl
            PodDokr = DokrSar.Sifra_Za
            ' When the argument is blank, ImaDodatna stays Nothing. VB compares Nothing equal to
            ' "", so the IIf at the @ImaDodatna parameter sends DBNull.Value. KojTesktKnDok always
            ' gets the trimmed argument for the Sifra_Za "3" check.
            If ImaDodatnaOdDok.Trim <> "" Then
                ImaDodatna = ImaDodatnaOdDok
            End If
            KojTesktKnDok = ImaDodatnaOdDok.Trim

            ' Only the Faktura form sets TekstFis to "F", which gates the NajdiPodZaDok call
            ' below. It also reads rounding, prefix and suffix from TekParam. For other forms
            ' PrefixFri stays "" and SufixFri stays Nothing, which concatenates as empty.
            If KojObrazec = TipObrazec.Faktura Then
                TekstFis = "F"
                ZaokrVoDen = Konv.ObjVoStr(TekParam.FraPodr)
                PrefixFri = TekParam.PrefixFri
                SufixFri = TekParam.SufixFri
            End If

            ' Example: SifOrgEd "12", SifTipDok "5", BrDok "340" with no prefix or suffix gives
            ' "BR. 12-5/340".
            Opis1 = "BR. " & PrefixFri & SifOrgEd.Trim + "-" + SifTipDok.Trim + "/" + BrDok + SufixFri


            With CmdDokrKom
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutGolem
                .CommandType = CommandType.StoredProcedure
                .CommandText = StrSQlTek
                .Parameters.Clear()
                ' Convert.ToInt16 and ToInt32 throw on non-numeric text or out-of-range values
                ' (e.g. an organisational unit above 32767). Nothing here catches that, so the sub
                ' fails before any report is created.
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
                .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))
                .Parameters.Add(New SqlParameter("@ImaDodatna", IIf(ImaDodatna = "", DBNull.Value, ImaDodatna)))
                ' The Sifra_Prim filter is always sent as DBNull.
                .Parameters.Add(New SqlParameter("@Sifra_Prim", DBNull.Value))
            End With

            ' When the document type's Sifra_Za is "3", two cases are refused. Invoice,
            ' delivery-note and requisition forms are refused when the document's ImaDodatna is
            ' "P". Calculation, packing-list and receipt forms are refused when it is "D".
            If PodDokr = "3" Then
                If (KojObrazec = TipObrazec.Faktura Or KojObrazec = TipObrazec.IspratnicaBezVrednost _
                    Or KojObrazec = TipObrazec.IspratnicaSoVrednost Or KojObrazec = TipObrazec.Trebuvanje) _
                    AndAlso KojTesktKnDok = "P" Then
                    Msg.Por("SamoPriemKalk")
                    Exit Sub
                ElseIf KojObrazec = TipObrazec.Kalkulacija Or KojObrazec = TipObrazec.PList _
                 Or KojObrazec = TipObrazec.PLT Or KojObrazec = TipObrazec.Priemnica Then
                    If KojTesktKnDok = "D" Then
                        Msg.Por("SamoIspFakt")
                        Exit Sub
                    End If

                End If
            End If

            ' NajdiPodZaDok runs only for invoices and fills LogoID, the fonts, coordinates and
            ' numeric settings used by the logo block. For delivery-note forms that block still
            ' runs, but with LogoID 0 and those variables at their default values. Fis is set to
            ' "D" after the call whatever the call left in it.
            If TekstFis = "F" Then

                LogesVist = "KL"
                NajdiPodZaDok(LogesVist, Convert.ToInt32(SifOrgEd), Convert.ToInt32(SifTipDok), BrojNaDDV, Fiskalen, Elektronski, GenBrDDV, _
                              TipPartner, KomitentSoDDV, RedoslPartnera, SifVlez, SifIzlez, NazivOE, MestoIsporName, MestoIsporAdr, _
                              AltOrgName, AltOrgAdr, Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8, Koord1, Koord2, Koord3, _
                              LogoID, SoDatOpis, DodatniTrosoci, TrosoceniOpis, PaletiKol, PaletiOdgovoren, PaletiPotpis, DecKolic, DecCena, _
                              KojaKoord, Koord4, Koord5, Koord6, Koord7, SoPredmet, Fis, BrRedovi, PocetenBroj, TekstKnIsp, Koord8, _
                              "", "", "", "", "", "")
                Fis = "D"
            End If

            ' Podnaslov and Opis are still empty here, so the heading comes from Naslov alone.
            Takva = New IzvPreglMater(NazFileN, StrSQlTek, Naslov, Podnaslov, Opis)
            Takva.Text = Naslov
            Takva.OutPutNa = EkranPrinter
            Takva.Orientacija = Orient
            If BrKopii <> 0 Then
                Takva.KolkuKopii = BrKopii
            End If
            ' The main dataset command must be posted before the subreport and formatting calls
            ' and before Startuvaj.
            Takva.PostTekRep(CmdDokrKom)

            'Logo:
            If KojObrazec = TipObrazec.Faktura Or KojObrazec = TipObrazec.IspratnicaBezVrednost _
            Or KojObrazec = TipObrazec.IspratnicaSoVrednost Then

                ' The Logo row is picked by LogoID built into the SQL text. The command keeps the
                ' default Text type and uses a fixed 50-second timeout instead of
                ' TekOpc.TimeOutGolem.
                With CmdLogo
                    .Connection = cn
                    .CommandTimeout = 50
                    .CommandText = "Select Picture, PrikPakuv, PrikKomint, " _
                                                       & "AltSifArt, AltImeArt, DecKolic, DecCena, Kasa, " _
                                                       & "IznSoBukvi, PrikSubPoTarifi, MemoGore, MemoDolu, " _
                                                       & "PresmPak, PrikNeispArt, PrikKontrBr, PrikVremePec, PrikTezina " _
                                                       & "from Logo where LogoID=" & LogoID
                End With

                ' Registered as the subreport named "Logo", so it must be posted before Startuvaj
                ' renders the report.
                Takva.PostSubReport(CmdLogo, "Logo")
                ' Several arguments still hold their initial values because nothing in this sub
                ' changes them. For example, VkupCena is 0, ArtCrown, TekstVo and Vkupno are "",
                ' and NekojKol is "N".
                Takva.Fakt(Opis1.Trim, ArtCrown.Trim, VkupCena, TekstVo.Trim, ZaokrVoDen, _
                           ProcDanZgol, NekojKol, KojObrazec, BrojNaDDV, Fiskalen, Elektronski, _
                           GenBrDDV, TipPartner, KomitentSoDDV, RedoslPartnera, SifVlez, _
                           Vkupno, NazivOE, MestoIsporName, MestoIsporAdr, AltOrgName, AltOrgAdr, _
                           VkupPopust, SoPrevBr, DatTransp, KojaKoord, FaktVrDok, GradOE, KoristiLoko, _
                           KomentarTraga, SoMoznTexKol, Fis, "")

                'logo
                Takva.FormatFaktLogo(Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8, _
                                  Koord1, Koord2, Koord3, SoDatOpis, Koord4, Koord5, Koord6, Koord7, _
                                  KoristiLoko, BrRedovi, PocetenBroj, Koord8)
                Takva.PrikCena("")
                ' Passes the form marker read from the document type's Oznaka_Obrazec.
                Takva.OznObr(VrDok)

            End If

            'Pocetok na Startuvanje
            Takva.Startuvaj()

            ' For any other EkranPrinter value the sub makes no Show call after Startuvaj.
            If EkranPrinter = "E" Or EkranPrinter = "G" Then
                Takva.Show()
            End If
        End If
    End Sub


    Public Shared Sub PregZbNarac(ByVal EkranPrinter As String, ByVal OrgEd As String, _
    ByVal Datum_Od As Date, ByVal Datum_Do As Date, ByVal Broj_Od As String, _
    ByVal Broj_Do As String, ByVal Sifra_Dok As String, ByVal Sifra_Prev As String, _
    ByVal Markiran As String, ByVal KojIzv As String, ByVal Stavki As DaNe, ByVal Potpis As DaNe, _
    ByVal SifNal As String, ByVal BrNal As String, _
    ByVal Grad As String, ByVal Podr As Podreduvanje, ByVal Pat As String, ByVal Komint As String, _
    ByVal PrikKDrugo1 As DaNe, ByVal Naslov As String, ByVal Prevoznik As String, _
    ByVal Destin As String, ByVal kup As String, ByVal KojDatum As String, ByVal Isporaka As String, _
    Optional ByVal NarPoLokacPrevoz As String = "")

        Dim Opis1 As String
        Dim NazifSifStav As DaNe
        Dim CmdZbirNar As New SqlClient.SqlCommand
        Dim RepZbirNarac As IzvPreglMater
        Dim Opisi As String
        Dim Podnaslov As String
        Dim rDokr As Greski
        Dim PrikazCenaTonaza As String
        Dim GrpPoGrad As String
        Dim NazFileN As String = "crPreglZbNarac"
        Dim StrSQlTek As String = "sp_Pregl_ZbNarac"
        Dim StrZaDokr_Stavki As String = "sp_Pregl_ZbDok"
        Podnaslov = "PREGLED NA NARA^KI"
        Opisi = ""
        Opis1 = ""
        NazifSifStav = DaNe.Ne
        Dim NaslovZbDokr As String
        Dim Orientacija As String = "P"
        Dim OznPodred As String
        Dim OznPrikKDrugo As String
        Dim NazifKvalPrint As String = "D"
        OznPodred = "X"
        OznPrikKDrugo = "N"
        ' The three TekParam settings drive the layout. "D" in PrikTez_ZbDokr overrides
        ' NazifSifStav later, GrpPoGrad_ZbDokr goes to GrpBy, and TovListCrossPoArt picks the
        ' report file for KojIzv "T".
        PrikazCenaTonaza = TekParam.ZemiStr("PrikTez_ZbDokr").Trim
        GrpPoGrad = TekParam.ZemiStr("GrpPoGrad_ZbDokr").Trim
        NaslovZbDokr = TekParam.ZemiStr("Naslov_ZbDokr").Trim
        Dim TovCr As String
        Dim PoDatIsp As String = TekParam.ZemiStr("DatIsporPoRuti")
        TovCr = TekParam.ZemiStr("TovListCrossPoArt")

        ' Podr maps to the sort marker: PoGrad gives "G", PoPatnik gives "P", and anything else
        ' keeps "X".
        If Podr = Podreduvanje.PoGrad Then
            OznPodred = "G"
        ElseIf Podr = Podreduvanje.PoPatnik Then
            OznPodred = "P"
        End If
        If PrikKDrugo1 = DaNe.Da Then
            OznPrikKDrugo = "D"
        End If

        ' The period line is always present, so Opisi is never empty even without other filters.
        Opisi = "Period od " + Konv.DateTimeVoDat(Datum_Od.ToString) + _
            " do " + Konv.DateTimeVoDat(Datum_Do.ToString)
        ' If a lookup fails, this and the later Podigni lookups add no text. The matching filter
        ' is still sent to the stored procedure.
        If OrgEd <> "" Then
            Dim MrzOe As New BazaOrgEd
            If MrzOe.Podigni(OrgEd, PodigniOpcii.Postoecki, rDokr) Then
                Opis1 = OrgEd + " " + MrzOe.ImeOE + vbCrLf
            End If
        End If
        If Sifra_Dok <> "" Then
            Opis1 = Opis1 + "Tip nar. " + Sifra_Dok + vbCrLf
        End If
        If Broj_Od <> "" Then
            Opis1 = Opis1 + " broj od " + Broj_Od
        End If
        If Broj_Do <> "" Then
            Opis1 = Opis1 + " broj do " + Broj_Do
        End If

        ' With Sifra_Prev found, the carrier code and name and then Prevoznik share one line,
        ' separated by two spaces. Without Sifra_Prev, Prevoznik gets its own line.
        If Sifra_Prev <> "" Then
            Dim MrzPrev As New BazaPrevoznik
            If MrzPrev.Podigni(Sifra_Prev, PodigniOpcii.Postoecki, rDokr) Then
                Opisi = Opisi + vbCrLf + "Prevoznik: " + Sifra_Prev + " " + MrzPrev.ImePrev
            End If
            If Prevoznik <> "" Then
                Opisi = Opisi + "  " + Prevoznik
            End If
        Else
            If Prevoznik <> "" Then
                Opisi = Opisi + vbCrLf + Prevoznik
            End If
        End If

        If Destin <> "" Then
            Opisi = Opisi + vbCrLf + "Destinacija: " + Destin
        End If
        If Pat.Trim <> "" Then
            Dim MrzPat As New BazaPatnici
            If MrzPat.Podigni(Pat, PodigniOpcii.Postoecki, rDokr) Then
                Opisi = Opisi + vbCrLf + Pat + " " + MrzPat.Ime
            End If
        End If

        If Grad <> "" Then
            Dim MrzGr As New BazaGrad
            If MrzGr.Podigni(Grad, PodigniOpcii.Postoecki, rDokr) Then
                Opis1 = Opis1 + vbCrLf + Grad + " " + MrzGr.ImeGrad
            End If
        End If
        If kup <> "" Then
            Dim MrzKomint As New BazaKomint
            If MrzKomint.Podigni(kup, PodigniOpcii.Postoecki, rDokr) Then
                Opis1 = Opis1 + vbCrLf + kup + " " + MrzKomint.ImeKup
            End If
        End If
        If Isporaka <> "" Then
            Opis1 = Opis1 + " Isporaka br." + Isporaka
        End If

        ' For KojIzv "T", the main and detail procedure names are the same and the subtitle shows
        ' only Datum_Do. TovCr "D" selects the cross-by-article report file.
        If KojIzv = "T" Then
            StrSQlTek = "sp_Pregl_ZbNaracTovList"
            StrZaDokr_Stavki = "sp_Pregl_ZbNaracTovList"
            Podnaslov = "TOVAREN LIST za den: " & Konv.DateTimeVoDat(Datum_Do.ToString)
            If TovCr = "D" Then
                NazFileN = "crPreglZbDokrTovListCrossArt"
            Else
                NazFileN = "crPreglZbDokrTovList"
            End If
        End If

        With CmdZbirNar
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = StrSQlTek
            ' VB's IIf evaluates both branches, so Konv.ObjVoInt(OrgEd) is called even when OrgEd
            ' is blank and its result is then discarded. The same holds for the later IIf calls
            ' with Konv.ObjVoInt.
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            ' A Date equal to Nothing is DateTime's default value. In that case the parameter is
            ' left out instead of sent.
            If Datum_Od <> Nothing Then
                .Parameters.Add(New SqlParameter("@Datum_Od", Datum_Od))
            End If
            If Datum_Do <> Nothing Then
                .Parameters.Add(New SqlParameter("@Datum_Do", Datum_Do))
            End If
            .Parameters.Add(New SqlParameter("@Broj_Dok_Od", IIf(Broj_Od = "", DBNull.Value, Broj_Od)))
            .Parameters.Add(New SqlParameter("@Broj_Dok_Do", IIf(Broj_Do = "", DBNull.Value, Broj_Do)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", IIf(Sifra_Dok = "", DBNull.Value, Sifra_Dok)))
            ' @KojIzv is always "S" whatever the KojIzv argument holds. The argument only selects
            ' procedures, files, extra parameters and orientation.
            .Parameters.Add(New SqlParameter("@KojIzv", "S"))
            .Parameters.Add(New SqlParameter("@Markiran", Markiran))
            ' The carrier filter reaches the procedure only when Markiran is not "N". The carrier
            ' still appears in Opisi either way.
            If Markiran <> "N" Then
                .Parameters.Add(New SqlParameter("@Sifra_Prev", IIf(Sifra_Prev = "", DBNull.Value, Sifra_Prev)))
            End If
            ' Setting NazifSifStav to Da here can still be overridden to Nisto by the
            ' PrikTez_ZbDokr setting.
            If KojIzv = "D" Or KojIzv = "T" Then
                .Parameters.Add(New SqlParameter("@OdDokr_ZbDokr", "D"))
                NazifSifStav = DaNe.Da
            End If
            .Parameters.Add(New SqlParameter("@Sifra_Nal", IIf(SifNal = "", DBNull.Value, Konv.ObjVoInt(SifNal))))
            .Parameters.Add(New SqlParameter("@Broj_Nal", IIf(BrNal = "", DBNull.Value, Konv.ObjVoInt(BrNal))))
            .Parameters.Add(New SqlParameter("@Sifra_Grad", IIf(Grad = "", DBNull.Value, Konv.ObjVoInt(Grad))))

            If Pat = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
            End If

            ' The customer and @Smena filters are sent only for the "T" report. For other reports
            ' kup and Isporaka affect only the header text.
            If KojIzv = "T" Then
                If kup = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", kup))
                End If

                .Parameters.Add(New SqlParameter("@Smena", IIf(Isporaka = "", DBNull.Value, Isporaka)))
            End If
            ' A "D" in DatIsporPoRuti forces "I" whatever KojDatum says. Otherwise @KojDatum is
            ' "D" only when KojDatum is "D" and is omitted in every other case.
            If PoDatIsp = "D" Then
                .Parameters.Add(New SqlParameter("@KojDatum", "I"))
            Else
                If KojDatum = "D" Then
                    .Parameters.Add(New SqlParameter("@KojDatum", "D"))
                End If
            End If
            ' Only a "D" flag is sent, never the argument's own text. The optional default ""
            ' leaves the parameter out.
            If NarPoLokacPrevoz <> String.Empty Then
                .Parameters.Add(New SqlParameter("@NarPoLokacPrevoz", "D"))
            End If
        End With

        If PrikazCenaTonaza = "D" Then
            NazifSifStav = DaNe.Nisto
        End If

        ' The report is given StrZaDokr_Stavki, not the main procedure name. For reports other
        ' than "T" this is "sp_Pregl_ZbDok", while the posted command runs "sp_Pregl_ZbNarac".
        RepZbirNarac = New IzvPreglMater(NazFileN, StrZaDokr_Stavki, Podnaslov, Opisi.Trim, Opis1.Trim)
        RepZbirNarac.Text = Podnaslov
        RepZbirNarac.OutPutNa = EkranPrinter
        ' Orientation: "T" with TovCr "D" gives "L", and any KojIzv other than "T" or "D" gives
        ' "L". "T" without cross-by-article and "D" leave the report's own orientation unchanged.
        If KojIzv = "T" AndAlso TovCr = "D" Then
            RepZbirNarac.Orientacija = "L"
        Else
            If KojIzv <> "T" AndAlso KojIzv <> "D" Then
                RepZbirNarac.Orientacija = "L"
            End If
        End If
        RepZbirNarac.PostTekRep(CmdZbirNar)
        ' These three layout calls come after PostTekRep and before Startuvaj, the same order as
        ' the other routines.
        RepZbirNarac.PreglZbDokr(NazifSifStav, NazifKvalPrint, OznPodred)
        RepZbirNarac.GrpBy(GrpPoGrad)
        RepZbirNarac.PrikKDrugo1(OznPrikKDrugo)
        RepZbirNarac.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            RepZbirNarac.Show()
        End If
    End Sub

    Public Shared Sub PreglEvDekl(ByVal EkranPrinter As String, ByVal Datum_Od As Date, ByVal Datum_Do As Date)

        Dim CmdZbirNar As New SqlClient.SqlCommand
        Dim RepZbirNarac As IzvPreglMater
        Dim NazFileN As String = "crPreglEvDekl"
        Dim Opis As String = ""
        Dim Podnaslov As String
        Dim StrSQlTek As String = "sp_PreglEvDekl"

        Dim Opis1 As String = ""

        Podnaslov = "EVIDENCIJA ZA SKRATENI DEKLARACII"
        Opis1 = "Spisok na stoki vo postapka na lokalno carinewe pri izvoz po tarifni broevi"
        Opis = "Po odobrenie na CYRM br. i datum na odobrenieto koe ke ni bide dodeleno od CYRM"

        With CmdZbirNar
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = StrSQlTek
            If Datum_Od <> Nothing Then
                .Parameters.Add(New SqlParameter("@DatumOd", Datum_Od))
            End If
            If Datum_Do <> Nothing Then
                .Parameters.Add(New SqlParameter("@DatumDo", Datum_Do))
            End If
        End With

        RepZbirNarac = New IzvPreglMater(NazFileN, StrSQlTek, Podnaslov, Opis1.Trim, Opis.Trim)
        RepZbirNarac.Text = Podnaslov
        RepZbirNarac.OutPutNa = EkranPrinter

        RepZbirNarac.Orientacija = "L"
        RepZbirNarac.PostTekRep(CmdZbirNar)
        RepZbirNarac.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            RepZbirNarac.Show()
        End If
    End Sub

    Public Shared Sub PreglKomLimit(ByVal EkranPrinter As String, ByVal kup As String, ByVal Divizija As String)

        Dim CmdKomLimit As New SqlClient.SqlCommand
        Dim RepKomLimit As IzvPreglMater
        Dim NazFileN As String = "crPreglEvDekl"
        Dim Opis As String = ""
        Dim Podnaslov As String
        Dim StrSQlTek As String = "sp_ListKomLimitDiv"

        Dim Opis1 As String = ""
        Dim rrr As Greski
        Podnaslov = "LIMITI NA KOMINTENTI PO DIVIZII"

        ' The division line in the header is added only when the division is found. The division
        ' filter is sent either way.
        If Divizija <> "" Then
            Dim MrzDiv As New BazaDivizii
            If MrzDiv.Podigni(Divizija, PodigniOpcii.Postoecki, rrr) Then
                Opis1 = Divizija + " " + MrzDiv.Ime + vbCrLf
            End If

        End If

        With CmdKomLimit
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = StrSQlTek
            ' The customer filter is left out when blank, but @Sifra_Div below is always sent, as
            ' DBNull when no division is given.
            If kup <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_kup", kup))
            End If
            If Divizija <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Div", Konv.ObjVoInt(Divizija)))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Div", DBNull.Value))
            End If
        End With

        RepKomLimit = New IzvPreglMater(NazFileN, StrSQlTek, Podnaslov, Opis1.Trim, Opis.Trim)
        RepKomLimit.Text = Podnaslov
        RepKomLimit.OutPutNa = EkranPrinter

        RepKomLimit.Orientacija = "L"
        RepKomLimit.PostTekRep(CmdKomLimit)
        RepKomLimit.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            RepKomLimit.Show()
        End If
    End Sub

    ''' <summary>
    ''' The command sends only the optional customer code. The Datum argument is not passed to the
    ''' procedure, and the report gets no description text.
    ''' </summary>
    Public Shared Sub PreglKomLimitArh(ByVal EkranPrinter As String, ByVal kup As String, ByVal Datum As Date)

        Dim CmdKomLimit As New SqlClient.SqlCommand
        Dim RepKomLimit As IzvPreglMater
        Dim NazFileN As String = "crPreglEvDekl"
        Dim Opis As String = ""
        Dim Podnaslov As String
        Dim StrSQlTek As String = "sp_ListKomLimitDivArh"

        Dim Opis1 As String = ""

        Podnaslov = "PREGLED NA IZMENETI LIMITI "


        With CmdKomLimit
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = StrSQlTek
            If kup <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_kup", kup))
            End If

        End With

        RepKomLimit = New IzvPreglMater(NazFileN, StrSQlTek, Podnaslov, Opis1.Trim, Opis.Trim)
        RepKomLimit.Text = Podnaslov
        RepKomLimit.OutPutNa = EkranPrinter

        RepKomLimit.Orientacija = "L"
        RepKomLimit.PostTekRep(CmdKomLimit)
        RepKomLimit.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            RepKomLimit.Show()
        End If
    End Sub

End Class
