' Reads promotional article codes for label printing and prints them. A stored procedure is called
' with the organizational unit, a date range, an article code range and a name fragment, and each
' returned row is copied into KojTekstEtiketa. The form kept in bVoForm is checked after every
' row, so its SakaPrekin flag can stop the reading early. PecatiOpst(1) runs only after the reader
' is closed and at least one row was stored.
Imports System.Drawing.Printing


Partial Public Class PecEtik2
  Inherits System.Windows.Forms.Form

  Public Sub New(ByVal VoForma As WTrgP.EkranOpst, ByVal ArtikalOd As String, ByVal ArtikalDo As String, ByVal ImeArtDel As String, ByVal SifArtKakoBarKod As DaNe, ByVal PecCena As DaNe, ByVal wPocDatum As Date, ByVal wKrDatum As Date)
    Dim rdArt As SqlClient.SqlDataReader
    Dim cmdArt As SqlClient.SqlCommand

    Dim komanda As String
    Dim i, j As Integer

    komanda = "sp_Etiketi_PromSifri"

    ' A blank upper bound narrows the range to the single article ArtikalOd, so "105" to ""
    ' becomes "105" to "105".
    If ArtikalDo.Trim = "" Then ArtikalDo = ArtikalOd

    bVoForm = VoForma
    cmdArt = New SqlClient.SqlCommand
    With cmdArt
      .Connection = modPrv.cn
      .CommandType = CommandType.StoredProcedure
      .CommandText = komanda
      .Parameters.Clear()
      .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", Konv.ObjVoInt(TekParam.DefOeMat)))
      .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", wPocDatum))
      .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", wKrDatum))
      ' Empty strings are sent as DBNull rather than as empty text.
      If ArtikalOd = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Od", ArtikalOd))
      End If
      If ArtikalDo = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art_Do", ArtikalDo))
      End If
      If ImeArtDel = "" Then
        .Parameters.Add(New SqlClient.SqlParameter("@ImeArtDel", DBNull.Value))
      Else
        .Parameters.Add(New SqlClient.SqlParameter("@ImeArtDel", ImeArtDel))
      End If
    End With
    rdArt = cmdArt.ExecuteReader
    ' i stays -1 when the procedure returns no rows, which skips printing.
    i = -1
    Do While rdArt.Read = True

      i = i + 1
      If KojTekstEtiketa Is Nothing Then
        ' The array is resized to i+1 elements on each row, so a longer array left from earlier is
        ' cut down to the rows read.
        ReDim KojTekstEtiketa(i)
      Else
        ReDim Preserve KojTekstEtiketa(i)
      End If

      j = i
      KojTekstEtiketa(j).bSif_art = Konv.ObjVoStr(rdArt("Sifra_Art_Nov")).Trim

      If SifArtKakoBarKod = DaNe.Da Then
        KojTekstEtiketa(j).bSif_bar = KojTekstEtiketa(j).bSif_art
      Else
        KojTekstEtiketa(j).bSif_bar = Konv.ObjVoStr(rdArt("Nom")).Trim
      End If

      KojTekstEtiketa(j).bImeart = UCase(Konv.ObjVoStr(rdArt("ImeArt"))).Trim
      If PecCena = DaNe.Da Then
        KojTekstEtiketa(j).bCena = Konv.ObjVoDec(rdArt("Cena"))
      Else
        KojTekstEtiketa(j).bCena = 0
      End If

      ' The row is stored before this check, so a cancelled run still keeps it and prints what was
      ' read.
      If bVoForm.SakaPrekin = True Then Exit Do
    Loop
    rdArt.Close()

    If i >= 0 Then
      PecatiOpst(1)
    End If

  End Sub

End Class
