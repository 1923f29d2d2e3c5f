' Prepares and launches the daily tracking report in the shared IzvKomerc class. DailyTracking
' first gathers header texts: it calls DajKoment and PolniKoment, copies ten entries of sInfo into
' local strings, and appends to Opis13 a line for each extra filter, using a looked-up name where
' one is found. It then fills a stored-procedure command for sp_Prod_BrojNoviKomint, sending each
' empty filter as a database NULL and converting numeric codes and dates. Finally it passes the
' command and header texts to an IzvPreglKomerc form, starts it, and shows the form only for the
' "E" and "G" output choices.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class IzvKomerc
    'POCETOK NA KOD DailyTracking

    Public Shared Sub DailyTracking(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal KoiOrgEd As String, ByVal DatOd As String, ByVal DatDo As String, ByVal ArtOd As String, ByVal ArtDo As String, ByVal KupOd As String, ByVal KupDo As String, ByVal Konto As String, ByVal Grupa As String, ByVal Podgr As String, ByVal Lokac As String, ByVal TipKup As String, ByVal Brand As String, ByVal Pod1 As String, ByVal Pod2 As String, ByVal TipDokProd As String, ByVal KoiPat As String, ByVal KoiGradovi As String, ByVal Pod3 As String, ByVal Pod4 As String, ByVal Pod5 As String, ByVal SifTip As String, ByVal Regioni As String, ByVal KomercKako As String, ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, ByVal Drugo4 As String, ByVal Drugo5 As String, ByVal Pod6 As String, ByVal Pod7 As String, ByVal Drugo6 As String, ByVal Drugo7 As String, ByVal GrKup As String, ByVal GrArt As String, ByVal GrPat As String, ByVal PrikPo As String)
        ' The command is filled in the With block below and handed to the report form through
        ' PostTekRep rather than executed in this method.
        Dim cmd As New SqlClient.SqlCommand
        Dim ImeRepVoKomerc As IzvPreglKomerc
        Dim Naslov As String = "DAILY TRACKING"
        ' The procedure name is used twice, as the command text and as a constructor argument of
        ' the report form, so one variable keeps both in step.
        Dim BrVoSqlNaziv As String = "sp_Prod_BrojNoviKomint"
        ' The report name is given as the first argument of the IzvPreglKomerc constructor.
        Dim BrVoRptNaziv As String = "crNemaTakov"
        ' Passed to the form's Orientacija; "L" is the only value this method ever sets.
        Dim Orient As String = "L"
        Dim Kome As String = ""
        Dim KoOE As String = ""
        Dim Opis5 As String = ""
        Dim Opis6 As String = ""
        Dim Opis8 As String = ""
        Dim Opis9 As String = ""
        Dim Opis10 As String = ""
        Dim Opis11 As String = ""
        Dim Opis12 As String = ""
        Dim Opis13 As String = ""
        ' The same err is passed to every Podigni call; its contents are never checked here, and
        ' only each call's Boolean result decides whether a header line is added.
        Dim err As Greski
        Dim MasterImeDrugo6 As BazaKDrugo6
        Dim MasterImeDrugo7 As BazaKDrugo7
        Dim ImeDrugoX As BazaDrugoX
        Dim MasterImeGrPat As BazaGrPat

        ' Empty strings fill the positions this report has no value for; Lokac, SifTip, KoiPat,
        ' PrikPo and the filters from Pod6 onward are not passed here, and some of them are added
        ' to Opis13 by hand below.
        DajKoment(SifOrgEd, KoiOrgEd, "", DatOd, DatDo, ArtOd, ArtDo, KupOd, KupDo, Konto, Grupa, Podgr, TipKup, Brand, Pod1, Pod2, Pod3, Pod4, Pod5, "", "", "", "", "", KoiGradovi, Regioni, Drugo1, Drugo2, Drugo3, Drugo4, Drugo5, "", TipDokProd, "", "", "", KomercKako, "", "")
        ' sInfo is read only after PolniKoment has run, so these two calls must stay ahead of the
        ' copies; indexes 0 to 9 map in order to KoOE, Kome and the eight Opis fields.
        PolniKoment(Koment)
        KoOE = sInfo(0)
        Kome = sInfo(1)
        Opis5 = sInfo(2)
        Opis6 = sInfo(3)
        Opis8 = sInfo(4)
        Opis9 = sInfo(5)
        Opis10 = sInfo(6)
        Opis11 = sInfo(7)
        Opis12 = sInfo(8)
        Opis13 = sInfo(9)

        ' KoiPat is appended without a leading line break, so it continues whatever text sInfo(9)
        ' ended with; for example "X" plus KoiPat "1,2" gives "XPatnici: 1,2".
        If KoiPat <> "" Then
            Opis13 = Opis13 & "Patnici: " & KoiPat
        End If

        ' Each lookup below adds one line to Opis13 only when Podigni returns True; a failed
        ' lookup adds nothing, yet the code is still sent to the procedure later. Lines are added
        ' in the order Pod6, Pod7, Drugo6, Drugo7, GrKup, GrArt, GrPat.
        If Pod6 <> "" Then
            MasterImeDrugo6 = New BazaKDrugo6
            If MasterImeDrugo6.Podigni(Pod6, PodigniOpcii.Postoecki, err) = True Then
                Opis13 = Opis13 & vbNewLine & Pod6 & "  " & MasterImeDrugo6.Ime
            End If
        End If
        If Pod7 <> "" Then
            MasterImeDrugo7 = New BazaKDrugo7
            If MasterImeDrugo7.Podigni(Pod7, PodigniOpcii.Postoecki, err) = True Then
                Opis13 = Opis13 & vbNewLine & Pod7 & "  " & MasterImeDrugo7.Ime
            End If
        End If


        ' The same BazaDrugoX type serves both Drugo6 and Drugo7; KoeDrugo is set to "6" or "7"
        ' before Podigni, and a fresh instance is created for each code.
        If Drugo6 <> "" Then
            ImeDrugoX = New BazaDrugoX
            ImeDrugoX.KoeDrugo = "6"
            If ImeDrugoX.Podigni(Drugo6, PodigniOpcii.Postoecki, err) = True Then
                Opis13 = Opis13 & vbNewLine & Drugo6 & " " & ImeDrugoX.Ime
            End If
        End If
        If Drugo7 <> "" Then
            ImeDrugoX = New BazaDrugoX
            ImeDrugoX.KoeDrugo = "7"
            If ImeDrugoX.Podigni(Drugo7, PodigniOpcii.Postoecki, err) = True Then
                Opis13 = Opis13 & vbNewLine & Drugo7 & " " & ImeDrugoX.Ime
            End If
        End If


        ' Group filters are shown as the raw text passed in, with no lookup.
        If GrKup <> "" Then
            Opis13 = Opis13 & vbNewLine & "Grupi na Komintenti-Objekti: " & GrKup
        End If
        If GrArt <> "" Then
            Opis13 = Opis13 & vbNewLine & "Grupi na Artikli: " & GrArt
        End If

        ' Whitespace-only GrPat skips this lookup because of Trim, but the parameter check further
        ' down compares without Trim, so such a value is still sent as text rather than NULL.
        If GrPat.Trim <> "" Then
            MasterImeGrPat = New BazaGrPat
            If MasterImeGrPat.Podigni(GrPat, PodigniOpcii.Postoecki, err) = True Then
                Opis13 = Opis13 & vbNewLine & GrPat & " " & MasterImeGrPat.ImeGrPat
            End If
        End If

        ' cn is the shared connection; since the form only receives this command, connection,
        ' timeout and command type have to be set on it here.
        With cmd
            .Connection = cn
            .CommandTimeout = TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = BrVoSqlNaziv

            ' The unit code is tested through TxtVoInt rather than for an empty string, so any
            ' text that TxtVoInt turns into 0 is sent as NULL, not only an empty one.
            If TxtVoInt(SifOrgEd) = 0 Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", TxtVoInt16(SifOrgEd)))
            End If

            If KoiOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", KoiOrgEd))
            End If


            ' Empty filter text becomes DBNull.Value, which the procedure receives as NULL.
            ' SqlClient matches stored-procedure parameters by name, so the order of these Add
            ' calls does not matter, but each name must match the procedure's parameter exactly.
            If Pod1 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod1", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod1", TxtVoInt16(Pod1)))
            End If
            If Pod2 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod2", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod2", TxtVoInt16(Pod2)))
            End If
            If Pod3 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod3", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod3", TxtVoInt16(Pod3)))
            End If
            If Pod4 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod4", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod4", TxtVoInt16(Pod4)))
            End If
            If Pod5 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod5", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod5", TxtVoInt16(Pod5)))
            End If
            ' Drugo codes are converted with ObjVoInt, while Pod, type and brand codes go through
            ' TxtVoInt16.
            If Drugo1 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo1", ObjVoInt(Drugo1)))
            End If
            If Drugo2 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo2", ObjVoInt(Drugo2)))
            End If
            If Drugo3 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo3", ObjVoInt(Drugo3)))
            End If
            If Drugo4 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo4", ObjVoInt(Drugo4)))
            End If
            If Drugo5 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo5", ObjVoInt(Drugo5)))
            End If
            If SifTip = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", TxtVoInt16(SifTip)))
            End If
            ' Convert.ToDateTime parses with the current culture and throws FormatException for
            ' text it cannot read, which ends the method before the form is created.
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
            ' Article, customer, account, group and location codes are passed as text,
            ' unconverted.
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
            If KupOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Od", KupOd))
            End If
            If KupDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup_Do", KupDo))
            End If
            If Konto = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Kto", Konto))
            End If
            If Grupa = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Grupa))
            End If
            If Podgr = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podgr))
            End If
            If Lokac = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Lokacija", Lokac))
            End If
            If TipKup = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Tipkup", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Tipkup", TipKup))
            End If
            If Brand = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", TxtVoInt16(Brand)))
            End If
            If TipDokProd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@TipDokProd", TipDokProd))
            End If
            If KoiPat = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiPat", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiPat", KoiPat))
            End If
            ' KomercKako is the only parameter added without an empty check, so an empty value
            ' reaches the procedure as an empty string, not NULL.
            .Parameters.Add(New SqlClient.SqlParameter("@KomercKako", KomercKako))

            If GrPat = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@GrPat", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@GrPat", GrPat))
            End If

            If KoiGradovi = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Gradovi", KoiGradovi))
            End If

            If Regioni = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Regioni", Regioni))
            End If

            If Pod6 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod6", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod6", TxtVoInt16(Pod6)))
            End If
            If Pod7 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Pod7", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Pod7", TxtVoInt16(Pod7)))
            End If

            If Drugo6 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo6", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo6", ObjVoInt(Drugo6)))
            End If
            If Drugo7 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo7", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Drugo7", ObjVoInt(Drugo7)))
            End If

            If GrKup = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@GrKup", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@GrKup", GrKup))
            End If
            If GrArt = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@GrArt", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@GrArt", GrArt))
            End If

            ' PrikPo appears in no header text; only the procedure receives it.
            If PrikPo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@PrikaziPo", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@PrikaziPo", PrikPo))
            End If
        End With
        ' The constructor receives the report and procedure names plus the header texts KoOE and
        ' Kome; Naslov is passed both here and as the window Text.
        ImeRepVoKomerc = New IzvPreglKomerc(BrVoRptNaziv, BrVoSqlNaziv, Naslov, KoOE, Kome)
        ImeRepVoKomerc.Text = Naslov
        ImeRepVoKomerc.Orientacija = Orient
        ImeRepVoKomerc.OutPutNa = EkranPrinter
        ' The command and all header texts are handed over before Startuvaj runs; Opis3456 gets
        ' Opis5, 6, 8 and 9, and Opis78910 gets Opis10 to 13, including the lines built above.
        ImeRepVoKomerc.PostTekRep(cmd)
        ImeRepVoKomerc.Opis3456(Opis5, Opis6, Opis8, Opis9)
        ImeRepVoKomerc.Opis78910(Opis10, Opis11, Opis12, Opis13)
        ImeRepVoKomerc.Startuvaj()
        ' For "E" or "G" the form is shown; for any other EkranPrinter value Show is not called
        ' here, and OutPutNa has already been given that same value.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            ImeRepVoKomerc.Show()
        End If
    End Sub
    'KRAJ NA KOD DailyTracking



End Class
