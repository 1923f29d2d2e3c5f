' Loads extra data for the document whose id is in bDokrId from SQL Server stored procedures into
' the class's array fields, and raises flags telling which kinds of rows were found. Each Podigni
' method runs one procedure on the connection passed in, copies the reader's rows into an array
' that it first resets to empty, closes the reader and then checks the procedure's return code.
' Problems are shown in message boxes rather than thrown, so callers are not told that a load
' failed. PodigniExtraDodatno fetches the id and order number of the parallel document.
' DodeliStavkiOdReader maps item rows into bStavr, applying the sign and percentage rules.
Imports System.Data.SqlClient

Partial Public Class BazaDokr
    Inherits BazaOpstObj

#Region " Globala deklaracii "

#Region " Lokalni konstanti "

    ''' <summary>
    ''' Prefix that, when it starts an item's KontrSer value, marks the document as having
    ''' serial-number rows (bImaseSB).
    ''' </summary>
    Private Const OZN_SER_BR_STAV As String = "SB>"

#End Region

#Region " JAVNI STAVKI "

#End Region

#End Region

#Region " Akcii "

    ''' <summary>
    ''' Fills bStavAkciiProd with article code and quantity pairs from sp_PodigniAkciiProd for the
    ''' current document, and sets bImaseAP once any row arrives.
    ''' </summary>
    Private Sub PodigniAkciiProd(ByVal cnTek As SqlConnection)
        Dim reAkci As SqlDataReader
        Dim sqlComAkci As New SqlCommand
        Dim Uspesno As Boolean
        Try

            ' Without a positive document id nothing is queried, and the arrays and flags keep
            ' their earlier contents.
            If bDokrId <= 0 Then
                MsgBox("Greska -- bDokrId")
                Return
            End If

            With sqlComAkci
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniAkciiProd"

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@DokrID", bDokrId))
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            End With

            ' ExecuteReader needs cnTek to be open already; the method never opens or closes the
            ' connection.
            reAkci = sqlComAkci.ExecuteReader(CommandBehavior.Default)

            With reAkci
                Dim i As Int32 = -1
                ' ReDim to -1 leaves a zero-length array, so a document with no rows ends with an
                ' empty array rather than Nothing.
                ReDim bStavAkciiProd(-1)
                While .Read
                    i = i + 1
                    ' The array grows by one element per row, so after three rows it has indices 0
                    ' to 2.
                    ReDim Preserve bStavAkciiProd(i)
                    With bStavAkciiProd(i)
                        .Sifra_Art = Konv.ObjVoStr(reAkci("Sifra_Art_Paket")).Trim()
                        ' Quantities are stored as absolute values, so a row with -4 is kept as 4.
                        .Kolic = Math.Abs(Konv.ObjVoDec(reAkci("Kolic")))

                        ' The flag is only set to True here and never cleared, so it keeps any
                        ' earlier True value when no rows are returned.
                        bImaseAP = True
                    End With
                End While
                .Close()
            End With
            ' The return value of a stored procedure is only filled in after the reader is closed,
            ' which is why this check comes after Close.
            If CInt(sqlComAkci.Parameters("@Greska").Value) <> 0 Then
                MsgBox("Greska - Podigni AkciiProd")
                Exit Sub
            End If
            Uspesno = True

        Catch ex As Exception
            Uspesno = False
            MessageBox.Show(ex.GetBaseException.ToString + " " + ex.Message)
            ' The reader is closed on the error path too, because an open reader blocks any
            ' further command on the same connection.
            If reAkci IsNot Nothing AndAlso reAkci.IsClosed = False Then reAkci.Close()
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Same pattern as PodigniAkciiProd, but loads serial-number rows from sp_PodigniBrStavrSite
    ''' into bBrStavr, keeping the document id, the trimmed serial number and the trimmed article
    ''' code for each row.
    ''' </summary>
    Private Sub PodigniBrStavr(ByVal cnTek As SqlConnection)
        Dim reBrStavr As SqlDataReader
        Dim sqlComBrStavr As New SqlCommand
        Dim Uspesno As Boolean
        Try

            If bDokrId <= 0 Then
                MsgBox("Greska -- bDokrId")
                Return
            End If

            With sqlComBrStavr
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniBrStavrSite"

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@DokrID", bDokrId))
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            End With

            reBrStavr = sqlComBrStavr.ExecuteReader(CommandBehavior.Default)

            With reBrStavr
                Dim i As Int32 = -1
                ReDim bBrStavr(-1)
                While .Read
                    i = i + 1
                    ReDim Preserve bBrStavr(i)
                    With bBrStavr(i)
                        .DokID = Konv.ObjVoInt(reBrStavr("DokID"))
                        .SeriskiBr = Konv.ObjVoStr(reBrStavr("SeriskiBr")).Trim()
                        .Sifra_Art = Konv.ObjVoStr(reBrStavr("Sifra_Art")).Trim()
                    End With
                End While
                .Close()
            End With

            If CInt(sqlComBrStavr.Parameters("@Greska").Value) <> 0 Then
                MsgBox("Greska - Podigni BrStavr")
                Exit Sub
            End If

            Uspesno = True

        Catch ex As Exception
            Uspesno = False
            MessageBox.Show(ex.GetBaseException.ToString + " " + ex.Message)
            If reBrStavr IsNot Nothing AndAlso reBrStavr.IsClosed = False Then reBrStavr.Close()
        End Try

    End Sub

#Region " Amb "

    ''' <summary>
    ''' Loads packaging rows from SP_PodigniStaAmbal and hands the reader to
    ''' DodeliStavkiOdAmbReader, which fills bKatAmbStavki and bImaseAmb.
    ''' </summary>
    Private Sub PodigniAmb(ByVal cnTek As SqlConnection)
        Dim reAmb As SqlDataReader
        Dim sqlComAmb As New SqlCommand
        Dim Uspesno As Boolean
        Try

            If bDokrId <= 0 Then
                MsgBox("Greska -- bDokrId")
                Return
            End If

            With sqlComAmb
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_PodigniStaAmbal"

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@dokrid", bDokrId))
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            End With

            reAmb = sqlComAmb.ExecuteReader(CommandBehavior.Default)

            DodeliStavkiOdAmbReader(reAmb)
            ' The reader must be closed before the return code below can be read.
            reAmb.Close()

            If CInt(sqlComAmb.Parameters("@Greska").Value) <> 0 Then
                MsgBox("Greska - Podigni StaAmbal")
                Exit Sub
            End If

            Uspesno = True

        Catch ex As Exception
            Uspesno = False
            MessageBox.Show(ex.GetBaseException.ToString + " " + ex.Message)
            If reAmb IsNot Nothing AndAlso reAmb.IsClosed = False Then reAmb.Close()
        End Try

    End Sub

#End Region

#Region " DokRaspr "

    ''' <summary>
    ''' Loads distribution rows from sp_PodigniDokRaspr through DodeliStavkiOdDokRasprReader into
    ''' bDokRasprStavki and bImaseDokRaspr, following the same checks and order as PodigniAmb.
    ''' </summary>
    Private Sub PodigniDokRaspr(ByVal cnTek As SqlConnection)
        Dim reR As SqlDataReader
        Dim sqlComR As New SqlCommand
        Dim Uspesno As Boolean
        Try

            If bDokrId <= 0 Then
                MsgBox("Greska -- bDokrId")
                Return
            End If

            With sqlComR
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniDokRaspr"

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@DokrID", bDokrId))
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            End With

            reR = sqlComR.ExecuteReader(CommandBehavior.Default)

            DodeliStavkiOdDokRasprReader(reR)

            reR.Close()

            If CInt(sqlComR.Parameters("@Greska").Value) <> 0 Then
                MsgBox("Greska - Podigni StaAmbal")
                Exit Sub
            End If

            Uspesno = True

        Catch ex As Exception
            Uspesno = False
            MessageBox.Show(ex.GetBaseException.ToString + " " + ex.Message)
            If reR IsNot Nothing AndAlso reR.IsClosed = False Then reR.Close()
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Runs only when ImaParalDok reports a parallel document. It calls SP_DokrId with the key
    ''' parameters from ParamKluc and stores the two output values in bPrimaDokrId and
    ''' bPrimaBroj_Nal.
    ''' </summary>
    Protected Overrides Sub PodigniExtraDodatno(ByVal cnTek As SqlConnection)

        If ImaParalDok() = False Then ' paralelniov
            Exit Sub
        End If

        Dim Greska As Int32
        ' pravi se paralelen povratnen dokr
        Dim sqlComDokr As New SqlCommand
        Dim Uspesno As Boolean
        Try ' na stari
            With sqlComDokr
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_DokrId"

                .Parameters.Clear()
                ParamKluc(sqlComDokr, True, True)
                .Parameters.Add(New SqlParameter("@dokrid", SqlDbType.Int))
                .Parameters("@dokrid").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@broj_nal", SqlDbType.Int))
                .Parameters("@broj_nal").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                ' ExecuteNonQuery returns no reader, so the output and return parameters can be
                ' read straight after it.
                .ExecuteNonQuery()
                Greska = CInt(.Parameters("@Greska").Value)
                ' The received fields are only written when the return code is 0; on any other
                ' code they keep their previous values.
                If Greska = 0 Then
                    Uspesno = True
                    ' A NULL output value is stored as 0, so 0 in bPrimaBroj_Nal or bPrimaDokrId
                    ' means the procedure supplied no value.
                    If .Parameters("@Broj_nal").Value Is DBNull.Value Then
                        bPrimaBroj_Nal = 0
                    Else
                        bPrimaBroj_Nal = CInt(.Parameters("@Broj_nal").Value)
                    End If
                    If .Parameters("@dokrid").Value Is DBNull.Value Then
                        bPrimaDokrId = 0
                    Else
                        bPrimaDokrId = CInt(.Parameters("@dokrid").Value)
                    End If
                Else
                    Uspesno = False
                End If

            End With

        Catch ex As Exception
            Uspesno = False
            MessageBox.Show(ex.GetBaseException.ToString + " " + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Validation before the document is saved. An object whose eSostojba is Nedefiniran fails with
    ''' the message "Nedefiniran-DOKR"; a non-empty sGre would fail with the resource words for "not
    ''' entered" and "field" placed in front of it.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim sGre As String
        Dim ZborNevn As String = resTek.GetStrRob("nevneseno")
        Dim ZborPole As String = resTek.GetStrRob("pole")

        sGre = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran-DOKR"
            Return False
        End If

        If sGre <> "" Then
            NasaGreska.Poraka = ZborNevn + ZborPole + sGre
            Return False
        End If
        Return True

    End Function

    ''' <summary>
    ''' Rebuilds bStavr from an item reader, one element per row, with STRBr numbering the rows from
    ''' 1.
    ''' </summary>
    Private Sub DodeliStavkiOdReader(ByVal sqlRead As SqlDataReader)

        Dim indS As Int32 = -1
        ReDim bStavr(-1)
        Dim sifB As String
        Dim sifV As String
        Dim sifL As String
        Dim pomS As String
        Dim vid_KoliDaliMin As Boolean = False

        ' TipDRazlZnakKolic is a comma-separated list of document codes whose quantities keep
        ' their sign. Entries are compared to bSifra_dok exactly, with no trimming, so an entry
        ' written as " 20" will not match "20".
        If TekParam.TipDRazlZnakKolic <> "" Then
            Dim delumKol() As String = TekParam.TipDRazlZnakKolic.Split(","c)
            If (Array.IndexOf(delumKol, bSifra_dok) >= 0) Then vid_KoliDaliMin = True
        End If

        While sqlRead.Read
            indS = indS + 1
            ReDim Preserve bStavr(indS)
            With bStavr(indS)
                .STRBr = indS + 1
                .STVlIzl = bVlIzl
                .STSifra_Art = sqlRead("sifra_art").ToString
                ' Example: a stored kolic of -3 becomes 3 when the code is not in the list. When
                ' the code is in the list, it stays -3, or becomes 3 if bZnak is negative.
                If vid_KoliDaliMin = False Then
                    .STKolic = Math.Abs(CDec(sqlRead("kolic")))
                Else
                    .STKolic = CDec(sqlRead("kolic"))
                    If bZnak < 0 Then .STKolic = -.STKolic
                End If

                ' These columns go through CDec directly, so each must hold a non-NULL value; CDec
                ' on DBNull raises an exception and ends the load.
                .STDokCena = CDec(sqlRead("dokcena"))
                .STMagCena = CDec(sqlRead("magcena"))
                .STNabCena = CDec(sqlRead("nabcena"))
                .STPOsn = CDec(sqlRead("posn"))
                .STPOsnPren = CDec(sqlRead("posnpren"))
                .STPTar = sqlRead("ptar").ToString
                .STUces = CDec(sqlRead("uces"))
                ' ToString on a DBNull value gives an empty string, so these text columns tolerate
                ' NULL.
                .STDanDokCena = sqlRead("dandokcena").ToString
                .STDanMagCena = sqlRead("danmagcena").ToString
                .STCenaIznos = sqlRead("cenaiznos").ToString
                .STKod_Danok = sqlRead("kod_danok").ToString
                .STTros = sqlRead("tros").ToString
                .STKontrSer = Konv.ObjVoStr(sqlRead("KontrSer"))
                If .STKontrSer.StartsWith(OZN_SER_BR_STAV) = True Then
                    bImaseSB = True
                End If
                If sqlRead("dobav") Is DBNull.Value Then
                    .STDobav = ""
                Else
                    .STDobav = sqlRead("dobav").ToString
                End If

                .STKaloProc = Konv.ObjVoDec(sqlRead("KaloProc"))

                ' The percentage columns are stored as whole numbers scaled by 100, so a stored 15
                ' becomes 0.15.
                .STUcesOsn = CDec(Konv.ObjVoInt(sqlRead("UcesOsn")) / 100)
                .STUcesKol = CDec(Konv.ObjVoInt(sqlRead("UcesKol")) / 100)
                .STUcesDod = CDec(Konv.ObjVoInt(sqlRead("UcesDod")) / 100)
                .STProc_Rand = CDec(Konv.ObjVoInt(sqlRead("Proc_Rand")) / 100)
                .STAlt_Kolic = Math.Abs(Konv.ObjVoDec(sqlRead("Alt_Kolic")))
                .STTrsCena = Konv.ObjVoDec(sqlRead("TrsCena"))
                .STNabCenaZadad = Konv.ObjVoStr(sqlRead("NabCenaZadad"))
                .STCrr = Konv.ObjVoStr(sqlRead("Sifra_CRR"))
                .STImeMat = Konv.ObjVoStr(sqlRead("imemat"))
                .STEdMera = Konv.ObjVoStr(sqlRead("edmera"))
                .STImeArt = sqlRead("imeart").ToString
                .STSEdmera = sqlRead("sedmera").ToString

                .STSMatUsl = Konv.ObjVoStr(sqlRead("smatusl"))
                .STTezina = Konv.ObjVoDec(sqlRead("tezina"))
                .STBrAmbal = Konv.ObjVoInt((sqlRead("BrAmbal")))
                .STNarVrska = Konv.ObjVoStr(sqlRead("NarID"))
                .STTokenKontr = Konv.ObjVoStr(sqlRead("TokenKontr"))
                ' When bAltKolicDali is "A", the alternative quantity is replaced by the package
                ' count, which overrides the value read just above.
                If bAltKolicDali = "A" Then
                    .STAlt_Kolic = .STBrAmbal
                End If

                ' Colour and size are set to empty strings first, so they hold a defined value
                ' even when the lot branch below is skipped.
                .STSifBoja = ""
                .STimeBoja = ""
                .STSifVelic = ""
                .StImeVelic = ""

                ' Colour and size are filled only when DaliPelveLin is "D" and LotBr is not blank.
                ' The names are only for display, while the codes come from splitting the lot
                ' number.
                If TekParam.DaliPelveLin = "D" Then 'namerno
                    pomS = Konv.ObjVoStr(sqlRead("LotBr")).Trim()
                    If pomS <> "" Then
                        .STimeBoja = Konv.ObjVoStr(sqlRead("ImeBoja")) ' samo za prikaz
                        .StImeVelic = Konv.ObjVoStr(sqlRead("ImeVelic"))

                        ' OdLot_BojaGol fills sifB, sifV and sifL through its arguments; only the
                        ' colour and size codes are kept on the row.
                        BazaMagStavr.OdLot_BojaGol(pomS, sifB, sifV, sifL)

                        .STSifBoja = sifB
                        .STSifVelic = sifV

                    End If
                End If

                .STSifra_KatStatus = ""

                .STSifra_Art_Paket = Konv.ObjVoStr(sqlRead("Sifra_Art_Paket"))
                ' The count is stored as an absolute value, as is Alt_Kolic above.
                .STKolku_Akcii = Math.Abs(Konv.ObjVoInt(sqlRead("Kolku_Akcii")))
                .STAlt_Sifra = Konv.ObjVoStr(sqlRead("Alt_Sifra")).Trim
                .STSSCC = ""
            End With
        End While

    End Sub

    ''' <summary>
    ''' Rebuilds bKatAmbStavki from the packaging reader and sets bImaseAmb when there is at least
    ''' one row. Unlike the item quantities, kolic keeps its sign here.
    ''' </summary>
    Private Sub DodeliStavkiOdAmbReader(ByVal sqlRead As SqlDataReader)

        Dim indA As Int32 = -1
        ReDim bKatAmbStavki(-1)

        While sqlRead.Read
            indA = indA + 1
            ReDim Preserve bKatAmbStavki(indA)
            With bKatAmbStavki(indA)
                .STSifra_Amb = Konv.ObjVoStr(sqlRead("Sifra_Amb"))
                ' kolic is converted with CDec, so a NULL value raises an exception, which the
                ' calling PodigniAmb catches and shows.
                .STKolic = CDec(sqlRead("kolic"))
                .STSoGamb = Konv.ObjVoStr(sqlRead("So_GAmb")).Trim()
                .STImeArt = Konv.ObjVoStr(sqlRead("ImeAmb")).Trim()
                bImaseAmb = True
            End With
        End While

    End Sub

    ''' <summary>
    ''' Rebuilds bDokRasprStavki from the distribution reader with division, cost centre, quantity
    ''' and BrMarkica for each row, and sets bImaseDokRaspr when there is at least one row.
    ''' </summary>
    Private Sub DodeliStavkiOdDokRasprReader(ByVal sqlRead As SqlDataReader)

        Dim indR As Int32 = -1
        ReDim bDokRasprStavki(-1)

        While sqlRead.Read
            indR = indR + 1
            ReDim Preserve bDokRasprStavki(indR)
            With bDokRasprStavki(indR)
                .Sifra_Div = Konv.ObjVoStr(sqlRead("Sifra_Div"))
                .ImeDiv = Konv.ObjVoStr(sqlRead("ImeDiv"))
                .Sifra_TrosM = Konv.ObjVoStr(sqlRead("Sifra_TrosM"))
                .ImeTrosM = Konv.ObjVoStr(sqlRead("ImeTrosM"))
                ' Kolicina must be non-NULL, because CDec cannot convert DBNull.
                .Kolicina = CDec(sqlRead("Kolicina"))
                .BrMarkica = Konv.ObjVoStr(sqlRead("BrMarkica"))
                bImaseDokRaspr = True
            End With
        End While

    End Sub

End Class
