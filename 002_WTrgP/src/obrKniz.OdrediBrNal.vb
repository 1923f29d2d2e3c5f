' Shared helpers of obrKniz that prepare documents for posting into ledger orders (Knizi records)
' through the shared connection cn, which must already be open when any of them runs a command.
' OdrSifNal fills the Nalozi array with one entry per document type returned by
' sp_DajTipDokZaAzur. When parameter daliavtkont is "D", it also expands automatic-posting rules
' into SAvtKont rows per org unit, receiving unit and rule. OdrediBrNal then resolves or creates
' each order's number, sets VoRed on orders that are open, and fetches the current maximum
' sequence number only for those. Smaller helpers look up a cost code, article-to-account
' mappings, FIFO flags per org unit and an account suffix. Problems are appended to txtZaPor or
' reported through Msg.Por.
Imports System.Data.SqlClient
Imports WTrgP.BazaKomit
Imports WTrgP.BazaOZS
Imports WTrgP.BazaStariKomit
Imports WTrgP.BazaAmort
Imports WTrgP.BazaNabOsn

Partial Public Class obrKniz
    Inherits WTrgP.ObrOpst

    ''' <summary>
    ''' Runs sp_NajdiKonfAzurTros with the document, org unit and Pat codes and returns its smallint
    ''' output as text, e.g. output 7 gives "7". A DBNull output or any exception leaves the result
    ''' as the empty string, so callers must treat "" as "no configured code".
    ''' </summary>
    Private Shared Function NajdiSifTrosOdKonf(ByVal SifDok As String, ByVal SifOE As String, ByVal SifPat As String) As String
        Dim i As Integer
        Dim Pom As String
        Dim comm As SqlCommand

        Pom = ""
        comm = New SqlCommand
        Try
            With comm
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_NajdiKonfAzurTros"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Dok", SifDok))
                .Parameters.Add(New SqlParameter("@Sifra_OE", SifOE))
                .Parameters.Add(New SqlParameter("@Sifra_Pat", SifPat))
                .Parameters.Add(New SqlParameter("@Sifra_TrosM", SqlDbType.SmallInt))
                .Parameters("@Sifra_TrosM").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                ' The DBNull test keeps Pom at "" instead of converting a missing value.
                If .Parameters("@Sifra_TrosM").Value IsNot DBNull.Value Then
                    i = ObjVoInt(.Parameters("@Sifra_TrosM").Value)
                    Pom = i.ToString
                End If
            End With
        Catch er As Exception
            ' The exception is only shown to the user and not rethrown, so execution falls through
            ' to return "".
            MessageBox.Show(er.Message)
        End Try
        NajdiSifTrosOdKonf = Pom
    End Function

    ''' <summary>
    ''' Loads the existing article-to-account mapping rows. The caller's array is replaced only when
    ''' Podigni succeeds; otherwise it keeps whatever it held before.
    ''' </summary>
    Public Shared Sub NajdiMapiranjeNaKontaPoArt(ByRef bAvtKontArtMap() As BazaAvtKontArtMap.StrArtKontMap)
        Dim gr As Greski
        Dim BAK As BazaAvtKontArtMap
        BAK = New BazaAvtKontArtMap
        If BAK.Podigni(True, PodigniOpcii.Postoecki, gr) Then
            bAvtKontArtMap = BAK.Stavki
        End If
    End Sub

    ''' <summary>
    ''' For each item whose account starts with one of the comma-separated prefixes in PosKtoGrupa,
    ''' appends the suffix from sp_Odredi_Kto_Grupa for this document. For example, with prefixes
    ''' "66,67", account "6610" and suffix "01", the account becomes "661001". Split parts are not
    ''' trimmed, so a space after a comma becomes part of that prefix.
    ''' </summary>
    Private Shared Sub NajdiNoviKontaOdArt(ByRef GstavkiOdDok() As GStavki, ByVal PosKtoGrupa As String, ByVal TekMatDok As MatDokumenti, ByVal TekNalog As Knizi)
        If GstavkiOdDok Is Nothing Then Exit Sub
        Dim i, j As Integer
        Dim Sufix As String
        ' Starting from an empty array makes UBound -1, so with a blank PosKtoGrupa the inner loop
        ' never runs and no item is changed.
        Dim DaliKtoGrupa() As String = New String() {}
        Dim bIzberiKontaPoArtVoDr As Boolean
        Dim comm As New SqlCommand

        If Not PosKtoGrupa.Trim = "" Then
            DaliKtoGrupa = PosKtoGrupa.Trim.Split(CChar(","))
        End If
        Sufix = ""
        For i = 0 To UBound(GstavkiOdDok)
            bIzberiKontaPoArtVoDr = False
            For j = 0 To UBound(DaliKtoGrupa)
                If GstavkiOdDok(i).Kto.StartsWith(DaliKtoGrupa(j)) Then
                    bIzberiKontaPoArtVoDr = True
                    Exit For
                End If
            Next

            If bIzberiKontaPoArtVoDr Then
                ' The suffix is fetched once, on the first matching item, and reused for the rest;
                ' an empty result is queried again on the next match.
                If Sufix = "" Then
                    With comm
                        .Connection = cn
                        .CommandType = CommandType.StoredProcedure
                        .CommandText = "sp_Odredi_Kto_Grupa"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlParameter("@Sifra_Oe", TekMatDok.sOEDok))
                        .Parameters.Add(New SqlParameter("@Sifra_Dok", TekNalog.iTipDok))
                        .Parameters.Add(New SqlParameter("@Broj_Dok", TekMatDok.sBrDok))
                        .Parameters.Add(New SqlParameter("@Sufix", SqlDbType.VarChar, 3))
                        .Parameters("@Sufix").Direction = ParameterDirection.Output
                        .Parameters("@Sufix").Value = ""
                        .ExecuteNonQuery()
                        Sufix = ObjVoStr(.Parameters("@Sufix").Value)

                    End With
                End If
                ' Trimming first keeps padding in the stored account from sitting between the
                ' account and the suffix.
                GstavkiOdDok(i).Kto = GstavkiOdDok(i).Kto.Trim + Sufix
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns the NabFIFO flag of the first PodZaOE entry whose Sifra_oe equals OE, and passes
    ''' that entry's Nabavni out through TekNabavni. With no match it returns "N" and TekNabavni is
    ''' "". PodZaOE must not be Nothing, because UBound would throw.
    ''' </summary>
    Private Shared Function DaliOEFIFO(ByVal OE As String, ByRef PodZaOE() As ZaOrgEd, ByRef TekNabavni As String) As String
        Dim i As Integer
        Dim sRez As String

        sRez = "N"
        TekNabavni = ""
        For i = 0 To UBound(PodZaOE)
            If PodZaOE(i).Sifra_oe = OE Then
                sRez = PodZaOE(i).NabFIFO
                TekNabavni = PodZaOE(i).Nabavni
                Exit For
            End If
        Next
        Return sRez
    End Function

    ''' <summary>
    ''' For each order with no number (iBrNal &lt; 1), reads the current number for its order code
    ''' from BazaBrNal. If there is none, it creates order 1 dated today as open. Each order is then
    ''' loaded; closed ones (Sts_kniz "D") are reported and keep VoRed False, while open ones copy
    ''' date, number and BrojRek and get VoRed True.
    ''' </summary>
    Private Shared Sub OdrediBrNal(ByRef Nalozi() As Knizi, ByRef txtZaPor As OpstTextBox, ByVal DaliAvtKont As String)
        Dim CkrajZa As Integer
        Dim i As Integer
        Dim jProba As Integer
        Dim bvo1 As Boolean
        Dim BrojRek As Integer
        Dim Gr As Greski
        Dim BrNalog As BazaBrNal
        Dim bNal As BazaNalozi
        Dim Sql As SqlCommand

        BrNalog = New BazaBrNal
        bNal = New BazaNalozi
        CkrajZa = UBound(Nalozi)
        bvo1 = False

        For i = 0 To CkrajZa
            ' bvo1 True means the order was already handled by the create branch, successfully or
            ' not, so the loading block below is skipped.
            bvo1 = False
            If Nalozi(i).iBrNal < 1 Then
                BrNalog.Sifra_Nal = Nalozi(i).iSifNal
                If Not BrNalog.Podigni(True, PodigniOpcii.Postoecki, Gr) Then
                    With bNal
                        .Odnovo()
                        .Sifra_Nal = Nalozi(i).iSifNal
                        .Broj_Nal = 1
                        .Datum_Nal = Date.Today
                        .Sts_kniz = "N"
                        .VleguvaVoRekap = "D"
                        If .Zacuvaj(Gr) Then
                            Nalozi(i).iBrNal = 1
                            Nalozi(i).DatNal = Date.Today
                            Nalozi(i).VoRed = True
                            bvo1 = True
                        Else
                            ' After a failed save VoRed stays False, so this order is left out of
                            ' the sequence-number step below.
                            txtZaPor.Text += "NE E NAPRAVEN NALOG 1 ZA TIP NALOG " + Nalozi(i).iSifNal + vbCrLf
                            bvo1 = True
                        End If
                    End With
                Else
                    ' The number comes from the order counter, and the header with that number is
                    ' loaded below.
                    BrojRek = Convert.ToInt32(BrNalog.Broj_nal)
                End If
            Else
                BrojRek = Nalozi(i).iBrNal
            End If

            If Not bvo1 Then
                With bNal
                    ' bNal is reused across iterations, so Odnovo clears the previous order's
                    ' values before the key is set and the header is loaded.
                    .Odnovo()
                    .Sifra_Nal = Nalozi(i).iSifNal
                    .Broj_Nal = BrojRek
                    If Not .Podigni(True, PodigniOpcii.Postoecki, Gr) Then
                        Msg.Por("nepodignalog", Nalozi(i).iSifNal + "/" + Convert.ToString(.Broj_Nal))
                    Else
                        If .Sts_kniz = "D" Then
                            txtZaPor.Text += "NALOGOT " + Nalozi(i).iSifNal + "/" + Convert.ToString(Nalozi(i).iBrNal) + " E ZATVOREN I NE E IZVRSENO AZURIRANJE ZA OVOJ TIP" + vbCrLf
                        Else
                            Nalozi(i).DatNal = .Datum_Nal
                            Nalozi(i).iBrNal = .Broj_Nal
                            ' Only open orders reach this branch, so only they take the header's
                            ' date, number and BrojRek and are marked VoRed.
                            Nalozi(i).BrojRek = .Broj_rek
                            Nalozi(i).VoRed = True
                        End If
                    End If
                End With
            End If
        Next

        If DaliAvtKont = "D" Then
            Sql = New SqlCommand

            With Sql
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_MaxRbrZaNalog"
                ' Only orders marked VoRed are queried; parameters are cleared each pass because
                ' the one command object is reused.
                For jProba = 0 To UBound(Nalozi)
                    If Nalozi(jProba).VoRed = True Then
                        With Sql
                            .Parameters.Clear()
                            .Parameters.Add(New SqlParameter("@Sifra_Nal", Convert.ToInt16(Nalozi(jProba).iSifNal)))
                            .Parameters.Add(New SqlParameter("@Broj_Nal", Nalozi(jProba).iBrNal))
                            .Parameters.Add(New SqlParameter("@Max1", SqlDbType.Int))
                            .Parameters("@Max1").Direction = ParameterDirection.Output
                            .Parameters("@Max1").Value = 0
                            .Parameters.Add(New SqlParameter("@Max2", SqlDbType.Int))
                            .Parameters("@Max2").Direction = ParameterDirection.Output
                            .Parameters("@Max2").Value = 0
                            .ExecuteNonQuery()
                            Nalozi(jProba).TekRbr = ObjVoInt(.Parameters("@Max1").Value)
                            ' TekRbr becomes the larger of the two outputs, e.g. Max1 12 and Max2
                            ' 15 give 15.
                            If ObjVoInt(.Parameters("@Max2").Value) > Nalozi(jProba).TekRbr Then
                                Nalozi(jProba).TekRbr = ObjVoInt(.Parameters("@Max2").Value)
                            End If
                        End With
                    End If
                Next
            End With
        End If
        ' Lets the UI process pending messages so text appended to txtZaPor can be displayed.
        Application.DoEvents()
    End Sub


    ''' <summary>
    ''' Fills Nalozi from sp_DajTipDokZaAzur and, when daliavtkont is "D", fills SAvtKont with rule
    ''' rows for every type that has a document group. It returns False if no type is returned, a
    ''' type has no account, or an order referenced by a rule is missing or already posted. In each
    ''' of those cases it exits at once, and SAvtKont may be partly filled.
    ''' </summary>
    Private Shared Function OdrSifNal(ByRef Nalozi() As Knizi, ByRef SifDok As String, ByRef BrNal As String, ByRef txtZaPor As OpstTextBox _
    , ByRef SAvtKont() As AvtKontOE, ByVal Sifra_OE As String, ByVal wGrDokAlt As String) As Boolean

        Dim DaliAvtKont As String
        Dim i As Integer
        Dim IBrojac As Integer
        Dim BTipDok As BazaTipDok
        Dim bNalogi As BazaNalozi
        Dim Pom() As String
        Dim gr As Greski

        Dim imaZbirenNalog As String

        Dim comm As New SqlCommand
        Dim CkrajZa As Integer
        Dim Reader As SqlDataReader
        Dim ImaRez As String
        Dim bGrOrg() As String
        Dim bAvtKont() As AvtKont
        Dim GrOrgPr As String
        Dim bB() As String
        Dim bGrupAvt As BazaGrOrg
        Dim bBrNalozi As BazaBrNal
        Dim bGrOrgPrima() As String
        Dim mm As Integer
        Dim nn As Integer
        Dim j1 As Integer
        Dim bNalOd As BazaNalozi
        Dim lUbpr As Integer

        BTipDok = New BazaTipDok
        bNalogi = New BazaNalozi

        ' Only the value "D" enables the automatic-posting expansion below.
        DaliAvtKont = TekParam.ZemiStr("daliavtkont")

        ImaRez = ""

        imaZbirenNalog = ""

        ' IBrojac -1 means no rows read yet; the array starts with 61 slots and grows by 50.
        IBrojac = -1
        CkrajZa = 60
        ReDim Nalozi(CkrajZa)

        With comm
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_DajTipDokZaAzur"
            .Parameters.Clear()
            ' An empty SifDok is sent as NULL rather than as an empty code.
            .Parameters.Add(New SqlParameter("@Sifra_dok", IIf(SifDok = "", DBNull.Value, SifDok)))
            Reader = .ExecuteReader()
        End With
        Do While Reader.Read()
            IBrojac += 1
            If IBrojac > CkrajZa Then
                CkrajZa += 50
                ReDim Preserve Nalozi(CkrajZa)
            End If
            Nalozi(IBrojac).iTipDok = Convert.ToInt32(Reader("Sifra_dok"))
            Nalozi(IBrojac).iSifNal = Convert.ToString(Reader("Sifra_Nal")).Trim
            ' Every type gets the same order number from BrNal; 0 or less leaves it for
            ' OdrediBrNal to look up.
            Nalozi(IBrojac).iBrNal = Konv.TxtVoInt(BrNal)
            ' Split with no arguments splits on whitespace, so only the first word of KoeKto is
            ' kept, e.g. "2200 2210" gives "2200". An empty KoeKto yields "", which the check
            ' below rejects.
            Pom = Convert.ToString(Reader("KoeKto")).Split()
            Nalozi(IBrojac).Konto = Pom(0).Trim
            Nalozi(IBrojac).VoAnalKupDob = ObjVoStr(Reader("AnalKupDob"))
            Nalozi(IBrojac).SifGrDok = ObjVoStr(Reader("Sif_GrDok"))

            ' A non-blank alternate group replaces the type's own group, unless it is "STDSEMA".
            If wGrDokAlt.Trim <> "" AndAlso wGrDokAlt <> "STDSEMA" Then
                Nalozi(IBrojac).SifGrDok = wGrDokAlt
            End If
            Nalozi(IBrojac).Dev = ObjVoStr(Reader("Dev"))
            Nalozi(IBrojac).VlIzl = ObjVoStr(Reader("Vl_Izl"))
            Nalozi(IBrojac).ImaDanok = ObjVoStr(Reader("ImaDanok"))
            Nalozi(IBrojac).DaliZbiren = ObjVoStr(Reader("Dali_Accru"))

            Nalozi(IBrojac).Kom_I_Prim = ObjVoStr(Reader("kom_I_Prim"))
            Nalozi(IBrojac).VoRed = False
            Nalozi(IBrojac).Dali_DK = "N"
            ImaRez = ObjVoStr(Reader("Sifra_Za"))
            ' AndAlso binds tighter than OrElse, so Dali_DK is "D" for type 132, or when Dev is
            ' "D", VlIzl is "V" and Sifra_Za is "2" together.
            If Nalozi(IBrojac).iTipDok = 132 OrElse Nalozi(IBrojac).Dev = "D" AndAlso Nalozi(IBrojac).VlIzl = "V" AndAlso ImaRez = "2" Then
                Nalozi(IBrojac).Dali_DK = "D"
            End If

            ' Set while reading all types, so one aggregated type changes the org-unit choice
            ' during expansion for every type.
            If Nalozi(IBrojac).DaliZbiren = "D" Then imaZbirenNalog = "D"
            Nalozi(IBrojac).DaliMater = ObjVoStr(Reader("DaliMater"))
            Nalozi(IBrojac).Sifra_Za = ImaRez
        Loop
        Reader.Close()

        ' Trims to the rows read; with none, IBrojac -1 yields an empty array before returning
        ' False.
        ReDim Preserve Nalozi(IBrojac)

        If IBrojac = -1 Then
            txtZaPor.Text = "NEMA TIPOVI DOKUMENTI ZA KOI E PREDVIDENO AZURIRANJE"
            Return False
        End If

        Dim jBrojac As Integer
        Dim jCkrajZa As Integer


        jBrojac = -1
        jCkrajZa = 200
        ' jBrojac counts rule rows across all types; the array starts at 201 slots and grows by
        ' 100. It is not trimmed before returning, so unused trailing elements with empty fields
        ' can follow the filled ones.
        ReDim SAvtKont(jCkrajZa)


        For i = 0 To UBound(Nalozi)
            If Nalozi(i).Konto = "" Then
                Msg.Por("nedefktozatd", Nalozi(i).iTipDok.ToString)
                Return False
            End If

            If Not Nalozi(i).SifGrDok.Trim = "" And DaliAvtKont = "D" Then

                Dim CommandOrg1 As SqlCommand
                Dim wGrOrg() As String
                Dim wBr As Integer = -1
                Dim UkDimGrOrg As Integer = -1
                Dim iNekomit As Integer = 30
                Dim UkDimKomit As Integer = -1
                Dim UkDimAll As Integer = 0

                ReDim wGrOrg(iNekomit)
                ReDim bGrOrgPrima(iNekomit)
                CommandOrg1 = New SqlCommand
                With CommandOrg1
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_AvtKontZaGrDok"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sif_GrDok", Nalozi(i).SifGrDok))
                    ' The org unit filter is sent only for non-aggregated types; otherwise NULL.
                    .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(Sifra_OE <> "" AndAlso Nalozi(i).DaliZbiren <> "D", Sifra_OE, DBNull.Value)))
                    .Parameters.Add(New SqlParameter("@Sif_GrOrg", DBNull.Value))
                    Reader = .ExecuteReader()
                End With
                Do While Reader.Read
                    ' AvtKont is marked "D" only when at least one org group row is returned.
                    Nalozi(i).AvtKont = "D"
                    wBr = wBr + 1
                    UkDimGrOrg += 1
                    If wBr > iNekomit Then
                        iNekomit += 10
                        ReDim Preserve wGrOrg(iNekomit)
                    End If
                    wGrOrg(wBr) = ObjVoStr(Reader("Sif_GrOrg"))
                Loop
                Reader.Close()
                ReDim Preserve wGrOrg(wBr)
                With CommandOrg1
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_AvtKontPrimZaGrDok"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sif_GrDok", Nalozi(i).SifGrDok))
                    Reader = .ExecuteReader()
                End With
                iNekomit = 30


                Do While Reader.Read
                    UkDimKomit += 1
                    If UkDimKomit > iNekomit Then
                        iNekomit += 10
                        ReDim Preserve bGrOrgPrima(iNekomit)
                    End If
                    bGrOrgPrima(UkDimKomit) = ObjVoStr(Reader("Sif_GrOrg_Prima"))
                Loop
                Reader.Close()
                ' Both no rows (UkDimKomit stays -1) and exactly one row with a blank code end
                ' with an empty array and UkDimKomit -1. Any other count trims the array to the
                ' rows read.
                If UkDimKomit = 0 And bGrOrgPrima(0) = "" Then
                    ReDim bGrOrgPrima(-1)
                    UkDimKomit = -1
                Else
                    ReDim Preserve bGrOrgPrima(UkDimKomit)
                End If
                ' UkDimAll stays 0 unless there are at least two receiving groups. The loop below
                ' therefore runs once with none or one, and n+1 times otherwise; three groups give
                ' UkDimKomit 2 and passes 0 to 2.
                lUbpr = UkDimKomit
                If UkDimKomit > 0 Then
                    UkDimAll = UkDimKomit
                End If

                If UkDimGrOrg > -1 Then
                    ' UkDimGrOrg is reused as the index over the org groups returned for this
                    ' document group.
                    For UkDimGrOrg = 0 To UBound(wGrOrg)
                        bGrupAvt = New BazaGrOrg
                        If bGrupAvt.Podigni(wGrOrg(UkDimGrOrg), PodigniOpcii.Postoecki, gr) Then
                            ' Org units of each group are appended space-separated; commas are
                            ' stripped after the loop.
                            Nalozi(i).OrgEdinici += bGrupAvt.DajNizaOrgEd + " "
                            ' UkDimKomit is reused as the index over receiving groups; lUbpr -1
                            ' means a single pass with no receiving group.
                            For UkDimKomit = 0 To UkDimAll
                                If lUbpr = -1 Then
                                    GrOrgPr = ""
                                Else
                                    GrOrgPr = bGrOrgPrima(UkDimKomit)
                                End If
                                Dim avt As New BazaAvtKont
                                With avt
                                    .Sif_GrDok = Nalozi(i).SifGrDok
                                    .Sif_GrOrg = wGrOrg(UkDimGrOrg)
                                    .Sif_GrOrg_Prima = GrOrgPr
                                End With
                                ' The rule rows come from the Stavki of a BazaAvtKont keyed by
                                ' document group, org group and receiving group.
                                bAvtKont = avt.Stavki
                                mm = -1
                                nn = 0

                                ' Only a given org unit is used when no type is aggregated;
                                ' otherwise every org unit of the group gets rows.
                                If Sifra_OE <> "" AndAlso imaZbirenNalog <> "D" Then
                                    bGrOrg = New String() {Sifra_OE}
                                Else
                                    bGrOrg = bGrupAvt.OrgEdinici
                                End If
                                bB = New String() {}
                                ' Without a receiving group, mm stays -1 and nn 0, so the loop
                                ' runs once with Sifra_Prim blank. If the receiving group fails to
                                ' load, bB is empty and nn is -1, so no rows are produced for that
                                ' combination.
                                If GrOrgPr <> "" Then
                                    Dim bGrupAvtP As New BazaGrOrg

                                    With bGrupAvtP
                                        If .Podigni(GrOrgPr, PodigniOpcii.Postoecki, gr) Then
                                            bB = .OrgEdinici
                                        End If
                                    End With
                                    nn = UBound(bB)
                                    mm = nn
                                End If
                                Dim nnx As Integer
                                Dim kkx As Integer
                                ' Rows added = receiving units (or 1) × org units × rules; e.g. 2
                                ' × 3 × 4 gives 24 rows.
                                For nnx = 0 To nn
                                    For kkx = 0 To UBound(bGrOrg)

                                        For j1 = 0 To UBound(bAvtKont)
                                            jBrojac += 1
                                            If jBrojac > jCkrajZa Then
                                                jCkrajZa += 100
                                                ReDim Preserve SAvtKont(jCkrajZa)
                                            End If
                                            SAvtKont(jBrojac).Sifra_OE = bGrOrg(kkx)
                                            SAvtKont(jBrojac).Sifra_Dok = Nalozi(i).iTipDok.ToString
                                            If mm = -1 Then
                                                SAvtKont(jBrojac).Sifra_Prim = ""
                                            Else
                                                SAvtKont(jBrojac).Sifra_Prim = bB(nnx)
                                            End If
                                            SAvtKont(jBrojac).Sifra_Nal = bAvtKont(j1).SifNal.Trim
                                            SAvtKont(jBrojac).Kto_Anal = bAvtKont(j1).Kto
                                            SAvtKont(jBrojac).DP = bAvtKont(j1).DP
                                            SAvtKont(jBrojac).Kumul = bAvtKont(j1).Kumul
                                            SAvtKont(jBrojac).FillRazl = bAvtKont(j1).FillRazl
                                            SAvtKont(jBrojac).POsn = bAvtKont(j1).POsn
                                            SAvtKont(jBrojac).KojIznos = bAvtKont(j1).KojIznos.Trim
                                            SAvtKont(jBrojac).PlusMinus = bAvtKont(j1).PlusMinus
                                            SAvtKont(jBrojac).OrgEd_OdPrima = bAvtKont(j1).OrgEd_OdPrima
                                            SAvtKont(jBrojac).Kto_OdDok = bAvtKont(j1).Kto_OdDok
                                            SAvtKont(jBrojac).Knizi_VoOE = bAvtKont(j1).Knizi_VoOE
                                            SAvtKont(jBrojac).Po_Art_Kto = bAvtKont(j1).Po_Art_Kto
                                            SAvtKont(jBrojac).DaliDev = bAvtKont(j1).DaliDev
                                            SAvtKont(jBrojac).DaliKupuv = bAvtKont(j1).DaliKupuv
                                            SAvtKont(jBrojac).DaliOrg = bAvtKont(j1).DaliOrg
                                            SAvtKont(jBrojac).DetalDiv = bAvtKont(j1).DetalDiv
                                            SAvtKont(jBrojac).SoTrosok = bAvtKont(j1).SoTrosok
                                            ' A rule that posts to a different, non-blank order
                                            ' code needs an open order for it. Its number comes
                                            ' from BrNal when positive, else from the counter. A
                                            ' missing counter, missing order or closed order ends
                                            ' the whole function with False.
                                            If SAvtKont(jBrojac).Sifra_Nal <> Nalozi(i).iSifNal And SAvtKont(jBrojac).Sifra_Nal <> "" Then
                                                If Konv.TxtVoInt(BrNal) > 0 Then
                                                    SAvtKont(jBrojac).Broj_Nal = BrNal
                                                Else
                                                    bBrNalozi = New BazaBrNal
                                                    bBrNalozi.Sifra_Nal = SAvtKont(jBrojac).Sifra_Nal
                                                    If Not bBrNalozi.Podigni(True, PodigniOpcii.Postoecki, gr) Then
                                                        Msg.Por("nematek", SAvtKont(jBrojac).Sifra_Nal)
                                                        Return False
                                                    End If
                                                    SAvtKont(jBrojac).Broj_Nal = bBrNalozi.Broj_nal
                                                End If
                                                bNalOd = New BazaNalozi
                                                With bNalOd
                                                    .Sifra_Nal = SAvtKont(jBrojac).Sifra_Nal
                                                    .Broj_Nal = Konv.TxtVoInt(SAvtKont(jBrojac).Broj_Nal)
                                                    If Not .Podigni(True, PodigniOpcii.Postoecki, gr) Then
                                                        Msg.Por("NemaNal", SAvtKont(jBrojac).Sifra_Nal + "/" + SAvtKont(jBrojac).Broj_Nal)
                                                        Return False
                                                    End If
                                                    If .Sts_kniz = "D" Then
                                                        ' Replaces rather than appends to the text, so
                                                        ' earlier messages in txtZaPor are lost.
                                                        txtZaPor.Text = "NALOGOT E VEKE PROKNIZAN"
                                                        Return False
                                                    Else
                                                        SAvtKont(jBrojac).Datum_Nal = .Datum_Nal
                                                    End If
                                                End With
                                            End If
                                        Next
                                    Next
                                Next
                            Next
                        End If
                    Next
                End If
            End If
            ' Commas are removed from the collected org unit codes, leaving them separated by
            ' spaces.
            Nalozi(i).OrgEdinici = Replace(Nalozi(i).OrgEdinici, ",", "")
        Next

        ' Reached only when every type had an account and every referenced order was found open.
        Return True
    End Function

End Class
