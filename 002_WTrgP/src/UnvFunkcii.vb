' Shared helpers for the rest of the program. They spell a decimal amount in words with the suffix
' " denari", " kn" or " din.", and turn multi-line text into a quoted, Chr(13)-joined string
' expression. They also check dates, count working days, read values from XML and text files, look
' up printers and paper sizes, dispatch document printouts and test an 18-digit GS1 check digit.
' The three spelling functions share one algorithm and differ only in their word tables, literal
' fragments and affixes. The database helpers run stored procedures over the shared connection cn,
' which must already be open; the class has no fields, so calls keep no state between them.
Imports System.Data.SqlClient
Imports System.Math
Imports VB = Microsoft.VisualBasic

Public Class UnvFunkcii

    ''' <summary>
    ''' Pads the integer part to 15 characters and walks five three-digit groups from highest to
    ''' units, appending hundreds, tens, units and a scale word for each non-empty group, then the
    ''' cents as " i NN/100" and " denari". Example: 1234.56 gives groups "  1" and "234"; the first
    ''' yields only "iljada", the second "dvesta" + "tri"+"eset" + "i" + ArBrojki(4), then " i
    ''' 56/100 denari".
    ''' </summary>
    Public Shared Function IznosSoBukvi(ByVal sngIzn As Decimal) As String
        Dim i As Integer
        Dim s, prot, sIzn, Izn As String
        Dim Triketi, trica As Decimal
        Dim stoti, des, edin As Double
        Dim ArBrojki(9) As String
        ' MoziTriCrki stays True until the first non-empty group is written; after that a
        ' connecting "i" goes before every unit digit, so 1005 ends in "i"+"pet" while a lone 5 is
        ' just "pet".
        Dim MoziTriCrki As Boolean = True

        ' Zero returns early as "nula", without the currency suffix the other paths add.
        If sngIzn = 0 Then Return "nula"
        ' Izn is set only for negative amounts; otherwise it stays Nothing, which VB &
        ' concatenation treats as an empty string.
        If sngIzn < 0 Then Izn = "minus "
        sngIzn = Abs((sngIzn))
        ' Index 0 is never set, so a zero digit looked up through ArBrojki appends nothing.
        ArBrojki(1) = "eden"
        ArBrojki(2) = "dva"
        ArBrojki(3) = "tri"
        ArBrojki(4) = "~etiri"
        ArBrojki(5) = "pet"
        ArBrojki(6) = "{est"
        ArBrojki(7) = "sedum"
        ArBrojki(8) = "osum"
        ArBrojki(9) = "devet"

        s = ""

        ' The integer part comes from Math.Floor of the absolute value; Triketi holds the fraction
        ' scaled to hundredths, so 0.56 becomes 56.
        sIzn = Konv.ObjVoStr(Math.Floor(CDbl(sngIzn)))
        trica = Konv.ObjVoDec(Math.Floor(CDbl(sngIzn)))
        Triketi = (sngIzn - trica) * 100

        ' Left-padding aligns positions 1, 4, 7, 10 and 13 with the 10^12, 10^9, 10^6, 10^3 and
        ' unit groups; the integer part must have at most 15 digits, as a longer one makes the
        ' Space length negative, which raises an error.
        sIzn = VB.Space(15 - VB.Len(sIzn)) & sIzn

        For i = 1 To 14 Step 3
            prot = VB.Mid(sIzn, i, 3)
            ' Groups made only of padding, or exactly "000", are skipped entirely and get no scale
            ' word, so 1000000 writes only the millions group.
            If prot <> "   " And prot <> "000" Then
                ' Val of a padding space is 0, so a short leading group such as "  1" yields
                ' stoti=0, des=0, edin=1.
                stoti = VB.Val(VB.Mid(prot, 1, 1))
                des = VB.Val(VB.Mid(prot, 2, 1))
                edin = VB.Val(VB.Mid(prot, 3, 1))
                Select Case stoti
                    Case 1
                        s = s & "sto"
                    Case 2
                        s = s & "dvesta"
                    Case 3
                        s = s & "trista"
                    ' Digits 4 to 9 take their word from ArBrojki and then get the hundreds suffix
                    ' on the next line; 1 to 3 use fixed words.
                    Case Is > 3.5
                        s = s & ArBrojki(Konv.ObjVoInt(stoti))
                End Select

                If stoti > 3.5 Then s = s & "stotini"

                ' Tens 5, 6 and 9 use shortened stems, 1 starts the teens, and the other digits
                ' fall back to ArBrojki; the suffix lines below finish the tens word, so des=3
                ' gives "tri"+"eset".
                Select Case des
                    Case 5
                        s = s & "ped"
                    Case 6
                        s = s & "{e"
                    Case 9
                        s = s & "deve"
                    ' Teens are completed here: 10 is "deset", 11 and 16 use special stems, the
                    ' rest take the unit word, and 11 to 19 then get "naeset"; the unit step below
                    ' is skipped because des is 1.
                    Case 1
                        Select Case edin
                            Case 0
                                s = s & "deset"
                            Case 1
                                s = s & "edi"
                            Case 6
                                s = s & "{es"
                            Case Else
                                s = s & ArBrojki(Konv.ObjVoInt(edin))
                        End Select
                        If edin > 0 Then s = s & "naeset"
                    Case Else
                        s = s & ArBrojki(Konv.ObjVoInt(des))
                End Select

                If des > 1 And des < 7 Then s = s & "eset"
                If des > 6 Then s = s & "deset"

                ' A unit is written only outside the teens and when non-zero; a group equal to
                ' exactly 1 above the units position writes no unit word, because the scale word
                ' alone expresses it (1000 is just "iljada").
                If des <> 1 And edin <> 0 And (i = 13 Or VB.Val(prot) <> 1) Then
                    ' The connecting "i" precedes the unit when the group exceeds 20 or an earlier
                    ' group was already written; 25 gives "dva"+"eset"+"i"+"pet".
                    If (VB.Val(prot) > 20.5) Or (MoziTriCrki = False) Then s = s & "i"
                    ' In the 10^12 and thousands groups a unit of 1 or 2 uses "edna" or "dve"
                    ' instead of the table entry.
                    If (i = 1 Or i = 10) And edin = 1 Then
                        s = s & "edna"
                    ElseIf (i = 1 Or i = 10) And edin = 2 Then
                        s = s & "dve"
                    Else
                        s = s & ArBrojki(Konv.ObjVoInt(edin))
                    End If
                End If

                ' The scale word follows the group's start position, and its ending depends on
                ' edin or, for 10^9, on the whole group being 1; the units group (i=13) gets none.
                Select Case i
                    Case 10
                        If edin = 1 Then s = s & "iljada" _
                        Else s = s & "iljadi"
                    Case 7
                        s = s & "milion"
                        If edin <> 1 Then s = s & "i"
                    Case 4
                        s = s & "milijard"
                        If VB.Val(prot) = 1 Then s = s & "a" Else s = s & "i"
                    Case 1
                        If edin = 1 Then
                            s = s & "iljadamilijardi"
                        Else
                            s = s & "iljadimilijardi"
                        End If

                End Select

                MoziTriCrki = False

            End If
        Next
        ' Format "#0" prints the hundredths as a whole number, rounding any finer fraction; whole
        ' amounts get no cents part.
        If Triketi > 0 Then s = s & " i " & VB.Format(Triketi, "#0") & "/100"
        IznosSoBukvi = Izn & s & " denari"

    End Function
    ''' <summary>
    ''' Same group walk as IznosSoBukvi with its own word table, "dvijesta", "sto" as hundreds
    ''' suffix, "naest" for teens, "deset" after tens 2 to 9, its own scale words and the suffix "
    ''' kn"; zero still returns only "nula".
    ''' </summary>
    Public Shared Function IznosSoBukviHR(ByVal sngIzn As Decimal) As String
        Dim i As Integer
        Dim s, prot, sIzn, Izn As String
        Dim Triketi, trica As Decimal
        Dim stoti, des, edin As Double
        Dim ArBrojki(9) As String
        Dim MoziTriCrki As Boolean = True

        If sngIzn = 0 Then Return "nula"
        If sngIzn < 0 Then Izn = "minus "
        sngIzn = Abs((sngIzn))
        ArBrojki(1) = "jedan"
        ArBrojki(2) = "dva"
        ArBrojki(3) = "tri"
        ArBrojki(4) = "~etri"
        ArBrojki(5) = "pet"
        ArBrojki(6) = "{est"
        ArBrojki(7) = "sedam"
        ArBrojki(8) = "osam"
        ArBrojki(9) = "devet"

        s = ""

        sIzn = Konv.ObjVoStr(Math.Floor(CDbl(sngIzn)))
        trica = Konv.ObjVoDec(Math.Floor(CDbl(sngIzn)))
        Triketi = (sngIzn - trica) * 100

        sIzn = VB.Space(15 - VB.Len(sIzn)) & sIzn

        For i = 1 To 14 Step 3
            prot = VB.Mid(sIzn, i, 3)
            If prot <> "   " And prot <> "000" Then
                stoti = VB.Val(VB.Mid(prot, 1, 1))
                des = VB.Val(VB.Mid(prot, 2, 1))
                edin = VB.Val(VB.Mid(prot, 3, 1))
                Select Case stoti
                    Case 1
                        s = s & "sto"
                    Case 2
                        s = s & "dvijesta"
                    Case 3
                        s = s & "trista"
                    Case Is > 3.5
                        s = s & ArBrojki(Konv.ObjVoInt(stoti))
                End Select

                If stoti > 3.5 Then s = s & "sto"

                Select Case des
                    Case 5
                        s = s & "ped"
                    Case 6
                        s = s & "{e"
                    Case 9
                        s = s & "deve"
                    Case 1
                        Select Case edin
                            Case 0
                                s = s & "deset"
                            Case 1
                                s = s & "edi"
                            Case 6
                                s = s & "{es"
                            Case Else
                                s = s & ArBrojki(Konv.ObjVoInt(edin))
                        End Select
                        If edin > 0 Then s = s & "naest"
                    Case Else
                        s = s & ArBrojki(Konv.ObjVoInt(des))
                End Select

                If des > 1 And des < 7 Then s = s & "deset"
                If des > 6 Then s = s & "deset"

                If des <> 1 And edin <> 0 And (i = 13 Or VB.Val(prot) <> 1) Then
                    If (VB.Val(prot) > 20.5) Or (MoziTriCrki = False) Then s = s & "i"
                    If (i = 1 Or i = 10) And edin = 1 Then
                        s = s & "jedna"
                    ElseIf (i = 1 Or i = 10) And edin = 2 Then
                        s = s & "dvije"
                    Else
                        s = s & ArBrojki(Konv.ObjVoInt(edin))
                    End If
                End If

                Select Case i
                    Case 10
                        If edin = 1 Then s = s & "tisu~a" _
                        Else s = s & "tisu~a"
                    Case 7
                        s = s & "milijun"
                        If edin <> 1 Then s = s & "i"
                    Case 4
                        s = s & "milijard"
                        If VB.Val(prot) = 1 Then s = s & "a" Else s = s & "i"
                    Case 1
                        If edin = 1 Then
                            s = s & "tisu~amilijardi"
                        Else
                            s = s & "tisu~umilijardi"
                        End If

                End Select

                MoziTriCrki = False

            End If
        Next
        If Triketi > 0 Then s = s & " i " & VB.Format(Triketi, "#0") & "/100"
        IznosSoBukviHR = Izn & s & " kn"

    End Function
    ''' <summary>
    ''' Same algorithm as IznosSoBukviHR with "dvesta" and its own scale words; the result is
    ''' wrapped as "Slovima: " + sign + words + " din.", while zero returns only "nula" without
    ''' prefix or suffix.
    ''' </summary>
    Public Shared Function IznosSoBukviSR(ByVal sngIzn As Decimal) As String
        Dim i As Integer
        Dim s, prot, sIzn, Izn As String
        Dim Triketi, trica As Decimal
        Dim stoti, des, edin As Double
        Dim ArBrojki(9) As String
        Dim MoziTriCrki As Boolean = True

        If sngIzn = 0 Then Return "nula"
        If sngIzn < 0 Then Izn = "minus "
        sngIzn = Abs((sngIzn))
        ArBrojki(1) = "jedan"
        ArBrojki(2) = "dva"
        ArBrojki(3) = "tri"
        ArBrojki(4) = "~etri"
        ArBrojki(5) = "pet"
        ArBrojki(6) = "{est"
        ArBrojki(7) = "sedam"
        ArBrojki(8) = "osam"
        ArBrojki(9) = "devet"

        s = ""

        sIzn = Konv.ObjVoStr(Math.Floor(CDbl(sngIzn)))
        trica = Konv.ObjVoDec(Math.Floor(CDbl(sngIzn)))
        Triketi = (sngIzn - trica) * 100

        sIzn = VB.Space(15 - VB.Len(sIzn)) & sIzn

        For i = 1 To 14 Step 3
            prot = VB.Mid(sIzn, i, 3)
            If prot <> "   " And prot <> "000" Then
                stoti = VB.Val(VB.Mid(prot, 1, 1))
                des = VB.Val(VB.Mid(prot, 2, 1))
                edin = VB.Val(VB.Mid(prot, 3, 1))
                Select Case stoti
                    Case 1
                        s = s & "sto"
                    Case 2
                        s = s & "dvesta"
                    Case 3
                        s = s & "trista"
                    Case Is > 3.5
                        s = s & ArBrojki(Konv.ObjVoInt(stoti))
                End Select

                If stoti > 3.5 Then s = s & "sto"

                Select Case des
                    Case 5
                        s = s & "ped"
                    Case 6
                        s = s & "{e"
                    Case 9
                        s = s & "deve"
                    Case 1
                        Select Case edin
                            Case 0
                                s = s & "deset"
                            Case 1
                                s = s & "edi"
                            Case 6
                                s = s & "{es"
                            Case Else
                                s = s & ArBrojki(Konv.ObjVoInt(edin))
                        End Select
                        If edin > 0 Then s = s & "naest"
                    Case Else
                        s = s & ArBrojki(Konv.ObjVoInt(des))
                End Select

                If des > 1 And des < 7 Then s = s & "deset"
                If des > 6 Then s = s & "deset"

                If des <> 1 And edin <> 0 And (i = 13 Or VB.Val(prot) <> 1) Then
                    If (VB.Val(prot) > 20.5) Or (MoziTriCrki = False) Then s = s & "i"
                    If (i = 1 Or i = 10) And edin = 1 Then
                        s = s & "jedna"
                    ElseIf (i = 1 Or i = 10) And edin = 2 Then
                        s = s & "dvije"
                    Else
                        s = s & ArBrojki(Konv.ObjVoInt(edin))
                    End If
                End If

                Select Case i
                    Case 10
                        If edin = 1 Then s = s & "hiljada" _
                        Else s = s & "hiljada"
                    Case 7
                        s = s & "milion"
                        If edin <> 1 Then s = s & "i"
                    Case 4
                        s = s & "milijard"
                        If VB.Val(prot) = 1 Then s = s & "a" Else s = s & "i"
                    Case 1
                        If edin = 1 Then
                            s = s & "hiljadamilijardi"
                        Else
                            s = s & "hiljadamilijardi"
                        End If

                End Select

                MoziTriCrki = False

            End If
        Next
        If Triketi > 0 Then s = s & " i " & VB.Format(Triketi, "#0") & "/100"
        IznosSoBukviSR = "Slovima: " & Izn & s & " din."

    End Function

    ''' <summary>
    ''' Trims each CR-separated line, wraps it in single quotes with inner quotes turned into
    ''' backticks, and joins the lines with "+ Chr(13) +". Example: "Ana's" CR LF "B" gives
    ''' "'Ana`s'+ Chr(13) +'B'", because Trim removes the LF. Whitespace-only input returns Vratena,
    ''' which is never assigned, so the result is Nothing.
    ''' </summary>
    Public Shared Function KreirajRTF(ByVal Tekst As String) As String
        Dim arrRedici() As String
        Dim i, j, ind As Integer
        Dim Nadvore As String
        Dim Sostav As String = ""
        Dim RTF As String
        Dim Vratena as string

        j = 0
        i = 0
        ind = 0
        RTF = Tekst

        If Not Tekst.Trim() = "" Then
            '1. Prvo proverka dali ima Enter vo tekstot
            ReDim arrRedici(-1)

            ' Each pass cuts the text at the first CR into arrRedici(i); once no CR remains, the
            ' rest becomes the last element and the loop exits, so arrRedici has at least one
            ' element afterwards.
            For j = 0 To 100
                If InStr(RTF, Chr(13)) > 0 Then
                    ReDim Preserve arrRedici(i)
                    '1.1 Se baraat Enteri vo Tekstot (karakter \r --carriage return--)
                    ind = InStr(RTF, Chr(13))
                    arrRedici(i) = Left(RTF, ind - 1)
                    Nadvore = Left(RTF, ind - 1)
                    RTF = Mid(RTF, ind + 1)
                    i = i + 1
                Else
                    ReDim Preserve arrRedici(i)
                    arrRedici(i) = RTF
                    Exit For
                End If
            Next

            ' Every line but the last gets a trailing "+ Chr(13) +"; the last (index ind) is
            ' appended after the loop without one, so the expression does not end in an operator.
            ind = UBound(arrRedici)

            For j = 0 To ind - 1
                If Not arrRedici(j).Trim() = "" Then
                    If InStr(arrRedici(j), "'") = 0 Then
                        'Ako ima Enteri vo tekst se zema prvata daden rechenica
                        'i se dodava na nea chr(13) na kraj za avtomatski enter
                        Sostav = Sostav & "'" & arrRedici(j).Trim() & "'+ Chr(13) +"
                    Else
                        Sostav = Sostav & "'" & Replace(arrRedici(j).Trim(), "'", "`") & "'+ Chr(13) +"
                    End If
                Else
                    ' A blank line adds a bare chr(13) term, so consecutive line breaks are kept.
                    Sostav = Sostav & "chr(13)+"
                End If
            Next

            Sostav = Sostav & "'" & Replace(arrRedici(ind).Trim(), "'", "`") & "'"
            Return Sostav
        End If
        Return Vratena
    End Function

    ''' <summary>
    ''' Compares only the calendar-year parts: the last day of one year and the first day of the
    ''' next give False in either order.
    ''' </summary>
    Public Shared Function DaliIstaGodina(ByVal DatOd As Date, ByVal DatDo As Date) As Boolean
        Dim GodOd, GodDo As Integer
        DaliIstaGodina = True
        GodOd = DatePart(DateInterval.Year, DatOd)
        GodDo = DatePart(DateInterval.Year, DatDo)
        If Not GodOd = GodDo Then DaliIstaGodina = False
    End Function

    ''' <summary>
    ''' Maps the picker's day of week to a fixed name; Sunday is the Else branch.
    ''' </summary>
    Public Shared Function DajImeDen(ByVal DatContr As DateTimePicker) As String
        If DatContr.Value.DayOfWeek = DayOfWeek.Monday Then
            Return "Ponedelnik"
        ElseIf DatContr.Value.DayOfWeek = DayOfWeek.Tuesday Then
            Return "Vtornik"
        ElseIf DatContr.Value.DayOfWeek = DayOfWeek.Wednesday Then
            Return "Sreda"
        ElseIf DatContr.Value.DayOfWeek = DayOfWeek.Thursday Then
            Return "^etvrtok"
        ElseIf DatContr.Value.DayOfWeek = DayOfWeek.Friday Then
            Return "Petok"
        ElseIf DatContr.Value.DayOfWeek = DayOfWeek.Saturday Then
            Return "Sabota"
        Else
            Return "Nedela"
        End If
    End Function

    ''' <summary>
    ''' Returns the first direct child of the group box, in Controls order, that is an OpstCheckBox
    ''' or OpstRadioButton and is checked; nested containers are not searched, and Nothing comes
    ''' back when nothing is checked.
    ''' </summary>
    Public Shared Function ProveriKojECek(ByVal Kontejner As System.Windows.Forms.GroupBox) As Control
        Dim nCeknat As Boolean = True
        Dim Kontr As Control

        For Each Kontr In Kontejner.Controls
            If TypeOf Kontr Is OpstCheckBox Then
                With CType(Kontr, OpstCheckBox)
                    If Not .Checked = nCeknat Then Continue For
                    Return Kontr
                End With
            ElseIf TypeOf Kontr Is OpstRadioButton Then
                With CType(Kontr, OpstRadioButton)
                    If .Checked = nCeknat Then Return Kontr
                End With
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' When TekParam.DefSifBrand has non-blank text, the box receives it and becomes read-only;
    ''' with a blank default the box is left untouched.
    ''' </summary>
    Public Shared Function PostaviDefSifBrand(ByVal txt As TugaSifra) As Boolean
        Dim Soo As String
        Soo = TekParam.DefSifBrand.Trim
        If Not Soo = "" Then
            txt.Text = Soo
            txt.ReadOnly = True
        End If
    End Function

    ''' <summary>
    ''' Counts days from PocDat through KrajDat inclusive, skipping Sundays, and Saturdays too when
    ''' RabSabota is DaNe.Ne, then subtracts the holiday count that sp_BrPraznici returns for the
    ''' same range. A Monday-to-Sunday week gives 5 with DaNe.Ne and 6 otherwise, before holidays.
    ''' </summary>
    Public Shared Function BrRabDenovi(ByVal PocDat As Date, ByVal KrajDat As Date, ByVal RabSabota As DaNe) As Integer
        Dim i, BrDen As Integer
        Dim dPoc As Date

        dPoc = PocDat
        ' The loop stops only on the day after KrajDat, so PocDat must be no later than that day;
        ' time of day plays no part because only .Date is compared.
        Do While Not dPoc.Date = DateAdd(DateInterval.Day, 1, KrajDat.Date)
            If RabSabota = DaNe.Ne Then
                ' DayOfWeek.ToString returns the enum name, which does not depend on culture, so
                ' these English comparisons hold under any locale.
                If Not dPoc.Date.DayOfWeek.ToString = "Sunday" AndAlso Not dPoc.Date.DayOfWeek.ToString = "Saturday" Then BrDen += 1
            Else
                If Not dPoc.Date.DayOfWeek.ToString = "Sunday" Then BrDen += 1
            End If
            dPoc = DateAdd(DateInterval.Day, 1, dPoc)
        Loop

        ' The holiday count comes back through an output parameter read after ExecuteNonQuery; the
        ' shared connection cn must be open for the call.
        Dim cmDaj As New SqlCommand
        With cmDaj
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_BrPraznici"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Datum_Od", Konv.ObjVoDate(PocDat)))
            .Parameters.Add(New SqlParameter("@Datum_Do", Konv.ObjVoDate(KrajDat)))
            .Parameters.Add(New SqlParameter("@Brden", SqlDbType.Int))
            .Parameters.Item("@BrDen").Value = DBNull.Value
            .Parameters.Item("@Brden").Direction = ParameterDirection.Output
            .ExecuteNonQuery()
            i = Konv.ObjVoInt(.Parameters.Item("@BrDen").Value)
        End With

        Return BrDen - i
    End Function

    ''' <summary>
    ''' Passes all four arrays by reference to BazaTenokFirParal.DajFirParal and returns its result
    ''' unchanged.
    ''' </summary>
    Public Shared Function DajFirParal(ByRef KoiBazi() As String, ByRef ImeFirma() As String, ByRef DaliKup() As String, ByRef DaliArt() As String) As Boolean
        Return BazaTenokFirParal.DajFirParal(KoiBazi, ImeFirma, DaliKup, DaliArt)
    End Function

    ''' <summary>
    ''' Joins the non-empty codes OrgEd, OrgEd2, LOrgEd and LOrgEd2, each followed by a comma,
    ''' appends DajNizaOrgEd for each group code whose Podigni call succeeds, and splits the list
    ''' into KoiOE. Example: OrgEd "10" and LOrgEd "20" with no groups give "10,20,", so KoiOE is
    ''' {"10","20",""}, with an empty last element from the trailing comma.
    ''' </summary>
    Public Shared Function DajOrgEdPrivil(ByRef KoiOE() As String, ByVal OrgEd As String, ByVal GOrgEd As String, ByVal LOrgEd As String, _
                                    ByVal OrgEd2 As String, ByVal GOrgEd2 As String, ByVal LOrgEd2 As String) As String
        Dim Vistina As Boolean = True
        Dim Greska As Greski
        Dim Sostav As String
        ' Sostav starts as Nothing, which & treats as empty; if every input is empty it stays
        ' Nothing, and the check below then sets KoiOE to Nothing.
        If Not OrgEd = "" Then Sostav = OrgEd & ","
        If Not OrgEd2 = "" Then Sostav = Sostav & OrgEd2 & ","
        If Not LOrgEd = "" Then Sostav = Sostav & LOrgEd & ","
        If Not LOrgEd2 = "" Then Sostav = Sostav & LOrgEd2 & ","

        If Not GOrgEd = "" Then
            With New BazaGrOrg
                ' The group's codes are appended only when Podigni returns True; otherwise the
                ' group is left out without notice.
                If .Podigni(GOrgEd, PodigniOpcii.Postoecki, Greska) = Vistina Then
                    Sostav = Sostav & .DajNizaOrgEd
                End If
            End With
        End If

        If Not GOrgEd2 = "" Then
            With New BazaGrOrg
                If .Podigni(GOrgEd2, PodigniOpcii.Postoecki, Greska) = Vistina Then
                    Sostav = Sostav & .DajNizaOrgEd
                End If
            End With
        End If

        If Sostav Is Nothing OrElse Sostav.Trim = "" Then
            KoiOE = Nothing
        Else
            KoiOE = Split(Sostav, ",")
        End If
    End Function

    ''' <summary>
    ''' Zero counts as either sign: (0, -5) and (3, 0) give True, while (3, -2) gives False.
    ''' </summary>
    Public Shared Function IstZnak(ByVal wDec1 As Decimal, ByVal wDec2 As Decimal) As Boolean
        'ako se pozitivni brojki t.e. ako se + ili - vrakja TRUE
        If wDec1 >= 0 AndAlso wDec2 >= 0 Then Return True
        If wDec1 <= 0 AndAlso wDec2 <= 0 Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Zero matches neither sign here, so (0, 5) and (0, 0) give False, while (-1, -7) gives True.
    ''' </summary>
    Public Shared Function IstZnakStrogo(ByVal wDec1 As Decimal, ByVal wDec2 As Decimal) As Boolean
        'ako se pozitivni brojki strogo t.e. ako se samo + ili samo - vrakja TRUE
        If wDec1 > 0 AndAlso wDec2 > 0 Then Return True
        If wDec1 < 0 AndAlso wDec2 < 0 Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Fetches paper name, printer and copy count for an org unit, a document type and the current
    ''' PC through sp_DajPaperSizeKonfLokPrn; the ByRef outputs change only when a row comes back,
    ''' and otherwise keep the caller's values.
    ''' </summary>
    Public Shared Function CustomPaperPrinter(ByVal OrgEd As String, ByVal TipDok As String, ByRef PaperName As String, ByRef ImePrinter As String, ByRef BrKopii As Integer) As Boolean
        Dim cm As New SqlCommand
        With cm
            .Connection = cn
            .CommandTimeout = TekOpc.TimeOutGolem()
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_DajPaperSizeKonfLokPrn"
            .Parameters.Clear()
            ' Convert.ToInt16 and ToInt32 raise an exception for non-numeric or out-of-range codes
            ' before the query runs.
            .Parameters.Add(New SqlParameter("@Sifra_OE", Convert.ToInt16(OrgEd)))
            .Parameters.Add(New SqlParameter("@Sifra_dok", Convert.ToInt32(TipDok)))
            .Parameters.Add(New SqlParameter("@ImePC", TekParam.ImePC))
            Dim dr As SqlDataReader
            dr = .ExecuteReader
            ' Only the first row is read; the reader is closed afterwards because an open reader
            ' blocks further commands on cn.
            If dr.Read Then
                PaperName = Konv.ObjVoStr(dr.Item("PaperName"))
                ImePrinter = Konv.ObjVoStr(dr.Item("ImePrinter"))
                BrKopii = Konv.ObjVoInt(dr.Item("BrKopii"))
            End If
            dr.Close()
        End With
    End Function

    ''' <summary>
    ''' Loads the XML at Pateka &amp; ImeXml into a new DataSet and returns column sPole of the
    ''' first row of the first table as text; any failure, such as a missing file, no rows or an
    ''' unknown column, is caught and the function returns Nothing.
    ''' </summary>
    Public Shared Function ZemiOdXML(ByVal Pateka As String, ByVal ImeXml As String, ByVal sPole As String) As String
        Dim book As DataSet = New DataSet()
        If IsNothing(book) Then
            book = New DataSet()
        Else
            book.Dispose()
            book = Nothing
            book = New DataSet()
        End If

        Try
            book.ReadXml(Pateka & ImeXml)
            Return book.Tables(0).Rows(0)(sPole).ToString()
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Same lookup as ZemiOdXML, but ImeXml is the full path.
    ''' </summary>
    Public Shared Function ZemiOdXML_Nov(ByVal ImeXml As String, ByVal sPole As String) As String
        Dim book As DataSet = New DataSet()
        If IsNothing(book) Then
            book = New DataSet()
        Else
            book.Dispose()
            book = Nothing
            book = New DataSet()
        End If

        Try
            book.ReadXml(ImeXml)
            Return book.Tables(0).Rows(0)(sPole).ToString()
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Gives the caller a new DataSet, disposing any old one, and loads the XML into it; read
    ''' errors are swallowed, so callers must check the tables before use.
    ''' </summary>
    Public Shared Sub ZemiOdXML_DS(ByVal ImeXml As String, ByRef book As DataSet)
        If IsNothing(book) Then
            book = New DataSet()
        Else
            book.Dispose()
            book = Nothing
            book = New DataSet()
        End If

        Try
            book.ReadXml(ImeXml)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Same splitting and quoting as KreirajRTF, followed by turning every "*" into a space.
    ''' </summary>
    Public Shared Function KreirajRTF_RTRIM(ByVal Tekst As String) As String
        Dim arrRedici() As String
        Dim i, j, ind As Integer
        Dim Nadvore As String
        Dim Sostav As String = ""
        Dim RTF As String
        Dim Vratena as string

        j = 0
        i = 0
        ind = 0
        RTF = Tekst

        If Not Tekst.Trim() = "" Then
            '1. Prvo proverka dali ima Enter vo tekstot
            ReDim arrRedici(-1)

            For j = 0 To 100
                If InStr(RTF, Chr(13)) > 0 Then
                    ReDim Preserve arrRedici(i)
                    '1.1 Se baraat Enteri vo Tekstot (karakter \r --carriage return--)
                    ind = InStr(RTF, Chr(13))
                    arrRedici(i) = Left(RTF, ind - 1)
                    Nadvore = Left(RTF, ind - 1)
                    RTF = Mid(RTF, ind + 1)
                    i = i + 1
                Else
                    ReDim Preserve arrRedici(i)
                    arrRedici(i) = RTF
                    Exit For
                End If
            Next

            ind = UBound(arrRedici)

            For j = 0 To ind - 1
                If Not arrRedici(j).Trim() = "" Then
                    If InStr(arrRedici(j), "'") = 0 Then
                        'Ako ima Enteri vo tekst se zema prvata daden rechenica
                        'i se dodava na nea chr(13) na kraj za avtomatski enter
                        Sostav = Sostav & "'" & arrRedici(j).Trim() & "'+ Chr(13) +"
                    Else
                        Sostav = Sostav & "'" & Replace(arrRedici(j).Trim(), "'", "`") & "'+ Chr(13) +"
                    End If
                Else
                    Sostav = Sostav & "chr(13)+"
                End If
            Next

            Sostav = Sostav & "'" & Replace(arrRedici(ind).Trim(), "'", "`") & "'"

            ' The replacement runs after all the trims, so a "*" written at the end of a line
            ' becomes a space that survives.
            Sostav = Replace(Sostav, "*", Chr(32))

            Return Sostav
        End If
        Return Vratena
    End Function

    ''' <summary>
    ''' Returns the whole file at Pateka &amp; ImeFajl as text, or "" when the name is empty or the
    ''' file does not exist.
    ''' </summary>
    Public Shared Function ZemiCelTXT(ByVal Pateka As String, ByVal ImeFajl As String) As String
        If ImeFajl = "" Then
            Return ""
        End If

        If Not IO.File.Exists(Pateka & ImeFajl) Then
            Return ""
        End If

        Dim sr As IO.StreamReader = Nothing, Tekst As String

        Tekst = ""

        Try
            sr = IO.File.OpenText(Pateka & ImeFajl)
            Tekst = sr.ReadToEnd()
            sr.Close()
        Catch ex As Exception
            If sr IsNot Nothing Then sr.Close()
            MessageBox.Show(ex.Message)
        End Try

        Return Tekst

    End Function

    ''' <summary>
    ''' Picks the options form (Obrazec) and a preset option from the document kind, asks
    ''' Izbor.OpciiChk for the choices, then runs the printout for each index in KoiOpcii, in order.
    ''' For TipObrazec.Naracka, a type whose DaliDev is "D" presets option 3.
    ''' </summary>
    Public Shared Sub ProbajPecatiDokument(ByVal KojObrazec As TipObrazec, ByVal Opciite() As String, ByVal OrgEd As String, ByVal TipDok As String, ByVal BrojDok As String)
        Dim DefJazik As String = TekParam.ZemiStr("f3_devnar_defjazik")
        ' An empty setting falls back to "E"; DefJazik is used only by option 3 of Naracka.
        If DefJazik = "" Then DefJazik = "E"
        Dim KoiOpcii() As Integer = {0}
        Dim Obrazec As String = "p-pecati"
        Dim NarackaTD As BazaTipNar
        Dim Greska As Greski
        Dim IdxOp, IdxOp1, BrIdx As Integer

        If KojObrazec = TipObrazec.Ponuda Then
            Obrazec = "pec-ponuda"
        ElseIf KojObrazec = TipObrazec.Naracka Then
            NarackaTD = New BazaTipNar
            If NarackaTD.Podigni(TipDok, PodigniOpcii.Postoecki, Greska) Then
                If NarackaTD.DaliDev = "D" Then KoiOpcii(0) = 3
            End If
        End If

        ' Nothing prints when OpciiChk returns False or leaves KoiOpcii as Nothing; document kinds
        ' other than Ponuda, Dogovor and Naracka match no branch in the loop.
        If Izbor.OpciiChk(Obrazec, Opciite, KoiOpcii) Then
            If KoiOpcii Is Nothing Then
                Return
            End If
            BrIdx = KoiOpcii.Length
            For IdxOp = 0 To BrIdx - 1
                IdxOp1 = KoiOpcii(IdxOp)
                If KojObrazec = TipObrazec.Ponuda Then
                    Select Case IdxOp1
                        Case 0 'Ponuda po artikli(norm-bez grupi)
                            IzvMater.Ponuda("P", OrgEd, TipDok, BrojDok, False, "", DaNe.Ne, DaNe.Ne, DaNe.Da, DaNe.Da, DaNe.Ne)
                        Case 1 'Ponuda matricno
                            IzvMater.Ponuda("P", OrgEd, TipDok, BrojDok, False, "", DaNe.Da, DaNe.Ne, DaNe.Da, DaNe.Ne, DaNe.Ne)
                        Case 2 'Ponuda Kolor (so slika)
                            IzvMater.Ponuda("P", OrgEd, TipDok, BrojDok, False, "", DaNe.Da, DaNe.Ne, DaNe.Da, DaNe.Da, DaNe.Da)
                    End Select
                ElseIf KojObrazec = TipObrazec.Dogovor Then
                    Select Case IdxOp1
                        Case 0   'Faktura kredit pecatenje
                            IzvMater.PecDogKredit("E", OrgEd, BrojDok, TipObrazec.Faktura, False, 1)
                        Case 1   'Opomena
                            ' ShowDialog is modal, so txtDatumOd is read only after the user
                            ' closes the dialog, and its value becomes the date argument.
                            Dim NorrelorOp As New NorrelorDat("")
                            NorrelorOp.ImeDatum = "datum-na-presm"
                            NorrelorOp.ShowDialog()
                            IzvMater.PecOpomenaKredit("E", OrgEd, BrojDok, TipObrazec.Faktura, False, 1, NorrelorOp.txtDatumOd.Value)
                        Case 2   'Generalna Kartica preview
                            IzvEdnost.PreglKartKredit("G", OrgEd, "", Konv.ObjVoInt(BrojDok), Date.Today, Date.Today, True, "X")
                    End Select
                ElseIf KojObrazec = TipObrazec.Naracka Then
                    Select Case IdxOp1
                        Case 0  'Naracka
                            IzvMater.Naracka("E", OrgEd, TipDok, BrojDok, False, "", DaNe.Da, DaNe.Ne, DaNe.Ne, TipObrazec.NarackaWMS)
                        Case 1  'Naracka Nisto
                            IzvMater.Naracka("E", OrgEd, TipDok, BrojDok, False, "", DaNe.Da, DaNe.Ne, DaNe.Ne, TipObrazec.Nisto)
                        Case 2  'Naracka Realfino
                            IzvMater.Naracka("E", OrgEd, TipDok, BrojDok, False, "", DaNe.Ne, DaNe.Ne, DaNe.Ne, TipObrazec.Nisto)
                        Case 3  'Naracka Devopt
                            IzvMater.DevProFakt("E", OrgEd, BrojDok, TipObrazec.Nisto, False, 1, DefJazik, TipDok, DaNe.Ne)
                    End Select
                End If
            Next
        End If
    End Sub

    Public Shared Sub IsprazniPaperSizes(ByVal cbo As ComboBox)
        cbo.Items.Clear()
        cbo.Text = ""
    End Sub

    ''' <summary>
    ''' Clears the combo first, so an empty printer name leaves it empty; otherwise it lists each
    ''' paper-size name the named printer reports, in PrinterSettings order.
    ''' </summary>
    Public Shared Sub PopolniPaperSizes(ByVal cbo As ComboBox, ByVal ImePrn As String)
        IsprazniPaperSizes(cbo)
        If ImePrn = "" Then Exit Sub
        Dim pd As New System.Drawing.Printing.PrintDocument
        pd.PrinterSettings.PrinterName = ImePrn

        For A As Integer = 0 To pd.PrinterSettings.PaperSizes.Count - 1
            Dim S As String = pd.PrinterSettings.PaperSizes.Item(A).PaperName
            cbo.Items.Add(S)
        Next
    End Sub

    ''' <summary>
    ''' Checks an 18-digit SSCC by the GS1 mod-10 rule. The first 17 digits are weighted 3,1,3,…
    ''' from the left (index i weighs 3 when 18-i is even), and the last digit must equal (10 - sum
    ''' mod 10) mod 10. Example: "10000000000000000" sums to 3, so the check digit must be 7.
    ''' </summary>
    Public Shared Function ProveriSSCCKod(ByVal ssccKod As String) As Boolean
        If Not IsNumeric(ssccKod) Then Return False
        If ssccKod.Length() <> 18 Then Return False

        Dim i, ControlVal, tmpSum As Integer
        Dim BrojSsccKod() As Char

        tmpSum = 0
        BrojSsccKod = ssccKod.ToCharArray()

        For i = 0 To BrojSsccKod.Length - 2
            ' IsNumeric on the whole string also accepts signs, points and spaces, so each of the
            ' first 17 characters is checked again here.
            If IsNumeric(BrojSsccKod(i)) Then
                If (18 - i) Mod 2 = 0 Then
                    tmpSum += Integer.Parse(BrojSsccKod(i)) * 3
                Else
                    tmpSum += Integer.Parse(BrojSsccKod(i)) * 1
                End If
            Else
                Return False
            End If
        Next
        ControlVal = tmpSum Mod 10
        If (ControlVal <> 0) Then
            ControlVal = 10 - ControlVal
        End If
        If (Integer.Parse(BrojSsccKod(BrojSsccKod.Length - 1)) <> ControlVal) Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Returns 0 instead of raising when the denominator is zero, and also short-circuits a zero
    ''' numerator; 10/4 gives 2.5 and 5/0 gives 0.
    ''' </summary>
    Public Shared Function PodeliDvaBroja(ByVal broitel As Decimal, ByVal Imenitel As Decimal) As Decimal

        If Imenitel = 0 OrElse broitel = 0 Then
            Return 0
        End If

        Return broitel / Imenitel

    End Function

End Class
