''' <summary>
''' Turns an existing order into a new document, and links orders to documents through stored
''' procedures on the shared connection cn. FormDokrOdNar loads the order and copies its header into
''' a fresh BazaDokr. NajdiStavr then copies the item rows, the totals are computed, the document is
''' saved, and the order is marked with status "Z". FormNarOdStavki saves an order header under the
''' caller's transaction and then calls VrziVoDokNarZatv with that same transaction to tie the new
''' NarID to a document ID. The other helpers convert between NarID and the three-part order key,
''' fetch quantities, and read realized amounts per article. Each one treats a zero return value
''' from its stored procedure as success.
''' </summary>
Public Class UnvNarVoDokr
    'procedura za zapishuvanje dokr od naracka
    Public Shared Function FormDokrOdNar(ByVal SifOeNar As String, ByVal SifNar As String, _
                                         ByVal BrojNar As String, ByVal SifOeDokr As String, _
                                         ByVal SifDok As String, ByRef NovBroj As String) As Boolean

        Dim MojGreski As Greski
        Dim MojGreskiZac As Greski
        Dim wIsprav As Boolean
        Dim wVoRed As Boolean
        Dim Uspesno As Boolean = False

        Dim MojDokr As BazaDokr

        Dim MojNar As BazaNaracki
        MojNar = New BazaNaracki()
        ' Podigni with PodigniOpcii.Postoecki loads the order by its three-part key. If it cannot,
        ' the user is told which order is missing and nothing is created, so NovBroj keeps
        ' whatever value the caller passed in.
        If Not MojNar.Podigni(SifOeNar, SifNar, BrojNar, PodigniOpcii.Postoecki, MojGreski) Then
            MsgBox("Nema naracka " & UnvFormat.OeDokBroj(SifOeNar, SifNar, BrojNar))
            Return (False)
        End If

        MojDokr = New BazaDokr()

        ' wVoRed gates each later step: items are copied, totals computed and the document saved
        ' only while every earlier step has succeeded.
        wVoRed = True

        With MojDokr
            ' The document is reset and forced to be new before its key is filled in; Broj_dok is
            ' taken from SledenBroj only after Sifra_oe and Sifra_dok are assigned.
            .Odnovo()
            .ForsNov = True
            .Sifra_oe = SifOeDokr
            .Sifra_dok = SifDok
            .Broj_dok = MojDokr.SledenBroj()

            ' The account comes from the document type just assigned, not from the order.
            .Kto = BazaTipDok.PrvoKonto(.Sifra_dok)
            .Sifra_prim = ""
            .Imadodatna = ""
            ' Customer, identification, description, object, date, discount, cash, term, partner
            ' and both price flags are carried over from the order; every other amount starts at
            ' zero or empty, with the exchange rate at 1.
            .Sifra_Kup = MojNar.Sifra_Kup
            .Broj_nal = 0
            .Identif_Br = MojNar.Identif_Br
            .Opis = MojNar.Opis
            .Sifra_Obj = MojNar.Sifra_Obj
            .Datum_dok = MojNar.Datum_dok
            .Sifra_Mest = ""
            .Uces = MojNar.Uces
            .Kasa = MojNar.Kasa
            .KasaPoDDV = 0
            .Rok = MojNar.Rok
            .Sifra_Pat = MojNar.Sifra_Pat
            .SerBr = ""
            .Kurs = 1
            .KojaVal = ""
            .Toc200 = 0
            .Marza = 0
            .Magvr = 0
            .MagVrDan = 0
            .Danok1 = 0
            .Danok2 = 0
            .Pdanok1 = 0
            .Pdanok2 = 0
            .PTrosok = 0
            .DanDokCena = MojNar.DanDokCena
            .DanMagCena = MojNar.DanMagCena
            .CenaIznos = ""
            .ProcMarza = 0
            .TekstPosle = ""
            .TekstPred = ""
            .Kod_Danok = ""
            ' The Real fields store the source order's key, operator and closing method on the
            ' document, tying the document back to the order it was built from.
            .RealOe = SifOeNar
            .RealDok = SifNar
            .RealBroj = BrojNar
            .RealOper = MojNar.SifraOper
            .RealNacinZatv = MojNar.NacinZatv
        End With

        If wVoRed Then
            wVoRed = NajdiStavr(MojNar, MojDokr)
        End If

        If wVoRed Then
            ' Totals are computed from the copied items using the document's price flags, which
            ' were taken from the order above.
            MojDokr.NajdiSmestiZbirovi(MojDokr.DanDokCena, MojDokr.DanMagCena, "")
        End If

        ' Only after a successful save does the document get its follow-up processing as a newly
        ' defined record, the order get status "Z", and NovBroj receive the saved number. A failed
        ' save returns False and leaves the order status unchanged.
        If wVoRed AndAlso MojDokr.Zacuvaj(MojGreskiZac) = True Then
            MojDokr.NaknadniObr(SostDataObj.DefiniranNov)

            ObrStatNar.StaviStatusNar(MojNar.Sifra_oe, MojNar.Sifra_Nar, _
                                      MojNar.Broj_Nar, "Z", "")
            Uspesno = True
            NovBroj = MojDokr.Broj_dok
        End If

        Return Uspesno

    End Function

    ''' <summary>
    ''' Builds a fresh item array for the document from the order's items, numbering the rows from
    ''' 1; both of its paths return True.
    ''' </summary>
    Private Shared Function NajdiStavr(ByVal MojNar As BazaNaracki, _
                                       ByVal MojDokr As BazaDokr) As Boolean

        Dim wStavki As Integer
        Dim I As Integer


        ' An order without items yields a document without items rather than an error.
        If MojNar.Stavki Is Nothing Then
            MojDokr.Stavki = Nothing
            Return True
        End If

        ' UBound gives the last index, and Dim SaveSTavki(wStavki) allocates wStavki + 1 elements.
        ' An order with 3 items therefore gives indexes 0 to 2 and row numbers 1 to 3.
        wStavki = UBound(MojNar.Stavki)

        Dim SaveSTavki(wStavki) As Stavr

        For I = 0 To wStavki
            With SaveSTavki(I)
                .STRBr = I + 1
                ' The in/out flag comes from the document, not from the order item.
                .STVlIzl = MojDokr.VlIzl

                .STSifra_Art = MojNar.Stavki(I).STSifra_Art
                .STPTar = MojNar.Stavki(I).STPTar
                .STPOsn = MojNar.Stavki(I).STPOsn
                ' STPOsnPren starts equal to the order item's STPOsn.
                .STPOsnPren = MojNar.Stavki(I).STPOsn
                ' Quantities are stored as absolute values, so an order line of -5 becomes 5 on
                ' the document.
                .STKolic = System.Math.Abs(MojNar.Stavki(I).STKolic)

                .STDokCena = MojNar.Stavki(I).STDokCena
                .STMagCena = MojNar.Stavki(I).STMagCena
                .STNabCena = 0
                .STUces = MojNar.Stavki(I).STUces
                ' The price flags come from the order header for every row. The cost price is
                ' zero, the text fields are cleared, and STCenaIznos "N" and STKod_Danok "D" are
                ' set on each row.
                .STDanDokCena = MojNar.DanDokCena
                .STDanMagCena = MojNar.DanMagCena
                .STCenaIznos = "N"
                .STKod_Danok = "D"
                .STTros = ""
                .STImeMat = ""
                .STEdMera = ""
                .STKontrSer = ""
                .STKaloProc = 0
                .STDobav = ""
            End With
        Next
        ' The new array replaces whatever items the document held.
        MojDokr.Stavki = SaveSTavki
        Return True
    End Function

    ''' <summary>
    ''' Saves an order header under the caller's transaction and then links it to document wDokrID.
    ''' The key fields are not set here, so they must already be on MojNarSamoKluc.
    ''' </summary>
    Public Shared Function FormNarOdStavki(ByVal TekTrans As SqlClient.SqlTransaction, _
                                           ByVal MojNarSamoKluc As BazaNaracki, _
                                           ByVal wDatNar As Date, _
                                           ByVal StavrStavki() As Stavr, ByVal wDokrID As Integer) As Boolean


        'funkcija za formiranje narack od stavki
        Dim BrPod As Integer
        Dim wUspesno As Boolean
        Dim MojGreski As Greski

        If StavrStavki Is Nothing Then Return True

        BrPod = StavrStavki.Length

        ' An empty array passes the Nothing check above, so it is caught here; with no items the
        ' function returns True without writing anything.
        If BrPod <= 0 Then Return True

        wUspesno = False

        With MojNarSamoKluc
            ' The header fields are blanked and both price flags set to "D" before saving.
            .ForsNov = True
            .Datum_dok = wDatNar
            .Identif_Br = ""
            .Sifra_Kup = ""
            .Sifra_Obj = ""
            .Uces = 0
            .Rok = 0
            .Sifra_Pat = ""
            .DanDokCena = "D"
            .DanMagCena = "D"
            .CenaIznos = ""
            wUspesno = .Zacuvaj(MojGreski, TekTrans)

            If wUspesno Then
                ' The link is written only if the save succeeded, using the NarID the object holds
                ' after Zacuvaj. The result is True only when both steps succeed.
                wUspesno = VrziVoDokNarZatv(TekTrans, wDokrID, MojNarSamoKluc.NarID)
            End If
        End With

        Return wUspesno

    End Function

    ''' <summary>
    ''' Runs SP_ZapisiDokr_NarId_Zatv on the shared connection inside the caller's transaction,
    ''' storing wNarID against document wDokrID.
    ''' </summary>
    Public Shared Function VrziVoDokNarZatv(ByVal TekTrans As SqlClient.SqlTransaction, ByVal wDokrID As Integer, ByVal wNarID As Integer) As Boolean

        Dim cm As SqlClient.SqlCommand
        Dim KomTxt As String
        Dim wUspesno As Boolean

        wUspesno = False
        cm = New SqlClient.SqlCommand
        KomTxt = "SP_ZapisiDokr_NarId_Zatv"

        Try
            With cm
                .CommandType = CommandType.StoredProcedure
                .CommandText = KomTxt
                .Connection = cn
                .Transaction = TekTrans

                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@DokrId", wDokrID))
                .Parameters.Add(New SqlClient.SqlParameter("@NarId_Zatv", wNarID))
                ' The procedure's return value lands in @Greska; zero means success and anything
                ' else means failure.
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int)).Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()

                If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                    wUspesno = True
                Else
                    wUspesno = False
                End If
            End With

        Catch ex As Exception
            ' Any exception is swallowed, so the caller sees the same False as for a non-zero
            ' return code, with no message.
            wUspesno = False
        End Try

        Return wUspesno

    End Function

    ''' <summary>
    ''' Deletes the order with the given NarID through SP_BrisiNaracki_NarId in the caller's
    ''' transaction. Errors and exceptions both come back as False without a message.
    ''' </summary>
    Public Shared Function BrisiNarZatv(ByVal TekTrans As SqlClient.SqlTransaction, ByVal wNarIdZatv As Integer) As Boolean

        Dim cm As SqlClient.SqlCommand
        Dim KomTxt As String
        Dim wUspesno As Boolean

        wUspesno = False
        cm = New SqlClient.SqlCommand
        KomTxt = "SP_BrisiNaracki_NarId"

        Try
            With cm
                .CommandType = CommandType.StoredProcedure
                .CommandText = KomTxt
                .Connection = cn
                .Transaction = TekTrans

                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@NarId", wNarIdZatv))
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int)).Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()

                If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                    wUspesno = True
                Else
                    wUspesno = False
                End If
            End With

        Catch ex As Exception
            wUspesno = False
        End Try

        Return wUspesno
    End Function

    ''' <summary>
    ''' Looks up the three-part order key for a NarID. The outputs are cleared first so a failed
    ''' lookup leaves them empty. Unlike the transactional helpers, this one sets no transaction and
    ''' shows exceptions in a message box.
    ''' </summary>
    Public Shared Function DajSifNarZaNarId(ByVal NarId As Integer, ByRef wSifOe As String, ByRef wSifNar As String, ByRef wBrojNar As String) As Boolean
        Dim cm As SqlClient.SqlCommand
        Dim KomTxt As String
        Dim wUspesno As Boolean

        wUspesno = False
        wSifOe = ""
        wSifNar = ""
        wBrojNar = ""
        cm = New SqlClient.SqlCommand
        KomTxt = "SP_DajNaracka_PoNarID"

        Try
            With cm
                .CommandType = CommandType.StoredProcedure
                .CommandText = KomTxt
                .Connection = cn

                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@NarID", NarId))
                ' The key parts come back as integer output parameters and are turned into strings
                ' by Konv.ObjVoStr.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", SqlDbType.Int)).Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", SqlDbType.Int)).Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar", SqlDbType.Int)).Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int)).Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()

                If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                    wUspesno = True
                Else
                    wUspesno = False
                End If

                If wUspesno Then
                    wSifOe = Konv.ObjVoStr(cm.Parameters("@Sifra_Oe").Value)
                    wSifNar = Konv.ObjVoStr(cm.Parameters("@Sifra_Nar").Value)
                    wBrojNar = Konv.ObjVoStr(cm.Parameters("@Broj_Nar").Value)
                End If
            End With
        Catch ex As Exception
            wUspesno = False
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try

        Return wUspesno
    End Function
    ''' <summary>
    ''' The reverse lookup, from the three-part key to NarID. NarId is reset to 0, so any failure
    ''' yields 0.
    ''' </summary>
    Public Shared Function DajNarIdZaSlozenKluc(ByVal wSifOe As String, ByVal wSifNar As String, ByVal wBrojNar As String, ByRef NarId As Integer) As Boolean
        Dim cm As SqlClient.SqlCommand
        Dim KomTxt As String
        Dim wUspesno As Boolean

        wUspesno = False
        NarId = 0
        cm = New SqlClient.SqlCommand
        KomTxt = "SP_DajNarID_Nar"

        Try
            With cm
                .CommandType = CommandType.StoredProcedure
                .CommandText = KomTxt
                .Connection = cn

                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", wSifOe))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", wSifNar))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar", wBrojNar))
                ' The output parameter is created from NarId's current value of 0, so its type is
                ' inferred from that integer.
                .Parameters.Add(New SqlClient.SqlParameter("@NarID", NarId)).Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int)).Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()

                If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                    wUspesno = True
                Else
                    wUspesno = False
                End If

                If wUspesno Then
                    NarId = Konv.ObjVoInt(cm.Parameters("@NarID").Value)
                End If
            End With
        Catch ex As Exception
            wUspesno = False
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try

        Return wUspesno
    End Function
    ''' <summary>
    ''' Finds the NarID linked to document wDokrId for a given article and quantity through
    ''' SP_Najdi_NarId_PoReal. wNarID stays 0 unless the procedure returns zero.
    ''' </summary>
    Public Shared Function DajNarIdPoDokr(ByVal wDokrId As Integer, ByVal wSifArt As String, _
                                          ByVal wKolic As Decimal, ByRef wNarID As Integer) As Boolean

        Dim cm As SqlClient.SqlCommand
        Dim KomTxt As String
        Dim wUspesno As Boolean

        wUspesno = False
        wNarID = 0
        cm = New SqlClient.SqlCommand
        KomTxt = "SP_Najdi_NarId_PoReal"

        Try
            With cm
                .CommandType = CommandType.StoredProcedure
                .CommandText = KomTxt
                .Connection = cn

                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@DokrID", wDokrId))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", wSifArt))
                .Parameters.Add(New SqlClient.SqlParameter("@Kolic", wKolic))

                .Parameters.Add(New SqlClient.SqlParameter("@NarID", SqlDbType.Int)).Direction = ParameterDirection.Output

                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int)).Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()

                If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                    wUspesno = True
                Else
                    wUspesno = False
                End If

                If wUspesno Then
                    wNarID = Konv.ObjVoInt(cm.Parameters("@NarID").Value)
                End If
            End With
        Catch ex As Exception
            wUspesno = False
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try

        Return wUspesno
    End Function

    ''' <summary>
    ''' Reads, per article, how much of one order has been realized, returning the results as an
    ''' array of ArtKolic.
    ''' </summary>
    Public Shared Function DajRealizNarPoDokr(ByVal wSifOe As String, ByVal wSifNar As String, _
                                              ByVal wBrojNar As String, ByRef acArtKolic() As ArtKolic) As Boolean


        Dim cm As SqlClient.SqlCommand
        Dim dr As SqlClient.SqlDataReader
        Dim wUspesno As Boolean
        Dim wUlo As Integer = -1
        Dim I As Integer

        wUspesno = False
        ' The array starts empty rather than Nothing, so callers can take its length even on
        ' failure.
        ReDim acArtKolic(-1)
        cm = New SqlClient.SqlCommand

        Try
            With cm
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_Naracano_Realizirano"
                .Connection = cn

                .Parameters.Clear()

                ' The key parts are converted to integers here; a non-numeric part throws and ends
                ' in the catch block with False.
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", Convert.ToInt32(wSifOe)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", Convert.ToInt32(wSifNar)))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar", Convert.ToInt32(wBrojNar)))
                ' The date, customer and article-range parameters are passed as DBNull; only the
                ' order key is given.
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nar_Od", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Nar_Do", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", DBNull.Value))
                .Parameters.Add(New SqlClient.SqlParameter("@Podred", "S"))
                .Parameters.Add(New SqlClient.SqlParameter("@KoiNar", "S"))


                dr = .ExecuteReader

                Do While dr.Read
                    ' wUlo is the last filled index, starting at -1, so each row read grows the
                    ' array by one element with ReDim Preserve.
                    wUlo = wUlo + 1
                    ReDim Preserve acArtKolic(wUlo)
                    I = wUlo
                    acArtKolic(I).Sifra_Art = Konv.ObjVoStr(dr("Sifra_Art"))
                    ' The quantity is KolicReal plus KolicOdZal, so a row with 4 and 1.5 gives
                    ' 5.5.
                    acArtKolic(I).Kolic = Konv.ObjVoDec(dr("KolicReal")) + _
                    Konv.ObjVoDec(dr("KolicOdZal"))

                Loop

                dr.Close()
                wUspesno = True
            End With

        Catch ex As Exception
            ' dr.Close has its own Try because dr is Nothing when ExecuteReader itself failed.
            ' Rows read before an exception stay in acArtKolic.
            Try
                dr.Close()
            Catch ex1 As Exception
            End Try
            wUspesno = False
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try

        Return wUspesno

    End Function

    ''' <summary>
    ''' Reads the quantity for one article on one order through SP_Najdi_NarId_Art. wKolic stays 0
    ''' unless the procedure returns zero.
    ''' </summary>
    Public Shared Function DajKolicPoNarIdArt(ByVal wNarId As Integer, ByVal wSifArt As String, _
                                          ByRef wKolic As Decimal) As Boolean

        Dim cm As SqlClient.SqlCommand
        Dim KomTxt As String
        Dim wUspesno As Boolean

        wUspesno = False
        wKolic = 0
        cm = New SqlClient.SqlCommand
        KomTxt = "SP_Najdi_NarId_Art"

        Try
            With cm
                .CommandType = CommandType.StoredProcedure
                .CommandText = KomTxt
                .Connection = cn

                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@NarID", wNarId))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", wSifArt))

                .Parameters.Add(New SqlClient.SqlParameter("@Kolic", SqlDbType.Decimal)).Direction = ParameterDirection.Output
                ' Scale 4 lets the decimal output keep four fractional digits; with the default
                ' scale of zero, the fractional part of a value such as 2.5 would be lost.
                .Parameters("@Kolic").Scale = 4
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int)).Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()

                If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                    wUspesno = True
                Else
                    wUspesno = False
                End If

                If wUspesno Then
                    wKolic = Konv.ObjVoDec(cm.Parameters("@Kolic").Value)
                End If
            End With
        Catch ex As Exception
            wUspesno = False
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try

        Return wUspesno
    End Function

End Class
