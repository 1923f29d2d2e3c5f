Public Class BazaTenokFirParal
    Structure FirParalStru
        Dim Rbr As Integer, ImeBaza As String
        Dim ImeFirma, DaliKup, DaliArt As String
        Dim DaliArtCeni, DaliAnal, DaliPodelKup As String
        Dim Sifra_Kup_Za_Izlezna_Faktura, Sifra_Kup_Za_Vlezna_Faktura, Sifra_Oe_Za_Vlezna_Faktura As String
    End Structure
    ''' <summary>
    ''' The four arrays are parallel: index i in each holds columns of the same row, so callers must
    ''' read them with one shared index.
    ''' </summary>
    Shared Function DajFirParal(ByRef KoiBazi() As String, ByRef ImeFirma() As String, ByRef DaliKup() As String, ByRef DaliArt() As String) As Boolean
        Dim cmdKom As New SqlClient.SqlCommand
        Dim sqlread As SqlClient.SqlDataReader
        Dim zi, iBroj As Integer
        iBroj = -1
        DajFirParal = False
        Try
            With cmdKom
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniFirParal"
                sqlread = .ExecuteReader()
            End With
            With sqlread
                ' All four arrays are resized together for each row. When the procedure returns no
                ' rows, they are never resized and keep whatever the caller passed in.
                While .Read
                    iBroj = iBroj + 1
                    ReDim Preserve KoiBazi(iBroj)
                    ReDim Preserve ImeFirma(iBroj)
                    ReDim Preserve DaliKup(iBroj)
                    ReDim Preserve DaliArt(iBroj)
                    zi = iBroj
                    KoiBazi(zi) = ObjVoStr(!ImeBaza)
                    ImeFirma(zi) = ObjVoStr(!ImeFirma)
                    DaliKup(zi) = ObjVoStr(!DaliKup)
                    DaliArt(zi) = ObjVoStr(!DaliArt)
                End While
                .Close()
            End With
            DajFirParal = True
        Catch ex As Exception
            Try
                sqlread.Close()
            Catch
            End Try
            MsgBox(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The command runs on cnNekoja instead of cn, so the lookup goes to whichever connection the
    ''' caller opened.
    ''' </summary>
    Shared Function DajDetaliZaEdnaBaza(ByVal wImeBaza As String, ByRef wDetaliBaza As FirParalStru, ByVal cnNekoja As SqlClient.SqlConnection) As Boolean
        Dim cmdKom As New SqlClient.SqlCommand
        Dim sqlread As SqlClient.SqlDataReader
        Dim iBroj As Integer = -1
        DajDetaliZaEdnaBaza = False
        Try
            With cmdKom
                .Connection = cnNekoja
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniFirParal"
                .Parameters.Add(New SqlClient.SqlParameter("@ImeBaza", wImeBaza))
                sqlread = .ExecuteReader()
            End With
            With sqlread
                ' Only the first row is copied. If no row comes back, wDetaliBaza keeps its prior
                ' contents and the function still returns True.
                If .Read = True Then
                    wDetaliBaza.Rbr = ObjVoInt(!Rbr)
                    wDetaliBaza.ImeBaza = ObjVoStr(!ImeBaza)
                    wDetaliBaza.ImeFirma = ObjVoStr(!ImeFirma)
                    wDetaliBaza.DaliKup = ObjVoStr(!DaliKup)
                    wDetaliBaza.DaliArt = ObjVoStr(!DaliArt)
                    wDetaliBaza.DaliArtCeni = ObjVoStr(!DaliArtCeni)
                    wDetaliBaza.DaliAnal = ObjVoStr(!DaliAnal)
                    wDetaliBaza.DaliPodelKup = ObjVoStr(!DaliPodelKup)
                    wDetaliBaza.Sifra_Kup_Za_Izlezna_Faktura = ObjVoStr(!Sifra_Kup_Za_Izlezna_Faktura)
                    wDetaliBaza.Sifra_Kup_Za_Vlezna_Faktura = ObjVoStr(!Sifra_Kup_Za_Vlezna_Faktura)
                    wDetaliBaza.Sifra_Oe_Za_Vlezna_Faktura = ObjVoStr(!Sifra_Oe_Za_Vlezna_Faktura)
                End If
                .Close()
            End With
            DajDetaliZaEdnaBaza = True
        Catch ex As Exception
            Try
                sqlread.Close()
            Catch
            End Try
            MsgBox(ex.Message)
        End Try
    End Function
End Class
