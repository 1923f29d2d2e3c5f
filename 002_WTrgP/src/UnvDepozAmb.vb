' Keeps a shared cache, acDepozAmbLookup, of group code, article code and price rows from
' SP_PodigniDepozAmb_Site. NapolniLookup loads it when a public check or calculation finds it
' Nothing or empty. PresmDepozAmb and PresmDepozAmbOdGrid share one algorithm: they map each
' article to a group through UnvMater.DepozAmbArt and skip groups absent from the cache. They then
' merge quantities into one entry per group, carrying the cache's article code and price.
' DajTabelaDepozAmb reads the same procedure straight into a StavkiFakt array without touching the
' cache. All searches are linear and return the first match.
Imports System.Data.SqlClient
Public Class UnvDepozAmb
    ''' <summary>
    ''' Written only by NapolniLookup. An empty array counts as not loaded, so a procedure that
    ''' yields no qualifying rows triggers a new load attempt on every call.
    ''' </summary>
    Private Shared acDepozAmbLookup() As DepozAmbLookup

    ''' <summary>
    ''' Returns True when wSifArt equals the article code of any cached entry, and False after a
    ''' failed or empty load.
    ''' </summary>
    Public Shared Function DepozAmbDaliE(ByVal wSifArt As String) As Boolean
        If acDepozAmbLookup Is Nothing OrElse UBound(acDepozAmbLookup) < 0 Then Call NapolniLookup()
        ' Checked again because the load can fail or produce no rows.
        If acDepozAmbLookup Is Nothing OrElse UBound(acDepozAmbLookup) < 0 Then Return False

        Dim I, N As Integer
        N = UBound(acDepozAmbLookup)
        For I = 0 To N
            If acDepozAmbLookup(I).Sifra_Art = wSifArt Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' Builds acDepoz with one entry per group found among Stavki, adding each item's STKolic into
    ''' that group's Kolic. For example, two items of one group with STKolic 3 and 2 give a single
    ''' entry with Kolic 5 and the cached article code and price. Items with no group, or a group
    ''' not in the cache, are skipped. False, with acDepoz empty, is returned only when the cache is
    ''' empty.
    ''' </summary>
    Public Shared Function PresmDepozAmb(ByVal Stavki() As Stavr, ByRef acDepoz() As DepozAmbStr) As Boolean
        If acDepozAmbLookup Is Nothing OrElse UBound(acDepozAmbLookup) < 0 Then Call NapolniLookup()

        Dim I, K, Pozicija, OdrKade As Integer
        Dim wSifArt, wDepozGrupa As String
        Dim CurrNovPozicija As DepozAmbStr
        Dim N As Integer = -1

        ReDim acDepoz(N)
        If acDepozAmbLookup Is Nothing OrElse UBound(acDepozAmbLookup) < 0 Then Return False

        K = Stavki.Length
        For I = 0 To K - 1
            wSifArt = Stavki(I).STSifra_Art
            wDepozGrupa = UnvMater.DepozAmbArt(wSifArt).Trim
            If wDepozGrupa <> "" Then
                Pozicija = OdrKadeLookup(acDepozAmbLookup, wDepozGrupa)
                If Pozicija >= 0 Then
                    OdrKade = OdrKadeForm(acDepoz, wDepozGrupa)
                    ' First item of a new group: a zero-quantity entry is appended so the addition
                    ' below serves new and existing groups alike.
                    If OdrKade < 0 Then
                        CurrNovPozicija.Sifra_Grupa = wDepozGrupa
                        CurrNovPozicija.Sifra_Art = acDepozAmbLookup(Pozicija).Sifra_Art
                        CurrNovPozicija.Cena = acDepozAmbLookup(Pozicija).Cena
                        CurrNovPozicija.Kolic = 0
                        N = N + 1
                        ReDim Preserve acDepoz(N)
                        acDepoz(N) = CurrNovPozicija
                        OdrKade = N
                    End If
                    acDepoz(OdrKade).Kolic = acDepoz(OdrKade).Kolic + Stavki(I).STKolic
                End If
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Uses the same grouping as PresmDepozAmb, reading article codes and quantity text from the
    ''' columns keyed by wKodArt and wKodKolic for rows 1 to BrojNaRedici. It returns the sum of
    ''' Cena times Kolic over all groups. For example, a group priced 0.5 with row quantities 4 and
    ''' 6 gets Kolic 10 and adds 5 to the result. Blank article cells are skipped, and 0 is returned
    ''' when the cache is empty or no row matched.
    ''' </summary>
    Public Shared Function PresmDepozAmbOdGrid(ByVal LstStav As NasLstEd, ByVal wKodArt As String, ByVal wKodKolic As String) As Decimal
        If acDepozAmbLookup Is Nothing OrElse UBound(acDepozAmbLookup) < 0 Then Call NapolniLookup()

        Dim I, Pozicija, OdrKade As Integer
        Dim wSifArt, wDepozGrupa As String
        Dim CurrNovPozicija As DepozAmbStr
        Dim N As Integer = -1
        Dim wAcDepoz() As DepozAmbStr
        Dim wDep, wDepK As Decimal

        ReDim wAcDepoz(N)
        If acDepozAmbLookup Is Nothing OrElse UBound(acDepozAmbLookup) < 0 Then Return 0

        Dim wRedic As Integer = LstStav.BrojNaRedici
        For I = 1 To wRedic
            wSifArt = LstStav.Pole(wKodArt, I).Trim
            If wSifArt <> "" Then
                wDepozGrupa = UnvMater.DepozAmbArt(wSifArt).Trim
                If wDepozGrupa <> "" Then
                    Pozicija = OdrKadeLookup(acDepozAmbLookup, wDepozGrupa)
                    If Pozicija >= 0 Then
                        OdrKade = OdrKadeForm(wAcDepoz, wDepozGrupa)
                        If OdrKade < 0 Then
                            CurrNovPozicija.Sifra_Grupa = wDepozGrupa
                            CurrNovPozicija.Sifra_Art = acDepozAmbLookup(Pozicija).Sifra_Art
                            CurrNovPozicija.Cena = acDepozAmbLookup(Pozicija).Cena
                            CurrNovPozicija.Kolic = 0
                            N = N + 1
                            ReDim Preserve wAcDepoz(N)
                            wAcDepoz(N) = CurrNovPozicija
                            OdrKade = N
                        End If
                        wAcDepoz(OdrKade).Kolic = wAcDepoz(OdrKade).Kolic + Konv.TxtVoDec(LstStav.Pole(wKodKolic, I))
                    End If
                End If
            End If
        Next

        wDep = 0
        If wAcDepoz Is Nothing Then Return 0
        ' With no matched groups UBound is -1, so the loop does not run and wDep stays 0.
        For I = 0 To UBound(wAcDepoz)
            OdrKade = I
            wDepK = wAcDepoz(OdrKade).Cena * wAcDepoz(OdrKade).Kolic
            wDep = wDep + wDepK
        Next

        Return wDep
    End Function

    ''' <summary>
    ''' Gives the index of the first cache entry whose group equals wGrupa, or -1. On an empty array
    ''' UBound is -1, so the loop body never runs.
    ''' </summary>
    Private Shared Function OdrKadeLookup(ByVal acPole() As DepozAmbLookup, ByVal wGrupa As String) As Integer
        Dim I, N As Integer
        N = UBound(acPole)
        For I = 0 To N
            If acPole(I).Sifra_Grupa = wGrupa Then Return I
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Same search over the per-group accumulation array; -1 tells the caller to append a new
    ''' entry.
    ''' </summary>
    Private Shared Function OdrKadeForm(ByVal acPole() As DepozAmbStr, ByVal wSifGrupa As String) As Integer
        Dim I, N As Integer
        N = UBound(acPole)
        For I = 0 To N
            If acPole(I).Sifra_Grupa = wSifGrupa Then Return I
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Rebuilds the cache from scratch: it is emptied before the query, and only rows with a
    ''' nonzero price and non-blank group and article codes are appended. On an exception the
    ''' message is shown and the reader is closed if still open. The cache keeps whatever rows were
    ''' appended before the failure.
    ''' </summary>
    Private Shared Sub NapolniLookup()
        Dim Depoz As Decimal
        Dim Proc As SqlCommand
        Dim wGrupa, Sif, SQL As String
        Dim Reader As SqlDataReader = Nothing
        Dim AkoBaraj As Boolean = False

        Proc = New SqlCommand

        SQL = "SP_PodigniDepozAmb_Site"

        Dim N As Integer = -1
        ReDim acDepozAmbLookup(N)
        Dim CurrLookup As DepozAmbLookup
        Try
            With Proc
                .CommandType = CommandType.StoredProcedure
                .CommandText = SQL
                .Connection = cn

                .Parameters.Clear()

                Reader = .ExecuteReader(CommandBehavior.Default)

                Do While Reader.Read
                    wGrupa = Reader.Item("Sif_Depoz_Amb").ToString.Trim
                    Sif = Reader.Item("Sifra_Art").ToString.Trim
                    Depoz = Konv.ObjVoDec(Reader.Item("Cena_Depoz_Amb"))
                    If Depoz <> 0 AndAlso wGrupa <> "" AndAlso Sif <> "" Then
                        CurrLookup.Sifra_Grupa = wGrupa
                        CurrLookup.Sifra_Art = Sif
                        CurrLookup.Cena = Depoz
                        N = N + 1
                        ReDim Preserve acDepozAmbLookup(N)
                        acDepozAmbLookup(N) = CurrLookup
                    End If
                Loop
                Reader.Close()
                AkoBaraj = True
            End With

        Catch ex As Exception
            AkoBaraj = False
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
            If Not (Reader Is Nothing OrElse Reader.IsClosed) Then Reader.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Returns each procedure row with a nonzero price and a non-blank group as a StavkiFakt entry,
    ''' with the group in Sifra and the price in Iznos. The article code is not required, and rows
    ''' with equal group codes are not merged. On an exception it returns False without a message,
    ''' leaving the rows appended so far in StavDepozAmb.
    ''' </summary>
    Public Shared Function DajTabelaDepozAmb(ByRef StavDepozAmb() As StavkiFakt) As Boolean
        Dim wDepoz As Decimal
        Dim Proc As New SqlCommand
        Dim wSifGrupa As String
        Dim wReader As SqlDataReader = Nothing
        Dim N As Integer

        N = -1
        ReDim StavDepozAmb(N)

        Try
            With Proc
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniDepozAmb_Site"
                .Connection = cn

                .Parameters.Clear()

                wReader = .ExecuteReader()
                Do While wReader.Read
                    wSifGrupa = wReader.Item("Sif_Depoz_Amb").ToString.Trim
                    wDepoz = Konv.ObjVoDec(wReader.Item("Cena_Depoz_Amb"))

                    If wDepoz <> 0 AndAlso wSifGrupa <> "" Then
                        N = N + 1
                        ReDim Preserve StavDepozAmb(N)
                        With StavDepozAmb(N)
                            .Sifra = wSifGrupa
                            .Iznos = wDepoz
                        End With
                    End If
                Loop
                wReader.Close()
            End With

        Catch ex As Exception
            If Not (wReader Is Nothing OrElse wReader.IsClosed) Then wReader.Close()
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Cache entry pairing a group code with its article code and price; only this class reads it.
    ''' </summary>
    Private Structure DepozAmbLookup
        Dim Sifra_Grupa As String
        Dim Cena As Decimal
        Dim Sifra_Art As String
    End Structure

    ''' <summary>
    ''' Per-group entry produced by PresmDepozAmb and used internally by PresmDepozAmbOdGrid. It
    ''' holds the cache's article code and price plus the quantity summed across items.
    ''' </summary>
    Public Structure DepozAmbStr
        Dim Sifra_Grupa As String
        Dim Sifra_Art As String
        Dim Kolic As Decimal
        Dim Cena As Decimal
    End Structure
End Class
