' Builds and runs the article turnover report for a period. The method first checks that an
' organisational unit or a unit group is given. It then turns the DaNe options into "D"/"N" flags
' and builds two header texts: Criterium from the unit, date, article and partner filters, and
' OpisSub from the price basis, tax and group names. Next it fills a stored-procedure command,
' sending DBNull for each empty filter. Last, it passes the command and flags to an IzvPreglMater
' form through PostTekRep, PromArtTez, PromArtTez2 and, in one case, PromArtTez3, and then calls
' Startuvaj.
Imports System.Data.SqlClient
Imports WTrgP.TypeDefinitions
Imports System.Data.Common
Imports WTrgP.Utilities
Imports WTrgP.AnaliticIzvestai
Imports WTrgP.Pregledi
Imports WTrgP.Izvestai
Imports WTrgP.Konteksti
Imports WTrgP.Dijalozi
Imports WTrgP.DizajnRep
Imports WTrgP.ResultsCopier
Imports WTrgP.Konsolidacija
Imports WTrgP.ArticleLayer
Imports WTrgP.BJ

Partial Public Class IzvMater

    ''' <summary>
    ''' An empty string in any filter parameter means no filter. Date strings stay unparsed until
    ''' the command is built, where Convert.ToDateTime throws on text that is not a date.
    ''' </summary>
    Public Shared Sub PromArtTez(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal Podred As Podreduvanje, ByVal Danok As DaNe, ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal DatNalOd As String, ByVal DatNalDo As String, ByVal Komintent As String, ByVal Grupa As String, ByVal Podgrupa As String, ByVal Lokacija As String, ByVal Vredn As DaNe, ByVal GOrgEd As String, ByVal SoStavki As DaNe, ByVal SoPodzbirovi As DaNe, ByVal SoNabCeni As DaNe, ByVal SamoDecPromet As DaNe, ByVal PrikCena As DaNe, ByVal PrikKontrSer As DaNe, ByVal KontrSer As String, ByVal SoRazlCeni As DaNe, ByVal PrikVoIzv As String, ByVal PrikGrPodg As DaNe)
        Dim SelKomanda As New System.Data.SqlClient.SqlCommand
        Dim ProcName, Criterium, MultFirme, OpisSub, KontoVoKata As String
        Dim ImeRep, PozitivanRepromat, ReportName As String
        Dim SoDDVSporedNiv, sPodzbirovi, sStavki, SoVraboten As String
        Dim Orientacija As String
        Dim SoKontrolenCentar, sRazlCeni, PrikCenaSoDDV As String, PrikGrupaPodgr As String
        Dim Greska As Greski
        ' Read here but used only if PromArtTez3 is called at the end.
        KontoVoKata = TekParam.KontoVoKata.Trim
        MultFirme = "D"

        ' With neither a unit nor a unit group, a message is shown and no query runs.
        If (SifOrgEd = "") AndAlso (GOrgEd = "") Then
            Msg.Por("VnOrgEdGOrgEd") : Exit Sub
        End If
        ' MultFirme is "N" whenever a unit group is given, even if SifOrgEd is also set.
        If GOrgEd <> "" Then MultFirme = "N"
        ' Defaults below are the plain selling-price variant; the option checks that follow
        ' override them.
        ProcName = "sp_stavr_prom_art_n"
        ImeRep = "PROMET NA ARTIKLI ZA PERIOD"
        PozitivanRepromat = "S"
        SoDDVSporedNiv = "D"
        ReportName = "crPromArtT"
        Orientacija = "P"
        PrikCenaSoDDV = "N"
        sPodzbirovi = "N"
        SoVraboten = "N" : PrikGrupaPodgr = "N"
        sStavki = "N"
        SoKontrolenCentar = "N" : sRazlCeni = "D"

        ' Any occurrence of "VR" anywhere in PrikVoIzv switches the report to landscape ("L").
        If InStr(PrikVoIzv, "VR") > 0 Then Orientacija = "L"
        ' Purchase prices need both the global PrikNabCIzl = "D" and SoNabCeni = Da. Only then do
        ' the procedure, report and caption all change; otherwise the selling-price defaults stay.
        If TekParam.PrikNabCIzl = "D" Then
            If SoNabCeni = DaNe.Da Then
                ProcName = "sp_stavr_prom_art_n_nab"
                ReportName = "crPromArtNabCeniT"
                OpisSub = "NABAVNI CENI" & vbCrLf
            Else
                ReportName = "crPromArtT"
                OpisSub = "PRODA@NI CENI" & vbCrLf
            End If
        Else
            ReportName = "crPromArtT"
            OpisSub = "PRODA@NI CENI" & vbCrLf
        End If

        If PrikKontrSer = DaNe.Da Then SoKontrolenCentar = "D"
        ' PozitivanRepromat is "I" when ordering by name and stays "S" otherwise. It goes to both
        ' PromArtTez and PromArtTez2.
        If Podred = Podreduvanje.PoIme Then PozitivanRepromat = "I"
        If SoRazlCeni = DaNe.Ne Then sRazlCeni = "N"

        ' Da and Ne each add a tax caption line, and only Ne sends @SoDDV as "N". For any other
        ' value @SoDDV stays "D" and no tax line is added.
        If Danok = DaNe.Da Then
            OpisSub = OpisSub + UCase(resOpisi.GetStrRob("p-sodanok")) & vbCrLf
        ElseIf Danok = DaNe.Ne Then
            SoDDVSporedNiv = "N"
            OpisSub = OpisSub + UCase(resOpisi.GetStrRob("p-bezdanok")) & vbCrLf
        End If

        ' Each DaNe option becomes a "D"/"N" string that the report methods receive, with "N" kept
        ' for anything but Da.
        If SoStavki = DaNe.Da Then sStavki = "D"
        If SoPodzbirovi = DaNe.Da Then sPodzbirovi = "D"
        If SamoDecPromet = DaNe.Da Then SoVraboten = "D"
        If PrikCena = DaNe.Da Then PrikCenaSoDDV = "D"
        If PrikGrPodg = DaNe.Da Then PrikGrupaPodgr = "D"

        ' Criterium starts as Nothing, which VB string concatenation treats as empty. When a
        ' lookup fails, its line is left out silently, and Greska is reused by every lookup.
        If SifOrgEd <> "" Then
            Dim VbOE As New BazaOrgEd
            Dim Vb0E As Boolean
            Vb0E = VbOE.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska)
            If Vb0E Then
                Criterium = Criterium + SifOrgEd + " " + VbOE.ImeOE + vbCrLf
            End If
        End If
        If DatDokOd <> "" Then
            Criterium = Criterium + "dok. od " + Konv.DateTimeVoDat(DatDokOd) + " do " + Konv.DateTimeVoDat(DatDokDo) + vbCrLf
        End If
        If DatNalOd <> "" Then
            Criterium = Criterium + "nalozi od " + Konv.DateTimeVoDat(DatNalOd) + " do " + Konv.DateTimeVoDat(DatNalDo) + vbCrLf
        End If
        ' For example, ArtikalOd "100" with ArtikalDo "" gives the line "od 100 do ".
        If ArtikalOd <> "" Or ArtikalDo <> "" Then
            Criterium = Criterium + "od " + ArtikalOd + " do " + ArtikalDo + vbCrLf
        End If
        If Komintent <> "" Then
            Dim VbKom As New BazaKomint
            Dim Vb0K As Boolean
            ' This line is appended without vbCrLf; it is the last text added to Criterium.
            Vb0K = VbKom.Podigni(Komintent, PodigniOpcii.Postoecki, Greska)
            If Vb0K Then
                Criterium = Criterium + Komintent + " " + VbKom.ImeKup.Trim
            End If
        End If

        ' Group and subgroup names go into OpisSub after the price and tax lines, not into
        ' Criterium.
        If Grupa <> "" Then
            Dim VbGrupa As New BazaGrupi
            Dim Vb0Gr As Boolean
            Vb0Gr = VbGrupa.Podigni(Grupa, PodigniOpcii.Postoecki, Greska)
            If Vb0Gr Then
                OpisSub = OpisSub + Grupa + " " + VbGrupa.ImeGrupa + vbCrLf
            End If
        End If
        If Podgrupa <> "" Then
            Dim VbPodgrupa As New BazaPodgrupi
            Dim Vb0PodGr As Boolean
            Vb0PodGr = VbPodgrupa.Podigni(Podgrupa, PodigniOpcii.Postoecki, Greska)
            If Vb0PodGr Then
                OpisSub = OpisSub + Podgrupa + " " + VbPodgrupa.ImePodGr + vbCrLf
            End If
        End If

        With SelKomanda
            ' Runs on the shared connection cn with the longest configured timeout, because this
            ' procedure can scan a whole period.
            .Connection = cn : .CommandTimeout = TekOpc.TimeOutOgromen()
            .CommandType = CommandType.StoredProcedure : .CommandText = ProcName


            If SifOrgEd = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                ' Convert.ToInt16 throws if SifOrgEd is not numeric or is outside the Int16 range.
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            End If
            If GOrgEd = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KoiOE", GOrgEd))
            End If
            If ArtikalOd = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Art_Od", ArtikalOd))
            End If
            If ArtikalDo = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Art_Do", ArtikalDo))
            End If

            If DatNalOd = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Nal_Od", DBNull.Value))
            Else
                ' Order dates and document dates are separate filters; either range may be sent
                ' alone, or with one bound null.
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatNalOd)))
            End If
            If DatNalDo = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Nal_Do", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))
            End If

            If DatDokOd = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Dok_Od", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDokOd)))
            End If

            If DatDokDo = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Dok_Do", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDo)))
            End If
            ' SoDDVSporedNiv is always "D" or "N" at this point, so the DBNull branch is never
            ' taken.
            If SoDDVSporedNiv = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@SoDDV", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@SoDDV", SoDDVSporedNiv))
            End If

            If Komintent = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Kup", Komintent))
            End If
            If Grupa = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Gr", Grupa))
            End If
            If Podgrupa = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Podg", Podgrupa))
            End If
            If Lokacija = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Lokacija", Lokacija))
            End If

            ' These two flags are always sent as "D" or "N", never null.
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@PrikKontrSer", SoKontrolenCentar))
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@SoRazlCeni", sRazlCeni))

            If KontrSer = "" Then
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KontrSer", DBNull.Value))
            Else
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KontrSer", KontrSer))
            End If
            ' The form receives the report and procedure names plus both header texts built above.
            Dim RKom As New IzvPreglMater(ReportName, ProcName, ImeRep, Criterium, OpisSub)

            ' Both the unit code and the unit group are passed on to the form as given, including
            ' empty strings.
            RKom.gSifraOe = SifOrgEd : RKom.gGrupaOe = GOrgEd
            RKom.Text = ImeRep
            RKom.OutPutNa = EkranPrinter
            RKom.Orientacija = Orientacija
            ' The form receives the filled command before the flag methods below are called. All
            ' three calls then run against the same RKom instance.
            RKom.PostTekRep(SelKomanda)
            ' The last argument is always DaNe.Ne here, whatever options the caller chose.
            RKom.PromArtTez(PozitivanRepromat, sStavki, sPodzbirovi, SoVraboten, PrikCenaSoDDV, DaNe.Ne)
            RKom.PromArtTez2(PrikVoIzv, PrikGrupaPodgr, PozitivanRepromat, MultFirme)
            ' PromArtTez3 runs only when values are requested and the purchase-price variant was
            ' chosen above, that is, when ProcName is sp_stavr_prom_art_n_nab.
            If Vredn = DaNe.Da Then
                If TekParam.PrikNabCIzl = "D" Then
                    If SoNabCeni = DaNe.Da Then
                        RKom.PromArtTez3(KontoVoKata)
                    End If
                End If
            End If

            RKom.Startuvaj()
            ' For output targets "E" and "G" the form is shown after Startuvaj; any other value of
            ' EkranPrinter only runs Startuvaj.
            If EkranPrinter = "E" Or EkranPrinter = "G" Then
                RKom.Show()
            End If

        End With
    End Sub


End Class
