' Runs a sales-by-article-hierarchy query through the stored procedure sp_ProdazbaPoArtHierarhii
' and turns its first result table into an Excel workbook through ExcelGenerator. The single
' shared method first turns its enum options into one-letter codes, then calls DajKoment and
' PolniKoment before it reads the shared sInfo array, so those two calls must come first. It then
' binds every filter as a named stored-procedure parameter, sending SQL NULL for most empty
' filters. The filled DataSet is pivoted on Sifra_Kolona and Sifra_Red into one or more tables,
' and these go to CreateExcel or CreateExcelSold depending on KojIzv.
Imports System.Data.SqlClient
Imports WTrgP.Izvestai.Parametri
Imports WTrgP.OfficeExcel

Partial Public Class IzvKomerc

#Region "ProdazBazaVoPeriod"
    ''' <summary>
    ''' Every filter arrives as text, and for most of them an empty string means no filter. KojIzv
    ''' picks the workbook layout: "K", "T", "R" or "P". Any other value still runs the query, but
    ''' no branch below builds a workbook from the result.
    ''' </summary>
    Public Shared Sub PoArtHierarhii(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal KoiOrgEd As String, _
                            ByVal DatOd As String, ByVal DatDo As String, ByVal ArtOd As String, ByVal ArtDo As String, _
                            ByVal KupOd As String, ByVal KupDo As String, ByVal Grupa As String, ByVal Podgr As String, _
                            ByVal Lokac As String, ByVal TipKup As String, ByVal Brand As String, ByVal Zbiren As String, _
                            ByVal Pod1 As String, ByVal Pod2 As String, ByVal KoiGradovi As String, ByVal Pat As String, _
                            ByVal TipDokProd As String, ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, _
                            ByVal Regioni As String, ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, _
                            ByVal Drugo4 As String, ByVal Drugo5 As String, _
                            ByVal KomercKako As String, ByVal Nivo As String, ByVal Podred As PodreduvanjeKomerc, _
                            ByVal Prikazi As PrikaziSto, ByVal AltIme As DaNe, ByVal ZalihaOdOE As String, _
                            ByVal Kateg As String, ByVal OENadzor As String, ByVal KojIzv As String, _
                            ByVal TopN As String, ByVal OdTopN As String, ByVal DoTopN As String, ByVal PrethBaza As String)


        Dim cmd As New SqlCommand
        Dim ds, ds2 As DataSet
        Dim dt As DataTable
        Dim sp As String, sp2 As String
        Dim da As SqlDataAdapter
        Dim mKoment As String
        Dim frm As FrmIzberiOE

        Dim combo As String
        Dim mbaza2 As String
        Dim ExcelGen As ExcelGenerator
        Dim mmKoment As String

        Dim spzalihi As String
        Dim mKoment2 As String
        Dim JasperPromet As String
        Dim SaveIzvestajName As String
        Dim ToDate As String

        Dim RepName As String, ParamNaziv As String, spPro As String
        RepName = "crProdPoMesArtHier"

        ' The procedure name is also CommandText, which Fill later uses as the name of the first
        ' DataSet table.
        sp = "sp_ProdazbaPoArtHierarhii"
        SaveIzvestajName = "SalesToTrade"

        ' Defaults to "S" and becomes "A" only when ordering by name. Because it is never empty,
        ' @Podred below always receives a code rather than NULL.
        Dim PodrKod As String = "S"
        mKoment = ""
        mbaza2 = ""
        Dim Artikli As String
        Dim GrupaNaziv As String = ""
        Dim PodGrupaNaziv As String = ""
        Dim BrandNaziv As String = ""
        Dim ZBrandNaziv As String = ""
        Dim KupNaziv As String = ""
        Dim PatNaziv As String = ""
        Dim sNivo As String = ""
        Artikli = ""

        Dim Orient As String = "L"
        Dim TipIzv As String = "D"
        ToDate = "A"

        Dim sPrikaziSto As String, KoiImin As String
        Dim AltSpUvoz As String = "N"
        Dim Partneri As String = "N"
        ' Defaults to "T" and changes only for the four PrikaziSto members tested below. The same
        ' code goes to @PrikaziSto and to ExcelGen.PoSto, so the query and the workbook agree on
        ' the measure shown.
        sPrikaziSto = "T"
        KoiImin = "N"
        If Podred = PodreduvanjeKomerc.PoIme Then
            PodrKod = "A"
        End If
        If AltIme = DaNe.Da Then
            KoiImin = "A"
        End If
        ' For example, PrikaziSto.Litri gives "L" and PrikaziSto.Paketi gives "P". Any member not
        ' tested here keeps "T".
        If Prikazi = PrikaziSto.Kolicina Then
            sPrikaziSto = "K"
        ElseIf Prikazi = PrikaziSto.Paketi Then
            sPrikaziSto = "P"
        ElseIf Prikazi = PrikaziSto.Vrednost Then
            sPrikaziSto = "V"
        ElseIf Prikazi = PrikaziSto.Litri Then
            sPrikaziSto = "L"
        End If

        ' DajKoment takes its filters by position, with empty strings in the positions this report
        ' fills with nothing. A new filter must go into the right slot, or every later argument
        ' shifts.
        DajKoment(SifOrgEd, KoiOrgEd, "", DatOd, DatDo, ArtOd, ArtDo, KupOd, KupDo, "", Grupa, Podgr, TipKup, Brand, _
        Pod1, Pod2, Pod3, Pod4, Pod5, "", "", Pat, Lokac, KoiGradovi, Regioni, Drugo1, Drugo2, Drugo3, Drugo4, Drugo5, "", TipDokProd, "", "", "", "", "", "", "")

        ' Koment is a shared class member, not a local, and it is passed on after DajKoment has
        ' run.
        PolniKoment(Koment)

        ' The first ten entries of the shared sInfo array are read only after the two calls above.
        ' Moving these reads earlier would pick up whatever an earlier report left in the array.
        mKoment = sInfo(0)
        mbaza2 = sInfo(1)
        GrupaNaziv = sInfo(2)
        PodGrupaNaziv = sInfo(3)
        BrandNaziv = sInfo(4)
        ZBrandNaziv = sInfo(5)
        KupNaziv = sInfo(6)
        PatNaziv = sInfo(7)
        sNivo = sInfo(8)
        Artikli = sInfo(9)

        '================================
        With cmd
            ' cn is the shared connection. If the connection is closed, SqlDataAdapter.Fill opens
            ' it for the call and closes it again afterwards.
            .Connection = cn
            ' CommandTimeout is in seconds, and here it takes the larger timeout from TekOpc for
            ' this heavy query.
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            .CommandText = sp
            ' SqlClient binds stored-procedure parameters by name, so the order of the Add calls
            ' does not matter. Each name must still match a parameter the procedure declares.
            .Parameters.Add(New SqlParameter("@Koi_Iminja", KoiImin))
            .Parameters.Add(New SqlParameter("@PrikaziSto", sPrikaziSto))
            ' Each paired If below sends DBNull.Value when the filter text is empty. This is how
            ' the procedure is told that a filter is absent.
            If Kateg = "" Then
                .Parameters.Add(New SqlParameter("@Sif_KHierLike", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sif_KHierLike", Kateg))
            End If

            ' Unlike the other filters, the unit code is tested by its numeric value. For example,
            ' "0" converts to 0 and sends NULL, while "12" is sent through TxtVoInt16.
            If TxtVoInt(SifOrgEd) = 0 Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", TxtVoInt16(SifOrgEd)))
            End If

            If KoiOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOrgEd))
            End If

            If ZalihaOdOE = "" Then
                .Parameters.Add(New SqlParameter("@ZalihaOdOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@ZalihaOdOE", ZalihaOdOE))
            End If

            If OENadzor = "" Then
                .Parameters.Add(New SqlParameter("@ZalOdOENadzor", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@ZalOdOENadzor", OENadzor))
            End If

            ' Only an exactly empty string becomes NULL. Whitespace or other non-numeric text
            ' still goes to TxtVoInt16 here, or to ObjVoInt for Drugo1 to Drugo5.
            If Pod1 = "" Then
                .Parameters.Add(New SqlParameter("@Pod1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod1", TxtVoInt16(Pod1)))
            End If

            If Pod2 = "" Then
                .Parameters.Add(New SqlParameter("@Pod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod2", TxtVoInt16(Pod2)))
            End If

            If Pod3 = "" Then
                .Parameters.Add(New SqlParameter("@Pod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod3", TxtVoInt16(Pod3)))
            End If

            If Pod4 = "" Then
                .Parameters.Add(New SqlParameter("@Pod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod4", TxtVoInt16(Pod4)))
            End If

            If Pod5 = "" Then
                .Parameters.Add(New SqlParameter("@Pod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod5", TxtVoInt16(Pod5)))
            End If

            If Drugo1 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo1", ObjVoInt(Drugo1)))
            End If

            If Drugo2 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo2", ObjVoInt(Drugo2)))
            End If

            If Drugo3 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo3", ObjVoInt(Drugo3)))
            End If

            If Drugo4 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo4", ObjVoInt(Drugo4)))
            End If

            If Drugo5 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo5", ObjVoInt(Drugo5)))
            End If

            ' Convert.ToDateTime parses using the current culture and throws FormatException on
            ' text it cannot read. That happens before any query is sent.
            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            End If

            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            End If

            ' KomercKako is always added as given, so an empty value reaches the procedure as an
            ' empty string, not NULL.
            .Parameters.Add(New SqlParameter("@KomercKako", KomercKako))

            If ArtOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtOd))
            End If

            If ArtDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtDo))
            End If

            If KupOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", KupOd))
            End If

            If KupDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", KupDo))
            End If

            If PodrKod = "" Then
                .Parameters.Add(New SqlParameter("@Podred", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Podred", PodrKod))
            End If

            If Grupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            End If

            If Podgr = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgr))
            End If

            If Lokac = "" Then
                .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Lokacija", Lokac))
            End If

            If TipKup = "" Then
                .Parameters.Add(New SqlParameter("@Tipkup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Tipkup", TipKup))
            End If

            If Regioni = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Regioni", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Regioni", Regioni))
            End If

            ' Brand and Zbiren are converted with TxtVoInt16, while Pat, a few lines down, goes
            ' through ObjVoInt.
            If Brand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Brand", TxtVoInt16(Brand)))
            End If

            If Zbiren = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_ZBrand", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_ZBrand", TxtVoInt16(Zbiren)))
            End If

            If Pat = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Pat", ObjVoInt(Pat)))
            End If

            If KoiGradovi = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", KoiGradovi))
            End If

            If TipDokProd = "" Then
                .Parameters.Add(New SqlParameter("@TipDokProd", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@TipDokProd", TipDokProd))
            End If

            If Nivo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Nivo", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Nivo", Nivo))
            End If

            ' The top-N count and its date window are converted with ObjVoInt and ObjVoDate, not
            ' Convert.ToDateTime like the main period.
            If TopN = "" Then
                .Parameters.Add(New SqlParameter("@TopKolku", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@TopKolku", ObjVoInt(TopN)))
            End If

            If DoTopN = "" Then
                .Parameters.Add(New SqlParameter("@Datum_TopDo", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_TopDo", ObjVoDate(DoTopN)))
            End If

            If OdTopN = "" Then
                .Parameters.Add(New SqlParameter("@Datum_TopOd", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_TopOd", ObjVoDate(OdTopN)))
            End If

            ' KojIzv is always sent unchanged, and below it also selects which workbook branch
            ' runs.
            .Parameters.Add(New SqlParameter("@KojIzv", KojIzv))
            ' @Baza2 is added only for "T", "K" and "R". For "P" or any other value the procedure
            ' receives no @Baza2 parameter at all.
            If KojIzv = "T" OrElse KojIzv = "K" OrElse KojIzv = "R" Then
                If PrethBaza = "" Then
                    .Parameters.Add(New SqlParameter("@Baza2", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Baza2", PrethBaza))
                End If
            End If

        End With
        '================================

        ds = New DataSet
        da = New SqlDataAdapter
        da.SelectCommand = cmd
        ds.Clear()
        ' Fill names the first result table after CommandText. Any extra result sets get numbered
        ' names, and only Tables(0) is read below.
        da.Fill(ds, cmd.CommandText)

        ' A new generator and a new ds2 are created on each call. Tables go into ds2 in the order
        ' they are added, and that is the order CreateExcel receives them.
        ExcelGen = New OfficeExcel.ExcelGenerator
        ds2 = New DataSet
        ExcelGen.PoSto = sPrikaziSto

        ' The "K" branch builds eight pivot tables, while "T" and "R" build six and "P" builds
        ' one.
        If KojIzv = "K" Then
            'Kvalitativen Izvestaj
            Dim TblDat As DataTable
            ExcelGen.KojIzvestaj = "K"

            TblDat = New DataTable
            'PredhodnaGodina*--------------------------------------------------------------------
            TblDat = ExcelGen.SmestiVoTabela(ds.Tables(0), "Sifra_Kolona", "Sifra_Red", "PrethGodTekPromet", "TBL1", False)
            ds2.Tables.Add(TblDat)
            ' SetSumArr runs only on the first two tables, the previous-year ones, with the same
            ' cumulative flag used to build each of them. This branch adds each table to ds2
            ' before summing it; "T" and "R" sum first and then add.
            ExcelGen.SetSumArr(TblDat, False)

            TblDat = ExcelGen.SmestiVoTabela(ds.Tables(0), "Sifra_Kolona", "Sifra_Red", "PrethGodKumulPromet", "Tbl2", True)
            ds2.Tables.Add(TblDat)
            ExcelGen.SetSumArr(TblDat, True)

            'TekovnaGodina*--------------------------------------------------------------------
            ds2.Tables.Add(ExcelGen.SmestiVoTabela(ds.Tables(0), "Sifra_Kolona", "Sifra_Red", "TekPromet", "Tbl3", False))
            ds2.Tables.Add(ExcelGen.SmestiVoTabela(ds.Tables(0), "Sifra_Kolona", "Sifra_Red", "KumulPromet", "Tbl4", True))
            ' ProcTekPromet and ProcKumulPromet are pivoted here as Tbl5 and Tbl6, and pivoted
            ' again below as Tbl7 and Tbl8. That repeat is what makes eight tables in this branch.
            ds2.Tables.Add(ExcelGen.SmestiVoTabela(ds.Tables(0), "Sifra_Kolona", "Sifra_Red", "ProcTekPromet", "Tbl5", False))
            ds2.Tables.Add(ExcelGen.SmestiVoTabela(ds.Tables(0), "Sifra_Kolona", "Sifra_Red", "ProcKumulPromet", "Tbl6", True))
            'Procentualna Promena*--------------------------------------------------------------------------
            ds2.Tables.Add(ExcelGen.SmestiVoTabela(ds.Tables(0), "Sifra_Kolona", "Sifra_Red", "ProcTekPromet", "Tbl7", False))
            'Procentualen Udel Kumulativen
            ds2.Tables.Add(ExcelGen.SmestiVoTabela(ds.Tables(0), "Sifra_Kolona", "Sifra_Red", "ProcKumulPromet", "Tbl8", True))

            ' The layout code, the period end date converted by ObjVoDate and the cell reference
            ' "B6" go to CreateExcel together with all the pivot tables.
            ExcelGen.CreateExcel(ds2, "K", ObjVoDate(DatDo), "B6")

        ElseIf KojIzv = "T" Then
            'Kvantitativen Izvestaj
            Dim TblDat As DataTable
            ExcelGen.KojIzvestaj = "T"

            TblDat = New DataTable

            ' DaliTrade is set only in the "T" branch, before any table is built.
            ExcelGen.DaliTrade = True
            'PredhodnaGodina*--------------------------------------------------------------------
            TblDat = ExcelGen.SmestiVoTabela(ds.Tables(0), "Sifra_Kolona", "Sifra_Red", "PrethGodTekPromet", "TBL1", False)

            ExcelGen.SetSumArr(TblDat, False)
            ds2.Tables.Add(TblDat)

            TblDat = ExcelGen.SmestiVoTabela(ds.Tables(0), "Sifra_Kolona", "Sifra_Red", "PrethGodKumulPromet", "Tbl2", True)
            ExcelGen.SetSumArr(TblDat, True)
            ds2.Tables.Add(TblDat)


            'TekovnaGodina*--------------------------------------------------------------------
            ds2.Tables.Add(ExcelGen.SmestiVoTabela(ds.Tables(0), "Sifra_Kolona", "Sifra_Red", "TekPromet", "Tbl3", False))
            ds2.Tables.Add(ExcelGen.SmestiVoTabela(ds.Tables(0), "Sifra_Kolona", "Sifra_Red", "KumulPromet", "Tbl4", True))
            'Procentualna Promena*--------------------------------------------------------------------------
            ds2.Tables.Add(ExcelGen.SmestiVoTabela(ds.Tables(0), "Sifra_Kolona", "Sifra_Red", "ProcTekPromet", "Tbl5", False))
            'Procentualen Udel Kumulativen
            ds2.Tables.Add(ExcelGen.SmestiVoTabela(ds.Tables(0), "Sifra_Kolona", "Sifra_Red", "ProcKumulPromet", "Tbl6", True))
            ExcelGen.CreateExcel(ds2, "T", ObjVoDate(DatDo), "B6")

        ElseIf KojIzv = "R" Then
            'ZBIRЕН Izvestaj
            Dim TblDat As DataTable
            ' "R" sets KojIzvestaj to "R" but passes "T" to CreateExcel below, so it shares that
            ' layout code. The generator can still tell the two apart through KojIzvestaj, and
            ' DaliTrade is left unset here.
            ExcelGen.KojIzvestaj = "R"

            TblDat = New DataTable
            'PredhodnaGodina*--------------------------------------------------------------------
            TblDat = ExcelGen.SmestiVoTabela(ds.Tables(0), "Sifra_Kolona", "Sifra_Red", "PrethGodTekPromet", "TBL1", False)
            ExcelGen.SetSumArr(TblDat, False)
            ds2.Tables.Add(TblDat)
            TblDat = ExcelGen.SmestiVoTabela(ds.Tables(0), "Sifra_Kolona", "Sifra_Red", "PrethGodKumulPromet", "Tbl2", True)
            ExcelGen.SetSumArr(TblDat, True)
            ds2.Tables.Add(TblDat)

            'TekovnaGodina*--------------------------------------------------------------------
            ds2.Tables.Add(ExcelGen.SmestiVoTabela(ds.Tables(0), "Sifra_Kolona", "Sifra_Red", "TekPromet", "Tbl3", False))
            ds2.Tables.Add(ExcelGen.SmestiVoTabela(ds.Tables(0), "Sifra_Kolona", "Sifra_Red", "KumulPromet", "Tbl4", True))
            'Procentualna Promena*--------------------------------------------------------------------------
            ds2.Tables.Add(ExcelGen.SmestiVoTabela(ds.Tables(0), "Sifra_Kolona", "Sifra_Red", "ProcTekPromet", "Tbl5", False))
            'Procentualen Udel Kumulativen
            ds2.Tables.Add(ExcelGen.SmestiVoTabela(ds.Tables(0), "Sifra_Kolona", "Sifra_Red", "ProcKumulPromet", "Tbl6", True))
            ExcelGen.CreateExcel(ds2, "T", ObjVoDate(DatDo), "B6")

        ElseIf KojIzv = "P" Then
            Dim TblDat As DataTable

            ' Only the "P" branch sets both period dates on the generator. This happens before the
            ' table is built and the workbook is created.
            ExcelGen.DatumDo = ObjVoDate(DatDo)
            ExcelGen.DatumOd = ObjVoDate(DatOd)
            ExcelGen.KojIzvestaj = "P"

            TblDat = New DataTable
            ' SmestiVoTabelaSold pivots only the current-period TekPromet measure, into a single
            ' table.
            TblDat = ExcelGen.SmestiVoTabelaSold(ds.Tables(0), "Sifra_Kolona", "Sifra_Red", "TekPromet", "TBL1", False)
            ExcelGen.SetSumArr(TblDat, False)
            ds2.Tables.Add(TblDat)

            ' CreateExcelSold receives the current date and time from Date.Now instead of DatDo,
            ' along with the same "T" code and "B6" reference.
            ExcelGen.CreateExcelSold(ds2, "T", Date.Now, "B6")

        End If

    End Sub

#End Region

End Class
