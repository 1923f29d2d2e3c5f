' Runs four reports, each built the same way: fill a stored-procedure SqlCommand on the shared
' connection cn, put together title strings, construct an IzvPreglFin with the report and
' procedure names, set Text and OutPutNa, hand over the command through PostTekRep, then call
' Startuvaj. The command must be complete before PostTekRep receives it, and PostTekRep always
' runs before Startuvaj. The methods share no state apart from cn and the timeout values in
' TekOpc. Only the output codes "E" and "G" lead to Show; any other code skips it.
Imports WTrgP.Konv
Imports System.Data.SqlClient
Imports CrystalDecisions.Shared
Partial Public Class IzvFin

    ''' <summary>
    ''' Every filter arrives as a string. In VB an empty string and Nothing both compare equal to
    ''' "", so either one sends DBNull for that parameter. Only the two dates are always passed as
    ''' given.
    ''' </summary>
    Public Shared Sub IzvFriz(ByVal EkranPrinter As String, ByVal Orged As String, ByVal GrOrg As String, ByVal DatumOd As Date, ByVal DatumDo As Date, _
                                 ByVal KupOd As String, ByVal KupDo As String, ByVal MestOd As String, ByVal MestDo As String, ByVal TipProdM As String, _
                                 ByVal GoleminaOd As String, ByVal GoleminaDo As String, ByVal Pod1 As String, ByVal Pod2 As String, ByVal Pod3 As String, ByVal Pod4 As String, _
                                 ByVal Pod5 As String, ByVal Pod6 As String, ByVal Pod7 As String, ByVal Pod11 As String, ByVal Pod12 As String, _
                                 ByVal Region As String, ByVal Grad As String, ByVal TipKup As String, ByVal Baza As String, ByVal TipDokProd As String, ByVal SifraArt As String, ByVal Drugo5 As String, _
                                 ByVal ZBrand As String, ByVal Div As String, ByVal VidProdObj As String, _
                                 ByVal Konto As String, ByVal Grupa As String, ByVal Podgr As String, ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, _
                                 ByVal Drugo6 As String, ByVal Drugo7 As String, ByVal Brand As String)
        Dim Kmnd As New SqlClient.SqlCommand
        Dim Rep As IzvPreglFin
        Dim Naziv, PodNaslov, PodPodnaslov As String
        ' The procedure name is passed both as the command text and to the IzvPreglFin
        ' constructor, so changing one without the other makes them disagree.
        Dim NazivSP As String = "sp_cfmProdazbaATH"
        Dim NazRpt As String = "nema"
        Naziv = "IZVE[TAJ NA FRI@IDERI"
        ' The subtitle shows only the end date, formatted day.month.year. For example, 5 March
        ' 2024 becomes "05.03.2024".
        PodPodnaslov = "Zaklu~no so " + DatumDo.ToString("dd.MM.yyyy")
        PodNaslov = Nothing
        With Kmnd
            .Connection = cn
            ' This uses the TimeOutGolem timeout. SporedbaTekCenaCenCena uses TimeOutOgromen
            ' instead.
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = NazivSP

            ' Each empty/value pair below sends the text unchanged, except the parameters noted
            ' further down, which are converted to numbers first.
            If Orged = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Oe", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Oe", Orged))
            End If

            If GrOrg = "" Then
                .Parameters.Add(New SqlParameter("@Sif_GrOrg", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sif_GrOrg", GrOrg))
            End If

            .Parameters.Add(New SqlParameter("@Datum_Od", DatumOd))
            .Parameters.Add(New SqlParameter("@Datum_Do", DatumDo))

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

            If MestOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Mest_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Mest_Od", MestOd))
            End If

            If MestDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Mest_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Mest_Do", MestDo))
            End If

            If TipProdM = "" Then
                .Parameters.Add(New SqlParameter("@Sif_TipProdM", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sif_TipProdM", TipProdM))
            End If

            If GoleminaOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Golemina_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Golemina_Od", GoleminaOd))
            End If

            If GoleminaDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Golemina_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Golemina_Do", GoleminaDo))
            End If

            If Pod1 = "" Then
                .Parameters.Add(New SqlParameter("@Pod1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod1", Pod1))
            End If


            If Pod2 = "" Then
                .Parameters.Add(New SqlParameter("@Pod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod2", Pod2))
            End If


            If Pod3 = "" Then
                .Parameters.Add(New SqlParameter("@Pod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod3", Pod3))
            End If

            If Pod4 = "" Then
                .Parameters.Add(New SqlParameter("@Pod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod4", Pod4))
            End If


            If Pod5 = "" Then
                .Parameters.Add(New SqlParameter("@Pod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod5", Pod5))
            End If

            If Pod6 = "" Then
                .Parameters.Add(New SqlParameter("@Pod6", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod6", Pod6))
            End If


            If Pod7 = "" Then
                .Parameters.Add(New SqlParameter("@Pod7", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod7", Pod7))
            End If


            If Pod11 = "" Then
                .Parameters.Add(New SqlParameter("@Pod11", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod11", Pod11))
            End If


            If Pod12 = "" Then
                .Parameters.Add(New SqlParameter("@Pod12", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Pod12", Pod12))
            End If

            If Region = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Reg", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Reg", Region))
            End If

            If Grad = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Grad", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Grad", Grad))
            End If


            If TipKup = "" Then
                .Parameters.Add(New SqlParameter("@TipKup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@TipKup", TipKup))
            End If

            If Baza = "" Then
                .Parameters.Add(New SqlParameter("@ParalelniBazi", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@ParalelniBazi", Baza))
            End If

            If TipDokProd = "" Then
                .Parameters.Add(New SqlParameter("@TipDokProd", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@TipDokProd", TipDokProd))
            End If

            If SifraArt = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_art", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_art", SifraArt))
            End If


            If Drugo5 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo5", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo5", Drugo5))
            End If


            ' ZBrand, VidProdObj and Drugo1 to Drugo7 (not Drugo5) go through ObjVoInt before
            ' being sent. The other codes in this method are sent as strings.
            If ZBrand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Drg1", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Drg1", ObjVoInt(ZBrand)))
            End If

            ' IIf evaluates both of its arguments before choosing one. ObjVoInt(Div) therefore
            ' runs even when Div is empty, and its result is used only when Div is non-empty.
            .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(Div = "", DBNull.Value, ObjVoInt(Div))))
            If VidProdObj = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_VPJ", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_VPJ", ObjVoInt(VidProdObj)))
            End If
            If Konto = "" Then
                .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto", Konto))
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
            If Drugo6 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo6", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo6", ObjVoInt(Drugo6)))
            End If
            If Drugo7 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo7", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo7", ObjVoInt(Drugo7)))
            End If
            ' Brand goes through TxtVoInt16, not ObjVoInt. It maps to @Sifra_Drg, which is a
            ' different parameter from the @Sifra_Drg1 filled from ZBrand.
            If Brand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Drg", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Drg", TxtVoInt16(Brand)))
            End If
        End With
        ' The report is built with PodPodnaslov as the fourth argument and PodNaslov, still
        ' Nothing here, as the fifth.
        Rep = New IzvPreglFin(NazRpt, NazivSP, Naziv, PodPodnaslov, PodNaslov)
        Rep.Text = Naziv
        Rep.OutPutNa = EkranPrinter
        ' The finished command is handed to the report before Startuvaj. Adding parameters after
        ' this point may not reach the run.
        Rep.PostTekRep(Kmnd)
        Rep.Startuvaj()
        ' "E" and "G" are the only output codes that open the report form. With any other code,
        ' only Startuvaj runs.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If
    End Sub

    ''' <summary>
    ''' Customer codes are given as a range, and an empty end of the range becomes DBNull. The
    ''' account is fixed to 2210, both in the title lookup and in the procedure parameters.
    ''' </summary>
    Public Shared Sub DevSpecOtvStavki(ByVal EkranPrinter As String, ByVal SifKupOd As String, ByVal SifKupDo As String)
        Dim Kmnd As New SqlClient.SqlCommand
        Dim Rep As IzvPreglFin
        Dim Naziv, PodNaslov, PodPodnaslov As String
        Dim NazRpt As String = "crDevSpecOtvStavki"
        Dim Api As BazaAnal
        Dim NazivBaza As String = "sp_SpecIOS"
        Dim G As Greski
        PodPodnaslov = Nothing
        PodNaslov = Nothing

        ' The title ends with " - ". The account name is appended only if the lookup below
        ' succeeds, so on failure the title keeps the trailing dash.
        Naziv = "PREGLED NA OTVORENI STAVKI PO KONTO 2210 - "
        Api = New BazaAnal
        With Api
            Dim SifAnn As String = "2210"
            ' Podigni with PodigniOpcii.Postoecki must return True before ImeAnal is read.
            ' Otherwise the name is not used.
            If .Podigni(SifAnn, PodigniOpcii.Postoecki, G) Then
                Naziv += .ImeAnal
            End If
        End With
        With Kmnd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = NazivBaza
            ' @Sifra_Za is sent as the string "2", not as a number.
            .Parameters.Add(New SqlParameter("@Sifra_Za", "2"))
            .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", IIf(SifKupOd = "", DBNull.Value, SifKupOd)))
            .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", IIf(SifKupDo = "", DBNull.Value, SifKupDo)))
            ' The single quotes are part of the value, so the procedure receives the five
            ' characters '2210' including both apostrophes.
            .Parameters.Add(New SqlParameter("@KoiKta", "'2210'"))
        End With
        Rep = New IzvPreglFin(NazRpt, NazivBaza, Naziv, PodPodnaslov, PodNaslov)
        Rep.Text = Naziv
        Rep.OutPutNa = EkranPrinter
        Rep.PostTekRep(Kmnd)
        Rep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If
    End Sub

    ''' <summary>
    ''' The two Boolean switches become "D" or "N" flags for the procedure and also add lines to the
    ''' subtitle. The report is run with orientation "S" through Sporedba.
    ''' </summary>
    Public Shared Sub SporedbaTekCenaCenCena(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal SamoSoZal As Boolean, ByVal SamoRazliki As Boolean)
        Dim Kmnd As New SqlClient.SqlCommand
        Dim Rep As IzvPreglFin
        Dim Naziv, PodNaslov, PodPodnaslov, NazivSP, Orient As String
        Dim NazRpt As String = "crSporedba"
        Dim G As Greski
        PodPodnaslov = Nothing
        PodNaslov = Nothing
        ' Both flags default to "N" and change to "D" only when the matching switch is True.
        Dim SamoRazl, SamoZal As String
        NazivSP = "sp_Sporedba_Lanvenex_CenGrOrg_Local"
        Naziv = "SPOREDBA NA CJENE SA FIKSNE CJENE"
        SamoRazl = "N"
        SamoZal = "N"
        Orient = "S"

        ' The unit name is looked up only for a non-empty code. If the lookup fails, PodPodnaslov
        ' stays Nothing.
        If SifOrgEd <> "" Then
            Dim BazaOE As New BazaOrgEd
            With BazaOE
                If .Podigni(SifOrgEd, PodigniOpcii.Postoecki, G) Then
                    PodPodnaslov = "Org.ed.: " + SifOrgEd + " " + .ImeOE + vbCrLf
                End If
            End With
        End If
        ' Podnaslov and PodNaslov are the same variable because VB names are case-insensitive.
        ' Concatenating onto Nothing yields just the added text.
        If SamoSoZal = True Then
            Podnaslov = Podnaslov + "Artikli koj su na stanje"
            SamoZal = "D"
        End If
        ' This line is always prefixed with vbCrLf. If only SamoRazliki is True, the subtitle
        ' therefore starts with a line break: Nothing + vbCrLf + text gives CRLF followed by the
        ' text.
        If SamoRazliki = True Then
            Podnaslov = Podnaslov + vbCrLf + "Artikle sa razlike"
            SamoRazl = "D"
        End If
        With Kmnd
            .Connection = cn
            ' This report uses the larger TimeOutOgromen value.
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = NazivSP
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                ' Convert.ToInt16 throws FormatException for non-numeric text and
                ' OverflowException outside -32768..32767. For example, "40000" fails before the
                ' report is built.
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            End If
            .Parameters.Add(New SqlParameter("@SamoSoZal", SamoZal))
            .Parameters.Add(New SqlParameter("@SamoRazliki", SamoRazl))
        End With
        Rep = New IzvPreglFin(NazRpt, NazivSP, Naziv, PodPodnaslov, PodNaslov)
        Rep.Text = Naziv
        Rep.OutPutNa = EkranPrinter
        Rep.PostTekRep(Kmnd)
        ' Sporedba receives the orientation after the command is posted and before Startuvaj.
        Rep.Sporedba(Orient)
        Rep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If
    End Sub

    ''' <summary>
    ''' Unlike IzvFriz, empty filters here are left off the command entirely rather than sent as
    ''' DBNull. The same filters are also copied onto the report's FinIzv_ properties, and the two
    ''' development filters count as set only when non-zero.
    ''' </summary>
    Public Shared Sub FinIzvDriv(ByVal EkranPrinter As String, ByVal DaliPoOrg As Boolean, ByVal DaliPoArt As Boolean, ByVal OrgEd As String, ByVal GOrgEd As String, ByVal Konto As String, ByVal DatOd As Date, ByVal DatDo As Date, ByVal FiID As String, ByVal Naslov As String, ByVal wGrupa As String, ByVal wPodOblast As String, ByVal wGrupiraj As String, ByVal wRazvijFiltOrg As Integer, ByVal wRazvijFiltArt As Integer, ByVal wRazvijFiltOpis As String)
        Dim Kmnd As New SqlClient.SqlCommand
        Dim Rep As IzvPreglFin
        Dim Naziv, PodNaslov, PodPodnaslov, NazivSP, Orient As String
        Dim NazRpt As String
        ' The report name comes from the shared IzvPreglOpst.ImeRptKojStoGoNema value, not from a
        ' literal as in the other methods.
        NazRpt = IzvPreglOpst.ImeRptKojStoGoNema
        NazivSP = "sp_FinKluc_Razvij_Art_Org"
        ' A caller-supplied Naslov overrides the default title. An empty or Nothing Naslov falls
        ' back to the default.
        Naziv = Naslov
        If Naslov = "" Then
            Naziv = "RASPORED NA TRO[OCI"
        End If
        PodNaslov = ""
        PodPodnaslov = ""
        Orient = "P"
        ' Format with "dd/MM/yyyy" gives, for example, "od 01/01/2024 do 31/03/2024" followed by a
        ' line break. A subtitle line is then added for each non-empty filter, with the name
        ' looked up through ImeDaj.
        PodNaslov = "od " + Format(DatOd, "dd/MM/yyyy") + " do " + Format(DatDo, "dd/MM/yyyy") + vbCrLf
        If OrgEd <> "" Then
            PodNaslov = PodNaslov + "Org. ed.: " + OrgEd + " " + BazaOrgEd.ImeDaj(OrgEd) + vbCrLf
        End If
        If GOrgEd <> "" Then
            PodNaslov = PodNaslov + "Grupa na org. ed.: " + GOrgEd + " " + BazaGrOrg.ImeDaj(GOrgEd) + vbCrLf
        End If
        ' The caller's description is added if either development filter is non-zero. Each filter
        ' is sent to the procedure separately, and only when it is non-zero.
        If wRazvijFiltOrg <> 0 OrElse wRazvijFiltArt <> 0 Then
            PodNaslov = PodNaslov & wRazvijFiltOpis & vbCrLf
        End If
        ' Account, group and segment lines go into PodPodnaslov, not PodNaslov, each ending in
        ' vbCrLf.
        If Konto <> "" Then
            PodPodnaslov = PodPodnaslov + "Konto " + Konto + " " + BazaAnal.ImeDaj(Konto) + vbCrLf
        End If
        If wGrupa <> "" Then
            PodPodnaslov = PodPodnaslov + "Grupa " + wGrupa + " " + BazaGrupi.ImeDaj(wGrupa) + vbCrLf
        End If
        If wPodOblast <> "" Then
            PodPodnaslov = PodPodnaslov + "Segment " + wPodOblast + " " + BazaPodOblast.ImeDaj(wPodOblast) + vbCrLf
        End If

        ' There is no Parameters.Clear here. The command is new, so it starts empty anyway.
        With Kmnd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = NazivSP
            .Parameters.Add(New SqlParameter("@Datum_Od", DatOd))
            .Parameters.Add(New SqlParameter("@Datum_Do", DatDo))
            ' @GroupBy is always sent, even when wGrupiraj is empty.
            .Parameters.Add(New SqlParameter("@GroupBy", wGrupiraj))
            ' DaliPoOrg takes precedence. When both flags are True, only @PoOrg = "D" is sent, and
            ' when both are False neither parameter is added.
            If DaliPoOrg Then
                .Parameters.Add(New SqlParameter("@PoOrg", "D"))
            ElseIf DaliPoArt Then
                .Parameters.Add(New SqlParameter("@PoArt", "D"))
            End If
            ' FiID is converted with ObjVoInt and is sent only when non-empty.
            If FiID <> "" Then
                .Parameters.Add(New SqlParameter("@FiID", ObjVoInt(FiID)))
            End If
            ' The org-group and org-unit codes are sent as strings here, with no numeric
            ' conversion.
            If GOrgEd <> "" Then
                .Parameters.Add(New SqlParameter("@Sif_GrOrg", GOrgEd))
            End If
            If OrgEd <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Oe", OrgEd))
            End If
            If wGrupa <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Gr", wGrupa))
            End If
            If wPodOblast <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_PodOblast", wPodOblast))
            End If
            If Konto <> "" Then
                .Parameters.Add(New SqlParameter("@Kto_Anal", Konto))
            End If
            ' Zero means "no filter", so a value of 0 can never be sent for either development
            ' parameter.
            If wRazvijFiltOrg <> 0 Then
                .Parameters.Add(New SqlParameter("@RazvijFiltOrg", wRazvijFiltOrg))
            End If
            If wRazvijFiltArt <> 0 Then
                .Parameters.Add(New SqlParameter("@RazvijFiltArt", wRazvijFiltArt))
            End If

        End With
        ' The argument order here is PodNaslov then PodPodnaslov, the reverse of the other three
        ' methods' calls.
        Rep = New IzvPreglFin(NazRpt, NazivSP, Naziv, PodNaslov, PodPodnaslov)
        With Rep
            .FinIzv_DatOd = DatOd
            .FinIzv_DatDo = DatDo
            ' Each If/Else copies the value unchanged but turns Nothing into "", because Nothing
            ' <> "" is False in VB. The FinIzv_ properties therefore always receive a string.
            If GOrgEd <> "" Then
                .FinIzv_GrOrg = GOrgEd
            Else
                .FinIzv_GrOrg = ""
            End If
            If OrgEd <> "" Then
                .FinIzv_Org = OrgEd
            Else
                .FinIzv_Org = ""
            End If

            If wGrupa <> "" Then
                .FinIzv_Grupa = wGrupa
            Else
                .FinIzv_Grupa = ""
            End If
            If wPodOblast <> "" Then
                .FinIzv_PodObl = wPodOblast
            Else
                .FinIzv_PodObl = ""
            End If
            If Konto <> "" Then
                .FinIzv_Konto = Konto
            Else
                .FinIzv_Konto = ""
            End If
            If FiID <> "" Then
                .FinIzv_FiTabela = FiID
            Else
                .FinIzv_FiTabela = ""
            End If

        End With
        Rep.Text = Naziv
        Rep.OutPutNa = EkranPrinter
        ' Orientation is set as a property before PostTekRep, while the comparison report passes
        ' its orientation through Sporedba.
        Rep.Orientacija = Orient
        Rep.PostTekRep(Kmnd)
        Rep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If
        ' Only the local reference is released. Any form opened by Show stays open.
        Rep = Nothing
    End Sub
End Class
