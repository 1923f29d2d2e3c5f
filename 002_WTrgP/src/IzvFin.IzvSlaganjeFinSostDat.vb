' Builds and launches financial reports, each one backed by a stored procedure. Every public
' method follows the same steps. It looks up records with Podigni to build header text, then fills
' a new SqlCommand on cn and maps each empty string argument to DBNull. It then constructs an
' IzvPreglFin and sets Text and OutPutNa. It calls PostTekRep with the command, then Startuvaj,
' and calls Show only for "E" or "G". SpecAnFin and FinSostDat also run their command with
' ExecuteNonQuery before the report receives it.
Option Strict Off
Option Explicit On
Imports System.Data
Imports System.Data.SqlClient

Partial Public Class IzvFin

    ''' <summary>
    ''' A non-empty SifOrgEd is required: when it is empty, Msg.Por is called with "VnOrgEd" and the
    ''' method exits before any command or report is created.
    ''' </summary>
    Public Shared Sub PregPocNabC(ByVal EkranPrinter As String, ByVal SifOrgEd As String)
        '-------------------------------------------------------
        ' Povik na izvestaj za pocetna nabavna cena
        '-------------------------------------------------------
        'Promenlivi potrebni za finalniot del 
        Dim InstSQLCmd As New SqlCommand
        Dim izvestaj As IzvPreglFin
        Dim ime_rep As String = "crPregPocNabC"
        Dim imeSP As String = "sp_PreglPocNabCeni"
        Dim StrNas As String = "PREGLED NA PO^ETNI NABAVNI CENI"
        Dim StrBaza As String
        Dim GrFilter As String
        Dim GreskaZapis As Greski


        If SifOrgEd <> "" Then
            Dim PomOe As New BazaOrgEd
            ' If Podigni returns False, StrBaza stays Nothing and GrFilter is never assigned, so
            ' the report gets both as Nothing while the command is still built and run.
            If PomOe.Podigni(SifOrgEd, PodigniOpcii.Postoecki, GreskaZapis) Then
                StrBaza = "Org.ed.: " & SifOrgEd & " " & PomOe.ImeOE
            End If
        Else
            Msg.Por("VnOrgEd")
            Exit Sub
        End If

        'pocetok za podgotvuvawe na parametrite za SP
        With InstSQLCmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = imeSP
            ' SifOrgEd is known to be non-empty here, so it is always converted with Konv.ObjVoInt
            ' and never sent as DBNull.
            .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(SifOrgEd)))
        End With

        ' The calls that follow keep a fixed order: Text and OutPutNa are set first, then
        ' PostTekRep hands over the command, and only then Startuvaj runs.
        izvestaj = New IzvPreglFin(ime_rep, imeSP, StrNas, StrBaza, GrFilter)
        izvestaj.Text = StrNas 'naslovot i metkata vo Taskbar 
        izvestaj.OutPutNa = EkranPrinter
        izvestaj.PostTekRep(InstSQLCmd)
        izvestaj.Startuvaj()
        ' For any other EkranPrinter value Startuvaj has already run, but the form is not shown.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then izvestaj.Show()

        Exit Sub
    End Sub

    ''' <summary>
    ''' Each filter argument becomes a procedure parameter, and an empty string becomes DBNull.
    ''' Entry and due dates also build GrFilter, and the Nal code builds StrBaza.
    ''' </summary>
    Public Shared Sub Analitika1450(ByVal EkranPrinter As String, ByVal DatOd As String, ByVal DatDo As String, ByVal DatValOd As String, ByVal DatValDo As String, ByVal Nal As String, ByVal Banka As String, ByVal BrOd As String, ByVal BrDo As String)
        '-------------------------------------------------------
        ' Povik na izvestaj za Analitikata za vneseni i nepokrieni doznaki
        '-------------------------------------------------------
        'Promenlivi potrebni za finalniot del 
        Dim InstSQLCmd As New SqlCommand
        Dim izvestaj As IzvPreglFin
        Dim ime_rep As String = "crAnal1450"
        Dim imeSP As String = "sp_Anal_1450_1451"
        Dim StrNas As String = "ANALITIKA NA DOZNAKI"
        Dim StrBaza As String = ""
        Dim GrFilter As String = ""
        Dim GreskaZapis As Greski


        ' Only DatOd is tested, so when DatOd is given and DatDo is empty, DatDo is still passed
        ' to Konv.DateTimeVoDat as it stands.
        If DatOd <> "" Then
            GrFilter = "vneseni od " & Konv.DateTimeVoDat(DatOd) & " do " & Konv.DateTimeVoDat(DatDo)
        End If
        If Nal <> "" Then
            Dim PomKm As New BazaKomint
            If PomKm.Podigni(Nal, PodigniOpcii.Postoecki, GreskaZapis) Then
                ' StrBaza starts as "", so the result always opens with a line break, e.g. Nal
                ' "123" gives vbCrLf & "123 " & ImeKup.
                StrBaza = StrBaza & vbCrLf & Nal & " " & PomKm.ImeKup
            End If
        End If
        ' When a due-date range is given, it is added on a new line after the entry-date text.
        ' The bank line below is appended after it.
        If DatValOd <> "" Then
            ' The IIf keeps a leading line break out when no entry date was given: then GrFilter
            ' becomes just "dospevaat od ... do ...".
            GrFilter = GrFilter & IIf(GrFilter = "", "", vbCrLf) & "dospevaat od " & Konv.DateTimeVoDat(DatValOd) & " do " & Konv.DateTimeVoDat(DatValDo)
        End If
        If Banka <> "" Then
            Dim PomKm As New BazaKomint
            If PomKm.Podigni(Banka, PodigniOpcii.Postoecki, GreskaZapis) Then
                ' The bank line is prefixed with vbCrLf unconditionally, so with no date filters
                ' GrFilter begins with a line break.
                GrFilter = GrFilter & vbCrLf & Banka & " " & PomKm.ImeKup
            End If
        End If

        'pocetok za podgotvuvawe na parametrite za SP
        With InstSQLCmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = imeSP
            ' IIf is an ordinary function, so both branches are evaluated: Konv.ObjVoDate runs
            ' even when the string is empty, and its result is then discarded in favour of DBNull.
            .Parameters.Add(New SqlParameter("@Datum_Od", IIf(DatOd = "", DBNull.Value, Konv.ObjVoDate(DatOd))))
            .Parameters.Add(New SqlParameter("@Datum_Do", IIf(DatDo = "", DBNull.Value, Konv.ObjVoDate(DatDo))))
            .Parameters.Add(New SqlParameter("@DatVal_Od", IIf(DatValOd = "", DBNull.Value, Konv.ObjVoDate(DatValOd))))
            .Parameters.Add(New SqlParameter("@DatVal_Do", IIf(DatValDo = "", DBNull.Value, Konv.ObjVoDate(DatValDo))))
            ' Nal and Banka are passed as raw strings, whereas BrOd and BrDo are converted to
            ' integers with Konv.ObjVoInt.
            .Parameters.Add(New SqlParameter("@Nalogodavac", IIf(Nal = "", DBNull.Value, Nal)))
            .Parameters.Add(New SqlParameter("@Banka", IIf(Banka = "", DBNull.Value, Banka)))
            .Parameters.Add(New SqlParameter("@BrOd", IIf(BrOd = "", DBNull.Value, Konv.ObjVoInt(BrOd))))
            .Parameters.Add(New SqlParameter("@BrDo", IIf(BrDo = "", DBNull.Value, Konv.ObjVoInt(BrDo))))

        End With

        izvestaj = New IzvPreglFin(ime_rep, imeSP, StrNas, StrBaza, GrFilter)
        izvestaj.Text = StrNas 'naslovot i metkata vo Taskbar 
        izvestaj.OutPutNa = EkranPrinter
        izvestaj.PostTekRep(InstSQLCmd)
        izvestaj.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then izvestaj.Show()

        Exit Sub
    End Sub

    ''' <summary>
    ''' The two DaNe flags are turned into "D"/"N" strings for the procedure. GrFilter carries the
    ''' configuration name and date range, and StrBaza carries the org-unit or group line plus the
    ''' difference threshold.
    ''' </summary>
    Public Shared Sub IzvSlaganje(ByVal EkranPrinter As String, ByVal SifSlag As String, ByVal OrgEd As String, ByVal KoiOe As String, ByVal DatOd As String, ByVal DatDo As String, ByVal ZbPoOrgEd As DaNe, ByVal PoNal As DaNe, ByVal RazlPog As String)
        '-------------------------------------------------------
        ' Povik na izvestaj za slaganje
        '-------------------------------------------------------
        Dim InstSQLCmd As New SqlCommand
        Dim InstSQLCmdA As New SqlCommand
        Dim izvestaj As IzvPreglFin
        Dim ime_rep As String = "crSlaganje"
        Dim imeSP As String = "sp_Slaganje"
        Dim StrNas As String = "IZVE[TAJ ZA SLO@UVAWE"
        Dim StrBaza As String = ""
        Dim GrFilter As String = ""
        Dim GreskaZapis As Greski
        Dim KS As BazaKonfSlaganje

        ' Both flags default to "D"; only DaNe.Ne switches a flag to "N", so any other DaNe value
        ' is sent as "D".
        Dim PoNed As String = "D"
        Dim PoNalozi As String = "D"
        If ZbPoOrgEd = DaNe.Ne Then
            PoNed = "N"
        End If
        If PoNal = DaNe.Ne Then
            PoNalozi = "N"
        End If


        KS = New BazaKonfSlaganje
        If KS.Podigni(SifSlag, PodigniOpcii.Postoecki, GreskaZapis) Then
            ' When the KS lookup fails, GrFilter starts directly with the date range line.
            GrFilter = SifSlag & " " & KS.ImeSlag & vbCrLf
        End If
        ' The date line is appended even when DatOd or DatDo is empty, and each value goes through
        ' Konv.DateTimeVoDat unchecked.
        GrFilter = GrFilter & "od " & Konv.DateTimeVoDat(DatOd) & " do " & Konv.DateTimeVoDat(DatDo) & vbCrLf

        ' For the header, OrgEd takes precedence over KoiOe, but both values are still sent to the
        ' procedure as separate parameters.
        If OrgEd <> "" Then
            Dim PomOe As New BazaOrgEd
            If PomOe.Podigni(OrgEd, PodigniOpcii.Postoecki, GreskaZapis) Then
                StrBaza = "Org.ed.: " & OrgEd & " " & PomOe.ImeOE & vbCrLf
            End If
        ElseIf KoiOe <> "" Then
            Dim GOE As New BazaGrOrg
            If GOE.Podigni(KoiOe, PodigniOpcii.Postoecki, GreskaZapis) Then
                StrBaza = "Org.ed.: " & KoiOe & " " & GOE.ImeGrOrg & vbCrLf
            End If
        End If
        ' The threshold line is always appended, e.g. OrgEd "5" found and RazlPog "100" give
        ' "Org.ed.: 5 " & ImeOE & vbCrLf & "Samo so razliki pogolemi od 100".
        StrBaza = StrBaza & "Samo so razliki pogolemi od " & RazlPog

        'pocetok za podgotvuvawe na parametrite za SP
        With InstSQLCmd
            .Connection = cn
            ' This procedure is given TekOpc.TimeOutOgromen rather than the TimeOutGolem used by
            ' PregPocNabC and Analitika1450.
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = imeSP
            ' Parametri=====================================================
            '   @Sifra_Slag, @Sifra_OE, @KoiOE, 
            '   @Datum_Od , @Datum_Do, 
            '   @ZbirnoPoOE ='D'; @PoNalozi='D';@SamoSoRazlikiNad=0
            .Parameters.Add(New SqlParameter("@Sifra_Slag", SifSlag))
            ' OrgEd is converted to an integer, while KoiOe is passed as a string; each becomes
            ' DBNull when empty.
            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            End If
            If KoiOe = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", KoiOe))
            End If
            If DatOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", Konv.ObjVoDate(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", Konv.ObjVoDate(DatDo)))
            End If
            .Parameters.Add(New SqlParameter("@ZbirnoPoOe", PoNed))
            .Parameters.Add(New SqlParameter("@PoNalozi", PoNalozi))
            ' RazlPog has no empty check here and is always converted with Konv.ObjVoDec.
            .Parameters.Add(New SqlParameter("@SamoSoRazlikiNad", Konv.ObjVoDec(RazlPog)))
        End With

        ' The configuration and date text (GrFilter) goes in the fourth constructor argument, and
        ' the org-unit and threshold text (StrBaza) goes in the fifth.
        izvestaj = New IzvPreglFin(ime_rep, imeSP, StrNas, GrFilter, StrBaza)
        izvestaj.Text = StrNas 'naslovot i metkata vo Taskbar 
        izvestaj.OutPutNa = EkranPrinter
        izvestaj.PostTekRep(InstSQLCmd)
        izvestaj.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then izvestaj.Show()

        Exit Sub
    End Sub
    ''' <summary>
    ''' Any double quote inside wStr is replaced by a space, and the result is wrapped in double
    ''' quotes, e.g. ab"c becomes "ab c" with quotes at both ends.
    ''' </summary>
    Private Shared Function SoNav(ByVal wStr As String) As String
        '----------------------------------------------------------------------
        Dim Nav As String = Chr(34)
        Dim PomTS As String = wStr.Replace(Nav, " ")
        Return Nav & PomTS & Nav
    End Function

    ''' <summary>
    ''' Collection report filtered by a payment date range and an optional TipNal code. TipNal is
    ''' looked up for StrBaza and sent as an integer.
    ''' </summary>
    Public Shared Sub NaplataPoDiv(ByVal EkranPrinter As String, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal TipNal As String)
        '-------------------------------------------------------
        ' Povik na izvestaj za naplata po divizii
        '-------------------------------------------------------
        'Promenlivi potrebni za finalniot del 
        Dim InstSQLCmd As New SqlCommand
        Dim izvestaj As IzvPreglFin
        Dim ime_rep As String = "crNaplPoDiv"
        Dim imeSP As String = "sp_Naplata_Po_Divizii"
        Dim StrNas As String = "PREGLED NA NAPLATA PO DIVIZII"
        Dim StrBaza As String
        Dim GrFilter As String
        Dim GreskaZapis As Greski

        If TipNal <> "" Then
            Dim PomTN As New BazaTipNal
            If PomTN.Podigni(TipNal, PodigniOpcii.Postoecki, GreskaZapis) Then
                StrBaza = TipNal & " " & PomTN.ImeNal
            End If
        End If
        ' The range text is built when either date is present; the empty side is still formatted
        ' by Konv.DateTimeVoDat.
        If DatDokOd <> "" OrElse DatDokDo <> "" Then
            GrFilter = "od " & Konv.DateTimeVoDat(DatDokOd) & " do " & Konv.DateTimeVoDat(DatDokDo)
        End If

        'pocetok za podgotvuvawe na parametrite za SP
        With InstSQLCmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = imeSP
            'Parametri @DatumUplOd,@DatumUplDo, @Sifra_Nal
            If DatDokOd = "" Then
                .Parameters.Add(New SqlParameter("@DatumUplOd", DBNull.Value))
            Else
                ' Unlike the Konv.ObjVoDate calls elsewhere, Convert.ToDateTime parses with the
                ' current culture and throws FormatException on text it cannot parse.
                .Parameters.Add(New SqlParameter("@DatumUplOd", Convert.ToDateTime(DatDokOd)))
            End If
            If DatDokDo = "" Then
                .Parameters.Add(New SqlParameter("@DatumUplDo", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@DatumUplDo", Convert.ToDateTime(DatDokDo)))
            End If
            If TipNal <> "" Then
                ' TipNal is sent as an integer via Konv.ObjVoInt, matching the numeric code the
                ' lookup above was given as a string.
                .Parameters.Add(New SqlParameter("@Sifra_Nal", Konv.ObjVoInt(TipNal)))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Nal", DBNull.Value))
            End If

        End With

        izvestaj = New IzvPreglFin(ime_rep, imeSP, StrNas, StrBaza, GrFilter)
        izvestaj.Text = StrNas 'naslovot i metkata vo Taskbar 
        izvestaj.OutPutNa = EkranPrinter
        izvestaj.PostTekRep(InstSQLCmd)
        izvestaj.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then izvestaj.Show()

        Exit Sub
    End Sub

    Public Shared Sub PreglKomintKor(ByVal EkranPrinter As String, ByVal Kom As String, ByVal Aktiven As String)
        '-------------------------------------------------------
        ' Povik na izvestaj za pregled na kartoni na KOMINTITI
        '-------------------------------------------------------
        'Promenlivi potrebni za finalniot del 
        Dim InstSQLCmd As New SqlCommand
        Dim izvestaj As IzvPreglFin
        Dim ime_rep As String = "crKorPreglKomint"
        Dim imeSP As String = "sp_Pregl_KartKor_Komint"
        Dim StrNas As String = "PREGLED NA KOMINTENTI"
        Dim StrBaza As String = ""
        Dim GrFilter As String = ""
        Dim GreskaZapis As Greski

        If Kom <> "" Then
            Dim PomKo As New BazaKomint
            If PomKo.Podigni(Kom, PodigniOpcii.Postoecki, GreskaZapis) Then
                StrBaza = "Kominent: " & Kom & " " & PomKo.ImeKup
            End If
        End If
        ' Only "D" and "N" produce a label; any other Aktiven value leaves GrFilter as "", yet is
        ' still sent unchanged as @KoiKart.
        If Aktiven = "D" Then
            GrFilter = "AKTIVNI"
        ElseIf Aktiven = "N" Then
            GrFilter = "NEAKTIVNI"
        End If

        'pocetok za podgotvuvawe na parametrite za SP
        With InstSQLCmd
            .Connection = cn
            ' No Parameters.Clear call is needed because InstSQLCmd is created fresh in this
            ' method.
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = imeSP
            If Kom = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Kom))
            End If

            .Parameters.Add(New SqlParameter("@KoiKart", Aktiven))

        End With

        ' Both strings start as "", so Trim is always called on a non-Nothing value.
        izvestaj = New IzvPreglFin(ime_rep, imeSP, StrNas, StrBaza.Trim, GrFilter.Trim)
        izvestaj.Text = StrNas 'naslovot i metkata vo Taskbar 
        izvestaj.OutPutNa = EkranPrinter
        izvestaj.PostTekRep(InstSQLCmd)
        izvestaj.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then izvestaj.Show()

        Exit Sub
    End Sub


    Public Shared Sub SpecAnFin(ByVal EkranPrinter As String, ByVal BrojSpecif As Integer, ByVal Kopii As Integer)
        '-------------------------------------------------------
        ' Povik na izvestaj za specifikacija na analitika
        '-------------------------------------------------------
        'Promenlivi potrebni za finalniot del 
        Dim InstSQLCmd As New SqlCommand
        Dim ime_rep As String = "crSpecAnFin"
        Dim imeSP As String = "sp_PredloziSpecAnFinDok"
        Dim StrNas As String = "SPECIFIKACIJA ZA FAKTURA "
        Dim StrBaza As String
        Dim GrFilter As String
        Dim Izvestaj As IzvPreglFin
        Dim Kursec As Decimal

        Try

            With InstSQLCmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = imeSP
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Dok", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Broj_SpecFin", BrojSpecif))
                ' The output parameter is typed Decimal with Scale 6, so the returned rate keeps
                ' six decimal places.
                .Parameters.Add(New SqlParameter("@Kurs", SqlDbType.Decimal))
                .Parameters("@Kurs").Direction = ParameterDirection.Output
                .Parameters("@Kurs").Scale = 6
                .ExecuteNonQuery()
                ' If the procedure leaves @Kurs as DBNull, Convert.ToDecimal throws
                ' InvalidCastException, which the Catch below turns into a message box.
                Kursec = Convert.ToDecimal(.Parameters("@Kurs").Value)
            End With

            Izvestaj = New IzvPreglFin(ime_rep, imeSP, StrNas, StrBaza, GrFilter)
            Izvestaj.Text = StrNas 'naslovot i metkata vo Taskbar 
            Izvestaj.OutPutNa = EkranPrinter
            ' Only this method sets landscape orientation and a copy count; Kopii is handed to
            ' KolkuKopii unchanged.
            Izvestaj.Orientacija = "L"
            Izvestaj.PostTekRep(InstSQLCmd)
            Izvestaj.Kurs(Kursec)
            Izvestaj.KolkuKopii = Kopii
            Izvestaj.Startuvaj()
            If EkranPrinter = "E" Or EkranPrinter = "G" Then Izvestaj.Show()


        Catch ex As Exception
            MsgBox("IzvFin.Spec Message: " & ex.Message)
        End Try

        Exit Sub
    End Sub


    ''' <summary>
    ''' The date range goes into the title, the OrgEd or Koi_OE text goes into StrBaza, and the
    ''' Sifra_Kup_Od/Do range goes into GrFilter. The procedure is executed once with
    ''' ExecuteNonQuery before the same command is handed to the report.
    ''' </summary>
    Public Shared Sub FinSostDat(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal Koi_OE As String, ByVal Datum_Od As DateTime, ByVal Datum_Do As DateTime, ByVal Sifra_Kup_Od As String, ByVal Sifra_Kup_Do As String, ByVal kto As String)
        '---------------------------------------------------------------------
        'Promenlivi potrebni za finalniot del 
        Dim SQLSelect As New SqlCommand
        Dim ime_rep As String = "crFinSostDat"
        Dim imeSP As String = "sp_FinSost_Po_Podelba6"
        Dim StrNas As String = "FINANSISKA SOSTOJBA"
        Dim GrFilter As String = ""
        Dim StrBaza As String = ""
        Dim Selekcija As String = ""
        Dim Izvestaj As IzvPreglFin
        Dim GreskaZapis As Greski
        Dim PomOE As BazaOrgEd
        Dim PomKOE As BazaGrOrg
        Dim Prebaraj As BazaKomint

        ' The title gets a second line with both dates in dd.MM.yyyy form, which is why StrNas is
        ' changed before Text is set from it.
        StrNas = StrNas & vbCrLf & "od " & Format(Datum_Od, "dd.MM.yyyy") & " do " & Format(Datum_Do, "dd.MM.yyyy")

        If OrgEd <> "" Then
            PomOE = New BazaOrgEd
            If PomOE.Podigni(OrgEd, PodigniOpcii.Postoecki, GreskaZapis) Then
                StrBaza = OrgEd & " " & PomOE.ImeOE & vbCrLf
            End If
        End If

        ' StrBaza is assigned here, not appended, so when both lookups succeed the group line
        ' replaces the org-unit line.
        If Koi_OE <> "" Then
            PomKOE = New BazaGrOrg
            If PomKOE.Podigni(Koi_OE, PodigniOpcii.Postoecki, GreskaZapis) Then
                StrBaza = Koi_OE & " " & PomKOE.ImeGrOrg & vbCrLf
            End If
        End If

        If Sifra_Kup_Od <> "" Then
            Prebaraj = New BazaKomint
            If Prebaraj.Podigni(Sifra_Kup_Od, PodigniOpcii.Postoecki, GreskaZapis) Then
                ' The Od name opens GrFilter, e.g. "100 " & ImeKup. The Do part below adds " do"
                ' with no space before its code, giving "100 Name1 do200 Name2".
                GrFilter = GrFilter & Sifra_Kup_Od & " " & Prebaraj.ImeKup
            End If
        End If

        If Sifra_Kup_Do <> "" Then
            Prebaraj = New BazaKomint
            If Prebaraj.Podigni(Sifra_Kup_Do, PodigniOpcii.Postoecki, GreskaZapis) Then
                ' When only Sifra_Kup_Do is found, GrFilter begins with " do", and the leading
                ' space is removed by Trim when the report is built.
                GrFilter = GrFilter & " do" & Sifra_Kup_Do & " " & Prebaraj.ImeKup
            End If
        End If


        'pocetok za podgotvuvawe na parametrite za SP
        With SQLSelect
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = imeSP
            ' Here the org-unit and the customer codes are sent as strings, without integer
            ' conversion.
            .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(OrgEd = "", DBNull.Value, OrgEd)))
            .Parameters.Add(New SqlParameter("@Koi_oe", IIf(Koi_OE = "", DBNull.Value, Koi_OE)))
            .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(Datum_Od)))
            .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(Datum_Do)))
            .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", IIf(Sifra_Kup_Od = "", DBNull.Value, Sifra_Kup_Od)))
            .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", IIf(Sifra_Kup_Do = "", DBNull.Value, Sifra_Kup_Do)))
            .Parameters.Add(New SqlParameter("@Kto_Anal", IIf(kto = "", DBNull.Value, kto)))
            ' The command runs here once, and then runs again wherever the report uses the command
            ' it receives.
            .ExecuteNonQuery()
        End With
        ' Selekcija is never changed from "", so ime_rep stays "crFinSostDat".
        ime_rep = ime_rep & Selekcija

        ' Trim removes the trailing vbCrLf added to StrBaza and any leading space in GrFilter,
        ' since String.Trim strips line breaks as well as spaces.
        Izvestaj = New IzvPreglFin(ime_rep, imeSP, StrNas, StrBaza.Trim, GrFilter.Trim)
        Izvestaj.Text = StrNas 'naslovot i metkata vo Taskbar 
        Izvestaj.OutPutNa = EkranPrinter
        Izvestaj.PostTekRep(SQLSelect)
        Izvestaj.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then Izvestaj.Show()

        Exit Sub
    End Sub

    Public Shared Sub OtvStaKupZaDob(ByVal EkranPrinter As String, ByVal Dob As String, ByVal DatDospOd As String, ByVal DatDospDo As String, ByVal DatIOS As String)
        '----------------------------------------------------------------------

        Dim GrFilter As String

        'Promenlivi potrebni za finalniot del 
        Dim InstSQLCmd As New SqlCommand
        Dim izvestaj As IzvPreglFin
        Dim ime_rep As String = "crOtvStaKupZaDob"
        Dim imeSP As String = "sp_SpecIOSKup_ArtOdDob"
        Dim StrNas As String = "SPECIFIKACIJA NA OTVORENI STAVKI - KUPUVA^I"
        Dim GreskaZapis As Greski

        Dim PomDob As New BazaKomint
        Dim StrBaza As String
        ' A failed lookup leaves StrBaza Nothing; the IOS line below then starts with a line
        ' break, because Nothing concatenates as an empty string.
        If PomDob.Podigni(Dob, PodigniOpcii.Postoecki, GreskaZapis) Then
            StrBaza = Dob & " " & PomDob.ImeKup
        End If
        ' Only DatDospOd is tested, so DatDospDo is formatted as given, even when empty.
        If DatDospOd <> "" Then
            GrFilter = "dospeva od " & Konv.DateTimeVoDat(DatDospOd) & " do " & Konv.DateTimeVoDat(DatDospDo)
        End If
        If DatIOS <> "" Then
            StrBaza = StrBaza + vbCrLf & "datum na IOS " & Konv.DateTimeVoDat(DatIOS)
        End If

        'pocetok za podgotvuvawe na parametrite za SP
        With InstSQLCmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = imeSP
            ' Dob is passed as it stands; unlike the date arguments, an empty Dob is not mapped to
            ' DBNull.
            .Parameters.Add(New SqlParameter("@Kto", Dob))
            If DatIOS = "" Then
                .Parameters.Add(New SqlParameter("@Datum_IOS", DBNull.Value))
            Else
                ' Each non-empty date is converted with Convert.ToDateTime, which throws
                ' FormatException on text it cannot parse before the report is created.
                .Parameters.Add(New SqlParameter("@Datum_IOS", Convert.ToDateTime(DatIOS)))
            End If

            If DatDospOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dosp_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dosp_Od", Convert.ToDateTime(DatDospOd)))
            End If

            If DatDospDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dosp_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dosp_Do", Convert.ToDateTime(DatDospDo)))
            End If
        End With

        izvestaj = New IzvPreglFin(ime_rep, imeSP, StrNas, StrBaza, GrFilter)
        izvestaj.Text = StrNas 'naslovot i metkata vo Taskbar 
        izvestaj.OutPutNa = EkranPrinter
        izvestaj.PostTekRep(InstSQLCmd)
        izvestaj.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then izvestaj.Show()

        Exit Sub
    End Sub


End Class
