' Carries out the realization of customer orders against a stored document, and provides price
' lookups and small stored-procedure wrappers on the shared connection `cn`. NaracKontraStavPoDokr
' loads an existing order and copies it under a code raised by 100 and a fresh number. It fills
' the copy's items from the document's matching articles and saves it. It then records realized
' quantities on the original order through StaviRealStaNarac, which calls StaviReal_1_StaNarac per
' item and StaviRealSoglasnoStaNarac once for the whole order. All of this runs in one
' transaction, either the caller's or one begun here. Most wrappers treat a stored-procedure
' return status of 0 as success.
Imports System.Data.SqlClient
Imports WTrgP.FindF


Partial Public Class UnvMater


    ''' <summary>
    ''' Returns True only when the save and both realization steps succeed. When VoSqlTrans is
    ''' Nothing it begins, commits or rolls back its own transaction. When a transaction is passed
    ''' in, it never commits or rolls back and leaves that to the caller, even on failure.
    ''' wNacinZatv decides how items are carried over: "D" and "C" have special handling below, and
    ''' any other value keeps only the matched items.
    ''' </summary>
    Public Shared Function NaracKontraStavPoDokr(ByVal MojDokr As BazaDokr, _
    ByVal wOe As String, ByVal wSifNar As String, ByVal wBrojNar As String, _
    ByVal VoSqlTrans As SqlTransaction, ByVal wNacinZatv As String) As Boolean
        Dim greska As Greski
        Dim AutoSqlTrans As SqlTransaction

        Dim MojNar As New BazaNaracki()
        ' The existing order is loaded first. If the load fails, the function returns False before
        ' any transaction is begun.
        If Not MojNar.Podigni(wOe, wSifNar, wBrojNar, PodigniOpcii.Postoecki, greska) Then Return False

        ' The loaded order's state is set to DefiniranNov before its code and number are replaced.
        ' The object saved below is therefore the copy with the new key, not the loaded original.
        MojNar.PostaviSostojbaKogaVekeMoras(SostDataObj.DefiniranNov)

        Dim wNovBroj As String
        Dim wNovSifNar As String
        ' The new order code is the original code plus 100, so code "5" becomes "105".
        wNovSifNar = (100 + Konv.TxtVoInt(wSifNar)).ToString
        MojNar.PostaviNarAkoMoras(wNovSifNar)

        ' SledenBroj is read only after the new code has been applied to the order.
        wNovBroj = MojNar.SledenBroj

        MojNar.PostaviBrNarAkoMoras(wNovBroj)

        Dim wStavkiDB As StaNaracki()
        ' nZal starts at -1, and ReDim to -1 gives an empty array. Each kept item grows the array
        ' by one through ReDim Preserve, and nZal always holds its upper bound.
        Dim nZal As Integer = -1
        ReDim wStavkiDB(nZal)
        Dim NaluciDB As Boolean
        Dim wSifArt As String
        Dim UBNarac As Integer = -1
        Dim UBDokr As Integer = -1
        ' A missing item array leaves its bound at -1, so the matching loops below simply do not
        ' run.
        If MojNar.Stavki IsNot Nothing Then UBNarac = UBound(MojNar.Stavki)
        If MojDokr.Stavki IsNot Nothing Then UBDokr = UBound(MojDokr.Stavki)
        Dim wKol As Decimal
        ' For each order item, the document's items are scanned in order. The first one with the
        ' same article code wins because of Exit For, so a repeated article in the document
        ' contributes only its first quantity. Only the document's code is trimmed before the
        ' comparison.
        For nBrDB As Integer = 0 To UBNarac
            wSifArt = MojNar.Stavki(nBrDB).STSifra_Art.ToString
            'prv se bara vo maticen zapis ima li ja stavkata
            NaluciDB = False
            For nBrMat As Integer = 0 To UBDokr
                If MojDokr.Stavki(nBrMat).STSifra_Art.Trim = wSifArt Then
                    nZal += 1
                    ReDim Preserve wStavkiDB(nZal)
                    wKol = MojDokr.Stavki(nBrMat).STKolic
                    ' The kept item comes from the order. STTempKolic then takes the document's
                    ' quantity, which is later sent as the realized quantity.
                    wStavkiDB(nZal) = MojNar.Stavki(nBrDB)
                    wStavkiDB(nZal).STTempKolic = wKol
                    ' With "D", the new order's quantity is replaced by the document's. For
                    ' example, order quantity 10 and document quantity 7 gives an item of 7 with
                    ' temp 7. In the other modes the item keeps 10 with temp 7.
                    If wNacinZatv = "D" Then wStavkiDB(nZal).STKolic = wKol

                    NaluciDB = True
                    Exit For
                End If
            Next nBrMat

            ' An order item with no match in the document is kept only in mode "C", and then its
            ' realized quantity is 0. In every other mode it is left out of the new order and gets
            ' no realization write.
            If Not NaluciDB Then
                If wNacinZatv = "C" Then
                    nZal += 1
                    ReDim Preserve wStavkiDB(nZal)
                    wStavkiDB(nZal) = MojNar.Stavki(nBrDB)
                    wStavkiDB(nZal).STTempKolic = 0
                End If
            End If
        Next nBrDB
        ' The new order's items become exactly the kept list. The same array is passed below to
        ' write realized quantities against the original order.
        MojNar.Stavki = wStavkiDB

        'presmetka na zbirovi
        MojNar.NajdiSmestiZbirovi(MojNar.DanDokCena, MojNar.DanDokCena, "")

        ' IsTrans is True only while this function owns an open transaction. Every rollback and
        ' commit is guarded by it, so a caller's transaction is never ended here. It is reset
        ' after each end so the Catch block cannot roll back a second time.
        Dim IsTrans As Boolean

        Try
            'zapis vo bazata za narackata
            If VoSqlTrans Is Nothing Then
                AutoSqlTrans = cn.BeginTransaction
                IsTrans = True
            Else
                AutoSqlTrans = VoSqlTrans
            End If

            ' The new order is saved first. Only after that do the realization writes run, inside
            ' the same transaction.
            If Not MojNar.Zacuvaj(greska, AutoSqlTrans) Then
                If IsTrans Then
                    AutoSqlTrans.Rollback()
                    IsTrans = False
                End If
                Return False
            End If


            ' StaviNaracReal receives the new order's key, read back from MojNar after saving.
            ' StaviRealStaNarac below receives the original order's key (wOe, wSifNar, wBrojNar)
            ' and an empty realization flag, which is sent as NULL.
            If Not StaviNaracReal(MojNar.Sifra_oe, MojNar.Sifra_Nar, MojNar.Broj_Nar, AutoSqlTrans) Then
                If IsTrans Then
                    AutoSqlTrans.Rollback()
                    IsTrans = False
                End If
                Return False
            End If

            'zapis na stavkite vo Stanarac
            If Not StaviRealStaNarac(wOe, wSifNar, wBrojNar, "", wStavkiDB, AutoSqlTrans) Then
                If IsTrans Then
                    AutoSqlTrans.Rollback()
                    IsTrans = False
                End If
                Return False
            End If

            If IsTrans Then
                'kraj na transakcijata
                AutoSqlTrans.Commit()
                IsTrans = False
            End If

            Return True

        Catch ex As Exception
            ' Any exception is swallowed. The transaction is rolled back only if it was begun
            ' here, and execution falls through to Return False. A caller's transaction stays open
            ' for the caller to handle.
            If IsTrans Then
                AutoSqlTrans.Rollback()
                IsTrans = False
            End If
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Stops at the first item whose write fails and returns False. Earlier writes are not undone
    ''' here, so undoing them depends on the surrounding transaction. A zero-length array skips the
    ''' item loop and runs only the order-level procedure, while Nothing returns False at once.
    ''' wStaviReal is applied to every item.
    ''' </summary>
    Public Shared Function StaviRealStaNarac(ByVal wOe As String, _
    ByVal wSifNar As String, ByVal wBrojNar As String, _
    ByVal wStaviReal As String, ByVal StaNar() As StaNaracki, _
    ByVal VoSqlTrans As SqlTransaction) As Boolean

        If StaNar Is Nothing Then Return False

        Dim UBStaNar As Integer = UBound(StaNar)
        For i As Integer = 0 To UBStaNar
            If Not StaviReal_1_StaNarac(wOe, _
            wSifNar, wBrojNar, wStaviReal, StaNar(i).STSifra_Art, _
            StaNar(i).STTempKolic, VoSqlTrans) Then
                Return False
            End If
        Next i

        ' After all items are written, SP_RealSoglStaNarac runs once for the whole order. Its
        ' status decides the final result.
        If Not StaviRealSoglasnoStaNarac(wOe, _
            wSifNar, wBrojNar, VoSqlTrans) Then
            Return False
        End If

        Return True

    End Function

    Public Shared Function StaviReal_1_StaNarac(ByVal wOe As String, _
    ByVal wSifNar As String, ByVal wBrojNar As String, _
    ByVal wStaviReal As String, ByVal wSifArt As String, _
    ByVal wKolic As Decimal, ByVal VoSqlTrans As SqlTransaction) As Boolean

        Dim Realizirana As Boolean = False
        Dim Zapis As New SqlClient.SqlCommand
        Const cmdText As String = "SP_RealStaNarac"

        Try
            With Zapis
                .CommandType = CommandType.StoredProcedure
                .CommandText = cmdText
                .Connection = cn
                If VoSqlTrans IsNot Nothing Then .Transaction = VoSqlTrans

                .Parameters.Clear()

                .Parameters.Add(New SqlClient.SqlParameter("@sifra_oe", wOe))
                .Parameters.Add(New SqlClient.SqlParameter("@sifra_nar", wSifNar))
                .Parameters.Add(New SqlClient.SqlParameter("@broj_nar", wBrojNar))
                .Parameters.Add(New SqlClient.SqlParameter("@sifra_art", wSifArt))
                If wStaviReal.Trim = "" Then
                    .Parameters.Add(New SqlClient.SqlParameter("@realiziran", DBNull.Value))
                Else
                    .Parameters.Add(New SqlClient.SqlParameter("@realiziran", wStaviReal))
                End If
                .Parameters.Add(New SqlClient.SqlParameter("@realiz_kolic", wKolic))
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                ' ReturnValue direction reads the procedure's RETURN status, not an output
                ' parameter. 0 is the only value treated as success.
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()

                Dim GreskaBroj As Integer = Convert.ToInt32(.Parameters("@Greska").Value)

                If GreskaBroj = 0 Then
                    Realizirana = True
                Else
                    Realizirana = False
                End If
            End With
        Catch ex As Exception
            Realizirana = False
        End Try

        Return Realizirana

    End Function

    ''' <summary>
    ''' Same status handling as StaviReal_1_StaNarac, but with order-level keys only, without an
    ''' article or a quantity.
    ''' </summary>
    Public Shared Function StaviRealSoglasnoStaNarac(ByVal wOe As String, _
    ByVal wSifNar As String, ByVal wBrojNar As String, _
    ByVal VoSqlTrans As SqlTransaction) As Boolean

        Dim Realizirana As Boolean = False

        Dim Zapis As New SqlClient.SqlCommand
        Const cmdText As String = "SP_RealSoglStaNarac"

        Try
            With Zapis
                .CommandType = CommandType.StoredProcedure
                .CommandText = cmdText
                .Connection = cn
                If VoSqlTrans IsNot Nothing Then .Transaction = VoSqlTrans

                .Parameters.Clear()

                .Parameters.Add(New SqlClient.SqlParameter("@sifra_oe", wOe))
                .Parameters.Add(New SqlClient.SqlParameter("@sifra_nar", wSifNar))
                .Parameters.Add(New SqlClient.SqlParameter("@broj_nar", wBrojNar))

                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()

                Dim GreskaBroj As Integer = Convert.ToInt32(.Parameters("@Greska").Value)

                If GreskaBroj = 0 Then
                    Realizirana = True
                Else
                    Realizirana = False
                End If
            End With
        Catch ex As Exception
            Realizirana = False
        End Try

        Return Realizirana

    End Function

    ''' <summary>
    ''' Decides whether an order counts as fully realized from its header realization flag and
    ''' closing mode. "D" is True in any mode. In mode "C", "S" and "P" are also True. In mode "E",
    ''' only "S" is added. For example, header "P" in mode "E" gives False.
    ''' </summary>
    Public Shared Function NarCelaRealDali(ByVal wGlavaReal As String, _
    ByVal wNacinZatv As String) As Boolean
        'ova se odnesuva na celosno realizirana narcka
        If wGlavaReal = "D" Then Return True

        If wNacinZatv = "C" Then
            If wGlavaReal = "S" OrElse wGlavaReal = "P" Then Return True
        End If

        If wNacinZatv = "E" AndAlso wGlavaReal = "S" Then Return True

        Return False

    End Function

    ''' <summary>
    ''' Convenience overload that passes a discount of 0 and a local flag for the two extra ByRef
    ''' outputs. Their returned values are discarded.
    ''' </summary>
    Public Shared Function CenaTendNajdi(ByVal wSifArt As String, ByVal wSifKup As String, _
    ByVal wDatum As Date, ByRef wRabat As Decimal, ByRef OdSpecCena As Boolean, _
    ByRef wAktiven As String, ByRef wSifraVal As String) As Decimal
        Dim NaoFGr As Boolean = False
        Return CenaTendNajdi(wSifArt, wSifKup, wDatum, wRabat, OdSpecCena, _
         wAktiven, wSifraVal, 0, NaoFGr)
    End Function

    ''' <summary>
    ''' Returns the article's price for the buyer from SP_PodigniCenovnik and fills the discount,
    ''' active flag and currency by reference. On a non-zero status or an exception it returns 0.
    ''' wSifraVal is then "" and wNajdovZapis is False, because both are set at the start, while
    ''' wRabat and wAktiven are not assigned. An exception also shows a message box.
    ''' </summary>
    Public Shared Function CenaTendNajdi(ByVal wSifArt As String, ByVal wSifKup As String, _
    ByVal wDatum As Date, ByRef wRabat As Decimal, ByRef OdSpecCena As Boolean, _
    ByRef wAktiven As String, ByRef wSifraVal As String, ByRef wPopustGot As Decimal, _
    ByRef wNajdovZapis As Boolean) As Decimal
        Dim cena As Decimal = 0
        wSifraVal = ""
        wNajdovZapis = False
        Dim Zapis As New SqlClient.SqlCommand
        Const cmdText As String = "SP_PodigniCenovnik"
        Dim Uspesno As Boolean
        Dim datSieve As Date
        Dim wKrajDat As Date
        Dim NadenaVo As String

        OdSpecCena = False

        Dim DanCenaCen As String = ""
        Dim DanCenaCenIznos As Decimal = 0

        Dim wSpeCena As Decimal

        Try
            With Zapis
                .CommandType = CommandType.StoredProcedure
                .CommandText = cmdText
                .Connection = cn
                .Parameters.Clear()


                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", wSifKup))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", wSifArt))

                ' Scale sets the decimal places of each decimal output. Prices come back with 5
                ' places, and discounts with 2.
                .Parameters.Add(New SqlClient.SqlParameter("@cena", SqlDbType.Decimal))
                .Parameters("@cena").Direction = ParameterDirection.Output
                .Parameters("@cena").Scale = 5

                .Parameters.Add(New SqlClient.SqlParameter("@Popust", SqlDbType.Decimal))
                .Parameters("@Popust").Direction = ParameterDirection.Output
                .Parameters("@Popust").Scale = 2

                .Parameters.Add(New SqlClient.SqlParameter("@SpeCena", SqlDbType.Decimal))
                .Parameters("@SpeCena").Direction = ParameterDirection.Output
                .Parameters("@SpeCena").Scale = 5

                .Parameters.Add(New SqlClient.SqlParameter("@PocDatum", SqlDbType.DateTime))
                .Parameters("@PocDatum").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@KrajDatum", SqlDbType.DateTime))
                .Parameters("@KrajDatum").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@Aktiven", SqlDbType.Char, 1))
                .Parameters("@Aktiven").Direction = ParameterDirection.Output

                .Parameters.Add(New SqlClient.SqlParameter("@SImeVal", SqlDbType.Char, 3))
                .Parameters("@SImeVal").Direction = ParameterDirection.Output

                'PopustGot
                .Parameters.Add(New SqlClient.SqlParameter("@PopustGot", SqlDbType.Decimal))
                .Parameters("@PopustGot").Direction = ParameterDirection.Output
                .Parameters("@PopustGot").Scale = 2

                'Sifra_Art_Cen
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Cen", SqlDbType.VarChar, 20))
                .Parameters("@Sifra_Art_Cen").Direction = ParameterDirection.Output

                'Danocen cenovnik 
                .Parameters.Add(New SqlClient.SqlParameter("@DanCeni", SqlDbType.VarChar, 1))
                .Parameters("@DanCeni").Direction = ParameterDirection.Output

                .Parameters.Add(New SqlClient.SqlParameter("@ProcOsn", SqlDbType.Decimal))
                .Parameters("@ProcOsn").Direction = ParameterDirection.Output
                .Parameters("@ProcOsn").Scale = 3

                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()

                Dim GreskaBroj As Integer = Convert.ToInt32(.Parameters("@Greska").Value)

                If GreskaBroj = 0 Then
                    Uspesno = True
                Else
                    Uspesno = False
                End If

                If Uspesno Then
                    cena = Konv.ObjVoDec(Zapis.Parameters("@cena").Value)
                    wSpeCena = Konv.ObjVoDec(Zapis.Parameters("@SpeCena").Value)
                    datSieve = Konv.ObjVoDate(Zapis.Parameters("@PocDatum").Value)
                    wKrajDat = Konv.ObjVoDate(Zapis.Parameters("@KrajDatum").Value)
                    wAktiven = Konv.ObjVoStr(Zapis.Parameters("@Aktiven").Value)

                    ' The special price replaces the list price only when it is positive and
                    ' wDatum lies inside the returned window, with both ends inclusive. For
                    ' example, list 100 and special 90 with the date inside the window returns 90
                    ' and sets OdSpecCena. This happens before the tax markup, so the markup also
                    ' applies to a special price.
                    If wSpeCena > 0 AndAlso wDatum >= datSieve AndAlso wDatum <= wKrajDat Then
                        cena = wSpeCena
                        OdSpecCena = True
                    End If

                    ' The markup applies only when the DanCenaVoCenovnik setting is "D" and the
                    ' price-list row's DanCeni flag is not "D". It is skipped when the price
                    ' list's currency is non-blank and differs from the SifraDenar setting. For
                    ' example, price 100 with ProcOsn 18 becomes 100 × 1.18 = 118.
                    If TekParam.DanCenaVoCenovnik = "D" Then
                        DanCenaCen = Konv.ObjVoStr(Zapis.Parameters("@DanCeni").Value)
                        DanCenaCenIznos = Konv.ObjVoDec(Zapis.Parameters("@ProcOsn").Value)

                        'Mora da se proveri dali treba da se najde DDV vo cenovnik 
                        If DanCenaCen <> "D" Then

                            Dim NajdiDDVcen As Boolean
                            Dim ValCenov As String

                            NajdiDDVcen = True
                            ValCenov = Konv.ObjVoStr(Zapis.Parameters("@SImeVal").Value).Trim

                            If ValCenov <> "" Then
                                Dim ValTekPar As String
                                ValTekPar = TekParam.ZemiStr("SifraDenar").Trim
                                If ValCenov <> ValTekPar Then
                                    NajdiDDVcen = False
                                End If
                            End If

                            If NajdiDDVcen Then

                                cena = cena * (1 + DanCenaCenIznos / 100)
                                wSpeCena = wSpeCena * (1 + DanCenaCenIznos / 100)

                            End If

                        End If

                    End If

                    wRabat = Konv.ObjVoDec(Zapis.Parameters("@Popust").Value)

                    ' An article marked inactive returns price 0 and discount 0. This overrides
                    ' any special price or markup applied above.
                    If wAktiven = "N" Then
                        'da nema cena ako ne e aktiven artikal
                        cena = 0
                        wRabat = 0
                    End If

                    wSifraVal = Konv.ObjVoStr(Zapis.Parameters("@SImeVal").Value)
                    wPopustGot = Konv.ObjVoDec(Zapis.Parameters("@PopustGot").Value)

                    ' wNajdovZapis reports whether the procedure returned a non-blank price-list
                    ' article code.
                    NadenaVo = Konv.ObjVoStr(Zapis.Parameters("@Sifra_Art_Cen").Value).Trim
                    If NadenaVo <> "" Then
                        wNajdovZapis = True
                    Else
                        wNajdovZapis = False
                    End If
                End If
            End With
        Catch ex As Exception
            Uspesno = False
            MessageBox.Show(ex.GetBaseException.ToString() + " " + ex.Message)
        End Try

        Return cena


    End Function


    ''' <summary>
    ''' Shows a two-option choice. It returns Da only when Izbor.OpciiOpt returns True and the
    ''' chosen index read back from OpcBroj(0) is 1, the second option. Cancelling, or choosing the
    ''' first option, leaves the preset Ne.
    ''' </summary>
    Public Shared Function PrasajDaliPoStilovi() As DaNe
        PrasajDaliPoStilovi = DaNe.Ne
        Dim OpcStr() As String
        Dim OpcBroj() As Integer
        Dim IzbOp As Integer
        ReDim OpcBroj(0)
        OpcBroj(0) = 0
        ReDim OpcStr(1)
        OpcStr(0) = resTek.GetStrRob("p-standardno") 'Standardno
        OpcStr(1) = resTek.GetStrRob("p-po_stilovi") 'Po stilovi
        If Izbor.OpciiOpt("prazen", OpcStr, OpcBroj) Then
            IzbOp = OpcBroj(0)
            Select Case IzbOp
                Case 1
                    PrasajDaliPoStilovi = DaNe.Da
                    Exit Function
            End Select
        End If
    End Function

    ''' <summary>
    ''' Runs SP_PostaviNabcenaUsl for one document, with a 30-second timeout and the transaction if
    ''' one is given. It returns True only for return status 0. Unlike the other wrappers it has no
    ''' Try, so database exceptions reach the caller.
    ''' </summary>
    Public Shared Function UslugiNabceniStaviNa0(ByVal wDokrID As Integer, ByVal sqlTrans As SqlClient.SqlTransaction) As Boolean
        Dim cmd As New SqlClient.SqlCommand
        Dim ProcName As String = "SP_PostaviNabcenaUsl"
        With cmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = ProcName
            .Connection = cn
            .CommandTimeout = 30

            If sqlTrans IsNot Nothing Then
                .Transaction = sqlTrans
            End If

            .Parameters.Clear()

            .Parameters.Add(New SqlClient.SqlParameter("@dokrid", wDokrID))

            .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

            .ExecuteNonQuery()

            Dim GreskaBroj As Integer = Convert.ToInt32(.Parameters("@Greska").Value)

            If GreskaBroj = 0 Then
                Return True
            Else
                Return False
            End If

        End With
    End Function

    Public Shared Function NajdiPoslNar(ByVal wSifOe As String, ByVal wSifNar As String) As Integer
        Dim Uspesno As Boolean
        Dim Zapis As New SqlClient.SqlCommand
        Const ProcName As String = "SP_NajdiPoslNar"
        Dim wBroj As Integer = 0

        If wSifOe.Trim = "" OrElse wSifNar.Trim = "" Then Return 0

        Try
            With Zapis
                .CommandType = CommandType.StoredProcedure
                .CommandText = ProcName
                .Connection = cn
                .Parameters.Clear()

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", wSifOe))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", wSifNar))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar", SqlDbType.Int))
                .Parameters("@Broj_Nar").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()

                Dim GreskaBroj As Integer = Convert.ToInt32(.Parameters("@Greska").Value)

                If GreskaBroj = 0 Then
                    Uspesno = True
                Else
                    Uspesno = False
                End If

                If Uspesno Then
                    wBroj = Konv.ObjVoInt(Zapis.Parameters("@Broj_Nar").Value)
                End If
            End With
        Catch ex As Exception
            Uspesno = False
            MessageBox.Show(ex.GetBaseException.ToString() + " " + ex.Message)
        End Try

        Return wBroj

    End Function

    ''' <summary>
    ''' Loads the group and applies the price to each of its organizational units through
    ''' SmeniCenaVoSoa. The per-unit results are ignored, so True only means the group loaded with
    ''' at least one unit.
    ''' </summary>
    Public Shared Function SmeniCenaVoSoaGrOrg(ByVal wGrOrg As String, ByVal wSifArt As String, _
    ByVal NovaCena As Decimal, ByVal SoDanok As String, ByVal Datum As Date) As Boolean

        If wGrOrg.Trim = "" OrElse wSifArt.Trim = "" Then Return False

        Dim bazaSoaEd() As String
        Dim fn As New BazaGrOrg()
        With fn
            .Odnovo()
            Dim greska As Greski
            If .Podigni(wGrOrg, PodigniOpcii.Postoecki, greska) Then
                ReDim bazaSoaEd(UBound(.OrgEdinici))
                bazaSoaEd = .OrgEdinici
            Else
                bazaSoaEd = Nothing
            End If
        End With

        ' A failed group load, or a group without units, returns False before any price is
        ' changed.
        If bazaSoaEd Is Nothing OrElse UBound(bazaSoaEd) < 0 Then Return False

        For t As Integer = 0 To UBound(bazaSoaEd)
            SmeniCenaVoSoa(bazaSoaEd(t), wSifArt, NovaCena, SoDanok, Datum)
        Next t

        Return True

    End Function

    ''' <summary>
    ''' Rejects a price of 0 or less, or a blank article, without a database call. The sp_902 return
    ''' status is not read, so success means only that no exception was raised. A non-numeric unit
    ''' code makes Convert.ToInt16 throw, which is caught, shown in a box, and reported as False.
    ''' The command is not joined to any transaction.
    ''' </summary>
    Public Shared Function SmeniCenaVoSoa(ByVal wSifOe As String, ByVal wSifArt As String, _
      ByVal NovaCena As Decimal, ByVal SoDanok As String, ByVal Datum As Date) As Boolean

        Dim Uspesno As Boolean = False
        If NovaCena <= 0 OrElse wSifArt.Trim = "" Then Return Uspesno

        Try

            Dim Zapis As New SqlClient.SqlCommand
            With Zapis
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_902"
                .Parameters.Clear()

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oe", Convert.ToInt16(wSifOe)))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art", wSifArt))
                .Parameters.Add(New SqlClient.SqlParameter("@KrCena", NovaCena))
                .Parameters.Add(New SqlClient.SqlParameter("@DanKrCena", SoDanok))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok", Datum))

                .ExecuteNonQuery()
            End With
            Uspesno = True
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Return Uspesno

    End Function

    ''' <summary>
    ''' Fills the purchase prices, tariff, percentage, name and unit of measure from
    ''' SP_lanvenex_nabavni. It returns False with the ByRef values untouched when the status is
    ''' non-zero. There is no Try, so database exceptions reach the caller.
    ''' </summary>
    Public Shared Function NajdiNabcKomercSoa(ByVal wSifOe As String, ByVal wSifArt As String, _
    ByVal wBaraSoDanok As Boolean, ByRef wNabCena As Decimal, ByRef wNNabCena As Decimal, _
    ByRef wTar As String, ByRef wPosn As Decimal, ByRef wImeArt As String, _
    ByRef wEdmera As String) As Boolean

        Dim Zapis As New SqlClient.SqlCommand
        Const ProcName As String = "SP_lanvenex_nabavni"
        Dim NabCena As Decimal
        With Zapis
            .CommandType = CommandType.StoredProcedure
            .CommandText = ProcName
            .Connection = cn

            .Parameters.Clear()

            .Parameters.Add(New SqlClient.SqlParameter("@sifra_art", wSifArt))
            .Parameters.Add(New SqlClient.SqlParameter("@sifra_oe", Konv.TxtVoInt16(wSifOe)))
            .Parameters.Add(New SqlClient.SqlParameter("@imeart", SqlDbType.Char, 40))
            .Parameters("@imeart").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@edmera", SqlDbType.Char, 5))
            .Parameters("@edmera").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@procosn", SqlDbType.Decimal))
            .Parameters("@procosn").Direction = ParameterDirection.Output
            .Parameters("@procosn").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@sifra_tar", SqlDbType.Char, 3))
            .Parameters("@sifra_tar").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlClient.SqlParameter("@nabcena", SqlDbType.Decimal))
            .Parameters("@nabcena").Direction = ParameterDirection.Output
            .Parameters("@nabcena").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@nnabcena", SqlDbType.Decimal))
            .Parameters("@nnabcena").Direction = ParameterDirection.Output
            .Parameters("@nnabcena").Scale = 4
            .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

            .ExecuteNonQuery()

            Dim GreskaBroj As Integer = Convert.ToInt32(.Parameters("@Greska").Value)

            If GreskaBroj = 0 Then
                wNabCena = Konv.ObjVoDec(Zapis.Parameters("@nabcena").Value)
                wNNabCena = Konv.ObjVoDec(Zapis.Parameters("@nnabcena").Value)
                ' The local NabCena holds the @procosn percentage, the same value later put in
                ' wPosn, and is used only as the markup rate.
                NabCena = Konv.ObjVoDec(Zapis.Parameters("@procosn").Value)
                wTar = Konv.ObjVoStr(Zapis.Parameters("@sifra_tar").Value)

                wPosn = Konv.ObjVoDec(Zapis.Parameters("@procosn").Value)
                wImeArt = Konv.ObjVoStr(Zapis.Parameters("@imeart").Value)
                wEdmera = Konv.ObjVoStr(Zapis.Parameters("@edmera").Value)

                ' When prices with tax are requested, both prices are raised by that percentage.
                ' For example, purchase price 50 with @procosn 18 becomes 59.
                If wBaraSoDanok Then
                    wNabCena = wNabCena * (1 + NabCena / 100)
                    wNNabCena = wNNabCena * (1 + NabCena / 100)
                End If

                NajdiNabcKomercSoa = True
            Else
                NajdiNabcKomercSoa = False
            End If
        End With


    End Function

    ''' <summary>
    ''' Maps the first character of wKoiCeni to a fixed-price kind: 7, 0, 8, 9, 1, 2 and 3 each have
    ''' a case. Any other value, including 4 to 6, falls back to DogCena. For example, "8" gives
    ''' NabCena. An empty string throws from Substring.
    ''' </summary>
    Public Shared Function NajdiFixOpc(ByVal wKoiCeni As String) As FiksniCeni

        Dim Opc As Integer = Konv.TxtVoInt(wKoiCeni.Substring(0, 1))
        Select Case Opc
            Case 7
                Return FiksniCeni.SpeCena
            Case 0
                Return FiksniCeni.KatalSoa
            Case 8
                Return FiksniCeni.NabCena
            Case 9
                Return FiksniCeni.Fakturna
            Case 1
                Return FiksniCeni.DogCena
            Case 2
                Return FiksniCeni.MalCena
            Case 3
                Return FiksniCeni.GotCena
            Case Else
                Return FiksniCeni.DogCena
        End Select
    End Function


End Class
