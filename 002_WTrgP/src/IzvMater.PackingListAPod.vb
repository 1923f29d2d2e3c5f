' Builds and launches material-accounting reports through the IzvPreglMater viewer.
' PackingListAPod checks its keys and the form type, then reads one document header with
' sp_PodigniDevfSite. From that header it builds a customer address block and a reference/date
' block. It then passes layout variables to NajdiPodZaDok and, for invoices, reads a bank account,
' before handing the detail command, a Logo subreport query and the formatting values to the
' viewer. PreglIsporSoPren turns its filters into a caption and nullable stored-procedure
' parameters for a delivery report. Both use the viewer in the same order: construct it, set the
' output properties, post the main command, configure it, call Startuvaj, and call Show only for
' "E" or "G" output.
Imports System.Data.SqlClient

Partial Public Class IzvMater
#Region "Izveshtai Materijalno Poslovanje"

    ''' <summary>
    ''' Produces the packing list for one document, identified by unit, number and document code. It
    ''' returns silently when fewer than one copy is requested. It shows a message and stops when a
    ''' key is blank, when the form kind does not suit the document type's Sifra_Za, or when no
    ''' header row exists.
    ''' </summary>
    Public Shared Sub PackingListAPod(ByVal EkranPrinter As String, _
                                    ByVal SifOrgEd As String, _
                                    ByVal BrDok As String, _
                                    ByVal KojObrazec As TipObrazec, _
                                    ByVal SifraDok As String, _
                                    ByVal BrojNaKopii As Integer)
        If BrojNaKopii < 1 Then
            Exit Sub
        End If
        '-----------------------------------
        Dim MestoIIsl As String
        Dim ReOperacija As String
        Dim ContactMail As String
        Dim ImeKup2 As String
        Dim ContactFaks As String
        Dim sKupacSifra As String
        Dim BarKod As String
        Dim StrSi As String
        Dim Bruto As String
        Dim sCmd, sCmd2, sCmdSubRep As New SqlCommand
        Dim Dat As DateTime
        Dim DatVaz, sSmetkaAdr As String
        Dim KontrZbir As Decimal
        Dim AdresaRegKup As String
        Dim BrBanki, PTV As Integer
        Dim DenLogo, ImePP As String
        Dim PodDivText1, PodDivText2, PodDivText3, PodDivText4, PodDivText5, PodDivText6, PodDivText7, PodDivText8 As Font
        Dim ger As IzvPreglMater
        Dim NekIBAN As String
        Dim LogoID As Integer
        Dim ImeKup, sIz, BrJRegK, KratOpisValuta, sNazOR, VidSamoIki96, Vozac, TekFirma, SmetkaStr, VidPlakanje, NekDeset As String
        Dim ElemKup, ElemZgeda, ElemBank, ElemNar, ElemFirma, ElemDok, ElemNaslov, ElemDatum As Koordinati
        Dim sMesto, NazMag As String
        Dim AdrOE As BazaOrgEd
        Dim obr As BazaTipDok
        Dim NazObrazec, LabelaObrazec, Neto As String
        Dim Greska As Greski
        Dim KomentarZaIznos, PrevozFaktura, GKSmetka, PodrFra, PrefFra, SoZborDenari, ContactMobil, ContactIme, GKBanka As String
        Dim SamoBrDok, TypeFra, SifraZa, KoiDokF, TekSifraDok, KojaValuta, SystemValuta, NazBazRep As String
        '------------------------
        Dim NazReport As String = "crPackingListAPod1"
        NazBazRep = "sp_StavkiPoDevFDok"
        NazObrazec = "PACKING LIST"
        '-------------------------------------------
        Dim PomTekst, NaslovLinija, ZaKoj As String
        ' Handed to the viewer as Orientacija.
        Dim KoiDokSql As String = "P"
        '-------------------------------------------
        NekDeset = ""
        sKupacSifra = ""
        AdrOE = New BazaOrgEd
        obr = New BazaTipDok
        ImeKup = ""
        sIz = ""
        MestoIIsl = ""
        sMesto = ""
        '----------------------------------
        Dim SufFra, BaraVal As String
        Dim dr1 As SqlDataReader
        Dim Tab1Dok, Tab1tok, Tab2Dok, Tab2Tarif, Tab3Tarif, Tab3Pdv, Potpisnik, TekstPosle, TekstPred, bSamoResetSF, KoiDok, PrikazCena As String
        Dim PodDivWidth, PodLinijaWidth As Integer
        Dim KomentarZaVK As String
        Dim ZemiDirect As String = ""
        '------------
        sNazOR = " "
        StrSi = " "
        DatVaz = ""
        PodrFra = "S"
        PrefFra = ""
        SmetkaStr = ""
        TekstPosle = ""
        TekstPred = ""
        KratOpisValuta = "EUR"
        KojaValuta = ""
        ' Trimmed system currency code. It is later compared with the document's KojaVal to choose
        ' local-language labels.
        SystemValuta = TekParam.ZemiStr("SifraDenar").Trim
        LabelaObrazec = ""
        VidSamoIki96 = ""
        TekSifraDok = ""
        PrikazCena = ""
        TypeFra = "No "
        ' When this parameter is "D", the printed document number is the bare BrDok instead of the
        ' composed prefix-unit-code-number form.
        SamoBrDok = TekParam.ZemiStr("Samo_BrDok")
        TekFirma = TekParam.KojaFirma.Trim
        KontrZbir = 0
        DenLogo = "D"
        PomTekst = ""
        '--------------------------------------
        SifOrgEd = SifOrgEd.Trim
        BrDok = BrDok.Trim
        ' Unit and number are trimmed first, so values made only of spaces count as blank.
        ' SifraDok is compared without trimming.
        If SifOrgEd = "" Or BrDok = "" Or SifraDok = "" Then
            Msg.Por("MoraOrgSifBrDok")
            Exit Sub
        End If
        '-----------------------------------------------------
        If obr.Podigni(SifraDok, PodigniOpcii.Postoecki, Greska) Then
            LabelaObrazec = obr.ImeDok
            SifraZa = obr.Sifra_Za
        End If
        '----------------------------------------------
        Select Case SifraZa
            Case "1"
                If Not (KojObrazec = TipObrazec.Faktura Or _
                        KojObrazec = TipObrazec.IspratnicaBezVrednost Or _
                        KojObrazec = TipObrazec.IspratnicaSoVrednost) Then
                    Msg.Por("NePriemnKalk")
                    Exit Sub
                End If
            Case "2"
                If Not (KojObrazec = TipObrazec.Kalkulacija Or _
                        KojObrazec = TipObrazec.PList Or _
                        KojObrazec = TipObrazec.PLT) Then
                    Msg.Por("NeIspFakt")
                    Exit Sub
                End If
        End Select
        ' Only invoice output sets KoiDokF, which gates reading the address fields below. It also
        ' takes the numbering subdivision, prefix and suffix from parameters.
        If KojObrazec = TipObrazec.Faktura Then
            KoiDokF = "F"
            PodrFra = Konv.ObjVoStr(TekParam.FraPodr)
            PrefFra = TekParam.PrefixFri
            SufFra = TekParam.SufixFri
        End If
        ' One command object serves twice. It first reads the header, then is reloaded with
        ' NazBazRep and the same three keys, so the viewer later runs it for the detail rows.
        With sCmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniDevfSite"
            .Parameters.Clear()
            ' Convert.ToInt16 and Convert.ToInt32 raise an exception for keys that are not numeric
            ' or that exceed their range.
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            .Parameters.Add(New SqlParameter("@Broj_DevF", Convert.ToInt32(BrDok)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", Konv.ObjVoInt(SifraDok)))
            dr1 = .ExecuteReader()
            ' Only the first row is used. Several columns land in variables named for other
            ' things, such as Koleti into VidPlakanje and Vozilo into KomentarZaVK. DevFakt prints
            ' each value in the slot of the variable that holds it.
            If dr1.Read() Then
                TekSifraDok = Konv.ObjVoStr(dr1("Sifra_Dok"))
                SmetkaStr = Konv.ObjVoStr(dr1("KojaSmetka"))
                BarKod = Konv.ObjVoStr(dr1("Banka"))
                PrevozFaktura = Konv.ObjVoStr(dr1("Paritet"))
                VidPlakanje = Konv.ObjVoStr(dr1("Koleti"))
                Bruto = Konv.ObjVoStr(dr1("Bruto"))
                Neto = Konv.ObjVoStr(dr1("Neto"))
                BaraVal = Konv.ObjVoStr(dr1("Swift"))
                KomentarZaVK = Konv.ObjVoStr(dr1("Vozilo"))
                TekstPosle = Konv.ObjVoStr(dr1("TekstPosle"))
                TekstPred = Konv.ObjVoStr(dr1("TekstPred"))
                KomentarZaIznos = Konv.ObjVoStr(dr1("Paleti"))
                PrikazCena = Konv.ObjVoStr(dr1("Usluzna"))
                VidSamoIki96 = Konv.ObjVoStr(dr1("IspZemja"))
                KontrZbir = Konv.ObjVoDec(dr1("DevIznos"))
                DenLogo = Konv.ObjVoStr(dr1("DenLogo"))
                ImeKup2 = Konv.ObjVoStr(dr1("Alt_ImeKup"))
                Dat = Convert.ToDateTime(dr1("Datum_Dok"))
                ' Each non-empty address part gets a leading vbCrLf, so the joined block shows one
                ' part per line and empty parts add nothing.
                If KoiDokF = "F" Then
                    If Convert.ToString(dr1("ImeKup")).Trim <> "" Then
                        ImeKup = Convert.ToString(dr1("ImeKup")).Trim
                    End If
                    If Convert.ToString(dr1("Adresa")).Trim <> "" Then
                        MestoIIsl = vbCrLf + Convert.ToString(dr1("Adresa")).Trim
                    End If
                    If Convert.ToString(dr1("ImeKup2")).Trim <> "" Then
                        sIz = vbCrLf + Convert.ToString(dr1("ImeKup2")).Trim
                    End If
                    If Convert.ToString(dr1("Posta")).Trim <> "" Or Convert.ToString(dr1("SMesto")).Trim <> "" Then
                        ' Post code and place are joined with two spaces and then trimmed. If one
                        ' is empty the other stands alone, so post code "1000" with an empty place
                        ' gives "1000".
                        sMesto = vbCrLf + (Convert.ToString(dr1("Posta")).Trim + "  " + Convert.ToString(dr1("SMesto"))).Trim
                    End If
                    '-----------------------------------------------------------
                    If Konv.ObjVoStr(dr1("Zemja")).Trim <> "" Then
                        ZemiDirect = vbCrLf + Convert.ToString(dr1("Zemja"))
                    End If
                    If Konv.ObjVoStr(dr1("Danocen")).Trim <> "" Then
                        sSmetkaAdr = vbCrLf + Convert.ToString(dr1("Danocen"))
                    End If
                End If
                '-----------------------------------------------------------------
                DatVaz = Format(DateAdd(DateInterval.Day, Convert.ToInt16(dr1("Rok")), Dat), "dd/MM/yyyy")
                ' Example with empty suffix: TypeFra "No ", prefix "X", unit "3", code "12" and
                ' number "45" give "No X3-12/45". For non-invoice forms the prefix stays empty.
                If SamoBrDok <> "D" Then
                    StrSi = TypeFra + PrefFra + SifOrgEd.Trim + "-" + SifraDok + "/" + BrDok + SufFra
                Else
                    StrSi = BrDok
                End If
                '------------------------------------------------------
                KojaValuta = Konv.ObjVoStr(dr1("KojaVal"))
                ' Local-language labels are used when prices are shown and the document is in the
                ' system currency. Otherwise they are used when DenLogo is "D", and English labels
                ' in all other cases. The same test is repeated for the date lines so the whole
                ' block uses one language.
                If PrikazCena = "D" And KojaValuta = SystemValuta Then
                    sKupacSifra = "Pov. na br.: " + Convert.ToString(dr1("Sifra_Kup")) + vbCrLf
                Else
                    If DenLogo = "D" Then
                        sKupacSifra = "Pov. na br.: " + Convert.ToString(dr1("Sifra_Kup")) + vbCrLf
                    Else
                        sKupacSifra = "Ref. No.: " + Convert.ToString(dr1("Sifra_Kup")) + vbCrLf
                    End If
                End If
                ' All needed columns have been copied out by now, so the reader is closed before
                ' the currency lookup.
                dr1.Close()
                ' An empty or unknown currency code keeps the "EUR" default for KratOpisValuta.
                If KojaValuta <> "" Then
                    Dim bazVal As New BazaValuti
                    If bazVal.Podigni(KojaValuta, PodigniOpcii.Postoecki, Greska) Then
                        KratOpisValuta = bazVal.ImeVal
                    End If
                End If
                If PrikazCena = "D" And KojaValuta = SystemValuta Then
                    sKupacSifra = sKupacSifra + "Datum: " + Convert.ToString(Format(Dat, "dd/MM/yyyy")).Trim + vbCrLf
                    ' The due-date line is omitted when DatVaz is blank or when TekFirma equals
                    ' the one firm code excluded here.
                    If DatVaz.Trim <> "" Then
                        If TekFirma <> "DORBEVEX" Then
                            sKupacSifra = sKupacSifra + "Dospeva na: " + DatVaz
                        End If
                    End If
                Else
                    If DenLogo = "D" Then
                        sKupacSifra = sKupacSifra + "Datum: " + Convert.ToString(Format(Dat, "dd/MM/yyyy")).Trim + vbCrLf
                    Else
                        sKupacSifra = sKupacSifra + "Date: " + Convert.ToString(Format(Dat, "dd/MM/yyyy")).Trim + vbCrLf
                    End If
                    If DatVaz.Trim <> "" Then
                        If TekFirma <> "DORBEVEX" Then
                            sKupacSifra = sKupacSifra + "Due on: " + DatVaz
                        End If
                    End If
                End If
            Else
                '-------------------------------------------------------------------------------------------
                Msg.Por("NemaDok")
                ' With no header row, the reader is closed and no report is built.
                dr1.Close()
                Exit Sub
            End If
            'ovde se povikuvaat kriteriumite za zadavanje na sql komandata
            .CommandText = NazBazRep
            '---- dodavanje na parametri na sql komandata ----
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            .Parameters.Add(New SqlParameter("@Broj_DevF", Convert.ToInt32(BrDok)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", Konv.ObjVoInt(SifraDok)))
            '------------------------------------------------
        End With
        '-------------------------------------------------------------
        NekDeset = ImeKup + sIz + MestoIIsl + sMesto + ZemiDirect + sSmetkaAdr
        ' The document family code passed to NajdiPodZaDok. The many variables handed to that call
        ' are the same ones that DevFakt and FormatFaktLogo later pass to the viewer.
        KoiDok = "DF"
        '---------------------------------------------------------------------------------
        'negde ovde se pronajdeni zgedata za dadeniot dokument
        NajdiPodZaDok(KoiDok, Convert.ToInt32(SifOrgEd), Convert.ToInt32(SifraDok), BrJRegK, ReOperacija, NazMag, ZaKoj, _
                           BarKod, AdresaRegKup, bSamoResetSF, ImePP, Tab1Dok, Tab1tok, Tab2Dok, Tab2Tarif, Tab3Tarif, Tab3Pdv, _
                           PodDivText5, PodDivText7, PodDivText4, PodDivText8, PodDivText6, PodDivText3, _
                           PodDivText1, PodDivText2, ElemNaslov, ElemDok, ElemDatum, LogoID, NaslovLinija, _
                           ContactIme, ContactMobil, ContactFaks, ContactMail, Vozac, PTV, BrBanki, Potpisnik, _
                           ElemKup, ElemZgeda, ElemBank, ElemNar, GKSmetka, SoZborDenari, PodLinijaWidth, PodDivWidth, _
                           GKBanka, ElemFirma, "", "", "", "", "", "")
        ' For invoices with an account code, the BankSmetki record replaces ZaKoj, BarKod and
        ' BaraVal. A non-empty IBAN is appended to the SWIFT text on its own line.
        If KojObrazec = TipObrazec.Faktura Then
            If SmetkaStr.Trim <> "" Then
                'prva smetka
                With sCmd2
                    .Connection = cn
                    .CommandTimeout = TekOpc.TimeOutStd
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_PodigniMatic"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra", SmetkaStr))
                    .Parameters.Add(New SqlParameter("@Tabela", "BankSmetki"))
                    dr1 = .ExecuteReader()
                    If dr1.Read() Then
                        ZaKoj = Convert.ToString(dr1("Smetka")).Trim + ", "
                        BarKod = Convert.ToString(dr1("Banka")).Trim
                        BaraVal = Convert.ToString(dr1("Swift")).Trim
                        NekIBAN = Konv.ObjVoStr(dr1("IBAN")).Trim
                        If NekIBAN <> "" Then
                            BaraVal = BaraVal + vbCrLf + NekIBAN
                        End If
                    End If
                End With
                ' Reached only when SmetkaStr is not blank, which is the only case in which the
                ' reader was reopened.
                dr1.Close()
            End If
            '----------------------------------------
        End If
        ' The address block and the trimmed reference/date block become the viewer's two header
        ' texts.
        ger = New IzvPreglMater(NazReport, NazBazRep, NazObrazec, NekDeset, sKupacSifra.Trim)
        ger.KolkuKopii = BrojNaKopii
        ger.Text = NazObrazec
        ger.OutPutNa = EkranPrinter
        ger.Orientacija = KoiDokSql
        ' sCmd now holds the detail procedure and its keys, not the header query.
        ger.PostTekRep(sCmd)
        With sCmdSubRep
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd
            ' LogoID is whatever value remains after NajdiPodZaDok. CStr writes it into the query
            ' text as digits.
            .CommandText = "Select Picture, PrikPakuv, PrikKomint, AltSifArt, AltImeArt, DecKolic, DecCena, Kasa, IznSoBukvi, PrikSubPoTarifi, MemoGore, MemoDolu, PresmPak, PrikNeispArt, PrikKontrBr, PrikVremePec, DopTekst from Logo where LogoID=" + CStr(LogoID)
        End With
        ger.PostSubReport(sCmdSubRep, "Logo")
        ' Positional call. Several slots take header fields read above under other names, so
        ' changing either the reads or this argument order changes what prints where.
        ger.DevFakt(StrSi, sNazOR, PodrFra, KratOpisValuta, BrJRegK, ReOperacija, NazMag, ZaKoj, BarKod, AdresaRegKup, _
                    bSamoResetSF, ImePP, TekstPosle, Tab1tok, Tab2Dok, Tab2Tarif, Tab3Tarif, Tab3Pdv, VidPlakanje, _
                    Bruto, Neto, BaraVal, KomentarZaVK, PomTekst, KomentarZaIznos, Potpisnik, TekstPred, KontrZbir, _
                    SoZborDenari, PrevozFaktura, "")
        ger.FormatFaktLogo(PodDivText5, PodDivText7, PodDivText4, PodDivText8, PodDivText6, PodDivText3, PodDivText1, _
                            PodDivText2, ElemNaslov, ElemDok, ElemDatum, NaslovLinija, ElemKup, ElemZgeda, ElemBank, _
                            ElemNar, "", PodLinijaWidth, PodDivWidth, ElemFirma)
        '-----------------------------------------------------------
        ger.Startuvaj()
        ' Only "E" and "G" open the viewer window. For any other value, the report is handled by
        ' Startuvaj alone.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            ger.Show()
        End If
    End Sub

    ''' <summary>
    ''' Delivery report over an optional unit or unit group and date range, with or without tax,
    ''' sorted by the Podr option.
    ''' </summary>
    Public Shared Sub PreglIsporSoPren(ByVal EkranPrinter As String, _
                                    ByVal OrgEd As String, _
                                    ByVal KoiOE As String, _
                                    ByVal DatDokOd As String, _
                                    ByVal DatDokDo As String, _
                                    ByVal Danok As DaNe, _
                                    ByVal Podr As PodreduvanjeKomerc)
        Dim sCmd As New SqlClient.SqlCommand
        Dim GenReport As IzvPreglMater
        Dim Ger As String
        Dim NazBazRep As String
        Dim TekstMesecna As String
        Dim GenJazik As String
        Dim GenOriJazik As String
        Dim GenNazivStrana As String
        Dim GerVidSub As String
        Dim AdrGrOE As BazaGrOrg
        Dim AdrOE As BazaOrgEd
        Dim Greska As Greski

        NazBazRep = "sp_Izvestaj_za_Isporaka_SoPren"

        ' Report title, used both as a constructor argument and as the window text.
        GenOriJazik = "IZVE[TAJ ZA ISPORAKA SO PRENOSNICI"
        TekstMesecna = UCase(resOpisi.GetStrRob("p-sodanok")) + vbCrLf

        GenJazik = "D"
        GenNazivStrana = "crIsporSoPren"
        GerVidSub = "S"

        ' Danok No changes the @SoDDV flag from "D" to "N" and switches the subtitle to the
        ' without-tax resource text.
        If Danok = DaNe.Ne Then
            GenJazik = "N"
            TekstMesecna = UCase(resOpisi.GetStrRob("p-bezdanok")) + vbCrLf
        End If

        ' Sort code for PodrSortDir: "A" by name, "K" by quantity, "V" by value. Any other option
        ' keeps "S".
        If Podr = PodreduvanjeKomerc.PoIme Then
            GerVidSub = "A"
        ElseIf Podr = PodreduvanjeKomerc.PoKolic Then
            GerVidSub = "K"
        ElseIf Podr = PodreduvanjeKomerc.PoVrednost Then
            GerVidSub = "V"
        End If

        ' For the caption, OrgEd takes precedence over KoiOE. If the lookup fails, no caption line
        ' is added.
        If OrgEd <> "" Then
            AdrOE = New BazaOrgEd
            If AdrOE.Podigni(OrgEd, PodigniOpcii.Postoecki, Greska) Then
                Ger += OrgEd + " " + AdrOE.ImeOE + vbCrLf
            End If
        ElseIf KoiOE <> "" Then
            AdrGrOE = New BazaGrOrg
            If AdrGrOE.Podigni(KoiOE, PodigniOpcii.Postoecki, Greska) Then
                Ger += KoiOE + " " + AdrGrOE.ImeGrOrg + vbCrLf
            End If
        End If
        ' The date range appears in the caption only when a start date is given.
        If DatDokOd <> "" Then
            Ger += "dok. od " + Konv.DateTimeVoDat(DatDokOd) + " do " + Konv.DateTimeVoDat(DatDokDo)
        End If

        With sCmd
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutOgromen
            .CommandType = CommandType.StoredProcedure
            .CommandText = NazBazRep
            ' Each empty filter is sent as DBNull, so the procedure receives SQL NULL for it.
            ' Unlike the caption, both unit filters are sent when both are supplied. Non-empty
            ' dates go through Convert.ToDateTime, which throws on text it cannot parse.
            If OrgEd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEd)))
            End If
            If KoiOE = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@KoiOE", KoiOE))
            End If
            If DatDokOd = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", Convert.ToDateTime(DatDokOd)))
            End If
            If DatDokDo = "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", Convert.ToDateTime(DatDokDo)))
            End If
            .Parameters.Add(New SqlClient.SqlParameter("@SoDDV", GenJazik))

        End With

        GenReport = New IzvPreglMater(GenNazivStrana, NazBazRep, GenOriJazik, Ger, TekstMesecna)
        GenReport.Text = GenOriJazik
        GenReport.OutPutNa = EkranPrinter
        ' Passed as Orientacija "L", where the packing list passes "P".
        GenReport.Orientacija = "L"
        GenReport.PostTekRep(sCmd)

        ' Sorting is set after the command is posted and before Startuvaj, the same order the
        ' packing list follows for its formatting calls.
        GenReport.PodrSortDir(GerVidSub)
        GenReport.Startuvaj()

        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            GenReport.Show()
        End If

    End Sub

#End Region

End Class
