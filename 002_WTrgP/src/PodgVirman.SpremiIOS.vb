' Loads the selected partner's open items from the stored procedure sp_KartIOS_Komint into the
' list MojList, one row per document with its remaining debit and credit amounts. Rows are then
' marked with "+" in the plus column in three ways: by key in txtPlus, by the closing proposal in
' PredloziZatv, or up to a date in cmdOznDoDat_Click. The marked rows are read back either as
' StavkiIOS entries or as a "; "-joined reference string. The Enter handlers save the current
' filter values in bStKom, bStKD, bStKto and bStKto2, and the Validated handlers compare against
' them to clear the list when a filter changes. SpremiIOS has to fill the list before any marking
' or reading makes sense.
Imports WTrgP.ApstrDat
Imports WTrgP.ApstrKon
Imports System.Data.SqlClient

Partial Public Class PodgVirman
    Inherits PodgOpst

#Region "Varijabli"

#End Region

#Region "Active Components"
    ''' <summary>
    ''' The list that the whole file reads and edits; the code addresses its rows 1 through
    ''' BrojNaRedici and its cells by column name.
    ''' </summary>
    Private WithEvents MojList As NasLstEd
#End Region

#Region "Snimanje"

    ''' <summary>
    ''' Returns False without querying when no partner or no account is entered, and also on any
    ''' exception (after showing its message). bZatvoreno is set True first and is cleared only
    ''' after the list has been fully rebuilt.
    ''' </summary>
    Private Function SpremiIOS() As Boolean
        Dim SqlRedr As SqlDataReader
        Dim SqlCmd As New SqlCommand
        Dim bSnemiSamoZatvoreni, KoiFri As String
        Dim _datum As Date
        Dim bStavDolzi, bStavPobaruva As Decimal
        Dim bKupDob As String
        Dim bSifraOE, bSifraDok, bBrojDok, bSifraNal, DolziPobaruva As String
        Dim callsp As String = "sp_KartIOS_Komint"
        ' Fixed to "N", so the loop below takes the Dolzi/Pobaruva columns rather than the Dev_
        ' columns.
        bSnemiSamoZatvoreni = "N"
        bZatvoreno = True
        If txtSifra_kup.Text = "" Then
            Msg.Por("VnKomint") : Return False
        End If
        ' One account is enough; the empty one is sent as DBNull below.
        If txtKto.Text = "" AndAlso txtKto2.Text = "" Then
            Msg.Por("VnKto") : Return False

        End If
        Dim bOK As Boolean = False
        KoiFri = "N"
        ' Only "K" maps to @Sifra_Za "1"; "D", an empty value or anything else maps to "2".
        If txtKupDob.Text = "K" Then
            bKupDob = "1"
        Else
            bKupDob = "2"
        End If
        Try
            With SqlCmd
                .Connection = cn
                .CommandTimeout = 100
                .CommandType = CommandType.StoredProcedure
                .Parameters.Clear()
                .CommandText = callsp
                .Parameters.Add(New SqlParameter("@Sifra_Za", bKupDob))
                .Parameters.Add(New SqlParameter("@Sifra_Kup", txtSifra_kup.Text))
                .Parameters.Add(New SqlParameter("@KoiFri", KoiFri))
                ' The document date has only an upper bound from txtDatumDo; the remaining date
                ' bounds are sent as DBNull so they do not filter.
                .Parameters.Add(New SqlParameter("@Datum_Dok_Od", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Datum_Dok_Do", txtDatumDo.Value))
                .Parameters.Add(New SqlParameter("@Datum_Nal_Od", DBNull.Value))
                .Parameters.Add(New SqlParameter("@Datum_Nal_Do", DBNull.Value))
                ' IIf evaluates both arguments, but both are plain values here; an empty OE code
                ' is sent as DBNull.
                .Parameters.Add(New SqlParameter("@Sifra_OE", IIf(txtSifOE.Text = "", DBNull.Value, txtSifOE.Text)))
                If txtKto.Text = "" Then
                    .Parameters.Add(New SqlParameter("@Kto", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Kto", txtKto.Text))
                End If
                If txtKto2.Text = "" Then
                    .Parameters.Add(New SqlParameter("@Kto2", DBNull.Value))
                Else
                    .Parameters.Add(New SqlParameter("@Kto2", txtKto2.Text))
                End If
                .Parameters.Add(New SqlParameter("@Podred", "D"))
                SqlRedr = .ExecuteReader
            End With

            ' The old rows are removed before reading, so reloading replaces the list instead of
            ' appending to it.
            MojList.PocniCrtanje()
            MojList.BrisiLista()

            While SqlRedr.Read
                ' Each side's open amount is the amount minus what was paid on it; for example,
                ' Dolzi 1000 with Plateno_Dolzi 400 gives 600.
                If bSnemiSamoZatvoreni = "D" Then
                    bStavDolzi = Konv.ObjVoDec(SqlRedr("Dev_Dolzi")) - _
                                Konv.ObjVoDec(SqlRedr("Dev_Plat_Dolzi"))
                    bStavPobaruva = Konv.ObjVoDec(SqlRedr("Dev_Pobaruva")) - _
                                    Konv.ObjVoDec(SqlRedr("Dev_Plat_Pobar"))
                Else
                    bStavDolzi = Konv.ObjVoDec(SqlRedr("Dolzi")) - _
                                 Konv.ObjVoDec(SqlRedr("Plateno_Dolzi"))
                    bStavPobaruva = Konv.ObjVoDec(SqlRedr("Pobaruva")) - _
                                   Konv.ObjVoDec(SqlRedr("Plateno_Pobar"))
                End If
                _datum = Konv.ObjVoDate(SqlRedr("Datum_Dok"))
                bSifraOE = Konv.ObjVoStr(SqlRedr("Sifra_oe"))
                bSifraDok = Konv.ObjVoStr(SqlRedr("Sifra_Dok"))
                bBrojDok = Konv.ObjVoStr(SqlRedr("Broj_Dok"))
                bSifraNal = Konv.ObjVoStr(SqlRedr("Sifra_Nal"))
                ' A row whose open debit is zero is labelled "P", even when its credit is also
                ' zero.
                If bStavDolzi <> 0 Then DolziPobaruva = "D" Else DolziPobaruva = "P"

                ' The element order has to match the list's column layout: a blank mark cell; the
                ' number with the order as "n."; the OE/document key; the open total of both
                ' sides; the document date; the due date, which is the document date plus rok days
                ' (rok 30 gives 30 days later); the debit and credit; the D/P flag; then the raw
                ' key parts and AnID.
                Dim mojniz() As String = { _
                    " ", _
                    Konv.ObjVoStr(SqlRedr("BrojDok")).Trim & " " & _
                    "n." & bSifraNal, _
                    UnvFormat.OeDokBroj(bSifraOE, bSifraDok, bBrojDok), _
                    (bStavPobaruva + bStavDolzi).ToString(bIznosFormat), _
                    Format(_datum, "dd/MM/yyyy").ToString, _
                    Format(DateAdd(DateInterval.Day, Konv.ObjVoInt(SqlRedr("rok")), _
                                    _datum), "dd/MM/yyyy").ToString, _
                    bStavDolzi.ToString(bIznosFormat), _
                    bStavPobaruva.ToString(bIznosFormat), DolziPobaruva, bSifraOE, bSifraDok, bBrojDok, _
                    Konv.ObjVoStr(SqlRedr("AnID"))}

                'call sas lista dodavanje na red vo lista 

                MojList.DodajRedica(mojniz)
            End While
            ' The reader is closed before the trailing parameterless DodajRedica call and the
            ' closing drawing calls.
            SqlRedr.Close()
            MojList.DodajRedica()
            MojList.ZavrsiCrtanjeBezFokus()
            MojList.PocniBezFokus()

            ' Reached only after every row has been added, so bZatvoreno stays True after any
            ' failure.
            bZatvoreno = False
            bOK = True

        Catch ex As Exception
            ' SqlRedr is unassigned when ExecuteReader itself failed, so its Close can throw. That
            ' error is swallowed so the original message is still shown.
            Try
                SqlRedr.Close()
            Catch
            End Try
            MessageBox.Show(ex.Message)
            bOK = False
        End Try
        Return bOK
    End Function
#End Region

#Region "Predlog"
    ''' <summary>
    ''' Example: debit rows 500 and 300 with credit rows 200 and 400 give totals of 800 and 600. The
    ''' limit is 600 on the debit side. Debit row 1 is marked in full, and debit row 2 is cut to 100
    ''' and marked. Both credit rows are marked through the last branch.
    ''' </summary>
    Public Sub PredloziZatv()
        Dim bRedica As Integer
        Dim bDolzi, bPobaruva As Decimal
        Dim bPreliminarenIznos As Decimal = 0
        Dim bDolziPobaruva As String
        Dim bZatvorenIznos As Decimal
        ' The side with the smaller total is marked in full and its total is the limit for the
        ' other side; with equal totals the debit side is marked and the credit side is filled.
        For bRedica = 1 To MojList.BrojNaRedici
            ' bDolzi and bPobaruva first hold the column totals and are then reused for each row's
            ' values in the second loop.
            bDolzi += Konv.TxtVoDec(MojList.Pole("dolzi", bRedica))
            bPobaruva += Konv.TxtVoDec(MojList.Pole("pobaruva", bRedica))
        Next
        ' When both totals are zero, "D" is chosen with a limit of 0. Every nonzero credit amount
        ' is then set to 0, and nonzero debit rows are just marked.
        If bDolzi > bPobaruva Then bDolziPobaruva = "P" : bZatvorenIznos = bPobaruva Else bDolziPobaruva = "D" : bZatvorenIznos = bDolzi
        For bRedica = 1 To MojList.BrojNaRedici
            bDolzi = Konv.TxtVoDec(MojList.Pole("dolzi", bRedica))
            bPobaruva = Konv.TxtVoDec(MojList.Pole("pobaruva", bRedica))
            With MojList
                If bDolziPobaruva = "D" AndAlso bPobaruva <> 0 Then
                    ' Once the limit is used up, each remaining row on the limited side gets its
                    ' amount set to 0 and stays unmarked.
                    If bPreliminarenIznos >= bZatvorenIznos Then
                        .Stavi("pobaruva", bRedica, 0.ToString(bIznosFormat))
                    ElseIf bPreliminarenIznos + bPobaruva <= bZatvorenIznos Then
                        bPreliminarenIznos = bPreliminarenIznos + bPobaruva
                        .Stavi("plus", bRedica, "+")
                    Else
                        ' Only part of this row fits, so its amount is reduced to the remainder.
                        ' Setting bPreliminarenIznos to the limit makes all later rows fall into
                        ' the zeroing branch.
                        .Stavi("pobaruva", bRedica, (bZatvorenIznos - bPreliminarenIznos).ToString(bIznosFormat))
                        .Stavi("plus", bRedica, "+")
                        bPreliminarenIznos = bZatvorenIznos
                    End If
                ElseIf bDolziPobaruva = "P" AndAlso bDolzi <> 0 Then
                    If bPreliminarenIznos >= bZatvorenIznos Then
                        .Stavi("dolzi", bRedica, 0.ToString(bIznosFormat))
                    ElseIf bPreliminarenIznos + bDolzi <= bZatvorenIznos Then
                        bPreliminarenIznos = bPreliminarenIznos + bDolzi
                        .Stavi("plus", bRedica, "+")
                    Else
                        .Stavi("dolzi", bRedica, (bZatvorenIznos - bPreliminarenIznos).ToString(bIznosFormat))
                        .Stavi("plus", bRedica, "+")
                        bPreliminarenIznos = bZatvorenIznos
                    End If

                ElseIf bDolziPobaruva = "P" And bPobaruva <> 0 _
                    OrElse bDolziPobaruva = "D" AndAlso bDolzi <> 0 Then
                    .Stavi("plus", bRedica, "+")
                End If
            End With
        Next
        ' Called once after all the Stavi edits, as cmdOznDoDat_Click also does; focus then goes
        ' to txtPlus for manual correction.
        MojList.OsveziOdLista()
        Me.ActiveControl = txtPlus
        txtPlus.SelectAll()
    End Sub
#End Region

#Region "nov kod"
#Region "lista za centralno knizenje"

#Region "plusirani redici"
    ''' <summary>
    ''' Rejects the current row outright when it is a credit-type row ("P") that carries a debit
    ''' amount. Otherwise the debit is checked against the open amount.
    ''' </summary>
    Private Function DolziZaZatvProv() As Boolean
        If txtDP.Text = "P" And Konv.TxtVoDec(txtDolzi.Text) <> 0 Then Return False
        Dim OtvIznos As Decimal = Konv.TxtVoDec(txtOtvIznos.Text)
        Dim TekIzn As Decimal = Konv.TxtVoDec(txtDolzi.Text)
        Return IznZaProv(OtvIznos, TekIzn)
    End Function
    Private Function PobarZaZatvProv() As Boolean
        If txtDP.Text = "D" And Konv.TxtVoDec(txtPobaruva.Text) <> 0 Then Return False
        Dim OtvIznos As Decimal = Konv.TxtVoDec(txtOtvIznos.Text)
        Dim TekIzn As Decimal = Konv.TxtVoDec(txtPobaruva.Text)
        Return IznZaProv(OtvIznos, TekIzn)
    End Function
    ''' <summary>
    ''' VB's And binds tighter than Or, so the amounts are rejected when their signs are opposite,
    ''' for example open -100 against current 50. They are also rejected when the current amount is
    ''' larger in magnitude, for example 150 against 100. A current amount of 0 passes both checks.
    ''' A rejection writes its message to the first status panel; a pass marks the row.
    ''' </summary>
    Private Function IznZaProv(ByVal OtvIznos As Decimal, ByVal TekIzn As Decimal) As Boolean
        If OtvIznos < 0 And TekIzn > 0 Or OtvIznos > 0 And TekIzn < 0 Then
            oForm.staPrv.Panels(0).Text = resTek.GetStrRob("neokznak") : Return False
        End If
        If Math.Abs(TekIzn) > Math.Abs(OtvIznos) Then
            oForm.staPrv.Panels(0).Text = resTek.GetStrRob("nemozepov") : Return False
        End If
        txtPlus.Text = "+" : Return True
    End Function

    ''' <summary>
    ''' The keys "+", "." and space mark the row only when the partner type allows it: "D" with a
    ''' positive credit, or "K" with a positive debit. Otherwise the key is swallowed and the list
    ''' moves to the next row unmarked.
    ''' </summary>
    Private Sub txtPlus_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) _
    Handles txtPlus.KeyPress
        Dim Sim As String = e.KeyChar
        If Sim = "+" Or Sim = "." Or Sim = " " Then
            Dim dolzi As Decimal = Konv.TxtVoDec(txtDolzi.Text)
            Dim pobar As Decimal = Konv.TxtVoDec(txtPobaruva.Text)
            If txtKupDob.Text = "D" AndAlso pobar > 0 OrElse txtKupDob.Text = "K" AndAlso dolzi > 0 Then
                txtPlus.Text = "+"
            Else
                e.Handled = True : MojList.OdiVoNarednaRedica() : Exit Sub
            End If

            ' When the row has no amount entered on either side, the full open amount is copied
            ' into the side named by txtDP. Marking such a row therefore closes it completely.
            If dolzi = 0 And pobar = 0 Then
                'od lista za centralno 
                If txtDP.Text = "D" Then
                    txtDolzi.Text = txtOtvIznos.Text
                Else
                    txtPobaruva.Text = txtOtvIznos.Text
                End If
            End If
            ' Handled stops the typed character from being inserted, because the mark text is set
            ' explicitly.
            e.Handled = True : MojList.OdiVoNarednaRedica()

        ElseIf Sim = "-" Then
            ' "-" clears the mark to a space. Any other key falls through unhandled.
            txtPlus.Text = " " : e.Handled = True : MojList.OdiVoNarednaRedica()
        End If

    End Sub
#End Region
#End Region
#End Region

#Region " Kartica od IOS"
    ''' <summary>
    ''' The totals are shown through PrikSumi(True) only when loading succeeded; focus goes to
    ''' txtPlus either way.
    ''' </summary>
    Private Sub cmdRaspr_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles cmdRaspr.Click
        Dim SiSe As Boolean = True
        Dim OK As Boolean = True
        OK = SpremiIOS()
        If OK = SiSe Then
            PrikSumi(True)
        End If
        Me.ActiveControl = txtPlus
    End Sub

#Region "DajPodatociIOS"

    ''' <summary>
    ''' Collects the marked rows whose amount on the side that matters for the partner type is
    ''' positive. PopR starts at -1, so the first row lands at index 0. When no row qualifies, the
    ''' array passed in is left as it was. The function always returns True.
    ''' </summary>
    Private Function DajStavkiIOS(ByRef sStavkiIOS() As StavkiIOS) As Boolean
        Dim dDolziPom, dPobaruvaPom As Decimal
        Dim PopR As Integer = -1
        For j As Integer = 1 To MojList.BrojNaRedici
            dDolziPom = Konv.TxtVoDec(MojList.Pole("dolzi", j))
            dPobaruvaPom = Konv.TxtVoDec(MojList.Pole("pobaruva", j))
            If txtKupDob.Text = "D" AndAlso dPobaruvaPom > 0 OrElse _
               txtKupDob.Text = "K" AndAlso dDolziPom > 0 Then
                If MojList.Pole("plus", j) = "+" Then
                    PopR = PopR + 1
                    ' ReDim Preserve grows the array by one element for each qualifying row,
                    ' keeping the earlier entries.
                    ReDim Preserve sStavkiIOS(PopR)
                    sStavkiIOS(PopR).dDolzi = dDolziPom
                    sStavkiIOS(PopR).dPobaruva = dPobaruvaPom

                    ' For "D" the row's document reference goes to sPovPrim and txtPovik_IOS goes
                    ' to sPovNal; for any other type the two are swapped. IOSVirmOeSifBr = "D"
                    ' picks the oedokbroj column, and any other value picks brojdok.
                    If txtKupDob.Text = "D" Then
                        If IOSVirmOeSifBr = "D" Then
                            sStavkiIOS(PopR).sPovPrim = Konv.ObjVoStr(MojList.Pole("oedokbroj", j))
                            sStavkiIOS(PopR).sPovNal = txtPovik_IOS.Text.Trim
                        Else
                            sStavkiIOS(PopR).sPovPrim = Konv.ObjVoStr(MojList.Pole("brojdok", j))
                            sStavkiIOS(PopR).sPovNal = txtPovik_IOS.Text.Trim
                        End If
                    Else
                        If IOSVirmOeSifBr = "D" Then
                            sStavkiIOS(PopR).sPovNal = Konv.ObjVoStr(MojList.Pole("oedokbroj", j))
                            sStavkiIOS(PopR).sPovPrim = txtPovik_IOS.Text.Trim
                        Else
                            sStavkiIOS(PopR).sPovNal = Konv.ObjVoStr(MojList.Pole("brojdok", j))
                            sStavkiIOS(PopR).sPovPrim = txtPovik_IOS.Text.Trim
                        End If
                    End If
                End If
            End If
        Next j
        Return True
    End Function
    ''' <summary>
    ''' Unlike DajStavkiIOS, the only filter here is the mark, not the partner type or the amount.
    ''' Blank references are skipped, so marked refs "A1", "" and "B2" give "A1; B2", and no marked
    ''' rows give "".
    ''' </summary>
    Private Function DajPovIOS() As String
        Dim iRed As Integer
        Dim bOEDokBr As String
        Dim bPovIOS As String
        bPovIOS = ""
        For iRed = 1 To MojList.BrojNaRedici
            If MojList.Pole("plus", iRed) = "+" Then
                If IOSVirmOeSifBr = "D" Then
                    bOEDokBr = Konv.ObjVoStr(MojList.Pole("oedokbroj", iRed)).Trim
                Else
                    bOEDokBr = Konv.ObjVoStr(MojList.Pole("brojdok", iRed)).Trim
                End If
                If bOEDokBr <> "" Then
                    If bPovIOS <> "" Then
                        bPovIOS = bPovIOS & "; " & bOEDokBr
                    Else
                        bPovIOS = bOEDokBr
                    End If
                End If
            End If
        Next iRed
        Return bPovIOS
    End Function

#End Region



    ''' <summary>
    ''' The saved values are trimmed, but the Validated handlers compare them against untrimmed
    ''' text. A value with surrounding spaces therefore counts as changed.
    ''' </summary>
    Private Sub txtSifra_kup_Enter(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles txtSifra_kup.Enter
        bStKom = txtSifra_kup.Text.Trim
    End Sub

    Private Sub txtKupDob_Enter(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles txtKupDob.Enter
        bStKD = txtKupDob.Text.Trim
    End Sub

    Private Sub txtKto_Enter(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles txtKto.Enter
        bStKto = txtKto.Text.Trim
    End Sub



    Private Sub txtKto2_Enter(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles txtKto2.Enter
        bStKto2 = txtKto2.Text.Trim
    End Sub



    ''' <summary>
    ''' Clears the list when txtKto2 changed from a non-empty saved value, or when txtKto no longer
    ''' equals its saved value. Going from an empty txtKto2 to a value does not trigger the first
    ''' clause.
    ''' </summary>
    Private Sub txtKto2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles txtKto2.Validated
        If bStKto2 <> "" AndAlso bStKto2 <> txtKto2.Text OrElse _
           (bStKto <> txtKto.Text) Then
            MojList.BrisiLista()
        End If
    End Sub

    ''' <summary>
    ''' The same rule with the roles of the two account fields swapped.
    ''' </summary>
    Private Sub txtKto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles txtKto.Validated
        If (bStKto <> "" AndAlso bStKto <> txtKto.Text) OrElse _
           (bStKto2 <> txtKto2.Text) Then
            MojList.BrisiLista()
        End If
    End Sub

    ''' <summary>
    ''' Clears the list only on a change from a non-empty saved type. The two labels are swapped
    ''' between the payer and recipient captions depending on whether the type is "D".
    ''' </summary>
    Private Sub txtKupDob_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles txtKupDob.Validated
        If bStKD <> "" And bStKD <> txtKupDob.Text Then
            MojList.BrisiLista()
        End If

        If txtKupDob.Text = "D" Then
            lblNalIOS.Text = resTek.GetStrRob("p-nalogodavac")
            lblSifra_kup.Text = resTek.GetStrRob("p-primac")
        Else
            lblNalIOS.Text = resTek.GetStrRob("p-primac")
            lblSifra_kup.Text = resTek.GetStrRob("p-nalogodavac")
        End If
    End Sub


    ''' <summary>
    ''' The OE code and the group OE code exclude each other: entering one clears the other.
    ''' </summary>
    Private Sub txtSifOE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles txtSifOE.Validated
        If txtSifOE.Text <> "" Then txtSifGOe.Text = ""
    End Sub

    Private Sub txtSifGOE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles txtSifGOe.Validated
        If txtSifGOe.Text <> "" Then txtSifOE.Text = ""
    End Sub

    ''' <summary>
    ''' Rows are taken in list order. Rows with a blank oedokbroj, such as the trailing empty row,
    ''' are skipped. The loop stops at the first row dated after txtOznDoDat, so later rows are
    ''' never examined and the cutoff is exact only when the list is in date order.
    ''' </summary>
    Private Sub cmdOznDoDat_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles cmdOznDoDat.Click
        Dim bDatDok As Date
        Dim bDolzi, bPobaruva As Decimal
        For Red As Integer = 1 To MojList.BrojNaRedici
            If MojList.Pole("oedokbroj", Red).Trim = "" Then _
            Continue For
            bDatDok = Konv.TxtVoDate(MojList.Pole("datum", Red))
            If bDatDok > txtOznDoDat.Value Then Exit For
            MojList.Stavi("plus", Red, "+")
            bDolzi = Konv.TxtVoDec(MojList.Pole("dolzi", Red))
            bPobaruva = Konv.TxtVoDec(MojList.Pole("pobaruva", Red))
            ' Follows the same rule as txtPlus_KeyPress: a row with no amount on either side gets
            ' its open amount on the side given by dp.
            If bDolzi = 0 And bPobaruva = 0 Then
                If MojList.Pole("dp", Red) = "D" Then
                    MojList.Stavi("dolzi", Red, MojList.Pole("otviznos", Red))
                Else
                    MojList.Stavi("pobaruva", Red, MojList.Pole("otviznos", Red))
                End If
            End If
        Next
        MojList.OsveziOdLista()
        PrikSumi(False)
    End Sub

    ''' <summary>
    ''' Clears only the mark column; amounts that earlier steps cut or zeroed keep their edited
    ''' values.
    ''' </summary>
    Private Sub Deplusiraj()
        For red As Integer = 1 To MojList.BrojNaRedici
            MojList.Stavi("plus", red, "")
        Next
    End Sub

    ''' <summary>
    ''' When KomBanSif is not "D", the partner is loaded through BazaKomint and its two banks become
    ''' the option captions. The second option is selected only when the first bank is empty and the
    ''' second is not. sPBanka1 and sPBanka2 are shared with txtIPrimac_Validated, so whichever
    ''' field was validated last sets them.
    ''' </summary>
    Private Sub txtINalog_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles txtINalog.Validated
        If KomBanSif <> "D" Then
            Dim Objekt As New BazaKomint
            Dim Greski As Greski
            If Objekt.Podigni(txtINalog.Text, PodigniOpcii.Postoecki, Greski) Then
                sPBanka1 = Objekt.Banka
                sPBanka2 = Objekt.Banka2

                optBanNalIzv1.Text = sPBanka1
                optBanNalIzv2.Text = sPBanka2

                If sPBanka1 = "" And sPBanka2 <> "" Then
                    optBanNalIzv2.Checked = True
                Else
                    optBanNalIzv1.Checked = True
                End If

            End If
        Else


            ' bNIzvBeseBan holds the code whose banks were last loaded, so revalidating the same
            ' code does nothing. It is reset before reloading, so an empty code leaves an empty
            ' list and no remembered code.
            Dim BrPP As String = txtINalog.Text
            If bNIzvBeseBan = BrPP Then Exit Sub
            lstBanNalIzv.BrisiCelaLista()
            bNIzvBeseBan = ""
            If BrPP <> "" Then
                UnvKomBanki.KomObjZemi(BrPP, lstBanNalIzv)
                bNIzvBeseBan = txtINalog.Text

            End If
        End If
    End Sub
    ''' <summary>
    ''' Mirrors txtINalog_Validated for the recipient side, using lstBanKupIzv and bPIzvBeseBan.
    ''' </summary>
    Private Sub txtIPrimac_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles txtIPrimac.Validated
        If KomBanSif <> "D" Then
            Dim Objekt As New BazaKomint
            Dim Greski As Greski
            If Objekt.Podigni(txtIPrimac.Text, PodigniOpcii.Postoecki, Greski) Then


                sPBanka1 = Objekt.Banka
                sPBanka2 = Objekt.Banka2

                optBanKupIzv1.Text = sPBanka1
                optBanKupIzv2.Text = sPBanka2

                If sPBanka1 = "" And sPBanka2 <> "" Then
                    optBanKupIzv2.Checked = True
                Else
                    optBanKupIzv1.Checked = True
                End If

            End If

        Else
            Dim BrPP As String = txtIPrimac.Text
            If bPIzvBeseBan = BrPP Then Exit Sub
            lstBanKupIzv.BrisiCelaLista()
            bPIzvBeseBan = ""
            If BrPP <> "" Then
                UnvKomBanki.KomObjZemi(BrPP, lstBanKupIzv)
                bPIzvBeseBan = txtIPrimac.Text

            End If
        End If
    End Sub

    Private Sub cmdExportKom_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles cmdExportKom.Click

        Dim sqlcmd As New SqlClient.SqlCommand
        Dim lstring As String
        Dim zbirnopokom As String = "D"
        If optGrZbKomint.Checked = False Then zbirnopokom = "N"
        With sqlcmd
            .Connection = cn
            Try
                .CommandType = CommandType.Text
                ' Any error from dropping the global temporary table, such as the table not
                ' existing, is ignored so the export still runs.
                .CommandText = "DROP TABLE ##TmpKOM"
                .ExecuteNonQuery()
            Catch
            End Try
            Try
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ExpVirKom"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Datum_od", txtDatDokOd.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", txtDatDokDo.Value))
                .Parameters.Add(New SqlParameter("@ZbirnoPoKom", zbirnopokom))
                .ExecuteNonQuery()

                ' bcp runs as a separate process with its own connection, which is why a ## global
                ' temporary table is used. -c writes character data and -C850 sets code page 850.
                ' The output file goes under PatekaRaskn.
                lstring = "bcp " & "##TmpKOM" & " out " & _
                       """" & PatekaRaskn & "NalKomerc" & ".txt""" & " -c -C850 -S""" & _
                       ImeNaSQLServerot & """ -U""" & ImeNaUserot & """ -P""" & Passwordot & """"
                ' Shell waits for bcp to finish before the message is shown, because the Wait
                ' argument is True.
                Shell(lstring, AppWinStyle.MinimizedNoFocus, True)
                MessageBox.Show("FORMIRAN E FILE " & PatekaRaskn & "NalKomerc" & ".txt")
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End With



    End Sub

    ''' <summary>
    ''' Follows the same steps as cmdExportKom_Click with the table ##TmpTUT, the procedure
    ''' sp_ExpVirTut and the output file NalTutunska.txt.
    ''' </summary>
    Private Sub cmdExportTut_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles cmdExportTut.Click

        Dim sqlcmd As New SqlClient.SqlCommand
        Dim lstring As String
        Dim zbirnopokom As String = "D"
        If optGrZbKomint.Checked = False Then zbirnopokom = "N"
        With sqlcmd
            .Connection = cn
            Try
                .CommandType = CommandType.Text
                .CommandText = "DROP TABLE ##TmpTUT"
                .ExecuteNonQuery()
            Catch
            End Try
            Try
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_ExpVirTut"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Datum_od", txtDatDokOd.Value))
                .Parameters.Add(New SqlParameter("@Datum_Do", txtDatDokDo.Value))
                .Parameters.Add(New SqlParameter("@ZbirnoPoKom", zbirnopokom))
                .ExecuteNonQuery()

                lstring = "bcp " & "##TmpTUT" & " out " & _
                       """" & PatekaRaskn & "NalTutunska" & ".txt""" & " -c -C850 -S""" & _
                       ImeNaSQLServerot & """ -U""" & ImeNaUserot & """ -P""" & Passwordot & """"
                Shell(lstring, AppWinStyle.MinimizedNoFocus, True)
                MessageBox.Show("FORMIRAN E FILE " & PatekaRaskn & "NalTutunska" & ".txt")
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try
        End With

    End Sub

#End Region
End Class
