' Moves data between the local database and the wTrgSrv web service for the PrefDokVoDrFirma form.
' The Vnesi functions ask the service for a named list, passing the number typed in txtBrDena, and
' save each returned row locally through a Baza object's Podigni and Zacuvaj calls. PratiArtikli
' and PratiKomint work the other way: they read records with stored procedures over the connection
' cn, send them to the service, then either log each returned row as a problem or mark it as sent
' through OznaciPrateniMatic. Every long loop updates the form's labels and progress bars and
' calls Application.DoEvents so the window repaints. Preview_KeyPress turns Enter into Tab for the
' listed input controls, and VoSqlDatMe formats a date as month/day/year text.
Imports WTrgP.Konv
Imports WTrgP.Sys
Imports System.Data.SqlClient
Imports WTrgP.NarizBase.znaci
Imports WTrgP.Konv.Enumeracii


Partial Public Class PrefDokVoDrFirma
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Downloads the Nivo rows and saves each one through a single BazaNivo instance that is reused
    ''' for every row. Returns True only after every row is saved. An empty result also returns
    ''' True, with the progress bar's maximum set to 0.
    ''' </summary>
    Private Function VnesiNivo() As Boolean
        Dim br, i, Br_pod As Integer
        Dim Obj As New BazaNivo
        Dim W As Greski

        Dim PostoiVoOdrKat As Boolean
        Dim BrojSlogovi As String
        Dim ds_source As New DataSet

        VnesiNivo = False

        BrojSlogovi = txtBrDena.Text
        ' The text of txtBrDena becomes the integer that ZemiPodelbi receives alongside the list
        ' name. The same read is repeated in every Vnesi function.
        Br_pod = Konv.TxtVoInt(BrojSlogovi)

        Try
            Dim ws As New WebRefSrv.wTrgSrv
            ' ZemiPodelbi can fail by returning False or by throwing. Both paths show a message
            ' and return False before any local record is touched.
            If ws.ZemiPodelbi("Nivo", Br_pod, ds_source) = False Then
                MessageBox.Show("NE DOBIV Nivoa")
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        ' Tables(0) is read outside both Try blocks, so an exception here reaches the caller
        ' rather than a message box.
        br = ds_source.Tables(0).Rows.Count
        stsDrZaKom.Maximum = br
        stsDrZaKom.Value = 0

        Dim smsg As String
        Dim iCalc As Int32


        Try
            With ds_source.Tables(0)
                For i = 0 To .Rows.Count - 1
                    iCalc += 1

                    smsg = .Rows(i).Item("Sifra_Nivo").ToString

                    lblTekRazl.Text = "Nivo " & smsg
                    Application.DoEvents()
                    ' Podigni runs with the row's code before the fields below are assigned. Any
                    ' of these properties it sets are then replaced by the row's values.
                    If Obj.Podigni(smsg, PodigniOpcii.PostoiNepostoi, W) Then
                        PostoiVoOdrKat = True
                    Else
                        PostoiVoOdrKat = False
                    End If
                    ' Each column goes through the Konv conversion that matches the property's
                    ' type: string, integer or decimal.
                    Obj.ImeNivo = Konv.ObjVoStr(.Rows(i).Item("ImeNivo"))
                    Obj.Prioritet = Konv.ObjVoInt(.Rows(i).Item("Prioritet"))
                    Obj.Rok_Dosp = Konv.ObjVoInt(.Rows(i).Item("Rok_dosp"))
                    Obj.Kasa = Konv.ObjVoDec(.Rows(i).Item("Kasa"))
                    Obj.Uces = Konv.ObjVoDec(.Rows(i).Item("Uces"))
                    Obj.KojaCena = Konv.ObjVoStr(.Rows(i).Item("KojaCena"))

                    ' A failed Zacuvaj stops the whole import at that row and returns False. Rows
                    ' already saved stay saved, and the progress bar stays where it stopped.
                    If Not Obj.Zacuvaj(W) Then
                        Return False
                    End If

                    ' Progress is shown as done/total. For example, after the third of 40 rows the
                    ' label reads 3/40 and the bar's value is 3.
                    stsDrZaKom.Value = i + 1
                    lblstsDrZaKom.Text = (i + 1).ToString + "/" + br.ToString
                Next
                VnesiNivo = True
            End With

        Catch ex As Exception
            VnesiNivo = False
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same flow as VnesiNivo for the KDrugo1 list. The code comes from Sifra_1K, and
    ''' only Ime is filled, from Ime_1K, before Zacuvaj. The return value follows the same rules.
    ''' </summary>
    Private Function VnesiKDrugo1() As Boolean
        Dim br, i, Br_pod As Integer
        Dim Obj As New BazaKDrugo1
        Dim W As Greski

        Dim PostoiVoOdrKat As Boolean
        Dim BrojSlogovi As String
        Dim ds_source As New DataSet

        VnesiKDrugo1 = False

        BrojSlogovi = txtBrDena.Text
        Br_pod = Konv.TxtVoInt(BrojSlogovi)

        Try
            Dim ws As New WebRefSrv.wTrgSrv
            If ws.ZemiPodelbi("KDrugo1", Br_pod, ds_source) = False Then
                MessageBox.Show("NE DOBIV PODELBA1")
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        br = ds_source.Tables(0).Rows.Count
        stsDrZaKom.Maximum = br
        stsDrZaKom.Value = 0

        Dim smsg As String
        Dim iCalc As Int32


        Try
            With ds_source.Tables(0)
                For i = 0 To .Rows.Count - 1
                    iCalc += 1

                    smsg = .Rows(i).Item("Sifra_1K").ToString

                    lblTekRazl.Text = "pod.1 " & smsg
                    Application.DoEvents()
                    If Obj.Podigni(smsg, PodigniOpcii.PostoiNepostoi, W) Then
                        PostoiVoOdrKat = True
                    Else
                        PostoiVoOdrKat = False
                    End If
                    Obj.Ime = Konv.ObjVoStr(.Rows(i).Item("Ime_1K"))

                    ' As in VnesiNivo, the first failed save ends the loop and leaves the earlier
                    ' rows saved.
                    If Not Obj.Zacuvaj(W) Then
                        Return False
                    End If

                    stsDrZaKom.Value = i + 1
                    lblstsDrZaKom.Text = (i + 1).ToString + "/" + br.ToString
                Next
                VnesiKDrugo1 = True
            End With

        Catch ex As Exception
            VnesiKDrugo1 = False
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same flow as VnesiKDrugo1 for the KDrugo2 list. It uses the Sifra_2K and Ime_2K
    ''' columns and the label prefix "pod.2".
    ''' </summary>
    Private Function VnesiKDrugo2() As Boolean
        Dim br, i, Br_pod As Integer
        Dim Obj As New BazaKDrugo2
        Dim W As Greski

        Dim PostoiVoOdrKat As Boolean
        Dim BrojSlogovi As String
        Dim ds_source As New DataSet

        VnesiKDrugo2 = False

        BrojSlogovi = txtBrDena.Text
        Br_pod = Konv.TxtVoInt(BrojSlogovi)

        Try
            Dim ws As New WebRefSrv.wTrgSrv
            If ws.ZemiPodelbi("KDrugo2", Br_pod, ds_source) = False Then
                MessageBox.Show("NE DOBIV PODELBA2")
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        br = ds_source.Tables(0).Rows.Count
        stsDrZaKom.Maximum = br
        stsDrZaKom.Value = 0

        Dim smsg As String
        Dim iCalc As Int32


        Try
            With ds_source.Tables(0)
                For i = 0 To .Rows.Count - 1
                    iCalc += 1

                    smsg = .Rows(i).Item("Sifra_2K").ToString

                    lblTekRazl.Text = "pod.2 " & smsg
                    Application.DoEvents()
                    If Obj.Podigni(smsg, PodigniOpcii.PostoiNepostoi, W) Then
                        PostoiVoOdrKat = True
                    Else
                        PostoiVoOdrKat = False
                    End If
                    Obj.Ime = Konv.ObjVoStr(.Rows(i).Item("Ime_2K"))

                    If Not Obj.Zacuvaj(W) Then
                        Return False
                    End If

                    stsDrZaKom.Value = i + 1
                    lblstsDrZaKom.Text = (i + 1).ToString + "/" + br.ToString
                Next
                VnesiKDrugo2 = True
            End With

        Catch ex As Exception
            VnesiKDrugo2 = False
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same flow for the KDrugo3 list. It reads Sifra_3K as the code and Ime_3K as the
    ''' name.
    ''' </summary>
    Private Function VnesiKDrugo3() As Boolean
        Dim br, i, Br_pod As Integer
        Dim Obj As New BazaKDrugo3
        Dim W As Greski

        Dim PostoiVoOdrKat As Boolean
        Dim BrojSlogovi As String
        Dim ds_source As New DataSet

        VnesiKDrugo3 = False

        BrojSlogovi = txtBrDena.Text
        Br_pod = Konv.TxtVoInt(BrojSlogovi)

        Try
            Dim ws As New WebRefSrv.wTrgSrv
            If ws.ZemiPodelbi("KDrugo3", Br_pod, ds_source) = False Then
                MessageBox.Show("NE DOBIV PODELBA3")
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        br = ds_source.Tables(0).Rows.Count
        stsDrZaKom.Maximum = br
        stsDrZaKom.Value = 0

        Dim smsg As String
        Dim iCalc As Int32


        Try
            With ds_source.Tables(0)
                For i = 0 To .Rows.Count - 1
                    iCalc += 1

                    smsg = .Rows(i).Item("Sifra_3K").ToString

                    lblTekRazl.Text = "pod.3 " & smsg
                    Application.DoEvents()
                    If Obj.Podigni(smsg, PodigniOpcii.PostoiNepostoi, W) Then
                        PostoiVoOdrKat = True
                    Else
                        PostoiVoOdrKat = False
                    End If
                    Obj.Ime = Konv.ObjVoStr(.Rows(i).Item("Ime_3K"))

                    If Not Obj.Zacuvaj(W) Then
                        Return False
                    End If

                    stsDrZaKom.Value = i + 1
                    lblstsDrZaKom.Text = (i + 1).ToString + "/" + br.ToString
                Next
                VnesiKDrugo3 = True
            End With

        Catch ex As Exception
            VnesiKDrugo3 = False
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same flow for the KDrugo4 list. It reads Sifra_4K as the code and Ime_4K as the
    ''' name.
    ''' </summary>
    Private Function VnesiKDrugo4() As Boolean
        Dim br, i, Br_pod As Integer
        Dim Obj As New BazaKDrugo4
        Dim W As Greski

        Dim PostoiVoOdrKat As Boolean
        Dim BrojSlogovi As String
        Dim ds_source As New DataSet

        VnesiKDrugo4 = False

        BrojSlogovi = txtBrDena.Text
        Br_pod = Konv.TxtVoInt(BrojSlogovi)

        Try
            Dim ws As New WebRefSrv.wTrgSrv
            If ws.ZemiPodelbi("KDrugo4", Br_pod, ds_source) = False Then
                MessageBox.Show("NE DOBIV PODELBA4")
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        br = ds_source.Tables(0).Rows.Count
        stsDrZaKom.Maximum = br
        stsDrZaKom.Value = 0

        Dim smsg As String
        Dim iCalc As Int32


        Try
            With ds_source.Tables(0)
                For i = 0 To .Rows.Count - 1
                    iCalc += 1

                    smsg = .Rows(i).Item("Sifra_4K").ToString

                    lblTekRazl.Text = "pod.4 " & smsg
                    Application.DoEvents()
                    If Obj.Podigni(smsg, PodigniOpcii.PostoiNepostoi, W) Then
                        PostoiVoOdrKat = True
                    Else
                        PostoiVoOdrKat = False
                    End If
                    Obj.Ime = Konv.ObjVoStr(.Rows(i).Item("Ime_4K"))

                    If Not Obj.Zacuvaj(W) Then
                        Return False
                    End If

                    stsDrZaKom.Value = i + 1
                    lblstsDrZaKom.Text = (i + 1).ToString + "/" + br.ToString
                Next
                VnesiKDrugo4 = True
            End With

        Catch ex As Exception
            VnesiKDrugo4 = False
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same flow for the KDrugo5 list. It reads Sifra_5K as the code and Ime_5K as the
    ''' name, and stops at the first failed Zacuvaj.
    ''' </summary>
    Private Function VnesiKDrugo5() As Boolean

        Dim br, i, Br_pod As Integer
        Dim Obj As New BazaKDrugo5
        Dim W As Greski

        Dim PostoiVoOdrKat As Boolean
        Dim BrojSlogovi As String
        Dim ds_source As New DataSet

        VnesiKDrugo5 = False

        BrojSlogovi = txtBrDena.Text
        Br_pod = Konv.TxtVoInt(BrojSlogovi)

        Try
            Dim ws As New WebRefSrv.wTrgSrv
            If ws.ZemiPodelbi("KDrugo5", Br_pod, ds_source) = False Then
                MessageBox.Show("NE DOBIV PODELBA5")
                Return False
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

        br = ds_source.Tables(0).Rows.Count
        stsDrZaKom.Maximum = br
        stsDrZaKom.Value = 0

        Dim smsg As String
        Dim iCalc As Int32


        Try
            With ds_source.Tables(0)
                For i = 0 To .Rows.Count - 1
                    iCalc += 1

                    smsg = .Rows(i).Item("Sifra_5K").ToString

                    lblTekRazl.Text = "pod.5 " & smsg
                    Application.DoEvents()
                    If Obj.Podigni(smsg, PodigniOpcii.PostoiNepostoi, W) Then
                        PostoiVoOdrKat = True
                    Else
                        PostoiVoOdrKat = False
                    End If
                    Obj.Ime = Konv.ObjVoStr(.Rows(i).Item("Ime_5K"))

                    If Not Obj.Zacuvaj(W) Then
                        Return False
                    End If

                    stsDrZaKom.Value = i + 1
                    lblstsDrZaKom.Text = (i + 1).ToString + "/" + br.ToString
                Next
                VnesiKDrugo5 = True
            End With

        Catch ex As Exception
            VnesiKDrugo5 = False
            MsgBox(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds month/day/year text with a two-digit month and day. For example, month 3 and day 5
    ''' give "03/05/" followed by the year exactly as Year returns it, with no padding.
    ''' </summary>
    Private Function VoSqlDatMe(ByVal dDatum As Date) As String

        Dim sDen, sMesec, sGod, sDat As String

        sDen = Month(dDatum)
        ' The Integer from Month is turned into a string on assignment, so a length of 1 means a
        ' value below 10 that gets a leading zero.
        If Len(sDen) = 1 Then sDen = "0" & sDen
        sDat = sDen & "/"

        sDen = DateAndTime.Day(dDatum)
        If Len(sDen) = 1 Then sDen = "0" & sDen
        sDat = sDat & sDen & "/"

        ' sDen is reused for the year, which is appended without the zero-padding step.
        sDen = Year(dDatum)

        sDat = sDat & sDen

        Return sDat

    End Function

    ''' <summary>
    ''' Handles Enter at the form level. For the listed input control types it sends Tab so focus
    ''' moves on, and it marks the key as handled so the control does not also receive the Enter
    ''' character.
    ''' </summary>
    Private Sub Preview_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar = Chr(13) Then
            Dim bTab As Boolean = False

            ' The check compares the runtime type's simple name, so a subclass with a different
            ' name is not matched and keeps its normal Enter behaviour.
            Dim sTip As String = Me.ActiveControl.GetType.Name

            If sTip = "TextBox" OrElse sTip = "NumTextBox" OrElse sTip = "TugaSifra" OrElse sTip = "StrTextBox" OrElse sTip = "Kluc" OrElse _
                    sTip = "OpstTextBox" OrElse sTip = "DatumTextBox" OrElse sTip = "OpstRadioButton" OrElse sTip = "OpstCheckBox" OrElse _
                    sTip = "OpstChkListBox" OrElse sTip = "OpstComboBox" OrElse sTip = "OpstSifComboBox" OrElse sTip = "OpstSifListBox" OrElse sTip = "BarTextBox" Then
                bTab = True
            End If

            If bTab = True Then
                Dim bent As Boolean = False

                ' TugaSifra and Kluc keep the Enter key when PocnaBarKod is True. In that case no
                ' Tab is sent and e.Handled stays False.
                If sTip = "TugaSifra" Then
                    Dim ot As TugaSifra = Me.ActiveControl
                    If ot.PocnaBarKod = True Then bent = True
                ElseIf sTip = "Kluc" Then
                    Dim ot As Kluc = Me.ActiveControl
                    If ot.PocnaBarKod = True Then bent = True
                End If

                If bent = False Then
                    ' SendKeys.Send queues the Tab to the active window. Setting e.Handled stops
                    ' the original Enter character from reaching the control.
                    SendKeys.Send(vbTab)
                    e.Handled = True
                End If

            End If


        End If
    End Sub

    ''' <summary>
    ''' Sends articles and their bar codes to the service, then handles the rows it returns. The
    ''' result is the value PratiArt returned. If an exception is thrown before that call completes,
    ''' the result stays False, because the catch only shows the message.
    ''' </summary>
    Private Function PratiArtikli() As Boolean

        Dim cm As New SqlCommand
        Dim da As New SqlDataAdapter
        Dim da_BarKod As New SqlDataAdapter

        Dim dsArt As New DataSet
        Dim dsBK As New DataSet
        Dim dsProblemi As New DataSet

        Dim imaGreska As Boolean
        Dim i, iNevalid, iSpremeni As Integer

        Dim sOpis, sProblem, sSpremen As String

        Dim sIds As String

        iSpremeni = 0 : iNevalid = 0 : imaGreska = False
        sIds = ""

        Try


            'PRVO POPOLNI DATASET so artikli
            With cm

                ' Both stored procedures receive the same pair of parameters: TekParam.ImeOvojObj
                ' as the source and the text of txtOznDrugObj as the target.
                .Connection = cn
                ' CommandTimeout is measured in seconds, so each procedure call may run for up to
                ' 500 seconds.
                .CommandTimeout = 500
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajArtikliZaPrenos"

                .Parameters.Clear()

                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@ObjIzvor", TekParam.ImeOvojObj))
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@ObjZaPrenos", txtOznDrugObj.Text))

                ' ExecuteNonQuery runs the procedure once, and the Fill below runs the same
                ' command again. The rows in dsArt come from that second execution.
                .ExecuteNonQuery()

            End With

            da.SelectCommand = cm
            da.Fill(dsArt)

            ' Tables(0) must exist after Fill. The row count sets both the status text and the
            ' maximum of the article progress bar.
            lblStatus.Text = "Spremeni " & dsArt.Tables(0).Rows.Count & " artikli"
            stsKatArt.Maximum = dsArt.Tables(0).Rows.Count
            stsKatArt.Value = 0

            Application.DoEvents()

            With cm
                ' The same command object is reused. Only CommandText and the parameters change,
                ' so the connection and the 500-second timeout carry over.
                .CommandText = "sp_DajBarKodoviZaPrenos"
                .Parameters.Clear()
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@ObjIzvor", TekParam.ImeOvojObj))
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@ObjZaPrenos", txtOznDrugObj.Text))

                .ExecuteNonQuery()

            End With


            da_BarKod.SelectCommand = cm
            ' As with the articles, the bar-code procedure executes once in ExecuteNonQuery and
            ' again in this Fill.
            da_BarKod.Fill(dsBK)

            'TRANSFER NA DOLU DATASETS (dsArt,dsBK)

            Dim ws As New WebRefSrv.wTrgSrv
            ' The proxy timeout is measured in milliseconds, so the call waits up to 200 seconds.
            ws.Timeout = 200000
            ' The results arrive through dsProblemi and sIds. The loop expects dsProblemi to have
            ' a first table with Status, Broj_Dok and Opis columns. sIds is passed unchanged to
            ' each OznaciPrateniMatic call.
            imaGreska = ws.PratiArt(dsArt, dsBK, dsProblemi, sIds)

            lblTekArt.BackColor = Color.AntiqueWhite
            For i = 0 To dsProblemi.Tables(0).Rows.Count - 1
                sProblem = Konv.ObjVoStr(dsProblemi.Tables(0).Rows(i).Item("Status"))
                sSpremen = Konv.ObjVoStr(dsProblemi.Tables(0).Rows(i).Item("Broj_Dok"))
                sOpis = Konv.ObjVoStr(dsProblemi.Tables(0).Rows(i).Item("Opis"))

                lblTekArt.Text = sSpremen

                Application.DoEvents()

                ' A Status of "N" is counted and sent to DodajProblemi with the "art." label. Any
                ' other status, including an empty one, is treated as sent and marked through the
                ' katart procedure.
                If sProblem = "N" Then
                    iNevalid += 1
                    DodajProblemi("", "art.", sSpremen, "", sProblem, sOpis)
                Else
                    ' OznaciPrateniMatic has no Try of its own. A database error there jumps to
                    ' the catch below, so later rows in dsProblemi are neither logged nor marked.
                    OznaciPrateniMatic(sSpremen, sIds, "katart")
                    iSpremeni += 1
                End If
                stsKatArt.Value = i + 1
                Application.DoEvents()
            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        Return imaGreska

    End Function

    ''' <summary>
    ''' Runs one marking stored procedure, chosen by KojSifr, with the record code and KadeEPrenesen
    ''' as parameters. A KojSifr other than katart, komint or kobjekti leaves CommandText empty, and
    ''' ExecuteNonQuery then throws an exception to the caller.
    ''' </summary>
    Private Sub OznaciPrateniMatic(ByVal Sifra As String, ByVal KadeEPrenesen As String, ByVal KojSifr As String)

        Dim cmdozn As New SqlCommand

        With cmdozn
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

            ' Each call builds a new SqlCommand on the shared connection cn, so cn must already be
            ' open when marking starts.
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra", Sifra))

            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@KojObj", KadeEPrenesen))

            .ExecuteNonQuery()

        End With

    End Sub

    ''' <summary>
    ''' Follows the same pattern as PratiArtikli for komintenti, without the bar-code step. One
    ''' procedure fills dsKom and PratiKomint sends it. Each returned row is then either logged with
    ''' the "kom." label or marked through the komint procedure.
    ''' </summary>
    Private Function PratiKomint() As Boolean
        Dim cm As New SqlCommand
        Dim da As New SqlDataAdapter

        Dim dsKom As New DataSet
        Dim dsProblemi As New DataSet

        Dim imaGreska As Boolean
        Dim i, iNevalid, iSpremeni As Integer
        Dim sOpis, sProblem, sSpremen As String

        Dim sIds As String

        iSpremeni = 0 : iNevalid = 0 : imaGreska = False
        sIds = ""

        Try

            With cm

                .Connection = cn
                .CommandTimeout = 500
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_DajKomintZaPrenos"

                .Parameters.Clear()

                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@ObjIzvor", TekParam.ImeOvojObj))
                .Parameters.Add(New System.Data.SqlClient.SqlParameter("@ObjZaPrenos", txtOznDrugObj.Text))

                ' As in PratiArtikli, the procedure executes here and again in the Fill below, and
                ' dsKom holds the rows from the Fill.
                .ExecuteNonQuery()

            End With

            da.SelectCommand = cm
            da.Fill(dsKom)

            lblStatus.Text = "Spremeni " & dsKom.Tables(0).Rows.Count & " komintenti"
            stsKomint.Maximum = dsKom.Tables(0).Rows.Count
            stsKomint.Value = 0

            Application.DoEvents()

            'TRANSFER NA DOLU DATASET dsKom
            Dim ws As New WebRefSrv.wTrgSrv
            ws.Timeout = 200000
            ' The result is returned unchanged, so an exception after this call still returns the
            ' service's value.
            imaGreska = ws.PratiKomint(dsKom, dsProblemi, sIds)

            lblTekKom.BackColor = Color.AntiqueWhite
            For i = 0 To dsProblemi.Tables(0).Rows.Count - 1
                sProblem = Konv.ObjVoStr(dsProblemi.Tables(0).Rows(i).Item("Status"))
                sSpremen = Konv.ObjVoStr(dsProblemi.Tables(0).Rows(i).Item("Broj_Dok"))
                sOpis = Konv.ObjVoStr(dsProblemi.Tables(0).Rows(i).Item("Opis"))

                lblTekKom.Text = sSpremen


                Application.DoEvents()

                ' As with articles, only a Status of exactly "N" is logged. Every other status
                ' causes the row's Broj_Dok to be marked as sent.
                If sProblem = "N" Then
                    iNevalid += 1
                    DodajProblemi("", "kom.", sSpremen, "", sProblem, sOpis)
                Else
                    OznaciPrateniMatic(sSpremen, sIds, "komint")
                    iSpremeni += 1
                End If

                stsKomint.Value = i + 1

                Application.DoEvents()

            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        Return imaGreska

    End Function

End Class
