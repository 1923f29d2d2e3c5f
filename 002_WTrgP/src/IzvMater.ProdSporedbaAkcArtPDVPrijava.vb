' Launches five reports, each backed by one stored procedure on the shared connection cn. Each
' method fills a SqlCommand, sending empty-string filters as DBNull and some codes as integers
' through Konv.ObjVoInt. It then passes the command, the report name, the title and the
' Extra/Update header texts to a report form, either IzvPreglMater or IzvPreglOpst. The calls
' always run in the same order: construct the form, set Text and OutPutNa, call PostTekRep(Cmd),
' call Startuvaj, and call Show only for output "E" or "G". The methods share no state of their
' own apart from cn and the TekOpc timeouts.
Imports System.Data.SqlClient

Partial Public Class IzvMater

    ''' <summary>
    ''' Compares sales over two date ranges, DatOd/DatDo and DatOd2/DatDo2; every empty string
    ''' filter means no restriction on the server side.
    ''' </summary>
    Public Shared Sub ProdSporedbaAkcArt(ByVal EkranPrinter As String, ByVal Orged As String, ByVal GrOrged As String, _
                              ByVal DatOd As Date, ByVal DatDo As Date, ByVal DatOd2 As Date, ByVal DatDo2 As Date, ByVal ArtOd As String, ByVal ArtDo As String, _
                              ByVal Dob As String, ByVal Grupa As String, ByVal Podgrupa As String, ByVal Brend As String, ByVal Lokac As String, _
                              ByVal TipDokProd As String, ByVal Dr1 As String, ByVal Dr2 As String, ByVal Dr3 As String, ByVal Dr4 As String, _
                              ByVal Dr5 As String, ByVal Dr6 As String, ByVal Dr7 As String, ByVal Divizija As String, ByVal DaliZbPoOe As DaNe)

        Dim Cmd As New SqlClient.SqlCommand
        Dim crm As IzvPreglMater
        Dim Extra As String
        Dim Opis As String, Naslov As String, Update As String
        Dim ImeRpt As String = "crNemaTakov"
        ' Naslov holds the stored procedure name and is passed again to the report form
        ' constructor; Extra and Update stay empty, so this report gets no filter or period header
        ' text.
        Naslov = "sp_Prod_Sporedba_AkciskiArt" : Opis = "SPOREDBA NA PRODAZBA PO AKC. ARTIKLI" : Extra = "" : Update = ""
        Dim Sort As String = "L"

        With Cmd
            .Connection = cn
            ' Uses the standard timeout, while the other reports in this class use
            ' TekOpc.TimeOutGolem.
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = Naslov
            .Parameters.Clear()
            ' IIf evaluates both branches, so Konv.ObjVoInt runs even when Orged is empty; only
            ' the chosen value is sent.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", IIf(Orged = "", DBNull.Value, Konv.ObjVoInt(Orged))))
            .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", IIf(GrOrged = "", DBNull.Value, GrOrged)))
            ' All four dates are always sent as given, since there is no null option for the
            ' periods.
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od_Akc", DatOd))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do_Akc", DatDo))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od_2", DatOd2))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do_2", DatDo2))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))
            .Parameters.Add(New SqlClient.SqlParameter("@Kto", IIf(Dob = "", DBNull.Value, Dob)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", IIf(Grupa = "", DBNull.Value, Grupa)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", IIf(Podgrupa = "", DBNull.Value, Podgrupa)))
            .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", IIf(Lokac = "", DBNull.Value, Lokac)))
            ' Brand and the seven Drugo codes go as integers, while group, subgroup, location and
            ' division go as the raw strings.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", IIf(Brend = "", DBNull.Value, Konv.ObjVoInt(Brend))))
            .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", IIf(TipDokProd = "", DBNull.Value, TipDokProd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", IIf(Dr1 = "", DBNull.Value, Konv.ObjVoInt(Dr1))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", IIf(Dr2 = "", DBNull.Value, Konv.ObjVoInt(Dr2))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", IIf(Dr3 = "", DBNull.Value, Konv.ObjVoInt(Dr3))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", IIf(Dr4 = "", DBNull.Value, Konv.ObjVoInt(Dr4))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", IIf(Dr5 = "", DBNull.Value, Konv.ObjVoInt(Dr5))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo6", IIf(Dr6 = "", DBNull.Value, Konv.ObjVoInt(Dr6))))
            .Parameters.Add(New SqlClient.SqlParameter("@Drugo7", IIf(Dr7 = "", DBNull.Value, Konv.ObjVoInt(Dr7))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", IIf(Divizija = "", DBNull.Value, Divizija)))
            ' Any DaNe value other than Da is sent as "N".
            .Parameters.Add(New SqlClient.SqlParameter("@ZbirnoPoOe", IIf(DaliZbPoOe = DaNe.Da, "D", "N")))
        End With

        ' The report form receives the command only through PostTekRep, so the parameters must be
        ' complete before that call.
        crm = New IzvPreglMater(ImeRpt, Naslov, Opis, Extra, Update)
        crm.Text = Opis : crm.OutPutNa = EkranPrinter
        crm.PostTekRep(Cmd) : crm.Startuvaj()
        ' For any other EkranPrinter value the form is not shown here.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then crm.Show()

    End Sub

    Public Shared Sub IzvDadGrat(ByVal EkranPrinter As String, ByVal OrgEd As String, _
                              ByVal KoiOE As String, ByVal DatOd As Date, ByVal DatDo As Date, _
                              ByVal PoKup As String)

        Dim Cmd As New SqlClient.SqlCommand
        Dim crm As IzvPreglOpst
        Dim Extra As String
        Dim Opis As String, Naslov As String, Update As String
        Dim ImeRpt As String = "crDadeniGratisi"
        Naslov = "sp_Izv_DadeniGratisi"
        Opis = "Dadeni Gratisi" : Extra = "" : Update = ""

        ' Update becomes the period caption: the localized "od" and "do" words from resTek around
        ' both dates in dd.MM.yyyy format.
        Update = Update & resTek.GetStrRob("od") & " " & DatOd.ToString("dd.MM.yyyy") & " " & resTek.GetStrRob("do") & " " & DatDo.ToString("dd.MM.yyyy")

        With Cmd
            .Connection = cn
            ' Runs under the larger timeout.
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = Naslov
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", IIf(KoiOE = "", DBNull.Value, KoiOE)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DatOd))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DatDo))
            ' An empty PoKup goes as DBNull, and any other text goes unchanged.
            .Parameters.Add(New SqlClient.SqlParameter("@PoKup", IIf(PoKup = "", DBNull.Value, PoKup)))
        End With
        ' CommandText was already assigned from Naslov above, so this switch changes only the name
        ' handed to the IzvPreglOpst constructor, and the command still calls
        ' sp_Izv_DadeniGratisi.
        If EkranPrinter = "G" AndAlso PoKup = "D" Then
            Naslov = "sp_Izv_DadeniGratisi_Kup"
        End If
        crm = New IzvPreglOpst(ImeRpt, Naslov, Opis, Extra, Update)
        crm.Text = Opis : crm.OutPutNa = EkranPrinter
        crm.PostTekRep(Cmd) : crm.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then crm.Show()

    End Sub

    ''' <summary>
    ''' Takes two ranges: document dates, which also form the header, and posting dates, which only
    ''' filter the procedure.
    ''' </summary>
    Public Shared Sub PDVPrijava(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal DatOd As Date, ByVal DatDo As Date, _
                            ByVal DatNalOd As Date, ByVal DatNalDo As Date)

        Dim Cmd As New SqlClient.SqlCommand
        Dim crm As IzvPreglMater
        Dim Extra As String
        Dim Opis As String, Naslov As String, Update As String
        Dim ImeRpt As String = "crPDVPrijava"
        Naslov = "sp_PDVPrijava"
        Opis = "PDV Prijava" : Extra = "" : Update = ""

        ' The caption shows only the document period; DatNalOd and DatNalDo do not appear in it.
        Update = Update & resTek.GetStrRob("od") & " " & DatOd.ToString("dd.MM.yyyy") & " " & resTek.GetStrRob("do") & " " & DatDo.ToString("dd.MM.yyyy")

        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = Naslov
            ' Only the organisational unit can be left open, and the four dates are always sent.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", IIf(OrgEd = "", DBNull.Value, Konv.ObjVoInt(OrgEd))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", DatOd))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", DatDo))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", DatNalOd))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", DatNalDo))
        End With
        crm = New IzvPreglMater(ImeRpt, Naslov, Opis, Extra, Update)
        crm.Text = Opis : crm.OutPutNa = EkranPrinter
        ' crm.PDVPrijava gets the document period after the command is posted and before
        ' Startuvaj; this is the only method here with an extra step in that sequence.
        crm.PostTekRep(Cmd) : crm.PDVPrijava(DatOd, DatDo) : crm.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then crm.Show()

    End Sub

    ''' <summary>
    ''' Each code parameter comes with a display name that is used only for the header text, never
    ''' sent to the procedure.
    ''' </summary>
    Public Shared Sub IzvPlanOstvZIK(ByVal EkranPrinter As String, ByVal Sifra_Oe As String, ByVal ImeOE As String, _
                           ByVal Sifra_Div As String, ByVal ImeDiv As String, ByVal Sifra_TrosM As String, ByVal ImeTrosM As String, ByVal Sif_Oper As String, ByVal ImeOper As String, ByVal Datum_Od As Date, ByVal Datum_Do As Date)

        Dim Cmd As New SqlClient.SqlCommand
        Dim crm As IzvPreglOpst
        Dim Extra As String
        Dim Opis As String, Naslov As String, Update As String
        Dim ImeRpt As String = "crPlanOstvZIK"
        Naslov = "sp_PlanOstv_ZIK"
        Opis = "Planirano - ostvareno" : Extra = "" : Update = ""

        Update = Update & resTek.GetStrRob("od") & " " & Datum_Od.ToString("dd.MM.yyyy") & " " & resTek.GetStrRob("do") & " " & Datum_Do.ToString("dd.MM.yyyy")
        ' Extra collects one CRLF-terminated line per non-empty filter, made of the label, the
        ' code and the name; with Sifra_Oe "5" and ImeOE "X" it adds "Orged: 5 X" and a CRLF, and
        ' with no filters it stays empty.
        If Sifra_Oe <> "" Then Extra = Extra & "Orged: " & Sifra_Oe & " " & ImeOE & vbCrLf
        ' The label strings are kept exactly as written, including the brace characters.
        If Sifra_Div <> "" Then Extra = Extra & "Nos. tro{.: " & Sifra_Div & " " & ImeDiv & vbCrLf
        If Sifra_TrosM <> "" Then Extra = Extra & "Tro{. mesto: " & Sifra_TrosM & " " & ImeTrosM & vbCrLf
        If Sif_Oper <> "" Then Extra = Extra & "Operacija: " & Sif_Oper & " " & ImeOper & vbCrLf
        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = Naslov
            ' All four codes go through Konv.ObjVoInt here, including division, which
            ' ProdSporedbaAkcArt sends as a string.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", IIf(Sifra_Oe = "", DBNull.Value, Konv.ObjVoInt(Sifra_Oe))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", IIf(Sifra_Div = "", DBNull.Value, Konv.ObjVoInt(Sifra_Div))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_Oper", IIf(Sif_Oper = "", DBNull.Value, Konv.ObjVoInt(Sif_Oper))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TrosM", IIf(Sifra_TrosM = "", DBNull.Value, Konv.ObjVoInt(Sifra_TrosM))))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Datum_Od))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Datum_Do))
        End With
        crm = New IzvPreglOpst(ImeRpt, Naslov, Opis, Extra, Update)
        crm.Text = Opis : crm.OutPutNa = EkranPrinter
        crm.PostTekRep(Cmd) : crm.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then crm.Show()

    End Sub

    ''' <summary>
    ''' Needs no dates, so Update and Extra stay empty and the header shows no period or filters.
    ''' </summary>
    Public Shared Sub IzvPlanRabPoOper(ByVal EkranPrinter As String, ByVal Sifra_Oe As String, ByVal Broj_Plan As String)
        Dim Cmd As New SqlClient.SqlCommand
        Dim crm As IzvPreglOpst
        Dim Extra As String
        Dim Opis As String, Naslov As String, Update As String
        Dim ImeRpt As String = "crPlanRabPoOper"
        Naslov = "sp_IzvPlanRabPoOper"
        Opis = "Plan po operacii" : Extra = "" : Update = ""

        With Cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = Naslov
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", IIf(Sifra_Oe = "", DBNull.Value, Konv.ObjVoInt(Sifra_Oe))))
            ' The plan number is sent as an integer, or as DBNull when empty, which leaves the
            ' plan choice to the procedure.
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Plan", IIf(Broj_Plan = "", DBNull.Value, Konv.ObjVoInt(Broj_Plan))))
        End With

        crm = New IzvPreglOpst(ImeRpt, Naslov, Opis, Extra, Update)
        crm.Text = Opis : crm.OutPutNa = EkranPrinter
        crm.PostTekRep(Cmd) : crm.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then crm.Show()
    End Sub

End Class
