' Builds and opens two finance report previews: a specification of card users (or of kominents),
' and the card statement of users. Each shared method first turns its string filter arguments into
' two caption strings, PoOE and stPom2. It looks up display names through the Baza* lookup objects
' for this. It then fills a stored-procedure SqlCommand on the shared connection cn, sending
' DBNull where a filter string is empty. The command goes to a new IzvPreglFin form through
' PostTekRep. Report options are then set and Startuvaj is called, and the form is shown only for
' output targets "E" or "G". KartKor also executes the procedure itself first, to read three
' decimal output values before handing the command on.
Imports System.Data.SqlClient
Imports WTrgP.modGlobalConstants
Imports WTrgP.modPrv

Partial Public Class IzvFin

    ''' <summary>
    ''' Prints the user specification, or the kominent specification when SpecKorisnici is Ne. Most
    ''' filters arrive as strings, where "" means no filter. The kominent variant never receives the
    ''' debt-months or user-range parameters.
    ''' </summary>
    Public Shared Sub SpecKorisnici(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal GOrgEd As String, ByVal DatOd As String, ByVal DatDo As String, ByVal Kom As String, ByVal Aktiven As String, _
                                    ByVal Podred As Podreduvanje, ByVal PocSost As DaNe, ByVal TipKartKor As String, _
                                    ByVal IznosNad As String, ByVal KoiKart As String, ByVal PrikMatBr As DaNe, ByVal SpecKorisnici As DaNe, _
                                    ByVal DolgPred As Integer, ByVal KredKlub As String, ByVal KorOd As String, ByVal KorDo As String, ByVal PrikAdresa As DaNe, ByVal SiteDatAkt As Boolean, ByVal DatAktOd As DateTime, ByVal DatAktDo As DateTime, ByVal Tuzen As String)


        'pecatenje na specifikacija na trgobci
        Dim Naslov As String

        Dim cmd As New SqlCommand
        Dim cmd2 As New SqlCommand
        Dim rptFakMalo As IzvPreglFin
        Dim PoOE As String

        'parametri za prikaz
        Dim stPom2 As String
        Dim SoKorSoOE As String
        Dim Greska As Greski
        Dim PodredKod As String
        Dim Pocetna As String
        Dim MatBr As String
        Dim Adresa As String
        Dim Rpt As String
        Dim SpKorRep As String

        ' The defaults select the user variant. The block at 43 swaps the report name, procedure
        ' and title together, so the three always match.
        Rpt = "crSpecKorisnici"
        SpKorRep = "sp_SpecifKorisnici"
        Naslov = "SPECIFIKACIJA NA KORISNICI"
        ' When the current parameter KorSoOE is "D", users are looked up within the given org
        ' unit, and @KorSoOE is sent to the procedure.
        SoKorSoOE = TekParam.ZemiStr("KorSoOE")
        PoOE = ""
        stPom2 = ""
        ' Single-letter codes go to the procedure and the report: PodredKod is "S", or "A" when
        ' sorted by name. Pocetna, MatBr and Adresa use "D"/"N".
        PodredKod = "S"
        Pocetna = "D"
        MatBr = "N"
        Adresa = "N"
        If SpecKorisnici = DaNe.Ne Then
            Rpt = "crSpecKomintKor"
            SpKorRep = "sp_SpecifKorisnici_Komint"
            Naslov = "SPECIFIKACIJA NA KOMINTENTI"
        End If

        If Podred = Podreduvanje.PoIme Then PodredKod = "A"

        If PocSost = DaNe.Ne Then
            Pocetna = "N"
        End If

        If PrikMatBr = DaNe.Da Then
            MatBr = "D"
        End If

        If PrikAdresa = DaNe.Da Then
            Adresa = "D"
        End If


        'OrganizacionaEdinica
        If OrgEd <> "" Then
            Dim trgOrgEd As New BazaOrgEd
            If trgOrgEd.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) Then PoOE = "Org. ed.: " & OrgEd & " " & trgOrgEd.ImeOE & vbNewLine
        End If

        'GrupaOrganizacionaEdinica
        If GOrgEd <> "" Then
            Dim trgGrOrgEd As New BazaGrOrg
            If trgGrOrgEd.Podigni(GOrgEd, PodigniOpcii.Postoecki, Greska) Then PoOE = PoOE & "Grupa na org. ed.: " & GOrgEd & " " & trgGrOrgEd.ImeGrOrg & vbNewLine
        End If

        'Datumi
        If DatOd <> "" And DatDo <> "" Then
            PoOE = PoOE & "od " & Format(Convert.ToDateTime(DatOd), "dd/MM/yyyy") + " do " + Format(Convert.ToDateTime(DatDo), "dd/MM/yyyy") & vbNewLine
        End If

        'Kominent
        If Kom <> "" Then
            Dim trgKupec As New BazaKomint
            If trgKupec.Podigni(Kom, PodigniOpcii.Postoecki, Greska) Then PoOE = PoOE & "Kominent: " & Kom & " " & trgKupec.ImeKup & vbNewLine
        End If

        ' For "D" the caption is AKTIVNI. "S" is cleared to "", so no caption is added and
        ' @Aktiven becomes DBNull at 198. Any other value gets the NEAKTIVNI caption. No line
        ' break follows, because the later captions start with vbNewLine.
        If Aktiven = "D" Then
            PoOE = PoOE + "AKTIVNI"
        ElseIf Aktiven = "S" Then
            Aktiven = ""
        Else
            PoOE = PoOE + "NEAKTIVNI"
        End If

        'TipKartKor
        If TipKartKor <> "" Then
            Dim trgTipKartKor As New BazaTipKartKor
            If trgTipKartKor.Podigni(TipKartKor, PodigniOpcii.Postoecki, Greska) Then stPom2 = TipKartKor & " " & trgTipKartKor.Ime
        End If

        ' When TipKartKor was empty or not found, stPom2 starts with a line break here.
        If IznosNad <> "" Then stPom2 = stPom2 & vbNewLine & "Iznos nad: " & IznosNad

        'Tip kartica sto se prikazuva
        If KredKlub = "KR" Then
            stPom2 = stPom2 & vbNewLine & "KREDITNI KARTI^KI"
        ElseIf KredKlub = "KL" Then
            PoOE = PoOE & vbNewLine & "KLUB KARTI^KI"
        Else
            PoOE = PoOE & vbNewLine & "KLUB I KREDITNI KARTI^KI"
        End If

        'KorOd
        If KorOd <> "" Then
            Dim KorImeOd As New BazaKartKor
            If SoKorSoOE <> "D" AndAlso OrgEd = "" Then
                If KorImeOd.Podigni("1", KorOd, PodigniOpcii.Postoecki, Greska) Then
                    stPom2 = stPom2 & vbNewLine & "od " & KorOd & " " & KorImeOd.ImeKor
                End If
            Else
                If KorImeOd.Podigni(OrgEd, KorOd, PodigniOpcii.Postoecki, Greska) Then
                    stPom2 = stPom2 & vbNewLine & "od " & KorOd & " " & KorImeOd.ImeKor
                End If
                If OrgEd <> "" Then
                    Dim OEOd As New BazaOrgEd
                    If OEOd.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) Then
                        stPom2 = stPom2 & vbNewLine & "Org. ed.: " & OrgEd & " " & OEOd.ImeOE
                    End If
                End If
            End If
        End If

        'KorDo
        If KorDo <> "" Then
            ' The "do" text is appended with no line break, so it joins whatever line stPom2
            ' currently ends with. For example, with KorOd="10", KorDo="20" and OrgEd="3", it
            ' lands after the "Org. ed.: 3" line.
            Dim KorImeDo As New BazaKartKor
            If SoKorSoOE <> "D" AndAlso OrgEd = "" Then
                If KorImeDo.Podigni("1", KorDo, PodigniOpcii.Postoecki, Greska) Then
                    stPom2 = stPom2 & " do " & KorDo & " " & KorImeDo.ImeKor
                End If
            Else
                If KorImeDo.Podigni(OrgEd, KorDo, PodigniOpcii.Postoecki, Greska) Then
                    stPom2 = stPom2 & " do " & KorDo & " " & KorImeDo.ImeKor
                End If
                If OrgEd <> "" Then
                    Dim OEDo As New BazaOrgEd
                    ' The org unit line is added here only when KorOd is empty, because the KorOd
                    ' block already wrote it otherwise.
                    If KorOd = "" AndAlso OEDo.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) Then
                        stPom2 = stPom2 & vbNewLine & "Org. ed.: " & OrgEd & " " & OEDo.ImeOE
                    End If
                End If
            End If
        End If

        'Akt od-do
        If Not SiteDatAkt Then stPom2 = stPom2 & vbNewLine & resOpisi.GetStrRob("akt-od") & Konv.ObjVoDate(DatAktOd) & resOpisi.GetStrRob("p-do") & Konv.ObjVoDate(DatAktDo)

        ' "D" and "N" add a caption. "S" adds none and is sent as DBNull at 240.
        If Tuzen = "D" Then
            stPom2 = stPom2 & vbNewLine & "TU@ENI"
        ElseIf Tuzen = "N" Then
            stPom2 = stPom2 & vbNewLine & "NETU@ENI"
        End If

        ' Every filter sends a parameter, using DBNull where empty. @KorSoOE, the user-range
        ' parameters and the activity dates are instead left out entirely when their condition
        ' fails.
        With cmd

            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = SpKorRep

            ' Org unit, group and card-type codes are converted with Konv.ObjVoInt. The kominent
            ' code is sent as text.
            If OrgEd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            End If

            If GOrgEd = "" Then
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@KoiOE", Konv.ObjVoInt(GOrgEd)))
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

            If Kom = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Kom))
            End If

            ' Aktiven is "" here both when the caller passed "" and when "S" was cleared above.
            If Aktiven.Trim = "" Then
                .Parameters.Add(New SqlParameter("@Aktiven", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Aktiven", Aktiven))
            End If

            If TipKartKor = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_TipKartKor", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_TipKartKor", Konv.ObjVoInt(TipKartKor)))
            End If

            If IznosNad = "" Then
                .Parameters.Add(New SqlParameter("@IznosOd", DBNull.Value))
            Else
                ' The amount threshold is converted to decimal with Konv.ObjVoDec.
                .Parameters.Add(New SqlParameter("@IznosOd", Konv.ObjVoDec(IznosNad)))
            End If

            .Parameters.Add(New SqlParameter("@Podred", PodredKod))
            .Parameters.Add(New SqlParameter("@So_Pocetna", Pocetna))

            If SoKorSoOE = "D" Then .Parameters.Add(New SqlParameter("@KorSoOE", SoKorSoOE))

            .Parameters.Add(New SqlParameter("@KoiKart", KoiKart))


            If SpecKorisnici = DaNe.Da Then

                'Dolznici pred dadeniot broj meseci
                .Parameters.Add(New SqlParameter("@DoldPred_X_Mes", DolgPred))

                ' IIf returns Object, so the value is either DBNull or the user code string.
                .Parameters.Add(New SqlParameter("@Sifra_Kor_Od", IIf(KorOd = "", DBNull.Value, KorOd)))
                .Parameters.Add(New SqlParameter("@Sifra_Kor_Do", IIf(KorDo = "", DBNull.Value, KorDo)))
            End If

            .Parameters.Add(New SqlParameter("@Kred_Klub", KredKlub))

            ' The activity dates are sent only together, and only when not all dates are selected.
            If Not SiteDatAkt Then
                .Parameters.Add(New SqlParameter("@Datum_Akt_Od", DatAktOd))
                .Parameters.Add(New SqlParameter("@Datum_Akt_Do", DatAktDo))
            End If

            .Parameters.Add(New SqlParameter("@Tuzen", IIf(Tuzen = "S", DBNull.Value, Tuzen)))

        End With

        ' The report receives its name, the procedure, the title and both captions. The command is
        ' attached through PostTekRep before the options are set and Startuvaj runs.
        rptFakMalo = New IzvPreglFin(Rpt, SpKorRep, Naslov, PoOE, stPom2)
        rptFakMalo.Text = Naslov
        rptFakMalo.OutPutNa = EkranPrinter

        Call rptFakMalo.PostTekRep(cmd)

        ' The sort, company-number and address flags are passed as the same codes built at 39–60.
        rptFakMalo.SpecKor(PodredKod, MatBr, Adresa)

        If SpecKorisnici = DaNe.Da Then
            ' Only the user variant gets the months-in-debt value for the overdue-debt display.
            rptFakMalo.PrikZaostDolg(DolgPred)
        End If

        rptFakMalo.Startuvaj()

        ' Only the "E" and "G" targets show the form after Startuvaj.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            rptFakMalo.Show()
        End If

    End Sub


    ''' <summary>
    ''' Prints the card statement for one user, or for all users when Kor is empty. ZaIspr selects
    ''' the crKartKorisniciK layout and adds address lines under the user caption. If the given user
    ''' is not found, the method exits without a report.
    ''' </summary>
    Public Shared Sub KartKor(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal KoiOE As String, ByVal DatOd As String, ByVal DatDo As String, _
                          ByVal Kor As String, ByVal Kom As String, ByVal Aktiven As String, ByVal ZaIspr As DaNe, ByVal KoiKart As String, ByVal OrgEdProd As String, ByVal Tuzen As String)

        'pecatenje kartica na korisnici
        Dim Naslov As String

        Dim cmd As New SqlCommand
        Dim cmd2 As New SqlCommand
        Dim rptFakMalo As IzvPreglFin
        Dim PoOE As String
        Dim SoKorSoOE As String

        'parametri za prikaz
        Dim stPom2 As String
        Dim Greska As Greski
        Dim PrethDolz, PrethPobar, Limit As Decimal
        Dim TuzenKor As String
        Dim Rpt, SpKartKorRep As String

        Rpt = "crKartKorisnici"
        SpKartKorRep = "sp_Kart_Korisnici"
        Naslov = "KARTICA NA KORISNIK"
        SoKorSoOE = TekParam.ZemiStr("KorSoOE")
        PoOE = ""
        stPom2 = ""
        TuzenKor = ""

        If ZaIspr = DaNe.Da Then Rpt = "crKartKorisniciK"

        ' A failed user lookup ends the method, unlike in SpecKorisnici. TuzenKor keeps the user's
        ' own Tuzen flag for the filter check at 328.
        If Kor <> "" Then
            Dim trgKorisnici As New BazaKartKor

            ' This uses the same org-unit rule as SpecKorisnici: org unit "1" unless KorSoOE is
            ' "D" or OrgEd is given.
            If SoKorSoOE <> "D" AndAlso OrgEd = "" Then
                If trgKorisnici.Podigni("1", Kor, PodigniOpcii.Postoecki, Greska) Then
                    PoOE = PoOE & "Korisnik: " & Kor & " " & trgKorisnici.ImeKor & "  EMBG: " & trgKorisnici.LK
                    If ZaIspr = DaNe.Da Then
                        PoOE = PoOE & vbNewLine & trgKorisnici.Adresa
                        PoOE = PoOE & vbNewLine & trgKorisnici.Posta & ", " & trgKorisnici.SMesto
                    End If
                    TuzenKor = Konv.ObjVoStr(trgKorisnici.Tuzen)
                Else
                    Exit Sub
                End If
            Else
                If trgKorisnici.Podigni(OrgEd, Kor, PodigniOpcii.Postoecki, Greska) Then
                    PoOE = PoOE & "Korisnik: " & Kor & " " & trgKorisnici.ImeKor & "  EMBG: " & trgKorisnici.LK
                    If ZaIspr = DaNe.Da Then
                        PoOE = PoOE & vbNewLine & trgKorisnici.Adresa
                        PoOE = PoOE & vbNewLine & trgKorisnici.Posta & ", " & trgKorisnici.SMesto
                    End If
                    TuzenKor = Konv.ObjVoStr(trgKorisnici.Tuzen)

                    If OrgEd <> "" Then
                        Dim trgOrgEd As New BazaOrgEd
                        If trgOrgEd.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) Then PoOE = PoOE & vbNewLine & "Org. ed.: " & OrgEd & " " & trgOrgEd.ImeOE
                    End If
                Else
                    Exit Sub
                End If
            End If

        End If

        ' And binds tighter than OrElse, so the check passes when Tuzen is "S", when Tuzen is "D"
        ' and the user is flagged "D", or when Tuzen is "N" and the user is "N" or unflagged. For
        ' example, Tuzen="N" with a user flagged "D" produces no report. With no Kor, TuzenKor is
        ' "", so "D" prints nothing.
        If Tuzen = "S" OrElse (Tuzen = "D" AndAlso TuzenKor = "D" OrElse Tuzen = "N" AndAlso (TuzenKor = "N" OrElse TuzenKor = "")) Then
            If KoiKart = "KR" Then
                PoOE = PoOE & vbNewLine & "KREDITNI KARTI^KI"
            ElseIf KoiKart = "KL" Then
                PoOE = PoOE & vbNewLine & "KLUB KARTI^KI"
            Else
                PoOE = PoOE & vbNewLine & "KLUB I KREDITNI KARTI^KI"
            End If

            ' The sales org unit starts stPom2. Later captions are prefixed with vbNewLine, so
            ' without it the text begins with a line break, which Trim removes at 446.
            If OrgEdProd <> "" Then
                Dim trgOEProd As New BazaOrgEd
                If trgOEProd.Podigni(OrgEdProd, PodigniOpcii.Postoecki, Greska) Then stPom2 = "Org. ed. prod.: " & OrgEdProd & " " & trgOEProd.ImeOE
            End If

            'Datumi
            If DatOd <> "" And DatDo <> "" Then stPom2 = stPom2 & vbNewLine & "od " & Format(Convert.ToDateTime(DatOd), "dd/MM/yyyy") + " do " + Format(Convert.ToDateTime(DatDo), "dd/MM/yyyy")

            ' "S" and any other value add no caption. "S" is sent as DBNull at 398.
            If Aktiven = "D" Then
                stPom2 = stPom2 & vbNewLine & "AKTIVNI"
            ElseIf Aktiven = "N" Then
                stPom2 = stPom2 & vbNewLine & "NEAKTIVNI"
            End If

            If Kom <> "" Then
                'kominent
                Dim trgKomint As New BazaKomint
                If trgKomint.Podigni(Kom, PodigniOpcii.Postoecki, Greska) Then
                    stPom2 = stPom2 & vbNewLine & "Kominent: " & Kom & " " & trgKomint.ImeKup
                End If
            End If

            With cmd
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutStd
                .CommandType = CommandType.StoredProcedure
                .CommandText = SpKartKorRep

                If Kor = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Kor", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Kor", Kor))
                End If

                If OrgEd = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_OE", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
                End If

                ' No org-unit group filter exists for the card statement, so @KoiOE is always
                ' DBNull.
                .Parameters.Add(New SqlParameter("@KoiOE", DBNull.Value))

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

                If Kom = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Kup", Kom))
                End If


                .Parameters.Add(New SqlParameter("@Aktiven", IIf(Aktiven = "S", DBNull.Value, Aktiven)))

                .Parameters.Add(New SqlParameter("@Kred_Klub", KoiKart))

                If OrgEdProd = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Oe_Prod", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Oe_Prod", Konv.ObjVoInt(OrgEdProd)))
                End If

                ' These are three decimal output parameters with scale 2, each preset to 0. The
                ' procedure fills them with the previous debt, previous collected amount and
                ' limit.
                .Parameters.Add(New SqlParameter("@Preth_Dolzi", SqlDbType.Decimal))
                .Parameters("@Preth_Dolzi").Value = 0
                .Parameters("@Preth_Dolzi").Scale = 2
                .Parameters("@Preth_Dolzi").Direction = ParameterDirection.Output

                .Parameters.Add(New SqlParameter("@Preth_Pobar", SqlDbType.Decimal))
                .Parameters("@Preth_Pobar").Value = 0
                .Parameters("@Preth_Pobar").Scale = 2
                .Parameters("@Preth_Pobar").Direction = ParameterDirection.Output

                .Parameters.Add(New SqlParameter("@Limit", SqlDbType.Decimal))
                .Parameters("@Limit").Value = 0
                .Parameters("@Limit").Scale = 2
                .Parameters("@Limit").Direction = ParameterDirection.Output

                ' The procedure is executed here only to read the output values. The same command,
                ' parameters included, is then passed to PostTekRep.
                .ExecuteNonQuery()

                ' A DBNull output becomes 0, so the report always receives numeric totals.
                If .Parameters("@Preth_Dolzi").Value IsNot DBNull.Value Then
                    PrethDolz = Convert.ToDecimal(.Parameters("@Preth_Dolzi").Value)
                Else
                    PrethDolz = 0
                End If

                If .Parameters("@Preth_Pobar").Value IsNot DBNull.Value Then
                    PrethPobar = Convert.ToDecimal(.Parameters("@Preth_Pobar").Value)
                Else
                    PrethPobar = 0
                End If

                If .Parameters("@Limit").Value IsNot DBNull.Value Then
                    Limit = Convert.ToDecimal(.Parameters("@Limit").Value)
                Else
                    Limit = 0
                End If

            End With


            ' Trim drops the leading and trailing line breaks left by the caption building above.
            rptFakMalo = New IzvPreglFin(Rpt, SpKartKorRep, Naslov, PoOE.Trim, stPom2.Trim)
            rptFakMalo.Text = Naslov
            rptFakMalo.OutPutNa = EkranPrinter

            Call rptFakMalo.PostTekRep(cmd)

            ' Passes the opening debt, opening collected amount, limit and card kind to the report
            ' for the statement header and balances.
            rptFakMalo.KartKor(PrethDolz, PrethPobar, Limit, KoiKart)

            rptFakMalo.Startuvaj()

            ' As in SpecKorisnici, the form is shown only for the "E" and "G" targets.
            If EkranPrinter = "E" Or EkranPrinter = "G" Then
                rptFakMalo.Show()
            End If

        End If

    End Sub


End Class
