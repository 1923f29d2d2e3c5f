' Runs a hierarchical sales report: it turns the caller's filter values into stored-procedure
' parameters, runs the procedure into a DataSet and hands the result to STTExcel for an Excel
' export. It first maps the enum options to one-letter codes. It then calls DajKoment and
' PolniKoment, which fill the class's shared sInfo array with caption texts, and reads that array
' by index. Captions for Pod6, Pod7, Drugo6 and Drugo7 are looked up separately. Each filter is
' sent as DBNull when empty. The procedure call and the export run in order on one thread, and the
' export starts only after Fill has returned.
Imports System.Data.SqlClient

Partial Public Class IzvKomerc


    ''' <summary>
    ''' Nearly every filter is a string where an empty value means no restriction. Numeric codes are
    ''' converted through Konv before they are sent, and a conversion that fails stops the method
    ''' before the query runs. DatDo must hold a date that Convert.ToDateTime can parse, because the
    ''' export at the end converts it without checking for empty.
    ''' </summary>
    Public Shared Sub SalesToTrade(ByVal EkranPrinter As String, _
                                ByVal SifOrgEd As String, ByVal KoiOrgEd As String, _
                                ByVal DatOd As String, ByVal DatDo As String, _
                                ByVal ArtOd As String, ByVal ArtDo As String, _
                                ByVal KupOd As String, ByVal KupDo As String, _
                                ByVal Grupa As String, ByVal Podgr As String, ByVal Lokac As String, ByVal TipKup As String, ByVal Brand As String, _
                                ByVal Zbiren As String, ByVal Pod1 As String, ByVal Pod2 As String, ByVal KoiGradovi As String, ByVal Pat As String, _
                                ByVal TipDokProd As String, _
                                ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, ByVal Regioni As String, _
                                ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String, _
                                ByVal KomercKako As String, ByVal Nivo As String, ByVal Podred As PodreduvanjeKomerc, _
                                ByVal Prikazi As PrikaziSto, ByVal AltIme As DaNe, ByVal ZalihaOdOE As String, ByVal Kateg As String, ByVal OENadzor As String, _
                                ByVal RabDen As Integer, ByVal PomRabDen As Integer, ByVal PrethBaza As String, _
                                ByVal Pod6 As String, ByVal Pod7 As String, ByVal Drugo6 As String, ByVal Drugo7 As String, ByVal Kto As String)

        Dim cmd As New SqlCommand
        Dim ds As DataSet
        Dim da As SqlDataAdapter

        Dim SPName, ValueToExec As String

        Dim Greska As Greski
        Dim Select1, Select2 As String
        Dim Podred2 As String
        Dim Prikaz As String
        Dim ReportWriter As String
        Dim PozMasterLine As String
        ' SPName is used both as CommandText and, through Fill, as the name of the DataSet table
        ' that receives the rows.
        SPName = "sp_ProdPoMesArtHier"
        ValueToExec = "SalesToTrade"
        ReportWriter = "crProdPoMesArtHier"

        ' The sort code is "S" unless Podred is PoIme, which gives "A". Because Podred2 is never
        ' empty, the @Podred parameter below is always sent with a code and never as NULL.
        Podred2 = "S"
        Select1 = "" ' Merka
        Select2 = "" ' Grad
        Dim Select3 As String = "" ' Kupuvac
        Dim Select4 As String = "" ' Lokacija
        Dim Select5 As String = "" ' Proizvod
        Dim Select6 As String = "" ' OE
        Dim Select7 As String = "" ' Podred
        Dim Select8 As String = "" ' AltIme za podredot
        Dim Select9 As String = "" 'Pod1

        PozMasterLine = ""
        Dim ZaglavPoKup As String = "L"
        Dim ZaglavPoArt As String = "D"
        Dim ZaglavPoOE As String = "A"
        Dim LinNeto As String
        Dim LinNaracBezDDV As String = "N"
        Dim ImaSub As String = "N"
        ' "T" stays as the display code when Prikazi matches none of the four members tested
        ' below.
        Prikaz = "T"
        LinNeto = "N"

        If Podred = PodreduvanjeKomerc.PoIme Then
            Podred2 = "A"
        End If

        If AltIme = DaNe.Da Then
            LinNeto = "A"
        End If

        ' Kolicina maps to K, Paketi to P, Vrednost to V and Litri to L. The same letter goes to
        ' @PrikaziSto and to the export call, so both sides see the same mode.
        If Prikazi = PrikaziSto.Kolicina Then
            Prikaz = "K"
        ElseIf Prikazi = PrikaziSto.Paketi Then
            Prikaz = "P"
        ElseIf Prikazi = PrikaziSto.Vrednost Then
            Prikaz = "V"
        ElseIf Prikazi = PrikaziSto.Litri Then
            Prikaz = "L"
        End If

        ' Arguments are positional, and empty strings fill the slots this report does not filter
        ' on, such as Zbiren, Kateg and Nivo. PolniKoment must run after DajKoment and before
        ' sInfo is read, because Koment and sInfo are class-level state filled by these two calls.
        DajKoment(SifOrgEd, KoiOrgEd, "", DatOd, DatDo, ArtOd, ArtDo, KupOd, KupDo, "", Grupa, Podgr, TipKup, Brand, Pod1, Pod2, Pod3, Pod4, Pod5, "", "", Pat, Lokac, KoiGradovi, Regioni, Drugo1, Drugo2, Drugo3, Drugo4, Drugo5, "", TipDokProd, "", "", "", "", "", "", "")
        PolniKoment(Koment)
        ' Indexes 0 to 8 of sInfo feed Select1 to Select9, and index 9 feeds PozMasterLine. The
        ' array must have at least ten entries, or these reads throw.
        Select1 = sInfo(0)
        Select2 = sInfo(1)
        Select3 = sInfo(2)
        Select4 = sInfo(3)
        Select5 = sInfo(4)
        Select6 = sInfo(5)
        Select7 = sInfo(6)
        Select8 = sInfo(7)
        Select9 = sInfo(8)
        PozMasterLine = sInfo(9)


        '----------------------------------------------------
        If Pod6 <> "" Then
            Dim Bpod6 As New BazaKDrugo6
            ' When Podigni returns False the caption is left unchanged and Greska is not
            ' inspected, so a code that is not found still filters the query but shows no name.
            If Bpod6.Podigni(Pod6, PodigniOpcii.Postoecki, Greska) = True Then
                Select9 = Pod6 & "  " & Bpod6.Ime
            End If
        End If
        If Pod7 <> "" Then
            Dim Bpod7 As New BazaKDrugo7
            If Bpod7.Podigni(Pod7, PodigniOpcii.Postoecki, Greska) = True Then
                ' Trim runs on the joined code and name, so an empty Ime leaves no trailing spaces
                ' on this line. The Pod6 line above is not trimmed.
                Select9 &= vbNewLine & (Pod7 & "  " & Bpod7.Ime).Trim
            End If
        End If
        If Drugo6 <> "" Then
            ' One BazaDrugoX class serves both Drugo6 and Drugo7, and KoeDrugo must be set before
            ' Podigni so that the lookup reads the right list.
            Dim BDr6 As New BazaDrugoX
            BDr6.KoeDrugo = "6"
            If BDr6.Podigni(Drugo6, PodigniOpcii.Postoecki, Greska) = True Then
                PozMasterLine &= vbNewLine & (Drugo6 & " " & BDr6.Ime).Trim
            End If
        End If
        If Drugo7 <> "" Then
            Dim BDr7 As New BazaDrugoX
            BDr7.KoeDrugo = "7"
            If BDr7.Podigni(Drugo7, PodigniOpcii.Postoecki, Greska) = True Then
                PozMasterLine &= vbNewLine & (Drugo7 & " " & BDr7.Ime).Trim
            End If
        End If
        '----------------------------------------------------

        With cmd
            ' The command uses the shared connection modPrv.cn. SqlDataAdapter.Fill opens a closed
            ' connection and closes it again afterwards, while an already open one is left open.
            .Connection = modPrv.cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            ' In stored-procedure mode SqlClient binds parameters by name, so the order of the Add
            ' calls below does not matter, but each name must match a parameter of
            ' sp_ProdPoMesArtHier exactly.
            .CommandText = SPName
            '@PrikaziSto 
            .Parameters.Add(New SqlParameter("@PrikaziSto", Prikaz))

            '@Sifra_Kateg ostava
            If Kateg = "" Then
                .Parameters.Add(New SqlParameter("@Sif_KHierLike", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sif_KHierLike", Kateg))
            End If

            '@Sifra_OE 
            If Konv.TxtVoInt(SifOrgEd) = 0 Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
            End If

            '@KoiOE 
            If KoiOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOrgEd))
            End If

            '@ZalihaOdOE
            If ZalihaOdOE = "" Then
                .Parameters.Add(New SqlParameter("@ZalihaOdOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@ZalihaOdOE", ZalihaOdOE))
            End If

            '@ZalOdOENadzor
            If OENadzor = "" Then
                .Parameters.Add(New SqlParameter("@ZalOdOENadzor", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@ZalOdOENadzor", OENadzor))
            End If

            '@Pod1 int=NULL,
            If Pod1 = "" Then
                .Parameters.Add(New SqlParameter("@Pod1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod1", Konv.TxtVoInt16(Pod1)))
            End If

            '@Pod2 int=NULL,
            If Pod2 = "" Then
                .Parameters.Add(New SqlParameter("@Pod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod2", Konv.TxtVoInt16(Pod2)))
            End If
            '---------------------------------------------------------------------------------------
            '@Pod3 int=NULL,
            If Pod3 = "" Then
                .Parameters.Add(New SqlParameter("@Pod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod3", Konv.TxtVoInt16(Pod3)))
            End If

            '@Pod4 int=NULL,
            If Pod4 = "" Then
                .Parameters.Add(New SqlParameter("@Pod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod4", Konv.TxtVoInt16(Pod4)))
            End If

            '@Pod5 int=NULL,
            If Pod5 = "" Then
                .Parameters.Add(New SqlParameter("@Pod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod5", Konv.TxtVoInt16(Pod5)))
            End If

            '@Drugo1 int=NULL,
            If Drugo1 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo1", Konv.ObjVoInt(Drugo1)))
            End If

            '@Drugo2 int=NULL,
            If Drugo2 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo2", Konv.ObjVoInt(Drugo2)))
            End If

            '@Drugo3 int=NULL,
            If Drugo3 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo3", Konv.ObjVoInt(Drugo3)))
            End If

            '@Drugo4 int=NULL,
            If Drugo4 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo4", Konv.ObjVoInt(Drugo4)))
            End If

            '@Drugo5 int=NULL,
            If Drugo5 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo5", Konv.ObjVoInt(Drugo5)))
            End If
            '---------------------------------------------------------------------------------------

            '@Datum_Od smalldatetime=NULL,
            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                ' Convert.ToDateTime parses with the current culture, so the text must follow the
                ' local date format. A string that does not parse throws FormatException before
                ' anything is sent to the server.
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            End If


            '@Datum_Do smalldatetime=NULL,
            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            End If
            ' KomercKako has no empty check, so an empty string is sent as an empty string rather
            ' than NULL.
            .Parameters.Add(New SqlParameter("@KomercKako", KomercKako))
            'Parameters for @Sifra_Art_Od smallint = NULL
            If ArtOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                ' Article and customer bounds are sent as text, and the procedure's declared
                ' parameter types decide how the server converts them. Leaving one bound empty
                ' sends NULL for that side only.
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtOd))
            End If

            'Parameters for @Sifra_Art_Do smallint = NULL
            If ArtDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtDo))
            End If

            'Parameters for @Sifra_Kup_Od nchar(6)= NULL,
            If KupOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", KupOd))
            End If


            'Parameters for @Sifra_Kup_Do nchar(6)= NULL,
            If KupDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", KupDo))
            End If

            '@Podred nchar(1)= NULL
            If Podred2 = "" Then
                .Parameters.Add(New SqlParameter("@Podred", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Podred", Podred2))
            End If

            '@Sifra_Grupa nchar(2)= NULL,
            If Grupa = "" Then
                ' The parameter names sent here, @Sifra_Gr and @Sifra_Podg, are the ones the
                ' procedure must declare.
                .Parameters.Add(New SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            End If

            '                            @Sifra_Podgrupa nchar(2) = NULL,
            If Podgr = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgr))
            End If

            '@Lokacija char(4)=NULL, 	
            If Lokac = "" Then
                .Parameters.Add(New SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Lokacija", Lokac))
            End If

            'Parameters for @Tipkup smallint = NULL,
            If TipKup = "" Then
                .Parameters.Add(New SqlParameter("@Tipkup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Tipkup", TipKup))
            End If

            'Parameters for @Koi_Regioni varchar(50)= NULL,
            If Regioni = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Regioni", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Regioni", Regioni))
            End If

            'Parameters for @Sifra_Brand smallint = NULL
            If Brand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Brand", Konv.TxtVoInt16(Brand)))
            End If

            'Parameters for @Sifra_ZBrand smallint = NULL
            If Zbiren = "" Then
                ' Zbiren only filters the query. It is not passed to DajKoment, so no caption
                ' shows it.
                .Parameters.Add(New SqlParameter("@Sifra_ZBrand", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_ZBrand", Konv.TxtVoInt16(Zbiren)))
            End If

            'Parameters for @Sifra_Pat smallint = NULL,
            If Pat = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Pat", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Pat", Konv.ObjVoInt(Pat)))
            End If

            '                                @Koi_Gradovi varchar(100) = NULL, 
            If KoiGradovi = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Gradovi", KoiGradovi))
            End If

            '@TipDokProd varchar(2)=NULL,
            If TipDokProd = "" Then
                .Parameters.Add(New SqlParameter("@TipDokProd", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@TipDokProd", TipDokProd))
            End If

            '@Sifra_Nivo nchar(4)=NULL,
            If Nivo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Nivo", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Nivo", Nivo))
            End If

            '@Baza2 nchar(4)=NULL,		
            If PrethBaza = "" Then
                ' PrethBaza is passed as @Baza2 and is sent only when non-empty, leaving NULL as
                ' the default case.
                .Parameters.Add(New SqlParameter("@Baza2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Baza2", PrethBaza))
            End If

            ' @Pod6 smallint = NULL,
            If Pod6 = "" Then
                .Parameters.Add(New SqlParameter("@Pod6", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod6", Konv.TxtVoInt16(Pod6)))
            End If

            ' @Pod7 smallint = NULL,
            If Pod7 = "" Then
                .Parameters.Add(New SqlParameter("@Pod7", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod7", Konv.TxtVoInt16(Pod7)))
            End If

            ' @Drugo6 smallint = NULL,
            If Drugo6 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo6", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo6", Konv.ObjVoInt(Drugo6)))
            End If

            ' @Drugo7 smallint = NULL,
            If Drugo7 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo7", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo7", Konv.ObjVoInt(Drugo7)))
            End If

            '@Kto nvarchar(25)=NULL
            If Kto = "" Then
                .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto", Kto))
            End If

        End With
        '------------------------------------------------------------------------------------------
        ds = New DataSet
        da = New SqlDataAdapter

        da.SelectCommand = cmd
        ' The first result set becomes a table named after the procedure. Any further result sets
        ' get the same name with 1, 2 and so on added.
        da.Fill(ds, cmd.CommandText)

        Dim st As New STTExcel
        ' DatDo is converted here without the empty check used for @Datum_Do, so an empty end date
        ' passes the query and then throws at this point. RabDen and PomRabDen reach only the
        ' export and never the procedure.
        st.ExportToExcel(ds, Convert.ToDateTime(DatDo), Prikaz, AltIme, RabDen, PomRabDen)
    End Sub

End Class
