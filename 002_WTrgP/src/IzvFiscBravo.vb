' Sends one stored document to a BRAVO register by way of a text file. FiscSmetka checks the
' document key, asks before a reprint and refuses storno types, then streams the items from
' sp_StavkiPoDok into PecEdenDok. PecEdenDok prices each row and writes one semicolon-separated
' line per printable item, using Formatiraj and CistoIme for the fields. Only when at least one
' line was written does CistoIspecati run the external BravoPrint program, after which the print
' count kept through IzvFiscDuna is raised by one. The shared XML_MKProiz flag is reloaded from
' configuration at the start of every FiscSmetka call and read by PecEdenDok.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.SqlClient
Imports System.IO

Public Class IzvFiscBravo

    ''' <summary>
    ''' The output file and the printer program both live in this folder. File.CreateText and
    ''' CistoIspecati join it directly with the names below, so it must keep its trailing backslash.
    ''' </summary>
    Private Const ImeNaDir As String = "c:\BravoRun\"
    Private Const ImeNaFile As String = "Smetka.txt"
    Private Const ImeNaExe As String = "BravoPrint"
    ''' <summary>
    ''' Field separator in each output line; CistoIme replaces it in item names so that a name
    ''' cannot add extra fields.
    ''' </summary>
    Private Const cSepar As String = ";"

    ''' <summary>
    ''' A configured "D" or "N" decides the setting directly; any other value makes PecEdenDok defer
    ''' to TekParam.Fisc_MKProiz.
    ''' </summary>
    Private Shared XML_MKProiz As String = "N"

    Public Shared Sub FiscSmetka(ByVal SifOrgEd As String, ByVal SifTipDok As String, _
                        ByVal BrDok As String, _
                        ByVal PoOpseg As Boolean)
        Dim Z As New Zemi
        XML_MKProiz = Konv.ObjVoStr(Zemi.ZemiKonfig("fisc_mkproiz"))

        SifOrgEd = SifOrgEd.Trim
        SifTipDok = SifTipDok.Trim
        BrDok = BrDok.Trim
        Dim TekReader As SqlDataReader
        Dim FpZapis As StreamWriter
        ' If any key part is blank, a single-document call stops with a message, while a PoOpseg
        ' call returns silently without printing.
        If SifOrgEd = "" Or SifTipDok = "" Or BrDok = "" Then
            If PoOpseg = False Then
                MessageBox.Show("MORA DA SE VNESE ORGANIZACIONA EDINICA, SIFRA I BROJ NA DOKUMENT")
                Exit Sub
            End If
        Else

            Dim KolkuIspec As Integer = IzvFiscDuna.KolkuPatiIspecaten(SifOrgEd, SifTipDok, BrDok)

            ' A document already printed at least once is printed again only if the user confirms.
            If KolkuIspec > 0 Then
                If Msg.Norrelor("veke-ispecaten", UnvFormat.OeDokBroj(SifOrgEd, SifTipDok, BrDok), DaNe.Ne) = False Then
                    Exit Sub
                End If
            End If


            Dim Znak As String = "+"
            Dim GrPor As Greski
            Dim TipDok As New BazaTipDok
            With TipDok
                .Odnovo()
                If .Podigni(SifTipDok, PodigniOpcii.Postoecki, GrPor) Then
                    Znak = .Plus_Minus
                End If
            End With
            ' Type codes whose sign is not "+" are rejected here, so PecEdenDok only ever receives
            ' "+".
            If Znak <> "+" Then
                MsgBox("Na BRAVO kasite ne moze programski da se pecatat storno smetki -- storno smetkata mora da se vnese direktno preku tastaturata na BRAVO kasata")
                Exit Sub
            End If
            Dim CmdDok As New SqlCommand

            Dim PecEden As Boolean
            Dim StreamFile As Boolean = False
            Try
                With CmdDok
                    .Connection = cn
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "sp_StavkiPoDok"
                    .Parameters.Clear()
                    ' A non-numeric key makes Convert throw inside the Try, so the error ends in
                    ' the message box instead of escaping.
                    .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(SifOrgEd)))
                    .Parameters.Add(New SqlParameter("@Sifra_Dok", Convert.ToInt16(SifTipDok)))
                    .Parameters.Add(New SqlParameter("@Broj_Dok", Convert.ToInt32(BrDok)))
                    .Parameters.Add(New SqlParameter("@Sifra_Prim", DBNull.Value))
                    .Parameters.Add(New SqlParameter("@ImaDodatna", DBNull.Value))
                    TekReader = .ExecuteReader
                    ' CreateText overwrites any file left from a previous document, so each run
                    ' starts with only this document's lines.
                    FpZapis = File.CreateText(ImeNaDir & ImeNaFile)
                    StreamFile = True
                    PecEden = PecEdenDok(TekReader, Znak, FpZapis)
                    ' The writer is closed before the printer program starts so that every line is
                    ' flushed to disk when BravoPrint reads the file.
                    If StreamFile = True Then
                        Try
                            FpZapis.Close()
                        Catch

                        End Try
                    End If
                    If PecEden = True Then
                        CistoIspecati()
                    End If
                    ' Closing the reader frees the shared connection before OznaciIspecaten runs
                    ' its own command on it.
                    TekReader.Close()
                    ' The count is raised only when a line was written, so a document with no
                    ' printable items is not counted as printed.
                    If PecEden = True Then
                        IzvFiscDuna.OznaciIspecaten(SifOrgEd, SifTipDok, BrDok, KolkuIspec + 1)
                    End If
                End With
            Catch ex As Exception
                Try
                    TekReader.Close()
                Catch

                End Try
                MsgBox(ex.Message)
                If StreamFile = True Then
                    Try
                        FpZapis.Close()
                    Catch

                    End Try
                End If
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Returns True when at least one line was written. Rows with zero quantity, or with a price
    ''' that is not positive after the adjustments, are skipped.
    ''' </summary>
    Private Shared Function PecEdenDok(ByVal TekReader As SqlDataReader, ByVal Znak As String, ByVal fpZapis As StreamWriter) As Boolean

        Dim PecEden As Boolean = False, DandCena As String, SEdmera As String
        Dim VarNaziv As String, Kolic As Decimal, Cena As Decimal
        Dim MKProiz As String, ImeDanok As String, ProcUces As Decimal, ProcKasa As Decimal

        Dim InkasoIznos As Decimal = 0
        Dim SifArt As String, ProcMarza As Decimal, SblokZap As String
        While TekReader.Read
            ' Abs turns negative quantities into positive ones, so a return row prints like a sale
            ' row.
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
            ' When dandokcena is "N" or null, the margin is added to the stored price. For
            ' example, 100 with posn 18 becomes 118, and uces 10 with kasa 0 then gives 118 × 0.9
            ' × 1 = 106.2.
            If DandCena = "N" Then
                Cena = Cena * (1 + (ProcMarza / 100))
            End If

            Cena = Cena * (1 - (ProcUces / 100)) * (1 - (ProcKasa / 100))

            ' Only two tax letters are produced here: posn above 15 gives "A" (for example 18),
            ' and 15 or less gives "B".
            If ProcMarza > 15 Then
                ImeDanok = "A"
            Else
                ImeDanok = "B"
            End If
            Dim MKProizRP As String = "N"
            ' A configured "D" or "N" decides directly; only another value falls back to
            ' TekParam.Fisc_MKProiz.
            If XML_MKProiz = "D" Then
                MKProizRP = "D"
            ElseIf XML_MKProiz = "N" Then
                MKProizRP = "N"
            ElseIf TekParam.Fisc_MKProiz = "D" Then
                MKProizRP = "D"
            End If
            ' Both the row flag and the resolved setting must be "D" before the tax letter is
            ' shifted, for example from "A" to "D".
            If MKProiz = "D" AndAlso MKProizRP = "D" Then
                IzvFiscDuna.AdjDunaMK(ImeDanok)
            End If
            If Kolic > 0 AndAlso Cena > 0 Then
                PecEden = True

                InkasoIznos = InkasoIznos + (Cena * Kolic)

                ' Example: the name "Milk;1L" with quantity 2 and price 106.2 under tax A becomes
                ' the line "Milk:1L;2.000;A;106.20".
                Dim NovRed As String = CistoIme(VarNaziv) & cSepar & _
                                       Formatiraj(Kolic, 3).Trim & cSepar & _
                                       ImeDanok & cSepar & _
                                       Formatiraj(Cena, 2).Trim
                fpZapis.WriteLine(NovRed)

            End If
        End While

        Return PecEden
    End Function

    Private Shared Function Formatiraj(ByVal wNesto As Decimal, ByVal wDolz As Integer) As String
        ' Builds a pattern with wDolz zeros after the point. For example, wDolz 3 gives "0.000",
        ' so 2.5 prints as "2.500", and ToString rounds the value to that many places.
        Return CStr(wNesto.ToString("0." & "0".PadRight(wDolz, "0"c)))
    End Function

    ''' <summary>
    ''' Replaces separators with ":" and trims, then keeps at most 18 characters; a 25-character
    ''' name keeps only its first 18.
    ''' </summary>
    Private Shared Function CistoIme(ByVal wText As String) As String
        Dim wVrakno As String = wText.Replace(cSepar, ":").Trim
        If wVrakno.Length > 18 Then
            Return (wVrakno.Substring(0, 18))
        Else
            Return wVrakno
        End If

    End Function

    Private Shared Sub CistoIspecati()
        Dim MyProcess As String = ImeNaDir & ImeNaExe
        ' With Wait set to True, Shell blocks until BravoPrint exits, so the print count is raised
        ' only after the printer program has finished.
        Shell(MyProcess, AppWinStyle.NormalFocus, True)
    End Sub

End Class
