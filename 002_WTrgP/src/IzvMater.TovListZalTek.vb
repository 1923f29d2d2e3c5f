' Builds and launches two report runs. TovListZalTek checks the organisational unit and turns its
' enum options into one-letter codes. It reads the delivery place from sp_PodigniKonfDat and fills
' a stored-procedure command for sp_lanvenex_zaliha_oe, turning each empty filter string into
' DBNull. It then takes document header data from NajdiPodZaDok and hands the main command, a Logo
' subreport query and the header fields to an IzvPreglMater instance before starting it.
' PreglDokKlient chooses a procedure, report and title from Sto, builds two caption texts, fills
' its parameters the same way and starts its report.
Imports System.Data.SqlClient

Partial Public Class IzvMater
#Region " Pomosni ToList zal Tek....Dodadeno 1.0.3587.20631 "

    ''' <summary>
    ''' Sends stock rows for one organisational unit to the crTovarenListZal report. SifOrgEd must
    ''' be non-empty and fit Convert.ToInt16. Brand and ZbBrand, when given, must parse as Int32,
    ''' because those conversions run outside any Try and an exception leaves the method. Each
    ''' string filter left empty is sent as NULL instead of as a value.
    ''' </summary>
    Public Shared Sub TovListZalTek(ByVal EkranPrinter As String, ByVal SifOrgEd As String, _
                                 ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal Grupa As String, _
                                 ByVal Podgrupa As String, ByVal Lokacija As String, ByVal Komintent As String, _
                                 ByVal KojaZaliha As KojaZaliha, ByVal Tarifa As String, ByVal Brand As String, _
                                 ByVal ZbBrand As String, ByVal KFLok As DaNe, ByVal PrikIskl As DaNe, _
                                 ByVal Drugo1 As String, ByVal Drugo2 As String, ByVal Drugo3 As String, _
                                 ByVal Drugo4 As String, ByVal Drugo5 As String, ByVal KolicOd As String, _
                                 ByVal KolicDo As String, ByVal KDrugo1 As String, ByVal KDrugo2 As String, _
                                 ByVal KDrugo3 As String, ByVal KDrugo4 As String, ByVal KDrugo5 As String, _
                                 ByVal RokTraOd As String, ByVal RokTraDo As String, _
                                 ByVal SifDiv As String, ByVal Podreduv As Podreduvanje, _
                                 ByVal KDrugo6 As String, ByVal KDrugo7 As String)


        Dim Adresa As String
        Dim Ziro2 As String
        Dim Ziro As String
        Dim Komint As String
        Dim SifPaten As String

        ' Three separate commands: cmd2 reads configuration right away, cmdLoc carries the main
        ' stock query to the report, and cmd carries the Logo subreport query.
        Dim cmd As New SqlCommand
        Dim cmdLoc As New SqlCommand
        Dim cmd2 As New SqlCommand

        Dim SifMestoKup As String
        Dim KD_Rest2 As Integer
        Dim KD_Rest As Integer
        Dim PosBr As String

        Dim Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8 As Font

        Dim LogoId As Integer
        Dim ImeOrgEd As String
        Dim ImePret As String
        Dim Datum As String
        Dim KomintTip As String

        Dim Koord1, Koord2, Koord3, Koord4, Koord5, Koord6, Koord7, Koord8 As Koordinati

        Dim opis As String
        Dim NazisOE As String
        Dim Komint2 As String
        Dim Mes2 As String
        Dim Mes As String
        Dim Adresa1 As String
        Dim Nema As Greski
        Dim PrikSlika As String
        Dim DecKolic As String
        Dim PresmPak As String
        Dim CenaSmalV As String
        Dim SorBrand As String
        Dim KoiCasovi As String

        ' reportname and SpName go to the IzvPreglMater constructor. Naslov is used both there and
        ' as the report window text.
        Dim reportname As String = "crTovarenListZal"
        Dim SpName As String = "sp_lanvenex_zaliha_oe"
        Dim Naslov As String = "TOVAREN LIST ZA VNATRE[EN PREVOZ NA STOKA BR."

        Dim KomNaslov As String = ""
        ' Komint stays empty when the unit lookup below fails, so the report receives an empty
        ' string rather than Nothing.
        Komint = ""

        Dim Sko As String = ""
        Dim KFLokacija As String = ""
        Dim Iskluci As String = "N"

        Dim CenaBigV As String
        Dim Sifra_Kup As String
        Dim SiteArt As String = "N"

        opis = ""
        Mes = ""
        Komint2 = ""
        NazisOE = ""
        KoiCasovi = ""
        ' Today's date in day.month.four-digit-year form, passed to Fakt as the document date.
        Datum = Format(Today, "dd.MM.yyyy")
        ImeOrgEd = ""
        Adresa1 = ""

        ' "V" is both the default and the code for PoKasa, so a Podreduv value that matches none
        ' of the branches below still sends "V".
        Dim Podred As String = "V"

        ' An empty unit code stops the method before any database call, after Msg.Por is called
        ' with the key VnOrgEd.
        If SifOrgEd = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If

        Dim Sifra_Zel As String
        Dim dr_Kon As SqlDataReader
        Dim KomintFax, KomintVD, KomintAnabr, Osoba, Pod, Pod2, KodPravno, KomintTel As String
        Dim BrKopii, KolicIl As Integer

        Dim BazOE As New BazaOrgEd
        ' If Podigni returns False, ImeOrgEd, Komint and Adresa1 stay empty and the report is
        ' still built. On success, ImeOrgEd holds the unit name and its delivery place on two
        ' lines.
        If BazOE.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Nema) = True Then
            ImeOrgEd = BazOE.ImeOE & vbCrLf & BazOE.MestoIsporaka
            Komint = BazOE.ImeOE
            Adresa1 = BazOE.Adresa
        End If

        ' Only Da sets "D". Otherwise KFLokacija stays empty and is sent below as NULL.
        If KFLok = DaNe.Da Then
            KFLokacija = "D"
        End If

        ' The mapping is inverted: choosing not to show excluded items (Ne) sends @Iskluci = "D",
        ' while Da leaves the default "N".
        If PrikIskl = DaNe.Ne Then
            Iskluci = "D"
        End If

        ' Stock selection maps to S, N, P or 0. Any other KojaZaliha value leaves Sko empty, and
        ' @Koi_Artikli is then sent as NULL.
        If KojaZaliha = WTrgP.KojaZaliha.NeNula Then
            Sko = "S"
        ElseIf KojaZaliha = WTrgP.KojaZaliha.Negativni Then
            Sko = "N"
        ElseIf KojaZaliha = WTrgP.KojaZaliha.Pozitivni Then
            Sko = "P"
        ElseIf KojaZaliha = WTrgP.KojaZaliha.Nula Then
            Sko = "0"
        End If

        If Podreduv = Podreduvanje.PoGrupa Then
            Podred = "G"
        ElseIf Podreduv = Podreduvanje.PoIme Then
            Podred = "A"
        ElseIf Podreduv = Podreduvanje.PoSifra Then
            Podred = "S"
        ElseIf Podreduv = Podreduvanje.PoPodgr Then
            Podred = "P"
        ElseIf Podreduv = Podreduvanje.PoLokacija Then
            Podred = "L"
        ElseIf Podreduv = Podreduvanje.PoKomintent Then
            Podred = "K"
        ElseIf Podreduv = Podreduvanje.PoKasa Then
            Podred = "V"
        End If

        ' Only the first row of sp_PodigniKonfDat is read, and only its MestoIsporaka column,
        ' which later goes to Fakt as Mes. With no row, Mes stays empty.
        Try
            With cmd2
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutStd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniKonfDat"
                dr_Kon = .ExecuteReader
                If dr_Kon.Read Then
                    Mes = Convert.ToString(dr_Kon("MestoIsporaka")).Trim
                End If
            End With
            ' The reader is closed before the later commands run on the same connection, because
            ' SqlClient normally refuses a new command while a reader is still open on that
            ' connection.
            dr_Kon.Close()

        Catch exc As Exception
            ' Any failure here closes the reader if it exists, shows the exception text and leaves
            ' the method, so no report is created.
            If dr_Kon IsNot Nothing Then
                dr_Kon.Close()
            End If
            MessageBox.Show(exc.Message)
            Exit Sub
        End Try

        ' cmdLoc is only configured here and is never executed by this method. The report runs it
        ' through PostTekRep, with the larger TimeOutGolem limit instead of TimeOutStd.
        With cmdLoc
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            ' SqlClient binds stored procedure parameters by name. Their order here doesn't
            ' matter, but each name must match a parameter of sp_lanvenex_zaliha_oe.
            .CommandText = SpName
            ' Convert.ToInt16 throws for non-numeric text or values above 32767, and that
            ' exception is not caught in this method.
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            ' Each filter below follows the same rule: an empty string becomes DBNull, so the
            ' procedure gets NULL for an unset filter; any other value is sent, converted where
            ' shown.
            If Sko = "" Then
                .Parameters.Add(New SqlParameter("@Koi_Artikli", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Koi_Artikli", Sko))
            End If
            .Parameters.Add(New SqlParameter("@Tip_Podr", Podred))
            If ArtikalOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Od", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Od", ArtikalOd))
            End If
            If ArtikalDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Do", ArtikalDo))
            End If
            If Komintent = "" Then
                .Parameters.Add(New SqlParameter("@Kto", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto", Komintent))
            End If
            If Grupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Gr", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Gr", Grupa))
            End If
            If Podgrupa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Podg", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Podg", Podgrupa))
            End If
            If Lokacija = "" Then
                .Parameters.Add(New SqlParameter("@Lokacija", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Lokacija", Lokacija))
            End If
            If Tarifa = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Tar", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Tar", Tarifa))
            End If
            If Brand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Brand", System.DBNull.Value))
            Else
                ' Brand codes go through Convert.ToInt32 directly, while the Drugo and KDrugo
                ' codes below go through Konv.ObjVoInt.
                .Parameters.Add(New SqlParameter("@Sifra_Brand", Convert.ToInt32(Brand)))
            End If
            If ZbBrand = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_ZBrand", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_ZBrand", Convert.ToInt32(ZbBrand)))
            End If
            If KFLokacija = "" Then
                .Parameters.Add(New SqlParameter("@KFLokacija", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KFLokacija", KFLokacija))
            End If
            ' @Iskluci and @SoPodgrupi always carry a value and never NULL, and @SoPodgrupi is
            ' fixed at "N".
            .Parameters.Add(New SqlParameter("@Iskluci", Iskluci))
            .Parameters.Add(New SqlParameter("@SoPodgrupi", "N"))

            If Drugo1 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo1", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo1", Konv.ObjVoInt(Drugo1)))
            End If
            If Drugo2 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo2", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo2", Konv.ObjVoInt(Drugo2)))
            End If

            If Drugo3 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo3", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo3", Konv.ObjVoInt(Drugo3)))
            End If

            If Drugo4 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo4", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo4", Konv.ObjVoInt(Drugo4)))
            End If

            If Drugo5 = "" Then
                .Parameters.Add(New SqlParameter("@Drugo5", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Drugo5", Konv.ObjVoInt(Drugo5)))
            End If

            If KDrugo1 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo1", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo1", Konv.ObjVoInt(KDrugo1)))
            End If
            If KDrugo2 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo2", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo2", Konv.ObjVoInt(KDrugo2)))
            End If
            If KDrugo3 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo3", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo3", Konv.ObjVoInt(KDrugo3)))
            End If
            If KDrugo4 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo4", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo4", Konv.ObjVoInt(KDrugo4)))
            End If
            If KDrugo5 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo5", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo5", Konv.ObjVoInt(KDrugo5)))
            End If
            If KDrugo6 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo6", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo6", Konv.ObjVoInt(KDrugo6)))
            End If
            If KDrugo7 = "" Then
                .Parameters.Add(New SqlParameter("@KDrugo7", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KDrugo7", Konv.ObjVoInt(KDrugo7)))
            End If
            ' SiteArt is never changed from "N" in this method, so @SiteArt is always "N".
            .Parameters.Add(New SqlParameter("@SiteArt", SiteArt))
            ' IIf evaluates both of its arguments, so Konv.ObjVoDate runs even when RokTraOd is
            ' empty. Only the chosen value is sent.
            .Parameters.Add(New SqlParameter("@Rok_Tra_Od", IIf(RokTraOd = "", System.DBNull.Value, Konv.ObjVoDate(RokTraOd))))
            .Parameters.Add(New SqlParameter("@Rok_Tra_Do", IIf(RokTraDo = "", System.DBNull.Value, Konv.ObjVoDate(RokTraDo))))

            .Parameters.Add(New SqlParameter("@Sifra_Div", IIf(SifDiv = "", System.DBNull.Value, Konv.ObjVoInt(SifDiv))))

        End With

        ' ImePret, Adresa, Mes2, LogoId, DecKolic and the other header values read below are not
        ' assigned elsewhere in this method; they come from this NajdiPodZaDok call, made with
        ' "FA" and zero for BrojTosa and Sifra_Partner.
        Dim StToList As String : StToList = "FA"
        Dim BrojTosa As Integer = 0
        Dim Sifra_Partner As Integer = 0
        Dim param1 As String = ""
        Dim param2 As String = ""
        Dim param3 As String = ""
        Dim param4 As String = ""
        NajdiPodZaDok(StToList, BrojTosa, Sifra_Partner, ImePret, _
                     Adresa, Mes2, Sifra_Kup, SifPaten, SifMestoKup, KomintTel, PosBr, KomintFax, _
                     KomintVD, KomintAnabr, Osoba, Pod, Pod2, _
                     Font1, Font2, Font3, Font4, Font5, Font6, Font7, Font8, _
                     Koord1, Koord2, Koord3, LogoId, CenaBigV, CenaSmalV, PresmPak, _
                     Ziro, Ziro2, KomintTip, KD_Rest, KD_Rest2, KodPravno, _
                     Koord4, Koord5, Koord6, Koord7, PrikSlika, DecKolic, KolicIl, BrKopii, _
                     SorBrand, Koord8, param1, Sifra_Zel, param2, param3, param4, "")

        'sreduvanje na nazivi koga se zemaat od izvod
        If ImePret.Trim = "" Then
            ' Each blank header value is replaced separately, so a found name can sit next to a
            ' fallback address from Zemi.
            ImePret = Zemi.ImePret.Trim
        End If
        If Adresa.Trim = "" Then
            Adresa = Zemi.AdresaPret.Trim
        End If
        If Mes2.Trim = "" Then
            Mes2 = Zemi.MestoPret.Trim
        End If
        'kraj na sreduvanje

        Dim oIzvestaj As New IzvPreglMater(reportname, SpName, Naslov, KomNaslov, Komint)

        ' OutPutNa receives the caller's output code unchanged, and the same code decides below
        ' whether the window is shown.
        oIzvestaj.Text = Naslov
        oIzvestaj.OutPutNa = EkranPrinter
        ' The stock command becomes the report's main data source and is executed by the report,
        ' not here.
        oIzvestaj.PostTekRep(cmdLoc)
        'sreduvanje na podatocite koi ne ucestvuvaat vo Query(pak poradi smestuvanje)
        With cmd
            .Connection = cn
            ' A fixed 50-second limit instead of a TekOpc value. The SQL text is built by
            ' concatenation, but LogoId is an Integer, so only digits are appended.
            .CommandTimeout = 50
            .CommandText = "Select Picture, PrikPakuv, PrikKomint, AltSifArt, AltImeArt, DecKolic, DecCena, Kasa, " & _
                            "IznSoBukvi, PrikSubPoTarifi, MemoGore, MemoDolu, PresmPak, PrikNeispArt, PrikKontrBr, " & _
                            "PrikVremePec, PrikTezina from Logo where LogoID=" & LogoId.ToString
        End With

        ' The Logo row becomes a subreport named "Logo", which has to be posted before Startuvaj
        ' runs.
        oIzvestaj.PostSubReport(cmd, "Logo")

        ' The header is filled as a TipObrazec.Faktura form. opis is still empty here, the date is
        ' today, and the unit name, delivery place and address are trimmed first.
        oIzvestaj.Fakt("", opis, 0, _
                   Datum.Trim, "", 0, "", _
                   TipObrazec.Faktura, ImePret, _
                   Adresa, Mes2, Sifra_Kup, SifPaten, _
                   SifMestoKup, KomintTel, PosBr, "", _
                   KomintVD, KomintAnabr, Osoba, Pod, Pod2, _
                   0, "", ImeOrgEd.Trim, KodPravno, _
                   Mes.Trim, Adresa1.Trim, "", "", "", DecKolic, "")

        ' Startuvaj runs only after the main command, the subreport and the header have all been
        ' supplied.
        oIzvestaj.Startuvaj()

        ' The window is shown only for "E" or "G". Any other output code gets no Show call from
        ' this method.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            oIzvestaj.Show()
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Sto picks the variant: "K" uses the summary procedure and report, "P" and "S" use the points
    ''' procedures with crNemaTakov and force the output code to "G", and any other value keeps the
    ''' crPreglDokKlient defaults. Onja collects the unit and date captions, and Onja1 collects the
    ''' client and operator captions.
    ''' </summary>
    Public Shared Sub PreglDokKlient(ByVal EkranPrinter As String, ByVal Sifra_OE As String, _
                          ByVal DatumOd As String, ByVal DatumDo As String, _
                          ByVal Sif_KlientOd As String, ByVal Sif_KlientDo As String, _
                          ByVal Sifra_Dok As String, ByVal Broj_Dok_Od As String, _
                          ByVal Broj_Dok_Do As String, ByVal Sifra_Oper As String, _
                          ByVal PoKojDatum As String, ByVal GrpBy As GrupirajPo, ByVal Sto As String)

        Dim cmd As New SqlCommand

        Dim reportname As String = "crPreglDokKlient"
        Dim SpName As String = "sp_pregldokklient"
        Dim Naslov As String = "PREGLED NA DOKUMENTI PO KLIENTI"

        Dim Onja As String = ""

        Dim BazOE As BazaOrgEd
        Dim Onja1 As String = ""

        Dim Nema As Greski

        If Sto = "K" Then
            SpName = "sp_PreglDokKlient_Sumarno"
            reportname = "crPreglDokKlient_Sumarno"
            Naslov = "PREGLED NA DOKUMENTI PO KLIENTI - SUMARNO"
        ElseIf Sto = "P" Then
            SpName = "sp_PreglDokKlientPoPoeni"
            reportname = "crNemaTakov"
            Naslov = "PREGLED NA DOKUMENTI PO POENI"
            EkranPrinter = "G"
        ElseIf Sto = "S" Then
            SpName = "sp_PreglDokKlientPoSobrPoeni"
            reportname = "crNemaTakov"
            Naslov = "PREGLED NA DOKUMENTI ZA SOBRANI POENI"
            EkranPrinter = "G"
        End If

        ' If the unit code is empty or its lookup fails, Onja stays empty and only the date line,
        ' if any, is added to it.
        If Sifra_OE <> "" Then
            BazOE = New BazaOrgEd
            If BazOE.Podigni(Sifra_OE, PodigniOpcii.Postoecki, Nema) = True Then
                Onja = "Organizaciona edinica: " & BazOE.ImeOE
            End If
        End If
        ' The date line is added only when DatumOd is set, but DatumDo is then also passed to
        ' Convert.ToDateTime, so both must be valid dates in that case.
        If DatumOd <> "" Then
            Onja += vbCrLf & resOpisi.GetStrRob("p-od") & Convert.ToString(Format(Convert.ToDateTime(DatumOd), "dd/MM/yyyy")) _
                        & resOpisi.GetStrRob("p-do") & Convert.ToString(Format(Convert.ToDateTime(DatumDo), "dd/MM/yyyy")) & vbCrLf
        End If

        ' Example traces: Od "15" and Do "15" give "Za klient: 15"; Od "10" and Do "20" give "Za
        ' klient od: 10 - 20"; Od "10" with an empty Do gives "Za klient od: 10". An empty Od adds
        ' nothing, even when Do is set.
        If Sif_KlientOd <> "" Then
            If Sif_KlientDo <> "" Then
                If Sif_KlientOd = Sif_KlientDo Then
                    Onja1 += vbCrLf & "Za klient: " & Sif_KlientOd
                Else
                    Onja1 += vbCrLf & "Za klient od: " & Sif_KlientOd & " - " & Sif_KlientDo
                End If
            Else
                Onja1 += vbCrLf & "Za klient od: " & Sif_KlientOd
            End If
        End If

        ' The operator code is appended as-is, with no label.
        If Sifra_Oper <> "" Then
            Onja1 += vbCrLf & Sifra_Oper
        End If

        With cmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = SpName
            ' As in TovListZalTek, empty strings become DBNull, and IIf still evaluates the Konv
            ' conversion on the unused branch.
            .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(Sifra_OE = "", System.DBNull.Value, Konv.ObjVoInt(Sifra_OE))))
            .Parameters.Add(New SqlParameter("@Datum_Dok_Od", IIf(DatumOd = "", System.DBNull.Value, Konv.ObjVoDate(DatumOd))))
            .Parameters.Add(New SqlParameter("@Datum_Dok_Do", IIf(DatumDo = "", System.DBNull.Value, Konv.ObjVoDate(DatumDo))))
            ' PoKojDatum is always sent as given, never as NULL, even when it is empty.
            .Parameters.Add(New SqlParameter("@PoKojDatum", PoKojDatum))
            .Parameters.Add(New SqlParameter("@Sif_KlientOd", IIf(Sif_KlientOd = "", System.DBNull.Value, Konv.ObjVoInt(Sif_KlientOd))))
            .Parameters.Add(New SqlParameter("@Sif_KlientDo", IIf(Sif_KlientDo = "", System.DBNull.Value, Konv.ObjVoInt(Sif_KlientDo))))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", IIf(Sifra_Dok = "", System.DBNull.Value, Konv.ObjVoInt(Sifra_Dok))))
            .Parameters.Add(New SqlParameter("@Broj_Dok_Od", IIf(Broj_Dok_Od = "", System.DBNull.Value, Konv.ObjVoInt(Broj_Dok_Od))))
            .Parameters.Add(New SqlParameter("@Broj_Dok_Do", IIf(Broj_Dok_Do = "", System.DBNull.Value, Konv.ObjVoInt(Broj_Dok_Do))))
            ' Sifra_Oper is sent as text, without the integer conversion used for the other codes.
            .Parameters.Add(New SqlParameter("@Sifra_Oper", IIf(Sifra_Oper = "", System.DBNull.Value, Sifra_Oper)))
        End With

        ' Trim removes the leading line break that each caption starts with when its first part is
        ' missing, for example when no unit was given.
        Dim oIzvestaj As New IzvPreglMater(reportname, SpName, Naslov, Onja.Trim, Onja1.Trim)

        oIzvestaj.Text = Naslov
        oIzvestaj.OutPutNa = EkranPrinter
        oIzvestaj.PostTekRep(cmd)
        oIzvestaj.Startuvaj()

        ' Same rule as the first method, but for "P" and "S" the output code was already forced to
        ' "G", so those variants always show the window.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            oIzvestaj.Show()
        End If
    End Sub
End Class
