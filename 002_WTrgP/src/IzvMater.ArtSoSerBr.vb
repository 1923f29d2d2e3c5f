' Builds two reports on serial-numbered items: current stock at a date, and item movement over a
' period. Each shared method turns its filter arguments into single-letter codes and fills a
' SqlCommand for a stored procedure on the shared connection cn. Empty filter strings become
' DBNull parameters. The command then goes to a new IzvPreglMater viewer, together with the title,
' description text and filter descriptions built by IzvPreglOpisi. Both methods call the viewer in
' the same order: PostTekRep with the command, then report-specific setup, then Startuvaj, and
' finally Show only when output is "E" or "G".
Imports System.Data.SqlClient
Imports System.Windows.Forms.Application
Imports System.Data.sqlTypes
Imports System.Drawing.Printing
Imports System.Math
Imports CRep = CrystalDecisions.CrystalReports.Engine

Partial Public Class IzvMater

    ''' <summary>
    ''' Stock report as of Datum. Datum is converted with Convert.ToDateTime and has no empty-string
    ''' branch, so it must always hold a parseable date. Every other text filter may be empty, which
    ''' means no filter on that field.
    ''' </summary>
    Public Shared Sub ZalArtSoSerBr(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal KoiOe As String, ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal Grupa As String, ByVal Podgrupa As String, ByVal Lokacija As String, ByVal Komintent As String, ByVal Podreduv As Podreduvanje, ByVal KojaZaliha As KojaZaliha, ByVal Stavki As DaNe, ByVal Danok As DaNe, ByVal Brand As String, ByVal ZbBrand As String, ByVal KFLok As DaNe, ByVal PrikLok As DaNe, ByVal dKojaCena As KojaCena, ByVal PrikIskl As DaNe, ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String, ByVal KolicOd As String, ByVal KolicDo As String, ByVal SerBrOd As String, ByVal SerBrDo As String, ByVal Datum As String, ByVal KDrugo1 As String, ByVal KDrugo2 As String, ByVal KDrugo3 As String, ByVal KDrugo4 As String, ByVal KDrugo5 As String, ByVal SifDiv As String, ByVal KDrugo6 As String, ByVal KDrugo7 As String)
        Dim MyCommand As New SqlCommand
        Dim sp, opis, KDrug As String
        Dim IzvPreg As IzvPreglMater
        Dim IzvOpisi As IzvPreglOpisi
        Dim Zal1, KaK1 As String
        Dim iKaZa, iKZali, iZali As String
        Dim KomsoDanok As String
        Dim KomIfc As IzvIfcKom
        Dim NazivNaIzv As String
        Dim FlaOp() As String
        Dim popolnetoNeshto As Greski

        ' Report, procedure and title defaults; the title changes only when average purchase
        ' prices are chosen. KojData is handed to the viewer as Orientacija.
        Dim Report As String = "crZalArtSoSerBr"
        sp = "sp_ZalihaNaKarticki"
        NazivNaIzv = "TEKOVNA ZALIHA NA ARTIKLI"
        Dim KojData As String = "P"

        iZali = ""
        opis = ""
        ' "V" is also the code for PoKasa, so any Podreduvanje value not matched below still sorts
        ' as "V".
        Dim KoiArt As String = "V"

        ' KDrug is never changed and always reaches ZalSoSerBr as "D".
        KDrug = "D"
        Zal1 = ""
        ' Inverted flag: @Iskluci becomes "D" when PrikIskl is Ne and stays "N" when it is Da.
        KaK1 = "N"
        ' KaKo1 stays "D" if Stavki is neither Da nor Ne.
        Dim KaKo1 As String = "D"
        Dim ZbirKolInt As String = "N"
        Dim ZbirKol As String = "C"
        iKaZa = ""
        iKZali = ""
        KomsoDanok = "N"
        Dim Sostojba As String = "N"
        KomIfc = New IzvIfcKom
        ' Zal1 stays empty unless KFLok is Da, so @KFLokacija is sent as DBNull rather than "N".
        ' Sostojba, by contrast, is always "D" or "N".
        If KFLok = DaNe.Da Then Zal1 = "D"
        If PrikLok = DaNe.Da Then Sostojba = "D"
        If PrikIskl = DaNe.Ne Then KaK1 = "D"
        ' Maps the sort choice to the one-letter @Tip_Podr code, which is also passed to
        ' ZalSoSerBr as its last argument.
        If Podreduv = Podreduvanje.PoGrupa Then
            KoiArt = "G"
        ElseIf Podreduv = Podreduvanje.PoIme Then
            KoiArt = "A"
        ElseIf Podreduv = Podreduvanje.PoSifra Then
            KoiArt = "S"
        ElseIf Podreduv = Podreduvanje.PoPodgr Then
            KoiArt = "P"
        ElseIf (Podreduv = Podreduvanje.PoLokacija) Then
            KoiArt = "L"
        ElseIf (Podreduv = Podreduvanje.PoKomintent) Then
            KoiArt = "K"
        ElseIf (Podreduv = Podreduvanje.PoKasa) Then
            KoiArt = "V"
        End If
        Dim PrId As IzvIfc.PolinjaReport
        ' Each stock filter sets a code for @Koi_Artikli and a caption. The caption comes from the
        ' named report field via NajdiPoleReportIma when that field exists, otherwise from the
        ' built-in text. For any other KojaZaliha value iKaZa stays empty, so @Koi_Artikli is
        ' DBNull and the caption is empty.
        If KojaZaliha = KojaZaliha.NeNula Then
            iKaZa = "S"
            If KomIfc.NajdiPoleReportIma("kkZalRaz", PrId) Then
                iZali = PrId.Tekst
            Else
                iZali = "Zaliha razli~na od 0"
            End If
        ElseIf KojaZaliha = KojaZaliha.Negativni Then
            iKaZa = "N"
            If KomIfc.NajdiPoleReportIma("kkZalNeg", PrId) Then
                iZali = PrId.Tekst
            Else
                iZali = "Negativna zaliha"
            End If
        ElseIf KojaZaliha = KojaZaliha.Pozitivni Then
            iKaZa = "P"
            If KomIfc.NajdiPoleReportIma("kkZalPoz", PrId) Then
                iZali = PrId.Tekst
            Else
                iZali = "Pozitivna zaliha"
            End If
        ElseIf KojaZaliha = KojaZaliha.Nula Then
            iKaZa = "0"
            If KomIfc.NajdiPoleReportIma("kkZalNula", PrId) Then
                iZali = PrId.Tekst
            Else
                iZali = "Zaliha = 0"
            End If
        End If
        ' Description line for the serial range. Either end may be empty; for example, SerBrOd
        ' "100" with SerBrDo "" gives "Seriski br.od 100 do ".
        If SerBrOd <> "" OrElse SerBrDo <> "" Then opis = "Seriski br.od " & SerBrOd & " do " & SerBrDo

        ' The division name is added only when Podigni finds an existing record. SifDiv still
        ' filters through @Sifra_Div even when no name is found.
        If SifDiv <> "" Then
            Dim BazaDiv As New BazaDivizii
            If BazaDiv.Podigni(SifDiv, PodigniOpcii.Postoecki, popolnetoNeshto) Then
                opis = opis & vbNewLine & SifDiv & " " & BazaDiv.Ime
            End If
        End If

        ' Stavki decides whether line items are shown; the result reaches the viewer through
        ' ZalSoSerBr.
        If Stavki = DaNe.Da Then
            KaKo1 = "D"
        ElseIf Stavki = DaNe.Ne Then
            KaKo1 = "N"
        End If
        ' Chooses the price basis. ZbirKol gets a one-letter code, and KomsoDanok is taken from
        ' the matching TekParam price setting. Purchase price forces KomsoDanok to "N" and swaps
        ' in a longer title. If no case matches, ZbirKol keeps its default "C".
        If dKojaCena = KojaCena.NNabCena Then
            ZbirKol = "N"
            KomsoDanok = "N"
            iKZali = "Nabavna"
            NazivNaIzv = "TEKOVNA ZALIHA NA ARTIKLI SO PROSE^NI NABAVNI CENI"
        ElseIf dKojaCena = KojaCena.DogCena Then
            ZbirKol = "D"
            iKZali = TekParam.CenaNaslov1.ToString.Trim
            iKZali = TekParam.CenaNaslov1.ToString.Trim
            KomsoDanok = TekParam.Cena1SoDanok.ToString.Trim
        ElseIf dKojaCena = KojaCena.MalCena Then
            ZbirKol = "M"
            iKZali = TekParam.CenaNaslov2.ToString.Trim
            KomsoDanok = TekParam.Cena2SoDanok.ToString.Trim
        ElseIf dKojaCena = KojaCena.GotCena Then
            ZbirKol = "G"
            iKZali = TekParam.CenaNaslov3.ToString.Trim
            KomsoDanok = TekParam.Cena3SoDanok.ToString.Trim
        ElseIf dKojaCena = KojaCena.SpeCena Then
            ZbirKol = "S"
            iKZali = TekParam.CenaNaslovSpe.ToString.Trim
            KomsoDanok = TekParam.CenaSpeSoDanok.ToString.Trim
        End If

        ' The command uses the shared connection and the larger TimeOutGolem timeout.
        With MyCommand
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = sp
            .Parameters.Add(New SqlParameter("@Datum", Convert.ToDateTime(Datum)))
            ' The same rule is applied to each filter below: an empty string is sent as DBNull,
            ' otherwise a typed value. Here an organisational-unit code outside the Int16 range,
            ' such as "40000", makes Convert.ToInt16 throw OverflowException.
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            End If

            If KoiOe = "" Then
                .Parameters.Add(New SqlParameter("@Koi_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_OE", KoiOe))
            End If
            ' iKaZa is the stock-sign code chosen above: "S", "N", "P" or "0".
            If iKaZa = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Artikli", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Artikli", iKaZa))
            End If

            If KoiArt = "" Then
                .Parameters.Add(New SqlParameter("@Tip_Podr", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Tip_Podr", KoiArt))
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

            ' Brand and group-brand codes must parse as Int32, or Convert.ToInt32 throws before
            ' the command runs.
            If Brand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Brand", Convert.ToInt32(Brand)))
            End If

            If ZbBrand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_ZBrand", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_ZBrand", Convert.ToInt32(ZbBrand)))
            End If

            If Zal1 = "" Then
                .Parameters.Add(New SqlParameter("@KFLokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFLokacija", Zal1))
            End If

            ' @Iskluci has no DBNull case; it is always "D" or "N".
            .Parameters.Add(New SqlParameter("@Iskluci", KaK1))
            ' The Drugo and KDrugo codes go through Konv.ObjVoInt rather than Convert, but the
            ' empty check still comes first.
            If Drugo1 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo1", DBNull.Value))
            Else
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

            If KDrugo1 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo1", Konv.ObjVoInt(KDrugo1)))
            End If

            If KDrugo2 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo2", Konv.ObjVoInt(KDrugo2)))
            End If

            If KDrugo3 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo3", Konv.ObjVoInt(KDrugo3)))
            End If

            If KDrugo4 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo4", Konv.ObjVoInt(KDrugo4)))
            End If

            If KDrugo5 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo5", Konv.ObjVoInt(KDrugo5)))
            End If

            If KDrugo6 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo6", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo6", Konv.ObjVoInt(KDrugo6)))
            End If

            If KDrugo7 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo7", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo7", Konv.ObjVoInt(KDrugo7)))
            End If

            ' Serial-number bounds are passed as text, unconverted.
            If SerBrOd = "" Then
                .Parameters.Add(New SqlParameter("@SeriskiBrOd", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@SeriskiBrOd", SerBrOd))
            End If

            If SerBrDo = "" Then
                .Parameters.Add(New SqlParameter("@SeriskiBrDo", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@SeriskiBrDo", SerBrDo))
            End If
            ' IIf evaluates both branches, so Konv.ObjVoInt(SifDiv) runs even when SifDiv is
            ' empty; in that case its result is discarded and DBNull is sent.
            .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(SifDiv = "", DBNull.Value, Konv.ObjVoInt(SifDiv))))
        End With

        ' In this method the caption iZali is the fourth constructor argument and the
        ' serial/division text opis is the fifth.
        IzvPreg = New IzvPreglMater(Report, sp, NazivNaIzv, iZali, opis)
        IzvPreg.ImaFlaOpisi = True
        IzvOpisi = New IzvPreglOpisi
        ' Most slots are filled with "" or DaNe.Ne; only the filters this report actually uses are
        ' described. FlaOp is declared without a value before this call and is assigned to the
        ' viewer right after it.
        IzvOpisi.PopolniOpisi(SifOrgEd, "", KoiOe, "", "", "", "", "", "", "", "", ArtikalOd, ArtikalDo, Komintent,
            DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", Grupa, DaNe.Ne, "", Podgrupa, DaNe.Ne, "", "", DaNe.Ne,
            "", "", "", "", "", "", "", Brand, DaNe.Ne, "", KDrugo1, DaNe.Ne, "", KDrugo2, DaNe.Ne, "", KDrugo3,
            DaNe.Ne, "", KDrugo4, DaNe.Ne, "", KDrugo5, DaNe.Ne, "", ZbBrand, DaNe.Ne, "", "", DaNe.Ne, "", Lokacija,
            KFLok, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", Drugo1, DaNe.Ne, "", Drugo2, DaNe.Ne, "", Drugo3,
            DaNe.Ne, "", Drugo4, DaNe.Ne, "", Drugo5, DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne,
            "", "", "", "", "", "", "", "", "", "", "", "", "", DaNe.Ne, "", FlaOp, "", "")
        IzvPreg.FlaOpisi = FlaOp
        IzvPreg.gSifraOe = SifOrgEd
        IzvPreg.Text = NazivNaIzv
        IzvPreg.OutPutNa = EkranPrinter
        IzvPreg.Orientacija = KojData
        ' PostTekRep must receive the fully built command before the report-specific setup and
        ' Startuvaj run.
        IzvPreg.PostTekRep(MyCommand)
        ' ZalSoSerBr gets the settings that are not procedure parameters: items flag, KDrug,
        ' location display, price code, tax flag, quantity range and sort code. KolicOd and
        ' KolicDo go only here, not to the procedure.
        IzvPreg.ZalSoSerBr(KaKo1, KDrug, Sostojba, ZbirKol, KomsoDanok, KolicOd, KolicDo, KoiArt)
        IzvPreg.Startuvaj()
        ' For any other EkranPrinter value the viewer is started but never shown.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IzvPreg.Show()
        End If
    End Sub
    ''' <summary>
    ''' Movement report for serial-numbered items. The flags can override the title, report and
    ''' procedure, and the later checks win. Order of precedence is BezSerBr over PrikDupliSerBr
    ''' over PoGrad over IzvDost. For example, PoGrad and PrikDupliSerBr both Da yields crDupliSerBr
    ''' with sp_DuploVneseni_SeriskiBr.
    ''' </summary>
    Public Shared Sub PromArtSoSerBr(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal KoiOE As String, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal Podred As Podreduvanje, ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal Komintent As String, ByVal SoStavki As DaNe, ByVal SerBrOd As String, ByVal SerBrDo As String, ByVal IzvDost As DaNe, ByVal PrikDupliSerBr As DaNe, ByVal BezSerBr As DaNe, ByVal PoGrad As DaNe)
        Dim MyCommand As New SqlCommand
        Dim sp As String = "sp_ProdazbaNaKarticki"
        Dim NazivNaIzv, opis As String
        Dim iZali As String
        Dim SoKomInt, SoStav, Report As String
        NazivNaIzv = "PROMET NA ARTIKLI ZA PERIOD"
        SoStav = "N"
        SoKomInt = "S"  'Variajbla za sortiranje: S /D /K 
        Report = "crPromArtSoSerBr"
        ' Any Podreduvanje other than PoKomintent or PoDatDok keeps the default "S".
        If Podred = Podreduvanje.PoKomintent Then
            SoKomInt = "K"
        ElseIf Podred = Podreduvanje.PoDatDok Then
            SoKomInt = "D"
        End If
        If SoStavki = DaNe.Da Then
            SoStav = "D"
        End If
        ' If both serial bounds are empty, opis is never assigned here.
        If SerBrOd <> "" OrElse SerBrDo <> "" Then opis = "Seriski br.od " & SerBrOd & " do " & SerBrDo

        ' IzvDost and PoGrad change only the title and report; they keep sp_ProdazbaNaKarticki.
        If IzvDost = DaNe.Da Then
            NazivNaIzv = "IZVE[TAJ ZA DOSTAVA NA KARTI^KI"
            Report = "crIzvDostSerBr"
        End If
        If PoGrad = DaNe.Da Then
            NazivNaIzv = "PRODA@BA NA KARTI^KI PO GRADOVI"
            Report = "crIzvDostSerBrGrad"
        End If
        ' Both of these flags also switch the stored procedure, not just the layout.
        If PrikDupliSerBr = DaNe.Da Then
            NazivNaIzv = "DVOJNO VNESENI SERISKI BROEVI"
            Report = "crDupliSerBr"
            sp = "sp_DuploVneseni_SeriskiBr"
        End If
        If BezSerBr = DaNe.Da Then
            NazivNaIzv = "PRODADENI KARTI^KI BEZ SERISKI BROEVI"
            Report = "crProdKartBezSerBr"
            sp = "sp_ProdKarticki_BezSeriskiBr"
        End If
        With MyCommand
            .Connection = cn
            ' Uses the largest timeout, TimeOutOgromen, because movement spans a date range.
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .CommandText = sp
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            End If

            If KoiOE = "" Then
                .Parameters.Add(New SqlParameter("@Koi_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_OE", KoiOE))
            End If

            If ArtikalOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtikalOd))
            End If

            If ArtikalDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtikalDo))
            End If

            ' Unlike the stock report, both period dates are optional and become DBNull when
            ' empty.
            If DatDokOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatDokOd)))
            End If

            If DatDokDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDokDo)))
            End If

            If Komintent = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Komintent))
            End If

            ' The serial-range parameters are added only when BezSerBr is Ne, so
            ' sp_ProdKarticki_BezSeriskiBr receives none of them. Every other procedure gets both,
            ' as DBNull when empty.
            If BezSerBr = DaNe.Ne Then
                If SerBrOd = "" Then
                    .Parameters.Add(New SqlParameter("@SeriskiBrOd", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@SeriskiBrOd", SerBrOd))
                End If

                If SerBrDo = "" Then
                    .Parameters.Add(New SqlParameter("@SeriskiBrDo", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@SeriskiBrDo", SerBrDo))
                End If
            End If

        End With

        ' Here opis is the fourth constructor argument and iZali the fifth. iZali is declared but
        ' never assigned in this method.
        Dim IzvPreg As New IzvPreglMater(Report, sp, NazivNaIzv, opis, iZali)
        IzvPreg.ImaFlaOpisi = True
        Dim IzvOpisi As New IzvPreglOpisi
        Dim FlaOp() As String
        ' Only the organisational unit, item range and customer are described; every other slot is
        ' empty or DaNe.Ne.
        IzvOpisi.PopolniOpisi(SifOrgEd, "", KoiOE, "", "", "", "", "", "", "", "", ArtikalOd, ArtikalDo, Komintent,
            DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne,
            "", "", "", "", "", "", "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "",
            DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "",
            DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "",
            DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne,
            "", "", "", "", "", "", "", "", "", "", "", "", "", DaNe.Ne, "", FlaOp, "", "")
        IzvPreg.FlaOpisi = FlaOp
        IzvPreg.gSifraOe = SifOrgEd
        ' Unlike the stock report, this one also passes the organisational-unit group to the
        ' viewer.
        IzvPreg.gGrupaOe = KoiOE
        IzvPreg.Text = NazivNaIzv
        IzvPreg.OutPutNa = EkranPrinter
        IzvPreg.PostTekRep(MyCommand)
        ' Report-specific setup receives the sort code S, D or K and the line-item flag. As in the
        ' stock report, it runs after PostTekRep and before Startuvaj.
        IzvPreg.PromArtSerBr(SoKomInt, SoStav)
        IzvPreg.Startuvaj()
        ' Same output rule as the stock report: only "E" or "G" opens the viewer window.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IzvPreg.Show()
        End If
    End Sub

End Class
