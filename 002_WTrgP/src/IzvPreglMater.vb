' Handles row drill-down and parameter setup for a report viewer built on IzvPreglOpst. When a row
' is chosen, SprovediOdNestoStoIzbra reads key columns from that row of gTabelata and opens the
' matching follow-up report, print, editor or prompt. It chooses the branch by the trimmed,
' lowercased stored procedure name in sImeStProc. The public fields gSifraOe and gGrupaOe carry
' the unit and group into those follow-up calls. KarticaArtikal is separate: it writes totals and
' flags into the loaded Crystal report oRpt as discrete parameter values and sorts the report by
' document date, but only for outputs E, P and XLS.
Imports CrystalDecisions.CrystalReports.Engine

Imports CrystalDecisions.Shared

Partial Public Class IzvPreglMater
    Inherits IzvPreglOpst

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Unit code passed to every article-card call and to PotvPriem. When it is empty, the
    ''' BazaOrgEd lookup is skipped, so the FIFO and planned-price flags stay empty and the default
    ''' card is used.
    ''' </summary>
    Public gSifraOe As String
    ''' <summary>
    ''' Group code, passed only to KarticaArt and to the article card opened for the
    ''' sp_stavr_prom_art_n procedures.
    ''' </summary>
    Public gGrupaOe As String
    Public gNekojParam As String
    Public gKupuvacDobavuvac As KupuvacDobavuvac = KupuvacDobavuvac.Kupuvac
    Public UplatenPromet As Decimal
    Public sPrikSost As String = "N"

    ''' <summary>
    ''' Read and trimmed once, when the instance is created, so a later change to the setting does
    ''' not affect a form that is already open. Only "D" selects the book-card path in the
    ''' drill-down.
    ''' </summary>
    Private KnigKartArt As String = TekParam.ZemiStr("KnigKartArt").Trim
    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

#End Region
    ''' <summary>
    ''' Passes all five arguments unchanged to the base report form and adds no setup of its own.
    ''' </summary>
    Public Sub New(ByVal ImeReport As String, ByVal ImeNaStoredProc As String, ByVal ReportNaslov As String, ByVal Komentar As String, ByVal Avtor As String)
        MyBase.New(ImeReport, ImeNaStoredProc, ReportNaslov, Komentar, Avtor)
    End Sub


    ''' <summary>
    ''' TekRedNulaBaziran is a zero-based row index into gTabelata. Each branch reads only the
    ''' columns it needs from that row, so the grid's data must contain those column names. Both
    ''' sides of every name test are lowercased, so the procedure name matches regardless of case.
    ''' The branches are tested in order, and a name that matches none of them shows a message.
    ''' </summary>
    Protected Overrides Sub SprovediOdNestoStoIzbra(ByVal TekRedNulaBaziran As Int32, ByVal ImeNaPoleto As String)
        Dim ImeNaStoredPr As String = sImeStProc.ToLower.Trim
        Dim ImeNaPole As String = ImeNaPoleto.ToLower.Trim

        ' Read on every call, but only the sp_preglneazurdok branch uses it.
        Dim ArhivaSoCFMA As String = TekParam.ZemiStr("ArhivaSoCFMA").Trim
        Dim Errs As Greski
        ' Both flags start empty, so a failed or skipped BazaOrgEd lookup falls through to the
        ' last card call below.
        Dim FifoGodKart As String = ""
        Dim KartPoPCena As String = ""
        Dim TekBarCod As String
        Dim IzborDrv As Boolean
        ' Because this prefix test comes before the branches below, every procedure whose name
        ' starts with sp_stavr_prom_art is handled here, except sp_stavr_prom_art_n and _n_nab.
        If ImeNaStoredPr = "sp_lanvenex_zaliha_oe".ToLower Or ImeNaStoredPr = "sp_zaliha_datum".ToLower Or (ImeNaStoredPr.StartsWith("sp_stavr_prom_art") AndAlso ImeNaStoredPr <> "sp_stavr_prom_art_n" AndAlso ImeNaStoredPr <> "sp_stavr_prom_art_n_nab") Then
            Dim TekSif As String = gTabelata.Rows(TekRedNulaBaziran).Item("sifra_art").ToString
            If KnigKartArt = "D" Then
                If gSifraOe <> "" Then
                    Dim BazOrg As New BazaOrgEd
                    ' Loads the unit as an existing record. The FIFO and planned-price flags are
                    ' taken from it only when Podigni returns True.
                    If BazOrg.Podigni(gSifraOe, PodigniOpcii.Postoecki, Errs) = True Then
                        FifoGodKart = BazOrg.NabFifo
                        KartPoPCena = BazOrg.VleciPlanskaC
                    End If
                End If
                ' If the setting is missing, the start date becomes an empty string instead of
                ' Nothing before it is passed to the card reports.
                Dim PocDat As String = TekParam.ZemiStr("FLXG_PocDat_Vgnezden_RPT")
                If PocDat Is Nothing Then
                    PocDat = ""
                End If
                ' FIFO has priority. When the unit has NabFifo = "D" and VleciPlanskaC = "D", the
                ' purchase-price card runs in ascending order and the planned-price card is never
                ' reached.
                If FifoGodKart = "D" Then
                    IzvMater.KartArtNabCeni("G", TekSif, gSifraOe, DaNe.Ne, DaNe.Ne, PocDat, "", "", "", DaNe.Ne, RastiOpagja.Rastecki, "", "", "", DaNe.Ne, DaNe.Ne, DaNe.Da)
                ElseIf KartPoPCena = "D" Then
                    ' Differs from the default card call below in two places: the fourth argument
                    ' is DaNe.Ne instead of DaNe.Da, and the fourteenth is DaNe.Da instead of
                    ' DaNe.Ne.
                    IzvMater.KarticaArtikal("G", gTabelata.Rows(TekRedNulaBaziran).Item("sifra_art").ToString, gSifraOe, DaNe.Ne, DaNe.Ne, PocDat, "", "", "", DaNe.Ne, RastiOpagja.Opagjacki, "", "", DaNe.Da, "", DaNe.Ne, "", DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Da)
                Else
                    IzvMater.KarticaArtikal("G", gTabelata.Rows(TekRedNulaBaziran).Item("sifra_art").ToString, gSifraOe, DaNe.Da, DaNe.Ne, PocDat, "", "", "", DaNe.Ne, RastiOpagja.Opagjacki, "", "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Da)
                End If
            Else
                ' When book cards are off, ZalVoKartDrill = "K" opens the shorter KarticaArt with
                ' the group in ascending order. Any other value opens the default article card
                ' with no start date.
                If TekParam.ZalVoKartDrill = "K" Then
                    IzvMater.KarticaArt("G", gSifraOe, TekSif, "", "", "", RastiOpagja.Rastecki, gGrupaOe, DaNe.Ne, "", DaNe.Da)
                Else
                    IzvMater.KarticaArtikal("G", gTabelata.Rows(TekRedNulaBaziran).Item("sifra_art").ToString, gSifraOe, DaNe.Da, DaNe.Ne, "", "", "", "", DaNe.Ne, RastiOpagja.Opagjacki, "", "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Da)
                End If
            End If
        ElseIf ImeNaStoredPr = "sp_stavr_prom_art_n".ToLower Or ImeNaStoredPr = "sp_stavr_prom_art_n_nab".ToLower Then
            Dim TekSif As String = gTabelata.Rows(TekRedNulaBaziran).Item("sifra_art").ToString
            ' The two _n procedures are kept out of the prefix test above so that they reach this
            ' call, which passes gGrupaOe as the group.
            IzvMater.KarticaArtikal("G", TekSif, gSifraOe, DaNe.Da, DaNe.Ne, "", "", "", "", DaNe.Ne, RastiOpagja.Opagjacki, gGrupaOe, "", DaNe.Ne, "", DaNe.Ne, "", DaNe.Ne, DaNe.Ne, DaNe.Ne, DaNe.Da)
        ElseIf ImeNaStoredPr = "sp_anal_matdok".ToLower Or ImeNaStoredPr = "sp_stavr_kart_art".ToLower Or ImeNaStoredPr = "sp_stavr_kartart_kup".ToLower Or
        ImeNaStoredPr = "sp_stavr_kart_art_vlez".ToLower Or ImeNaStoredPr = "sp_anal_matdok_art".ToLower Or ImeNaStoredPr = "sp_stavr_kart_art_izlez".ToLower Or
        ImeNaStoredPr = "sp_stavr_kartart_kup_kol".ToLower Or ImeNaStoredPr = "sp_spisoknafakturi".ToLower Then
            Dim VlIzl As String

            ' For the invoice list, VlIzl is not read from the row; it is fixed to "I", which
            ' leads to the invoice print below.
            If ImeNaStoredPr = "sp_spisoknafakturi".ToLower Then
                VlIzl = "I"
            Else
                VlIzl = gTabelata.Rows(TekRedNulaBaziran).Item("VlIzl").ToString
            End If
            Dim SifraOeDok As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_OE").ToString
            Dim SifraDok As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Dok").ToString
            Dim BrDok As String = gTabelata.Rows(TekRedNulaBaziran).Item("Broj_Dok").ToString
            ' Only "V" prints a calculation form, or the PLT form when DefObrazecPriem is "PLT".
            ' Any other value, including empty, prints an invoice.
            If VlIzl = "V" Then
                Dim RestListRpt As TipObrazec = TipObrazec.Kalkulacija
                If TekParam.DefObrazecPriem = "PLT" Then
                    RestListRpt = TipObrazec.PLT
                End If
                IzvMater.FakturaKalkulacija("E", SifraOeDok, SifraDok, BrDok, "", RestListRpt, False, DaNe.Ne, 1, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
            Else
                IzvMater.FakturaKalkulacija("E", SifraOeDok, SifraDok, BrDok, "", TipObrazec.Faktura, False, DaNe.Ne, 1, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
            End If
        ElseIf ImeNaStoredPr = "sp_pregled_narac".ToLower Or ImeNaStoredPr = "sp_pregled_narac_art".ToLower Then
            Dim SifraOe As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_OE").ToString
            Dim SifraDokNar As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Nar").ToString
            Dim BrojNar As String = gTabelata.Rows(TekRedNulaBaziran).Item("Broj_Nar").ToString
            Dim TipNarac As String = gTabelata.Rows(TekRedNulaBaziran).Item("Obrazec").ToString

            ' All three keys must be non-empty and the order number must convert to a positive
            ' integer; otherwise the click does nothing. For example, a Broj_Nar of "0" gives 0
            ' and nothing is opened.
            If SifraOe <> "" AndAlso SifraDokNar <> "" AndAlso BrojNar <> "" AndAlso Konv.TxtVoInt(BrojNar) > 0 Then
                ' Priority order: an Obrazec of "P" prints an offer, then Whm = "D" offers the
                ' warehouse order forms, then expnarexcel = "D" shows an option menu, and in every
                ' other case the order prints directly.
                If TipNarac = "P" Then
                    Dim PoleFirma() As String = {resTek.GetStrRob("p-prik_kolic"), resTek.GetStrRob("p-prik_cena"),
                    resTek.GetStrRob("p-prik_cena_kolic_vredn")}
                    UnvFunkcii.ProbajPecatiDokument(TipObrazec.Ponuda, PoleFirma, SifraOe, SifraDokNar, BrojNar)
                ElseIf TekParam.Whm = "D" Then
                    Dim PoleFirma() As String = {resTek.GetStrRob("naracka-vms"), resTek.GetStrRob("naracka"), resTek.GetStrRob("naracka-bezvredn"),
                    resTek.GetStrRob("dev-nar")}
                    UnvFunkcii.ProbajPecatiDokument(TipObrazec.Naracka, PoleFirma, SifraOe, SifraDokNar, BrojNar)
                ElseIf TekParam.ZemiStr("expnarexcel") = "D" Then
                    ' The position of each option sets the number returned in IzborBroj, from 1 to
                    ' 4. The fourth option exists only when opcspoinar is "D", so choice 4 cannot
                    ' come back otherwise.
                    Dim PoleFirma() As String = {"x-preview", "x-excel", "x-stavi-kolic"}
                    If TekParam.ZemiStr("opcspoinar").Trim = "D" Then
                        UnvPole.DodajElementBaza(PoleFirma, "x-spoi-vo-nar")
                    End If
                    Dim IzborBroj As Integer = 1
                    Izbor.OpciiGrpRes("izberi-opcija", PoleFirma, IzborBroj)
                    ' A returned value of 0 skips all four actions.
                    If IzborBroj <> 0 Then
                        If IzborBroj = 1 Then
                            IzvMater.Naracka("E", SifraOe, SifraDokNar, BrojNar, False, "", DaNe.Da, DaNe.Ne, DaNe.Ne, TipObrazec.Nisto)
                        ElseIf IzborBroj = 2 Then
                            IzvExportDok.ExpNar(SifraOe, SifraDokNar, BrojNar)
                        ElseIf IzborBroj = 3 Then
                            IzvExportDok.StaviKolicNar(SifraOe, SifraDokNar, BrojNar)
                        ElseIf IzborBroj = 4 Then
                            UnvNarForm.SpoiVoNar(SifraOe, SifraDokNar, BrojNar)
                        End If
                    End If
                Else
                    IzvMater.Naracka("E", SifraOe, SifraDokNar, BrojNar, False, "", DaNe.Da, DaNe.Ne, DaNe.Ne, TipObrazec.Nisto)
                End If
            End If
        ElseIf ImeNaStoredPr = "sp_pregldok_prenosnici".ToLower Then
            Dim SifraOE As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_OE").ToString
            Dim SifraDok As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Dok").ToString
            Dim BrojDok As String = gTabelata.Rows(TekRedNulaBaziran).Item("Broj_Dok").ToString
            ' After the receipt is confirmed, this viewer closes, so no further drill-down is
            ' possible from the old rows.
            UnvPotvPriem.PotvPriem(SifraOE, SifraDok, BrojDok, gSifraOe)
            Me.Close()
        ElseIf ImeNaStoredPr = "sp_preglednavozila".ToLower Then
            Dim ArtVozil As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Art").ToString
            ' An empty or blank vehicle code stops here with a message and opens nothing.
            If ArtVozil.Trim = "" Then
                MsgBox("Nema odbrano vozilo")
            Else
                ' A True answer opens the vehicle menu action with "DirNal" prefixed to the
                ' vehicle code. A False answer goes to the print choice.
                If Msg.Norrelor("izberi-opcija", "", DaNe.Ne, True, "x-azur", "x-pregled") Then
                    Call MeniAktSite.MeniAkt("a-vozila", "DirNal" & ArtVozil, "", Nothing, Me)
                Else
                    UnvForsSer.IzborPecati(ArtVozil)
                End If
            End If
        ElseIf ImeNaStoredPr = "sp_anal_matdok_sovreme".ToLower Then
            ' For the rest of this branch, including the KrajProc block, TekBarCod holds the row's
            ' VlIzl value.
            TekBarCod = gTabelata.Rows(TekRedNulaBaziran).Item("VlIzl").ToString
            Dim SifraOE As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_OE").ToString
            Dim sSifraDok As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Dok").ToString
            Dim BrojDok As String = gTabelata.Rows(TekRedNulaBaziran).Item("Broj_Dok").ToString
            Dim DaliFisc As String = gTabelata.Rows(TekRedNulaBaziran).Item("DaliFisc").ToString
            Dim RestListRpt As TipObrazec = TipObrazec.Faktura

            IzborDrv = False
            ' The fiscal question is asked only for "I" rows, and only when fiscal printing is
            ' configured or the fiscal driver is active. The first condition is tested first, so
            ' with both set the question is still asked once.
            If TekBarCod = "I" AndAlso FiskKS.FiskPecatenje <> FiskKS.TipFiskPecatenje.NeFisk Then
                ' A False answer from Msg.Norrelor selects the fiscal receipt. True keeps the invoice.
                ' Both fiscal conditions ask the same question.
                If Not Msg.Norrelor("izberi-opcija", "", DaNe.Da, True, "x-fakt", "x-fisk") Then
                    RestListRpt = TipObrazec.Fiskalna
                End If
            ElseIf TekBarCod = "I" AndAlso FiskDriv.AktivenDriv Then
                If Not Msg.Norrelor("izberi-opcija", "", DaNe.Da, True, "x-fakt", "x-fisk") Then
                    RestListRpt = TipObrazec.Fiskalna
                End If
            End If
            ' Only "I" rows can reach this point. The document items are loaded from BazaDokr
            ' using the three keys. An active driver prints through FiscSmetka; otherwise FiskKS
            ' prints the document with the keys converted to integers.
            If RestListRpt = TipObrazec.Fiskalna Then
                Dim Azuriraj As New BazaDokr
                With Azuriraj
                    .Sifra_oe = SifraOE
                    .Sifra_dok = sSifraDok
                    .Broj_dok = BrojDok
                    Dim TS As Stavr() = .Stavki
                    If FiskDriv.AktivenDriv Then
                        Call IzvFiscGeneralen.FiscSmetka(SifraOE, sSifraDok, BrojDok, False, True)
                    Else
                        FiskKS.PecatiEdenDok(Konv.TxtVoInt(SifraOE), Konv.TxtVoInt(sSifraDok),
                                             Konv.ObjVoInt(BrojDok), TS)
                    End If
                End With
            ElseIf TekBarCod = "V" Then
                Dim RestListKalk As TipObrazec = TipObrazec.Kalkulacija
                If TekParam.DefObrazecPriem = "PLT" Then
                    RestListKalk = TipObrazec.PLT
                End If
                Call IzvMater.FakturaKalkulacija("E", SifraOE, sSifraDok, BrojDok, "", RestListKalk, False, DaNe.Ne, 1, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
            Else
                ' Rows marked fiscal ("V" or "D") can be sent to fiscal printing only when fiscal
                ' printing is not configured and the user confirms. If Pred_Fisc_Obr returns
                ' False, nothing is printed. Both exits jump past the invoice print to KrajProc.
                If DaliFisc = "V" OrElse DaliFisc = "D" Then
                    If FiskKS.FiskPecatenje = FiskKS.TipFiskPecatenje.NeFisk AndAlso Msg.Norrelor("pec-fisc", "", DaNe.Ne, True) Then
                        If Not Pred_Fisc_Obr(SifraOE, sSifraDok, BrojDok) Then
                            GoTo KrajProc
                        End If
                        Call IzvFiscGeneralen.FiscSmetka(SifraOE, sSifraDok, BrojDok, False)
                        GoTo KrajProc
                    End If
                End If
                Call IzvMater.FakturaKalkulacija("E", SifraOE, sSifraDok, BrojDok, "", TipObrazec.Faktura, False, DaNe.Ne, 1, KojaCena.Osnovna, KojaCena.Osnovna, "X", DaNe.Ne, DaNe.Da, DaNe.Ne)
            End If
' Every path in this branch ends here, including the two jumps above.
KrajProc:
            ' For "I" rows with FiscTrs = "M", a PLT form at purchase prices can also be printed.
            ' This happens only if the document type appears in the comma-separated TipDNabCMagC
            ' list.
            If TekBarCod = "I" AndAlso TekParam.FiscTrs = "M" Then
                Dim TipDokMagc As String = TekParam.ZemiStr("TipDNabCMagC").Trim
                Dim KolkuPLT As Int32
                If TipDokMagc <> "" Then
                    ' The entries are split but not trimmed. With "10,12", type "12" is found at
                    ' index 1 and the prompt appears. With "10, 12", the entry is " 12", so "12"
                    ' does not match.
                    If Array.IndexOf(TipDokMagc.Split(","c), sSifraDok) >= 0 Then
                        KolkuPLT = 0
                        Dim BrojPLT As Integer = 1
                        ' BrojPLT starts at 1 and is passed to PLT2. PLT2 runs only when Opcii
                        ' returns True.
                        Dim Potvrdeno As Boolean = Izbor.Opcii("pec-dokumenti", "kolku-plt", BrojPLT)
                        If Potvrdeno Then
                            IzvMater.PLT2("E", SifraOE, sSifraDok, BrojDok, "", TipObrazec.PLT, True, BrojPLT, KojaCena.NabCena, KojaCena.NabCena, "N", DaNe.Ne, DaNe.Ne)
                        End If
                    End If
                End If
            End If
        ElseIf ImeNaStoredPr = "sp_potrossurovini".ToLower Then
            Dim SifOeRabTocen As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_OERab_Tocen").ToString
            Dim BrRNal As String = gTabelata.Rows(TekRedNulaBaziran).Item("Broj_RabN").ToString
            ' Both the unit and the work-order number must be non-blank. Otherwise only a message
            ' is shown.
            If SifOeRabTocen.Trim = "" OrElse BrRNal.Trim = "" Then
                MsgBox("Nema odbran raboten nalog")
            ElseIf Msg.Norrelor("izberi-opcija", "", DaNe.Ne, True, "x-azur", "x-pregled") Then
                ' True opens the work-order editor with "DirNal" prefixed to the unit and the
                ' order number passed as a second argument. False prints the work order instead.
                Call MeniAktSite.MeniAkt("a-otv-rabnal", "DirNal" & SifOeRabTocen, BrRNal, Nothing, Me)
            Else
                IzvMater.PecRabNal("E", SifOeRabTocen, BrRNal, "", DaNe.Ne, "D", TipObrazec.Faktura, "", "N", False)
            End If

        ElseIf ImeNaStoredPr = "sp_preglrabnalfazi".ToLower Then
            Dim OeRabNal As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_OERab").ToString
            Dim BrojRabN As String = gTabelata.Rows(TekRedNulaBaziran).Item("Broj_RabN").ToString
            Dim DatumDokFazi As String = gTabelata.Rows(TekRedNulaBaziran).Item("Datum_Dok").ToString
            Dim SifraFazi As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Faza").ToString

            IzvMater.PregRabNalPoFazi("E", OeRabNal, BrojRabN, DatumDokFazi, SifraFazi)
        ElseIf ImeNaStoredPr = "sp_odobrenie_analitika_art".ToLower Then
            Dim SifraOE_Izv As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Oe").ToString
            Dim SifraDok_Izv As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_dok").ToString
            Dim BrojDok_Izv As String = gTabelata.Rows(TekRedNulaBaziran).Item("Broj_Dok").ToString
            IzvMater.OdobZadolPoArt("E", SifraOE_Izv, SifraDok_Izv, BrojDok_Izv, DaNe.Da)
        ElseIf ImeNaStoredPr = "sp_dajnarackizaodobr".ToLower Then
            Dim IzvSifOE As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_OE").ToString
            Dim IzvSifNar As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Nar").ToString
            Dim IzvBrNar As String = gTabelata.Rows(TekRedNulaBaziran).Item("Broj_Nar").ToString
            IzvMater.Naracka("E", IzvSifOE, IzvSifNar, IzvBrNar, False, "", DaNe.Ne, DaNe.Ne, DaNe.Ne, TipObrazec.Nisto)
        ElseIf ImeNaStoredPr = "sp_preglneazurdok".ToLower Then
            Dim IzvSifOE As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Oe").ToString
            Dim IzvSifDok As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_dok").ToString
            Dim IzvBrDok As String = gTabelata.Rows(TekRedNulaBaziran).Item("Broj_Dok").ToString
            ' The archive question is asked only when ArhivaSoCFMA is "D". A False answer, or any
            ' other setting, leaves this branch without opening anything.
            If ArhivaSoCFMA = "D" Then
                If Msg.Norrelor("x-izb-OdkadeDOK", "", DaNe.Ne, True, "x-pregl-arhDok", "x-pregl-cfmaDok") Then
                    Dim UspesnoNajden As Boolean = UnvArhDok.PodigniArhivskiDokument(IzvSifOE, IzvSifDok, IzvBrDok, cn, _
                                    "Arhivski Dokument: " & UnvFormat.OeDokBroj(IzvSifOE, IzvSifDok, IzvBrDok))
                    ' If the archived document is found and shown, the method returns at once.
                    ' Otherwise a message reports that it is not in the archive.
                    If UspesnoNajden Then
                        Exit Sub
                    End If
                    MsgBox("Nema dokument vo arhiva")
                End If
            End If
        ElseIf ImeNaStoredPr = "sp_matstavkioddevkalksum".ToLower OrElse ImeNaStoredPr = "sp_matstavkioddevkalkpoartdet".ToLower OrElse ImeNaStoredPr = "sp_matstavkioddevkalkpoart".ToLower Then
            Dim IzvSifOE As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_OE").ToString
            Dim IzvSifDok As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Dok").ToString
            Dim IzvBrKalk As String = gTabelata.Rows(TekRedNulaBaziran).Item("Broj_Kalk").ToString

            ' True prints the detailed foreign-currency calculation (DaNe.Da). False prints the
            ' standard one; the two calls differ only in that flag.
            If Msg.Norrelor("izberi-opcija", "", DaNe.Ne, True, "p-detalno", "p-standard") Then
                IzvMater.DeviznaKalkulacija("E", IzvSifOE, IzvSifDok, IzvBrKalk, KojaCena.Osnovna, KojaCena.Osnovna, DaNe.Da, DaNe.Ne)
            Else
                IzvMater.DeviznaKalkulacija("E", IzvSifOE, IzvSifDok, IzvBrKalk, KojaCena.Osnovna, KojaCena.Osnovna, DaNe.Ne, DaNe.Ne)
            End If
        ElseIf ImeNaStoredPr = "sp_pregled_narac_art_prepis".ToLower Then
            ' NarID is converted to an integer. Zero or a negative value stops the drill-down with
            ' a message, after pending UI messages are processed.
            Dim sNarID As Integer = Konv.ObjVoInt(gTabelata.Rows(TekRedNulaBaziran).Item("NarID").ToString)
            If sNarID <= 0 Then
                System.Windows.Forms.Application.DoEvents()
                MsgBox("Ne e izbrana naracka")
                Exit Sub
            End If
            Dim sRealiz_Izv As String = Konv.ObjVoStr(gTabelata.Rows(TekRedNulaBaziran).Item("Realiz_Izv").ToString).ToUpper
            ' Starts at Site, so an empty or unknown Realiz_Izv letter also gives the full set.
            ' "D", "N", "X" and "P" select the narrower states.
            Dim sVidRealiz As Sostojba = Sostojba.Site
            If sRealiz_Izv.Trim = "D" Then
                sVidRealiz = Sostojba.Realizirani
            ElseIf sRealiz_Izv.Trim = "N" Then
                sVidRealiz = Sostojba.Nerealizirani
            ElseIf sRealiz_Izv.Trim = "X" Then
                sVidRealiz = Sostojba.CelosnoNerealizirani
            ElseIf sRealiz_Izv.Trim = "P" Then
                sVidRealiz = Sostojba.Isporacani
            ElseIf sRealiz_Izv.Trim = "S" Then
                sVidRealiz = Sostojba.Site
            End If

            ' All filter arguments are empty except the state and the order id, so the transcript
            ' report is limited to that one order.
            IzvMater.AnalNarackiPrepis("G", "", "", "", "", "", "", "", "", sVidRealiz, "", "", "", "", "", "", DaNe.Da, DaNe.Da, sNarID)
        ElseIf ImeNaStoredPr = "sp_anal_dok_stocar".ToLower Then
            Dim IzvSifOE As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_Oe").ToString
            Dim IzvSifDok As String = gTabelata.Rows(TekRedNulaBaziran).Item("Sifra_dok").ToString
            Dim IzvBrDok As String = gTabelata.Rows(TekRedNulaBaziran).Item("Broj_Dok").ToString

            IzvMater.IzvDokStocar("E", IzvSifOE, IzvSifDok, IzvBrDok)
        Else
            ' Reached by any procedure name that matches no branch above.
            MsgBox("Nema nareden izvestaj")
        End If
    End Sub

    ''' <summary>
    ''' The six Decimal arguments go to Vlez, Izlez, Vr_Vlez, Vr_Izlez, TAR1 and TAR2, and the
    ''' string flags go to VI, DaliSub, ProdCena, PoMagCeni, ImaKomint and PrikAltKolic. For outputs
    ''' other than E, P or XLS, nothing at all is set.
    ''' </summary>
    Public Sub KarticaArtikal(ByVal KolVl As Decimal, ByVal KolIzl As Decimal, ByVal VrVl As Decimal, ByVal VrIZl As Decimal,
    ByVal RazlNeto As Decimal, ByVal RazlDan As Decimal, ByVal sSoDDV As String, ByVal sSoRazlCeni As String, ByVal PrCena As String,
    ByVal RO As String, ByVal PrikMagCeni As String, ByVal ImaKomint As String, ByVal PrikAltKolic As String)
        If sOutput = "E" Or sOutput = "P" Or sOutput = "XLS" Then
            Dim ParamFieldKolVl As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim ParamFieldKolIzl As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim ParamFieldVrVl As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim ParamFieldVrIzl As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim ParamFieldRazlNeto As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim ParamFieldRazlDan As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim ParamFieldsSoDDV As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim ParamFieldSoRazlCeni As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim ParamFieldPrCena As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim ParamFieldPrikMagCeni As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim ParamFieldImaKomint As New CrystalDecisions.Shared.ParameterDiscreteValue
            Dim ParamFieldPrikAltKolic As New CrystalDecisions.Shared.ParameterDiscreteValue

            ParamFieldKolVl.Value = KolVl
            ' pvCollection is shared across all twelve parameters. Clearing it before each Add
            ' makes every ApplyCurrentValues carry exactly one value; without the clear, earlier
            ' values would be applied to the later parameters.
            pvCollection.Clear()
            pvCollection.Add(ParamFieldKolVl)
            oRpt.DataDefinition.ParameterFields("Vlez").ApplyCurrentValues(pvCollection)

            ParamFieldKolIzl.Value = KolIzl
            pvCollection.Clear()
            pvCollection.Add(ParamFieldKolIzl)
            oRpt.DataDefinition.ParameterFields("Izlez").ApplyCurrentValues(pvCollection)

            ParamFieldVrVl.Value = VrVl
            pvCollection.Clear()
            pvCollection.Add(ParamFieldVrVl)
            oRpt.DataDefinition.ParameterFields("Vr_Vlez").ApplyCurrentValues(pvCollection)

            ParamFieldVrIzl.Value = VrIZl
            pvCollection.Clear()
            pvCollection.Add(ParamFieldVrIzl)
            oRpt.DataDefinition.ParameterFields("Vr_Izlez").ApplyCurrentValues(pvCollection)

            ParamFieldRazlNeto.Value = RazlNeto
            pvCollection.Clear()
            pvCollection.Add(ParamFieldRazlNeto)
            oRpt.DataDefinition.ParameterFields("TAR1").ApplyCurrentValues(pvCollection)

            ParamFieldRazlDan.Value = RazlDan
            pvCollection.Clear()
            pvCollection.Add(ParamFieldRazlDan)
            oRpt.DataDefinition.ParameterFields("TAR2").ApplyCurrentValues(pvCollection)

            ParamFieldsSoDDV.Value = sSoDDV
            pvCollection.Clear()
            pvCollection.Add(ParamFieldsSoDDV)
            oRpt.DataDefinition.ParameterFields("VI").ApplyCurrentValues(pvCollection)

            ParamFieldSoRazlCeni.Value = sSoRazlCeni
            pvCollection.Clear()
            pvCollection.Add(ParamFieldSoRazlCeni)
            oRpt.DataDefinition.ParameterFields("DaliSub").ApplyCurrentValues(pvCollection)

            ParamFieldPrCena.Value = PrCena
            pvCollection.Clear()
            pvCollection.Add(ParamFieldPrCena)
            oRpt.DataDefinition.ParameterFields("ProdCena").ApplyCurrentValues(pvCollection)

            ParamFieldPrikMagCeni.Value = PrikMagCeni
            pvCollection.Clear()
            pvCollection.Add(ParamFieldPrikMagCeni)
            oRpt.DataDefinition.ParameterFields("PoMagCeni").ApplyCurrentValues(pvCollection)

            ParamFieldImaKomint.Value = ImaKomint
            pvCollection.Clear()
            pvCollection.Add(ParamFieldImaKomint)
            oRpt.DataDefinition.ParameterFields("ImaKomint").ApplyCurrentValues(pvCollection)

            ParamFieldPrikAltKolic.Value = PrikAltKolic
            pvCollection.Clear()
            pvCollection.Add(ParamFieldPrikAltKolic)
            oRpt.DataDefinition.ParameterFields("PrikAltKolic").ApplyCurrentValues(pvCollection)

            ' Replaces the field of the report's first sort field with Datum_Dok from its first
            ' table, so the report must already define at least one sort field.
            Dim FieldDef As FieldDefinition = oRpt.Database.Tables(0).Fields("Datum_Dok")
            oRpt.DataDefinition.SortFields(0).Field = FieldDef

            ' Only "O" sorts newest first. Any other value of RO, including empty, sorts in
            ' ascending date order.
            If RO = "O" Then
                oRpt.DataDefinition.SortFields(0).SortDirection = SortDirection.DescendingOrder
            Else
                oRpt.DataDefinition.SortFields(0).SortDirection = SortDirection.AscendingOrder
            End If
        End If
    End Sub


End Class
