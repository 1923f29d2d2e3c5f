' Drives a fiscal printer through the OICFiscalPrinter component and keeps the per-document print
' counter that IzvFiscBravo also uses. FiscSmetka checks the document key, asks before a reprint
' and activates the printer on the configured port. It then reads the items from sp_StavkiPoDok
' and lets PecEdenDok open, fill and close one receipt, normal or storno according to the document
' type's sign. After a receipt is printed, OznaciIspecaten stores the count read by
' KolkuPatiIspecaten, plus one. Nuliranje prints the daily report on its own, and AdjDunaMK shifts
' a tax letter for items flagged through the shared XML_MKProiz setting.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.SqlClient
Imports FiscProj

Public Class IzvFiscDuna

    ''' <summary>
    ''' Reloaded from configuration at the top of each FiscSmetka call; PecEdenDok reads it for
    ''' every row.
    ''' </summary>
    Private Shared XML_MKProiz As String = "N"

    ''' <summary>
    ''' Prints the printer's daily report on the configured port. The driver is assigned only when a
    ''' non-empty one is configured.
    ''' </summary>
    Public Shared Sub Nuliranje()

        Dim Nuliraj As New OICFiscalPrinterLib.OICFiscalPrinter
        Nuliraj.PortName = Zemi.FiscPort
        If Zemi.FiscPrnDriver <> "" Then
            Nuliraj.PrinterDriver = Zemi.FiscPrnDriver
        End If
        Nuliraj.Active = True
        ' The Finally block resets Active to False whether or not DailyReport throws.
        Try
            Nuliraj.DailyReport()
        Finally
            Nuliraj.Active = False
        End Try

    End Sub


    Public Shared Sub FiscSmetka(ByVal SifOrgEd As String, ByVal SifTipDok As String, _
                        ByVal BrDok As String, _
                        ByVal PoOpseg As Boolean)
        Dim Z As New Zemi
        XML_MKProiz = Konv.ObjVoStr(Zemi.ZemiKonfig("fisc_mkproiz"))

        SifOrgEd = SifOrgEd.Trim
        SifTipDok = SifTipDok.Trim
        BrDok = BrDok.Trim
        Dim TekReader As SqlDataReader
        ' If any key part is blank, a single-document call stops with a message, while a PoOpseg
        ' call returns silently without printing.
        If SifOrgEd = "" Or SifTipDok = "" Or BrDok = "" Then
            If PoOpseg = False Then
                MessageBox.Show("MORA DA SE VNESE ORGANIZACIONA EDINICA, SIFRA I BROJ NA DOKUMENT")
                Exit Sub
            End If
        Else

            Dim KolkuIspec As Integer = KolkuPatiIspecaten(SifOrgEd, SifTipDok, BrDok)

            ' A document already printed at least once is printed again only if the user confirms.
            If KolkuIspec > 0 Then
                If Msg.Norrelor("veke-ispecaten", UnvFormat.OeDokBroj(SifOrgEd, SifTipDok, BrDok), DaNe.Ne) = False Then
                    Exit Sub
                End If
            End If


            ' Unlike IzvFiscBravo, any sign is accepted here; a sign other than "+" makes
            ' PecEdenDok open a storno receipt.
            Dim Znak As String = "+"
            Dim GrPor As Greski
            Dim TipDok As New BazaTipDok
            With TipDok
                .Odnovo()
                If .Podigni(SifTipDok, PodigniOpcii.Postoecki, GrPor) Then
                    Znak = .Plus_Minus
                End If
            End With
            Dim CmdDok As New SqlCommand
            Dim FiscPrn As OICFiscalPrinterLib.OICFiscalPrinter
            FiscPrn = New OICFiscalPrinterLib.OICFiscalPrinter
            FiscPrn.PortName = Zemi.FiscPort
            If Zemi.FiscPrnDriver <> "" Then
                FiscPrn.PrinterDriver = Zemi.FiscPrnDriver
            End If
            ' The printer is activated before the Try and deactivated after it, so Active is reset
            ' both after success and after a caught error.
            FiscPrn.Active = True
            Dim PecEden As Boolean

            Try
                With CmdDok
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_StavkiPoDok"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                    .Parameters.Add(New SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
                    .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))
                    .Parameters.Add(New SqlParameter("@Sifra_Prim", DBNull.Value))
                    .Parameters.Add(New SqlParameter("@ImaDodatna", DBNull.Value))
                    TekReader = .ExecuteReader
                    PecEden = PecEdenDok(TekReader, FiscPrn, Znak)
                    ' Closing the reader frees the connection before OznaciIspecaten uses it.
                    TekReader.Close()
                    If PecEden = True Then
                        OznaciIspecaten(SifOrgEd, SifTipDok, BrDok, KolkuIspec + 1)
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show(ex.Message)
                Try
                    TekReader.Close()
                Catch

                End Try
            End Try
            FiscPrn.Active = False
        End If

    End Sub

    ''' <summary>
    ''' Prints all printable rows on one receipt and returns True if that receipt was opened. It
    ''' returns False when no row qualifies or when the receipt cannot be opened.
    ''' </summary>
    Private Shared Function PecEdenDok(ByVal TekReader As SqlDataReader, ByVal FiscPrn As OICFiscalPrinterLib.OICFiscalPrinter, ByVal Znak As String) As Boolean

        Dim PecEden As Boolean = False, DandCena As String, SEdmera As String
        Dim VarNaziv As String, Kolic As Decimal, Cena As Decimal
        Dim MKProiz As String, ImeDanok As String, ProcUces As Decimal, ProcKasa As Decimal

        Dim InkasoIznos As Decimal = 0
        Dim SifArt As String, ProcMarza As Decimal
        While TekReader.Read
            ' Abs makes every quantity non-negative; the storno sign is applied later from Znak
            ' instead.
            Kolic = Math.Abs(Konv.ObjVoDec(TekReader("kolic")))
            Cena = Konv.ObjVoDec(TekReader("dokcena"))
            ProcUces = Konv.ObjVoDec(TekReader("uces"))
            ProcKasa = Konv.ObjVoDec(TekReader("kasa"))
            ProcMarza = Konv.ObjVoDec(TekReader("posn"))
            If TekReader("sifra_art") Is DBNull.Value Then
                SifArt = ""
            Else
                SifArt = Convert.ToString(TekReader("sifra_art"))
            End If
            If TekReader("imeart") Is DBNull.Value Then
                VarNaziv = ""
            Else
                VarNaziv = Convert.ToString(TekReader("imeart"))
            End If
            SEdmera = Konv.ObjVoStr(TekReader("SEdmera"))
            If TekReader("mkproiz") Is DBNull.Value Then
                MKProiz = "N"
            Else
                MKProiz = Convert.ToString(TekReader("mkproiz"))
            End If

            If TekReader("dandokcena") Is DBNull.Value Then
                DandCena = "N"
            Else
                DandCena = Convert.ToString(TekReader("dandokcena"))
            End If
            ' For example, price 50 with posn 10 and a null dandokcena becomes 55, and uces 0 with
            ' kasa 5 then gives 55 × 1 × 0.95 = 52.25.
            If DandCena = "N" Then
                Cena = Cena * (1 + (ProcMarza / 100))
            End If

            Cena = Cena * (1 - (ProcUces / 100)) * (1 - (ProcKasa / 100))

            ' Three tax letters are produced here: above 15 gives "A", below 1 gives "C" (for
            ' example 0 or 0.5), and 1 to 15 gives "B".
            If ProcMarza > 15 Then
                ImeDanok = "A"
            ElseIf ProcMarza < 1 Then
                ImeDanok = "C"
            Else
                ImeDanok = "B"
            End If

            Dim MkProizRP As String = "N"

            ' A configured "D" or "N" decides directly; only another value falls back to
            ' TekParam.Fisc_MKProiz.
            If XML_MKProiz = "D" Then
                MkProizRP = "D"
            ElseIf XML_MKProiz = "N" Then
                MkProizRP = "N"
            ElseIf TekParam.Fisc_MKProiz = "D" Then
                MkProizRP = "D"
            End If

            ' When both flags are "D", the letter moves three places, so "A", "B" and "C" become
            ' "D", "E" and "F".
            If MKProiz = "D" AndAlso MkProizRP = "D" Then
                AdjDunaMK(ImeDanok)
            End If
            ' Kolic is already an absolute value, so this skips only rows with zero quantity.
            If Kolic <= 0 Then
                Continue While
            End If
            If Cena > 0 Then
                ' The receipt is opened on the first printable row. AbortReceipt first cancels any
                ' receipt still open on the printer.
                If PecEden = False Then
                    FiscPrn.AbortReceipt()
                    If Znak = "+" Then
                        ' A failed open returns False, so FiscSmetka does not raise the print
                        ' count.
                        If FiscPrn.OpenReceipt() = False Then
                            MessageBox.Show("NE MOZE DA SE OTVORI NOVA SMETKA")
                            Return False
                        End If
                    Else
                        If FiscPrn.OpenReceiptEx(OICFiscalPrinterLib.OICFPReceiptType.fprtFiscalStorno, OICFiscalPrinterLib.OICFPReceiptMode.fprmNormal, 0) = False Then
                            MessageBox.Show("NE MOZE DA SE OTVORI NOVA SMETKA")
                            Return False
                        End If
                    End If
                End If
                PecEden = True

                If Znak = "+" Then
                    If FiscPrn.ReceiptItem(VarNaziv, ImeDanok, Cena, Kolic, SEdmera, Cena * Kolic) = True Then
                        ' Only items the printer accepted are added to the amount passed at
                        ' closing.
                        InkasoIznos = InkasoIznos + (Cena * Kolic)
                    End If
                Else
                    ' Storno items are sent with negated quantity and total, while InkasoIznos
                    ' still grows by the positive amount; for example, 2 × 52.25 adds 104.5.
                    If FiscPrn.ReceiptItem(VarNaziv, ImeDanok, Cena, Kolic * -1, SEdmera, -Cena * Kolic) = True Then
                        InkasoIznos = InkasoIznos + (Cena * Kolic)
                    End If
                End If
            End If
        End While

        ' CloseReceipt is called only when a receipt was opened. It receives the accumulated total
        ' in both amount arguments and a zero discount.
        If PecEden = True Then
            FiscPrn.CloseReceipt(InkasoIznos, InkasoIznos, 0.0000D, OICFiscalPrinterLib.OICFPDiscountType.fptIncrement)
        End If
        Return PecEden
    End Function

    ''' <summary>
    ''' Stores KolkuPec as the document's print count through SP_DokrPecFiscNV; both FiscSmetka
    ''' methods pass the earlier count plus one.
    ''' </summary>
    Public Shared Sub OznaciIspecaten(ByVal SifOrgEd As String, ByVal SifTipDok As String, ByVal BrDok As String, ByVal KolkuPec As Integer)
        Dim CmdDok As New SqlCommand
        Dim CmdTxt As String = "SP_DokrPecFiscNV"
        With CmdDok
            .CommandType = CommandType.StoredProcedure
            .CommandText = CmdTxt
            .Connection = cn
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@sifra_oe", SifOrgEd))
            .Parameters.Add(New SqlParameter("@sifra_dok", SifTipDok))
            .Parameters.Add(New SqlParameter("@broj_dok", BrDok))
            .Parameters.Add(New SqlParameter("@pec_fisc", KolkuPec))
            .ExecuteNonQuery()
        End With
    End Sub

    Public Shared Function KolkuPatiIspecaten(ByVal SifOrgEd As String, ByVal SifTipDok As String, ByVal BrDok As String) As Integer
        Dim CmdDok As New SqlCommand
        Dim CmdTxt As String = "SP_DokrPecFisc"
        With CmdDok
            .CommandType = CommandType.StoredProcedure
            .CommandText = CmdTxt
            .Connection = cn
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@sifra_oe", SifOrgEd))
            .Parameters.Add(New SqlParameter("@sifra_dok", SifTipDok))
            .Parameters.Add(New SqlParameter("@broj_dok", BrDok))
            .Parameters.Add(New SqlParameter("@pec_fisc", SqlDbType.Int))
            .Parameters("@pec_fisc").Direction = ParameterDirection.Output
            .ExecuteNonQuery()
            If CmdDok.Parameters("@pec_fisc").Value Is DBNull.Value Then
                Return 0
            Else
                Return Convert.ToInt32(CmdDok.Parameters("@pec_fisc").Value)
            End If
        End With

    End Function


    ''' <summary>
    ''' Replaces wOznDDV in place with the character three code points after its first character, so
    ''' "B" (66) becomes "E" (69). An empty string makes Substring throw.
    ''' </summary>
    Public Shared Sub AdjDunaMK(ByRef wOznDDV As String)
        Dim wZnak As Char = Convert.ToChar(wOznDDV.Substring(0, 1))
        wOznDDV = Chr(Asc(wZnak) + 3)
    End Sub

End Class
