' Both methods fill the caller's SiteStavki array of Stavr items from a stored-procedure result
' set, growing it by one slot per kept row with ReDim Preserve. ZemiOrgTipDat reads per-article
' totals from sp_Vrednost_PoArt and derives a unit price from value over quantity. ZemiPoDat takes
' one of two paths. When PrevzNarZalGrp is "D", it loads order-group stock through
' sp_SoNar_Zaliha_Oe and marks MojDokr as built from closed-order items. Otherwise it calls
' sp_ZbirniDokumenti with optional filters, rejects results whose quantities mix signs, and then
' completes article and tariff data and folds the discount into the prices according to
' TempDokr.Sifra_Za. Both read @Greska only after closing the reader, and they work on the shared
' cn or on a second connection that ZemiPoDat opens and closes itself.
Imports System.Data.SqlClient

Partial Public Class MaskDokr
    Inherits MaskOpst

    Private Sub ZemiOrgTipDat(ByVal TempDokr As BazaDokr, ByRef SiteStavki() As Stavr, ByVal wOrigOe As String, _
     ByVal wOrigDok As String, ByVal wOrigPocDat As Date, ByVal wOrigKrDat As Date)

        Dim cmd As New SqlCommand
        Dim dr As SqlDataReader
        Dim spName As String

        Dim wImaPodatoci As Boolean

        Dim wBrstav As Integer
        Dim wCena As Decimal

        Dim wImeArt, wMer As String
        Dim wKolic, wVred As Decimal

        Dim wSratr, wSifTar As String
        Dim wProcOsn As Decimal

        spName = "sp_Vrednost_PoArt"

        Try

            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = spName
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Oe", wOrigOe))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", wOrigDok))
                .Parameters.Add(New SqlParameter("@Datum_Od", wOrigPocDat))
                .Parameters.Add(New SqlParameter("@Datum_Do", wOrigKrDat))
                ' @Greska is an output integer, and any non-zero value is treated as a failure of
                ' the whole result.
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.Output

                dr = .ExecuteReader(CommandBehavior.Default)
                ' The output parameter is set only after the reader is closed, so it is checked there.
                wImaPodatoci = True

                ' Starting at -1 makes the first kept row index 0, and at that index a plain ReDim
                ' replaces whatever array the caller passed instead of appending to it.
                wBrstav = -1

                If wImaPodatoci Then
                    While dr.Read()

                        ' wSifTar receives the article code column and wSratr the trimmed tariff
                        ' code, and they are stored in that order into STSifra_Art and STPTar.
                        wSifTar = dr("Sifra_art").ToString()
                        wProcOsn = ObjVoDec(dr("ProcOsn"))
                        wSratr = dr("Sifra_Tar").ToString.Trim
                        wImeArt = dr("ImeArt").ToString()
                        wMer = ObjVoStr(dr("EdMera"))
                        wKolic = ObjVoDec(dr("Kolic"))
                        wVred = ObjVoDec(dr("Vrednost"))

                        ' Unit price is value divided by quantity, rounded to four places; for
                        ' Vrednost 1000 and Kolic 3 this gives 333.3333. A zero quantity yields
                        ' price 0 instead of dividing by zero.
                        If wKolic <> 0.0 Then
                            wCena = Math.Round(wVred / wKolic, 4)
                        Else
                            wCena = 0.0
                        End If

                        ' Rows with zero quantity or a non-positive price are dropped. A return
                        ' row with Kolic -2 and Vrednost -50 gives price 25 and is kept, with its
                        ' quantity stored as 2.
                        If wKolic <> 0.0 AndAlso wCena > 0.0 Then

                            wBrstav = wBrstav + 1
                            If wBrstav = 0 Then
                                ReDim SiteStavki(0)
                            Else
                                ReDim Preserve SiteStavki(wBrstav)
                            End If

                            With SiteStavki(wBrstav)

                                .STSifra_Art = wSifTar
                                .STImeArt = wImeArt
                                .STSEdmera = wMer

                                .STPTar = wSratr
                                .STPOsn = wProcOsn

                                .STKolic = Math.Abs(wKolic)
                                .STUces = 0.0
                                .STDokCena = wCena
                                ' Store and document prices are the same derived price; discount,
                                ' purchase price and colour/size fields are cleared.
                                .STMagCena = .STDokCena
                                .STNabCena = 0.0
                                .STSifBoja = "" : .STimeBoja = "" : .STSifVelic = "" : .StImeVelic = ""

                            End With
                        End If

                    End While
                    dr.Close()
                    ' A non-zero error code discards every row already read by setting SiteStavki
                    ' to Nothing.
                    If Convert.ToInt32(.Parameters("@Greska").Value) <> 0 Then
                        wImaPodatoci = False
                        SiteStavki = Nothing
                    End If
                End If
            End With

        Catch ex As Exception
            wImaPodatoci = False
            ' On an exception the message is shown and SiteStavki keeps whatever rows had been
            ' added before the failure.
            MessageBox.Show(ex.GetBaseException().ToString + " " + ex.Message)
            If Not (dr Is Nothing) Then
                If Not (dr.IsClosed) Then dr.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Loads document items for a period into SiteStavki, either from order-group stock or from
    ''' summed documents, with the filters passed as parameters. Empty string filters are sent as
    ''' DBNull or not sent at all.
    ''' </summary>
    Private Sub ZemiPoDat(ByVal DaliMater As Boolean, ByVal TempDokr As BazaDokr, ByRef SiteStavki() As Stavr, _
     ByVal wOe As String, ByVal wDok As String, ByVal wDok2 As String, _
     ByVal wDatDokOd As Date, ByVal wDatDokDo As Date, ByVal wPodr As String, ByVal wDok3 As String, ByVal wDok4 As String, _
     ByVal wSifKup As String, ByVal wBrDokOd As String, ByVal wBrDokDo As String, ByVal wSifPrev As String, _
     ByVal wNorrelorRabat As String, ByVal wFilterRabat As Decimal, ByVal OdDrugaBaza As Boolean, ByVal wSifPodgr As String, _
     ByVal wSifraGr As String, ByVal ZemiKatCenaOeDok As Boolean, ByVal wPoDatVnes As Boolean)

        Dim spName As String
        Dim wImaPodatoci As Boolean
        Dim wDokLista As String
        Dim dr As SqlDataReader

        Dim wStavkaNar As BazaDokr.ZatvNarStav
        Dim wGreski As Greski

        Dim cmd As SqlCommand

        Dim wOldCena, wOldKol, wOldUces As Decimal
        Dim wBrStav As Integer

        Dim TrebaDaSePresmeta As Boolean

        Dim wOldKolSoSec, wMagCena As Decimal
        Dim wOldART As String
        Dim wKolArt As Decimal
        Dim Firma As String

        Dim CenovenUcesEnznost As Integer
        Dim vr() As String
        Dim wArt As BazaArtikl
        Dim wTar As BazaTarifi

        Dim mSConnection As SqlConnection
        Dim wDajRabat As String
        Dim wModPenzForm As String

        Dim wKolDok As Decimal
        Dim wPorPredznDok As String

        wDokLista = ""

        ' Only when this setting is "D" is the discount column read from sp_ZbirniDokumenti and
        ' @Dali_Rabat sent as "D".
        wDajRabat = TekParam.ZemiStr("DajRabat_PrevzDokOdPeriod")

        ' With OdDrugaBaza, both procedures run on a second connection named by PrevzOdIstSrv; if
        ' it cannot be opened the method returns at once without touching SiteStavki.
        If OdDrugaBaza Then
            Firma = TekParam.ZemiStr("PrevzOdIstSrv")
            If OtvoriDrugaBaza(Firma, mSConnection, PrevzOdImeDrugaBaza) = False Then
                MessageBox.Show("Ne moze da se prevzeme od drugata baza")
                Exit Sub
            End If
        End If

        cmd = New SqlCommand

        Try
            If PrevzNarZalGrp = "D" Then
                spName = "sp_SoNar_Zaliha_Oe"
                With cmd
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = spName

                    If OdDrugaBaza Then
                        .Connection = mSConnection
                    Else
                        .Connection = cn
                    End If

                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra_Oe", wOe))
                    .Parameters.Add(New SqlParameter("@Sifra_GrNar", wDok))
                    .Parameters.Add(New SqlParameter("@Koi_Artikli", "P"))
                    .Parameters.Add(New SqlParameter("@Tip_Podr", "M"))
                    ' Stock is taken for the unit typed in txtSifra_oe on the form, while
                    ' @Sifra_Oe comes from wOe.
                    .Parameters.Add(New SqlParameter("@Sifra_OeZal", txtSifra_oe.Text))

                    dr = .ExecuteReader()
                End With

                wBrStav = -1

                While dr.Read()
                    wOldART = dr("Sifra_art").ToString()
                    ' Available quantity is receipts minus issues, capped by the SoSost column:
                    ' Vlez 10 and Izlez 4 give 6, and SoSost 5 lowers it to 5.
                    wOldKol = ObjVoDec(dr("Vlez")) - ObjVoDec(dr("Izlez"))
                    wOldCena = ObjVoDec(dr("Cena"))
                    wOldKolSoSec = ObjVoDec(dr("SoSost"))
                    wOldUces = 0.0

                    If wOldKolSoSec < wOldKol Then wOldKol = wOldKolSoSec

                    ' Every stock row is kept here, with no filter on quantity or price and no
                    ' sign normalisation.
                    wBrStav = wBrStav + 1

                    If wBrStav = 0 Then
                        ReDim SiteStavki(0)
                    Else
                        ReDim Preserve SiteStavki(wBrStav)
                    End If

                    With SiteStavki(wBrStav)

                        .STSifra_Art = wOldART
                        .STImeArt = ObjVoStr(dr("ImeArt"))
                        .STSEdmera = ObjVoStr(dr("EdMera"))

                        .STPOsn = ObjVoDec(dr("ProcOsn"))
                        .STPTar = ObjVoStr(dr("Sifra_Tar"))

                        .STKolic = wOldKol
                        .STUces = wOldUces
                        .STDokCena = wOldCena
                        .STMagCena = .STDokCena

                        .STNabCena = 0.0
                        .STKontrSer = ""
                        .STAlt_Kolic = 0.0

                        .STDobav = ""
                        .STTros = ""

                        .STEdMera = ""

                        .STSifBoja = ""
                        .STimeBoja = ""
                        .STSifVelic = ""
                        .StImeVelic = ""

                    End With

                End While
                dr.Close()

                ' Marks the document as taken from closed-order items of group wDok; Exit Try then
                ' skips sp_ZbirniDokumenti and the article lookup and goes straight to closing the
                ' second connection.
                Me.MojDokr.OdZatvNarStav = "D"
                wStavkaNar.GrNar = wDok
                Me.MojDokr.ZatvNarStavki = wStavkaNar
                Exit Try
            Else
                ' DodTipDok accumulates up to four document types into wDokLista; if all are empty
                ' the list goes to the procedure as DBNull.
                DodTipDok(wDokLista, wDok)
                DodTipDok(wDokLista, wDok2)
                DodTipDok(wDokLista, wDok3)
                DodTipDok(wDokLista, wDok4)
            End If

            spName = "sp_ZbirniDokumenti"

            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = spName

                If OdDrugaBaza Then
                    .Connection = mSConnection
                Else
                    .Connection = cn
                End If

                .Parameters.Clear()

                ' @OdKade is "N" when DaliMater is false. Otherwise it is "M" if wDok is listed in
                ' the comma-separated TipDZemiPoDatOdMag, else "D". With "10,20" and wDok "20" it
                ' is "M"; entries are not trimmed, so " 20" would not match.
                If DaliMater Then
                    wModPenzForm = "D"
                    If TipDZemiPoDatOdMag <> "" Then
                        vr = TipDZemiPoDatOdMag.Split(",")
                        If Array.IndexOf(vr, wDok) >= 0 Then
                            wModPenzForm = "M"
                        End If
                    End If
                Else
                    wModPenzForm = "N"
                End If

                .Parameters.Add(New SqlParameter("@OdKade", wModPenzForm))

                If wPoDatVnes = True Then
                    .Parameters.Add(New SqlParameter("@PoDatVnes", "D"))
                End If

                .Parameters.Add(New SqlParameter("@Sifra_oe", IIf(wOe = "", DBNull.Value, wOe)))
                If wDokLista = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_dok_lista", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_dok_lista", wDokLista))
                End If

                .Parameters.Add(New SqlParameter("@datum_od", wDatDokOd))
                .Parameters.Add(New SqlParameter("@datum_do", wDatDokDo))
                .Parameters.Add(New SqlParameter("@podr", wPodr))

                If wSifKup = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_kup", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_kup", wSifKup))
                End If

                .Parameters.Add(New SqlParameter("@Broj_Dok_Od", IIf(wBrDokOd = "", DBNull.Value, wBrDokOd)))
                .Parameters.Add(New SqlParameter("@Broj_Dok_Do", IIf(wBrDokDo = "", DBNull.Value, wBrDokDo)))

                ' @Dali_AltKolic is "D" for DokCenaDevTipD, "K" when Kgr_AltKolic is "D" or "P",
                ' and omitted otherwise. The same test later decides whether AltKolicSpec is
                ' copied into STAlt_Kolic.
                If Me.MojDokr.DokCenaDevTipD = "D" Then
                    .Parameters.Add(New SqlParameter("@Dali_AltKolic", "D"))
                Else
                    If TekParam.Kgr_AltKolic = "D" OrElse TekParam.Kgr_AltKolic = "P" Then
                        .Parameters.Add(New SqlParameter("@Dali_AltKolic", "K"))
                    End If
                End If

                wPorPredznDok = ""
                ' wPorPredznDok becomes "D" only on the second branch, when the document's own
                ' Sifra_oe is in the PrikRabati3BezKU list; only then are the three discount-part
                ' columns read from each row.
                If wDajRabat = "D" OrElse OstvarProdVoMagCenaFors = "Q" Then
                    .Parameters.Add(New SqlParameter("@Dali_Rabat", "D"))
                ElseIf PrikRabati3BezKU <> "" AndAlso Me.MojDokr.VlIzl = "I" AndAlso Me.MojDokr.Rabati3 = "3" Then

                    vr = Me.PrikRabati3BezKU.Split(",")
                    If Array.IndexOf(vr, Me.MojDokr.Sifra_oe) >= 0 Then
                        wPorPredznDok = "D"
                        .Parameters.Add(New SqlParameter("@Dali_Rabat", "3"))
                    End If
                End If

                If wSifPrev = "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Prev", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Sifra_Prev", wSifPrev))
                End If

                ' Group, subgroup, discount filter and catalogue-price unit are added only when
                ' given; @FilterRabat also requires wNorrelorRabat "D" and a non-negative value.
                If wSifPodgr <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Podg", wSifPodgr))
                End If
                If wSifraGr <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Gr", wSifraGr))
                End If

                If wNorrelorRabat = "D" AndAlso wFilterRabat >= 0.0 Then
                    .Parameters.Add(New SqlParameter("@FilterRabat", wFilterRabat))
                End If

                If ZemiKatCenaOeDok AndAlso wOe <> "" Then
                    .Parameters.Add(New SqlParameter("@DajSoaCenaOdOE", wOe))
                End If

                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.Output

                dr = .ExecuteReader(CommandBehavior.Default)
                ' The output parameter is set only after the reader is closed, so it is checked there.
                wImaPodatoci = True

                ' CenovenUcesEnznost holds the sign of the first non-zero quantity, and
                ' TrebaDaSePresmeta records that a later row had the opposite sign.
                wBrStav = -1
                CenovenUcesEnznost = 0
                TrebaDaSePresmeta = False

                If wImaPodatoci Then

                    While dr.Read()
                        wOldART = dr("Sifra_art").ToString()
                        wKolArt = ObjVoDec(dr("Kolicina"))
                        wOldCena = ObjVoDec(dr("Dokcena"))
                        wKolDok = ObjVoDec(dr("AltKolicSpec"))
                        wMagCena = ObjVoDec(dr("MagCena"))

                        ' The discount is read when wDajRabat is "D" or OstvarProdVoMagCenaFors is
                        ' "D" or "Q"; otherwise it stays 0.
                        If wDajRabat = "D" Then
                            wOldUces = ObjVoDec(dr("Uces"))
                        Else
                            wOldUces = 0.0
                        End If

                        If OstvarProdVoMagCenaFors = "D" OrElse OstvarProdVoMagCenaFors = "Q" Then wOldUces = ObjVoDec(dr("Uces"))

                        ' Zero quantities leave the sign unset. For quantities 5, 0, -2 the sign
                        ' becomes 1 at 5, and -2 then sets the flag; AndAlso binds tighter than
                        ' OrElse, so the test reads as two paired conditions.
                        If CenovenUcesEnznost = 0 Then
                            If wKolArt > 0.0 Then
                                CenovenUcesEnznost = 1
                            ElseIf wKolArt < 0.0 Then
                                CenovenUcesEnznost = -1
                            End If
                        Else
                            If CenovenUcesEnznost > 0 AndAlso wKolArt < 0.0 OrElse _
                                CenovenUcesEnznost < 0 AndAlso wKolArt > 0.0 Then
                                TrebaDaSePresmeta = True
                            End If
                        End If

                        wBrStav = wBrStav + 1

                        If wBrStav = 0 Then
                            ReDim SiteStavki(0)
                        Else
                            ReDim Preserve SiteStavki(wBrStav)
                        End If

                        With SiteStavki(wBrStav)
                            .STSifra_Art = wOldART

                            .STKolic = wKolArt
                            .STUces = wOldUces

                            .STDokCena = wOldCena

                            ' Store price is the catalogue price column when a unit is given with
                            ' ZemiKatCenaOeDok. For "Q" it is the document price net of discount,
                            ' so DokCena 100 with Uces 10 gives 90; otherwise it equals the
                            ' document price.
                            If ZemiKatCenaOeDok AndAlso wOe <> "" Then
                                ' za naloz (a ne od dokument iz naloz) vrakjame cena od OE SOA ili od PL
                                .STMagCena = wMagCena
                            ElseIf OstvarProdVoMagCenaFors = "Q" Then
                                .STMagCena = .STDokCena * (1 - (.STUces / 100))
                            Else
                                .STMagCena = .STDokCena
                            End If

                            .STNabCena = 0.0
                            .STAlt_Kolic = 0.0
                            If Me.MojDokr.DokCenaDevTipD = "D" Then
                                .STAlt_Kolic = wKolDok
                            Else
                                If TekParam.Kgr_AltKolic = "D" OrElse TekParam.Kgr_AltKolic = "P" Then
                                    .STAlt_Kolic = wKolDok
                                End If
                            End If

                            .STDobav = ""
                            .STTros = ""

                            .STEdMera = ""

                            .STSifBoja = ""
                            .STimeBoja = ""
                            .STSifVelic = ""
                            .StImeVelic = ""

                            If wPorPredznDok = "D" Then
                                ' The three discount parts arrive as percentages and are stored as
                                ' fractions, so 15 becomes 0.15.
                                .STUcesOsn = ObjVoDec(dr("UcesOsn")) / 100
                                .STUcesKol = ObjVoDec(dr("UcesKol")) / 100
                                .STUcesDod = ObjVoDec(dr("UcesDod")) / 100
                            End If
                        End With

                    End While

                    dr.Close()
                    ' A non-zero @Greska drops the rows read; SiteStavki goes back to Nothing, as
                    ' the caller passes it.
                    If Convert.ToInt32(.Parameters("@Greska").Value) <> 0 Then
                        wImaPodatoci = False
                        TrebaDaSePresmeta = False
                        SiteStavki = Nothing
                    End If

                End If
                ' In this mode the exchange rate and its text box are reset to 0 whatever the
                ' result was.
                If Me.MojDokr.DokCenaDevTipD = "D" Then
                    Me.MojDokr.Kurs = 0.0
                    Me.txtKurs.Text = "0"
                End If

                ' On mixed signs the message "poznegkol" is shown and SiteStavki becomes an empty
                ' array, not Nothing, so the post-processing below is skipped.
                If TrebaDaSePresmeta Then
                    Msg.Por("poznegkol")
                    wImaPodatoci = False
                    ReDim SiteStavki(-1)
                End If

                If wImaPodatoci Then

                    wArt = New BazaArtikl
                    wTar = New BazaTarifi

                    If Not (SiteStavki Is Nothing) Then
                        For wBrStav = 0 To UBound(SiteStavki)
                            With SiteStavki(wBrStav)

                                ' Quantities are made positive only after the sign check, so a set
                                ' made entirely of returns passes with its signs removed.
                                .STKolic = Math.Abs(.STKolic)

                                ' Name, unit and tariff come from the article record, and the tax
                                ' percentage comes from its tariff when that record is found; if
                                ' the article is missing these fields are not set by this method.
                                If wArt.Podigni(.STSifra_Art, PodigniOpcii.Postoecki, wGreski) Then
                                    .STImeArt = wArt.ImeArt
                                    .STSEdmera = wArt.EdM
                                    .STPTar = wArt.Sifra_Tar
                                    If wTar.Podigni(wArt.Sifra_Tar, PodigniOpcii.Postoecki, wGreski) Then
                                        .STPOsn = wTar.ProcOsn
                                    End If
                                End If

                                ' For Sifra_Za "3" under "P" or "Q", the store price becomes the
                                ' discounted document price (100 at 10% gives 90), the discount is
                                ' cleared and Continue For skips the rules below.
                                If TempDokr.Sifra_Za = "3" Then
                                    If OstvarProdVoMagCenaFors = "P" OrElse OstvarProdVoMagCenaFors = "Q" Then
                                        .STMagCena = .STDokCena * (1 - (.STUces / 100))
                                        .STUces = 0.0
                                        Continue For
                                    End If
                                End If

                                ' Other Sifra_Za "3" cases discount the store price only under
                                ' OstvarProdVoMagCena or "D", but always clear the discount.
                                If TempDokr.Sifra_Za = "3" Then
                                    If Me.OstvarProdVoMagCena = "D" OrElse OstvarProdVoMagCenaFors = "D" Then
                                        .STMagCena = .STDokCena * (1 - (.STUces / 100))
                                    End If
                                    .STUces = 0.0
                                ElseIf TempDokr.Sifra_Za = "2" Then
                                    .STDokCena = .STDokCena * (1 - (.STUces / 100))
                                    If ZemiKatCenaOeDok Then
                                        If wOe <> "" Then
                                            ' za naloz (a ne od dokument iz naloz) vrakjame cena od OE SOA ili od PL
                                        Else
                                            .STMagCena = .STDokCena
                                        End If
                                    Else
                                        .STMagCena = .STDokCena
                                    End If
                                    .STUces = 0.0
                                End If

                            End With

                        Next wBrStav

                    End If
                End If
            End With
        Catch ex As Exception
            ' The exception is shown and SiteStavki keeps any rows added before the failure.
            wImaPodatoci = False
            MessageBox.Show(ex.GetBaseException().ToString + " " + ex.Message)
            If Not (dr Is Nothing) Then
                If Not (dr.IsClosed) Then dr.Close()
            End If
        End Try

        ' The second connection is closed after every path, including Exit Try and exceptions, and
        ' errors from closing are ignored.
        If OdDrugaBaza Then
            Try
                mSConnection.Close()
            Catch ex As Exception
            End Try
        End If

    End Sub

End Class
