' Builds four reports for IzvMater. Each Shared Sub checks its required code where it has one,
' looks up display names for the given codes to build header text, fills a SqlCommand for a fixed
' stored procedure and hands it to a new IzvPreglMater. Most optional filters are sent as DBNull
' when their input string is empty, so an empty filter reaches the procedure as NULL. Each sub
' uses IzvPreglMater in the same order: set Text and OutPutNa, pass the command to PostTekRep,
' call a report-specific setter if it has one, then Startuvaj, and Show only when EkranPrinter is
' "E" or "G". All four use the connection cn and the timeout from TekOpc.TimeOutGolem. KartKons
' also runs its command first to read four output values before it builds the report.
Imports System.Data.SqlClient

Partial Public Class IzvMater

    ''' <summary>
    ''' Price list report for one OrgEd. PoVozilo picks the report layout, GrpBy picks the
    ''' ZaliheSost flag, dKojaCena picks the price title and flag, and KoiArt picks the stock filter
    ''' sent to the procedure.
    ''' </summary>
    Public Shared Sub CenovnikAvto(ByVal EkranPrinter As String, ByVal ArtOd As String, ByVal ArtDo As String, ByVal Komint As String, _
    ByVal Gr As String, ByVal Podg As String, ByVal Brand As String, ByVal Tarifa As String, _
    ByVal dSoDanok As DaNe, ByVal OrgEd As String, ByVal dKojaCena As KojaCena, ByVal KoiArt As KojaZaliha, ByVal PoVozilo As DaNe, ByVal GrpBy As PodreduvanjeKomerc)
        Dim cmd As New SqlCommand
        Dim Izvestaj As IzvPreglMater
        Dim Kriteriumi As String = ""
        ' BrGroup stays "D" unless the MalCena price is chosen, which sets it to "M". It goes to
        ' Izvestaj.CenovnikAvto together with SoDanok, PrCena and ZaliheSost.
        Dim BrGroup As String = "D"
        Dim PrCena As String = "N"
        Dim SoDanok As String = "N"
        Dim NazivCena As String = ""
        Dim KartonKoi As String = ""
        Dim CrReport As String = "crCenovnikAvto"
        Dim sp As String = "sp_Katart_Pregled_1"
        Dim NameRep As String = "CENOVNIK NA ARTIKLI"
        ' ZaliheSost is "S" by default and becomes "A" only when GrpBy is PoIme.
        Dim ZaliheSost As String = "S"
        Dim Ori As String = "P"
        Dim BazBrand As BazaBrand
        Dim BazGrupa As BazaGrupi
        Dim BazPodgrupa As BazaPodgrupi
        Dim BazOE As BazaOrgEd
        Dim Greska As PKS.Greski
        ' OrgEd is required here because @Sifra_OE is always given a converted value and has no
        ' DBNull branch. An empty OrgEd shows the message and builds no report.
        If OrgEd = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If
        If PoVozilo = DaNe.Da Then
            CrReport = "crCenovnikAvtoII"
        End If
        If GrpBy = PodreduvanjeKomerc.PoIme Then
            ZaliheSost = "A"
        End If
        ' The range line is added when either bound is given, and a missing bound prints as
        ' nothing. For example, ArtOd "100" with ArtDo "" gives "Artikli od 100 do ".
        If ArtOd <> "" Or ArtDo <> "" Then
            Kriteriumi = Kriteriumi & "Artikli od " & ArtOd & " do " & ArtDo & vbNewLine
        End If
        If Brand <> "" Then
            BazBrand = New BazaBrand
            ' The header line is added only when the lookup succeeds. An unknown brand code adds
            ' no line but is still sent to the procedure as @Sifra_Drg.
            If BazBrand.Podigni(Brand, PodigniOpcii.Postoecki, Greska) = True Then
                Kriteriumi = Kriteriumi & "Brand: " & Brand & " " & BazBrand.ImeBrend & vbNewLine
            End If
        End If
        If Gr <> "" Then
            BazGrupa = New BazaGrupi
            If BazGrupa.Podigni(Gr, PodigniOpcii.Postoecki, Greska) = True Then
                Kriteriumi = Kriteriumi & "Grupa: " & Gr & " " & BazGrupa.ImeGrupa & vbNewLine
            End If
        End If
        If Podg <> "" Then
            BazPodgrupa = New BazaPodgrupi
            If BazPodgrupa.Podigni(Podg, PodigniOpcii.Postoecki, Greska) = True Then
                Kriteriumi = Kriteriumi & "Podgrupa: " & Podg & " " & BazPodgrupa.ImePodGr & vbNewLine
            End If
        End If
        ' MalCena uses the second price title and the Cena2SoDanok flag. Every other KojaCena
        ' value uses the first title and Cena1SoDanok. NazivCena ends with a newline and is given
        ' to the constructor where the other subs pass Kriteriumi.
        If dKojaCena = KojaCena.MalCena Then
            NazivCena = TekParam.CenaNaslov2.ToString.Trim & " cena" & vbNewLine
            PrCena = TekParam.Cena2SoDanok.ToString.Trim
            BrGroup = "M"
        Else
            NazivCena = TekParam.CenaNaslov1.ToString.Trim & " cena" & vbNewLine
            PrCena = TekParam.Cena1SoDanok.ToString.Trim
        End If

        ' The Org.ed line is appended last and has no trailing newline, so Kriteriumi ends without
        ' a line break.
        If OrgEd <> "" Then
            BazOE = New BazaOrgEd
            If BazOE.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) = True Then
                Kriteriumi = Kriteriumi & "Org.ed: " & OrgEd & " " & BazOE.ImeOE
            End If
        End If
        If dSoDanok = DaNe.Da Then
            SoDanok = "D"
        End If
        ' A KojaZaliha value other than these three leaves KartonKoi empty, and @Koi_Artikli is
        ' then sent as DBNull.
        If KoiArt = KojaZaliha.NeNula Then
            KartonKoi = "S"
        ElseIf KoiArt = KojaZaliha.Negativni Then
            KartonKoi = "N"
        ElseIf KoiArt = KojaZaliha.Pozitivni Then
            KartonKoi = "P"
        End If
        ' Parameter names must match the procedure's parameter names, because SqlClient binds
        ' stored procedure parameters by name.
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = sp
            .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            If ArtOd <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtOd))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
            End If
            If ArtDo <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtDo))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
            End If
            If Komint <> "" Then
                .Parameters.Add(New SqlParameter("@Kto", Komint))
            Else
                .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
            End If
            If Podg <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", Podg))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
            End If
            If Gr <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Gr", Gr))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value))
            End If
            If Tarifa <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Tar", Tarifa))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Tar", DBNull.Value))
            End If
            If Brand <> "" Then
                ' The brand code goes through Konv.TxtVoInt16, while the group, subgroup and
                ' tariff codes are passed as strings.
                .Parameters.Add(New SqlParameter("@Sifra_Drg", Konv.TxtVoInt16(Brand)))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Drg", DBNull.Value))
            End If
            If KartonKoi = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Artikli", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Artikli", KartonKoi))
            End If
        End With
        ' In this sub the constructor gets NazivCena in the fourth position and Kriteriumi in the
        ' fifth.
        Izvestaj = New IzvPreglMater(CrReport, sp, NameRep, NazivCena, Kriteriumi)

        Izvestaj.Text = NameRep
        Izvestaj.OutPutNa = EkranPrinter
        Izvestaj.Orientacija = Ori
        ' The command goes to PostTekRep before the report-specific setter and Startuvaj, and
        ' every sub in this class keeps that order.
        Izvestaj.PostTekRep(cmd)
        Izvestaj.CenovnikAvto(SoDanok, BrGroup, PrCena, ZaliheSost)
        Izvestaj.Startuvaj()

        ' Startuvaj has already run for every EkranPrinter value. Show is called only for "E" and
        ' "G".
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Izvestaj.Show()
        End If
    End Sub

    ''' <summary>
    ''' Stock report for one Komint. It can be narrowed by SifObj, a document date range and SifDiv.
    ''' Prices are taken from OrgEd, and CenaDat chooses whether DatumCena is used.
    ''' </summary>
    Public Shared Sub SostKons(ByVal EkranPrinter As String, ByVal Komint As String, ByVal SifObj As String, ByVal DatOd As String, ByVal DatDo As String, _
    ByVal OrgEd As String, ByVal SoDanok As DaNe, ByVal CenaDat As DaNe, ByVal DatumCena As String, ByVal SifDiv As String)
        Dim cmd As New SqlCommand
        Dim Izvestaj As IzvPreglMater
        Dim Kriteriumi As String = ""
        Dim KomintIme As BazaKomint
        Dim FltSost As String = ""
        ' PrCena stays "D" when OrgEd is given and becomes "N" when it is empty. It is passed to
        ' PrikCena, which matches @Org_EdCeni being sent as DBNull in that case.
        Dim PrCena As String = "D"
        Dim SoDanok2 As String = "D"
        Dim CenaNaDat As String = "N"
        Dim CrReport As String = "crSostKons"
        Dim sp As String = "sp_SostojbaNaKosignacija"
        Dim NameRep As String = "SOSTOJBA NA MAGACIN TIP S"
        Dim Greska As PKS.Greski
        ' Komint is required. Without it the message is shown and nothing else runs.
        If Komint = "" Then
            Msg.Por("VnKomint")
            Exit Sub
        End If
        ' The DaNe choice becomes the "D"/"N" string that @SoDanok receives.
        If SoDanok = DaNe.Ne Then
            SoDanok2 = "N"
        End If
        If CenaDat = DaNe.Da Then
            CenaNaDat = "D"
        End If
        KomintIme = New BazaKomint
        If KomintIme.Podigni(Komint, PodigniOpcii.Postoecki, Greska) = True Then
            Kriteriumi = Kriteriumi & "Komintent: " & Komint & " " & KomintIme.ImeKup & vbNewLine
        End If
        ' The date line is added when either bound is given and has no trailing newline. It is the
        ' last thing added to Kriteriumi.
        If DatOd <> "" OrElse DatDo <> "" Then
            Kriteriumi = Kriteriumi & "dok. od " & Konv.ObjVoDate(DatOd) & " do " & Konv.ObjVoDate(DatDo)
        End If
        Dim BazOE As BazaOrgEd
        If OrgEd <> "" Then
            BazOE = New BazaOrgEd
            If BazOE.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) = True Then
                ' The tax choice only changes the header wording. The tax flag itself goes to the
                ' procedure separately through @SoDanok.
                If SoDanok = DaNe.Da Then
                    FltSost = FltSost & "Ceni so danok od org. ed.: " & OrgEd & " " & BazOE.ImeOE & vbNewLine
                Else
                    FltSost = FltSost & "Ceni bez danok od org. ed.: " & OrgEd & " " & BazOE.ImeOE & vbNewLine
                End If
            End If
        Else
            PrCena = "N"
        End If
        If CenaDat = DaNe.Da Then
            FltSost = FltSost & "Cena na datum: " & Konv.ObjVoDate(DatumCena)
        End If
        ' The division line starts with vbNewLine. When FltSost is still empty at this point, the
        ' Trim at the constructor call removes that leading break.
        If SifDiv <> "" Then
            Dim cDiv As BazaDivizii
            cDiv = New BazaDivizii
            If cDiv.Podigni(SifDiv, PodigniOpcii.Postoecki, Greska) = True Then
                FltSost = FltSost & vbNewLine & SifDiv & " " & cDiv.Ime
            End If
        End If
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = sp
            .Parameters.Add(New SqlParameter("@CenaNaDat", CenaNaDat))
            ' DatumCena is converted whatever CenaDat is, so it must hold a valid date even when
            ' CenaDat is Ne. @CenaNaDat carries the CenaDat choice as "D" or "N".
            .Parameters.Add(New SqlParameter("@DatumCena", Convert.ToDateTime(DatumCena)))

            If Komint <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Komint))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            End If
            If SifObj <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Obj", Konv.ObjVoInt(SifObj)))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Obj", DBNull.Value))
            End If
            If DatOd <> "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            End If
            If DatDo <> "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            End If
            If OrgEd <> "" Then
                .Parameters.Add(New SqlParameter("@Org_EdCeni", Konv.ObjVoInt(OrgEd)))
            Else
                .Parameters.Add(New SqlParameter("@Org_EdCeni", DBNull.Value))
            End If
            .Parameters.Add(New SqlParameter("@SoDanok", SoDanok2))
            ' IIf evaluates both branches, so Konv.ObjVoInt(SifDiv) is called even when SifDiv is
            ' empty. The condition only chooses which value is passed.
            .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(SifDiv = "", DBNull.Value, Konv.ObjVoInt(SifDiv))))
        End With
        ' Trim removes leading and trailing whitespace, including line breaks. For example, a
        ' Kriteriumi that holds only the Komintent line loses its final vbNewLine.
        Izvestaj = New IzvPreglMater(CrReport, sp, NameRep, Kriteriumi.Trim, FltSost.Trim)
        Izvestaj.Text = NameRep
        Izvestaj.OutPutNa = EkranPrinter
        Izvestaj.PostTekRep(cmd)
        Izvestaj.PrikCena(PrCena)
        Izvestaj.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Izvestaj.Show()
        End If
    End Sub

    ''' <summary>
    ''' Control version of the stock report. Unlike SostKons, it does not check Komint. OrgEd and
    ''' DatumCena are always converted, the price-date line is always in the header, and no setter
    ''' is called before Startuvaj.
    ''' </summary>
    Public Shared Sub SostKonsKontr(ByVal EkranPrinter As String, ByVal Komint As String, ByVal SifObj As String, ByVal DatOd As String, ByVal DatDo As String, _
    ByVal SoDanok As DaNe, ByVal DatumCena As String, ByVal OrgEd As String, ByVal SifDiv As String)
        Dim cmd As New SqlCommand
        Dim Izvestaj As IzvPreglMater
        Dim Kriteriumi As String = ""
        Dim BazOE As BazaOrgEd
        Dim KomintIme As BazaKomint
        Dim FltSost As String = ""
        Dim PrCena As String = "D"
        Dim SoDanok2 As String = "D"
        Dim CrReport As String = "crSostKonsKontr"
        Dim sp As String = "sp_KonsignacijaKontrolenPregled"
        Dim NameRep As String = "SOSTOJBA NA MAGACIN TIP S - KONTROLEN IZVE[TAJ"
        Dim Greska As PKS.Greski
        If SoDanok = DaNe.Ne Then
            SoDanok2 = "N"
        End If
        ' The Komint lookup runs even when Komint is empty. The header line appears only when the
        ' lookup succeeds.
        KomintIme = New BazaKomint
        If KomintIme.Podigni(Komint, PodigniOpcii.Postoecki, Greska) = True Then
            Kriteriumi = Kriteriumi & "Komintent: " & Komint & " " & KomintIme.ImeKup & vbNewLine
        End If
        If DatOd <> "" OrElse DatDo <> "" Then
            Kriteriumi = Kriteriumi & "dok. od " & Konv.ObjVoDate(DatOd) & " do " & Konv.ObjVoDate(DatDo)
        End If
        ' The OrgEd lookup is not guarded by an empty check, and @Org_EdCeni is always sent as a
        ' converted value.
        BazOE = New BazaOrgEd
        If BazOE.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) = True Then
            If SoDanok = DaNe.Da Then
                FltSost = FltSost & "Ceni so danok od org. ed.: " & OrgEd & " " & BazOE.ImeOE & vbNewLine
            Else
                FltSost = FltSost & "Ceni bez danok od org. ed.: " & OrgEd & " " & BazOE.ImeOE & vbNewLine
            End If
        End If
        ' The price-date line is added unconditionally because this report always uses DatumCena.
        FltSost = FltSost & "Cena na datum: " & Konv.ObjVoDate(DatumCena)
        If SifDiv <> "" Then
            Dim cDiv As BazaDivizii
            cDiv = New BazaDivizii
            If cDiv.Podigni(SifDiv, PodigniOpcii.Postoecki, Greska) = True Then
                FltSost = FltSost & vbNewLine & SifDiv & " " & cDiv.Ime
            End If
        End If
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = sp
            .Parameters.Add(New SqlParameter("@DatumCena", Convert.ToDateTime(DatumCena)))
            .Parameters.Add(New SqlParameter("@Org_EdCeni", Konv.ObjVoInt(OrgEd)))

            If Komint <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Komint))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            End If
            If SifObj <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Obj", Konv.ObjVoInt(SifObj)))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Obj", DBNull.Value))
            End If
            If DatOd <> "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            End If
            If DatDo <> "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            End If
            .Parameters.Add(New SqlParameter("@SoDanok", SoDanok2))
            ' As in SostKons, IIf evaluates Konv.ObjVoInt(SifDiv) even for an empty SifDiv.
            .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(SifDiv = "", DBNull.Value, Konv.ObjVoInt(SifDiv))))
        End With
        Izvestaj = New IzvPreglMater(CrReport, sp, NameRep, Kriteriumi.Trim, FltSost.Trim)
        Izvestaj.Text = NameRep
        Izvestaj.OutPutNa = EkranPrinter
        Izvestaj.PostTekRep(cmd)
        ' Unlike the other reports, no report-specific setter is called between PostTekRep and
        ' Startuvaj.
        Izvestaj.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Izvestaj.Show()
        End If
    End Sub
    ''' <summary>
    ''' Stock card for one article. The procedure is first run here to get four opening totals
    ''' through output parameters. The same command is then passed to the report along with those
    ''' totals.
    ''' </summary>
    Public Shared Sub KartKons(ByVal EkranPrinter As String, ByVal Komint As String, ByVal SifObj As String, ByVal DatOd As String, ByVal DatDo As String, ByVal Art As String, ByVal SoDanok As DaNe)
        Dim cmd As New SqlCommand
        Dim Izvestaj As IzvPreglMater
        Dim Kriteriumi As String = ""
        Dim PrevVlVred As Decimal
        Dim PrevIzlVred As Decimal
        Dim FltSost As String = ""
        Dim CenaNaDat As String = "D"
        Dim SoDanok2 As String = "D"
        Dim CrReport As String = "crKartKons"
        Dim sp As String = "sp_KarticaNaKosignacija"
        Dim NameRep As String = "KARTICA NA MAGACIN TIP S"
        Dim PrevVlKol As Decimal
        Dim PrevIzlKol As Decimal
        Dim NazArt As BazaArtikl
        Dim Greska As PKS.Greski
        ' Art is required because @Sifra_Art is always sent with no DBNull branch.
        If Art = "" Then
            Msg.Por("VnArtikl")
            Exit Sub
        End If
        If SoDanok = DaNe.Ne Then
            SoDanok2 = "N"
        End If
        NazArt = New BazaArtikl
        If NazArt.Podigni(Art, PodigniOpcii.Postoecki, Greska) = True Then
            ' FltSost holds the article code and name. It is passed in the fourth constructor
            ' position, and Kriteriumi is passed in the fifth.
            FltSost = Art & " " & NazArt.ImeArt
        End If
        ' Unlike the other subs, the date line here ends with vbNewLine because the Komintent line
        ' may follow it. Nothing trims Kriteriumi before the constructor.
        If DatOd <> "" OrElse DatDo <> "" Then
            Kriteriumi = Kriteriumi & "dok. od " & Konv.ObjVoDate(DatOd) & " do " & Konv.ObjVoDate(DatDo) & vbNewLine
        End If
        Dim KomintIme As BazaKomint
        If Komint <> "" Then
            KomintIme = New BazaKomint
            If KomintIme.Podigni(Komint, PodigniOpcii.Postoecki, Greska) = True Then
                Kriteriumi = Kriteriumi & "Komintent: " & Komint & " " & KomintIme.ImeKup & vbNewLine
            End If
            ' The SifObj label is added only when Komint is also given. The @Sifra_Obj parameter
            ' is still sent whenever SifObj is non-empty, even without Komint.
            If SifObj <> "" Then
                Dim obj As BazaKObj
                obj = New BazaKObj
                If obj.Podigni(SifObj, PodigniOpcii.Postoecki, Greska) = True Then
                    Kriteriumi = Kriteriumi & "    " & SifObj & " " & obj.ImeObj
                End If
            End If
        End If
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = sp
            .Parameters.Add(New SqlParameter("@Sifra_Art", Art))
            If Komint <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Komint))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            End If
            If SifObj <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Obj", Konv.ObjVoInt(SifObj)))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Obj", DBNull.Value))
            End If
            If DatOd <> "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            End If
            If DatDo <> "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            End If
            .Parameters.Add(New SqlParameter("@SoDanok", SoDanok2))
            ' Each of the four output parameters is declared as Decimal with scale 4, an initial
            ' DBNull value and Output direction, so the procedure can fill it.
            .Parameters.Add(New SqlParameter("@PrethVlKol", SqlDbType.Decimal))
            .Parameters("@PrethVlKol").Value = DBNull.Value
            .Parameters("@PrethVlKol").Scale = 4
            .Parameters("@PrethVlKol").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@PrethIzlKol", SqlDbType.Decimal))
            .Parameters("@PrethIzlKol").Value = DBNull.Value
            .Parameters("@PrethIzlKol").Scale = 4
            .Parameters("@PrethIzlKol").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@PrethVlVred", SqlDbType.Decimal))
            .Parameters("@PrethVlVred").Value = DBNull.Value
            .Parameters("@PrethVlVred").Scale = 4
            .Parameters("@PrethVlVred").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@PrethIzlVred", SqlDbType.Decimal))
            .Parameters("@PrethIzlVred").Value = DBNull.Value
            .Parameters("@PrethIzlVred").Scale = 4
            .Parameters("@PrethIzlVred").Direction = ParameterDirection.Output
            ' ExecuteNonQuery needs cn to be open and throws InvalidOperationException otherwise.
            ' Output values can be read only after this call returns.
            .ExecuteNonQuery()
            ' Each output value passes through Konv.ObjVoDec before it is stored.
            PrevVlKol = Konv.ObjVoDec(.Parameters("@PrethVlKol").Value)
            PrevIzlKol = Konv.ObjVoDec(.Parameters("@PrethIzlKol").Value)
            PrevVlVred = Konv.ObjVoDec(.Parameters("@PrethVlVred").Value)
            PrevIzlVred = Konv.ObjVoDec(.Parameters("@PrethIzlVred").Value)
        End With
        Izvestaj = New IzvPreglMater(CrReport, sp, NameRep, FltSost, Kriteriumi)
        Izvestaj.Text = NameRep
        Izvestaj.OutPutNa = EkranPrinter
        ' The same cmd, with all its parameters including the four output ones, is handed to
        ' PostTekRep after it has already been executed.
        Izvestaj.PostTekRep(cmd)
        ' The four totals read from the output parameters go to KartKonsignacija before Startuvaj.
        Izvestaj.KartKonsignacija(PrevVlKol, PrevIzlKol, PrevVlVred, PrevIzlVred)
        Izvestaj.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Izvestaj.Show()
        End If
    End Sub
End Class
