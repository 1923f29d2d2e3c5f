' Prints one stock document as a report. PLT2 checks the document key and loads the document type,
' the organisational unit and the header row from sp_PodigniDokrSite. It then builds the header
' lines, the date and reference texts and the title, picks a report layout, and hands everything
' to an IzvPreglMater window. The header procedure and the item procedure sp_StavkiPoDok are set
' in turn on one SqlCommand over the shared connection cn. InicParamFaktOdKonfig separately copies
' the first Konfig row into ByRef strings and reports success as a Boolean. Many checks end
' printing early, and in range mode (PoOpseg) a missing key or a missing document ends it without
' a message.
#Region "Imports"
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Windows.Forms
#End Region

Partial Public Class IzvMater

    ''' <summary>
    ''' Copies chosen Konfig columns into the ByRef strings through TekParam.ZemiStrOdReader; some
    ''' are trimmed, and DDVBroj gets an "EDB: " prefix. On any exception it closes the reader if it
    ''' was opened, shows the message and returns False. Outputs assigned before the failure keep
    ''' their new values.
    ''' </summary>
    Private Shared Function InicParamFaktOdKonfig(ByRef KalkOrient As String, ByRef PrikPodgVoFakt As String, ByRef _
      DaliAvto As String, ByRef SamoBrDok As String, ByRef CijaFakt As String, ByRef KojaFirma As String, _
      ByRef FaktFont8 As String, ByRef AlkAkciza As String, ByRef PrikPodgVoPriemTreb As String, ByRef DaliNeispArt As String, _
      ByRef DDVBroj As String, ByRef TrebSoKalo As String, ByRef PrikPakuvKalk As String, ByRef CijaNarac As String, _
      ByRef PrikDobavFakt As String) As Boolean

        Dim myReader As SqlClient.SqlDataReader
        Dim myCommand As New SqlClient.SqlCommand
        ' Set only after ExecuteReader succeeds, so the Catch block closes myReader only when a
        ' reader really exists; if ExecuteReader throws, myReader was never assigned.
        Dim OtvorenReader As Boolean = False
        Try
            With myCommand
                .Connection = cn
                .CommandType = CommandType.Text
                .CommandText = "SELECT * FROM Konfig"
                myReader = .ExecuteReader
                OtvorenReader = True
            End With
            With myReader
                ' Only the first row is read; any further rows in Konfig are ignored.
                .Read()

                KalkOrient = TekParam.ZemiStrOdReader("Kalk_Orient", myReader)
                PrikPodgVoFakt = TekParam.ZemiStrOdReader("PrikPodg_VoFakt", myReader)
                DaliAvto = TekParam.ZemiStrOdReader("SifAvtoDel", myReader)
                SamoBrDok = TekParam.ZemiStrOdReader("Samo_BrDok", myReader)
                CijaFakt = TekParam.ZemiStrOdReader("CijaFakt", myReader).Trim
                FaktFont8 = TekParam.ZemiStrOdReader("FaktFont8", myReader).Trim
                AlkAkciza = TekParam.ZemiStrOdReader("AlkAkciza", myReader).Trim
                PrikPodgVoPriemTreb = TekParam.ZemiStrOdReader("PrikPodg_VoPriemTreb", myReader)
                DaliNeispArt = TekParam.ZemiStrOdReader("DaliNeispArt", myReader)
                ' Example: an EDB column holding 123 gives "EDB: 123", the same form PLT2 builds
                ' from TekParam.
                DDVBroj = "EDB: " & TekParam.ZemiStrOdReader("EDB", myReader)
                TrebSoKalo = TekParam.ZemiStrOdReader("TrebSoKalo", myReader)
                PrikPakuvKalk = TekParam.ZemiStrOdReader("PrikPakuv_Kalk", myReader).Trim
                CijaNarac = TekParam.ZemiStrOdReader("CijaNarac", myReader).Trim
                PrikDobavFakt = TekParam.ZemiStrOdReader("PrikDobav_Fakt", myReader).Trim
                .Close()
            End With
        Catch e As Exception
            If OtvorenReader Then
                myReader.Close()
            End If
            MsgBox(e.Message)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Prints the document given by organisational unit, document type and number. Nothing happens
    ''' when BrojNaKopii is below 1. EkranPrinter is passed to the report as its output target. When
    ''' SegaIgraOrgEdPrima is non-empty, a document whose Sifra_za is "3" prints only if its
    ''' receiver code equals that value.
    ''' </summary>
    Public Shared Sub PLT2(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal SifTipDok As String, ByVal BrDok As String, _
      ByVal SegaIgraOrgEdPrima As String, ByVal KojObrazec As TipObrazec, ByVal PoOpseg As Boolean, ByVal BrojNaKopii As Integer, _
      ByVal dKojaCena1 As KojaCena, ByVal dKojaCena2 As KojaCena, ByVal TrebCenaSoDanok As String, ByVal PrikMarza As DaNe, _
      Optional ByVal PoStilovi As DaNe = DaNe.Ne)

        Dim Gr As Greski
        Dim DiskOENaziv As String

        If BrojNaKopii < 1 Then
            Exit Sub
        End If

        Dim VtorRed, DodTekst, BrNarac, BrNaracCist, BrDokTekst, Varijanta As String
        Dim cmdRep As New SqlClient.SqlCommand
        Dim Cena1SoDanok, Cena2SoDanok, OpcKalk1, PrenDanok As String
        Dim DatumDok As DateTime
        Dim DatumDosp, DatumTekst, DDVBroj, DiskOE As String
        Dim DokrId As Integer
        Dim Toc200 As Decimal
        Dim Izv As IzvPreglMater
        Dim IdentifBr, PrvRed, ImeOE, IspratnicaTekst, IzrabNar As String
        Dim Kasa, KasaPoDDV As Decimal
        Dim KojaFirma, KojaSmetka, Zaglavje, TretRed As String
        Dim OrgEdBaza As BazaOrgEd
        Dim TipDokBaza As BazaTipDok
        Dim Naslov, SpremilTekst, NaracTekst, Nabavni, KalkPodr, PrefiksBr, SifraZa, MagCena, OpcKalk2, OpcKalk3, Rok, _
          SamoBroj, Imadodatna, SifraPrim, TipSifraZa, SifraKup, SifraMest, SifraPat, DokSifraZa, CenaNaslov1, CenaNaslov2, ProcStavki As String
        ' The default layout can be replaced in this order, each later step winning: crPLT2M when
        ' the margin is shown, crPLTros for listed unit and type pairs, crPLTk for some KojaFirma
        ' values, and finally the Stil layouts when PoStilovi is Da.
        Dim ImeRep As String = "crPLT2"
        ProcStavki = "sp_StavkiPoDok"
        Naslov = "PRIEMEN LIST VO TRGOVIJATA"
        Dim Marza As String
        Dim Orient As String = "L"
        Zaglavje = ""
        DodTekst = ""
        OrgEdBaza = New BazaOrgEd
        TipDokBaza = New BazaTipDok
        PrvRed = ""
        VtorRed = ""
        TretRed = ""
        BrDokTekst = ""
        IspratnicaTekst = ""
        Marza = ""
        Toc200 = 0
        DatumDosp = ""
        SifraZa = ""
        KalkPodr = "S"
        PrefiksBr = ""
        Kasa = 0
        KasaPoDDV = 0
        OpcKalk1 = "N"
        KojaSmetka = ""
        Dim Spremil As String
        Dim rdr As SqlClient.SqlDataReader
        Dim TekstPosle As String = ""
        Dim TekstPred As String = ""
        SifraPat = ""
        CenaNaslov1 = "N"
        CenaNaslov2 = "N"
        Cena1SoDanok = "N"
        Cena2SoDanok = "N"
        SamoBroj = "N"
        Varijanta = ""
        ' Trimmed once so that the later comparisons with fixed KojaFirma values are not broken by
        ' padding.
        KojaFirma = TekParam.KojaFirma.Trim
        PrenDanok = "N"
        SifraMest = ""
        Dim Telefon, TipDNabCMagC As String
        Dim VlIzl As String = ""
        OpcKalk3 = "N"
        Imadodatna = ""
        SifraPrim = ""
        DDVBroj = "EDB: " & TekParam.ZemiStr("EDB")
        OpcKalk2 = "N"
        ImeOE = ""
        Spremil = ""
        BrNarac = ""
        BrNaracCist = ""
        SpremilTekst = ""
        NaracTekst = ""
        Nabavni = "N"
        IzrabNar = ""
        DatumTekst = ""
        IdentifBr = ""
        Rok = ""
        Telefon = ""
        SifraKup = ""

        ' The trimmed keys feed the emptiness check, the query parameters and the printed number
        ' text.
        SifOrgEd = SifOrgEd.Trim
        SifTipDok = SifTipDok.Trim
        BrDok = BrDok.Trim
        ' In range mode an empty key part ends the Sub without printing or a message, because all
        ' the work lives in the Else branch.
        If SifOrgEd = "" Or SifTipDok = "" Or BrDok = "" Then
            If Not PoOpseg Then
                Msg.Por("MoraOrgSifBrDok")
                Exit Sub
            End If
        Else
            ' If the unit is not found, Nabavni keeps "N" and ImeOE keeps "", and those defaults
            ' reach the report.
            If OrgEdBaza.Podigni(SifOrgEd, PodigniOpcii.Postoecki, Gr) Then
                Nabavni = OrgEdBaza.Nabavni
                ImeOE = OrgEdBaza.ImeOE
            End If
            MagCena = ""
            TipDNabCMagC = TekParam.ZemiStr("TipDNabCMagC").Trim
            If TekParam.FiscTrs = "M" Then
                ' Example: FiscTrs "M", TipDNabCMagC "10,12" and SifTipDok "12" split into
                ' {"10","12"}, so the index is 1 and MagCena becomes "M". Entries are compared
                ' exactly, so "10, 12" would not match "12".
                If Array.IndexOf(TipDNabCMagC.Split(","c), SifTipDok) >= 0 Then
                    MagCena = "M"
                End If
            End If
            ' An unknown document type stops printing here without a message from this code.
            If Not TipDokBaza.Podigni(SifTipDok, PodigniOpcii.Postoecki, Gr) Then
                Exit Sub
            End If
            DiskOE = Konv.ObjVoStr(TipDokBaza.DiskOE)
            ' BrDokTekst gets the number appended later. Example: DiskOE "5" with keys 3, 10 and
            ' 42 gives "BR. 5 - 3-10/42".
            If DiskOE <> "" Then
                BrDokTekst = "BR. " & DiskOE & " - "
            Else
                BrDokTekst = "BR. "
            End If
            ' DiskOENaziv stays Nothing when DiskOE is empty or not found; the & operator treats
            ' Nothing as "", so the supplier header then reads just "Priem vo: ".
            If DiskOE <> "" Then
                Dim DiskOrgEd As New BazaOrgEd
                If DiskOrgEd.Podigni(DiskOE, PodigniOpcii.Postoecki, Gr) Then
                    DiskOENaziv = DiskOE & "  " & DiskOrgEd.ImeOE
                End If
            End If
            TipSifraZa = TipDokBaza.Sifra_Za
            ' Document types whose Sifra_Za is "2" can print only as Kalkulacija, PList, PLT or
            ' Priemnica; any other form gets a message and stops.
            If TipSifraZa = "2" AndAlso KojObrazec <> TipObrazec.Kalkulacija AndAlso KojObrazec <> TipObrazec.PList _
              AndAlso KojObrazec <> TipObrazec.PLT AndAlso KojObrazec <> TipObrazec.Priemnica Then
                Msg.Por("NeIspFakt")
                Exit Sub
            End If
            ' Price headings and tax flags come from TekParam only for a DogCena first price or a
            ' MalCena second price; otherwise they stay "N".
            If dKojaCena1 = KojaCena.DogCena Then
                CenaNaslov1 = TekParam.CenaNaslov1.ToString.Trim
                Cena1SoDanok = TekParam.Cena1SoDanok.ToString.Trim
            End If
            If dKojaCena2 = KojaCena.MalCena Then
                CenaNaslov2 = TekParam.CenaNaslov2.ToString.Trim
                Cena2SoDanok = TekParam.Cena2SoDanok.ToString.Trim
            End If
            ' Only the second character decides: "SA" gives "A". A value shorter than two
            ' characters makes Mid return "", which gives "S".
            If Mid(TekParam.KalkPodr, 2, 1) = "A" Then
                KalkPodr = "A"
            Else
                KalkPodr = "S"
            End If
            If PrikMarza = DaNe.Da Then
                ImeRep = "crPLT2M"
            End If
            ' IndexOf is a substring search in the TekParam strings, and both the unit and the
            ' type must be found for crPLTros.
            If TekParam.GigOrgCenaTros.IndexOf(SifOrgEd) >= 0 AndAlso TekParam.GigTipdCenaTros.IndexOf(SifTipDok) >= 0 Then
                ImeRep = "crPLTros"
            End If
            With cmdRep
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutGolem()
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniDokrSite"
                .Parameters.Clear()
                ' Convert.ToInt16 and Convert.ToInt32 throw on non-numeric or out-of-range keys,
                ' and nothing here catches that, so keys must be numeric within those ranges.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))
                rdr = .ExecuteReader
                ' Only the first header row is used.
                If rdr.Read Then
                    SifraKup = Konv.ObjVoStr(rdr("Sifra_Kup"))
                    VlIzl = Konv.ObjVoStr(rdr("VlIzl"))
                    ' A null receiver leaves SifraPrim and Imadodatna empty, which later sends
                    ' DBNull for both item parameters.
                    If rdr("Sifra_prim") Is DBNull.Value Then
                        SifraPrim = ""
                        Imadodatna = ""
                    Else
                        SifraPrim = Convert.ToString(rdr("Sifra_prim"))
                        Imadodatna = Convert.ToString(rdr("Imadodatna"))
                    End If
                    Kasa = Konv.ObjVoDec(rdr("Kasa"))
                    KasaPoDDV = Konv.ObjVoDec(rdr("KasaPoDDV"))
                    KojaSmetka = Konv.ObjVoStr(rdr("KojaSmetka"))
                    TekstPred = Konv.ObjVoStr(rdr("TekstPred"))
                    TekstPosle = Konv.ObjVoStr(rdr("TekstPosle"))
                    Spremil = Konv.ObjVoStr(rdr("Spremil"))
                    If Spremil.Trim <> "" Then
                        SpremilTekst = "Spremil: " & Spremil
                    End If
                    ' Example: order parts 2, 15 and 301 give "2-15/301". When all three are empty
                    ' the text is "-/", which strips to "", so no order line is added.
                    BrNarac = Konv.ObjVoStr(rdr("Sifra_OeNar")) & "-" & Konv.ObjVoStr(rdr("Sifra_Nar")) & "/" & Konv.ObjVoStr(rdr("Broj_Nar"))
                    BrNaracCist = Replace(BrNarac, "-", "")
                    BrNaracCist = Replace(BrNaracCist, "/", "")
                    If BrNaracCist.Trim <> "" Then
                        NaracTekst = "Broj na nara~ka: " & BrNarac
                    End If
                    IzrabNar = Konv.ObjVoStr(rdr("Izrab_Nar"))
                    If IzrabNar.Trim <> "" Then
                        NaracTekst = NaracTekst & vbCrLf & "Izrabotil: " & IzrabNar
                    End If
                    IdentifBr = Konv.ObjVoStr(rdr("Identif_Br")).Trim
                    DokrId = Konv.ObjVoInt(rdr("DokrId"))
                    SifraZa = Convert.ToString(rdr("Sifra_Za"))
                    ' When Sifra_Za is not "3", Trebuvanje and Priemnica show the document's unit,
                    ' the customer and the identification. Other forms show the supplier unit and
                    ' the DiskOE unit. For "3" documents, Trebuvanje lists Sifra_OE as issuer and
                    ' Sifra_Prim as receiver, while the other forms reverse them.
                    If SifraZa <> "3" Then
                        If KojObrazec = TipObrazec.Trebuvanje OrElse KojObrazec = TipObrazec.Priemnica Then
                            If KojObrazec = TipObrazec.Priemnica Then
                                PrvRed = "Priem vo: " & Convert.ToString(rdr("Sifra_OE")).Trim & "  " & Convert.ToString(rdr("ImeOrg")).Trim
                            Else
                                PrvRed = "Izlez od: " & Convert.ToString(rdr("Sifra_OE")).Trim & "  " & Convert.ToString(rdr("ImeOrg")).Trim
                            End If
                            VtorRed = Convert.ToString(rdr("Sifra_Kup")) & " " & Convert.ToString(rdr("ImeKup")).Trim
                            ' One KojaFirma value adds a fixed label before the identification
                            ' number on the third line.
                            If KojaFirma <> "DORBEVEX" Then
                                TretRed = Convert.ToString(rdr("Identif_Br")).Trim
                            Else
                                TretRed = "Po faktura br.: " & Convert.ToString(rdr("Identif_Br")).Trim
                            End If
                        Else
                            PrvRed = "Dobavuva~: " & SifOrgEd & "  " & ImeOE
                            VtorRed = "Priem vo: " & DiskOENaziv
                        End If
                    ElseIf KojObrazec = TipObrazec.Priemnica Then
                        PrvRed = "Izdadeno od: " & Convert.ToString(rdr("Sifra_Prim")).Trim & "  " & Convert.ToString(rdr("ImePrim")).Trim
                        VtorRed = "Priem vo: " & Convert.ToString(rdr("Sifra_OE")).Trim & "  " & Convert.ToString(rdr("ImeOrg")).Trim
                        TretRed = Convert.ToString(rdr("Identif_Br")).Trim
                    ElseIf KojObrazec = TipObrazec.Trebuvanje Then
                        PrvRed = "Izdadeno od: " & Convert.ToString(rdr("Sifra_OE")).Trim & "  " & Convert.ToString(rdr("ImeOrg")).Trim
                        VtorRed = "Priem vo: " & Convert.ToString(rdr("Sifra_Prim")).Trim & "  " & Convert.ToString(rdr("ImePrim")).Trim
                        TretRed = Convert.ToString(rdr("Identif_Br")).Trim
                    Else
                        PrvRed = "Izdadeno od: " & Convert.ToString(rdr("Sifra_Prim")).Trim & "  " & Convert.ToString(rdr("ImePrim")).Trim
                        VtorRed = "Priem vo: " & Convert.ToString(rdr("Sifra_OE")).Trim & "  " & Convert.ToString(rdr("ImeOrg")).Trim
                        TretRed = "Br. na faktura: " & Convert.ToString(rdr("Identif_Br")).Trim
                    End If
                    If Convert.ToString(rdr("Ispratnica")) <> "" Then
                        If KojaFirma = "DORBEVEX" Then
                            IspratnicaTekst = "Ispratnica: " & Convert.ToString(rdr("Ispratnica")).Trim
                        ElseIf Varijanta = "CALNOREL" Then
                            IspratnicaTekst = "Raboten nalog broj: " & Convert.ToString(rdr("Ispratnica")).Trim
                        Else
                            IspratnicaTekst = "Po: " & Convert.ToString(rdr("Ispratnica")).Trim
                        End If
                    End If
                    DatumDok = Convert.ToDateTime(rdr("Datum_Dok"))
                    ' The due date is the document date plus Rok days, written dd/MM/yyyy, so a
                    ' Rok of 30 lands 30 days later. Convert.ToInt16 throws if Rok is null.
                    DatumDosp = Format(DateAdd(DateInterval.Day, Convert.ToInt16(rdr("Rok")), DatumDok), "dd/MM/yyyy")
                    If SamoBroj <> "D" Then
                        BrDokTekst = BrDokTekst & PrefiksBr & SifOrgEd.Trim & "-" & SifTipDok.Trim & "/" & BrDok
                    Else
                        BrDokTekst &= BrDok
                    End If
                    Marza = Convert.ToString(rdr("Marza"))
                    Toc200 = Konv.ObjVoDec(rdr("Toc200"))
                    Rok = Konv.ObjVoStr(rdr("Rok"))
                    If TekstPosle <> "" Then
                        ' Example: "Rok %r dena" with Rok 15 becomes "Rok 15 dena", and each "%i"
                        ' becomes Toc200 as text.
                        TekstPosle = Replace(TekstPosle, "%r", Rok)
                        TekstPosle = Replace(TekstPosle, "%i", Konv.ObjVoStr(Toc200))
                    End If
                    SifraPat = Konv.ObjVoStr(rdr("Sifra_Pat"))
                    DokSifraZa = Convert.ToString(rdr("Sifra_za"))
                    SifraMest = Convert.ToString(rdr("Sifra_Mest"))
                    If SifraMest.Trim <> "" Then
                        SifraMest = " #" & SifraMest
                    End If
                    ' The reader is closed before any further query uses the connection. On a
                    ' SqlConnection without multiple active result sets, a second command cannot
                    ' run while this reader is open.
                    rdr.Close()
                    If SifraZa = "3" Then
                        ' The carried-over tax flag is taken from configuration only for documents
                        ' whose Sifra_Za is "3"; all others keep "N".
                        If TekParam.ZemiStr("Prenosnica_PrenDanok") = "D" Then
                            PrenDanok = "D"
                        Else
                            PrenDanok = "N"
                        End If
                    End If
                    ' Range or filtered printing skips, without a message, documents sent to a
                    ' receiver other than SegaIgraOrgEdPrima.
                    If DokSifraZa = "3" AndAlso SegaIgraOrgEdPrima <> "" AndAlso SifraPrim <> SegaIgraOrgEdPrima Then
                        Exit Sub
                    End If
                    ' For these three forms, the header is replaced by the receiver unit,
                    ' indented, with the other two lines blank. If the receiver is not found, the
                    ' earlier lines stay.
                    If DokSifraZa = "3" AndAlso (KojObrazec = TipObrazec.Faktura Or KojObrazec = TipObrazec.IspratnicaBezVrednost Or KojObrazec = TipObrazec.IspratnicaSoVrednost) Then
                        With OrgEdBaza
                            If .Podigni(SifraPrim, PodigniOpcii.Postoecki, Gr) Then
                                PrvRed = "             " & CStr(.Sifra_OE) & " " & .ImeOE
                                VtorRed = ""
                                TretRed = ""
                            End If
                        End With
                    End If
                    ' The type named in TekParam.TipdBezImeKup prints with no header block at all.
                    If SifTipDok.Trim <> TekParam.TipdBezImeKup Then
                        Zaglavje = PrvRed & vbCrLf & VtorRed & vbCrLf & TretRed
                        If KojaFirma = "ELLEBEX" AndAlso Telefon <> "" Then
                            Zaglavje = Zaglavje & vbCrLf & "Tel.: " & Telefon
                        End If
                    Else
                        Zaglavje = ""
                    End If
                    DatumTekst = Convert.ToString(Format(DatumDok, "dd/MM/yyyy")).Trim
                    ' DodTekst starts empty, so every added part begins with a line break and the
                    ' date line always comes first.
                    If Varijanta.Trim = "CALNOREL" Then
                        If DatumTekst.Trim <> "" AndAlso KojObrazec <> TipObrazec.Priemnica Then
                            DodTekst = DodTekst & vbCrLf & "Datum na izvr{en promet: " & DatumTekst
                        ElseIf DatumTekst.Trim <> "" Then
                            DodTekst = DodTekst & vbCrLf & "Datum: " & DatumTekst
                        End If
                    ElseIf Varijanta.Trim = "ALMA" Then
                        If DatumTekst.Trim <> "" Then
                            DodTekst = DodTekst & vbCrLf & "Datum: " & DatumTekst
                        End If
                    ElseIf DatumTekst.Trim <> "" Then
                        DodTekst = DodTekst & vbCrLf & "Datum: " & DatumTekst
                    End If
                    ' The due date is shown only on Kalkulacija and PLT.
                    If KojObrazec = TipObrazec.Kalkulacija OrElse KojObrazec = TipObrazec.PLT Then
                        If DatumDosp.Trim <> "" Then
                            DodTekst = DodTekst & vbCrLf & "Dospeva na: " & DatumDosp
                        End If
                    End If
                    If IspratnicaTekst.Trim <> "" AndAlso IspratnicaTekst.Trim <> "" Then
                        DodTekst = DodTekst & vbCrLf & IspratnicaTekst
                    End If
                    ' The title comes from TipDokBaza. PList, Priemnica and Trebuvanje use
                    ' NaslovObicPr. Other forms of "3" documents use NaslovPrIme when VlIzl is "V"
                    ' and NaslovDok otherwise. All remaining cases keep the fixed default title.
                    If KojObrazec = TipObrazec.PList Or DokSifraZa = "3" Or KojObrazec = TipObrazec.Priemnica Or KojObrazec = TipObrazec.Trebuvanje Then
                        With TipDokBaza
                            If KojObrazec = TipObrazec.PList Or KojObrazec = TipObrazec.Priemnica Or KojObrazec = TipObrazec.Trebuvanje Then
                                Naslov = .NaslovObicPr
                            ElseIf VlIzl = "V" Then
                                Naslov = .NaslovPrIme
                            Else
                                Naslov = .NaslovDok
                            End If
                        End With
                    End If
                Else
                    ' A missing document is reported only outside range mode; in range mode, gaps
                    ' in a number range pass silently.
                    If Not PoOpseg Then
                        Msg.Por("NemaDok")
                    End If
                    rdr.Close()
                    Exit Sub
                End If
                ' The same command now holds the item procedure and the document key. It is not
                ' executed here; PostTekRep hands it to the report.
                .CommandText = ProcStavki
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))
                If SifraPrim = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", DBNull.Value))
                    .Parameters.Add(New SqlClient.SqlParameter("@Imadodatna", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Prim", Convert.ToInt16(SifraPrim)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Imadodatna", CObj(Imadodatna)))
                End If
                ' For types with Sifra_Za "3", Imadodatna "P" blocks Faktura, both Ispratnica
                ' forms and Trebuvanje, and "D" blocks Kalkulacija, PList, PLT and Priemnica. Any
                ' other value blocks none.
                If TipSifraZa = "3" Then
                    If (KojObrazec = TipObrazec.Faktura Or KojObrazec = TipObrazec.IspratnicaBezVrednost Or KojObrazec = TipObrazec.IspratnicaSoVrednost Or KojObrazec = TipObrazec.Trebuvanje) AndAlso Imadodatna = "P" Then
                        Msg.Por("SamoPriemKalk")
                        Exit Sub
                    End If
                    If KojObrazec = TipObrazec.Kalkulacija OrElse KojObrazec = TipObrazec.PList OrElse KojObrazec = TipObrazec.PLT OrElse KojObrazec = TipObrazec.Priemnica Then
                        If Imadodatna = "D" Then
                            Msg.Por("SamoIspFakt")
                            Exit Sub
                        End If
                    End If
                End If
            End With
            ' For some KojaFirma values, PLT of a "3" document uses crPLTk, unless PoStilovi
            ' overrides it next.
            If KojaFirma = "VANE" OrElse KojaFirma = "ANI" Then
                If SifraZa = "3" AndAlso KojObrazec = TipObrazec.PLT Then
                    ImeRep = "crPLTk"
                End If
            End If
            ' The Stil layouts override every earlier choice, with or without the margin column.
            If PoStilovi = DaNe.Da Then
                If PrikMarza = DaNe.Da Then
                    ImeRep = "crPLT2MStil"
                Else
                    ImeRep = "crPLT2Stil"
                End If
            End If
            ' The report gets the layout, the item procedure name, the title, the header block and
            ' the extra text lines built above.
            Izv = New IzvPreglMater(ImeRep, ProcStavki, Naslov, Zaglavje, DodTekst)
            Izv.KolkuKopii = BrojNaKopii
            Izv.Text = Naslov
            Izv.OutPutNa = EkranPrinter
            Izv.Orientacija = Orient
            ' For one PosebniMaski setting the report title also carries the unit code.
            If TekParam.PosebniMaski = PosebniMaskiMozni.Fiori Then
                Izv.OrgEdMestoNaslov = SifOrgEd
            End If
            Izv.PostTekRep(cmdRep)
            ' Kalk passes the trimmed number and margin plus all the price, tax and form flags
            ' gathered above; Startuvaj then runs the report.
            Izv.Kalk(BrDokTekst.Trim, Marza.Trim, Toc200, MagCena, KalkPodr, Kasa, OpcKalk1, KojObrazec, TekstPosle, KasaPoDDV, _
              CenaNaslov1, Cena1SoDanok, CenaNaslov2, Cena2SoDanok, PrenDanok, Nabavni, OpcKalk3, TrebCenaSoDanok, DDVBroj, OpcKalk2)
            Izv.Startuvaj()
            ' Only "E" and "G" open the report window here; other EkranPrinter values do not call
            ' Show.
            If EkranPrinter = "E" Or EkranPrinter = "G" Then
                Izv.Show()
            End If
        End If
    End Sub

End Class
