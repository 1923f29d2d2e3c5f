''' <summary>
''' Parses and builds GS1 element strings for product barcodes. DekodirajBarKod walks a scanned
''' string from left to right. For each application identifier (AI) it reads either a fixed-length
''' value or one ended by the group separator Chr(29), fills a ZapisGS1 and also builds the data in
''' bracketed form. GenerirajGS1 goes the other way, using DaliEDatum07 to accept six-digit dates
''' and DajNetoTezinaZaGS1 to encode net weight. A 13-digit identifier survives a round trip, since
''' the generator pads it to 14 digits and the decoder drops the first.
''' </summary>
Public Class BarAnalizaGS1
    Public Structure ZapisGS1
        ''' <summary>
        ''' After decoding this holds 13 characters: the 14 digits after AI 01 or 02 without their
        ''' first digit.
        ''' </summary>
        Dim Identif_Art As String
        ''' <summary>
        ''' Filled from AI 30 or 37. A later 3x weight element overwrites it with the net weight.
        ''' GenerirajGS1 writes it as AI 37.
        ''' </summary>
        Dim Kolic As Decimal
        Dim RokTraenje As String 'YYMMDD
        Dim RokIzmin As String  'YYMMDD
        Dim DatPakuv As String  'YYMMDD
        Dim DatProizv As String  'YYMMDD

        Dim LotBr As String 'Lot code
        Dim SerBr As String 'Serial number
        ''' <summary>
        ''' Already divided by the decimal count given in the AI's fourth digit, so 3102 with 000150
        ''' gives 1.5.
        ''' </summary>
        Dim NetoTezina As Decimal
        ''' <summary>
        ''' Receives the value of any variable-length element other than lot (10) and serial (21); a
        ''' later one replaces an earlier one.
        ''' </summary>
        Dim IntBroj As String
        Dim DodatnaInformacija As String 'MIN 240- DodatnaProdInfo
    End Structure
    Public Structure FormaBarKodGS1
        Dim Lot_RokDatProiz As String
        Dim FormaBarKod As String
        Dim DecZaKolic As Short
    End Structure

    ''' <summary>
    ''' Returns False for a string not starting with 01, 02 or 240. It also returns False when
    ''' parsing throws, after showing the message; an 01 string shorter than 16 characters is one
    ''' such case. Otherwise it returns True, including when the last variable value had no closing
    ''' Chr(29) and ran to the end. Positions are 1-based because Mid is used.
    ''' </summary>
    Public Shared Function DekodirajBarKod(ByVal wBarKod As String, ByRef PodOdBK As ZapisGS1, ByRef ZapisSoZagradi As String) As Boolean
        wBarKod = wBarKod.Trim()
        ZapisSoZagradi = ""
        If Not wBarKod.StartsWith("01") AndAlso Not wBarKod.StartsWith("02") AndAlso Not wBarKod.StartsWith("240") Then Return False

        Dim Grupa As Integer
        Dim wOK As Boolean
        Dim ePamet As Integer
        Dim wDel As Integer
        Dim sPam As String
        Dim i As Integer
        Dim PozElem, Dolz As Integer
        Dim twKodelemnt As String
        Dim tNetoInt As Integer
        wOK = True
        PozElem = 1
        Dolz = wBarKod.Length
        Try
            With PodOdBK
                .Identif_Art = ""
                .Kolic = 0
                .RokTraenje = ""
                .RokIzmin = ""
                .DatPakuv = ""
                .DatProizv = ""

                .LotBr = ""
                .SerBr = ""
                .NetoTezina = 0
                .IntBroj = ""
                .DodatnaInformacija = ""

                ' Example: 01 + 14 digits + 3102000150 + 10ABC (31 characters). The identifier
                ' fills positions 1 to 16. Then 3102 sets NetoTezina to 1.5 and moves to 27. At
                ' 27, AI 10 finds no Chr(29), reads 31 - 29 + 1 = 3 characters ("ABC") and stops.
                While PozElem < Dolz
                    i = 0
                    ' A string starting with 240 skips this and is read by the 24x branch below.
                    If PozElem = 1 Then
                        If wBarKod.StartsWith("01") OrElse wBarKod.StartsWith("02") Then
                            ' PozElem 17 is the first position after the two AI digits and the 14
                            ' data digits.
                            .Identif_Art = wBarKod.Substring(3, 13)
                            PozElem = 17
                            ZapisSoZagradi = "(" & wBarKod.Substring(0, 2) & ")" & wBarKod.Substring(2, 14)
                            GoTo SledenElem
                        End If
                    End If

                    ' twKodelemnt is the two-character AI prefix and sPam the four-character one.
                    ' wDel is the AI length and ePamet the value length. They default to 2 and 6,
                    ' which fit the date AIs 11, 13, 15 and 17.
                    twKodelemnt = Mid(wBarKod, PozElem, 2)
                    sPam = Mid(wBarKod, PozElem, 4)
                    wDel = 2
                    ePamet = 6

                    If twKodelemnt = "11" Then 'proizv
                        .DatProizv = Mid(wBarKod, PozElem + wDel, ePamet)
                    ElseIf twKodelemnt = "13" Then  'Pakuv
                        .DatPakuv = Mid(wBarKod, PozElem + wDel, ePamet)
                    ElseIf twKodelemnt = "15" Then 'Rok Traenje
                        .RokTraenje = Mid(wBarKod, PozElem + wDel, ePamet)
                    ElseIf twKodelemnt = "17" Then 'RokIzmin
                        .RokIzmin = Mid(wBarKod, PozElem + wDel, ePamet)
                    ElseIf twKodelemnt = "20" Then 'Kolic 
                        ' AI 20 has a two-digit value that only goes into the bracketed text.
                        ePamet = 2

                    ElseIf twKodelemnt.StartsWith("24") Then 'DodatnaInf
                        wDel = 3
                        i = InStr(PozElem, wBarKod, Chr(29))
                        If i = 0 Then
                            wOK = False
                            ePamet = Dolz - (PozElem + wDel) + 1
                        Else
                            ePamet = i - (PozElem + wDel)
                        End If
                        .DodatnaInformacija = Mid(wBarKod, PozElem + wDel, ePamet)
                    ElseIf twKodelemnt = "37" OrElse twKodelemnt = "30" Then 'Kolic
                        i = InStr(PozElem, wBarKod, Chr(29))
                        If i = 0 Then
                            wOK = False
                            ePamet = Dolz - (PozElem + wDel) + 1
                        Else
                            ePamet = i - (PozElem + wDel)
                        End If
                        .Kolic = Konv.TxtVoDec(Mid(wBarKod, PozElem + wDel, ePamet))

                    ElseIf twKodelemnt.StartsWith("3") AndAlso twKodelemnt <> "39" Then ' Neto Tezina
                        ePamet = 6

                        tNetoInt = Konv.TxtVoInt(sPam.Substring(3, 1))
                        Grupa = Konv.ObjVoInt(Math.Pow(10, tNetoInt))
                        wDel = 4
                        .NetoTezina = Konv.TxtVoDec(Mid(wBarKod, PozElem + wDel, ePamet)) / Grupa
                        .Kolic = .NetoTezina
                    ElseIf twKodelemnt = "41" Then 'RegisteredTradeMark
                        ePamet = 13
                        wDel = 3

                    ElseIf sPam = "8001" Then   ' Ja raboti so formata YMD- 20110503
                        ePamet = 14
                        wDel = 4

                    ElseIf sPam = "8005" OrElse sPam = "8100" Then 'Cena na kolicina
                        ePamet = 6
                        wDel = 4
                    ElseIf sPam = "8101" Then
                        ePamet = 10
                        wDel = 4
                    ElseIf sPam = "8102" Then
                        ePamet = 2
                        wDel = 4
                    ElseIf twKodelemnt = "91" Then '' GS1 bira kolic 20 digit
                        ePamet = 20
                    Else
                        ' Any other AI is variable-length, with its value running to the next
                        ' Chr(29). The AI length is 4 for 8x and 39, 3 for 4x, 25x and 23x, and 2
                        ' otherwise.
                        If twKodelemnt.StartsWith("8") OrElse twKodelemnt = "39" Then
                            wDel = 4 ' a ima gdje 3 ? odgovori (za sega linija 3)
                        End If
                        'AI 4_ _ _
                        If twKodelemnt.StartsWith("4") OrElse twKodelemnt.StartsWith("24") OrElse twKodelemnt.StartsWith("25") Then wDel = 3

                        'AI 23_ _ _
                        If twKodelemnt.StartsWith("23") Then wDel = 3

                        i = InStr(PozElem, wBarKod, Chr(29))
                        If i = 0 Then
                            wOK = False
                            ePamet = Dolz - (PozElem + wDel) + 1
                        Else
                            ePamet = i - (PozElem + wDel)
                        End If

                        If twKodelemnt = "10" Then ' LOT br
                            .LotBr = Mid(wBarKod, PozElem + wDel, ePamet)
                        ElseIf twKodelemnt = "21" Then '  Ser Br
                            .SerBr = Mid(wBarKod, PozElem + wDel, ePamet)
                        Else 'to be defined - 007,8004
                            .IntBroj = Mid(wBarKod, PozElem + wDel, ePamet)
                        End If

                    End If
                    ' The bracket holds as many AI characters as were consumed: four for wDel 4,
                    ' three for wDel 3, two otherwise.
                    If wDel = 4 OrElse twKodelemnt = "31" OrElse _
                                      sPam = "8001" OrElse _
                                   sPam = "8005" OrElse sPam = "8100" OrElse _
                                   sPam = "8101" OrElse sPam = "8102" Then

                        ZapisSoZagradi &= "(" & sPam & ")" & Mid(wBarKod, PozElem + wDel, ePamet)
                    ElseIf wDel = 3 OrElse twKodelemnt = "41" OrElse twKodelemnt = "24" Then
                        ZapisSoZagradi &= "(" & sPam.Substring(0, 3) & ")" & Mid(wBarKod, PozElem + wDel, ePamet)
                    Else
                        ZapisSoZagradi &= "(" & twKodelemnt & ")" & Mid(wBarKod, PozElem + wDel, ePamet)
                    End If
                    ' Moves past the AI and the value, plus one more when a Chr(29) closed a
                    ' variable value. i is reset each pass, so fixed-length elements never skip a
                    ' character.
                    PozElem = PozElem + (wDel + ePamet)
                    If i > 0 Then PozElem += 1

' wOK turns False only when a variable value ran to the end, so the loop stops and the method
' still returns True.
SledenElem:         If wOK Then
                    Else
                        GoTo IscrpiKlop
                    End If


                End While
            End With

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

IscrpiKlop:

        Return True

    End Function


    ''' <summary>
    ''' Starts with AI 02 and the identifier left-padded with zeros to 14 digits. Without an
    ''' identifier it uses AI 240 with up to six characters, padded to 6 and closed by Chr(29). If
    ''' neither is given, or either is too long, it returns False and Poraka gets the message;
    ''' Poraka is set only then. Optional elements follow in a fixed order: dates 11, 13, 15, 17,
    ''' count 37, weight 310n, lot 10, serial 21.
    ''' </summary>
    Public Shared Function GenerirajGS1(ByVal wZapis As ZapisGS1, ByRef wBarKodotGS1 As String, ByRef ZapisZagradi As String, ByRef Poraka As String) As Boolean
        Dim sVrednost As String
        Dim wOK As Boolean
        wOK = True
        wBarKodotGS1 = ""
        ZapisZagradi = ""
        If wZapis.Identif_Art IsNot Nothing AndAlso wZapis.Identif_Art <> "" Then
            If wZapis.Identif_Art.Trim.Length > 14 Then
                wOK = False
                Poraka = "Golem Barkod"
            Else
                wBarKodotGS1 = "02" & wZapis.Identif_Art.PadLeft(14, "0"c)
                ZapisZagradi = "(02)" & wZapis.Identif_Art.PadLeft(14, "0"c)
            End If
        ElseIf wZapis.DodatnaInformacija IsNot Nothing AndAlso wZapis.DodatnaInformacija <> "" Then
            If wZapis.DodatnaInformacija.Trim.Length > 6 Then
                wOK = False
                Poraka = "Nesoodvetna sifra"
            Else
                wBarKodotGS1 = "240" & wZapis.DodatnaInformacija.PadLeft(6, "0"c) & Chr(29)
                ZapisZagradi = "(240)" & wZapis.DodatnaInformacija.PadLeft(6, "0"c)
            End If
        Else
            wOK = False
            Poraka = "Nema identifikator za artikal"
        End If
        If wOK Then
            If wZapis.DatProizv IsNot Nothing AndAlso wZapis.DatProizv.Trim <> "" Then
                ' A date that fails DaliEDatum07 is dropped without failing the whole barcode.
                If DaliEDatum07(wZapis.DatProizv) Then
                    wBarKodotGS1 &= "11" & wZapis.DatProizv.Trim
                    ZapisZagradi &= "(11)" & wZapis.DatProizv.Trim
                End If
            End If

            If wZapis.DatPakuv IsNot Nothing AndAlso wZapis.DatPakuv.Trim <> "" Then

                If DaliEDatum07(wZapis.DatPakuv) Then
                    wBarKodotGS1 &= "13" & wZapis.DatPakuv.Trim
                    ZapisZagradi &= "(13)" & wZapis.DatPakuv.Trim
                End If
            End If
            If wZapis.RokTraenje IsNot Nothing AndAlso wZapis.RokTraenje.Trim <> "" Then

                If DaliEDatum07(wZapis.RokTraenje) Then
                    wBarKodotGS1 &= "15" & wZapis.RokTraenje.Trim
                    ZapisZagradi &= "(15)" & wZapis.RokTraenje.Trim
                End If
            End If
            If wZapis.RokIzmin IsNot Nothing AndAlso wZapis.RokIzmin.Trim <> "" Then

                If DaliEDatum07(wZapis.RokIzmin) Then
                    wBarKodotGS1 &= "17" & wZapis.RokIzmin.Trim
                    ZapisZagradi &= "(17)" & wZapis.RokIzmin.Trim
                End If
            End If
            ' Variable-length values (240, 37, 10) end with Chr(29) so a reader knows where they
            ' stop. The serial number comes last and gets none.
            If wZapis.Kolic > 0 Then
                ' Convert.ToInt64 rounds to the nearest even integer (2.5 gives 2).
                wBarKodotGS1 &= "37" & Convert.ToInt64(wZapis.Kolic).ToString & Chr(29)
                ZapisZagradi &= "(37)" & Convert.ToInt64(wZapis.Kolic).ToString
            End If

            If wZapis.NetoTezina > 0 Then
                sVrednost = ""
                Dim ZagradeTxt As String = ""
                ' The weight is left out when DajNetoTezinaZaGS1 rejects it, which happens at
                ' seven or more integer digits.
                If DajNetoTezinaZaGS1(wZapis.NetoTezina, sVrednost, ZagradeTxt) Then
                    wBarKodotGS1 &= sVrednost
                    ZapisZagradi &= ZagradeTxt
                End If
            End If
            ' Lot and serial values longer than 20 characters are left out without an error.
            If wZapis.LotBr IsNot Nothing AndAlso wZapis.LotBr <> "" AndAlso wZapis.LotBr.Length <= 20 Then
                wBarKodotGS1 &= "10" & wZapis.LotBr & Chr(29)
                ZapisZagradi &= "(10)" & wZapis.LotBr
            End If
            If wZapis.SerBr IsNot Nothing AndAlso wZapis.SerBr <> "" AndAlso wZapis.SerBr.Length <= 20 Then
                wBarKodotGS1 &= "21" & wZapis.SerBr
                ZapisZagradi &= "(21)" & wZapis.SerBr
            End If
        End If
        Return wOK
    End Function
    ''' <summary>
    ''' Encodes a weight as AI 310n with six value digits, where n is 6 minus the number of integer
    ''' digits. For example, 1.5 splits into "1" and "5", so n = 5 and the result is 3105 + "1" +
    ''' "50000" = 3105150000. Likewise 12.345 gives 3104123450. Extra decimals are cut, not rounded.
    ''' Seven integer digits give n = -1, and the method returns False.
    ''' </summary>
    Public Shared Function DajNetoTezinaZaGS1(ByVal wNeto As Decimal, ByRef wKodotGS1 As String, ByRef wKodotGS1Zagradi As String) As Boolean
        Dim PomeduVred, Dec1, Dec2 As String
        Dim ToneOffSet As Integer
        Dim Isr() As String
        Dim wPocet As String = "310"
        ToneOffSet = 3

        Dim wSepDec As Char = "."c
        ' Convert.ToString follows the current culture, so the separator may be a comma; the split
        ' uses whichever one appears.
        If Convert.ToString(wNeto).IndexOf(","c) > 0 Then
            wSepDec = ","c
        End If
        Isr = Convert.ToString(wNeto).Split(wSepDec)
        PomeduVred = Isr(0)
        Dec1 = ""
        Dec2 = ""
        If UBound(Isr) > 0 Then
            Dec1 = Isr(1).PadRight(6, "0"c)
        Else
            ' A whole number has no decimal part, so six zeros are used: 5 becomes 3105500000.
            Dec1 = Dec2.PadLeft(6, "0"c)
        End If

        ToneOffSet = 6 - PomeduVred.Length

        If ToneOffSet >= 0 Then
            wKodotGS1 = wPocet & ToneOffSet.ToString()
            wKodotGS1 &= CDec(Math.Truncate(wNeto)).ToString().PadLeft(6 - ToneOffSet, "0"c)
            wKodotGS1 &= Dec1.Substring(0, ToneOffSet).PadRight(ToneOffSet, "0"c)

            wKodotGS1Zagradi = "(" & wPocet & ToneOffSet.ToString() & ")"
            wKodotGS1Zagradi &= CDec(Math.Truncate(wNeto)).ToString().PadLeft(6 - ToneOffSet, "0"c)
            wKodotGS1Zagradi &= Dec1.Substring(0, ToneOffSet).PadRight(ToneOffSet, "0"c)
        Else
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Accepts only a six-digit YYMMDD string after trimming, because non-numeric text makes
    ''' Convert.ToInt32 throw and gives False. Years 00 to 06 are rejected and months must be 1 to
    ''' 12. Day 31 is refused for months 2, 4, 6, 9 and 11, and days over 29 for month 2; day 29 of
    ''' month 2 passes for any year.
    ''' </summary>
    Public Shared Function DaliEDatum07(ByVal strDatum As String) As Boolean
        Dim godinaBr, CharLen As Integer
        Dim Den, Mesec, Godina As Integer
        DaliEDatum07 = True
        strDatum = strDatum.Trim
        CharLen = strDatum.Length
        Try
            godinaBr = Convert.ToInt32(strDatum)
            If CharLen <> 6 Then
                DaliEDatum07 = False
                Exit Function
            End If
            Den = Convert.ToInt32(Mid(strDatum, 5, 2))
            Mesec = Convert.ToInt32(Mid(strDatum, 3, 2))
            Godina = Convert.ToInt32(Mid(strDatum, 1, 2))
            If Godina <= 6 Then
                DaliEDatum07 = False
            ElseIf Mesec > 0 AndAlso Mesec < 13 Then
                If Den < 0 OrElse Den > 31 Then
                    DaliEDatum07 = False
                ElseIf Den > 30 AndAlso (Mesec = 2 OrElse Mesec = 4 OrElse Mesec = 6 OrElse Mesec = 9 OrElse Mesec = 11) Then
                    DaliEDatum07 = False
                ElseIf Den > 29 AndAlso Mesec = 2 Then
                    DaliEDatum07 = False
                Else
                    DaliEDatum07 = True
                End If
            Else
                DaliEDatum07 = False
            End If


        Catch
            DaliEDatum07 = False
        End Try

    End Function

End Class
