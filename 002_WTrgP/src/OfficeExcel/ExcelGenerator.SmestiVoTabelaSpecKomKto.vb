' Builds a two-table DataSet from the rows of the first table of NeSredDs, grouped first by Kto
' and then by SifraPodel. A first pass collects each distinct Kto and each distinct Kto/SifraPodel
' pair in first-seen order. Second, for each account it writes a header row, then per sub-group a
' header row, numbered detail rows and a total row, and closes with an account total row. Accounts
' whose first row has Sifra_Za 1 go to table "0" and those with 2 go to table "1". While writing,
' it appends per-group row counts to Sum1/Sum3 and per-account row counts to Sum2/Sum4.
#Region "Imports"
Imports Microsoft.Office.Interop.Excel
Imports WTrgP.Funkcii
Imports System.Runtime.InteropServices.Marshal
#End Region
Namespace OfficeExcel
    Partial Public Class ExcelGenerator
        ''' <summary>
        ''' The source rows must carry Kto, ImeAnal, Sifra_Za, SifraPodel, ImePodel, Sifra_Kup,
        ''' ImeKup, Dolzi and Pobaruva. The Sum lists are only appended to, never cleared, so the
        ''' caller receives its own lists extended. SamoSaldo selects one signed Saldo column
        ''' instead of the split Saldo Dolzi / Saldo Pobaruva pair.
        ''' </summary>
        Public Function SmestiVoTabelaSpecKomKto _
                       (ByVal NeSredDs As DataSet, _
                        ByRef Sum1 As ArrayList, _
                        ByRef Sum2 As ArrayList, _
                        ByRef Sum3 As ArrayList, _
                        ByRef Sum4 As ArrayList, _
                        ByVal SamoSaldo As Boolean) As DataSet
            Dim SpecKomKto As New DataSet
            ' Acts only as a set of seen Kto values. Hashtable.Add throws on a duplicate key and
            ' the empty Catch swallows it, so the lists below receive data from the first row of
            ' each Kto only.
            Dim GlobalSmetka As New Hashtable
            ' Same first-seen filter as GlobalSmetka, but keyed on the Kto/SifraPodel pair.
            Dim GlobalPodel As New Hashtable
            ' Parallel lists indexed together by i: KomintK holds the Kto value, Kto holds
            ' ImeAnal, and SifraZach holds Sifra_Za. All three come from the first row of each
            ' Kto.
            Dim SifraZach, KomintK, Kto As New ArrayList
            ' Parallel lists indexed together by j, with one entry per distinct Kto/SifraPodel
            ' pair.
            Dim KomintPodel, SifraPodel, ImePodel As New ArrayList
            Dim R As DataRow

            ' Counts the rows added since the last sub-group total row, excluding that total row.
            ' Each value is stored in Sum1 or Sum3 when a sub-group closes.
            Dim Rb As Integer = 0
            ' Counts the rows of one account block, excluding the account total row. The value is
            ' stored in Sum2 or Sum4 when the account closes.
            Dim Rb2 As Integer = 0
            ' The ...Sub totals cover one sub-group and the plain totals below cover one account.
            ' DolziSo3 sums non-negative balances (or every balance when SamoSaldo), while
            ' DolziSo4 sums negative balances and keeps them negative.
            Dim DolziSo1Sub As Decimal = 0
            Dim PobaruvaSo1Sub As Decimal = 0
            Dim DolziSo3Sub As Decimal = 0
            Dim DolziSo4Sub As Decimal = 0
            Dim DolziSo1 As Decimal = 0
            Dim PobaruvaSo1 As Decimal = 0
            Dim DolziSo3 As Decimal = 0
            Dim DolziSo4 As Decimal = 0
            For Each R In NeSredDs.Tables(0).Rows
                Try
                    ' The hashtable Add runs first so that a duplicate throws before any list is
                    ' touched. This keeps the three lists the same length and aligned by index.
                    GlobalSmetka.Add(R("Kto"), "")
                    KomintK.Add(R("Kto"))
                    Kto.Add(R("ImeAnal"))
                    SifraZach.Add(R("Sifra_Za"))
                Catch ex As Exception

                End Try
                Try
                    ' The key is the Kto length, a bar, then Kto and SifraPodel. The length prefix
                    ' keeps pairs apart that would otherwise join into the same string: Kto "12"
                    ' with "3" gives "2|123", while Kto "1" with "23" gives "1|123".
                    GlobalPodel.Add _
                        (CStr(Konv.ObjVoStr(R("Kto")).Length) + "|" + _
                         Konv.ObjVoStr(R("Kto")) + Konv.ObjVoStr(R("SifraPodel")), "")
                    KomintPodel.Add(R("Kto"))
                    SifraPodel.Add(R("SifraPodel"))
                    ImePodel.Add(R("ImePodel"))
                Catch ex As Exception

                End Try
            Next
            ' The four leading columns get names with different numbers of spaces because
            ' DataTable column names must be unique. Columns added without a type store every
            ' value as a string, so decimals end up here as text.
            SpecKomKto.Tables.Add("0")
            SpecKomKto.Tables(0).Columns.Add("   ")
            SpecKomKto.Tables(0).Columns.Add("      ")
            SpecKomKto.Tables(0).Columns.Add("         ")
            SpecKomKto.Tables(0).Columns.Add("           ")
            SpecKomKto.Tables(0).Columns.Add("R.Br")
            SpecKomKto.Tables(0).Columns.Add("Sif.Komint")
            SpecKomKto.Tables(0).Columns.Add("Ime Komint")
            SpecKomKto.Tables(0).Columns.Add("Dolzi")
            SpecKomKto.Tables(0).Columns.Add("Pobaruva")
            ' This gives 10 columns with SamoSaldo and 11 without, which matches exactly the
            ' number of values passed by the detail and total rows below.
            If SamoSaldo Then
                SpecKomKto.Tables(0).Columns.Add("Saldo")
            Else
                SpecKomKto.Tables(0).Columns.Add("Saldo Dolzi")
                SpecKomKto.Tables(0).Columns.Add("Saldo Pobaruva")
            End If
            ' Detail numbering runs on across all sub-groups of one account and restarts only
            ' after that account's total row.
            Dim Primo As Integer = 0
            With SpecKomKto.Tables(0).Rows
                For i = 0 To KomintK.Count - 1
                    ' Only accounts whose first row has Sifra_Za 1 appear in this table. Accounts
                    ' with values other than 1 or 2 appear in neither table.
                    If Konv.ObjVoInt(SifraZach(i)) = 1 Then
                        ' The account header fills only the first two columns; the remaining
                        ' columns stay null.
                        .Add(KomintK(i), Kto(i))
                        Rb += 1
                        Rb2 += 1
                        For j = 0 To SifraPodel.Count - 1
                            ' Keys are compared in string form. Each account has at least one
                            ' sub-group, because the first row of a new Kto always also adds a new
                            ' pair.
                            If Konv.ObjVoStr(KomintK(i)) = _
                               Konv.ObjVoStr(KomintPodel(j)) Then
                                .Add("", "", _
                                     SifraPodel(j), _
                                     ImePodel(j))
                                Rb += 1
                                Rb2 += 1
                                ' Every pair rescans all source rows, so the work grows with
                                ' accounts × pairs × rows. Detail rows keep the source order
                                ' within a sub-group.
                                For Each R In NeSredDs.Tables(0).Rows
                                    If Konv.ObjVoStr(KomintK(i)) = _
                                    Konv.ObjVoStr(R("Kto")) AndAlso _
                                    Konv.ObjVoStr(SifraPodel(j)) = _
                                    Konv.ObjVoStr(R("SifraPodel")) Then
                                        Primo += 1
                                        If SamoSaldo Then
                                            .Add("", "", "", "", _
                                                 Primo, _
                                                 R("Sifra_Kup"), _
                                                 R("ImeKup"), _
                                                 R("Dolzi"), _
                                                 R("Pobaruva"), _
                                                 Konv.ObjVoDec(R("Dolzi")) - _
                                                   Konv.ObjVoDec(R("Pobaruva")))
                                        Else
                                            ' The balance goes into the column that matches its
                                            ' sign. For example, Dolzi 100 and Pobaruva 150 give
                                            ' Saldo Dolzi 0 and Saldo Pobaruva -50. A zero balance
                                            ' counts as Dolzi.
                                            If Konv.ObjVoDec(R("Dolzi")) - _
                                               Konv.ObjVoDec(R("Pobaruva")) >= 0 Then

                                                .Add("", "", "", "", _
                                                     Primo, _
                                                     R("Sifra_Kup"), _
                                                     R("ImeKup"), _
                                                     R("Dolzi"), _
                                                     R("Pobaruva"), _
                                                     Konv.ObjVoDec(R("Dolzi")) - _
                                                     Konv.ObjVoDec(R("Pobaruva")), 0)
                                            Else
                                                .Add("", "", "", "", _
                                                     Primo, _
                                                     R("Sifra_Kup"), _
                                                     R("ImeKup"), _
                                                     R("Dolzi"), _
                                                     R("Pobaruva"), _
                                                     0, Konv.ObjVoDec(R("Dolzi")) - _
                                                        Konv.ObjVoDec(R("Pobaruva")))
                                            End If
                                        End If
                                        Rb += 1
                                        Rb2 += 1
                                        ' Debit and credit sums are kept for the sub-group and for
                                        ' the account at the same time; the account sums are added
                                        ' further down.
                                        DolziSo1Sub += Konv.ObjVoDec(R("Dolzi"))
                                        PobaruvaSo1Sub += Konv.ObjVoDec(R("Pobaruva"))
                                        If SamoSaldo Then
                                            DolziSo3Sub += _
                                            Konv.ObjVoDec(R("Dolzi")) - _
                                            Konv.ObjVoDec(R("Pobaruva"))
                                            DolziSo3 += _
                                            Konv.ObjVoDec(R("Dolzi")) - _
                                                Konv.ObjVoDec(R("Pobaruva"))
                                        Else
                                            ' The same sign test as the detail row. With balances
                                            ' 30 and -50, DolziSo3 gets 30 and DolziSo4 gets -50,
                                            ' so the total rows match the detail columns.
                                            If Konv.ObjVoDec(R("Dolzi")) - _
                                               Konv.ObjVoDec(R("Pobaruva")) >= 0 Then
                                                DolziSo3Sub += _
                                                Konv.ObjVoDec(R("Dolzi")) - _
                                                Konv.ObjVoDec(R("Pobaruva"))
                                                DolziSo3 += _
                                                Konv.ObjVoDec(R("Dolzi")) - _
                                                    Konv.ObjVoDec(R("Pobaruva"))
                                            Else
                                                DolziSo4Sub += _
                                                Konv.ObjVoDec(R("Dolzi")) - _
                                                Konv.ObjVoDec(R("Pobaruva"))
                                                DolziSo4 += _
                                                Konv.ObjVoDec(R("Dolzi")) - _
                                                    Konv.ObjVoDec(R("Pobaruva"))

                                            End If
                                        End If
                                        DolziSo1 += Konv.ObjVoDec(R("Dolzi"))
                                        PobaruvaSo1 += Konv.ObjVoDec(R("Pobaruva"))
                                    End If
                                Next
                                If SamoSaldo Then
                                    ' The sub-group total puts its label in the second column and
                                    ' the code and name in the third and fourth. The sums land
                                    ' under Dolzi, Pobaruva and the Saldo column(s).
                                    .Add("", " Vkupno za : ", SifraPodel(j), ImePodel(j), _
                                         "", "", "", DolziSo1Sub, PobaruvaSo1Sub, DolziSo3Sub)
                                Else
                                    .Add("", " Vkupno za : ", SifraPodel(j), ImePodel(j), _
                                         "", "", "", DolziSo1Sub, PobaruvaSo1Sub, DolziSo3Sub, DolziSo4Sub)
                                End If
                                ' These must be cleared here, otherwise the next sub-group's total
                                ' would include this one's rows.
                                DolziSo1Sub = Decimal.Zero
                                PobaruvaSo1Sub = Decimal.Zero
                                DolziSo3Sub = Decimal.Zero
                                DolziSo4Sub = Decimal.Zero
                                ' Example: in the first sub-group of the first account with 3
                                ' details, Rb is 1 account header + 1 sub-group header + 3 = 5. A
                                ' later sub-group of the same account gives 1 + its detail count.
                                Sum1.Add(Rb)
                                Rb = 0
                                ' Rb2 counts the sub-group total row, but Rb was just reset and
                                ' leaves it out.
                                Rb2 += 1
                            End If
                        Next
                        Primo = 0
                        If SamoSaldo Then
                            ' The account total puts Kto and ImeAnal joined by two spaces in the
                            ' second column, with sums for all of the account's sub-groups.
                            .Add(" Vkupno za :", Konv.ObjVoStr(KomintK(i)) + _
                                 "  " + Konv.ObjVoStr(Kto(i)), "", _
                                 "", "", "", "", DolziSo1, PobaruvaSo1, _
                                 DolziSo3)
                        Else
                            .Add(" Vkupno za :", Konv.ObjVoStr(KomintK(i)) + _
                                 "  " + Konv.ObjVoStr(Kto(i)), "", _
                                 "", "", "", "", DolziSo1, PobaruvaSo1, _
                                 DolziSo3, DolziSo4)
                        End If
                        DolziSo1 = Decimal.Zero
                        PobaruvaSo1 = Decimal.Zero
                        DolziSo3 = Decimal.Zero
                        DolziSo4 = Decimal.Zero
                        ' Example: an account with one sub-group of 3 details gives 1 header + 1
                        ' sub-group header + 3 + 1 sub-group total = 6. The account total row is
                        ' not included.
                        Sum2.Add(Rb2)
                        Rb2 = 0
                        ' Counts the account total row into Rb, so the next account's first Sum1
                        ' entry also includes this row. For example, a following account with one
                        ' 2-detail group gives 1 + 1 + 1 + 2 = 5.
                        Rb += 1
                    End If
                Next
            End With
            ' The second table has the same layout, but the code and name headers end with a
            ' period. It is filled with the same logic for accounts whose Sifra_Za is 2.
            SpecKomKto.Tables.Add("1")
            SpecKomKto.Tables(1).Columns.Add("   ")
            SpecKomKto.Tables(1).Columns.Add("      ")
            SpecKomKto.Tables(1).Columns.Add("         ")
            SpecKomKto.Tables(1).Columns.Add("           ")
            SpecKomKto.Tables(1).Columns.Add("R.Br")
            SpecKomKto.Tables(1).Columns.Add("Sif.Komint.")
            SpecKomKto.Tables(1).Columns.Add("Ime Komint.")
            SpecKomKto.Tables(1).Columns.Add("Dolzi")
            SpecKomKto.Tables(1).Columns.Add("Pobaruva")
            If SamoSaldo Then
                SpecKomKto.Tables(1).Columns.Add("Saldo")
            Else
                SpecKomKto.Tables(1).Columns.Add("Saldo Dolzi")
                SpecKomKto.Tables(1).Columns.Add("Saldo Pobaruva")
            End If
            ' Only Primo is reset here; Rb and Rb2 carry their values over from the first table's
            ' loop.
            Primo = 0
            With SpecKomKto.Tables(1).Rows
                For i = 0 To KomintK.Count - 1
                    ' Matches on Sifra_Za 2, which keeps these accounts out of table "0".
                    If Konv.ObjVoInt(SifraZach(i)) = 2 Then
                        .Add(KomintK(i), Kto(i))
                        Rb += 1
                        Rb2 += 1
                        For j = 0 To SifraPodel.Count - 1
                            If Konv.ObjVoStr(KomintK(i)) = _
                               Konv.ObjVoStr(KomintPodel(j)) Then
                                .Add("", "", _
                                     SifraPodel(j), _
                                     ImePodel(j))
                                Rb += 1
                                Rb2 += 1
                                For Each R In NeSredDs.Tables(0).Rows
                                    If Konv.ObjVoStr(KomintK(i)) = _
                                    Konv.ObjVoStr(R("Kto")) AndAlso _
                                    Konv.ObjVoStr(SifraPodel(j)) = _
                                    Konv.ObjVoStr(R("SifraPodel")) Then
                                        Primo += 1
                                        If SamoSaldo Then
                                            .Add("", "", "", "", _
                                                 Primo, _
                                                 R("Sifra_Kup"), _
                                                 R("ImeKup"), _
                                                 R("Dolzi"), _
                                                 R("Pobaruva"), _
                                                 Konv.ObjVoDec(R("Dolzi")) - _
                                                   Konv.ObjVoDec(R("Pobaruva")))
                                        Else
                                            If Konv.ObjVoDec(R("Dolzi")) - _
                                               Konv.ObjVoDec(R("Pobaruva")) >= 0 Then

                                                .Add("", "", "", "", _
                                                     Primo, _
                                                     R("Sifra_Kup"), _
                                                     R("ImeKup"), _
                                                     R("Dolzi"), _
                                                     R("Pobaruva"), _
                                                     Konv.ObjVoDec(R("Dolzi")) - _
                                                     Konv.ObjVoDec(R("Pobaruva")), 0)
                                            Else
                                                .Add("", "", "", "", _
                                                     Primo, _
                                                     R("Sifra_Kup"), _
                                                     R("ImeKup"), _
                                                     R("Dolzi"), _
                                                     R("Pobaruva"), _
                                                     0, Konv.ObjVoDec(R("Dolzi")) - _
                                                        Konv.ObjVoDec(R("Pobaruva")))
                                            End If
                                        End If
                                        Rb += 1
                                        Rb2 += 1
                                        DolziSo1Sub += Konv.ObjVoDec(R("Dolzi"))
                                        PobaruvaSo1Sub += Konv.ObjVoDec(R("Pobaruva"))
                                        If SamoSaldo Then
                                            DolziSo3Sub += _
                                            Konv.ObjVoDec(R("Dolzi")) - _
                                            Konv.ObjVoDec(R("Pobaruva"))
                                            DolziSo3 += _
                                            Konv.ObjVoDec(R("Dolzi")) - _
                                                Konv.ObjVoDec(R("Pobaruva"))
                                        Else
                                            If Konv.ObjVoDec(R("Dolzi")) - _
                                               Konv.ObjVoDec(R("Pobaruva")) >= 0 Then
                                                DolziSo3Sub += _
                                                Konv.ObjVoDec(R("Dolzi")) - _
                                                Konv.ObjVoDec(R("Pobaruva"))
                                                DolziSo3 += _
                                                Konv.ObjVoDec(R("Dolzi")) - _
                                                    Konv.ObjVoDec(R("Pobaruva"))
                                            Else
                                                DolziSo4Sub += _
                                                Konv.ObjVoDec(R("Dolzi")) - _
                                                Konv.ObjVoDec(R("Pobaruva"))
                                                DolziSo4 += _
                                                Konv.ObjVoDec(R("Dolzi")) - _
                                                    Konv.ObjVoDec(R("Pobaruva"))

                                            End If
                                        End If
                                        DolziSo1 += Konv.ObjVoDec(R("Dolzi"))
                                        PobaruvaSo1 += Konv.ObjVoDec(R("Pobaruva"))
                                    End If
                                Next
                                If SamoSaldo Then
                                    .Add("", " Vkupno za : ", SifraPodel(j), ImePodel(j), _
                                         "", "", "", DolziSo1Sub, PobaruvaSo1Sub, DolziSo3Sub)
                                Else
                                    .Add("", " Vkupno za : ", SifraPodel(j), ImePodel(j), _
                                         "", "", "", DolziSo1Sub, PobaruvaSo1Sub, DolziSo3Sub, DolziSo4Sub)
                                End If
                                DolziSo1Sub = Decimal.Zero
                                PobaruvaSo1Sub = Decimal.Zero
                                DolziSo3Sub = Decimal.Zero
                                DolziSo4Sub = Decimal.Zero
                                ' Sub-group counts for table "1" go to Sum3, with the same meaning
                                ' as Sum1.
                                Sum3.Add(Rb)
                                Rb = 0
                                Rb2 += 1
                            End If
                        Next
                        Primo = 0
                        If SamoSaldo Then

                            .Add(" Vkupno za :", Konv.ObjVoStr(KomintK(i)) + _
                                 "  " + Konv.ObjVoStr(Kto(i)), "", _
                                 "", "", "", "", DolziSo1, PobaruvaSo1, _
                                 DolziSo3)
                        Else
                            .Add(" Vkupno za :", Konv.ObjVoStr(KomintK(i)) + _
                                 "  " + Konv.ObjVoStr(Kto(i)), "", _
                                 "", "", "", "", DolziSo1, PobaruvaSo1, _
                                 DolziSo3, DolziSo4)
                        End If
                        DolziSo1 = Decimal.Zero
                        PobaruvaSo1 = Decimal.Zero
                        DolziSo3 = Decimal.Zero
                        DolziSo4 = Decimal.Zero
                        ' Account block counts for table "1" go to Sum4, with the same meaning as
                        ' Sum2.
                        Sum4.Add(Rb2)
                        Rb2 = 0
                        Rb += 1
                    End If
                Next
            End With
            ' An empty table gets one row with three empty strings and null in the other columns,
            ' so each returned table has at least one row.
            If SpecKomKto.Tables(0).Rows.Count < 1 Then
                SpecKomKto.Tables(0).Rows.Add("", "", "")
            End If
            If SpecKomKto.Tables(1).Rows.Count < 1 Then
                SpecKomKto.Tables(1).Rows.Add("", "", "")
            End If
            ' Table "0" is always index 0 and table "1" is always index 1, because they are added
            ' in that order.
            Return SpecKomKto
        End Function
    End Class
End Namespace
