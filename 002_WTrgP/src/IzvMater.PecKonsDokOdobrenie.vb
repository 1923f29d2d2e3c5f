' Two shared routines print a document through the IzvPreglMater report viewer. PecKonsDok reads
' the document header with one stored-procedure call and builds a customer block, an info block
' and a document number from it. It then points the same command at the row procedure and hands it
' to the viewer. Odobrenie checks the document type through BazaTipDok, builds a command for
' sp_Odobrenie and a number string, then drives the same viewer. Both follow one call order:
' construct the viewer, set copies, title, output and orientation, then PostTekRep, PostSubReport
' for the Logo row, the format calls and Startuvaj, with Show only for screen targets.
Option Strict Off
Option Explicit On
Imports WTrgP.VB
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Partial Public Class IzvMater

    ''' <summary>
    ''' Prints one document identified by organisational unit, document code and number. KomErr is
    ''' used twice: first to read the header, then, with its text and parameters replaced, as the
    ''' row source given to the viewer. The layout lookup and the bank account lookup run only for
    ''' the Faktura form.
    ''' </summary>
    Public Shared Sub PecKonsDok(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal BrDok As String, ByVal KojObrazec As TipObrazec, ByVal PoOpseg As Boolean, ByVal BrojNaKopii As Integer, ByVal SifraDok As String, ByVal Kratok As DaNe, ByVal DatPec As String, ByVal VoDenari As DaNe)
        ' A copy count of zero or less returns at once, before any validation or message.
        If BrojNaKopii < 1 Then Exit Sub

        Dim IminFirma, PripBr, DDDSvrz, TipDDV, InfoDok, NazBanka, Broj_Dok, Bruto As String
        Dim KomCrLogo, KomErr, KomFirma As New SqlClient.SqlCommand
        Dim DatDok As Date
        Dim DatePom, DatumMag As String
        Dim DevIznos As Decimal
        Dim DevIminus As String
        Dim Br1, Br2 As Integer
        Dim lDevDatumPV, IMinusPrv As String
        Dim MT As System.Drawing.Font
        Dim MTNasl As System.Drawing.Font
        Dim MTKup As System.Drawing.Font
        Dim MTFirma As System.Drawing.Font
        Dim MCrt As System.Drawing.Font
        Dim MTIminFirma As System.Drawing.Font
        Dim MTAdrFirma As System.Drawing.Font
        Dim MTTabela As System.Drawing.Font
        Dim IzvPregl As IzvPreglMater
        Dim Ident_Broj As String
        Dim LogoID As Integer
        Dim NazivFirma, ImeKup2, PriP, SifraVal, IminVal, AMDDV, AMinusKom, KojaSmetka, Koleti, TekstKupuvac As String
        Dim FGoreOd, FDoleOd, FGoreDo, FDoleDo, FKolonaOd, FKolonaDo, FNaslovOd, FNaslovDo As Koordinati
        Dim KursDenar As Decimal
        Dim AdresaFirma, AMinusKom1 As String
        Dim BOrgEd As BazaOrgEd
        Dim BDocTip As BazaTipDok
        Dim NaslovDok, NazivPm, Neto As String
        Dim Grska As Greski
        Dim Paleti, NasTab, TipZnakDDD, SelektFirma, BrDokMag, KlASN, ZamRab, DatumDokMag As String
        Dim ProcKD_I, ProcKD_V As Integer
        Dim Samo_BrDok, BrPom2, KlDin, SifraDokPod, KlVal, SifraPm, cStavkaSP As String
        ' Kratok = Da switches the report to "crKonsDokK". cStavkaSP is both the command text for
        ' the rows and a name passed to the viewer constructor.
        Dim cStavka As String = "crKonsDok"
        cStavkaSP = "sp_StavkiPoDevKons"
        Dim DC_SamoProc, NazPodDodCenKom, Smetka As String
        Dim Kljuc As String = "P"

        TekstKupuvac = ""
        InfoDok = ""
        BOrgEd = New BazaOrgEd
        BDocTip = New BazaTipDok
        NazivFirma = ""
        ImeKup2 = ""
        IminFirma = ""
        AdresaFirma = ""
        Dim SelektKomint, VoPoTr, Swift As String
        Dim DinSl As SqlClient.SqlDataReader
        Dim IMinusFirma, AMinusFirma, NazMatAlt, NazMatPrik, OsnTar, NazivITar, JM, AMDVR, AMKOM, NazPodDodCen, TipDDD, VrstaPec, Vozilo As String
        Dim SDrzava As String = ""
        IminVal = " "
        Broj_Dok = " "
        DatePom = ""
        TipZnakDDD = "S"
        SelektFirma = ""
        KojaSmetka = ""
        AMDVR = ""
        AMKOM = ""
        ' "EUR" is kept unless the header gives a currency code and BazaValuti can load it.
        SifraVal = "EUR"
        KlVal = ""
        SifraPm = TekParam.ZemiStr("SifraDenar").Trim()
        NazivPm = ""
        VrstaPec = ""
        AMDDV = ""
        SifraDokPod = ""
        TipDDD = ""
        BrPom2 = "Br "
        Samo_BrDok = TekParam.ZemiStr("Samo_BrDok")
        DevIznos = 0
        lDevDatumPV = ""
        ProcKD_V = TekParam.ZemiInt("ProcKD_V")
        ProcKD_I = TekParam.ZemiInt("ProcKD_I")
        ' A rate of 1 stays in effect unless VoDenari is Da. KonsDokProc receives it either way.
        KursDenar = 1
        DC_SamoProc = ""
        VoPoTr = "N"

        SifOrgEd = SifOrgEd.Trim
        BrDok = BrDok.Trim
        ' SifOrgEd and BrDok are trimmed first, but SifraDok is checked as given. The warning
        ' appears only for single prints (PoOpseg False), so range printing skips bad entries
        ' silently.
        If SifOrgEd = "" Or BrDok = "" Or SifraDok = "" Then
            If PoOpseg = False Then
                Msg.Por("MoraOrgSifBrDok")
            End If
            Exit Sub
        End If

        If Kratok = DaNe.Da Then
            cStavka = "crKonsDokK"
        End If

        ' Only the Faktura form sets KlDin to "F". For other forms the customer fields and
        ' NajdiPodZaDok are skipped, so LogoID stays 0 and the layout arguments keep their
        ' defaults.
        If KojObrazec = TipObrazec.Faktura Then
            KlDin = "F"
            TipZnakDDD = Konv.ObjVoStr(TekParam.FraPodr)
            SelektFirma = TekParam.PrefixFri
            SelektKomint = TekParam.SufixFri
        End If

        Dim KupDob As String
        Dim BVal As BazaValuti
        Dim TipPodZaStavka As String

        With KomErr
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniDevKonsSite"
            .Parameters.Clear()
            ' Convert.ToInt16 and Convert.ToInt32 throw on non-numeric or out-of-range text, so
            ' the key fields must already be numeric.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Kons", Convert.ToInt32(BrDok)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Konv.ObjVoInt(SifraDok)))

            DinSl = .ExecuteReader
            If DinSl.Read = True Then

                NaslovDok = UCase(Convert.ToString(DinSl("NaslovDok")))
                SifraDokPod = Konv.ObjVoStr(DinSl("Sifra_Dok"))
                VrstaPec = UCase(Convert.ToString(DinSl("VlIzl")))
                KojaSmetka = Konv.ObjVoStr(DinSl("KojaSmetka"))
                NazBanka = Konv.ObjVoStr(DinSl("Banka"))
                Koleti = Konv.ObjVoStr(DinSl("Koleti"))
                Bruto = Konv.ObjVoStr(DinSl("Bruto"))
                Neto = Konv.ObjVoStr(DinSl("Neto"))
                Swift = Konv.ObjVoStr(DinSl("Swift"))
                Vozilo = Konv.ObjVoStr(DinSl("Vozilo"))
                AMDVR = Konv.ObjVoStr(DinSl("TekstPosle"))
                AMKOM = Konv.ObjVoStr(DinSl("TekstPred"))
                Paleti = Konv.ObjVoStr(DinSl("Paleti"))
                lDevDatumPV = Konv.ObjVoStr(DinSl("Ecd"))
                AMDDV = Konv.ObjVoStr(DinSl("IspZemja"))
                Ident_Broj = Konv.ObjVoStr(DinSl("Identif_Br"))
                DatumMag = Format(Konv.ObjVoDate(DinSl("Datum_Mag")), "dd.MM.yyyy")
                ' In denar mode the foreign amount is multiplied by the row's rate, for example
                ' 100 × 61.5 = 6150. VoPoTr becomes "D" so KonsDokProc knows the amounts are
                ' converted.
                If VoDenari = DaNe.Da Then
                    KursDenar = Konv.ObjVoDec(DinSl("Kurs"))
                    DevIznos = Konv.ObjVoDec(DinSl("DevIznos")) * KursDenar
                    VoPoTr = "D"
                Else
                    DevIznos = Konv.ObjVoDec(DinSl("DevIznos"))
                End If
                If KlDin = "F" Then
                    ' Each address field replaces its empty default only when the column is not
                    ' blank. ImeKup2 gets a leading line break so it prints on its own line.
                    If Convert.ToString(DinSl("ImeKup")).Trim <> "" Then NazivFirma = Convert.ToString(DinSl("ImeKup")).Trim
                    If Convert.ToString(DinSl("Adresa")).Trim <> "" Then IminFirma = Convert.ToString(DinSl("Adresa")).Trim
                    If Convert.ToString(DinSl("ImeKup2")).Trim <> "" Then ImeKup2 = vbCrLf & Convert.ToString(DinSl("ImeKup2")).Trim
                    ' Postal code and place are joined with two spaces and trimmed. "1000" with an
                    ' empty place gives "1000".
                    If Convert.ToString(DinSl("Posta")).Trim <> "" Or Convert.ToString(DinSl("SMesto")).Trim <> "" Then AdresaFirma = (Convert.ToString(DinSl("Posta")).Trim & "  " & Convert.ToString(DinSl("SMesto"))).Trim
                    SDrzava = Convert.ToString(DinSl("Zemja"))
                End If

                ' With Samo_BrDok not "D", unit 3, code 12 and number 45 give "Br " & prefix &
                ' "3-12/45" & suffix. With an empty prefix and suffix this is "Br 3-12/45". With
                ' "D" the number is just "45".
                If Samo_BrDok <> "D" Then
                    Broj_Dok = BrPom2 & SelektFirma & SifOrgEd.Trim & "-" & SifraDok & "/" & BrDok & SelektKomint
                Else
                    Broj_Dok = BrDok
                End If

                KlVal = Konv.ObjVoStr(DinSl("KojaVal"))
                Try
                    ' A non-empty DatPec replaces the stored document date. Rok_Dosp days are then
                    ' added, so 01/03 plus 30 gives 31/03. If a conversion fails, the reader is
                    ' closed before the exception is rethrown.
                    If DatPec = "" Then
                        DatDok = Convert.ToDateTime(DinSl("Datum_Dok"))
                    Else
                        DatDok = Convert.ToDateTime(DatPec)
                    End If
                    DatePom = Format(DateAdd(DateInterval.Day, Convert.ToInt16(DinSl("Rok_Dosp")), DatDok), "dd/MM/yyyy")
                Catch
                    DinSl.Close()
                    Throw
                End Try
                ' Sifra_Kup is the last column read. The reader closes right after, and the
                ' lookups below run on the shared connection.
                InfoDok = "[ifra na komintent: " & Convert.ToString(DinSl("Sifra_Kup")) & vbCrLf
                DinSl.Close()

                If KlVal <> "" Then
                    BVal = New BazaValuti
                    If BVal.Podigni(KlVal, PodigniOpcii.Postoecki, Grska) Then
                        SifraVal = BVal.ImeVal
                    End If
                End If

                ' The label above the address block comes from resources: the supplier label when
                ' VlIzl is "V", the customer label otherwise.
                KupDob = resTek.GetStrRob("m-kupuvac") & vbCrLf
                If VrstaPec = "V" Then
                    KupDob = resTek.GetStrRob("m-dobavuvac") & vbCrLf
                End If
                TekstKupuvac = KupDob & NazivFirma & ImeKup2 & vbCrLf & IminFirma & vbCrLf & AdresaFirma & vbCrLf & SDrzava

                ' VlIzl "V" shows the document date and invoice number. Other kinds show the
                ' warehouse date and the incoming invoice reference. Either reference line is
                ' added only when Identif_Br is not blank.
                If VrstaPec = "V" Then
                    InfoDok = InfoDok & "Datum na faktura: " & Convert.ToString(Format(DatDok, "dd/MM/yyyy")).Trim
                    If Ident_Broj.Trim <> "" Then
                        InfoDok = InfoDok & vbCrLf & "Broj na faktura: " & Ident_Broj
                    End If
                Else
                    InfoDok = InfoDok & "Datum na izlez: " & DatumMag
                    If Ident_Broj.Trim <> "" Then
                        InfoDok = InfoDok & vbCrLf & "Vlezna faktura: " & Ident_Broj
                    End If
                End If
                ' The ECD line is always appended, with the "*z*" marker taken literally.
                InfoDok = InfoDok & vbCrLf & "ECD Br.: " & lDevDatumPV & "  " & DatumMag & "*z*"

            Else
                ' With no header row there is nothing to print. The reader is closed and the
                ' method returns, with a message only for single prints.
                If PoOpseg = False Then Msg.Por("NemaDok")
                DinSl.Close()
                Exit Sub
            End If

            ' The same command object is retargeted to the row procedure with identical key
            ' values. KomErr therefore reaches PostTekRep as the row query, not the header query.
            .CommandText = cStavkaSP
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Kons", Convert.ToInt32(BrDok)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Konv.ObjVoInt(SifraDok)))
        End With

        If KlDin = "F" Then
            TipPodZaStavka = "KD"
            ' For the Faktura form the layout is looked up under type "KD". These same variables
            ' later go to DevProFakt and FormatFaktLogo, and LogoID goes into the Logo query.
            NajdiPodZaDok(TipPodZaStavka, Convert.ToInt32(SifOrgEd), Convert.ToInt32(SifraDok), PriP, PripBr, AMinusKom1, Smetka, NazBanka, DevIminus, NazPodDodCen, IMinusPrv, IMinusFirma, AMinusFirma, NazMatAlt, NazMatPrik, OsnTar, NazivITar, MCrt, MTAdrFirma, MTFirma, MTTabela, MTIminFirma, MTKup, MT, MTNasl, FNaslovOd, FKolonaDo, FNaslovDo, LogoID, NazPodDodCenKom, ZamRab, KlASN, TipDDV, DDDSvrz, AMinusKom, Br2, Br1, JM, FGoreOd, FDoleOd, FGoreDo, FDoleDo, NasTab, BrDokMag, 0, 0, DatumDokMag, FKolonaOd, "", "", "", "", "", "")
        End If

        If KojObrazec = TipObrazec.Faktura Then
            ' This runs after NajdiPodZaDok, so a found BankSmetki row replaces Smetka, NazBanka
            ' and Swift. Smetka gets a trailing ", " for inline printing.
            If KojaSmetka.Trim <> "" Then
                With KomFirma
                    .Connection = cn
                    .CommandTimeout = TekOpc.TimeOutStd()
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_PodigniMatic"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra", KojaSmetka))
                    .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "BankSmetki"))
                    DinSl = .ExecuteReader
                    If DinSl.Read = True Then
                        Smetka = Convert.ToString(DinSl("Smetka")).Trim & ", "
                        NazBanka = Convert.ToString(DinSl("Banka")).Trim
                        Swift = Convert.ToString(DinSl("Swift"))
                    End If
                End With
                DinSl.Close()
            End If
        End If

        ' The viewer receives the report name, the row procedure name, the title and the two text
        ' blocks built above. The properties set next must precede Startuvaj.
        IzvPregl = New IzvPreglMater(cStavka, cStavkaSP, NaslovDok, TekstKupuvac, InfoDok)
        IzvPregl.KolkuKopii = BrojNaKopii
        IzvPregl.Text = NaslovDok
        IzvPregl.OutPutNa = EkranPrinter
        IzvPregl.Orientacija = Kljuc
        IzvPregl.PostTekRep(KomErr)
        With KomCrLogo
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            ' Reads the Logo row chosen by LogoID. That is 0 when no layout was looked up.
            .CommandText = "Select Picture, PrikPakuv, PrikKomint, AltSifArt, AltImeArt, DecKolic, DecCena, Kasa, IznSoBukvi, PrikVremePec from Logo where LogoID=" & LogoID
        End With
        IzvPregl.PostSubReport(KomCrLogo, "Logo")
        IzvPregl.DevProFakt(Broj_Dok, IminVal, TipZnakDDD, SifraVal, PriP, PripBr, AMinusKom1, Smetka, NazBanka, DevIminus, NazPodDodCen, IMinusPrv, AMDVR, AMinusFirma, NazMatAlt, NazMatPrik, OsnTar, NazivITar, Koleti, Bruto, Neto, Swift, Vozilo, DC_SamoProc, Paleti, JM, AMKOM, DevIznos, BrDokMag)
        IzvPregl.FormatFaktLogo(MCrt, MTAdrFirma, MTFirma, MTTabela, MTIminFirma, MTKup, MT, MTNasl, FNaslovOd, FKolonaDo, FNaslovDo, NazPodDodCenKom, FGoreOd, FDoleOd, FGoreDo, FDoleDo, "", 0, 0, FKolonaOd)
        ' The two percentages come from the ProcKD_V and ProcKD_I parameters. They are passed with
        ' the rate and the "D"/"N" flag set during the header read.
        IzvPregl.KonsDokProc(ProcKD_V, ProcKD_I, KursDenar, VoPoTr)
        IzvPregl.Startuvaj()
        ' Only targets "E" and "G" open the viewer window. Other targets stop after Startuvaj.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then
            IzvPregl.Show()
        End If

    End Sub

    ''' <summary>
    ''' Prints a document of type SifTipDok in the "crOdobrenie" layout. The type must load and must
    ''' not be flagged by DaliMater. Unlike PecKonsDok, no header is read, so the customer and info
    ''' blocks stay empty and most viewer arguments are fixed defaults.
    ''' </summary>
    Public Shared Sub Odobrenie(ByVal EkranPrinter As String, ByVal SifOrgEd As String, ByVal SifTipDok As String, ByVal BrDok As String, ByVal KojObrazec As TipObrazec, ByVal PoOpseg As Boolean, ByVal BrojNaKopii As Integer)

        ' A copy count below 1 returns before any check.
        If BrojNaKopii < 1 Then Exit Sub

        Dim ImeFirma, PripBr, DDDSvrz, TipDDV, InfoDok, NazBanka, MBanka2, MSwift2, Ident_Broj, CijaFakt As String
        Dim KomCrLogo, Kom, KomFirma As New SqlClient.SqlCommand
        Dim SifAvtoDel, PrikKalkVaFaktu2, PrikCenaNasaPriem, DiferirajKolic, PodSosMinus, NoviPokKonsProd, MTitle2, DevDDVProcDD, DevIminus As String
        Dim Br1, Br2 As Integer
        Dim DevIznos As Decimal
        Dim IMinusPrv As String
        Dim MT As System.Drawing.Font
        Dim MTNasl As System.Drawing.Font
        Dim MTKup As System.Drawing.Font
        Dim MTFirma As System.Drawing.Font
        Dim MCrt As System.Drawing.Font
        Dim MTIminFirma As System.Drawing.Font
        Dim MTAdrFirma As System.Drawing.Font
        Dim MTTabela As System.Drawing.Font
        Dim IzvPregl As IzvPreglMater
        Dim KojaVrskaSe As String
        Dim LogoID As Integer
        Dim KlDin, PriP, NazivArtikl, IminVal, Plus_PocetenIznos, Kalk_Orient As String
        Dim AMinusDokFraj As Decimal
        Dim AMinusKom As String
        Dim AMinusFirmaFaktor As Decimal
        Dim AMDDV, AMinusTipDokKupDobav, TekstKupuvac As String
        Dim FGoreOd, FDoleOd, FGoreDo, FDoleDo, FKolonaOd, FKolonaDo, FNaslovOd, FNaslovDo As Koordinati
        Dim SifraKomint, AMinusKom1 As String
        Dim BOrgEd As BazaOrgEd
        Dim BDocTip As BazaTipDok
        Dim NoviKupKonsProd, AMnIspOsnov, lAMinusProdOsnov, lAMinusNasOsnov, Plus_UsluznaDat As String
        Dim Grska As Greski
        Dim NasTab, PonudaPrikSite, BrPom2, SifraVal, BrDokMag, KlASN, ZamRab, AMinusArtekViriTar, Priem_Trebovanie, PrikPodg_VoPriemTreb, DatumDokMag, PosebenLogo, Samo_BrDok, AMinusOdgovLice, DevIznosJzv, AMinusArtekKomp, PrikazKomp, PrikazPopust, cStavkaSP As String
        Dim cStavka As String = "crOdobrenie"
        cStavkaSP = "sp_Odobrenie"
        ' The default title "ODOBRENIE" is replaced when the document type loads. It becomes the
        ' type's title, a comma, then its correction title.
        AMnIspOsnov = "ODOBRENIE"
        Dim vAMinusFirma, VidPrevoz, NazPodDodCenKom, KolPal, Smetka As String
        Dim Kljuc As String = "P"
        Dim NaslovDok As String = ""

        TekstKupuvac = ""
        InfoDok = ""
        BOrgEd = New BazaOrgEd
        BDocTip = New BazaTipDok
        KlDin = ""
        ImeFirma = ""
        SifraKomint = ""
        NazivArtikl = ""
        Ident_Broj = ""
        IminVal = ""
        KolPal = ""
        DevIznos = 0
        MTitle2 = ""
        SifraVal = ""
        PonudaPrikSite = "S"
        BrPom2 = ""
        Dim DifrenConsPercent, DatumDok As String
        Dim Poredok As String = ""
        AMinusDokFraj = 0
        AMinusFirmaFaktor = 0
        NoviKupKonsProd = "N"
        DiferirajKolic = "N"
        AMDDV = ""
        Dim IMinusFirma, AMinusFirma, NazMatAlt, NazMatPrik, OsnTar, NazivITar, JM As String
        Dim BanakDoc As String = ""
        Dim AMKIFakt As String = ""
        AMinusArtekKomp = ""
        DifrenConsPercent = ""
        PrikazKomp = "N"
        PrikazPopust = "N"
        PrikKalkVaFaktu2 = "N"
        PrikCenaNasaPriem = "N"
        Kalk_Orient = TekParam.ZemiStr("Kalk_Orient")
        Priem_Trebovanie = TekParam.ZemiStr("PrikPodg_VoFakt")
        SifAvtoDel = TekParam.ZemiStr("SifAvtoDel")
        Samo_BrDok = TekParam.ZemiStr("Samo_BrDok")
        CijaFakt = TekParam.ZemiStr("CijaFakt").Trim()
        NoviPokKonsProd = "N"
        DevIznosJzv = ""
        Dim NazPodDodCen, Repor As String
        Dim Duplo2, Duplo As Integer
        Dim VaVreme As String = ""
        PrikPodg_VoPriemTreb = TekParam.ZemiStr("PrikPodg_VoPriemTreb")
        AMinusArtekViriTar = "N"
        VidPrevoz = ""
        vAMinusFirma = ""
        DatumDok = ""
        MBanka2 = ""
        MSwift2 = ""
        lAMinusProdOsnov = ""
        lAMinusNasOsnov = ""
        Plus_UsluznaDat = "N"
        Plus_PocetenIznos = ""
        DevDDVProcDD = ""
        KojaVrskaSe = ""
        AMinusOdgovLice = ""
        AMinusTipDokKupDobav = ""
        PodSosMinus = ""
        PosebenLogo = "N"

        SifOrgEd = SifOrgEd.Trim
        SifTipDok = SifTipDok.Trim
        BrDok = BrDok.Trim
        ' All three key fields are trimmed and must be non-empty. The warning is shown only when
        ' not printing a range.
        If SifOrgEd = "" Or SifTipDok = "" Or BrDok = "" Then
            If PoOpseg = False Then
                Msg.Por("MoraOrgSifBrDok")
            End If
            Exit Sub
        End If

        ' If the type does not load, the method returns silently. Sifra_Za overwrites the
        ' PrikPodg_VoFakt value read earlier. DaliMater "D" shows NeMozeZadol and stops before any
        ' query.
        If BDocTip.Podigni(SifTipDok, PodigniOpcii.Postoecki, Grska) Then
            AMnIspOsnov = BDocTip.NaslovDok
            AMnIspOsnov = AMnIspOsnov & "," & BDocTip.NaslovIspr
            AMinusOdgovLice = BDocTip.Sifra_Za
            Priem_Trebovanie = BDocTip.Sifra_Za
            AMinusTipDokKupDobav = BDocTip.TipDok
            PodSosMinus = BDocTip.DaliMater
            If PodSosMinus = "D" Then Msg.Por("NeMozeZadol") : Exit Sub
        Else
            Exit Sub
        End If

        With Kom
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutStd()
            .CommandType = CommandType.StoredProcedure
            .CommandText = cStavkaSP
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
            ' The type code goes to the procedure as Int16 but to NajdiPodZaDok as Int32. Codes
            ' above 32767 fail here.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))
        End With
        ' BrPom2 and Poredok are empty, so unit 3, type 12 and number 45 give "BR. 3-12/45". With
        ' Samo_BrDok "D" it gives "BR. 45".
        If Samo_BrDok <> "D" Then
            Ident_Broj = "BR. " & BrPom2.Trim & SifOrgEd.Trim & "-" & SifTipDok.Trim & "/" & BrDok & Poredok.Trim
        Else
            Ident_Broj = "BR. " & BrDok
        End If

        Repor = "OD"
        ' The caller's KojObrazec is overwritten, so Fakt always receives the Odobrenie form.
        KojObrazec = TipObrazec.Odobrenie
        ' The layout is looked up under type "OD". Duplo and Duplo2 pass through here and later
        ' into FormatFaktLogo.
        NajdiPodZaDok(Repor, Convert.ToInt32(SifOrgEd), Convert.ToInt32(SifTipDok), PriP, PripBr, AMinusKom1, Smetka, NazBanka, DevIminus, NazPodDodCen, IMinusPrv, IMinusFirma, AMinusFirma, NazMatAlt, NazMatPrik, OsnTar, NazivITar, MCrt, MTAdrFirma, MTFirma, MTTabela, MTIminFirma, MTKup, MT, MTNasl, FNaslovOd, FKolonaDo, FNaslovDo, LogoID, NazPodDodCenKom, ZamRab, KlASN, TipDDV, DDDSvrz, AMinusKom, Br2, Br1, JM, FGoreOd, FDoleOd, FGoreDo, FDoleDo, NasTab, BrDokMag, Duplo, Duplo2, DatumDokMag, FKolonaOd, "", "", "", "", "", "")
        ' TekstKupuvac and InfoDok are still empty strings here. Unlike PecKonsDok, the viewer
        ' gets no customer or info block from this method.
        IzvPregl = New IzvPreglMater(cStavka, cStavkaSP, AMnIspOsnov, TekstKupuvac, InfoDok)
        IzvPregl.KolkuKopii = BrojNaKopii
        IzvPregl.Text = AMnIspOsnov
        IzvPregl.OutPutNa = EkranPrinter
        IzvPregl.Orientacija = Kljuc
        IzvPregl.PostTekRep(Kom)
        With KomCrLogo
            .Connection = cn
            ' This query uses a fixed 50-second timeout and adds the MemoGore and MemoDolu
            ' columns, which the PecKonsDok Logo query does not select.
            .CommandTimeout = 50
            .CommandText = "Select Picture, PrikPakuv, PrikKomint, AltSifArt, AltImeArt, DecKolic, DecCena, Kasa, IznSoBukvi, PrikVremePec, MemoGore, MemoDolu from Logo where LogoID=" & LogoID
        End With
        IzvPregl.PostSubReport(KomCrLogo, "Logo")
        ' Most arguments still hold their initial values: "N" flags, empty strings and zero
        ' amounts. Only the number, the layout values and Priem_Trebovanie come from the lookups
        ' above.
        IzvPregl.Fakt(Ident_Broj.Trim, KolPal.Trim, DevIznos, NazivArtikl.Trim, PonudaPrikSite, AMinusDokFraj, DiferirajKolic, KojObrazec, PriP, PripBr, AMinusKom1, Smetka, NazBanka, DevIminus, NazPodDodCen, IMinusPrv, BanakDoc, AMinusFirma, NazMatAlt, NazMatPrik, OsnTar, NazivITar, AMinusFirmaFaktor, vAMinusFirma, DifrenConsPercent, JM, lAMinusProdOsnov, lAMinusNasOsnov, Priem_Trebovanie, AMKIFakt, PosebenLogo, BrDokMag, "")
        IzvPregl.FormatFaktLogo(MCrt, MTAdrFirma, MTFirma, MTTabela, MTIminFirma, MTKup, MT, MTNasl, FNaslovOd, FKolonaDo, FNaslovDo, NazPodDodCenKom, FGoreOd, FDoleOd, FGoreDo, FDoleDo, Priem_Trebovanie, Duplo, Duplo2, FKolonaOd)
        IzvPregl.Startuvaj()
        ' The window is opened only for "E" and "G". Other targets are handled by Startuvaj alone.
        If EkranPrinter = "E" Or EkranPrinter = "G" Then IzvPregl.Show()

    End Sub

End Class
