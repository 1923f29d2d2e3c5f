' Builds and outputs a cash receipt or payout document for a chosen journal and document-number
' range. KasaPrimi checks its inputs, then picks a stored procedure: sp_Pregl_AnFinDok for
' analytic documents, otherwise sp_Pregl_Kasov. It opens a reader on that procedure and chooses
' one of three outputs from the draft_kasaprimi parameter and EkranPrinter. Mode "C" sends the
' first row to an external program through Shell. Mode "D" prints the first row line by line on a
' draft printer. Otherwise it builds an IzvPreglFin report, which receives the same command Kom
' after the reader has been closed.
Partial Public Class IzvFin

#Region "IP3"
    Public Shared Sub KasaPrimi(ByVal EkranPrinter As String, ByVal SifNal As String _
   , ByVal BrDok As String, ByVal BrDokDo As String, ByVal Kasa As String, ByVal PoAnFinDok As DaNe _
    , ByVal OrgEd As String, ByVal KasaStrana As Integer _
    , ByVal TipBlag As String)
        ' Stays True and is only compared with pian.PraznaTabela, so an empty report result ends
        ' the method before any output.
        Dim PraznaTabela As Boolean = True
        Dim Drn As String
        Dim Org As String
        Dim KasaFormat As String
        Dim MatVal As String
        Dim Kom As New SqlClient.SqlCommand
        Dim pian As IzvPreglFin
        Dim Rb1 As String
        Dim Rb2 As String
        Dim prm2 As String
        Dim NazRob As String
        Dim RepName As String
        Dim SqlS As String
        Dim Bu_Sp As String
        Dim GreskaBuPrai As Greski
        Dim bt As BazaTipDok
        Dim DraftFaktOdg As String
        Dim Psp As SqlClient.SqlDataReader
        RepName = "crKasaPrimi"
        ' SqlS is the name passed to IzvPreglFin and its KasaPrimi. Bu_Sp is the procedure
        ' actually executed on Kom, and it switches to sp_Pregl_AnFinDok when PoAnFinDok is Da.
        SqlS = "sp_Pregl_Kasov"
        '---------------
        Bu_Sp = "sp_Pregl_Kasov"
        '---------------
        NazRob = resOpisi.GetStrRob("rt-kasaprimi").ToUpper

        Rb1 = ""
        Rb2 = ""
        '------------------------------------
        DraftFaktOdg = TekParam.ZemiStr("draft_kasaprimi")
        Org = TekParam.ZemiStr("CijaFakt")
        '------------------------------------
        KasaFormat = TekParam.ZemiStr("KasaFormat") '& matriceni ili vo draft
        '-------------
        MatVal = "DEN" 'valutata za servisot e samo vo denari
        '---------------
        prm2 = TekParam.ZemiStr("KasaPrimi_PrikKto")
        '---------------------------------
        If SifNal = "" Then
            Msg.Por("VnSifNal") '"Nema vnesena priznanicata. Procesirajte pak" 
            Exit Sub
        End If
        '---------------------------------
        If BrDok = "" OrElse BrDokDo = "" Then
            Msg.Por("VnBrDok") ' "Nema vneseno broj na dokument. Procesirajte pak"  
            Exit Sub
        End If
        '---------------------------------
        If OrgEd = "" Then
            ' OrgEd is required only here because only the analytic branch sends @Sifra_Oe.
            If PoAnFinDok = DaNe.Da Then
                Msg.Por("VnOrgEd") '"Nema vnesena organizaciona edinica. Procesirajte pak" 
                Exit Sub
            End If
        End If
        '---------------------
        ' samo za kasaispl
        If Kasa = "I" Then
            NazRob = resOpisi.GetStrRob("rt-kasaispl").ToUpper
        End If
        ' samo za kasaprim
        '- ako PoAnFinDok e DaNe.Da(nema Priznanica!!!) 
        If PoAnFinDok = DaNe.Da Then
            bt = New BazaTipDok
            ' If the document type loads, the title becomes its heading plus the "fa-br" text;
            ' otherwise the earlier receipt or payout title stays.
            If bt.Podigni(SifNal, PodigniOpcii.Postoecki, GreskaBuPrai) Then
                NazRob = bt.NaslovDok & " " & resOpisi.GetStrRob("fa-br").ToLower
            End If
            Bu_Sp = "sp_Pregl_AnFinDok"
        End If
        '======================================
        With Kom
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = Bu_Sp
            If PoAnFinDok = DaNe.Da Then
                ' The two procedures take different parameters. Only the cash procedure receives
                ' @Sifra_Nal and @Broj_DokDo, and @TipBlag is left out entirely when TipBlag is
                ' blank.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Konv.ObjVoInt(SifNal)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", Konv.ObjVoInt(OrgEd)))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", Konv.ObjVoInt(SifNal)))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_DokDo", Konv.ObjVoInt(BrDokDo)))
                If TipBlag.Trim <> "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@TipBlag", TipBlag))
                End If
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Konv.ObjVoInt(BrDok)))
            .Parameters.Add(New SqlClient.SqlParameter("@P_I", Kasa))
            ' The reader is opened before the Try, and everything that reads it sits inside the
            ' Try so that a failure still closes it.
            Psp = .ExecuteReader
        End With
        Try
        '===============================================FASTA
        If DraftFaktOdg = "C" AndAlso EkranPrinter = "P" Then  ' ako e C e vo fasta
            Dim Lice As String
            Dim Dolzi As Decimal
            Dim KtoAn As String
            Dim KP As String
            Dim BrDokKase As String
            Dim Opis As String
            Dim Dat As String
            Dim OpisZaK As String
            Dim KtoOsnov As String
            Dim SMesto As String
            Dim Str() As String
            With Psp
                If .Read Then
                    BrDokKase = Konv.ObjVoStr(Psp.Item("Broj_Nal")).Trim
                    KtoAn = Konv.ObjVoStr(Psp.Item("Kto_Anal")).Trim
                    KtoOsnov = Konv.ObjVoStr(Psp.Item("Kto_Osnovica")).Trim
                    KP = Konv.ObjVoStr(Psp.Item("Sifra_Kup")).Trim
                    If Konv.ObjVoStr(Psp.Item("Lice")).Trim <> "" Then
                        Lice = Konv.ObjVoStr(Psp.Item("Lice")).Trim
                    Else
                        Lice = Konv.ObjVoStr(Psp.Item("ImeKup")).Trim
                    End If
                    SMesto = Konv.ObjVoStr(Psp.Item("SMesto")).Trim
                    ' The credit amount wins when it is nonzero. For example, Pobaruva 0 and Dolzi
                    ' 1500 give 1500.
                    If Konv.ObjVoDec(Psp.Item("Pobaruva")) <> 0 Then
                        Dolzi = Konv.ObjVoDec(Psp.Item("Pobaruva"))
                    Else
                        Dolzi = Konv.ObjVoDec(Psp.Item("Dolzi"))
                    End If
                    Opis = Konv.ObjVoStr(Psp.Item("Opis")).Trim
                    OpisZaK = Konv.ObjVoStr(Psp.Item("Opis2")).Trim
                    ' A null Dod_Datum makes Convert.ToDateTime throw, which the Catch handles by
                    ' closing the reader and rethrowing.
                    Dat = Format(Convert.ToDateTime(Psp.Item("Dod_Datum")), "dd/MM/yyyy")
                    Drn = "c:\kas2\kaspi c:\kas2\ "
                    ' The command line is the path text followed by each field wrapped by SoNav,
                    ' separated by single spaces, in this fixed order.
                    Str = New String() {Drn, SoNav(BrDok), " ", SoNav(SifNal), " ", SoNav(BrDokKase), " ", SoNav(KtoAn), " ", SoNav(KP), " " _
                    , SoNav(Kasa), " ", SoNav(Lice), " ", SoNav(SMesto), " ", SoNav(Dolzi.ToString), " ", SoNav(Opis), " ", SoNav(OpisZaK), " ", SoNav(Dat)}
                    Drn = String.Concat(Str)
                    ' Waits up to 5000 ms for the program, running minimized without focus. The
                    ' reader is then closed and the report is skipped.
                    Shell(Drn, AppWinStyle.MinimizedNoFocus, True, 5000)
                End If
            End With
            Psp.Close()
            Exit Sub
        End If
        '======================================
        pian = New IzvPreglFin(RepName, SqlS, NazRob, Rb1, Rb2)
        '===============================================DRAFT
        ' ako ima draft prnt To 
        If DraftFaktOdg = "D" AndAlso EkranPrinter = "P" Then
            ' Marks the report object as draft-printed; later, Startuvaj is skipped for this same
            ' mode and printer combination.
            pian.DraftDali = True
            Dim PrnDrn As String
            Dim Prnt As String
            Dim BrDokKase As String
            Dim Dolzi As Decimal
            Dim Lice As String
            Dim SMesto As String
            Dim Opis As String
            Dim OpisZaK As String
            Dim KtoOsnov As String
            Dim SumaSB As String
            Dim Dat As String
            Dim FFontSize As Short
            Dim NeFFontSize As Short
            Dim Drafp As PrnDraft.DraftPrn

            If Psp.Read Then
                ' The cash printer setting is used first, and the receipt printer is the fallback
                ' when it is blank.
                Prnt = Konv.ObjVoStr(Zemi.KasaPrimiPrn)
                If Prnt.Trim = "" Then
                    Prnt = Zemi.SmetkaPrn
                End If
                FFontSize = Konv.TxtVoInt16(Zemi.DraftFaktVis)
                NeFFontSize = Konv.TxtVoInt16(Zemi.DraftFaktSir)
                Drafp = New PrnDraft.DraftPrnClass
                With Drafp
                    PrnDrn = TekParam.ImePret
                    .PostaviPrinter(Prnt, FFontSize, NeFFontSize)
                    .PostaviNeDraftFont(TekProm.fontTek, 11)
                    If PrnDrn.Trim <> "" Then
                        .PecatiRed(4, PrnDrn)
                    End If
                    .PostaviNeDraftFont(TekProm.fontTek, 14)

                    '---------------------
                    With Psp
                        KtoOsnov = Konv.ObjVoStr(.Item("Kto_Osnovica")).Trim
                        ' Despite its name, BrDokKase here holds the analytic account, followed by
                        ' the base account after three spaces when one exists.
                        BrDokKase = Konv.ObjVoStr(.Item("Kto_Anal")).Trim
                        If KtoOsnov <> "" Then
                            BrDokKase = BrDokKase & "   " & KtoOsnov
                        End If
                        If Konv.ObjVoStr(.Item("Lice")).Trim <> "" Then
                            Lice = "OD: " & Konv.ObjVoStr(.Item("Lice")).Trim
                        Else
                            Lice = "OD: " & Konv.ObjVoStr(.Item("ImeKup")).Trim
                        End If
                        SMesto = "Od gr.(s.): " & Konv.ObjVoStr(.Item("SMesto"))

                        ' An empty KojaVal means local-currency amounts. Otherwise the
                        ' foreign-currency columns are used, and MatVal becomes the currency name
                        ' from ImeVal.
                        If Konv.ObjVoStr(.Item("KojaVal")) = "" Then
                            If Konv.ObjVoDec(.Item("Pobaruva")) <> 0 Then
                                Dolzi = Konv.ObjVoDec(.Item("Pobaruva"))
                            Else
                                Dolzi = Konv.ObjVoDec(.Item("Dolzi"))
                            End If
                        Else
                            If Konv.ObjVoDec(.Item("Dev_Pobar")) <> 0 Then
                                Dolzi = Konv.ObjVoDec(.Item("Dev_Pobar"))
                            Else
                                Dolzi = Konv.ObjVoDec(.Item("Dev_Dolzi"))
                            End If
                            MatVal = Konv.ObjVoStr(.Item("ImeVal")).Trim
                        End If
                        ' The amount in words contains "denari", which is replaced by the foreign
                        ' currency name. For example, MatVal "EUR" turns "denari" into "EUR".
                        SumaSB = UnvFunkcii.IznosSoBukvi(Dolzi)
                        If MatVal <> "DEN" Then
                            SumaSB = Replace(SumaSB, "denari", MatVal).Trim
                        End If
                        Opis = Konv.ObjVoStr(.Item("Opis"))
                        OpisZaK = Konv.ObjVoStr(.Item("Opis2"))
                        Dat = Format(Convert.ToDateTime(.Item("Dod_Datum")), "dd/MM/yyyy")
                    End With
                    '-------------- 
                    If prm2 = "D" Then
                        .PecatiRed(40, NazRob & SifNal & "/" & BrDok & "   " & Konv.ObjVoStr(Psp.Item("Sifra_Oe")) & "    " & BrDokKase.Trim)
                    Else
                        .PecatiRed(40, NazRob & SifNal & "/" & BrDok & "   " & Konv.ObjVoStr(Psp.Item("Sifra_Oe")))
                    End If

                    .PostaviNeDraftFont(TekProm.fontTek, 11)
                    .SkokniRed()

                    .PecatiRed(10, Lice)
                    .SkokniRed()
                    .PecatiRed(10, SMesto)
                    .SkokniRed()
                    .PostaviNeDraftFont(TekProm.fontTek, 12)
                    ' The format groups thousands, so 1500 prints as "1,500.00".
                    .PecatiRed(10, "Suma " & MatVal & ": " & Format(Dolzi, "#,###,###0.00"))
                    .PostaviNeDraftFont(TekProm.fontTek, 11)
                    .PecatiRed(10, "So bukvi: " & SumaSB)
                    .SkokniRed()
                    If Opis.Trim <> "" Then
                        .PecatiRed(10, "Na smetka: " & Opis)
                        .SkokniRed()
                    End If
                    If OpisZaK.Trim <> "" Then
                        .PecatiRed(10, "Za: " & OpisZaK)
                        .SkokniRed()
                    End If
                    .PecatiRed(10, "Datum: " & Dat)
                    .SkokniRed()
                    .SkokniRed()
                    .PostaviNeDraftFont(TekProm.fontTek, 11)
                    .PecatiRed(10, "___________________                                    ___________________")
                    ' The left signature label depends on direction: payouts (Kasa "I") print
                    ' PRIMIL, everything else UPLATIL.
                    If Kasa = "I" Then
                        .PecatiRed(10, "        PRIMIL                                                          KASIER")
                    Else
                        .PecatiRed(10, "       UPLATIL                                                          KASIER")
                    End If
                    '----------------
                    .ZavrsiPrinter(0, "")
                    Application.DoEvents()
                End With
            End If
        Else
            pian.DraftDali = False
        End If
        Catch
            Psp.Close()
            Throw
        End Try
        ' On the normal path the reader is closed here, before Kom is handed to PostTekRep.
        Psp.Close()
        '=================
        pian.Text = NazRob
        pian.OutPutNa = EkranPrinter
        ' A5 landscape is used when CijaFakt equals this fixed code or KasaFormat is "A5";
        ' otherwise the report keeps its own defaults.
        If Org.Trim = "CALNOREL" OrElse KasaFormat = "A5" Then
            pian.PaperFormat = "A5"
            pian.Orientacija = "L"
        End If
        pian.IzlezPriPrazen = True
        ' Kom keeps the procedure and parameters set above. IzlezPriPrazen is set just before, and
        ' an empty table from this call ends the method.
        pian.PostTekRep(Kom)
        If pian.PraznaTabela = PraznaTabela Then
            Exit Sub
        End If
        ' Passes the same journal, document, procedure name, mode, direction, account flag and
        ' page value to the report object.
        pian.KasaPrimi(SifNal, BrDok, SqlS, DraftFaktOdg, Kasa, prm2, KasaStrana)
        ' When the draft was already printed, the report is not started; among the other cases,
        ' only screen modes "E" and "G" show the form.
        If DraftFaktOdg <> "D" OrElse EkranPrinter <> "P" Then
            pian.Startuvaj()
            If EkranPrinter = "E" Or EkranPrinter = "G" Then
                pian.Show()
            End If
        End If

    End Sub

#End Region

End Class
