' Fills and checks the document lines shown in this entry form, working on the document's line
' array in bVoForma.MojDokr.Stavki and on the visible grid MojList. Discount lookups call stored
' procedures on the shared connection cn and write the result into txtRabat. Other routines merge
' repeated lines into one line per article or per equal prices. Validation functions walk the grid
' rows from 1 to BrojNaRedici, skip rows with an empty article code, and report problems through
' Msg.Por or ask through Msg.Norrelor. Dialog helpers edit serial ranges and shelf-life dates for
' the current article.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Partial Public Class MaskDokrStavki
	Inherits System.Windows.Forms.Form
#Region "spravuv dokument popusti"
    '23.09.2014
    Private Sub VidiRabatPoPodgr(ByVal wSifArt As String)
        If Not bVoForma.MozeRabatOvojTipD() Then
            Exit Sub
        End If
        If TekParam.CenKomPodgrSpec = "D" AndAlso bVoForma.CenKomPodgrKojaPodel <> "" Then
            VidiRabatKomPoPodgrSpec(wSifArt)
            Exit Sub
        End If
        ' 21.03.2012 treba da ctita i za 
        ' 18.08.2020 go zakomentirav
        ' 19.02.2021 Go aktivirav gornoo
        If TekParam.RabatArtDali = "D" Then
            If bTekRabatDali <> "D" Then
                txtRabat.Text = "0"
                Exit Sub
            End If
        ElseIf TekParam.RabatArtDali = "A" Then
            If bTekRabatDali = "N" Then
                txtRabat.Text = "0"
                Exit Sub
            End If
        End If
        Dim lVoFunkcija As Boolean = False
        Dim mCmd As New SqlCommand
        Dim mSql As String = "SP_DajRabatZaTipKup"
        Dim mRabat, mRabat2 As Decimal
        mCmd.CommandType = CommandType.StoredProcedure
        mCmd.CommandText = mSql
        mCmd.Connection = cn
        mCmd.Parameters.Clear()
        mCmd.Parameters.Add(New SqlParameter("@tipkup", bVoForma.KomintTipKupZaCenPoPodgr))
        mCmd.Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
        ' The extra @TipPodelArt parameter is sent only for article type "B". For any other type
        ' the procedure is called without it.
        If bVoForma.CenPoPodgrTipArt = "B" Then 'se vidi da sam napravil i presmetka da go zema BP rabatot vrateno 21.03.12
            mCmd.Parameters.Add(New SqlParameter("@TipPodelArt", "B"))
        End If

        ' The three outputs come back as decimals with four decimal places. Only @uces and @uces2
        ' are read below.
        mCmd.Parameters.Add(New SqlParameter("@uces", SqlDbType.Decimal, 40))
        mCmd.Parameters("@uces").Direction = ParameterDirection.Output
        mCmd.Parameters("@uces").Scale = 4
        mCmd.Parameters.Add(New SqlParameter("@uces2", SqlDbType.Decimal, 40))
        mCmd.Parameters("@uces2").Direction = ParameterDirection.Output
        mCmd.Parameters("@uces2").Scale = 4
        mCmd.Parameters.Add(New SqlParameter("@uces3", SqlDbType.Decimal, 40))
        mCmd.Parameters("@uces3").Direction = ParameterDirection.Output
        mCmd.Parameters("@uces3").Scale = 4
        mCmd.Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
        mCmd.Parameters("@Greska").Direction = ParameterDirection.ReturnValue
        mCmd.ExecuteNonQuery()
        ' The procedure's return value must be 0 for any output to be used. On any other value
        ' txtRabat keeps whatever it already held.
        If Convert.ToInt32(mCmd.Parameters("@Greska").Value) = 0 Then
            mRabat = Konv.ObjVoDec(mCmd.Parameters("@Uces").Value)
            ' 23.10.2015
            If bVoForma.PovRabatiVoGrid = "2" AndAlso bVoForma.MojDokr.Rabati3 = "3" Then
                txtPloviUcesOsn.Text = mRabat.ToString ' ova go smenuvam i mu go zemam rabatot od onoj sto go koristam za presmetka
                If bVoForma.CenPoPodgr_Rabat2 = "D" AndAlso Konv.TxtVoDec(txtRabat.Text) <= 0 Then
                    mRabat2 = Konv.ObjVoDec(mCmd.Parameters("@Uces2").Value)
                    txtRabat.Text = mRabat2.ToString
                End If
            Else
                txtRabat.Text = mRabat.ToString
            End If

        End If
    End Sub
    Private Sub VidiRabatKomPoPodgrSpec(ByVal wSifArt As String)
        Dim lVoFunkcija As Boolean = False
        Dim mCmd As New SqlCommand
        Dim mSql As String = "SP_DajRabat_Kup_Podel"
        Dim mRabat As Decimal
        mCmd.CommandType = CommandType.StoredProcedure
        mCmd.CommandText = mSql
        mCmd.Connection = cn
        mCmd.Parameters.Clear()
        mCmd.Parameters.Add(New SqlParameter("@Sifra_Kup", bVoForma.MojDokr.Sifra_Kup))
        mCmd.Parameters.Add(New SqlParameter("@Sifra_art", wSifArt))
        mCmd.Parameters.Add(New SqlParameter("@KojaPodel", bVoForma.CenKomPodgrKojaPodel))

        mCmd.Parameters.Add(New SqlParameter("@uces", SqlDbType.Decimal, 40))
        mCmd.Parameters("@uces").Direction = ParameterDirection.Output
        mCmd.Parameters("@uces").Scale = 4
        mCmd.Parameters.Add(New SqlParameter("@uces2", SqlDbType.Decimal, 40))
        mCmd.Parameters("@uces2").Direction = ParameterDirection.Output
        mCmd.Parameters("@uces2").Scale = 4
        mCmd.Parameters.Add(New SqlParameter("@uces3", SqlDbType.Decimal, 40))
        mCmd.Parameters("@uces3").Direction = ParameterDirection.Output
        mCmd.Parameters("@uces3").Scale = 4
        mCmd.Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
        mCmd.Parameters("@Greska").Direction = ParameterDirection.ReturnValue
        mCmd.ExecuteNonQuery()
        If Convert.ToInt32(mCmd.Parameters("@Greska").Value) = 0 Then
            mRabat = Konv.ObjVoDec(mCmd.Parameters("@Uces").Value)
            txtRabat.Text = mRabat.ToString ' ne doveduva do trigerrovi
        End If
    End Sub
#End Region

#Region "giznawe stax (ne dozvoluvawe"
    ''' <summary>
    ''' Returns True only when the document has at least one line and every line has quantity
    ''' exactly 1 and an article that loads with SMatUsl "U". A missing or empty line array returns
    ''' False. So does any line whose article cannot be loaded.
    ''' </summary>
    Public Function SiteUsluzni() As Boolean
        ' 31.05.2012
        Dim wRedici As Integer
        Dim k As Integer
        Dim wI As Decimal
        Dim wA As BazaArtikl
        Dim wSifArt As String
        Dim wG As Greski
        If bVoForma.MojDokr.Stavki Is Nothing Then Return False
        wRedici = UBound(bVoForma.MojDokr.Stavki)
        If wRedici < 0 Then Return False
        For k = 0 To wRedici
            wI = bVoForma.MojDokr.Stavki(k).STKolic
            If wI <> 1 Then Return False
            wA = New BazaArtikl
            wSifArt = bVoForma.MojDokr.Stavki(k).STSifra_Art
            If wA.Podigni(wSifArt, PodigniOpcii.Postoecki, wG) Then
                If wA.SMatUsl <> "U" Then Return False
            Else
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Merges lines that share article, document price, stock price and discount, summing their
    ''' quantities into the first such line. Lines with any difference stay separate. For example, A
    ''' at 10.00 qty 2 and A at 10.00 qty 3 become one line of qty 5, while A at 10.00 and A at 9.00
    ''' remain two lines.
    ''' </summary>
    Public Sub SpakIstiCeni()
        ' 06.12.2013 , vo ova ne zema predvid mag cena pros
        Dim vi, Fi, Ti As Integer
        Dim wNovSt() As Stavr
        Dim wKolic, wCenT, wCenM, wUces As Decimal
        Dim wSifArtF As String
        If bVoForma.MojDokr.Stavki Is Nothing Then Exit Sub
        Fi = -1
        ' ReDim to -1 gives an empty array, so UBound is -1 and the first IndexIstStav search with
        ' Fi = -1 checks nothing.
        ReDim wNovSt(Fi)
        For vi = 0 To UBound(bVoForma.MojDokr.Stavki)
            wSifArtF = bVoForma.MojDokr.Stavki(vi).STSifra_Art
            wCenT = bVoForma.MojDokr.Stavki(vi).STDokCena
            wCenM = bVoForma.MojDokr.Stavki(vi).STMagCena
            wUces = bVoForma.MojDokr.Stavki(vi).STUces
            wKolic = bVoForma.MojDokr.Stavki(vi).STKolic
            Ti = IndexIstStav(wNovSt, Fi, wSifArtF, wCenT, wCenM, wUces)
            If Ti >= 0 Then
                wNovSt(Ti).STKolic += wKolic
            Else
                Fi += 1
                ReDim Preserve wNovSt(Fi)
                ' The first occurrence is copied as a whole, so all its other fields are kept on
                ' the merged line.
                wNovSt(Fi) = bVoForma.MojDokr.Stavki(vi)
            End If
        Next
        bVoForma.MojDokr.Stavki = wNovSt
    End Sub

    ''' <summary>
    ''' Merges all lines of one article into a single line priced at the quantity-weighted net
    ''' price, whatever their prices. Returns False after a message when a merged line has zero
    ''' quantity with a nonzero value, or a negative average. For example, A qty 2 at 10 with 10%
    ''' discount gives 18, and A qty 3 at 10 with no discount gives 30. The merged line has qty 5
    ''' and value 48, so its price is 48 / 5 = 9.60.
    ''' </summary>
    Public Function SpakProsCeni(ByVal wMagCenPros As String) As Boolean
        Dim vi, Fi, Ti As Integer
        Dim wNovSt() As Stavr
        Dim wKolic, wCena, wCenT, wCenM, wUces As Decimal
        Dim wSifArtF As String
        If bVoForma.MojDokr.Stavki Is Nothing Then Return True
        Fi = -1
        ReDim wNovSt(Fi)
        For vi = 0 To UBound(bVoForma.MojDokr.Stavki)
            wSifArtF = bVoForma.MojDokr.Stavki(vi).STSifra_Art
            wCenT = bVoForma.MojDokr.Stavki(vi).STDokCena
            wCenM = bVoForma.MojDokr.Stavki(vi).STMagCena
            wUces = bVoForma.MojDokr.Stavki(vi).STUces
            wKolic = bVoForma.MojDokr.Stavki(vi).STKolic
            Ti = IndexIstStavArt(wNovSt, Fi, wSifArtF) ' 02.08.2019 samo po sifra, ne i po cena
            If Ti >= 0 Then
                ' During the first pass STDokCena (and STMagCena for "D", "P" or "Q") hold running
                ' value totals, not unit prices. The second loop divides them back by quantity.
                wNovSt(Ti).STKolic += wKolic
                wNovSt(Ti).STDokCena += wKolic * wCenT * (1 - wUces / 100)
                If wMagCenPros = "D" OrElse wMagCenPros = "P" OrElse wMagCenPros = "Q" Then
                    wNovSt(Ti).STMagCena += wKolic * wCenM
                End If
            Else
                Fi += 1
                ReDim Preserve wNovSt(Fi)
                wNovSt(Fi) = bVoForma.MojDokr.Stavki(vi)
                ' 24.03.2014 se smeni
                With wNovSt(Fi) ' 19.07.2018 go zavitkav vo With
                    ' A new line is turned from unit price into net line value: quantity × price ×
                    ' (1 − discount/100). Later lines of the same article add their own values to
                    ' it.
                    .STDokCena = .STKolic * .STDokCena * (1 - .STUces / 100)
                    If wMagCenPros = "D" OrElse wMagCenPros = "P" OrElse wMagCenPros = "Q" Then
                        .STMagCena = .STKolic * .STMagCena
                    End If
                End With

            End If
        Next
        Dim RedBroj As Integer
        Dim wKolicPom As Decimal
        For vi = 0 To UBound(wNovSt)
            RedBroj = vi
            If wNovSt(RedBroj).STKolic = 0 Then
                ' The accumulated value is rounded to two decimals here. Zero total quantity, for
                ' example +2 and -2 of one article, is let through only when that rounded value is
                ' below 0.01 in absolute value. Any other zero-quantity line stops the merge, so the
                ' division below never divides by zero.
                If Math.Abs(Math.Round(wNovSt(RedBroj).STDokCena, 2)) < 0.01 Then
                    Continue For
                Else ' 02.08.2019 nulta kolicina ima samo ako ima cena 0.00, vo drugo slucaj e poraka
                    Msg.Por("artsif", wNovSt(RedBroj).STSifra_Art)
                    Return False
                End If
            End If
            ' The average is rounded to two decimals after the division, not before.
            wCena = Math.Round(wNovSt(RedBroj).STDokCena / wNovSt(RedBroj).STKolic, 2)
            If wCena < 0 Then
                Msg.Por("artnegcen", wNovSt(RedBroj).STSifra_Art)
                Return False
            End If
            wNovSt(RedBroj).STDokCena = wCena
            ' Without a stock-price mode of "D", "P" or "Q" the stock price is not averaged and
            ' simply takes the new document price.
            If wMagCenPros <> "D" AndAlso wMagCenPros <> "P" AndAlso wMagCenPros <> "Q" Then
                wNovSt(RedBroj).STMagCena = wCena
            End If
            ' 22.04.2015
            If wMagCenPros = "D" OrElse wMagCenPros = "P" OrElse wMagCenPros = "Q" Then
                wKolicPom = Math.Round(wNovSt(RedBroj).STMagCena / wNovSt(RedBroj).STKolic, 2)
                If wKolicPom < 0 Then
                    Msg.Por("artnegcen", wNovSt(RedBroj).STSifra_Art)
                    Return False
                End If
                wNovSt(RedBroj).STMagCena = wKolicPom
            End If
        Next
        ' The line array is replaced only after every merged line has passed the checks. An early
        ' False leaves the document lines untouched.
        bVoForma.MojDokr.Stavki = wNovSt
        Return True
    End Function

    ''' <summary>
    ''' Linear search of the first wKolku+1 entries for an exact match on article and all three
    ''' prices. Returns the first matching index, or -1.
    ''' </summary>
    Private Shared Function IndexIstStav(ByVal NoviStavki As Stavr(), ByVal wKolku As Integer, ByVal wSifArt As String, ByVal wDokCena As Decimal, ByVal wMagCena As Decimal, ByVal wUces As Decimal) As Integer
        Dim vi, k As Integer
        For vi = 0 To wKolku
            k = vi
            If NoviStavki(k).STSifra_Art = wSifArt AndAlso NoviStavki(k).STDokCena = wDokCena AndAlso NoviStavki(k).STMagCena = wMagCena AndAlso NoviStavki(k).STUces = wUces Then
                Return vi
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Same search as IndexIstStav but matching on the article code alone, so price differences do
    ''' not split lines.
    ''' </summary>
    Private Shared Function IndexIstStavArt(ByVal NoviStavki As Stavr(), ByVal wKolku As Integer, ByVal wSifArt As String) As Integer
        Dim vi, k As Integer
        For vi = 0 To wKolku
            k = vi
            If NoviStavki(k).STSifra_Art = wSifArt Then
                Return vi
            End If
        Next
        Return -1
    End Function
#End Region
#Region "slobodniot tekst"
    ''' <summary>
    ''' Writes the trimmed free text into column "imemat" of the current grid row. It does nothing
    ''' when no row is current (TekRed below 0).
    ''' </summary>
    Public Sub SlobTekstSmesti()
        If MojList.TekRed < 0 Then Exit Sub
        MojList.Stavi("imemat", bVoForma.SlobTekstUsl.Text.Trim)
    End Sub
#End Region

    Public Function ImaArtSoAmbal() As Boolean
        Dim zs As String
        Dim i As Integer
        Dim zSifr As String = ""
        Dim zVrednosti As New List(Of String)
        With MojList
            For i = 1 To .BrojNaRedici
                zs = .Pole("sifra_art", i).Trim
                If zs <> "" Then
                    If zSifr <> "" Then zSifr &= ","
                    zSifr &= "@s" & zVrednosti.Count.ToString
                    zVrednosti.Add(zs)
                End If
            Next
        End With
        ' With no non-empty codes the query would have an empty IN list, so the function returns
        ' False without touching the database.
        If zSifr = "" Then Return False
        Dim mCmd As SqlCommand
        Dim mSql As String
        Dim mBroj As Integer
        Try
            mSql = "SELECT Count(*) FROM KatArt " & _
            "Where Sifra_Art IN (" & zSifr & ") " & _
            "AND Sifra_Amb IS NOT NULL"
            mCmd = New SqlCommand(mSql, cn)
            For i = 0 To zVrednosti.Count - 1
                mCmd.Parameters.AddWithValue("@s" & i.ToString, zVrednosti(i))
            Next
            mBroj = Konv.ObjVoInt(mCmd.ExecuteScalar)
            If mBroj > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Returns True when, for any grid row, the quantity exceeds the wCenPriem value returned by
    ''' NajdiCeniITar by more than wToler. Every row is checked, so each shortage gets its own
    ''' message. With no shortage, or no rows, the result stays at the Boolean default False. For
    ''' example, with a value of 5, quantity 7 and tolerance 1: 5 − 7 = −2 &lt; −1, so the row is
    ''' reported.
    ''' </summary>
    Public Function VoMinusVlegol(ByVal wToler As Decimal) As Boolean
        Dim vi As Integer
        Dim zSifOe As String
        Dim zSifArt, wImeStat As String
        Dim zKolic, wCenPriem As Decimal

        wCenPriem = 0
        zSifOe = bVoForma.txtSifra_oe.Text.Trim
        With MojList
            For vi = 1 To .BrojNaRedici
                zSifArt = .Pole("sifra_art", vi).Trim
                If zSifArt = "" Then Continue For
                If UnvMater.NajdiCeniITar(zSifOe, zSifArt, 0, "", 0, wImeStat, "", "", wCenPriem, "", 0) Then
                    zKolic = Konv.TxtVoDec(.Pole("kolic", vi))
                    If (wCenPriem - zKolic) < -wToler Then
                        Msg.Por("nedzal", zSifArt & wImeStat)
                        VoMinusVlegol = True
                    End If
                End If
            Next
        End With
    End Function

    ''' <summary>
    ''' Checks that all non-empty grid rows belong to the same division from UnvMater.DivizArt. The
    ''' first differing row triggers a message naming it and the row before it, and returns False.
    ''' wBrStav counts the non-empty rows seen. wDivizOut is empty when there are no rows or the
    ''' division is 0 or negative.
    ''' </summary>
    Public Function IstaDivizija(ByRef wDivizOut As String, ByRef wBrStav As Integer) As Boolean
        Dim vi As Integer
        Dim wSifArt, wPrvSifArt As String
        Dim wDivizArt As Integer
        Dim wPrvDiviz As Integer = -1
        wBrStav = 0
        With MojList
            For vi = 1 To .BrojNaRedici
                wSifArt = .Pole("sifra_art", vi).Trim
                If wSifArt = "" Then Continue For
                wBrStav += 1
                wDivizArt = UnvMater.DivizArt(wSifArt)
                If wPrvDiviz <> -1 AndAlso wDivizArt <> wPrvDiviz Then
                    Msg.Por("artrazldiv", wPrvSifArt & ", " & wSifArt)
                    Return False
                End If
                wPrvSifArt = wSifArt
                wPrvDiviz = wDivizArt
            Next
        End With
        If wPrvDiviz <= 0 Then
            wDivizOut = ""
        Else
            wDivizOut = wPrvDiviz.ToString
        End If
        Return True
    End Function

    ''' <summary>
    ''' Requires a positive planned price on the document's date and organisational unit for every
    ''' non-empty row whose smatusl is not "U". The first row with no price, or a price of 0 or
    ''' less, stops the check with a message.
    ''' </summary>
    Public Function ProvPlanC() As Boolean
        Dim vi As Integer
        Dim wCeNab As Decimal
        With MojList
            For vi = 1 To .BrojNaRedici
                Dim zs As String
                Dim zBezCeni As String
                zs = .Pole("sifra_art", vi).Trim
                If zs = "" Then Continue For
                If .Pole("smatusl", vi) = "U" Then Continue For
                If UnvMater.NajdiPlanskaCena(bVoForma.MojDokr.Sifra_oe, zs, bVoForma.MojDokr.Datum_dok, wCeNab, zBezCeni) Then
                    If wCeNab <= 0 Then
                        Msg.Por("nema-cenaplan", "art. " & zs)
                        Return False
                    End If
                Else
                    Msg.Por("nema-cenaplan", "art. " & zs)
                    Return False
                End If
            Next
        End With
        Return True
    End Function

    ''' <summary>
    ''' Returns True as soon as one grid article loads and has subgroup SifPodgVozila. Returns False
    ''' when none does, including an empty grid.
    ''' </summary>
    Public Function ProvPodgVozila(ByVal SifPodgVozila As String) As Boolean
        Dim vi As Integer
        Dim zs As String
        With MojList
            For vi = 1 To .BrojNaRedici
                zs = .Pole("sifra_art", vi).Trim
                If zs = "" Then Continue For
                Dim wA As New BazaArtikl
                Dim wG As Greski
                If wA.Podigni(zs, PodigniOpcii.Postoecki, wG) Then
                    If SifPodgVozila = wA.Sifra_podg Then
                        Return True
                    End If
                End If
            Next
        End With
        Return False
    End Function

    Private Sub cmdAktRabat_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAktRabat.Click
        MojList_BaraAktiviranjePole("rabat")
    End Sub

    Private Sub txtKolic_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKolic.Enter
        VidiOdisNaLin()
    End Sub
    ''' <summary>
    ''' Moves the grid to the "kolic" column of the row stored in bImaDaOdisNaLin and clears the
    ''' request. A value of 0 or less means no move is pending.
    ''' </summary>
    Private Sub VidiOdisNaLin()
        If bImaDaOdisNaLin <= 0 Then Exit Sub
        MojList.OdiNaRedicaKolona(bImaDaOdisNaLin, "kolic")
        bImaDaOdisNaLin = 0
    End Sub
    ''' <summary>
    ''' Opens the serial-range dialog for article wArt and repeats it until the user accepts the
    ''' outcome. The range is written back into txtPloviKontrSer as the marker, then From and To
    ''' left-padded with zeros to wBrCifr digits joined by "-". The digit width is 10 unless
    ''' SirSekvSerBr is larger.
    ''' </summary>
    Private Sub ResiKontrSer(ByVal wArt As String, ByVal wKolic As Decimal)
        Dim wBrCifr, wBrCifrStd As Integer
        Dim wOd, wDo, wcStr As String
        Dim wPonov As Boolean = True
        wBrCifrStd = 10
        wBrCifr = wBrCifrStd
        If bVoForma.SirSekvSerBr > 10 Then wBrCifr = bVoForma.SirSekvSerBr
        Do While wPonov
            wcStr = txtPloviKontrSer.Text
            ' The existing value is parsed from offset 3, with the To part after one separator.
            ' With 10 digits, From is at 3 to 12 and To starts at 14. With 12 digits, To starts at
            ' 16.
            If wcStr.StartsWith(BazaDokr.OznSerBrStav) Then
                wOd = wcStr.Substring(3, wBrCifr)
                wDo = wcStr.Substring(14 + (wBrCifr - wBrCifrStd), wBrCifr)
            Else
                wOd = ""
                wDo = ""
            End If
            Dim NorrelorKodOdDoa As New NorrelorKodOdDo("qwe", wBrCifr, CInt(wKolic), bTekLokacija)
            wPonov = False
            With NorrelorKodOdDoa
                .txtOd.Text = wOd
                .txtDo.Text = wDo
                .ShowDialog()
                If .Izbra Then
                    If .txtOd.Text.Trim <> "" Then
                        ' An empty To copies From, giving a one-number range.
                        If .txtDo.Text.Trim = "" Then
                            .txtDo.Text = .txtOd.Text
                        End If
                        txtPloviKontrSer.Text = BazaDokr.OznSerBrStav & UnvStr.LevoPopolni(.txtOd.Text, wBrCifr, "0"c) & "-" & UnvStr.LevoPopolni(.txtDo.Text, wBrCifr, "0"c)
                        ' 08.02.2014, ako stok e na locka, novoiot faktor ne ce ja brojki kolku ima, tuku nema da napise
                        txtDobav.Text = ""
                        ' For wide serials at location "S", txtDobav is marked "S" and the range
                        ' size is not compared with the quantity.
                        If wBrCifr > 10 AndAlso bTekLokacija = "S" Then
                            txtDobav.Text = "S" ' za kasniv sortiven uban stok
                        Else
                            ' Range size is To − From + 1. For example, 100 to 104 gives 5. When
                            ' this differs from txtKolic, declining the confirmation reopens the
                            ' dialog.
                            Dim wVkolku As Decimal = 1 + Konv.TxtVoDec(.txtDo.Text) - Konv.TxtVoDec(.txtOd.Text)
                            If wVkolku <> Konv.TxtVoDec(txtKolic.Text) Then
                                If Not Msg.Norrelor("kolic-ser-br", wVkolku.ToString, DaNe.Ne, True) Then wPonov = True
                            End If

                        End If
                    Else
                        ' When no serial is entered, declining the confirmation reopens the
                        ' dialog. Accepting it clears the stored range.
                        If Not Msg.Norrelor("nevnes-ser-br", DaNe.Ne, True) Then
                            wPonov = True
                        Else
                            txtPloviKontrSer.Text = ""
                        End If
                    End If
                End If
            End With
            ' The dialog is disposed on every pass, including the last one. A cancelled dialog
            ' (Izbra False) leaves wPonov False and ends the loop.
            NorrelorKodOdDoa.Dispose()
        Loop
    End Sub
    ''' <summary>
    ''' True when Sifra_Za is "2" and the document's unit equals TekParam.VrziDogcOrg, or when
    ''' Sifra_Za is "3" and the recipient equals a non-empty VrziDogcOrg.
    ''' </summary>
    Private Function VrziDogC() As Boolean
        Dim wVrziDogc As String
        wVrziDogc = bVoForma.MojDokr.Sifra_Za
        ' 25.04.2012  ovde imam podreduvanje , ako e poseb param za sekoja ul mestio oddredena edinica za pobarvana, vo zavisnost od toa kako planiram
        ' posebna matra , cise kolicina
        If wVrziDogc = "2" AndAlso TekParam.VrziDogcOrg = bVoForma.MojDokr.Sifra_oe Then Return True
        If wVrziDogc = "3" AndAlso TekParam.VrziDogcOrg = bVoForma.MojDokr.Sifra_prim AndAlso TekParam.VrziDogcOrg <> "" Then Return True 'za izlez da gi brojki site stok , bez ogled na missta
        Return False
    End Function
    ''' <summary>
    ''' Same choice of unit as VrziDogC, but checked against the list bVoForma.acVrziNekoiOrgEdLista
    ''' instead of one parameter value.
    ''' </summary>
    Private Function VrziFixCNekoja() As Boolean
        Dim wVrziDogc As String
        wVrziDogc = bVoForma.MojDokr.Sifra_Za
        ' 25.04.2012  ovde imam podreduvanje , ako e poseb param za sekoja ul mestio oddredena edinica za pobarvana, vo zavisnost od toa kako planiram
        ' posebna matra , cise kolicina 
        If wVrziDogc = "2" AndAlso VoListataMagCPriem(bVoForma.MojDokr.Sifra_oe) Then Return True ' ajde za vlez da bide vo nekonija org ed
        If wVrziDogc = "3" AndAlso VoListataMagCPriem(bVoForma.MojDokr.Sifra_prim) Then Return True 'za izlez da gi brojki ako e org , reon ako e recimo nekoja sektorska
        Return False
    End Function
    Private Function VoListataMagCPriem(ByVal wSifOe As String) As Boolean
        ' A missing list makes the function return the Boolean default False.
        If bVoForma.acVrziNekoiOrgEdLista Is Nothing Then Exit Function ' 12.02.2014
        If Array.IndexOf(bVoForma.acVrziNekoiOrgEdLista, wSifOe) >= 0 Then Return True
        Return False
    End Function
    ' 07.02.2014
    Private Sub VidiFlexPakuvMaska(ByVal wOdIzlezArt As Boolean)
        If bVoForma.PakuvMaska <> "D" Then Exit Sub
        Dim wKolicVoPak As Decimal
        ' For an article read from a barcode in mode "U", the package quantity comes from the
        ' remembered barcode. A package of 1 or less, for example a single-item code, allows the
        ' skip. A failed lookup does not.
        If wOdIzlezArt AndAlso txtSifraArt.OdBarKodDali AndAlso bVoForma.FlexPakuvMaska = "U" AndAlso txtSifraArt.OdBarKodPamti <> "" AndAlso txtSifraArt.Text.Trim <> "" Then
            If BarKod.KolicVoBarPak(txtSifraArt.Text.Trim, txtSifraArt.OdBarKodPamti, wKolicVoPak) Then
                If wKolicVoPak <= 1 Then
                    bSkokPakFlex = True
                Else
                    bSkokPakFlex = False
                End If
            Else
                bSkokPakFlex = False
            End If
            Exit Sub
        End If
        If bVoForma.FlexPakuvMaska <> "D" Then Exit Sub
        ' In mode "D" the skip is allowed only when the current factor bTekFaktor is 0 or less.
        If bTekFaktor > 0 Then
            bSkokPakFlex = False
        Else
            bSkokPakFlex = True
        End If
    End Sub
    ''' <summary>
    ''' Checks each document article's location code against the document's Rok, then checks whether
    ''' location groups are mixed. Either check can be overridden through a confirmation. Returns
    ''' False when the user declines one.
    ''' </summary>
    Public Function ProvTendOgranic(TekDokr As BazaDokr) As Boolean
        Dim mArt As New BazaArtikl
        Dim wG As Greski
        ' Rok is divided by 10 and floored, so a Rok of 235 gives "23". A location such as "B23"
        ' matches because everything after its first character is compared.
        Dim wRokTekDokr As String = Konv.ObjVoInt(Math.Floor(TekDokr.Rok / 10)).ToString
        Dim vi As Integer
        Dim wGodLok As Boolean
        Dim wSifArt, wLokacija, wTekZnak As String
        Dim wBezRok As Boolean = True
        Dim wBrBN, wBrBP, wBrDr As Integer
        wBrBN = 0 : wBrBP = 0 : wBrDr = 0
        Dim cOB As String = "B"
        Dim cOP As String = "P"
        For vi = 0 To UBound(bVoForma.MojDokr.Stavki)
            wSifArt = bVoForma.MojDokr.Stavki(vi).STSifra_Art
            If mArt.Podigni(wSifArt, PodigniOpcii.Postoecki, wG) Then
                wLokacija = mArt.Lokacija.Trim
                wGodLok = True
                ' A location shorter than two characters never matches.
                If wLokacija.Length < 2 Then
                    wGodLok = False      ' prazna lokacija ili lokacija vo stilot "P"
                Else
                    If wLokacija.Substring(1) <> wRokTekDokr Then
                        wGodLok = False
                    End If
                End If
                ' Lines are counted by the first letter of the location: "B", "P", or anything
                ' else, including empty. Articles that fail to load are not counted.
                If wLokacija.Length < 1 Then wTekZnak = "" Else wTekZnak = wLokacija.Substring(0, 1).ToUpper

                If wTekZnak = cOB Then
                    wBrBN += 1
                ElseIf wTekZnak = cOP Then
                    wBrBP += 1
                Else
                    wBrDr += 1
                End If

                If Not wGodLok Then
                    If Not Msg.Norrelor("lokac-rok-neodg", "Art " & wSifArt & " --- Oznaka " & wLokacija, DaNe.Ne, True) Then
                        wBezRok = False
                        Exit For
                    End If
                End If
            End If
        Next
        If wBezRok Then
            ' The mix warning is raised when at least two of the three counts are nonzero. For
            ' example, B=2, P=0, others=1 asks for confirmation.
            If (wBrDr <> 0 AndAlso wBrBN <> 0) OrElse _
                (wBrDr <> 0 AndAlso wBrBP <> 0) OrElse _
                (wBrBN <> 0 AndAlso wBrBP <> 0) Then
                If Not Msg.Norrelor("razl-art-lokac", cOB & "=" & wBrBN.ToString & ", " & cOP & "=" & wBrBP.ToString & ", drugi=" & wBrDr.ToString, DaNe.Ne, True) Then
                    wBezRok = False
                End If
            End If
        End If
        Return wBezRok
    End Function
    ''' <summary>
    ''' Only when Sifra_Za is "2" is the purchase price for the current article looked up from
    ''' NajdiNabcKomercSoa, with tax included or not according to chkSoDanok. The price is rounded
    ''' to three decimals. A result of 0 leaves txtCena unchanged.
    ''' </summary>
    Private Sub StaviNabcOdSoa()
        Dim wCenNab As Decimal
        Dim wSoDanok As Boolean
        Dim wSifArt, wSifOe As String
        Dim wMatOE As BazaDokr = bVoForma.MojDokr
        If wMatOE.Sifra_Za <> "2" Then Exit Sub
        wSoDanok = bVoForma.chkSoDanok.Checked
        wSifArt = txtSifraArt.Text.Trim
        If wSifArt = "" Then Exit Sub
        wSifOe = wMatOE.Sifra_oe
        If UnvMater.NajdiNabcKomercSoa(wSifOe, wSifArt, wSoDanok, wCenNab, 0, "", 0, "", "") Then
            wCenNab = Math.Round(wCenNab, 3)
            If wCenNab <> 0 Then
                txtCena.Text = wCenNab.ToString(bCenaFormat)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Shows the current article's shelf-life date in a date dialog. The article is saved, and
    ''' PrikTrajn called, only when the chosen date differs from the stored one.
    ''' </summary>
    Private Sub VidiTrajn()
        Dim wG As Greski
        Dim wGZacuvaj As Greski
        Dim wSifArt As String
        Dim wArt As BazaArtikl
        Dim wTrajn As Date
        Dim wNov As Date
        Dim wDat As NorrelorDat
        wSifArt = txtSifraArt.Text.Trim
        If wSifArt = "" Then Exit Sub
        wArt = New BazaArtikl
        If wArt.Podigni(wSifArt, PodigniOpcii.Postoecki, wG) Then
            wTrajn = wArt.Rok_Tra
            wDat = New NorrelorDat("a-qwe")
            wDat.txtDatumOd.Value = wTrajn
            wDat.ShowDialog()
            wNov = wDat.txtDatumOd.Value
            wDat.Dispose()
            If wNov <> wTrajn Then
                wArt.Rok_Tra = wNov
                wArt.Zacuvaj(wGZacuvaj)
                ' poraka za uspesno smenetoo
                PrikTrajn(wSifArt)
            End If
        End If
    End Sub
End Class
