' Reads one document's lines through a stored procedure and builds one label entry for each copy
' to print, then starts printing. A blank input code shows a message and leaves before any query
' runs. Each row becomes KojTekstEtiketa entries filled from the row and its decoded GS1 barcode.
' Printing starts only if at least one entry was built.
Imports System.Data.SqlClient
Imports System.ServiceProcess

Partial Public Class PecEtik2
    Inherits Form


    Public Sub New(ByVal VoForma As EkranOpst, ByVal SifOrgEd As String, ByVal SifraDok As String, ByVal BrojDok As String, ByVal KolicPoDok As DaNe, ByVal ImeFajl As String)
        Dim Cmd As SqlCommand
        Dim SelectStr As String = "sp_PodigniMagStavr_Oe_Dok_Broj"
        Dim SubjektTmp As String
        Dim BrDokTmp, sSif_Artikal, sSif_Artikal_Barkod As String
        Dim Reader As SqlDataReader
        Dim Kolic As Decimal
        Dim TrebaDaPecatat As Integer
        Dim PecKolic As Integer
        Dim i, BrKolic As Decimal
        Dim ZG1 As BarAnalizaGS1.ZapisGS1
        Dim sGS1Grupa As String
        Dim j As Integer

        bKojaEtiketa = "ean128"
        bImeFajl = ImeFajl
        bVoForm = VoForma
        If SifOrgEd = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        ElseIf SifraDok = "" Then
            Msg.Por("VnTipDok")
            Exit Sub
        ElseIf BrojDok = "" Then
            Msg.Por("VnBrDok")
            Exit Sub
        End If

        Cmd = New SqlCommand
        With Cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = SelectStr
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(SifOrgEd)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", Konv.ObjVoInt(SifraDok)))
            .Parameters.Add(New SqlParameter("@Broj_Dok", Konv.ObjVoInt(BrojDok)))
        End With
        Reader = Cmd.ExecuteReader()

        BrDokTmp = ""
        SubjektTmp = ""
        PecKolic = 0
        sSif_Artikal_Barkod = ""
        ' j holds the last filled index, so the first label goes to slot 0 and j stays -1 when no
        ' row is read.
        j = -1
        While Reader.Read()
            sSif_Artikal = Konv.ObjVoStr(Reader("Sifra_Art"))
            Kolic = Math.Abs(Konv.ObjVoDec(Reader("Kolic")))
            TrebaDaPecatat = Math.Abs(Konv.ObjVoInt(Reader("Paketi")))

            ' A negative quantity counts by its size. Below 1, or with Ne, one label is printed.
            ' With Da, a positive package count replaces it: Kolic 2 and Paketi 5 give 5 labels.
            If Kolic < 1 OrElse KolicPoDok = DaNe.Ne Then
                Kolic = 1
            End If

            If TrebaDaPecatat > 0 AndAlso KolicPoDok = DaNe.Da Then
                Kolic = TrebaDaPecatat
            End If

            ' With a Decimal bound only whole steps run, so Kolic 3.5 prints 3 labels.
            For i = 1 To Kolic

                j = j + 1
                ReDim Preserve KojTekstEtiketa(j)

                With KojTekstEtiketa(j)
                    .bImeart = UCase(Konv.ObjVoStr(Reader("ImeArt"))).Trim
                    .bSif_bar = Konv.ObjVoStr(Reader("SpecOzn")).Trim
                    ZG1 = Nothing
                    sGS1Grupa = ""
                    If BarAnalizaGS1.DekodirajBarKod(.bSif_bar, ZG1, sGS1Grupa) Then
                        If ZG1.Identif_Art <> "" AndAlso Len(ZG1.Identif_Art) = 13 Then
                            .bSif_bar2 = Mid(ZG1.Identif_Art, 1, 12)
                        End If
                        .bCena = ZG1.NetoTezina
                        .bImePodg = sGS1Grupa
                        ' The six characters are reversed in pairs, so 251231 becomes 31.12.25.
                        If ZG1.RokTraenje.Trim.Length = 6 Then
                            .bDatRok = ZG1.RokTraenje.Substring(4, 2) & "." & ZG1.RokTraenje.Substring(2, 2) & "." & ZG1.RokTraenje.Substring(0, 2)
                        End If
                    End If
                    .bDeklArt = Konv.ObjVoStr(Reader("DeklArt"))

                End With
                ' Cancelling leaves both loops, but the reader is still closed and the labels
                ' built so far still print.
                If bVoForm.SakaPrekin() Then GoTo Kraj

            Next
        End While
Kraj:
        Reader.Close()


        If j >= 0 Then PecatiOpst(1)


    End Sub

End Class
