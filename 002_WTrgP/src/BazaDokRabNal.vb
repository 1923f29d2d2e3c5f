' Loads, inserts, changes and deletes a document tied to a work order, on top of the document base
' class. Loading reads the header through one stored procedure's output parameters, can rebuild
' the document lines from stored warehouse lines, and then reads the produced-item records only if
' the header read succeeded. The save, change and delete overrides all reuse the command the
' caller passes in, including its transaction, resetting its text and parameters for each step.
' The private fields are the shared state: they are filled by loading or through the properties
' and written back by ParamOpst. The record arrays feed the produced-item, label and warehouse
' writes.
Imports System.Data
Imports System.Data.SqlClient

Public Class BazaDokRabNal
    Inherits BazaDokr

    ''' <summary>
    ''' Header fields. They are filled from the load procedure's output parameters or set through
    ''' the properties below, and ParamOpst sends every one of them on insert and change.
    ''' </summary>
    Private bTipRabStav As String
    Private bPoluprDali As String
    Private bRabNalIdZap As Integer
    Private bGrupaDokRab As Integer
    Private bSifraRab As String
    Private bSifraMas As String
    Private bSifraSmena As String
    Private bKolicToplo As Decimal
    Private bCasRabLinija As Decimal

    ''' <summary>
    ''' Decides whether warehouse lines are written on save. "D" or "S" always write them and "X"
    ''' never does. Any other value, including Nothing, writes them only when TekParam.WHMNov10 is
    ''' True and TekParam.PocDatWHM10 is later than Konv.DefDatum.
    ''' </summary>
    Private bAzMagStavr As String
    ''' <summary>
    ''' When "D", insert and change end with PresmNabCenaGotProiz, which receives bSifOeRab,
    ''' bBrojRabN twice and the command's transaction.
    ''' </summary>
    Private bPresmNabCPriem As String = ""
    Private bSifOeRab As String = ""

    Private bRabNalID As Integer
    Private bBrojRabN As String
    ''' <summary>
    ''' True when the last successful load left a non-empty bBrojRabN. When it is False,
    ''' IzmeniExtraDodatno runs the full insert path instead of an update. DrugoReset sets it True,
    ''' so an object that was never loaded takes the update path.
    ''' </summary>
    Private bImaseRabN As Boolean
    ''' <summary>
    ''' Set True only by DodeliStavkiOdEvReader after reading at least one row. It decides whether
    ''' stored produced items are deleted before a change or a delete.
    ''' </summary>
    Private bImaseEv As Boolean
    Private bSifra_PFaza As String

    ''' <summary>
    ''' Produced-item records. Nothing makes ZacuvajEvStavki return at once, and an empty array
    ''' makes its loop run zero times.
    ''' </summary>
    Private bEvStavki() As EvStavki
    ''' <summary>
    ''' Warehouse lines supplied through the MagStavr property. ZacuvajSSCC uses them for per-line
    ''' labels, and UnvZacuvajMagStavr writes them.
    ''' </summary>
    Private bMagStavr() As BazaMagStavr.MagStavrStav
    ''' <summary>
    ''' Article rows for a multi-article label, written by ZacuvajSSCC_Artikli.
    ''' </summary>
    Private bSSCCArt() As BazaTenokSSCC.SSCCArtikli

    ''' <summary>
    ''' One produced-item record. DodeliStavkiOdEvReader fills it from a reader row, and
    ''' ZacuvajEvStavki writes it field by field to sp_ZacuvajEvProizvod.
    ''' </summary>
    Public Structure EvStavki
        Dim STRBr As Integer
        Dim STSifra_Art As String
        Dim STKolic As Decimal
        Dim STDolzina_Proiz As Integer
        Dim STKontrSer As String
        Dim STTezina_Dara As Decimal
        Dim STTezina_Bruto As Decimal
        Dim STTezina_Neto As Decimal
        Dim STPrecnik_Proiz As Decimal
        Dim STSifra_Boja As String
        Dim STBroj_Prekini As Integer
        Dim STVreme_Pocetok As Date
        Dim STVreme_Kraj As Date

        Dim STSirina_Proiz As Decimal
        Dim STPrecnik_Amb As Decimal
        Dim STKolku_Edinici As Decimal
        Dim STSifra_Div As String


    End Structure

    Public Overrides Function InternoIme() As String
        Return "DokRabNal"
    End Function

    ''' <summary>
    ''' Resets this class's header state after the base reset. bImaseRabN goes back to True and
    ''' bImaseEv to False. The three record arrays become Nothing, which each save helper treats as
    ''' having nothing to write.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        MyBase.DrugoReset()

        bTipRabStav = ""
        bPoluprDali = ""
        bRabNalIdZap = 0
        bGrupaDokRab = 0
        bSifraRab = ""
        bSifraMas = ""
        bSifraSmena = ""
        bKolicToplo = 0

        bRabNalID = 0
        bBrojRabN = ""
        bImaseRabN = True
        bImaseEv = False
        bSifra_PFaza = ""

        bEvStavki = Nothing
        bMagStavr = Nothing
        bSSCCArt = Nothing

    End Sub

    ''' <summary>
    ''' Reads the header for DokrID on cnTek through output parameters; only the procedure's return
    ''' value decides success, and zero means success. On success, and when TekParam.Whm is "D", the
    ''' document lines may be rebuilt from warehouse lines, and PodigniEv then loads the produced
    ''' items. An exception is shown in a message box and skips PodigniEv.
    ''' </summary>
    Protected Overrides Sub PodigniVoPodKlasaDodatno(ByVal cnTek As SqlClient.SqlConnection)

        Dim GreskaKod As Integer        ' 0 - nema greska, 
        ' A separate command on cnTek with no transaction assigned, so the reads here are not part
        ' of any save transaction.
        Dim MojCmd As New SqlCommand()

        Dim i As Integer
        Dim j As Integer
        Dim n As Integer

        Dim Uspeh As Boolean

        Dim MagStavr() As BazaMagStavr.MagStavrStav

        ' Rebuilt document lines, one per warehouse line. They replace Stavki only when there is
        ' at least one.
        Dim SiteStavki() As Stavr

        Try

            With MojCmd

                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_PodigniDokRabNalDokrId"

                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@DokrID", DokrID))

                .Parameters.Add(New SqlClient.SqlParameter("@Broj_RabN", SqlDbType.Int))
                .Parameters("@Broj_RabN").Direction = ParameterDirection.Output

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Smena", SqlDbType.Int))
                .Parameters("@Sifra_Smena").Direction = ParameterDirection.Output

                .Parameters.Add(New SqlClient.SqlParameter("@Grupa_DokRab", SqlDbType.Int))
                .Parameters("@Grupa_DokRab").Direction = ParameterDirection.Output

                .Parameters.Add(New SqlClient.SqlParameter("@Kolic_Topli", SqlDbType.Decimal))
                .Parameters("@Kolic_Topli").Direction = ParameterDirection.Output
                ' Scale 4 sets four decimal places on the returned quantity.
                .Parameters("@Kolic_Topli").Scale = 4

                .Parameters.Add(New SqlClient.SqlParameter("@RabNalID", SqlDbType.Int))
                .Parameters("@RabNalID").Direction = ParameterDirection.Output

                .Parameters.Add(New SqlClient.SqlParameter("@PoluprDali", SqlDbType.Char, 1))
                .Parameters("@PoluprDali").Direction = ParameterDirection.Output

                .Parameters.Add(New SqlClient.SqlParameter("@Tip_RabStav", SqlDbType.Char, 1))
                .Parameters("@Tip_RabStav").Direction = ParameterDirection.Output

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_PFaza", SqlDbType.Int))
                .Parameters("@Sifra_PFaza").Direction = ParameterDirection.Output

                ' A ReturnValue parameter is bound to the procedure's RETURN value by direction,
                ' so its name is only a local label.
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()

                ' The output parameters below are read only when this code is zero. On any other
                ' code the header fields keep their earlier values.
                GreskaKod = Convert.ToInt32(.Parameters("@Greska").Value)
                bImaseRabN = True

                If GreskaKod = 0 Then
                    Uspeh = True

                    If .Parameters("@Broj_RabN").Value Is DBNull.Value Then
                        bImaseRabN = False
                    Else
                        ' The number arrives as an Int output and is kept as text.
                        bBrojRabN = Convert.ToString(.Parameters("@Broj_RabN").Value)
                    End If
                    ' VB's = treats Nothing as equal to "", so a never-set number also counts as
                    ' empty. An empty number makes IzmeniExtraDodatno handle a later change as an
                    ' insert.
                    If bBrojRabN = "" Then
                        bImaseRabN = False
                    Else
                        bImaseRabN = True
                    End If
                    ' The shift and phase codes come back as Int outputs but are kept as strings.
                    ' ParamOpst sends an empty shift code as NULL and converts the phase code back
                    ' to an integer.
                    bSifraSmena = Konv.ObjVoStr(.Parameters("@Sifra_Smena").Value)
                    bKolicToplo = Konv.ObjVoDec(.Parameters("@Kolic_Topli").Value)
                    bGrupaDokRab = Konv.ObjVoInt(.Parameters("@Grupa_DokRab").Value)
                    bRabNalID = Konv.ObjVoInt(.Parameters("@RabNalID").Value)
                    bPoluprDali = Konv.ObjVoStr(.Parameters("@PoluprDali").Value)
                    bTipRabStav = Konv.ObjVoStr(.Parameters("@Tip_RabStav").Value)
                    bSifra_PFaza = Konv.ObjVoStr(.Parameters("@Sifra_PFaza").Value)


                Else
                    ' A nonzero return code also stops the produced-item load at the end, through
                    ' Uspeh.
                    Uspeh = False
                    bImaseRabN = False
                End If

                ' When TekParam.Whm is "D", the stored warehouse lines become the document lines,
                ' and DokrMagStavr receives the same array. Stavki is replaced only on a
                ' successful read that returns at least one line; otherwise Stavki and
                ' DokrMagStavr stay as they were.
                If (TekParam.Whm = "D") Then       ' Whm

                    If BazaMagStavr.UnvPodigniMagStavr(cnTek, DokrID, MagStavr) Then
                        DokrMagStavr = MagStavr
                        ' n is the last index. For an empty array, UBound gives -1 and ReDim
                        ' SiteStavki(0 To -1) creates zero elements.
                        n = UBound(MagStavr)
                        ReDim SiteStavki(0 To n)
                        For i = 0 To UBound(MagStavr)
                            SiteStavki(i).STRBr = MagStavr(i).STRbr
                            SiteStavki(i).STVlIzl = MagStavr(i).STVlIzl
                            SiteStavki(i).STSifra_Art = MagStavr(i).Sifra_Art
                            SiteStavki(i).STKolic = MagStavr(i).Kolic
                            SiteStavki(i).STKontrSer = MagStavr(i).LotBr
                            SiteStavki(i).STLokacija = MagStavr(i).Lokacija
                            SiteStavki(i).STAlt_Kolic = Konv.TxtVoDec(MagStavr(i).AltSerBr)
                            SiteStavki(i).STSifra_KatStatus = MagStavr(i).SifraKatStatus
                            SiteStavki(i).STRok = MagStavr(i).RokRed

                            SiteStavki(i).STOE_WHM = Konv.ObjVoStr(MagStavr(i).Sifra_Oe_WHM)
                            SiteStavki(i).STSSCC = Konv.ObjVoStr(MagStavr(i).SSCC)


                            ' Prices, tax, names and other per-article data come from the first
                            ' existing line with the same article code. Only the existing line's
                            ' code is trimmed before comparing. Example: two warehouse lines for
                            ' article A with different lots both copy their prices from the same
                            ' first line for A.
                            For j = 0 To UBound(Stavki)
                                If Stavki(j).STSifra_Art.Trim = MagStavr(i).Sifra_Art Then
                                    SiteStavki(i).STDokCena = Stavki(j).STDokCena
                                    SiteStavki(i).STMagCena = Stavki(j).STMagCena
                                    SiteStavki(i).STNabCena = Stavki(j).STNabCena

                                    SiteStavki(i).STPOsn = Stavki(j).STPOsn
                                    SiteStavki(i).STPTar = Stavki(j).STPTar
                                    SiteStavki(i).STUces = Stavki(j).STUces
                                    SiteStavki(i).STDanDokCena = Stavki(j).STDanDokCena
                                    SiteStavki(i).STDanMagCena = Stavki(j).STDanMagCena
                                    SiteStavki(i).STCenaIznos = Stavki(j).STCenaIznos
                                    SiteStavki(i).STKod_Danok = Stavki(j).STKod_Danok
                                    SiteStavki(i).STTros = Stavki(j).STTros

                                    SiteStavki(i).STImeMat = Stavki(j).STImeMat
                                    SiteStavki(i).STEdMera = Stavki(j).STEdMera

                                    SiteStavki(i).STPOsnPren = Stavki(j).STPOsnPren
                                    SiteStavki(i).STDobav = Stavki(j).STDobav
                                    SiteStavki(i).STKaloProc = Stavki(j).STKaloProc
                                    SiteStavki(i).STUcesOsn = Stavki(j).STUcesOsn
                                    SiteStavki(i).STUcesKol = Stavki(j).STUcesKol
                                    SiteStavki(i).STUcesDod = Stavki(j).STUcesDod
                                    SiteStavki(i).STProc_Rand = Stavki(j).STProc_Rand
                                    SiteStavki(i).STTrsCena = Stavki(j).STTrsCena

                                    SiteStavki(i).STNarVrska = Stavki(j).STNarVrska
                                    SiteStavki(i).STNarSifra_Nar = Stavki(j).STNarSifra_Nar
                                    SiteStavki(i).STNabCenaZadad = Stavki(j).STNabCenaZadad
                                    SiteStavki(i).STBrAmbal = Stavki(j).STBrAmbal
                                    SiteStavki(i).STCrr = Stavki(j).STCrr
                                    SiteStavki(i).STTokenKontr = Stavki(j).STTokenKontr
                                    SiteStavki(i).STSifBoja = Stavki(j).STSifBoja
                                    SiteStavki(i).STimeBoja = Stavki(j).STimeBoja
                                    SiteStavki(i).STSifVelic = Stavki(j).STSifVelic
                                    SiteStavki(i).StImeVelic = Stavki(j).StImeVelic
                                    SiteStavki(i).STSifra_Art_Paket = Stavki(j).STSifra_Art_Paket
                                    SiteStavki(i).STKolku_Akcii = Stavki(j).STKolku_Akcii

                                    SiteStavki(i).STImeArt = Stavki(j).STImeArt
                                    SiteStavki(i).STImeArt2 = Stavki(j).STImeArt2

                                    SiteStavki(i).STSEdmera = Stavki(j).STEdMera
                                    SiteStavki(i).STSMatUsl = Stavki(j).STSMatUsl

                                    SiteStavki(i).STTezina = Stavki(j).STTezina

                                    ' Exit For stops at the first match, so when Stavki holds
                                    ' duplicate article codes, only the earliest line is used.
                                    Exit For
                                End If
                            Next
                        Next
                        ' An empty warehouse result leaves the existing Stavki in place.
                        If n > -1 Then
                            Stavki = SiteStavki
                        End If
                    End If


                End If

            End With


        Catch ex As Exception
            Uspeh = False      ' eden od komandite ne izvrsi
            MessageBox.Show(ex.GetBaseException().ToString & " " + ex.Message)
        End Try
        ' The produced items load only after a header read with return code zero and no exception.
        ' Otherwise bEvStavki and bImaseEv keep their earlier values.
        If Uspeh Then
            PodigniEv(cnTek)

        End If

    End Sub

    ''' <summary>
    ''' Insert path, in order: header, then produced-item records, then per-line SSCC labels, then
    ''' multi-article labels, then warehouse lines, then cost recalculation. Exceptions from the
    ''' header, produced-item or warehouse calls propagate. A failed label write returns False;
    ''' otherwise the result is True.
    ''' </summary>
    Protected Overrides Function ZacuvajExtraDodatno(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        ' Only the text and parameters are set here. The command type and transaction are the ones
        ' the caller set on MojCmd.
        With MojCmd
            .Parameters.Clear()
            .CommandText = "sp_ZacuvajDokRabNal"
            ' ParamKluc adds the key and ParamOpst the header fields. For a stored procedure,
            ' SqlClient matches parameters by name, so the order of the two calls does not matter
            ' to the procedure.
            ParamKluc(MojCmd)
            ParamOpst(MojCmd)
            .ExecuteNonQuery()


        End With

        ' Produced items are written right after the header. This helper fails only by throwing,
        ' and the exception propagates to the caller.
        If Not ZacuvajEvStavki(MojCmd) Then Return False

        ' Per-line labels are written from bMagStavr only when TekParam.DaliSSCCEdenArtPriem is
        ' "D".
        If TekParam.DaliSSCCEdenArtPriem = "D" Then
            If Not ZacuvajSSCC(MojCmd) Then Return False
        End If

        ' For a multi-article label, the article rows from bSSCCArt are written first, and then
        ' the label named by SSCC_Oznaka is set to "D".
        If TekParam.DaliSSCCPovekeArtPriem = "D" Then

            If Not ZacuvajSSCC_Artikli(MojCmd) Then Return False

            If Not IzmeniSSCC(MojCmd, "D") Then Return False
        End If

        If (bAzMagStavr = "D") OrElse (bAzMagStavr = "S") OrElse (bAzMagStavr <> "X" AndAlso TekParam.WHMNov10 = True AndAlso TekParam.PocDatWHM10 > Konv.DefDatum) Then
            BazaMagStavr.UnvZacuvajMagStavr(MojCmd, DokrID, Sifra_oe, VlIzl, bMagStavr, LotoviEvid, Znak)
        End If

        ' Runs last and on the caller's transaction, so the recalculation works in the same
        ' transaction as the rows written above.
        If (bPresmNabCPriem = "D") Then
            ObrPresmNabCenGotProiz.PresmNabCenaGotProiz(bSifOeRab, bBrojRabN, bBrojRabN, MojCmd.Transaction)
        End If

        Return True


    End Function


    ''' <summary>
    ''' Inserts one sp_ZacuvajEvProizvod call per produced-item record and always returns True. It
    ''' returns at once when bEvStavki is Nothing. A failure reaches the caller only as an exception
    ''' from ExecuteNonQuery.
    ''' </summary>
    Private Function ZacuvajEvStavki(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        Dim i As Integer

        If bEvStavki Is Nothing Then Return True

        With MojCmd

            ' For an empty array, UBound is -1, so the loop body never runs.
            For i = 0 To UBound(bEvStavki)
                .CommandText = "sp_ZacuvajEvProizvod"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@DokrId", DokrID))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bEvStavki(i).STSifra_Art))
                .Parameters.Add(New SqlClient.SqlParameter("@Kolic", bEvStavki(i).STKolic))
                .Parameters.Add(New SqlClient.SqlParameter("@Dolzina_Proiz", bEvStavki(i).STDolzina_Proiz))
                .Parameters.Add(New SqlClient.SqlParameter("@KontrSer", bEvStavki(i).STKontrSer))

                .Parameters.Add(New SqlClient.SqlParameter("@Tezina_Dara", bEvStavki(i).STTezina_Dara))
                .Parameters.Add(New SqlClient.SqlParameter("@Tezina_Bruto", bEvStavki(i).STTezina_Bruto))
                .Parameters.Add(New SqlClient.SqlParameter("@Tezina_Neto", bEvStavki(i).STTezina_Neto))
                .Parameters.Add(New SqlClient.SqlParameter("@Precnik_Proiz", bEvStavki(i).STPrecnik_Proiz))
                ' A blank or space-only colour code is sent as NULL. STSifra_Boja must not be
                ' Nothing here, because Trim is called on it.
                If bEvStavki(i).STSifra_Boja.Trim = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Boja", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Boja", bEvStavki(i).STSifra_Boja))
                End If

                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Prekini", bEvStavki(i).STBroj_Prekini))
                .Parameters.Add(New SqlClient.SqlParameter("@Vreme_Pocetok", bEvStavki(i).STVreme_Pocetok))
                .Parameters.Add(New SqlClient.SqlParameter("@Vreme_Kraj", bEvStavki(i).STVreme_Kraj))
                .Parameters.Add(New SqlClient.SqlParameter("@Sirina_Proiz", bEvStavki(i).STSirina_Proiz))
                .Parameters.Add(New SqlClient.SqlParameter("@Precnik_Amb", bEvStavki(i).STPrecnik_Amb))
                .Parameters.Add(New SqlClient.SqlParameter("@Kolku_Edinici", bEvStavki(i).STKolku_Edinici))
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()

            Next

        End With

        Return True

    End Function


    ''' <summary>
    ''' Reads the produced items for DokrID into bEvStavki on the caller's connection. A DokrID of
    ''' zero or less stops with a message before any query runs. Errors are shown and not rethrown,
    ''' so the caller cannot tell a failed read from an empty one.
    ''' </summary>
    Private Sub PodigniEv(ByVal cnTek As SqlClient.SqlConnection)


        Dim MojCmd As New SqlCommand()
        Dim Rapp As SqlDataReader

        Dim Uspeh As Boolean

        Try
            If (DokrID <= 0) Then
                MsgBox("Greska -- DokrId")
                Exit Sub
            End If

            With MojCmd

                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_PodigniEvProizvod"

                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@DokrId", DokrID))
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue


            End With

            ' This uses the caller's connection. An open reader blocks other commands on that
            ' connection unless multiple active result sets are enabled, so the reader is closed
            ' on both the normal path and the error path.
            Rapp = MojCmd.ExecuteReader

            DodeliStavkiOdEvReader(Rapp)

            Rapp.Close()

            ' The return value is available only after the reader is closed.
            If Convert.ToInt32(MojCmd.Parameters("@Greska").Value) <> 0 Then
                MsgBox("Greska - Podigni EvProizvod")
                Exit Sub
            End If
            Uspeh = True

        Catch ex As Exception
            Uspeh = False      ' eden od komandite ne izvrsi
            MessageBox.Show(ex.GetBaseException().ToString & " " + ex.Message)
            ' Rapp stays Nothing if ExecuteReader itself threw, hence both checks. If
            ' DodeliStavkiOdEvReader threw mid-read, the reader is still open and is closed here.
            If Not (Rapp Is Nothing) AndAlso Not (Rapp.IsClosed) Then
                Rapp.Close()
            End If
        End Try

    End Sub


    ''' <summary>
    ''' Rebuilds bEvStavki from scratch, adding one element per row. With no rows it leaves an empty
    ''' array rather than Nothing. This method only sets bImaseEv, and only to True. Example: three
    ''' rows give indexes 0, 1 and 2, and bImaseEv becomes True.
    ''' </summary>
    Private Sub DodeliStavkiOdEvReader(ByVal sqlRead As SqlClient.SqlDataReader)

        Dim jx As Integer = -1


        ' ReDim to -1 creates a zero-length array, so jx starting at -1 plus one gives the first
        ' free index.
        ReDim bEvStavki(-1)

        Do While (sqlRead.Read())

            jx = jx + 1

            ' ReDim Preserve copies the existing elements into a new array on every row.
            ReDim Preserve bEvStavki(jx)

            With bEvStavki(jx)

                .STSifra_Art = Konv.ObjVoStr(sqlRead("Sifra_Art"))
                ' Convert.ToDecimal throws on a DBNull, so a NULL quantity ends the read with an
                ' exception, which PodigniEv shows.
                .STKolic = Convert.ToDecimal(sqlRead("Kolic"))
                .STKontrSer = Konv.ObjVoStr(sqlRead("KontrSer"))

                .STDolzina_Proiz = Konv.ObjVoInt(sqlRead("Dolzina_Proiz"))
                .STTezina_Dara = Konv.ObjVoDec(sqlRead("Tezina_Dara"))
                .STTezina_Bruto = Konv.ObjVoDec(sqlRead("Tezina_Bruto"))
                .STTezina_Neto = Konv.ObjVoDec(sqlRead("Tezina_Neto"))
                .STPrecnik_Proiz = Konv.ObjVoDec(sqlRead("Precnik_Proiz"))
                .STSifra_Boja = Konv.ObjVoStr(sqlRead("Sifra_Boja"))
                .STBroj_Prekini = Konv.ObjVoInt(sqlRead("Broj_Prekini"))
                .STVreme_Pocetok = Konv.ObjVoDate(sqlRead("Vreme_Pocetok"))
                .STVreme_Kraj = Konv.ObjVoDate(sqlRead("Vreme_Kraj"))
                .STSirina_Proiz = Konv.ObjVoDec(sqlRead("Sirina_Proiz"))
                .STPrecnik_Amb = Konv.ObjVoDec(sqlRead("Precnik_Amb"))
                .STKolku_Edinici = Konv.ObjVoDec(sqlRead("Kolku_Edinici"))

            End With

            bImaseEv = True

        Loop

    End Sub


    ''' <summary>
    ''' Adds only the key. Insert, change and delete all identify the header row by DokrID through
    ''' this method.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@DokrID", DokrID))

        End With

    End Sub


    ''' <summary>
    ''' Adds every header field after the key. An empty rab, mas, shift or phase code is sent as
    ''' NULL. PoluprDali is sent as NULL when it is empty and also when it is "N": "N" becomes NULL
    ''' and "D" stays "D". Each value goes in as an Object, so SqlParameter infers the SQL type from
    ''' the value chosen.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@RabNalID", bRabNalID))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", Sifra_oe))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok", Datum_dok))
            .Parameters.Add(New SqlClient.SqlParameter("@Tip_RabStav", bTipRabStav))
            .Parameters.Add(New SqlClient.SqlParameter("@Grupa_DokRab", bGrupaDokRab))
            .Parameters.Add(New SqlClient.SqlParameter("@Opis", Opis))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Rab", IIf(bSifraRab = "", DBNull.Value, bSifraRab)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Mas", IIf(bSifraMas = "", DBNull.Value, bSifraMas)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Smena", IIf(bSifraSmena = "", DBNull.Value, bSifraSmena)))
            .Parameters.Add(New SqlClient.SqlParameter("@Kolic_Topli", bKolicToplo))
            .Parameters.Add(New SqlClient.SqlParameter("@PoluprDali", IIf(bPoluprDali = "" OrElse bPoluprDali = "N", DBNull.Value, bPoluprDali)))
            .Parameters.Add(New SqlClient.SqlParameter("@RabnalID_Zap", bRabNalIdZap))
            .Parameters.Add(New SqlClient.SqlParameter("@CasRabLinija", bCasRabLinija))
            ' IIf evaluates both branches, so Konv.ObjVoInt runs even for an empty code; only its
            ' result is not used.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_PFaza", IIf(bSifra_PFaza = "", DBNull.Value, Konv.ObjVoInt(bSifra_PFaza))))  ' sifra vo pogonska faza

        End With

    End Sub


    ''' <summary>
    ''' Applies a change. The warehouse lines are deleted first. With no work order at load time,
    ''' the whole insert path runs. Otherwise the old produced items are deleted and rewritten, the
    ''' header is updated, the labels are rewritten and the warehouse lines are written again. OK
    ''' carries the outcome forward, so each later step runs only if every earlier one succeeded.
    ''' </summary>
    Protected Overrides Function IzmeniExtraDodatno(ByVal MojCmd As SqlClient.SqlCommand) As Boolean


        Dim OK As Boolean

        ' This result gates the later steps of the update path. The no-work-order branch below
        ' does not check it.
        OK = BazaMagStavr.UnvBrisiMagStavr(MojCmd, DokrID)

        ' With no work order at load time, this becomes an insert. The warehouse lines were
        ' already deleted above, and loaded produced items are deleted first.
        If bImaseRabN = False Then
            If bImaseEv AndAlso Not BrisiImaseEv(MojCmd) Then Return False
            Return ZacuvajExtraDodatno(MojCmd)
        End If

        If OK AndAlso bImaseEv Then

            OK = BrisiImaseEv(MojCmd)

        End If

        ' Rewriting from bEvStavki after the delete makes the stored produced items match the ones
        ' held in memory.
        If OK Then
            OK = ZacuvajEvStavki(MojCmd)
        End If

        If OK Then
            With MojCmd
                .Parameters.Clear()
                .CommandText = "sp_IzmeniDokRabNal"
                ParamKluc(MojCmd)
                ParamOpst(MojCmd)
                .ExecuteNonQuery()

            End With
        End If

        ' Per-line labels are written from bMagStavr, as in the insert path.
        If OK AndAlso (TekParam.DaliSSCCEdenArtPriem = "D") Then

            OK = ZacuvajSSCC(MojCmd)
        End If

        If OK AndAlso (TekParam.DaliSSCCPovekeArtPriem = "D") Then

            ' The label's old article rows are deleted before bSSCCArt is written, so the label
            ' ends up with only the new rows. With no label code, the delete is skipped.
            If OK AndAlso (SSCC_Oznaka <> "") Then
                OK = BrisiSSCC_Artikli(MojCmd)
            End If

            If OK Then
                OK = ZacuvajSSCC_Artikli(MojCmd)
            End If

            If OK Then
                OK = IzmeniSSCC(MojCmd, "D")
            End If
        End If

        ' Warehouse lines are written only if every earlier step succeeded. The recalculation
        ' below runs whatever OK is.
        If OK AndAlso ((bAzMagStavr = "D") OrElse bAzMagStavr = "S" OrElse (bAzMagStavr <> "X" AndAlso TekParam.WHMNov10 = True AndAlso TekParam.PocDatWHM10 > Konv.DefDatum)) Then

            OK = BazaMagStavr.UnvZacuvajMagStavr(MojCmd, DokrID, Sifra_oe, VlIzl, bMagStavr, LotoviEvid, Znak)
        End If

        If (bPresmNabCPriem = "D") Then
            ObrPresmNabCenGotProiz.PresmNabCenaGotProiz(bSifOeRab, bBrojRabN, bBrojRabN, MojCmd.Transaction)
        End If




        ' False can come from the warehouse delete, the produced-item delete, a label step or the
        ' warehouse write. An exception from the header update propagates instead.
        Return OK


    End Function


    ''' <summary>
    ''' Order: produced items, header, warehouse lines, then this document's label articles, after
    ''' which the label is marked unused ("N"). A failed produced-item delete returns False; other
    ''' helper results are ignored. Otherwise True unless an exception escapes.
    ''' </summary>
    Protected Overrides Function BrisiExtraDodatnoNajprvo(ByVal MojCmd As SqlClient.SqlCommand) As Boolean


        ' The produced items are deleted first; if that fails, nothing else is deleted.
        If bImaseEv Then
            If Not BrisiImaseEv(MojCmd) Then Return False
        End If

        ' The header delete sends only the key parameter.
        With MojCmd
            .Parameters.Clear()
            .CommandText = "sp_BrisiDokRabNal"
            ParamKluc(MojCmd)
            .ExecuteNonQuery()
        End With


        BazaMagStavr.UnvBrisiMagStavr(MojCmd, DokrID)

        If TekParam.DaliSSCCPovekeArtPriem = "D" Then

            ' The label's article rows are removed only when the document has a label code.
            If SSCC_Oznaka <> "" Then
                BrisiSSCC_Artikli(MojCmd)
                IzmeniSSCC(MojCmd, "N")
            End If

        End If

        Return True

    End Function

    ''' <summary>
    ''' Shows an exception's message without rethrowing it. False means an exception or a
    ''' nonzero return code.
    ''' </summary>
    Protected Function BrisiImaseEv(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        Dim GreskaKod As Integer
        Dim OK As Boolean = False

        Try

            With MojCmd

                .Parameters.Clear()
                .CommandText = "sp_BrisiEvProizvod"

                .Parameters.Add(New SqlClient.SqlParameter("@DokrId", DokrID))

                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()

                ' The return value is read after ExecuteNonQuery, and only zero counts as success.
                GreskaKod = Convert.ToInt32(.Parameters("@Greska").Value)

                If GreskaKod = 0 Then
                    OK = True
                Else
                    OK = False
                End If

            End With

        Catch ex As Exception
            ' After an exception, OK stays False, so each caller stops its chain of steps.
            MessageBox.Show(ex.Message)
        End Try

        Return OK

    End Function


    ''' <summary>
    ''' Writes label data for each warehouse line according to its VnesiSSCCMatic value, and skips
    ''' lines where it is Nothing. "VAS" inserts the label as used and adds one article row. "VA"
    ''' adds the article row and then sets the existing label to "D". "I" updates the article row
    ''' and sets the label to "D". Any other value, including empty, only sets the label to "D". An
    ''' exception stops the loop, shows its message and returns False.
    ''' </summary>
    Private Function ZacuvajSSCC(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        Dim i As Integer

        If bMagStavr Is Nothing Then Return True

        Try

            For i = 0 To UBound(bMagStavr)

                ' "Is Nothing = False" means the value is not Nothing.
                If bMagStavr(i).VnesiSSCCMatic Is Nothing = False Then

                    If bMagStavr(i).VnesiSSCCMatic = "VAS" Then

                        With MojCmd
                            .CommandText = "sp_ZacuvajSSCC"
                            .Parameters.Clear()

                            .Parameters.Add(New SqlClient.SqlParameter("@SSCC_Oznaka", bMagStavr(i).SSCC))
                            .Parameters.Add(New SqlClient.SqlParameter("@Upotreben", "D"))

                            .ExecuteNonQuery()

                        End With

                    End If

                    If bMagStavr(i).VnesiSSCCMatic = "VAS" OrElse bMagStavr(i).VnesiSSCCMatic = "VA" Then

                        With MojCmd
                            .CommandText = "sp_ZacuvajSSCC_Artikli"

                            .Parameters.Clear()

                            .Parameters.Add(New SqlClient.SqlParameter("@SSCC_Oznaka", bMagStavr(i).SSCC))
                            ' Each per-line label gets a single article row numbered 1, with GTIN
                            ' always NULL.
                            .Parameters.Add(New SqlClient.SqlParameter("@Rbr", 1))
                            .Parameters.Add(New SqlClient.SqlParameter("@GTIN", DBNull.Value))
                            .Parameters.Add(New SqlClient.SqlParameter("@LotBr", bMagStavr(i).LotBr))
                            .Parameters.Add(New SqlClient.SqlParameter("@RokRed", bMagStavr(i).RokRed))
                            .Parameters.Add(New SqlClient.SqlParameter("@Kolic", bMagStavr(i).Kolic))
                            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bMagStavr(i).Sifra_Art))

                            .ExecuteNonQuery()
                        End With

                    End If

                    If bMagStavr(i).VnesiSSCCMatic = "I" Then

                        With MojCmd
                            .CommandText = "sp_IzmeniSSCC_Artikli"

                            .Parameters.Clear()

                            .Parameters.Add(New SqlClient.SqlParameter("@SSCC_Oznaka", bMagStavr(i).SSCC))
                            .Parameters.Add(New SqlClient.SqlParameter("@GTIN", DBNull.Value))
                            .Parameters.Add(New SqlClient.SqlParameter("@LotBr", bMagStavr(i).LotBr))
                            .Parameters.Add(New SqlClient.SqlParameter("@RokRed", bMagStavr(i).RokRed))
                            .Parameters.Add(New SqlClient.SqlParameter("@Kolic", bMagStavr(i).Kolic))
                            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bMagStavr(i).Sifra_Art))


                            .ExecuteNonQuery()
                        End With

                    End If

                    ' Every mode except "VAS" ends by setting the label to "D", because
                    ' sp_ZacuvajSSCC already stored it that way in the "VAS" case.
                    If bMagStavr(i).VnesiSSCCMatic <> "VAS" Then

                        With MojCmd
                            .CommandText = "sp_IzmeniSSCC"
                            .Parameters.Clear()

                            .Parameters.Add(New SqlClient.SqlParameter("@SSCC_Oznaka", bMagStavr(i).SSCC))
                            .Parameters.Add(New SqlClient.SqlParameter("@Upotreben", "D"))

                            .ExecuteNonQuery()


                        End With

                    End If


                End If


            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Inserts one article row for each bSSCCArt element whose label code is neither Nothing nor
    ''' blank; other elements are skipped without notice. Rbr comes from the element itself. A
    ''' Nothing array returns True, and an exception is shown and returns False.
    ''' </summary>
    Private Function ZacuvajSSCC_Artikli(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        Dim i As Integer

        If bSSCCArt Is Nothing Then Return True

        Try

            For i = 0 To UBound(bSSCCArt)

                If bSSCCArt(i).SSCC_Oznaka Is Nothing = False Then
                    If bSSCCArt(i).SSCC_Oznaka.Trim <> "" Then
                        With MojCmd
                            .CommandText = "sp_ZacuvajSSCC_Artikli"
                            .Parameters.Clear()

                            .Parameters.Add(New SqlClient.SqlParameter("@SSCC_Oznaka", bSSCCArt(i).SSCC_Oznaka))
                            .Parameters.Add(New SqlClient.SqlParameter("@Rbr", bSSCCArt(i).Rbr))
                            .Parameters.Add(New SqlClient.SqlParameter("@GTIN", DBNull.Value))
                            .Parameters.Add(New SqlClient.SqlParameter("@LotBr", bSSCCArt(i).LotBr))
                            .Parameters.Add(New SqlClient.SqlParameter("@RokRed", bSSCCArt(i).RokRed))
                            .Parameters.Add(New SqlClient.SqlParameter("@Kolic", bSSCCArt(i).Kolic))
                            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bSSCCArt(i).Sifra_Art))

                            .ExecuteNonQuery()
                        End With
                    End If
                End If

            Next


        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        Return True


    End Function

    ''' <summary>
    ''' Deletes every article row of the label named by the document's SSCC_Oznaka, not of the codes
    ''' held in bSSCCArt. An exception is shown and returns False.
    ''' </summary>
    Private Function BrisiSSCC_Artikli(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        Try
            With MojCmd
                .CommandText = "sp_BrisiSSCC_Artikli"
                .Parameters.Clear()

                .Parameters.Add(New SqlClient.SqlParameter("@SSCC_Oznaka", SSCC_Oznaka))

                .ExecuteNonQuery()
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Sets the used flag of the document's label: insert and change pass "D", and delete passes
    ''' "N". An exception is shown and returns False.
    ''' </summary>
    Private Function IzmeniSSCC(ByVal MojCmd As SqlClient.SqlCommand, ByVal Upotreben As String) As Boolean

        Try
            With MojCmd
                .CommandText = "sp_IzmeniSSCC"
                .Parameters.Clear()

                .Parameters.Add(New SqlClient.SqlParameter("@SSCC_Oznaka", SSCC_Oznaka))
                .Parameters.Add(New SqlClient.SqlParameter("@Upotreben", Upotreben))

                .ExecuteNonQuery()
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        Return True

    End Function


    ''' <summary>
    ''' Looks up the document linked to a work-order ID and a type, and returns its ID, unit,
    ''' document kind and number through the ByRef arguments. Only the first row is read. No row
    ''' returns False and leaves the ByRef values untouched. An exception is shown and also returns
    ''' False.
    ''' </summary>
    Public Shared Function ZemiDokRabNalTip(ByVal RabnalId As Integer, ByVal Tip As String, ByRef DokrId As Integer, ByRef Sifra_oe_dok As Integer, ByRef TipDok As Integer, ByRef Broj_Dok As Integer) As Boolean

        Dim OK As Boolean = False
        Dim Rapp As SqlDataReader
        Dim MojCmd As New SqlCommand
        Dim MojaKom As String

        MojaKom = "sp_PodigniDokRabNalTip"

        Try
            With MojCmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = MojaKom
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@RabNalId", RabnalId))
                .Parameters.Add(New SqlClient.SqlParameter("@Tip_RabStav", Tip))

                Rapp = .ExecuteReader

                If Rapp.Read Then
                    DokrId = Konv.ObjVoInt(Rapp("DokrID"))
                    Sifra_oe_dok = Konv.ObjVoInt(Rapp("Sifra_Oe"))
                    TipDok = Konv.ObjVoInt(Rapp("Sifra_Dok"))
                    Broj_Dok = Konv.ObjVoInt(Rapp("Broj_dok"))

                    OK = True
                Else
                    OK = False
                End If
                Rapp.Close()

            End With

        Catch ex As Exception
            OK = False
            MessageBox.Show(ex.GetBaseException().ToString & " " + ex.Message)
            If Not (Rapp Is Nothing) AndAlso Not (Rapp.IsClosed) Then
                Rapp.Close()
            End If
        End Try


        Return OK

    End Function


#Region "Properties"

    ''' <summary>
    ''' Most setters below call ObrabCepnat(True) only when the new value differs. Kolic_Topli calls
    ''' it on every set. RabNalId_Zap, AzMagStavr, Sifra_PFaza, PostaviNabCPoPresm and Sifra_OERab
    ''' never call it.
    ''' </summary>
    Public Property TipRabStav() As String
        Get
            Return bTipRabStav
        End Get
        Set(ByVal Value As String)
            ' VB string <> treats Nothing and "" as equal, so setting "" on a Nothing field does
            ' not call ObrabCepnat.
            If Value <> bTipRabStav Then
                bTipRabStav = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property PoluprDali() As String
        Get
            Return bPoluprDali
        End Get
        Set(ByVal Value As String)
            If Value <> bPoluprDali Then
                bPoluprDali = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public WriteOnly Property RabNalId_Zap() As Integer
        Set(ByVal Value As Integer)
            bRabNalIdZap = Value
        End Set
    End Property


    Public Property GrupaDokRab() As Integer
        Get
            Return bGrupaDokRab
        End Get
        Set(ByVal Value As Integer)
            If Value <> bGrupaDokRab Then
                bGrupaDokRab = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property SifraRab() As String
        Get
            Return bSifraRab
        End Get
        Set(ByVal Value As String)
            If Value <> bSifraRab Then
                bSifraRab = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property SifraMas() As String
        Get
            Return bSifraMas
        End Get
        Set(ByVal Value As String)
            If Value <> bSifraMas Then
                bSifraMas = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property SifraSmena() As String
        Get
            Return bSifraSmena
        End Get
        Set(ByVal Value As String)
            If Value <> bSifraSmena Then
                bSifraSmena = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Kolic_Topli() As Decimal
        Get
            Return bKolicToplo
        End Get
        Set(ByVal Value As Decimal)
            bKolicToplo = Value
            ObrabCepnat(True)
        End Set
    End Property

    Public Property RabNalId() As Integer
        Get
            Return bRabNalID
        End Get
        Set(ByVal Value As Integer)
            If Value <> bRabNalID Then
                bRabNalID = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property BrojRabN() As String
        Get
            Return bBrojRabN
        End Get
        Set(ByVal Value As String)
            If Value <> bBrojRabN Then
                bBrojRabN = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property


    Public Property CasRabLinija() As Decimal
        Get
            Return bCasRabLinija
        End Get
        Set(ByVal Value As Decimal)
            If Value <> bCasRabLinija Then
                bCasRabLinija = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property


    ''' <summary>
    ''' The getter returns the internal array itself, so a caller that edits its elements changes
    ''' bEvStavki directly.
    ''' </summary>
    Public Property StavkiEvProizvod() As EvStavki()
        Get
            Return bEvStavki
        End Get
        Set(ByVal Value As EvStavki())
            Dim i As Integer
            Dim n As Integer
            Dim tmpEvStavki As EvStavki()

            If Value Is Nothing Then
                bEvStavki = Nothing
                Exit Property
            End If

            ' For an empty Value, n is -1. The copies then move nothing, and bEvStavki becomes a
            ' zero-length array unless it already was one, with no ObrabCepnat call.
            n = UBound(Value)

            ReDim tmpEvStavki(0 To n)

            ' EvStavki is a structure, so the copy holds element values and later changes to the
            ' caller's array do not reach bEvStavki.
            Array.Copy(Value, tmpEvStavki, n + 1)


            ' The existing array is reused only when lengths match. Example: passing three
            ' elements to an object holding five reallocates to three.
            If bEvStavki Is Nothing OrElse tmpEvStavki.Length <> bEvStavki.Length Then
                ReDim bEvStavki(0 To n)
            End If

            For i = 0 To n
                bEvStavki(i) = tmpEvStavki(i)
                ' Called once per copied element, so three elements give three calls.
                ObrabCepnat(True)
            Next


        End Set
    End Property

    ''' <summary>
    ''' No ObrabCepnat call. Insert and change read this value to decide whether warehouse lines are
    ''' written.
    ''' </summary>
    Public Property AzMagStavr() As String
        Get
            Return bAzMagStavr
        End Get
        Set(ByVal Value As String)
            bAzMagStavr = Value
        End Set
    End Property


    ''' <summary>
    ''' The setter assigns each element into bMagStavr, reusing the array when the lengths match. A
    ''' Nothing value clears it, and ZacuvajSSCC then returns True at once.
    ''' </summary>
    Public Property MagStavr() As BazaMagStavr.MagStavrStav()
        Get
            Return bMagStavr
        End Get
        Set(ByVal Value As BazaMagStavr.MagStavrStav())

            Dim i As Integer
            Dim j As Integer

            If Value Is Nothing Then
                bMagStavr = Nothing
                Exit Property
            End If

            j = UBound(Value)

            If bMagStavr Is Nothing OrElse Value.Length <> bMagStavr.Length Then
                ReDim bMagStavr(0 To j)
            End If

            For i = 0 To j
                bMagStavr(i) = Value(i)
            Next


        End Set
    End Property

    ''' <summary>
    ''' Kept as a string; ParamOpst converts a non-empty value to an integer.
    ''' </summary>
    Public Property Sifra_PFaza() As String
        Get
            Return bSifra_PFaza
        End Get
        Set(ByVal Value As String)
            bSifra_PFaza = Value
        End Set
    End Property


    ''' <summary>
    ''' Same pattern as MagStavr. A Nothing value makes ZacuvajSSCC_Artikli write nothing.
    ''' </summary>
    Public Property SSCCArtikli() As BazaTenokSSCC.SSCCArtikli()
        Get
            Return bSSCCArt
        End Get
        Set(ByVal Value As BazaTenokSSCC.SSCCArtikli())

            Dim i As Integer
            Dim j As Integer

            If Value Is Nothing Then
                bSSCCArt = Nothing
                Exit Property
            End If

            j = UBound(Value)

            If bSSCCArt Is Nothing OrElse Value.Length <> bSSCCArt.Length Then
                ReDim bSSCCArt(0 To j)
            End If

            For i = 0 To j
                bSSCCArt(i) = Value(i)
            Next


        End Set
    End Property


    ''' <summary>
    ''' Setting "D" makes insert and change end with the cost recalculation.
    ''' </summary>
    Public WriteOnly Property PostaviNabCPoPresm() As String
        Set(ByVal Value As String)
            bPresmNabCPriem = Value
        End Set
    End Property

    ''' <summary>
    ''' Unit code passed as the first argument to that recalculation.
    ''' </summary>
    Public WriteOnly Property Sifra_OERab() As String
        Set(ByVal Value As String)
            bSifOeRab = Value
        End Set
    End Property

#End Region


End Class
