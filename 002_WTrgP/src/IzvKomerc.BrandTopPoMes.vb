' Builds a sales report command from a long list of screen filters and opens it in a report view.
' First it picks the layout key, the stored procedure name and the title; the "4PBA" and "4D"
' modes rewrite several of these. It then turns the DaNe options into "D"/"N" codes or "D"/NULL
' codes. Lookups on filter codes add lines to a header text and a footer text. Each filter becomes
' a parameter on a stored-procedure command on the shared connection cn, with blank filters sent
' as NULL. An IzvPreglKomerc view then receives the command, the filter descriptions and the
' display flags, is started with a key built from the grouping options, and is shown for screen
' output.
Imports System.Data.SqlClient

Partial Public Class IzvKomerc
    ''' <summary>
    ''' Builds the stored-procedure call for the brand/group/article/city/customer sales breakdown
    ''' from the screen filters. It picks the report layout and title, fills the header and footer
    ''' texts, and hands everything to IzvPreglKomerc for screen or printer output.
    ''' </summary>
    Public Shared Sub BrandTopPoMes(ByVal EkranPrinter As String, _
                                    ByVal SifOrgEd As String, _
                                    ByVal KoiOrgEd As String, _
                                    ByVal DatOd As String, _
                                    ByVal DatDo As String, _
                                    ByVal BrandOd As String, _
                                    ByVal BrandDo As String, _
                                    ByVal KupOd As String, _
                                    ByVal KupDo As String, _
                                    ByVal Podred As PodreduvanjeKomerc, _
                                    ByVal KolkuZapisi As String, _
                                    ByVal Konto As String, _
                                    ByVal Grupa As String, _
                                    ByVal Podgr As String, _
                                    ByVal Lokac As String, _
                                    ByVal TipKup As String, _
                                    ByVal KomObj As KomintObjekt, _
                                    ByVal PodgCena As KojaCena, _
                                    ByVal Pakuvanje As DaNe, _
                                    ByVal Podvleci As Podvleci, _
                                    ByVal Dijagram As DaNe, _
                                    ByVal KojReport As String, _
                                    ByVal StandKol As DaNe, _
                                    ByVal ZbBrand As DaNe, _
                                    ByVal KojaGOrgEd As String, _
                                    ByVal Pod1 As String, _
                                    ByVal Pod2 As String, _
                                    ByVal Razbij As DaNe, _
                                    ByVal SoProsek As DaNe, _
                                    ByVal ArtOd As String, _
                                    ByVal ArtDo As String, _
                                    ByVal NestoPoMes As String, _
                                    ByVal KojaKolic As String, _
                                    ByVal Objekti As String, _
                                    ByVal ProcZast As DaNe, _
                                    ByVal KoiGradovi As String, _
                                    ByVal Pod3 As String, _
                                    ByVal Pod4 As String, _
                                    ByVal Pod5 As String, _
                                    ByVal SifTip As String, _
                                    ByVal Regioni As String, _
                                    ByVal PoKojDatum As String, _
                                    ByVal Drugo1 As String, _
                                    ByVal Drugo2 As String, _
                                    ByVal Drugo3 As String, _
                                    ByVal Drugo4 As String, _
                                    ByVal Drugo5 As String, _
                                    ByVal Pat As String, _
                                    ByVal IstTek As String, _
                                    ByVal sKojPer As String, _
                                    ByVal TipDokProd As String, _
                                    ByVal Pod6 As String, _
                                    ByVal Pod7 As String, _
                                    ByVal Drugo6 As String, _
                                    ByVal Drugo7 As String, _
                                    ByVal KontraPod1 As DaNe, _
                                    ByVal KontraPod2 As DaNe, _
                                    ByVal KontraPod3 As DaNe, _
                                    ByVal KontraPod4 As DaNe, _
                                    ByVal KontraPod5 As DaNe, _
                                    ByVal KontraPod6 As DaNe, _
                                    ByVal KontraPod7 As DaNe, _
                                    ByVal PoPatGrPat As DaNe, _
                                    ByVal PoBrandRov As DaNe, _
                                    ByVal GrPat As String, _
                                    ByVal PoPatRov As DaNe, _
                                    ByVal GrKup As String, _
                                    ByVal GrArt As String, _
                                    ByVal PrethBaza As DaNe, _
                                    ByVal ParalelniBazi As String, _
                                    ByVal PatOdKomintPat As DaNe, _
                                    ByVal DajFinOdobr As DaNe)
        ' The command is only assembled here. It reaches the view through PostTekRep, and nothing
        ' in this method opens the connection or executes it.
        Dim cmdIzvest As New SqlCommand
        Dim sSoProsek As String
        Dim sPoPakuvanje As String
        Dim sKomObj As String
        Dim sPoDijagram As String

        ' The procedure sort code starts as "S" and changes only to "A" for ordering by name, so
        ' @Podred receives one of those two letters.
        Dim sPodred As String = "S"
        Dim sPod1, sPod2, sPod3, sPod4, sPod5, sPod6, sPod7 As String
        Dim PoPop As String
        Dim sKojaCena As String
        Dim bZBrand As String = "B"
        Dim PoZbirenBrand As String
        Dim PoGrupaPat As String
        Dim PoRoviti As String
        Dim StandKolic As String
        Dim PrikArt As String
        Dim sPrethBaza As String
        Dim PatOdKomint As String
        Dim RazbijSostav As String
        Dim PoKomint_Kup As String
        Dim sDajFinOdobr As String
        Dim sPoNasoka As String

        ' The unit-caption block below assigns DolenXtra on every path before any footer line is
        ' appended, so the footer starts with the unit caption.
        Dim DolenXtra As String = ""
        ' PrvXtra must start as an empty string. When no header filter is set nothing else assigns
        ' it, and the PrvXtra.Trim call at the view constructor would fail on Nothing.
        Dim PrvXtra As String = ""

        Dim NazIzvest, NazProc As String

        Dim KodIzvest As String

        Dim StAkt As Greski
        Dim ObjIfc As IzvIfcKom
        Dim Pole As IzvIfc.PolinjaReport

        ' KodIzvest is the layout key handed to the view. NazIzvest becomes the command text, and
        ' NazProc is the window title. The KojReport and NestoPoMes branches below may replace any
        ' of the three.
        KodIzvest = "crBrandTopPoMes"
        NazIzvest = "sp_Brand_TopPoMes"

        NazProc = "PRODA@BA PO BRENDOVI PO MESECI"

        ' PoPop is the sort code for the view and PoKomint_Kup is passed as the orientation.
        ' sKomObj stays "K" unless objects are chosen.
        PoPop = "S"
        PoKomint_Kup = "L"
        sKomObj = "K"

        ' An exclusion code stays empty unless its KontraPod flag is Da, and an empty code is sent
        ' as NULL in @KFPod1 to @KFPod7.
        sPod1 = ""
        sPod2 = ""
        sPod3 = ""
        sPod4 = ""
        sPod5 = ""
        sPod6 = ""
        sPod7 = ""

        ' PoGrupaPat and PrikArt go to the procedure as "N" unless changed. sPoNasoka stays empty
        ' on the ordinary path and later records "4PBA" or "4D", which gates parameters and the
        ' start call. The two key suffixes stay empty unless their options are Da, so the default
        ' start key is empty.
        PoGrupaPat = "N"
        PrikArt = "N"
        sPoNasoka = ""
        PoZbirenBrand = ""
        PoRoviti = ""
        ' "X" means the current database. Only "K" causes @PrethBazaOd to be sent.
        sPrethBaza = "X"
        ' Unlike the other flags, this one always carries "D" or "N", never NULL.
        PatOdKomint = Konv.ObjVoStr(IIf(PatOdKomintPat = DaNe.Da, "D", "N"))
        ' Financial approvals default to off. Only "D" adds both a footer line and the
        ' @DajFinOdobr parameter.
        sDajFinOdobr = "N"

        ' ObjIfc serves only the configured caption lookups for the brand range below.
        ObjIfc = New IzvIfcKom

        ' The report layout follows the period: "W" weekly, "D" daily, anything else keeps the
        ' monthly layout.
        If KojReport = "BrandTopPoMes" Then
            ' Outside "4D" sKojPer is also sent unchanged as @PoDenNed, so layout and procedure
            ' see the same code. For example, "W" gives layout crBrandTopPoNed and @PoDenNed "W".
            If sKojPer = "W" Then
                KodIzvest = "crBrandTopPoNed"
            ElseIf sKojPer = "D" Then
                KodIzvest = "crBrandTopPoDen"
            End If


            ' Only the title changes here. An unlisted code keeps the brand-by-month title and is
            ' still sent on as @PoZbirenBrand.
            If NestoPoMes = "B" Then
                NazProc = "PRODA@BA PO BRENDOVI PO MESECI"
            ElseIf NestoPoMes = "Z" Then
                NazProc = "PRODA@BA PO ZBIRNI BRENDOVI PO MESECI"
            ElseIf NestoPoMes = "G" Then
                NazProc = "PRODA@BA PO GRUPI PO MESECI"
            ElseIf NestoPoMes = "P" Then
                NazProc = "PRODA@BA PO PODGRUPI PO MESECI"
            ElseIf NestoPoMes = "A" Then
                NazProc = "PRODA@BA PO ARTIKLI PO MESECI"
            ElseIf NestoPoMes = "M" Then
                NazProc = "PRODA@BA PO GRADOVI PO MESECI"
            ElseIf NestoPoMes = "K" Then
                NazProc = "PRODA@BA PO KOMINTENTI PO MESECI"
            ElseIf NestoPoMes = "4" Then
                NazProc = "PRODA@BA PO PODELBA NA ARTIKLI 4"
            ElseIf NestoPoMes = "H" Then
                NazProc = "PRODA@BA PO KATEGORII NA ARTIKLI"
            ElseIf NestoPoMes = "4PBA" Then
                ' "4PBA" keeps the monthly procedure but switches to layout crBrandTop4 with
                ' article display on. It also collapses NestoPoMes to "B", so @PoZbirenBrand
                ' receives "B" while the mode itself survives in sPoNasoka.
                NazProc = "PRODA@BA"
                KodIzvest = "crBrandTop4"
                PrikArt = "D"
                NestoPoMes = "B"
                sPoNasoka = "4PBA"
            ElseIf NestoPoMes = "4D" Then
                ' "4D" calls a different procedure. Later, @PoDenNed, @PoPat_GrPat, @GrPat,
                ' @Komint_Kobj, @PoZbirenBrand, @SoBKolic_Tez, @PrikArt, @PrethBazaOd,
                ' @ParalenliBazi and @PatOdKomintPat are not added for it.
                NazProc = "PRODA@BA"
                KodIzvest = "crBrandTop4Datum"
                NestoPoMes = "B"
                sPoNasoka = "4D"
                NazIzvest = "sp_Prod_PoDok_PoBrend_Rovita"
                ' From here sKojPer holds the quantity code, not a period. With KojaKolic "B" the
                ' view gets Prikazi("B") and a start key beginning with "B", and the footer shows
                ' the value caption instead of brand units.
                sKojPer = KojaKolic
                ' Clearing ParalelniBazi drops the parallel-database footer line, and the matching
                ' parameter is skipped in this mode anyway.
                ParalelniBazi = ""
            End If


        ElseIf KojReport = "BrandTopPod2" Then
            ' This layout keeps the monthly procedure name, and its title and layout ignore
            ' sKojPer and NestoPoMes. NestoPoMes is still sent as @PoZbirenBrand. A KojReport
            ' matching neither name keeps every default and, like this one, gets no period or
            ' route-group parameters.
            KodIzvest = "crBrandTopPod2"
            NazProc = "PRODA@BA PO TIPOVI NA KANALI"
        End If
        ' Sorting by name sets both the procedure sort flag and the view sort to "A". Otherwise
        ' both stay "S".
        If Podred = PodreduvanjeKomerc.PoIme Then
            sPodred = "A"
            PoPop = "A"
        End If
        ' These five flags start as "N" and become "D" only for DaNe.Da. Packaging, diagram,
        ' standard quantity and average go only to the view's BrandTopPoMes call. RazbijSostav
        ' also goes to @RazbijSostav and to the description list.
        sPoPakuvanje = "N"
        StandKolic = "N"
        sPoDijagram = "N"
        RazbijSostav = "N"
        sSoProsek = "N"

        If Dijagram = DaNe.Da Then
            sPoDijagram = "D"
        End If
        If StandKol = DaNe.Da Then
            StandKolic = "D"
        End If
        If SoProsek = DaNe.Da Then
            sSoProsek = "D"
        End If
        If Razbij = DaNe.Da Then
            RazbijSostav = "D"
        End If
        ' Any KomObj other than Objekt leaves "K", and the code reaches @Komint_Kobj only outside
        ' "4D".
        If KomObj = KomintObjekt.Objekt Then
            sKomObj = "O"
        End If

        ' The KontraPod flags feed the @KFPod parameters and, through PopolniOpisi, the
        ' descriptions. KontraPod6 and KontraPod7 also choose the "bez" prefix directly in the
        ' footer block below.
        If KontraPod1 = DaNe.Da Then
            sPod1 = "D"
        End If
        If KontraPod2 = DaNe.Da Then
            sPod2 = "D"
        End If
        If KontraPod3 = DaNe.Da Then
            sPod3 = "D"
        End If
        If KontraPod4 = DaNe.Da Then
            sPod4 = "D"
        End If
        If KontraPod5 = DaNe.Da Then
            sPod5 = "D"
        End If
        If KontraPod6 = DaNe.Da Then
            sPod6 = "D"
        End If
        If KontraPod7 = DaNe.Da Then
            sPod7 = "D"
        End If

        ' Packaging chosen here can still be forced on by the route-group option that follows, but
        ' never switched off.
        If Pakuvanje = DaNe.Da Then
            sPoPakuvanje = "D"
        End If

        ' For "BrandTopPoMes", grouping by route group forces packaging on even when Pakuvanje is
        ' Ne.
        If KojReport = "BrandTopPoMes" Then
            If PoPatGrPat = DaNe.Da Then
                PoGrupaPat = "D"
                sPoPakuvanje = "D"
            End If
        End If


        ' PoZbirenBrand and PoRoviti are suffixes for the key passed to Startuvaj. With both set
        ' the key is "BrendPat". In "4D" with KojaKolic "T" and only the brand flag it is
        ' "TBrend".
        If PoBrandRov = DaNe.Da Then
            PoZbirenBrand = "Brend"
        End If


        If PoPatRov = DaNe.Da Then
            PoRoviti = "Pat"
        End If


        ' PrethBaza changes the command only outside "4D", where @PrethBazaOd is then added with
        ' "K".
        If PrethBaza = DaNe.Da Then
            sPrethBaza = "K"
        End If


        ' Price code sent to the view: Krajna 1, SoRabat 2, Osnovna 3, DeviznaNPS 4. Any other
        ' value leaves sKojaCena as Nothing.
        If PodgCena = KojaCena.Krajna Then
            sKojaCena = "1"
        ElseIf PodgCena = KojaCena.Osnovna Then
            sKojaCena = "3"
        ElseIf PodgCena = KojaCena.SoRabat Then
            sKojaCena = "2"
        ElseIf PodgCena = KojaCena.DeviznaNPS Then
            sKojaCena = "4"
        End If

        If DajFinOdobr = DaNe.Da Then
            sDajFinOdobr = "D"
        End If

        ' Footer unit caption follows KojaKolic: "B" means brand units, or value in "4D"; "T"
        ' means kilograms; anything else, including empty, means pieces.
        If KojaKolic = "B" Then
            If sPoNasoka = "4D" Then
                DolenXtra = "Vrednost"
            Else
                DolenXtra = "Koli~ina vo Brend edinici"
            End If
        ElseIf KojaKolic = "T" Then
            DolenXtra = "Koli~ina vo Kgr"
        Else
            DolenXtra = "Koli~ina vo par~iwa"

        End If

        ' The account line is added only when the lookup finds the customer. StAkt receives the
        ' lookup status and is not checked here.
        If Konto <> "" Then
            ' Only a code that Podigni finds with the existing-record option adds a footer line.
            ' With pieces as the unit and a found account, the footer becomes the unit caption, a
            ' line break, then the account code, a space and ImeKup. @Kto is sent with Konto
            ' whether or not this lookup succeeds.
            Dim poKonto As New BazaKomint
            If poKonto.Podigni(Konto, PodigniOpcii.Postoecki, StAkt) Then
                DolenXtra = DolenXtra & vbCrLf & Konto & " " & poKonto.ImeKup
            End If
        End If


        ' Header text for the brand range uses the captions configured for kkBrandOd/kkBrandDo
        ' when present. Otherwise BrandOd "10" with BrandDo "" gives "Brendovi od 10 do ".
        If BrandOd <> "" Or BrandDo <> "" Then
            ' Pole is shared by both caption lookups, and its Tekst is used only when the matching
            ' lookup returns True. The two halves fall back independently: BrandOd "" and BrandDo
            ' "25" without configured captions give "Brendovi od  do 25".
            If ObjIfc.NajdiPoleReportIma("kkBrandOd", Pole) Then
                PrvXtra = Pole.Tekst & BrandOd
            Else
                PrvXtra = "Brendovi od " & BrandOd
            End If

            If ObjIfc.NajdiPoleReportIma("kkBrandDo", Pole) Then
                PrvXtra = PrvXtra & Pole.Tekst & BrandDo
            Else
                PrvXtra = PrvXtra & " do " & BrandDo
            End If
        End If


        ' The "bez" prefix marks an excluded value when the matching KontraPod flag is set. A code
        ' that is not found adds no line.
        If Pod6 <> "" Then
            ' Pod6 and Pod7 get footer lines here. The PopolniOpisi call below receives Pod1 to
            ' Pod5 with their flags but not these two. Their codes are also sent as @Pod6 and
            ' @Pod7.
            Dim poXKom6 As New BazaKDrugo6
            If poXKom6.Podigni(Pod6, PodigniOpcii.Postoecki, StAkt) Then
                If KontraPod6 = DaNe.Da Then
                    DolenXtra = DolenXtra & vbCrLf & "bez " & Pod6 & "  " & poXKom6.Ime
                Else
                    DolenXtra = DolenXtra & vbCrLf & Pod6 & "  " & poXKom6.Ime
                End If
            End If
        End If

        If Pod7 <> "" Then
            Dim poXKom7 As New BazaKDrugo7
            If poXKom7.Podigni(Pod7, PodigniOpcii.Postoecki, StAkt) Then
                If KontraPod7 = DaNe.Da Then
                    DolenXtra = DolenXtra & vbCrLf & "bez " & Pod7 & "  " & poXKom7.Ime
                Else
                    DolenXtra = DolenXtra & vbCrLf & Pod7 & "  " & poXKom7.Ime
                End If
            End If
        End If

        ' The same lookup class serves several tables, and KoeDrugo selects which one before
        ' Podigni.
        If Drugo6 <> "" Then
            Dim poXKom6 As New BazaDrugoX
            poXKom6.KoeDrugo = "6"
            If poXKom6.Podigni(Drugo6, PodigniOpcii.Postoecki, StAkt) Then
                ' Drugo6 and Drugo7 are described here in the header. PopolniOpisi takes only
                ' Drugo1 to Drugo5, and both codes are also sent as @Drugo6 and @Drugo7.
                PrvXtra = PrvXtra & vbCrLf & Drugo6 & " " & poXKom6.Ime
            End If
        End If

        If Drugo7 <> "" Then
            Dim poXKom7 As New BazaDrugoX
            poXKom7.KoeDrugo = "7"
            If poXKom7.Podigni(Drugo7, PodigniOpcii.Postoecki, StAkt) Then
                PrvXtra = PrvXtra & vbCrLf & Drugo7 & " " & poXKom7.Ime
            End If
        End If

        If GrPat.Trim <> "" Then
            Dim poGrpPpat As New BazaGrPat
            ' The route-group name joins the header only for a found code. The trimmed test means
            ' whitespace-only input adds no line.
            If poGrpPpat.Podigni(GrPat, PodigniOpcii.Postoecki, StAkt) Then
                PrvXtra = PrvXtra & vbCrLf & GrPat & " " & poGrpPpat.ImeGrPat
            End If
        End If

        ' Customer and article group lists are shown as raw text without lookups, and the same
        ' text is sent as @GrKup and @GrArt.
        If GrKup <> "" Then
            PrvXtra = PrvXtra & vbCrLf & "Grupi na Komintenti-Objekti: " & GrKup
        End If

        If GrArt <> "" Then
            PrvXtra = PrvXtra & vbCrLf & "Grupi na Artikli: " & GrArt
        End If

        If ParalelniBazi <> "" Then
            ' Quotes are removed only for the footer text. @ParalenliBazi receives the string as
            ' given.
            DolenXtra = DolenXtra & vbCrLf & "Paralaleni bazi: " & Replace(ParalelniBazi, "'", "")
        End If

        If sDajFinOdobr = "D" Then
            DolenXtra = DolenXtra & vbCrLf & "So finansiski odobrenija"
        End If

        ' cn and TekOpc are shared state outside this method. The command uses that connection and
        ' the TimeOutOgromen setting, which CommandTimeout reads as seconds.
        With cmdIzvest
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            ' NazIzvest is final at this point: "4D" targets its own procedure, and every other
            ' path targets sp_Brand_TopPoMes.
            .CommandText = NazIzvest


            ' Period, route-group flag and route group go only to the "BrandTopPoMes" path outside
            ' "4D". "BrandTopPod2" calls the same procedure without them.
            If KojReport = "BrandTopPoMes" Then
                If sPoNasoka <> "4D" Then
                    ' The period code goes through exactly as given, and route grouping is sent as
                    ' "D" or "N".
                    .Parameters.Add(New SqlClient.SqlParameter("@PoDenNed", sKojPer))
                    .Parameters.Add(New SqlClient.SqlParameter("@PoPat_GrPat", PoGrupaPat))

                    If GrPat = "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@GrPat", DBNull.Value))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@GrPat", GrPat))
                    End If

                End If
            End If


            ' Empty text filters throughout are sent as NULL rather than as an empty string or
            ' zero.
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                ' SqlParameter infers the SQL type from the value's .NET type. Converted codes
                ' therefore reach the procedure as numbers, while text filters such as KoiOrgEd
                ' reach it as strings.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
            End If

            If KoiOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", KoiOrgEd))
            End If

            ' Pod1 to Pod7 are sent as numbers. Whether each code is included or excluded is
            ' carried separately by @KFPod1 to @KFPod7.
            If Pod1 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod1", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod1", Konv.TxtVoInt16(Pod1)))
            End If

            If Pod2 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod2", Konv.TxtVoInt16(Pod2)))
            End If

            If Pod3 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod3", Konv.TxtVoInt16(Pod3)))
            End If

            If Pod4 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod4", Konv.TxtVoInt16(Pod4)))
            End If

            If Pod5 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod5", Konv.TxtVoInt16(Pod5)))
            End If
            If Pod6 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod6", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod6", Konv.TxtVoInt16(Pod6)))
            End If
            If Pod7 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod7", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod7", Konv.TxtVoInt16(Pod7)))
            End If

            ' Exclusion flags are sent only as "D". A cleared flag goes as NULL, never "N".
            If sPod1 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod1", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod1", sPod1))
            End If

            If sPod2 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod2", sPod2))
            End If

            If sPod3 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod3", sPod3))
            End If
            If sPod4 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod4", sPod4))
            End If
            If sPod5 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod5", sPod5))
            End If
            If sPod6 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod6", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod6", sPod6))
            End If
            If sPod7 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod7", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KFPod7", sPod7))
            End If

            ' Drugo1 to Drugo7 go through ObjVoInt rather than the TxtVoInt16 conversion used for
            ' the Pod codes.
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
            If Drugo6 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo6", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo6", Konv.ObjVoInt(Drugo6)))
            End If
            If Drugo7 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo7", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo7", Konv.ObjVoInt(Drugo7)))
            End If

            If SifTip = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", Konv.TxtVoInt16(SifTip)))
            End If

            ' Article bounds stay text, unlike the numeric brand bounds further down, and an empty
            ' bound becomes NULL on its own.
            If ArtOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", ArtOd))
            End If

            If ArtDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", ArtDo))
            End If

            If DatOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value))
            Else
                ' Convert.ToDateTime parses with the current culture and throws FormatException on
                ' text it cannot read.
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            End If
            ' DatDo follows the same parsing and NULL rules as DatOd. The two are checked
            ' independently, so either bound may be NULL while the other is set.
            If DatDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            End If

            ' @PoKojDatum is sent as given with no empty-to-NULL step, like @KomercKako and
            ' @SoBKolic_Tez.
            .Parameters.Add(New SqlClient.SqlParameter("@PoKojDatum", PoKojDatum))

            ' Brand bounds are tested by numeric value, not by empty text, so "0" or any text
            ' converting to 0 is sent as NULL, the same as a blank field.
            If Konv.TxtVoInt(BrandOd) = 0 Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand_Od", Konv.TxtVoInt16(BrandOd)))
            End If

            If Konv.TxtVoInt(BrandDo) = 0 Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand_Do", Konv.TxtVoInt16(BrandDo)))
            End If

            ' Customer bounds go as text. KupOd and KupDo are also passed to PopolniOpisi for the
            ' descriptions.
            If KupOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", KupOd))
            End If

            If KupDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", KupDo))
            End If

            If sPodred = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Podred", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Podred", sPodred))
            End If

            ' A record count that converts to 0 is sent as NULL.
            If Konv.TxtVoInt(KolkuZapisi) = 0 Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kolku", DBNull.Value))
            Else
                ' For example, "20" sends 20, while "" or "0" converts to 0 and goes as NULL.
                .Parameters.Add(New SqlClient.SqlParameter("@Kolku", Konv.TxtVoInt(KolkuZapisi)))
            End If

            If Konto = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", Konto))
            End If

            ' Group, subgroup, location and customer type are passed as the text given, without
            ' conversion.
            If Grupa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Grupa))
            End If
            If Podgr = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podgr))
            End If

            If Lokac = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lokac))
            End If

            If TipKup = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Tipkup", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Tipkup", TipKup))
            End If

            ' For "4D" none of these parameters are sent. SqlClient binds stored-procedure
            ' parameters by name, so order does not matter, but every name added must exist in the
            ' procedure being called.
            If sPoNasoka <> "4D" Then

                If sKomObj = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Komint_Kobj", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Komint_Kobj", sKomObj))
                End If


                ' bZBrand is set to "B" and never changed, so this always sends NestoPoMes, after
                ' the "4PBA"/"4D" rewrite above.
                If bZBrand = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@PoZbirenBrand", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@PoZbirenBrand", NestoPoMes))
                End If

                ' KojaKolic drives both this parameter and the footer unit caption, so the
                ' procedure and the caption use the same code.
                .Parameters.Add(New SqlClient.SqlParameter("@SoBKolic_Tez", KojaKolic))
                ' PrikArt is "D" only in "4PBA".
                .Parameters.Add(New SqlClient.SqlParameter("@PrikArt", PrikArt))
                ' @PrethBazaOd is added only when the previous database is chosen. Otherwise the
                ' parameter is omitted, not sent as NULL.
                If sPrethBaza = "K" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@PrethBazaOd", sPrethBaza))
                End If

                If ParalelniBazi = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@ParalenliBazi", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@ParalenliBazi", ParalelniBazi))
                End If

                .Parameters.Add(New SqlClient.SqlParameter("@PatOdKomintPat", PatOdKomint))

            End If

            ' @RazbijSostav is added in every mode, including "4D", as "D" or "N".
            .Parameters.Add(New SqlClient.SqlParameter("@RazbijSostav", RazbijSostav))

            ' Objects, cities and regions are passed as the text given, with empty ones sent as
            ' NULL.
            If Objekti = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", Objekti))
            End If
            If KoiGradovi = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Grad", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Grad", KoiGradovi))
            End If
            If Regioni = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", Regioni))
            End If

            ' The route code goes through ObjVoInt, like the Drugo codes.
            If Pat = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
            End If

            .Parameters.Add(New SqlClient.SqlParameter("@KomercKako", IstTek))
            ' IIf evaluates both branches and returns Object, so an empty TipDokProd gives
            ' DBNull.Value and any other text is sent as is.
            .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", IIf(TipDokProd = "", DBNull.Value, TipDokProd)))

            If GrKup = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@GrKup", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@GrKup", GrKup))
            End If

            If GrArt = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@GrArt", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@GrArt", GrArt))
            End If

            ' @DajFinOdobr is added only when financial approvals are requested, never as "N".
            If sDajFinOdobr = "D" Then
                .Parameters.Add(New SqlClient.SqlParameter("@DajFinOdobr", sDajFinOdobr))
            End If

        End With

        ' Both extra texts are trimmed because every added line starts with vbCrLf. When the first
        ' part is empty, the text would otherwise begin with a line break.
        Dim frmPrikaz As New IzvPreglKomerc(KodIzvest, NazIzvest, NazProc, DolenXtra.Trim, PrvXtra.Trim)
        ' The view is marked as having flag descriptions. FlaOp, filled by PopolniOpisi, is
        ' assigned to it after that call.
        frmPrikaz.ImaFlaOpisi = True
        Dim FlagoviOpisi As New IzvPreglOpisi
        Dim FlaOp() As String
        ' Positional list: a shifted argument silently fills the wrong filter description, so
        ' count carefully when adding one. FlaOp is read back after the call.
        FlagoviOpisi.PopolniOpisi(SifOrgEd, KoiOrgEd, "", DatOd, DatDo, "", "", "", "", "", "", ArtOd, ArtDo, _
        "", DaNe.Ne, KupOd, DaNe.Ne, KupDo, DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podgr, DaNe.Ne, "", TipKup, _
        DaNe.Ne, "", "", "", TipDokProd, "", "", "", "", DaNe.Ne, "", Pod1, KontraPod1, "", Pod2, KontraPod2, "", _
        Pod3, KontraPod3, "", Pod4, KontraPod4, "", Pod5, KontraPod5, "", "", DaNe.Ne, "", Pat, DaNe.Ne, "", Lokac, DaNe.Ne, "", _
        DaNe.Ne, "", DaNe.Ne, KoiGradovi, "", DaNe.Ne, Regioni, Drugo1, DaNe.Ne, "", Drugo2, DaNe.Ne, "", Drugo3, _
        DaNe.Ne, "", Drugo4, DaNe.Ne, "", Drugo5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", _
        RazbijSostav, PoKojDatum, IstTek, "", "", sKojaCena, Objekti, "", "", DaNe.Ne, "", FlaOp, "", "")
        frmPrikaz.FlaOpisi = FlaOp
        ' The window title matches the title already given to the constructor.
        frmPrikaz.Text = NazProc
        ' The output target is passed as given. Startuvaj runs for every value, and only the final
        ' Show depends on it.
        frmPrikaz.OutPutNa = EkranPrinter
        ' PoKomint_Kup is always "L" in this method.
        frmPrikaz.Orientacija = PoKomint_Kup

        ' The command is handed over with every parameter already added, ahead of the display
        ' settings and the start call.
        frmPrikaz.PostTekRep(cmdIzvest)


        ' Display-only settings go to the view here: price code, packaging, sort order, diagram,
        ' standard quantity and average flags, the procedure name, and ProcZast as the DaNe value.
        frmPrikaz.BrandTopPoMes(sKojaCena, sPoPakuvanje, PoPop, sPoDijagram, StandKolic, sSoProsek, NazIzvest, sKojaCena, ProcZast)
        ' Both "4" modes pass the period code to the view before starting it and prefix it to the
        ' start key.
        If sPoNasoka = "4PBA" Or sPoNasoka = "4D" Then
            frmPrikaz.Prikazi(sKojPer)
            frmPrikaz.Startuvaj(sKojPer & PoZbirenBrand & PoRoviti)
        Else
            ' On the ordinary path the key is just the two suffixes. Only the route option gives
            ' "Pat", only the brand option gives "Brend", and neither gives an empty key.
            frmPrikaz.Startuvaj(PoZbirenBrand & PoRoviti)
        End If


        ' The form is shown only for output "E" or "G".
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmPrikaz.Show()
        End If

    End Sub


End Class
