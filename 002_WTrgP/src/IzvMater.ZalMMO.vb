' Builds and runs a stock report that compares current stock with minimum, maximum or optimal
' levels. When a requisition is requested, it builds a requisition or requisition-analysis report
' from those same levels instead. The single shared method turns its many options into one-letter
' "D"/"N" style flags and picks a stored procedure, a report name and title lines. It then fills a
' stored-procedure command in which empty filter strings become database nulls. Filter
' descriptions are gathered next, and the command and flags go to an IzvPreglMater instance in a
' fixed order: post the command, apply layout flags, set the unit, start, and show only for screen
' output.
Imports System.Data.SqlClient
Imports WTrgP.KonstRobno

Partial Public Class IzvMater


    ''' <summary>
    ''' Filters arrive as strings, where an empty string means no filter, and yes/no options arrive
    ''' as DaNe values. MMO and MMOt are compared against "M", "X" and, for MMOt, "O"; any other MMO
    ''' value falls back to the optimal wording in the titles.
    ''' </summary>
    Public Shared Sub ZalMMO(ByVal EkranPrinter As String, ByVal KoiOrgEd As String, ByVal Podred As Podreduvanje, ByVal KoiArt As KojaZaliha, _
                             ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal Konto As String, ByVal Grupa As String, _
                             ByVal Podgrupa As String, ByVal Lokacija As String, ByVal Stavki As DaNe, ByVal KojaCena As KojaCena, _
                             ByVal Brand As String, ByVal ZbBrand As String, ByVal UL As DaNe, ByVal KFLok As DaNe, ByVal PrikPakuv As DaNe, _
                             ByVal PrikTezina As DaNe, ByVal PrikIskl As DaNe, ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, _
                             ByVal Drugo4 As String, ByVal Drugo5 As String, ByVal PrikVredn As DaNe, ByVal DecVoKolic As Integer, ByVal PocnuvaSo As DaNe, ByVal KolkuMesta As String, _
                             ByVal RekPoEdMera As DaNe, ByVal SiteArt As DaNe, ByVal MMO As String, ByVal PoKatArt As DaNe, ByVal OrgEd As String, _
                             ByVal PrikLok As DaNe, ByVal PodNadEdn As String, ByVal Trebuvanje As DaNe, ByVal MMOt As String, ByVal PodNadEdnT As String, _
                             ByVal AnalTreb As DaNe, ByVal Sifra_KatStatus As String, ByVal DaliPelveLin As DaNe, ByVal KoiNar_ZaRealiz As String, _
                             ByVal SamoArtPromTekGod As DaNe, ByVal DatOd As String, ByVal DatDo As String)

        Dim Artikli As String
        Dim lCmd As New SqlClient.SqlCommand, ImeSP As String
        Dim SP As IzvPreglMater
        Dim Opisi As IzvPreglOpisi
        Dim Tit2 As String, Tit3 As String, PodgrTit As String
        Dim FlaOpisi() As String
        Dim CenaCR As String
        Dim KartArtPromTekGod As String = ""
        Dim KFPSo As String
        ' Sort code sent as @Tip_Podr and to ZalihaMMO: it stays "S" unless ordering is by name,
        ' which switches it to "A".
        Dim MMKolNab As String = "S"
        ' Passed to PopolniOpisi only on the stock path; the requisition call passes an empty
        ' string in its place.
        Dim KartArtMinMaxOpt As String = "D"
        ' Default report name, replaced only on the requisition path.
        Dim PrintRptName As String = "crZalMMO"
        Dim KojPar As String = ""
        ' KFO and Razm both follow PoKatArt: with the article catalogue they stay "D" and "K",
        ' otherwise they become "N" and "O".
        Dim KFO As String = "D"
        Dim KFLokacija As String = ""
        Dim PrikUlazIzlaz As String = "D"


        ' Most of these flags start at "N" and switch to "D" only when the matching DaNe option is
        ' Da, so an option left at Ne reaches the stored procedure or the form as "N".
        Dim KFM As String = "N"
        Dim KFT As String = "N"
        Dim KFU As String = "N"
        Dim KFI As String = "N"
        Dim KFUL As String = "N"
        Dim KFU1 As String = "N"
        Dim KFXX As String = "N"
        Dim DaliIsklucitelno As DaNe = DaNe.Ne
        Dim Razm As String = "K"
        Dim KFPrimNar As String = "N"
        Dim KFNaruckaDob As String = "N"
        ' Default procedure and title; the requisition branch below can replace both, and the
        ' colour/size variant replaces them again.
        ImeSP = "sp_ZalihaMinMaxOpt"
        Tit2 = "ZALIHA NA ARTIKLI VO ODNOS NA OPTIMALNATA"
        PodgrTit = ""
        Tit3 = ""
        ' KFPSo mirrors PocnuvaSo for the form, while the command receives the matching parameters
        ' separately further down.
        If PocnuvaSo = DaNe.Da Then KFPSo = "D" Else KFPSo = "N"

        ' An exact match on this one firm code is the only way KFPrimNar becomes "D"; every other
        ' firm gets "N".
        If TekParam.KojaFirma = "MELSALIN" Then
            KFPrimNar = "D"
        Else
            KFPrimNar = "N"
        End If

        If KFLok = DaNe.Da Then
            KFLokacija = "D"
        End If
        If PrikPakuv = DaNe.Da Then
            KFM = "D"
        End If
        If PrikTezina = DaNe.Da Then
            KFT = "D"
        End If
        If PrikVredn = DaNe.Da Then
            KFU = "D"
        End If

        If PrikLok = DaNe.Da Then
            KFI = "D"
        End If

        ' Inverted flag: when exclusions are not to be shown, @Iskluci receives "D", and when
        ' PrikIskl is Da it stays "N".
        If PrikIskl = DaNe.Ne Then
            KFUL = "D"
        End If

        If Podred = Podreduvanje.PoIme Then
            MMKolNab = "A"
        End If
        If RekPoEdMera = DaNe.Da Then
            KFU1 = "D"
        End If

        If SiteArt = DaNe.Da Then
            KFXX = "D"
        End If
        If UL = DaNe.Ne Then
            PrikUlazIzlaz = "N"
        End If
        If PoKatArt = DaNe.Ne Then
            KFO = "N"
        End If
        ' Razm is sent as @OdKojaTab only outside the requisition path, so on that path this
        ' choice does not reach the command.
        If PoKatArt = DaNe.Ne Then
            Razm = "O"
        End If


        ' In requisition mode, AnalTreb chooses between the analysis report and the plain
        ' requisition report, and only the plain one sets KFNaruckaDob to "D" for @DaliMinNabC.
        ' DaliPelveLin is checked afterwards, so its procedure, report and title override
        ' whichever of the two was chosen.
        If Trebuvanje = DaNe.Da Then
            ImeSP = "sp_TrebovanjeMinMaxOpt"
            If AnalTreb = DaNe.Da Then
                PrintRptName = "crAnTrebMMO"
                Tit2 = "ANALIZA ZA TREBUVAWE"
            Else
                PrintRptName = "crTrebMMO"
                Tit2 = "TREBUVAWE"
                KFNaruckaDob = "D"
            End If
            If DaliPelveLin = DaNe.Da Then
                ImeSP = "sp_NarOptMinZalPoBoiGol"
                PrintRptName = "crAnTrebMMOPoBoiGol"
                Tit2 = "ANALIZA ZA TREBUVAWE PO BOI I GOLEMINI"
            End If
        Else
            ' Outside requisitions the title follows MMO; any value other than "M" or "X" keeps
            ' the optimal title set above.
            If MMO = "M" Then
                Tit2 = "ZALIHA NA ARTIKLI VO ODNOS NA MINIMALNATA"
            ElseIf MMO = "X" Then
                Tit2 = "ZALIHA NA ARTIKLI VO ODNOS NA MAKSIMALNATA"
            End If
        End If

        ' Maps the stock filter to the one-letter @Koi_Artikli code and the matching third title
        ' line; for example, Pozitivni gives "P" and the positive-stock line.
        If KoiArt = KojaZaliha.Site Then
            Artikli = "S"
            Tit3 = "SITE ARTIKLI - BEZ OGLED NA SOSTOJBATA NA ZALIHA" & vbNewLine

        ElseIf KoiArt = KojaZaliha.NeNula Then
            Artikli = "R"
            Tit3 = "ZA ARTIKLI SO TEKOVNA ZALIHA RAZLI^NA OD 0" & vbNewLine

        ElseIf KoiArt = KojaZaliha.Pozitivni Then
            Artikli = "P"
            Tit3 = "ZA ARTIKLI SO POZITIVNA TEKOVNA ZALIHA" & vbNewLine

        ElseIf KoiArt = KojaZaliha.Negativni Then
            Artikli = "N"
            Tit3 = "ZA ARTIKLI SO NEGATIVNA TEKOVNA ZALIHA" & vbNewLine

        End If
        ' The price choice is encoded as text digits: Krajna "1", SoRabat "2", Osnovna "3",
        ' DeviznaNPS "4". CenaCR then goes to the description call and to ZalihaMMO.
        If KojaCena = WTrgP.KojaCena.Krajna Then
            CenaCR = "1"
        ElseIf KojaCena = WTrgP.KojaCena.Osnovna Then
            CenaCR = "3"
        ElseIf KojaCena = WTrgP.KojaCena.SoRabat Then
            CenaCR = "2"
        ElseIf KojaCena = WTrgP.KojaCena.DeviznaNPS Then
            CenaCR = "4"
        End If

        ' Holds the word for the chosen level, used only to finish the comparison subtitle below.
        If MMO = "M" Then
            KartArtPromTekGod = "MINIMALNA"
        ElseIf MMO = "X" Then
            KartArtPromTekGod = "MAKSIMALNA"
        Else
            KartArtPromTekGod = "OPTIMALNA"
        End If
        ' PodNadEdn may combine letters, and each is tested with InStr, so their order does not
        ' matter. For example, MMO "X" with PodNadEdn "PE" gives "Zaliha pomala,ednakva na
        ' MAKSIMALNA", while MMO "O" with "N" alone gives "Zaliha pogolema, od OPTIMALNA".
        If PodNadEdn <> "" Then
            PodgrTit = "Zaliha "
            If InStr(PodNadEdn, "P") > 0 Then PodgrTit = PodgrTit & "pomala,"
            If InStr(PodNadEdn, "N") > 0 Then PodgrTit = PodgrTit & "pogolema,"

            If InStr(PodNadEdn, "E") > 0 Then
                PodgrTit = PodgrTit & "ednakva"
                PodgrTit = PodgrTit & " na " & KartArtPromTekGod & vbNewLine
            Else
                PodgrTit = PodgrTit & " od " & KartArtPromTekGod & vbNewLine
            End If
        End If

        ' The requisition subtitle appends the target level and the PodNadEdnT comparison to zero.
        ' For example, MMOt "M" with PodNadEdnT "N" gives "NARA^KA do MIN. zaliha(pogolema, od
        ' nula)".
        If Trebuvanje = DaNe.Da Then
            If MMOt = "M" Then
                Tit3 = Tit3 & "NARA^KA do MIN. zaliha("
            ElseIf MMOt = "X" Then
                Tit3 = Tit3 & "NARA^KA do MAKS. zaliha("
            ElseIf MMOt = "O" Then
                Tit3 = Tit3 & "NARA^KA do OPTIM. zaliha("
            End If
            If PodNadEdnT <> "" Then
                If InStr(PodNadEdnT, "P") > 0 Then Tit3 = Tit3 & "pomala,"
                If InStr(PodNadEdnT, "N") > 0 Then Tit3 = Tit3 & "pogolema,"
                If InStr(PodNadEdnT, "E") > 0 Then
                    Tit3 = Tit3 & "ednakva"
                    Tit3 = Tit3 & " na nula)"
                Else
                    Tit3 = Tit3 & " od nula)"
                End If
            End If
        Else
            If PoKatArt = DaNe.Da Then
                Tit3 = Tit3 & "spored {ifrovnik na artikli" & vbNewLine
            Else
                Tit3 = Tit3 & "spored optimalna zaliha po org. edinica" & vbNewLine
            End If
        End If
        ' The status filter is shown on its own line after the other subtitle text.
        If Sifra_KatStatus <> "" Then
            Tit3 = Tit3 & vbNewLine & "Status na artikli: " & Sifra_KatStatus
        End If


        ' The date-range line is added only when both ends are given; each is parsed by
        ' Konv.ObjVoDate and shown as day.month.year.
        If DatOd <> "" AndAlso DatDo <> "" Then
            PodgrTit = PodgrTit & vbNewLine & "Datum na promet od " & Konv.ObjVoDate(DatOd).ToString("dd.MM.yyyy") & " do " & Konv.ObjVoDate(DatDo).ToString("dd.MM.yyyy")
        End If

        ' Parameters are added by name and several are conditional, so the set sent depends on the
        ' mode. @OdKojaTab is sent only outside requisitions, and @NarackaDo, @KojaNar and
        ' @DaliMinNabC only inside.
        With lCmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = ImeSP

            .Parameters.Add(New SqlClient.SqlParameter("@MinMaxOpt", MMO))
            .Parameters.Add(New SqlClient.SqlParameter("@PodNadEdn", PodNadEdn))
            .Parameters.Add(New SqlClient.SqlParameter("@Koi_Artikli", Artikli))
            .Parameters.Add(New SqlClient.SqlParameter("@Tip_Podr", MMKolNab))

            If Trebuvanje = DaNe.Ne Then
                .Parameters.Add(New SqlClient.SqlParameter("@OdKojaTab", Razm))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@NarackaDo", MMOt))
                .Parameters.Add(New SqlClient.SqlParameter("@KojaNar", PodNadEdnT))
                .Parameters.Add(New SqlClient.SqlParameter("@DaliMinNabC", KFNaruckaDob))
            End If
            ' Every optional filter here follows the same rule: an empty string is sent as
            ' DBNull.Value instead of as an empty string.
            If KoiOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_OE", KoiOrgEd))
            End If
            If OrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", OrgEd))
            End If

            If ArtikalOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Od", ArtikalOd))
            End If

            If ArtikalDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Do", ArtikalDo))
            End If

            If Konto = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", Konto))
            End If

            If Grupa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Grupa))
            End If

            If Podgrupa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podgrupa))
            End If

            If Lokacija = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lokacija))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@KFLokacija", KFLokacija))

            If Brand = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                ' Brand codes are sent as integers, so a non-empty Brand or ZbBrand has to be
                ' integer text for Convert.ToInt32 to succeed.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", Convert.ToInt32(Brand)))
            End If

            If ZbBrand = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_ZBrand", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_ZBrand", Convert.ToInt32(ZbBrand)))
            End If

            .Parameters.Add(New SqlClient.SqlParameter("@Iskluci", KFUL))

            ' Drugo1 through Drugo5 are converted through Konv.ObjVoInt when given, and sent as
            ' null otherwise.
            If Drugo1 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", Konv.ObjVoInt(Drugo1)))
            End If

            If Drugo2 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", Konv.ObjVoInt(Drugo2)))
            End If

            If Drugo3 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", Konv.ObjVoInt(Drugo3)))
            End If

            If Drugo4 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", Konv.ObjVoInt(Drugo4)))
            End If

            If Drugo5 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", Konv.ObjVoInt(Drugo5)))
            End If


            ' These three parameters are added only when PocnuvaSo is Da; otherwise they are left
            ' out of the command entirely, unlike the null-valued filters above.
            If PocnuvaSo = DaNe.Da Then
                .Parameters.Add(New SqlClient.SqlParameter("@SoPodgrupi", "D"))
                .Parameters.Add(New SqlClient.SqlParameter("@PocnuvaSo", "D"))
                .Parameters.Add(New SqlClient.SqlParameter("@KolkuMesta", KolkuMesta))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@SiteArt", KFXX))

            ' The status filter is likewise left out rather than sent as null when empty; when
            ' set, it is converted with Konv.ObjVoInt.
            If Sifra_KatStatus <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_KatStatus", Konv.ObjVoInt(Sifra_KatStatus)))
            End If

            If KoiNar_ZaRealiz = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiNar_NeRealiz", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiNar_NeRealiz", Konv.ObjVoStr(KoiNar_ZaRealiz)))
            End If

            If SamoArtPromTekGod = DaNe.Da Then
                .Parameters.Add(New SqlClient.SqlParameter("@SamoArtSoPrometTekGod", "D"))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@SamoArtSoPrometTekGod", "N"))
            End If

            ' Matching on the procedure name means the date parameters go only to the plain
            ' requisition procedure, not to the colour/size variant or the stock procedure. The
            ' date subtitle above is built whenever both dates are present.
            If ImeSP = "sp_TrebovanjeMinMaxOpt" Then
                If DatOd <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@DatumPromet_Od", Konv.ObjVoDate(DatOd)))
                End If
                If DatDo <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@DatumPromet_Do", Konv.ObjVoDate(DatDo)))
                End If
            End If

        End With

        ' The form receives the report, procedure and three title lines at construction, and
        ' ImaFlaOpisi marks that filter descriptions will be supplied.
        SP = New IzvPreglMater(PrintRptName, ImeSP, Tit2, PodgrTit, Tit3)
        SP.ImaFlaOpisi = True
        Opisi = New IzvPreglOpisi

        ' Both calls pass the same filters and differ only in that the stock report also passes
        ' CenaCR and KartArtMinMaxOpt, which the requisition call replaces with empty strings.
        ' FlaOpisi is handed in here and assigned to the form afterwards.
        If Trebuvanje = DaNe.Ne Then
            IzvPreglOpisi.PopolniOpisi(OrgEd, KoiOrgEd, "", "", "", "", "", "", "", "", "", ArtikalOd, ArtikalDo, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, Konto, DaNe.Ne, "",
                                  Grupa, DaNe.Ne, "", Podgrupa, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", Brand, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", ZbBrand, DaNe.Ne,
                                  "", "", DaNe.Ne, "", Lokacija, KFLok, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", Drugo1, DaNe.Ne, "", Drugo2, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "",
                                  "", "", "", "", "", "", CenaCR, "", KartArtMinMaxOpt, "", DaNe.Ne, "", FlaOpisi, "", "")
        Else
            IzvPreglOpisi.PopolniOpisi(OrgEd, KoiOrgEd, "", "", "", "", "", "", "", "", "", ArtikalOd, ArtikalDo, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, Konto, DaNe.Ne, "",
                                  Grupa, DaNe.Ne, "", Podgrupa, DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", "", Brand, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", ZbBrand, DaNe.Ne,
                                  "", "", DaNe.Ne, "", Lokacija, KFLok, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", Drugo1, DaNe.Ne, "", Drugo2, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "",
                                  "", "", "", "", "", "", "", "", "", "", DaNe.Ne, "", FlaOpisi, "", "")
        End If

        ' The form gets the descriptions, title and output target first. It then receives the
        ' command through PostTekRep, the layout flags through ZalihaMMO and the unit code, and
        ' only then does Startuvaj run.
        SP.FlaOpisi = FlaOpisi
        SP.Text = Tit2
        SP.OutPutNa = EkranPrinter
        SP.PostTekRep(lCmd)
        SP.ZalihaMMO(KFO, CenaCR, PrikUlazIzlaz, MMKolNab, KFM, KFT, KFU, DecVoKolic, KFU1, KFI, KFPrimNar, KFPSo, MMOt, MMO)
        SP.gSifraOe = OrgEd
        SP.Startuvaj()
        ' Only screen-type output ("E" or "G") displays the form; other targets end after
        ' Startuvaj.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            SP.Show()
        End If

    End Sub

End Class
