' Two shared report launchers turn filter choices into a stored-procedure call and open an
' IzvPreglDM5 report window for it. Each one builds two title strings from the filters (tit1 for
' dates, organisation and scope, tit2 for document types and status), lets aFLT_Opisi work on
' them, then sets up a SqlCommand on the shared connection modPrv.cn, with aFLT_Param adding the
' article-filter parameters. The command goes to the form through PostTekRep before Startuvaj
' runs. The window is shown only for the output codes "E" or "G".
Partial Public Class IzvDM5
    ''' <summary>
    ''' Runs SP_SMD_OptimZaliha. The date range is sent only when SiteDat is False, so with SiteDat
    ''' True the procedure gets no date parameters at all.
    ''' </summary>
    Public Shared Sub OptZal(ByVal EkranPrinter As String, _
                            ByVal DatOd As Date, ByVal DatDo As Date, ByVal SiteDat As Boolean, _
                            ByVal ArtOd As String, ByVal ArtDo As String, _
                            ByVal Dob As String, _
                            ByVal OrgEd As String, ByVal TipDokProd As String, _
                            ByVal PatMan As String, ByVal PatRef As String, _
                            ByVal StatusArt As String, _
                            ByVal KojRep As KakovReport, ByVal SifGrOrg As String, _
                            ByVal aFLT As NasPanelPopUpArtikli.AFLTStru, _
                            ByVal wKoef As Decimal, ByVal wMesNed As String)
        Dim Kmnd As New SqlClient.SqlCommand
        Dim SubSub As String = "SP_SMD_OptimZaliha"
        Dim fwTitle As String = "OPTIMALNA ZALIHA"
        Dim crNemaPodatoci As String = "crNemaTakov"

        Dim frmRab As IzvPreglDM5

        Dim tit1 As String
        Dim tit2 As String = ""

        tit1 = ""

        ' With SiteDat True the date range is left out of the title as well as out of the
        ' parameters.
        If Not SiteDat Then
            tit1 = modPrv.resOpisi.GetStrRob("p-od") & DatOd.ToShortDateString & modPrv.resOpisi.GetStrRob("p-do") & DatDo.ToShortDateString
        End If

        If OrgEd <> "" Then tit1 = tit1 & vbCrLf & OrgEd & " " & BazaOrgEd.ImeDaj(OrgEd)
        If SifGrOrg <> "" Then tit1 = tit1 & vbCrLf & SifGrOrg & " " & BazaGrOrg.ImeDaj(SifGrOrg)

        tit1 = tit1 & vbCrLf
        ' Any value other than "M" gets the "ned" label, but wMesNed itself goes to @MesNed
        ' unchanged.
        If wMesNed = "M" Then
            tit1 = tit1 & "mes"
        Else
            tit1 = tit1 & "ned"

        End If
        ' "0.###" shows at most three decimals and drops trailing zeros, so 1.50 prints as "1.5"
        ' and 2 prints as "2".
        tit1 = tit1 & "   * " & wKoef.ToString("0.###")

        If TipDokProd <> "" Then tit2 = modPrv.resOpisi.GetStrRob("p-tipdoki") & TipDokProd
        If StatusArt <> "" Then tit2 = tit2 & vbCrLf & modPrv.resOpisi.GetStrRob("status") & StatusArt
        aFLT_Opisi(aFLT, tit2, tit1)

        With Kmnd
            .Connection = modPrv.cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            .CommandText = SubSub
            If Not SiteDat Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DatOd))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DatDo))
            End If
            ' An empty filter becomes DBNull.Value, so the procedure sees SQL NULL instead of an
            ' empty string. IIf returns Object, which the SqlParameter constructor accepts.
            .Parameters.Add(New SqlClient.SqlParameter("@ListaTipDok", IIf(TipDokProd = "", DBNull.Value, TipDokProd)))
            .Parameters.Add(New SqlClient.SqlParameter("@StatusArt", IIf(StatusArt = "", DBNull.Value, StatusArt)))
            ' Organisation unit and group are not sent as NULL when empty. The parameter is left
            ' out entirely.
            If OrgEd <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", OrgEd))
            If SifGrOrg <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", SifGrOrg))

            .Parameters.Add(New SqlClient.SqlParameter("@Koef", wKoef))
            .Parameters.Add(New SqlClient.SqlParameter("@MesNed", wMesNed))

            ' The article-filter parameters are added after the fixed ones, on the same command.
            aFLT_Param(aFLT, Kmnd)

        End With
        ' Trim removes leading CR/LF. For example, with SiteDat True and OrgEd set, tit1 starts
        ' with vbCrLf, and that is stripped here.
        frmRab = New IzvPreglDM5(crNemaPodatoci, SubSub, fwTitle, tit1.Trim, tit2.Trim)
        frmRab.Text = fwTitle

        frmRab.OutPutNa = EkranPrinter
        ' The command has to be handed over before Startuvaj runs the report.
        frmRab.PostTekRep(Kmnd)
        frmRab.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmRab.Show()
        End If
    End Sub

    ''' <summary>
    ''' Runs one of the EKSS procedures, chosen by wKodIzv. Unlike OptZal, all six date parameters
    ''' are always sent, and SiteDat only controls whether the range appears in the title.
    ''' </summary>
    Public Shared Sub ProdazbaEKSS(ByVal EkranPrinter As String, _
                            ByVal DatOd As Date, ByVal DatDo As Date, ByVal SiteDat As Boolean, _
                            ByVal ArtOd As String, ByVal ArtDo As String, _
                            ByVal Dob As String, _
                            ByVal OrgEd As String, ByVal TipDokProd As String, ByVal SifGrOrg As String, _
                            ByVal PrikPoObj As Boolean, _
                            ByVal aFLT As NasPanelPopUpArtikli.AFLTStru, _
                            ByVal OrgKoloniDali As Boolean, _
                            ByVal wPocDat_K As Date, _
                            ByVal wPocDat_PG_K As Date, ByVal wDatOd_PG As Date, ByVal wDatDo_PG As Date, _
                            ByVal wKodIzv As String)
        Dim Kmnd As New SqlClient.SqlCommand
        Dim SubSub As String = "SP_SMD_EKSS"
        Dim fwTitle As String = "Analiza po artiklima"

        ' The codes "WG", "WB", "WU", "mes", "quama" and "summary" each pick their own procedure
        ' and window title. Any other code keeps SP_SMD_EKSS with "Analiza po artiklima".
        If wKodIzv = "WG" Then
            SubSub = "SP_SMD_EKSS_WG"
            fwTitle = "WG Analiza"

        ElseIf wKodIzv = "WB" Then
            SubSub = "SP_SMD_EKSS_WB"
            fwTitle = "WB Analiza"

        ElseIf wKodIzv = "WU" Then
            SubSub = "SP_SMD_EKSS_WU"
            fwTitle = "WU Analiza"

        ElseIf wKodIzv = "mes" Then
            SubSub = "SP_SMD_EKSS_mes"
            fwTitle = "Analiza po mesecima"

        ElseIf wKodIzv = "quama" Then
            SubSub = "SP_SMD_EKSS_quama"
            fwTitle = "Industrie / Quama"

        ElseIf wKodIzv = "summary" Then
            SubSub = "SP_SMD_EKSS_summary"
            fwTitle = "Summary"

        End If

        Dim crNemaPodatoci As String = "crNemaTakov"

        Dim frmRab As IzvPreglDM5

        Dim tit1 As String
        Dim tit2 As String = ""

        tit1 = ""

        If Not SiteDat Then
            tit1 = modPrv.resOpisi.GetStrRob("p-od") & DatOd.ToShortDateString & modPrv.resOpisi.GetStrRob("p-do") & DatDo.ToShortDateString
        End If

        If OrgEd <> "" Then tit1 = tit1 & vbCrLf & OrgEd & " " & BazaOrgEd.ImeDaj(OrgEd)
        If SifGrOrg <> "" Then tit1 = tit1 & vbCrLf & SifGrOrg & " " & BazaGrOrg.ImeDaj(SifGrOrg)


        ' tit2 starts empty here, so this adds a leading vbCrLf, which Trim removes when the form
        ' is built.
        If TipDokProd <> "" Then tit2 = tit2 & vbCrLf & modPrv.resOpisi.GetStrRob("p-tipdoki") & TipDokProd
        aFLT_Opisi(aFLT, tit2, tit1)

        With Kmnd
            .Connection = modPrv.cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            .CommandText = SubSub
            ' @PocDat_K and the _PG dates are passed through as given. The caller supplies both
            ' the current and the comparison periods.
            .Parameters.Add(New SqlClient.SqlParameter("@PocDat_K", wPocDat_K))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DatOd))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DatDo))
            .Parameters.Add(New SqlClient.SqlParameter("@PocDat_PG_K", wPocDat_PG_K))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od_PG", wDatOd_PG))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do_PG", wDatDo_PG))

            .Parameters.Add(New SqlClient.SqlParameter("@ListaTipDok", IIf(TipDokProd = "", DBNull.Value, TipDokProd)))
            If OrgEd <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", OrgEd))
            If SifGrOrg <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", SifGrOrg))
            ' @Zbirno = "D" is sent only when results are not shown per object. Otherwise the
            ' parameter is left out.
            If Not PrikPoObj Then .Parameters.Add(New SqlClient.SqlParameter("@Zbirno", "D"))

            aFLT_Param(aFLT, Kmnd)

        End With
        frmRab = New IzvPreglDM5(crNemaPodatoci, SubSub, fwTitle, tit1.Trim, tit2.Trim)
        frmRab.Text = fwTitle

        frmRab.OutPutNa = EkranPrinter
        frmRab.PostTekRep(Kmnd)
        ' strCTab is "ctab" when OrgKoloniDali is True and empty otherwise. It is passed to
        ' Startuvaj as its only argument.
        Dim strCTab As String = ""
        If OrgKoloniDali Then
            If strCTab <> "" Then strCTab = strCTab & "_"
            strCTab = "ctab"
        End If
        frmRab.Startuvaj(strCTab)

        ' With any other output code the report is still prepared through Startuvaj, but the
        ' window is not shown.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            frmRab.Show()
        End If
    End Sub


End Class
