' Builds several reports from the caller's filter values. Each Shared routine fills a
' stored-procedure SqlCommand on the shared connection cn, using the long timeout
' TekOpc.TimeOutGolem, and writes two header strings that describe the period and the filters. It
' then passes both to a new IzvPreglEdnost window in a fixed order: construct it, set the caption
' and output target, hand over the command through PostTekRep, call Startuvaj, then Show. None of
' these routines executes the command itself. Blank filters are either left out of the command or
' sent as DBNull, depending on the routine.
Imports System.Data.SqlClient
Partial Public Class IzvEdnost

#Region "ExportFaktPellariaXml"

    ''' <summary>
    ''' Only non-blank filters are added to the command. The procedure therefore has to declare a
    ''' default for every optional parameter, or SQL Server rejects the call.
    ''' </summary>
    Public Shared Sub ExportFaktXML(ByVal wExcelParam As OfficeExcel.ExcelGenerator.ExcelParamStru, ByVal SifKup As String, ByVal OrgEd As String, ByVal SifDok As String, ByVal BrDokOD As String, ByVal BrDokDo As String, ByVal DatOd As Date, ByVal DatDo As Date)
        Const sReportName = "rk_ExportFaktPellaria"

        Const sProcName = "sp_ExportFaktPellariaXml"
        Const sFormCaption = "EKSPORT NA FAKTURI"
        Dim sOznakiIzv = ""
        Dim sFilterOpisStr = ""
        Dim cmdPovNew As New SqlCommand, sImeRpt As String = IzvPreglOpst.ImeRptKojStoGoNema
        With cmdPovNew
            .Connection = cn
            ' The command is built in full before it reaches PostTekRep below, and the window
            ' receives the finished object.
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = sProcName
            If SifKup.Trim <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", SifKup.Trim))
            End If
            If OrgEd.Trim <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", OrgEd.Trim))
            End If

            If SifDok.Trim <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Dok", SifDok.Trim))
            End If
            ' A range bound counts as given only when it converts to an integer above zero. The
            ' raw string, not the converted number, is what gets sent.
            If Konv.TxtVoInt(BrDokOD) > 0 Then
                .Parameters.Add(New SqlParameter("@BrDokOd", BrDokOD))
            End If
            If Konv.TxtVoInt(BrDokDo) > 0 Then
                .Parameters.Add(New SqlParameter("@BrDokDo", BrDokDo))
            End If
            .Parameters.Add(New SqlParameter("@Datum_Od", DatOd))
            .Parameters.Add(New SqlParameter("@Datum_Do", DatDo))
        End With
        ' The header always starts with the period. The document and range lines are appended
        ' below it, each on a new line.
        sOznakiIzv = "od " & DatOd.ToShortDateString & " do " & DatDo.ToShortDateString
        If SifDok <> "" Then

            sOznakiIzv &= vbNewLine & "{ifra dok." & SifDok

        End If
        ' If either bound is set, both values are printed as they were typed. For example, BrDokOD
        ' "5" with BrDokDo "" gives "br. od 5 do ".
        If Konv.TxtVoInt(BrDokOD) > 0 OrElse Konv.TxtVoInt(BrDokDo) > 0 Then

            sOznakiIzv &= vbNewLine & "br. od " & BrDokOD & " do " & BrDokDo

        End If
        If OrgEd <> "" Then
            ' The organisational unit is shown by its code followed by the name that
            ' BazaOrgEd.ImeDaj looks up.
            sFilterOpisStr &= vbNewLine & "Org.ed: " & OrgEd & " " & BazaOrgEd.ImeDaj(OrgEd)
        End If
        ' The fourth argument is the period header and the fifth is the filter description.
        ' SpecifPromPoKor and KalkNivelacija pass these two in the opposite order.
        Dim wizvPregl As New IzvPreglEdnost(sImeRpt, sProcName, sFormCaption, sOznakiIzv.Trim, sFilterOpisStr.Trim)
        wizvPregl.Text = sFormCaption
        wizvPregl.OutPutNa = "G"
        wizvPregl.Orientacija = "L"
        ' SamoVoExcel is converted to a string before it goes to PostTekRep together with the
        ' command. ExcelParamOpc is assigned afterwards and before Startuvaj.
        wizvPregl.PostTekRep(cmdPovNew, Konv.ObjVoStr(wExcelParam.SamoVoExcel))
        wizvPregl.ExcelParamOpc = wExcelParam
        wizvPregl.Startuvaj()
        wizvPregl.Show()
    End Sub

#End Region

#Region "ExportArtPellariaXml"
    Public Shared Sub ExportArtXML(ByVal wExcelParam As OfficeExcel.ExcelGenerator.ExcelParamStru, _
    ByVal SifKup As String, ByVal OrgEd As String, ByVal SifDok As String, ByVal BrDokOD As String, _
     ByVal BrDokDo As String, ByVal DatOd As Date, ByVal DatDo As Date)
        Const sReportName = "rk_ExportArtPellaria"

        Const sProcName = "sp_ExportArtPellariaXml"
        Const sFormCaption = "EKSPORT NA ARTIKLI"
        Dim sOznakiIzv = ""
        Dim sFilterOpisStr = ""
        Dim cmdPovNew As New SqlCommand, sImeRpt As String = IzvPreglOpst.ImeRptKojStoGoNema
        With cmdPovNew
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandTimeout = TekOpc.TimeOutGolem
            .Parameters.Clear()
            .CommandText = sProcName
            If OrgEd.Trim <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", OrgEd.Trim))
            End If

        End With

        If OrgEd <> "" Then
            sFilterOpisStr &= vbNewLine & "Org.ed: " & OrgEd & " " & BazaOrgEd.ImeDaj(OrgEd)
        End If
        Dim wizvPregl As New IzvPreglEdnost(sImeRpt, sProcName, sFormCaption, sOznakiIzv.Trim, sFilterOpisStr.Trim)
        wizvPregl.Text = sFormCaption
        wizvPregl.OutPutNa = "G"
        wizvPregl.Orientacija = "L"
        wizvPregl.PostTekRep(cmdPovNew, Konv.ObjVoStr(wExcelParam.SamoVoExcel))
        wizvPregl.ExcelParamOpc = wExcelParam
        wizvPregl.Startuvaj()
        wizvPregl.Show()
    End Sub

#End Region



#Region "SpecifPromPoKor"

    ''' <summary>
    ''' Chooses a procedure and report variant from the club-card and display options, then
    ''' describes the active filters in two header strings. It then sends every filter to the
    ''' procedure and shows the result. Unlike the export routines, most blank filters are still
    ''' sent, as DBNull, so the procedure always receives those parameter names.
    ''' </summary>
    Public Shared Sub SpecifPromPoKor(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal SiteDat As Boolean, ByVal DatOd As Date, ByVal DatDo As Date, ByVal ArtOd As String, ByVal ArtDo As String, ByVal Grupa As String, ByVal Podg As String, ByVal Brend As String, ByVal ZBrend As String, ByVal ADrugo1 As String, ByVal ADrugo2 As String, ByVal ADrugo3 As String, ByVal ADrugo4 As String, ByVal ADrugo5 As String, ByVal ADrugo6 As String, ByVal ADrugo7 As String, ByVal Oper As String, ByVal GrpKasa As String, ByVal BrKasa As String, ByVal NacPlak As String, ByVal Kor As String, ByVal sPoSmetki As String, ByVal PrikKor As DaNe, ByVal KlubKart As DaNe, ByVal TipKartKor As String, ByVal VkluciKartProm As String, ByVal wKojSpec As String, ByVal SifDob As String, ByVal KoiOE As String, ByVal SiteDatAkt As Boolean, ByVal DatAktOd As Date, ByVal DatAktDo As Date, ByVal KartKom As String, ByVal PromOd As String, ByVal PromDo As String, ByVal Lokac As String)
        Dim sOznakiIzv = ""
        Dim cxtKomanda As New SqlCommand
        Dim sProcName = "rk_Specif_Korisnici_PoArt"

        Dim sReportName = "rk_Specif_Korisnici_PoArt"
        Const sFormCaption = "SPECIFIKACIJA NA PROMET"
        Const sImeRptNemaTakov = "crNemaTakov"
        Dim sFilterOpisStr = ""
        Dim sState As Greski
        Dim wPrikaziKor As String
        ' The DaNe value is turned into the "D"/"N" flag that @PrikaziKor expects.
        wPrikaziKor = Konv.ObjVoStr(IIf(PrikKor = DaNe.Da, "D", "N"))
        Dim wPoSmetki As String = sPoSmetki
        ' "A" is sent to the procedure and GrpBy as "D", but Startuvaj still receives the original
        ' sPoSmetki. So "A" produces @PoSmetki "D" and GrpBy("D"), followed by Startuvaj("A").
        If sPoSmetki = "A" Then
            wPoSmetki = "D"
        End If
        ' The catalog report name stays crNemaTakov unless club cards are on and the output is
        ' "E".
        Dim sImeRptKatPr = sImeRptNemaTakov
        ' In club mode the procedure name takes wKojSpec as a suffix. For screen output the report
        ' names take wPoSmetki as a suffix instead. For example, wPoSmetki "D" gives
        ' "rk_Specif_Korisnici_PoArt_KLUBD" and "crSpecKorisnici_KLUBD".
        If KlubKart = DaNe.Da Then
            sProcName = "rk_Specif_Korisnici_PoArt_KLUB" + wKojSpec
            sReportName = "rk_Specif_Korisnici_PoArt_KLUB" + wKojSpec
            If EkranPrinter = "E" Then
                sReportName = "rk_Specif_Korisnici_PoArt_KLUB" & wPoSmetki
                sImeRptKatPr = "crSpecKorisnici_KLUB" + wPoSmetki
            End If
        End If
        ' This setting is checked after the club branch and whether or not club mode is on. When
        ' it is "D", it replaces only the procedure name; sReportName keeps the value chosen
        ' above.
        Dim wADH As String = TekParam.ZemiStr("JalvarexKlubADH")
        If wADH = "D" Then
            sProcName = "rk_Specif_Korisnici_PoArt_KLUB_SPrometADH"
        End If

        ' A single OrgEd takes precedence over the KoiOE list, so at most one of them is
        ' described. The line appears only if Podigni finds the unit; otherwise the filter simply
        ' goes undescribed.
        If OrgEd <> "" Then
            Dim x As New BazaOrgEd
            If x.Podigni(OrgEd, PodigniOpcii.Postoecki, sState) Then

                ' Some lines here end with a newline and others begin with one. The Trim calls
                ' where the window is constructed strip the stray newlines at both ends.
                sFilterOpisStr &= OrgEd & " " & x.ImeOE & vbNewLine
            End If
        ElseIf KoiOE <> "" Then

            sFilterOpisStr &= resOpisi.GetStrRob("p-orgedi") & KoiOE & vbNewLine
        End If
        If Oper <> "" Then
            Dim oNazOper As New BazaOperatori
            ' sState is shared by every Podigni call in this routine, and its result is never
            ' read. A code that fails to load just leaves its description out.
            If oNazOper.Podigni(Oper, PodigniOpcii.Postoecki, sState) Then
                sFilterOpisStr &= vbNewLine & Oper & " " & oNazOper.Ime_Oper
            End If
        End If
        If BrKasa <> "" Then
            sFilterOpisStr &= vbNewLine & "Arka:" & BrKasa
        End If
        If Podg <> "" Then
            sFilterOpisStr &= vbNewLine & resOpisi.GetStrRob("p-podgi") & Podg
        End If
        If Grupa <> "" Then

            sFilterOpisStr &= vbNewLine & resOpisi.GetStrRob("p-grupi") & Grupa
        End If
        If Brend <> "" Then

            sFilterOpisStr &= vbNewLine & resOpisi.GetStrRob("p-brand") & Brend
        End If

        If Lokac <> "" Then
            sFilterOpisStr &= vbNewLine & resOpisi.GetStrRob("p-lok") & Lokac
        End If

        ' When SiteDat means all dates, both the period text and the @Datum_Od/@Datum_Do
        ' parameters are left out.
        If Not SiteDat Then
            sOznakiIzv = resOpisi.GetStrRob("p-od") & Konv.ObjVoDate(DatOd) & resOpisi.GetStrRob("p-do") & Konv.ObjVoDate(DatDo)
        End If

        If GrpKasa <> "" Then
            sOznakiIzv &= vbNewLine & resOpisi.GetStrRob("grpkasa") & " " & GrpKasa
        End If
        If TipKartKor <> "" Then
            sOznakiIzv &= vbNewLine & resOpisi.GetStrRob("tip-kartkor") & " " & TipKartKor
        End If
        If SifDob <> "" Then
            Dim oNazKomDob As New BazaKomint
            If oNazKomDob.Podigni(SifDob, PodigniOpcii.Postoecki, sState) Then
                sOznakiIzv &= vbNewLine + resOpisi.GetStrRob("p-dob") + SifDob + " " + oNazKomDob.ImeKup
            End If
        End If

        If Not SiteDatAkt Then
            sOznakiIzv &= vbNewLine & resOpisi.GetStrRob("akt-od") & Konv.ObjVoDate(DatAktOd) & resOpisi.GetStrRob("p-do") & Konv.ObjVoDate(DatAktDo)
        End If

        If KlubKart = DaNe.Da Then
            If KartKom <> "" Then
                Dim oNazKomKarKor As New BazaKomint
                If oNazKomKarKor.Podigni(KartKom, PodigniOpcii.Postoecki, sState) Then
                    sOznakiIzv &= vbNewLine + KartKom + "  " + oNazKomKarKor.ImeKup
                End If

            End If
        End If
        With cxtKomanda
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = sProcName
            ' IIf evaluates both branches, so Konv.ObjVoInt runs even on a blank string; only the
            ' DBNull branch is returned in that case. Numeric codes are converted to integers,
            ' while codes such as KoiOE, SifDob and the article range stay strings.
            .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlParameter("@KoiOE", IIf(KoiOE = "", DBNull.Value, KoiOE)))
            .Parameters.Add(New SqlParameter("@Kto", IIf(SifDob = "", DBNull.Value, SifDob)))
            If Not SiteDat Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DatOd))
                .Parameters.Add(New SqlParameter("@Datum_Do", DatDo))
            End If
            .Parameters.Add(New SqlParameter("@Sifra_Oper", IIf(Oper = "", DBNull.Value, Konv.ObjVoInt(Oper))))
            .Parameters.Add(New SqlParameter("@Sifra_ArtOd", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlParameter("@Sifra_ArtDo", IIf(ArtDo = "", DBNull.Value, ArtDo)))
            .Parameters.Add(New SqlParameter("@Sifra_Gr", IIf(Grupa = "", DBNull.Value, Grupa)))
            .Parameters.Add(New SqlParameter("@Sifra_Podg", IIf(Podg = "", DBNull.Value, Podg)))
            .Parameters.Add(New SqlParameter("@Sifra_Drg", IIf(Brend = "", DBNull.Value, Konv.ObjVoInt(Brend))))

            .Parameters.Add(New SqlParameter("@Sifra_Drg1", IIf(ZBrend = "", DBNull.Value, Konv.ObjVoInt(ZBrend))))

            .Parameters.Add(New SqlParameter("@ADrugo1", IIf(ADrugo1 = "", DBNull.Value, Konv.ObjVoInt(ADrugo1))))
            .Parameters.Add(New SqlParameter("@ADrugo2", IIf(ADrugo2 = "", DBNull.Value, Konv.ObjVoInt(ADrugo2))))
            .Parameters.Add(New SqlParameter("@ADrugo3", IIf(ADrugo3 = "", DBNull.Value, Konv.ObjVoInt(ADrugo3))))
            .Parameters.Add(New SqlParameter("@ADrugo4", IIf(ADrugo4 = "", DBNull.Value, Konv.ObjVoInt(ADrugo4))))
            .Parameters.Add(New SqlParameter("@ADrugo5", IIf(ADrugo5 = "", DBNull.Value, Konv.ObjVoInt(ADrugo5))))
            .Parameters.Add(New SqlParameter("@ADrugo6", IIf(ADrugo6 = "", DBNull.Value, Konv.ObjVoInt(ADrugo6))))
            .Parameters.Add(New SqlParameter("@ADrugo7", IIf(ADrugo7 = "", DBNull.Value, Konv.ObjVoInt(ADrugo7))))

            .Parameters.Add(New SqlParameter("@Grp_Kasa", IIf(GrpKasa = "", DBNull.Value, Konv.ObjVoInt(GrpKasa))))
            .Parameters.Add(New SqlParameter("@BrKasa", IIf(BrKasa = "", DBNull.Value, Konv.ObjVoInt(BrKasa))))
            ' Both this flag and @KorisnikOd below are fixed at "K" and do not depend on any
            ' input.
            .Parameters.Add(New SqlParameter("@ArkaKat_KatArt", "K"))
            .Parameters.Add(New SqlParameter("@PrikaziKor", wPrikaziKor))
            .Parameters.Add(New SqlParameter("@PoSmetki", wPoSmetki))
            .Parameters.Add(New SqlParameter("@Sifra_Kor", IIf(Kor = "", DBNull.Value, Kor)))
            .Parameters.Add(New SqlParameter("@Nac_Plak", IIf(NacPlak = "", DBNull.Value, Konv.ObjVoInt(NacPlak))))

            ' Card type, card-holder, inclusion flag and turnover range are sent only in club
            ' mode. PromOd and PromDo become decimals, or DBNull when blank. Outside club mode,
            ' only @KorisnikOd is added in their place.
            If KlubKart = DaNe.Da Then
                .Parameters.Add(New SqlParameter("@Sifra_TipKartKor", IIf(TipKartKor = "", DBNull.Value, Konv.ObjVoInt(TipKartKor))))
                .Parameters.Add(New SqlParameter("@VkluciKartProm", VkluciKartProm))
                .Parameters.Add(New SqlParameter("@Sifra_Kup_KartKor", IIf(KartKom = "", DBNull.Value, KartKom)))
                .Parameters.Add(New SqlParameter("@PrometOd", IIf(PromOd = "", DBNull.Value, Konv.ObjVoDec(PromOd))))
                .Parameters.Add(New SqlParameter("@PrometDo", IIf(PromDo = "", DBNull.Value, Konv.ObjVoDec(PromDo))))
            Else
                .Parameters.Add(New SqlParameter("@KorisnikOd", "K"))
            End If
            ' The activation period follows the same rule as the main dates. Its parameters and
            ' its header line appear only when SiteDatAkt is false.
            If Not SiteDatAkt Then
                .Parameters.Add(New SqlParameter("@Datum_Akt_Od", DatAktOd))
                .Parameters.Add(New SqlParameter("@Datum_Akt_Do", DatAktDo))
            End If
            .Parameters.Add(New SqlParameter("@DolzSifrKartKor", TekParam.KartKor_Dolz_Sifra))
            .Parameters.Add(New SqlParameter("@Lokacija", IIf(Lokac = "", DBNull.Value, Lokac)))
        End With
        ' The second argument is sReportName, not sProcName. The two differ whenever the override
        ' or the screen-output renaming above has applied.
        Dim wizvPregl As New IzvPreglEdnost(sImeRptKatPr, sReportName, sFormCaption, sFilterOpisStr.Trim, sOznakiIzv.Trim)
        wizvPregl.Text = sFormCaption
        ' The caller's output target goes straight to the window. Only "E" and "G" lead to Show;
        ' any other value leaves the window unshown.
        wizvPregl.OutPutNa = EkranPrinter
        wizvPregl.PostTekRep(cxtKomanda)
        If KlubKart = DaNe.Da Then
            ' Grouping is set only in club mode, and it happens before Startuvaj.
            wizvPregl.GrpBy(wPoSmetki)
        End If
        wizvPregl.Startuvaj(sPoSmetki)

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            wizvPregl.Show()
        End If
    End Sub

#End Region

#Region "40 NivelacijPoKal"

    ''' <summary>
    ''' Loads one document by unit, type and number, and stops with a message if it does not exist.
    ''' Otherwise it reports that document's price changes through sp_KalkNivelacija, with the
    ''' document date in the header.
    ''' </summary>
    Public Shared Sub KalkNivelacija(ByVal EkranPrinter As String, ByVal Sifra_Oe As String, ByVal Sifra_Dok As String, ByVal Broj_Dok As String)


        Dim sProcName = "sp_KalkNivelacija"
        Dim sFormCaption As String
        Dim sOznakiIzv As String
        Dim sFilterOpisStr = ""

        Dim sKoiBroj As String

        ' The formatted number appears in both the caption and the not-found message, so the user
        ' sees the same identifier in each.
        sKoiBroj = UnvFormat.OeDokBroj(Sifra_Oe, Sifra_Dok, Broj_Dok)

        sFormCaption = "IZVE[TAJ ZA MENUVAWE NA CENI BROJ " & sKoiBroj

        sFilterOpisStr = "Org.edinica: " & Sifra_Oe & "-" & BazaOrgEd.ImeDaj(Sifra_Oe)
        sOznakiIzv = ""

        Dim oDok As New BazaDokr
        Dim sState As Greski

        ' The document must exist before anything else is built. If it is missing, Msg.Por reports
        ' it and the routine ends without creating a command or a window.
        If Not oDok.Podigni(Sifra_Oe, Sifra_Dok, Broj_Dok, "", "", PodigniOpcii.Postoecki, sState) Then
            Msg.Por("doknepost", sKoiBroj)
            Exit Sub
        Else
            sOznakiIzv = "Datum: " & oDok.Datum_dok.ToShortDateString
        End If

        ' The caller's EkranPrinter is overwritten, so output always goes to "G" and the Show
        ' check below always passes.
        EkranPrinter = "G"
        Dim sImeRptKatPr = "crNemaTakov"
        Dim cmdPovrat As New SqlCommand
        With cmdPovrat
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = sProcName
            ' The three keys are passed unchanged as strings, exactly as the document was loaded
            ' above.
            .Parameters.Add(New SqlParameter("@Sifra_Oe", Sifra_Oe))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", Sifra_Dok))
            .Parameters.Add(New SqlParameter("@Broj_Dok", Broj_Dok))

        End With


        Dim wizvPregl As New IzvPreglEdnost(sImeRptKatPr, sProcName, sFormCaption, sFilterOpisStr.Trim, sOznakiIzv.Trim)
        wizvPregl.Text = sFormCaption
        wizvPregl.OutPutNa = EkranPrinter
        wizvPregl.PostTekRep(cmdPovrat)
        wizvPregl.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            wizvPregl.Show()
        End If

    End Sub

#End Region
#Region "ExportDnevenPromet"

    ''' <summary>
    ''' Runs the daily export procedure for one group code and a date range, and shows the result
    ''' with the same Excel options as the other export routines.
    ''' </summary>
    Public Shared Sub DnevenExport(ByVal wExcelParam As OfficeExcel.ExcelGenerator.ExcelParamStru, ByVal EkranPrinter As String, _
            ByVal OrgEd As String, ByVal DatOd As Date, ByVal DatDo As Date)
        Const sReportName = "rk_ExportArtPellaria"

        Const sProcName = "sp_ExportDnevenPrometWellaren"
        Const sFormCaption = "DNEVEN EKSPORT ZA ZENDAVAN"
        Dim sOznakiIzv = ""
        Dim sFilterOpisStr = ""
        Dim cmdPovNew As New SqlCommand, sImeRpt As String = IzvPreglOpst.ImeRptKojStoGoNema
        sOznakiIzv = "od " & DatOd.ToShortDateString & " do " & DatDo.ToShortDateString


        If OrgEd <> "" Then
            ' Here OrgEd is a group code. Its name comes from BazaGrOrg, and it is sent as
            ' @Sif_GrOrg.
            sFilterOpisStr &= vbNewLine & "Org.ed: " & OrgEd & " " & BazaGrOrg.ImeDaj(OrgEd)
        End If

        With cmdPovNew
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = sProcName

            ' Unlike the other filters in this file, the group code is always sent, as a string,
            ' even when it is blank; it never becomes DBNull.
            .Parameters.Add(New SqlParameter("@Sif_GrOrg", Konv.ObjVoStr(OrgEd)))
            .Parameters.Add(New SqlParameter("@Datum_Od", DatOd))
            .Parameters.Add(New SqlParameter("@Datum_Do", DatDo))
        End With
        Dim wizvPregl As New IzvPreglEdnost(sImeRpt, sProcName, sFormCaption, sOznakiIzv.Trim, sFilterOpisStr.Trim)
        wizvPregl.Text = sFormCaption
        ' Output is fixed to "G" with "L" orientation, whatever EkranPrinter holds.
        wizvPregl.OutPutNa = "G"
        wizvPregl.Orientacija = "L"
        wizvPregl.PostTekRep(cmdPovNew, Konv.ObjVoStr(wExcelParam.SamoVoExcel))
        wizvPregl.ExcelParamOpc = wExcelParam
        wizvPregl.Startuvaj()
        wizvPregl.Show()
    End Sub

#End Region
End Class
