' Builds and launches four reports, each from its own Shared sub that turns string filter
' arguments into the parameters of a stored-procedure SqlCommand on the shared connection cn,
' mapping empty strings to DBNull. Each sub also builds header texts from its inputs and from
' names looked up through Podigni, then creates an IzvPreglFin and attaches the finished command
' with PostTekRep. Only after that does it call Startuvaj, and it calls Show only when
' EkranPrinter is "E" or "G". IzvZaDolg and SporCeni2Bazi also fill a description array through
' IzvPreglOpisi.PopolniOpisi and hand it to the report. No state is kept between calls: every call
' builds its own command and report.
Imports System.Data.SqlClient
Imports WTrgPData
Imports WTrgPUtil

Partial Public Class IzvFin
    ''' <summary>
    ''' Runs sp_Izv_Za_Dolguvanja filtered by document dates, customer range, KPod1 to KPod5,
    ''' regions, cities, types, Nivo, flags and division. Den1 and Den2 do not go into the command;
    ''' they are converted to integers and given to rpt.IzvDolg after the command is attached.
    ''' </summary>
    Public Shared Sub IzvZaDolg(ByVal EkranPrinter As String, _
                               ByVal DatOd As String, ByVal DatDo As String, ByVal KupOd As String, ByVal kupdo As String, _
                               ByVal KPod1 As String, ByVal KPod2 As String, _
                               ByVal KPod3 As String, ByVal KPod4 As String, ByVal KPod5 As String, _
                               ByVal Regioni As String, ByVal Gradovi As String, _
                               ByVal SifTip As String, ByVal TipKup As String, ByVal SifPat As String, ByVal IstTek As String, ByVal Nivo As String, _
                               ByVal Aktiven As String, ByVal MozeIsporaka As String, _
                               ByVal DatDolg As String, ByVal GrpBy As GrupirajPo, ByVal Den1 As String, ByVal Den2 As String, ByVal Divizija As String)

        Dim cmd As New SqlCommand
        Dim rpt As IzvPreglFin
        Dim rptO As WTrgPUtil.IzvPreglOpisi
        Dim sCrt As String
        Dim sSqlIzv As String
        Dim sVoSqlReportName As String
        Dim sNazRep As String
        Dim sOpisFirma As String = ""
        Dim FlaOpisi() As String
        Dim Grupiraj As String

        ' Layout name, procedure name and title; the same procedure name is both executed by cmd
        ' and passed to the report constructor.
        sVoSqlReportName = "crIzvZaDolg"
        sSqlIzv = "sp_Izv_Za_Dolguvanja"
        sNazRep = "IZVE[TAJ ZA DOLGUVAWA"

        sOpisFirma = ""
        sCrt = ""
        ' Grupiraj is "P" only for GrupirajPo.PoKasa and "K" for every other value, so @GrupirajPo
        ' is never sent as NULL even though its parameter line checks for empty.
        Grupiraj = "K"
        If GrpBy = GrupirajPo.PoKasa Then Grupiraj = "P"

        ' The header always carries the debt date, even when DatDolg is empty; in that case it
        ' holds whatever Konv.ObjVoDate returns for an empty string.
        sOpisFirma = "Datum na dolg: " & Konv.ObjVoDate(DatDolg)

        Dim dv As BazaDivizii
        Dim err As Greski
        ' The division label goes into sCrt only when a code is given and Podigni finds an
        ' existing record; otherwise sCrt stays empty. The lookup uses the code as text, while the
        ' command sends it converted to an integer.
        If Divizija <> "" Then
            dv = New BazaDivizii
            If dv.Podigni(Divizija, PodigniOpcii.Postoecki, err) Then
                sCrt = Divizija & " " & dv.Ime
            End If
        End If

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            .CommandText = sSqlIzv
            ' IIf evaluates both branch expressions before choosing, so Konv is called even with
            ' an empty string and its result is then discarded in favour of DBNull.
            .Parameters.Add(New SqlParameter("@Datum_DokOd", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlParameter("@Datum_DokDo", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
            ' Customer codes, cities, regions and TipKup go as plain strings, while the KPod,
            ' SifPat, SifTip and division codes are converted to integers.
            .Parameters.Add(New SqlParameter("@Sifra_KupOd", IIf(KupOd = "", DBNull.Value, KupOd)))
            .Parameters.Add(New SqlParameter("@Sifra_KupDo", IIf(kupdo = "", DBNull.Value, kupdo)))
            .Parameters.Add(New SqlParameter("@KPod1", IIf(KPod1 = "", DBNull.Value, Konv.ObjVoInt(KPod1))))
            .Parameters.Add(New SqlParameter("@KPod2", IIf(KPod2 = "", DBNull.Value, Konv.ObjVoInt(KPod2))))
            .Parameters.Add(New SqlParameter("@KPod3", IIf(KPod3 = "", DBNull.Value, Konv.ObjVoInt(KPod3))))
            .Parameters.Add(New SqlParameter("@KPod4", IIf(KPod4 = "", DBNull.Value, Konv.ObjVoInt(KPod4))))
            .Parameters.Add(New SqlParameter("@KPod5", IIf(KPod5 = "", DBNull.Value, Konv.ObjVoInt(KPod5))))
            .Parameters.Add(New SqlParameter("@Koi_Gradovi", IIf(Gradovi = "", DBNull.Value, Gradovi)))
            .Parameters.Add(New SqlParameter("@Koi_Regioni", IIf(Regioni = "", DBNull.Value, Regioni)))
            .Parameters.Add(New SqlParameter("@TipKup", IIf(TipKup = "", DBNull.Value, TipKup)))
            .Parameters.Add(New SqlParameter("@Sifra_Pat", IIf(SifPat = "", DBNull.Value, Konv.ObjVoInt(SifPat))))
            .Parameters.Add(New SqlParameter("@KomercKako", IIf(IstTek = "", DBNull.Value, IstTek)))
            .Parameters.Add(New SqlParameter("@Sifra_Nivo", IIf(Nivo = "", DBNull.Value, Nivo)))

            .Parameters.Add(New SqlParameter("@Sifra_Tip", IIf(SifTip = "", DBNull.Value, Konv.ObjVoInt(SifTip))))

            .Parameters.Add(New SqlParameter("@Aktiven", IIf(Aktiven = "", DBNull.Value, Aktiven)))
            .Parameters.Add(New SqlParameter("@MozeIsporaka", IIf(MozeIsporaka = "", DBNull.Value, MozeIsporaka)))


            .Parameters.Add(New SqlParameter("@Datum_Dolg", IIf(DatDolg = "", DBNull.Value, Konv.ObjVoDate(DatDolg))))
            .Parameters.Add(New SqlParameter("@GrupirajPo", IIf(Grupiraj = "", DBNull.Value, Grupiraj)))
            .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(Divizija = "", DBNull.Value, Konv.ObjVoInt(Divizija))))
        End With

        ' Constructor order is layout, procedure, title, then sOpisFirma (debt date) and sCrt
        ' (division label).
        rpt = New IzvPreglFin(sVoSqlReportName, sSqlIzv, sNazRep, sOpisFirma, sCrt)
        rpt.ImaFlaOpisi = True
        rptO = New IzvPreglOpisi
        ' PopolniOpisi takes a long positional list where each filter value sits in a fixed slot,
        ' with empty strings and DaNe.Ne filling unused ones. Inserting, removing or moving an
        ' argument shifts every later slot. FlaOpisi, passed near the end, is attached to the
        ' report right after the call.
        IzvPreglOpisi.PopolniOpisi("", "", "", DatOd, DatDo, "", "", "", "", "", _
            "", "", "", "", DaNe.Ne, KupOd, DaNe.Ne, kupdo, DaNe.Ne, "", _
            DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", TipKup, DaNe.Ne, _
            "", "", "", "", "", "", "", "", DaNe.Ne, "", KPod1, DaNe.Ne, _
            "", KPod2, DaNe.Ne, "", KPod3, DaNe.Ne, "", KPod4, DaNe.Ne, "", _
            KPod5, DaNe.Ne, "", "", DaNe.Ne, "", SifPat, DaNe.Ne, "", "", _
            DaNe.Ne, Nivo, DaNe.Ne, "", DaNe.Ne, Gradovi, "", DaNe.Ne, _
            Regioni, "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", _
            DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
            "", "", "", "", "", "", _
            IstTek, "", "", "", "", "", "", DaNe.Ne, "", FlaOpisi, "", "")
        rpt.FlaOpisi = FlaOpisi
        rpt.Text = sNazRep
        rpt.OutPutNa = EkranPrinter

        ' Order of calls: the built command goes to the report, then IzvDolg receives the two
        ' integers, then Startuvaj runs. For EkranPrinter values other than "E" or "G", this code
        ' does not call Show.
        rpt.PostTekRep(cmd)
        rpt.IzvDolg(Konv.ObjVoInt(Den1), Konv.ObjVoInt(Den2))

        rpt.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            rpt.Show()
        End If

    End Sub

    ''' <summary>
    ''' Runs sp_SporedbaCeni_DveBazi for OrgEd against OrgEd2 of the database named by Baza2,
    ''' filtered by article range, Gr, Podg, Brand and APod1 to APod5. KoiCeni chooses both the
    ''' procedure filter and the header text.
    ''' </summary>
    Public Shared Sub SporCeni2Bazi(ByVal EkranPrinter As String, _
                                 ByVal OrgEd As String, _
                                 ByVal OrgEd2 As String, _
                                 ByVal Baza2 As String, _
                                 ByVal APod1 As String, _
                                 ByVal APod2 As String, _
                                 ByVal APod3 As String, _
                                 ByVal APod4 As String, _
                                 ByVal APod5 As String, _
                                 ByVal ArtOd As String, ByVal ArtDo As String, _
                                 ByVal Gr As String, ByVal Podg As String, _
                                 ByVal Brand As String, _
                                 ByVal SoDanok As DaNe, _
                                 ByVal KoiCeni As String)

        Dim cmd As New SqlCommand
        Dim SoDanok_sp As String
        Dim rpt As IzvPreglFin
        Dim rptO As WTrgPUtil.IzvPreglOpisi
        Dim sCrt As String
        Dim sSqlIzv As String
        Dim sVoSqlReportName As String
        Dim sNazRep As String
        Dim sOpisFirma As String = ""
        Dim FlaOpisi() As String

        sVoSqlReportName = "crSporCeni2Bazi"
        sSqlIzv = "sp_SporedbaCeni_DveBazi"
        sNazRep = "SPOREDBA NA MALOPRODA@NI CENI"
        sOpisFirma = ""


        sCrt = "Site ceni"
        ' SoDanok_sp is "N" only for DaNe.Ne and "D" otherwise. The same letter is sent as
        ' @SoDanok and passed to PopolniOpisi.
        SoDanok_sp = "D"
        'Parametar za SoDanok == true -> "D"
        If SoDanok = DaNe.Ne Then
            SoDanok_sp = "N"
        End If
        ' OrgEd, OrgEd2 and Baza2 are all required. If one is empty, Msg.Por shows the keyed
        ' message and the sub returns before any command or report exists. Because of this check,
        ' the DBNull branches for @Sifra_OE and @Sifra_Oe_Baza2 are never taken.
        If OrgEd = "" OrElse OrgEd2 = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If

        If Baza2 = "" Then
            Msg.Por("VnBaza2")
            Exit Sub
        End If
        sOpisFirma = "Org.ed. " & OrgEd & " sporedeno so org.ed " & OrgEd2 & " od bazata " & Baza2

        ' "G", "M", "E" and "R" each replace the header text. Any other KoiCeni, including empty,
        ' keeps "Site ceni", and KoiCeni itself is still sent unchanged as @KoiCeni.
        If KoiCeni = "G" Then sCrt = "Pogolemi ceni"
        If KoiCeni = "M" Then sCrt = "Pomali ceni"
        If KoiCeni = "E" Then sCrt = "Ednakvi ceni"
        If KoiCeni = "R" Then sCrt = "Razli~ni ceni"

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            .CommandText = sSqlIzv
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@Sifra_Oe_Baza2", IIf(OrgEd2 = "", DBNull.Value, Konv.ObjVoInt(OrgEd2))))
            ' Baza2 has no NULL mapping because the earlier check guarantees it is non-empty.
            .Parameters.Add(New SqlParameter("@Baza2", Baza2))

            'Site ceni !!! A ne vo stil od s.p. PokaziPD = da ili ne
            .Parameters.Add(New SqlParameter("@SoDanok", SoDanok_sp))

            .Parameters.Add(New SqlParameter("@KoiCeni", KoiCeni))

            '22.02.2008 - addirano kako nov parametar
            .Parameters.Add(New SqlParameter("@ADrugo1", IIf(APod1 = "", DBNull.Value, Konv.ObjVoInt(APod1))))
            ' All five APod codes and Brand are converted to integers, while ArtOd, ArtDo, Gr and
            ' Podg stay strings.
            .Parameters.Add(New SqlParameter("@ADrugo2", IIf(APod2 = "", DBNull.Value, Konv.ObjVoInt(APod2))))
            .Parameters.Add(New SqlParameter("@ADrugo3", IIf(APod3 = "", DBNull.Value, Konv.ObjVoInt(APod3))))
            .Parameters.Add(New SqlParameter("@ADrugo4", IIf(APod4 = "", DBNull.Value, Konv.ObjVoInt(APod4))))
            .Parameters.Add(New SqlParameter("@ADrugo5", IIf(APod5 = "", DBNull.Value, Konv.ObjVoInt(APod5))))

            .Parameters.Add(New SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))
            .Parameters.Add(New SqlParameter("@Sifra_Gr", IIf(Gr = "", DBNull.Value, Gr)))
            .Parameters.Add(New SqlParameter("@Sifra_Podg", IIf(Podg = "", DBNull.Value, Podg)))
            .Parameters.Add(New SqlParameter("@Sifra_Drg", IIf(Brand = "", DBNull.Value, Konv.ObjVoInt(Brand))))
        End With

        rpt = New IzvPreglFin(sVoSqlReportName, sSqlIzv, sNazRep, sOpisFirma, sCrt)
        rpt.ImaFlaOpisi = True
        rptO = New IzvPreglOpisi
        ' Same positional rule as in IzvZaDolg; here the SoDanok letter, not the DaNe value, fills
        ' its slot.
        IzvPreglOpisi.PopolniOpisi("", "", "", "", "", "", "", "", "", "", _
            "", ArtOd, ArtDo, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, "", _
            DaNe.Ne, "", Gr, DaNe.Ne, "", Podg, DaNe.Ne, "", "", DaNe.Ne, _
            "", "", "", "", "", "", "", Brand, DaNe.Ne, "", "", DaNe.Ne, _
            "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", _
            DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, "", "", DaNe.Ne, _
            "", DaNe.Ne, "", DaNe.Ne, "", "", DaNe.Ne, _
            "", APod1, DaNe.Ne, "", APod2, DaNe.Ne, "", APod3, DaNe.Ne, _
            "", APod4, DaNe.Ne, "", APod5, DaNe.Ne, "", "", DaNe.Ne, "", _
            "", DaNe.Ne, "", "", "", "", "", "", "", "", "", "", "", SoDanok_sp, _
            "", DaNe.Ne, "", FlaOpisi, "", "")
        rpt.FlaOpisi = FlaOpisi
        rpt.Text = sNazRep
        rpt.OutPutNa = EkranPrinter

        ' Unlike IzvZaDolg, there is no IzvDolg step; the report starts directly after receiving
        ' the command.
        rpt.PostTekRep(cmd)
        rpt.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            rpt.Show()
        End If
    End Sub


    ''' <summary>
    ''' Runs sp_Nagraduvanje_Komercijalisti for one month given by God and Mesec, optionally limited
    ''' to Pat and GOrgEd. Stavki chooses the layout, the orientation letter and the procedure name
    ''' handed to the report.
    ''' </summary>
    Public Shared Sub NagrPatn(ByVal EkranPrinter As String, ByVal Pat As String, ByVal God As Integer, ByVal Mesec As Integer, ByVal Stavki As DaNe, ByVal GOrgEd As String)
        Dim cmd As New SqlCommand
        Dim rpt As IzvPreglFin
        Dim sCrt As String
        Dim sSqlIzv As String
        Dim sSqlIzvRep As String
        Dim sOpisFirma As String
        Dim sVoSqlReportName As String
        Dim sNazIzv As String
        Dim SoStavki As String
        Dim Orient As String
        Dim Pt As BazaPatnici
        Dim Gt As BazaGrOrg
        Dim err As Greski

        sVoSqlReportName = "crNagrPatn"
        sSqlIzv = "sp_Nagraduvanje_Komercijalisti"

        'Parametrite se isti 
        sSqlIzvRep = "sp_Nagraduvanje_Komercijalisti"
        sNazIzv = "NAGRADUVAWE - KOMERCIJALISTI"
        sCrt = ""
        sOpisFirma = ""

        ' Worked cases: Stavki = DaNe.Ne gives SoStavki "N", Orient "L", layout crNagrPatn and
        ' report procedure sp_Nagraduvanje_Komercijalisti. Any other value gives "D", "P",
        ' crNagrPatn1 and sp_Nagraduvanje_Komercijalisti1. The command always executes sSqlIzv, so
        ' only the name given to the report differs.
        SoStavki = "D"
        Orient = "P"
        If Stavki = DaNe.Ne Then
            SoStavki = "N"
            Orient = "L"
        Else
            sVoSqlReportName = "crNagrPatn1"
            sSqlIzvRep = "sp_Nagraduvanje_Komercijalisti1"
        End If


        ' The header period is Mesec, a slash, then God, each converted by Konv.ObjVoStr.
        sCrt = Konv.ObjVoStr(Mesec) & "/" & Konv.ObjVoStr(God)

        ' The Pat name comes first, and the GrOrg name is added after a CrLf. If only GOrgEd
        ' resolves, the text starts with a line break, since it is not trimmed here as it is in
        ' NagrPatn2.
        If Pat <> "" Then
            Pt = New BazaPatnici
            If Pt.Podigni(Pat, PodigniOpcii.Postoecki, err) Then
                sOpisFirma = Pat & " " & Pt.Ime
            End If
        End If
        If GOrgEd <> "" Then
            Gt = New BazaGrOrg
            If Gt.Podigni(GOrgEd, PodigniOpcii.Postoecki, err) Then
                sOpisFirma = sOpisFirma & ControlChars.CrLf & GOrgEd & " " & Gt.ImeGrOrg
            End If
        End If
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            .CommandText = sSqlIzv
            ' Pat is converted to an integer and GOrgEd stays a string; God and Mesec are sent
            ' directly and are never NULL.
            .Parameters.Add(New SqlParameter("@Sifra_Pat", IIf(Pat = "", DBNull.Value, Konv.ObjVoInt(Pat))))
            .Parameters.Add(New SqlParameter("@Sif_GrOrg", IIf(GOrgEd = "", DBNull.Value, GOrgEd)))
            .Parameters.Add(New SqlParameter("@Godina", God))
            .Parameters.Add(New SqlParameter("@Mesec", Mesec))
            .Parameters.Add(New SqlParameter("@SoStavki", SoStavki))

        End With

        ' Here sCrt (the period) fills the fourth constructor position and sOpisFirma the fifth,
        ' the reverse of the other three subs.
        rpt = New IzvPreglFin(sVoSqlReportName, sSqlIzvRep, sNazIzv, sCrt, sOpisFirma)
        rpt.Text = sNazIzv
        rpt.OutPutNa = EkranPrinter
        ' Orientation is set before the command is attached and the report started.
        rpt.Orientacija = Orient
        rpt.PostTekRep(cmd)
        rpt.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            rpt.Show()
        End If

    End Sub


    Public Shared Sub NagrPatn2(ByVal EkranPrinter As String, ByVal Pat As String, ByVal DatOd As String, ByVal DatDo As String, ByVal Stavki As DaNe, ByVal GOrgEd As String, ByVal Oe As String, ByVal KoiGradovi As String, ByVal IskluciKup As String)
        Dim cmd As New SqlCommand
        Dim rpt As IzvPreglFin
        Dim sCrt As String
        Dim sSqlIzv As String
        Dim sVoSqlReportName As String
        Dim sNazIzv As String
        Dim sOpisFirma As String
        Dim SoStavki As String
        Dim Pt As BazaPatnici
        Dim OE1 As BazaOrgEd
        Dim err As Greski
        Dim Nagr2_PatnLokArt As String

        sVoSqlReportName = "crNagrPatnArt"
        sSqlIzv = "sp_Nagraduvanje_Komerc_PoArt"

        sNazIzv = "NAGRADUVAWE - KOMERCIJALISTI"
        sCrt = ""
        sOpisFirma = ""

        SoStavki = "D"

        ' The setting is normalised: "D" stays, and anything else, including empty, becomes "N".
        ' @PatnikPoLokOdArt therefore always receives one of those two letters.
        Nagr2_PatnLokArt = TekParam.ZemiStr("Nagr2_PatnLokArt") 'Patnik se zema po lokacija od artiklot
        If Nagr2_PatnLokArt <> "D" Then
            Nagr2_PatnLokArt = "N" 'Patnik se zema po tekovna org. sto ja ima vo PS-ot
        End If

        ' Stavki = DaNe.Ne switches to layout crNagrPatnArt1 with "N"; any other value keeps
        ' crNagrPatnArt with "D".
        If Stavki = DaNe.Ne Then
            sVoSqlReportName = "crNagrPatnArt1"
            SoStavki = "N"
        End If

        ' The date header is built only when DatOd is given; DatDo is formatted without its own
        ' emptiness check.
        If DatOd <> "" Then
            sCrt = "Dokumenti od " & Konv.DateTimeVoDat(DatOd) & " do " & Konv.DateTimeVoDat(DatDo)
        End If

        ' Each later piece is appended after a CrLf, and the Trim calls at the constructor remove
        ' a leading break. For example, empty DatOd with IskluciKup "12,15" yields CrLf plus
        ' "Isklu~eni: 12,15", which Trim reduces to one line. The same applies to sOpisFirma when
        ' Pat is empty but Oe or cities are given.
        If IskluciKup <> "" Then
            sCrt = sCrt & ControlChars.CrLf & "Isklu~eni: " & IskluciKup
        End If

        If Pat <> "" Then
            Pt = New BazaPatnici
            If Pt.Podigni(Pat, PodigniOpcii.Postoecki, err) Then
                sOpisFirma = Pat & " " & Pt.Ime
            End If
        End If
        If Oe <> "" Then
            OE1 = New BazaOrgEd
            If OE1.Podigni(Oe, PodigniOpcii.Postoecki, err) Then
                sOpisFirma = sOpisFirma & ControlChars.CrLf & Oe & " " & OE1.ImeOE
            End If
        End If

        If KoiGradovi <> "" Then
            sOpisFirma = sOpisFirma & ControlChars.CrLf & "Gradovi:" & KoiGradovi.Trim
        End If

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            .CommandText = sSqlIzv
            .Parameters.Add(New SqlParameter("@Sifra_Pat", IIf(Pat = "", DBNull.Value, Konv.ObjVoInt(Pat))))
            .Parameters.Add(New SqlParameter("@Datum_Dok_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlParameter("@Datum_Dok_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
            .Parameters.Add(New SqlParameter("@SoStavki", SoStavki))
            ' Oe is sent as @Sifra_Oe and is also named in the header, while GOrgEd goes only to
            ' the command as @KoiOe.
            .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(Oe = "", DBNull.Value, Oe)))
            .Parameters.Add(New SqlParameter("@Koi_Gradovi", IIf(KoiGradovi = "", DBNull.Value, KoiGradovi)))
            .Parameters.Add(New SqlParameter("@KoiOe", IIf(GOrgEd = "", DBNull.Value, GOrgEd)))
            .Parameters.Add(New SqlParameter("@IskluciKup", IIf(IskluciKup = "", DBNull.Value, IskluciKup)))
            .Parameters.Add(New SqlParameter("@PatnikPoLokOdArt", Nagr2_PatnLokArt))


        End With

        ' The trimmed header texts go in the same order as IzvZaDolg, sCrt before sOpisFirma in
        ' the fourth and fifth positions.
        rpt = New IzvPreglFin(sVoSqlReportName, sSqlIzv, sNazIzv, sCrt.Trim, sOpisFirma.Trim)
        rpt.Text = sNazIzv
        rpt.OutPutNa = EkranPrinter
        rpt.PostTekRep(cmd)
        rpt.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            rpt.Show()
        End If


    End Sub

End Class
