' Stores and reads per-article price records (SMCenArtNabGlava) through SQL Server stored
' procedures, all on the shared connection cn. ParamOpst builds the shared parameter list for both
' ZacuvajCenGlava and IzmeniCenGlava, and Dodeli_1_Stavka maps one reader row for both
' PodigniCenGlava and PodigniCenGlava_1. The writing methods (ZacuvajCenGlava, IzmeniCenGlava,
' Postavi_NabC_Kata, ZatvoriCenDoDatum) enlist in a transaction the caller opens and owns, and
' return the error text through wPoraka. The reading and checking methods run outside any
' transaction and show errors in a message box. MozeDaSeZatvoriCenDat reloads a record by an ID
' such as the one ImaPreklopuvanje returns, and decides whether that record's validity may be
' closed.
Imports WTrgP.Konv

Public Class BazaTenokSMCenArtNab

#Region "Zachuvaj"

    ''' <summary>
    ''' Inserts a new record and writes the database-generated ID back into cGlavaCen, which is why
    ''' the structure is passed ByRef. It returns True only when the procedure ran without an
    ''' exception. On failure it returns False with the message in wPoraka and leaves commit or
    ''' rollback to the caller. sqlTrans must belong to the shared connection cn, or the command
    ''' cannot execute.
    ''' </summary>
    Public Shared Function ZacuvajCenGlava(ByRef cGlavaCen As SMCenArtNabGlava, ByVal sqlTrans As SqlClient.SqlTransaction, ByRef wPoraka As String) As Boolean

        Dim cmdIns As New SqlClient.SqlCommand

        Dim sGreska As String
        ZacuvajCenGlava = False

        Try
            With cmdIns
                .Transaction = sqlTrans
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SM_ZacuvajSMCenArtNab"
                .Parameters.Clear()

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", cGlavaCen.Sifra_Art))
                ' The ID parameter is declared BigInt with no value and marked as output. The
                ' procedure fills it, and it is readable only after ExecuteNonQuery.
                .Parameters.Add(New SqlClient.SqlParameter("@SMCenArtNabID", SqlDbType.BigInt))
                .Parameters("@SmCenArtNabID").Direction = ParameterDirection.Output

                ' Adds the remaining fields after the article code and ID, so both the insert and
                ' the update send the same set of parameters.
                ParamOpst(cmdIns, cGlavaCen)

                .ExecuteNonQuery()

                ' The BigInt output is narrowed to the Integer field SmCenArtNabId through
                ' ObjVoInt.
                cGlavaCen.SmCenArtNabId = ObjVoInt(cmdIns.Parameters("@SmCenArtNabId").Value)

            End With

            ZacuvajCenGlava = True

        Catch ex As Exception
            sGreska = ex.Message
            wPoraka = sGreska
        End Try

    End Function

#End Region

#Region "Izmeni"

    ''' <summary>
    ''' Updates an existing record. The record is identified by cGlavaCen.SmCenArtNabId, which is
    ''' sent as an ordinary input here rather than an output. cGlavaCen is ByVal, so nothing is
    ''' written back to the caller. The return value and wPoraka follow the same pattern as
    ''' ZacuvajCenGlava.
    ''' </summary>
    Public Shared Function IzmeniCenGlava(ByVal cGlavaCen As SMCenArtNabGlava, ByVal sqlTrans As SqlClient.SqlTransaction, ByRef wPoraka As String) As Boolean

        Dim cmdIns As New SqlClient.SqlCommand

        Dim sGreska As String

        IzmeniCenGlava = False

        Try
            With cmdIns
                .Transaction = sqlTrans
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SM_IzmeniSMCenArtNab"
                .Parameters.Clear()

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", cGlavaCen.Sifra_Art))
                .Parameters.Add(New SqlClient.SqlParameter("@SMCenArtNabID", cGlavaCen.SmCenArtNabId))

                ParamOpst(cmdIns, cGlavaCen)

                .ExecuteNonQuery()

            End With

            IzmeniCenGlava = True

        Catch ex As Exception
            sGreska = ex.Message
            wPoraka = sGreska
        End Try

    End Function

    ''' <summary>
    ''' Appends every field except the article code and ID to cmdAz, one named parameter each, in
    ''' the order the structure groups them. That order is the header, then the five discount tiers,
    ''' then the quantity and amount pairs for tiers 4 and 5. Both save and update depend on this,
    ''' so a field added to the structure must be added here to reach the database.
    ''' </summary>
    Private Shared Sub ParamOpst(ByVal cmdAz As SqlClient.SqlCommand, ByVal cGlavaCen As SMCenArtNabGlava)

        With cmdAz

            .Parameters.Add(New SqlClient.SqlParameter("@SMCenArtNab_Ime", cGlavaCen.SmCenArtNab_Ime))
            .Parameters.Add(New SqlClient.SqlParameter("@CenaNab", cGlavaCen.CenaNab))
            .Parameters.Add(New SqlClient.SqlParameter("@Vazi_Od", cGlavaCen.Vazi_Od))
            .Parameters.Add(New SqlClient.SqlParameter("@Vazi_Do", cGlavaCen.Vazi_Do))
            .Parameters.Add(New SqlClient.SqlParameter("@TipRedAkc", cGlavaCen.TipRedAkc))
            .Parameters.Add(New SqlClient.SqlParameter("@Aktiven", cGlavaCen.Aktiven))

            ' A group ID of 0 means no group, so the @SMCenArtNabGrupenID parameter is left out of
            ' the call entirely rather than sent as zero.
            If cGlavaCen.SMCenArtNabGrupenId <> 0 Then
                .Parameters.Add(New SqlClient.SqlParameter("@SMCenArtNabGrupenID", cGlavaCen.SMCenArtNabGrupenId))
            End If

            ' The customer code is sent only when it is not blank after trimming. An empty or
            ' all-space code omits @Sifra_Kup from the call. The value sent is the untrimmed
            ' field.
            If ObjVoStr(cGlavaCen.Sifra_Kup).Trim <> "" Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", cGlavaCen.Sifra_Kup))
            End If
            ' Each of the five tiers sends the same five values: a percentage, two hierarchy
            ' codes, an Iskaz_Fra flag and its own active flag. Only tiers 4 and 5 carry the extra
            ' quantity and amount values added below.
            .Parameters.Add(New SqlClient.SqlParameter("@RabatProc1", cGlavaCen.RabatProc1))
            .Parameters.Add(New SqlClient.SqlParameter("@Dod_HierRab1", cGlavaCen.Dod_HierRab1))
            .Parameters.Add(New SqlClient.SqlParameter("@Dod_HierDob1", cGlavaCen.Dod_HierDob1))
            .Parameters.Add(New SqlClient.SqlParameter("@Iskaz_Fra1", cGlavaCen.Iskaz_Fra1))
            .Parameters.Add(New SqlClient.SqlParameter("@SmCenArtNabStaAktiven1", cGlavaCen.SmCenArtNabStaAktiven1))
            .Parameters.Add(New SqlClient.SqlParameter("@RabatProc2", cGlavaCen.RabatProc2))
            .Parameters.Add(New SqlClient.SqlParameter("@Dod_HierRab2", cGlavaCen.Dod_HierRab2))
            .Parameters.Add(New SqlClient.SqlParameter("@Dod_HierDob2", cGlavaCen.Dod_HierDob2))
            .Parameters.Add(New SqlClient.SqlParameter("@Iskaz_Fra2", cGlavaCen.Iskaz_Fra2))
            .Parameters.Add(New SqlClient.SqlParameter("@SmCenArtNabStaAktiven2", cGlavaCen.SmCenArtNabStaAktiven2))
            .Parameters.Add(New SqlClient.SqlParameter("@RabatProc3", cGlavaCen.RabatProc3))
            .Parameters.Add(New SqlClient.SqlParameter("@Dod_HierRab3", cGlavaCen.Dod_HierRab3))
            .Parameters.Add(New SqlClient.SqlParameter("@Dod_HierDob3", cGlavaCen.Dod_HierDob3))
            .Parameters.Add(New SqlClient.SqlParameter("@Iskaz_Fra3", cGlavaCen.Iskaz_Fra3))
            .Parameters.Add(New SqlClient.SqlParameter("@SmCenArtNabStaAktiven3", cGlavaCen.SmCenArtNabStaAktiven3))
            .Parameters.Add(New SqlClient.SqlParameter("@RabatProc4", cGlavaCen.RabatProc4))
            .Parameters.Add(New SqlClient.SqlParameter("@Dod_HierRab4", cGlavaCen.Dod_HierRab4))
            .Parameters.Add(New SqlClient.SqlParameter("@Dod_HierDob4", cGlavaCen.Dod_HierDob4))
            .Parameters.Add(New SqlClient.SqlParameter("@Iskaz_Fra4", cGlavaCen.Iskaz_Fra4))
            .Parameters.Add(New SqlClient.SqlParameter("@SmCenArtNabStaAktiven4", cGlavaCen.SmCenArtNabStaAktiven4))
            .Parameters.Add(New SqlClient.SqlParameter("@RabatProc5", cGlavaCen.RabatProc5))
            .Parameters.Add(New SqlClient.SqlParameter("@Dod_HierRab5", cGlavaCen.Dod_HierRab5))
            .Parameters.Add(New SqlClient.SqlParameter("@Dod_HierDob5", cGlavaCen.Dod_HierDob5))
            .Parameters.Add(New SqlClient.SqlParameter("@Iskaz_Fra5", cGlavaCen.Iskaz_Fra5))
            .Parameters.Add(New SqlClient.SqlParameter("@SmCenArtNabStaAktiven5", cGlavaCen.SmCenArtNabStaAktiven5))
            .Parameters.Add(New SqlClient.SqlParameter("@KolicDog4", cGlavaCen.KolicDog4))
            .Parameters.Add(New SqlClient.SqlParameter("@KolicDog5", cGlavaCen.KolicDog5))
            .Parameters.Add(New SqlClient.SqlParameter("@IznosDog4", cGlavaCen.IznosDog4))
            .Parameters.Add(New SqlClient.SqlParameter("@IznosDog5", cGlavaCen.IznosDog5))


        End With

    End Sub
#End Region

#Region "Podigni Glava"

    ''' <summary>
    ''' Loads all records for one article into acGlavaCen and returns True when at least one row was
    ''' read. With no rows, nPok stays -1 and the final ReDim to -1 leaves a zero-length array, with
    ''' the function returning False.
    ''' </summary>
    Public Shared Function PodigniCenGlava(ByVal wSifra_Art As String, ByRef acGlavaCen() As SMCenArtNabGlava, ByRef wPoraka As String) As Boolean

        Dim nPok, nBroj As Integer
        Dim cmdSel As SqlClient.SqlCommand
        Dim sqlRead As SqlClient.SqlDataReader = Nothing
        Dim sProc As String
        PodigniCenGlava = False

        ' nPok is the index of the last filled slot, and nBroj is the current upper bound. The
        ' array starts with 101 slots (0 to 100).
        nPok = -1
        nBroj = 100
        ReDim acGlavaCen(nBroj)

        Try
            cmdSel = New SqlClient.SqlCommand
            sProc = "SP_SM_Podigni_SMCenArtNab"
            With cmdSel
                .CommandType = CommandType.StoredProcedure
                .CommandText = sProc
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", wSifra_Art))
                sqlRead = .ExecuteReader()
            End With

            With sqlRead
                Do While .Read

                    nPok = nPok + 1
                    ' The capacity doubles when a row would land past the upper bound. For
                    ' example, the 102nd row gives nPok = 101 > 100, so nBroj becomes 200 and the
                    ' array grows to 0..200 while keeping its contents.
                    If nPok > nBroj Then
                        nBroj = nBroj * 2
                        ReDim Preserve acGlavaCen(nBroj)
                    End If

                    ' The element is passed ByRef, so Dodeli_1_Stavka fills the array slot in
                    ' place.
                    Dodeli_1_Stavka(acGlavaCen(nPok), sqlRead)
                    PodigniCenGlava = True

                Loop
                ' The reader is closed before the array is trimmed. An open reader blocks further
                ' commands on the shared connection cn.
                .Close()
                '-----------------
                're namesti i ja golemina za sogolemi od realnata
                ReDim Preserve acGlavaCen(nPok)

            End With

        Catch ex As Exception
            ' On an error the array keeps its enlarged size with unfilled entries and the
            ' function returns False. The message goes to a message box and wPoraka is not set.
            PodigniCenGlava = False
            ' The reader may be Nothing if the failure happened before ExecuteReader, so the close
            ' is wrapped to swallow that second error.
            Try
                sqlRead.Close()
            Catch
            End Try
            MsgBox(ex.Message)
        End Try

    End Function

#End Region

#Region "Daj 1 cena glava"

    ''' <summary>
    ''' Copies one reader row into cGlavaCen by column name and marks ImaPodatok True. Strings are
    ''' trimmed, except Sifra_Kup, which keeps any padding from the database. The structure's
    ''' Aktiven field is read from the column named SmCenArtNabAktiven, not Aktiven. A column
    ''' missing from the procedure's result raises an exception that goes to the caller's Catch.
    ''' </summary>
    Private Shared Function Dodeli_1_Stavka(ByRef cGlavaCen As SMCenArtNabGlava, ByVal sqlRead As SqlClient.SqlDataReader) As Boolean

        With sqlRead
            cGlavaCen.Sifra_Art = ObjVoStr(.Item("Sifra_Art")).Trim
            cGlavaCen.SmCenArtNabId = ObjVoInt(.Item("SmCenArtNabId"))
            cGlavaCen.SmCenArtNab_Ime = ObjVoStr(.Item("SmCenArtNab_Ime")).Trim
            cGlavaCen.CenaNab = ObjVoDec(.Item("CenaNab"))
            cGlavaCen.Vazi_Od = ObjVoDate(.Item("Vazi_Od"))
            cGlavaCen.Vazi_Do = ObjVoDate(.Item("Vazi_Do"))
            cGlavaCen.TipRedAkc = ObjVoStr(.Item("TipRedAkc")).Trim
            cGlavaCen.Aktiven = ObjVoStr(.Item("SmCenArtNabAktiven")).Trim

            cGlavaCen.Sifra_Kup = ObjVoStr(.Item("Sifra_Kup"))
            cGlavaCen.SMCenArtNabGrupenId = ObjVoInt(.Item("SmCenArtNabGrupenID"))
            cGlavaCen.RabatProc1 = ObjVoDec(.Item("RabatProc1"))
            cGlavaCen.Dod_HierRab1 = ObjVoStr(.Item("Dod_HierRab1")).Trim
            cGlavaCen.Dod_HierDob1 = ObjVoStr(.Item("Dod_HierDob1")).Trim
            cGlavaCen.Iskaz_Fra1 = ObjVoStr(.Item("Iskaz_Fra1")).Trim
            cGlavaCen.SmCenArtNabStaAktiven1 = ObjVoStr(.Item("SmCenArtNabStaAktiven1")).Trim

            cGlavaCen.RabatProc2 = ObjVoDec(.Item("RabatProc2"))
            cGlavaCen.Dod_HierRab2 = ObjVoStr(.Item("Dod_HierRab2")).Trim
            cGlavaCen.Dod_HierDob2 = ObjVoStr(.Item("Dod_HierDob2")).Trim
            cGlavaCen.Iskaz_Fra2 = ObjVoStr(.Item("Iskaz_Fra2")).Trim
            cGlavaCen.SmCenArtNabStaAktiven2 = ObjVoStr(.Item("SmCenArtNabStaAktiven2")).Trim

            cGlavaCen.RabatProc3 = ObjVoDec(.Item("RabatProc3"))
            cGlavaCen.Dod_HierRab3 = ObjVoStr(.Item("Dod_HierRab3")).Trim
            cGlavaCen.Dod_HierDob3 = ObjVoStr(.Item("Dod_HierDob3")).Trim
            cGlavaCen.Iskaz_Fra3 = ObjVoStr(.Item("Iskaz_Fra3")).Trim
            cGlavaCen.SmCenArtNabStaAktiven3 = ObjVoStr(.Item("SmCenArtNabStaAktiven3")).Trim

            cGlavaCen.RabatProc4 = ObjVoDec(.Item("RabatProc4"))
            cGlavaCen.Dod_HierRab4 = ObjVoStr(.Item("Dod_HierRab4")).Trim
            cGlavaCen.Dod_HierDob4 = ObjVoStr(.Item("Dod_HierDob4")).Trim
            cGlavaCen.Iskaz_Fra4 = ObjVoStr(.Item("Iskaz_Fra4")).Trim
            cGlavaCen.SmCenArtNabStaAktiven4 = ObjVoStr(.Item("SmCenArtNabStaAktiven4")).Trim

            cGlavaCen.RabatProc5 = ObjVoDec(.Item("RabatProc5"))
            cGlavaCen.Dod_HierRab5 = ObjVoStr(.Item("Dod_HierRab5")).Trim
            cGlavaCen.Dod_HierDob5 = ObjVoStr(.Item("Dod_HierDob5")).Trim
            cGlavaCen.Iskaz_Fra5 = ObjVoStr(.Item("Iskaz_Fra5")).Trim
            cGlavaCen.SmCenArtNabStaAktiven5 = ObjVoStr(.Item("SmCenArtNabStaAktiven5")).Trim

            cGlavaCen.KolicDog4 = ObjVoDec(.Item("KolicDog4"))
            cGlavaCen.KolicDog5 = ObjVoDec(.Item("KolicDog5"))
            cGlavaCen.IznosDog4 = ObjVoDec(.Item("IznosDog4"))
            cGlavaCen.IznosDog5 = ObjVoDec(.Item("IznosDog5"))

            cGlavaCen.ImaPodatok = True

        End With

    End Function

    ''' <summary>
    ''' Loads a single record by article code and ID into cGlavaCen. It returns True when the
    ''' procedure yields a row. Only the first row is used, even if more come back. On an exception
    ''' it shows a message box, returns False and leaves wPoraka untouched.
    ''' </summary>
    Public Shared Function PodigniCenGlava_1(ByVal wSifra_Art As String, ByVal wCenArtNabId As Integer, ByRef cGlavaCen As SMCenArtNabGlava, ByRef wPoraka As String) _
                                                                                                                                As Boolean

        Dim cmdSel As SqlClient.SqlCommand
        Dim sqlRead As SqlClient.SqlDataReader = Nothing
        Dim sProc As String

        Dim sGreska As String
        PodigniCenGlava_1 = False

        ' ImaPodatok is cleared first, so when no row comes back the caller sees False rather than
        ' whatever the passed structure held.
        cGlavaCen.ImaPodatok = False

        Try
            cmdSel = New SqlClient.SqlCommand
            sProc = "SP_SM_Podigni_SMCenArtNab_1"
            With cmdSel
                .CommandType = CommandType.StoredProcedure
                .CommandText = sProc
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", wSifra_Art))
                .Parameters.Add(New SqlClient.SqlParameter("@SmCenArtNabId", wCenArtNabId))

                sqlRead = .ExecuteReader()

            End With

            With sqlRead

                If .Read Then

                    Dodeli_1_Stavka(cGlavaCen, sqlRead)
                    If cGlavaCen.SmCenArtNabId > 0 Then
                        cGlavaCen.ImaPodatok = True
                    End If
                    PodigniCenGlava_1 = True

                End If
                .Close()


            End With

        Catch ex As Exception
            sGreska = ex.Message
            Try
                sqlRead.Close()
            Catch
            End Try
            MsgBox(ex.Message)
        End Try

    End Function

#End Region

#Region " Preklopuvanje "

    ''' <summary>
    ''' Asks the database whether cGlavaCen's validity range conflicts with other records of the
    ''' same article. The procedure returns one overlapping record's ID in wPreklopSoId and a count
    ''' in wKolkuPreklop. The function result says only that the call succeeded, so callers must
    ''' inspect the two outputs to learn whether an overlap exists. wPreklopSoId is reset to 0 up
    ''' front, but wKolkuPreklop keeps the caller's value if the call fails.
    ''' </summary>
    Public Shared Function ImaPreklopuvanje(ByVal cGlavaCen As SMCenArtNabGlava, _
                                            ByRef wPreklopSoId As Integer, _
                                            ByRef wKolkuPreklop As Integer) As Boolean

        Dim cmdAz As New SqlClient.SqlCommand
        Dim sGreska As String

        ImaPreklopuvanje = False
        wPreklopSoId = 0

        Try
            With cmdAz

                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SM_ImaPreklop_CenArtNab"
                .Parameters.Clear()

                .Parameters.Add(New SqlClient.SqlParameter("@SmCenArtNabId", cGlavaCen.SmCenArtNabId))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", cGlavaCen.Sifra_Art))
                .Parameters.Add(New SqlClient.SqlParameter("@Vazi_Od", cGlavaCen.Vazi_Od))
                .Parameters.Add(New SqlClient.SqlParameter("@Vazi_Do", cGlavaCen.Vazi_Do))
                .Parameters.Add(New SqlClient.SqlParameter("@TipRedAkc", cGlavaCen.TipRedAkc))
                .Parameters.Add(New SqlClient.SqlParameter("@Aktiven", cGlavaCen.Aktiven))
                ' Both results are declared BigInt outputs and are narrowed to Integer through
                ' ObjVoInt after execution.
                .Parameters.Add(New SqlClient.SqlParameter("@SMCenArtNabID_Preklop", SqlDbType.BigInt))
                .Parameters("@SmCenArtNabID_Preklop").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@Kolku_Preklop", SqlDbType.BigInt))
                .Parameters("@Kolku_Preklop").Direction = ParameterDirection.Output
                .ExecuteNonQuery()

                wPreklopSoId = ObjVoInt(cmdAz.Parameters("@SmCenArtNabId_Preklop").Value)
                wKolkuPreklop = ObjVoInt(cmdAz.Parameters("@Kolku_Preklop").Value)

                ImaPreklopuvanje = True

            End With

        Catch ex As Exception
            sGreska = ex.Message
            MsgBox(ex.Message)
        End Try


    End Function

#End Region


#Region " Za sostojba ponuda "

    ''' <summary>
    ''' Runs a per-article procedure inside the caller's transaction; what it changes in the
    ''' database is not visible here. Returns True on success, or False with the message in wPoraka.
    ''' </summary>
    Public Shared Function Postavi_NabC_Kata(ByVal wSifra_Art As String, ByVal sqlTrans As SqlClient.SqlTransaction, ByRef wPoraka As String) As Boolean

        Dim cmdIns As New SqlClient.SqlCommand
        Dim sGreska As String

        Postavi_NabC_Kata = False

        Try
            With cmdIns
                .Transaction = sqlTrans
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SM_PostaviNabCena_Katart_1Art"
                .Parameters.Clear()

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", wSifra_Art))

                .ExecuteNonQuery()
            End With

            Postavi_NabC_Kata = True

        Catch ex As Exception
            sGreska = ex.Message
            wPoraka = sGreska
        End Try

    End Function

#End Region


#Region " za popolnetost so NabCena "

    ''' <summary>
    ''' Always returns True. The decision is carried by wZatvori_ID, which is set to wPreklopSoId
    ''' only when that record loads with data, starts strictly before cGlavaCen and ends on or
    ''' before cGlavaCen's end. For example, an existing record valid from day 5 to day 20 against a
    ''' new one from day 10 to day 30 qualifies. If the existing one started on day 10 or ran to day
    ''' 40, wZatvori_ID stays 0.
    ''' </summary>
    Public Shared Function MozeDaSeZatvoriCenDat(ByVal cGlavaCen As SMCenArtNabGlava, _
                                                 ByVal wPreklopSoId As Integer, _
                                                 ByRef wZatvori_ID As Integer) As Boolean

        Dim cGlavaCen_Preklop As SMCenArtNabGlava
        Dim wPoraka As String = Nothing

        wZatvori_ID = 0

        ' cGlavaCen_Preklop starts as a default structure. PodigniCenGlava_1 clears its ImaPodatok
        ' before querying, so a missing row cannot pass the check below. Any database error here
        ' is shown by PodigniCenGlava_1 as a message box, and wPoraka is discarded.
        If PodigniCenGlava_1(cGlavaCen.Sifra_Art, wPreklopSoId, cGlavaCen_Preklop, wPoraka) Then
            If cGlavaCen_Preklop.ImaPodatok Then
                If cGlavaCen_Preklop.Vazi_Od < cGlavaCen.Vazi_Od Then
                    If cGlavaCen_Preklop.Vazi_Do <= cGlavaCen.Vazi_Do Then
                        wZatvori_ID = wPreklopSoId
                    End If
                End If
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Sends a record ID, the article code and a date to the procedure that closes the record's
    ''' validity, inside the caller's transaction. The return value and wPoraka follow the same
    ''' pattern as the other writing methods.
    ''' </summary>
    Public Shared Function ZatvoriCenDoDatum(ByVal wSmCenArtNabID As Integer, _
                                             ByVal wSifra_Art As String, _
                                             ByVal wStaviDatum As Date, _
                                             ByVal sqlTrans As SqlClient.SqlTransaction, _
                                             ByRef wPoraka As String) As Boolean

        Dim cmdIns As New SqlClient.SqlCommand
        Dim sGreska As String

        ZatvoriCenDoDatum = False

        Try
            With cmdIns
                .Transaction = sqlTrans
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_SM_Zatvori_Vaznost_CenNab"
                .Parameters.Clear()

                .Parameters.Add(New SqlClient.SqlParameter("@SMCenArtNabID", wSmCenArtNabID))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", wSifra_Art))
                .Parameters.Add(New SqlClient.SqlParameter("@StaviDatum", wStaviDatum))

                .ExecuteNonQuery()
            End With

            ZatvoriCenDoDatum = True

        Catch ex As Exception
            sGreska = ex.Message
            wPoraka = sGreska
        End Try

    End Function

    ''' <summary>
    ''' Asks whether the article's price records leave any dates uncovered. wPopolnet receives the
    ''' one-character flag and wPrvDatProblem the first problem date. Returns True when the call
    ''' succeeded.
    ''' </summary>
    Public Shared Function PopolnetostSoCena(ByVal wSifArt As String, ByRef wPopolnet As String, ByRef wPrvDatProblem As Date) As Boolean

        Dim cmdAz As New SqlClient.SqlCommand
        Dim sGreska As String

        PopolnetostSoCena = False

        ' wPopolnet is preset to "D", so a failed call leaves the caller with "D" while the
        ' function returns False.
        wPopolnet = "D"

        Try
            With cmdAz
                .Connection = cn

                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SM_ImaLi_Datum_BezCenArtNab"
                .Parameters.Clear()

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", wSifArt))
                .Parameters.Add(New SqlClient.SqlParameter("@DobroPopolnet", SqlDbType.Char, 1))
                .Parameters("@DobroPopolnet").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@Datum_PrvProblem", SqlDbType.DateTime))
                .Parameters("@Datum_PrvProblem").Direction = ParameterDirection.Output

                .ExecuteNonQuery()

                wPopolnet = ObjVoStr(cmdAz.Parameters("@DobroPopolnet").Value)
                wPrvDatProblem = ObjVoDate(cmdAz.Parameters("@Datum_PrvProblem").Value)
                PopolnetostSoCena = True

            End With

        Catch ex As Exception
            sGreska = ex.Message
            MsgBox(ex.Message)
        End Try

    End Function
#End Region

#Region " za daj nabC na datum "

    ''' <summary>
    ''' Holds the result of DajNabCenaDat. There are three discount values, an effective discount
    ''' and a net price, plus ImaCena, which says whether the procedure found a price for the date.
    ''' </summary>
    Structure NabCeniStru
        Dim FaktCena As Decimal
        Dim Rabat1 As Decimal
        Dim Rabat2 As Decimal
        Dim Rabat3 As Decimal
        Dim RabatEff As Decimal
        Dim NetoNabavna As Decimal
        Dim ImaCena As Boolean
    End Structure

    ''' <summary>
    ''' Fetches the price that applies to one article on wZaDatum, returned entirely through output
    ''' parameters. Returns True when the call succeeded. Whether a price exists is reported
    ''' separately in ImaCena, which is cleared up front and so stays False if the call fails.
    ''' </summary>
    Public Shared Function DajNabCenaDat(ByVal wSifArt As String, ByVal wZaDatum As Date, ByRef wNabCeniStru As NabCeniStru) As Boolean

        Dim cmdAz As New SqlClient.SqlCommand
        Dim sGreska As String

        DajNabCenaDat = False
        wNabCeniStru.ImaCena = False

        Try
            With cmdAz
                .Connection = cn

                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SM_Daj_NabCDat"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", wSifArt))
                .Parameters.Add(New SqlClient.SqlParameter("@ZaDatum", wZaDatum))

                ' The invoice price output is declared with scale 6, and the discount and net
                ' outputs with scale 2. These scales set how many decimals the returned values
                ' keep.
                .Parameters.Add(New SqlClient.SqlParameter("@faktcena", SqlDbType.Decimal))
                .Parameters("@faktcena").Direction = ParameterDirection.Output
                .Parameters("@faktcena").Scale = 6

                .Parameters.Add(New SqlClient.SqlParameter("@Rabat1", SqlDbType.Decimal))
                .Parameters("@Rabat1").Direction = ParameterDirection.Output
                .Parameters("@Rabat1").Scale = 2

                .Parameters.Add(New SqlClient.SqlParameter("@Rabat2", SqlDbType.Decimal))
                .Parameters("@Rabat2").Direction = ParameterDirection.Output
                .Parameters("@Rabat2").Scale = 2

                .Parameters.Add(New SqlClient.SqlParameter("@Rabat3", SqlDbType.Decimal))
                .Parameters("@Rabat3").Direction = ParameterDirection.Output
                .Parameters("@Rabat3").Scale = 2

                .Parameters.Add(New SqlClient.SqlParameter("@RabatEff", SqlDbType.Decimal))
                .Parameters("@RabatEff").Direction = ParameterDirection.Output
                .Parameters("@RabatEff").Scale = 2

                .Parameters.Add(New SqlClient.SqlParameter("@NetoNabavna", SqlDbType.Decimal))
                .Parameters("@NetoNabavna").Direction = ParameterDirection.Output
                .Parameters("@NetoNabavna").Scale = 2

                .Parameters.Add(New SqlClient.SqlParameter("@ImaCena", SqlDbType.Char, 1))
                .Parameters("@ImaCena").Direction = ParameterDirection.Output

                .ExecuteNonQuery()

                wNabCeniStru.FaktCena = ObjVoDec(cmdAz.Parameters("@FaktCena").Value)
                wNabCeniStru.Rabat1 = ObjVoDec(cmdAz.Parameters("@Rabat1").Value)
                wNabCeniStru.Rabat2 = ObjVoDec(cmdAz.Parameters("@Rabat2").Value)
                wNabCeniStru.Rabat3 = ObjVoDec(cmdAz.Parameters("@Rabat3").Value)
                wNabCeniStru.RabatEff = ObjVoDec(cmdAz.Parameters("@RabatEff").Value)
                wNabCeniStru.NetoNabavna = ObjVoDec(cmdAz.Parameters("@NetoNabavna").Value)
                ' Only the exact string "D" counts as having a price. Any other value sets ImaCena
                ' to False.
                If ObjVoStr(cmdAz.Parameters("@ImaCena").Value) = "D" Then
                    wNabCeniStru.ImaCena = True
                Else
                    wNabCeniStru.ImaCena = False
                End If
                DajNabCenaDat = True

            End With

        Catch ex As Exception
            sGreska = ex.Message
            MsgBox(ex.Message)
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Returns the supplier code and name and a group number and name for an article, all as
    ''' outputs, with True on success. The output sizes (Char 6, VarChar 40, Int, NVarChar 50) cap
    ''' what can come back. Because Char is fixed-width, a shorter supplier code returns padded with
    ''' spaces, and it is not trimmed here.
    ''' </summary>
    Public Shared Function DajDob_I_PresmGrupa(ByVal wSifArt As String, ByRef wSifKup As String, ByRef wImeKup As String, _
                                               ByRef wPresmGrupa As Integer, ByRef wImePresmGrupa As String) As Boolean

        Dim cmdAz As New SqlClient.SqlCommand
        Dim sGreska As String

        DajDob_I_PresmGrupa = False

        Try
            With cmdAz
                .Connection = cn

                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SM_Daj_Dob_I_PresmGrupa"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", wSifArt))

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", SqlDbType.Char, 6))
                .Parameters("@Sifra_Kup").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@ImeKup", SqlDbType.VarChar, 40))
                .Parameters("@ImeKup").Direction = ParameterDirection.Output

                .Parameters.Add(New SqlClient.SqlParameter("@Broj_PresmGrupa", SqlDbType.Int))
                .Parameters("@Broj_PresmGrupa").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlClient.SqlParameter("@Ime_PresmGrupa", SqlDbType.NVarChar, 50))
                .Parameters("@Ime_PresmGrupa").Direction = ParameterDirection.Output

                .ExecuteNonQuery()

                wSifKup = ObjVoStr(cmdAz.Parameters("@Sifra_Kup").Value)
                wImeKup = ObjVoStr(cmdAz.Parameters("@ImeKup").Value)

                wPresmGrupa = ObjVoInt(cmdAz.Parameters("@Broj_PresmGrupa").Value)
                wImePresmGrupa = ObjVoStr(cmdAz.Parameters("@Ime_PresmGrupa").Value)

                DajDob_I_PresmGrupa = True

            End With

        Catch ex As Exception
            sGreska = ex.Message
            MsgBox(ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Holds one price record as exchanged with the database. There is a header (article, ID, name,
    ''' validity dates, type, price), five discount tiers with matching field names numbered 1 to 5,
    ''' quantity and amount values for tiers 4 and 5, and the customer and group links. Field names
    ''' differ in places from the parameter and column names used by ParamOpst and Dodeli_1_Stavka.
    ''' </summary>
    Structure SMCenArtNabGlava
        Public Sifra_Art As String
        Public SmCenArtNabId As Integer
        Public SmCenArtNab_Ime As String

        Public Vazi_Od As Date
        Public Vazi_Do As Date
        Public TipRedAkc As String
        Public CenaNab As Decimal

        Public RabatProc1 As Decimal
        Public Dod_HierRab1 As String
        Public Dod_HierDob1 As String
        Public Iskaz_Fra1 As String
        Public SmCenArtNabStaAktiven1 As String

        Public RabatProc2 As Decimal
        Public Dod_HierRab2 As String
        Public Dod_HierDob2 As String
        Public Iskaz_Fra2 As String
        Public SmCenArtNabStaAktiven2 As String

        Public RabatProc3 As Decimal
        Public Dod_HierRab3 As String
        Public Dod_HierDob3 As String
        Public Iskaz_Fra3 As String
        Public SmCenArtNabStaAktiven3 As String

        Public RabatProc4 As Decimal
        Public Dod_HierRab4 As String
        Public Dod_HierDob4 As String
        Public Iskaz_Fra4 As String
        Public SmCenArtNabStaAktiven4 As String

        Public RabatProc5 As Decimal
        Public Dod_HierRab5 As String
        Public Dod_HierDob5 As String
        Public Iskaz_Fra5 As String
        Public SmCenArtNabStaAktiven5 As String

        Public KolicDog4 As Decimal
        Public KolicDog5 As Decimal


        Public IznosDog4 As Decimal
        Public IznosDog5 As Decimal


        ''' <summary>
        ''' ParamOpst omits this from the call when it is blank, and the group ID below when it is
        ''' 0.
        ''' </summary>
        Public Sifra_Kup As String
        Public SMCenArtNabGrupenId As Integer
        Public Aktiven As String

        'dopolnitelno
        Public ImaPodatok As Boolean
        ''' <summary>
        ''' ImaPodatok, directly above, is set True by Dodeli_1_Stavka when a row is loaded and
        ''' cleared by PodigniCenGlava_1 before it queries. OdBaza is neither read nor written by
        ''' any code in this class.
        ''' </summary>
        Public OdBaza As Boolean

    End Structure

End Class
