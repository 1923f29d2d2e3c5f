' Builds and launches two material reports on the shared connection cn. One is a per-client report
' fed by sp_Cenovnici_Istorija, with a sub-report from sp_KomintSoKolRab. The other is a blank
' list over stock or over the article catalogue. Each method turns its UI arguments into
' stored-procedure commands, where most optional filters go as DBNull when empty, and builds
' header text from looked-up names. It then creates an IzvPreglMater, hands it the commands and
' layout options, and calls Startuvaj last. The form is shown only for output codes E or G, and no
' state is kept between calls.
Imports System.Data.SqlClient
Imports WTrgP.Baza
Imports Izvestai.IzvestajBaza
Imports System.Drawing.Printing

Partial Public Class IzvMater
    ''' <summary>
    ''' Narrows both the master procedure and the sub-report procedure to one client when SifKup is
    ''' given. When SifKup is empty, both get DBNull for the client, so no client filter is applied.
    ''' </summary>
    Public Shared Sub PrOpstiUsloviKomint(ByVal EkranPrinter As String, ByVal Datum As String, ByVal DatumDo As String, ByVal SifKup As String)
        Dim cmd3 As New SqlCommand
        Dim cmdDetali As SqlCommand
        Dim Rep As IzvPreglMater
        Dim RasKom As String, RasOrg As String, OpstiUsl As String
        Const NazivRep = "crPrOpstUslKom"
        Const NazivRepOrg = "sp_Cenovnici_Istorija"
        Const NazivRepSo = "sp_KomintSoKolRab"
        Const TitRep = "PREGLED NA OP[TI USLOVI PO KOMINTENTI"

        ' RasOrg is never filled in this method, so the report always receives "" as its last
        ' constructor argument.
        RasKom = ""
        RasOrg = ""

        '----------------------------------------------
        '   Master report
        '----------------------------------------------

        OpstiUsl = Replace(AltIm.NajdiOpcImeMaska("meni-kdr1"), "#nekod", "")
        ' Five option captions are joined with commas after the #nekod marker is removed. An empty
        ' caption still leaves its comma, e.g. captions A, "", C, D, E give "A,,C,D,E".
        OpstiUsl = OpstiUsl & "," & Replace(AltIm.NajdiOpcImeMaska("meni-kdr2"), "#nekod", "")
        OpstiUsl = OpstiUsl & "," & Replace(AltIm.NajdiOpcImeMaska("meni-kdr3"), "#nekod", "")
        OpstiUsl = OpstiUsl & "," & Replace(AltIm.NajdiOpcImeMaska("podelba4"), "#nekod", "")
        OpstiUsl = OpstiUsl & "," & Replace(AltIm.NajdiOpcImeMaska("podelba5"), "#nekod", "")

        ' The date range text goes into the constructor slot that BlankoPopLista fills with its
        ' own header conditions.
        RasKom = "od " & Konv.DateTimeVoDat(Datum) & " do " & Konv.DateTimeVoDat(DatumDo)

        With cmd3
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = NazivRepOrg
            ' With CommandType.StoredProcedure, SqlClient binds parameters by name, so adding
            ' @Datum_Do before @Datum_Od has no effect on which value each one gets.
            .Parameters.Add(New SqlParameter("@Datum_Do", Konv.ObjVoDate(DatumDo)))
            .Parameters.Add(New SqlParameter("@Datum_Od", Konv.ObjVoDate(Datum)))
            ' Unlike the client filter, @Tip_Sif_Art is sent as an empty string rather than
            ' DBNull.
            .Parameters.Add(New SqlParameter("@Tip_Sif_Art", ""))
            ' With no client, @Tip_Sif_Kup is not sent at all. With a client it is fixed to "K"
            ' alongside the code.
            If SifKup = "" Then
                .Parameters.Add(New SqlParameter("@Sif_Kup_Gen", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sif_Kup_Gen", SifKup))
                .Parameters.Add(New SqlParameter("@Tip_Sif_Kup", "K"))
            End If
        End With

        Rep = New IzvPreglMater(NazivRep, NazivRepOrg, TitRep, RasKom, RasOrg)
        Rep.Text = TitRep
        Rep.OutPutNa = EkranPrinter
        ' The master command is attached first, then the joined captions are handed over through
        ' OpstiUslovi.
        Rep.PostTekRep(cmd3)
        Rep.OpstiUslovi(OpstiUsl)

        '----------------------------------------------
        '   Detali report
        '----------------------------------------------

        cmdDetali = New SqlCommand
        With cmdDetali
            .Connection = cn
            ' The detail procedure gets TimeOutGolem, while the master uses TimeOutStd.
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = NazivRepSo
            If SifKup = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", SifKup))
            End If

        End With
        ' The sub-report is registered under its procedure name, after the master is set up and
        ' before Startuvaj runs.
        Rep.PostSubReport(cmdDetali, NazivRepSo)

        Rep.Startuvaj()
        ' Any EkranPrinter value other than E or G skips Show here.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Rep.Show()

    End Sub


    ''' <summary>
    ''' Chooses between a stock list (sp_lanvenex_zaliha_oe) and a catalogue list
    ''' (sp_Katart_Pregled) via dOdSifArt. It maps the enum options to the codes each procedure
    ''' expects and assembles two blocks of header text: OpstiUsl and RasOrg. It then sends every
    ''' filter, with DBNull for empty ones.
    ''' </summary>
    Public Shared Sub BlankoPopLista(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal ArtikalOd As String,
                                     ByVal ArtikalDo As String, ByVal Grupa As String, ByVal Podgrupa As String,
                                     ByVal Lokacija As String, ByVal Komintent As String, ByVal Podreduv As Podreduvanje,
                                     ByVal KojaZaliha As KojaZaliha, ByVal Danok As DaNe, ByVal Tarifa As String,
                                     ByVal Brand As String, ByVal ZbBrand As String, ByVal SoCeni As DaNe, ByVal dOdSifArt As DaNe,
                                     ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String,
                                     ByVal PrikLok As DaNe)

        Dim cmd As New SqlCommand
        Dim Rep As IzvPreglMater
        Dim OpstiUsl As String, RasOrg As String
        Dim KolKoi As String, Podred As String
        Dim Greska As Greski
        ' The report and procedure names are variables because the catalogue and per-firm branches
        ' replace them. Orient stays "P", and DaliSoCeni keeps "D" unless SoCeni is Da or Ne.
        Dim NazivRep As String = "crBlankoPopLista"
        Dim NazivRepOrg As String = "sp_lanvenex_zaliha_oe"
        Const TitRep = "POPISNA LISTA"
        Dim Orient As String = "P"
        Dim Potpis As String = "D"
        Dim DaliSoCeni As String = "D"

        OpstiUsl = ""
        RasOrg = ""
        KolKoi = ""
        Dim KojaFirma As String = TekParam.KojaFirma.Trim()

        ' The stored texts mark line breaks with *ENT, e.g. "X*ENTY" becomes X and Y on two lines.
        Dim Tekst1 As String = Replace(TekParam.ZemiStr("PopLTekstLevo"), "*ENT", vbNewLine)
        Dim TekstDesno As String = Replace(TekParam.ZemiStr("PopLTekstDesno"), "*ENT", vbNewLine)
        Dim PrikLokacija As String = "N"

        ' Without an org unit the method shows the VnOrgEd message and leaves before any command
        ' or report is created.
        If SifOrgEd = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If
        '-----------------------------------
        '   Od sifraArtikl
        '-----------------------------------
        If dOdSifArt = DaNe.Da Then
            ' Catalogue mode swaps both the procedure and the layout, and uses full-word order
            ' codes. PoSifra, PoKomintent and any unlisted value all fall to "SIFRA".
            NazivRepOrg = "sp_Katart_Pregled"
            NazivRep = "crBlPopListaKatArt"
            If Podreduv = Podreduvanje.PoGrupa Then
                Podred = "GRUPA"
            ElseIf Podreduv = Podreduvanje.PoIme Then
                Podred = "IME"
            ElseIf Podreduv = Podreduvanje.PoPodgr Then
                Podred = "PODGRUPA"
            ElseIf Podreduv = Podreduvanje.PoLokacija Then
                Podred = "LOKACIJA"
            Else
                Podred = "SIFRA"
            End If

        Else
            'Konstrola Koja Firma
            If KojaFirma = "DORBEVEX" Then
                ' The firm-specific layouts replace only the layout name. The data still comes
                ' from sp_lanvenex_zaliha_oe.
                NazivRep = "crBlankoPopListaDORBEVEX"
            ElseIf KojaFirma = "AGRO" Then
                NazivRep = "crBlankoPopListaAGRO"
            End If
            'Ja sredi opciite od SOGEN
            If Podreduv = Podreduvanje.PoGrupa Then
                ' These are single-letter order codes. If Podreduv matches none of them, Podred
                ' stays Nothing. VB's = treats Nothing as equal to "", so @Tip_Podr is then sent
                ' as DBNull.
                Podred = "G"
            ElseIf Podreduv = Podreduvanje.PoIme Then
                Podred = "A"
            ElseIf Podreduv = Podreduvanje.PoSifra Then
                Podred = "S"
            ElseIf Podreduv = Podreduvanje.PoPodgr Then
                Podred = "P"
            ElseIf Podreduv = Podreduvanje.PoLokacija Then
                Podred = "L"
            ElseIf Podreduv = Podreduvanje.PoKomintent Then
                Podred = "K"
            End If
        End If

        ' PrikLokacija is "L" or "N" and reaches the report only through Prikazi.
        If PrikLok = DaNe.Da Then PrikLokacija = "L"
        'Koja Zaliha
        If KojaZaliha = KojaZaliha.NeNula Then
            ' For any other KojaZaliha value, KolKoi stays "" and @Koi_Artikli goes as DBNull,
            ' meaning no stock filter is applied.
            KolKoi = "S"
        ElseIf KojaZaliha = KojaZaliha.Negativni Then
            KolKoi = "N"
        ElseIf KojaZaliha = KojaZaliha.Pozitivni Then
            KolKoi = "P"
        End If
        '--- Dali so ceni ---
        If SoCeni = DaNe.Da Then
            DaliSoCeni = "D"
        ElseIf SoCeni = DaNe.Ne Then
            DaliSoCeni = "N"
        End If
        '--- Dali so danok ---
        If Danok = DaNe.Da Then
            ' Danok sets both Potpis and the first header line. If Danok is neither Da nor Ne,
            ' OpstiUsl stays "" and Potpis keeps its default "D".
            Potpis = "D"
            OpstiUsl = UCase(modPrv.resOpisi.GetStrRob("p-sodanok")) & vbNewLine
        ElseIf Danok = DaNe.Ne Then
            Potpis = "N"
            OpstiUsl = UCase(modPrv.resOpisi.GetStrRob("p-bezdanok")) & vbNewLine
        End If

        If SifOrgEd <> "" Then
            Dim Org As New BazaOrgEd
            ' Each lookup adds its line only when Podigni succeeds. A code that is not found is
            ' still sent as a filter, but it gets no header line.
            If Org.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) Then
                OpstiUsl = OpstiUsl & "" & SifOrgEd & " " & Org.ImeOE & vbNewLine
            End If
        End If
        '-----------------------------------
        '   Od Artikl, Do Artikl
        '-----------------------------------
        If ArtikalOd <> "" Or ArtikalDo <> "" Then
            ' The range line appears when either bound is set, e.g. ArtikalOd "100" with an empty
            ' ArtikalDo gives "Artikli od 100 do ".
            OpstiUsl = OpstiUsl & "Artikli od " & ArtikalOd & " do " & ArtikalDo & vbNewLine
        End If
        '-----------------------------------
        '   Komintent
        '-----------------------------------
        If Komintent <> "" Then
            Dim Kom As New BazaKomint
            If Kom.Podigni(Komintent, PodigniOpcii.Postoecki, Greska) Then
                OpstiUsl = OpstiUsl & "Komintent: " & Komintent & " " & Kom.ImeKup.Trim() & vbNewLine
            End If
        End If
        '-----------------------------------
        '   Grupa
        '-----------------------------------
        If Grupa <> "" Then
            Dim Grup As New BazaGrupi

            If Grup.Podigni(Grupa, PodigniOpcii.Postoecki, Greska) Then
                OpstiUsl = OpstiUsl & "Grupa: " & Grupa & " " & Grup.ImeGrupa
            End If
        End If
        '-----------------------------------
        '   Podgrupa
        '-----------------------------------
        If Podgrupa <> "" Then
            Dim Pgr As New BazaPodgrupi
            If Pgr.Podigni(Podgrupa, PodigniOpcii.Postoecki, Greska) Then
                ' This assigns rather than appends. That works because the subgroup is the first
                ' contributor to RasOrg, which starts as "".
                RasOrg = "Podgrupa: " & Podgrupa & " " & Pgr.ImePodGr & vbNewLine
            End If
        End If
        '-----------------------------------
        '   Lokacija
        '-----------------------------------
        If Lokacija <> "" Then
            RasOrg = RasOrg & "Lokacija: " & Lokacija & vbNewLine
        End If
        '-----------------------------------
        '   Brand
        '-----------------------------------
        If Brand <> "" Then
            Dim Brend As New BazaBrand
            If Brend.Podigni(Brand, PodigniOpcii.Postoecki, Greska) Then
                RasOrg = RasOrg & "Brand: " & Brand & " " & Brend.ImeBrend & vbNewLine
            End If
        End If
        If ZbBrand <> "" Then
            Dim ZbrBrend As New BazaBrand
            If ZbrBrend.Podigni(ZbBrand, PodigniOpcii.Postoecki, Greska) Then
                ' The group brand uses the same BazaBrand lookup and the same "Brand:" label as
                ' Brand.
                RasOrg = RasOrg & "Brand: " & ZbBrand & " " & ZbrBrend.ImeBrend
            End If
        End If

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = NazivRepOrg
            ' Only the stock branch sends the org unit, the stock filter and the five Drugo
            ' values.
            If dOdSifArt = DaNe.Ne Then
                ' Convert.ToInt16 throws on a non-numeric code, and throws OverflowException for
                ' values outside Int16, e.g. "40000". Either exception is raised before the report
                ' is built.
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                If KolKoi = "" Then
                    .Parameters.Add(New SqlParameter("@Koi_Artikli", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Koi_Artikli", KolKoi))
                End If
                If Podred = "" Then
                    .Parameters.Add(New SqlParameter("@Tip_Podr", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Tip_Podr", Podred))
                End If
                If ArtikalOd = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Od", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Od", ArtikalOd))
                End If
                If ArtikalDo = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Do", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Do", ArtikalDo))
                End If
                If Drugo1 = "" Then
                    .Parameters.Add(New SqlParameter("@Drugo1", DBNull.Value))
                Else
                    ' Each non-empty Drugo value is converted through Konv.ObjVoInt rather than
                    ' Convert, unlike the brand codes below.
                    .Parameters.Add(New SqlParameter("@Drugo1", Konv.ObjVoInt(Drugo1)))
                End If
                If Drugo2 = "" Then
                    .Parameters.Add(New SqlParameter("@Drugo2", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Drugo2", Konv.ObjVoInt(Drugo2)))
                End If
                If Drugo3 = "" Then
                    .Parameters.Add(New SqlParameter("@Drugo3", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Drugo3", Konv.ObjVoInt(Drugo3)))
                End If
                If Drugo4 = "" Then
                    .Parameters.Add(New SqlParameter("@Drugo4", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Drugo4", Konv.ObjVoInt(Drugo4)))
                End If
                If Drugo5 = "" Then
                    .Parameters.Add(New SqlParameter("@Drugo5", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Drugo5", Konv.ObjVoInt(Drugo5)))
                End If
                If Brand = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Brand", DBNull.Value))
                Else
                    ' Convert.ToInt32 throws FormatException for a non-numeric brand code, so
                    ' brand codes must be numeric.
                    .Parameters.Add(New SqlParameter("@Sifra_Brand", Convert.ToInt32(Brand)))
                End If
            Else
                ' The catalogue procedure takes the same order, range and brand values under other
                ' names: @Podred, @Od, @Do and @Sifra_Drg.
                If Podred = "" Then
                    .Parameters.Add(New SqlParameter("@Podred", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Podred", Podred))
                End If
                If ArtikalOd = "" Then
                    .Parameters.Add(New SqlParameter("@Od", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Od", ArtikalOd))
                End If
                If ArtikalDo = "" Then
                    .Parameters.Add(New SqlParameter("@Do", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Do", ArtikalDo))
                End If
                If Brand = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Drg", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Drg", Convert.ToInt32(Brand)))
                End If
            End If
            ' These filters are sent in both modes, each as DBNull when empty.
            If Komintent = "" Then
                .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto", Komintent))
            End If
            If Grupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            End If
            If Podgrupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgrupa))
            End If
            If Lokacija = "" Then
                .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Lokacija", Lokacija))
            End If
            If Tarifa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Tar", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Tar", Tarifa))
            End If
            If ZbBrand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_ZBrand", DBNull.Value))
            Else
                ' The group brand code is likewise converted with Convert.ToInt32 and must be
                ' numeric.
                .Parameters.Add(New SqlParameter("@Sifra_ZBrand", Convert.ToInt32(ZbBrand)))
            End If
        End With

        ' OpstiUsl and RasOrg become the two header text blocks of the report.
        Rep = New IzvPreglMater(NazivRep, NazivRepOrg, TitRep, OpstiUsl, RasOrg)
        Rep.Text = TitRep
        Rep.OutPutNa = EkranPrinter
        Rep.Orientacija = Orient

        Rep.PostTekRep(cmd)
        ' BlanpopLst receives the price flag, plus Potpis, which holds the tax choice made from
        ' Danok.
        Rep.BlanpopLst(DaliSoCeni, Potpis)
        Rep.TekstLevoDesno(Tekst1, TekstDesno)
        ' The DORBEVEX and AGRO layouts skip Prikazi, so PrikLok has no effect for them. The test
        ' looks at KojaFirma alone, even when the catalogue layout was chosen.
        If KojaFirma <> "DORBEVEX" AndAlso KojaFirma <> "AGRO" Then
            Rep.Prikazi(PrikLokacija)
        End If

        ' Startuvaj runs only after the command and every layout option have been handed to the
        ' report.
        Rep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Rep.Show()
    End Sub


End Class
