' Reads the documents selected by type, Sifra_OE, number range and date range, and books each one
' in its own transaction against a Sifra_Nal/Broj_nal pair, reporting progress and errors into
' txtZaPor. For each Nalozi entry the rows come from one of three stored procedures into MatDok,
' get parameter-driven overrides, and are grouped by Sifra_OE. Each group reserves its pair
' through ZafatiNalog. For each row, SmestiVoFinDok and NapraviGStav prepare a FinDok record and
' GStav lines, which are saved, posted through SrvGlk.AzStavkaAvt and stamped back onto DOKR or
' DokrZb before commit. The pairs used can finally be passed to sp_ZatvNalozi.
Imports System.Data.SqlClient

Partial Public Class obrKniz
    Inherits WTrgP.ObrOpst

#Region " Metodi za azuriranje "

    ''' <summary>
    ''' MatDok is ByRef and reallocated for every Nalozi entry, so on return it holds only the rows
    ''' of the last entry. txtZaPor collects every message and is turned red on several error paths.
    ''' A PostAnID above zero keeps rows out of FinDok, except Sif_GrDok "ICN" rows, and supplies
    ''' the AnID for the posted lines instead.
    ''' </summary>
    Private Shared Sub AzurDok(ByRef Nalozi() As obrKniz.Knizi, _
                               ByRef MatDok() As obrKniz.MatDokumenti, _
                               ByRef txtZaPor As OpstTextBox, _
                               ByRef SifOrgEd As String, _
                               ByRef BrDokOd As String, ByRef BrDokDo As String, _
                               ByRef DatOd As Date, ByRef DatDo As Date, _
                               ByRef PodZaOE() As obrKniz.ZaOrgEd, _
                               ByRef SAvtKont() As obrKniz.AvtKontOE, _
                               ByVal wacKonsVlezDok() As String, _
                               ByVal SifOEPrima As String, _
                               ByVal bAzurIParal As Boolean, _
                               ByVal bZatvNal As Boolean, _
                               ByVal ImeOvaaStanica As String, ByVal PostAnID As Integer, ByVal Kup As String, _
                               ByVal wGrDokAlt As String)

        Dim PosebnoAzurVoNeAnalFin() As String = Nothing
        Dim PosebnoAzurVoAnalFin() As String = Nothing
        Dim DecTrueAcctMap() As BazaAvtKontArtMap.StrArtKontMap
        Dim bTrOpen As Boolean
        Dim Greska As Greski
        Dim trMain As SqlClient.SqlTransaction
        Dim sDaliDPP As String
        Dim DaliAvtKont, sAvtKontPrima, sAvtKontZaokr, sAzFinDokOEOdPat, sAzSamoTipDokLikv, wDaliRazDiv As String
        Dim bDaliOdlozi, DodadenaStavka As Boolean
        Dim wNeProvDivPriAzur, DaliAzurMat, Pom1TipdDok As String
        Dim bZapisiVoFinDok As Boolean
        Dim DCS(,) As obrKniz.ZaGstAnDiv
        Dim cmAz As New SqlCommand
        Dim cmAzGsta As New SqlCommand
        Dim wDaliDivOdPat, DokNeAnFin As String
        Dim Kniz() As Knizi
        Dim GStav() As obrKniz.GStavki = Nothing
        Dim b, i, a, x, p, m, StIndexBrZap As Integer
        Dim EndIndex As Boolean = False
        Dim l, k, Izm, j, brojac As Integer
        Dim LikvidAvansRaz As String
        Dim FinDok As New BazaFinDok

        ' All parameters are read once, before the loop. Flags that are compared against literal
        ' codes such as "D", "N" or "1" treat any other value as off.
        DaliAvtKont = TekParam.ZemiStr("daliavtkont")
        sAvtKontPrima = TekParam.ZemiStr("avtkontoeprim")

        Dim DaliACCT_MAP As String
        Dim ArrOE() As String
        Dim NaloziZaZatvori() As obrKniz.Knizi
        Dim bNeAzurBezAvtKont, OENeAnFin, wAzurKoord, Pos_Kto_Grupa, Pos_Kto_Grupa_Dali As String
        Dim bNovSqlTekst, AzurVoSifrar, NapolKastra, OdobreniAva, bTekSqlTekst, NovDinamZap, sSmeniKomint As String
        Dim bZemiMagCenaOdKatArt As String = TekParam.ZemiStr("stavi_dog_magc")
        Dim bStaviOpisOdDk As String
        Dim AnID As Integer
        Dim bCenaSoDDV As String = TekParam.Cena1SoDanok
        bStaviOpisOdDk = TekParam.ZemiStr("stavi_opis_dk")
        Dim sDaliFIFO As String
        Dim dr_DokToAZ As SqlDataReader
        Dim wTipDAzurDivOdDok, wTipDFiscSamoPecKnz As String
        Dim sZabraniRazlDatDokNal As String = TekParam.ZemiStr("ZabraniRazlDatDokNal")
        Dim DaliZapisiVoVrskiZaGLK As String = TekParam.ZemiStr("ZapisiVrskiGLK")

        bNeAzurBezAvtKont = TekParam.ZemiStr("NeAzurBezAvtKont")
        LikvidAvansRaz = TekParam.ZemiStr("likvid_mag")

        OENeAnFin = TekParam.ZemiStr("OENeVoAnFin").Trim
        DokNeAnFin = TekParam.ZemiStr("DokNeVoAnFin").Trim
        Pos_Kto_Grupa_Dali = TekParam.ZemiStr("Pos_Kto_Grupa_Dali").Trim
        Pos_Kto_Grupa = TekParam.ZemiStr("Pos_Kto_Grupa").Trim

        sSmeniKomint = TekParam.ZemiStr("SmeniKomintPriAzur")
        sAzFinDokOEOdPat = TekParam.ZemiStr("AzFinDokOEOdPat")
        wDaliDivOdPat = TekParam.ZemiStr("DivOdPatZaAzur")
        wDaliRazDiv = TekParam.ZemiStr("dalidivizii")
        wNeProvDivPriAzur = TekParam.ZemiStr("NeProvDivPriAzur")
        wTipDAzurDivOdDok = TekParam.ZemiStr("TipDAzurDivOdDok")
        sAzSamoTipDokLikv = TekParam.ZemiStr("AzSamoTipDokLikv")

        ' wDaliDivOdPat is kept only when DivizSpec is "D" or "T". With any other DivizSpec,
        ' neither the @DivOdPat branch nor the "M" branches below can be triggered by it.
        If TekParam.DivizSpec <> "D" AndAlso TekParam.DivizSpec <> "T" Then wDaliDivOdPat = ""
        wAzurKoord = ""
        ' wAzurKoord is derived once and passed to NapraviGStav and AzStavkaAvt. When dalidivizii
        ' is "D", the result is "N" if NeProvDivPriAzur is "D" and "O" otherwise; the "G" is
        ' always overwritten. Otherwise a DivizSpec of "D" or "T" gives that same letter, and any
        ' other case leaves "".
        If wDaliRazDiv = "D" Then
            wAzurKoord = "G"
            If wNeProvDivPriAzur = "D" Then
                wAzurKoord = "N"
            Else
                wAzurKoord = "O"
            End If
        ElseIf TekParam.DivizSpec = "D" Then
            wAzurKoord = "D"
        ElseIf TekParam.DivizSpec = "T" Then
            wAzurKoord = "T"
        End If

        wTipDFiscSamoPecKnz = TekParam.ZemiStr("TipDFiscSamoPecKnz")
        sAvtKontZaokr = TekParam.ZemiStr("AvtKontZaokr")

        ' TipDRaspr is read only when Zemjod is "D"; otherwise Pom1TipdDok reaches NapraviGStav
        ' empty. Zemjod "D" also turns off the per-row Sifra_TrosM lookup further down.
        Pom1TipdDok = ""
        If TekParam.Zemjod = "D" Then
            Pom1TipdDok = TekParam.ZemiStr("TipDRaspr")
        End If
        DaliAzurMat = TekParam.ZemiStr("TipDMas")

        DaliACCT_MAP = TekParam.ZemiStr("MozeBezArtMap")
        ' Starts as an empty array with upper bound -1, so both the duplicate search over it and
        ' the final closing loop do nothing until a pair is added.
        ReDim NaloziZaZatvori(-1)

        Dim SveOpis, bPovekeDokSoIstBr As Boolean
        Dim wacTipDok() As String
        Dim ImeMagacin, wSifTrosOdKonf As String
        Dim DaliKontCek As Boolean
        Dim wNovKont As String
        Dim bnajden As Boolean

        ' Entries are split on commas but trimmed only when they are compared later. Both lists
        ' must be non-empty for the exclusion check to run.
        If OENeAnFin <> "" Then
            PosebnoAzurVoAnalFin = OENeAnFin.Split(","c)
        End If
        If DokNeAnFin <> "" Then
            PosebnoAzurVoNeAnalFin = DokNeAnFin.Split(","c)
        End If

        cmAz.Connection = modPrv.cn
        cmAzGsta.Connection = modPrv.cn

        ' Without automatic accounts, numbers for all entries are assigned up front in "N" mode.
        ' With them, the article account map is loaded once into DecTrueAcctMap, and numbers are
        ' assigned per Sifra_OE group inside the loop.
        If DaliAvtKont <> "D" Then
            OdrediBrNal(Nalozi, txtZaPor, "N")
        Else
            NajdiMapiranjeNaKontaPoArt(DecTrueAcctMap)
        End If

        ' brojac totals the committed rows across all entries and controls the final "nothing
        ' updated" message.
        brojac = 0
        j = UBound(Nalozi, 1)

        For b = 0 To j
            ' MatDok starts with 101 slots (0 to 100) and grows by 100 while rows are read. After
            ' the reader finishes it is trimmed to the exact row count.
            p = 100 'startven broj na doks.nivo
            ReDim MatDok(p)

            ' Set when TipDAzurDivOdDok lists this document type and wAzurKoord is "D". It
            ' suppresses both division-related procedure flags below. Example: TipDAzurDivOdDok
            ' "15,20" with type 20 gives True.
            bPovekeDokSoIstBr = False
            If wTipDAzurDivOdDok <> "" AndAlso wAzurKoord = "D" Then
                wacTipDok = wTipDAzurDivOdDok.Split(","c)
                If Array.IndexOf(wacTipDok, Nalozi(b).iTipDok.ToString) >= 0 Then
                    bPovekeDokSoIstBr = True
                End If
            End If

            With cmAz
                .Connection = modPrv.cn
                .CommandType = CommandType.StoredProcedure
                ' DaliZbiren "D" selects sp_DajDokZbZaAzur, DaliMater "N" selects
                ' sp_DajNematerDokZaAzur, and anything else selects sp_DajDokZaAzur. The row
                ' mapping below branches on the same DaliZbiren test.
                If Nalozi(b).DaliZbiren = "D" Then
                    .CommandText = "sp_DajDokZbZaAzur"
                ElseIf Nalozi(b).DaliMater = "N" Then
                    .CommandText = "sp_DajNematerDokZaAzur"
                Else
                    .CommandText = "sp_DajDokZaAzur"
                End If
                .Parameters.Clear()

                ' Empty texts are sent as DBNull. Document-number bounds whose converted value is
                ' below 1 are also sent as DBNull.
                .Parameters.Add(New SqlParameter("@Sifra_oe", IIf(SifOrgEd = "", DBNull.Value, SifOrgEd)))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", Nalozi(b).iTipDok))
                .Parameters.Add(New SqlParameter("@BrDokOd", IIf(Konv.TxtVoInt(BrDokOd) < 1, DBNull.Value, BrDokOd)))
                .Parameters.Add(New SqlParameter("@BrDokDo", IIf(Konv.TxtVoInt(BrDokDo) < 1, DBNull.Value, BrDokDo)))
                .Parameters.Add(New SqlParameter("@Datum_Od", DatOd))
                .Parameters.Add(New SqlParameter("@Datum_Do", DatDo))
                .Parameters.Add(New SqlParameter("@Sifra_Prim", IIf(SifOEPrima = "", DBNull.Value, SifOEPrima)))
                .Parameters.Add(New SqlParameter("@Sifra_Kup", IIf(Kup = "", DBNull.Value, Kup)))
                ' @SamoLikvidirani gets "D" from likvid_mag. The "L" value further down is added
                ' only when "D" was not, so the parameter is never added twice.
                If LikvidAvansRaz = "D" Then
                    .Parameters.Add(New SqlParameter("@SamoLikvidirani", "D"))
                End If
                If wDaliDivOdPat = "D" OrElse wAzurKoord = "T" Then
                    If Not bPovekeDokSoIstBr Then
                        .Parameters.Add(New SqlParameter("@DivOdPat", "D"))
                    End If
                End If
                If wTipDFiscSamoPecKnz = "D" AndAlso Nalozi(b).DaliZbiren <> "D" Then
                    .Parameters.Add(New SqlParameter("@TipDFiscSamoPecKnz", "D"))
                End If
                If wDaliDivOdPat = "M" OrElse wAzurKoord = "D" Then
                    If Not bPovekeDokSoIstBr Then
                        .Parameters.Add(New SqlParameter("@OdrediImaPovDivVoDok", "D"))
                    End If
                End If
                ' Applies only to entries that are neither DaliZbiren "D" nor DaliMater "N".
                If sAzSamoTipDokLikv <> "" AndAlso Nalozi(b).DaliZbiren <> "D" AndAlso Nalozi(b).DaliMater <> "N" Then
                    .Parameters.Add(New SqlParameter("@AzSamoTipDokLikv", sAzSamoTipDokLikv))
                    If Not .Parameters.Contains("@SamoLikvidirani") Then .Parameters.Add(New SqlParameter("@SamoLikvidirani", "L"))
                End If

                ' The reader is closed right after the loop, before any other command uses the
                ' shared connection modPrv.cn.
                dr_DokToAZ = .ExecuteReader
            End With

            StIndexBrZap = -1

            Do While dr_DokToAZ.Read
                DodadenaStavka = True
                StIndexBrZap = StIndexBrZap + 1

                ' Example: the 102nd row gives StIndexBrZap 101, which is greater than p = 100. p
                ' then becomes 200, and MatDok keeps its first 101 rows.
                If StIndexBrZap > p Then
                    p = p + 100
                    ReDim Preserve MatDok(p)
                End If

                ' Summary rows carry DokrZbID and fixed values: Sifra_Za "1", sVlIzl "I", and no
                ' ImaDodatna or Sifra_Prim. They therefore never take the mirror-row or
                ' receiving-unit branches below.
                If Nalozi(b).DaliZbiren = "D" Then
                    MatDok(StIndexBrZap).DokrID = Convert.ToInt32(dr_DokToAZ("DokrZbID"))
                    MatDok(StIndexBrZap).sImaDodatna = ""
                    MatDok(StIndexBrZap).sOEPrim = ""
                    MatDok(StIndexBrZap).sSifZa = "1"
                    MatDok(StIndexBrZap).sVlIzl = "I"
                    MatDok(StIndexBrZap).sSifra_Nivo = ""
                    MatDok(StIndexBrZap).dKasaPoDDV = 0
                Else
                    MatDok(StIndexBrZap).DokrID = Convert.ToInt32(dr_DokToAZ("DokrID"))
                    MatDok(StIndexBrZap).sImaDodatna = Konv.ObjVoStr(dr_DokToAZ("ImaDodatna")).Trim
                    MatDok(StIndexBrZap).sOEPrim = Konv.ObjVoStr(dr_DokToAZ("Sifra_Prim"))
                    MatDok(StIndexBrZap).sSifZa = Convert.ToString(dr_DokToAZ("Sifra_Za"))
                    MatDok(StIndexBrZap).sVlIzl = Convert.ToString(dr_DokToAZ("VlIzl"))
                    MatDok(StIndexBrZap).sSifra_Nivo = Konv.ObjVoStr(dr_DokToAZ("Sifra_Nivo"))
                    MatDok(StIndexBrZap).dKasaPoDDV = Konv.ObjVoDec(dr_DokToAZ("KasaPoDDV"))
                End If

                MatDok(StIndexBrZap).sOEDok = Convert.ToString(dr_DokToAZ("Sifra_OE"))
                MatDok(StIndexBrZap).sBrDok = Convert.ToString(dr_DokToAZ("Broj_Dok"))
                MatDok(StIndexBrZap).sIdenBr = Convert.ToString(dr_DokToAZ("Identif_br"))
                MatDok(StIndexBrZap).dDatDok = Convert.ToDateTime(dr_DokToAZ("Datum_Dok"))

                MatDok(StIndexBrZap).dDanok1 = Convert.ToDecimal(dr_DokToAZ("Danok1"))
                MatDok(StIndexBrZap).dDanok2 = Convert.ToDecimal(dr_DokToAZ("Danok2"))
                MatDok(StIndexBrZap).dToc200 = Convert.ToDecimal(dr_DokToAZ("Toc200"))
                MatDok(StIndexBrZap).sOpis = Convert.ToString(dr_DokToAZ("Opis")).Trim
                MatDok(StIndexBrZap).sSifKup = Convert.ToString(dr_DokToAZ("Sifra_kup"))
                MatDok(StIndexBrZap).sKonto = Konv.ObjVoStr(dr_DokToAZ("Kto")).Trim
                MatDok(StIndexBrZap).iRok = Konv.ObjVoInt(dr_DokToAZ("Rok"))
                MatDok(StIndexBrZap).dKasa = Konv.ObjVoDec(dr_DokToAZ("Kasa"))
                ' KojaVal is reset for every row. It becomes non-empty only when a currency record
                ' is found below, and only then is the DevFra update allowed.
                MatDok(StIndexBrZap).KojaVal = ""
                MatDok(StIndexBrZap).SifPat = Konv.ObjVoStr(dr_DokToAZ("Sifra_Pat"))
                MatDok(StIndexBrZap).Sif_GrDok = Konv.ObjVoStr(dr_DokToAZ("Sif_GrDok"))
                ' An alternative group replaces the one from the database unless it is blank or
                ' "STDSEMA". Any non-blank wGrDokAlt, including "STDSEMA", also turns on the
                ' NajdiUsoglFinKto lookup later.
                If wGrDokAlt.Trim <> "" AndAlso wGrDokAlt <> "STDSEMA" Then MatDok(StIndexBrZap).Sif_GrDok = wGrDokAlt
                MatDok(StIndexBrZap).Datum_Dok = Konv.ObjVoDate(dr_DokToAZ("Datum_dok"))
                MatDok(StIndexBrZap).Sifra_Div = Konv.ObjVoStr(dr_DokToAZ("Sifra_Div"))
                MatDok(StIndexBrZap).Sifra_TrosM = Konv.ObjVoStr(dr_DokToAZ("Sifra_TrosM"))
                MatDok(StIndexBrZap).BrRazlDiv = Konv.ObjVoInt(dr_DokToAZ("BrDiv"))
                MatDok(StIndexBrZap).KontoOdKup = Konv.ObjVoStr(dr_DokToAZ("Kto_AnalKup")).Trim
                MatDok(StIndexBrZap).Sifra_OE_Mas = Konv.ObjVoStr(dr_DokToAZ("Sifra_OE_Mas"))

                ' When the document has exactly one distinct division (BrDiv = 1) and the article
                ' supplies a non-empty one, that value replaces the document's Sifra_Div.
                If wDaliDivOdPat = "M" OrElse wAzurKoord = "D" Then
                    If MatDok(StIndexBrZap).BrRazlDiv = 1 Then
                        ImeMagacin = Konv.ObjVoStr(dr_DokToAZ("Sifra_Div_OdArt"))
                        If ImeMagacin <> "" Then MatDok(StIndexBrZap).Sifra_Div = ImeMagacin
                    End If
                End If

                ' Applies only to type 15 from unit "200" with account "100" or "120". In that
                ' case the account becomes "120" and the customer is replaced by the
                ' SmeniKomintPriAzur value.
                If sSmeniKomint <> "" AndAlso Nalozi(b).iTipDok = 15 AndAlso MatDok(StIndexBrZap).sOEDok = "200" Then
                    If MatDok(StIndexBrZap).sKonto = "100" OrElse MatDok(StIndexBrZap).sKonto = "120" Then
                        MatDok(StIndexBrZap).sKonto = "120"
                        MatDok(StIndexBrZap).sSifKup = sSmeniKomint
                    End If
                End If
            Loop
            dr_DokToAZ.Close()

            ' With no rows, p becomes -1 and MatDok becomes an empty array, so every loop over
            ' MatDok and ArrOE below is skipped.
            p = StIndexBrZap

            ReDim Preserve MatDok(p)

            ' EndIndex stays True once any entry has returned rows. The loop it guards runs from 0
            ' to p, so an entry with no rows still changes nothing.
            If StIndexBrZap > -1 Then
                EndIndex = True
            End If

            ' For wAzurKoord "T" outside Zemjod "D", each row's Sifra_TrosM is replaced by the
            ' configured value for its type, unit and Sifra_Pat, when one exists.
            If EndIndex AndAlso wAzurKoord = "T" AndAlso TekParam.Zemjod <> "D" Then
                For StIndexBrZap = 0 To p
                    wSifTrosOdKonf = NajdiSifTrosOdKonf(Nalozi(b).iTipDok.ToString, MatDok(StIndexBrZap).sOEDok, MatDok(StIndexBrZap).SifPat)
                    If (wSifTrosOdKonf <> "") Then
                        MatDok(StIndexBrZap).Sifra_TrosM = wSifTrosOdKonf
                    End If
                Next
            End If

            'prebrojuvanje na org.edinici
            SveOpis = False
            ' Collects the distinct Sifra_OE values, in order of first appearance, using a linear
            ' search. Example: rows from units 10, 20, 10 give ArrOE {10, 20} and Izm = 1. ArrOE
            ' is then trimmed to Izm + 1 slots.
            Izm = -1
            ReDim ArrOE(p)
            For StIndexBrZap = 0 To p
                SveOpis = False
                For k = 0 To Izm
                    If ArrOE(k) = MatDok(StIndexBrZap).sOEDok Then
                        SveOpis = True
                        Exit For
                    End If
                Next
                If SveOpis = False Then
                    Izm = Izm + 1
                    ArrOE(Izm) = MatDok(StIndexBrZap).sOEDok
                End If
            Next
            ReDim Preserve ArrOE(Izm)

            ' Each row looks up its BazaDevFra record by unit, type and number. Kurs, KojaVal and
            ' DevIznos are copied only when the record reports DefiniranOdBaza.
            If (Nalozi(b).Dev = "D") And (Nalozi(b).VlIzl = "I") Then
                'ako nalozite se od devizni fakturi se zema i kursot i ja knizi kako devizna stavka
                For StIndexBrZap = 0 To UBound(MatDok)
                    Dim DevFra = New BazaDevFra
                    With DevFra
                        .Sifra_oe = MatDok(StIndexBrZap).sOEDok
                        .Sifra_dok = Nalozi(b).iTipDok.ToString
                        .Broj_DevF = MatDok(StIndexBrZap).sBrDok
                        If .SostObj = SostDataObj.DefiniranOdBaza Then
                            MatDok(StIndexBrZap).Kurs = .Kurs
                            MatDok(StIndexBrZap).KojaVal = .KojaVal
                            MatDok(StIndexBrZap).DevIznos = .DevIznos

                            ' The ECD code is prefixed to the description, and the result is cut
                            ' to 40 characters. Example: ECD "A1" with Opis "sale" gives "ecd A1
                            ' sale".
                            If .ECD.Trim <> "" Then
                                MatDok(StIndexBrZap).sOpis = "ecd " + .ECD.Trim + " " + MatDok(StIndexBrZap).sOpis.Trim
                                If (MatDok(StIndexBrZap).sOpis.Length > 40) Then
                                    MatDok(StIndexBrZap).sOpis = MatDok(StIndexBrZap).sOpis.Substring(0, 40)
                                End If
                            End If
                        End If
                    End With
                Next
            ElseIf (Nalozi(b).Dev = "D") AndAlso (Nalozi(b).VlIzl = "V") AndAlso SpecKonsVlezDok(Nalozi(b).iTipDok.ToString, wacKonsVlezDok) Then
                ' This branch runs only when SpecKonsVlezDok accepts the type against
                ' wacKonsVlezDok. It reads the same three values from BazaKonsDok.
                For StIndexBrZap = 0 To UBound(MatDok)
                    Dim KonsDok = New BazaKonsDok
                    With KonsDok
                        .Sifra_oe = MatDok(StIndexBrZap).sOEDok
                        .Sifra_dok = Nalozi(b).iTipDok.ToString
                        .Broj_dok = MatDok(StIndexBrZap).sBrDok
                        If .SostObj = SostDataObj.DefiniranOdBaza Then
                            MatDok(StIndexBrZap).Kurs = .Kurs
                            MatDok(StIndexBrZap).KojaVal = .KojaVal
                            MatDok(StIndexBrZap).DevIznos = .DevIznos
                        End If
                    End With
                Next
            End If

            ' Each distinct unit becomes its own batch. Kniz(0) starts from the entry, and
            ' BrojNalogNanDok counts the rows committed in that batch.
            For k = 0 To Izm
                'sekoj nalog so dokumenti na odredena organizaciona edinica
                Dim BrojNalogNanDok As Integer
                BrojNalogNanDok = 0

                ReDim Kniz(0)
                Kniz(0) = Nalozi(b)

                ' The first SAvtKont row matching both type and unit sets iSifNal before a number
                ' is assigned in "D" mode. Without a match, the entry's own iSifNal is kept.
                If DaliAvtKont = "D" Then
                    'prebaruvanje na avtomatskite konta
                    For x = 0 To UBound(SAvtKont)
                        If SAvtKont(x).Sifra_Dok = Kniz(0).iTipDok.ToString Then
                            If SAvtKont(x).Sifra_OE = ArrOE(k) Then
                                Kniz(0).iSifNal = SAvtKont(x).Sifra_Nal
                                Exit For
                            End If
                        End If
                    Next
                    OdrediBrNal(Kniz, txtZaPor, "D")

                End If

                ' Rows are processed only when the entry is VoRed and ZafatiNalog succeeds for the
                ' pair. AndAlso prevents ZafatiNalog from being called otherwise, and only this
                ' path releases the pair at the end.
                If (Kniz(0).VoRed) AndAlso ZafatiNalog(txtZaPor, Kniz(0).iSifNal, Kniz(0).iBrNal.ToString) Then

                    ' Each pass over all rows handles only the rows of the current unit.
                    ' DodadenaStavka marks those rows and is later reused as the result of the
                    ' price step.
                    For m = 0 To p
                        If MatDok(m).sOEDok = ArrOE(k) Then
                            DodadenaStavka = True
                        Else
                            DodadenaStavka = False
                        End If

                        ' For Sifra_Za "3" with automatic accounts, a SAvtKont row matching type,
                        ' unit and receiving unit may name a different Sifra_Nal. In that case the
                        ' current pair is released, a new number is assigned, and the rest of the
                        ' group continues on the new pair.
                        If DodadenaStavka AndAlso (Nalozi(b).Sifra_Za = "3") AndAlso DaliAvtKont = "D" Then
                            'Prebaruvanje na avtomatskite konta za ovaa kombinacija Nal-Dok-OrgJed-OrgJPrim
                            For x = 0 To UBound(SAvtKont)
                                If SAvtKont(x).Sifra_Dok = Kniz(0).iTipDok.ToString AndAlso SAvtKont(x).Sifra_OE = ArrOE(k) AndAlso SAvtKont(x).Sifra_Prim = MatDok(m).sOEPrim Then
                                    If Kniz(0).iSifNal = SAvtKont(x).Sifra_Nal Then
                                        Exit For
                                    Else
                                        OslobTekNalog(Kniz(0).iSifNal, Kniz(0).iBrNal.ToString)

                                        ReDim Kniz(0)
                                        Kniz(0) = Nalozi(b)
                                        Kniz(0).iSifNal = SAvtKont(x).Sifra_Nal
                                        OdrediBrNal(Kniz, txtZaPor, "D")
                                        Exit For
                                    End If
                                End If
                            Next
                        End If

                        If DodadenaStavka Then

                            ' When sDaliDPP is "P" after DaliOEFIFO, stavi_dog_magc is "1" and the
                            ' row is "I", a False result from StaviMagCenaOdKatArt clears
                            ' DodadenaStavka. That blocks the FinDok write in the
                            ' automatic-account branch.
                            sDaliFIFO = DaliOEFIFO(MatDok(m).sOEDok, PodZaOE, sDaliDPP)
                            If DodadenaStavka AndAlso sDaliDPP = "P" AndAlso bZemiMagCenaOdKatArt = "1" _
                            AndAlso MatDok(m).sVlIzl = "I" Then
                                DodadenaStavka = StaviMagCenaOdKatArt(MatDok(m).DokrID, Nothing, bCenaSoDDV)
                            End If
                            ' Decides the two per-row flags. bZapisiVoFinDok saves a FinDok record
                            ' inside the transaction, and bDaliOdlozi lets the posting and
                            ' stamping go ahead. Rows with other Sifra_Za values skip FinDok and
                            ' go straight to posting.
                            If (MatDok(m).sSifZa = "1" OrElse MatDok(m).sSifZa = "2" OrElse (MatDok(m).sSifZa = "3" AndAlso Kniz(0).Kom_I_Prim = "D")) Then
                                DaliKontCek = True

                                ' A unit listed in OENeVoAnFin combined with a type listed in
                                ' DokNeVoAnFin keeps the row out of FinDok. Example: lists "10,
                                ' 20" and "15" exclude type 15 documents from units 10 and 20
                                ' only.
                                If OENeAnFin <> "" AndAlso DokNeAnFin <> "" Then
                                    For a = 0 To UBound(PosebnoAzurVoAnalFin)
                                        If PosebnoAzurVoAnalFin(a).Trim = MatDok(m).sOEDok Then
                                            For i = 0 To UBound(PosebnoAzurVoNeAnalFin)
                                                If PosebnoAzurVoNeAnalFin(i).Trim = Kniz(0).iTipDok.ToString Then
                                                    DaliKontCek = False
                                                    Exit For
                                                End If
                                            Next i
                                        End If
                                    Next a
                                End If
                                ' Sifra_Za "3" rows under Kom_I_Prim stay out of FinDok unless
                                ' they are "I" rows, and a positive PostAnID excludes every row.
                                If (MatDok(m).sSifZa = "3" AndAlso Kniz(0).Kom_I_Prim = "D") And Not (MatDok(m).sVlIzl = "I") Then
                                    DaliKontCek = False
                                End If
                                If PostAnID > 0 Then DaliKontCek = False

                                ' Sif_GrDok "ICN" forces the FinDok path regardless of the
                                ' exclusions above, the customer code or VoAnalKupDob.
                                If (DaliKontCek AndAlso MatDok(m).sSifKup <> "" AndAlso Kniz(0).VoAnalKupDob <> "N") OrElse MatDok(m).Sif_GrDok = "ICN" Then

                                    ' wNovKont is looked up only when wGrDokAlt is set, and it is
                                    ' then handed to SmestiVoFinDok.
                                    wNovKont = ""
                                    If wGrDokAlt.Trim <> "" Then
                                        wNovKont = NajdiUsoglFinKto(Kniz(0), SAvtKont, MatDok(m))
                                    End If
                                    ' A False result stops both FinDok and posting for this row
                                    ' and adds a red message with the unit, type and number.
                                    If Not SmestiVoFinDok(FinDok, MatDok(m), Kniz(0), sAzFinDokOEOdPat, wNovKont) Then
                                        bZapisiVoFinDok = False
                                        bDaliOdlozi = False
                                        txtZaPor.Text = txtZaPor.Text & resTek.GetStrRob("postoi") & " fin.dok. " & MatDok(m).sOEDok & "-" & Kniz(0).iTipDok & "-" & MatDok(m).sBrDok & vbCrLf
                                        txtZaPor.BackColor = Color.Red
                                        txtZaPor.ForeColor = Color.Black
                                    Else
                                        ' bDaliOdlozi stays False here and becomes True only after
                                        ' FinDok.Zacuvaj succeeds inside the transaction.
                                        bZapisiVoFinDok = True
                                        bDaliOdlozi = False
                                    End If
                                Else
                                    bZapisiVoFinDok = False
                                    bDaliOdlozi = True
                                End If
                            Else
                                bZapisiVoFinDok = False
                                bDaliOdlozi = True
                            End If
                            ' These outputs are cleared for every row, so statements or lines that
                            ' NapraviGStav built for a previous row are never executed for this
                            ' one.
                            GStav = Nothing
                            DCS = Nothing
                            AnID = 0
                            bNovSqlTekst = ""
                            NapolKastra = ""
                            NovDinamZap = ""
                            AzurVoSifrar = ""
                            bTekSqlTekst = ""
                            OdobreniAva = ""

                            ' Automatic accounts are skipped for rows with ImaDodatna "P" when
                            ' avtkontoeprim is "N", and for units that ImaAvtKont rejects. Those
                            ' rows keep the flags decided above.
                            If (DaliAvtKont = "D") Then
                                If (Not DodadenaStavka) Then
                                    bZapisiVoFinDok = False
                                ElseIf (Not (MatDok(m).sImaDodatna = "P" And sAvtKontPrima = "N")) AndAlso _
                                         ImaAvtKont(Kniz(0).OrgEdinici, MatDok(m).sOEDok) Then
                                    ' A False result from NapraviGStav cancels both FinDok and
                                    ' posting for this row.
                                    If NapraviGStav(GStav, SAvtKont, MatDok(m), Kniz(0), Nalozi, NovDinamZap, AzurVoSifrar, OdobreniAva, bStaviOpisOdDk, bAzurIParal, DaliZapisiVoVrskiZaGLK, NapolKastra, DecTrueAcctMap, wAzurKoord, DCS, sAvtKontZaokr, Pom1TipdDok, DaliACCT_MAP) = False Then
                                        bZapisiVoFinDok = False
                                        bDaliOdlozi = False
                                    End If
                                    ' Odnadvor is set only when lines were produced and Dali_DK is
                                    ' not "D". FinDok is one object for the whole run, and this
                                    ' method never resets that setting.
                                    If Not (GStav Is Nothing) AndAlso Kniz(0).Dali_DK <> "D" Then
                                        FinDok.Odnadvor = "F"
                                    End If

                                    If Pos_Kto_Grupa_Dali = "D" Then
                                        NajdiNoviKontaOdArt(GStav, Pos_Kto_Grupa, MatDok(m), Kniz(0))
                                    End If

                                    ' ZabraniRazlDatDokNal "D" rejects a row whose month or year
                                    ' differs from the date of the pair in GStav(0). Example: a
                                    ' pair dated in month 3 and a document in month 4 of the same
                                    ' year skips the row without the red colour.
                                    If sZabraniRazlDatDokNal = "D" AndAlso Not (GStav Is Nothing) Then
                                        Dim nal = New BazaNalozi
                                        If nal.Podigni(GStav(0).Sifra_Nal, Konv.TxtVoInt(GStav(0).Broj_nal), PodigniOpcii.Postoecki, Greska) Then
                                            If nal.Datum_Nal.Month <> MatDok(m).Datum_Dok.Month OrElse nal.Datum_Nal.Year <> MatDok(m).Datum_Dok.Year Then
                                                txtZaPor.Text = txtZaPor.Text & "dok. " & UnvFormat.OeDokBroj(MatDok(m).sOEDok, Kniz(0).iTipDok.ToString, MatDok(m).sBrDok) & "ne e a`uriran bidejki datumot na nalogot e vo drug mesec" & vbCrLf
                                                bDaliOdlozi = False
                                                bZapisiVoFinDok = False
                                            End If
                                        End If
                                    End If

                                End If
                            End If

                            ' With NeAzurBezAvtKont "D", a row that got no lines is skipped unless
                            ' ImeOvaaStanica is non-empty.
                            If bNeAzurBezAvtKont = "D" AndAlso GStav Is Nothing AndAlso ImeOvaaStanica = "" Then
                                bZapisiVoFinDok = False
                                bDaliOdlozi = False
                            End If

                            ' Each row runs in its own transaction on modPrv.cn, so a failing row
                            ' is rolled back while rows committed before it stay committed.
                            ' bTrOpen tracks whether a rollback is still owed.
                            If bZapisiVoFinDok Or bDaliOdlozi Then

                                Try
                                    trMain = modPrv.cn.BeginTransaction
                                    bTrOpen = True
                                    If bZapisiVoFinDok Then
                                        ' Greska.Poraka is cleared so the message below shows only
                                        ' this save's error. A failed save rolls back at once and
                                        ' leaves bDaliOdlozi False, so nothing else runs for the
                                        ' row.
                                        Greska.Poraka = ""
                                        If Not FinDok.Zacuvaj(Greska, trMain) Then
                                            Try
                                                trMain.Rollback()
                                            Catch
                                            End Try
                                            bTrOpen = False
                                            txtZaPor.Text = txtZaPor.Text & "Ne e vnesen fin.dok. " & MatDok(m).sOEDok & "/" & Kniz(0).iTipDok & "/" & MatDok(m).sBrDok &
                                                            " " & Greska.Poraka & vbCrLf

                                            txtZaPor.BackColor = Color.Red
                                            bDaliOdlozi = False
                                        Else
                                            bDaliOdlozi = True
                                            AnID = FinDok.AnID
                                        End If
                                    ElseIf (PostAnID > 0) Then
                                        AnID = PostAnID
                                    End If

                                    If bDaliOdlozi AndAlso (DaliAvtKont = "D" And Not (GStav Is Nothing)) Then

                                        ' Only lines whose DaliKup is "K" or "D" receive AnID.
                                        ' When neither FinDok nor PostAnID supplied one, AnID
                                        ' stays 0 and the lines are left as built.
                                        If AnID > 0 Then
                                            For a = 0 To UBound(GStav)
                                                If (GStav(a).DaliKup = "K" Or GStav(a).DaliKup = "D") Then GStav(a).AnID = AnID
                                            Next
                                        End If

                                        For a = 0 To UBound(GStav)

                                            ' Once a line fails, bDaliOdlozi is False and the
                                            ' remaining lines are skipped.
                                            If bDaliOdlozi Then
                                                ' Builds ArrObap1 from row a of DCS, keeping only
                                                ' entries whose Sifra_Div is set and non-empty.
                                                ' ArrObap1 starts empty with upper bound -1.
                                                ' Example: divisions "01", "" and "02" give two
                                                ' entries.
                                                Dim wNewkup As Integer = -1
                                                Dim ArrObap1 As ZaGstAnDiv()
                                                ReDim ArrObap1(wNewkup)

                                                For i = 0 To UBound(DCS, 2)
                                                    If (DCS(a, i).Sifra_Div IsNot DBNull.Value) AndAlso (DCS(a, i).Sifra_Div <> "") Then
                                                        wNewkup = wNewkup + 1
                                                        ReDim Preserve ArrObap1(wNewkup)
                                                        ArrObap1(wNewkup) = DCS(a, i)
                                                    End If
                                                Next i

                                                ' When TWCD is "TW", each line is adjusted through
                                                ' TWCD_Org_I_Drugo before it is posted.
                                                If TekParam.TWCD = "TW" Then
                                                    TWCD_Org_I_Drugo(GStav(a))
                                                End If
                                                If SrvGlk.AzStavkaAvt(GStav(a).Sifra_Nal, GStav(a).Broj_nal, GStav(a).Datum_Nal, GStav(a).RbrNalog, GStav(a).Kto, GStav(a).Datum_dok, GStav(a).Opis2,
                                                                           GStav(a).Sifra_OE, GStav(a).Dolzi, GStav(a).Pobaruva, GStav(a).Opis, GStav(a).AnID, GStav(a).DokrID, GStav(a).KojaVal, GStav(a).Dev_Dolzi, GStav(a).Dev_Pobaruva, trMain,
                                                                           GStav(a).MoraNova, DaliZapisiVoVrskiZaGLK, GStav(a).DokrZbID, wAzurKoord, GStav(a).Sifra_Div, GStav(a).Sifra_TrosM, ArrObap1) <> SrvGlk.RezAzStavkaGlk.Zacuvano Then
                                                    ' A line that is not saved rolls back the whole row,
                                                    ' including its FinDok record. The message is added
                                                    ' only if Rollback itself does not throw.
                                                    Try
                                                        trMain.Rollback()
                                                        txtZaPor.Text = txtZaPor.Text + "Gre{ka pri vnes vo glk-konto " + GStav(a).Kto + vbCrLf
                                                    Catch
                                                    End Try
                                                    bDaliOdlozi = False
                                                End If
                                            End If

                                        Next a
                                    End If
                                    ' Stamps the document with the Broj_nal and Sifra_Nal of
                                    ' Kniz(0): in DokrZb for summary entries and in DOKR
                                    ' otherwise. VoRekap is set to 'D' when BrojRek is positive.
                                    If bDaliOdlozi = True Then
                                        If bNovSqlTekst = "" Then
                                            If Kniz(0).DaliZbiren = "D" Then
                                                bNovSqlTekst = "UPDATE DokrZb "
                                            Else
                                                bNovSqlTekst = "UPDATE DOKR "
                                            End If
                                            bNovSqlTekst = bNovSqlTekst & "SET Broj_nal = " & Kniz(0).iBrNal & _
                                                    ", Sifra_Nal = " & Convert.ToInt16(Kniz(0).iSifNal)
                                            If Kniz(0).BrojRek > 0 Then bNovSqlTekst = bNovSqlTekst + ", VoRekap = 'D' "
                                        End If

                                        ' The keys go through Convert.ToInt32, so a non-numeric
                                        ' unit or number throws, and the Catch below rolls the row
                                        ' back.
                                        bNovSqlTekst = bNovSqlTekst & " WHERE SIFRA_OE = " & Convert.ToInt32(MatDok(m).sOEDok) & _
                                                 " AND SIFRA_DOK = " & Convert.ToInt32(Kniz(0).iTipDok) & _
                                                 " AND BROJ_DOK = " & Convert.ToInt32(MatDok(m).sBrDok)

                                        ' For ImaDodatna "D" or "P", the update is narrowed to
                                        ' that variant and its Sifra_Prim.
                                        If MatDok(m).sImaDodatna = "D" Or MatDok(m).sImaDodatna = "P" Then
                                            bNovSqlTekst = bNovSqlTekst & " AND ImaDodatna = '" & MatDok(m).sImaDodatna & _
                                                "' AND Sifra_Prim = " & Convert.ToInt32(MatDok(m).sOEPrim)
                                        End If

                                        ' With automatic accounts and lines produced, the mirror
                                        ' row gets the same stamp; it has unit and receiving unit
                                        ' swapped and ImaDodatna flipped. Example: unit 10,
                                        ' receiving unit 20 and "D" also update the row with
                                        ' Sifra_OE 20, Sifra_Prim 10 and ImaDodatna 'P'.
                                        If (MatDok(m).sImaDodatna <> "" AndAlso MatDok(m).sOEPrim <> "" AndAlso DaliAvtKont = "D") And Not (GStav Is Nothing) Then

                                            If bTekSqlTekst = "" Then
                                                bTekSqlTekst = "UPDATE DOKR SET Broj_nal = " & Kniz(0).iBrNal & _
                                                ", Sifra_Nal = " & Convert.ToInt16(Kniz(0).iSifNal)
                                                If Kniz(0).BrojRek > 0 Then bTekSqlTekst = bTekSqlTekst + ", VoRekap = 'D' "
                                            End If

                                            bTekSqlTekst = bTekSqlTekst & " WHERE Sifra_Prim = " & Convert.ToInt32(MatDok(m).sOEDok) & _
                                             " AND Sifra_Dok = " & Convert.ToInt32(Kniz(0).iTipDok) & _
                                             " AND Broj_Dok = " & Convert.ToInt32(MatDok(m).sBrDok) & " AND Sifra_OE = " & Convert.ToInt32(MatDok(m).sOEPrim)

                                            If MatDok(m).sImaDodatna = "D" Then
                                                bTekSqlTekst = bTekSqlTekst + " AND ImaDodatna = 'P'"
                                            ElseIf MatDok(m).sImaDodatna = "P" Then
                                                bTekSqlTekst = bTekSqlTekst + " AND ImaDodatna = 'D'"
                                            End If

                                        Else
                                            bTekSqlTekst = ""
                                        End If

                                        ' All statements run on cmAzGsta inside trMain in this
                                        ' order: stamp, mirror stamp, AzurVoSifrar, NapolKastra,
                                        ' NovDinamZap, DevFra, KasStav. Any exception reaches the
                                        ' Catch and rolls all of them back.
                                        With cmAzGsta
                                            .CommandType = CommandType.Text
                                            .CommandText = bNovSqlTekst
                                            .Transaction = trMain
                                            .ExecuteNonQuery()
                                        End With

                                        If (bTekSqlTekst <> "") Then
                                            With cmAzGsta
                                                .CommandType = CommandType.Text
                                                .CommandText = bTekSqlTekst
                                                .Transaction = trMain
                                                .ExecuteNonQuery()
                                            End With
                                        End If

                                        If (AzurVoSifrar <> "") Then
                                            With cmAzGsta
                                                .CommandType = CommandType.Text
                                                .CommandText = AzurVoSifrar
                                                .Transaction = trMain
                                                .ExecuteNonQuery()
                                            End With

                                        End If
                                        If (NapolKastra <> "") Then
                                            With cmAzGsta
                                                .CommandType = CommandType.Text
                                                .CommandText = NapolKastra
                                                .Transaction = trMain
                                                .ExecuteNonQuery()
                                            End With

                                        End If

                                        If (NovDinamZap <> "") Then
                                            With cmAzGsta
                                                .CommandType = CommandType.Text
                                                .CommandText = NovDinamZap
                                                .Transaction = trMain
                                                .ExecuteNonQuery()
                                            End With

                                        End If

                                        ' Only currency invoices whose DevFra record was found, so
                                        ' that KojaVal was set above, have the pair written back
                                        ' to DevFra.
                                        If Kniz(0).Dev = "D" And Kniz(0).VlIzl = "I" And Not (MatDok(m).KojaVal = "") Then
                                            bNovSqlTekst = "UPDATE DevFra SET Broj_nal = " & Kniz(0).iBrNal & _
                                                ", Sifra_Nal = " & Convert.ToInt16(Kniz(0).iSifNal) & _
                                                " WHERE Sifra_OE = " & Convert.ToInt32(MatDok(m).sOEDok) & _
                                                 " AND Sifra_Dok = " & Convert.ToInt32(Kniz(0).iTipDok) & _
                                                 " AND Broj_DevF = " & Convert.ToInt32(MatDok(m).sBrDok)
                                            With cmAzGsta
                                                .CommandType = CommandType.Text
                                                .CommandText = bNovSqlTekst
                                                .Transaction = trMain
                                                .ExecuteNonQuery()
                                            End With
                                        End If

                                        ' OdobreniAva is inserted as the list of KStaID values
                                        ' whose Proknizen becomes 'D'.
                                        If OdobreniAva <> "" Then
                                            With cmAzGsta
                                                .CommandType = CommandType.Text
                                                .CommandText = "UPDATE KasStav SET Proknizen='D' WHERE KStaID IN (" & OdobreniAva & ")"
                                                .Transaction = trMain
                                                .ExecuteNonQuery()
                                            End With
                                        End If

                                        ' Only a committed row increases BrojNalogNanDok.
                                        trMain.Commit()
                                        bTrOpen = False
                                        BrojNalogNanDok = BrojNalogNanDok + 1

                                    Else
                                        ' Reached after a failed FinDok save or a failed line.
                                        ' After a line failure bTrOpen is still True, so a further
                                        ' rollback is attempted here, and any exception from it is
                                        ' ignored.
                                        If bTrOpen Then
                                            Try
                                                trMain.Rollback()
                                            Catch
                                            End Try
                                            bTrOpen = False
                                        End If
                                    End If
                                Catch ex As Exception
                                    ' Any exception in the row, such as a failed ExecuteNonQuery,
                                    ' rolls back the transaction if it is still open and adds the
                                    ' message in red. Processing then continues with the next row.
                                    If bTrOpen Then
                                        Try
                                            trMain.Rollback()
                                        Catch
                                        End Try
                                        bTrOpen = False
                                    End If
                                    txtZaPor.Text = txtZaPor.Text + ex.Message + vbCrLf
                                    txtZaPor.BackColor = Color.Red
                                End Try
                            End If 'if od transakcija
                        End If
                    Next

                    ' Releases the pair this group ended on. A pair replaced by a Sifra_Za "3"
                    ' switch was already released at the switch.
                    OslobTekNalog(Kniz(0).iSifNal.ToString, Kniz(0).iBrNal.ToString) 'oslobotuva tekovnite nalozi

                    ' The group is reported only when it committed at least one row. Sifra_Za "3"
                    ' entries are reported as documents, and other entries also show the pair they
                    ' were booked to.
                    If BrojNalogNanDok > 0 Then
                        brojac = brojac + BrojNalogNanDok
                        txtZaPor.Text = txtZaPor.Text + "A`urirano za dokument " & ArrOE(k) & "/" & Kniz(0).iTipDok & " - " & BrojNalogNanDok
                        If Nalozi(b).Sifra_Za = "3" Then
                            txtZaPor.Text = txtZaPor.Text + " dok." + vbCrLf
                        Else
                            txtZaPor.Text = txtZaPor.Text + " dokumenti vo nalog " + Kniz(0).iSifNal.ToString + "/" + Kniz(0).iBrNal.ToString + vbCrLf
                        End If
                    End If
                    ' Each pair used is remembered once, together with its DatNal. The duplicate
                    ' check compares both Sifra_Nal and Broj_nal.
                    If bZatvNal Then
                        bnajden = False

                        For l = 0 To UBound(NaloziZaZatvori)
                            If NaloziZaZatvori(l).iSifNal = Kniz(0).iSifNal AndAlso NaloziZaZatvori(l).iBrNal = Kniz(0).iBrNal Then
                                bnajden = True
                                Exit For
                            End If
                        Next
                        If Not bnajden Then
                            ReDim Preserve NaloziZaZatvori(UBound(NaloziZaZatvori) + 1)
                            NaloziZaZatvori(UBound(NaloziZaZatvori)).iSifNal = Kniz(0).iSifNal
                            NaloziZaZatvori(UBound(NaloziZaZatvori)).iBrNal = Kniz(0).iBrNal
                            NaloziZaZatvori(UBound(NaloziZaZatvori)).DatNal = Kniz(0).DatNal
                        End If
                    End If
                End If
            Next 'edna org.edinica

        Next 'nalog od tip na dok.

        'na kraj se zatvoraat nalozite
        If bZatvNal Then
            ' After all entries, sp_ZatvNalozi is called once per remembered pair, with the same
            ' number as both bounds, no dates and Sts_Kniz "D". Every row it returns is appended
            ' to txtZaPor with its Sifra_Nal and Broj_Nal.
            Dim cmZatvNal As New SqlClient.SqlCommand
            Dim dr As SqlClient.SqlDataReader
            Dim SifNal As String
            Dim BrNal As String
            For i = 0 To UBound(NaloziZaZatvori)
                With cmZatvNal
                    .Connection = modPrv.cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_ZatvNalozi"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nal", NaloziZaZatvori(i).iSifNal))
                    .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nal", NaloziZaZatvori(i).iBrNal))
                    .Parameters.Add(New SqlClient.SqlParameter("@Broj_NalDo", NaloziZaZatvori(i).iBrNal))
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", DBNull.Value))
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", DBNull.Value))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sts_Kniz", "D"))

                    dr = .ExecuteReader
                End With

                With dr
                    Do While .Read

                        SifNal = Konv.ObjVoStr(.Item("Sifra_Nal"))
                        BrNal = Konv.ObjVoStr(.Item("Broj_Nal"))
                        txtZaPor.Text = txtZaPor.Text + "Nal " + SifNal + "/" + BrNal + " ima saldo i ne e zatvoren" + vbCrLf

                    Loop
                    ' Each reader is closed before the next call reuses the shared connection.
                    .Close()
                End With
            Next
        End If

        ' The line is added only when no row was committed and ImeOvojObj is empty. It names
        ' SifOrgEd when one was given.
        If brojac = 0 AndAlso TekParam.ImeOvojObj = "" Then
            txtZaPor.Text = txtZaPor.Text + vbCrLf + "NE SE A@URIRA NI EDEN DOKUMENT"
            If SifOrgEd <> "" Then
                txtZaPor.Text = txtZaPor.Text + " ZA Org." + SifOrgEd
            End If
        End If

    End Sub

#End Region

End Class
