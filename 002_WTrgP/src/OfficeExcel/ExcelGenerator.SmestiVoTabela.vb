' Reshapes a flat DataTable of coded source rows into a pivot grid for the Excel generator. It
' also supplies helpers for spreadsheet column letters and for copying one column into a
' two-dimensional array. SmestiVoTabela calls ZemiRazlicniVrednosti twice, once for column codes
' and once for row codes. Each call returns a position-ordered code list and fills a code-to-name
' map; SmestiVoTabela then builds one row per row code and one Decimal column per column code.
' Distinct codes come from Hashtable.Add throwing on a repeated key; the exception is caught and
' that row is skipped.
Option Strict Off
Option Explicit On 

Imports WTrgP
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices.Marshal

Namespace Global.WTrgP.OfficeExcel
Partial Public Class ExcelGenerator


    ''' <summary>
    ''' Copies column liColumnIndex of every row into column 0 of an object array, in row order. VB
    ''' array bounds are upper bounds, so for 3 rows the array is 4 by 2; its last row and all of
    ''' column 1 stay Nothing.
    ''' </summary>
    Private Function CreateArray(ByVal CusDataSample As Object, ByRef lObjDataTable As DataTable, ByVal liColumnIndex As Integer) As Object(,)
        Dim lArray(lObjDataTable.Rows.Count, 1) As Object
        Dim llRowCounter As Integer
        Dim lObjRow As DataRow

        For Each lObjRow In lObjDataTable.Rows
            lArray(llRowCounter, 0) = lObjRow.Item(liColumnIndex)
            llRowCounter += 1
        Next

        CreateArray = lArray
    End Function

    ''' <summary>
    ''' Maps an uppercase letter to its 1-based alphabet position: Asc("A") is 65, so "A" gives 1
    ''' and "Z" gives 26.
    ''' </summary>
    Private Function ConvertToInteger(ByVal lcAlpha As Char) As Integer
        ConvertToInteger = Asc(lcAlpha) - 64
    End Function

    ''' <summary>
    ''' Turns a 1-based column number into spreadsheet-style letters: 1 gives "A", 26 gives "Z", and
    ''' 28 gives "A" &amp; Chr(2 + 64), that is "AB".
    ''' </summary>
    Private Function ConvertToAlpha(ByVal liInt As Integer) As String
        If liInt >= 1 And liInt <= 26 Then
            ConvertToAlpha = Chr(liInt + 64)
            Exit Function
        End If

        If liInt > 26 And liInt <= 52 Then
            ConvertToAlpha = "A" & Chr(liInt - 26 + 64)
            Exit Function
        End If

        If liInt > 26 And liInt <= 52 Then
            ConvertToAlpha = "B" & Chr(liInt - 52 + 64)
            Exit Function
        End If

        ' Above 52, i becomes the smallest number with i * 26 at least liInt - 26, and i picks the
        ' prefix letter. For 53 that is i = 2, giving "B" & Chr(53 - 52 + 64) = "BA"; 78 gives
        ' "BZ" and 79 gives "CA". The result never has more than two letters.
        Dim i As Integer = 0

        Do While i * 26 < liInt - 26
            i += 1
        Loop

        ConvertToAlpha = Chr(i + 64) & Chr(liInt - (i * 26) + 64)
    End Function
    ''' <summary>
    ''' Collects the distinct non-blank codes of column Sifra into a Hashtable keyed 0, 1, 2 ... in
    ''' placement order, and returns it. Each code is added to the caller's SifImeArr with its name
    ''' from column Ime, or with its own text when that name is empty or a single space. cnt rises
    ''' only after both adds succeed, so the returned keys stay contiguous and callers can loop from
    ''' 0 to Count - 1.
    ''' </summary>
    Public Function ZemiRazlicniVrednosti(ByVal dtable As DataTable, ByVal Sifra As String, ByVal Ime As String, ByRef SifImeArr As Hashtable, ByVal DaliRed As Boolean) As Hashtable
        Dim cnt As Integer
        Dim indCnt As Integer
        Dim grp As String
        Dim ki As Integer
        Dim ArrSifraIme As New Hashtable
        Dim ArrIndSifra As New Hashtable
        Dim Row As DataRow

        indCnt = 0
        cnt = 0

        ' Row layout: each group code is preceded by its subrows taken from Sifra_Red_2.
        If DaliRed = True Then
            ' ArrGrSum is shared class state, so it is emptied here and then holds one subrow
            ' count per placed group, in group order.
            ArrGrSum.Clear()
            ki = 0

            Dim Row2 As DataRow
            Dim a, b, c As String
            ' Stores every non-blank code under the integer keys 0, 1, 2 ..., one key per row,
            ' repeats included.
            For Each Row In dtable.Rows
                grp = ObjVoStr(Row.Item(Sifra))
                If ObjVoStr(Row.Item(Sifra)) <> "" AndAlso ObjVoStr(Row.Item(Sifra)) <> " " Then
                    Try
                        ArrIndSifra.Add(indCnt, Row(Sifra))
                        indCnt = indCnt + 1
                    Catch ex As System.Exception
                    End Try
                End If
            Next

            For Each Row In dtable.Rows
                grp = ObjVoStr(Row.Item(Sifra))
                If ObjVoStr(Row.Item(Sifra)) <> "" AndAlso ObjVoStr(Row.Item(Sifra)) <> " " Then
                    Try
                        ' Adding the code itself as a key throws for a code already seen, so the
                        ' block below runs at most once per distinct code.
                        ArrIndSifra.Add(Row(Sifra), "ttttttt")
                        Try
                            grp = ObjVoStr(Row.Item(Sifra))
                            Try
                                ' Finds subrows whose Sifra_Red text equals the current group
                                ' code; reports of type "P" get no subrows. If a subrow code is
                                ' already in SifImeArr, Add throws, and that subrow is neither
                                ' listed nor counted in ki.
                                For Each Row2 In dtable.Rows
                                    a = Left(grp, 2).ToString
                                    b = Left(ObjVoStr(Row2.Item("Sifra_Red_2")), 2).ToString
                                    If (grp = Row2("Sifra_Red").ToString) AndAlso (Me.KojIzvestaj <> "P") Then
                                        Try
                                            c = Row2("Sifra_Red_2").ToString
                                            a = Row2("Ime_Red_2").ToString
                                            SifImeArr.Add(Row2("Sifra_Red_2"), Row2("Ime_Red_2"))
                                            ArrSifraIme.Add(cnt, Row2("Sifra_Red_2"))

                                            ki = ki + 1
                                            cnt = cnt + 1
                                        Catch ex As System.Exception
                                        End Try
                                    End If
                                Next

                                ' The group's own entry follows its subrows. If SifImeArr already
                                ' holds this code, the outer catch skips the listing, the ArrGrSum
                                ' entry and the reset of ki, so those subrows count toward the
                                ' next group.
                                If ObjVoStr(Row(Ime)) = "" OrElse ObjVoStr(Row(Ime)) = " " Then
                                    SifImeArr.Add(Row(Sifra), ObjVoStr(Row(Sifra)))
                                Else
                                    SifImeArr.Add(Row(Sifra), Row(Ime))

                                End If


                                ArrSifraIme.Add(cnt, Row(Sifra))

                                ' Example: a group with subrow codes 11 and 12 yields the
                                ' positions 11, 12, group, and ArrGrSum gets 2.
                                ArrGrSum.Add(ki)
                                ki = 0

                                cnt = cnt + 1
                            Catch ex As System.Exception
                            End Try
                        Catch ex As System.Exception
                        End Try
                    Catch ex As System.Exception

                    End Try

                End If
            Next

            ' Rows whose code is a single space become one trailing "OTHER" entry, unless the code
            ' column is Sifra_Red. Later such rows hit the duplicate key in SifImeArr and are
            ' skipped.
            For Each Row In dtable.Rows
                If ObjVoStr(Row(Sifra)) = " " AndAlso Sifra <> "Sifra_Red" Then
                    Try
                        SifImeArr.Add(Row(Sifra), "OTHER")
                        a = Row(Sifra).ToString
                        If Row(Sifra).ToString = "TT" Then
                            ArrSifraIme.Add(cnt, "TOTAL TT")
                        Else
                            ArrSifraIme.Add(cnt, Row(Sifra))
                        End If

                        cnt = cnt + 1
                    Catch ex As System.Exception
                    End Try
                End If
            Next
        Else

            ' Column layout: codes are listed in the order they first appear, and the throwing Add
            ' drops repeats.
            For Each Row In dtable.Rows
                grp = ObjVoStr(Row.Item(Sifra))
                If Me.KojIzvestaj = "T" Then
                    ' For report type "T", codes whose ObjVoInt value is 2 or 3 are held back so
                    ' they can be placed after the ordinary columns.
                    If ObjVoStr(Row.Item(Sifra)) <> "" AndAlso ObjVoStr(Row.Item(Sifra)) <> " " AndAlso ObjVoInt(Row.Item(Sifra)) <> 2 AndAlso ObjVoInt(Row.Item(Sifra)) <> 3 Then
                        Try
                            Dim grIme As String
                            grIme = ObjVoStr(Row.Item(Ime))
                            grp = ObjVoStr(Row.Item(Sifra))

                            If ObjVoStr(Row(Ime)) = "" OrElse ObjVoStr(Row(Ime)) = " " Then
                                SifImeArr.Add(Row(Sifra), ObjVoStr(Row(Sifra)))
                            Else
                                SifImeArr.Add(Row(Sifra), Row(Ime))
                            End If
                            ArrSifraIme.Add(cnt, Row(Sifra))
                            cnt = cnt + 1

                        Catch ex As System.Exception
                        End Try

                    End If
                Else

                    If ObjVoStr(Row.Item(Sifra)) <> "" AndAlso ObjVoStr(Row.Item(Sifra)) <> " " Then
                        Try
                            Dim grIme As String
                            grIme = ObjVoStr(Row.Item(Ime))
                            grp = ObjVoStr(Row.Item(Sifra))

                            If ObjVoStr(Row(Ime)) = "" OrElse ObjVoStr(Row(Ime)) = " " Then
                                SifImeArr.Add(Row(Sifra), ObjVoStr(Row(Sifra)))
                            Else
                                SifImeArr.Add(Row(Sifra), Row(Ime))
                            End If
                            ArrSifraIme.Add(cnt, Row(Sifra))
                            cnt = cnt + 1

                        Catch ex As System.Exception
                        End Try

                    End If
                End If

            Next
            If Me.KojIzvestaj = "T" Then
                ' A code with value 2 is placed as a "TOTAL KA" entry under key 99999, followed by
                ' the code itself named "WAREHOUSE". A second such row fails on the 99999 key, so
                ' this pair is added once.
                For Each a As DataRow In dtable.Rows
                    If TxtVoInt(a(Sifra).ToString) = 2 Then
                        If Sifra <> "Sifra_Red" Then
                            Try
                                SifImeArr.Add(99999, "TOTAL KA")
                                ArrSifraIme.Add(cnt, 99999)
                                cnt = cnt + 1
                                SifImeArr.Add(a(Sifra), "WAREHOUSE")
                                Dim c As String = a(Sifra).ToString
                                ArrSifraIme.Add(cnt, a(Sifra))
                                cnt = cnt + 1

                            Catch ex As System.Exception

                            End Try
                        End If
                    End If
                Next
                Dim b As String
                ' Code 3 follows as "TOTAL TT". For type "T" the order is ordinary columns, then
                ' TOTAL KA, WAREHOUSE and TOTAL TT where present, then OTHER.
                For Each a As DataRow In dtable.Rows
                    If ObjVoInt(a(Sifra).ToString) = 3 Then
                        If Sifra <> "Sifra_Red" Then
                            Try
                                SifImeArr.Add(a(Sifra), "TOTAL TT")
                                b = a(Sifra).ToString
                                ArrSifraIme.Add(cnt, a(Sifra))
                                cnt = cnt + 1
                            Catch ex As System.Exception
                            End Try
                        End If
                    End If
                Next
            End If
            ' The same single-space "OTHER" entry as in the row layout, placed last.
            For Each Row In dtable.Rows
                If ObjVoStr(Row(Sifra)) = " " AndAlso Sifra <> "Sifra_Red" Then
                    Try
                        SifImeArr.Add(Row(Sifra), "OTHER")
                        Dim c As String
                        c = Row(Sifra).ToString
                        If Row(Sifra).ToString = "TT" Then
                            ArrSifraIme.Add(cnt, "TOTAL TT")
                        Else
                            ArrSifraIme.Add(cnt, Row(Sifra))
                        End If


                        cnt = cnt + 1

                    Catch ex As System.Exception
                    End Try
                End If
            Next

        End If
        Return ArrSifraIme
    End Function

    ''' <summary>
    ''' Pivots NeSredenaTbl into a new table named ImeTabela, taking cell values from column
    ''' ImeKolVrednosti. Each data column is titled by its code's display name. Cells with no
    ''' matching source row stay DBNull.
    ''' </summary>
    Public Function SmestiVoTabela(ByVal NeSredenaTbl As DataTable, ByVal SigraKolOdTbl As String, ByVal SifraRedOdTbl As String, ByVal ImeKolVrednosti As String, ByVal ImeTabela As String, ByVal DaliKumul As Boolean) As DataTable
        Dim PocRedovi As Integer
        Dim ki As Integer
        Dim dr As DataRow
        Dim ArrSifraImeKol As Hashtable
        Dim ArrSifraImeRed As Hashtable
        Dim ArrSifraImeKolInv As Hashtable
        Dim ArrSifraImeRedInv As Hashtable
        Dim dtable As DataTable
        dtable = New DataTable(ImeTabela)
        Dim prvKol As Integer
        Dim Redovi As Integer
        Dim Kolona As Integer
        Dim ib As Integer
        ArrSifraImeKolInv = New Hashtable
        ArrSifraImeRedInv = New Hashtable
        PocRedovi = 0
        Kolona = 0
        Redovi = 0
        ib = 0
        ArrSifraImeKol = New Hashtable
        ArrSifraImeRed = New Hashtable
        ArrSifraImeKol = ZemiRazlicniVrednosti(NeSredenaTbl, SigraKolOdTbl, "Ime_Kolona", ArrSifraImeKolInv, False)
        ' The row pass runs second, so afterwards ArrGrSum describes this table's row groups.
        ArrSifraImeRed = ZemiRazlicniVrednosti(NeSredenaTbl, SifraRedOdTbl, "Ime_Red", ArrSifraImeRedInv, True)
        ' With DaliKumul there is one blank string column before the data; otherwise two leading
        ' columns hold each row's code and name.
        If DaliKumul = True Then
            dtable.Columns.Add("  ", Type.GetType("System.String"))
            ib = 1
        Else
            dtable.Columns.Add("  ", Type.GetType("System.String"))
            dtable.Columns.Add("")
            ib = 2
        End If

        Dim NaiNz As String
        Dim ImeNz As String

        Dim RK As Decimal
        Dim TC As String
        Dim ProcRK As Decimal
        Dim pocKol As Integer
        Dim morKol As Integer
        Dim pocRed As Integer
        Dim morRed As Integer
        Dim prvRed As Integer

        If Me.KojIzvestaj = "T" Then
            prvKol = ArrSifraImeKol.Count - 1
        Else
            prvKol = ArrSifraImeKol.Count - 1
        End If
        For Kolona = 0 To prvKol
            NaiNz = ObjVoStr(ArrSifraImeKolInv.Item(ArrSifraImeKol(Kolona)))
            ' Column names are display names, so two codes with the same name make Columns.Add
            ' throw, and nothing here catches it.
            dtable.Columns.Add(ObjVoStr(ArrSifraImeKolInv.Item(ArrSifraImeKol(Kolona))), Type.GetType("System.Decimal"))
        Next

        dtable.Columns.Add("TOTAL")

        Dim oRow As DataRow


        If DaliKumul = True Then


            ' Rows are added in ArrSifraImeRed position order, so dtable.Rows(Redovi) lines up
            ' with code Redovi in the fill loop.
            For Redovi = 0 To ArrSifraImeRed.Count - 1

                Dim theseValues0() As String = {""}
                dtable.Rows.Add(theseValues0)

            Next
        Else
            Dim NazivNZ As String
            Dim TEC As String

            For Redovi = 0 To ArrSifraImeRed.Count - 1
                NazivNZ = ObjVoStr(ArrSifraImeRed(Redovi))
                TEC = ObjVoStr(ArrSifraImeRedInv.Item(ArrSifraImeRed(Redovi)))
                Dim theseValues() As String = {ObjVoStr(ArrSifraImeRed(Redovi)), ObjVoStr(ArrSifraImeRedInv.Item(ArrSifraImeRed(Redovi)))}
                dtable.Rows.Add(theseValues)

            Next
        End If

        Dim RedTot As Decimal = 0
        Dim oRow2 As DataRow
        Dim oRow11 As DataRow
        Dim RedVredn As String
        Dim Kolvred As String

        Dim kolTot As Decimal
        Dim oRow3 As DataRow
        Dim oRow4 As DataRow
        Dim oRow33 As DataRow
        Dim oRow44 As DataRow
        Dim oRow332 As DataRow
        Dim oRow442 As DataRow
        Dim vres As String
        Dim oRow5 As DataRow

        ' Every pivot cell scans all source rows, so the cost is rows × columns × source rows.
        ' When several source rows match a cell, the last one's value stays.
        For Redovi = 0 To ArrSifraImeRed.Count - 1
            For Kolona = 0 To ArrSifraImeKol.Count - 1
                For PocRedovi = 0 To NeSredenaTbl.Rows.Count - 1
                    ' Report types "R" and "K" match on the subrow code Sifra_Red_2, and the
                    ' others match on Sifra_Red. Equals compares the boxed values, so the types
                    ' must agree: Integer 5 does not equal String "5".
                    If KojIzvestaj = "R" OrElse KojIzvestaj = "K" Then
                        If NeSredenaTbl.Rows(PocRedovi).Item("Sifra_Kolona").Equals(ArrSifraImeKol(Kolona)) AndAlso NeSredenaTbl.Rows(PocRedovi).Item("Sifra_Red_2").Equals(ArrSifraImeRed(Redovi)) Then
                            Kolvred = Microsoft.VisualBasic.Left(ImeKolVrednosti, 4)
                            ' When the value column name begins with "Proc", no cell is written.
                            If Microsoft.VisualBasic.Left(ImeKolVrednosti, 4) <> "Proc" Then
                                kolTot = ObjVoDec(NeSredenaTbl.Rows(PocRedovi).Item(ImeKolVrednosti))

                                ' The cell is addressed by the same display name that was used to
                                ' create its column.
                                dtable.Rows(Redovi).Item(ObjVoStr(ArrSifraImeKolInv.Item(ArrSifraImeKol(Kolona)))) = kolTot
                                RedTot = RedTot + kolTot
                            End If
                        End If
                    Else
                        If NeSredenaTbl.Rows(PocRedovi).Item("Sifra_Kolona").Equals(ArrSifraImeKol(Kolona)) AndAlso NeSredenaTbl.Rows(PocRedovi).Item("Sifra_Red").Equals(ArrSifraImeRed(Redovi)) Then
                            Kolvred = Microsoft.VisualBasic.Left(ImeKolVrednosti, 4)
                            If Microsoft.VisualBasic.Left(ImeKolVrednosti, 4) <> "Proc" Then
                                kolTot = ObjVoDec(NeSredenaTbl.Rows(PocRedovi).Item(ImeKolVrednosti))

                                dtable.Rows(Redovi).Item(ObjVoStr(ArrSifraImeKolInv.Item(ArrSifraImeKol(Kolona)))) = kolTot
                                RedTot = RedTot + kolTot
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With no row codes, three blank-named columns and three rows of empty strings are added,
        ' so the result always has rows.
        If dtable.Rows.Count = 0 Then
            dtable.Columns.Add("   ")
            dtable.Columns.Add("    ")
            dtable.Columns.Add("     ")

            Dim theseValues0() As String = {"", ""}
            dtable.Rows.Add(theseValues0)
            dtable.Rows.Add(theseValues0)
            dtable.Rows.Add(theseValues0)
        End If

        Return dtable
    End Function


End Class
End Namespace
