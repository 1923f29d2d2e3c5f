' Loads the articles of one document through the sp_StaRabNal_DeklArt stored procedure and builds
' one label entry in KojTekstEtiketa per copy to print, then prints them with PecatiOpst. For each
' entry, the declaration text loses its "*EAN" marker and the 12-character code after it, which
' moves to bSif_bar2. Any "*ROK" placeholder is replaced by Rokot.
Imports WTrgP
Imports System.Data.SqlClient
Imports System.Drawing.Printing

Namespace Global.WTrgP
Partial Public Class PecEtik2
    Inherits System.Windows.Forms.Form

#Region "GS1 BarKod-Object"

#End Region

#Region "Konfigurativen Zapis"

#End Region

    Public Sub New(ByVal VoForma As EkranOpst, ByVal OrgEd As String, ByVal BrDok As String, ByVal BrKopii As Integer, ByVal ImeFajl As String, ByVal ArtOd As String, ByVal ArtDo As String, ByVal Rokot As String)
        Dim Sql As String = "sp_StaRabNal_DeklArt"
        Dim Art As String = ""
        Dim Dekl2 As String = ""
        Dim Pozicij As Integer = -1

        bVoForm = VoForma : bImeFajl = ImeFajl
        ' A missing organisational unit or document number shows a message and returns before any
        ' query runs, so nothing is printed.
        If OrgEd = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If
        If BrDok = "" Then
            Msg.Por("VnBrNal")
            Exit Sub
        End If

        Dim Zapis As SqlCommand = New SqlCommand
        With Zapis
            .Connection = cn : .CommandType = CommandType.StoredProcedure
            .CommandText = Sql : .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OERAb", Konv.ObjVoInt(OrgEd)))
            .Parameters.Add(New SqlParameter("@Broj_RabN", Konv.ObjVoInt(BrDok)))

            ' An empty article bound is sent as DBNull.
            .Parameters.Add(New SqlParameter("@Sifra_Art_Od", IIf(ArtOd = "", DBNull.Value, ArtOd)))
            .Parameters.Add(New SqlParameter("@Sifra_Art_Do", IIf(ArtDo = "", DBNull.Value, ArtDo)))

        End With
        ' Broj is the index of the last filled label; starting at -1 makes the first label index
        ' 0.
        Dim Read As SqlDataReader = Zapis.ExecuteReader(), Broj, Kol As Integer
        Broj = -1
        While Read.Read()
            Art = Konv.ObjVoStr(Read("Sifra_Art"))
            ' Kolic is made positive, so negative quantities still give labels and a zero quantity
            ' gives none; BrKopii of -1 keeps this count, any other value forces that many copies
            ' of every article.
            Kol = Math.Abs(Konv.ObjVoInt(Read("Kolic")))
            If BrKopii <> -1 Then Kol = BrKopii

            For i1 As Integer = 1 To Kol
                Broj = Broj + 1
                Pozicij = -1
                ' Grows the array by one slot while keeping the labels already built.
                ReDim Preserve Me.KojTekstEtiketa(Broj)

                Me.KojTekstEtiketa(Broj).bImeart = UCase(Konv.ObjVoStr(Read("ImeArt"))).Trim
                Me.KojTekstEtiketa(Broj).bSif_bar = ""
                ' VAZHI I ZA GS128
                Me.KojTekstEtiketa(Broj).bDeklArt = Replace(Konv.ObjVoStr(Read("DeklTekst")).Trim, "*EAN", "")

                Dekl2 = Konv.ObjVoStr(Read("DeklTekst")).Trim
                If Dekl2 <> "" Then
                    Pozicij = Dekl2.IndexOf("*EAN")
                    If Pozicij <> -1 Then
                        ' Mid is 1-based while IndexOf is 0-based, so Pozicij + 5 is the first
                        ' character after "*EAN"; e.g. "Mleko *EAN123456789012" gives Pozicij 6
                        ' and Mid from 11, taking the 12 digits.
                        Me.KojTekstEtiketa(Broj).bSif_bar2 = Mid(Dekl2, Pozicij + 5, 12)
                    Else
                        Me.KojTekstEtiketa(Broj).bSif_bar2 = ""

                    End If
                    ' Also strips the extracted code, so the declaration text no longer contains
                    ' it.
                    Me.KojTekstEtiketa(Broj).bDeklArt = Replace(Me.KojTekstEtiketa(Broj).bDeklArt, Me.KojTekstEtiketa(Broj).bSif_bar2, "")
                Else
                    Me.KojTekstEtiketa(Broj).bSif_bar2 = ""

                End If
                ' *ROK vo datum float dodadi go ovde
                If Rokot <> "" Then
                    Me.KojTekstEtiketa(Broj).bDeklArt = Replace(Me.KojTekstEtiketa(Broj).bDeklArt, "*ROK", Rokot)
                Else
                    Me.KojTekstEtiketa(Broj).bDeklArt = Replace(Me.KojTekstEtiketa(Broj).bDeklArt, "*ROK", "")
                End If

                ' Exit While leaves both loops when an abort is requested; labels built so far are
                ' still printed.
                If bVoForm.SakaPrekin Then Exit While
            Next i1
        End While
        Read.Close()
        ' No rows means no labels, so printing is skipped.
        If Broj < 0 Then Exit Sub

        PecatiOpst(1)


    End Sub

End Class

End Namespace
