' Wraps stored procedures run on the shared connection cn and adds a few pure helpers for price
' and form handling. The procedures cover last purchase prices, catalogue purchase prices,
' document price repair, price configuration, article location and subgroup, and order
' realization. Most wrappers follow one pattern: build a fresh SqlCommand, add inputs, declare
' outputs, and capture the procedure's RETURN status as @Greska. Outputs are copied to the caller
' only when that status is 0. Only SrediNabCeniPoDok, StaviNaracReal and NaracKontraStav take a
' transaction. NaracKontraStav chains object saves with StaviNaracReal, and NapraviStaNeReal
' compares ordered quantities against document items in memory.
Imports System.Data.SqlClient
Imports System.Data.SqlDbType


Partial Public Class UnvMater

    ''' <summary>
    ''' Gets the last purchase price of an article up to Datum_Do, both with and without VAT, plus
    ''' the supplier code. Returns True only when the procedure returns 0. There is no Try, so a
    ''' database exception reaches the caller.
    ''' </summary>
    Public Shared Function PresmPoslNabCena(ByVal wSifArt As String, ByVal Datum_Do As Date, _
                                      ByRef wCenaBruto As Decimal, ByRef wCenaNeto As Decimal, _
                                      ByRef wDobavuvac As String) As Boolean
        Dim sqlKomPresm As New SqlCommand
        Dim sqlCommandTxt As String = "SP_PoslNabCenaZaArt"


        With sqlKomPresm
            .CommandType = CommandType.StoredProcedure
            .CommandText = sqlCommandTxt

            .Connection = cn
            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
            ' The organisational-unit and document-type filters are sent only when the current
            ' settings hold text. When a setting is empty the parameter is left out, and the
            ' procedure runs without that filter value.
            If TekParam.OeZaNabCeni <> "" Then
                .Parameters.Add(New SqlParameter("@OrgEdZaNabCeni", Konv.TxtVoInt16(TekParam.OeZaNabCeni)))
            End If

            If TekParam.DokZaNabCeni <> "" Then
                .Parameters.Add(New SqlParameter("@TipDokPriem", Konv.TxtVoInt16(TekParam.DokZaNabCeni)))
            End If

            .Parameters.Add(New SqlParameter("@Datum_Do", Datum_Do))
            .Parameters.Add(New SqlParameter("@sifra_kup", SqlDbType.Char, 14))
            .Parameters("@sifra_kup").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@CenaSoDDV", SqlDbType.Decimal))
            .Parameters("@CenaSoDDV").Direction = ParameterDirection.Output
            ' A scale of 4 keeps four decimal places in the returned price. The same applies to
            ' the net price below.
            .Parameters("@CenaSoDDV").Scale = 4
            .Parameters.Add(New SqlParameter("@CenaBezDDV", SqlDbType.Decimal))
            .Parameters("@CenaBezDDV").Direction = ParameterDirection.Output
            .Parameters("@CenaBezDDV").Scale = 4
            .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
            ' @Greska is only the collection key for the procedure's RETURN value. Zero is treated
            ' as success everywhere in this class.
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            .ExecuteNonQuery()

            ' On a non-zero status the three ByRef arguments keep whatever values the caller
            ' passed in.
            If CInt(.Parameters("@Greska").Value) = 0 Then
                wCenaBruto = Konv.ObjVoDec(sqlKomPresm.Parameters("@CenaSoDDV").Value)
                wCenaNeto = Konv.ObjVoDec(sqlKomPresm.Parameters("@CenaBezDDV").Value)
                wDobavuvac = Konv.ObjVoStr(sqlKomPresm.Parameters("@sifra_kup").Value)
                PresmPoslNabCena = True
            Else
                PresmPoslNabCena = False
            End If
        End With
    End Function


    ''' <summary>
    ''' Same pattern as PresmPoslNabCena, but takes the purchase prices stored on the article
    ''' catalogue instead of from receipts. It needs no date, unit or supplier.
    ''' </summary>
    Public Shared Function DajNabCenaOdKatArt(ByVal wSifArt As String, _
                                    ByRef wCenaBruto As Decimal, ByRef wCenaNeto As Decimal) As Boolean

        Dim sqlKomPresm As New SqlCommand
        Dim sqlCommandTxt As String = "SP_NabCenaOdKatArt"

        With sqlKomPresm
            .CommandType = CommandType.StoredProcedure
            .CommandText = sqlCommandTxt

            .Connection = cn
            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
            .Parameters.Add(New SqlParameter("@NabCenaSoDDV", SqlDbType.Decimal))
            .Parameters("@NabCenaSoDDV").Direction = ParameterDirection.Output
            .Parameters("@NabCenaSoDDV").Scale = 4
            .Parameters.Add(New SqlParameter("@NabCenaBezDDV", SqlDbType.Decimal))
            .Parameters("@NabCenaBezDDV").Direction = ParameterDirection.Output
            .Parameters("@NabCenaBezDDV").Scale = 4
            .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            .ExecuteNonQuery()

            If CInt(.Parameters("@Greska").Value) = 0 Then
                wCenaBruto = Konv.ObjVoDec(sqlKomPresm.Parameters("@NabCenaSoDDV").Value)
                wCenaNeto = Konv.ObjVoDec(sqlKomPresm.Parameters("@NabCenaBezDDV").Value)
                DajNabCenaOdKatArt = True
            Else
                DajNabCenaOdKatArt = False
            End If
        End With
    End Function

    ''' <summary>
    ''' Runs the procedure that recalculates purchase prices for one document, identified by
    ''' wDokrID. The result is True only on a zero return status.
    ''' </summary>
    Public Shared Function SrediNabCeniPoDok(ByVal wDokrID As Integer, ByVal sqlTrans As SqlTransaction) As Boolean

        Dim sqlKomPresm As New SqlCommand
        Dim sqlCommandTxt As String = "SP_SrediNabCeniPoDok"

        With sqlKomPresm
            .CommandType = CommandType.StoredProcedure
            .CommandText = sqlCommandTxt

            .Connection = cn
            ' 500 seconds allows for a long recalculation. A command left at the default timeout
            ' would be cancelled sooner on large documents.
            .CommandTimeout = 500
            ' When the caller has opened a transaction on cn, the command must be enlisted in it.
            ' Otherwise SqlClient refuses to execute it, so pass the transaction whenever one is
            ' active.
            If Not sqlTrans Is Nothing Then
                .Transaction = sqlTrans
            End If

            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@dokrid", wDokrID))
            .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            .ExecuteNonQuery()

            If CInt(.Parameters("@Greska").Value) = 0 Then
                SrediNabCeniPoDok = True
            Else
                SrediNabCeniPoDok = False
            End If
        End With
    End Function

    ''' <summary>
    ''' Looks up which price columns (retail and the M variant) apply to a document type, unit and
    ''' partner. It also returns three single-character permission flags. All five ByRef values are
    ''' filled whenever the procedure returns 0, even when the function then returns False.
    ''' </summary>
    Public Shared Function DajKoiCeniIMoze(ByVal wSifDok As String, ByVal wSifOe As String, _
                                           ByVal wSifPrim As String, ByRef wKojaCena As String, _
                                           ByRef wKojaCenaM As String, _
                                           ByRef wDaliMoze As String, _
                                           ByRef wVleziCena As String, _
                                           ByRef wVleziCenaM As String) As Boolean

        Dim sqlKomPresm As SqlCommand
        Dim sqlCommandTxt As String
        Dim wWSifOe, wSifDokNum, wSifPrimNum As Integer

        ' Blank codes become 0 rather than going through the text-to-integer conversion. The
        ' procedure therefore receives 0 for an unspecified document, unit or partner.
        If wSifOe.Trim = "" Then
            wWSifOe = 0
        Else
            wWSifOe = Konv.TxtVoInt(wSifOe)
        End If

        If wSifDok.Trim = "" Then
            wSifDokNum = 0
        Else
            wSifDokNum = Konv.TxtVoInt(wSifDok)
        End If


        If wSifPrim.Trim = "" Then
            wSifPrimNum = 0
        Else
            wSifPrimNum = Konv.TxtVoInt(wSifPrim)
        End If


        sqlKomPresm = New SqlCommand
        sqlCommandTxt = "SP_NajdiKonfCeni"

        With sqlKomPresm
            .CommandType = CommandType.StoredProcedure
            .CommandText = sqlCommandTxt

            .Connection = cn
            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@sifra_dok", wSifDokNum))
            .Parameters.Add(New SqlParameter("@sifra_oe", wWSifOe))
            .Parameters.Add(New SqlParameter("@sifra_prim", wSifPrimNum))
            .Parameters.Add(New SqlParameter("@KojaCena", SqlDbType.VarChar, 50))
            .Parameters("@KojaCena").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@KojaCenaM", SqlDbType.VarChar, 50))
            .Parameters("@KojaCenaM").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@DaliMoze", SqlDbType.VarChar, 1))
            .Parameters("@DaliMoze").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@VleziCena", SqlDbType.VarChar, 1))
            .Parameters("@VleziCena").Direction = ParameterDirection.Output
            .Parameters.Add(New SqlParameter("@VleziCena1", SqlDbType.VarChar, 1))
            .Parameters("@VleziCena1").Direction = ParameterDirection.Output

            .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            .ExecuteNonQuery()

            If CInt(.Parameters("@Greska").Value) = 0 Then
                wDaliMoze = Konv.ObjVoStr(sqlKomPresm.Parameters("@DaliMoze").Value)
                wKojaCena = Konv.ObjVoStr(sqlKomPresm.Parameters("@KojaCena").Value)
                wKojaCenaM = Konv.ObjVoStr(sqlKomPresm.Parameters("@KojaCenaM").Value)
                wVleziCena = Konv.ObjVoStr(sqlKomPresm.Parameters("@VleziCena").Value)
                wVleziCenaM = Konv.ObjVoStr(sqlKomPresm.Parameters("@VleziCena1").Value)
                ' False means nothing is configured: both price columns are blank and no flag is
                ' "N". For example, KojaCena "", KojaCenaM "", DaliMoze "" and both Vlezi flags
                ' "D" give False. Changing DaliMoze to "N" gives True. The flags are compared
                ' exactly, without trimming.
                If wKojaCena.Trim = "" AndAlso wKojaCenaM.Trim = "" AndAlso wDaliMoze <> "N" AndAlso _
                        wVleziCena <> "N" AndAlso wVleziCenaM <> "N" Then
                    DajKoiCeniIMoze = False
                Else
                    DajKoiCeniIMoze = True
                End If
            Else
                DajKoiCeniIMoze = False
            End If
        End With
    End Function

    ''' <summary>
    ''' Maps a three-letter form code to a TipObrazec value. Every branch assigns, so the opening
    ''' assignment never survives. The match is case-sensitive: "fak" or an unknown code yields
    ''' PList, not Faktura.
    ''' </summary>
    Public Shared Function ObrazecVoKod(ByVal wBaraObrazec As String) As TipObrazec
        ObrazecVoKod = TipObrazec.Priemnica
        If wBaraObrazec = "FAK" Then
            ObrazecVoKod = TipObrazec.Faktura
        ElseIf wBaraObrazec = "PLT" Then
            ObrazecVoKod = TipObrazec.PLT
        ElseIf wBaraObrazec = "PRI" Then
            ObrazecVoKod = TipObrazec.Priemnica
        ElseIf wBaraObrazec = "ISP" Then
            ObrazecVoKod = TipObrazec.IspratnicaSoVrednost
        ElseIf wBaraObrazec = "ISB" Then
            ObrazecVoKod = TipObrazec.IspratnicaBezVrednost
        ElseIf wBaraObrazec = "KAL" Then
            ObrazecVoKod = TipObrazec.Kalkulacija
        ElseIf wBaraObrazec = "TRE" Then
            ObrazecVoKod = TipObrazec.Trebuvanje
        ElseIf wBaraObrazec = "DVA" Then
            ObrazecVoKod = TipObrazec.DvaDok
        ElseIf wBaraObrazec = "ISN" Then
            ObrazecVoKod = TipObrazec.IspratnicaPoNabavni
        Else
            ObrazecVoKod = TipObrazec.PList
        End If
    End Function

    ''' <summary>
    ''' True for the five outgoing form types listed. Priemnica, PLT, Kalkulacija,
    ''' IspratnicaPoNabavni, PList and any other value give False.
    ''' </summary>
    Public Shared Function IzlObrazec(ByVal wBaraObrazec As TipObrazec) As Boolean

        Select Case wBaraObrazec
            Case TipObrazec.Faktura, TipObrazec.IspratnicaBezVrednost, TipObrazec.IspratnicaSoVrednost, _
                    TipObrazec.Trebuvanje, TipObrazec.DvaDok
                Return True
            Case Else
                Return False
        End Select

    End Function

    ''' <summary>
    ''' Picks one of the article's stored selling prices and converts it between with-VAT and
    ''' without-VAT form as wBaraDan asks. The result is written into the ByRef Cena. Returns False
    ''' only when NajdiCeniITar fails, in which case Cena is left as passed.
    ''' </summary>
    Public Shared Function PresmAltProdCena(ByVal wSifOe As String, ByRef Cena As Decimal, _
                                       ByVal wSifArt As String, ByVal wKojaCena As String, _
                                       ByVal wBaraDan As Boolean) As Boolean
        Dim wProcDDV As Decimal = 0
        Dim wSifTar As String = Nothing
        Dim wBrTar As String
        Dim wSifTarM As String = Nothing
        Dim wbrTarM As String = Nothing
        Dim Cena1, Cena2, Cena3, Cena4, Cena5, cena6, wDopCena1, wDopCena2 As Decimal
        Dim Cena1SoDanok As String
        Dim wProcTar, wProcTarM As Decimal

        wProcTarM = 0
        wDopCena1 = 0
        wDopCena2 = 0


        ' NajdiCeniITar fills all its ByRef arguments: VAT and tariff data, six prices and two
        ' additional prices. Only Cena1 to cena6 and wProcTar are used afterwards.
        If NajdiCeniITar(wSifOe, wSifArt, wProcDDV, wSifTar, wProcTar, wbrTarM, wSifTarM, _
                            wBrTar, wProcTarM, _
                            Cena1, Cena2, Cena3, wDopCena1, Cena4, _
                            Cena5, cena6, wDopCena2) = True Then

            ' Price codes "1", "2" and "3" map to Cena1 to Cena3, while "14", "15" and "16" map to
            ' Cena4 to cena6. Each code also reads its own "stored with tax" setting. Any other
            ' code leaves Cena as the caller passed it and Cena1SoDanok unset, so no tax
            ' adjustment follows.
            If wKojaCena = "1" Then
                Cena = Cena1
                Cena1SoDanok = TekParam.Cena1SoDanok
            ElseIf wKojaCena = "2" Then
                Cena = Cena2
                Cena1SoDanok = TekParam.Cena2SoDanok
            ElseIf wKojaCena = "3" Then
                Cena = Cena3
                Cena1SoDanok = TekParam.Cena3SoDanok
            ElseIf wKojaCena = "14" Then
                Cena = Cena4
                Cena1SoDanok = TekParam.Cena4SoDanok
            ElseIf wKojaCena = "15" Then
                Cena = Cena5
                Cena1SoDanok = TekParam.Cena5SoDanok
            ElseIf wKojaCena = "16" Then
                Cena = cena6
                Cena1SoDanok = TekParam.Cena6SoDanok
            End If

            'Prodajna cena se mnozi so procentot.
            Dim wProc As Decimal
            ' Conversion uses the tariff percentage. A price stored with tax of 118 at 18% becomes
            ' 118 / 1.18 = 100 when tax is not wanted. A price stored without tax of 100 becomes
            ' 100 * 1.18 = 118 when tax is wanted. When storage and request already agree, the
            ' price is unchanged.
            If Cena1SoDanok = "D" And Not wBaraDan Then
                wProc = wProcTar
                Cena = Cena / (1 + (wProc / 100))
            ElseIf Cena1SoDanok = "N" And wBaraDan Then
                wProc = wProcTar
                Cena = Cena * (1 + (wProc / 100))
            End If

            ' True is returned even when wKojaCena matched none of the codes.
            PresmAltProdCena = True
        Else

            PresmAltProdCena = False

        End If

    End Function

    ''' <summary>
    ''' Returns the storage location of an article, or "" when it cannot be read. wUspeh tells the
    ''' caller which case occurred, because an empty location alone is ambiguous.
    ''' </summary>
    Public Shared Function NajdiLokacZaArt(ByVal wSifArt As String, ByRef wUspeh As Boolean) As String
        Dim sqlKomPresm As SqlCommand
        Dim sqlCommandTxt As String

        NajdiLokacZaArt = ""

        sqlKomPresm = New SqlCommand
        sqlCommandTxt = "SP_NajdiLokac"

        ' Any exception, including a failed connection, is absorbed and reported only through
        ' wUspeh = False. No message is shown.
        Try
            With sqlKomPresm
                .CommandType = CommandType.StoredProcedure
                .CommandText = sqlCommandTxt

                .Connection = cn
                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
                .Parameters.Add(New SqlParameter("@Lokacija", SqlDbType.VarChar, 20))
                .Parameters("@Lokacija").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()

                If CInt(.Parameters("@Greska").Value) = 0 Then
                    NajdiLokacZaArt = Konv.ObjVoStr(sqlKomPresm.Parameters("@Lokacija").Value)
                    wUspeh = True
                Else
                    wUspeh = False
                End If
            End With
        Catch ex As Exception
            wUspeh = False
        End Try

    End Function

    ''' <summary>
    ''' Saves a location for an article. Success means only that no exception was raised, because no
    ''' return status is read. On an exception the message is shown to the user and False is
    ''' returned.
    ''' </summary>
    Public Shared Function StaviLokacZaArt(ByVal wSifArt As String, ByVal wLokac As String) As Boolean
        Dim sqlKomPresm As New SqlCommand
        Dim sqlCommandTxt As String = "SP_StaviLokacArt"
        StaviLokacZaArt = False

        Try
            With sqlKomPresm
                .CommandType = CommandType.StoredProcedure
                .CommandText = sqlCommandTxt

                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
                .Parameters.Add(New SqlParameter("@lokacija", wLokac))
                .ExecuteNonQuery()
                StaviLokacZaArt = True
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same shape as NajdiLokacZaArt, but reads the article's subgroup code from SP_NajdiPodgr.
    ''' Failures are silent and reported only through wUspeh.
    ''' </summary>
    Public Shared Function NajdiPodgrZaArt(ByVal wSifArt As String, ByRef wUspeh As Boolean) As String
        Dim sqlKomPresm As SqlCommand
        Dim sqlCommandTxt As String

        NajdiPodgrZaArt = ""

        sqlKomPresm = New SqlCommand
        sqlCommandTxt = "SP_NajdiPodgr"

        Try
            With sqlKomPresm
                .CommandType = CommandType.StoredProcedure
                .CommandText = sqlCommandTxt

                .Connection = cn
                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
                .Parameters.Add(New SqlParameter("@sifra_podg", SqlDbType.VarChar, 20))
                .Parameters("@sifra_podg").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()

                If CInt(.Parameters("@Greska").Value) = 0 Then
                    NajdiPodgrZaArt = Konv.ObjVoStr(sqlKomPresm.Parameters("@sifra_podg").Value)
                    wUspeh = True
                Else
                    wUspeh = False
                End If
            End With
        Catch ex As Exception
            wUspeh = False
        End Try

    End Function

    ''' <summary>
    ''' Calls the same procedure as NajdiPodgrZaArt but ignores its return status. wUspeh is True
    ''' whenever execution does not throw. On an exception it also shows a message box.
    ''' </summary>
    Public Shared Function NajdiPodgrCisto(ByVal wSifArt As String, ByRef wUspeh As Boolean) As String
        Dim sqlKomPresm As SqlCommand
        Dim sqlCommandTxt As String

        NajdiPodgrCisto = ""

        sqlKomPresm = New SqlCommand
        sqlCommandTxt = "SP_NajdiPodgr"

        Try
            With sqlKomPresm
                .CommandType = CommandType.StoredProcedure
                .CommandText = sqlCommandTxt

                .Connection = cn
                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@sifra_art", wSifArt))
                .Parameters.Add(New SqlParameter("@sifra_podg", SqlDbType.VarChar, 20))
                .Parameters("@sifra_podg").Direction = ParameterDirection.Output
                .ExecuteNonQuery()

                NajdiPodgrCisto = Konv.ObjVoStr(sqlKomPresm.Parameters("@sifra_podg").Value)
                wUspeh = True
            End With
        Catch ex As Exception
            wUspeh = False
            MsgBox(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs the order-realization procedure for one order, identified by unit, order type and
    ''' number. It can run inside the caller's transaction, and returns True only on a zero status.
    ''' </summary>
    Public Shared Function StaviNaracReal(ByVal wOe As String, _
                                           ByVal wSifNar As String, ByVal wBrojNar As String, _
                                           ByVal VoSqlTrans As SqlTransaction) As Boolean

        Dim sqlKomPresm As SqlCommand
        Dim sqlCommandTxt As String

        StaviNaracReal = False


        sqlKomPresm = New SqlCommand
        sqlCommandTxt = "SP_NarackaReal"

        With sqlKomPresm
            .CommandType = CommandType.StoredProcedure
            .CommandText = sqlCommandTxt

            .Connection = cn
            ' The 50-second timeout is much shorter than the 500 seconds used for document price
            ' repair.
            .CommandTimeout = 50
            If Not VoSqlTrans Is Nothing Then
                .Transaction = VoSqlTrans
            End If

            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@sifra_oe", wOe))
            .Parameters.Add(New SqlParameter("@sifra_nar", wSifNar))
            .Parameters.Add(New SqlParameter("@broj_nar", wBrojNar))
            .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
            .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            .ExecuteNonQuery()

            If CInt(.Parameters("@Greska").Value) = 0 Then
                StaviNaracReal = True
            Else
                StaviNaracReal = False
            End If
        End With

    End Function

    ''' <summary>
    ''' Creates a counter entry for an existing order: a copy saved under type 100 plus the original
    ''' type, which is then realized. When wDodTipNarZatv is above 0, the original is also saved
    ''' again under type 100 plus that value. Every save uses VoSqlTrans, so the caller can roll
    ''' them back together. It returns False at the first load or save failure.
    ''' </summary>
    Public Shared Function NaracKontraStav(ByVal wOe As String, ByVal wSifNar As String, _
                            ByVal wBrojNar As String, ByVal VoSqlTrans As SqlTransaction, _
                            ByVal wDodTipNarZatv As Integer) As Boolean

        Dim objNarackaKont As New BazaNaracki
        Dim objNarackaMoja As New BazaNaracki
        Dim wGreska As Greski


        ' The same order is loaded into two separate objects. One becomes the counter copy, and
        ' the other stays available for the optional re-save under the closing type.
        If Not objNarackaMoja.Podigni(wOe, wSifNar, wBrojNar, PodigniOpcii.Postoecki, wGreska) Then
            Return False
        End If


        If Not objNarackaKont.Podigni(wOe, wSifNar, wBrojNar, PodigniOpcii.Postoecki, wGreska) Then
            Return False
        End If
        objNarackaKont.PostaviSostojbaKogaVekeMoras(SostDataObj.DefiniranNov)
        ' The new order type is numeric, offset by 100. For example, type "5" gives "105".
        Dim wStSiNar As String = CStr(100 + Konv.TxtVoInt(wSifNar))
        objNarackaKont.PostaviNarAkoMoras(wStSiNar)
        If objNarackaKont.Zacuvaj(wGreska, VoSqlTrans) = False Then
            Return False
        End If

        ' Realization uses the keys of the saved counter order, so it refers to the new record
        ' rather than the original.
        StaviNaracReal(objNarackaKont.Sifra_oe, objNarackaKont.Sifra_Nar, objNarackaKont.Broj_Nar, _
                        VoSqlTrans)

        'Ja zatvoram i naracki ako so izvestuvanje od rabotilnica
        'pravi ponovno otvaranje
        If wDodTipNarZatv > 0 Then
            ' This runs only for a positive closing type. For example, wDodTipNarZatv 3 re-saves
            ' the original order under type "103".
            objNarackaMoja.PostaviSostojbaKogaVekeMoras(SostDataObj.DefiniranNov)
            wStSiNar = CStr(100 + wDodTipNarZatv)
            objNarackaMoja.PostaviNarAkoMoras(wStSiNar)
            If objNarackaMoja.Zacuvaj(wGreska, VoSqlTrans) = False Then
                Return False
            Else
                Return True
            End If
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Builds a list of the ordered articles that the document does not fully cover. Each entry
    ''' records the quantity on the document (STIsporac) and the ordered quantity (STNarac). It
    ''' returns False, after showing a message box, if anything throws; acNoviStaNema may then hold
    ''' partial results.
    ''' </summary>
    Public Shared Function NapraviStaNeReal(ByVal MojDokr As BazaDokr, _
                                ByVal acArtKolic() As ArtKolic, _
                                ByRef acNoviStaNema() As BazaDokr.NemaStavr) As Boolean

        Dim i, j, wBrojDodadeni As Integer
        Dim wPostoiStavka As Boolean
        Dim wIsporacani As Decimal


        Try
            'Sostavuvam spisok samo so novi artikli koi ne se realizirani kon dok.
            wBrojDodadeni = -1
            ' The array is first sized for the worst case, in which every ordered article is
            ' missing. It is trimmed after the loop.
            ReDim acNoviStaNema(UBound(acArtKolic))
            For i = 0 To UBound(acArtKolic)
                wPostoiStavka = False
                For j = 0 To UBound(MojDokr.Stavki)
                    If MojDokr.Stavki(j).STSifra_Art.Trim = acArtKolic(i).Sifra_Art.Trim Then
                        wPostoiStavka = True
                        Exit For
                    End If
                Next
                ' OrElse matters here. When no item matched, j has run past the last index, and
                ' Stavki(j) is never read. Only the first document item with the same trimmed code
                ' counts. For example, 10 ordered against 6 on the document adds an entry (6, 10),
                ' while 10 against 10 adds nothing.
                If wPostoiStavka = False OrElse MojDokr.Stavki(j).STKolic < acArtKolic(i).Kolic Then
                    If wPostoiStavka = False Then
                        wIsporacani = 0
                    Else
                        wIsporacani = MojDokr.Stavki(j).STKolic
                    End If
                    wBrojDodadeni = wBrojDodadeni + 1
                    acNoviStaNema(wBrojDodadeni).STSifra_Art = acArtKolic(i).Sifra_Art
                    acNoviStaNema(wBrojDodadeni).STImeArt = ""
                    acNoviStaNema(wBrojDodadeni).STAktNeakt = ""
                    acNoviStaNema(wBrojDodadeni).STImeMat = ""
                    acNoviStaNema(wBrojDodadeni).STIsporac = wIsporacani
                    acNoviStaNema(wBrojDodadeni).STNarac = acArtKolic(i).Kolic
                End If
            Next
            ' When nothing was added, wBrojDodadeni is still -1 and the array becomes empty.
            ReDim Preserve acNoviStaNema(wBrojDodadeni)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message)
            Return False
        End Try
        Return True
    End Function

End Class
