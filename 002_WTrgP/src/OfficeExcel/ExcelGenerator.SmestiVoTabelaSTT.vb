' Flattens a four-level code hierarchy (a top code, then KHier3, KHier2 and KHier codes) from one
' source table into a single 48-column table for an Excel sheet. One pass over the source rows
' collects each distinct code per level, in first-seen order, into parallel lists, each entry also
' holding its parent code. Nested loops then walk those lists top-down and emit article rows
' first, followed by a summary row for each level as it closes. A caller-supplied list receives
' one tag per emitted row so later formatting can tell row kinds apart.
Namespace OfficeExcel
Partial Public Class ExcelGenerator

    ''' <summary>
    ''' Returns a new DataSet and leaves NeSredDs unchanged; delArt is appended to, never cleared,
    ''' so its entries line up with the returned rows only if it arrives empty.
    ''' </summary>
    Function SmestiVoTabelaSTT(ByVal NeSredDs As DataSet, ByVal datDo As Date, ByVal Sto As String, ByVal iminja As String, ByRef delArt As ArrayList) As DataSet
        Dim row As Data.DataRow
        Dim ds As New DataSet()
        ' These Hashtables act only as sets: Add raises an exception on a duplicate key, which
        ' ends that Try block before the list appends, so each key reaches the lists once.
        Dim vpj As Hashtable = New Hashtable()
        Dim kHier3 As Hashtable = New Hashtable()
        Dim kHier2 As Hashtable = New Hashtable()
        Dim kHier As Hashtable = New Hashtable()
        ' Lists sharing a level are parallel: index n in each describes the same distinct code,
        ' e.g. arSifVpj(n) and arVpj(n) are one top code and its name.
        Dim arVpj As New ArrayList
        Dim arSifVpj As New ArrayList
        Dim arKHier3 As New ArrayList
        Dim arSifVpjIkHier3 As New ArrayList
        Dim arNazKHier3 As New ArrayList
        Dim arKHier2 As New ArrayList
        Dim arSifVpjIkHier2 As New ArrayList
        Dim arSifKHier2 As New ArrayList
        Dim arNazKHier2 As New ArrayList
        Dim arKHier As New ArrayList
        Dim arSifVpjIkHier As New ArrayList
        Dim arSifKHier As New ArrayList
        Dim arNazKHier As New ArrayList

        For Each row In NeSredDs.Tables(0).Rows
            Try
                vpj.Add(row.Item("Sifra_Vpj"), "")

                arSifVpj.Add(Konv.ObjVoStr(row.Item("Sifra_Vpj")))
                arVpj.Add(row.Item("Ime_Vpj"))
            Catch ex As Exception
            End Try


            Try
                ' The key joins the top code and the KHier3 code, so the same KHier3 under two top
                ' codes yields two entries.
                kHier3.Add(Konv.ObjVoStr(row.Item("Sifra_Vpj")) & Konv.ObjVoStr(row.Item("Sifra_KHier3")), "")
                arSifVpjIkHier3.Add(Konv.ObjVoStr(row.Item("Sifra_Vpj")))
                arKHier3.Add(Konv.ObjVoStr(row.Item("Sifra_KHier3")))
                arNazKHier3.Add(row.Item(iminja & "3"))
            Catch ex As Exception
            End Try

            Try
                kHier2.Add(Konv.ObjVoStr(row.Item("Sifra_Vpj")) & Konv.ObjVoStr(row.Item("Sifra_KHier2")), "")
                arSifVpjIkHier2.Add(Konv.ObjVoStr(row.Item("Sifra_Vpj")))
                ' For a KHier2 entry this stores its parent KHier3 code, taken from the first row
                ' that introduced the pair.
                arSifKHier2.Add(Konv.ObjVoStr(row.Item("Sifra_KHier3")))
                arKHier2.Add(Konv.ObjVoStr(row.Item("Sifra_KHier2")))
                arNazKHier2.Add(row.Item(iminja & "2"))
            Catch ex As Exception
            End Try

            Try
                kHier.Add(Konv.ObjVoStr(row.Item("Sifra_Vpj")) & Konv.ObjVoStr(row.Item("Sifra_KHier")), "")
                arSifVpjIkHier.Add(Konv.ObjVoStr(row.Item("Sifra_Vpj")))
                ' Likewise the parent KHier2 code of each KHier entry, used later to attach leaves
                ' to their group.
                arSifKHier.Add(Konv.ObjVoStr(row.Item("Sifra_KHier2")))
                arKHier.Add(Konv.ObjVoStr(row.Item("Sifra_KHier")))
                arNazKHier.Add(row.Item(iminja))
            Catch ex As Exception
            End Try

        Next

        ds.Tables.Add("Table1")
        ds.Tables(0).Columns.Add("   ")
        ds.Tables(0).Columns.Add("Category")
        ds.Tables(0).Columns.Add("Group")
        ds.Tables(0).Columns.Add("Subgroup")
        ds.Tables(0).Columns.Add("GLOBE Code")
        ds.Tables(0).Columns.Add("GLOBE Description")
        ds.Tables(0).Columns.Add("Weight (gr)")
        ds.Tables(0).Columns.Add("Units/carton")
        ds.Tables(0).Columns.Add("Cartons/pallet")

        ' With datDo in March 2024 these give "1/23 (Sto)" through "12/23 (Sto)", where Sto is the
        ' passed unit text; Substring(2) keeps the last two digits of a four-digit year.
        For i As Integer = 1 To 12
            ds.Tables(0).Columns.Add(i.ToString & "/" & Konv.ObjVoStr(datDo.Year - 1).Substring(2) & " (" & Sto & ")")
        Next

        ' The previous year's cumulative header always spans the full year, while the current one
        ' ends at datDo, e.g. "01.01-15.3.24Cumulative (…)" with no zero padding.
        ds.Tables(0).Columns.Add("01.01-31.12." & Konv.ObjVoStr(datDo.Year - 1).Substring(2) & "Cumulative (" & Sto & ")")

        For i As Integer = 1 To 12
            ds.Tables(0).Columns.Add(i.ToString & "/" & Konv.ObjVoStr(datDo.Year).Substring(2) & " (" & Sto & ")")
        Next
        ds.Tables(0).Columns.Add("01.01-" & Konv.ObjVoStr(datDo.Day) & "." & Konv.ObjVoStr(datDo.Month) & "." & Konv.ObjVoStr(datDo.Year).Substring(2) & "Cumulative (" & Sto & ")")
        ' The thirteen trailing columns get no values in this method; every row leaves them empty.
        ds.Tables(0).Columns.Add("% Total Sales (Cumulative)")
        ds.Tables(0).Columns.Add("% Total Channel Sales (Cumulative)")
        ds.Tables(0).Columns.Add("LAST 3 MONTHS' AVG (" & Sto & ")")
        ds.Tables(0).Columns.Add("Sales To Trade (" & Sto & ")")
        ds.Tables(0).Columns.Add("% total sales")
        ds.Tables(0).Columns.Add("TIME GONE")
        ds.Tables(0).Columns.Add("Linear projection for current month")
        ds.Tables(0).Columns.Add("Linear projection / Last 3 Month Average")
        ds.Tables(0).Columns.Add("Linear projection /last month")
        ds.Tables(0).Columns.Add("Ratio STT / Last 3 Month Average")
        ds.Tables(0).Columns.Add("Ratio STT  / last month")
        ds.Tables(0).Columns.Add("Sales target")
        ds.Tables(0).Columns.Add("Index (Cum sales/Sales target)")


        With ds.Tables(0)

            ' Traversal is top code, then KHier3, KHier2 and KHier entries matching both the
            ' parent code and the same top code; the summary row for each level is added after its
            ' children, so totals follow their details.
            For i As Integer = 0 To arSifVpj.Count - 1 'vpj
                For j As Integer = 0 To arKHier3.Count - 1 'kHier3
                    If Konv.ObjVoStr(arSifVpj(i)) = Konv.ObjVoStr(arSifVpjIkHier3(j)) Then
                        For k As Integer = 0 To arKHier2.Count - 1 'kHier2
                            If Konv.ObjVoStr(arKHier3(j)) = Konv.ObjVoStr(arSifKHier2(k)) AndAlso _
                               Konv.ObjVoStr(arSifVpj(i)) = Konv.ObjVoStr(arSifVpjIkHier2(k)) Then

                                For l As Integer = 0 To arKHier.Count - 1 'kHier
                                    If Konv.ObjVoStr(arKHier2(k)) = Konv.ObjVoStr(arSifKHier(l)) AndAlso _
                                       Konv.ObjVoStr(arSifVpj(i)) = Konv.ObjVoStr(arSifVpjIkHier(l)) Then


                                        ' All source rows are rescanned for each matching KHier
                                        ' entry, so every row with that KHier and top code becomes
                                        ' an article row.
                                        For Each rr As Data.DataRow In NeSredDs.Tables(0).Rows

                                            If Konv.ObjVoStr(rr.Item("Sifra_KHier")) = Konv.ObjVoStr(arKHier(l)) AndAlso _
                                       Konv.ObjVoStr(arSifVpj(i)) = Konv.ObjVoStr(rr.Item("Sifra_Vpj")) Then

                                                ' The article name comes from Alt_Ime when
                                                ' alternative names are requested, otherwise from
                                                ' ImeArt.
                                                If iminja = "Alt_ImeKHier" Then
                                                    ' Values fill columns by position: the empty string
                                                    ' lands in the prior-year cumulative column, and B1
                                                    ' to B12 fill the current-year months. Each article
                                                    ' row is tagged "E".
                                                    .Rows.Add("", "", "", Konv.ObjVoStr(rr.Item("Sifra_KHier")), Konv.ObjVoStr(rr.Item("Sifra_Art")), rr.Item("Alt_Ime"), rr.Item("Tezina"), rr.Item("ImaKomerc"), rr.Item("ImaPaleta"), rr.Item("A1"), rr.Item("A2"), rr.Item("A3"), rr.Item("A4"), rr.Item("A5"), rr.Item("A6"), rr.Item("A7"), rr.Item("A8"), rr.Item("A9"), rr.Item("A10"), rr.Item("A11"), rr.Item("A12"), "", rr.Item("B1"), rr.Item("B2"), rr.Item("B3"), rr.Item("B4"), rr.Item("B5"), rr.Item("B6"), rr.Item("B7"), rr.Item("B8"), rr.Item("B9"), rr.Item("B10"), rr.Item("B11"), rr.Item("B12"))
                                                    delArt.Add("E")
                                                Else
                                                    .Rows.Add("", "", "", Konv.ObjVoStr(rr.Item("Sifra_KHier")), Konv.ObjVoStr(rr.Item("Sifra_Art")), rr.Item("ImeArt"), rr.Item("Tezina"), rr.Item("ImaKomerc"), rr.Item("ImaPaleta"), rr.Item("A1"), rr.Item("A2"), rr.Item("A3"), rr.Item("A4"), rr.Item("A5"), rr.Item("A6"), rr.Item("A7"), rr.Item("A8"), rr.Item("A9"), rr.Item("A10"), rr.Item("A11"), rr.Item("A12"), "", rr.Item("B1"), rr.Item("B2"), rr.Item("B3"), rr.Item("B4"), rr.Item("B5"), rr.Item("B6"), rr.Item("B7"), rr.Item("B8"), rr.Item("B9"), rr.Item("B10"), rr.Item("B11"), rr.Item("B12"))
                                                    delArt.Add("E")
                                                End If

                                            End If
                                        Next
                                    End If

                                Next
                                ' Group row tagged "C": its code goes in Group and its name in
                                ' Subgroup, one column right of its KHier3 parent.
                                .Rows.Add("", "", Konv.ObjVoStr(arKHier2(k)), Konv.ObjVoStr(arNazKHier2(k)))
                                delArt.Add("C")
                            End If
                        Next
                        ' Category row tagged "B", emitted for every KHier3 entry under this top
                        ' code even when no group matched.
                        .Rows.Add("", Konv.ObjVoStr(arKHier3(j)), Konv.ObjVoStr(arNazKHier3(j)))
                        delArt.Add("B")
                    End If
                Next
                ' Top-level row tagged "A", written last for its block and emitted for every
                ' distinct top code.
                .Rows.Add(Konv.ObjVoStr(arSifVpj(i)), Konv.ObjVoStr(arVpj(i)))
                delArt.Add("A")
            Next
        End With
        Return ds
    End Function

End Class
End Namespace
