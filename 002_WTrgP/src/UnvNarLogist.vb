' Loads article rows with stock, reserved quantity and prices for an order through stored
' procedures on the shared connection cn. AsortOdFilt runs sp_filt_asort with the optional filter
' values added by aFLT_Opc_Param and fills a growing array with one entry per row. DajZalRez runs
' sp_daj_zal_rez for one article and fills a single entry from the first row. Both send the same
' core parameters and the same column mapping. On an exception both show a message box and report
' failure through their Boolean result instead of throwing.
Imports System.Data
Imports System.Data.SqlClient

Public Class UnvNarLogist

    ''' <summary>
    ''' Returns True only after every row is read, with acStaNarac holding exactly one element per
    ''' row. On failure it returns False, and acStaNarac may still be the over-sized, partly filled
    ''' array.
    ''' </summary>
    Public Shared Function AsortOdFilt(ByVal wSifKup As String, ByVal wSifraOe As String, ByVal wSifraNar As String, ByVal wKojaCena As String, ByVal aFLT As NasPanelFiltArt.AFLTStru, ByRef acStaNarac() As StaNaracki, ByVal wSifGrNar As String, ByVal wGrpZalNar1 As String, ByVal wGrpZalNar2 As String) As Boolean

        Dim rs As SqlDataReader
        Dim cmdNekoj As New SqlCommand
        Dim i As Integer
        Dim c As Integer

        ReDim acStaNarac(-1)

        c = 10000
        ' Bounds 0 to 10000 give 10001 slots to start with. The read loop grows the array when
        ' it fills up.
        ReDim acStaNarac(c)

        ' i is the index of the last filled slot, and -1 means none yet. This lets the final ReDim
        ' Preserve turn an empty result into an empty array with bounds 0 to -1.
        i = -1

        Try

            With cmdNekoj
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_filt_asort"
                .Connection = cn

                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@Sifra_Oe", wSifraOe))
                ' The second unit comes from wGrpZalNar1 when it is non-blank and differs from
                ' wSifraOe, otherwise from wGrpZalNar2 under the same test. If neither qualifies,
                ' @Sifra_Oe2 is left out. For example, wSifraOe "01", wGrpZalNar1 "01" and
                ' wGrpZalNar2 "05" send "05". wSifraOe is compared untrimmed, so "01 " counts as
                ' different from "01".
                If Not wGrpZalNar1.Trim = "" AndAlso Not wSifraOe = wGrpZalNar1.Trim Then
                    .Parameters.Add(New SqlParameter("@Sifra_Oe2", wGrpZalNar1.Trim))
                ElseIf Not wGrpZalNar2.Trim = "" AndAlso Not wSifraOe = wGrpZalNar2.Trim Then
                    .Parameters.Add(New SqlParameter("@Sifra_Oe2", wGrpZalNar2.Trim))
                End If
                ' An empty order or customer code is sent as DBNull, so the procedure receives
                ' NULL rather than an empty string.
                .Parameters.Add(New SqlParameter("@Sifra_Nar", IIf(wSifraNar = "", DBNull.Value, wSifraNar)))
                .Parameters.Add(New SqlParameter("@Sifra_Kup", IIf(wSifKup = "", DBNull.Value, wSifKup)))
                .Parameters.Add(New SqlParameter("@KojaCena", wKojaCena))
                ' The order-group code is sent only when PakNarSys is "D" and the code is
                ' non-blank. The value goes out untrimmed.
                If TekParam.PakNarSys = "D" Then
                    If Not wSifGrNar.Trim = "" Then
                        .Parameters.Add(New SqlParameter("@Sifra_GrNar", wSifGrNar))
                    End If
                End If
                ' The filter parameters are appended after the core ones. A stored-procedure
                ' command binds parameters by name, so this order does not matter.
                aFLT_Opc_Param(aFLT, cmdNekoj)
                rs = .ExecuteReader()

                While rs.Read

                    i = i + 1

                    ' Capacity doubles when a row arrives past the last slot. After 10001 rows
                    ' fill slots 0 to 10000, the next row makes i 10001. That sets c to 20000 and
                    ' extends the array before the row is written.
                    If i > c Then
                        c = c * 2
                        ReDim Preserve acStaNarac(c)
                    End If

                    acStaNarac(i).STSifra_Art = Konv.ObjVoStr(rs("sifra_art"))
                    acStaNarac(i).STImeArt = Konv.ObjVoStr(rs("imeart"))
                    acStaNarac(i).STSEdmera = Konv.ObjVoStr(rs("edmera"))
                    acStaNarac(i).STBarKod = Konv.ObjVoStr(rs("nom"))
                    acStaNarac(i).STNekojPodat = Konv.ObjVoStr(rs("alt_sifra"))
                    acStaNarac(i).STPOsn = Konv.ObjVoDec(rs("posn"))
                    acStaNarac(i).STPTar = Konv.ObjVoStr(rs("ptar"))
                    acStaNarac(i).STDokCena = Konv.ObjVoDec(rs("ProdCena"))
                    ' STUces is not read from the row and always ends up zero.
                    acStaNarac(i).STUces = 0
                    acStaNarac(i).STMagCena = Konv.ObjVoDec(rs("CenaSoa"))
                    acStaNarac(i).STUces = 0
                    acStaNarac(i).STUces = 0
                    acStaNarac(i).StRealKolic = Konv.ObjVoDec(rs("Rezerv")) 'Rezervna koli~ina
                    acStaNarac(i).STKolicOdZal = Konv.ObjVoDec(rs("Zaliha")) 'Zalihi

                End While

                rs.Close()

            End With

            ' Cuts the array down to the rows actually read, dropping the unused tail left by the
            ' doubling.
            ReDim Preserve acStaNarac(i)

            AsortOdFilt = True

        Catch ex As Exception
            ' rs is Nothing when the failure came before ExecuteReader returned, so this Close can
            ' itself fail. Such an error is ignored so that the original one is still reported.
            Try

                rs.Close()

            Catch exx As Exception

            End Try

            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Adds one named parameter for each filter field that is not empty, so the procedure receives
    ''' only the filters that were set. In VB a Nothing string compares equal to "", so unset fields
    ''' are skipped as well.
    ''' </summary>
    Private Shared Sub aFLT_Opc_Param(ByVal aFLT As NasPanelFiltArt.AFLTStru, ByVal cmdNekoj As SqlCommand)
        With cmdNekoj
            If aFLT.Grupa <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Gr", aFLT.Grupa))
            If aFLT.Podgrupa <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Podg", aFLT.Podgrupa))
            If aFLT.Asortiman <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Asort", aFLT.Asortiman))
            If aFLT.Oblast <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Oblast", aFLT.Oblast))
            If aFLT.PodOblast <> "" Then .Parameters.Add(New SqlParameter("@Sifra_PodOblast", aFLT.PodOblast))
            If aFLT.ArtOd <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Art_Od", aFLT.ArtOd))
            If aFLT.ArtDo <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Art_Do", aFLT.ArtDo))
            If aFLT.Dobavuvac <> "" Then .Parameters.Add(New SqlParameter("@Kto", aFLT.Dobavuvac))
            If aFLT.Brand <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Brand", aFLT.Brand))
            If aFLT.ZBrand <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Zbiren", aFLT.ZBrand))
            If aFLT.Lokacija <> "" Then .Parameters.Add(New SqlParameter("@Lokacija", aFLT.Lokacija))
            If aFLT.LayOutUnit <> "" Then .Parameters.Add(New SqlParameter("@Sifra_LayoutUnit", aFLT.LayOutUnit))
            If aFLT.Drugo1 <> "" Then .Parameters.Add(New SqlParameter("@Drugo1", aFLT.Drugo1))
            If aFLT.Drugo2 <> "" Then .Parameters.Add(New SqlParameter("@Drugo2", aFLT.Drugo2))
            If aFLT.Drugo3 <> "" Then .Parameters.Add(New SqlParameter("@Drugo3", aFLT.Drugo3))
            If aFLT.Drugo4 <> "" Then .Parameters.Add(New SqlParameter("@Drugo4", aFLT.Drugo4))
            If aFLT.Drugo5 <> "" Then .Parameters.Add(New SqlParameter("@Drugo5", aFLT.Drugo5))
            If aFLT.Drugo6 <> "" Then .Parameters.Add(New SqlParameter("@Drugo6", aFLT.Drugo6))
            If aFLT.Drugo7 <> "" Then .Parameters.Add(New SqlParameter("@Drugo7", aFLT.Drugo7))
            If aFLT.ListaSifArt <> "" Then .Parameters.Add(New SqlParameter("@ListaSifArt", aFLT.ListaSifArt))
            If aFLT.PatMan <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Pat_Man", aFLT.PatMan))
            If aFLT.PatRef <> "" Then .Parameters.Add(New SqlParameter("@Sifra_Pat_Ref", aFLT.PatRef))
        End With
    End Sub


    ''' <summary>
    ''' Fills cStaNarac from the first row returned for the one article wSifArt. It uses the same
    ''' unit, order, customer, price and order-group parameters as AsortOdFilt but sends no filter
    ''' set. When no row comes back, cStaNarac is left untouched.
    ''' </summary>
    Public Shared Function DajZalRez(ByVal wSifKup As String, ByVal wSifraOe As String, ByVal wSifArt As String, ByVal wSifraNar As String, ByVal wKojaCena As String, ByRef cStaNarac As StaNaracki, ByVal wSifGrNar As String, ByVal wGrpZalNar1 As String, ByVal wGrpZalNar2 As String) As Boolean

        Dim rs As SqlDataReader
        Dim cmdNekoj As New SqlCommand

        ' Starting at False means both the no-row path and the usual error path return False.
        DajZalRez = False
        Try

            With cmdNekoj
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_daj_zal_rez"
                .Connection = cn

                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@Sifra_Oe", wSifraOe))
                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
                If Not wGrpZalNar1.Trim = "" AndAlso Not wSifraOe = wGrpZalNar1.Trim Then
                    .Parameters.Add(New SqlParameter("@Sifra_Oe2", wGrpZalNar1.Trim))
                ElseIf Not wGrpZalNar2.Trim = "" AndAlso Not wSifraOe = wGrpZalNar2.Trim Then
                    .Parameters.Add(New SqlParameter("@Sifra_Oe2", wGrpZalNar2.Trim))
                End If
                .Parameters.Add(New SqlParameter("@Sifra_Nar", IIf(wSifraNar = "", DBNull.Value, wSifraNar)))
                .Parameters.Add(New SqlParameter("@Sifra_Kup", IIf(wSifKup = "", DBNull.Value, wSifKup)))
                .Parameters.Add(New SqlParameter("@KojaCena", wKojaCena))
                If TekParam.PakNarSys = "D" Then
                    If Not wSifGrNar.Trim = "" Then
                        .Parameters.Add(New SqlParameter("@Sifra_GrNar", wSifGrNar))
                    End If
                End If
                rs = .ExecuteReader()

                ' Only the first row is used; any further rows are ignored.
                If rs.Read Then
                    cStaNarac.STSifra_Art = Konv.ObjVoStr(rs("sifra_art"))
                    cStaNarac.STImeArt = Konv.ObjVoStr(rs("imeart"))
                    cStaNarac.STSEdmera = Konv.ObjVoStr(rs("edmera"))
                    cStaNarac.STBarKod = Konv.ObjVoStr(rs("nom"))
                    cStaNarac.STNekojPodat = Konv.ObjVoStr(rs("alt_sifra"))
                    cStaNarac.STPOsn = Konv.ObjVoDec(rs("posn"))
                    cStaNarac.STPTar = Konv.ObjVoStr(rs("ptar"))
                    cStaNarac.STDokCena = Konv.ObjVoDec(rs("ProdCena"))
                    cStaNarac.STUces = 0
                    cStaNarac.STMagCena = Konv.ObjVoDec(rs("CenaSoa"))
                    cStaNarac.STUces = 0
                    cStaNarac.STUces = 0
                    cStaNarac.StRealKolic = Konv.ObjVoDec(rs("Rezerv")) 'Rezervna koli~ina
                    cStaNarac.STKolicOdZal = Konv.ObjVoDec(rs("Zaliha")) 'Zalihi

                    DajZalRez = True
                End If

                rs.Close()

            End With
        Catch ex As Exception
            Try

                rs.Close()

            Catch exx As Exception

            End Try

            ' After the message the function returns the value set so far. That is False unless
            ' the failure happened after a row had already been copied.
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)

        End Try

    End Function

End Class
