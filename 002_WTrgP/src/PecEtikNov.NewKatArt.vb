Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports System.Drawing.Printing.PrintDocument
Imports System.Drawing.Printing.PaperSource
Imports System.Drawing.Printing.PaperSize
Partial Public Class PecEtikNov
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each of these three tables holds ten 7-character patterns of 0 and 1, indexed by digit 0 to
    ''' 9. Parity holds ten 6-letter strings, and by the names their O and E letters pick between
    ''' the odd and even left-hand tables.
    ''' Each pattern has seven characters, one per module, and "1" marks a bar. Right_Hand and
    ''' LeftHand_Even are derived from these rows, so edit all three tables together.
    ''' Each of the three digit tables holds ten 7-character patterns, one for each index from 0 to
    ''' 9. The index must stay in the range 0 to 9.
    ''' These are EAN-13 digit patterns, seven modules each, indexed by digit 0 to 9. LeftHand_Odd
    ''' entries have an odd count of 1s (digit 0 is "0001101", three of them). LeftHand_Even entries
    ''' have an even count (digit 0 is "0100111", four). Each Right_Hand entry is the bitwise
    ''' complement of LeftHand_Odd for the same digit, and each LeftHand_Even entry is the matching
    ''' Right_Hand entry reversed; editing one table breaks these relations.
    ''' The four tables below are EAN-13 digit patterns. Each of the first three holds ten 7-character
    ''' bar/space strings, one per digit 0 to 9. Parity holds ten 6-letter O/E strings that choose
    ''' between the odd and even left-hand sets.
    ''' Each of these three tables has ten 7-character patterns, indexed by the digit 0 to 9.
    ''' EAN digit patterns of seven modules each, indexed by digit 0 to 9.
    ''' </summary>
    Dim LeftHand_Odd() As String = {"0001101", "0011001", "0010011", "0111101", "0100011", "0110001", "0101111", "0111011", "0110111", "0001011"}
    ''' <summary>
    ''' Each entry is the Right_Hand entry for the same digit read backwards. For digit 0, "1110010"
    ''' reversed gives "0100111".
    ''' Each pattern is the matching Right_Hand pattern read backwards. For digit 0, "1110010"
    ''' </summary>
    Dim LeftHand_Even() As String = {"0100111", "0110011", "0011011", "0100001", "0011101", "0111001", "0000101", "0010001", "0001001", "0010111"}
    ''' <summary>
    ''' Each entry is the character-by-character complement of LeftHand_Odd for the same digit. For
    ''' digit 1, "0011001" becomes "1100110". The index is the digit value, 0 to 9.
    ''' Each pattern is the matching LeftHand_Odd pattern with every module inverted. For digit 0,
    ''' "0001101" becomes "1110010".
    ''' </summary>
    Dim Right_Hand() As String = {"1110010", "1100110", "1101100", "1000010", "1011100", "1001110", "1010000", "1000100", "1001000", "1110100"}
    ''' <summary>
    ''' Indexed by the leading digit of a thirteen-digit code. The six letters pick O (LeftHand_Odd)
    ''' or E (LeftHand_Even) for the six left-half digits, in order. A leading 0 uses odd patterns
    ''' throughout.
    ''' Ten 6-letter strings of O and E, one for each index from 0 to 9.
    ''' This is indexed by the first EAN-13 digit, which has no bars of its own. The six letters
    ''' choose, in order for the six left-hand digits, LeftHand_Odd ("O") or LeftHand_Even ("E").
    ''' For a code starting with 5 the pattern is "OEEOOE": the code's second digit uses
    ''' LeftHand_Odd, and its third and fourth use LeftHand_Even.
    ''' Each Parity entry is indexed by a digit. Its six letters choose, position by position,
    ''' between the odd ("O") and even ("E") left-hand table.
    ''' Indexed by the leading digit of an EAN-13 code. The k-th letter says whether the k-th
    ''' left-half digit is taken from LeftHand_Odd (O) or LeftHand_Even (E). The leading digit gets
    ''' no bars of its own and shows only through this choice, so a leading 5 gives "OEEOOE" and a
    ''' leading 0 gives all O.
    ''' </summary>
    Dim Parity() As String = {"OOOOOO", "OOEOEE", "OOEEOE", "OOEEEO", "OEOOEE", "OEEOOE", "OEEEOO", "OEOEOE", "OEOEEO", "OEEOEO"}

    ''' <summary>
    ''' Reads the filtered articles and adds brEtik label entries per article to KojTekstEtiketa. It
    ''' then prints only if at least one entry was made. The connection cn must already be open, or
    ''' ExecuteReader throws.
    ''' </summary>
    Public Sub New(ByVal VoForma As EkranOpst, ByVal brEtik As Integer, ByVal ArtOd As String, ByVal ArtDo As String, ByVal Komint As String, ByVal Gr As String, ByVal Podg As String, ByVal Brand As String, ByVal Tarifa As String, ByVal DatDodOd As String, ByVal DatDodDo As String, ByVal DatIzmOd As String, ByVal DatIzmDo As String, ByVal dKojaCena As KojaCena, ByVal ImeFajl As String, ByVal ImePrinter As String, ByVal SlobTekstKup1 As String, ByVal SlobTekstArt As String)

        Dim bDanokPoc As String
        Dim bDanokDog As String
        Dim bKoja As String

        bImePret = TekParam.ImePret.Trim
        Dim sSql As String = "sp_Katart_Pregled"
        ' A "D" flag means the stored price already includes VAT. Cena2 is the flag for MalCena
        ' and Cena1 is the flag for DogCena, which matches the mapping in the If chain below.
        bDanokPoc = TekParam.Cena2SoDanok.ToString.Trim
        bDanokDog = TekParam.Cena1SoDanok.ToString.Trim
        ' The date is taken once for the whole run, so every label gets the same "*dp" date even
        ' if printing runs past midnight.
        Dim sDatum As String = Format(Today, "dd.MM.yyyy")

        ' bKoja ends up "D" only when the chosen price column is stored with VAT. Any other value,
        ' including the "N" set for an unmatched KojaCena, treats that price as net.
        If dKojaCena = KojaCena.DogCena Then
            bKoja = TekParam.Cena1SoDanok.ToString.Trim
        ElseIf dKojaCena = KojaCena.MalCena Then
            bKoja = TekParam.Cena2SoDanok.ToString.Trim
        ElseIf dKojaCena = KojaCena.GotCena Then
            bKoja = TekParam.Cena3SoDanok.ToString.Trim
        ElseIf dKojaCena = KojaCena.SpeCena Then
            bKoja = TekParam.CenaSpeSoDanok.ToString.Trim
        Else
            bKoja = "N"
        End If


        bImeFajl = ImeFajl
        bImePrinter = ImePrinter
        bVoForm = VoForma

        Dim cmd As New SqlClient.SqlCommand
        With cmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = sSql

            .Parameters.Clear()

            ' Each filter is always added. Empty text is sent as DBNull instead of an empty
            ' string, so the procedure always receives the full parameter set.
            If ArtOd <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Od", ArtOd))
            If ArtOd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Od", DBNull.Value))
            If ArtDo <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Do", ArtDo))
            If ArtDo = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Do", DBNull.Value))

            If Podg <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", Podg))
            If Podg = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podg", DBNull.Value))

            If Gr <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", Gr))
            If Gr = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Gr", DBNull.Value))

            If Tarifa <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tar", Tarifa))
            If Tarifa = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tar", DBNull.Value))

            ' Convert.ToDateTime parses with the current culture. Text it cannot parse throws
            ' FormatException here, before the query runs.
            If DatDodOd <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@DatDodOd", Convert.ToDateTime(DatDodOd)))
            If DatDodOd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@DatDodOd", DBNull.Value))
            If DatDodDo <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@DatDodDo", Convert.ToDateTime(DatDodDo)))
            If DatDodDo = "" Then .Parameters.Add(New SqlClient.SqlParameter("@DatDodDo", DBNull.Value))

            If DatIzmOd <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@DatIzmOd", Convert.ToDateTime(DatIzmOd)))
            If DatIzmOd = "" Then .Parameters.Add(New SqlClient.SqlParameter("@DatIzmOd", DBNull.Value))
            If DatIzmDo <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@DatIzmDo", Convert.ToDateTime(DatIzmDo)))
            If DatIzmDo = "" Then .Parameters.Add(New SqlClient.SqlParameter("@DatIzmDo", DBNull.Value))

            If Komint <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Kto", Komint))
            If Komint = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Kto", DBNull.Value))

            If Brand <> "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Drg", Konv.TxtVoInt16(Brand)))
            If Brand = "" Then .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Drg", DBNull.Value))


            ' Labels are built in reader order, so the order the procedure returns for this value
            ' becomes the print order.
            .Parameters.Add(New SqlClient.SqlParameter("@Podred", "SIFRA"))

        End With

        Dim rdr As System.Data.SqlClient.SqlDataReader = cmd.ExecuteReader()

        ' Starting at -1 makes the first increment land on index 0. If no rows come back, or
        ' brEtik is below 1, aBr stays -1 and nothing is printed.
        Dim aBr As Integer = -1

        Dim i As Integer
        ' SakaPrekin clears the request once it is confirmed, so the answer is kept here.
        Dim bPrekinato As Boolean = False


        While rdr.Read
            'SE ODI BROJ PATI KOLKU SE ETIKETI
            For i = 1 To brEtik

                aBr += 1
                ' The array grows by one element per label. If it survives from an earlier run,
                ' Preserve keeps the old contents of the elements it retains, so only the members
                ' assigned below are refreshed.
                If KojTekstEtiketa Is Nothing Then
                    ReDim KojTekstEtiketa(aBr)
                Else
                    ReDim Preserve KojTekstEtiketa(aBr)
                End If

                With KojTekstEtiketa(aBr)
                    .bSif_art = Konv.ObjVoStr(rdr.Item("Sifra_Art")).Trim
                    .bSif_bar = Konv.ObjVoStr(rdr.Item("Nom")).Trim
                    .bImeart = UCase(Konv.ObjVoStr(rdr.Item("ImeArt"))).Trim
                    .bImeArt2 = UCase(Konv.ObjVoStr(rdr.Item("ImeArt2"))).Trim
                    ' ImaKomerc is the multiplier for the pack price further down.
                    .bImaKomerc = Konv.ObjVoDouble(rdr.Item("ImaKomerc"))
                    .bImaBroevi = Konv.ObjVoDouble(rdr.Item("ImaBroevi"))

                    .bDDVProc = Konv.ObjVoDouble(rdr.Item("ProcOsn"))

                    '*dp #neto #bruto

                    Dim bNeto As String
                    Dim bBruto As String

                    ' The "#0" format rounds weight to a whole number. For example, 250.4 becomes
                    ' "250" and 1.6 becomes "2".
                    bNeto = Format(Konv.ObjVoDouble(rdr.Item("Tezina")), "#0")
                    bBruto = Format(Konv.ObjVoDouble(rdr.Item("BTezina")), "#0")

                    ' The placeholders are matched case-sensitively. None of the inserted values
                    ' contain "*", so the order of the three replacements does not change the
                    ' result.
                    .bDeklArt = Replace(Konv.ObjVoStr(rdr.Item("DeklArt")).Trim, "*dp", sDatum)

                    .bDeklArt = Replace(.bDeklArt, "*neto", bNeto)
                    .bDeklArt = Replace(.bDeklArt, "*bruto", bBruto)

                    .bSlobTekstArt = SlobTekstArt
                    .bLinKup1 = SlobTekstKup1

                    ' If no branch matches, bCena, bCenaBezDDV and bCenaSoDDV are not assigned in
                    ' this pass. bCena keeps the raw unrounded value.
                    If dKojaCena = KojaCena.DogCena Then
                        .bCena = Konv.ObjVoDouble(rdr.Item("DogCena"))
                        ' Stored with VAT: 118.00 at 18% gives a net price of Round(118 / 1.18, 2)
                        ' = 100.00 and a gross price of 118.00. Stored net: 100.00 gives 118.00
                        ' with VAT. A rate of 0 makes both prices equal.
                        If bKoja = "D" Then
                            ' Math.Round rounds half to even by default, so an exact midpoint such
                            ' as 0.125 becomes 0.12.
                            .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rdr.Item("DogCena")) / (1 + (.bDDVProc / 100)), 2)
                            .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rdr.Item("DogCena")), 2)
                        Else
                            .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rdr.Item("DogCena")), 2)
                            .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rdr.Item("DogCena")) * (1 + (.bDDVProc / 100)), 2)
                        End If
                    ElseIf dKojaCena = KojaCena.MalCena Then
                        .bCena = Konv.ObjVoDouble(rdr.Item("MalCena"))
                        If bKoja = "D" Then
                            .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rdr.Item("MalCena")) / (1 + (.bDDVProc / 100)), 2)
                            .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rdr.Item("MalCena")), 2)
                        Else
                            .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rdr.Item("MalCena")), 2)
                            .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rdr.Item("MalCena")) * (1 + (.bDDVProc / 100)), 2)
                        End If
                    ElseIf dKojaCena = KojaCena.GotCena Then
                        .bCena = Konv.ObjVoDouble(rdr.Item("GotCena"))
                        If bKoja = "D" Then
                            .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rdr.Item("GotCena")) / (1 + (.bDDVProc / 100)), 2)
                            .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rdr.Item("GotCena")), 2)
                        Else
                            .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rdr.Item("GotCena")), 2)
                            .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rdr.Item("GotCena")) * (1 + (.bDDVProc / 100)), 2)
                        End If
                    ElseIf dKojaCena = KojaCena.SpeCena Then
                        .bCena = Konv.ObjVoDouble(rdr.Item("SpeCena"))
                        If bKoja = "D" Then
                            .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rdr.Item("SpeCena")) / (1 + (.bDDVProc / 100)), 2)
                            .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rdr.Item("SpeCena")), 2)
                        Else
                            .bCenaBezDDV = Math.Round(Konv.ObjVoDouble(rdr.Item("SpeCena")), 2)
                            .bCenaSoDDV = Math.Round(Konv.ObjVoDouble(rdr.Item("SpeCena")) * (1 + (.bDDVProc / 100)), 2)
                        End If

                    End If

                    ' The pack price multiplies the already rounded price with VAT. For example,
                    ' 50.00 × 12 = 600.00.
                    .bCenaPak = Math.Round(.bCenaSoDDV * .bImaKomerc, 2)

                    ' bMalCena and bDogCena are always stored with VAT, whichever price was
                    ' chosen. Each one uses its own column's flag, not bKoja.
                    If bDanokPoc = "D" Then
                        .bMalCena = Math.Round(Konv.ObjVoDouble(rdr.Item("MalCena")), 2)
                    Else
                        .bMalCena = Math.Round(Konv.ObjVoDouble(rdr.Item("MalCena")) * (1 + (.bDDVProc / 100)), 2)
                    End If

                    If bDanokDog = "D" Then
                        .bDogCena = Math.Round(Konv.ObjVoDouble(rdr.Item("DogCena")), 2)
                    Else
                        .bDogCena = Math.Round(Konv.ObjVoDouble(rdr.Item("DogCena")) * (1 + (.bDDVProc / 100)), 2)
                    End If

                    ' The check comes after the current copy is filled, so that copy is kept. Exit
                    ' While leaves both the copy loop and the row loop, so no further rows are
                    ' read.
                    If bVoForm.SakaPrekin Then
                        bPrekinato = True
                        Exit While
                    End If
                End With
            Next
        End While
        ' The reader must be closed before cn can run another command, unless the connection
        ' allows multiple active result sets.
        rdr.Close()


        ' Printing is started only when at least one label entry exists and the run was not
        ' cancelled.
        If aBr >= 0 AndAlso Not bPrekinato Then PecatiOpst(1)
    End Sub

End Class
