' Moves reference data between the local SQL Server database and a remote web service
' (WebRefSrv.wTrgSrv), showing progress on the form's bars and labels. VnesiKDrugo3, VnesiKDrugo4
' and VnesiKDrugo5 pull one lookup table from the service with ZemiPodelbi and save each row
' locally through a Baza object. PratiArtikli, PratiKomint and PratiKObjekti go the other way:
' they read pending rows through stored procedures and send them in one service call. They then
' walk the service's result table, logging rows with status "N" through DodajProblemi and marking
' every other row as sent through OznaciPrateniMatic. PratiSitePodSifr sends a fixed list of
' tables one by one through Prati1PodSifr, and DaliArtPrati checks whether article transfer is
' configured. All SQL runs on the shared connection cn, with the source object taken from
' TekParam.ImeOvojObj, the target from txtOznDrugObj and the day count from txtBrDena.
Partial Public Class PrefCentrala
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Pairs a code with a name as two plain strings.
    ''' </summary>
    Public Structure ProstSifr
        Dim Sifra As String
        Dim Ime As String
    End Structure

    Private Enum RezultatiPrefrlanje As Integer
        Neuspeh = 0
        NemaNisto = 1
        Gotovo = 2
        FatalnaGreska = 3
    End Enum


    ''' <summary>
    ''' Pulls the KDrugo3 rows from the service and saves them one at a time, returning True only if
    ''' the download worked and every Zacuvaj call succeeded.
    ''' </summary>
    Private Function VnesiKDrugo3() As Boolean
        Dim drDat2 As DateTime
        Dim sEx As String
        Dim i As Integer
        Dim j As Integer
        Dim brZap As Integer
        Dim j1 As Integer
        Dim bAz As BazaKDrugo3
        Dim sIme As String
        Dim bPostoi As Boolean
        Dim tRed As Integer = 0
        Dim rGreska As Greski

        ' One BazaKDrugo3 instance serves every row: each pass calls Podigni with that row's code,
        ' then sets Ime and calls Zacuvaj on the same object.
        bAz = New BazaKDrugo3
        Dim s3K As String

        VnesiKDrugo3 = False

        Dim dsKDrugo3 As New DataSet

        ' The text box value is only the second argument to ZemiPodelbi; brZap is later reused to
        ' hold the row count.
        brZap = Konv.TxtVoInt(txtBrDena.Text)


        Try
            Dim proxy As New WebRefSrv.wTrgSrv
            ' A False result or any exception from the proxy shows a message and returns False
            ' before any local row is touched.
            If Not proxy.ZemiPodelbi("KDrugo3", brZap, dsKDrugo3) Then
                MessageBox.Show("NE DOBIV PODELBA3")
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        ' brZap now holds the downloaded row count, so with 40 rows the label reads "1/40" after
        ' the first save and "40/40" at the end.
        brZap = dsKDrugo3.Tables(0).Rows.Count
        stsDrZaKom.Maximum = brZap
        stsDrZaKom.Value = 0

        Try
            With dsKDrugo3.Tables(0)
                For i = 0 To .Rows.Count - 1
                    tRed = tRed + 1
                    s3K = .Rows(i)("Sifra_3K").ToString
                    lblTekRazl.Text = "pod.3 " & s3K
                    ' DoEvents lets the label and the progress bar repaint during a long loop, and
                    ' it also processes any user input queued meanwhile.
                    System.Windows.Forms.Application.DoEvents()

                    If bAz.Podigni(s3K, PodigniOpcii.PostoiNepostoi, rGreska) Then
                        bPostoi = True
                    Else
                        bPostoi = False
                    End If

                    bAz.Ime = Konv.ObjVoStr(.Rows(i)("Ime_3K"))

                    ' A failed save returns False right away and shows no message; rows saved
                    ' before it stay saved.
                    If Not bAz.Zacuvaj(rGreska) Then
                        Return False
                    End If
                    stsDrZaKom.Value = i + 1
                    lblstsDrZaKom.Text = (i + 1).ToString & "/" & brZap.ToString
                Next
                ' Set only after the loop ends, so an empty table still counts as success.
                VnesiKDrugo3 = True
            End With
        Catch ex As Exception
            ' Any exception in the loop, such as a missing Sifra_3K or Ime_3K column, shows its
            ' text and returns False.
            VnesiKDrugo3 = False
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as VnesiKDrugo3 for KDrugo4, reading the Sifra_4K and Ime_4K columns; it shares
    ''' stsDrZaKom and its label, so each run resets the bar to zero.
    ''' </summary>
    Private Function VnesiKDrugo4() As Boolean
        Dim drDat2 As DateTime
        Dim sEx As String
        Dim i As Integer
        Dim j As Integer
        Dim brZap As Integer
        Dim j1 As Integer
        Dim bAz As BazaKDrugo4
        Dim sIme As String
        Dim bPostoi As Boolean
        Dim tRed As Integer = 0
        Dim rGreska As Greski

        bAz = New BazaKDrugo4

        Dim s4K As String
        VnesiKDrugo4 = False

        Dim dsKDrugo4 As New DataSet

        brZap = Konv.TxtVoInt(txtBrDena.Text)


        Try
            Dim proxy As New WebRefSrv.wTrgSrv
            If Not proxy.ZemiPodelbi("KDrugo4", brZap, dsKDrugo4) Then
                MessageBox.Show("NE DOBIV PODELBA4")
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        brZap = dsKDrugo4.Tables(0).Rows.Count
        stsDrZaKom.Maximum = brZap
        stsDrZaKom.Value = 0

        Try
            With dsKDrugo4.Tables(0)
                For i = 0 To .Rows.Count - 1
                    tRed = tRed + 1
                    s4K = .Rows(i)("Sifra_4K").ToString
                    lblTekRazl.Text = "pod.4 " & s4K
                    System.Windows.Forms.Application.DoEvents()

                    If bAz.Podigni(s4K, PodigniOpcii.PostoiNepostoi, rGreska) Then
                        bPostoi = True
                    Else
                        bPostoi = False
                    End If

                    bAz.Ime = Konv.ObjVoStr(.Rows(i)("Ime_4K"))

                    If Not bAz.Zacuvaj(rGreska) Then
                        Return False
                    End If
                    stsDrZaKom.Value = i + 1
                    lblstsDrZaKom.Text = (i + 1).ToString & "/" & brZap.ToString
                Next
                VnesiKDrugo4 = True
            End With
        Catch ex As Exception
            VnesiKDrugo4 = False
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as VnesiKDrugo3 for KDrugo5, reading the Sifra_5K and Ime_5K columns and sharing
    ''' the same progress bar and labels.
    ''' </summary>
    Private Function VnesiKDrugo5() As Boolean
        Dim drDat2 As DateTime
        Dim sEx As String
        Dim i As Integer
        Dim j As Integer
        Dim brZap As Integer
        Dim j1 As Integer
        Dim bAz As BazaKDrugo5
        Dim sIme As String
        Dim bPostoi As Boolean
        Dim tRed As Integer = 0
        Dim rGreska As Greski

        bAz = New BazaKDrugo5

        Dim s5K As String
        VnesiKDrugo5 = False

        Dim dsKDrugo5 As New DataSet

        brZap = Konv.TxtVoInt(txtBrDena.Text)


        Try
            Dim proxy As New WebRefSrv.wTrgSrv
            If Not proxy.ZemiPodelbi("KDrugo5", brZap, dsKDrugo5) Then
                MessageBox.Show("NE DOBIV PODELBA5")
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        brZap = dsKDrugo5.Tables(0).Rows.Count
        stsDrZaKom.Maximum = brZap
        stsDrZaKom.Value = 0

        Try
            With dsKDrugo5.Tables(0)
                For i = 0 To .Rows.Count - 1
                    tRed = tRed + 1
                    s5K = .Rows(i)("Sifra_5K").ToString
                    lblTekRazl.Text = "pod.5 " & s5K
                    System.Windows.Forms.Application.DoEvents()

                    If bAz.Podigni(s5K, PodigniOpcii.PostoiNepostoi, rGreska) Then
                        bPostoi = True
                    Else
                        bPostoi = False
                    End If

                    bAz.Ime = Konv.ObjVoStr(.Rows(i)("Ime_5K"))

                    If Not bAz.Zacuvaj(rGreska) Then
                        Return False
                    End If
                    stsDrZaKom.Value = i + 1
                    lblstsDrZaKom.Text = (i + 1).ToString & "/" & brZap.ToString
                Next
                VnesiKDrugo5 = True
            End With
        Catch ex As Exception
            VnesiKDrugo5 = False
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Formats a date as month/day/year, with month and day padded to two digits: month 3 and day 5
    ''' give "03/05/" followed by the year.
    ''' </summary>
    Private Function VoSqlDatMe(ByVal dDatum As DateTime) As String
        Dim str1 As String
        Dim str As String

        str1 = CStr(Month(dDatum))
        ' Month returns 1 to 12, so only values below 10 need the leading zero.
        If Len(str1) = 1 Then
            str1 = "0" & str1
        End If
        str = str1 & "/"
        str1 = CStr(DateAndTime.Day(dDatum))
        If Len(str1) = 1 Then
            str1 = "0" & str1
        End If
        str = str & str1 & "/"
        str1 = CStr(Year(dDatum))
        str = str & str1
        VoSqlDatMe = str
    End Function


    ''' <summary>
    ''' Turns Enter into Tab for the listed input control types, so Enter moves focus to the next
    ''' field. It sees keys typed in child controls only when the form's KeyPreview is on.
    ''' </summary>
    Private Sub Preview_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Every key other than Enter passes through untouched.
        If e.KeyChar <> Microsoft.VisualBasic.ChrW(Keys.Return) Then Exit Sub

        With Me.ActiveControl
            Dim sTipTxt As String
            Dim bIspratiFokus As Boolean
            bIspratiFokus = False


            ' The match uses the exact runtime class name and is case-sensitive, so a subclass
            ' with a different name is not covered.
            sTipTxt = .GetType.Name
            Select Case sTipTxt
                Case "TextBox"
                    bIspratiFokus = True
                Case "NumTextBox"
                    bIspratiFokus = True
                Case "TugaSifra"
                    bIspratiFokus = True
                Case "StrTextBox"
                    bIspratiFokus = True
                Case "Kluc"
                    bIspratiFokus = True
                Case "OpstTextBox"
                    bIspratiFokus = True
                Case "DatumTextBox"
                    bIspratiFokus = True
                Case "OpstRadioButton"
                    bIspratiFokus = True
                Case "OpstCheckBox"
                    bIspratiFokus = True
                Case "OpstChkListBox"
                    bIspratiFokus = True
                Case "OpstComboBox"
                    bIspratiFokus = True
                Case "OpstSifComboBox"
                    bIspratiFokus = True
                Case "OpstSifListBox"
                    bIspratiFokus = True
                Case "BarTextBox"
                    bIspratiFokus = True
            End Select

            If bIspratiFokus Then
                Dim bPostoiOpcija As Boolean
                bPostoiOpcija = False
                ' TugaSifra and Kluc keep their own Enter handling while PocnaBarKod is True, and
                ' there the key is left alone.
                Select Case sTipTxt
                    Case "TugaSifra"
                        If CType(Me.ActiveControl, TugaSifra).PocnaBarKod Then
                            bPostoiOpcija = True
                        End If
                    Case "Kluc"
                        If CType(Me.ActiveControl, Kluc).PocnaBarKod Then
                            bPostoiOpcija = True
                        End If
                End Select
                If Not bPostoiOpcija Then
                    ' SendKeys moves focus with a Tab, and Handled stops the Enter character from
                    ' reaching the control.
                    SendKeys.Send(vbTab)
                    e.Handled = True
                End If
            End If
        End With

    End Sub


    ''' <summary>
    ''' Sends articles and their barcodes pending for the target object in one PratiArt call, then
    ''' marks or logs each result row. It returns the service's result, or False if an exception
    ''' came before the call.
    ''' </summary>
    Private Function PratiArtikli() As Boolean
        Dim sqlCom As New SqlClient.SqlCommand
        Dim sqlDaAr As New SqlClient.SqlDataAdapter
        Dim sqlDaBn As New SqlClient.SqlDataAdapter
        Dim dsArtikli As New DataSet
        Dim dsBkodovi As New DataSet
        Dim dsRez As New DataSet
        Dim tRed As Integer
        Dim sEx As String
        Dim bEx As Boolean
        Dim sb As System.Text.StringBuilder
        Dim sOpis As String
        Dim sStatus As String
        Dim sBrDok As String
        Dim Nepreneseni As Integer
        Dim Preneseni As Integer
        Dim sGreskaInt As String

        Nepreneseni = 0
        Preneseni = 0
        PratiArtikli = False
        sGreskaInt = ""

        Try
            With sqlCom
                .Connection = cn
                ' The timeout is in seconds, so a slow procedure has 500 seconds before the
                ' command fails.
                .CommandTimeout = 500
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajArtikliZaPrenos"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@ObjIzvor", TekParam.ImeOvojObj))
                .Parameters.Add(New SqlClient.SqlParameter("@ObjZaPrenos", txtOznDrugObj.Text))
                .ExecuteNonQuery()
            End With
            sqlDaAr.SelectCommand = sqlCom
            sqlDaAr.Fill(dsArtikli)
            lblStatus.Text = "Spremeni " & dsArtikli.Tables(0).Rows.Count & " artikli"
            stsKatArt.Maximum = dsArtikli.Tables(0).Rows.Count
            stsKatArt.Value = 0
            System.Windows.Forms.Application.DoEvents()

            ' The same command object is reused; only the procedure name and parameters change,
            ' while the connection, type and timeout carry over.
            With sqlCom
                .CommandText = "sp_DajBarKodoviZaPrenos"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@ObjIzvor", TekParam.ImeOvojObj))
                .Parameters.Add(New SqlClient.SqlParameter("@ObjZaPrenos", txtOznDrugObj.Text))
                .ExecuteNonQuery()
            End With
            sqlDaBn.SelectCommand = sqlCom
            sqlDaBn.Fill(dsBkodovi)

            Dim proxy As New WebRefSrv.wTrgSrv
            ' A web proxy's Timeout is in milliseconds, so 200000 allows 200 seconds for the
            ' upload.
            proxy.Timeout = 200000
            ' Whatever sGreskaInt holds after this call is passed as @KojObj when each sent row is
            ' marked.
            bEx = proxy.PratiArt(dsArtikli, dsBkodovi, dsRez, sGreskaInt)

            lblTekArt.BackColor = Color.AntiqueWhite
            ' The service must return at least one table; if it does not, the resulting exception
            ' lands in the Catch below.
            With dsRez.Tables(0)
                For tRed = 0 To .Rows.Count - 1

                    sStatus = Konv.ObjVoStr(.Rows(tRed)("Status"))

                    sBrDok = Konv.ObjVoStr(.Rows(tRed)("Broj_Dok"))
                    sOpis = Konv.ObjVoStr(.Rows(tRed)("Opis"))
                    lblTekArt.Text = sBrDok
                    System.Windows.Forms.Application.DoEvents()

                    ' Only an exact "N" counts as not sent; any other status, including an empty
                    ' one, is marked as sent.
                    If sStatus = "N" Then
                        Nepreneseni = Nepreneseni + 1
                        DodajProblemi("", "art.", sBrDok, "", sStatus, sOpis)
                    Else
                        ' Rows are marked one by one, so an exception partway through leaves the
                        ' earlier rows already marked.
                        OznaciPrateniMatic(sBrDok, sGreskaInt, "katart")
                        Preneseni = Preneseni + 1
                    End If

                    stsKatArt.Value = tRed + 1
                    System.Windows.Forms.Application.DoEvents()
                Next
            End With
        Catch ex As Exception
            ' The error is only shown; the function still returns whatever bEx held.
            MessageBox.Show(ex.Message)
        End Try

        Return bEx
    End Function

    ''' <summary>
    ''' Marks one code as sent by running the stored procedure chosen by KojSifr. The callers here
    ''' pass only "katart", "komint" or "kobjekti". There is no Try block, so errors rise to the
    ''' caller's handler and end its loop.
    ''' </summary>
    Private Sub OznaciPrateniMatic(ByVal Sifra As String, ByVal KadeEPrenesen As String, ByVal KojSifr As String)
        Dim sqlCom As New SqlClient.SqlCommand

        With sqlCom
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            If KojSifr = "katart" Then
                .CommandText = "sp_OznPrateniArt"
            ElseIf KojSifr = "komint" Then
                .CommandText = "sp_OznPrateniKomint"
            ElseIf KojSifr = "kobjekti" Then
                .CommandText = "sp_OznPrateniKObjekti"
            End If
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", Sifra))
            .Parameters.Add(New SqlClient.SqlParameter("@KojObj", KadeEPrenesen))
            .ExecuteNonQuery()
        End With

    End Sub


    ''' <summary>
    ''' Same pattern as PratiArtikli for komintenti: one pending dataset is sent through
    ''' PratiKomint. Failed rows are logged with "kom." and the others are marked with "komint".
    ''' </summary>
    Private Function PratiKomint() As Boolean
        Dim sqlCom As New SqlClient.SqlCommand
        Dim sqlDaKom As New SqlClient.SqlDataAdapter
        Dim dsKomint As New DataSet
        Dim dsRez As New DataSet
        Dim tRed As Integer
        Dim sEx As String
        Dim bEx As Boolean
        Dim sOpis As String
        Dim sStatus As String
        Dim sBrDok As String
        Dim Nepreneseni As Integer
        Dim Preneseni As Integer
        Dim sGreskaInt As String

        Nepreneseni = 0
        Preneseni = 0
        PratiKomint = False
        sGreskaInt = ""

        Try
            With sqlCom
                .Connection = cn
                .CommandTimeout = 500
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajKomintZaPrenos"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@ObjIzvor", TekParam.ImeOvojObj))
                .Parameters.Add(New SqlClient.SqlParameter("@ObjZaPrenos", txtOznDrugObj.Text))
                .ExecuteNonQuery()
            End With
            sqlDaKom.SelectCommand = sqlCom
            sqlDaKom.Fill(dsKomint)

            lblStatus.Text = "Spremeni " & dsKomint.Tables(0).Rows.Count & " komintenti"
            stsKomint.Maximum = dsKomint.Tables(0).Rows.Count
            stsKomint.Value = 0
            System.Windows.Forms.Application.DoEvents()


            Dim proxy As New WebRefSrv.wTrgSrv
            proxy.Timeout = 200000
            ' Nepreneseni and Preneseni are counted but never leave this function; the caller only
            ' gets the service's boolean.
            bEx = proxy.PratiKomint(dsKomint, dsRez, sGreskaInt)

            lblTekKom.BackColor = Color.AntiqueWhite
            With dsRez.Tables(0)
                For tRed = 0 To .Rows.Count - 1

                    sStatus = Konv.ObjVoStr(.Rows(tRed)("Status"))

                    sBrDok = Konv.ObjVoStr(.Rows(tRed)("Broj_Dok"))
                    sOpis = Konv.ObjVoStr(.Rows(tRed)("Opis"))
                    lblTekKom.Text = sBrDok
                    System.Windows.Forms.Application.DoEvents()

                    If sStatus = "N" Then
                        Nepreneseni = Nepreneseni + 1
                        DodajProblemi("", "kom.", sBrDok, "", sStatus, sOpis)
                    Else
                        OznaciPrateniMatic(sBrDok, sGreskaInt, "komint")
                        Preneseni = Preneseni + 1
                    End If

                    stsKomint.Value = tRed + 1
                    System.Windows.Forms.Application.DoEvents()
                Next
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        Return bEx
    End Function

    ''' <summary>
    ''' Sends the pending KObjekti rows through PratiKObj. Each result row names a primary object in
    ''' Sifra_prim as well as the document code. It shares stsKomint, lblTekKom and the "komintenti"
    ''' status text with PratiKomint.
    ''' </summary>
    Private Function PratiKObjekti() As Boolean
        Dim sqlCom As New SqlClient.SqlCommand
        Dim sqlDaKom As New SqlClient.SqlDataAdapter
        Dim dsKObjekti As New DataSet
        Dim dsRez As New DataSet
        Dim tRed As Integer
        Dim sEx As String
        Dim bEx As Boolean
        Dim sBrDok As String
        Dim sPrimObj As String
        Dim sKey As String
        Dim sOpis As String
        Dim sStatus As String
        Dim Nepreneseni As Integer
        Dim Preneseni As Integer
        Dim sGreskaInt As String

        Nepreneseni = 0
        Preneseni = 0
        PratiKObjekti = False
        sGreskaInt = ""

        Try
            With sqlCom
                .Connection = cn
                .CommandTimeout = 500
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajKObjektiZaPrenos"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@ObjIzvor", TekParam.ImeOvojObj))
                .Parameters.Add(New SqlClient.SqlParameter("@ObjZaPrenos", txtOznDrugObj.Text))
                .ExecuteNonQuery()
            End With
            sqlDaKom.SelectCommand = sqlCom
            sqlDaKom.Fill(dsKObjekti)

            lblStatus.Text = "Spremeni " & dsKObjekti.Tables(0).Rows.Count & " komintenti"
            stsKomint.Maximum = dsKObjekti.Tables(0).Rows.Count
            stsKomint.Value = 0
            System.Windows.Forms.Application.DoEvents()


            Dim proxy As New WebRefSrv.wTrgSrv
            proxy.Timeout = 200000
            bEx = proxy.PratiKObj(dsKObjekti, dsRez, sGreskaInt)

            lblTekKom.BackColor = Color.AntiqueWhite
            With dsRez.Tables(0)
                For tRed = 0 To .Rows.Count - 1

                    sStatus = Konv.ObjVoStr(.Rows(tRed)("Status"))

                    sBrDok = Konv.ObjVoStr(.Rows(tRed)("Broj_Dok"))
                    sPrimObj = Konv.ObjVoStr(.Rows(tRed)("Sifra_prim"))
                    sOpis = Konv.ObjVoStr(.Rows(tRed)("Opis"))
                    lblTekKom.Text = sBrDok
                    System.Windows.Forms.Application.DoEvents()
                    If sStatus = "N" Then
                        Nepreneseni = Nepreneseni + 1
                        ' The problem entry carries the primary object after a slash, so rows with
                        ' the same document code stay distinguishable.
                        DodajProblemi("", "obj.", sBrDok, "/" & sPrimObj, sStatus, sOpis)
                    Else
                        ' The mark key is the document code followed directly by
                        ' SrediSifra(sPrimObj, 3), with no separator between them.
                        sKey = sBrDok & TekProm.SrediSifra(sPrimObj, 3)
                        OznaciPrateniMatic(sKey, sGreskaInt, "kobjekti")
                        Preneseni = Preneseni + 1
                    End If

                    stsKomint.Value = tRed + 1
                    System.Windows.Forms.Application.DoEvents()
                Next
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        Return bEx
    End Function


    ''' <summary>
    ''' Sends the 19 listed tables in order and returns False if any of them failed. A failure does
    ''' not stop the run; each failing table gets its own DodajProblemi entry.
    ''' </summary>
    Private Function PratiSitePodSifr() As Boolean
        Dim i As Integer
        Dim iBrTab As Integer
        Dim bREz As Boolean
        Dim sTabela() As String

        PratiSitePodSifr = True

        ' iBrTab is the last index, not the count: ReDim with 18 gives slots 0 to 18, and the loop
        ' runs to the same bound. Adding a table means raising this number.
        iBrTab = 18
        ReDim sTabela(iBrTab)
        sTabela(0) = "Grupi"
        sTabela(1) = "Podgrupi"
        sTabela(2) = "Tarifi"
        sTabela(3) = "DrgPodel"
        sTabela(4) = "Drugo1"
        sTabela(5) = "Drugo2"
        sTabela(6) = "Drugo3"
        sTabela(7) = "Drugo4"
        sTabela(8) = "Drugo5"
        sTabela(9) = "Grad"
        sTabela(10) = "Nivo"
        sTabela(11) = "Patnici"
        sTabela(12) = "KDrugo1"
        sTabela(13) = "KDrugo2"
        sTabela(14) = "KDrugo3"
        sTabela(15) = "KDrugo4"
        sTabela(16) = "KDrugo5"
        sTabela(17) = "GTipKup"
        sTabela(18) = "GRegion"

        For i = 0 To iBrTab
            bREz = Prati1PodSifr(sTabela(i))
            If Not bREz Then
                DodajProblemi("", "", sTabela(i), "", "", "Greska pri prenos")
            End If
            ' Once set to False the result stays False, while later tables are still attempted.
            If PratiSitePodSifr AndAlso Not bREz Then
                PratiSitePodSifr = False
            End If

        Next
    End Function


    ''' <summary>
    ''' Reads one local table and uploads it through VnesiMaticPodSifr, returning that call's
    ''' result. The table name is put straight into the SQL text, and the callers pass only names
    ''' from the fixed list.
    ''' </summary>
    Private Function Prati1PodSifr(ByVal KojaTabela As String) As Boolean
        Dim sqlCom As New SqlClient.SqlCommand
        Dim sqlDa As New SqlClient.SqlDataAdapter
        Dim ds1PodSifr As New DataSet
        Dim s As String
        Dim dDat1 As DateTime
        Dim brZap, rez As Integer

        Prati1PodSifr = False
        brZap = Konv.TxtVoInt(txtBrDena.Text)

        Try

            With sqlCom
                .Connection = cn
                .CommandTimeout = 500
                .CommandType = CommandType.Text
                s = "SELECT * FROM " & KojaTabela
                ' The name is compared after lowercasing. Of the names PratiSitePodSifr passes,
                ' only "Podgrupi" and "DrgPodel" match here, so every other table is always sent
                ' whole.
                If LCase(KojaTabela) = "podgrupi" OrElse LCase(KojaTabela) = "drgpodel" Then
                    ' A day count of zero or less, or text that does not convert to a positive
                    ' number, sends the whole table. With 7, dDat1 is today minus 7 days, and only
                    ' rows added or changed on or after that day are sent.
                    If brZap > 0 Then
                        dDat1 = DateAdd(DateInterval.Day, brZap * -1, Date.Today)
                        ' The cutoff goes in as a month/day/year text literal built by VoSqlDatMe
                        ' and is checked against both DodadenNa and IzmenetNa.
                        s = s & " WHERE (DodadenNa >= '" & VoSqlDatMe(dDat1) & "' or IzmenetNa >= '" & VoSqlDatMe(dDat1) & "')"
                    End If
                End If
                .CommandText = s
            End With
            sqlDa.SelectCommand = sqlCom
            sqlDa.Fill(ds1PodSifr)

            lblStatus.Text = "Prakam od tabela " & KojaTabela & " " & ds1PodSifr.Tables(0).Rows.Count & " zapisi"
            System.Windows.Forms.Application.DoEvents()

            Dim proxy As New WebRefSrv.wTrgSrv
            proxy.Timeout = 200000
            Prati1PodSifr = proxy.VnesiMaticPodSifr(KojaTabela, ds1PodSifr)

        Catch ex As Exception
            ' Errors are swallowed without a message; PratiSitePodSifr records the failure by
            ' table name.
            Prati1PodSifr = False
        End Try
    End Function

    ''' <summary>
    ''' Returns True when KonfNasObjMatic has at least one Katart row for this source object and the
    ''' chosen target, and False when it has none or the query fails.
    ''' </summary>
    Private Function DaliArtPrati() As Boolean
        Dim sqlCom As New SqlClient.SqlCommand
        Dim dr As SqlClient.SqlDataReader
        DaliArtPrati = False

        Try
            With sqlCom
                .Connection = cn
                .CommandTimeout = 500
                .CommandType = CommandType.Text
                .CommandText = "Select * From KonfNasObjMatic Where Tabela='Katart' And Izvor = @Izvor And PrenosVoObj = @PrenosVoObj"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Izvor", TekParam.ImeOvojObj))
                .Parameters.Add(New SqlClient.SqlParameter("@PrenosVoObj", txtOznDrugObj.Text))
                dr = .ExecuteReader()
            End With

            With dr
                ' Any row read sets True; the values of the row are not used.
                While .Read
                    DaliArtPrati = True
                End While
                ' Closing the reader frees cn, because a connection with an open reader cannot run
                ' another command.
                .Close()
            End With
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Function

End Class
