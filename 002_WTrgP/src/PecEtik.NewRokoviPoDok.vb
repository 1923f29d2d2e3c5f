' Builds one label entry per printed copy for the lines of a stored document, then prints them.
' The constructor checks the organisational unit, document type and number, and runs one of two
' stored procedures on the shared connection `cn`. Each row yields a label count, is filtered by
' the article list, and fills the class-level `KojTekstEtiketa` array with name, barcodes, lot
' date, expiry date and article code. `PecatiOpst(1)` runs only if at least one entry was built.
Imports System.Data.SqlClient

Partial Public Class PecEtik
    Inherits System.Windows.Forms.Form

    Public Sub New(ByVal VoForma As EkranOpst, ByVal SifOrgEd As String, ByVal SifraDok As String, ByVal BrojDok As String, ByVal KolicPoDok As DaNe, ByVal PecKolic As DaNe, ByVal PecRbr As DaNe, ByVal NizaArtikli As String, ByVal IdKarton As DaNe, ByVal ArtOd As String, ByVal ArtDo As String)
        Dim sDaliDatum As String
        Dim kVkEtiketi As Integer
        Dim i2 As Decimal
        Dim DatRokInt As Integer
        Dim sLotDatum, sSifArt As String
        Dim cmd As SqlCommand
        Dim sSpecPred, proc_name, DatRokStr As String
        Dim dr As SqlDataReader
        Dim kol As Decimal
        Dim PakKol As Integer
        Dim datrok As Date
        Dim den, mesec, dgodba As Integer

        proc_name = "sp_PodigniMagStavr_Oe_Dok_Broj"
        sDaliDatum = TekParam.ZemiStr("EMag_DaliDatum")
        bVoForm = VoForma

        ' Each missing key shows a message through `Msg.Por` and leaves the constructor before any
        ' query runs.
        If SifOrgEd = "" Then
            Msg.Por("VnOrgEd")
            Exit Sub
        End If
        If SifraDok = "" Then
            Msg.Por("VnTipDok")
            Exit Sub
        End If
        If BrojDok = "" Then
            Msg.Por("VnBrDok")
            Exit Sub
        End If
        bKojaEtiketa = "lanravan"
        bPecIme = DaNe.Da
        bPecBarKod = DaNe.Da

        ' With `IdKarton` set, the other procedure is used, and it also gets an optional article
        ' range where an empty bound is sent as `DBNull`.
        If IdKarton = DaNe.Da Then
            proc_name = "sp_PodigniStavrZaEtikRokovi"
        End If
        cmd = New SqlCommand
        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = proc_name
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(SifOrgEd)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", Konv.ObjVoInt(SifraDok)))
            .Parameters.Add(New SqlParameter("@Broj_Dok", Konv.ObjVoInt(BrojDok)))
            If IdKarton = DaNe.Da Then
                .Parameters.Add(New SqlParameter("@Sifra_ArtOd", IIf(ArtOd = "", DBNull.Value, ArtOd)))
                .Parameters.Add(New SqlParameter("@Sifra_ArtDo", IIf(ArtDo = "", DBNull.Value, ArtDo)))
            End If
        End With
        dr = cmd.ExecuteReader
        Try

        sSifArt = ""
        sLotDatum = ""
        DatRokInt = 0
        DatRokStr = ""
        ' `kVkEtiketi` is the zero-based index of the last entry, so -1 means no labels yet.
        kVkEtiketi = -1
        Do While dr.Read
            sSpecPred = Konv.ObjVoStr(dr.Item("Sifra_Art"))
            kol = System.Math.Abs(Konv.ObjVoDec(dr.Item("Kolic")))
            PakKol = System.Math.Abs(Konv.ObjVoInt(dr.Item("Paketi")))
            ' Label count: for example, `Kolic` 12 and `Paketi` 3 with `KolicPoDok` set gives 3
            ' labels. With `IdKarton` also set, the raw 12 is used instead.
            If kol < 1 Or KolicPoDok = DaNe.Ne Then
                kol = 1
            End If
            If PakKol > 0 And KolicPoDok = DaNe.Da Then
                kol = PakKol
            End If
            If IdKarton = DaNe.Da Then
                If KolicPoDok = DaNe.Da Then
                    kol = System.Math.Abs(Konv.ObjVoDec(dr.Item("Kolic")))
                End If
            End If
            ' `InStr` matches substrings, so a code "12" is also accepted when the list contains
            ' "123".
            If (NizaArtikli <> "" And InStr(NizaArtikli, sSpecPred) > 0) Or NizaArtikli = "" Then
                ' `i2` is `Decimal`, so a fractional count such as 2.5 gives 2 iterations.
                For i2 = 1 To kol
                    kVkEtiketi = kVkEtiketi + 1
                    If KojTekstEtiketa Is Nothing Then
                        ReDim KojTekstEtiketa(kVkEtiketi)
                    Else
                        ' `Preserve` keeps entries already built for earlier rows and copies while
                        ' growing the array by one.
                        ReDim Preserve KojTekstEtiketa(kVkEtiketi)
                    End If
                    With KojTekstEtiketa(kVkEtiketi)
                        .bImeart = UCase(Konv.ObjVoStr(dr.Item("ImeArt"))).Trim()
                        .bSif_bar = Konv.ObjVoStr(dr.Item("SpecOzn")).Trim()
                        .bSif_bar2 = Konv.ObjVoStr(dr.Item("Nom")).Trim()
                        .bImeArt2 = UCase(Konv.ObjVoStr(dr.Item("LotBr"))).Trim()
                        .bEdMera = Konv.ObjVoStr(dr.Item("EdMera")).Trim()
                        If TekParam.KojaFirma.Trim <> "LANRAVAN" Then
                            .bDeklArt = Konv.ObjVoStr(dr.Item("DeklArt")).Trim()
                        End If

                        .bDatRok = ""
                        DatRokStr = ""
                        ' `LotBr` starting "240315" is read as "15.03.24". That gives the lot text
                        ' "150324" followed by `SpecOzn` characters 14–16. With `RokTraDen` 30,
                        ' the expiry date becomes "140424".
                        If sDaliDatum <> "N" And .bImeArt2.Length >= 6 Then
                            datrok = Konv.ObjVoDate(.bImeArt2.Substring(4, 2) + "." + .bImeArt2.Substring(2, 2) + "." + .bImeArt2.Substring(0, 2))
                            den = datrok.Day
                            mesec = datrok.Month
                            dgodba = datrok.Year
                            sLotDatum = den.ToString.PadLeft(2, "0"c) + mesec.ToString.PadLeft(2, "0"c) + dgodba.ToString.Substring(2, 2) + Mid(.bSif_bar, 14, 3)
                            .bImeArt2 = sLotDatum.Trim()
                            DatRokInt = Konv.ObjVoInt(dr.Item("RokTraDen"))
                            If DatRokInt > 0 Then
                                datrok = DateAdd(DateInterval.Day, DatRokInt, datrok)
                                den = datrok.Day
                                mesec = datrok.Month
                                dgodba = datrok.Year
                                DatRokStr = den.ToString.PadLeft(2, "0"c) + mesec.ToString.PadLeft(2, "0"c) + dgodba.ToString.Substring(2, 2)
                            Else
                                DatRokStr = ""
                            End If
                        End If
                        .bDatRok = DatRokStr

                        ' The article code comes from `SpecOzn` characters 17–23. "P000123"
                        ' becomes "123" and "0004500" becomes "4500", because the numeric
                        ' conversion drops leading zeros.
                        sSifArt = Mid(.bSif_bar, 17, 7)
                        If Mid(sSifArt, 1, 1) = "P" Then
                            sSifArt = Konv.ObjVoStr(Konv.ObjVoInt(Mid(sSifArt, 2, 6)))
                        Else
                            sSifArt = Konv.ObjVoStr(Konv.ObjVoDec(Mid(sSifArt, 1, 7)))
                        End If
                        .bSif_art = sSifArt

                        ' The running number is the one-based entry index, left-padded to 7
                        ' characters. The unit moves into the code text and its own field is
                        ' cleared.
                        If PecRbr = DaNe.Da Then
                            .bSif_art = .bSif_art + " " + .bEdMera + (kVkEtiketi + 1).ToString.PadLeft(7)
                            .bEdMera = ""
                        End If
                    End With
                    ' A cancel request leaves the whole row loop, not just this row. Labels built
                    ' so far are still printed.
                    If bVoForm.SakaPrekin Then Exit Do
                Next i2
            End If
        Loop
        Finally
            ' The reader is closed even if a row conversion throws, freeing the shared connection
            ' for the print step.
            dr.Close()
        End Try

        If kVkEtiketi >= 0 Then
            PecatiOpst(1)
        End If
    End Sub

End Class
