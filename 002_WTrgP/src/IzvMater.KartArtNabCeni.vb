' Builds and shows a report of one article's stock card priced at purchase prices. It runs in a
' fixed sequence. First it checks access and the article code. It then assembles a header from the
' organisational unit, article and customer, and a description from the chosen ranges and options.
' Next it runs up to three stored procedures: opening quantities and values before the start date,
' then the card itself, then previous price differences. Finally it hands the command objects, the
' totals and the flags to an IzvPreglMater instance, which renders the output.
Imports WTrgP.Baza
Imports WTrgP.BazaTables
Imports WTrgP.UnvMater
Imports WTrgP.Konv
Imports WTrgP.modPrv
Imports WTrgP.Sys1
Imports System.Data.SqlClient
Imports WTrgP.IzvDizajn
Partial Public Class IzvMater

    ''' <summary>
    ''' EkranPrinter selects the output target: "G" and "E" both display the form, and "G" also adds
    ''' the purchase price line and drops the sub-report. Each DaNe argument is turned into a
    ''' "D"/"N" string before it reaches the procedures. Date arguments are strings, and an empty
    ''' string means "no bound"; non-empty ones must parse with Convert.ToDateTime or the call
    ''' throws.
    ''' </summary>
    Public Shared Sub KartArtNabCeni(ByVal EkranPrinter As String, ByVal SifArtikal As String, _
    ByVal SifOrgEd As String, ByVal SoDDV As DaNe, ByVal SoRazlCeni As DaNe, _
    ByVal DatDokOd As String, ByVal DatDokDo As String, ByVal DatNalOd As String, ByVal DatNalDo As String, _
    ByVal Prodazna As DaNe, ByVal RastOpagj As RastiOpagja, ByVal KoiOE As String, ByVal Komint As String, _
    ByVal wKomerc As String, ByVal Metg As DaNe, ByVal PrikZbFakt As DaNe, ByVal PrikPren As DaNe)
        'Artikli s nabavni ceni
        If TekParam.DaliBeltebex = "D" AndAlso TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" Then
            ' Under DaliBeltebex a user without the purchase-price privilege gets a message and
            ' nothing is queried or shown.
            Msg.Kazi("nedov-ovlast")
            Exit Sub
        End If

        Dim wStr As String, wSqlDodatTextVlez As String, wSqlDodatTextIzlez As String
        Dim wNaslov, wOpis As String
        Dim wVrednMagI, wKolicMagI As Decimal, wVrednMagV, wKolicMagV As Decimal
        Dim wSumStDanok, wSumStProd, wSumRealProd As Decimal
        Dim cmdIzv As New SqlClient.SqlCommand, cmdPom As New SqlClient.SqlCommand
        Dim cmdlocal As SqlClient.SqlCommand
        Dim kont As String
        Dim st As IzvPreglMater
        Dim sGOEOdluka As String
        Dim wSoCen As String, wOpseg As String, wSoKalk As String, _
            wPrikPren As String, wSoPodatok As String, wSoKomerc As String, wSoRazlCeni As String, wSoProdazna As String
        Dim cmpReportName, ReportName As String
        Dim imeNaslov, imePoddNaslov As String
        Dim izvIfc As IzvIfcKom

        Dim wErr As Greski
        Dim wRastOpagj As String
        Dim dPrethLDV, wPrethRazlVlez, wPrethRazlIzlez, wVrednArtIzl As Decimal
        Dim sDP As String
        Dim dPrethLDD As Decimal

        ' These defaults produce the normal card. The Metg branch further down swaps in the
        ' "crMetg" layout and a fixed title.
        cmpReportName = "crKartArtNabCeni"
        ReportName = "sp_stavr_kart_art"
        imeNaslov = UCase(resOpisi.GetStrRob("rt-kartart_nabc"))
        wStr = ""
        wOpis = ""
        ' These flags start as "D" and are switched to "N" below from the DaNe arguments. For
        ' example, SoDDV = Ne and SoRazlCeni = Da gives wSoCen = "N" and wSoKalk = "D".
        wSoCen = "D"
        wSoKalk = "D"
        wSoProdazna = "D"
        wKolicMagI = 0
        wKolicMagV = 0
        wVrednMagV = 0
        wVrednMagI = 0
        wSumStDanok = 0
        wSumStProd = 0
        wSumRealProd = 0
        ' This default is always overwritten by the RastOpagj check further down, so only "O" or
        ' "R" ever reaches KArtNabCeni.
        wRastOpagj = "O"
        sGOEOdluka = "N"

        ' Label plus the EDB parameter value, passed to the report as a single ready-made string.
        kont = resOpisi.GetStrRob("p-EDB") + ": " + TekParam.ZemiStr("EDB")
        wSoKomerc = "N"
        wPrikPren = "D"
        izvIfc = New IzvIfcKom

        ' The article is the only mandatory input. Without it the user is prompted and the method
        ' returns before any database work.
        If SifArtikal = "" Then
            Msg.Por("VnArtikl")
            Exit Sub
        End If

        If Metg = DaNe.Da Then
            cmpReportName = "crMetg"
            imeNaslov = "MATERIJALNA EVIDENCIJA VO TRGOVIJA NA GOLEMO"
        End If

        ' When a single unit is given, the KoiOE selection is discarded, so the single unit wins
        ' in every query below.
        If SifOrgEd <> "" And KoiOE <> "" Then
            KoiOE = ""
        End If

        If SoDDV = DaNe.Ne Then
            wSoCen = "N"
        End If
        If SoRazlCeni = DaNe.Ne Then
            wSoKalk = "N"
        End If
        If Prodazna = DaNe.Ne Then
            wSoProdazna = "N"
        End If

        If PrikZbFakt = DaNe.Da Then
            wSoKomerc = "D"
        End If

        If PrikPren = DaNe.Ne Then
            wPrikPren = "N"
        End If

        Dim oe As New BazaOrgEd
        ' If the unit is not found the header simply has no unit line; the report still runs.
        If oe.Podigni(SifOrgEd, PodigniOpcii.Postoecki, wErr) Then
            If Metg = DaNe.Da Then
                wStr = "Magacin - stovari{te: " & SifOrgEd & " " & oe.ImeOE & vbNewLine
            Else
                wStr = SifOrgEd & " " & oe.ImeOE & vbNewLine
            End If

        End If

        Dim art As New BazaArtikl, wImeArt As String
        ' An unknown article leaves the header without the article line but does not stop the
        ' report.
        If art.Podigni(SifArtikal, PodigniOpcii.Postoecki, wErr) Then
            wImeArt = art.ImeArt
            ' With DaliBeltebex on, the alternate name goes before the regular one in the header.
            If TekParam.DaliBeltebex = "D" Then
                wImeArt = " " & art.AltIme2 & "  " & wImeArt
            End If
            If Metg = DaNe.Da Then
                wStr = wStr & "Naziv na proizvodot: " & SifArtikal & " " & wImeArt & vbNewLine
            Else
                wStr = wStr & SifArtikal & " " & wImeArt & vbNewLine
            End If
        End If

        If Komint <> "" Then
            ' The flag is set as soon as a customer code is given, even when the lookup below
            ' fails.
            sGOEOdluka = "D"
            Dim kup As New BazaKomint
            If kup.Podigni(Komint, PodigniOpcii.Postoecki, wErr) Then
                wStr = wStr & Komint & " " & kup.ImeKup
            End If
        End If

        If SoDDV = DaNe.Da Then
            wStr = wStr & resOpisi.GetStrRob("p-ceni_soddv")
        Else
            wStr = wStr & resOpisi.GetStrRob("p-ceni_bezddv")
        End If

        If DatDokOd <> "" Or DatDokDo <> "" Then
            ' Each range line is added when either of its bounds is filled, so a half-open range
            ' still appears in the description.
            wOpis = resOpisi.GetStrRob("p-dok_od") & Konv.DateTimeVoDat(DatDokOd) & resOpisi.GetStrRob("p-do") & Konv.DateTimeVoDat(DatDokDo) & vbNewLine
        End If
        If DatNalOd <> "" Or DatNalDo <> "" Then
            wOpis = wOpis & resOpisi.GetStrRob("p-nal_od") & Konv.DateTimeVoDat(DatNalOd) & resOpisi.GetStrRob("p-do") & Konv.DateTimeVoDat(DatNalDo) & vbNewLine
        End If

        If Metg = DaNe.Da Then
            If DatDokOd <> "" Then
                ' Only the document start date gives the year. An unparseable DatDokOd throws
                ' here.
                wOpis = wOpis & "Godina: " & Convert.ToDateTime(DatDokOd).Year.ToString
            End If
        End If

        If PrikPren = DaNe.Ne Then
            ' The extra line tells the reader that entries excluded by PrikPren are missing from
            ' the card.
            wOpis = wOpis & vbNewLine & resOpisi.GetStrRob("bez-prenosnici")
        End If

        If RastOpagj = RastiOpagja.Opagjacki Then
            wRastOpagj = "O"
        Else
            wRastOpagj = "R"
        End If

        ' The purchase price is shown only for grid output on a single unit. It is added to the
        ' description only when NajdiNabcKomercSoa returns True.
        If EkranPrinter.Trim = "G" AndAlso SifOrgEd.Trim <> "" AndAlso KoiOE.Trim = "" Then  'ima samo ako ima magacin, za magacin sakam da stavam nabavna cena
            Dim bSoDDV As Boolean
            If SoDDV = DaNe.Da Then
                bSoDDV = True
            Else
                bSoDDV = False
            End If

            Dim wNabcena As Decimal
            If UnvMater.NajdiNabcKomercSoa(SifOrgEd, SifArtikal, bSoDDV, 0, wNabcena, Nothing, 0, Nothing, Nothing) = True Then
                wOpis = wOpis & Konv.ObjVoStr(resTek.GetStrRob("tek-nabcena")) & " : " & Konv.ObjVoStr(wNabcena)
            End If
        End If

        With cmdIzv
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_stavr_prom_art_nab"
            ' Opening totals are computed only when a start date exists; otherwise all four stay
            ' 0. Each "Do" bound is the day before the matching start date, and both "Od" bounds
            ' are null, so the procedure sums everything before the period. For example, a
            ' document range starting on the 1st of a month sums up to the last day of the
            ' previous month.
            If Not DatDokOd = "" Or Not DatNalOd = "" Then
                .Parameters.Clear()
                If SifOrgEd = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
                Else
                    ' SifOrgEd must be numeric here, since Convert.ToInt32 throws otherwise.
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt32(SifOrgEd)))
                End If
                If KoiOE = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", KoiOE))
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", SifArtikal))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", DBNull.Value))
                If DatNalOd <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", DateAdd(DateInterval.Day, -1, Convert.ToDateTime(DatNalOd))))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", DBNull.Value))
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", DBNull.Value))
                If DatDokOd <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", DateAdd(DateInterval.Day, -1, Convert.ToDateTime(DatDokOd))))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", DBNull.Value))
                End If
                If Komint = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", Komint))
                End If
                If wKomerc <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", Konv.ObjVoInt(wKomerc)))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", DBNull.Value))
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@SoDDV", wSoCen))
                .Parameters.Add(New SqlClient.SqlParameter("@SoPrenosnici", wPrikPren))
                ' The four outputs are declared as decimals with scale 4 and read back right after
                ' ExecuteNonQuery as the opening quantities and values.
                .Parameters.Add(New SqlClient.SqlParameter("@Vlez", SqlDbType.Decimal))
                .Parameters.Item("@Vlez").Value = DBNull.Value
                .Parameters.Item("@Vlez").Scale = 4
                .Parameters.Item("@Vlez").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@Izlez", SqlDbType.Decimal))
                .Parameters.Item("@Izlez").Value = DBNull.Value
                .Parameters.Item("@Izlez").Scale = 4
                .Parameters.Item("@Izlez").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@Vr_Vlez", SqlDbType.Decimal))
                .Parameters.Item("@Vr_Vlez").Value = DBNull.Value
                .Parameters.Item("@Vr_Vlez").Scale = 4
                .Parameters.Item("@Vr_Vlez").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@Vr_Izlez", SqlDbType.Decimal))
                .Parameters.Item("@Vr_Izlez").Value = DBNull.Value
                .Parameters.Item("@Vr_Izlez").Scale = 4
                .Parameters.Item("@Vr_Izlez").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                wKolicMagV = Convert.ToDecimal(.Parameters.Item("@Vlez").Value)
                wVrednMagV = Convert.ToDecimal(.Parameters.Item("@Vr_Vlez").Value)
                wKolicMagI = Convert.ToDecimal(.Parameters.Item("@Izlez").Value)
                wVrednMagI = Convert.ToDecimal(.Parameters.Item("@Vr_Izlez").Value)
            End If

            ' The same command object is reused. Clearing drops the opening-balance parameters
            ' before the full-range parameter set is built. This command, with these parameters,
            ' is later handed to the report through PostTekRep, so the report runs with exactly
            ' this set.
            .Parameters.Clear()
            .CommandText = "sp_stavr_kart_art"
            If SifOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))  'vo prasanje ova
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt32(SifOrgEd)))  'vo prasanje ova
            End If
            If KoiOE = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", KoiOE))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", SifArtikal))
            .Parameters.Add(New SqlClient.SqlParameter("@PrikZbFakt", wSoKomerc))
            ' Unlike the opening-balance call, the real range bounds are passed here unchanged.
            If DatNalOd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatNalOd)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", DBNull.Value))
            End If
            If DatNalDo <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", DBNull.Value))
            End If
            If DatDokOd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDokOd)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", DBNull.Value))
            End If
            If DatDokDo <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDo)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", DBNull.Value))
            End If
            If Komint = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", Komint))
            End If
            If wKomerc <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", Konv.ObjVoInt(wKomerc)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", DBNull.Value))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@SoPrenosnici", wPrikPren))

            .Parameters.Add(New SqlClient.SqlParameter("@LanvenexCena", SqlDbType.Decimal))
            .Parameters.Item("@LanvenexCena").Value = DBNull.Value
            .Parameters.Item("@LanvenexCena").Scale = 4
            .Parameters.Item("@LanvenexCena").Direction = ParameterDirection.Output

            ' Executed once here only to read @LanvenexCena.
            .ExecuteNonQuery()

            ' ObjVoDec is used because @LanvenexCena may come back DBNull.
            wSumRealProd = Konv.ObjVoDec(.Parameters.Item("@LanvenexCena").Value)
        End With

        ' This runs for every user, whatever DaliBeltebex is.
        If TekKorisnik.ProvPrivKoncept(Korisnik.PrivKoncept.NabavniCeni) = "N" Then
            ' Combined with the check at the top, a user without the privilege outside
            ' DaliBeltebex still gets the report, but the value from @LanvenexCena is replaced by
            ' 0.
            wSumRealProd = 0
        End If

        ' Header and description are trimmed so trailing line breaks from the builders above do
        ' not reach the title area.
        st = New IzvPreglMater(cmpReportName, ReportName, imeNaslov, wStr.Trim, wOpis.Trim)
        st.Text = imeNaslov
        st.OutPutNa = EkranPrinter
        ' cmdIzv must be fully parameterised before this call, because the report uses it as its
        ' main data source.
        st.PostTekRep(cmdIzv)

        ' Missing bounds fall back to Konv.DefDatum and today. The parameter names tell the report
        ' which command parameters hold the document range.
        If TekParam.FLXGAkt Then
            If DatDokOd <> "" Then
                st.FLXG_DatOd = Konv.ObjVoDate(DatDokOd)
            Else
                st.FLXG_DatOd = Konv.DefDatum
            End If

            If DatDokDo <> "" Then
                st.FLXG_DatDo = Konv.ObjVoDate(DatDokDo)
            Else
                st.FLXG_DatDo = Date.Today
            End If

            st.FLXG_ImeDatOd = "@Datum_Dok_Od"
            st.FLXG_ImeDatDo = "@Datum_Dok_Do"
        End If

        ' A separate command with the larger timeout keeps the RazlFin parameters apart from
        ' cmdIzv, which the report still holds.
        cmdlocal = New SqlClient.SqlCommand

        With cmdlocal
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            ' Takes the same unit, article and date filters as the card, plus the tax flag, and
            ' returns previous differences for inflow and outflow as outputs.
            .CommandText = "sp_stavr_RazlFin"

            If SifOrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))  'vo prasanje ova
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt32(SifOrgEd)))  'vo prasanje ova
            End If
            If KoiOE = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", KoiOE))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", SifArtikal))
            .Parameters.Add(New SqlClient.SqlParameter("@SoDanok", wSoCen))
            If DatNalOd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", Convert.ToDateTime(DatNalOd)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Od", DBNull.Value))
            End If
            If DatNalDo <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", Convert.ToDateTime(DatNalDo)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nal_Do", DBNull.Value))
            End If
            If DatDokOd <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatDokOd)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", DBNull.Value))
            End If
            If DatDokDo <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDokDo)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", DBNull.Value))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@PrethRazlVlez", SqlDbType.Decimal))
            .Parameters.Item("@PrethRazlVlez").Value = DBNull.Value
            .Parameters.Item("@PrethRazlVlez").Scale = 4
            .Parameters.Item("@PrethRazlVlez").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlClient.SqlParameter("@PrethRazlIzlez", SqlDbType.Decimal))
            .Parameters.Item("@PrethRazlIzlez").Value = DBNull.Value
            .Parameters.Item("@PrethRazlIzlez").Scale = 4
            .Parameters.Item("@PrethRazlIzlez").Direction = ParameterDirection.Output
            .ExecuteNonQuery()
            ' A null output means no previous difference and is treated as 0.
            If .Parameters.Item("@PrethRazlVlez").Value Is DBNull.Value Then
                wPrethRazlVlez = 0
            Else
                wPrethRazlVlez = Convert.ToDecimal(.Parameters.Item("@PrethRazlVlez").Value)
            End If

            If .Parameters.Item("@PrethRazlIzlez").Value Is DBNull.Value Then
                ' The outflow difference is stored in wVrednArtIzl and passed to KArtNabCeni in
                ' that argument position.
                wVrednArtIzl = 0
            Else
                wVrednArtIzl = Convert.ToDecimal(.Parameters.Item("@PrethRazlIzlez").Value)
            End If
        End With

        ' Under DaliBeltebex the printout switches to English and Latin title fonts.
        If TekParam.DaliBeltebex = "D" Then
            st.JazikZaPec = "EN"
            st.SetFontNaslovLat()
        End If
        If EkranPrinter <> "G" Then
            ' The differences sub-report uses cmdlocal as its data source and is attached for
            ' every output except "G".
            st.PostSubReport(cmdlocal, "sp_stavr_RazlFin")
        End If
        ' wSumStDanok and wSumStProd are still 0 here because nothing above changes them. The
        ' empty string and the flags are passed positionally, so the argument order must match
        ' KArtNabCeni.
        st.KArtNabCeni(wKolicMagV, wKolicMagI, wVrednMagV, wVrednMagI, wSumStDanok, wSumStProd, wSoCen, wSoKalk, wSoProdazna, wRastOpagj, "", sGOEOdluka, wPrethRazlVlez, wVrednArtIzl, kont, wSumRealProd)
        ' The array alternates field name and value. For example, "cKolicV" is paired with the
        ' opening inflow quantity, so the pairs must stay in name, value order.
        st.Startuvaj(New Object() {"cKolicV", wKolicMagV, "cKolicI", wKolicMagI, "cVrednV", wVrednMagV, "cVrednI", wVrednMagI}, "nab", Nothing, Nothing)

        ' For any other EkranPrinter value the form is not shown by this method.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            st.Show()
        End If

    End Sub

End Class
