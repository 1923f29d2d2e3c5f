''' <summary>
''' Fills a code/description combo list with the alternative schemes for a document code.
''' NapolniLista first resets the list to the single "STDSEMA" entry. For a non-blank code it then
''' calls DajAvtAltKniz, which reads sp_DajAltKniz rows through Dodeli_1_Stavka into a growable
''' array and trims it to the row count before the entries are appended.
''' </summary>
Public Class BazaTenokAvtAltKniz
    Public Structure AltKnizStru
        Dim Sif_GrDok_Alt As String
        Dim OpisAlt As String
    End Structure
    Shared Sub NapolniLista(ByVal wSifDok As String, ByVal lstLista As OpstSifComboBox)
        Dim AltKniz() As AltKnizStru
        lstLista.BrisiCelaLista()
        lstLista.BeginUpdate()
        lstLista.Dodaj("STDSEMA", "Standardna")
        lstLista.EndUpdate()
        ' A blank code, a failed read or a missing array leaves only the standard entry in the
        ' list.
        If wSifDok.Trim = "" Then Exit Sub
        If DajAvtAltKniz(wSifDok, AltKniz) = False Then Exit Sub
        If AltKniz Is Nothing = True Then Exit Sub
        lstLista.BeginUpdate()
        Dim i, j As Integer
        j = UBound(AltKniz)
        For i = 0 To j
            With AltKniz(i)
                lstLista.Dodaj(.Sif_GrDok_Alt, .OpisAlt)
            End With
        Next
        lstLista.EndUpdate()
    End Sub
    Shared Function DajAvtAltKniz(ByVal wSifDok As String, ByRef acAvtAlt() As AltKnizStru) As Boolean
        Dim cmdKom As New SqlClient.SqlCommand
        Dim iBroj, iZgolem As Integer
        Dim sqlread As SqlClient.SqlDataReader

        DajAvtAltKniz = False
        ' The array starts with 101 slots (indices 0 to 100) and doubles when full, so the 102nd
        ' row raises iZgolem to 200.
        iBroj = -1 : iZgolem = 100
        ReDim acAvtAlt(iZgolem)

        Try
            With cmdKom
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajAltKniz"
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", wSifDok))
                sqlread = .ExecuteReader
            End With

            With sqlread
                While .Read = True
                    iBroj = iBroj + 1
                    If iBroj > iZgolem Then
                        iZgolem = iZgolem * 2
                        ReDim Preserve acAvtAlt(iZgolem)
                    End If
                    Call Dodeli_1_Stavka(acAvtAlt(iBroj), sqlread)
                End While
                .Close()
            End With
            ' Trims unused slots so UBound equals the last row. With no rows the bound is -1, and
            ' the caller's loop body never runs.
            ReDim Preserve acAvtAlt(iBroj)
            DajAvtAltKniz = True

        Catch ex As Exception
            Try
                sqlread.Close()
            Catch
            End Try
            MsgBox(ex.Message)
        End Try
    End Function
    Private Shared Function Dodeli_1_Stavka(ByRef cAltKniz As AltKnizStru, ByVal sqlRead As SqlClient.SqlDataReader) As Boolean
        With sqlRead
            cAltKniz.Sif_GrDok_Alt = ObjVoStr(!Sif_GrDok_Alt).Trim
            cAltKniz.OpisAlt = ObjVoStr(!OpisAlt).Trim
        End With

    End Function
End Class
