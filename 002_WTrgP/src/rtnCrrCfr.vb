''' <summary>
''' Fills in derived columns of two report tables. For CRR rows it sets the planned/unplanned flag.
''' It also looks up the original document named in the row's shipping-note field, first in the main
''' database and then in an optional second one, and copies that document's data into the row. For
''' CFR rows it processes each run of consecutive rows that belong to one document. An undelivered
''' ordered article is paired with a delivered equivalent article, ordered quantities are raised to
''' the delivered ones, and order prices are aligned with document prices. Rows merged away are
''' marked "E" and then deleted.
''' </summary>
Public Class rtnCrrCfr
    Private Enum CfrSredeno
        Orig = 0
        EkvivArt = 1
        PogolemaIspor = 2
        EkvivArtPogolemaIspor = 3
        Eliminirano = 4
    End Enum
    Private Structure Cfr
        Public Sifra_Art As String
        Public KolicDok As Decimal
        Public KolicNar As Decimal
        Public DokCena As Decimal
        Public NarDokCena As Decimal
        Public Sredeno As rtnCrrCfr.CfrSredeno
        Public SredenaNarDokCena As Boolean
    End Structure

    ''' <summary>
    ''' A Nothing table returns True without opening a connection. The second connection is closed
    ''' only when it was opened, and the result is always True.
    ''' </summary>
    Public Shared Function SrediCRR(ByVal tblCRR As DataTable) As Boolean

        If tblCRR Is Nothing Then Return True
        If tblCRR.Rows Is Nothing Then Return True

        Dim cnPrethGod As SqlClient.SqlConnection
        Dim ImaPrethGod As Boolean = UnvKonekcija.NapraviKonekcija_Baza_PrethGod(cnPrethGod)

        SrediCRR_Cisto(tblCRR, ImaPrethGod, cnPrethGod)

        If ImaPrethGod Then UnvKonekcija.ZatvoriKonekcija(cnPrethGod)

        Return True
    End Function


    ''' <summary>
    ''' Takes the second connection from the caller, so it can be used when the caller already
    ''' manages the connection. When ImaDrugaKonekcija is False, cnDruga is never used.
    ''' </summary>
    Public Shared Function SrediCRR_Cisto(ByVal tblCRR As DataTable, ByVal ImaDrugaKonekcija As Boolean, ByVal cnDruga As SqlClient.SqlConnection) As Boolean

        Dim wSegaSifOe As Integer
        Dim wSegaSifDok As Integer
        Dim wSegaBrDok As Integer
        Dim I As Integer
        Dim w_OrigBrDok As String

        For I = 0 To tblCRR.Rows.Count - 1
            With tblCRR.Rows(I)
                wSegaSifOe = Konv.ObjVoInt(.Item("Sifra_Oe"))
                wSegaSifDok = Konv.ObjVoInt(.Item("Sifra_Dok"))
                wSegaBrDok = Konv.ObjVoInt(.Item("Broj_Dok"))
                w_OrigBrDok = Konv.ObjVoStr(.Item("Eden_CRR"))

                ' A missing, non-numeric or non-positive Eden_CRR is normalised to "0" with the
                ' name "nepoznat". This happens before the lookup and does not depend on its
                ' result.
                If Konv.ObjVoInt(w_OrigBrDok) <= 0 Then
                    .Item("Eden_CRR") = "0"
                    .Item("ImeCRR") = "nepoznat"
                End If

                VrziSrediCRR(tblCRR.Rows(I), _
                             wSegaSifOe, _
                             wSegaSifDok, _
                             wSegaBrDok, _
                             ImaDrugaKonekcija, _
                             cnDruga)
            End With
        Next

        Return True
    End Function


    ''' <summary>
    ''' Rows whose shipping-note field is blank get Toc200_Orig set to the negated Toc200 and no
    ''' lookup. Otherwise the first note number that resolves in either database supplies the
    ''' original-document columns.
    ''' </summary>
    Private Shared Sub VrziSrediCRR(ByVal wRow As DataRow, _
                                    ByVal wSegaSifOe As Integer, _
                                    ByVal wSegaSifDok As Integer, _
                                    ByVal wSegaBrDok As Integer, _
                                    ByVal ImaDrugaKonekcija As Boolean, _
                                    ByVal cnDruga As SqlClient.SqlConnection)

        With wRow
            If Konv.ObjVoStr(.Item("Odbieno")).Trim = "ODB" Then
                .Item("PlanNeplan") = "unplanned"
            Else
                .Item("PlanNeplan") = "planned"
            End If
        End With

        Dim Ispratnici As String = Konv.ObjVoStr(wRow.Item("Ispratnica")).Trim
        ' Commas, semicolons and dots all become separators. "12,15;20" splits into "12", "15" and
        ' "20". Doubled separators produce empty tokens, which the `<= 0` check skips.
        Ispratnici = Ispratnici.Replace(",", " ")
        Ispratnici = Ispratnici.Replace(";", " ")
        Ispratnici = Ispratnici.Replace(".", " ")
        Ispratnici = Ispratnici.Trim
        If Ispratnici = "" Then
            With wRow
                .Item("Toc200_Orig") = -Konv.ObjVoDec(.Item("Toc200"))
            End With
            Return
        End If


        Dim OrigDok As String
        OrigDok = "1"
        ' Chooses the original document type from the current one: 106 looks for type 6, 25 looks
        ' for type 24, and every other type looks for type 1.
        If wSegaSifDok = 106 Then
            OrigDok = "6"
        ElseIf wSegaSifDok = 25 Then
            OrigDok = "24"
        End If
        Dim SeSredi As Boolean = False
        Dim w_OrigBrDok As Integer

        For Each sIsp As String In Ispratnici.Split(New Char() {" "c})
            w_OrigBrDok = Konv.ObjVoInt(sIsp)
            If w_OrigBrDok <= 0 Then Continue For

            ' The main connection is tried first. The second database is searched only for a note
            ' number that was not found there, and the loop stops at the first match.
            SeSredi = VrziSrediCRR_EdnaBaza(OrigDok, _
                                            w_OrigBrDok.ToString, _
                                            wRow, _
                                            wSegaSifOe, _
                                            wSegaSifDok, _
                                            wSegaBrDok, _
                                            modPrv.cn)
            If SeSredi = False Then
                If ImaDrugaKonekcija Then
                    SeSredi = VrziSrediCRR_EdnaBaza(OrigDok, _
                                                    w_OrigBrDok.ToString, _
                                                    wRow, _
                                                    wSegaSifOe, _
                                                    wSegaSifDok, _
                                                    wSegaBrDok, _
                                                    cnDruga)
                End If
            End If
            If SeSredi Then Exit For
        Next

        With wRow
            Dim wToc200 As Decimal = Konv.ObjVoDec(.Item("Toc200"))
            ' Toc200_Orig is replaced by the negated Toc200 whenever its magnitude is smaller.
            ' This applies whether or not an original was found. Example: found original Toc200 =
            ' 100 and row Toc200 = 150 gives 100 < 150, so Toc200_Orig becomes -150.
            If System.Math.Abs(Konv.ObjVoDec(.Item("Toc200_Orig"))) < System.Math.Abs(wToc200) Then
                .Item("Toc200_Orig") = -wToc200
            End If
        End With

    End Sub

    ''' <summary>
    ''' Loads the document identified by the current org unit, the original type and the given
    ''' number through the given connection. Only when it comes back defined from the database are
    ''' the *_Orig columns overwritten and True returned.
    ''' </summary>
    Private Shared Function VrziSrediCRR_EdnaBaza(ByVal wOrigTipDok As String, _
                                                  ByVal wOrigBrojDok As String, _
                                                  ByVal wRow As DataRow, _
                                                  ByVal wSegaSifOe As Integer, _
                                                  ByVal wSegaSifDok As Integer, _
                                                  ByVal wSegaBrDok As Integer, _
                                                  ByVal cnNekoja As SqlClient.SqlConnection) As Boolean

        Dim SeSredi As Boolean
        Dim BdOrig As BazaDokr

        SeSredi = False
        BdOrig = New BazaDokr

        With BdOrig
            .KonekcijaOpc = cnNekoja

            .Sifra_oe = wSegaSifOe.ToString
            .Sifra_dok = wOrigTipDok
            .Broj_dok = wOrigBrojDok.ToString

            If .SostObj = SostDataObj.DefiniranOdBaza Then
                SeSredi = True

                wRow.Item("Sifra_Oe_Orig") = .Sifra_oe
                wRow.Item("Sifra_Dok_Orig") = .Sifra_dok
                wRow.Item("Broj_Dok_Orig") = .Broj_dok
                wRow.Item("Datum_Dok_Orig") = .Datum_dok
                wRow.Item("Sifra_Pat_Orig") = .Sifra_Pat
                wRow.Item("Toc200_Orig") = .Toc200

                ' The item count defaults to 0 so the column is filled even when the loaded
                ' document has no item array.
                wRow.Item("Broj_Stavki_Orig") = 0
                If Not .Stavki Is Nothing Then
                    wRow.Item("Broj_Stavki_Orig") = .Stavki.Length
                End If
            End If
        End With

        Return SeSredi
    End Function


    ''' <summary>
    ''' Rows must arrive sorted by org unit, document type and number. A group is a run of equal
    ''' keys, so rows of one document that are not adjacent are handled as separate groups. Each
    ''' group is processed when the next key appears, the last one after the loop, and the
    ''' eliminated rows are deleted at the end.
    ''' </summary>
    Public Shared Function SrediCFR(ByVal tblCfr As DataTable) As Boolean

        If tblCfr Is Nothing Then Return True
        If tblCfr.Rows Is Nothing Then Return True

        Dim wKolkuRedici As Integer = tblCfr.Rows.Count

        Dim wSegaSifOe As Integer
        Dim wSegaSifDok As Integer
        Dim wSegaBrDok As Integer
        Dim I As Integer

        ' The -1 start makes the first row open a new group. wPocIndex stays -1 until then, so no
        ' empty group is processed.
        Dim wStaraSifOe As Integer = -1
        Dim wStaraSifDok As Integer
        Dim wStaraBrDok As Integer

        Dim wPocIndex As Integer = -1
        ' Holds the index of the last used slot in the current group, not a count. A group of
        ' three rows ends with the value 2.
        Dim wVoGrupata As Integer
        Const wMaxVoGrupata As Integer = 5000
        ' Group slots run from 0 to 5000 and the array is reused for every document. A document
        ' with more than 5001 rows makes it grow, and slots past wVoGrupata keep values from an
        ' earlier group.
        Dim acCfr(wMaxVoGrupata) As Cfr

        For I = 0 To wKolkuRedici - 1
            With tblCfr.Rows(I)
                wSegaSifOe = Konv.ObjVoInt(.Item("Sifra_Oe"))
                wSegaSifDok = Konv.ObjVoInt(.Item("Sifra_Dok"))
                wSegaBrDok = Konv.ObjVoInt(.Item("Broj_Dok"))

                If wSegaSifOe <> wStaraSifOe OrElse _
                   wSegaSifDok <> wStaraSifDok OrElse _
                   wSegaBrDok <> wStaraBrDok Then

                    If wPocIndex > -1 Then
                        Obrab_1_CFR(tblCfr, acCfr, wPocIndex, wVoGrupata)
                    End If

                    wVoGrupata = 0
                    wPocIndex = I
                    wStaraSifOe = wSegaSifOe
                    wStaraSifDok = wSegaSifDok
                    wStaraBrDok = wSegaBrDok
                Else
                    wVoGrupata += 1
                    If wVoGrupata > acCfr.GetUpperBound(0) Then
                        ' Doubles the capacity when a slot is needed beyond the current bound.
                        ' Example: slot 5001 on a 0–5000 array resizes to an upper bound of 10002
                        ' and keeps the existing slots.
                        ReDim Preserve acCfr(wVoGrupata * 2)
                    End If
                End If

                acCfr(wVoGrupata).Sifra_Art = Konv.ObjVoStr(.Item("Sifra_Art"))
                acCfr(wVoGrupata).KolicNar = Konv.ObjVoDec(.Item("NaracKolic"))
                acCfr(wVoGrupata).KolicDok = Konv.ObjVoDec(.Item("IsporKolic"))
                acCfr(wVoGrupata).Sredeno = CfrSredeno.Orig
                acCfr(wVoGrupata).DokCena = Konv.ObjVoDec(.Item("DokCena"))
                acCfr(wVoGrupata).NarDokCena = Konv.ObjVoDec(.Item("NarDokCena"))
                acCfr(wVoGrupata).SredenaNarDokCena = False
            End With
        Next

        If wPocIndex > -1 Then
            Obrab_1_CFR(tblCfr, acCfr, wPocIndex, wVoGrupata)
        End If

        IzbrisiEliminiraniZapisi(tblCfr, wKolkuRedici)

        Return True
    End Function

    ''' <summary>
    ''' The array is a reference, so changes to slot fields here and in SrediEkvivArt are seen by
    ''' SrediVoTbl. Slots are visited in order, and the Eliminirano checks skip slots that an
    ''' earlier pairing has already consumed.
    ''' </summary>
    Private Shared Sub Obrab_1_CFR(ByVal tblCfr As DataTable, ByVal acCfr() As Cfr, ByVal wPocIndex As Integer, ByVal wVoGrupata As Integer)

        Dim wDokKol, wNarKol As Decimal
        Dim I, J As Integer

        For I = 0 To wVoGrupata
            wNarKol = acCfr(I).KolicNar
            wDokKol = acCfr(I).KolicDok

            ' Only a delivered article with no order quantity looks for an equivalent. J is passed
            ' by value and is used only as the partner loop index.
            If acCfr(I).Sredeno <> CfrSredeno.Eliminirano _
            AndAlso wNarKol = 0 _
            AndAlso wDokKol > 0 Then
                SrediEkvivArt(I, J, wVoGrupata, acCfr)
            End If

            If acCfr(I).Sredeno <> CfrSredeno.Eliminirano Then
                wNarKol = acCfr(I).KolicNar
                wDokKol = acCfr(I).KolicDok

                ' An ordered quantity below the delivered one is raised to the delivered one. The
                ' state keeps a record of whether an equivalence pairing happened first.
                If wDokKol > wNarKol Then
                    acCfr(I).KolicNar = wDokKol
                    If acCfr(I).Sredeno = CfrSredeno.EkvivArt Then
                        acCfr(I).Sredeno = CfrSredeno.EkvivArtPogolemaIspor
                    Else
                        acCfr(I).Sredeno = CfrSredeno.PogolemaIspor
                    End If
                End If

                ' A positive document price that differs from the order price replaces it. A zero
                ' or negative document price leaves the order price unchanged.
                If acCfr(I).DokCena > 0 _
                AndAlso acCfr(I).DokCena <> acCfr(I).NarDokCena Then
                    acCfr(I).NarDokCena = acCfr(I).DokCena
                    acCfr(I).SredenaNarDokCena = True
                End If
            End If
        Next

        SrediVoTbl(tblCfr, acCfr, wPocIndex, wVoGrupata)
    End Sub


    Private Shared Sub SrediVoTbl(ByVal tblCfr As DataTable, ByVal acCfr() As Cfr, _
                                  ByVal wPocIndex As Integer, _
                                  ByVal wVoGrupata As Integer)

        Dim I, J As Integer

        For I = 0 To wVoGrupata
            J = I

            If acCfr(J).SredenaNarDokCena Then
                tblCfr.Rows(wPocIndex + I)("NarDokCena") = acCfr(J).NarDokCena
            End If

            If acCfr(J).Sredeno <> CfrSredeno.Orig Then
                tblCfr.Rows(wPocIndex + I)("NaracKolic") = acCfr(J).KolicNar
            End If

            If acCfr(J).Sredeno = CfrSredeno.Eliminirano Then
                tblCfr.Rows(wPocIndex + I)("Sredeno") = "E"
            End If

            If Konv.ObjVoStr(tblCfr.Rows(wPocIndex + I)("ImeTipKup")).Trim = "" Then
                tblCfr.Rows(wPocIndex + I)("ImeTipKup") = "nedef"
            End If

            ' A missing or zero object code is stored as "0", and the customer name is used as the
            ' object name.
            If Konv.ObjVoInt(tblCfr.Rows(wPocIndex + I)("Sifra_Obj")) = 0 Then
                tblCfr.Rows(wPocIndex + I)("Sifra_Obj") = "0"
                tblCfr.Rows(wPocIndex + I)("ImeObj") = tblCfr.Rows(wPocIndex + I)("ImeKup")
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only the first wKolkuRedici rows are checked for the "E" mark. AcceptChanges runs only when
    ''' something was deleted, and it also accepts every other pending change in the table.
    ''' </summary>
    Private Shared Sub IzbrisiEliminiraniZapisi(ByVal tblCfr As DataTable, _
                                                ByVal wKolkuRedici As Integer)
        Dim I As Integer
        Dim w_Izb As Boolean = False

        For I = 0 To wKolkuRedici - 1
            With tblCfr.Rows(I)
                If Konv.ObjVoStr(.Item("Sredeno")) = "E" Then
                    .Delete()
                    w_Izb = True
                End If

            End With
        Next

        If w_Izb Then
            tblCfr.AcceptChanges()
        End If
    End Sub

    ''' <summary>
    ''' Searches the whole group, including slots before iW_Orig, for an undelivered ordered row
    ''' whose article is equivalent. Only the first match is used. Example: the partner ordered 10
    ''' with factor 0.5, so the delivered row's order becomes 10 / 0.5 = 20. The partner's order
    ''' becomes 0 and the partner is eliminated.
    ''' </summary>
    Private Shared Sub SrediEkvivArt(ByVal iW_Orig As Integer, _
                                     ByVal iSpari As Integer, _
                                     ByVal wVoGrupata As Integer, _
                                     ByVal acCfr() As Cfr)

        Dim wFaktor As Decimal
        Dim wSlucKolic As Decimal

        For iSpari = 0 To wVoGrupata
            If iSpari <> iW_Orig _
            AndAlso acCfr(iSpari).Sredeno <> CfrSredeno.Eliminirano _
            AndAlso acCfr(iSpari).KolicNar > 0 _
            AndAlso acCfr(iSpari).KolicDok = 0 Then

                If EkvivArtSe(acCfr(iW_Orig).Sifra_Art, _
                              acCfr(iSpari).Sifra_Art, _
                              wFaktor) Then
                    wSlucKolic = acCfr(iSpari).KolicNar
                    acCfr(iSpari).KolicNar = 0
                    acCfr(iSpari).Sredeno = CfrSredeno.Eliminirano

                    acCfr(iW_Orig).KolicNar = wSlucKolic / wFaktor
                    acCfr(iW_Orig).Sredeno = CfrSredeno.EkvivArt
                    Exit For
                End If

            End If
        Next
    End Sub

    ''' <summary>
    ''' Asks the stored procedure for a conversion factor between the two article codes, always
    ''' through the main connection. A factor above zero means the articles are equivalent, which
    ''' also keeps the division in SrediEkvivArt from dividing by zero.
    ''' </summary>
    Private Shared Function EkvivArtSe(ByVal wSifArt1 As String, _
                                       ByVal wSifArt2 As String, _
                                       ByRef wFaktor As Decimal) As Boolean
        Dim SeEkviv As Boolean = False
        wFaktor = 0

        Dim cmd As New SqlClient.SqlCommand()
        Try
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_Ekviv_Art_Dali_Se"
                .Connection = modPrv.cn
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art1", wSifArt1))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art2", wSifArt2))
                .Parameters.Add(New SqlClient.SqlParameter("@Faktor", SqlDbType.Decimal))
                .Parameters("@Faktor").Direction = ParameterDirection.Output
                .Parameters("@Faktor").Scale = 6

                .ExecuteNonQuery()

                wFaktor = Konv.ObjVoDec(cmd.Parameters("@Faktor").Value)
                If wFaktor > 0 Then
                    SeEkviv = True
                End If
            End With

        Catch ex As Exception
            ' On any error the message is shown to the user and False is returned, so the pair is
            ' treated as not equivalent.
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
        End Try

        Return SeEkviv
    End Function

End Class
