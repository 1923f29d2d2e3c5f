' Shared subroutines that print work-order reports into an IzvPreglMater report window, each for
' one organisational unit and order number or, in one case, a date period. Each one reads settings
' from TekParam, builds stored-procedure commands on the shared connection cn, and passes them to
' the report. The order of calls is the same in all four: construct the report with layout, key
' and header texts; set Text and OutPutNa; pass the main command with PostTekRep; add subreports
' and option values; then call Startuvaj. Show is called only when EkranPrinter is "E" or "G".
' Some settings hand the work to a logo variant (PecRabNLogo, PecRabNOdStaRabNLogo) and return
' early, so none of the later report setup happens on that path.
Partial Public Class IzvMater

    ''' <summary>
    ''' Builds the full work-order printout: a main list of "T" rows, two lot-number subreports, a
    ''' "P" row subreport, the order header, fixed costs and the rows without semi-products.
    ''' </summary>
    Public Shared Sub PecRabNalZap(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal BrNal As String, _
                                   ByVal SifFixTros As String, _
                                   ByVal ZbPoArt As DaNe, ByVal PrikVredn As String, ByVal KojObr As TipObrazec, _
                                   ByVal OznObr As String, Optional ByVal OdServis As Boolean = False)

        ' Pom4 is reconfigured three times below, and each configuration is passed to
        ' PostSubReport before the next one replaces its text and parameters.
        Dim Pom1 As New SqlClient.SqlCommand
        Dim Pom2 As New SqlClient.SqlCommand
        Dim Pom3 As New SqlClient.SqlCommand
        Dim Pom4 As New SqlClient.SqlCommand
        Dim Pom5 As New SqlClient.SqlCommand

        Dim Rep As IzvPreglMater
        Dim i, UbBr As Integer
        Dim CijRN, Pos, ImeRep, SlikRN As String
        Dim KeyPar As String
        Dim KeyRep As String
        Dim NaslRep As String
        Dim potp As String

        Dim Polj() As String
        Dim GE As Greski

        Dim RazlCena, DaliSoRokKontr As String

        ' These are default names; the layout in ImeRep may be replaced further down by the
        ' ZbPoArt and ObrDef checks.
        ImeRep = "crRabNalog"
        KeyPar = "sp_RabNalDok_Zap"
        KeyRep = "sp_RabNalDok"

        ' The default title comes from a resource and is replaced by the document type's title
        ' when that lookup succeeds.
        NaslRep = UCase(resOpisi.GetStrRob("rt-rabnal"))
        CijRN = ""
        Pos = ""

        RazlCena = TekParam.ZemiStr("RNRazlCena")
        DaliSoRokKontr = TekParam.RokKontr

        Dim KojaFirma As String = TekParam.ZemiStr("KojaFirma").Trim

        Dim PretprPrikzCenaPrRN As String = TekParam.ZemiStr("PrikDatZatv_RN").Trim

        Dim PrPonBezDanok = "N"
        SlikRN = TekParam.ZemiStr("CijRabNal").Trim

        ' The signature flag starts as "D" and becomes "N" only when both lot-number queries
        ' report zero records.
        potp = "D"

        Dim KojaOEDaliOEX As String = TekParam.ZemiStr("OrgEdZaKalo").Trim
        Dim PrikolKG As String = TekParam.ZemiStr("PrikKolicKG_RN").Trim
        Dim PrKarakt As String = "N"

        Dim SifDok1 As SqlClient.SqlDataReader
        Dim SifDok2 As String = ""
        Dim ObrDef As String = ""
        Dim RNSoPolProizvZaPotrSur As String = TekParam.ZemiStr("RabNal_So_Polupr").Trim

        UbBr = 0

        ' An empty unit or order number shows a message and leaves before any database call.
        If OrgEd = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub

        ElseIf BrNal = "" Then
            Msg.Por("VnBrNal")
            Exit Sub
        End If

        ' A first, long-timeout call reads the order's document code so the document type can
        ' supply its form code and title. Any exception is swallowed, which leaves ObrDef empty
        ' and keeps the resource title.
        Try
            With Pom1
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutGolem()
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_RabNalDok_Zap"
                .Parameters.Clear()

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OERab", ObjVoInt(OrgEd)))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_RabN", ObjVoInt(BrNal)))
                .Parameters.Add(New SqlClient.SqlParameter("@Tip_RabStav", "T"))
                ' SifDok1 is still Nothing if an exception occurs before this line, so the Catch
                ' block checks it before closing.
                SifDok1 = .ExecuteReader
            End With

            ' Only the first row is read. With no rows SifDok2 stays "", and the type lookup then
            ' decides what ObrDef gets.
            If SifDok1.Read Then
                SifDok2 = ObjVoStr(SifDok1("Sifra_dok"))
            End If
            SifDok1.Close()

            Dim b As New BazaTipDok
            With b
                If .Podigni(SifDok2, PodigniOpcii.Postoecki, GE) Then
                    ObrDef = .Obrazec
                    NaslRep = .NaslovDok
                End If
            End With

        Catch ex As Exception
            If SifDok1 IsNot Nothing Then SifDok1.Close()
        End Try

        ' When Zemjod is "D", the picture setting is ignored unless the call comes from the
        ' service, so the standard report is produced.
        If TekParam.Zemjod = "D" Then
            If Not OdServis Then
                SlikRN = ""
            End If
        End If

        ' A non-empty picture setting sends printing to the logo variant, and this method stops.
        ' None of the layout, lot or subreport logic below applies then.
        If SlikRN.Trim <> "" Then
            PecRabNLogo(EkranPrinter, OrgEd, BrNal, 1, SlikRN, PrikVredn, KojObr)
            Exit Sub
        End If

        ' ObrDef is checked after ZbPoArt, so form "A" wins. For example, ZbPoArt = Da with ObrDef
        ' "A" gives crRabNalogArtArt.
        If ZbPoArt = DaNe.Da Then
            ImeRep = "crRabNalogZb"
        End If

        If ObrDef = "A" Then
            ImeRep = "crRabNalogArtArt"
        End If

        ' The Talija mask forces characteristics on and overrides the expiry-control setting with
        ' "CD".
        If TekParam.PosebniMaski = PosebniMaskiMozni.Talija Then
            PrKarakt = "D"
            DaliSoRokKontr = "CD"
        End If

        ' OrgEdZaKalo is a comma-separated list. If OrgEd equals one entry exactly (no trimming of
        ' entries), the variable becomes "D"; otherwise the raw list text is what PRNal receives.
        ' Example: "3,7" with OrgEd "7" gives "D", and with OrgEd "5" it stays "3,7".
        Polj = Microsoft.VisualBasic.Split(KojaOEDaliOEX, ",")
        If Polj Is Nothing = False Then
            For i = 0 To UBound(Polj)
                If OrgEd = Polj(i) Then
                    KojaOEDaliOEX = "D"
                    Exit For
                End If
            Next
        End If

        ' Pom1 is reused for the main report with the standard timeout. Parameters are cleared
        ' because the lookup call above already filled it.
        With Pom1

            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = KeyPar
            .Parameters.Clear()

            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OERab", ObjVoInt(OrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_RabN", ObjVoInt(BrNal)))
            .Parameters.Add(New SqlClient.SqlParameter("@Tip_RabStav", "T"))
            If KeyPar = "sp_RabNalDok_Zap" Then
                .Parameters.Add(New SqlClient.SqlParameter("@RabNal_So_Polupr", RNSoPolProizvZaPotrSur))
            End If
        End With

        ' CijRN and Pos are empty here, so this report has no extra header lines.
        Rep = New IzvPreglMater(ImeRep, KeyRep, NaslRep, CijRN, Pos)
        Rep.Text = NaslRep
        Rep.OutPutNa = EkranPrinter
        Rep.PostTekRep(Pom1)

        ' The lot-number procedure for "T" rows runs once here so its @KolkuZapisi output can be
        ' read. The same command is then attached as a subreport.
        With Pom4

            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_RabNalDok_LotBroevi_Zap"
            .Parameters.Clear()

            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OERab", ObjVoInt(OrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_RabN", ObjVoInt(BrNal)))
            .Parameters.Add(New SqlClient.SqlParameter("@Tip_RabStav", "T"))
            .Parameters.Add(New SqlClient.SqlParameter("@KolkuZapisi", SqlDbType.Float))

            .Parameters("@KolkuZapisi").Value = DBNull.Value
            .Parameters("@KolkuZapisi").Direction = ParameterDirection.Output

            .ExecuteNonQuery()
        End With

        Dim CntZapisiTip1 As Integer
        ' A NULL count is treated as zero records.
        If Pom4.Parameters("@KolkuZapisi").Value Is DBNull.Value Then
            CntZapisiTip1 = 0
        Else
            CntZapisiTip1 = ObjVoInt(Pom4.Parameters("@KolkuZapisi").Value)
        End If

        Rep.PostSubReport(Pom4, "sp_RabNalDok_LotBroevi")

        ' The second lot-number pass uses row type "P", and its count is read the same way.
        With Pom4

            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_RabNalDok_LotBroevi_Zap"
            .Parameters.Clear()

            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OERab", ObjVoInt(OrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_RabN", ObjVoInt(BrNal)))
            .Parameters.Add(New SqlClient.SqlParameter("@Tip_RabStav", "P"))
            .Parameters.Add(New SqlClient.SqlParameter("@KolkuZapisi", SqlDbType.Float))

            .Parameters("@KolkuZapisi").Value = DBNull.Value
            .Parameters("@KolkuZapisi").Direction = ParameterDirection.Output

            .ExecuteNonQuery()
        End With

        Dim CntZapisiTip2 As Integer
        If Pom4.Parameters("@KolkuZapisi").Value Is DBNull.Value Then
            CntZapisiTip2 = 0
        Else
            CntZapisiTip2 = ObjVoInt(Pom4.Parameters("@KolkuZapisi").Value)
        End If

        Rep.PostSubReport(Pom4, "sp_RabNalDok_LotBroevi1")

        If CntZapisiTip1 = 0 AndAlso CntZapisiTip2 = 0 Then
            potp = "N"
        End If

        ' The values passed to PRNal are the price-difference flag, the expiry-control mode, the
        ' fixed "N" no-tax flag, the closing-date display setting, the signature flag and the
        ' unit-list result.
        Rep.PRNal(RazlCena, DaliSoRokKontr, PrPonBezDanok, PretprPrikzCenaPrRN, potp, KojaOEDaliOEX)

        Rep.OznObr(OznObr)
        Rep.PrikCena(PrikVredn)

        ' The main procedure is attached again with row type "P" under the key KeyRep & "1", which
        ' is "sp_RabNalDok1". @PrikKolicKG is sent only when that setting is "D".
        With Pom4

            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = KeyPar
            .Parameters.Clear()

            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OERab", ObjVoInt(OrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_RabN", ObjVoInt(BrNal)))
            .Parameters.Add(New SqlClient.SqlParameter("@Tip_RabStav", "P"))
            If PrikolKG = "D" Then
                .Parameters.Add(New SqlClient.SqlParameter("@PrikKolicKG", PrikolKG))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@DajKarakteristiki", PrKarakt))
            .Parameters.Add(New SqlClient.SqlParameter("@RabNal_So_Polupr", RNSoPolProizvZaPotrSur))
        End With


        Rep.PostSubReport(Pom4, KeyRep & "1")


        ' Pom3 is executed first to obtain the @Sema_Fix output and is then attached as the header
        ' subreport. Its value feeds the fixed-cost query below.
        With Pom3

            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniRabNal_Zap"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OeRab", ObjVoInt(OrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_RabN", ObjVoInt(BrNal)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sema_Fix", SqlDbType.Float))
            .Parameters("@Sema_Fix").Value = DBNull.Value
            .Parameters("@Sema_Fix").Direction = ParameterDirection.Output
            .ExecuteNonQuery()
        End With


        Dim SifFix As Integer
        ' A NULL scheme becomes 0, and that 0 is still sent to sp_PodigniProizvTrosFix.
        If Pom3.Parameters("@Sema_Fix").Value Is DBNull.Value Then
            SifFix = 0
        Else
            SifFix = ObjVoInt(Pom3.Parameters("@Sema_Fix").Value)
        End If

        Rep.PostSubReport(Pom3, "sp_PodigniRabNal")

        With Pom2
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniProizvTrosFix"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Proiz_Sema", SifFix))

        End With

        Rep.PostSubReport(Pom2, "sp_PodigniProizvTrosFix")


        ' Rows of type "X" are executed to get the @BrRedici output. BrRedici then passes that row
        ' count to the report.
        With Pom5
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_RabNalDokBezPolupr_Zap"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OERab", ObjVoInt(OrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_RabN", ObjVoInt(BrNal)))
            .Parameters.Add(New SqlClient.SqlParameter("@Tip_RabStav", "X"))
            .Parameters.Add(New SqlClient.SqlParameter("@DajKarakteristiki", PrKarakt))

            .Parameters.Add(New SqlClient.SqlParameter("@BrRedici", SqlDbType.Float))
            .Parameters("@BrRedici").Value = DBNull.Value
            .Parameters("@BrRedici").Direction = ParameterDirection.Output

            .ExecuteNonQuery()

            UbBr = ObjVoInt(.Parameters("@BrRedici").Value)
        End With

        Rep.PostSubReport(Pom5, "sp_RabNalDokBezPolupr")
        Rep.BrRedici(UbBr)

        ' Startuvaj runs only after all subreports and option values are set.
        Rep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If

    End Sub


    ''' <summary>
    ''' Prints a work-order summary for a date range across three units: repro, finished goods and
    ''' scrap, each with its document type.
    ''' </summary>
    Public Shared Sub PecRabNalPeriod(ByVal EkranPrinter As String, _
                                     ByVal OrgEdR As String, ByVal TDR As String, ByVal OrgEdG As String, ByVal TDG As String, ByVal OrgEdS As String, ByVal TDS As String, _
                                     ByVal DatOd As String, ByVal DatDo As String, _
                                     ByVal SoDanok As DaNe, ByVal PrikVredn As DaNe)

        Dim Pom1 As New SqlClient.SqlCommand
        Dim IzvDok As IzvPreglMater

        Dim CijRN, Pos As String
        Dim KeyPar As String
        Dim KeyRep As String
        Dim NaslRep As String
        Dim ImeRep As String
        Dim GE As Greski
        Dim BazaOe As BazaOrgEd
        Dim PrSoDanok, PrPrikProiz As String


        KeyPar = "sp_RabNal_ZaPeriod"

        KeyRep = KeyPar
        ImeRep = "crRabNalogPer"
        NaslRep = "RABOTEN NALOG ZA PERIOD"
        CijRN = ""
        Pos = ""

        ' Both flags default to "D" and become "N" only when the matching DaNe argument is Ne.
        PrSoDanok = "D"
        PrPrikProiz = "D"

        If SoDanok = DaNe.Ne Then PrSoDanok = "N"
        If PrikVredn = DaNe.Ne Then PrPrikProiz = "N"
        ' One BazaOrgEd is used for two lookups. A unit line enters the header only when its
        ' lookup succeeds. When the repro lookup fails, CijRN starts with a line break. The
        ' finished-goods lines are always added, without the unit name.
        BazaOe = New BazaOrgEd
        If BazaOe.Podigni(OrgEdR, PodigniOpcii.Postoecki, GE) Then
            CijRN = "Org.ed. repro: " & OrgEdR & " " & BazaOe.ImeOE & vbCrLf & _
                    "Tip dok. repro: " & TDR
        End If
        CijRN = CijRN & vbCrLf & "Org.ed. gotov proizvod: " & OrgEdG & vbCrLf & _
                "Tip dok. gotov proizvod: " & TDG

        If BazaOe.Podigni(OrgEdS, PodigniOpcii.Postoecki, GE) Then
            Pos = "Org.ed. {kart: " & OrgEdS & " " & BazaOe.ImeOE & vbCrLf & _
                  "Tip dok. {kart: " & TDS
        End If
        ' DatOd and DatDo must be text that Convert.ToDateTime can parse; otherwise the exception
        ' leaves this method before the report is built. They are shown as dd/MM/yyyy.
        Pos = Pos & vbCrLf & "dok. od " & Convert.ToString(Format(Convert.ToDateTime(DatOd), "dd/MM/yyyy")) & " do " & Convert.ToString(Format(Convert.ToDateTime(DatDo), "dd/MM/yyyy"))

        If SoDanok = DaNe.Da Then
            Pos = Pos & vbCrLf & UCase(resOpisi.GetStrRob("p-sodanok")) & vbCrLf
        Else
            Pos = Pos & vbCrLf & UCase(resOpisi.GetStrRob("p-bezdanok")) & vbCrLf
        End If


        ' The value display setting is not sent to the procedure. It reaches the report only
        ' through PrikVredn after PostTekRep.
        With Pom1

            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = KeyPar
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OERepro", ObjVoInt(OrgEdR)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OEGotov", ObjVoInt(OrgEdG)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OESkart", ObjVoInt(OrgEdS)))
            .Parameters.Add(New SqlClient.SqlParameter("@TipDok_Repro", TDR))
            .Parameters.Add(New SqlClient.SqlParameter("@TipDok_Gotov", TDG))
            .Parameters.Add(New SqlClient.SqlParameter("@TipDok_Skart", TDS))
            .Parameters.Add(New SqlClient.SqlParameter("@SoDanok", PrSoDanok))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", _
                        Convert.ToDateTime(DatOd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", _
                        Convert.ToDateTime(DatDo)))

        End With

        IzvDok = New IzvPreglMater(ImeRep, KeyRep, NaslRep, CijRN, Pos)
        IzvDok.Text = NaslRep
        IzvDok.OutPutNa = EkranPrinter
        IzvDok.PostTekRep(Pom1)

        IzvDok.PrikVredn(PrPrikProiz)
        IzvDok.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IzvDok.Show()
        End If

    End Sub

    ''' <summary>
    ''' Prints the order from the stored order data with the form mark, using the landscape _BV
    ''' layout when DaliPelveLin is "D".
    ''' </summary>
    Public Shared Sub PecRabNalOdStaRabNal(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal BrNal As String, _
                                           ByVal OznakaObr As String, ByVal DaliZatv As String)

        Dim Pom1 As New SqlClient.SqlCommand
        Dim Rep As IzvPreglMater

        Dim CijRN, Pos As String
        Dim KeyPar As String
        Dim KeyRep As String
        Dim NaslRep As String
        Dim ImeRep As String
        Dim GE As Greski
        Dim DeviznaNarac As String
        Dim RabNalPrik As String

        ImeRep = "crRabNalogStaRabNal"

        KeyPar = "sp_RabNalDok_Od_StaRabNal"
        KeyRep = KeyPar
        NaslRep = "NALOG ZA PROIZVODSTVO BR"
        CijRN = ""
        Pos = ""

        ' Portrait is the default. Only the DaliPelveLin branch switches to landscape.
        Dim Orientaq As String = "P"
        DeviznaNarac = TekParam.ZemiStr("DevNar_Dekl").Trim
        RabNalPrik = TekParam.ZemiStr("RabN_Prik_Surov").Trim

        Dim OznAltKol As String = ""
        Dim PrikAltKol As String = ""

        ' The unit is loaded before BrNal is checked, so the alternate-quantity flag is read even
        ' when the order number turns out to be empty. PrikAltKol becomes "A" only when
        ' AltKolicDali is "D".
        If OrgEd = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub

        Else
            Dim b10 As New BazaOrgEd
            With b10
                If .Podigni(OrgEd, PodigniOpcii.Postoecki, GE) Then
                    OznAltKol = .AltKolicDali
                    If OznAltKol = "D" Then
                        PrikAltKol = "A"
                    End If
                End If
            End With

            If BrNal = "" Then
                Msg.Por("VnBrNal")
                Exit Sub

            End If
        End If


        ' The logo variant is chosen before the DaliPelveLin switch, so that switch has no effect
        ' when RabN_Prik_Surov is "D".
        If RabNalPrik = "D" Then
            PecRabNOdStaRabNLogo(EkranPrinter, OrgEd, BrNal, OznakaObr, DaliZatv)
            Exit Sub
        End If

        ' The DaliPelveLin variant changes layout and procedure together and switches to landscape;
        ' KeyRep must follow KeyPar.
        If TekParam.DaliPelveLin = "D" Then
            ImeRep = "crRabNalogStaRabNal_BV"

            KeyPar = "sp_RabNalDok_Od_StaRabNalBV"
            KeyRep = KeyPar
            Orientaq = "L"

        End If


        With Pom1

            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = KeyPar
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OERab", _
                        ObjVoInt(OrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_RabN", _
                            ObjVoInt(BrNal)))
        End With


        Rep = New IzvPreglMater(ImeRep, KeyRep, NaslRep, CijRN, Pos)
        Rep.Text = NaslRep
        Rep.OutPutNa = EkranPrinter
        ' The orientation is set before the main command is posted.
        Rep.Orientacija = Orientaq
        Rep.PostTekRep(Pom1)
        Rep.OznObr(OznakaObr)
        Rep.Prikazi(PrikAltKol)

        ' For foreign-currency orders the same Pom1 object, with the same procedure and
        ' parameters, is also attached under the subreport name sp_PodigniDeklArtZaDevNar.
        If DeviznaNarac.Trim = "D" Then
            Rep.PostSubReport(Pom1, "sp_PodigniDeklArtZaDevNar")

        End If


        Rep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If

    End Sub


    ''' <summary>
    ''' Prints the raw materials needed for an order by recipe. It can add stock from a second unit
    ''' or a unit group, a recipe filter, prices and grouping by article.
    ''' </summary>
    Public Shared Sub SurovZaRabNal(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal BrNal As String, _
                                    ByVal PrikCena As DaNe, ByVal OrgEd2 As String, ByVal OznObr As String, ByVal KontrSer As String, ByVal GrArt As Boolean,
                                    ByVal GrOrg As String)


        Dim Pom1 As New SqlClient.SqlCommand
        Dim Rep As IzvPreglMater

        Dim ImeRep, CijRN, Pos As String
        Dim KeyPar As String
        Dim KeyRep As String
        Dim NaslRep As String
        Dim GE As Greski
        Dim PomGrArtRN As Integer

        ImeRep = "crRabNalogSurov"
        KeyPar = "Sp_RabNal_SuroviniPoSostav"
        KeyRep = KeyPar
        NaslRep = "POTREBNI SUROVINI PO NALOG BR"
        CijRN = ""
        Pos = ""
        Dim PrikCen As String = "N"

        ' GrArt is compared with True, so PomGrArtRN is 1 for True and 0 for False. The report
        ' receives it through GrArt.
        Dim PrGrArtRN As Boolean = True
        PomGrArtRN = 0

        If OrgEd = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub

        ElseIf BrNal = "" Then
            Msg.Por("VnBrNal")
            Exit Sub
        End If


        If GrArt = PrGrArtRN Then
            PomGrArtRN = 1
        End If

        ' DaliPelveLin swaps the procedure and the layout together, so KeyRep must follow KeyPar.
        If TekParam.DaliPelveLin = "D" Then
            KeyPar = "Sp_RabNal_SuroviniPoSostavPelveLin"
            KeyRep = KeyPar
            ImeRep = "crRabNalogSurov_BV"
        End If


        ' The second-unit line goes into CijRN only when the lookup succeeds. An unknown OrgEd2 is
        ' still sent to the procedure, just without a header line.
        If OrgEd2 <> "" Then
            Dim BazaOe As New BazaOrgEd
            With BazaOe
                If .Podigni(OrgEd2, PodigniOpcii.Postoecki, GE) Then
                    CijRN = vbCrLf & "Org.ed.2 zaliha: " & OrgEd2 & " " & _
                                      .ImeOE
                End If
            End With
        End If

        ' This assignment replaces Pos instead of appending to it, and the recipe line is appended
        ' afterwards. If the group lookup fails, Pos holds only the recipe line.
        If GrOrg <> "" Then
            Dim b23 As New BazaGrOrg
            With b23
                If .Podigni(GrOrg, PodigniOpcii.Postoecki, GE) Then
                    Pos = vbCrLf & "Gr.org.ed. zaliha: " & GrOrg & " " & _
                                      .ImeGrOrg
                End If
            End With
        End If

        If KontrSer <> "" Then
            Pos = Pos & vbCrLf & "Receptura: " & KontrSer

        End If

        If PrikCena = DaNe.Da Then
            PrikCen = "D"
        End If

        With Pom1
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = KeyPar

            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OERab", _
                               ObjVoInt(OrgEd)))

            .Parameters.Add(New SqlClient.SqlParameter("@Broj_RabN", _
                               ObjVoInt(BrNal)))

            ' IIf evaluates both branches, so ObjVoInt(OrgEd2) is also called when OrgEd2 is
            ' empty. In that case its result is discarded and DBNull is sent.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OERab2", _
                               IIf(OrgEd2 = "", DBNull.Value, ObjVoInt(OrgEd2))))

            ' The DaliPelveLin procedure receives neither @KontrSer nor @Sif_GrOrg, though both
            ' still appear in the header.
            If TekParam.DaliPelveLin = "D" Then
                ' @Grupiran is always "N" in this variant, whatever GrArt is. Grouping then
                ' reaches only the report, through Rep.GrArt.
                .Parameters.Add(New SqlClient.SqlParameter("@Grupiran", "N"))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KontrSer", _
                                              IIf(KontrSer = "", DBNull.Value, KontrSer)))

                .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", _
                                                  IIf(GrOrg = "", DBNull.Value, GrOrg)))
            End If
        End With

        Rep = New IzvPreglMater(ImeRep, KeyRep, NaslRep, CijRN, Pos)
        ' gSifraOe is set before the main command is posted.
        Rep.gSifraOe = OrgEd
        Rep.Text = NaslRep
        Rep.OutPutNa = EkranPrinter
        Rep.PostTekRep(Pom1)
        Rep.PrikCena(PrikCen)
        Rep.OznObr(OznObr)
        Rep.GrArt(PomGrArtRN)
        Rep.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            Rep.Show()
        End If

    End Sub


End Class
