' Decides, from the settings in TekParam and the article code, which kind of control or serial
' number a document line needs, and asks the user for a control number in a modal dialog loop
' until one is accepted or explicitly declined. The entered date and number are packed into the
' combined TekKontrSer string by BazaDokr.NapraviKontrSer and unpacked by BazaDokr.DajKontrSer, so
' that string travels ByRef through these calls. The other helpers read stock per control number,
' test text against a regular expression, and fetch quantity discounts, base discounts and
' quantity-conditioned prices from stored procedures. Every database call runs on the shared
' connection cn, which must already be open, and exceptions are caught and shown in a message box
' instead of reaching the caller.
Option Strict Off
Option Explicit On 

Imports System.Text.RegularExpressions
Imports System.Data.SqlClient

Public Class UnvRokKontr

    ''' <summary>
    ''' Returns the control-number kind for an article. The checks run in a fixed order, and the
    ''' first match wins: the ALMA firm check, then the SerBrDali flag, then the RokKontr modes,
    ''' then the article-code prefix.
    ''' </summary>
    Public Shared Function TrebaKontrSer(ByVal wArt As String, ByVal TekRedRokKontrDali As String, ByVal OperacijaRokKontr As String) As WTrgP.BazaDokr.KakviKontrolniBroevi

        ' For ALMA only the code range decides, and no other setting is checked. Codes outside the
        ' range fall through to Nikakvi.
        If TekParam.KojaFirma = "ALMA" Then
            ' This is an ordinal string comparison, not a numeric one. "000799X" is inside the
            ' range, "0007" sorts below "000700", and "000850A" sorts above "000850", so both of
            ' those are outside it.
            If (wArt >= "000700" AndAlso wArt <= "000850") Then
                Return WTrgP.BazaDokr.KakviKontrolniBroevi.SeriskiBroeviSekvencijalni
            End If
        Else
            ' SerBrDali = "D" takes priority over RokKontr and the prefix, whatever the row or
            ' operation flags are.
            If TekParam.SerBrDali = "D" Then
                Return WTrgP.BazaDokr.KakviKontrolniBroevi.SeriskiBroeviRandom  'treba da se primi kontr ser
            ElseIf TekParam.RokKontr = "K" OrElse TekParam.RokKontr = "R" OrElse
                  TekParam.RokKontr = "2" Then

                ' Control numbers are needed only when both the operation flag and the current row
                ' flag are "D". Any other combination in these RokKontr modes gives Nikakvi and
                ' skips the prefix check.
                If OperacijaRokKontr = "D" Then
                    If TekRedRokKontrDali = "D" Then
                        Return WTrgP.BazaDokr.KakviKontrolniBroevi.KontrolniBroevi  'treba da se primi kontr ser
                    Else
                        Return WTrgP.BazaDokr.KakviKontrolniBroevi.Nikakvi
                    End If
                Else
                    Return WTrgP.BazaDokr.KakviKontrolniBroevi.Nikakvi
                End If
            Else
                ' The prefix check runs only when RokKontr is not K, R or 2. For example, with
                ' PocSifArtSoSerBr "12" the article "12345" gets sequential serial numbers and
                ' "21345" gets Nikakvi. An empty prefix turns this check off.
                If TekParam.PocSifArtSoSerBr <> "" AndAlso wArt.Trim.Length >= TekParam.PocSifArtSoSerBr.Length Then
                    If wArt.StartsWith(TekParam.PocSifArtSoSerBr) Then
                        Return WTrgP.BazaDokr.KakviKontrolniBroevi.SeriskiBroeviSekvencijalni
                    End If
                End If
            End If
        End If

        Return WTrgP.BazaDokr.KakviKontrolniBroevi.Nikakvi
    End Function

    ''' <summary>
    ''' Same decision as TrebaKontrSer, with one extra gate: in the RokKontr K/R/2 modes,
    ''' wTipDokNarMoze must also be "D". Otherwise the result is Nikakvi, even when the row flag is
    ''' "D".
    ''' </summary>
    Public Shared Function TrebaKontrSerTipDokNar(ByVal wArt As String, ByVal TekRedRokKontrDali As String,
      ByVal OperacijaRokKontr As String, ByVal wTipDokNarMoze As String) _
      As WTrgP.BazaDokr.KakviKontrolniBroevi

        If TekParam.KojaFirma = "ALMA" Then
            If (wArt >= "000700" AndAlso wArt <= "000850") Then
                Return WTrgP.BazaDokr.KakviKontrolniBroevi.SeriskiBroeviSekvencijalni
            End If
        Else
            If TekParam.SerBrDali = "D" Then
                Return WTrgP.BazaDokr.KakviKontrolniBroevi.SeriskiBroeviRandom  'treba da se primi kontr ser
            ElseIf TekParam.RokKontr = "K" OrElse TekParam.RokKontr = "R" OrElse
              TekParam.RokKontr = "2" Then

                ' If wTipDokNarMoze is anything other than "D", this returns Nikakvi before the
                ' row flag is looked at.
                If OperacijaRokKontr = "D" AndAlso wTipDokNarMoze = "D" Then
                    If TekRedRokKontrDali = "D" Then
                        Return WTrgP.BazaDokr.KakviKontrolniBroevi.KontrolniBroevi  '201021
                    Else
                        Return WTrgP.BazaDokr.KakviKontrolniBroevi.Nikakvi
                    End If
                Else
                    Return WTrgP.BazaDokr.KakviKontrolniBroevi.Nikakvi
                End If
            Else
                If TekParam.PocSifArtSoSerBr <> "" AndAlso wArt.Trim.Length >= TekParam.PocSifArtSoSerBr.Length Then
                    If wArt.StartsWith(TekParam.PocSifArtSoSerBr) Then
                        Return WTrgP.BazaDokr.KakviKontrolniBroevi.SeriskiBroeviSekvencijalni
                    End If
                End If
            End If
        End If

        Return WTrgP.BazaDokr.KakviKontrolniBroevi.Nikakvi

    End Function

    ''' <summary>
    ''' Prompts for an expiry date and control number, pre-filled from the current TekKontrSer.
    ''' TekKontrSer changes in only two cases: it gets the newly packed value once ImaKontrSer
    ''' accepts the input, or it is cleared when the user confirms proceeding without one. If the
    ''' dialog is closed without a choice (Izbra False), the loop ends and TekKontrSer stays as it
    ''' was.
    ''' </summary>
    Public Shared Sub ResiKontrolenBroj(wArt As String, wOrgEd As String, wVlIzl As String, ByRef TekKontrSer As String, wOpcZnak As Integer, wSostDok As SostDataObj, wTekKolic As Decimal, wPreduprNeg As String, wZemiSamoPrvKontr As String)
        'pobarami da se vnese rok / kontr br.
        Dim wRokKontr As String
        Dim wNovKontrSer As String
        Dim wKBr As String
        Dim wRok As Date
        Dim frmpras As NorrelorKontrBroj
        Dim wNovKontrSerNew As String

        Dim wImaKbr As Boolean = True

        wRokKontr = WTrgP.BazaDokr.OznKontrBr(TekParam.RokKontr)

        ' wImaKbr starts True, so the dialog opens at least once. It is reset to False on each
        ' pass, so only a "no" to the follow-up question repeats the loop.
        Do While wImaKbr
            wNovKontrSer = TekKontrSer
            ' Unpacks a copy of the current value into wRok and wKBr, which pre-fill the dialog
            ' fields. TekKontrSer itself is assigned only further down.
            BazaDokr.DajKontrSer(wNovKontrSer, wRok, wKBr)

            ' A new dialog is built on each pass and disposed at the end of that pass. The
            ' quantity, warning and first-only arguments come straight from the caller.
            frmpras = New NorrelorKontrBroj("qwe", wOrgEd, wArt, wVlIzl, wOpcZnak, wSostDok, wTekKolic, wPreduprNeg, wZemiSamoPrvKontr)

            wImaKbr = False
            With frmpras
                .txtKontrBroj.Text = wKBr
                .txtRok.Value = wRok
                .ShowDialog()  'wIzbra vrakja True ili False
                If .Izbra Then
                    ' The entered date and number are packed back with the "D" flag only when
                    ' ImaKontrSer accepts them together with the dialog's ImaRezultatRok.
                    If WTrgP.BazaDokr.ImaKontrSer(.ImaRezultatRok, .txtRok.Value, .txtKontrBroj.Text) Then
                        WTrgP.BazaDokr.NapraviKontrSer(wNovKontrSerNew, .txtRok.Value, .txtKontrBroj.Text, "D")
                        TekKontrSer = wNovKontrSerNew
                    Else
                        ' Rejected input triggers the "nevnes-kontr-br" question, which defaults
                        ' to No. A False answer reopens the dialog with the previous value; a True
                        ' answer clears TekKontrSer, and the line continues without a control
                        ' number.
                        If Not Msg.Norrelor("nevnes-kontr-br", DaNe.Ne, True) Then
                            wImaKbr = True
                        Else
                            TekKontrSer = ""
                        End If
                    End If
                End If
            End With
            frmpras.Dispose()
        Loop


    End Sub

    ''' <summary>
    ''' Shorter overload with the same loop and outcomes. It passes quantity 0 and "N" for the last
    ''' two dialog arguments, instead of taking them from the caller.
    ''' </summary>
    Public Shared Sub ResiKontrolenBroj(wArt As String, wOrgEd As String, wVlIzl As String, ByRef TekKontrSer As String, wOpcZnak As Integer, wSostDok As SostDataObj)
        'pobarami da se vnese rok / kontr br.
        '251021
        Dim wRokKontr As String
        Dim wNovKontrSer As String
        Dim wKBr As String
        Dim wRok As Date
        Dim frmpras As NorrelorKontrBroj
        Dim wNovKontrSerNew As String

        Dim wImaKbr As Boolean = True

        wRokKontr = WTrgP.BazaDokr.OznKontrBr(TekParam.RokKontr)

        Do While wImaKbr
            wNovKontrSer = TekKontrSer
            BazaDokr.DajKontrSer(wNovKontrSer, wRok, wKBr)

            frmpras = New NorrelorKontrBroj("qwe", wOrgEd, wArt, wVlIzl, wOpcZnak, wSostDok, 0, "N", "N") '101221

            wImaKbr = False
            With frmpras
                .txtKontrBroj.Text = wKBr
                .txtRok.Value = wRok
                .ShowDialog()  'wIzbra vrakja True ili False
                If .Izbra Then
                    If WTrgP.BazaDokr.ImaKontrSer(.ImaRezultatRok, .txtRok.Value, .txtKontrBroj.Text) Then
                        WTrgP.BazaDokr.NapraviKontrSer(wNovKontrSerNew, .txtRok.Value, .txtKontrBroj.Text, "D")
                        TekKontrSer = wNovKontrSerNew
                    Else
                        If Not Msg.Norrelor("nevnes-kontr-br", DaNe.Ne, True) Then
                            wImaKbr = True
                        Else
                            TekKontrSer = ""
                        End If
                    End If
                End If
            End With
            frmpras.Dispose()
        Loop


    End Sub

    ''' <summary>
    ''' Lets the user pick a control number from a list returned by sp_DajGotovPro_SostavKontr for
    ''' the article. The current number is passed in as the starting value. A pick is packed with
    ''' today's date and ends the method at once; declining follows the same ask-again-or-clear rule
    ''' as ResiKontrolenBroj.
    ''' </summary>
    Public Shared Sub ResiKontrolenBrojRecept(wArt As String, ByRef TekKontrSer As String)
        'pobarami da se vnese rok / kontr br.
        Dim wNovKontrSer As String
        Dim wKBr As String
        Dim wRok As Date
        Dim wImaKbr As Boolean = True

        Dim wRokKontr As String
        wRokKontr = WTrgP.BazaDokr.OznKontrBr(TekParam.RokKontr)


        ' The command and its single parameter are set up once before the loop, and the same
        ' command is handed to the selection form on every pass.
        Dim cmd As New SqlCommand
        Dim wOtvorenoCn As Boolean = False

        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajGotovPro_SostavKontr"

                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Art", wArt))

            End With

            Do While wImaKbr
                wNovKontrSer = TekKontrSer
                BazaDokr.DajKontrSer(wNovKontrSer, wRok, wKBr)

                ' Using disposes the form at the end of each pass, including when Exit Sub leaves
                ' from inside the block.
                Using frmOpst As New frmOpstSel(cmd, wKBr, "KontrSer", 200, "Receptura", 5, 200)

                wImaKbr = False
                With frmOpst
                    .ShowDialog()  'wOdbraoLI vrakja True ili False
                    If .OdbranoIma Then
                        Dim wNovKontrSerNew As String = ""
                        ' The list supplies only the number, so today's date is packed as the date
                        ' part.
                        BazaDokr.NapraviKontrSer(wNovKontrSerNew, Today, .Odbrano, "D")
                        TekKontrSer = wNovKontrSerNew

                        Exit Sub
                    End If

                    If Not Msg.Norrelor("nevnes-kontr-br", DaNe.Ne, True) Then
                        wImaKbr = True
                    Else
                        TekKontrSer = ""
                    End If
                End With
                End Using
            Loop

        Catch ex As Exception
            ' Exceptions are only shown, so TekKontrSer keeps whatever value it had when the error
            ' happened.
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Converts a plain control number to the combined form using today's date, runs the list
    ''' selection on it, and then unpacks the result back to the plain number in
    ''' wNovKontrVoCistaForma. wRok receives the unpacked date but is not returned.
    ''' </summary>
    Public Shared Sub OdberiRecepturaOdLista(wArt As String, wBeseKontrSerVoCistaForma As String, ByRef wNovKontrVoCistaForma As String)
        Dim wNovKontrSer As String
        Dim wRok As Date


        BazaDokr.NapraviKontrSer(wNovKontrSer, Today, wBeseKontrSerVoCistaForma, "D")
        ResiKontrolenBrojRecept(wArt, wNovKontrSer)

        ' Cleared before unpacking, so the output starts empty rather than holding the caller's
        ' previous value.
        wNovKontrVoCistaForma = ""
        BazaDokr.DajKontrSer(wNovKontrSer, wRok, wNovKontrVoCistaForma)
    End Sub

    ''' <summary>
    ''' Fills wRez with stock quantity and control number for each stock row of the article whose
    ''' RokKontrDali is "D"; other rows are skipped. It returns False after showing the error if the
    ''' query fails, and wRez then keeps the rows read up to that point.
    ''' </summary>
    Public Shared Function NajdiKontrSer(ByVal wSifOE As String, ByVal wSifArt As String, ByRef wRez() As LPopis) As Boolean
        Dim cmd As New SqlCommand
        Dim rdr As SqlDataReader
        Dim wBr As Integer
        wBr = -1
        ' ReDim with upper bound -1 creates an empty array, so a query with no qualifying rows
        ' returns True with zero elements.
        ReDim wRez(wBr)
        Try
            With cmd
                .CommandType = CommandType.StoredProcedure
                .Connection = cn
                .Parameters.Clear()
                ' When DaliAvic is "D" and the organisational unit is 1 or 101, the group
                ' procedure is queried with the list "1,101" instead of the single unit. The GoTo
                ' skips adding the single-unit parameter, which that procedure is not given.
                If TekParam.DaliAvic = "D" Then 'DaliAvic
                    If ObjVoInt(wSifOE) = 1 OrElse ObjVoInt(wSifOE) = 101 Then
                        .CommandText = "sp_ZalKontrSer_Grupa"
                        .Parameters.Add(New SqlParameter("@sifra_oe_List", "1,101")) 'sp_ZalKontrSer_Grupa
                        'Select vo stored procedurata
                        GoTo izminalo
                    End If
                End If

                .CommandText = "sp_ZalKontrSer"
                .Parameters.Add(New SqlParameter("@sifra_oe", wSifOE))

izminalo:
                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
                .Parameters.Add(New SqlParameter("@KojaZal", "P")) 'P za proizvodstvo

                rdr = .ExecuteReader
            End With
            While rdr.Read
                If ObjVoStr(rdr("RokKontrDali")) = "D" Then
                    wBr = wBr + 1
                    ' The array grows by one element for each qualifying row, so wBr stays equal
                    ' to the last valid index.
                    ReDim Preserve wRez(wBr)
                    wRez(wBr).Kolicina = ObjVoDec(rdr("Zaliha"))
                    wRez(wBr).KontrSer = ObjVoStr(rdr("KontrSer"))
                End If

            End While
            rdr.Close()
        Catch ex As Exception
            ' rdr is Nothing if the failure happened before ExecuteReader, hence the check before
            ' closing it.
            If rdr IsNot Nothing Then rdr.Close()
            MsgBox(ex.Message)
            NajdiKontrSer = False
            Exit Function
        End Try
        NajdiKontrSer = True
    End Function

End Class

Public Class UnvRegEx
    ''' <summary>
    ''' IsMatch looks for the pattern anywhere in the text, so "\d{3}" matches "ab1234". A
    ''' whole-value check needs ^ and $ in the pattern. An invalid pattern makes the Regex
    ''' constructor throw, and that is not caught here.
    ''' </summary>
    Public Shared Function PropisanFormat(ByVal TextKojGoProveruvam As String, ByVal RegExPattern As String) As Boolean
        Dim re As New Regex(RegExPattern)

        If re.IsMatch(TextKojGoProveruvam) = True Then
            PropisanFormat = True
        Else
            PropisanFormat = False
        End If
    End Function
End Class

Public Class UnvRabat
    Public Shared Function ZemiKolicRabat(ByVal wPaketi As Decimal, ByRef wKolicRabat As Decimal, ByVal wPodelArt As String) As Boolean
        Dim wImaRez As Boolean = False
        Dim cmd As New SqlCommand
        Dim q As String

        q = "SP_NajdiKolicRabat"

        wKolicRabat = 0
        ' Rounded to four decimals before sending, so 2.123456 packages are sent as 2.1235.
        wPaketi = Math.Round(wPaketi, 4)

        Try
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = q
                .Connection = cn

                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@Paketi", wPaketi))
                ' The division code is sent only when it is not blank; otherwise the parameter is
                ' left out entirely.
                If wPodelArt.Trim <> "" Then
                    .Parameters.Add(New SqlParameter("@Sifra_Podelba", wPodelArt))
                End If

                ' The output parameter gets scale 4, so the discount comes back with four decimal
                ' places.
                .Parameters.Add(New SqlParameter("@KolRabat", SqlDbType.Decimal))
                .Parameters("@KolRabat").Direction = ParameterDirection.Output
                .Parameters("@KolRabat").Scale = 4

                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()
                ' A nonzero return value is treated as "no discount found", not as an exception,
                ' so it shows no message.
                If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                    wKolicRabat = ObjVoDec(cmd.Parameters("@KolRabat").Value)
                    wImaRez = True
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Return wImaRez
    End Function

    ''' <summary>
    ''' Same lookup as ZemiKolicRabat, but the division code is always sent, and an empty
    ''' customer-type code is sent as a database NULL rather than as an empty string.
    ''' </summary>
    Public Shared Function ZemiKolicRabatSoPodelArt(ByVal wPaketi As Decimal, ByRef wKolicRabat As Decimal, ByVal wSifPodelArt As String, ByVal wSifTipKup As String) As Boolean
        Dim wImaRez As Boolean = False
        Dim cmd As New SqlCommand

        wKolicRabat = 0
        wPaketi = Math.Round(wPaketi, 4)

        Try
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_NajdiKolicRabatSoPodelArt"
                .Connection = cn

                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@Paketi", wPaketi))
                .Parameters.Add(New SqlParameter("@Sifra_Podelba", wSifPodelArt))
                .Parameters.Add(New SqlParameter("@Sifra_Tip", IIf(wSifTipKup = "", DBNull.Value, wSifTipKup)))

                .Parameters.Add(New SqlParameter("@KolRabat", SqlDbType.Decimal))
                .Parameters("@KolRabat").Direction = ParameterDirection.Output
                .Parameters("@KolRabat").Scale = 4

                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()
                If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                    wKolicRabat = ObjVoDec(cmd.Parameters("@KolRabat").Value)
                    wImaRez = True
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Return wImaRez
    End Function

    ''' <summary>
    ''' Base discount for a document date, payment term, division and customer type. Success again
    ''' depends on a 0 return value; here the customer type is sent as given, even when empty.
    ''' </summary>
    Public Shared Function ZemiOsnRabatSoPodelArt(ByRef wOsnRabat As Decimal, ByVal wSifPodelArt As String, ByVal wSifTipKup As String, ByVal wDatDok As Date, ByVal wRok As Integer) As Boolean
        Dim wImaRez As Boolean = False
        Dim cmd As New SqlCommand

        wOsnRabat = 0

        Try
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_NajdiOsnRabatSoPodelArt"
                .Connection = cn

                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@Datum_Dok", wDatDok))
                .Parameters.Add(New SqlParameter("@Rok", wRok))
                .Parameters.Add(New SqlParameter("@Sifra_Podelba", wSifPodelArt))
                .Parameters.Add(New SqlParameter("@Sifra_Tip", wSifTipKup))

                .Parameters.Add(New SqlParameter("@OsnRabat", SqlDbType.Decimal))
                .Parameters("@OsnRabat").Direction = ParameterDirection.Output
                .Parameters("@OsnRabat").Scale = 4

                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()
                If Convert.ToInt32(.Parameters("@Greska").Value) = 0 Then
                    wOsnRabat = ObjVoDec(cmd.Parameters("@OsnRabat").Value)
                    wImaRez = True
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Return wImaRez
    End Function


    ''' <summary>
    ''' Loads the codes of the articles returned by sp_DajKolicUslCeniArt into acListaArt, which
    ''' starts empty. i counts the rows read, so the array always has exactly i elements. On failure
    ''' it returns False with the codes read so far.
    ''' </summary>
    Public Shared Function ZemiKolicCeniArt(ByRef acListaArt() As String) As Boolean
        Dim cmd As New SqlCommand     'cene
        Dim rdr As SqlDataReader
        Dim i As Integer

        i = 0
        ReDim acListaArt(i - 1) 'prazna sostava



        Try
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajKolicUslCeniArt"
                .Connection = cn
                .Parameters.Clear()
                rdr = .ExecuteReader
                While rdr.Read
                    i = i + 1
                    ReDim Preserve acListaArt(i - 1)
                    acListaArt(i - 1) = ObjVoStr(rdr("Sifra_Art"))

                End While

                rdr.Close()
            End With

        Catch ex As Exception
            ' The inner Try covers rdr being Nothing or already closed, so the original error is
            ' still the one reported.
            Try
                rdr.Close()
            Catch f As Exception
            End Try
            MessageBox.Show(ex.GetBaseException().ToString() & " " & ex.Message)

            ZemiKolicCeniArt = False
            Exit Function
        End Try

        ZemiKolicCeniArt = True
    End Function

    ''' <summary>
    ''' Fetches the price for an article, customer and quantity on a document date and term. Unlike
    ''' the discount lookups, no return value is checked: True only means the call ran without an
    ''' exception, and wVratiCena is whatever ObjVoDec makes of the output parameter.
    ''' </summary>
    Public Shared Function DajKolicUslCena(ByVal wSifArt As String, ByVal wKolic As Decimal, ByVal wSifKup As String, ByVal wDatDok As Date, ByVal wRok As Integer, ByRef wVratiCena As Decimal) As Boolean
        Dim wImaRez As Boolean = False
        Dim cmd As New SqlCommand

        wVratiCena = 0

        Try
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajKolicUslCena"
                .Connection = cn

                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@Datum_Dok", wDatDok))
                .Parameters.Add(New SqlParameter("@Rok", wRok))
                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
                .Parameters.Add(New SqlParameter("@Sifra_Kup", wSifKup))
                .Parameters.Add(New SqlParameter("@ZaKolic", wKolic))

                .Parameters.Add(New SqlParameter("@CenaVrati", SqlDbType.Decimal))
                .Parameters("@CenaVrati").Direction = ParameterDirection.Output
                .Parameters("@CenaVrati").Scale = 4

                .ExecuteNonQuery()
                wVratiCena = ObjVoDec(cmd.Parameters("@CenaVrati").Value)
                wImaRez = True

            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Return wImaRez
    End Function

    ''' <summary>
    ''' Same price lookup as DajKolicUslCena through sp_SrvKom_Daj_Cena. It additionally passes the
    ''' organisational unit, document and receiver codes, and its True result has the same
    ''' exception-only meaning.
    ''' </summary>
    Public Shared Function Daj_SrvKom_Cena(ByVal Sifra_Oe As String, ByVal Sifra_Dok As String, ByVal Sifra_Prim As String,
                                           ByVal wSifArt As String, ByVal wKolic As Decimal, ByVal wSifKup As String,
                                           ByVal wDatDok As Date, ByVal wRok As Integer, ByRef wVratiCena As Decimal) As Boolean
        Dim wImaRez As Boolean = False
        Dim cmd As New SqlCommand

        wVratiCena = 0

        Try
            With cmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SrvKom_Daj_Cena"
                .Connection = cn

                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@Sifra_Oe", Sifra_Oe))
                .Parameters.Add(New SqlParameter("@Sifra_Dok", Sifra_Dok))
                .Parameters.Add(New SqlParameter("@Sifra_Prim", Sifra_Prim))

                .Parameters.Add(New SqlParameter("@Datum_Dok", wDatDok))
                .Parameters.Add(New SqlParameter("@Rok", wRok))
                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
                .Parameters.Add(New SqlParameter("@Sifra_Kup", wSifKup))
                .Parameters.Add(New SqlParameter("@ZaKolic", wKolic))

                .Parameters.Add(New SqlParameter("@CenaVrati", SqlDbType.Decimal))
                .Parameters("@CenaVrati").Direction = ParameterDirection.Output
                .Parameters("@CenaVrati").Scale = 4

                .ExecuteNonQuery()
                wVratiCena = ObjVoDec(cmd.Parameters("@CenaVrati").Value)
                wImaRez = True

            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        Return wImaRez
    End Function

End Class
