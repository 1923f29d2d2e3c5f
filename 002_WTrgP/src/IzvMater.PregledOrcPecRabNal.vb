' Shared report launchers that each build a stored-procedure SqlCommand on the shared connection
' cn, assemble header text and pass both to a new IzvPreglMater form. Each method follows the same
' order: add parameters, construct the form, set Text and OutPutNa, post the main command with
' PostTekRep, set any report-specific flags, then call Startuvaj. The form is shown only when the
' output code is E or G. PecRabNal also runs several procedures directly to read output values and
' the document type before posting them as subreports, and it can hand the whole job to
' PecRabNLogo instead.
Partial Public Class IzvMater

    ''' <summary>
    ''' Builds the ORC overview from sp_Pregled_ORC, filtered by an optional date range, buyer,
    ''' supplier and two organisational groups. NaGolemo chooses the wholesale or retail title and
    ''' the Podn flag, and ProcRazlPoNab chooses ProcPoNab; PreglORC receives both flags.
    ''' </summary>
    Public Shared Sub PregledOrc(ByVal EkranPrinter As String,
                             ByVal DatOd As String,
                                ByVal DatDo As String,
                                ByVal Kupuv As String,
                                ByVal Dobav As String,
                                ByVal GOrgEd1 As String,
                                ByVal GOrgEd2 As String,
                                ByVal NaGolemo As DaNe,
                                ByVal ProcRazlPoNab As DaNe)
        Dim sqlCmd As New SqlClient.SqlCommand
        Dim f As IzvPreglMater
        ' Pom and KojiKup start as Nothing, and VB string concatenation treats Nothing as empty,
        ' so the header lines below append correctly even when earlier lines are skipped.
        Dim Pom, Naslov As String, PoNab As String, Podn As String
        Dim KojiKup As String
        Dim Greska As Greski
        Dim Naziv As String
        Dim KorSP As String


        Naziv = "crPregledOrc"
        KorSP = "sp_Pregled_ORC"
        '----------------------------------------------------------------------
        Naslov = "PREGLED NA ORC NA GOLEMO"
        ' PoNab is the orientation code assigned to Orientacija; it is fixed at L and never
        ' changes in this method.
        PoNab = "L"
        Podn = "D"
        ' ProcPoNab is D by default and becomes P only when ProcRazlPoNab is Ne. Podn follows
        ' NaGolemo in the same way, using D or N.
        Dim ProcPoNab As String = "D"
        If ProcRazlPoNab = DaNe.Ne Then
            ProcPoNab = "P"
        End If
        If NaGolemo = DaNe.Ne Then
            Naslov = "PREGLED NA ORC NA MALO"
            Podn = "N"
        End If
        '--------------------------------------------------------------------------
        '----------------------------------------------------------------------------
        If DatOd <> "" Then
            ' The date line is built only when DatOd is set, and it converts DatDo as well, so a
            ' start date always comes with an end date here. Both are formatted as dd/MM/yyyy and
            ' the line ends with a break.
            Pom = "od " & Convert.ToString(Format(Convert.ToDateTime(DatOd), "dd/MM/yyyy")) & " do " & Convert.ToString(Format(Convert.ToDateTime(DatDo), "dd/MM/yyyy")) + vbCrLf
        End If
        '----------------------------------------------------------------------------
        If GOrgEd1 <> "" Then
            Dim pGodOrgEd1 As New BazaGrOrg
            ' A group code appears in the header only if Podigni finds an existing record. An
            ' unknown code still goes to the procedure as a filter, but it adds no header line.
            If pGodOrgEd1.Podigni(GOrgEd1, PodigniOpcii.Postoecki, Greska) = True Then
                Pom = Pom & "Na golemo: " & GOrgEd1 & " " & pGodOrgEd1.ImeGrOrg + vbCrLf
            End If
        End If
        '----------------------------------------------------------------------------
        If GOrgEd2 <> "" Then
            Dim pGodOrgEd2 As New BazaGrOrg
            If pGodOrgEd2.Podigni(GOrgEd2, PodigniOpcii.Postoecki, Greska) = True Then
                ' Unlike the wholesale line, this line has no trailing break, so it closes the Pom
                ' block.
                Pom = Pom & "Na malo: " & GOrgEd2 & " " & pGodOrgEd2.ImeGrOrg
            End If
        End If
        '----------------------------------------------------------------------------
        If Kupuv <> "" Then
            Dim pKomitent As New BazaKomint
            If pKomitent.Podigni(Kupuv, PodigniOpcii.Postoecki, Greska) = True Then
                ' Buyer and supplier lines go into KojiKup, a header string separate from Pom. The
                ' buyer line ends with a break, so the supplier line starts on its own row.
                KojiKup = "Kupuva~: " & Kupuv & " " & pKomitent.ImeKup & vbCrLf
            End If
        End If
        '----------------------------------------------------------------------------
        If Dobav <> "" Then
            Dim pKomitent As New BazaKomint
            If pKomitent.Podigni(Dobav, PodigniOpcii.Postoecki, Greska) = True Then
                KojiKup = KojiKup & "Dobavuva~: " & Dobav & " " & pKomitent.ImeKup
            End If
        End If
        '----------------------------------------------------------------------------
        With sqlCmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = KorSP
            ' Each optional filter is sent as DBNull when its string is empty, so the procedure
            ' receives a null rather than an empty code or an unparsable date.
            If DatOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Od", Convert.ToDateTime(DatOd)))
            End If
            If DatDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok_Do", Convert.ToDateTime(DatDo)))
            End If
            If Kupuv = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kupuv", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kupuv", Kupuv))
            End If
            If Dobav = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dobav", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dobav", Dobav))
            End If


            ' GOrgEd1 feeds the first sales-unit filter and GOrgEd2 the second, matching the Na
            ' golemo and Na malo header labels above.
            If GOrgEd1 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Prodazba1_KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Prodazba1_KoiOE", GOrgEd1))
            End If
            If GOrgEd2 = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Prodazba2_KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Prodazba2_KoiOE", GOrgEd2))
            End If
        End With
        '-----------------------------------------------------------------------------------
        f = New IzvPreglMater(Naziv, KorSP, Naslov, Pom, KojiKup)
        f.Text = Naslov
        f.OutPutNa = EkranPrinter
        f.Orientacija = PoNab
        ' The main command is posted before the ORC flags are set and before Startuvaj runs.
        f.PostTekRep(sqlCmd)
        f.PreglORC(Podn, ProcPoNab)
        f.Startuvaj()
        ' Only output codes E and G show the form. For any other code Startuvaj still runs, but
        ' the form is not shown.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            f.Show()
        End If
    End Sub
    ''' <summary>
    ''' Builds the count of bills for a price-list promotion from sp_Pregled_BrSmetki_Akcija,
    ''' filtered by date range and price-list type. The header shows the type number with
    ''' ImeCenovnik, then the date range.
    ''' </summary>
    Public Shared Sub PregledCenovnikAkcija(ByVal EkranPrinter As String,
                           ByVal DatOd As String,
                              ByVal DatDo As String,
                              ByVal tipCenovnik As Integer, ByVal ImeCenovnik As String)


        Dim sqlCmd As New SqlClient.SqlCommand
        Dim f As IzvPreglMater
        Dim Naslov, Parms As String
        Dim Pom As String = ""
        Dim ImePom As String
        Dim KorSP As String = "sp_Pregled_BrSmetki_Akcija"

        Naslov = "PREGLED BROJ SMETKI ZA AKCIJA(Cenovnik)"

        Dim PoNab As String = "L"

        ' Both dates are converted here with no empty check, so callers are expected to pass
        ' parseable dates. Convert.ToDateTime throws on an empty string. Example: type 3 with name
        ' Leto gives the first header line "3 Leto".
        Parms = tipCenovnik & " " & ImeCenovnik & vbCrLf & "od " & Convert.ToString(Format(Convert.ToDateTime(DatOd), "dd/MM/yyyy")) & " do " & Convert.ToString(Format(Convert.ToDateTime(DatDo), "dd/MM/yyyy")) + vbCrLf

        '----------------------------------------------------------------------------
        With sqlCmd
            .Connection = cn
            ' This report uses the TimeOutOgromen timeout rather than the TimeOutStd used by the
            ' other reports in this class.
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .CommandText = KorSP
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
            '-------------

            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TipC", tipCenovnik))

        End With

        ' Pom is an empty string, so the constructor's first argument is empty here, whereas the
        ' other methods pass a report name such as crPregledOrc.
        f = New IzvPreglMater(Pom, KorSP, Naslov, Parms, ImePom)
        f.Text = Naslov
        f.OutPutNa = EkranPrinter
        f.Orientacija = PoNab
        f.PostTekRep(sqlCmd)
        f.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            f.Show()
        End If

    End Sub


    ''' <summary>
    ''' Shows the stock state of a single article via sp_lanvenex_site_oe. An empty article code
    ''' stops with the VnArtikl message before any query runs.
    ''' </summary>
    Public Shared Sub SostArt(ByVal EkranPrinter As String,
                              ByVal SifArt As String)
        Dim sqlCmd As New SqlClient.SqlCommand
        Dim f As IzvPreglMater
        Dim Naslov As String
        Dim KojiArt, ImePom As String
        Dim Greska As Greski
        Dim Naziv As String
        Dim KorSP As String


        Naziv = "crSostojbaArt"
        KorSP = "sp_lanvenex_site_oe"
        '----------------------------------------------------------------------

        Naslov = "SOSTOJBA NA ARTIKL"

        '---------------------------------------------------------------------------
        KojiArt = "" : ImePom = ""
        If SifArt = "" Then
            Msg.Por("VnArtikl") : Exit Sub
        End If


        '-----------------------------------------------------------
        Dim pArt As New BazaArtikl
        ' If the article is not found, KojiArt stays empty, and the report still runs with the
        ' code as its only parameter.
        If pArt.Podigni(SifArt, PodigniOpcii.Postoecki, Greska) = True Then
            KojiArt = "Artikl: " & SifArt & " " & pArt.ImeArt
        End If
        '----------------------------------------------------------------------------
        With sqlCmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = KorSP
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art", SifArt))

        End With

        ' Orientacija is not assigned here, unlike the two reports above.
        f = New IzvPreglMater(Naziv, KorSP, Naslov, KojiArt, ImePom)
        f.Text = Naslov
        f.OutPutNa = EkranPrinter
        f.PostTekRep(sqlCmd)
        f.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            f.Show()
        End If
    End Sub

    ''' <summary>
    ''' Prints a work order identified by OrgEd and BrNal. It chooses the layout and main procedure
    ''' from the document type, the firm setting and the parameters. It then posts the main command,
    ''' six subreports and an optional phases subreport before starting the form. When a tax code
    ''' applies, it calls PecRabNLogo and returns instead.
    ''' </summary>
    Public Shared Sub PecRabNal(ByVal EkranPrinter As String,
                               ByVal OrgEd As String,
                            ByVal BrNal As String,
                            ByVal SifFixTros As String,
                            ByVal ZbPoArt As DaNe,
                            ByVal PrikVredn As String,
                            ByVal KojObr As TipObrazec,
                            ByVal OznObr As String,
                            Optional ByVal PoFazi As String = "N",
                            Optional ByVal OdServis As Boolean = False)
        ' In VB each name in this Dim gets its own New SqlCommand, so these five commands are
        ' separate objects.
        Dim sqlCmd, sqlCmd3, sqlCmd4, sqlCmd5, sqlCmd6 As New SqlClient.SqlCommand
        Dim f As IzvPreglMater
        Dim Pom, Naslov, Firma As String
        Dim KojoOE As String
        Dim Greska As Greski
        Dim Naziv As String
        Dim RazlCeni As String
        Dim KorSP As String
        Dim KorSPStav As String
        Dim PrikazNeracM As String
        Dim PrikazNeracM2 As String
        Dim OrgEdZaKalo As String
        Dim KojaOE() As String
        Dim BrElem, BrRedici As Integer
        Dim Broj As Integer
        Dim OrgEdSoObrM As String
        Dim PrikPovrVred As String
        Dim PrikKilogrami As String
        Dim PrikCDanok As String
        Dim KojiDanok As String
        Dim RokRealiz As String
        Dim KolkuZapisi1, KolkuZapisi2 As Integer
        Dim Obrazec, KojTipDok As String

        Naziv = "crRabNalog"
        KorSP = "sp_RabNalDok"
        KorSPStav = "sp_RabNalDok"
        '----------------------------------------------------------------------
        Naslov = UCase(resOpisi.GetStrRob("rt-rabnal"))
        Pom = "" : KojoOE = ""
        ' These defaults are read from TekParam settings once at the start; the branches below
        ' only override them.
        RazlCeni = TekParam.ZemiStr("RNRazlCena")
        RokRealiz = TekParam.RokKontr
        Firma = TekParam.ZemiStr("KojaFirma").Trim
        PrikazNeracM = TekParam.ZemiStr("PrikDatZatv_RN").Trim
        PrikPovrVred = "N"
        KojiDanok = TekParam.ZemiStr("CijRabNal").Trim
        PrikCDanok = "D"
        OrgEdZaKalo = TekParam.ZemiStr("OrgEdZaKalo").Trim
        PrikazNeracM2 = TekParam.ZemiStr("PrikKolicKG_RN").Trim
        PrikKilogrami = "N"
        KojTipDok = ""
        Obrazec = ""
        OrgEdSoObrM = TekParam.ZemiStr("RabNal_So_Polupr").Trim
        BrRedici = 0
        Dim PonudenaCena As String = TekParam.ZemiStr("DaliDanokVoPecRabNalog").Trim
        '-----------------------------------------------------------
        If OrgEd = "" Then
            Msg.Por("VnOrgEd") : Exit Sub
        End If
        If BrNal = "" Then
            Msg.Por("VnBrNal") : Exit Sub
        End If
        Dim Greska1 As Greski

        ' The DaliDanokVoPecRabNalog setting is narrowed per unit: D survives only for a retail
        ' unit (GM M) whose prices include tax. If the unit lookup fails, the value stays D.
        If PonudenaCena = "D" Then
            Dim pOE As New BazaOrgEd
            If pOE.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska1) = True Then
                If pOE.GM = "M" AndAlso pOE.CeniSoDanok = "D" Then
                    PonudenaCena = "D"
                Else
                    PonudenaCena = "N"
                End If
            End If
        End If
        Dim pDokStav As SqlClient.SqlDataReader = Nothing
        '---------------------------------------------------------------------
        Try
            ' A preliminary call to the main procedure with row type T reads the document type
            ' code from the first row. The reader is closed before the type lookup runs.
            With sqlCmd
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutGolem
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_RabNalDok"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OERab", Konv.ObjVoInt(OrgEd)))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_RabN", Konv.ObjVoInt(BrNal)))
                .Parameters.Add(New SqlClient.SqlParameter("@Tip_RabStav", "T"))
                pDokStav = .ExecuteReader
            End With
            If pDokStav.Read Then
                KojTipDok = Konv.ObjVoStr(pDokStav.Item("Sifra_dok"))
            End If
            pDokStav.Close()
            Dim pTipDok As New BazaTipDok
            ' A known type replaces Naslov with its document title and supplies Obrazec. On any
            ' exception, both keep their defaults (the resource title and an empty string) and
            ' printing continues with the default layout.
            If pTipDok.Podigni(KojTipDok, PodigniOpcii.Postoecki, Greska) = True Then
                Obrazec = pTipDok.Obrazec : Naslov = pTipDok.NaslovDok
            End If
        Catch ex As Exception
            If pDokStav IsNot Nothing Then pDokStav.Close()
        End Try
        '--------------------------------------------------------------------

        If TekParam.Zemjod = "D" AndAlso Not OdServis Then
            KojiDanok = ""
        End If

        '---------------NOV Report za procesno proizvodstvo----------
        If KojiDanok.Trim <> "" Then
            ' Any non-empty tax code passes the order, the literal 1, the tax code, PrikVredn and
            ' KojObr to PecRabNLogo and returns, so none of the layout choices below apply.
            PecRabNLogo(EkranPrinter, OrgEd, BrNal, 1, KojiDanok, PrikVredn, KojObr) : Exit Sub
        End If
        '------------------------------------------------------------
        If Firma = "ALMA" Then
            PrikPovrVred = "D"
        ElseIf Firma = "LANRAVAN" Then
            Naziv = "crRabNalogLANRAVAN"
            KorSP = "sp_RabNalDok_Lanravan"
        ElseIf Firma = "BELNOTRA" Then
            Naziv = "crRabNalogBELNOTRA"
            KorSP = "sp_RabNalDok_Lanravan"
        End If

        ' Order matters: ZbPoArt overrides the firm layout, and Obrazec "A" overrides both. KorSP
        ' is left unchanged, so LANRAVAN with Obrazec "A" uses crRabNalogArtArt but still
        ' sp_RabNalDok_Lanravan.
        If ZbPoArt = DaNe.Da Then Naziv = "crRabNalogZb"
        If Obrazec = "A" Then
            Naziv = "crRabNalogArtArt"
        End If
        ' Under the Talija mask, characteristics are requested through @DajKarakteristiki on two
        ' subreports, and RokRealiz is replaced with CD.
        If TekParam.PosebniMaski = PosebniMaskiMozni.Talija Then
            PrikKilogrami = "D"

            RokRealiz = "CD"
        End If
        ' OrgEdZaKalo starts as a comma list from settings and becomes D only when OrgEd equals
        ' one element exactly. Elements are not trimmed, so with the list "5, 7" unit 7 does not
        ' match, because that element is " 7". With no match, PRNal receives the raw list string.
        KojaOE = Split(OrgEdZaKalo, ",")
        If KojaOE Is Nothing = False Then

            BrElem = UBound(KojaOE)
            For Broj = 0 To BrElem
                If OrgEd = KojaOE(Broj) Then
                    OrgEdZaKalo = "D"
                    Exit For
                End If
            Next
        End If
        '----------------------------------------------------------------------------
        With sqlCmd
            ' sqlCmd is reused from the document-type read. Parameters.Clear drops the earlier set
            ' before the main parameters are rebuilt.
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = KorSP
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OERab", Konv.ObjVoInt(OrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_RabN", Konv.ObjVoInt(BrNal)))
            .Parameters.Add(New SqlClient.SqlParameter("@Tip_RabStav", "T"))
            ' Only the default procedure takes @RabNal_So_Polupr; the Lanravan procedure is called
            ' without it.
            If KorSP = "sp_RabNalDok" Then
                .Parameters.Add(New SqlClient.SqlParameter("@RabNal_So_Polupr", OrgEdSoObrM))
            End If
        End With

        ' Pom and KojoOE are both still empty here, so the form receives no extra header text.
        f = New IzvPreglMater(Naziv, KorSP, Naslov, Pom, KojoOE)
        f.Text = Naslov
        f.OutPutNa = EkranPrinter
        f.PostTekRep(sqlCmd)

        With sqlCmd3
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_RabNalDok_LotBroevi"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OERab", Konv.ObjVoInt(OrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_RabN", Konv.ObjVoInt(BrNal)))
            .Parameters.Add(New SqlClient.SqlParameter("@Tip_RabStav", "T"))
            ' The lot-number procedure is executed directly to read its row count from the
            ' @KolkuZapisi output. A null output counts as 0.
            .Parameters.Add(New SqlClient.SqlParameter("@KolkuZapisi", SqlDbType.Int))
            .Parameters("@KolkuZapisi").Value = DBNull.Value
            .Parameters("@KolkuZapisi").Direction = ParameterDirection.Output
            .ExecuteNonQuery()
            If .Parameters("@KolkuZapisi").Value Is DBNull.Value Then
                KolkuZapisi1 = 0
            Else
                KolkuZapisi1 = Konv.ObjVoInt(.Parameters("@KolkuZapisi").Value)
            End If
        End With
        f.PostSubReport(sqlCmd3, "sp_RabNalDok_LotBroevi")
        ' The same command object is cleared and rebuilt for row type P, and it is posted under
        ' the name sp_RabNalDok_LotBroevi1.
        With sqlCmd3
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_RabNalDok_LotBroevi"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OERab", Konv.ObjVoInt(OrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_RabN", Konv.ObjVoInt(BrNal)))
            .Parameters.Add(New SqlClient.SqlParameter("@Tip_RabStav", "P"))
            .Parameters.Add(New SqlClient.SqlParameter("@KolkuZapisi", SqlDbType.Int))
            .Parameters("@KolkuZapisi").Value = DBNull.Value
            .Parameters("@KolkuZapisi").Direction = ParameterDirection.Output
            .ExecuteNonQuery()
            If .Parameters("@KolkuZapisi").Value Is DBNull.Value Then
                KolkuZapisi2 = 0
            Else
                KolkuZapisi2 = Konv.ObjVoInt(.Parameters("@KolkuZapisi").Value)
            End If
        End With
        f.PostSubReport(sqlCmd3, "sp_RabNalDok_LotBroevi1")
        ' When neither row type T nor P has lot rows, PrikCDanok becomes N before it reaches
        ' PRNal. A single lot row of either type keeps it D.
        If KolkuZapisi1 = 0 AndAlso KolkuZapisi2 = 0 Then
            PrikCDanok = "N"
        End If
        '-----------------------------------------------------------------------------

        f.PRNal(RazlCeni, RokRealiz, PrikPovrVred, PrikazNeracM, PrikCDanok, OrgEdZaKalo)
        f.OznObr(OznObr)
        f.PrikCena(PrikVredn)

        With sqlCmd3
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            ' KorSPStav is always sp_RabNalDok, even when the main command uses the Lanravan
            ' procedure. Its subreport name gets a trailing 1.
            .CommandText = KorSPStav
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OERab", Konv.ObjVoInt(OrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_RabN", Konv.ObjVoInt(BrNal)))
            .Parameters.Add(New SqlClient.SqlParameter("@Tip_RabStav", "P"))

            ' @PrikKolicKG is added only when the setting is D; otherwise the parameter is
            ' omitted.
            If PrikazNeracM2 = "D" Then
                .Parameters.Add(New SqlClient.SqlParameter("@PrikKolicKG", PrikazNeracM2))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@DajKarakteristiki", PrikKilogrami))
            .Parameters.Add(New SqlClient.SqlParameter("@RabNal_So_Polupr", OrgEdSoObrM))
        End With
        f.PostSubReport(sqlCmd3, KorSPStav & "1")
        Dim Proiz_Sema As Integer
        With sqlCmd5
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            ' This procedure is executed directly to read @Sema_Fix, which selects the rows of the
            ' fixed-cost subreport below. A null output becomes 0 and is still passed on.
            .CommandText = "sp_PodigniRabNal"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OeRab", Konv.ObjVoInt(OrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_RabN", Konv.ObjVoInt(BrNal)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sema_Fix", SqlDbType.Int))
            .Parameters("@Sema_Fix").Value = DBNull.Value
            .Parameters("@Sema_Fix").Direction = ParameterDirection.Output
            .ExecuteNonQuery()
            If .Parameters("@Sema_Fix").Value Is DBNull.Value Then
                Proiz_Sema = 0
            Else
                Proiz_Sema = Konv.ObjVoInt(.Parameters("@Sema_Fix").Value)
            End If
        End With
        f.PostSubReport(sqlCmd5, "sp_PodigniRabNal")
        With sqlCmd4
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniProizvTrosFix"
            .Parameters.Clear()
            ' sqlCmd4 is not executed here; it is only posted with the scheme number read above.
            .Parameters.Add(New SqlClient.SqlParameter("@Proiz_Sema", Proiz_Sema))
        End With
        f.PostSubReport(sqlCmd4, "sp_PodigniProizvTrosFix")

        '----------------------------------------------------------------------------
        With sqlCmd6
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_RabNalDokBezPolupr"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OERab", Konv.ObjVoInt(OrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_RabN", Konv.ObjVoInt(BrNal)))
            .Parameters.Add(New SqlClient.SqlParameter("@Tip_RabStav", "X"))
            .Parameters.Add(New SqlClient.SqlParameter("@DajKarakteristiki", PrikKilogrami))
            .Parameters.Add(New SqlClient.SqlParameter("@BrRedici", SqlDbType.Int))
            .Parameters("@BrRedici").Value = DBNull.Value
            .Parameters("@BrRedici").Direction = ParameterDirection.Output
            .ExecuteNonQuery()
            ' The row count comes from the output of the row-type X procedure and reaches the form
            ' through BrRedici after that subreport is posted.
            BrRedici = Konv.ObjVoInt(.Parameters("@BrRedici").Value)
        End With
        f.PostSubReport(sqlCmd6, "sp_RabNalDokBezPolupr")
        f.BrRedici(BrRedici)
        ' Tax-inclusive price display is configured only for the default layout names. The firm,
        ' summary and per-article layouts skip it.
        If Naziv = "crRabNalog" OrElse Naziv = "crRabNalogZIK" Then
            f.PrikCenaSoDanok(PonudenaCena)
        End If
        Dim sqlCmd7 As New SqlClient.SqlCommand
        ' The phases subreport is added only for the LANRAVAN and BELNOTRA layouts. If ZbPoArt or
        ' Obrazec replaced Naziv above, those firms get no phases section.
        If TekParam.RN_SoPProces = "D" Then
            If Naziv = "crRabNalogLANRAVAN" OrElse Naziv = "crRabNalogBELNOTRA" Then
                With sqlCmd7
                    .Connection = cn
                    .CommandTimeout = TekOpc.TimeOutStd
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_PreglRabNalPoFazi"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
                    .Parameters.Add(New SqlClient.SqlParameter("@BrojRabN", Konv.ObjVoInt(BrNal)))
                End With
                f.PostSubReport(sqlCmd7, "sp_PreglRabNalPoFazi")
                ' PoFazi is N when the caller omits it.
                f.PoFazi(PoFazi)
            End If
        End If

        '----------------------------------------------------------------------
        f.Startuvaj()
        ' As in the other reports, the form is shown only for output codes E and G.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            f.Show()
        End If
    End Sub

End Class
