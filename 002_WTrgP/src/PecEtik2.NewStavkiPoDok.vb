' Builds one label record per label to print from the line items of a single document, then prints
' them. Rows come from the stored procedure sp_StavkiPoDok over the shared connection cn, which
' must already be open. Only rows whose Rbr falls in the requested range are used, and each such
' row is repeated by its quantity times the labels-per-item count. Each record gets barcode text,
' upper-cased names and, when prices are requested, tax-exclusive and tax-inclusive prices. The
' records build up in KojTekstEtiketa, which PecatiOpst(1) then prints.
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Partial Public Class PecEtik2  'Form
    Inherits System.Windows.Forms.Form
''' <summary>
''' If the org unit, document type or document number is empty, a message is shown and the form is
''' left with no records and nothing printed.
''' </summary>
Public Sub New(ByVal VoForma As EkranOpst, ByVal SifOrgEd As String, ByVal SifraDok As String, ByVal BrojDok As String, _
               ByVal SifraPrim As String, ByVal LMarg As Integer, _
               ByVal brEtik As Integer, ByVal sKojaEtiketa As String, ByVal KolicPoDok As DaNe, ByVal PecCeni As DaNe, ByVal PecIme As DaNe, ByVal PecBarKod As DaNe, ByVal SlTxt As String, ByVal dKojaCena As KojaCena, ByVal RbrOd As String, ByVal RbrDo As String, ByVal SifArtKakoBarKod As DaNe)
    MyBase.New()

    Dim ImeProc As String = "sp_StavkiPoDok"
    If SifOrgEd = "" Then Call Msg.Por("VnOrgEd") : Exit Sub
    bVoForm = VoForma
    bImeFajl = sKojaEtiketa
    If SifraDok = "" Then Call Msg.Por("VnTipDok") : Exit Sub
    If BrojDok = "" Then Call Msg.Por("VnBrDok") : Exit Sub
    Dim oldCommand As SqlCommand

    Dim CenaSoDDV As String
    Dim DogCenaSoDDV As String
    ' "D" means the chosen price column already includes tax, so tax is taken out of it rather
    ' than added. It stays "N" for Osnovna, where the row's DanMagCena flag decides this instead.
    Dim DaliSePresmetuva As String = "N"
    CenaSoDDV = TekParam.Cena2SoDanok.ToString.Trim
    DogCenaSoDDV = TekParam.Cena1SoDanok.ToString.Trim
    If KojaCena.DogCena = dKojaCena Then

        DaliSePresmetuva = TekParam.Cena1SoDanok.ToString.Trim

    ElseIf KojaCena.MalCena = dKojaCena Then

        DaliSePresmetuva = TekParam.Cena2SoDanok.ToString.Trim

    ElseIf KojaCena.GotCena = dKojaCena Then

        DaliSePresmetuva = TekParam.Cena3SoDanok.ToString.Trim

    ElseIf KojaCena.SpeCena = dKojaCena Then

        DaliSePresmetuva = TekParam.CenaSpeSoDanok.ToString.Trim

    End If

    Dim RbrOdNum As Long = Konv.ObjVoInt64(RbrOd)
    Dim RbrDoNum As Long = Konv.ObjVoInt64(RbrDo)
    ' A zero upper bound means the range has no upper limit. A zero lower bound starts from the
    ' first row.
    If RbrDoNum = 0 Then RbrDoNum = 999999999999999


    oldCommand = New SqlCommand
    With oldCommand
        .Connection = cn
        .CommandType = CommandType.StoredProcedure
        .CommandText = ImeProc
        .Parameters.Clear()
        ' Codes arrive as text and are converted to the integer types the procedure expects.
        .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.TxtVoInt16(SifOrgEd)))
        .Parameters.Add(New SqlParameter("@Sifra_Dok", Konv.TxtVoInt16(SifraDok)))
        .Parameters.Add(New SqlParameter("@Broj_Dok", Konv.TxtVoInt(BrojDok)))
        ' An empty partner code is sent as NULL rather than converted.
        If SifraPrim = "" Then
            .Parameters.Add(New SqlParameter("@Sifra_Prim", System.DBNull.Value))
        Else
            .Parameters.Add(New SqlParameter("@Sifra_Prim", Konv.TxtVoInt16(SifraPrim)))
        End If
        .Parameters.Add(New SqlParameter("@Imadodatna", System.DBNull.Value))
    End With
    ' The reader holds cn until it is closed after the loop.
    Dim dr As SqlDataReader = oldCommand.ExecuteReader

    ' Starts at -1 so the first record lands at index 0. After the loop it holds the last used
    ' index, so it stays -1 when no label was built.
    Dim iReadCount As Integer = -1
    Dim CurrRbr As Long
    While dr.Read
        CurrRbr = Konv.ObjVoInt64(dr.Item("Rbr"))
        If CurrRbr >= RbrOdNum AndAlso CurrRbr <= RbrDoNum Then
            ' The sign is dropped, so a return quantity of -5 counts as 5. With brEtik = 2 that
            ' row gives 10 labels. A quantity of 0.5, or any row when KolicPoDok is Ne, counts as
            ' 1 and gives 2 labels.
            Dim Kolic As Decimal = Math.Abs(Konv.ObjVoDec(dr.Item("Kolic")))

            'KojaKolic zema vo predvid dal kolicinata vo DDS e predmet na pecatenje na etiketi
            If Kolic < 1 OrElse KolicPoDok = DaNe.Ne Then Kolic = 1
            '!!! vo zavisnost kolku etiketi za sekoja stavka treba da se staapat
            'zemi ja vistinskata vrednost na kolicinata vo DDS pr -5.00 ; 5,00
            Kolic = Kolic * brEtik

            ' The loop counter is Decimal, so a fractional count is cut down: for Kolic = 2.5 it
            ' runs for i = 1 and 2 only.
            For i123 As Decimal = 1 To Kolic
                iReadCount += 1
                If KojTekstEtiketa Is Nothing Then
                    ' The array grows by one slot per label. Preserve keeps the records already
                    ' filled.
                    ReDim KojTekstEtiketa(iReadCount)
                Else
                    ReDim Preserve KojTekstEtiketa(iReadCount)
                End If

                Dim m As Integer = iReadCount
                KojTekstEtiketa(m).bSif_art = (Konv.ObjVoStr(dr.Item("Sifra_Art")).Trim)
                KojTekstEtiketa(m).bSif_bar = (Konv.ObjVoStr(dr.Item("Nomen")).Trim)

                If KojTekstEtiketa(m).bSif_bar = "" Then KojTekstEtiketa(m).bSif_bar = KojTekstEtiketa(m).bSif_art
                ' The article code becomes the barcode when SifArtKakoBarKod is Da; otherwise
                ' Nomen is taken, and an empty Nomen falls back to the article code.
                If SifArtKakoBarKod = DaNe.Da Then
                    'ne zema nomen tuku svojata SifArt - od clean, za slucaj kaj nas sekoja stavka
                    'ima ista barkod-sifra (sifart) kako sto bese od najavata dadena i od clean
                    KojTekstEtiketa(m).bSif_bar = KojTekstEtiketa(m).bSif_art
                Else
                    KojTekstEtiketa(m).bSif_bar = (Konv.ObjVoStr(dr.Item("Nomen")).Trim)
                    If KojTekstEtiketa(m).bSif_bar = "" Then KojTekstEtiketa(m).bSif_bar = KojTekstEtiketa(m).bSif_art
                End If
                ' Both names are stored upper-cased and trimmed.
                KojTekstEtiketa(m).bImeart = UCase(Konv.ObjVoStr(dr.Item("ImeArt"))).Trim
                KojTekstEtiketa(m).bImeArt2 = UCase(Konv.ObjVoStr(dr.Item("ImeArt2"))).Trim
                ' ImaKomerc is later used as the multiplier for the package price.
                KojTekstEtiketa(m).bImaKomerc = (Konv.ObjVoDouble(dr.Item("ImaKomerc")))
                KojTekstEtiketa(m).bDDVProc = (Konv.ObjVoDouble(dr.Item("ProcOsn")))

                ' When prices are not printed, only bCena is set to 0. The other price fields keep
                ' their default values.
                If PecCeni = DaNe.Da Then
                    ' For Osnovna the per-row DanMagCena flag says whether MagCena includes tax.
                    ' Example: MagCena 118, ProcOsn 18, flag "D" gives 100.00 without tax and
                    ' 118.00 with tax. Without the flag it gives 118.00 and 139.24.
                    If KojaCena.Osnovna = dKojaCena Then
                        KojTekstEtiketa(m).bCena = (Konv.ObjVoDouble(dr.Item("MagCena")))

                        If Konv.ObjVoStr(dr.Item("DanMagCena")) = "D" Then

                            KojTekstEtiketa(m).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(dr.Item("MagCena")) / (1 + KojTekstEtiketa(m).bDDVProc / 100), 2)
                            KojTekstEtiketa(m).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(dr.Item("MagCena")), 2)
                        Else
                            KojTekstEtiketa(m).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(dr.Item("MagCena")), 2)
                            KojTekstEtiketa(m).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(dr.Item("MagCena")) * (1 + KojTekstEtiketa(m).bDDVProc / 100), 2)
                        End If

                    ElseIf KojaCena.DogCena = dKojaCena Then
                        KojTekstEtiketa(m).bCena = (Konv.ObjVoDouble(dr.Item("DogCena")))
                        If DaliSePresmetuva = "D" Then

                            KojTekstEtiketa(m).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(dr.Item("DogCena")) / (1 + KojTekstEtiketa(m).bDDVProc / 100), 2)
                            KojTekstEtiketa(m).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(dr.Item("DogCena")), 2)
                        Else
                            KojTekstEtiketa(m).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(dr.Item("DogCena")), 2)
                            KojTekstEtiketa(m).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(dr.Item("DogCena")) * (1 + KojTekstEtiketa(m).bDDVProc / 100), 2)
                        End If

                    ElseIf KojaCena.MalCena = dKojaCena Then
                        KojTekstEtiketa(m).bCena = (Konv.ObjVoDouble(dr.Item("MalCena")))
                        If DaliSePresmetuva = "D" Then
                            KojTekstEtiketa(m).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(dr.Item("MalCena")) / (1 + KojTekstEtiketa(m).bDDVProc / 100), 2)
                            KojTekstEtiketa(m).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(dr.Item("MalCena")), 2)
                        Else
                            KojTekstEtiketa(m).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(dr.Item("MalCena")), 2)
                            KojTekstEtiketa(m).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(dr.Item("MalCena")) * (1 + KojTekstEtiketa(m).bDDVProc / 100), 2)
                        End If

                    ElseIf KojaCena.GotCena = dKojaCena Then
                        KojTekstEtiketa(m).bCena = (Konv.ObjVoDouble(dr.Item("GotCena")))
                        If DaliSePresmetuva = "D" Then
                            KojTekstEtiketa(m).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(dr.Item("GotCena")) / (1 + KojTekstEtiketa(m).bDDVProc / 100), 2)
                            KojTekstEtiketa(m).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(dr.Item("GotCena")), 2)
                        Else
                            KojTekstEtiketa(m).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(dr.Item("GotCena")), 2)
                            KojTekstEtiketa(m).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(dr.Item("GotCena")) * (1 + KojTekstEtiketa(m).bDDVProc / 100), 2)
                        End If

                    ElseIf KojaCena.SpeCena = dKojaCena Then
                        KojTekstEtiketa(m).bCena = (Konv.ObjVoDouble(dr.Item("SpeCena")))
                        If DaliSePresmetuva = "D" Then
                            KojTekstEtiketa(m).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(dr.Item("SpeCena")) / (1 + KojTekstEtiketa(m).bDDVProc / 100), 2)
                            KojTekstEtiketa(m).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(dr.Item("SpeCena")), 2)
                        Else
                            KojTekstEtiketa(m).bCenaBezDDV = Math.Round(Konv.ObjVoDouble(dr.Item("SpeCena")), 2)
                            KojTekstEtiketa(m).bCenaSoDDV = Math.Round(Konv.ObjVoDouble(dr.Item("SpeCena")) * (1 + KojTekstEtiketa(m).bDDVProc / 100), 2)
                        End If

                    End If
                    ' Package price is the tax-inclusive price times ImaKomerc, for example 118.00
                    ' × 6 = 708.00.
                    KojTekstEtiketa(m).bCenaPak = Math.Round(KojTekstEtiketa(m).bCenaSoDDV * KojTekstEtiketa(m).bImaKomerc, 2)
                    ' bMalCena and bDogCena are always shown with tax, whichever price was chosen.
                    ' The global flags say whether the stored value already has it. Example:
                    ' MalCena 100 at 18% without the flag gives 118.00.
                    If CenaSoDDV = "D" Then
                        KojTekstEtiketa(m).bMalCena = Math.Round(Konv.ObjVoDouble(dr.Item("MalCena")), 2)
                    Else
                        KojTekstEtiketa(m).bMalCena = Math.Round(Konv.ObjVoDouble(dr.Item("MalCena")) * (1 + KojTekstEtiketa(m).bDDVProc / 100), 2)
                    End If
                    If DogCenaSoDDV = "D" Then
                        KojTekstEtiketa(m).bDogCena = Math.Round(Konv.ObjVoDouble(dr.Item("DogCena")), 2)
                    Else
                        KojTekstEtiketa(m).bDogCena = Math.Round(Konv.ObjVoDouble(dr.Item("DogCena")) * (1 + KojTekstEtiketa(m).bDDVProc / 100), 2)
                    End If

                Else
                    KojTekstEtiketa(m).bCena = 0
                End If
                ' A stop request is checked after each label. Exit While leaves both loops at
                ' once, and the labels built so far are still printed.
                If bVoForm.SakaPrekin Then
                    Exit While
                End If
            Next
        End If

    End While
    ' The reader is closed before printing so cn is free again.
    dr.Close()
    ' Printing happens only when at least one label was built. A range that matches no rows prints
    ' nothing.
    If iReadCount >= 0 Then
        PecatiOpst(1)
    End If
End Sub


End Class
