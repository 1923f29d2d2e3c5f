' Builds price labels for changed prices: it runs the rk_Pregled_IzmCeni stored procedure with
' optional date and article ranges, stores BrEtik copies of each returned row in KojTekstEtiketa,
' and then prints them with PecatiOpst.
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Partial Public Class PecEtik2
    Inherits System.Windows.Forms.Form

    '4. Dodavanje etiketa na izmeneta cena
    Public Sub New(ByVal VoForma As EkranOpst, ByVal DatOd As String, ByVal DatDo As String, ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal BrEtik As Integer, ByVal ImeFajl As String)
        Dim i, j As Integer
        Dim cmd As SqlCommand

        Dim strR As String
        Dim r As SqlDataReader

        strR = "rk_Pregled_IzmCeni"
        bVoForm = VoForma
        bImeFajl = ImeFajl
        cmd = New System.Data.SqlClient.SqlCommand

        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure  '4
            'Prenesi vo SQL strR og VB
            .CommandText = strR
            .Parameters.Clear()
            ' An empty string sends DBNull for that bound; any other date text goes through
            ' Convert.ToDateTime, which throws if it cannot be parsed.
            If DatOd <> "" Then
                .Parameters.Add(New SqlParameter("@Datum_Od", Convert.ToDateTime(DatOd)))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Od", DBNull.Value))
            End If
            If DatDo <> "" Then
                .Parameters.Add(New SqlParameter("@Datum_Do", Convert.ToDateTime(DatDo)))
            Else
                .Parameters.Add(New SqlParameter("@Datum_Do", DBNull.Value))
            End If
            If ArtikalOd = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Od", ArtikalOd))
            End If
            If ArtikalDo = "" Then
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", DBNull.Value))
            Else
                .Parameters.Add(New SqlParameter("@Sifra_Art_Do", ArtikalDo))
            End If
        End With
        r = cmd.ExecuteReader()
        ' j is the index of the last stored label, so it starts at -1 and the first label lands at
        ' 0.
        j = -1
        i = 0
        Do While r.Read
            ' Values below 1 become 1, so every row gives at least one label; for example, BrEtik
            ' 3 with two rows fills indexes 0 to 5.
            If BrEtik < 1 Then BrEtik = 1
            For i = 0 To BrEtik - 1
                j = j + 1
                If KojTekstEtiketa Is Nothing Then
                    ReDim KojTekstEtiketa(j)
                Else
                    ' The array grows by one element per label, and Preserve keeps the labels
                    ' already stored.
                    ReDim Preserve KojTekstEtiketa(j)
                End If
                With KojTekstEtiketa(j)
                    .bSif_art = ObjVoStr(r("Sifra_Art")).Trim
                    .bSif_bar = ObjVoStr(r("Nom")).Trim
                    .bImeart = UCase(ObjVoStr(r("ImeArt"))).Trim
                    .bCena = ObjVoDouble(r("Nova_Cena"))
                End With
            Next
            ' This is checked only after a row's copies are added, so labels built before the stop
            ' are kept.
            If bVoForm.SakaPrekin = True Then Exit Do
        Loop
        r.Close()
        ' If no rows came back, j is still -1 and nothing is printed.
        If j >= 0 Then PecatiOpst(1)
    End Sub


End Class
