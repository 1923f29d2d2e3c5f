' Looks up per-document settings held in a table that a stored procedure loads once into shared
' memory. Each public function first checks TekParam.ProPTY and then calls InicProPTY so that
' tblProPTY exists. It takes the rows for one fixed ProPTY key through Najdi_c_ProPTY and scans
' them for the row whose Sifra_Dok equals the document code. tblProPTY and bPodignav are shared by
' all callers.
Imports System.Data.SqlClient
Public Class CydeLorPTY
    ''' <summary>
    ''' Stays Nothing when the procedure returned no rows, and then every lookup returns an empty
    ''' string.
    ''' </summary>
    Private Shared tblProPTY As DataTable
    ''' <summary>
    ''' Set after any load that ends without an exception, even an empty one. A failed load leaves
    ''' it False, so the next call tries again.
    ''' </summary>
    Private Shared bPodignav As Boolean = False

    Shared Function SpecDetPregl(ByVal wSifOe As String, ByVal wSifDok As String, ByVal wSifPrim As String, ByVal wSifGrOrg As String, ByVal wSifNal As String) As String
        If TekParam.ProPTY = False Then
            Return ""
        End If
        InicProPTY() ' vo slucaj da ne e instancirana

        Dim wProPTY As String = "DET_PREGL"

        Dim wPrelov_Lista As DataRow()
        Dim wCProPTY2 As String = ""
        Dim wCProPTY3 As String = ""
        Najdi_c_ProPTY(wProPTY, wCProPTY2, wCProPTY3, wPrelov_Lista)

        ' Stays Nothing when tblProPTY was never loaded, because Najdi_c_ProPTY exits without
        ' assigning it.
        If wPrelov_Lista Is Nothing Then
            Return ""
        End If
        Dim BrPrelovi As Integer = wPrelov_Lista.Length
        Dim i, j As Integer

        Dim wcSpecDetPregl As String = ""
        ' The first row with a matching Sifra_Dok wins. With no match the result stays empty.
        For j = 0 To BrPrelovi - 1
            If ObjVoStr(wPrelov_Lista(j)("Sifra_Dok")) = wSifDok Then
                wcSpecDetPregl = ObjVoStr(wPrelov_Lista(j)("cProPTY")).Trim
                Exit For
            End If
        Next
        Return wcSpecDetPregl
    End Function

    Shared Function SpecFaktKalkPregl(ByVal wSifOe As String, ByVal wSifDok As String, ByVal wSifPrim As String, ByRef wSpecFakt2 As String) As String
        If TekParam.ProPTY = False Then
            Return ""
        End If
        InicProPTY() ' vo slucaj da ne e instancirana

        Dim wProPTY As String = "FAKT"

        Dim wPrelov_Lista As DataRow()
        Dim wCProPTY2 As String = ""
        Dim wCProPTY3 As String = ""
        Najdi_c_ProPTY(wProPTY, wCProPTY2, wCProPTY3, wPrelov_Lista)

        If wPrelov_Lista Is Nothing Then
            Return ""
        End If
        Dim BrPrelovi As Integer = wPrelov_Lista.Length
        Dim i, j As Integer

        Dim wcSpecFaktKalkPregl As String = ""
        ' Cleared only once rows exist. The early returns above leave the caller's wSpecFakt2 as
        ' it was.
        wSpecFakt2 = ""
        ' There is no Exit For, so when several rows share the document code the last one supplies
        ' both outputs.
        For j = 0 To BrPrelovi - 1
            If ObjVoStr(wPrelov_Lista(j)("Sifra_Dok")) = wSifDok Then
                wcSpecFaktKalkPregl = ObjVoStr(wPrelov_Lista(j)("cProPTY")).Trim
                wSpecFakt2 = ObjVoStr(wPrelov_Lista(j)("c2ProPTY")).Trim
            End If
        Next
        Return wcSpecFaktKalkPregl
    End Function

    Private Shared Sub Najdi_c_ProPTY(ByVal wProPTY As String, ByRef wcProPTY2 As String, ByRef wcProPTY3 As String, ByRef acRows() As DataRow)
        If tblProPTY Is Nothing Then
            Exit Sub
        End If
        Dim Sel As String

        Sel = "ProPTY = '" & wProPTY.Trim() & "'"

        ' The row-state filter keeps unchanged, added and modified rows and leaves out deleted
        ' ones. No match gives an empty array, so the loop does not run.
        acRows = tblProPTY.Select(Sel, "", DataViewRowState.Unchanged Or DataViewRowState.Added Or DataViewRowState.ModifiedCurrent)

    End Sub


    Private Shared Function InicProPTY() As Boolean
        If bPodignav Then
            Return True
        End If
        Dim tabela As New DataTable
        Dim cmd As New SqlCommand
        Dim adap As New SqlDataAdapter
        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_podigni_propty"
            End With
            adap.SelectCommand = cmd
            adap.Fill(tabela)
            ' An empty result is stored as Nothing, so Najdi_c_ProPTY exits early on later calls.
            If tabela Is Nothing OrElse tabela.Rows.Count <= 0 Then
                tabela = Nothing

            End If

            tblProPTY = tabela

            bPodignav = True
        Catch ex As Exception
            ' The error is shown and bPodignav stays False. Callers do not check the result and go
            ' on to an empty lookup.
            MsgBox(ex.Message)
            Return False
        End Try
        Return True
    End Function

End Class
