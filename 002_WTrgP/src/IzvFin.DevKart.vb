' Builds a report for the entity whose code is SifKomint, run through an IzvPreglFin form and fed
' by several stored-procedure commands. DevKart first normalises the date filters and checks that
' SifKomint is given and loads through BazaKomint. It then picks procedure and report names from
' the IOS, KakoZtv and PoDivizii flags and builds the criteria and heading texts. The main command
' goes to PostTekRep, followed by two or three sub-report commands and f.DevKart. Startuvaj comes
' last, and the form is shown only for screen-type output. All commands share the connection cn
' and the timeout TekOpc.TimeOutGolem.
Imports System.Data.SqlClient
Partial Public Class IzvFin

    Public Shared Sub DevKart(ByVal EkranPrinter As String,
                         ByVal SifKomint As String,
                       ByVal SifOrgEd As String,
                       ByVal Konto As String, _
                    ByVal KupDob As KupuvacDobavuvac,
                      ByVal DatDokOd As String,
                      ByVal DatDokDo As String,
                       ByVal DatNalOd As String,
                       ByVal DatNalDo As String,
                       ByVal IOS As DaNe, _
                       ByVal KakoZtv As DaNe,
                       ByVal PoKonta As DaNe, _
                      ByVal KojaVal As String, _
                      ByVal DatDospOd As String, _
                      ByVal DatDospDo As String, _
                       ByVal Prored As DaNe, _
                         ByVal Stavki As DaNe, _
                          ByVal Divizija As String, _
                          ByVal PoDivizii As DaNe, _
                          ByVal IOSNaDatum As String, _
                          ByVal BrNal As String)

        ' Every date filter passes through Konv.ObjVoStr before any test, because all later code
        ' treats an empty string as an open bound and sends DBNull instead of a date.
        DatDokOd = Konv.ObjVoStr(DatDokOd)
        DatDokDo = Konv.ObjVoStr(DatDokDo)
        DatNalOd = Konv.ObjVoStr(DatNalOd)
        DatNalDo = Konv.ObjVoStr(DatNalDo)
        DatDospOd = Konv.ObjVoStr(DatDospOd)
        DatDospDo = Konv.ObjVoStr(DatDospDo)

        Dim cmd As New SqlCommand
        Dim cmdSub As SqlCommand
        Dim cmdSubM As SqlCommand
        Dim cmdOtvStav As SqlCommand
        Dim SqlKomint As String
        Dim TxtKrit As String = ""
        Dim TxtKrit2 As String = ""
        Dim KoiFri As String = "S"
        Dim f As IzvPreglFin
        Dim SqlOrgEd As String
        Dim SqlAnal As String
        Dim bzKomint As BazaKomint
        Dim TxtFriIli As String
        Dim DoKrai As String = "D"
        Dim Orientacija As String = "L"
        Dim PoStavki As String = "N"
        Dim ProredStr As String = "N"
        Dim KomintVr As String = ""
        Dim OtvStav As String = "D"
        Dim naslov As String
        Dim GreskaPriPodiganje As Greski

        ' These defaults hold only when IOS, PoDivizii and KakoZtv are all Ne. SqlOrgEd becomes
        ' the first IzvPreglFin constructor argument, and SqlKomint becomes the main command's
        ' CommandText.
        SqlOrgEd = "crDevKartKupDob"
        SqlKomint = "sp_KartIOS_Komint_Dev"
        SqlAnal = "sp_KartIOS_Komint_Dev"

        TxtKrit = ""
        TxtKrit2 = ""
        KoiFri = "S"

        bzKomint = New BazaKomint
        DoKrai = "D"
        Orientacija = "L"
        PoStavki = "N"

        naslov = ""

        ' An empty SifKomint stops the report before any lookup or database call.
        If SifKomint = "" Then
            Msg.Por("VnKomint")
            Exit Sub
        End If

        ' PoStavki, ProredStr and OtvStav are "D"/"N" strings handed to the form: PoStavki and
        ' OtvStav go to f.DevKart, and ProredStr goes to f.Prored.
        If PoKonta = DaNe.Da Then PoStavki = "D"
        If Prored = DaNe.Da Then ProredStr = "D"

        If Stavki = DaNe.Ne Then
            OtvStav = "N"
        End If
        ' IOS takes precedence over PoDivizii for the main procedure, so PoDivizii only switches
        ' SqlKomint when IOS is Ne. The sub-report procedures below still switch on PoDivizii
        ' alone.
        If IOS = DaNe.Da Then
            KoiFri = "N"
            SqlOrgEd = "crDevIOSKupDob"
        ElseIf PoDivizii = DaNe.Da Then
            SqlKomint = "sp_KartIOS_Komint_Dev_Divizii"
        End If
        ' KakoZtv is checked last and replaces all three names and the orientation. With IOS and
        ' KakoZtv both Da, the report becomes crDevKartKomZatv, but KoiFri stays "N" from the IOS
        ' branch.
        If KakoZtv = DaNe.Da Then
            SqlKomint = "sp_KartZatv_Komint"
            SqlAnal = "sp_KartZatv_Komint"
            SqlOrgEd = "crDevKartKomZatv"
            Orientacija = "P"
        End If

        ' The lookup uses the trimmed code, but every command below sends SifKomint untrimmed as
        ' @Sifra_Kup. A failed lookup shows a message and ends the method.
        If Not bzKomint.Podigni(SifKomint.Trim, PodigniOpcii.Postoecki, GreskaPriPodiganje) Then
            Msg.Por("NepozKomint")
            Exit Sub
        End If

        ' A one-sided range still prints both labels with the missing date left blank. For
        ' example, only DatDokDo gives the "p-dok_od" label, then the "p-do" label, then the end
        ' date. This line ends in CR LF, but the posting-date line does not, so any org-unit text
        ' follows directly on the same line.
        If (DatDokOd <> "" Or DatDokDo <> "") Then
            If DatDokOd <> "" And DatDokDo <> "" Then
                TxtKrit += modPrv.resOpisi.GetStrRob("p-dok_od") + Konv.DateTimeVoDat(DatDokOd) + modPrv.resOpisi.GetStrRob("p-do") + Konv.DateTimeVoDat(DatDokDo) + ChrW(13) + ChrW(10)
            ElseIf DatDokOd <> "" Then
                TxtKrit += modPrv.resOpisi.GetStrRob("p-dok_od") + Konv.DateTimeVoDat(DatDokOd) + modPrv.resOpisi.GetStrRob("p-do") + ChrW(13) + ChrW(10)
            ElseIf DatDokDo <> "" Then
                TxtKrit += modPrv.resOpisi.GetStrRob("p-dok_od") + modPrv.resOpisi.GetStrRob("p-do") + Konv.DateTimeVoDat(DatDokDo) + ChrW(13) + ChrW(10)
            End If
        End If
        If (DatNalOd <> "" Or DatNalDo <> "") Then
            If DatNalOd <> "" And DatNalDo <> "" Then
                TxtKrit += modPrv.resOpisi.GetStrRob("p-nal_od") + Konv.DateTimeVoDat(DatNalOd) + modPrv.resOpisi.GetStrRob("p-do") + Konv.DateTimeVoDat(DatNalDo)
            ElseIf DatNalOd <> "" Then
                TxtKrit += modPrv.resOpisi.GetStrRob("p-nal_od") + Konv.DateTimeVoDat(DatNalOd) + modPrv.resOpisi.GetStrRob("p-do")
            ElseIf DatNalDo <> "" Then
                TxtKrit += modPrv.resOpisi.GetStrRob("p-nal_od") + modPrv.resOpisi.GetStrRob("p-do") + Konv.DateTimeVoDat(DatNalDo)
            End If
        End If
        
        ' The org-unit name is added only if the lookup succeeds. Even if it fails, SifOrgEd is
        ' still sent to every command, and the main and by-account commands need it to be numeric
        ' for Convert.ToInt32.
        If SifOrgEd <> "" Then
            Dim bzOrgEd As New BazaOrgEd
            If bzOrgEd.Podigni(SifOrgEd, PodigniOpcii.Postoecki, GreskaPriPodiganje) Then
                TxtKrit += "Org.ed.: " + SifOrgEd + " " + bzOrgEd.ImeOE
            End If
        End If
        ' Assignment rather than append: TxtKrit2 starts from the Konto text only when the account
        ' loads.
        If Konto <> "" Then
            Dim bzAnal As New BazaAnal
            If bzAnal.Podigni(Konto, PodigniOpcii.Postoecki, GreskaPriPodiganje) Then
                TxtKrit2 = "Konto: " + Konto + "  " + bzAnal.ImeAnal
            End If
        End If

        ' The division text is preceded by CR LF even when TxtKrit2 is still empty, so a division
        ' without an account leaves a blank first line.
        If Divizija <> "" Then
            Dim bzDiv As New BazaDivizii
            If bzDiv.Podigni(Divizija, PodigniOpcii.Postoecki, GreskaPriPodiganje) Then
                TxtKrit2 += ChrW(13) & ChrW(10) + Divizija + " " + bzDiv.Ime
            End If
        End If

        ' KomintVr is built as an expression string rather than plain text: each piece is wrapped
        ' in single quotes and joined with +Chr(13)+. Apostrophes are stripped from each piece
        ' because one would close the quoted literal early. For example, a name AB'C becomes
        ' 'ABC'.
        TxtFriIli = Trim(bzKomint.Sifra_Kup + " " + bzKomint.ImeKup)
        KomintVr = "'" + Replace(TxtFriIli, "'", "") + "'" + "+Chr(13)+"
        TxtFriIli = Trim(bzKomint.Adresa.Trim + " " + bzKomint.Posta.Trim + "  " + bzKomint.SMesto.Trim)
        KomintVr += "'" + Replace(TxtFriIli, "'", "") + "'" + "+Chr(13)+"

        TxtFriIli = "Tel.: " + bzKomint.Telefon.Trim + " Faks: " + bzKomint.Fax.Trim
        KomintVr += "'" + Replace(TxtFriIli, "'", "") + "'" + "+Chr(13)+"

        ' The first entry of KBankiSite is used when that array exists and has at least one
        ' element, since UBound of an empty array is -1. Otherwise the Ziro and Banka fields are
        ' used.
        If Not bzKomint.KBankiSite Is Nothing AndAlso UBound(bzKomint.KBankiSite) >= 0 Then
            TxtFriIli = "S-ka: " + Replace(bzKomint.KBankiSite(0).Smetka.Trim, "'", "") + "  " + Replace(bzKomint.KBankiSite(0).ImeBanka.Trim, "'", "")
        Else
            TxtFriIli = "S-ka: " + Replace(bzKomint.Ziro.Trim, "'", "") + "  " + Replace(bzKomint.Banka.Trim, "'", "")

        End If
        KomintVr += "'" + TxtFriIli + "'" + "+Chr(13)+"

        ' The last piece has no trailing +Chr(13)+, so the expression ends in a quoted literal and
        ' not in a dangling operator.
        TxtFriIli = Replace("EDB: " + bzKomint.Danocen.Trim, "'", "")
        KomintVr += "'" + TxtFriIli + "'"
        Dim soTipZa As String
        ' soTipZa is "1" for Kupuvac and "2" for any other KupDob value, and it is sent as
        ' @Sifra_Za to every command. The title depends on KupDob and IOS only, so KakoZtv reports
        ' reuse the card or IOS titles.
        If KupDob = KupuvacDobavuvac.Kupuvac Then
            soTipZa = "1"
            If IOS = DaNe.Ne Then
                naslov = "DEVIZNA KARTICA NA KUPUVA^"
            Else
                naslov = "DEVIZEN IOS NA KUPUVA^"
            End If
        Else
            soTipZa = "2"
            If IOS = DaNe.Ne Then
                naslov = "DEVIZNA KARTICA NA DOBAVUVA^"
            Else
                naslov = "DEVIZEN IOS NA DOBAVUVA^"
            End If
        End If

        ' DoKrai becomes "N" whenever no starting document date is given, regardless of the other
        ' filters.
        If DatDokOd = "" Then DoKrai = "N"

        ' The main command uses the procedure chosen above. Filled date strings go through
        ' Convert.ToDateTime under the current culture, so they must parse in that format.
        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SqlKomint

            .Parameters.Add(New SqlParameter("@Sifra_Za", soTipZa))
            .Parameters.Add(New SqlParameter("@Sifra_Kup", SifKomint))
            .Parameters.Add(New SqlParameter("@KoiFri", KoiFri))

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

            If DatNalOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Nal_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatNalOd)))
            End If

            If DatNalDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Nal_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))
            End If

            ' KakoZtv and the division filter exclude each other here: the KakoZtv procedure
            ' receives the due-date bounds and no @Sifra_Div. The other procedures receive
            ' @Sifra_Div, which is DBNull when Divizija is empty.
            If KakoZtv = DaNe.Da Then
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
            ElseIf Divizija <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Div", Konv.ObjVoInt(Divizija)))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Div", DBNull.Value))
            End If

            If SifOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(SifOrgEd)))
            End If

            If Konto = "" Then
                .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto", Konto))
            End If

            If KojaVal = "" Then
                .Parameters.Add(New SqlParameter("@KojaVal", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KojaVal", KojaVal))
            End If
            ' These three parameters are omitted entirely, not sent as DBNull, unless their
            ' condition holds.
            If KakoZtv = DaNe.Da Then
                .Parameters.Add(New SqlParameter("@Dev", "D"))
            End If
            If IOSNaDatum = "D" Then
                .Parameters.Add(New SqlParameter("@RetroIos", "D"))
            End If
            If Not BrNal = "" Then
                .Parameters.Add(New SqlParameter("@Broj_nal", Konv.ObjVoInt(BrNal)))
            End If
        End With

        ' The form receives the report name, SqlAnal, the title and both criteria texts at
        ' construction. Output target, orientation and line spacing are set before any command is
        ' handed over.
        f = New IzvPreglFin(SqlOrgEd, SqlAnal, naslov, TxtKrit, TxtKrit2)

        f.Text = naslov

        f.OutPutNa = EkranPrinter
        f.Orientacija = Orientacija
        f.Prored = ProredStr

        ' The main data command is registered before any sub-report, and all commands are passed
        ' in before Startuvaj runs.
        f.PostTekRep(cmd)
        ' This sub-report covers activity before the requested period. Both lower bounds are
        ' always DBNull, and each upper bound is the day before the corresponding start date. For
        ' example, a posting start on the 1st of a month gives @Datum_Nal_Do as the last day of
        ' the previous month. With no start date, the bound is DBNull.
        cmdOtvStav = New SqlCommand
        With cmdOtvStav
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            ' Unlike the main command, this choice ignores IOS, so an IOS report with PoDivizii
            ' set still uses the division procedure.
            If PoDivizii = DaNe.Da Then
                .CommandText = "sp_Komint_PrethPromet_Dev_Divizii"
            Else
                .CommandText = "sp_Komint_PrethPromet_Dev"
            End If
            .Parameters.Add(New SqlParameter("@Sifra_Za", soTipZa))
            .Parameters.Add(New SqlParameter("@KoiFri", KoiFri))
            .Parameters.Add(New SqlParameter("@Sifra_Kup", SifKomint))
            .Parameters.Add(New SqlParameter("@Datum_Nal_Od", DBNull.Value))
            If Not DatNalOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Nal_Do", DateAdd(DateInterval.Day, -1, Convert.ToDateTime(DatNalOd))))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Nal_Do", DBNull.Value))
            End If
            .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))
            If Not DatDokOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DateAdd(DateInterval.Day, -1, Convert.ToDateTime(DatDokOd))))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
            End If
            If Not Konto = "" Then
                .Parameters.Add(New SqlParameter("@Kto", Konto))
            Else
                .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
            End If
            If Not SifOrgEd = "" Then
                ' Here SifOrgEd is passed as a string, while the main and by-account commands
                ' convert it to Int32.
                .Parameters.Add(New SqlParameter("@Sifra_OE", SifOrgEd))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            End If
            If KojaVal = "" Then
                .Parameters.Add(New SqlParameter("@KojaVal", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KojaVal", KojaVal))
            End If
            If Not Divizija = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Div", Konv.ObjVoInt(Divizija)))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Div", DBNull.Value))
            End If
        End With
        ' The name passed is always the non-division procedure name, even when CommandText is the
        ' _Divizii variant.
        f.PostSubReport(cmdOtvStav, "sp_Komint_PrethPromet_Dev")

        ' f.DevKart is called between the two sub-report registrations, using the flags and the
        ' KomintVr expression built above.
        f.DevKart(DoKrai, PoStavki, OtvStav, KomintVr)

        ' This second sub-report runs up to the end of the period. Its lower bounds are again
        ' DBNull. Each upper bound is the end date, but only when both start and end are given for
        ' that date type. For example, DatDokOd set with DatDokDo empty sends @Datum_Dok_Do as
        ' DBNull.
        cmdSubM = New SqlCommand

        With cmdSubM
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            If PoDivizii = DaNe.Da Then
                .CommandText = "sp_Komint_PrethPromet_Dev_M_Divizii"
            Else
                .CommandText = "sp_Komint_PrethPromet_Dev_M"
            End If
            .Parameters.Add(New SqlParameter("@Sifra_Za", soTipZa))
            .Parameters.Add(New SqlParameter("@KoiFri", KoiFri))
            .Parameters.Add(New SqlParameter("@Sifra_Kup", SifKomint))
            .Parameters.Add(New SqlParameter("@Datum_Nal_Od", DBNull.Value))
            If Not DatNalOd = "" AndAlso Not DatNalDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Nal_Do", DBNull.Value))
            End If
            .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))
            If Not DatDokOd = "" AndAlso Not DatDokDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDo)))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
            End If
            If Not Konto = "" Then
                .Parameters.Add(New SqlParameter("@Kto", Konto))
            Else
                .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
            End If
            If Not SifOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", SifOrgEd))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            End If
            If KojaVal = "" Then
                .Parameters.Add(New SqlParameter("@KojaVal", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KojaVal", KojaVal))
            End If
            If Not Divizija = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Div", Konv.ObjVoInt(Divizija)))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Div", DBNull.Value))
            End If
        End With
        ' As above, the sub-report is registered under the non-division name whichever procedure
        ' was chosen.
        f.PostSubReport(cmdSubM, "sp_Komint_PrethPromet_Dev_M")

        ' The by-account sub-report is added only for a plain card, with both IOS and KakoZtv set
        ' to Ne. IOS and KakoZtv reports get just the two sub-reports above.
        If IOS = DaNe.Ne AndAlso KakoZtv = DaNe.Ne Then
            cmdSub = New SqlCommand
            With cmdSub
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutGolem
                .CommandType = CommandType.StoredProcedure
                .Parameters.Clear()
                If PoDivizii = DaNe.Da Then
                    .CommandText = "sp_Komint_PrometPoKta_Divizii"
                Else
                    .CommandText = "sp_Komint_PrometPoKta"
                End If

                If soTipZa = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Za", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Za", soTipZa))
                End If
                .Parameters.Add(New SqlParameter("@Sifra_Kup", SifKomint))
                .Parameters.Add(New SqlParameter("@KoiFri", KoiFri))
                ' Unlike the preceding sub-reports, this one takes the requested date ranges
                ' unchanged, with DBNull for each empty bound.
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

                If DatNalOd = "" Then
                    .Parameters.Add(New SqlParameter("@Datum_Nal_Od", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatNalOd)))
                End If

                If DatNalDo = "" Then
                    .Parameters.Add(New SqlParameter("@Datum_Nal_Do", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))
                End If

                If SifOrgEd = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(SifOrgEd)))
                End If
                ' @Koi_OE is always DBNull, and @Dev is always "D" for this sub-report.
                .Parameters.Add(New SqlParameter("@Koi_OE", DBNull.Value))

                If Konto = "" Then
                    .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Kto", Konto))
                End If
                .Parameters.Add(New SqlParameter("@Dev", "D"))
                If KojaVal = "" Then
                    .Parameters.Add(New SqlParameter("@KojaVal", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@KojaVal", KojaVal))
                End If
                If Not Divizija = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Div", Konv.ObjVoInt(Divizija)))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Div", DBNull.Value))
                End If
            End With
            f.PostSubReport(cmdSub, "sp_Komint_PrometPoKta")
        End If
        ' The form is started only after every command has been handed over. It is shown only for
        ' output "E" or "G"; any other EkranPrinter value leaves the form unshown after Startuvaj.
        f.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            f.Show()
        End If

    End Sub

End Class
