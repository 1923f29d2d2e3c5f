' Builds and displays a financial report for one customer, filtered by document, posting and
' due-date ranges, account and organisational unit. It checks that the customer exists, then turns
' the filters into a title, a subtitle and a report-formula string with the customer's details. If
' any start date is set, it first runs a procedure that returns balances for the period before
' that start. It then reuses the same command, reloaded with the main procedure's parameters, as
' the report's data source. Everything goes to an IzvPreglFin container in a fixed call order,
' along with a logo subreport query.
Imports System.Data.SqlClient


Partial Public Class IzvFin

    ''' <summary>
    ''' Date filters arrive as strings, and a blank string means that bound is not applied. The
    ''' method leaves with a message, before any database work, if the customer code is blank or the
    ''' customer cannot be loaded.
    ''' </summary>
    Public Shared Sub Opomena(ByVal EkranPrinter As String, ByVal SifKomint As String, ByVal SifOrgEd As String, _
                              ByVal Konto As String, ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal DatNalOd As String, ByVal DatNalDo As String, _
                              ByVal GSifOrgEd As String, _
                              ByVal PokojDat As Podreduvanje, _
                              ByVal DatDospOd As String, ByVal DatDospDo As String, _
                              ByVal TekstGore As String, ByVal TekstDolu As String, ByVal KojaOpomena As String, ByVal IOS As DaNe, _
                              ByVal KoordKomint As Koordinati, _
                              ByVal ImePret As String, ByVal Adresa As String, ByVal Mesto As String, ByVal Telefon As String, _
                              ByVal Ziro As String, ByVal Banka As String, ByVal DDVBroj As String, ByVal PrikPrebPrethProm As DaNe, _
                              ByVal iLogoID As Integer, _
                              ByVal KoordLogo As Koordinati, ByVal EMail As String, _
                              ByVal NslOpom As String, ByVal NslOpomTuzba As String, ByVal NslIzvod As String, _
                              ByVal ImeParBaza As String, ByVal IosNaDatum As String)

        ' Every date filter is passed through Konv.ObjVoStr before any test, and from here on each
        ' one is compared against "" to decide between a real bound and DBNull.
        DatDokOd = Konv.ObjVoStr(DatDokOd)
        DatDokDo = Konv.ObjVoStr(DatDokDo)
        DatNalOd = Konv.ObjVoStr(DatNalOd)
        DatNalDo = Konv.ObjVoStr(DatNalDo)
        DatDospOd = Konv.ObjVoStr(DatDospOd)
        DatDospDo = Konv.ObjVoStr(DatDospDo)

        Dim cReportName As String = "crOpomena"
        Const cReportLogoName As String = "Logo"

        Dim SqlCommand1 As New SqlClient.SqlCommand
        Dim SqlCommand2 As New SqlClient.SqlCommand

        ' Only StoredProcedureName is switched to the two-database procedure when ImeParBaza is
        ' set. StoredProcedureName1 keeps the single-database name, and that is the one given to
        ' the container.
        Dim StoredProcedureName As String = "sp_KartIOS_Komint"
        Dim StoredProcedureName1 As String = "sp_KartIOS_Komint"
        Dim NaslovOpominata As String = UCase(resOpisi.GetStrRob("rt-urgencija-za-naplata"))
        Dim Parametri As String = ""
        Dim Podnaslov As String = ""

        Dim PodN As String = "S"
        Dim PodigiPrebPrethProm As String = "N"
        Dim Sif_Za As String = "1", MinKomint As New BazaKomint, PreI1 As String = ""
        Dim DatumZaForm1 As String = DateTime.Today.ToLongDateString : Dim SifraVoFormula As String = ""
        Dim sSmetka As String = ""
        ' PodignatoOmatano is handed to Prikazi and becomes "P" only when PrikPrebPrethProm is Da.
        Dim PodignatoOmatano As String = "N"
        Dim Greska As Greski

        If SifKomint = "" Then Msg.Por("VnKomint") : Exit Sub
        If ImeParBaza.Trim <> "" Then StoredProcedureName = "sp_KartIOS_Komint_DveBazi"
        If PrikPrebPrethProm = DaNe.Da Then PodignatoOmatano = "P"

        If IOS = DaNe.Ne Then PodN = "N" : PodigiPrebPrethProm = "D"

        If KojaOpomena = "T" Then
            If NslOpomTuzba.Trim() <> "" Then
                NaslovOpominata = NslOpomTuzba.Trim
            Else
                NaslovOpominata = UCase(resOpisi.GetStrRob("rt-opomena-pred-tuzba"))
            End If
        ElseIf KojaOpomena = "I" Then
            If NslIzvod.Trim() <> "" Then
                NaslovOpominata = NslIzvod.Trim
            Else
                If DatDokDo Is Nothing OrElse DatDokDo = "" Then
                    NaslovOpominata = UCase(resOpisi.GetStrRob("rt-izvod-otv-stavki")) & DateTime.Today.ToString("dd.MM.yyyy")
                Else
                    NaslovOpominata = UCase(resOpisi.GetStrRob("rt-izvod-otv-stavki")) & Konv.DateTimeVoDat(DatDokDo)
                End If
            End If
        Else
            If NslOpom.Trim() <> "" Then
                NaslovOpominata = NslOpom.Trim
            End If
        End If

        ' DatumZaForm1 starts as today's long date and is replaced by the converted DatDokDo when
        ' one is given. It is later passed to Opom.
        If DatDokDo <> "" Then
            DatumZaForm1 = Konv.DateTimeVoDat(DatDokDo)
        End If

        ' MinKomint must load successfully because its fields feed SifraVoFormula below.
        If MinKomint.Podigni(SifKomint.Trim, PodigniOpcii.Postoecki, Greska) = False Then
            Msg.Por("NepozKomint") : Exit Sub
        End If

        ' Each range gives a "from … to …" phrase that keeps both labels even when one side is
        ' blank. For example, only DatDokDo set gives from-label, to-label, then the date. The
        ' document line ends with vbCrLf, but the posting line does not, so any unit name appended
        ' next continues on the posting line.
        If DatDokOd <> "" OrElse DatDokDo <> "" Then
            If DatDokOd <> "" AndAlso DatDokDo <> "" Then
                Podnaslov &= resOpisi.GetStrRob("p-dok_od") & Konv.DateTimeVoDat(DatDokOd) & resOpisi.GetStrRob("p-do") & Konv.DateTimeVoDat(DatDokDo) & vbCrLf
            ElseIf DatDokOd <> "" Then
                Podnaslov &= resOpisi.GetStrRob("p-dok_od") & Konv.DateTimeVoDat(DatDokOd) & resOpisi.GetStrRob("p-do") & vbCrLf
            ElseIf DatDokDo <> "" Then
                Podnaslov &= resOpisi.GetStrRob("p-dok_od") & resOpisi.GetStrRob("p-do") & Konv.DateTimeVoDat(DatDokDo) & vbCrLf
            End If
        End If
        If DatNalOd <> "" OrElse DatNalDo <> "" Then
            If DatNalOd <> "" AndAlso DatNalDo <> "" Then
                Podnaslov &= resOpisi.GetStrRob("p-nal_od") & Konv.DateTimeVoDat(DatNalOd) & resOpisi.GetStrRob("p-do") & Konv.DateTimeVoDat(DatNalDo)
            ElseIf DatNalOd <> "" Then
                Podnaslov &= resOpisi.GetStrRob("p-nal_od") & Konv.DateTimeVoDat(DatNalOd) & resOpisi.GetStrRob("p-do")
            ElseIf DatNalDo <> "" Then
                Podnaslov &= resOpisi.GetStrRob("p-nal_od") & resOpisi.GetStrRob("p-do") & Konv.DateTimeVoDat(DatNalDo)
            End If
        End If

        ' A specific unit takes priority over a unit group. Either is added to the subtitle only
        ' if its lookup succeeds, and a failed lookup adds nothing.
        If SifOrgEd <> "" Then
            Dim MinOE As New BazaOrgEd
            If MinOE.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Greska) Then
                Podnaslov &= SifOrgEd & " " & MinOE.ImeOE
            End If
        ElseIf GSifOrgEd <> "" Then
            Dim MinGOE As New BazaGrOrg
            If MinGOE.Podigni(GSifOrgEd, PodigniOpcii.Postoecki, Greska) Then
                Podnaslov &= GSifOrgEd & " " & MinGOE.ImeGrOrg
            End If
        End If

        ' PreI1 stays empty unless the account is found. It is passed to Opom as a separate header
        ' line.
        If Konto <> "" Then
            Dim MinKonto As New BazaAnal
            If MinKonto.Podigni(Konto, PodigniOpcii.Postoecki, Greska) Then PreI1 = Konto & " " & MinKonto.ImeAnal & vbCrLf
        End If

        ' SifraVoFormula is a report-formula expression of quoted literals joined by +Chr(13)+, so
        ' each part prints on its own line. Single quotes are removed from every part so none can
        ' end a literal early. For example, code 100 and name Ana's Shop become '100 Anas
        ' Shop'+Chr(13)+. This branch yields three lines: code and name, second name, and address.
        If TekParam.DaliAvic = "D" Then
            sSmetka = Trim(MinKomint.Sifra_Kup & " " & MinKomint.ImeKup)
            SifraVoFormula = "'" & Replace(sSmetka, "'", "") & "'+Chr(13)+"
            sSmetka = Replace(MinKomint.ImeKup2, "'", "")
            SifraVoFormula &= "'" & sSmetka & "'+Chr(13)+"
            sSmetka = Replace(Trim(MinKomint.Adresa.Trim & " " & MinKomint.Posta.Trim & "  " & MinKomint.SMesto.Trim), "'", "")
            SifraVoFormula &= "'" & sSmetka & "'"
        Else
            sSmetka = Trim(MinKomint.Sifra_Kup & " " & MinKomint.ImeKup)
            SifraVoFormula = "'" & Replace(sSmetka, "'", "") & "'+Chr(13)+"
            sSmetka = Replace(Trim(MinKomint.Adresa.Trim & " " & MinKomint.Posta.Trim & "  " & MinKomint.SMesto.Trim), "'", "")
            SifraVoFormula &= "'" & sSmetka & "'+Chr(13)+"
            sSmetka = Replace(resOpisi.GetStrRob("fa-tel") & MinKomint.Telefon.Trim & "   " & resOpisi.GetStrRob("p-fax") & MinKomint.Fax.Trim, "'", "")
            SifraVoFormula &= "'" & sSmetka & "'+Chr(13)+"
            ' The first entry of KBankiSite is used when the array exists and has at least one
            ' element. Otherwise the customer's own Ziro and Banka fields are used.
            If Not MinKomint.KBankiSite Is Nothing AndAlso UBound(MinKomint.KBankiSite) >= 0 Then
                sSmetka = Replace(resOpisi.GetStrRob("smetka") & ": " & MinKomint.KBankiSite(0).Smetka.Trim & "  " & MinKomint.KBankiSite(0).ImeBanka.Trim, "'", "")
            Else
                sSmetka = Replace(resOpisi.GetStrRob("smetka") & ": " & MinKomint.Ziro.Trim & "  " & MinKomint.Banka.Trim, "'", "")
            End If
            SifraVoFormula &= "'" & sSmetka & "'+Chr(13)+"
            sSmetka = Replace(resOpisi.GetStrRob("p-EDB") & ": " & MinKomint.Danocen.Trim, "'", "")
            SifraVoFormula &= "'" & sSmetka & "'"
        End If

        ' If no start date is given, these balances keep their Decimal default of zero, and Opom
        ' receives zeros.
        Dim Dolzi As Decimal, DolziNeg As Decimal
        Dim PlatenoRetro As Decimal, Plateno As Decimal, Pobaruva As Decimal, PobaruvaNeg As Decimal

        ' The prior balance covers everything before the chosen start. Each "from" parameter is
        ' DBNull and each "to" is the day before the matching start date, so a posting start on
        ' day 10 sends day 9. Convert.ToDateTime parses with the current culture.
        If DatDokOd <> "" OrElse DatNalOd <> "" OrElse DatDospOd <> "" Then
            With SqlCommand1
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutGolem()
                .CommandType = CommandType.StoredProcedure
                .Parameters.Clear()
                ' The two-database procedure takes @Baza2 as an extra first parameter. All the
                ' other parameters are the same.
                If ImeParBaza.Trim() <> "" Then
                    .CommandText = "sp_Komint_PrethPromet_DveBazi"
                    .Parameters.Add(New SqlParameter("@Baza2", ImeParBaza))
                Else
                    .CommandText = "sp_Komint_PrethPromet"
                End If
                .Parameters.Add(New SqlParameter("@Sifra_Za", Sif_Za))
                .Parameters.Add(New SqlParameter("@KoiFri", PodN))
                .Parameters.Add(New SqlParameter("@Sifra_Kup", SifKomint))
                .Parameters.Add(New SqlParameter("@Datum_Nal_Od", DBNull.Value))
                If DatNalOd <> "" Then
                    .Parameters.Add(New SqlParameter("@Datum_Nal_Do", DateAdd(DateInterval.Day, -1, Convert.ToDateTime(DatNalOd))))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_Nal_Do", DBNull.Value))
                End If
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))
                If DatDokOd <> "" Then
                    .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DateAdd(DateInterval.Day, -1, Convert.ToDateTime(DatDokOd))))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_Dok_Do", DBNull.Value))
                End If
                .Parameters.Add(New SqlParameter("@Datum_Dosp_Od", DBNull.Value))
                If DatDospOd <> "" Then
                    .Parameters.Add(New SqlParameter("@Datum_Dosp_Do", DateAdd(DateInterval.Day, -1, Convert.ToDateTime(DatDospOd))))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_Dosp_Do", DBNull.Value))
                End If
                If Konto <> "" Then
                    .Parameters.Add(New SqlParameter("@Kto", Konto))
                Else
                    .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
                End If
                If SifOrgEd <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_OE", SifOrgEd))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
                End If
                If GSifOrgEd <> "" Then
                    .Parameters.Add(New SqlParameter("@Koi_OE", GSifOrgEd))
                Else
                    .Parameters.Add(New SqlParameter("@Koi_OE", DBNull.Value))
                End If
                ' Six decimal output parameters are declared with scale 2 and an initial 0. After
                ' ExecuteNonQuery, Plateno_Dolzi is read into PlatenoRetro and Plateno_Pobar into
                ' Plateno.
                .Parameters.Add(New SqlParameter("@Dolzi", SqlDbType.Decimal))
                .Parameters("@Dolzi").Value = 0
                .Parameters("@Dolzi").Scale = 2
                .Parameters("@Dolzi").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Pobaruva", SqlDbType.Decimal))
                .Parameters("@Pobaruva").Value = 0
                .Parameters("@Pobaruva").Scale = 2
                .Parameters("@Pobaruva").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Plateno_Dolzi", SqlDbType.Decimal))
                .Parameters("@Plateno_Dolzi").Value = 0
                .Parameters("@Plateno_Dolzi").Scale = 2
                .Parameters("@Plateno_Dolzi").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Plateno_Pobar", SqlDbType.Decimal))
                .Parameters("@Plateno_Pobar").Value = 0
                .Parameters("@Plateno_Pobar").Scale = 2
                .Parameters("@Plateno_Pobar").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@DolziNeg", SqlDbType.Decimal))
                .Parameters("@DolziNeg").Value = 0
                .Parameters("@DolziNeg").Scale = 2
                .Parameters("@DolziNeg").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@PobaruvaNeg", SqlDbType.Decimal))
                .Parameters("@PobaruvaNeg").Value = 0
                .Parameters("@PobaruvaNeg").Scale = 2
                .Parameters("@PobaruvaNeg").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                Dolzi = Convert.ToDecimal(.Parameters("@Dolzi").Value)
                Pobaruva = Convert.ToDecimal(.Parameters("@Pobaruva").Value)
                PobaruvaNeg = Convert.ToDecimal(.Parameters("@PobaruvaNeg").Value)
                DolziNeg = Convert.ToDecimal(.Parameters("@DolziNeg").Value)
                PlatenoRetro = Convert.ToDecimal(.Parameters("@Plateno_Dolzi").Value)
                Plateno = Convert.ToDecimal(.Parameters("@Plateno_Pobar").Value)
            End With
        End If

        ' SqlCommand1 is reused, and Parameters.Clear drops the earlier output parameters. This
        ' command is not executed here; PostTekRep receives it as the report's data source.
        With SqlCommand1
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .CommandText = StoredProcedureName
            If ImeParBaza.Trim() <> "" Then
                .Parameters.Add(New SqlParameter("@Baza2", ImeParBaza))
            End If
            .Parameters.Add(New SqlParameter("@Sifra_Za", Sif_Za))
            .Parameters.Add(New SqlParameter("@Sifra_Kup", SifKomint))
            .Parameters.Add(New SqlParameter("@KoiFri", PodN))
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
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                ' The unit code is sent here as Int32, though the prior-balance call sends it as a
                ' string. A non-numeric code makes Convert.ToInt32 throw a FormatException.
                .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt32(SifOrgEd)))
            End If
            If GSifOrgEd <> "" Then
                .Parameters.Add(New SqlParameter("@Koi_OE", GSifOrgEd))
            Else
                .Parameters.Add(New SqlParameter("@Koi_OE", DBNull.Value))
            End If
            If Konto = "" Then
                .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Kto", Konto))
            End If
            ' @RetroIos is added only when IosNaDatum is "D"; in every other case the parameter is
            ' omitted.
            If IosNaDatum = "D" Then
                .Parameters.Add(New SqlParameter("@RetroIos", "D"))
            End If
        End With

        ' The same TekParam.DaliAvic flag that chose the three-line formula also selects the
        ' alternative report layout.
        If TekParam.DaliAvic = "D" Then
            cReportName = "crOpomena_AVIC"
        End If

        ' The title is used both as the container's constructor argument and as its window text.
        Dim IzvFinContainer As New IzvPreglFin(cReportName, StoredProcedureName1, NaslovOpominata, Podnaslov, Parametri)
        IzvFinContainer.Text = NaslovOpominata
        IzvFinContainer.OutPutNa = EkranPrinter
        IzvFinContainer.PostTekRep(SqlCommand1)

        ' The logo query is a text command with a fixed 50-second timeout, selecting the row whose
        ' LogoID equals iLogoID. It also returns the current login from suser_sname() as Operator.
        With SqlCommand2
            .Connection = cn
            .CommandTimeout = 50
            .CommandText = "Select Picture, PrikPakuv, PrikKomint, AltSifArt, AltImeArt, DecKolic, DecCena, Kasa, IznSoBukvi, PrikSubPoTarifi, MemoGore, MemoDolu, PresmPak, PrikNeispArt, PrikKontrBr, PrikVremePec, PrikTezina,suser_sname() As Operator from Logo where LogoID=" & iLogoID
        End With

        ' The logo query is attached under the subreport name "Logo" before Opom and the other
        ' formatting calls run.
        IzvFinContainer.PostSubReport(SqlCommand2, cReportLogoName)
        ' Opom receives the six prior balances, the free texts, the report kind, the date, the
        ' customer formula and the sender's details.
        IzvFinContainer.Opom(Dolzi, Pobaruva, PlatenoRetro, Plateno, DolziNeg, PobaruvaNeg, PokojDat, DaNe.Ne, PodigiPrebPrethProm, "N", PreI1, TekstGore, TekstDolu, KojaOpomena, "", DatumZaForm1, SifraVoFormula, ImePret, Adresa, Mesto, Ziro, Banka, DDVBroj, Telefon, EMail)
        ' From here the container is driven in order: Prikazi with the display flag, then
        ' FormatOpomenaLogo with the two coordinate sets, then Startuvaj.
        IzvFinContainer.Prikazi(PodignatoOmatano)
        IzvFinContainer.FormatOpomenaLogo(KoordKomint, KoordLogo)
        IzvFinContainer.Startuvaj()

        ' The window is shown only for the "E" and "G" output targets. Any other EkranPrinter
        ' value reaches the container only through OutPutNa.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then IzvFinContainer.Show()

    End Sub


End Class
