Imports System.Data.SqlClient
Imports System.ServiceProcess

Partial Public Class PecEtik2
    Inherits Form

    Dim pd As System.Drawing.Printing.PrintDocument = New System.Drawing.Printing.PrintDocument
    Dim ProcitajKonfig As Zemi = New Zemi

    ''' <summary>
    ''' Code 128 symbol table for values 0 to 102, where each row's first entry is the symbol value
    ''' and equals its row index. Other code can index rows by value, so rows must stay in order
    ''' with none missing.
    ''' </summary>
    Dim aSiteCode()() As Integer = New Integer()() _
         {New Integer() {0, 1, 2, 4, 2, 8, 2}, _
         New Integer() {1, 1, 2, 5, 2, 8, 2}, _
         New Integer() {2, 1, 2, 5, 2, 9, 2}, _
         New Integer() {3, 1, 1, 4, 1, 7, 2}, _
         New Integer() {4, 1, 1, 4, 1, 8, 2}, _
         New Integer() {5, 1, 1, 5, 1, 8, 2}, _
         New Integer() {6, 1, 1, 4, 2, 8, 1}, _
         New Integer() {7, 1, 1, 4, 2, 9, 1}, _
         New Integer() {8, 1, 1, 5, 2, 9, 1}, _
         New Integer() {9, 1, 2, 5, 1, 8, 1}, _
         New Integer() {10, 1, 2, 5, 1, 9, 1}, _
         New Integer() {11, 1, 2, 6, 1, 9, 1}, _
         New Integer() {12, 1, 1, 3, 2, 7, 3}, _
         New Integer() {13, 1, 1, 4, 2, 7, 3}, _
         New Integer() {14, 1, 1, 4, 2, 8, 3}, _
         New Integer() {15, 1, 1, 3, 3, 8, 2}, _
         New Integer() {16, 1, 1, 4, 3, 8, 2}, _
         New Integer() {17, 1, 1, 4, 3, 9, 2}, _
         New Integer() {18, 1, 2, 5, 3, 10, 1}, _
         New Integer() {19, 1, 2, 5, 1, 7, 3}, _
         New Integer() {20, 1, 2, 5, 1, 8, 3}, _
         New Integer() {21, 1, 2, 4, 3, 9, 1}, _
         New Integer() {22, 1, 2, 5, 3, 9, 1}, _
         New Integer() {23, 1, 3, 5, 2, 8, 3}, _
         New Integer() {24, 1, 3, 5, 1, 8, 2}, _
         New Integer() {25, 1, 3, 6, 1, 8, 2}, _
         New Integer() {26, 1, 3, 6, 1, 9, 2}, _
         New Integer() {27, 1, 3, 5, 2, 9, 1}, _
         New Integer() {28, 1, 3, 6, 2, 9, 1}, _
         New Integer() {29, 1, 3, 6, 2, 10, 1}, _
         New Integer() {30, 1, 2, 4, 2, 7, 2}, _
         New Integer() {31, 1, 2, 4, 2, 9, 2}, _
         New Integer() {32, 1, 2, 6, 2, 9, 2}, _
         New Integer() {33, 1, 1, 3, 1, 7, 2}, _
         New Integer() {34, 1, 1, 5, 1, 7, 2}, _
         New Integer() {35, 1, 1, 5, 1, 9, 2}, _
         New Integer() {36, 1, 1, 3, 2, 8, 1}, _
         New Integer() {37, 1, 1, 5, 2, 8, 1}, _
         New Integer() {38, 1, 1, 5, 2, 10, 1}, _
         New Integer() {39, 1, 2, 4, 1, 8, 1}, _
         New Integer() {40, 1, 2, 6, 1, 8, 1}, _
         New Integer() {41, 1, 2, 6, 1, 10, 1}, _
         New Integer() {42, 1, 1, 3, 2, 6, 3}, _
         New Integer() {43, 1, 1, 3, 2, 8, 3}, _
         New Integer() {44, 1, 1, 5, 2, 8, 3}, _
         New Integer() {45, 1, 1, 3, 3, 7, 2}, _
         New Integer() {46, 1, 1, 3, 3, 9, 2}, _
         New Integer() {47, 1, 1, 5, 3, 9, 2}, _
         New Integer() {48, 1, 3, 5, 3, 9, 2}, _
         New Integer() {49, 1, 2, 4, 1, 8, 3}, _
         New Integer() {50, 1, 2, 6, 1, 8, 3}, _
         New Integer() {51, 1, 2, 4, 3, 8, 1}, _
         New Integer() {52, 1, 2, 4, 3, 10, 1}, _
         New Integer() {53, 1, 2, 4, 3, 8, 3}, _
         New Integer() {54, 1, 3, 5, 1, 7, 2}, _
         New Integer() {55, 1, 3, 5, 1, 9, 2}, _
         New Integer() {56, 1, 3, 7, 1, 9, 2}, _
         New Integer() {57, 1, 3, 5, 2, 8, 1}, _
         New Integer() {58, 1, 3, 5, 2, 10, 1}, _
         New Integer() {59, 1, 3, 7, 2, 10, 1}, _
         New Integer() {60, 1, 3, 5, 4, 10, 1}, _
         New Integer() {61, 1, 2, 5, 1, 10, 1}, _
         New Integer() {62, 1, 4, 8, 1, 10, 1}, _
         New Integer() {63, 1, 1, 3, 1, 6, 2}, _
         New Integer() {64, 1, 1, 3, 1, 8, 2}, _
         New Integer() {65, 1, 1, 4, 1, 6, 2}, _
         New Integer() {66, 1, 1, 4, 1, 9, 2}, _
         New Integer() {67, 1, 1, 6, 1, 8, 2}, _
         New Integer() {68, 1, 1, 6, 1, 9, 2}, _
         New Integer() {69, 1, 1, 3, 2, 7, 1}, _
         New Integer() {70, 1, 1, 3, 2, 9, 1}, _
         New Integer() {71, 1, 1, 4, 2, 7, 1}, _
         New Integer() {72, 1, 1, 4, 2, 10, 1}, _
         New Integer() {73, 1, 1, 6, 2, 9, 1}, _
         New Integer() {74, 1, 1, 6, 2, 10, 1}, _
         New Integer() {75, 1, 2, 7, 1, 10, 1}, _
         New Integer() {76, 1, 2, 5, 1, 7, 1}, _
         New Integer() {77, 1, 4, 6, 3, 10, 1}, _
         New Integer() {78, 1, 2, 7, 1, 9, 1}, _
         New Integer() {79, 1, 1, 5, 4, 10, 1}, _
         New Integer() {80, 1, 1, 3, 1, 6, 4}, _
         New Integer() {81, 1, 1, 4, 1, 6, 4}, _
         New Integer() {82, 1, 1, 4, 1, 7, 4}, _
         New Integer() {83, 1, 1, 3, 4, 9, 1}, _
         New Integer() {84, 1, 1, 4, 4, 9, 1}, _
         New Integer() {85, 1, 1, 4, 4, 10, 1}, _
         New Integer() {86, 1, 4, 6, 1, 9, 1}, _
         New Integer() {87, 1, 4, 7, 1, 9, 1}, _
         New Integer() {88, 1, 4, 7, 1, 10, 1}, _
         New Integer() {89, 1, 2, 4, 2, 7, 4}, _
         New Integer() {90, 1, 2, 4, 4, 9, 2}, _
         New Integer() {91, 1, 4, 6, 2, 9, 2}, _
         New Integer() {92, 1, 1, 3, 1, 5, 4}, _
         New Integer() {93, 1, 1, 3, 1, 7, 4}, _
         New Integer() {94, 1, 1, 5, 1, 7, 4}, _
         New Integer() {95, 1, 1, 3, 4, 8, 1}, _
         New Integer() {96, 1, 1, 3, 4, 10, 1}, _
         New Integer() {97, 1, 4, 6, 1, 8, 1}, _
         New Integer() {98, 1, 4, 6, 1, 10, 1}, _
         New Integer() {99, 1, 1, 3, 3, 7, 4}, _
         New Integer() {100, 1, 1, 3, 4, 8, 3}, _
         New Integer() {101, 1, 3, 5, 1, 7, 4}, _
         New Integer() {102, 1, 4, 6, 1, 8, 3}}

    ''' <summary>
    ''' Start symbols for code sets A, B and C use the Code 128 values 103, 104 and 105. They are
    ''' kept out of aSiteCode, so that table stops at value 102.
    ''' </summary>
    Dim aStartA() As Integer = New Integer() _
          {103, 1, 2, 4, 1, 9, 1}

    Dim aStartB() As Integer = New Integer() _
          {104, 1, 2, 4, 1, 7, 1}

    Dim aStartC() As Integer = New Integer() _
          {105, 1, 2, 4, 1, 7, 3}

    Dim aStop() As Integer = New Integer() _
         {0, 1, 2, 6, 3, 10, 1}

    Dim aTerm() As Integer = New Integer() _
        {0, 1, 2, 0, 0, 0, 0}

    ''' <summary>
    ''' Code-set switch symbols. Value 100 selects set B and value 99 selects set C, so these rows
    ''' must stay identical to rows 100 and 99 of aSiteCode.
    ''' </summary>
    Dim aShiftB() As Integer = New Integer() _
        {100, 1, 1, 3, 4, 8, 3}

    Dim aShiftC() As Integer = New Integer() _
        {99, 1, 1, 3, 3, 7, 4}


    ''' <summary>
    ''' EAN-13 digit patterns, indexed by digit 0 to 9, seven modules each (1 = bar, 0 = space). The
    ''' odd-parity left-hand set is the EAN "L" code.
    ''' </summary>
    Dim LeftHand_Odd() As String = New String(9) _
        {"0001101", "0011001", "0010011", "0111101", "0100011", "0110001", "0101111", "0111011", "0110111", "0001011"}

    ''' <summary>
    ''' The even-parity left-hand set (the EAN "G" code) is the mirror image of Right_Hand for the
    ''' same digit.
    ''' </summary>
    Dim LeftHand_Even() As String = New String(9) _
        {"0100111", "0110011", "0011011", "0100001", "0011101", "0111001", "0000101", "0010001", "0001001", "0010111"}

    ''' <summary>
    ''' Right-hand patterns (the EAN "R" code) are the bitwise complement of LeftHand_Odd for the
    ''' same digit.
    ''' </summary>
    Dim Right_Hand() As String = New String(9) _
        {"1110010", "1100110", "1101100", "1000010", "1011100", "1001110", "1010000", "1000100", "1001000", "1110100"}

    ''' <summary>
    ''' Parity pattern for the six left-hand digits, indexed by the first EAN-13 digit, which has no
    ''' bars of its own. For example, a leading 0 uses "OOOOOO", so all six are odd.
    ''' </summary>
    Dim Parity() As String = New String(9) _
        {"OOOOOO", "OOEOEE", "OOEEOE", "OOEEEO", "OEOOEE", "OEEOOE", "OEEEOO", "OEOEOE", "OEOEEO", "OEEOEO"}

    ''' <summary>
    ''' Printable ASCII from space to "~". A character's position here equals its Code 128 set B
    ''' value, so the space is 0 and "A" is 33. Order and length must not change.
    ''' </summary>
    Dim sKarakteri As String = " !" & Chr(34) & "#$%&'()*+,-./0123456789:;<=>?@ABCDEFGHIJKLMNOPQRSTUVWXYZ[\]^_`abcdefghijklmnopqrstuvwxyz{|}~"

    ''' <summary>
    ''' Code 128 bar patterns of 11 modules each, indexed by symbol value 0 to 105, including the
    ''' three start symbols.
    ''' </summary>
    Dim Code_B() As String = New String(105) _
        {"11011001100", "11001101100", "11001100110", "10010011000", "10010001100", "10001001100", "10011001000", "10011000100", "10001100100", "11001001000", "11001000100", "11000100100", "10110011100", "10011011100", "10011001110", "10111001100", "10011101100", "10011100110", "11001110010", "11001011100", "11001001110", "11011100100", "11001110100", "11101101110", "11101001100", "11100101100", "11100100110", "11101100100", "11100110100", "11100110010", "11011011000", "11011000110", "11000110110", "10100011000", "10001011000", "10001000110", "10110001000", "10001101000", "10001100010", "11010001000", "11000101000", "11000100010", "10110111000", "10110001110", "10001101110", "10111011000", "10111000110", "10001110110", "11101110110", "11010001110", "11000101110", "11011101000", "11011100010", "11011101110", "11101011000", "11101000110", "11100010110", "11101101000", "11101100010", "11100011010", "11101111010", "11001000010", "11110001010", "10100110000", "10100001100", "10010110000", "10010000110", "10000101100", "10000100110", "10110010000", "10110000100", "10011010000", "10011000010", "10000110100", "10000110010", "11000010010", "11001010000", "11110111010", "11000010100", "10001111010", "10100111100", "10010111100", "10010011110", "10111100100", "10011110100", "10011110010", "11110100100", "11110010100", "11110010010", "11011011110", "11011110110", "11110110110", "10101111000", "10100011110", "10001011110", "10111101000", "10111100010", "11110101000", "11110100010", "10111011110", "10111101110", "11101011110", "11110101110", "11010000100", "11010010000", "11010011100"}

    Dim sPrinter As String = ""
    Dim TopMarg As Single = 0
    Dim BrEtikHor As Integer = 1
    Dim EtikHorOff As Single = 0
    Dim LogoPec As String = "N"
    Dim LogoX As Single = 0
    Dim ImePec As String = "D"
    Dim ImeX As Single = 2
    Dim ImeAlligneH As String = "L"
    Dim CenaPec As String = "D"
    Dim CenaX As Single = 2
    Dim CenaAlligneH As String = "R"
    Dim CenaFormat As String = ""
    Dim DeklPec As String = "D"
    Dim DeklX As Single = 2
    Dim DeklAlligneH As String = "L"
    Dim SlTextPec As String = "N"
    Dim SlTextX As Single = 0
    Dim SlTextAlligneH As String = "L"
    Dim SifArtPec As String = "D"
    Dim SifArtX As Single = 50
    Dim SifArtFont As String = "Tahoma"
    Dim BarKodPec As String = "D"
    Dim BarKodX As Single = 5
    Dim BarKod1KarX As Single = 5
    Dim SirinaBar As Single = 1
    Dim BarKod13Pec As String = "D"
    Dim BarKod13X As Single = 5
    Dim Dekl2Pec As String = "D"
    Dim Dekl2X As Single = 2
    Dim Dekl2AlligneH As String = "L"
    Dim PecZWOddelno As String = "N"
    Dim LokacXYX As Single = 0
    Dim PravVisina As Single = 0
    Dim GFontLokacXY As Integer = 40
    Dim GoleminaPec As String = "N"
    Dim GoleminaX As Single = 2
    Dim GoleminaAlligneH As String = "L"
    Dim iBrEtikHor As Integer = 0
    Dim bStampacCombo As String = ""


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
        ' All three keys are required. On an empty one the form is left without labels and nothing
        ' is printed.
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
            ' The keys arrive as strings and are sent to the stored procedure as integers.
            .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.ObjVoInt(SifOrgEd)))
            .Parameters.Add(New SqlParameter("@Sifra_Dok", Konv.ObjVoInt(SifraDok)))
            .Parameters.Add(New SqlParameter("@Broj_Dok", Konv.ObjVoInt(BrojDok)))
        End With
        Reader = Cmd.ExecuteReader()

        BrDokTmp = ""
        SubjektTmp = ""
        PecKolic = 0
        sSif_Artikal_Barkod = ""
        j = -1
        While Reader.Read()
            sSif_Artikal = Konv.ObjVoStr(Reader("Sifra_Art"))
            ' Math.Abs lets negative quantities and package counts, as on return documents, still
            ' produce labels.
            Kolic = Math.Abs(Konv.ObjVoDec(Reader("Kolic")))
            TrebaDaPecatat = Math.Abs(Konv.ObjVoInt(Reader("Paketi")))

            ' A fractional quantity below 1 still gets one label. When per-document quantity is
            ' off, every line gets exactly one label.
            If Kolic < 1 OrElse KolicPoDok = DaNe.Ne Then
                Kolic = 1
            End If

            ' This runs after the check above, so a package count, when present, replaces the unit
            ' quantity. The document then gets one label per package rather than per unit.
            If TrebaDaPecatat > 0 AndAlso KolicPoDok = DaNe.Da Then
                Kolic = TrebaDaPecatat
            End If

            ' Kolic is Decimal, so a fractional quantity is rounded down by the loop. For example,
            ' 2.5 gives labels for i = 1 and 2 only.
            For i = 1 To Kolic

                j = j + 1
                ' One array element per label, so KojTekstEtiketa ends with j + 1 entries.
                ReDim Preserve KojTekstEtiketa(j)

                With KojTekstEtiketa(j)
                    .bImeart = UCase(Konv.ObjVoStr(Reader("ImeArt"))).Trim
                    .bSif_bar = Konv.ObjVoStr(Reader("SpecOzn")).Trim
                    ' Both outputs are cleared before each decode. A code that fails to decode
                    ' then leaves the label's GS1 fields empty rather than copying the previous
                    ' line's values.
                    ZG1 = Nothing
                    sGS1Grupa = ""
                    If BarAnalizaGS1.DekodirajBarKod(.bSif_bar, ZG1, sGS1Grupa) Then
                        ' Only a 13-character identifier is used, and its first 12 characters are
                        ' kept. Any other length leaves bSif_bar2 empty.
                        If ZG1.Identif_Art <> "" AndAlso Len(ZG1.Identif_Art) = 13 Then
                            .bSif_bar2 = Mid(ZG1.Identif_Art, 1, 12)
                        End If
                        ' bCena holds the decoded net weight, not a price.
                        .bCena = ZG1.NetoTezina
                        .bImePodg = sGS1Grupa
                        ' The expiry date is taken as six digits: year in positions 0-1, month in
                        ' 2-3, day in 4-5. It is printed as day.month.year. Any other length
                        ' leaves the date empty.
                        If ZG1.RokTraenje.Trim.Length = 6 Then
                            .bDatRok = ZG1.RokTraenje.Substring(4, 2) & "." & ZG1.RokTraenje.Substring(2, 2) & "." & ZG1.RokTraenje.Substring(0, 2)
                        End If
                    End If
                    .bDeklArt = Konv.ObjVoStr(Reader("DeklArt"))

                End With
                ' Cancelling stops reading but still closes the reader. Labels collected so far
                ' are still printed.
                If bVoForm.SakaPrekin() Then GoTo Kraj

            Next
        End While
Kraj:
        Reader.Close()


        ' Printing is skipped when the document had no lines or validation failed.
        If j >= 0 Then PecatiOpst(1)


    End Sub

End Class
