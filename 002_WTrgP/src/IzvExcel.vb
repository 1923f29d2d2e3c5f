''' <summary>
''' Runs server-side reports by filling a stored-procedure SqlCommand from the caller's filter
''' strings and handing it to a report object, either IzvPreglOpst or IzvPreglExcel. Every method
''' follows the same order: set the shared connection cn and the long timeout TekOpc.TimeOutGolem,
''' add parameters, construct the report object, set its output properties, pass the command with
''' PostTekRep and only then call Startuvaj. Filters arrive as strings, and an empty string means no
''' filter: empty dates are sent as DBNull, while in most methods empty codes are simply not added.
''' Five methods fix the output target to "StXLS"; only VirmanIzv takes the target from its
''' EkranPrinter argument and may open the report window afterwards.
''' </summary>
Public Class IzvExcel
    Private Shared sInfo() As String
    Private Shared Koment() As String

    ''' <summary>
    ''' Runs sp_Matic_Pregled with Tabela as its only parameter and uses the caller's ImeReport as
    ''' the report name. Unlike the other methods, the second constructor argument here is Tabela
    ''' rather than the procedure name.
    ''' </summary>
    Public Shared Sub Matic(ByVal EkranPrinter As String, ByVal Tabela As String, ByVal ImeReport As String)
        Dim Cmd As New SqlClient.SqlCommand
        Dim Baran As IzvPreglOpst
        Dim Cmd_tekst As String, Query As String
        Dim StoredProc As String = ImeReport

        Query = "sp_Matic_Pregled"
        Cmd_tekst = " "
        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = Query
            ' The parameter is given an explicit type, Char with size 10, instead of the type
            ' being inferred from the value as in the other methods.
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", SqlDbType.Char, 10)).Value = Tabela
        End With
        Baran = New IzvPreglOpst(StoredProc, Tabela, Cmd_tekst, "", "")
        ' All properties are set before PostTekRep and Startuvaj, so the report object already has
        ' them by the time it is started.
        Baran.FixniColVoExcel = True
        Baran.Text = Cmd_tekst
        Baran.OutPutNa = "StXLS"
        Baran.PostTekRep(Cmd)
        Baran.Startuvaj()
    End Sub

    ''' <summary>
    ''' Runs sp_Input_LC. The two date bounds are always sent, as null when empty, while the article
    ''' range, the organisation group and the entry document type are sent only when given.
    ''' </summary>
    Public Shared Sub Input(ByVal EkranPrinter As String, ByVal DatOd As String, ByVal DatDo As String, ByVal ArtOd As String, ByVal ArtDo As String, ByVal GOrgEd As String, ByVal TipDokVlez As String)
        Dim Cmd As New SqlClient.SqlCommand
        Dim Baran As IzvPreglOpst
        Dim Cmd_tekst As String, Query As String
        Dim StoredProc As String = "Input_LC"

        Query = "sp_Input_LC"
        ' A single space is used both as the command text passed to the report object and as its
        ' Text.
        Cmd_tekst = " "
        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = Query
            If DatOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", DBNull.Value))
            Else
                ' Convert.ToDateTime parses with the current culture and throws FormatException
                ' for text that is not a date, so a malformed DatOd stops the method before any
                ' report object is created.
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDo)))
            End If
            ' An empty code is left out instead of being sent as DBNull. For example, ArtOd = ""
            ' with ArtDo = "500" adds only @Sifra_Art_Do.
            If ArtOd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", ArtOd))
            End If
            If ArtDo <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", ArtDo))
            End If
            If GOrgEd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", GOrgEd))
            End If
            If TipDokVlez <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@TipDok_Vlez", TipDokVlez))
            End If

        End With
        ' Here the procedure name Query is the second constructor argument and "Input_LC" is the
        ' report name.
        Baran = New IzvPreglOpst(StoredProc, Query, Cmd_tekst, "", "")
        Baran.FixniColVoExcel = True
        Baran.Text = Cmd_tekst
        Baran.OutPutNa = "StXLS"
        Baran.PostTekRep(Cmd)
        Baran.Startuvaj()
    End Sub
    ''' <summary>
    ''' Runs sp_Items with the same filters as Input, except that the entry document type is
    ''' replaced by DokOdFinDok.
    ''' </summary>
    Public Shared Sub Items(ByVal EkranPrinter As String, ByVal DatOd As String, ByVal DatDo As String, ByVal DokOdFinDok As String, ByVal ArtOd As String, ByVal ArtDo As String, ByVal GOrgEd As String)
        Dim Cmd As New SqlClient.SqlCommand
        Dim Baran As IzvPreglOpst
        Dim Cmd_tekst As String, Query As String
        Dim StoredProc As String = "Items"

        Query = "sp_Items"
        Cmd_tekst = " "
        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = Query
            If DatOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDo)))
            End If
            ' Unlike the article and organisation filters below, DokOdFinDok is always added and
            ' becomes DBNull when empty.
            If DokOdFinDok = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@DokOdFinDok", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@DokOdFinDok", DokOdFinDok))
            End If
            If ArtOd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", ArtOd))
            End If
            If ArtDo <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", ArtDo))
            End If
            If GOrgEd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", GOrgEd))
            End If
        End With
        ' The report name "Items" and the procedure name are passed the same way as in Input.
        Baran = New IzvPreglOpst(StoredProc, Query, Cmd_tekst, "", "")
        Baran.FixniColVoExcel = True
        Baran.Text = Cmd_tekst
        Baran.OutPutNa = "StXLS"
        Baran.PostTekRep(Cmd)
        Baran.Startuvaj()
    End Sub

    ''' <summary>
    ''' One method serves two procedures: Koj selects which one runs and also becomes the report
    ''' name. The output goes through IzvPreglExcel rather than IzvPreglOpst.
    ''' </summary>
    Public Shared Sub Inventor(ByVal EkranPrinter As String, ByVal DatDo As String, ByVal Koj As String, ByVal ArtOd As String, ByVal ArtDo As String, ByVal GOrgEd As String) '(opcionalno ArtOd  ArtDo  Org.edinica)
        Dim Cmd As New SqlClient.SqlCommand
        Dim Baran As IzvPreglExcel
        Dim Cmd_tekst As String, Query As String, StoredProc As String
        StoredProc = Koj

        ' This value is always overwritten by the If below.
        Query = "sp_Inventor"
        Cmd_tekst = " "
        ' Only the exact value "Inventor" runs sp_Inventor; any other value, including an empty
        ' string, runs sp_Stock. For example, Koj = "Stock" gives the report name "Stock" and the
        ' procedure sp_Stock.
        If Koj = "Inventor" Then
            Query = "sp_Inventor"
        Else
            Query = "sp_Stock"
        End If
        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = Query
            ' Only one date, the upper bound, is sent, under the name @Datum.
            If DatDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum", Convert.ToDateTime(DatDo)))
            End If
            If ArtOd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", ArtOd))
            End If
            If ArtDo <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", ArtDo))
            End If
            If GOrgEd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", GOrgEd))
            End If
        End With
        ' The last constructor argument is Nothing here, whereas VirmanIzv passes its ProcVirId
        ' delegate in that position.
        Baran = New IzvPreglExcel(StoredProc, Query, Cmd_tekst, "", "", Nothing)
        Baran.FixniColVoExcel = True
        Baran.Text = Cmd_tekst
        Baran.OutPutNa = "StXLS"
        Baran.PostTekRep(Cmd)
        Baran.Startuvaj()
    End Sub
    Public Shared Sub Customer(ByVal EkranPrinter As String, ByVal DatOd As String, ByVal DatDo As String, ByVal ArtOd As String, ByVal ArtDo As String, ByVal GOrgEd As String, ByVal TipDokVlez As String)
        Dim Cmd As New SqlClient.SqlCommand
        Dim Baran As IzvPreglOpst
        Dim Cmd_tekst As String, Query As String
        Dim StoredProc As String = "Customer"

        Query = "sp_Customer"
        Cmd_tekst = " "
        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = Query
            If DatOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            End If
            If ArtOd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", ArtOd))
            End If
            If ArtDo <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", ArtDo))
            End If
            If GOrgEd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", GOrgEd))
            End If
            If TipDokVlez <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@TipDok_Vlez", TipDokVlez))
            End If
        End With
        Baran = New IzvPreglOpst(StoredProc, Query, Cmd_tekst, "", "")
        Baran.FixniColVoExcel = True
        Baran.Text = Cmd_tekst
        Baran.OutPutNa = "StXLS"
        Baran.PostTekRep(Cmd)
        Baran.Startuvaj()
    End Sub

    ''' <summary>
    ''' Runs sp_PregledVirmani over payer, payee, their banks, date ranges, amounts, organisation
    ''' unit and document. The report is built with a title, the virman printer StampacVirm and the
    ''' ProcVirId delegate, and goes to the target named by EkranPrinter.
    ''' </summary>
    Public Shared Sub VirmanIzv(ByVal EkranPrinter As String, ByVal DatPecOd As String, ByVal DatPecDo As String, ByVal DatUplOd As String, ByVal DatUplDo As String, ByVal DatValOd As String, ByVal DatValDo As String, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal Nalogodavac As String, ByVal Primac As String, ByVal IznosOd As String, ByVal IznosDo As String, ByVal OrgEd As String, ByVal SifDok As String, ByVal BrDok As String, ByVal KoiVirmani As String, ByVal ProcVirId As IzvPreglExcel.VirIdVrati, ByVal SifBanNal As String, ByVal SifBanPrim As String, ByVal StampacVirm As String)
        Dim Cmd As New SqlClient.SqlCommand
        Dim Izvestaj As IzvPreglExcel
        Dim Cmd_tekst As String, Query As String, Naslov As String, Zagl As String
        Dim StoredProc As String = "crPrVirmani"
        Query = "sp_PregledVirmani"
        ' Naslov serves both as the title given to the constructor and as the window Text.
        Naslov = "PREGLED NA ISPE^ATENI NALOZI ZA BANKA"
        Zagl = ""
        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = Query
            ' Unlike the other methods, every filter here is always added, so the procedure
            ' receives DBNull for each filter left empty.
            If Nalogodavac = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Nalogodavac))
            End If
            If SifBanNal = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Ban_Nal", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Ban_Nal", SifBanNal))
            End If
            If Primac = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", Primac))
            End If
            If SifBanPrim = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Ban_Prim", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Ban_Prim", SifBanPrim))
            End If

            ' Each date bound goes through Convert.ToDateTime, so a single malformed value raises
            ' an exception before the report object exists.
            If DatPecOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Dat_Pec_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Dat_Pec_Od", Convert.ToDateTime(DatPecOd)))
            End If
            If DatPecDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Dat_Pec_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Dat_Pec_Do", Convert.ToDateTime(DatPecDo)))
            End If
            If DatValOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Dat_Val_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Dat_Val_Od", Convert.ToDateTime(DatValOd)))
            End If
            If DatValDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Dat_Val_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Dat_Val_Do", Convert.ToDateTime(DatValDo)))
            End If
            If DatDokOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Dat_Dok_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Dat_Dok_Od", Convert.ToDateTime(DatDokOd)))
            End If
            If DatDokDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Dat_Dok_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Dat_Dok_Do", Convert.ToDateTime(DatDokDo)))
            End If

            If IznosOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Iznos_Od", DBNull.Value))
            Else
                ' Amount bounds are converted with Konv.ObjVoDec. The checks above keep an empty
                ' string from ever reaching the converter.
                .Parameters.Add(New SqlClient.SqlParameter("@Iznos_Od", Konv.ObjVoDec(IznosOd)))
            End If
            If IznosDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Iznos_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Iznos_Do", Konv.ObjVoDec(IznosDo)))
            End If
            If OrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                ' The organisation unit, document code and document number are converted with
                ' Konv.ObjVoInt and sent as the converted values.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            End If

            If SifDok = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Konv.ObjVoInt(SifDok)))
            End If
            If BrDok = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Konv.ObjVoInt(BrDok)))
            End If
            If KoiVirmani = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiVirmani", DBNull.Value))
            Else
                ' KoiVirmani is sent as the raw string, with no conversion.
                .Parameters.Add(New SqlClient.SqlParameter("@KoiVirmani", KoiVirmani))
            End If
        End With
        ' The argument order differs from the other calls: the title is third, the blank command
        ' text fourth, Zagl fifth and the delegate last.
        Izvestaj = New IzvPreglExcel(StoredProc, Query, Naslov, Cmd_tekst, Zagl, ProcVirId)
        Izvestaj.StampacVirm = StampacVirm
        Izvestaj.Text = Naslov
        ' The output target comes straight from the caller here instead of being fixed to "StXLS".
        Izvestaj.OutPutNa = EkranPrinter
        Izvestaj.PostTekRep(Cmd)
        Izvestaj.Startuvaj()
        ' Show is called only after Startuvaj, and only when EkranPrinter is "E" or "G"; for any
        ' other value the window is never shown from here.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Izvestaj.Show()
        End If
    End Sub

End Class
