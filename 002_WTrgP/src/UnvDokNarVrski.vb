''' <summary>
''' Wraps a set of stored procedures that release, link, top up, check and close orders, and that
''' set an order's realization status. Each public action follows the same path: it validates or
''' asks for input, asks for confirmation, begins one transaction on the shared connection cn, and
''' hands that transaction to a private helper that runs one stored procedure. The helpers never
''' commit or roll back; the caller owns the transaction and decides from the helper's Boolean
''' result and its ByRef message. MozeVnesIzmNar and Zatv_Komisioniranje are called with the order
''' key and run directly on cn without a transaction.
''' </summary>
Public Class UnvDokNarVrski

    ''' <summary>
    ''' Releases the order identified by wNarId through Oslobodi_1_Nar inside its own transaction,
    ''' and shows either the procedure's refusal text or a success message.
    ''' </summary>
    Public Shared Function OslobodiNar(ByVal wNarId As Int32, ByVal wSifra_Nar As Int32) As Boolean
        Dim EdnaTrans As SqlClient.SqlTransaction
        Dim bUspesno As Boolean
        Dim wPoraka As String
        Dim sNorrelor As String = "oslobodi-vrski-dok"

        Application.DoEvents()
        ' An order code of 22 switches only the confirmation prompt key; the release itself runs
        ' the same way for every code.
        If wSifra_Nar = 22 Then sNorrelor = "izbrisi-kons-nar"

        ' Declining here returns before any transaction is begun, so nothing is left open on cn.
        If Msg.Norrelor(sNorrelor, DaNe.Ne) = False Then Return False
        Application.DoEvents()

        bUspesno = True
        Try
            ' The transaction is opened on the shared connection, and every command run while it
            ' is pending must be given this same transaction object.
            EdnaTrans = cn.BeginTransaction()

            If bUspesno Then bUspesno = Oslobodi_1_Nar(EdnaTrans, wNarId, wPoraka)
            
            ' A False result means either the procedure answered "N" or the helper caught an
            ' exception; in both cases the helper has put the text to show into wPoraka.
            If bUspesno = False Then
                EdnaTrans.Rollback()
                If wPoraka <> "" Then MsgBox(wPoraka)
            Else
                EdnaTrans.Commit()
                Msg.Kazi("dok-e-osloboden")
            End If
        Catch eee As Exception
            ' EdnaTrans is still Nothing if BeginTransaction itself threw, so the rollback is
            ' wrapped on its own so that its failure cannot hide the original exception message
            ' shown below.
            Try
                EdnaTrans.Rollback()
            Catch eee1 As Exception
            End Try
            If wPoraka <> "" Then MsgBox(wPoraka)
            MsgBox(eee.Message)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Runs sp_vm_oslob_dok for one order inside the caller's transaction. The procedure reports
    ''' through two output parameters: a one-character flag and a reason of up to 400 characters.
    ''' Any exception is caught and turned into a False result, with its message in wPoraka, so the
    ''' caller rolls back.
    ''' </summary>
    Private Shared Function Oslobodi_1_Nar(ByVal EdnaTrans As SqlClient.SqlTransaction, ByVal wNarId As Int32, ByRef wPoraka As String) As Boolean
        Dim bUspesno As Boolean = False
        Dim cmd As New SqlClient.SqlCommand
        Dim sRez As String

        Try
            With cmd
                .Connection = cn
                .Transaction = EdnaTrans
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_vm_oslob_dok"

                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@NarID", wNarId))
                ' Output parameters are declared with an explicit type and size so the provider
                ' can receive the returned values; a longer reason from the procedure is cut to
                ' 400 characters.
                .Parameters.Add(New SqlClient.SqlParameter("@Oslobodeno", SqlDbType.Char, 1))
                .Parameters("@Oslobodeno").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@OpisGrs", SqlDbType.VarChar, 400))
                .Parameters("@OpisGrs").Direction = ParameterDirection.Output

                .ExecuteNonQuery()
                sRez = Konv.ObjVoStr(.Parameters("@Oslobodeno").Value)
                ' Only the flag "N" counts as a refusal; any other returned value is treated as
                ' success, and wPoraka is then left unchanged.
                If sRez = "N" Then
                    wPoraka = Konv.ObjVoStr(.Parameters("@OpisGrs").Value)
                    bUspesno = False
                Else
                    bUspesno = True
                End If
            End With
        Catch eee As Exception
            wPoraka = eee.Message
        End Try
        Return bUspesno
    End Function

    ''' <summary>
    ''' Links order wNarId1 to a second document given by its three key parts through
    ''' sp_vm_vrzi_dok, in the caller's transaction. Its output contract and error handling are the
    ''' same as Oslobodi_1_Nar's.
    ''' </summary>
    Private Shared Function Vrzi_1_Nar(ByVal EdnaTrans As SqlClient.SqlTransaction, ByVal wNarId1 As Int32, _
        ByVal wSifra_Oe As String, ByVal wSifra_Dok As String, ByVal wBroj_Dok As String, ByRef wPoraka As String) As Boolean

        Dim bUspesno As Boolean = False
        Dim cmd As New SqlClient.SqlCommand
        Dim sRez As String

        Try
            With cmd
                .Connection = cn
                .Transaction = EdnaTrans
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_vm_vrzi_dok"

                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@NarID1", wNarId1))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe2", wSifra_Oe))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar2", wSifra_Dok))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar2", wBroj_Dok))
                .Parameters.Add(New SqlClient.SqlParameter("@Oslobodeno", SqlDbType.Char, 1))
                .Parameters("@Oslobodeno").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@OpisGrs", SqlDbType.VarChar, 400))
                .Parameters("@OpisGrs").Direction = ParameterDirection.Output

                .ExecuteNonQuery()
                sRez = Konv.ObjVoStr(.Parameters("@Oslobodeno").Value)
                If sRez = "N" Then
                    wPoraka = Konv.ObjVoStr(.Parameters("@OpisGrs").Value)
                    bUspesno = False
                Else
                    bUspesno = True
                End If
            End With
        Catch eee As Exception
            wPoraka = eee.Message
        End Try
        Return bUspesno
    End Function

    ''' <summary>
    ''' Asks the user for the document to link to, confirms, then runs Vrzi_1_Nar in one
    ''' transaction. The wSifra_Nar argument is not used in the body.
    ''' </summary>
    Public Shared Function VrziNar(ByVal wNarId As Int32, ByVal wSifra_Nar As Int32) As Boolean
        Dim EdnaTrans As SqlClient.SqlTransaction
        Dim bUspesno As Boolean
        Dim wPoraka As String

        Dim wOE As String = ""
        Dim wNar As String = ""
        Dim wBroj As String = ""
        ' The dialog must be closed with its Izbra flag set; otherwise the method returns before
        ' reading any of the three fields.
        Dim frmPMK As NorrelorKojNar = New NorrelorKojNar("a-qwe")
        frmPMK.ShowDialog()
        Application.DoEvents()
        If frmPMK.Izbra Then
            wOE = frmPMK.txtOE.Text.Trim
            wNar = frmPMK.txtNar.Text.Trim
            wBroj = frmPMK.txtBroj.Text.Trim
        Else
            Return False
        End If
        ' Every one of the three trimmed fields must convert to a positive integer; for example
        ' "5", "0" and "12" fail on the middle field and return False without any message.
        If Konv.TxtVoInt(wOE) <= 0 OrElse Konv.TxtVoInt(wNar) <= 0 OrElse Konv.TxtVoInt(wBroj) <= 0 Then Return False

        If Msg.Norrelor("vrzi-dok-dali", DaNe.Ne) = False Then Return False
        Application.DoEvents()

        bUspesno = True
        Try
            EdnaTrans = cn.BeginTransaction()

            If bUspesno Then bUspesno = Vrzi_1_Nar(EdnaTrans, wNarId, wOE, wNar, wBroj, wPoraka)

            If bUspesno = False Then
                EdnaTrans.Rollback()
                If wPoraka <> "" Then MsgBox(wPoraka)
            Else
                EdnaTrans.Commit()
                Msg.Kazi("dok-e-vrzan")
            End If
        Catch eee As Exception
            Try
                EdnaTrans.Rollback()
            Catch eee1 As Exception
            End Try
            If wPoraka <> "" Then MsgBox(wPoraka)
            MsgBox(eee.Message)
        End Try
        Return True
    End Function
 
    ''' <summary>
    ''' Checks through sp_vm_moze_izm_nar whether the order given by unit, type and number may be
    ''' entered or changed. It runs on cn without a transaction, so it must not be called while a
    ''' transaction is pending on that connection.
    ''' </summary>
    Public Shared Function MozeVnesIzmNar(ByVal wSifra_Oe As String, ByVal wSifra_Nar As String, _
        ByVal wBroj_Nar As String, ByRef wPoraka As String, ByVal wProverkaZaNov As Boolean) As Boolean

        Dim cmd As New SqlClient.SqlCommand
        Dim sRez As String
        Dim bUspesno As Boolean = False

        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_vm_moze_izm_nar"

                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", wSifra_Oe))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", wSifra_Nar))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar", wBroj_Nar))
                .Parameters.Add(New SqlClient.SqlParameter("@Moze", SqlDbType.Char, 1))
                .Parameters("@Moze").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@OpisGrs", SqlDbType.VarChar, 400))
                .Parameters("@OpisGrs").Direction = ParameterDirection.Output

                .ExecuteNonQuery()
                sRez = Konv.ObjVoStr(.Parameters("@Moze").Value)
                ' "N" is always a refusal, while "X" is a refusal only when wProverkaZaNov is
                ' False. For example, X with wProverkaZaNov True returns True with no message, but
                ' X with it False returns False and loads the reason into wPoraka.
                If sRez = "N" OrElse (sRez = "X" AndAlso Not wProverkaZaNov) Then
                    wPoraka = Konv.ObjVoStr(.Parameters("@OpisGrs").Value)
                    bUspesno = False
                Else
                    bUspesno = True
                End If
            End With
        Catch eee As Exception
            bUspesno = True
            wPoraka = eee.Message
        End Try
        Return bUspesno
    End Function

    ''' <summary>
    ''' Adds order wNarId to another order chosen in the dialog, through Dopolna_1_Nar in one
    ''' transaction, after checking the order types on both sides.
    ''' </summary>
    Public Shared Function DodajDopolna(ByVal wNarId As Int32, ByVal wSifra_Nar As Int32) As Boolean
        Dim EdnaTrans As SqlClient.SqlTransaction
        Dim bUspesno As Boolean
        Dim wPoraka As String

        Dim wOE As String = ""
        Dim wNar As String = ""
        Dim wBroj As String = ""
        Dim frmPMK As NorrelorKojNar = New NorrelorKojNar("a-konsol-vo-nar")
        ' The source order type is checked before the dialog is shown, so only codes 20 and 21
        ' reach the selection; any other code ends with a message box.
        If wSifra_Nar <> 20 AndAlso wSifra_Nar <> 21 Then
            MsgBox("Moze se dopunjavati samo preko vrste narudzbi 20 i 21")
            Return False
        End If
        frmPMK.ShowDialog()
        Application.DoEvents()
        If frmPMK.Izbra Then
            wOE = frmPMK.txtOE.Text.Trim
            wNar = frmPMK.txtNar.Text.Trim
            wBroj = frmPMK.txtBroj.Text.Trim
        Else
            Return False
        End If
        If Konv.TxtVoInt(wOE) <= 0 OrElse Konv.TxtVoInt(wNar) <= 0 OrElse Konv.TxtVoInt(wBroj) <= 0 Then Return False
        ' The chosen target type must convert to exactly 23. For example, unit 1, type 24, number
        ' 7 passes the positivity test above but is rejected here.
        If Konv.TxtVoInt(wNar) <> 23 Then
            MsgBox("Moze se dodavati samo u vrstu narudzbe 23")
            Return False
        End If

        If Msg.Norrelor("dodaj-dopolna-dali", DaNe.Ne) = False Then Return False
        Application.DoEvents()

        bUspesno = True
        Try
            EdnaTrans = cn.BeginTransaction()

            If bUspesno Then bUspesno = Dopolna_1_Nar(EdnaTrans, wNarId, wOE, wNar, wBroj, wPoraka)

            If bUspesno = False Then
                EdnaTrans.Rollback()
                If wPoraka <> "" Then MsgBox(wPoraka)
            Else
                EdnaTrans.Commit()
                ' The success message key is the same one VrziNar uses.
                Msg.Kazi("dok-e-vrzan")
            End If
        Catch eee As Exception
            Try
                EdnaTrans.Rollback()
            Catch eee1 As Exception
            End Try
            If wPoraka <> "" Then MsgBox(wPoraka)
            MsgBox(eee.Message)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Runs sp_vm_dodaj_dopolna with the source order id and the target's three key parts in the
    ''' caller's transaction, reading the same "N"-means-refusal flag and reason as the other
    ''' helpers.
    ''' </summary>
    Private Shared Function Dopolna_1_Nar(ByVal EdnaTrans As SqlClient.SqlTransaction, ByVal wNarId1 As Int32, _
        ByVal wSifra_Oe As String, ByVal wSifra_Dok As String, ByVal wBroj_Dok As String, ByRef wPoraka As String) As Boolean

        Dim bUspesno As Boolean = False
        Dim cmd As New SqlClient.SqlCommand
        Dim sRez As String

        Try
            With cmd
                .Connection = cn
                .Transaction = EdnaTrans
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_vm_dodaj_dopolna"

                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@NarID1", wNarId1))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe2", wSifra_Oe))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar2", wSifra_Dok))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar2", wBroj_Dok))
                .Parameters.Add(New SqlClient.SqlParameter("@Oslobodeno", SqlDbType.Char, 1))
                .Parameters("@Oslobodeno").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@OpisGrs", SqlDbType.VarChar, 400))
                .Parameters("@OpisGrs").Direction = ParameterDirection.Output

                .ExecuteNonQuery()
                sRez = Konv.ObjVoStr(.Parameters("@Oslobodeno").Value)
                If sRez = "N" Then
                    wPoraka = Konv.ObjVoStr(.Parameters("@OpisGrs").Value)
                    bUspesno = False
                Else
                    bUspesno = True
                End If
            End With
        Catch eee As Exception
            wPoraka = eee.Message
        End Try
        Return bUspesno
    End Function

    ''' <summary>
    ''' Asks sp_vm_zatv_komis to close picking for the order given by its three key parts, on cn
    ''' without a transaction; a returned "N" gives False with the reason in wPoraka.
    ''' </summary>
    Public Shared Function Zatv_Komisioniranje(ByVal wSifra_Oe As String, ByVal wSifra_Nar As String, _
        ByVal wBroj_Nar As String, ByRef wPoraka As String) As Boolean

        Dim cmd As New SqlClient.SqlCommand
        Dim sRez As String
        Dim bUspesno As Boolean = False

        Try
            With cmd
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_vm_zatv_komis"

                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", wSifra_Oe))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Nar", wSifra_Nar))
                .Parameters.Add(New SqlClient.SqlParameter("@Broj_Nar", wBroj_Nar))
                .Parameters.Add(New SqlClient.SqlParameter("@Moze", SqlDbType.Char, 1))
                .Parameters("@Moze").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@OpisGrs", SqlDbType.VarChar, 400))
                .Parameters("@OpisGrs").Direction = ParameterDirection.Output

                .ExecuteNonQuery()
                sRez = Konv.ObjVoStr(.Parameters("@Moze").Value)
                If sRez = "N" Then
                    wPoraka = Konv.ObjVoStr(.Parameters("@OpisGrs").Value)
                    bUspesno = False
                Else
                    bUspesno = True
                End If
            End With
        Catch eee As Exception
            bUspesno = True
            wPoraka = eee.Message
        End Try
        Return bUspesno
    End Function

    ''' <summary>
    ''' Lets the user enter a new realization status for order wNarId, confirms it with the value
    ''' shown, and stores it through Setiraj_1_StatusRealiz in one transaction. The wSifra_Nar
    ''' argument is not used in the body.
    ''' </summary>
    Public Shared Function SetStatusNarRealiz(ByVal wNarId As Int32, ByVal wSifra_Nar As Int32) As Boolean
        Dim EdnaTrans As SqlClient.SqlTransaction
        Dim bUspesno As Boolean
        Dim wPoraka As String
        Dim wNovStatus As String

        ' A non-positive order id ends the method before any prompt is shown.
        If Konv.ObjVoInt(wNarId) <= 0 Then Return False
        Application.DoEvents()

nov_txt:
        ' Returning False from the prompt (the user gives up) ends the method; otherwise
        ' wNovStatus holds the entered text.
        If Izbor.Opcii("setiraj-status-realiz", "nov-status-realiz", _
            wNovStatus, 3) = False Then Return False
        ' The trimmed status may be at most one character, and an empty one is accepted. For
        ' example " R " passes as "R", while "RX" clears the value and jumps back to ask again, so
        ' the loop continues until a short enough entry or a cancel.
        If wNovStatus.Trim.Length > 1 Then wNovStatus = "" : GoTo nov_txt
        wNovStatus = wNovStatus.Trim

        ' The confirmation receives the new status so the user sees the exact value before
        ' anything is written.
        If Msg.Norrelor("da-se-postavi-status-realiz", wNovStatus, DaNe.Ne, True) = False Then Return False
        Application.DoEvents()

        bUspesno = True
        Try
            EdnaTrans = cn.BeginTransaction()

            If bUspesno Then bUspesno = Setiraj_1_StatusRealiz(EdnaTrans, wNarId, wNovStatus, wPoraka)

            If bUspesno = False Then
                EdnaTrans.Rollback()
                If wPoraka <> "" Then MsgBox(wPoraka)
            Else
                EdnaTrans.Commit()
                Msg.Kazi("smenet-status-realiz")
            End If
        Catch eee As Exception
            Try
                EdnaTrans.Rollback()
            Catch eee1 As Exception
            End Try
            If wPoraka <> "" Then MsgBox(wPoraka)
            MsgBox(eee.Message)
        End Try
        Return True
    End Function

    Private Shared Function Setiraj_1_StatusRealiz(ByVal EdnaTrans As SqlClient.SqlTransaction, ByVal wNarId1 As Int32, _
        ByVal wRealiziran As String, ByRef wPoraka As String) As Boolean

        Dim bUspesno As Boolean = False
        Dim cmd As New SqlClient.SqlCommand
        Dim sRez As String

        Try
            With cmd
                .Connection = cn
                .Transaction = EdnaTrans
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_vm_set_realiziran"

                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@NarID1", wNarId1))
                ' The status is passed as the trimmed text from the caller, so it can be one
                ' character or empty.
                .Parameters.Add(New SqlClient.SqlParameter("@Realiziran", wRealiziran))
                .Parameters.Add(New SqlClient.SqlParameter("@Moze", SqlDbType.Char, 1))
                .Parameters("@Moze").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@OpisGrs", SqlDbType.VarChar, 400))
                .Parameters("@OpisGrs").Direction = ParameterDirection.Output

                .ExecuteNonQuery()
                sRez = Konv.ObjVoStr(.Parameters("@Moze").Value)
                If sRez = "N" Then
                    wPoraka = Konv.ObjVoStr(.Parameters("@OpisGrs").Value)
                    bUspesno = False
                Else
                    bUspesno = True
                End If
            End With
        Catch eee As Exception
            wPoraka = eee.Message
        End Try
        Return bUspesno
    End Function

End Class
