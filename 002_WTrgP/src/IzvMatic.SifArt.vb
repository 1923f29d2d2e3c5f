' Builds and launches the article catalogue report. Yes/no options become "D"/"N" strings, and the
' report kind and auto flag pick the stored procedure, template and page orientation. A SqlCommand
' is then filled with filter parameters whose names depend on the chosen procedure, and handed to
' an IzvPreglMatic form. One form method, picked by kind, runs next; a non-auto Standarden report
' also gets a bar-code subreport command. Startuvaj is called only after all commands are posted,
' and Show comes last.
Imports WTrgP.Konv

Partial Public Class IzvMatic

    ' *********************************************************************************
    ' ****** Matrica za selekcija na podatoci ( Roba )
    ' *********************************************************************************
    ' ------------------------------------------------------------------------
    ' Procedura za Sifrarnik na Artikli
    ' EkranPrinter - dali ke bide na ekran ili na printer
    ' ArtOd, ArtDo - opseg sifri za artikli
    ' Podr - podreduvanje ( po soodvetna kolona )
    ' Komint - Sifra komintent
    ' Gr - Sifra grupa
    ' Podg - Sifra podgrupa
    ' Brand - Sifra Brand
    ' Tarifa - Sifra tarifa
    ' DaliStandarden - Dali e standarden ili specijalen ( drug ) Izvestaj
    ' BrTxt, BrDB - za podredeni rep.
    ' sGroupBy - Group by izraz
    ' DaliAvto - Da ili Ne
    ' KojAvto - Koj avto katart, momentalen ili definiran
    ' PrikCena - Da li ke ja prikazuva cenata
    ' DatDodOd - prikaz na dadeni od
    ' DatDodDo - prikaz na dadeni do
    ' DatIzmOd - prikaz na izmeneti od
    ' DatIzmDo - prikaz na izmeneti do
    ' PrikBarKod - prikaz na bar kod i proizvoditel
    ' PocnuvaSo = Site artikli cija Sifra pocnuva so 
    ' KolkuMesta = prvite KOLKU MESTA da se proveruvaat
    ' Lok - Lokacija
    ' SifDiv - formacija ( sifra Div )
    ' AktArt - aktivnost na artiklot
    ' SlikaPrik  , Da ako treba da prikazuva slika
    Public Shared Sub SifArt(ByVal EkranPrinter As String, _
                    ByVal ArtOd As String, ByVal ArtDo As String, _
                    ByVal Podr As PodreduvanjeArtikli, _
                    ByVal Komint As String, ByVal Gr As String, _
                    ByVal Podg As String, ByVal Brand As String, ByVal Tarifa As String, ByVal CelString As String, _
                    ByVal DaliStandarden As KakovReport, ByVal BrTxt As Integer, ByVal BrDB As Integer, ByVal sGroupBy As String, _
                    ByVal DaliAvto As DaNe, ByVal KojAvto As PodreduvanjeArtikli, _
                    ByVal PrikCena As DaNe, ByVal DatDodOd As String, ByVal DatDodDo As String, _
                    ByVal DatIzmOd As String, ByVal DatIzmDo As String, _
                    ByVal PrikBarKod As DaNe, ByVal PrikSiteBarKod As DaNe, ByVal PocnuvaSo As DaNe, ByVal KolkuMesta As String, _
                    ByVal Lok As String, ByVal SifDiv As String, ByVal AktArt As String, ByVal SlikaPrik As Boolean, _
                    ByVal PrikHier As String, ByVal VoPDA As String, _
                    ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, _
                    ByVal Drugo4 As String, ByVal Drugo5 As String, ByVal Drugo6 As String, ByVal Drugo7 As String, _
                    ByVal wSezonski As String, ByVal wPromotiven As String, _
                    ByVal wIzlistan As String, ByVal wIzlistanOd As Date, ByVal wIzlistanDo As Date)

        Dim cmd As New SqlClient.SqlCommand
        Dim frmMatic As IzvPreglMatic
        Dim Naslov As String
        Dim Info1 As String
        Dim Info2 As String
        Dim PrintFile As String = "crPrKatart"
        Dim DoDatum As String
        Dim FiltersText As String
        ' The trimmed setting is appended to the base procedure name, so a setting of "2" would
        ' make the default procedure sp_Katart_Pregled2. The Detalen and auto branches below
        ' replace the name entirely, so the suffix reaches only the other kinds.
        Dim ImeGrupp As String = TekParam.ZemiStr("sifr_tip_auto").Trim
        Dim ProcName As String = "sp_Katart_Pregled" + ImeGrupp
        Naslov = "PREGLED NA [IFROVNIK NA ARTIKLI"
        Dim strPodr As String = "Sifra"
        Dim strOrient As String = "P" ' "L" = landscape, "P" = portrait
        Info1 = ""
        Info2 = ""
        DoDatum = ""
        FiltersText = ""
        ' These "D"/"N" strings are what the form methods take, and each defaults to "N". Pocnuva
        ' goes to the form, while the SQL parameters below test PocnuvaSo directly.
        Dim PrikCenaAli As String = "N"
        Dim PrikBarAli As String = "N"
        Dim PrikSiteBar As String = "N"
        Dim Pocnuva As String = "N"
        Dim cmdStart As SqlClient.SqlCommand
        Dim PomPrintFile As String

        If PrikCena = DaNe.Da Then
            PrikCenaAli = "D"
        End If

        If PrikBarKod = DaNe.Da Then
            PrikBarAli = "D"
        End If

        If PrikSiteBarKod = DaNe.Da Then
            PrikSiteBar = "D"
        End If

        If PocnuvaSo = DaNe.Da Then
            Pocnuva = "D"
        End If

        ' When the privilege check returns anything other than "N", a Detalen request is
        ' downgraded to Standarden before anything else reads DaliStandarden. The downgraded
        ' report then uses the Standarden template, procedure, parameter names, form method and
        ' bar-code subreport.
        If TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) <> "N" Then
            If DaliStandarden = KakovReport.Detalen Then
                DaliStandarden = KakovReport.Standarden
            End If
        End If

        ' Both dynamic kinds print landscape; Detalen prints portrait and also swaps in its own
        ' procedure. Any other kind keeps crPrKatart, portrait and the suffixed default procedure
        ' set above.
        If DaliStandarden = KakovReport.Dinamicki Then
            PrintFile = "crPrKatartDinam"
            strOrient = "L"
        ElseIf DaliStandarden = KakovReport.DinamickiGrupiran Then
            PrintFile = "crPrKatartDinamGroup"
            strOrient = "L"
        ElseIf DaliStandarden = KakovReport.Detalen Then
            PrintFile = "crPrKatartStrana"
            strOrient = "P"
            ProcName = "sp_Pregl_Artikli"
        End If

        ' The auto flag overrides template and procedure whatever the kind, but leaves the
        ' orientation already chosen. For example, Dinamicki with DaliAvto = Da runs
        ' sp_AvtoKatartPregled into crPrKatartAvto in landscape.
        If DaliAvto = DaNe.Da Then
            ProcName = "sp_AvtoKatartPregled"
            PrintFile = "crPrKatartAvto"
        End If

        ' Maps the ordering choice to the text the procedures take as @Podred. PoProizvoditel
        ' sends "ASIFRA". A value not listed here leaves the initial "Sifra".
        If Podr = PodreduvanjeArtikli.PoBrend Then
            strPodr = "BRAND"
        ElseIf Podr = PodreduvanjeArtikli.PoGrupa Then
            strPodr = "GRUPA"
        ElseIf Podr = PodreduvanjeArtikli.PoIme Then
            strPodr = "IME"
        ElseIf Podr = PodreduvanjeArtikli.PoPodgrupa Then
            strPodr = "PODGRUPA"
        ElseIf Podr = PodreduvanjeArtikli.PoSifra Then
            strPodr = "SIFRA"
        ElseIf Podr = PodreduvanjeArtikli.PoProizvoditel Then
            strPodr = "ASIFRA"
        End If

        ' The arguments are positional, with only the article range, group, subgroup, partner and
        ' brand filled. sInfo is read only after these two calls, so they must stay ahead of the
        ' reads of sInfo(0), sInfo(1) and sInfo(3).
        DajKoment("", "", "", "", "", ArtOd, ArtDo, "", _
        "", "", Gr, Podg, Komint, Brand, "", "", "", "", "", "", "")
        PolniKoment(Koment)

        Info1 = sInfo(0)
        Info2 = sInfo(1)


        ' If either bound of a date range is given, both bounds are formatted, the empty one
        ' included. Only the "added" line ends with a line break, so a report filtered only by
        ' modification date gets a single line with no leading break.
        If DatDodOd <> "" Or DatDodDo <> "" Then

            DoDatum = "dodadeni od " + DateTimeVoDat(DatDodOd) + " do " + DateTimeVoDat(DatDodDo) + vbCrLf

        End If

        If DatIzmOd <> "" Or DatIzmDo <> "" Then

            DoDatum = DoDatum + "izmeneti od " + DateTimeVoDat(DatIzmOd) + " do " + DateTimeVoDat(DatIzmDo)

        End If

        FiltersText = sInfo(3)

        ' All three parameter layouts below share this connection, the long timeout and the
        ' stored-procedure command type. Parameter names must match the procedure chosen above,
        ' and SqlClient binds them by name.
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = ProcName

            ' There are three layouts. Non-auto reports other than Detalen use @Od/@Do, Detalen
            ' uses @Sifra_Art_Od/@Sifra_Art_Do, and auto reports use @Sif_Art_Od/@Sif_Art_Do with
            ' no date, division or activity filters.
            If DaliAvto = DaNe.Ne Then

                If DaliStandarden <> KakovReport.Detalen Then
                    ' An empty filter is sent as DBNull rather than as an empty string. The same
                    ' pattern is used for every optional filter in this method.
                    If ArtOd <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Od", ArtOd))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Od", DBNull.Value))
                    End If

                    If ArtDo <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Do", ArtDo))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Do", DBNull.Value))
                    End If
                    ' Convert.ToDateTime parses the text with the current culture. A non-empty
                    ' string it cannot read throws FormatException here, before any form is
                    ' created.
                    If DatDodOd <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@DatDodOd", System.Convert.ToDateTime(DatDodOd)))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@DatDodOd", DBNull.Value))
                    End If

                    If DatDodDo <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@DatDodDo", System.Convert.ToDateTime(DatDodDo)))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@DatDodDo", DBNull.Value))
                    End If

                    If DatIzmOd <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@DatIzmOd", System.Convert.ToDateTime(DatIzmOd)))

                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@DatIzmOd", DBNull.Value))
                    End If
                    If DatIzmDo <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@DatIzmDo", System.Convert.ToDateTime(DatIzmDo)))

                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@DatIzmDo", DBNull.Value))
                    End If
                    ' The prefix mode sends three parameters, including KolkuMesta as the raw
                    ' string. The Detalen layout below sends only @SoPodgrupi for the same option.
                    If PocnuvaSo = DaNe.Da Then

                        .Parameters.Add(New SqlClient.SqlParameter("@SoPodgrupi", "D"))
                        .Parameters.Add(New SqlClient.SqlParameter("@PocnuvaSo", "D"))
                        .Parameters.Add(New SqlClient.SqlParameter("@KolkuMesta", KolkuMesta))
                    End If

                Else
                    If ArtOd <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", ArtOd))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", DBNull.Value))
                    End If

                    If ArtDo <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", ArtDo))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", DBNull.Value))
                    End If
                    If DatDodOd <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@DatDodOd", System.Convert.ToDateTime(DatDodOd)))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@DatDodOd", DBNull.Value))
                    End If

                    If DatDodDo <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@DatDodDo", System.Convert.ToDateTime(DatDodDo)))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@DatDodDo", DBNull.Value))
                    End If

                    If DatIzmOd <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@DatIzmOd", System.Convert.ToDateTime(DatIzmOd)))

                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@DatIzmOd", DBNull.Value))
                    End If
                    If DatIzmDo <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@DatIzmDo", System.Convert.ToDateTime(DatIzmDo)))

                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@DatIzmDo", DBNull.Value))
                    End If
                    If PocnuvaSo = DaNe.Da Then

                        .Parameters.Add(New SqlClient.SqlParameter("@SoPodgrupi", "D"))
                    End If

                End If
                ' The division and activity filters apply to both non-auto layouts. The division
                ' code is converted with ObjVoInt before it is sent.
                If SifDiv <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", ObjVoInt(SifDiv)))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", DBNull.Value))

                End If
                If AktArt <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Aktiven", AktArt))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Aktiven", DBNull.Value))

                End If

                ' Unlike the filters above, these parameters are added only when set. When one is
                ' left out, SQL Server uses that parameter's default in the procedure.
                If SlikaPrik Then
                    .Parameters.Add(New SqlClient.SqlParameter("@SlikaPrik", "D"))
                End If

                If wSezonski <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sezonski", wSezonski))
                End If
                If wPromotiven <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Promotiven", wPromotiven))
                End If
                ' The listing date range is attached only when wIzlistan is exactly "D". The two
                ' Date values are sent as they are, with no empty check.
                If wIzlistan <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Izlistan", wIzlistan))
                    If wIzlistan = "D" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Datum_Izlistan_Od", wIzlistanOd))
                        .Parameters.Add(New SqlClient.SqlParameter("@Datum_Izlistan_Do", wIzlistanDo))

                    End If

                End If
            Else
                ' The auto procedure receives only the article range here, plus the common
                ' parameters added after this block.
                If ArtOd <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sif_Art_Od", ArtOd))

                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sif_Art_Od", DBNull.Value))
                End If
                If ArtDo <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sif_Art_Do", ArtDo))

                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sif_Art_Do", DBNull.Value))
                End If

            End If

            ' Everything from here to the end of the With block is sent for all three layouts.
            ' @Podred is the ordering text mapped from Podr above.
            .Parameters.Add(New SqlClient.SqlParameter("@Podred", strPodr))

            If Podg <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podg))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
            End If

            If Gr <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Gr))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
            End If

            If Tarifa <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tar", Tarifa))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tar", DBNull.Value))
            End If
            If Lok <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lok))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", DBNull.Value))
            End If
            ' Partner and brand are left out for Detalen, including a Detalen request that is also
            ' auto. The brand code is converted to a 16-bit integer.
            If DaliStandarden <> KakovReport.Detalen Then
                If Komint <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Kto", Komint))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Kto", DBNull.Value))

                End If

                If Brand <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Drg", TxtVoInt16(Brand)))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Drg", DBNull.Value))
                End If

            End If

            ' Unlike VoPDA and the Drugo values, the hierarchy code is always sent, as DBNull when
            ' it is empty.
            If PrikHier <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_KHier", PrikHier))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_KHier", DBNull.Value))
            End If

            If VoPDA <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@VoPDA", VoPDA))
            End If

            ' Each Drugo value is trimmed before both the test and the send, so a whitespace-only
            ' value is left out. None of them may be Nothing, because Trim is called on each.
            If Drugo1.Trim <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", Drugo1.Trim))
            End If

            If Drugo2.Trim <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", Drugo2.Trim))
            End If

            If Drugo3.Trim <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", Drugo3.Trim))
            End If

            If Drugo4.Trim <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", Drugo4.Trim))
            End If

            If Drugo5.Trim <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", Drugo5.Trim))
            End If

            If Drugo6.Trim <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo6", Drugo6.Trim))
            End If

            If Drugo7.Trim <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo7", Drugo7.Trim))
            End If

        End With


        ' The form receives the template and procedure name chosen above, together with the title
        ' and the two header lines read from sInfo.
        frmMatic = New IzvPreglMatic(PrintFile, _
        ProcName, Naslov, Info1, Info2)

        frmMatic.Text = Naslov
        frmMatic.OutPutNa = EkranPrinter
        frmMatic.Orientacija = strOrient

        ' The main command is posted before the kind-specific method below is called.
        frmMatic.PostTekRep(cmd)

        ' The dynamic kinds pass the column string, BrTxt, BrDB, group-by, ordering and prefix
        ' flag. Detalen needs nothing extra. Every other non-auto kind gets the date text, filter
        ' text and bar-code flags. PrikCenaAli is used only on the auto path, and DoDatum,
        ' FiltersText, PrikBarAli and PrikSiteBar only on the StandSifArt path.
        If DaliAvto = DaNe.Ne Then
            If DaliStandarden = KakovReport.Dinamicki Or DaliStandarden = KakovReport.DinamickiGrupiran Then
                frmMatic.Pregled(CelString, ProcName, BrTxt, BrDB, sGroupBy, strPodr, Pocnuva)
            ElseIf DaliStandarden = KakovReport.Detalen Then
                frmMatic.PrKatartStrana("")
            Else
                frmMatic.StandSifArt(DoDatum, FiltersText, PrikBarAli, strPodr, PrikSiteBar, Pocnuva)
            End If
        Else
            frmMatic.AvtoKatartPregl(ProcName, KojAvto, PrikCenaAli)

        End If

        If DaliAvto = DaNe.Ne Then

            ' Only a non-auto Standarden report, including one downgraded from Detalen, gets the
            ' bar-code subreport. Any other kind that fell into the StandSifArt branch above does
            ' not get it.
            If DaliStandarden = KakovReport.Standarden Then
                cmdStart = New SqlClient.SqlCommand
                ''HARDCODED!!!!
                With cmdStart
                    .Connection = cn
                    .CommandTimeout = TekOpc.TimeOutGolem
                    .CommandType = CommandType.StoredProcedure
                    .Parameters.Clear()
                    ' This parameter set follows the main non-Detalen layout with some
                    ' differences. @Kto and @Sifra_Drg are always sent, and @PocnuvaSo is sent
                    ' alone, without @SoPodgrupi or @KolkuMesta. The hierarchy, Drugo, picture,
                    ' seasonal, promotional and listing filters are not sent.
                    .CommandText = "sp_Katart_BarKod"

                    If ArtOd <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Od", ArtOd))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Od", DBNull.Value))
                    End If

                    If ArtDo <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Do", ArtDo))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Do", DBNull.Value))
                    End If


                    If DatDodOd <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@DatDodOd", System.Convert.ToDateTime(DatDodOd)))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@DatDodOd", DBNull.Value))
                    End If

                    If DatDodDo <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@DatDodDo", System.Convert.ToDateTime(DatDodDo)))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@DatDodDo", DBNull.Value))
                    End If

                    If DatIzmOd <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@DatIzmOd", System.Convert.ToDateTime(DatIzmOd)))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@DatIzmOd", DBNull.Value))
                    End If

                    If DatIzmDo <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@DatIzmDo", System.Convert.ToDateTime(DatIzmDo)))

                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@DatIzmDo", DBNull.Value))
                    End If


                    .Parameters.Add(New SqlClient.SqlParameter("@Podred", strPodr))
                    If Komint <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Kto", Komint))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Kto", DBNull.Value))
                    End If
                    If Podg <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podg))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
                    End If

                    If Gr <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Gr))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
                    End If

                    If Tarifa <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tar", Tarifa))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tar", DBNull.Value))
                    End If

                    If Brand <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Drg", TxtVoInt16(Brand)))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Drg", DBNull.Value))
                    End If

                    If PocnuvaSo = DaNe.Da Then
                        .Parameters.Add(New SqlClient.SqlParameter("@PocnuvaSo", "D"))

                    End If
                    If Lok <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lok))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", DBNull.Value))
                    End If

                    If SifDiv <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", ObjVoInt(SifDiv)))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", DBNull.Value))

                    End If
                    If AktArt <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@Aktiven", AktArt))
                    Else
                        .Parameters.Add(New SqlClient.SqlParameter("@Aktiven", DBNull.Value))
                    End If

                    If VoPDA <> "" Then
                        .Parameters.Add(New SqlClient.SqlParameter("@VoPDA", VoPDA))
                    End If


                End With

                ' The subreport command is posted after PostTekRep and before Startuvaj, under the
                ' same name as its procedure.
                frmMatic.PostSubReport(cmdStart, "sp_Katart_BarKod")
            End If

        End If
        ' The special-mask setting wins over the picture option. With OTKUP, Startuvaj gets
        ' "otkup" even when @SlikaPrik was sent above. Without it, "slika" is used when SlikaPrik
        ' is set, and otherwise the trimmed setting sufix_sifr_art is used.
        If TekParam.PosebniMaski = PosebniMaskiMozni.OTKUP Then

            frmMatic.Startuvaj("otkup")

        Else
            If SlikaPrik Then
                frmMatic.Startuvaj("slika")

            Else
                PomPrintFile = TekParam.ZemiStr("sufix_sifr_art").Trim

                frmMatic.Startuvaj(PomPrintFile)

            End If

        End If

        ' Only the output values "E" and "G" open the form here. For any other value this method
        ' never calls Show.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmMatic.Show()
        End If
    End Sub
End Class
