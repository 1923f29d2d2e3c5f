' Builds and opens material reports. Each shared method takes string filters and looks up the
' names of the org units, groups, articles, document types or clients they refer to, so it can
' build a left subtitle and a right subtitle. It then prepares a stored-procedure command on the
' shared connection cn, sending DBNull for each empty filter. The report name, procedure name,
' titles and command go to an IzvPreglMater viewer in a fixed order: PostTekRep, then any extra
' setup, then Startuvaj, and Show only when the output code is "E" or "G". PecCenDog also loads
' document layout settings and a Logo subreport before it starts.
Partial Public Class IzvMater

    'corisni funkcii za razni prikazi
    Public Shared Sub PromNabC(ByVal EkranPrinter As String, ByVal DatOd As String, _
                               ByVal DatDo As String, ByVal ArtOd As String, ByVal ArtDo As String, _
                               ByVal OrgEd As String, ByVal GrOrgEd As String)

        'daden e opseg na datumi za koi sakame izvestaj za sekojot artikal
        'prikazi ja promenata na nabavna cena bidi vo odreden opseg na org ed ili po org ed
        '*************************************************
        '********************** PARAMETRI ****************
        '*************************************************
        Dim lSpCallD As New SqlClient.SqlCommand
        ' Passed to every Podigni lookup, but nothing here reads it afterwards; a failed lookup
        ' only leaves that name out of the subtitle.
        Dim lGreska As Greski
        Dim spName As String = "sp_IzvPromNabCena"
        Dim repName As String = "crPromNabC"
        Dim repNaslov As String = "IZVE[TAJ ZA PROMENA NA NABAVNI CENI"
        Dim repPodNaslovPol As String = ""
        Dim repPodNaslovRed As String = ""

        ' OrgEd takes priority over GrOrgEd for the left subtitle, so only the org unit's name
        ' shows when both are given, although both are still sent to the procedure.
        If OrgEd <> "" Then
            Dim mBazaOE As New BazaOrgEd
            If mBazaOE.Podigni(OrgEd, PodigniOpcii.Postoecki, lGreska) Then repPodNaslovPol = OrgEd & " " & mBazaOE.ImeOE
        ElseIf GrOrgEd <> "" Then
            Dim mBazaGE As New BazaGrOrg
            If mBazaGE.Podigni(GrOrgEd, PodigniOpcii.Postoecki, lGreska) Then repPodNaslovPol = GrOrgEd & " " & mBazaGE.ImeGrOrg
        End If

        ' Convert.ToDateTime parses with the current culture and throws FormatException on text it
        ' cannot read; the date is reformatted as dd/MM/yyyy for display.
        If DatOd <> "" Then repPodNaslovRed = "od " & Convert.ToString(Format(Convert.ToDateTime(DatOd), "dd/MM/yyyy"))
        ' " do" is added only when both dates are set; with only DatDo given, the subtitle has no
        ' date even though @Datum_Do is still sent.
        If DatOd <> "" And DatDo <> "" Then repPodNaslovRed = repPodNaslovRed & " do " & Convert.ToString(Format(Convert.ToDateTime(DatDo), "dd/MM/yyyy"))


        ' Each article bound goes on its own line after a vbCrLf, so with no dates the subtitle
        ' starts with a line break, which the Trim before the viewer removes.
        If ArtOd <> "" Then
            Dim mBaza As New BazaArtikl
            If mBaza.Podigni(ArtOd, PodigniOpcii.Postoecki, lGreska) Then
                repPodNaslovRed = repPodNaslovRed & vbCrLf & "od " & ArtOd & " " & mBaza.ImeArt
            End If
        End If
        If ArtDo <> "" Then
            Dim mBaza As New BazaArtikl
            If mBaza.Podigni(ArtDo, PodigniOpcii.Postoecki, lGreska) Then repPodNaslovRed = repPodNaslovRed & vbCrLf & " do " & ArtDo & " " & mBaza.ImeArt
        End If

        ' The parameter names must match those declared by sp_IzvPromNabCena; any empty filter
        ' becomes DBNull instead of an empty string.
        With lSpCallD
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = spName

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
            If ArtOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", ArtOd))
            End If
            If ArtDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", ArtDo))
            End If
            If GrOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOe", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOe", GrOrgEd))
            End If
            If OrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", DBNull.Value))
            Else
                ' The org unit code goes through ObjVoInt, while GrOrgEd above is sent as the raw
                ' string.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", ObjVoInt(OrgEd)))
            End If

        End With


        ' Both subtitles are trimmed, so leading or trailing spaces and line breaks from the steps
        ' above are dropped.
        Dim IzgledRep As New IzvPreglMater(repName, spName, repNaslov, repPodNaslovPol.Trim, repPodNaslovRed.Trim)
        IzgledRep.Text = repNaslov
        ' The output code is handed to the viewer; for codes other than "E" and "G" the viewer is
        ' started but not shown by this method.
        IzgledRep.OutPutNa = EkranPrinter
        ' The command must be attached before Startuvaj, which runs the report with it.
        IzgledRep.PostTekRep(lSpCallD)
        IzgledRep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then IzgledRep.Show()
    End Sub


    Public Shared Sub PreglPrenosnici(ByVal EkranPrinter As String, ByVal OrgEd As String,
                                      ByVal DatOd As String, ByVal DatDo As String, _
                                      ByVal Tipdok As String, ByVal OrgEdPrima As String, _
                                      ByVal OrgEdPotvPriem As String)

        '*************************************************
        '********************** PARAMETRI ****************
        '*************************************************
        Dim lSpCallD As New SqlClient.SqlCommand
        Dim lSpCallP As New SqlClient.SqlCommand
        Dim lGreska As Greski
        Dim spName As String = "sp_PreglDok_Prenosnici"
        Dim repName As String = "crPreglDok"
        Dim repNaslov As String = "PREGLED NA NEPOTVRDENI PRENOSNICI"
        Dim repPodNaslovPol As String = ""
        Dim repPodNaslovRed As String = ""

        ' One BazaOrgEd serves both lookups, so ImeOE is read right after each Podigni before the
        ' next call overwrites it; these lookups run even on empty codes.
        Dim mBazaOE As New BazaOrgEd
        ' Each part of the left subtitle ends with vbCrLf, and this method does not trim it when
        ' building the viewer, so the trailing break stays.
        If mBazaOE.Podigni(OrgEd, PodigniOpcii.Postoecki, lGreska) Then repPodNaslovPol = "Org. ed.: " & OrgEd & " " & mBazaOE.ImeOE & vbCrLf
        If mBazaOE.Podigni(OrgEdPrima, PodigniOpcii.Postoecki, lGreska) Then repPodNaslovPol = repPodNaslovPol & "Org. ed. prima: " & OrgEdPrima & " " & mBazaOE.ImeOE & vbCrLf

        Dim mBazaTD As New BazaTipDok
        If mBazaTD.Podigni(Tipdok, PodigniOpcii.Postoecki, lGreska) Then repPodNaslovPol = repPodNaslovPol & "Tip na dok.: " & Tipdok & " " & mBazaTD.ImeDok & vbCrLf

        ' A date line is shown only when both dates are set and differ; for example, DatOd equal
        ' to DatDo gives no date line.
        If Not DatOd = "" And Not DatDo = "" And Not DatOd = DatDo Then
            repPodNaslovRed = "od " & Format(Convert.ToDateTime(DatOd), "dd/MM/yyyy") & " do " & Format(Convert.ToDateTime(DatDo), "dd/MM/yyyy") & vbCrLf
        End If

        With lSpCallD
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = spName

            If OrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", ObjVoInt(OrgEd)))
            End If
            If OrgEdPrima = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", ObjVoInt(OrgEdPrima)))
            End If

            If Tipdok = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", ObjVoInt(Tipdok)))
            End If

            If DatOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value))
            Else
                ' Dates here go through ObjVoDate, not Convert.ToDateTime as in the other methods.
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", ObjVoDate(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", ObjVoDate(DatDo)))
            End If

        End With

        Dim IzgledRep As New IzvPreglMater(repName, spName, repNaslov, repPodNaslovPol, repPodNaslovRed)
        ' OrgEdPotvPriem reaches only the viewer's gSifraOe field and is never sent to the stored
        ' procedure.
        IzgledRep.gSifraOe = OrgEdPotvPriem
        IzgledRep.Text = repNaslov
        IzgledRep.OutPutNa = EkranPrinter
        IzgledRep.PostTekRep(lSpCallD)
        IzgledRep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then IzgledRep.Show()


    End Sub

    'Sporedba na matganova i stavar so lotovi
    Public Shared Sub SporZalMatLot(ByVal EkranPrinter As String, ByVal OrgEd As String, _
                                  ByVal DatDo As String, ByVal ArtOd As String, _
                                  ByVal ArtDo As String, ByVal SamoRazl As DaNe)

        '*************************************************
        '********************** PARAMETRI ****************
        '*************************************************
        Dim lSpCallD As New SqlClient.SqlCommand
        Dim lGreska As Greski
        Dim spName As String = "sp_SporedbaMagStavrStavr"
        Dim repName As String = "crSporZalMatLot"
        Dim repNaslov As String = "SPOREDBA NA MATERIJALNA I ZALIHA PO LOTOVI"
        Dim repPodNaslovPol As String = ""
        Dim repPodNaslovRed As String = ""
        ' SoRazlika is "N" by default and "R" when only differences are requested; it reaches the
        ' viewer through Prikazi.
        Dim SoRazlika As String = "N"
        If SamoRazl = DaNe.Da Then SoRazlika = "R"
        If OrgEd <> "" Then
            Dim mBaza As New BazaOrgEd
            If mBaza.Podigni(OrgEd, PodigniOpcii.Postoecki, lGreska) Then repPodNaslovPol = OrgEd & " " & mBaza.ImeOE
        End If

        ' When DatDo is set, the subtitle begins with " do "; the Trim at 236 removes the leading space.
        If DatDo <> "" Then repPodNaslovRed = " do " & Convert.ToString(Format(Convert.ToDateTime(DatDo), "dd/MM/yyyy"))

        ' Article bounds are added on new lines after the date, the same way as in PromNabC.
        If ArtOd <> "" Then
            Dim mBaza As New BazaArtikl
            If mBaza.Podigni(ArtOd, PodigniOpcii.Postoecki, lGreska) Then
                repPodNaslovRed = repPodNaslovRed & vbCrLf & "od " & ArtOd & " " & mBaza.ImeArt
            End If
        End If
        If ArtDo <> "" Then
            Dim mBaza As New BazaArtikl
            If mBaza.Podigni(ArtDo, PodigniOpcii.Postoecki, lGreska) Then repPodNaslovRed = repPodNaslovRed & vbCrLf & " do " & ArtDo & " " & mBaza.ImeArt
        End If

        With lSpCallD
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = spName

            If DatDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            End If
            If ArtOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", ArtOd))
            End If
            If ArtDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", ArtDo))
            End If
            If OrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", ObjVoInt(OrgEd)))
            End If

        End With

        ' Trimming removes the leading space of " do " and any leading line break left when DatDo
        ' is empty.
        Dim IzgledRep As New IzvPreglMater(repName, spName, repNaslov, repPodNaslovPol.Trim, repPodNaslovRed.Trim)
        IzgledRep.Text = repNaslov
        IzgledRep.OutPutNa = EkranPrinter
        IzgledRep.PostTekRep(lSpCallD)
        ' Prikazi is called after PostTekRep and before Startuvaj, so the display mode is set
        ' before the report runs.
        IzgledRep.Prikazi(SoRazlika)
        IzgledRep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then IzgledRep.Show()
    End Sub

    Public Shared Sub NesprovPromC(ByVal EkranPrinter As String, _
                               ByVal GOrgEd As String, _
                               ByVal DatumOd As String, _
                               ByVal DatumDo As String, _
                               ByVal ArtOd As String, _
                               ByVal ArtDo As String, _
                               ByVal Gr As String, _
                               ByVal Podg As String, _
                               ByVal Dob As String, _
                               ByVal SMarza As String)

        '*************************************************
        '********************** PARAMETRI ****************
        '*************************************************
        Dim lSpCallD As New SqlClient.SqlCommand
        Dim lGreska As Greski
        Dim spName As String = "sp_Pregl_RazlCeniProbl"
        Dim repName As String = "crNesprovPromC"
        Dim repNaslov As String = "NESPROVEDENI PROMENI NA CENI"
        Dim repPodNaslovPol As String = ""
        Dim repPodNaslovRed As String = ""

        ' Only DatumOd decides whether this line appears; both dates go through ObjVoDate and are
        ' joined as text.
        If DatumOd <> "" Then repPodNaslovPol = repPodNaslovPol & "Datum na promena: " & ObjVoDate(DatumOd) & " do " & ObjVoDate(DatumDo)

        If GOrgEd <> "" Then
            Dim mBaza As New BazaGrOrg
            If mBaza.Podigni(GOrgEd, PodigniOpcii.Postoecki, lGreska) Then repPodNaslovPol = repPodNaslovPol & vbCrLf & GOrgEd & " " & mBaza.ImeGrOrg
        End If

        If Dob <> "" Then
            Dim mBaza As New BazaKomint
            If mBaza.Podigni(Dob, PodigniOpcii.Postoecki, lGreska) Then repPodNaslovPol = repPodNaslovPol & vbCrLf & Dob & " " & mBaza.ImeKup
        End If

        ' The margin scheme is shown as typed, but it is sent to the procedure through ObjVoInt.
        If SMarza <> "" Then
            repPodNaslovPol = repPodNaslovPol & vbCrLf & "[ema na mar`a: " & SMarza
        End If

        ' The first article bound starts the right subtitle; if ArtOd is empty and ArtDo is set,
        ' the subtitle starts with " do ", which Trim later cuts to "do".
        If ArtOd <> "" Then
            Dim mBaza As New BazaArtikl
            If mBaza.Podigni(ArtOd, PodigniOpcii.Postoecki, lGreska) Then
                repPodNaslovRed = ArtOd & " " & mBaza.ImeArt
            End If
        End If
        If ArtDo <> "" Then
            Dim mBaza As New BazaArtikl
            If mBaza.Podigni(ArtDo, PodigniOpcii.Postoecki, lGreska) Then repPodNaslovRed = repPodNaslovRed & " do " & ArtDo & " " & mBaza.ImeArt
        End If
        If Gr <> "" Then
            Dim mBaza As New BazaGrupi
            ' Group and subgroup each go on their own line; the subgroup line ends with vbCrLf,
            ' which the final Trim removes.
            If mBaza.Podigni(Gr, PodigniOpcii.Postoecki, lGreska) Then repPodNaslovRed = repPodNaslovRed & vbCrLf & Gr & " " & mBaza.ImeGrupa
        End If

        If Podg <> "" Then
            Dim mBaza As New BazaPodgrupi
            If mBaza.Podigni(Podg, PodigniOpcii.Postoecki, lGreska) Then repPodNaslovRed = repPodNaslovRed & vbCrLf & Podg & " " & mBaza.ImePodGr & vbCrLf
        End If

        With lSpCallD
            .Connection = cn
            ' This report uses TekOpc.TimeOutGolem instead of the TimeOutStd used by the other
            ' reports here.
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()

            .CommandText = spName
            ' IIf is an ordinary function, so both branches are evaluated before one is chosen;
            ' ObjVoDate and ObjVoInt therefore also run on empty strings, and only the selected
            ' value is sent.
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", IIf(GOrgEd = "", DBNull.Value, GOrgEd)))
            ' @Datum_Od has no DBNull mapping; it always gets whatever ObjVoDate returns.
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", ObjVoDate(DatumOd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", IIf(DatumDo = "", DBNull.Value, ObjVoDate(DatumDo))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", IIf(Gr = "", DBNull.Value, Gr)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", IIf(Podg = "", DBNull.Value, Podg)))
            ' The supplier code is sent as @Kto.
            .Parameters.Add(New SqlClient.SqlParameter("@Kto", IIf(Dob = "", DBNull.Value, Dob)))
            .Parameters.Add(New SqlClient.SqlParameter("@Grupa_Marza", IIf(SMarza = "", DBNull.Value, ObjVoInt(SMarza))))
        End With

        Dim IzgledRep As New IzvPreglMater(repName, spName, repNaslov, repPodNaslovPol.Trim, repPodNaslovRed.Trim)
        IzgledRep.Text = repNaslov
        IzgledRep.OutPutNa = EkranPrinter
        IzgledRep.PostTekRep(lSpCallD)
        IzgledRep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then IzgledRep.Show()
    End Sub


    Public Shared Sub PecCenDog(ByVal EkranPrinter As String, ByVal Kom As String, ByVal TipKup As String, ByVal DogBr As String, ByVal BrojNaKopii As Integer)

        '*************************************************
        '********************** PARAMETRI ****************
        '*************************************************
        If BrojNaKopii < 1 Then Exit Sub
        ' A contract number is required; without it the user sees the "VnBrDog" message and
        ' nothing runs, while a copy count below 1 has already returned without any message.
        If DogBr = "" Then
            Msg.Por("VnBrDog")
            Exit Sub
        End If

        Dim lSpCallD As New SqlClient.SqlCommand
        Dim lSpCallF As New SqlClient.SqlCommand

        Dim repName As String = "crCenDog"
        Dim spName As String = "sp_PecSpecCenDog"
        Dim repNaslov As String = ""
        Dim repPodNaslovPol As String = ""
        Dim repPodNaslovRed As String = ""

        ' These variables are passed to NajdiPodZaDok and then forwarded to Fakt and
        ' FormatFaktLogo, carrying layout, font and coordinate settings for the printed form.
        Dim FBOrg, FBOE, FBX, FBGrCena, FBRokP, FBMestoP, FBNacPlat, FBBrZab, FBNacPak, FBNacIsp As String
        Dim FBBroiLinii, FBPlusDanoci, FBMinusDanoci, FBPlusRab, FBReserved, Opis, TipPresm, FBTDFormat, FBOETO, FBOENON As String
        Dim FBTarifa, FBVremeOtpr, FBTezina, BarkodTxt As String
        Dim FBFont1, FBFont2, FBFont3, FBFont4, FBFont5, FBFont6, FBFont7, FBFont8 As Font
        Dim FBNazNPol, FBRamka, FBOrgRab, FBGrupRab, FBKomint, FBKoord1, FBKoord2, FBBarkod As Koordinati
        Dim LogID, Int1, Int2, Int3, IntBaza As Integer
        Dim ObvrskiSoAnalitikaStavki As String
        Dim TipObr As TipObrazec

        spName = "sp_PecSpecCenDog"
        repName = "crCenDog"
        repNaslov = ""
        repPodNaslovPol = ""
        repPodNaslovRed = ""

        With lSpCallD
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = spName
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", IIf(Kom = "", DBNull.Value, Kom)))
            .Parameters.Add(New SqlClient.SqlParameter("@TipKup", IIf(TipKup = "", DBNull.Value, TipKup)))
            ' DogBr was already checked as non-empty, so this IIf always picks DogBr.
            .Parameters.Add(New SqlClient.SqlParameter("@DogBr", IIf(DogBr = "", DBNull.Value, DogBr)))
        End With

        ' "CD" is the document code that NajdiPodZaDok uses to find the layout for this printout,
        ' and the form type is fixed to ConfirmStatement.
        ObvrskiSoAnalitikaStavki = "CD"

        TipObr = TipObrazec.ConfirmStatement

        ' Besides the layout fields, this call supplies LogID, which picks the Logo row read
        ' below.
        NajdiPodZaDok(ObvrskiSoAnalitikaStavki, 0, 0, FBOrg, FBOE, FBX, FBGrCena, FBRokP, FBMestoP, FBNacPlat, FBBrZab, FBNacPak, FBNacIsp, FBBroiLinii, FBPlusDanoci, FBMinusDanoci, FBPlusRab, FBFont1, FBFont2, FBFont3, FBFont4, FBFont5, FBFont6, FBFont7, FBFont8, FBNazNPol, FBRamka, FBOrgRab, LogID, Opis, TipPresm, FBTDFormat, FBOETO, FBOENON, FBTarifa, Int1, Int2, FBReserved, FBGrupRab, FBKomint, FBKoord1, FBKoord2, FBVremeOtpr, FBTezina, Int3, IntBaza, BarkodTxt, FBBarkod, "", "", "", "", "", "")

        Dim PecSpecCenDog As New IzvPreglMater(repName, spName, repNaslov, repPodNaslovPol, repPodNaslovRed)
        ' KolkuKopii is at least 1 here because of the guard at the start of the method.
        PecSpecCenDog.KolkuKopii = BrojNaKopii
        PecSpecCenDog.Text = repNaslov
        PecSpecCenDog.OutPutNa = EkranPrinter
        PecSpecCenDog.PostTekRep(lSpCallD)

        ' This command uses a fixed 50-second timeout and the default text command type; its SQL
        ' is built by appending the integer LogID to the query.
        With lSpCallF
            .Connection = cn
            .CommandTimeout = 50
            .CommandText = "Select Picture, PrikPakuv, PrikKomint, AltSifArt, AltImeArt, DecKolic, DecCena, Kasa, IznSoBukvi, PrikSubPoTarifi, MemoGore, MemoDolu, PresmPak, PrikNeispArt, PrikKontrBr, PrikVremePec, PrikTezina from Logo where LogoID=" & LogID
        End With
        ' The Logo query is attached as a subreport after the main command, so both data sources
        ' are in place before formatting and start.
        PecSpecCenDog.PostSubReport(lSpCallF, "Logo")
        ' The contract printout reuses the invoice layout setup, passing empty strings and zeros
        ' for the invoice-specific arguments and the layout values from NajdiPodZaDok for the
        ' rest.
        PecSpecCenDog.Fakt("", "", 0, "", "", 0, "", TipObr, FBOrg, FBOE, FBX, FBGrCena, FBRokP, FBMestoP, FBNacPlat, FBBrZab, "", FBNacIsp, FBBroiLinii, FBPlusDanoci, FBMinusDanoci, FBPlusRab, 0, "", "", FBReserved, "", "", "", "", "", "", "")
        ' Fonts, frames and coordinates from the layout settings are applied to the form, together
        ' with the barcode position.
        PecSpecCenDog.FormatFaktLogo(FBFont1, FBFont2, FBFont3, FBFont4, FBFont5, FBFont6, FBFont7, FBFont8, FBNazNPol, FBRamka, FBOrgRab, Opis, FBGrupRab, FBKomint, FBKoord1, FBKoord2, "N", Int3, IntBaza, FBBarkod)

        ' Startuvaj runs only after the main command, subreport, Fakt and FormatFaktLogo setup are
        ' all done.
        PecSpecCenDog.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then PecSpecCenDog.Show()

    End Sub

End Class
