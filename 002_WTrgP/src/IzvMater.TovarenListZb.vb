' Builds and launches three reports by preparing stored-procedure commands on the shared
' connection cn and passing them to an IzvPreglMater window. Each report is started, and the
' window is shown only for the output codes "E" or "G". TovarenListZb reads configuration first.
' It then scans the document rows once to gather header text, the latest document date and the
' delivery places. Next it rebuilds the same command for the report, collects carrier and header
' data, and hands all of it to Fakt before starting. OsigPob and PromAnalMes only pick a
' procedure, titles and parameters from an option code.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.SqlClient

Imports System.Windows
Imports System.Windows.Forms

Imports Microsoft.Win32
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Imports System.Drawing.Printing
Imports WTrgP.StrMang
Imports WTrgP.Konvers
Imports WTrgP.ModBazaPodatoci
Imports WTrgP.ModRepParam


Partial Public Class IzvMater
    ''' <summary>
    ''' Any empty filter string is sent as DBNull, so the procedure receives no value for that
    ''' filter. A non-empty DatumOd or DatumDo must parse with Convert.ToDateTime, and SifraPat goes
    ''' through Konv.ObjVoInt. The data procedure is run twice with the same parameters: once here
    ''' to collect header values, and once by the report through PostTekRep.
    ''' </summary>
    Public Shared Sub TovarenListZb(ByVal EkranPrinter As String, ByVal DatumOd As String, ByVal DatumDo As String, ByVal SifraPat As String, ByVal SifraPrev As String, _
    ByVal SifOe As String, ByVal GrOrg As String, ByVal TipDok As String)
        Dim cmd1 As New SqlCommand
        Dim pcmd1 As New SqlCommand
        Dim cmd3 As New SqlCommand

        Dim PotpNaslov, PrikAdresa, Smesto, PotpMesto, AmbalPoDok, pFirma, KupNazDok As String
        Dim MnozEd, DVal, IznosFDodat As Decimal
        Dim TezAmb As String
        Dim SoPotp_Tov_List As DaNe
        Dim Ziro, Banka As String
        Dim ProcentM, ProcentZ As Integer
        Dim f1, f2, f3, f4, f5, f6, f7, f8 As System.Drawing.Font
        Dim x As IzvPreglMater
        Dim LogoId As Integer
        Dim KupNaz, PrikPrev, IPret_TovList, Dokum, NasloviPoDok, Sadres, pPodNaslov As String
        Dim Koord1, Koord2, Koord3, Koord4, Koord5, Koord6, Koord7, Koord8 As Koordinati
        Dim MaxDat As DateTime
        Dim LogoVo, Mesto, OeTi, Pred, PrikKontaktLice, MestoIspor, pNaslov, NaslPrevoz, ModVoz, PredmetDogovor, PovrTar, PromNazArt, MaticenBR As String
        Dim PlusDen As Integer
        Dim Pomosno, PrikAmbal, DogovorDat, Isp, Upl, Liceno As String
        Dim Pret As Zemi
        Dim DatIspor, ImeVozac As String
        Dim TStav As Integer
        Dim GR, CisDokum, pNazSP, pNazSP1 As String
        Dim IzvestPod, ImAdrPrev, KupSif, DaTumIt, Vrabotena, TrgInfo, KrKol, KoiMagacinite As String
        Dim Rec As System.Data.SqlClient.SqlDataReader
        Dim BankaSmetka, KolicDag, DestOrg, DestMesto, DestAdr, ZemIme, ImAdrVozac, MestoPrevoz, Beleska As String
        Dim MusNazArt, MusSifArt As Integer
        ' The ...Pret fields hold the previous row's document key. They start as Nothing, which VB
        ' string comparison treats like an empty string.
        Dim SifOeTek, SifDokTek, BrDokTek, SifOePret, SifDokPret, BrDokPret, MestoObj, MestoKup As String

        ' pNazSP is the procedure that feeds both the header scan and the report data. pNazSP1 is
        ' passed to the report constructor as its second procedure name.
        Dim pNazTekRep As String = "crTovarenListZb"
        pNazSP = "sp_Anal_MatDok_Art"
        pNazSP1 = "sp_StavkiPoDok"
        pNaslov = "TOVAREN LIST ZA VNATRE[EN PREVOZ NA STOKA BR."
        pPodNaslov = ""
        pFirma = ""

        Dim VlIzl As String = "I"
        CisDokum = "1"

        DatIspor = ""
        KupNaz = ""
        PotpNaslov = ""
        LogoVo = ""
        Dokum = ""
        NasloviPoDok = ""
        ImAdrPrev = ""
        DVal = Decimal.Zero
        Pret = New Zemi
        NaslPrevoz = ""
        ModVoz = ""
        MestoPrevoz = ""
        ImeVozac = ""
        Vrabotena = ""
        TrgInfo = ""
        SoPotp_Tov_List = DaNe.Ne
        PredmetDogovor = ""
        Dim ZbirnaFaktGrp As String = TekParam.ZemiStr("ZbirnaFakt_Grp")
        AmbalPoDok = TekParam.ZemiStr("AmbalPoDok").Trim
        PrikAmbal = TekParam.ZemiStr("PrikAmbal").Trim
        PromNazArt = ""
        DaTumIt = ""
        TStav = 0
        Mesto = ""
        MestoIspor = ""
        Pred = ""
        OeTi = ""
        GR = ""
        ' A non-empty IPret_TovList setting later replaces the name shown for the issuer, whatever
        ' NajdiPodZaDok or Zemi supplied.
        IPret_TovList = TekParam.ZemiStr("IPret_TovList").Trim
        PovrTar = ""
        Pomosno = ""
        TezAmb = TekParam.ZemiStr("DajTezAmb").Trim
        MnozEd = Decimal.Zero
        IznosFDodat = Decimal.Zero
        KrKol = ""

        ' MaxDat starts at the value DatVre.PrvDatumGod gives for 01-01-1990, and any later
        ' Datum_dok replaces it. If no rows come back, that starting value is what gets printed as
        ' the document and delivery dates.
        MaxDat = DatVre.PrvDatumGod("01-01-1990")
        ' PlusDen shifts the delivery date forward from the latest document date. Zero or a
        ' negative value leaves the delivery date equal to the document date.
        PlusDen = TekParam.ZemiInt("PlusDenIspor_TovList")

        Try
            ' Only the first row of sp_PodigniKonfDat is read. Its MestoIsporaka takes priority,
            ' because the per-row value at the row loop is used only while MestoIspor is still
            ' empty.
            With pcmd1
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutStd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniKonfDat"
                Rec = .ExecuteReader
                If Rec.Read = True Then
                    MestoIspor = System.Convert.ToString(Rec.Item("MestoIsporaka")).Trim
                End If
            End With
            Rec.Close()
        Catch ex As Exception
            ' Any failure here shows the message and abandons the whole report before the document
            ' query runs.
            If Rec IsNot Nothing Then Rec.Close()
            MessageBox.Show(ex.Message)
            Exit Sub
        End Try

        Try
            With cmd1
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutGolem
                .CommandType = CommandType.StoredProcedure
                .CommandText = pNazSP
                .Parameters.Clear()

                ' The same empty-to-DBNull pattern applies to every optional filter below.
                ' @Sifra_Za is always 1 and @VlIzl is always "I".
                If DatumOd = "" Then
                    .Parameters.Add(New SqlParameter("@Datum_Dok_Od", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_Dok_Od", System.Convert.ToDateTime(DatumOd)))
                End If

                If DatumDo = "" Then
                    .Parameters.Add(New SqlParameter("@Datum_Dok_Do", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Datum_Dok_Do", System.Convert.ToDateTime(DatumDo)))
                End If

                .Parameters.Add(New SqlParameter("@Sifra_Za", 1))
                .Parameters.Add(New SqlParameter("@VlIzl", "I"))
                If SifraPat = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Pat", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Pat", Konv.ObjVoInt(SifraPat)))
                End If
                If SifraPrev = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Prev", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Prev", SifraPrev))
                End If
                If SifOe = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_OE", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_OE", SifOe))
                End If
                If GrOrg = "" Then
                    .Parameters.Add(New SqlParameter("@Sif_GrOrg", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sif_GrOrg", GrOrg))
                End If
                If TipDok = "" Then
                    .Parameters.Add(New SqlParameter("@TipDok", System.DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@TipDok", TipDok))
                End If

                Rec = .ExecuteReader

                ' A "Oe-Dok/Broj, " entry is appended only when one of the three trimmed key
                ' fields differs from the previous row, so consecutive rows of one document give
                ' one entry. For example, keys (01,FA,5),(01,FA,5),(01,FA,6) produce "01-FA/5,
                ' 01-FA/6, ". The comparison uses trimmed values, but the appended Sifra_Dok and
                ' Broj_dok are untrimmed.
                While Rec.Read = True
                    SifOeTek = Konv.ObjVoStr(Rec.Item("Sifra_Oe")).Trim
                    SifDokTek = Konv.ObjVoStr(Rec.Item("Sifra_Dok")).Trim
                    BrDokTek = Konv.ObjVoStr(Rec.Item("Broj_dok")).Trim

                    If SifOeTek <> SifOePret Or SifDokTek <> SifDokPret Or BrDokTek <> BrDokPret Then
                        NasloviPoDok &= Konv.ObjVoStr(Rec.Item("Sifra_Oe")).Trim & "-" & Konv.ObjVoStr(Rec.Item("Sifra_Dok")) & "/" & Konv.ObjVoStr(Rec.Item("Broj_dok")) & ", "
                    End If
                    SifOePret = SifOeTek
                    SifDokPret = SifDokTek
                    BrDokPret = BrDokTek

                    ' Keeps the latest Datum_dok across all rows. Both printed dates are derived
                    ' from this value.
                    If Konv.ObjVoDate(Rec.Item("Datum_dok")) > MaxDat Then
                        MaxDat = Konv.ObjVoDate(Rec.Item("Datum_dok"))
                    End If

                    If MestoIspor = "" Then MestoIspor = Konv.ObjVoStr(Rec.Item("MestoIsporaka"))

                    MestoObj = Konv.ObjVoStr(Rec.Item("SMestoObj")).Trim()
                    MestoKup = Konv.ObjVoStr(Rec.Item("SMestoKup")).Trim()

                    ' The object's place is preferred, and the customer's place is used only when
                    ' the object has none. A place is skipped when its text already occurs
                    ' anywhere in Mesto, since IndexOf matches substrings. For example, with Mesto
                    ' "AB, ", a place "A" is not added.
                    If MestoObj <> "" Then
                        If Mesto.IndexOf(MestoObj) < 0 Then Mesto &= MestoObj & ", "
                    Else
                        If MestoKup <> "" Then
                            If Mesto.IndexOf(MestoKup) < 0 Then Mesto &= MestoKup & ", "
                        End If
                    End If

                    ' KupNaz is rebuilt on every row, so the customer block reflects the last row
                    ' read. The object's address and place lines are used when AdresaObj is
                    ' non-empty. Otherwise the customer's lines are used, and if neither has an
                    ' address the block is the name alone.
                    KupNaz = Konv.ObjVoStr(Rec.Item("ImeKup")).Trim
                    If Konv.ObjVoStr(Rec.Item("AdresaObj")).Trim <> "" Then
                        KupNaz &= Chr(13) & Chr(10) & Konv.ObjVoStr(Rec.Item("AdresaObj")).Trim
                        KupNaz &= Chr(13) & Chr(10) & Konv.ObjVoStr(Rec.Item("SMestoObj")).Trim
                    Else
                        If Konv.ObjVoStr(Rec.Item("AdresaKup")).Trim <> "" Then
                            KupNaz &= Chr(13) & Chr(10) & Konv.ObjVoStr(Rec.Item("AdresaKup")).Trim
                            KupNaz &= Chr(13) & Chr(10) & Konv.ObjVoStr(Rec.Item("SMestoKup")).Trim
                        End If
                    End If

                End While
                ' Both dates use the dd.MM.yyyy format. With PlusDen = 2, DatIspor is two days
                ' after the latest document date, while Dokum stays on that date.
                DatIspor = Format(MaxDat, "dd.MM.yyyy")
                Dokum = Format(MaxDat, "dd.MM.yyyy")

                If PlusDen > 0 Then DatIspor = Format(DateAdd(DateInterval.Day, PlusDen, MaxDat), "dd.MM.yyyy")

                Rec.Close()
            End With
        Catch ex As Exception
            Rec.Close()
            MessageBox.Show(ex.Message)
            Exit Sub
        End Try

        ' The parameters are cleared and re-added identically, so the command handed to PostTekRep
        ' repeats the header scan's filters. The reader from the first pass is already closed at
        ' this point.
        With cmd1
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = pNazSP
            .Parameters.Clear()

            If DatumOd = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", System.Convert.ToDateTime(DatumOd)))
            End If

            If DatumDo = "" Then
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", System.Convert.ToDateTime(DatumDo)))
            End If

            .Parameters.Add(New SqlParameter("@Sifra_Za", 1))
            .Parameters.Add(New SqlParameter("@VlIzl", "I"))
            If SifraPat = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Pat", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Pat", Konv.ObjVoInt(SifraPat)))
            End If


            If SifraPrev = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Prev", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Prev", SifraPrev))
            End If

            If SifOe = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_OE", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_OE", SifOe))
            End If
            If GrOrg = "" Then
                .Parameters.Add(New SqlParameter("@Sif_GrOrg", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sif_GrOrg", GrOrg))
            End If
            If TipDok = "" Then
                .Parameters.Add(New SqlParameter("@TipDok", System.DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@TipDok", TipDok))
            End If

        End With

        ' The carrier lookup runs only when a carrier code is given. pFirma becomes a multi-line
        ' block of name, address, and postal code with place, separated by CR LF. Without a
        ' carrier, pFirma stays empty.
        If SifraPrev.Trim <> "" Then
            With pcmd1
                .Connection = cn
                .CommandTimeout = TekOpc.TimeOutStd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniMatic"
                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@Sifra", SifraPrev))
                .Parameters.Add(New SqlParameter("@Tabela", "Prevoznik"))
                Rec = .ExecuteReader
                If Rec.Read = True Then
                    pFirma = System.Convert.ToString(Rec.Item("ImePrev")).Trim

                    Pomosno = System.Convert.ToString(Rec.Item("Adresa")).Trim
                    If Pomosno <> "" Then pFirma &= Chr(13) & Chr(10) & Pomosno
                    Pomosno = System.Convert.ToString(Rec.Item("Posta")).Trim & "  " & _
                    System.Convert.ToString(Rec.Item("Smesto")).Trim
                    If Pomosno <> "" Then pFirma &= Chr(13) & Chr(10) & Pomosno
                    ' ModVoz is later passed to Fakt as the vehicle text. PovrTar, taken from
                    ' Opis, becomes Fakt's first argument.
                    ModVoz = System.Convert.ToString(Rec.Item("Vozilo")).Trim
                    PovrTar = System.Convert.ToString(Rec.Item("Opis")).Trim
                End If
            End With
            Rec.Close()
        End If
        ' PrikPrev, PrikAdresa, LogoId, the fonts, the coordinates and the bank fields used
        ' afterwards are not assigned anywhere before this call, so their values come from it.
        ' "FA" and the zeros select what it looks up.
        NajdiPodZaDok("FA", 0, 0, PrikPrev, PrikAdresa, PrikKontaktLice, KupSif, KupNazDok, Ziro, Beleska, Banka, BankaSmetka, KolicDag, DestOrg, DestMesto, DestAdr, ZemIme, _
        f1, f2, f3, f4, f5, f6, f7, f8, Koord1, Koord2, Koord3, LogoId, IzvestPod, Upl, Isp, PotpMesto, Smesto, Sadres, ProcentZ, ProcentM, ImAdrVozac, _
        Koord4, Koord5, Koord6, Koord7, MaticenBR, DogovorDat, MusSifArt, MusNazArt, Liceno, Koord8, TrgInfo, KoiMagacinite, "", "", "", "")


        ' Any header field NajdiPodZaDok left blank falls back to the matching Zemi shared value.
        ' The IPret_TovList override is applied after the fallback, so it wins over both.
        If PrikPrev.Trim = "" Then PrikPrev = Zemi.ImePret.Trim
        If IPret_TovList <> "" Then PrikPrev = IPret_TovList
        If PrikAdresa.Trim = "" Then PrikAdresa = Zemi.AdresaPret.Trim
        If PrikKontaktLice.Trim = "" Then PrikKontaktLice = Zemi.MestoPret.Trim

        ' The window title is the report heading. pFirma (the carrier block, if any) is trimmed
        ' and passed as the firm text.
        x = New IzvPreglMater(pNazTekRep, pNazSP1, pNaslov, pPodNaslov.Trim, pFirma.Trim)
        x.Text = pNaslov
        x.OutPutNa = EkranPrinter
        ' cmd1 carries the parameters rebuilt above, so the report reads the same rows as the
        ' header scan.
        x.PostTekRep(cmd1)
        ' LogoId from NajdiPodZaDok selects the Logo row through a plain text query with a fixed
        ' 50-second timeout. The result is posted as the "Logo" subreport.
        With cmd3
            .Connection = cn
            .CommandTimeout = 50
            .CommandText = "Select Picture, PrikPakuv, PrikKomint, AltSifArt, AltImeArt, DecKolic, DecCena, Kasa, IznSoBukvi, PrikSubPoTarifi, MemoGore, MemoDolu, PresmPak, PrikNeispArt, PrikKontrBr, PrikVremePec, PrikTezina from Logo where LogoID=" & LogoId
        End With
        x.PostSubReport(cmd3, "Logo")

        ' Fakt receives the collected header values. These are the place list Mesto, the latest
        ' date as Dokum, the last customer block KupNaz, the delivery place, the vehicle and the
        ' delivery date. The form type is TipObrazec.Faktura, and the amounts are zero.
        x.Fakt(PovrTar, Mesto, DVal, Dokum.Trim, "", Decimal.Zero, "", TipObrazec.Faktura, PrikPrev, PrikAdresa, PrikKontaktLice, KupSif, KupNazDok, Ziro, Beleska, Banka, "", _
        KolicDag, DestOrg, DestMesto, DestAdr, ZemIme, Decimal.Zero, "", KupNaz, ImAdrVozac, MestoIspor.Trim, ModVoz.Trim, "", "", DatIspor, DogovorDat, PredmetDogovor.Trim)

        ' The accumulated document list goes to a report formula with its trailing ", " kept.
        x.StrVoFormula(NasloviPoDok)
        ' Startuvaj runs for every output code. Any code other than "E" or "G" leaves the window
        ' unshown.
        x.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then x.Show()

    End Sub
    Public Shared Sub OsigPob(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal Kup As String, ByVal DatumOd As Date, ByVal DatumDo As Date, _
    ByVal KojaOpc As String, ByVal StariDok As String)
        Dim cmd1 As New SqlCommand

        Dim x As IzvPreglMater

        Dim pNazTekRep As String = "crPregSostojbaDatum"
        Dim pNazSP As String
        Dim pNaslov, pPodNaslov, pFirma As String

        pNazSP = ""
        pNaslov = ""
        pPodNaslov = ""
        pFirma = ""

        ' Option "1" keeps the default crPregSostojbaDatum report. The other two options also
        ' switch the report file.
        If KojaOpc = "1" Then
            pNaslov = "FAKTURI ZA PRIJAVA"
            pNazSP = "sp_ZemiFaktZaPrijava"
        ElseIf KojaOpc = "2" Then
            pNaslov = "PRIJAVA ZA REALIZIRANA PRODA@BA"
            pNazSP = "sp_RealiziranaProdazba"
            pNazTekRep = "crRealizProd"
        Else
            pNaslov = "FORMA ZA RASKNI@UVAWE NA FAKTURI"
            pNazSP = "sp_RasknFakturi"
            pNazTekRep = "crRasknFakt"
        End If
        ' The period text uses Date.ToString, so its format follows the current culture and
        ' includes the time part.
        pFirma &= "PERIOD:" & DatumOd.ToString & " - " & DatumDo.ToString

        With cmd1
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = pNazSP
            .Parameters.Clear()

            ' An empty unit or customer code is sent as DBNull. Both dates are always sent.
            If OrgEd <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_oe", OrgEd))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_oe", System.DBNull.Value))
            End If

            If Kup <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Kup", Kup))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Kup", System.DBNull.Value))
            End If

            .Parameters.Add(New SqlParameter("@DatumOd", DatumOd))
            .Parameters.Add(New SqlParameter("@DatumDo", DatumDo))
            If KojaOpc = "1" Then
                If StariDok = "D" Then
                    .Parameters.Add(New SqlParameter("@StPrijFri", "D"))
                Else
                    .Parameters.Add(New SqlParameter("@StPrijFri", "N"))
                End If
            End If
        End With

        ' The procedure name is given both to the constructor and through cmd1. The report is set
        ' to portrait orientation ("P").
        x = New IzvPreglMater(pNazTekRep, pNazSP, pNaslov, pPodNaslov, pFirma)
        x.Text = pNaslov
        x.OutPutNa = EkranPrinter
        x.Orientacija = "P"
        x.PostTekRep(cmd1)
        x.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then x.Show()
    End Sub

    ''' <summary>
    ''' Only KojaOpc "A" gives the analytic report, and every other value is normalized to "S". Only
    ''' the account matching the mode is sent to the procedure, but both account names can appear in
    ''' the subtitle.
    ''' </summary>
    Public Shared Sub PromAnalMes(ByVal EkranPrinter As String, ByVal OrgEd As String, ByVal KtoAnal As String, ByVal KtoSint As String, ByVal DatumOd As Date, ByVal DatumDo As Date, _
  ByVal KojaOpc As String)
        Dim cmd1 As New SqlCommand

        Dim x As IzvPreglMater

        Dim pNazTekRep As String = "crPregSostojbaDatum"
        Dim pNazSP As String, Greska As Greski
        Dim pNaslov, pPodNaslov, pFirma As String

        pNazSP = ""
        pNaslov = ""
        pPodNaslov = ""
        pFirma = ""

        If KojaOpc = "A" Then
            pNaslov = "PROMET NA ANALITIKA PO MESECI"
            pNazSP = "sp_PromAnalPoMes"
        Else
            ' KojaOpc is overwritten here so that the later parameter branch sees only "A" or "S".
            KojaOpc = "S"
            pNaslov = "PROMET NA SINTETIKA PO MESECI"
            pNazSP = "sp_PromSintPoMes"
        End If
        pFirma &= "PERIOD:" & DatumOd.ToString & " - " & DatumDo.ToString

        ' Each given account adds a CR LF line of code and name to pPodNaslov, but only when
        ' Podigni returns True. When the lookup fails, the account is simply left out of the
        ' subtitle and Greska is not reported.
        If KtoAnal <> "" Then
            Dim NA As New BazaAnal
            If NA.Podigni(KtoAnal, PodigniOpcii.Postoecki, Greska) Then
                pPodNaslov &= vbCrLf & KtoAnal & " " & NA.ImeAnal
            End If
        End If

        If KtoSint <> "" Then
            Dim NS As New BazaSint
            If NS.Podigni(KtoSint, PodigniOpcii.Postoecki, Greska) Then
                pPodNaslov &= vbCrLf & KtoSint & " " & NS.ImeSint
            End If
        End If


        With cmd1
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem
            .CommandType = CommandType.StoredProcedure
            .CommandText = pNazSP
            .Parameters.Clear()

            If OrgEd <> "" Then
                .Parameters.Add(New SqlParameter("@Sifra_oe", OrgEd))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_oe", System.DBNull.Value))
            End If

            ' The parameter name depends on the mode: @KtoAnal for "A" and @KtoSint otherwise. It
            ' is sent as DBNull when the matching account is empty.
            If KojaOpc = "A" Then
                If KtoAnal <> "" Then
                    .Parameters.Add(New SqlParameter("@KtoAnal", KtoAnal))
                Else
                    .Parameters.Add(New SqlParameter("@KtoAnal", System.DBNull.Value))
                End If
            Else
                If KtoSint <> "" Then
                    .Parameters.Add(New SqlParameter("@KtoSint", KtoSint))
                Else
                    .Parameters.Add(New SqlParameter("@KtoSint", System.DBNull.Value))
                End If
            End If

            .Parameters.Add(New SqlParameter("@DatumOd", DatumOd))
            .Parameters.Add(New SqlParameter("@DatumDo", DatumDo))

        End With

        ' The report is set up the same way as in OsigPob: portrait orientation, command posted,
        ' started, then shown only for "E" or "G".
        x = New IzvPreglMater(pNazTekRep, pNazSP, pNaslov, pPodNaslov, pFirma)
        x.Text = pNaslov
        x.OutPutNa = EkranPrinter
        x.Orientacija = "P"
        x.PostTekRep(cmd1)
        x.Startuvaj()
        If EkranPrinter = "E" Or EkranPrinter = "G" Then x.Show()
    End Sub


End Class
