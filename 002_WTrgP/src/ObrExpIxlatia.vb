''' <summary>
''' Exports either material or inventory data for one organisational unit and date into a
''' pipe-delimited flat file under a fixed directory, then can hand that file to a batch script.
''' IzvrsiObrabotka picks the export from the radio buttons. Each export runs stored procedures on
''' the shared connection cn, counts the rows in a global temporary table, and runs bcp through
''' PokreniBcp to write that table out, waiting for it to finish. Every step reports to TekstPoraki
''' through Javi, which pumps the message loop so the log updates while the synchronous work runs.
''' </summary>
Public Class ObrExpIxlatia

    ''' <summary>
    ''' Directory that holds both the exported files and the transmission script. ProveriDir or
    ''' TivkoProveriDir creates it when it is missing.
    ''' </summary>
    Private sPateka As String = "C:\ExpIxlatia"
    ''' <summary>
    ''' Script looked up inside sPateka by DaliPostoiBat and run by PratiPoFTP, with the exported
    ''' file's path as its argument.
    ''' </summary>
    Private sImeBatch As String = "Prati.bat"

    Public Sub New(ByVal AktMoznost As String)

        MyBase.New("", AktMoznost)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Protected Overrides Function ImaDodOpc() As Boolean
        Return False
    End Function

    Protected Overrides Sub NacrtajEkran()

        GreskaProv.ContainerControl = Me

        OpstiPodatociForma("prazen", 380, fontTekNum, 9, 880)

        SetirajParamForma(TipoviMaski.Gusta)

        NovContainer(pnlLev)

        NovGroup(grboxIzbor)
        ' Both export choices are added to the same group, and IzvrsiObrabotka acts on whichever
        ' of them is checked.
        DodPoleRadio("plv-material", btnMaterial)
        DodPoleRadio("plv-inventory", btnInventory)
        ZavrsiGroup(200)

        NovGroup(grboxInvOpt)
        NadoluTek(0.2F)
        DodPoleOpis("p-OE", 3, lblOrgEd, txtOrgEd1, lblImeOe1, 20)
        DodPole("ekran", 13, lblInvOptDatum, txtInvOptDatum)
        ZavrsiGroup(400)

        NovGroup(grboxAutoTrans)
        NadoluTek(0.1F)
        DodPoleCheckBox("ekran", chkAutoTrans)
        ZavrsiGroup(190)


        DefContainer()

    End Sub
    ''' <summary>
    ''' Lays out the form after the base layout: the options group sits below the choice group, and
    ''' the auto-transmit group sits to its right at the same height. Material is preselected and
    ''' the unit defaults to 101, so an untouched form runs the material export for that unit.
    ''' </summary>
    Protected Overrides Sub DrugoLoad()
        Dim tmpFont As New Drawing.Font("Arial", 10)
        Dim tmpFont2 As New Drawing.Font("Courier", 10)

        TekstPoraki.Height = 200
        ' Courier is monospaced, so the numbered exclusion table that InventoryExport writes keeps
        ' its columns aligned.
        TekstPoraki.Font = tmpFont2

        btnMaterial.Checked = True

        With grboxInvOpt
            .Top = grboxIzbor.Bottom + 10
            .Left = grboxIzbor.Left
            .Width = 400
            .Height = 120
            .Text = "Material Export Options"
        End With

        With grboxAutoTrans
            .Left = grboxIzbor.Right + 5
            .Top = grboxIzbor.Top
            .Height = grboxIzbor.Height
        End With

        lblMaterDatum.Text = "Exoport date:"
        lblInvOptDatum.Text = "Export date:"

        txtMaterDatum.Font = tmpFont
        txtInvOptDatum.Font = tmpFont

        txtOrgEd1.Text = "101"

        chkAutoTrans.Text = "Send files automatically"

    End Sub

    Protected Overrides Sub IzvrsiObrabotka()
        If btnMaterial.Checked Then
            MaterialExport()
        Else
            If btnInventory.Checked Then
                InventoryExport()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Logs the check and returns False only when creating the missing directory throws. Both
    ''' exports abort on False before any database work is done.
    ''' </summary>
    Private Function ProveriDir() As Boolean
        Dim InfoZaPrat As IO.DirectoryInfo
        InfoZaPrat = New IO.DirectoryInfo(sPateka)

        Javi("----> Checking directory " & sPateka)
        If InfoZaPrat.Exists = False Then
            Try
                InfoZaPrat.Create()
                Javi("    Directory does not exist, directory created.")
                Return True
            Catch ex As Exception
                Javi(vbNewLine & "ERROR: " & ex.Message)
                Javi(vbNewLine & " Operation terminated abnormally!")
                Return False
            End Try
        Else
            Javi("----> OK")
            Return True
        End If
    End Function

    ''' <summary>
    ''' Does the same check as ProveriDir but writes nothing to the log. It is used just before
    ''' transmission, where the directory normally already exists from the export.
    ''' </summary>
    Private Function TivkoProveriDir() As Boolean
        Dim InfoZaPrat As IO.DirectoryInfo
        InfoZaPrat = New IO.DirectoryInfo(sPateka)

        If InfoZaPrat.Exists = False Then
            Try
                InfoZaPrat.Create()
                Return True
            Catch ex As Exception
                Return False
            End Try
        Else
            Return True
        End If
    End Function


    ''' <summary>
    ''' Runs sp_Material_Export, counts ##TmpMaterExp, writes that table to a dated .dat file with
    ''' bcp, and transmits it when auto-send is checked. Any exception is logged and ends the
    ''' export.
    ''' </summary>
    Private Sub MaterialExport()
        Dim ImePrat As String
        Dim cmd As New SqlClient.SqlCommand
        Dim BrojRec As Integer
        Dim sSQLLinija As String
        Dim PlainFileName As String

        Javi("Begining Material Export...", True)
        Javi("Date: " & txtInvOptDatum.Text)
        If ProveriDir() = False Then Return

        ' Month and day are zero-padded to two digits each, followed by the full year. A 3rd month
        ' and 7th day give "MK_Material_0307" plus the four-digit year plus ".dat".
        ImePrat = "MK_Material_" & SrediSifra(Konv.ObjVoStr(txtInvOptDatum.Value.Month), 2) & SrediSifra(Konv.ObjVoStr(txtInvOptDatum.Value.Day), 2) & Konv.ObjVoStr(txtInvOptDatum.Value.Year) & ".dat"

        PlainFileName = sPateka & "\" & ImePrat

        Try
            With cmd
                .Connection = cn
                .CommandText = "sp_Material_Export"
                .CommandType = CommandType.StoredProcedure
                .CommandTimeout = TimeOutOgromen()
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", txtOrgEd1.Text))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_Dok", txtInvOptDatum.Value))
                ' The count and the bcp run below read ##TmpMaterExp, so this procedure must run
                ' first on the same connection. A global temporary table stays visible to bcp's
                ' separate session only while the connection that created it is open.
                .ExecuteNonQuery()

                .CommandText = "SELECT COUNT(*) FROM ##TmpMaterExp"
                .CommandType = CommandType.Text
                .Parameters.Clear()
                Dim drEd As SqlClient.SqlDataReader
                drEd = .ExecuteReader()
                BrojRec = 0
                ' When there is no row, or the count is 0, BrojRec stays 0 and the export ends
                ' without writing or sending a file.
                If drEd.Read Then
                    BrojRec = Konv.ObjVoInt(drEd(0))
                End If
                drEd.Close()

                If BrojRec = 0 Then
                    Javi("Warning: 0 recods affected, file will be empty")
                    Javi("The Flat File was not created!")
                    Exit Sub
                End If

                Javi("Total of " & Konv.ObjVoInt(BrojRec) & " records affected...")
                Javi("Writing Flat File: " & PlainFileName)


                ' -c writes character data, -C850 uses code page 850 and -t"|" makes the pipe the
                ' field separator. The path is quoted, so its backslashes and any spaces reach bcp
                ' as they are.
                sSQLLinija = "bcp ##TmpMaterExp out """ & PlainFileName & """ -c" & _
                        " -C850" & _
                        " -S " & ImeNaSQLServerot & _
                        " -U" & ImeNaUserot & _
                        " -P" & Passwordot & _
                        " -t""|"""

                ' The process is awaited, so the file is complete before it can be handed to the batch
                ' script.
                If PokreniBcp(sSQLLinija) <> 0 Then
                    Javi("ERROR: bcp did not complete successfully.")
                    Javi(vbCrLf & "Operation terminated!")
                    Exit Sub
                End If
                Javi("Done!")

                ' Reached only after bcp returned exit code 0. It is still inside the Try, so a
                ' failure in the script launch is logged as an error.
                If chkAutoTrans.CheckState = CheckState.Checked Then
                    PratiPoFTP(PlainFileName)
                End If
            End With

        Catch ex As Exception
            Javi("ERROR: " & ex.Message)
            Javi(vbCrLf & "Operation terminated!")
        End Try

    End Sub

    ''' <summary>
    ''' Works in two phases. First it lists the items that sp_Zaliha_SoKontrSer returns as excluded
    ''' for negative stock. Then sp_Zaliha_Za_Export fills ##Zal, which is counted and written with
    ''' bcp the same way as the material export.
    ''' </summary>
    Private Sub InventoryExport()
        Dim ImePrat As String
        Dim cmd As SqlClient.SqlCommand
        Dim dr As SqlClient.SqlDataReader
        Dim BrojRec As Integer
        Dim sSQLLinija As String
        Dim PlainFileName As String
        Dim bPradi As Boolean
        Dim Rb As Integer
        Dim sTmp As String

        Javi("Begining Inventory Export...", True)
        Javi("Date: " & txtInvOptDatum.Text)

        Try


            If ProveriDir() = False Then Exit Sub

            ImePrat = "MK_Inventory_" & SrediSifra(Konv.ObjVoStr(txtInvOptDatum.Value.Month), 2) & SrediSifra(Konv.ObjVoStr(txtInvOptDatum.Value.Day), 2) & Konv.ObjVoStr(txtInvOptDatum.Value.Year) & ".dat"

            PlainFileName = sPateka & "\" & ImePrat

            cmd = New SqlClient.SqlCommand

            With cmd
                .Connection = cn
                .CommandText = "sp_Zaliha_SoKontrSer"
                .CommandType = CommandType.StoredProcedure
                .CommandTimeout = TimeOutOgromen()
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Oe", txtOrgEd1.Text))
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Artikli", "N"))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum", txtInvOptDatum.Value))

                dr = .ExecuteReader()
                bPradi = True
                Rb = 1
                If dr IsNot Nothing Then
                    Do While dr.Read()
                        ' bPradi makes the header print once, before the first row. With no rows,
                        ' neither header line appears and only "Total: 0 records" is written.
                        If bPradi Then
                            Javi("The following items will be excluded, reason: Negative Stock value" & vbCrLf)
                            Javi("-No.----CODE---------NAME---------------------------------VALUE--------", False)
                            bPradi = False
                        End If

                        ' The row number is zero-padded to three digits, so 7 becomes "007". From
                        ' 1000 on it simply grows longer, because PadLeft never shortens a string.
                        sTmp = SrediSifra(Rb.ToString, 3) & "  "
                        sTmp &= Konv.ObjVoStr(dr("Sifra_Art")) & " "
                        sTmp &= Konv.ObjVoStr(dr("ImeArt")) & " "
                        sTmp &= Konv.ObjVoStr(dr("Sostojba"))
                        Javi(sTmp, False)
                        BrojRec = BrojRec + 1
                        Rb = Rb + 1
                    Loop
                    If BrojRec > 0 Then
                        Javi("-No.----CODE---------NAME---------------------------------VALUE--------", False)
                    End If
                    Javi("Total: " & BrojRec.ToString & " records" & vbCrLf, False)
                End If


                ' The reader must be closed before the same command and connection run the next
                ' procedure. CommandType stays StoredProcedure here because only CommandText
                ' changes.
                dr.Close()

                .CommandText = "sp_Zaliha_Za_Export"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Koi_Oe", txtOrgEd1.Text))
                .Parameters.Add(New SqlClient.SqlParameter("@Datum", txtInvOptDatum.Value))
                .ExecuteNonQuery()

                .CommandText = "SELECT COUNT(*) from ##Zal"
                .CommandType = CommandType.Text
                .Parameters.Clear()
                dr = .ExecuteReader()
                BrojRec = 0
                If dr.Read Then
                    BrojRec = Konv.ObjVoInt(dr(0))
                End If
                dr.Close()
                ' This check uses the ##Zal count, not the earlier exclusion count, because
                ' BrojRec is reset above.
                If BrojRec = 0 Then
                    Javi("Warning: 0 recods affected, file will be empty")
                    Javi("The Flat File was not created!")
                    Exit Sub
                End If


                Javi("Writing " & BrojRec & " records to Flat File: " & PlainFileName)


                sSQLLinija = "bcp ##Zal out """ & PlainFileName & """ -c" & _
                        " -C850" & _
                        " -S " & ImeNaSQLServerot & _
                        " -U" & ImeNaUserot & _
                        " -P" & Passwordot & _
                        " -t""|"""

                If PokreniBcp(sSQLLinija) <> 0 Then
                    Javi("ERROR: bcp did not complete successfully.")
                    Javi(vbCrLf & "Operation terminated!")
                    Exit Sub
                End If
                Javi("Done!")
            End With

        Catch ex As Exception
            Javi("ERROR: " & ex.Message)
            Javi(vbCrLf & "Operation terminated!")
            Exit Sub
        End Try

        ' Every failure path inside the Try exits first, so transmission happens only after bcp
        ' succeeded.
        If chkAutoTrans.CheckState = CheckState.Checked Then
            PratiPoFTP(PlainFileName)
        End If
    End Sub


    ''' <summary>
    ''' Drops the first four characters, "bcp ", and passes the rest to bcp as its arguments, so
    ''' every caller must start the line with "bcp ". No window is shown, the call blocks until bcp
    ''' exits, and the exit code is returned so that 0 means success.
    ''' </summary>
    Private Function PokreniBcp(ByVal sLinija As String) As Integer
        Dim psi As New Diagnostics.ProcessStartInfo("bcp", sLinija.Substring(4))
        psi.UseShellExecute = False
        psi.CreateNoWindow = True
        Using p As Diagnostics.Process = Diagnostics.Process.Start(psi)
            p.WaitForExit()
            Return p.ExitCode
        End Using
    End Function

    ''' <summary>
    ''' Tests only that the script file exists under sPateka. It does not check whether the script
    ''' can run.
    ''' </summary>
    Private Function DaliPostoiBat() As Boolean
        Dim InfoZaPrat As IO.FileInfo
        InfoZaPrat = New IO.FileInfo(sPateka & "\" & sImeBatch)

        If InfoZaPrat.Exists = False Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Checks the directory quietly, refuses to go on without the script, then runs it and blocks
    ''' until it ends. Javi logs END whatever the script's result.
    ''' </summary>
    Private Sub PratiPoFTP(ByVal FiljanFajl As String)
        Dim sSQLLinija As String

        If TivkoProveriDir() = False Then
            Exit Sub
        End If

        If DaliPostoiBat() = False Then
            Javi("ERROR: Transmission Batch File does not exist!")
            Exit Sub
        End If

        Javi("Starting automatic transmission...")
        Javi("Sending file: " & FiljanFajl)


        ' The script path and the file path are joined by one space, for example
        ' "C:\ExpIxlatia\Prati.bat C:\ExpIxlatia\MK_Inventory_...dat", and the file path reaches
        ' the script as its first argument.
        sSQLLinija = sPateka & "\" & sImeBatch & " " & FiljanFajl

        Shell(sSQLLinija, AppWinStyle.NormalFocus, True)

        Javi("END")


    End Sub

    ''' <summary>
    ''' Keeps only digits, skips any other character, and stops at the first '+' or '.'. It then
    ''' left-pads the result with zeros to iDolz. For example, "12.5" keeps "12" and with iDolz 3
    ''' gives "012", while "-7" keeps "7" and with 2 gives "07". Longer results are not cut.
    ''' </summary>
    Private Function SrediSifra(ByVal sBaraj As String, ByVal iDolz As Integer) As String
        Dim i As Integer
        Dim sTmp As String
        Dim cTmp As Char
        sTmp = ""


        For i = 0 To sBaraj.Length - 1
            cTmp = sBaraj.Chars(i)
            If cTmp >= "0" And cTmp <= "9" Then
                sTmp += cTmp
            Else

                Select Case cTmp
                    Case "+"c, "."c
                        Exit For
                End Select


            End If
        Next
        sBaraj = sTmp.PadLeft(iDolz, "0"c)
        SrediSifra = sBaraj

    End Function

    Protected Overrides Function TocnaVisina() As Integer
        Return 550


    End Function

    Private Sub btnMaterial_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMaterial.CheckedChanged
        If btnMaterial.Checked Then
            grboxInvOpt.Text = "Material Export Options"

        End If
    End Sub

    Private Sub btnInventory_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInventory.CheckedChanged
        If btnInventory.Checked Then
            grboxInvOpt.Text = "Inventory Export Options"
        End If
    End Sub


    ''' <summary>
    ''' With Novo True, the log is replaced by a single line prefixed with the time, which starts a
    ''' fresh log for each export. With False, the text is appended without a time. DoEvents lets
    ''' the box repaint during the long synchronous database and bcp calls.
    ''' </summary>
    Private Sub Javi(ByVal Sto As String, ByVal Novo As Boolean)
        Dim VrTekst As String


        VrTekst = "[" & SrediSifra(DateTime.Now.Hour.ToString, 2) & ":" & _
                  SrediSifra(DateTime.Now.Minute.ToString, 2) & ":" & _
                  SrediSifra(DateTime.Now.Second.ToString, 2) & "] "

        If Novo Then
            TekstPoraki.Text = VrTekst & Sto & vbCrLf
        Else
            TekstPoraki.AppendText(Sto & vbCrLf)
        End If

        TekstPoraki.ScrollToCaret()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Appends without the time prefix, so only lines written with Novo True carry a timestamp.
    ''' </summary>
    Private Sub Javi(ByVal Sto As String)
        Dim VrTekst As String


        VrTekst = "[" & SrediSifra(DateTime.Now.Hour.ToString, 2) & ":" & _
                  SrediSifra(DateTime.Now.Minute.ToString, 2) & ":" & _
                  SrediSifra(DateTime.Now.Second.ToString, 2) & "] "

        TekstPoraki.AppendText(Sto & vbCrLf)

        TekstPoraki.ScrollToCaret()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' After the unit code is validated, focus jumps straight to the export date field.
    ''' </summary>
    Private Sub txtOrgEd1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtOrgEd1.Validated
        Me.ActiveControl = Me.txtInvOptDatum


    End Sub
End Class
