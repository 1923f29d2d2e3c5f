' Builds and runs a sales report for a chosen period. The KakovReport value and the DaNe flags
' pick a report form, a stored procedure and title strings. A SqlCommand is then filled with
' filter parameters, where an empty string becomes DBNull. The command goes to an IzvPreglMater
' report, together with description lines from IzvPreglOpisi.PopolniOpisi and display codes, and
' the report is then started. For the invoice list without article detail, the same SqlCommand
' object is rebuilt to feed a subreport before Startuvaj runs.
Imports System.Data.SqlClient
Imports WTrgP.Branch

Partial Public Class IzvMater
    ''' <summary>
    ''' Every string filter follows one rule: an empty string means no filter and is sent as DBNull.
    ''' DaNe flags become one-letter codes. EkranPrinter goes unchanged to OutPutNa, and only "E" or
    ''' "G" make the report show itself at the end.
    ''' </summary>
    Public Shared Sub ProdPeriodPP(EkranPrinter As String, OrgEd As String, KoiOE As String, DatOd As String, DatDo As String, ArtOd As String, ArtDo As String, _
                    Kup As String, Podred As Podreduvanje, Grupa As String, Stavki As DaNe, Podgr As String, Lokac As String, TipDokProd As String, KojIzv As KakovReport, Brand As String, ZBrand As String, _
                    APod1 As String, APod2 As String, APod3 As String, APod4 As String, APod5 As String, KPod1 As String, KPod2 As String, KPod3 As String, KPod4 As String, KPod5 As String, _
                    KPod6 As String, KPod7 As String, Gradovi As String, Regioni As String, SifTip As String, Tipkup As String, SifPat As String, KomercKako As String, Nivo As String, _
                    PrikKolic As DaNe, Zbiren As DaNe, Prodazba As DaNe, APod6 As String, APod7 As String, PrikPren As DaNe, TipNal As String, BrNal As String, PoArt As DaNe)
        Dim Komanda As New SqlCommand
        ' These defaults apply when KojIzv is not PoKomintent, PoFakturi or PoArtArt, for example
        ' PoArtikl.
        Dim OznakaNaForma As String = "crProdPeriodPP"
        ' Pom is the procedure the command executes, and b is the name given to the report
        ' constructor. They differ only for PoFakturi with PoArt = Da, where b gets the "1"
        ' variant.
        Dim Pom As String = "sp_ProdPoArt"
        Dim IspratnicaFaktura As String
        Dim b As String = "sp_ProdPoArt"
        Dim p As String
        Dim vo As String
        Dim Greska As Greski
        ' vo serves as the report title, passed to the constructor and to Text. The text in these
        ' literals is kept exactly as written.
        vo = "IZVE[TAJ OD PRODA@BA ZA DDV"
        ' SP is the ordering code given to OdjavaSerBr. "S" stays only when Podred matches none of
        ' the four cases below.
        Dim SP As String = "S"
        p = ""
        Dim p1 As String = ""

        Dim ImaPrikKolic As String
        Dim PrikKoi As String
        Dim Orient As String = "S"
        Dim Prikazi As String
        Dim SoSer As String = "D"
        Dim orgd As String = "P"
        ' grk reaches the report through PrikKolic only for PoKomintent. It is "D" for Da, "N" for
        ' Ne and "X" for Nisto.
        Dim grk As String = "D"
        ' Zamen becomes "D" when Prodazba is Ne. It switches the titles below and is sent as
        ' @ZamenetiArt.
        Dim Zamen As String = "N"
        ' Prikazi and PrikKoi are the "D"/"N" forms of PrikPren and PoArt, sent as @PrikPrenosnici
        ' and @PoArtikli for PoFakturi.
        Prikazi = Konv.ObjVoStr(IIf(PrikPren = DaNe.Da, "D", "N"))
        PrikKoi = Konv.ObjVoStr(IIf(PoArt = DaNe.Da, "D", "N"))
        If Podred = Podreduvanje.Nema Then SP = "B"
        If Podred = Podreduvanje.PoDatDok Then SP = "D"
        If Podred = Podreduvanje.PoIme Then SP = "A"
        If Podred = Podreduvanje.PoKonto Then SP = "O"
        If PrikKolic = DaNe.Ne Then grk = "N"
        If PrikKolic = DaNe.Nisto Then grk = "X"
        If Stavki = DaNe.Ne Then SoSer = "N"
        If Prodazba = DaNe.Ne Then Zamen = "D"
        ' Each branch sets the form, both procedure names and the titles. orgd "L" is set here for
        ' PoKomintent and for the invoice list without articles; every other case keeps "P".
        If KojIzv = KakovReport.PoKomintent Then
            If Zbiren = DaNe.Ne Then
                OznakaNaForma = "crProdPoArtPP"
                Pom = "sp_ProdPoArt_Jallalor"
                b = "sp_ProdPoArt_Jallalor"
                vo = "PRODA@BA NA ARTIKLI PO FAKTURI"
                ' For example, with Zbiren = Ne and Prodazba = Ne, Zamen is "D", so the title
                ' changes to the replaced-articles text while the form and procedures stay the
                ' same.
                If Zamen = "D" Then
                    vo = "ZAMENETI ARTIKLI PO DOKUMENTI"
                End If
            Else
                OznakaNaForma = "crProdPoKupPP"
                Pom = "sp_ProdPoKup_Jallalor"
                b = "sp_ProdPoKup_Jallalor"
                vo = "ZBIRNA PRODA@BA NA ARTIKLI"
                If Zamen = "D" Then
                    vo = "ZAMENETI ARTIKLI"
                End If
            End If
            orgd = "L"
            If PrikKolic = DaNe.Da Then
                p = "KOLI^INA"
            Else
                p = "PAKUVAWA"
            End If
            ' This report needs an organisational unit, either a single code or a list. Without
            ' one, a message is shown and the sub leaves before any command is built or run.
            If OrgEd = "" AndAlso KoiOE = "" Then
                Msg.Por("VnOrgEd")
                Exit Sub
            End If
        ElseIf KojIzv = KakovReport.PoFakturi Then
            If PoArt = DaNe.Da Then
                OznakaNaForma = "crSpisokFaktPPPoArt"
                Pom = "sp_SpisokNaFakturi"
                b = "sp_SpisokNaFakturi1"
                vo = "PRODA@BA PO ARTIKLI"
            Else
                OznakaNaForma = "crSpisokFaktPP"
                Pom = "sp_SpisokNaFakturi"
                b = "sp_SpisokNaFakturi"
                orgd = "L"
                vo = "SPISOK NA FAKTURI"
            End If
            ' The subtitle p gets the code and looked-up name of the APod6 filter, for example
            ' "12" with name X gives "12  X". If the lookup fails, p stays unchanged.
            If APod6 <> "" Then
                Dim BzDr As New BazaDrugoX
                BzDr.KoeDrugo = "6"
                If BzDr.Podigni(APod6, PodigniOpcii.Postoecki, Greska) Then
                    p = APod6 + "  " + BzDr.Ime
                End If
            End If
            ' The APod7 part is added after a line break. If only APod7 resolves, p starts with
            ' vbCrLf because p was still empty.
            If APod7 <> "" Then
                Dim BzDr As New BazaDrugoX
                BzDr.KoeDrugo = "7"
                If BzDr.Podigni(APod7, PodigniOpcii.Postoecki, Greska) Then
                    p = p & vbCrLf & APod7 & "  " & BzDr.Ime
                End If
            End If
            If PrikPren = DaNe.Da Then p1 = "VKLU^ENI PRENOSNICI"
        ElseIf KojIzv = KakovReport.PoArtArt Then
            OznakaNaForma = "crVrednAmbPP"
            Pom = "sp_VrednostNaAmbalazaPoDok"
            b = "sp_VrednostNaAmbalazaPoDok"
            vo = "VREDNOST NA AMBALA@A"
        End If
        ' The common filters come first. Numeric codes go through Konv.ObjVoInt and dates through
        ' Konv.ObjVoDate. IIf evaluates both of its arguments, so each conversion also runs for an
        ' empty string, and its result is then dropped in favour of DBNull.
        With Komanda
            .Connection = modPrv.Cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = Pom
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@Koi_OE", IIf(KoiOE = "", DBNull.Value, KoiOE)))
            .Parameters.Add(New SqlParameter("@Datum_Dok_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlParameter("@Datum_Dok_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
            .Parameters.Add(New SqlParameter("@TipDokProd", IIf(TipDokProd = "", DBNull.Value, TipDokProd)))
            .Parameters.Add(New SqlParameter("@Sifra_Kup", IIf(Kup = "", DBNull.Value, Kup)))
            .Parameters.Add(New SqlParameter("@KPod1", IIf(KPod1 = "", DBNull.Value, Konv.ObjVoInt(KPod1))))
            .Parameters.Add(New SqlParameter("@KPod2", IIf(KPod2 = "", DBNull.Value, Konv.ObjVoInt(KPod2))))
            .Parameters.Add(New SqlParameter("@KPod3", IIf(KPod3 = "", DBNull.Value, Konv.ObjVoInt(KPod3))))
            .Parameters.Add(New SqlParameter("@KPod4", IIf(KPod4 = "", DBNull.Value, Konv.ObjVoInt(KPod4))))
            .Parameters.Add(New SqlParameter("@KPod5", IIf(KPod5 = "", DBNull.Value, Konv.ObjVoInt(KPod5))))
            .Parameters.Add(New SqlParameter("@KPod6", IIf(KPod6 = "", DBNull.Value, Konv.ObjVoInt(KPod6))))
            .Parameters.Add(New SqlParameter("@KPod7", IIf(KPod7 = "", DBNull.Value, Konv.ObjVoInt(KPod7))))
            .Parameters.Add(New SqlParameter("@Koi_Gradovi", IIf(Gradovi = "", DBNull.Value, Gradovi)))
            .Parameters.Add(New SqlParameter("@Koi_Regioni", IIf(Regioni = "", DBNull.Value, Regioni)))
            .Parameters.Add(New SqlParameter("@Sifra_Tip", IIf(SifTip = "", DBNull.Value, Konv.ObjVoInt(SifTip))))
            .Parameters.Add(New SqlParameter("@TipKup", IIf(Tipkup = "", DBNull.Value, Tipkup)))
            .Parameters.Add(New SqlParameter("@Sifra_Nivo", IIf(Nivo = "", DBNull.Value, Nivo)))
            .Parameters.Add(New SqlParameter("@Sifra_Pat", IIf(SifPat = "", DBNull.Value, SifPat)))
            .Parameters.Add(New SqlParameter("@KomercKako", IIf(KomercKako = "", DBNull.Value, KomercKako)))

            ' PoFakturi and PoArtArt add nothing here. Every other report gets the article range,
            ' location, APod1–APod5 and the two Drg codes. Because PoFakturi is excluded,
            ' APod1–APod5 are never added twice with the block below.
            Select Case KojIzv
                Case KakovReport.PoFakturi

                Case KakovReport.PoArtArt
                Case Else
                    .Parameters.Add(New SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
                    .Parameters.Add(New SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))
                    .Parameters.Add(New SqlParameter("@Lokacija", IIf(Lokac = "", DBNull.Value, Lokac)))
                    .Parameters.Add(New SqlParameter("@APod1", IIf(APod1 = "", DBNull.Value, Konv.ObjVoInt(APod1))))
                    .Parameters.Add(New SqlParameter("@APod2", IIf(APod2 = "", DBNull.Value, Konv.ObjVoInt(APod2))))
                    .Parameters.Add(New SqlParameter("@APod3", IIf(APod3 = "", DBNull.Value, Konv.ObjVoInt(APod3))))
                    .Parameters.Add(New SqlParameter("@APod4", IIf(APod4 = "", DBNull.Value, Konv.ObjVoInt(APod4))))
                    .Parameters.Add(New SqlParameter("@APod5", IIf(APod5 = "", DBNull.Value, Konv.ObjVoInt(APod5))))
                    .Parameters.Add(New SqlParameter("@Sifra_Drg", IIf(Brand = "", DBNull.Value, Konv.ObjVoInt(Brand))))
                    .Parameters.Add(New SqlParameter("@Sifra_Drg1", IIf(ZBrand = "", DBNull.Value, Konv.ObjVoInt(ZBrand))))
                    ' PoArtikl is the only case that reaches this branch without @ZamenetiArt.
                    If KojIzv <> KakovReport.PoArtikl Then
                        .Parameters.Add(New SqlParameter("@ZamenetiArt", Zamen))
                    End If
            End Select
            ' Group and subgroup are sent to every procedure except the packaging report.
            If KojIzv <> KakovReport.PoArtArt Then
                .Parameters.Add(New SqlParameter("@Sifra_Gr", IIf(Grupa = "", DBNull.Value, Grupa)))
                .Parameters.Add(New SqlParameter("@Sifra_Podg", IIf(Podgr = "", DBNull.Value, Podgr)))
            End If
            ' The invoice procedures also get APod6 and APod7, the order code and number, and the
            ' two "D"/"N" flags. KPod6 and KPod7 were already added above for this command.
            If KojIzv = KakovReport.PoFakturi Then
                .Parameters.Add(New SqlParameter("@APod1", IIf(APod1 = "", DBNull.Value, Konv.ObjVoInt(APod1))))
                .Parameters.Add(New SqlParameter("@APod2", IIf(APod2 = "", DBNull.Value, Konv.ObjVoInt(APod2))))
                .Parameters.Add(New SqlParameter("@APod3", IIf(APod3 = "", DBNull.Value, Konv.ObjVoInt(APod3))))
                .Parameters.Add(New SqlParameter("@APod4", IIf(APod4 = "", DBNull.Value, Konv.ObjVoInt(APod4))))
                .Parameters.Add(New SqlParameter("@APod5", IIf(APod5 = "", DBNull.Value, Konv.ObjVoInt(APod5))))
                .Parameters.Add(New SqlParameter("@APod6", IIf(APod6 = "", DBNull.Value, Konv.ObjVoInt(APod6))))
                .Parameters.Add(New SqlParameter("@APod7", IIf(APod7 = "", DBNull.Value, Konv.ObjVoInt(APod7))))
                .Parameters.Add(New SqlParameter("@Sifra_Nal", IIf(TipNal = "", DBNull.Value, Konv.ObjVoInt(TipNal))))
                .Parameters.Add(New SqlParameter("@Broj_Nal", IIf(BrNal = "", DBNull.Value, Konv.ObjVoInt(BrNal))))
                .Parameters.Add(New SqlParameter("@PrikPrenosnici", Prikazi))

                .Parameters.Add(New SqlParameter("@PoArtikli", PrikKoi))

            End If
        End With
        ' The title is passed here and set again through Text below.
        Dim ReportProd As New IzvPreglMater(OznakaNaForma, b, vo, p, p1)
        ReportProd.ImaFlaOpisi = True
        Dim OP As New IzvPreglOpisi
        Dim FlOpisi As String()
        ' FlOpisi starts as Nothing and gets content only through this call. The long positional
        ' list must keep its order, since each "" or DaNe.Ne marks an unused slot of PopolniOpisi.
        IzvPreglOpisi.PopolniOpisi(OrgEd, "", KoiOE, DatOd, DatDo, "", "", "", "", _
        BrNal, "", ArtOd, ArtDo, Kup, _
        DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", _
        DaNe.Ne, "", "", DaNe.Ne, Grupa, "", _
        DaNe.Ne, Podgr, Tipkup, DaNe.Ne, "", "", _
        "", TipDokProd, "", TipNal, "", Brand, _
        DaNe.Ne, "", KPod1, DaNe.Ne, "", KPod2, _
        DaNe.Ne, "", KPod3, DaNe.Ne, "", KPod4, DaNe.Ne, _
        "", KPod5, DaNe.Ne, "", ZBrand, DaNe.Ne, "", SifPat, _
        DaNe.Ne, "", Lokac, DaNe.Ne, Nivo, DaNe.Ne, "", _
        DaNe.Ne, Gradovi, Regioni, DaNe.Ne, "", _
        APod1, DaNe.Ne, "", APod2, DaNe.Ne, "", APod3, DaNe.Ne, "", APod4, DaNe.Ne, "", APod5, _
        DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", "", "", "", "", _
        KomercKako, "", "", "", "", "", "", DaNe.Ne, "", FlOpisi, "", "")
        ReportProd.FlaOpisi = FlOpisi

        ReportProd.Text = vo
        ReportProd.OutPutNa = EkranPrinter
        ReportProd.Orientacija = orgd
        ' Text, OutPutNa and Orientacija are set before the main command is handed over.
        ReportProd.PostTekRep(Komanda)
        ' The detail code ("D", or "N" when Stavki is Ne) and the ordering code from Podred are
        ' passed together.
        ReportProd.OdjavaSerBr(SoSer, SP)
        If KojIzv = KakovReport.PoKomintent Then
            ReportProd.PrikKolic(grk)
        End If
        ' The invoice list without articles gets a subreport. It uses the same Komanda object with
        ' the parameters cleared and refilled. Unlike the main command, it sends no KPod6 or
        ' KPod7, and @PoArtikli is fixed to "D".
        If KojIzv = KakovReport.PoFakturi AndAlso PoArt = DaNe.Ne Then
            With Komanda
                .Connection = modPrv.Cn
                .CommandTimeout = TekOpc.TimeOutGolem
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SpisokNaFakturi"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
                .Parameters.Add(New SqlParameter("@Koi_OE", IIf(KoiOE = "", DBNull.Value, KoiOE)))
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
                .Parameters.Add(New SqlParameter("@TipDokProd", IIf(TipDokProd = "", DBNull.Value, TipDokProd)))
                .Parameters.Add(New SqlParameter("@Sifra_Kup", IIf(Kup = "", DBNull.Value, Kup)))
                .Parameters.Add(New SqlParameter("@KPod1", IIf(KPod1 = "", DBNull.Value, Konv.ObjVoInt(KPod1))))
                .Parameters.Add(New SqlParameter("@KPod2", IIf(KPod2 = "", DBNull.Value, Konv.ObjVoInt(KPod2))))
                .Parameters.Add(New SqlParameter("@KPod3", IIf(KPod3 = "", DBNull.Value, Konv.ObjVoInt(KPod3))))
                .Parameters.Add(New SqlParameter("@KPod4", IIf(KPod4 = "", DBNull.Value, Konv.ObjVoInt(KPod4))))
                .Parameters.Add(New SqlParameter("@KPod5", IIf(KPod5 = "", DBNull.Value, Konv.ObjVoInt(KPod5))))
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", IIf(Gradovi = "", DBNull.Value, Gradovi)))
                .Parameters.Add(New SqlParameter("@Koi_Regioni", IIf(Regioni = "", DBNull.Value, Regioni)))
                .Parameters.Add(New SqlParameter("@Sifra_Tip", IIf(SifTip = "", DBNull.Value, Konv.ObjVoInt(SifTip))))
                .Parameters.Add(New SqlParameter("@TipKup", IIf(Tipkup = "", DBNull.Value, Tipkup)))
                .Parameters.Add(New SqlParameter("@Sifra_Nivo", IIf(Nivo = "", DBNull.Value, Nivo)))
                .Parameters.Add(New SqlParameter("@Sifra_Pat", IIf(SifPat = "", DBNull.Value, SifPat)))
                .Parameters.Add(New SqlParameter("@KomercKako", IIf(KomercKako = "", DBNull.Value, KomercKako)))
                .Parameters.Add(New SqlParameter("@Sifra_Gr", IIf(Grupa = "", DBNull.Value, Grupa)))
                .Parameters.Add(New SqlParameter("@Sifra_Podg", IIf(Podgr = "", DBNull.Value, Podgr)))
                .Parameters.Add(New SqlParameter("@APod1", IIf(APod1 = "", DBNull.Value, Konv.ObjVoInt(APod1))))
                .Parameters.Add(New SqlParameter("@APod2", IIf(APod2 = "", DBNull.Value, Konv.ObjVoInt(APod2))))
                .Parameters.Add(New SqlParameter("@APod3", IIf(APod3 = "", DBNull.Value, Konv.ObjVoInt(APod3))))
                .Parameters.Add(New SqlParameter("@APod4", IIf(APod4 = "", DBNull.Value, Konv.ObjVoInt(APod4))))
                .Parameters.Add(New SqlParameter("@APod5", IIf(APod5 = "", DBNull.Value, Konv.ObjVoInt(APod5))))
                .Parameters.Add(New SqlParameter("@APod6", IIf(APod6 = "", DBNull.Value, Konv.ObjVoInt(APod6))))
                .Parameters.Add(New SqlParameter("@APod7", IIf(APod7 = "", DBNull.Value, Konv.ObjVoInt(APod7))))
                .Parameters.Add(New SqlParameter("@Sifra_Nal", IIf(TipNal = "", DBNull.Value, Konv.ObjVoInt(TipNal))))
                .Parameters.Add(New SqlParameter("@Broj_Nal", IIf(BrNal = "", DBNull.Value, Konv.ObjVoInt(BrNal))))
                .Parameters.Add(New SqlParameter("@PrikPrenosnici", Prikazi))
                .Parameters.Add(New SqlParameter("@PoArtikli", "D"))
            End With

            ' The subreport is bound under the name "sp_SpisokNaFakturi1", while the command
            ' itself executes sp_SpisokNaFakturi.
            ReportProd.PostSubReport(Komanda, "sp_SpisokNaFakturi1")
        End If
        ' Startuvaj runs only after the main command and any subreport are in place.
        ReportProd.Startuvaj()
        ' For any other EkranPrinter value, the report is started but not shown here.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then

            ReportProd.Show()

        End If


    End Sub


End Class
