' Two shared routines that prepare report windows. Each checks its inputs, looks up names for the
' chosen codes to build readable filter descriptions, and fills stored-procedure parameters that
' mirror those filters, sending empty strings as NULL. SledBankGar runs its procedure once to read
' opening totals and a name from output parameters. It then hands the same command and those
' values to an IzvPreglMater window. IzvDistr picks a per-unit or a periodic variant and may
' attach a second procedure as a sub-report. In both, the window is configured, data is posted,
' Startuvaj runs last, and Show follows only for output "E" or "G".
Imports System.Data
Imports System.Data.SqlClient
Partial Public Class IzvMater

    Public Shared Sub SledBankGar(ByVal EkranPrinter As String, ByVal DatOd As String, ByVal DatDo As String, ByVal ArtOd As String, ByVal ArtDo As String, _
ByVal TipDok As String, ByVal KupOd As String, ByVal KupDo As String, ByVal Kto As String, _
ByVal Brand As String, ByVal Grupa As String, ByVal Podg As String, ByVal Lok As String, ByVal CarBr As String, ByVal OrgEd As String, ByVal BrKonsOd As String, ByVal BrKonsDo As String, ByVal VoDenari As DaNe, ByVal Kurs As Decimal)
        Dim MagacinerPom As String
        Dim SqlKom As New SqlCommand
        Dim CarDanok As String
        Dim Nacin As String
        Dim PocSost, PocVlez, PocIzlez As Decimal
        Dim ReportNaziv, ReportImeDS, Naslov As String
        Dim OpisGrupi, OpisArtikli, OpisKupuvaci, OpisBrKons, BrKonsStr As String
        Dim ProcKD As Integer
        Dim Garancija As Decimal
        Dim Greska As Greski
        ReportNaziv = "sp_PrometKons_Sledenje"
        Naslov = "SLEDEWE NA BANKARSKA GARANCIJA"
        ReportImeDS = "crKonsSledGar"
        OpisGrupi = ""
        OpisArtikli = ""
        OpisKupuvaci = ""
        OpisBrKons = ""
        BrKonsStr = ""
        ' A ProcKD of 0 switches @CarDanProc to "D" further down. The same integer is also passed
        ' unchanged to SledKons.
        ProcKD = TekParam.ZemiInt("ProcKD_R")
        Nacin = "N"
        CarDanok = "N"
        If OrgEd = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If
        ' Only these two literals are ever sent as @CarDanProc: "N" by default and "D" when ProcKD
        ' is 0.
        If ProcKD = 0 Then
            CarDanok = "D"
        End If
        ' With DaNe.Da, @VoDenari becomes "D". OpisKupuvaci then starts with a fixed line, so
        ' later additions to it are appended after that text.
        If VoDenari = DaNe.Da Then
            Nacin = "D"
            OpisKupuvaci = "Vrednostite se izrazeni do denari"
        End If
        ' If the unit lookup fails, the title keeps its base text and BrKonsStr stays empty. The
        ' report still runs.
        Dim tOrgEd As New BazaOrgEd
        If tOrgEd.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) Then
            BrKonsStr = " BROJ " & tOrgEd.OrgEdKons
            Naslov = Naslov & " ZA CARINSKI SKLAD TIP-S " & BrKonsStr
        End If
        OpisGrupi = "Org.ed.: " & OrgEd & vbCrLf
        ' Only DatOd decides whether the date line is printed. When DatOd is set and DatDo is
        ' empty, the line still shows "do" followed by the conversion of an empty DatDo.
        If DatOd <> "" Then
            OpisGrupi = OpisGrupi & "od " & Konv.ObjVoDate(DatOd) & " do " & Konv.ObjVoDate(DatDo) & vbCrLf
        End If
        If KupOd <> "" Then
            OpisGrupi = OpisGrupi & "od " & KupOd
        End If
        If KupDo <> "" Then
            OpisGrupi = OpisGrupi & " do " & KupDo
        End If
        If CarBr.Trim <> "" Then
            OpisGrupi = OpisGrupi & vbCrLf & "Tarifen broj: " & CarBr
        End If
        ' Each lookup below adds a line only when the code is found. An unknown Brand, Grupa or
        ' Podg is still sent as a filter but is left out of the description.
        If Brand <> "" Then
            Dim tBra As New BazaBrand
            If tBra.Podigni(Brand, PodigniOpcii.Postoecki, Greska) Then
                OpisArtikli = "Brand: " & Brand & " " & tBra.ImeBrend & vbCrLf
            End If
        End If
        If ArtOd <> "" Or ArtDo <> "" Then
            OpisArtikli = OpisArtikli & "Artikli od " & ArtOd & " do " & ArtDo & vbCrLf
        End If
        If Grupa <> "" Then
            Dim tGru As New BazaGrupi
            If tGru.Podigni(Grupa, PodigniOpcii.Postoecki, Greska) Then
                OpisArtikli = OpisArtikli & "Grupa: " & Grupa & " " & tGru.ImeGrupa & vbCrLf
            End If
        End If
        If Podg <> "" Then
            Dim tPod As New BazaPodgrupi
            If tPod.Podigni(Podg, PodigniOpcii.Postoecki, Greska) Then
                OpisArtikli = OpisArtikli & "Podgrupa: " & Podg & " " & tPod.ImePodGr & vbCrLf
            End If
        End If
        ' These segments begin with vbCrLf. The .Trim applied when the text is passed to the
        ' window removes the leading break when no earlier text exists. For example, TipDok "10"
        ' alone becomes just "Tipovi na dok.: 10".
        If TipDok <> "" Then
            OpisKupuvaci = OpisKupuvaci & vbCrLf & "Tipovi na dok.: " & TipDok
        End If
        If Lok <> "" Then
            OpisKupuvaci = OpisKupuvaci & vbCrLf & "Lokacija: " & Lok
        End If
        If BrKonsOd <> "" Then
            OpisBrKons = "Broj na dok. od: " & BrKonsOd
        End If
        If BrKonsDo <> "" Then
            OpisBrKons = OpisBrKons & " do " & BrKonsDo
        End If
        If Kto <> "" Then
            Dim tKup As New BazaKomint
            If tKup.Podigni(Kto, PodigniOpcii.Postoecki, Greska) Then
                OpisBrKons = OpisBrKons & vbCrLf & "Dobavuva~: " & Kto & " " & tKup.ImeKup
            End If
        End If
        ' The rate is printed only above 1. A Kurs of 1 leaves the guarantee value unchanged and
        ' adds no line to the description.
        If Kurs > 1D Then
            OpisBrKons = OpisBrKons & vbCrLf & "Kurs za garancijata: " & Kurs.ToString
        End If
        With SqlKom
            .Connection = cn
            ' The long timeout applies to the ExecuteNonQuery below and to the same command after
            ' it is handed to the report.
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = ReportNaziv
            ' From here on, each optional filter is sent either as its value or as DBNull.Value.
            ' The procedure therefore receives NULL, not an empty string, for any filter left
            ' blank.
            If BrKonsOd = "" Then
                .Parameters.Add(New SqlParameter("@Broj_KonsOd", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Broj_KonsOd", Konv.ObjVoInt(BrKonsOd)))
            End If
            If BrKonsDo = "" Then
                .Parameters.Add(New SqlParameter("@Broj_KonsDo", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Broj_KonsDo", Konv.ObjVoInt(BrKonsDo)))
            End If
            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            End If
            If DatOd <> "" Then
                ' Convert.ToDateTime throws FormatException on text it cannot parse, so the dates
                ' must already be valid when this sub is called.
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", System.DBNull.Value))
            End If
            If DatDo <> "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", System.DBNull.Value))
            End If
            If TipDok <> "" Then
                .Parameters.Add(New SqlParameter("@Koi_TipDok", TipDok))
            Else
                .Parameters.Add(New SqlParameter("@Koi_TipDok", System.DBNull.Value))
            End If
            If ArtOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtOd))
            End If
            If ArtDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtDo))
            End If
            If KupOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Od", KupOd))
            End If
            If KupDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup_Do", KupDo))
            End If
            If Kto = "" Then
                .Parameters.Add(New SqlParameter("@Kto", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto", Kto))
            End If

            If Grupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Gr", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            End If
            If Podg = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Podg", Podg))
            End If

            If Lok = "" Then
                .Parameters.Add(New SqlParameter("@Lokacija", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Lokacija", Lok))
            End If

            If Brand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Brand", System.DBNull.Value))
            Else
                ' Brand and the three integer fields pass through Konv.ObjVoInt. Article,
                ' customer, group and location codes are sent as strings.
                .Parameters.Add(New SqlParameter("@Sifra_Brand", Konv.ObjVoInt(Brand)))
            End If
            If CarBr = "" Then
                .Parameters.Add(New SqlParameter("@CarBroj", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@CarBroj", CarBr))
            End If

            .Parameters.Add(New SqlParameter("@VoDenari", Nacin))
            .Parameters.Add(New SqlParameter("@CarDanProc", CarDanok))

            ' The four decimal outputs use scale 4. They start as DBNull.Value and are filled by
            ' the procedure during ExecuteNonQuery.
            .Parameters.Add(New SqlParameter("@PocSost", SqlDbType.Decimal))
            .Parameters("@PocSost").Value = System.DBNull.Value
            .Parameters("@PocSost").Scale = 4
            .Parameters("@PocSost").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@PocVlez", SqlDbType.Decimal))
            .Parameters("@PocVlez").Value = System.DBNull.Value
            .Parameters("@PocVlez").Scale = 4
            .Parameters("@PocVlez").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@PocIzlez", SqlDbType.Decimal))
            .Parameters("@PocIzlez").Value = System.DBNull.Value
            .Parameters("@PocIzlez").Scale = 4
            .Parameters("@PocIzlez").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@Garancija", SqlDbType.Decimal))
            .Parameters("@Garancija").Value = System.DBNull.Value
            .Parameters("@Garancija").Scale = 4
            .Parameters("@Garancija").Direction = ParameterDirection.Output

            ' Size 40 is required for an NVarChar output parameter. Without it, the returned text
            ' would have no room.
            .Parameters.Add(New SqlParameter("@Magacioner", SqlDbType.NVarChar))
            .Parameters("@Magacioner").Value = ""
            .Parameters("@Magacioner").Size = 40
            .Parameters("@Magacioner").Direction = ParameterDirection.Output
            ' This extra execution exists only to read the output parameters. Their values feed
            ' SledKons, not the row data.
            .ExecuteNonQuery()
            PocSost = Konv.ObjVoDec(.Parameters("@PocSost").Value)
            PocVlez = Konv.ObjVoDec(.Parameters("@PocVlez").Value)
            PocIzlez = Konv.ObjVoDec(.Parameters("@PocIzlez").Value)
            MagacinerPom = Konv.ObjVoStr(.Parameters("@Magacioner").Value)

            ' The @Garancija output is converted into the Kurs unit here. For example, 123000 with
            ' a Kurs of 61.5 gives 2000. A Kurs of 0 makes this decimal division throw
            ' DivideByZeroException.
            Garancija = Konv.ObjVoDec(.Parameters("@Garancija").Value) / Kurs

        End With
        ' The constructor takes the first two description blocks. The other two are attached later
        ' through DodOpis, after SledKons has received the opening values.
        Dim Izv As New IzvPreglMater(ReportImeDS, ReportNaziv, Naslov, OpisGrupi.Trim, OpisArtikli.Trim)
        Izv.Text = Naslov
        Izv.OutPutNa = EkranPrinter
        ' The command that was already executed is posted as-is, with all its parameters,
        ' including the output ones that now hold values.
        Izv.PostTekRep(SqlKom)

        Izv.SledKons(PocSost, Garancija, ProcKD, PocVlez, PocIzlez, MagacinerPom)
        Izv.DodOpis(OpisKupuvaci.Trim, OpisBrKons.Trim)
        Izv.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Izv.Show()
        End If
    End Sub
    Public Shared Sub IzvDistr(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal Zbirno As DaNe, ByVal GOrgEd As String, ByVal DaliUNI As String)
        Dim ReportImeDS, Naslov, UplOdBlag As String
        Dim OpisGrupi, OpisSort As String
        Dim Izv As IzvPreglMater
        Dim Daden_Promet As Decimal
        Dim StoredProcedure As String
        Dim SqlKom, SqlKomG As New SqlCommand
        Dim Greska As Greski
        ReportImeDS = "crIzvDistr"
        StoredProcedure = "sp_IzvZaDistr"
        Naslov = "IZVE[TAJ ZA DISTRIBUTER"
        OpisGrupi = ""
        OpisSort = ""
        Daden_Promet = 0
        UplOdBlag = TekParam.ZemiStr("Dist_UplVoKas")
        Dim PaperOrientacija As String = "P"

        ' This choice must come before the Zbirno check, because the periodic branch overwrites
        ' ReportImeDS. With Zbirno set, the UNI layout is never used.
        If DaliUNI = "D" Then
            ReportImeDS = "crIzvDistrUNI"
        End If

        ' An empty SifOrgEd is rejected only in the non-periodic mode. The periodic mode sends
        ' NULL for it instead.
        If Zbirno = DaNe.Ne Then
            If SifOrgEd = "" Then
                Msg.Por("VnDatOrgEd")
                Exit Sub
            End If
        Else
            ReportImeDS = "crIzvDistrZb"
            StoredProcedure = "sp_IzvZaDistPer"
            Naslov = "PERIODI^EN IZVE[TAJ ZA DISTRIBUTERI"
            PaperOrientacija = "L"
        End If
        ' A comma marks SifOrgEd as a group code, so the group table supplies the description
        ' name. Otherwise it is looked up as a single unit. Either way, a failed lookup leaves
        ' OpisGrupi empty.
        If InStr(SifOrgEd, ",") > 0 Then
            Dim tGrOrg As New BazaGrOrg
            If tGrOrg.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) Then
                OpisGrupi = SifOrgEd & " " & tGrOrg.ImeGrOrg & vbCrLf
            End If
        Else
            Dim tOrgEd As New BazaOrgEd
            If tOrgEd.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) Then
                OpisGrupi = SifOrgEd & " " & tOrgEd.ImeOE & vbCrLf
            End If
        End If
        If DatDokOd <> "" Or DatDokDo <> "" Then
            OpisSort = "dok. od " & Konv.DateTimeVoDat(DatDokOd)
            ' Equal dates print as one day, for example "dok. od" plus the single date with no
            ' "do" part. The line break is added only in the range case.
            If DatDokOd <> DatDokDo Then
                OpisSort = OpisSort & " do " & Konv.DateTimeVoDat(DatDokDo) & vbCrLf
            End If
        End If

        With SqlKom
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = StoredProcedure
            .Parameters.Clear()
            ' The two modes use different parameter names and types. @Koi_OE keeps SifOrgEd as
            ' text, while @Sifra_OE goes through Convert.ToInt32. That call throws FormatException
            ' on a comma-separated value, so periodic mode needs a single numeric code or an empty
            ' one.
            If Zbirno = DaNe.Ne Then
                If SifOrgEd <> "" Then
                    .Parameters.Add(New SqlParameter("@Koi_OE", SifOrgEd))
                Else
                    .Parameters.Add(New SqlParameter("@Koi_OE", DBNull.Value))
                End If
                .Parameters.Add(New SqlParameter("@Upl_od_Blag", UplOdBlag))
            Else
                If SifOrgEd <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(SifOrgEd)))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
                End If
                ' sGotPoPresm is sent only to the periodic procedure. It is still passed to
                ' Izv.IzvDistr in both modes.
                .Parameters.Add(New SqlParameter("@GotvPoPresm", sGotPoPresm))
            End If
            ' An empty date is sent as NULL, as the description and sub-report code accept empty
            ' dates.
            .Parameters.Add(New SqlParameter("@Datum_Od", If(DatDokOd <> "", CObj(Convert.ToDateTime(DatDokOd)), DBNull.Value)))
            .Parameters.Add(New SqlParameter("@Datum_Do", If(DatDokDo <> "", CObj(Convert.ToDateTime(DatDokDo)), DBNull.Value)))
            ' Only the non-periodic procedure is executed up front. Its single output total is
            ' read, with NULL treated as 0. In periodic mode Daden_Promet stays 0.
            If Zbirno = DaNe.Ne Then
                .Parameters.Add(New SqlParameter("@Daden_Promet", SqlDbType.Decimal))
                .Parameters("@Daden_Promet").Value = System.DBNull.Value
                .Parameters("@Daden_Promet").Scale = 4
                .Parameters("@Daden_Promet").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                If .Parameters("@Daden_Promet").Value Is DBNull.Value Then
                    Daden_Promet = 0
                Else
                    Daden_Promet = Convert.ToDecimal(.Parameters("@Daden_Promet").Value)
                End If
            End If
        End With

        Izv = New IzvPreglMater(ReportImeDS, StoredProcedure, Naslov, OpisGrupi, OpisSort)
        ' The setting "draft_izvdist" = "D" turns on draft printing. The routine attached,
        ' DraftIzvDistr or DraftIzvDistrZb, matches the same mode as the layout and procedure.
        If Zbirno = DaNe.Ne Then
            If TekParam.ZemiStr("draft_izvdist") = "D" Then
                Izv.DraftDali = True
                Izv.RutinaPecatiDraft = AddressOf DraftIzvDistr
            End If
        Else
            If TekParam.ZemiStr("draft_izvdist") = "D" Then
                Izv.DraftDali = True
                Izv.RutinaPecatiDraft = AddressOf DraftIzvDistrZb
            End If
        End If
        Izv.Text = Naslov
        Izv.OutPutNa = EkranPrinter
        ' "P" is the default orientation. Only the periodic branch sets it to "L".
        Izv.Orientacija = PaperOrientacija
        Izv.PostTekRep(SqlKom)
        Izv.IzvDistr(Daden_Promet, sGotPoPresm)

        ' The packaging sub-report is skipped only for the UNI layout in non-periodic mode. In
        ' periodic mode it is always attached, because Zbirno overrides the UNI choice.
        If DaliUNI <> "D" OrElse Zbirno = DaNe.Da Then
            With SqlKomG
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutGolem
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_Ambalaza_PoOrged"
                .Parameters.Clear()
                ' For a single unit, its code goes to @Sifra_Oe. For a comma list, @Sifra_Oe is
                ' NULL and GOrgEd goes to @KoiOE instead. Exactly one of the two is set.
                If InStr(SifOrgEd, ",") = 0 Then
                    .Parameters.Add(New SqlParameter("@Sifra_Oe", Konv.ObjVoInt(SifOrgEd)))
                    .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Oe", DBNull.Value))
                    .Parameters.Add(New SqlParameter("@KoiOE", GOrgEd))
                End If
                ' Article, customer and object filters are always NULL here, so the sub-report
                ' covers all of them within the unit and date range.
                .Parameters.Add(New SqlParameter("@Sifra_Art", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Sifra_Obj", DBNull.Value))
                If DatDokOd = "" Then
                    .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDokOd)))
                End If
                If DatDokDo = "" Then
                    .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDo)))
                End If
                ' The command is posted without being executed, so the timeout set above applies
                ' to whatever runs it later. It is attached before Startuvaj, which must come
                ' after all main and sub-report data are posted.
                Izv.PostSubReport(SqlKomG, "sp_Ambalaza_PoOrged")
            End With
        End If
        Izv.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Izv.Show()
        End If
    End Sub
End Class
