' Builds label texts for the rows a stored procedure returns for one document and then prints
' them. The constructor checks the three document keys and runs sp_StavkiPoDok_Mag on the shared
' connection cn. Each row adds one KojTekstEtiketa entry per unit of quantity, and the array grows
' one slot at a time. PecatiOpst(1) runs only if at least one entry was filled. The calling form's
' SakaPrekin flag can end the read loop early.
Imports System.Data.SqlClient

Partial Public Class PecEtik2
    Inherits System.Windows.Forms.Form

    Public Sub New(ByVal VoForma As EkranOpst, ByVal OrgEdMag As String, ByVal SifDokMag As String, ByVal BrDokMag As String, ByVal KolicPoDok As DaNe, ByVal ImeFajl As String, ByVal Podr As Podreduvanje, ByVal RbrOd As String, ByVal RbrDo As String)
        Dim i, m, n As Integer
        Dim LotBr, DeklArt As String
        Dim cmd As SqlCommand
        Dim Sifra_Art, Sifra_PodSif_Art As String
        Dim sp As String
        Dim dr As SqlDataReader
        Dim Sifra_Boja As String
        Dim Kolic As Integer

        sp = "sp_StavkiPoDok_Mag"

        Sifra_Art = ""
        Sifra_PodSif_Art = ""
        LotBr = ""
        DeklArt = ""
        Sifra_Boja = ""

        bVoForm = VoForma
        bImeFajl = ImeFajl

        ' Each empty key shows a message and returns before any query runs, so no labels are
        ' built.
        If OrgEdMag = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If

        If SifDokMag = "" Then
            Msg.Por("VnTipDok")
            Exit Sub
        End If

        If BrDokMag = "" Then
            Msg.Por("VnBrDok")
            Exit Sub
        End If

        cmd = New SqlCommand
        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = sp
            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(OrgEdMag)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", Konv.ObjVoInt(SifDokMag)))
            .Parameters.Add(New SqlParameter("@Broj_Dok", Konv.ObjVoInt(BrDokMag)))
            .Parameters.Add(New SqlParameter("@Sifra_Prim", DBNull.Value))
            .Parameters.Add(New SqlParameter("@ImaDodatna", DBNull.Value))
            ' An empty bound sends DBNull, so the procedure gets no limit for that end of the
            ' row-number range.
            .Parameters.Add(New SqlParameter("@RbrOd", IIf(RbrOd = "", DBNull.Value, Konv.ObjVoInt(RbrOd))))
            .Parameters.Add(New SqlParameter("@RbrDo", IIf(RbrDo = "", DBNull.Value, Konv.ObjVoInt(RbrDo))))
        End With
        dr = cmd.ExecuteReader()

        ' i holds the index of the last filled entry. It stays -1 when no row yields a label, and
        ' the print check depends on that.
        i = -1

        While dr.Read()

            Sifra_Art = Konv.ObjVoStr(dr("Sifra_Art"))
            Sifra_PodSif_Art = Konv.ObjVoStr(dr("Sifra_PodSif_Art"))
            ' Quantity is taken as an absolute value, so a row with -3 gives 3 labels. A zero
            ' quantity or the Ne setting gives exactly one.
            Kolic = Math.Abs(Konv.ObjVoInt(dr("Kolic")))
            LotBr = Konv.ObjVoStr(dr("LotBr")).Trim

            If Kolic < 1 OrElse KolicPoDok = DaNe.Ne Then
                Kolic = 1
            End If

            DeklArt = Konv.ObjVoStr(dr("DeklArt")).Trim
            ' Format "#0" turns 0 into "0", which is then blanked. A value of 12 becomes "  12"
            ' and is appended after the colour name.
            Sifra_Boja = Format(Konv.ObjVoInt(dr("Sifra_Boja")), "#0")

            If Sifra_Boja = "0" Then
                Sifra_Boja = ""
            Else
                Sifra_Boja = "  " + Sifra_Boja
            End If

            For m = 1 To Kolic
                i = i + 1

                If KojTekstEtiketa Is Nothing Then
                    ReDim KojTekstEtiketa(i)
                Else
                    ReDim Preserve KojTekstEtiketa(i)
                End If
                n = i


                KojTekstEtiketa(n).bImeart = UCase(Konv.ObjVoStr(dr("ImeArt"))).Trim

                ' SifArt_Barkod "A", or "P" with no lot number, uses the article code. "PS" uses
                ' the sub-code. Any other value uses the lot number.
                If (SifArt_Barkod = "A") OrElse (SifArt_Barkod = "P" AndAlso LotBr = "") Then
                    KojTekstEtiketa(n).bSif_bar = Sifra_Art
                ElseIf SifArt_Barkod = "PS" Then
                    KojTekstEtiketa(n).bSif_bar = Sifra_PodSif_Art
                Else
                    KojTekstEtiketa(n).bSif_bar = Konv.ObjVoStr(dr("LotBr")).Trim
                End If

                KojTekstEtiketa(n).bDeklArt = Sifra_Art + "        " + Konv.ObjVoStr(dr("ImeBoja")).Trim + Sifra_Boja
                ' The trim after joining drops the trailing line break when DeklArt is empty.
                KojTekstEtiketa(n).bDeklArt = (KojTekstEtiketa(n).bDeklArt + Chr(13) + Chr(10) + DeklArt).Trim

                KojTekstEtiketa(n).bGolemina = Konv.ObjVoStr(dr("ImeVelic")).Trim
                KojTekstEtiketa(n).bDekl2 = Konv.ObjVoStr(dr("DeklArt")).Trim
                KojTekstEtiketa(n).bSif_bar2 = ""
                ' Exit While leaves both the For and the While loops, so entries already built are
                ' still printed.
                If bVoForm.SakaPrekin = True Then Exit While
            Next

        End While
        dr.Close()

        If i >= 0 Then
            PecatiOpst(1)
        End If

    End Sub

#Region " Variables "
#End Region


#Region " Variables That Come From Design-Time  "
#Region " Variables That Come From Form Setup  "

#End Region


#Region " Variables That Come From Print Setup "

#End Region


#Region " Variables That Do NOT Come From Design-Time "

    ''' <summary>
    ''' These fields mirror the members of the label entries, but the constructor writes to the
    ''' array entries, not to these.
    ''' </summary>
    Private bImeart As String
    Private bSif_bar As String
    Private bDeklArt As String
    Private bGolemina As String
    Private bDekl2 As String
    Private bSif_bar2 As String

#End Region


#Region " Temp variables "
    Private Count As Integer

#End Region

#End Region

End Class
