Imports System.Data.SqlClient
Imports System.Drawing.Printing

Partial Public Class PecEtikGS1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads the item data from sp_DajPodatArtZaWHMEtik, fills one KojTekstEtiketa entry per label
    ''' (brEtik copies of every returned row) and prints only if at least one entry was filled.
    ''' </summary>
    Public Sub New(ByVal VoForma As EkranOpst, ByVal SifArt As String, ByVal SifKatPak As String, ByVal Rok As String, ByVal LotBr As String, ByVal AltIme As WTrgP.DaNe, ByVal brEtik As Integer, ByVal Kolic As Integer, ByVal ImeFajl As String, ByVal ImePrinter As String, Optional ByVal SSCC_Oznaka As String = "")
        Dim sCom As String
        sCom = "sp_DajPodatArtZaWHMEtik"
        Dim sDaliMK As String
        ' AltIme = Da selects "N" (English headers), anything else "D" (Macedonian headers); the
        ' same flag also goes to the procedure as @DaliMK.
        sDaliMK = Konv.ObjVoStr(IIf(AltIme = WTrgP.DaNe.Da, "N", "D"))
        ' An empty item code stops here with a message, before any field is set, the query runs or
        ' anything is printed.
        If SifArt = "" Then
            Msg.Por("VnArtikl")
            Exit Sub
        End If
        bImeFajl = ImeFajl
        bImePrinter = ImePrinter
        bVoForm = VoForma
        bKirilica = sDaliMK
        Dim pBazaTipKatPakuv As New BazaTipKatPakuv
        Dim Prc As Greski
        ' If the package type cannot be loaded, bImeKatPak is not assigned here, and the
        ' Macedonian count header below uses whatever value it already holds.
        If pBazaTipKatPakuv.Podigni(SifKatPak, PodigniOpcii.Postoecki, Prc) = True Then
            bImeKatPak = pBazaTipKatPakuv.ImeKatPak.ToUpper
        End If
        Dim Cmd As New SqlCommand
        With Cmd
            ' ExecuteReader needs cn to be open already; nothing here opens or closes the
            ' connection.
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = sCom
            .Parameters.Clear()
            ' SifArt cannot be empty at this point because of the check above, so this parameter
            ' never becomes DBNull.
            .Parameters.Add(New SqlParameter("@Sifra_Art", IIf(SifArt = "", DBNull.Value, SifArt)))
            ' An empty package code is sent as NULL, not as an empty string.
            .Parameters.Add(New SqlParameter("@Sifra_KatPak", IIf(SifKatPak = "", DBNull.Value, SifKatPak)))
            ' Rok and LotBr are passed as given, so an empty value reaches the procedure as an
            ' empty string, not NULL.
            .Parameters.Add(New SqlParameter("@Rok", Rok))
            .Parameters.Add(New SqlParameter("@LotBr", LotBr))
            .Parameters.Add(New SqlParameter("@DaliMK", sDaliMK))
            .Parameters.Add(New SqlParameter("@Kolic", Kolic))
        End With
        ' The open reader keeps the connection busy until rs.Close below, so no other command can
        ' use cn inside the loop.
        Dim rs As SqlDataReader = Cmd.ExecuteReader
        Dim I, j As Integer, K As Integer
        Dim sDBLabel As String
        I = -1
        While rs.Read()
            ' Each row is repeated brEtik times; a brEtik of zero or less adds no labels for that
            ' row. Example: 3 rows with brEtik = 2 end with I = 5, giving six entries.
            For j = 1 To brEtik
                I = I + 1
                ' The first label creates the array, and each later one grows it by one while
                ' keeping the entries already filled.
                If KojTekstEtiketa Is Nothing Then
                    ReDim KojTekstEtiketa(I)
                Else
                    ReDim Preserve KojTekstEtiketa(I)
                End If
                K = I
                With KojTekstEtiketa(K)
                    .bFirma = TekParam.ImePret.Trim
                    .bSifra = Konv.ObjVoStr(rs("Sifra_Art")).Trim
                    ' A header is added only to a non-empty value, so a missing field stays empty
                    ' instead of printing a header on its own.
                    If (sDaliMK = "D" AndAlso .bSifra <> "") Then
                        .bSifra = "[IFRA NA ARTIKAL" & vbCrLf & .bSifra
                    ElseIf (sDaliMK = "N" AndAlso .bSifra <> "") Then
                        .bSifra = "COMMON ITEM CODE" & vbCrLf & .bSifra
                    End If
                    .bIme = Konv.ObjVoStr(rs("ImeArt")).Trim
                    .bContent = Konv.ObjVoStr(rs("Content")).Trim
                    If (sDaliMK = "D" AndAlso .bContent <> "") Then
                        .bContent = "SODR@INA" & vbCrLf & .bContent
                    ElseIf (sDaliMK = "N" AndAlso .bContent <> "") Then
                        .bContent = "CONTENT" & vbCrLf & .bContent
                    End If
                    .bCount = Konv.ObjVoStr(rs("CountKol")).Trim
                    If (sDaliMK = "D" AndAlso .bCount <> "") Then
                        ' The Macedonian count header includes the package type name in upper
                        ' case; the English header does not.
                        .bCount = "BR. " & bImeKatPak & vbCrLf & .bCount
                    ElseIf (sDaliMK = "N" AndAlso .bCount <> "") Then
                        .bCount = "COUNT" & vbCrLf & .bCount
                    End If
                    .bCountUnitMeasure = Konv.ObjVoStr(rs("KolicEdMera")).Trim
                    If (sDaliMK = "D" AndAlso .bCountUnitMeasure <> "") Then
                        .bCountUnitMeasure = "KOL.ED.MERA" & vbCrLf & .bCountUnitMeasure
                    ElseIf (sDaliMK = "N" AndAlso .bCountUnitMeasure <> "") Then
                        .bCountUnitMeasure = "COUNT" & vbCrLf & .bCountUnitMeasure
                    End If
                    .bBatch = Konv.ObjVoStr(rs("Batch")).Trim
                    If (sDaliMK = "D" AndAlso .bBatch <> "") Then
                        .bBatch = "LOT" & vbCrLf & .bBatch
                    ElseIf (sDaliMK = "N" AndAlso .bBatch <> "") Then
                        .bBatch = "BATCH\LOT" & vbCrLf & .bBatch
                    End If
                    sDBLabel = Konv.ObjVoStr(rs("BestBefore")).Trim
                    If sDBLabel <> "" Then
                        ' BestBefore must be in YYMMDD form with at least six characters, or
                        ' Substring throws. The century is fixed at 20. Example: "250317" becomes
                        ' "17.03.2025".
                        .bBestBefore = sDBLabel.Substring(4, 2) & "." & sDBLabel.Substring(2, 2) & ".20" & sDBLabel.Substring(0, 2)
                        ' The value was just formatted, so it is never empty here and one of the
                        ' two headers is always added.
                        If (sDaliMK = "D" AndAlso .bBestBefore <> "") Then
                            .bBestBefore = "UPOTREBLIVO DO" & vbCrLf & .bBestBefore
                        ElseIf (sDaliMK = "N" AndAlso .bBestBefore <> "") Then
                            .bBestBefore = "BEST BEFORE" & vbCrLf & .bBestBefore
                        End If
                    Else
                        .bBestBefore = ""
                    End If
                    .bBarkod = Konv.ObjVoStr(rs("BarKod")).Trim
                    .bBarkodPrik = Konv.ObjVoStr(rs("BarKodPrik")).Trim

                    ' Without an SSCC code the three SSCC fields are not assigned and keep
                    ' whatever they held before.
                    If SSCC_Oznaka <> "" Then
                        If (sDaliMK = "D") Then
                            .bSSCCOznaka = "SSCC OZNAKA:" & " " & SSCC_Oznaka
                        Else
                            .bSSCCOznaka = "SSCC TAG:" & " " & SSCC_Oznaka
                        End If
                        ' 00 is the GS1 application identifier for an SSCC. The code is stored
                        ' bare and also with the identifier in parentheses, the form printed under
                        ' a GS1 barcode. Example: "123456789012345678" gives
                        ' "00123456789012345678" and "(00)123456789012345678".
                        .bSSCCKod = "00" & SSCC_Oznaka
                        .bSSCCKodPrik = "(00)" & SSCC_Oznaka
                    End If
                End With
                ' The stop request is checked after each label is filled, and Exit While leaves
                ' both loops. Labels filled so far, including the current one, are still printed.
                If bVoForm.SakaPrekin Then
                    Exit While
                End If
            Next
        End While
        ' The reader is closed before printing, so the connection is released even when printing
        ' takes long.
        rs.Close()
        ' An empty result or an immediate stop prints nothing and shows no message.
        If I >= 0 Then
            PecatiOpst(1)
        End If
    End Sub

#Region "  Konstruktivni Brojki za proektot   "
Dim iBrojac As Integer = 0
Dim iBrojacDosegaVkupno As Integer = 0
Dim bBrojacEtik As Integer = 1
Dim iBrEtikHor As Integer = 0
Dim iBrEtikVert As Integer = 0
Dim bImePrinter As String = ""


''' <summary>
''' There are 103 rows of seven values each. The first value of each row equals its position, so
''' rows must stay in order.
''' There are 103 rows, and the first column of each row equals its row index, from 0 to 102.
''' Jagged array: each inner row is a separate Integer array that must be created before it is
''' indexed, and rows may differ in length.
''' </summary>
Dim aSiteCode As Integer()() = New Integer(102)() {New Integer(6) {0, 1, 2, 4, 2, 8, 2}, New Integer(6) {1, 1, 2, 5, 2, 8, 2}, New Integer(6) {2, 1, 2, 5, 2, 9, 2}, New Integer(6) {3, 1, 1, 4, 1, 7, 2}, _
         New Integer(6) {4, 1, 1, 4, 1, 8, 2}, New Integer(6) {5, 1, 1, 5, 1, 8, 2}, New Integer(6) {6, 1, 1, 4, 2, 8, 1}, New Integer(6) {7, 1, 1, 4, 2, 9, 1}, New Integer(6) {8, 1, 1, 5, 2, 9, 1}, _
         New Integer(6) {9, 1, 2, 5, 1, 8, 1}, New Integer(6) {10, 1, 2, 5, 1, 9, 1}, New Integer(6) {11, 1, 2, 6, 1, 9, 1}, New Integer(6) {12, 1, 1, 3, 2, 7, 3}, New Integer(6) {13, 1, 1, 4, 2, 7, 3}, _
         New Integer(6) {14, 1, 1, 4, 2, 8, 3}, New Integer(6) {15, 1, 1, 3, 3, 8, 2}, New Integer(6) {16, 1, 1, 4, 3, 8, 2}, New Integer(6) {17, 1, 1, 4, 3, 9, 2}, New Integer(6) {18, 1, 2, 5, 3, 10, 1}, _
         New Integer(6) {19, 1, 2, 5, 1, 7, 3}, New Integer(6) {20, 1, 2, 5, 1, 8, 3}, New Integer(6) {21, 1, 2, 4, 3, 9, 1}, New Integer(6) {22, 1, 2, 5, 3, 9, 1}, New Integer(6) {23, 1, 3, 5, 2, 8, 3}, _
         New Integer(6) {24, 1, 3, 5, 1, 8, 2}, New Integer(6) {25, 1, 3, 6, 1, 8, 2}, New Integer(6) {26, 1, 3, 6, 1, 9, 2}, New Integer(6) {27, 1, 3, 5, 2, 9, 1}, New Integer(6) {28, 1, 3, 6, 2, 9, 1}, _
         New Integer(6) {29, 1, 3, 6, 2, 10, 1}, New Integer(6) {30, 1, 2, 4, 2, 7, 2}, New Integer(6) {31, 1, 2, 4, 2, 9, 2}, New Integer(6) {32, 1, 2, 6, 2, 9, 2}, New Integer(6) {33, 1, 1, 3, 1, 7, 2}, _
         New Integer(6) {34, 1, 1, 5, 1, 7, 2}, New Integer(6) {35, 1, 1, 5, 1, 9, 2}, New Integer(6) {36, 1, 1, 3, 2, 8, 1}, New Integer(6) {37, 1, 1, 5, 2, 8, 1}, New Integer(6) {38, 1, 1, 5, 2, 10, 1}, _
         New Integer(6) {39, 1, 2, 4, 1, 8, 1}, New Integer(6) {40, 1, 2, 6, 1, 8, 1}, New Integer(6) {41, 1, 2, 6, 1, 10, 1}, New Integer(6) {42, 1, 1, 3, 2, 6, 3}, New Integer(6) {43, 1, 1, 3, 2, 8, 3}, _
         New Integer(6) {44, 1, 1, 5, 2, 8, 3}, New Integer(6) {45, 1, 1, 3, 3, 7, 2}, New Integer(6) {46, 1, 1, 3, 3, 9, 2}, New Integer(6) {47, 1, 1, 5, 3, 9, 2}, New Integer(6) {48, 1, 3, 5, 3, 9, 2}, _
         New Integer(6) {49, 1, 2, 4, 1, 8, 3}, New Integer(6) {50, 1, 2, 6, 1, 8, 3}, New Integer(6) {51, 1, 2, 4, 3, 8, 1}, New Integer(6) {52, 1, 2, 4, 3, 10, 1}, New Integer(6) {53, 1, 2, 4, 3, 8, 3}, _
         New Integer(6) {54, 1, 3, 5, 1, 7, 2}, New Integer(6) {55, 1, 3, 5, 1, 9, 2}, New Integer(6) {56, 1, 3, 7, 1, 9, 2}, New Integer(6) {57, 1, 3, 5, 2, 8, 1}, New Integer(6) {58, 1, 3, 5, 2, 10, 1}, _
         New Integer(6) {59, 1, 3, 7, 2, 10, 1}, New Integer(6) {60, 1, 3, 5, 4, 10, 1}, New Integer(6) {61, 1, 2, 5, 1, 10, 1}, New Integer(6) {62, 1, 4, 8, 1, 10, 1}, New Integer(6) {63, 1, 1, 3, 1, 6, 2}, _
         New Integer(6) {64, 1, 1, 3, 1, 8, 2}, New Integer(6) {65, 1, 1, 4, 1, 6, 2}, New Integer(6) {66, 1, 1, 4, 1, 9, 2}, New Integer(6) {67, 1, 1, 6, 1, 8, 2}, New Integer(6) {68, 1, 1, 6, 1, 9, 2}, _
         New Integer(6) {69, 1, 1, 3, 2, 7, 1}, New Integer(6) {70, 1, 1, 3, 2, 9, 1}, New Integer(6) {71, 1, 1, 4, 2, 7, 1}, New Integer(6) {72, 1, 1, 4, 2, 10, 1}, New Integer(6) {73, 1, 1, 6, 2, 9, 1}, _
         New Integer(6) {74, 1, 1, 6, 2, 10, 1}, New Integer(6) {75, 1, 2, 7, 1, 10, 1}, New Integer(6) {76, 1, 2, 5, 1, 7, 1}, New Integer(6) {77, 1, 4, 6, 3, 10, 1}, New Integer(6) {78, 1, 2, 7, 1, 9, 1}, _
         New Integer(6) {79, 1, 1, 5, 4, 10, 1}, New Integer(6) {80, 1, 1, 3, 1, 6, 4}, New Integer(6) {81, 1, 1, 4, 1, 6, 4}, New Integer(6) {82, 1, 1, 4, 1, 7, 4}, New Integer(6) {83, 1, 1, 3, 4, 9, 1}, _
         New Integer(6) {84, 1, 1, 4, 4, 9, 1}, New Integer(6) {85, 1, 1, 4, 4, 10, 1}, New Integer(6) {86, 1, 4, 6, 1, 9, 1}, New Integer(6) {87, 1, 4, 7, 1, 9, 1}, New Integer(6) {88, 1, 4, 7, 1, 10, 1}, _
         New Integer(6) {89, 1, 2, 4, 2, 7, 4}, New Integer(6) {90, 1, 2, 4, 4, 9, 2}, New Integer(6) {91, 1, 4, 6, 2, 9, 2}, New Integer(6) {92, 1, 1, 3, 1, 5, 4}, New Integer(6) {93, 1, 1, 3, 1, 7, 4}, _
         New Integer(6) {94, 1, 1, 5, 1, 7, 4}, New Integer(6) {95, 1, 1, 3, 4, 8, 1}, New Integer(6) {96, 1, 1, 3, 4, 10, 1}, New Integer(6) {97, 1, 4, 6, 1, 8, 1}, New Integer(6) {98, 1, 4, 6, 1, 10, 1}, _
         New Integer(6) {99, 1, 1, 3, 3, 7, 4}, New Integer(6) {100, 1, 1, 3, 4, 8, 3}, New Integer(6) {101, 1, 3, 5, 1, 7, 4}, New Integer(6) {102, 1, 4, 6, 1, 8, 3}}

    ''' <summary>
    ''' Each of these tables has ten entries, one per digit 0 to 9. Patterns are seven characters of
    ''' 0 and 1; parity strings are six characters of O and E.
    ''' There are ten seven-character patterns indexed by digit 0 to 9. The same holds for
    ''' LeftHand_Even and Right_Hand.
    ''' Each entry is a 7-module pattern indexed by digit 0 to 9. Right_Hand is the bitwise
    ''' complement of LeftHand_Odd, and LeftHand_Even is Right_Hand reversed. For digit 0 that gives
    ''' "0001101", "1110010" and "0100111", so the three arrays must be edited together.
    ''' </summary>
    Dim LeftHand_Odd As String() = New String(9) {"0001101", "0011001", "0010011", "0111101", "0100011", "0110001", "0101111", _
                                "0111011", "0110111", "0001011"}
    Dim LeftHand_Even As String() = New String(9) {"0100111", "0110011", "0011011", "0100001", "0011101", "0111001", "0000101", _
                                "0010001", "0001001", "0010111"}
    Dim Right_Hand As String() = New String(9) {"1110010", "1100110", "1101100", "1000010", "1011100", "1001110", "1010000", _
                                "1000100", "1001000", "1110100"}
    ''' <summary>
    ''' There are ten six-letter strings of O and E indexed by digit, and each one begins with O.
    ''' Indexed by a leading digit. Each of the six letters picks LeftHand_Odd (O) or LeftHand_Even
    ''' (E) for one of the six left-hand digits; for example, leading digit 1 gives "OOEOEE".
    ''' </summary>
    Dim Parity As String() = New String(9) {"OOOOOO", "OOEOEE", "OOEEOE", "OOEEEO", "OEOOEE", "OEEOOE", "OEEEOO", _
                                "OEOEOE", "OEOEEO", "OEEOEO"}

    ''' <summary>
    ''' Holds the printable ASCII characters from space to tilde in code order. Cyrillic letters,
    ''' tabs and line breaks are not in it.
    ''' </summary>
    Dim sKarakteri As String = " !""#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~"

    ''' <summary>
    ''' There are 106 patterns of eleven characters each, one for every aSiteCode row and start row
    ''' (103 + 3).
    ''' There are 106 eleven-character patterns, indices 0 to 105. Indices 103 to 105 are the values
    ''' that head aStartA, aStartB and aStartC.
    ''' Code_B holds 106 patterns of 11 modules each, indexed by symbol value 0 to 105. Entries 103,
    ''' 104 and 105 are the start patterns whose values aStartA, aStartB and aStartC carry in their
    ''' first element. The stop pattern is not in this array.
    ''' </summary>
    Dim Code_B As String() = New String(105) {"11011001100", "11001101100", "11001100110", "10010011000", "10010001100", _
                          "10001001100", "10011001000", "10011000100", "10001100100", "11001001000", "11001000100", _
                          "11000100100", "10110011100", "10011011100", "10011001110", "10111001100", "10011101100", _
                          "10011100110", "11001110010", "11001011100", "11001001110", "11011100100", "11001110100", _
                          "11101101110", "11101001100", "11100101100", "11100100110", "11101100100", "11100110100", _
                          "11100110010", "11011011000", "11011000110", "11000110110", "10100011000", "10001011000", _
                          "10001000110", "10110001000", "10001101000", "10001100010", "11010001000", "11000101000", _
                          "11000100010", "10110111000", "10110001110", "10001101110", "10111011000", "10111000110", _
                          "10001110110", "11101110110", "11010001110", "11000101110", "11011101000", "11011100010", _
                          "11011101110", "11101011000", "11101000110", "11100010110", "11101101000", "11101100010", _
                          "11100011010", "11101111010", "11001000010", "11110001010", "10100110000", "10100001100", _
                          "10010110000", "10010000110", "10000101100", "10000100110", "10110010000", "10110000100", _
                          "10011010000", "10011000010", "10000110100", "10000110010", "11000010010", "11001010000", _
                          "11110111010", "11000010100", "10001111010", "10100111100", "10010111100", "10010011110", _
                          "10111100100", "10011110100", "10011110010", "11110100100", "11110010100", "11110010010", _
                          "11011011110", "11011110110", "11110110110", "10101111000", "10100011110", "10001011110", _
                          "10111101000", "10111100010", "11110101000", "11110100010", "10111011110", "10111101110", _
                          "11101011110", "11110101110", "11010000100", "11010010000", "11010011100"}

    ''' <summary>
    ''' Field initializers run when the form is created, so the default printer is looked up even
    ''' when the constructor later receives bImePrinter.
    ''' </summary>
    Dim sPrinter As String = DajImeDefaultPrinter()
    Dim sOrientation As String = "P"
    Dim sPaperSize As String = ""
    Dim EtikRamka As String = "N"

    Dim CountLineX1 As Single = 5
    Dim CountLineX2 As Single = 5
    Dim CountLineY1 As Single = 2
    Dim CountLineY2 As Single = 2


    Dim PaperOrient As String = "P"
    ''' <summary>
    ''' Each form has its own PrintDocument.
    ''' Declared WithEvents, so handlers marked Handles pd.&lt;event&gt; attach to whatever
    ''' PrintDocument is assigned here. Assigning a new instance moves them to it, and while pd is
    ''' Nothing no handler runs.
    ''' </summary>
    Private WithEvents pd As New System.Drawing.Printing.PrintDocument
    Dim ProcitajKonfig As New Zemi

#End Region

End Class
