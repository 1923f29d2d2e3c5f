' Reads and writes a customer's condition headers and their item rows through stored procedures on
' a shared connection (modPrv.cn, referred to as cn in the loaders). The save, update, delete and
' close methods run inside a transaction the caller supplies. They report failure by returning
' False and putting the exception text in wPoraka, while the loaders show errors in a MsgBox.
' ZacuvajCenGlava writes the new header id back into the structure, and ZacuvajCenStavki and
' BrisiPoPresmGrupi send that id, so a new header must be saved before its rows. ImaPreklopuvanje
' finds an overlapping header, MozeDaSeZatvoriCenDat decides whether that header may be closed,
' and ZatvoriCenDoDatum sets its closing date.
Option Strict Off
Option Explicit On 
Imports System.Data.SqlClient
Public Class BazaTenokSMCenDob

    ''' <summary>
    ''' One header record, keyed by customer code and SmCenDobId. The loaders fill the fields from
    ''' columns of the same names, except Aktiven, which comes from the SmCenDobAktiven column.
    ''' </summary>
    Public Structure SMCenDobGlava
        Dim Sifra_Kup As String
        Dim SmCenDobId As Integer
        Dim SmCenDob_Ime As String
        Dim Vazi_Od As Date
        Dim Vazi_Do As Date
        Dim Rok_Plak As Integer
        Dim TipRedAkc As String
        Dim Aktiven As String
        ''' <summary>
        ''' PodigniCenGlava sets this to True for every slot it fills. PodigniCenGlava_1 sets it
        ''' only when the loaded id is above zero, so a default structure reads as empty.
        ''' </summary>
        Dim ImaPodatok As Boolean
        Dim OdBaza As Boolean
    End Structure

    ''' <summary>
    ''' One item row under a header, identified by Broj_PresmGrupa and Sifra_Plak. It holds five
    ''' numbered sets of the same five fields. Each suffix matches a numbered stored-procedure
    ''' parameter in ZacuvajCenStavki and a reader column in PodigniCenStavki, so adding or renaming
    ''' a set means changing all three places together.
    ''' </summary>
    Public Structure SMCenDobSta
        Dim Broj_PresmGrupa As Integer
        Dim Sifra_Plak As Integer
        Dim RabatProc1 As Decimal
        Dim Dod_HierRab1 As String
        Dim Dod_HierDob1 As String
        Dim Iskaz_Fra1 As String
        Dim SmCenDobStaAktiven1 As String

        Dim RabatProc2 As Decimal
        Dim Dod_HierRab2 As String
        Dim Dod_HierDob2 As String
        Dim Iskaz_Fra2 As String
        Dim SmCenDobStaAktiven2 As String

        Dim RabatProc3 As Decimal
        Dim Dod_HierRab3 As String
        Dim Dod_HierDob3 As String
        Dim Iskaz_Fra3 As String
        Dim SmCenDobStaAktiven3 As String

        Dim RabatProc4 As Decimal
        Dim Dod_HierRab4 As String
        Dim Dod_HierDob4 As String
        Dim Iskaz_Fra4 As String
        Dim SmCenDobStaAktiven4 As String

        Dim RabatProc5 As Decimal
        Dim Dod_HierRab5 As String
        Dim Dod_HierDob5 As String
        Dim Iskaz_Fra5 As String
        Dim SmCenDobStaAktiven5 As String

        Dim ImaPodatok As Boolean
        ''' <summary>
        ''' Filled only by PodigniCenStavki; ZacuvajCenStavki never sends it.
        ''' </summary>
        Dim Ime_PresmGrupa As String  'tmp za prikaz na formi
    End Structure

    ''' <summary>
    ''' A header and one of its item rows flattened into a single record, as PodigniAktUslStavki
    ''' returns them per article. Only the five percentages are carried here, not the other numbered
    ''' fields, plus Kaskadno.
    ''' </summary>
    Public Structure SMCenDobAktSta
        Dim Sifra_Kup As String
        Dim SmCenDobId As Integer
        Dim SmCenDob_Ime As String
        Dim Vazi_Od As Date
        Dim Vazi_Do As Date
        Dim Rok_Plak As Integer
        Dim TipRedAkc As String
        Dim Aktiven As String
        Dim Broj_PresmGrupa As Integer
        Dim Sifra_Plak As Integer
        Dim RabatProc1 As Decimal
        Dim RabatProc2 As Decimal
        Dim RabatProc3 As Decimal
        Dim RabatProc4 As Decimal
        Dim RabatProc5 As Decimal
        Dim Kaskadno As String 'za slozen kaskaden rabat
    End Structure

    ''' <summary>
    ''' Inserts a header and copies the id produced by the procedure back into cGlavaCen, which is
    ''' why it is passed ByRef. Returns True only if the call did not throw. On an exception it
    ''' leaves the transaction untouched for the caller to roll back.
    ''' </summary>
    Public Shared Function ZacuvajCenGlava(ByRef cGlavaCen As SMCenDobGlava, sqlTrans As SqlTransaction, ByRef wPoraka As String) As Boolean
        'ogranicuvanje IFRS
        Dim OvojSqlCom As New SqlCommand
        Dim wRezultat As Boolean = False
        Try
            With OvojSqlCom
                ' SqlCommand requires its transaction to belong to the same connection, so
                ' sqlTrans must have been started on modPrv.cn or execution throws.
                .Transaction = sqlTrans
                .Connection = modPrv.cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SM_ZacuvajSMCenDob"
                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@SMCenDobID", SqlDbType.Int))
                .Parameters("@SmCenDobID").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Sifra_Kup", cGlavaCen.Sifra_Kup))
                .Parameters.Add(New SqlParameter("@SMCenDob_Ime", cGlavaCen.SmCenDob_Ime))
                .Parameters.Add(New SqlParameter("@Vazi_Od", cGlavaCen.Vazi_Od))
                .Parameters.Add(New SqlParameter("@Vazi_Do", cGlavaCen.Vazi_Do))
                .Parameters.Add(New SqlParameter("@Rok_Plak", cGlavaCen.Rok_Plak))
                .Parameters.Add(New SqlParameter("@TipRedAkc", cGlavaCen.TipRedAkc))
                .Parameters.Add(New SqlParameter("@Aktiven", cGlavaCen.Aktiven))

                .ExecuteNonQuery()
                ' Output parameter values are available only after ExecuteNonQuery completes, so
                ' the id is read at this point.
                cGlavaCen.SmCenDobId = Konv.ObjVoInt(OvojSqlCom.Parameters("@SmCenDobId").Value)
                wRezultat = True
            End With
        Catch ex As Exception
            wPoraka = ex.Message
        End Try
        Return wRezultat

    End Function
    ''' <summary>
    ''' Updates the header whose SmCenDobId is given. The structure is passed by value, so nothing
    ''' is written back, and errors are reported the same way as in ZacuvajCenGlava.
    ''' </summary>
    Public Shared Function IzmeniCenGlava(cGlavaCen As SMCenDobGlava, sqlTrans As SqlTransaction, ByRef wPoraka As String) As Boolean
        Dim OvojSqlCom As New SqlCommand
        Dim wRezultat As Boolean = False
        Try
            With OvojSqlCom
                .Transaction = sqlTrans
                .Connection = modPrv.cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SM_IzmeniSMCenDob"
                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@SMCenDobID", cGlavaCen.SmCenDobId))
                .Parameters.Add(New SqlParameter("@Sifra_Kup", cGlavaCen.Sifra_Kup))
                .Parameters.Add(New SqlParameter("@SMCenDob_Ime", cGlavaCen.SmCenDob_Ime))
                .Parameters.Add(New SqlParameter("@Vazi_Od", cGlavaCen.Vazi_Od))
                .Parameters.Add(New SqlParameter("@Vazi_Do", cGlavaCen.Vazi_Do))
                .Parameters.Add(New SqlParameter("@Rok_Plak", cGlavaCen.Rok_Plak))
                .Parameters.Add(New SqlParameter("@TipRedAkc", cGlavaCen.TipRedAkc))
                .Parameters.Add(New SqlParameter("@Aktiven", cGlavaCen.Aktiven))

                .ExecuteNonQuery()
                wRezultat = True
            End With
        Catch ex As Exception
            wPoraka = ex.Message
        End Try
        Return wRezultat

    End Function
    ''' <summary>
    ''' Loads every header for one customer code into acStavkiCen's sibling array acGlavaCen. The
    ''' array starts with slots 0..100 and doubles its upper bound when full, so the 102nd row (wI =
    ''' 101 &gt; 100) raises it to 200. After the loop it is trimmed to the rows read.
    ''' </summary>
    Public Shared Function PodigniCenGlava(wSifra_Kup As String, ByRef acGlavaCen() As SMCenDobGlava, ByRef wPoraka As String) As Boolean
        Dim OvojReader As SqlDataReader
        Dim wI As Integer
        Dim wDim As Integer
        Dim wIzraz As String
        Dim wRezultat As Boolean = False

        wI = -1
        wDim = 100
        ReDim acGlavaCen(wDim)
        Try
            Dim OvojSqlComm As New SqlCommand
            wIzraz = "SP_SM_Podigni_SMCenDob"
            With OvojSqlComm
                .CommandType = CommandType.StoredProcedure
                .CommandText = wIzraz
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Kup", wSifra_Kup))
                ' An open reader keeps the connection busy for other commands, so it is closed on
                ' both the normal path and the error path.
                OvojReader = .ExecuteReader(CommandBehavior.Default)
            End With
            With OvojReader
                Do While .Read()
                    wI = wI + 1
                    If wI > wDim Then
                        wDim = wDim * 2 : ReDim Preserve acGlavaCen(wDim)
                    End If

                    acGlavaCen(wI).Sifra_Kup = Konv.ObjVoStr(.Item("Sifra_Kup")).Trim
                    acGlavaCen(wI).SmCenDobId = Konv.ObjVoInt(.Item("SmCenDobId"))
                    acGlavaCen(wI).SmCenDob_Ime = Konv.ObjVoStr(.Item("SmCenDob_Ime")).Trim
                    acGlavaCen(wI).Vazi_Od = Konv.ObjVoDate(.Item("Vazi_Od"))
                    acGlavaCen(wI).Vazi_Do = Konv.ObjVoDate(.Item("Vazi_Do"))
                    acGlavaCen(wI).Rok_Plak = Konv.ObjVoInt(.Item("Rok_Plak"))
                    acGlavaCen(wI).TipRedAkc = Konv.ObjVoStr(.Item("TipRedAkc")).Trim
                    ' The header's Aktiven is read from the SmCenDobAktiven column.
                    acGlavaCen(wI).Aktiven = Konv.ObjVoStr(.Item("SmCenDobAktiven")).Trim
                    acGlavaCen(wI).ImaPodatok = True

                    ' Becomes True only once a row is read, so False covers both "no headers" and
                    ' "error". wPoraka is never filled here; the message goes to MsgBox instead.
                    wRezultat = True
                Loop : .Close()
                ' With no rows wI is still -1, so this leaves an empty array (bound -1, length 0)
                ' rather than 101 empty slots.
                ReDim Preserve acGlavaCen(wI)
            End With
        Catch ex As Exception
            ' If the failure happened before ExecuteReader returned, OvojReader is Nothing and
            ' Close throws; the empty inner Catch absorbs that.
            Try : OvojReader.Close() : Catch : End Try
            MsgBox(ex.Message)
        End Try
        Return wRezultat
    End Function
    ''' <summary>
    ''' Loads one header by customer code and id into cGlavaCen. Returns True whenever a row was
    ''' read, but ImaPodatok is the flag that says a real record (id above zero) was found.
    ''' </summary>
    Public Shared Function PodigniCenGlava_1(wSifra_Kup As String, wCenDobId As Integer, ByRef cGlavaCen As SMCenDobGlava, ByRef wPoraka As String) As Boolean
        Dim OvojReader As SqlDataReader
        Dim wIzraz As String
        Dim wRezultat As Boolean = False

        ' Reset first, so a structure reused by the caller does not keep looking filled when no
        ' row comes back or the query fails.
        cGlavaCen.ImaPodatok = False
        Try
            Dim OvojSqlComm As New SqlCommand
            wIzraz = "SP_SM_Podigni_SMCenDob_1"
            With OvojSqlComm
                .CommandType = CommandType.StoredProcedure
                .CommandText = wIzraz
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Kup", wSifra_Kup))
                .Parameters.Add(New SqlParameter("@SmCenDobId", wCenDobId))
                OvojReader = .ExecuteReader(CommandBehavior.Default)
            End With
            With OvojReader
                If .Read() Then
                    cGlavaCen.Sifra_Kup = Konv.ObjVoStr(.Item("Sifra_Kup")).Trim
                    cGlavaCen.SmCenDobId = Konv.ObjVoInt(.Item("SmCenDobId"))
                    cGlavaCen.SmCenDob_Ime = Konv.ObjVoStr(.Item("SmCenDob_Ime")).Trim
                    cGlavaCen.Vazi_Od = Konv.ObjVoDate(.Item("Vazi_Od"))
                    cGlavaCen.Vazi_Do = Konv.ObjVoDate(.Item("Vazi_Do"))
                    cGlavaCen.Rok_Plak = Konv.ObjVoInt(.Item("Rok_Plak"))
                    cGlavaCen.TipRedAkc = Konv.ObjVoStr(.Item("TipRedAkc")).Trim
                    cGlavaCen.Aktiven = Konv.ObjVoStr(.Item("SmCenDobAktiven")).Trim
                    If cGlavaCen.SmCenDobId > 0 Then
                        cGlavaCen.ImaPodatok = True
                    End If
                    wRezultat = True
                End If
                .Close()
            End With
        Catch ex As Exception
            Try : OvojReader.Close() : Catch : End Try
            MsgBox(ex.Message)
        End Try
        Return wRezultat
    End Function

    ''' <summary>
    ''' Inserts one item row under the header's id and customer code, all five numbered sets in one
    ''' call. For a new header the id must already have been written back by ZacuvajCenGlava, and
    ''' the same transaction should be used.
    ''' </summary>
    Public Shared Function ZacuvajCenStavki(cGlavaCen As SMCenDobGlava, cStavkiCen As SMCenDobSta, sqlTrans As SqlTransaction, ByRef wPoraka As String) As Boolean
        Dim OvojSqlCom As New SqlCommand
        Dim wRezultat As Boolean = False
        Try
            With OvojSqlCom
                .Transaction = sqlTrans
                .Connection = modPrv.cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SM_ZacuvajSMCenDob_Sta"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@SMCenDobID", cGlavaCen.SmCenDobId))
                .Parameters.Add(New SqlParameter("@Sifra_Kup", cGlavaCen.Sifra_Kup))
                .Parameters.Add(New SqlParameter("@Broj_PresmGrupa", cStavkiCen.Broj_PresmGrupa))
                .Parameters.Add(New SqlParameter("@Sifra_Plak", cStavkiCen.Sifra_Plak))

                ' Each of these lines adds one numbered set. Parameters are bound by name for a
                ' stored procedure, so their order does not matter, but each name must match the
                ' procedure.
                .Parameters.Add(New SqlParameter("@RabatProc1", cStavkiCen.RabatProc1)) : .Parameters.Add(New SqlParameter("@Dod_HierRab1", cStavkiCen.Dod_HierRab1)) : .Parameters.Add(New SqlParameter("@Dod_HierDob1", cStavkiCen.Dod_HierDob1)) : .Parameters.Add(New SqlParameter("@Iskaz_Fra1", cStavkiCen.Iskaz_Fra1)) : .Parameters.Add(New SqlParameter("@SmCenDobStaAktiven1", cStavkiCen.SmCenDobStaAktiven1))
                .Parameters.Add(New SqlParameter("@RabatProc2", cStavkiCen.RabatProc2)) : .Parameters.Add(New SqlParameter("@Dod_HierRab2", cStavkiCen.Dod_HierRab2)) : .Parameters.Add(New SqlParameter("@Dod_HierDob2", cStavkiCen.Dod_HierDob2)) : .Parameters.Add(New SqlParameter("@Iskaz_Fra2", cStavkiCen.Iskaz_Fra2)) : .Parameters.Add(New SqlParameter("@SmCenDobStaAktiven2", cStavkiCen.SmCenDobStaAktiven2))
                .Parameters.Add(New SqlParameter("@RabatProc3", cStavkiCen.RabatProc3)) : .Parameters.Add(New SqlParameter("@Dod_HierRab3", cStavkiCen.Dod_HierRab3)) : .Parameters.Add(New SqlParameter("@Dod_HierDob3", cStavkiCen.Dod_HierDob3)) : .Parameters.Add(New SqlParameter("@Iskaz_Fra3", cStavkiCen.Iskaz_Fra3)) : .Parameters.Add(New SqlParameter("@SmCenDobStaAktiven3", cStavkiCen.SmCenDobStaAktiven3))
                .Parameters.Add(New SqlParameter("@RabatProc4", cStavkiCen.RabatProc4)) : .Parameters.Add(New SqlParameter("@Dod_HierRab4", cStavkiCen.Dod_HierRab4)) : .Parameters.Add(New SqlParameter("@Dod_HierDob4", cStavkiCen.Dod_HierDob4)) : .Parameters.Add(New SqlParameter("@Iskaz_Fra4", cStavkiCen.Iskaz_Fra4)) : .Parameters.Add(New SqlParameter("@SmCenDobStaAktiven4", cStavkiCen.SmCenDobStaAktiven4))
                .Parameters.Add(New SqlParameter("@RabatProc5", cStavkiCen.RabatProc5)) : .Parameters.Add(New SqlParameter("@Dod_HierRab5", cStavkiCen.Dod_HierRab5)) : .Parameters.Add(New SqlParameter("@Dod_HierDob5", cStavkiCen.Dod_HierDob5)) : .Parameters.Add(New SqlParameter("@Iskaz_Fra5", cStavkiCen.Iskaz_Fra5)) : .Parameters.Add(New SqlParameter("@SmCenDobStaAktiven5", cStavkiCen.SmCenDobStaAktiven5))

                .ExecuteNonQuery()
                wRezultat = True
            End With
        Catch ex As Exception
            wPoraka = ex.Message
        End Try
        Return wRezultat

    End Function

    ''' <summary>
    ''' Runs the item-delete procedure with only the header id and customer code, so whatever it
    ''' removes is scoped by those two values. Called in the same transaction before
    ''' ZacuvajCenStavki, it lets a header's rows be replaced as a whole.
    ''' </summary>
    Public Shared Function BrisiPoPresmGrupi(cGlavaCen As SMCenDobGlava, sqlTrans As SqlTransaction, ByRef wPoraka As String) As Boolean
        Dim OvojSqlCom As New SqlCommand
        Dim wRezultat As Boolean = False
        Try
            With OvojSqlCom
                .Transaction = sqlTrans
                .Connection = modPrv.cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SM_BrisiSMCenDob_Sta"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@SMCenDobID", cGlavaCen.SmCenDobId))
                .Parameters.Add(New SqlParameter("@Sifra_Kup", cGlavaCen.Sifra_Kup))
                .ExecuteNonQuery()
                wRezultat = True
            End With
        Catch ex As Exception
            wPoraka = ex.Message
        End Try
        Return wRezultat

    End Function

    ''' <summary>
    ''' Loads the item rows of one header, including the display name Ime_PresmGrupa, using the same
    ''' grow-by-doubling and final trim as PodigniCenGlava. Returns an empty array and False when
    ''' there are no rows.
    ''' </summary>
    Public Shared Function PodigniCenStavki(wSifra_Kup As String, wSmCenDobId As Integer, ByRef acStavkiCen() As SMCenDobSta, ByRef wPoraka As String) As Boolean
        Dim OvojReader As SqlDataReader
        Dim wI As Integer
        Dim wDim As Integer
        Dim wIzraz As String
        Dim wRezultat As Boolean = False

        wI = -1
        wDim = 100
        ReDim acStavkiCen(wDim)
        Try
            Dim OvojSqlComm As New SqlCommand
            wIzraz = "SP_SM_Podigni_SMCenDob_Sta_Komb"
            With OvojSqlComm
                .CommandType = CommandType.StoredProcedure
                .CommandText = wIzraz
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Kup", wSifra_Kup))
                .Parameters.Add(New SqlParameter("@SmCenDobID", wSmCenDobId))
                OvojReader = .ExecuteReader(CommandBehavior.Default)
            End With
            With OvojReader
                Do While .Read()
                    wI = wI + 1
                    If wI > wDim Then
                        wDim = wDim * 2 : ReDim Preserve acStavkiCen(wDim)
                    End If
                    ' Every string column is trimmed. Any change to the padding of stored values
                    ' therefore does not reach the form.
                    acStavkiCen(wI).Broj_PresmGrupa = Konv.ObjVoInt(.Item("Broj_PresmGrupa"))
                    acStavkiCen(wI).Sifra_Plak = Konv.ObjVoInt(.Item("Sifra_Plak"))

                    acStavkiCen(wI).RabatProc1 = Konv.ObjVoDec(.Item("RabatProc1")) : acStavkiCen(wI).Dod_HierRab1 = Konv.ObjVoStr(.Item("Dod_HierRab1")).Trim : acStavkiCen(wI).Dod_HierDob1 = Konv.ObjVoStr(.Item("Dod_HierDob1")).Trim : acStavkiCen(wI).Iskaz_Fra1 = Konv.ObjVoStr(.Item("Iskaz_Fra1")).Trim : acStavkiCen(wI).SmCenDobStaAktiven1 = Konv.ObjVoStr(.Item("SmCenDobStaAktiven1")).Trim
                    acStavkiCen(wI).RabatProc2 = Konv.ObjVoDec(.Item("RabatProc2")) : acStavkiCen(wI).Dod_HierRab2 = Konv.ObjVoStr(.Item("Dod_HierRab2")).Trim : acStavkiCen(wI).Dod_HierDob2 = Konv.ObjVoStr(.Item("Dod_HierDob2")).Trim : acStavkiCen(wI).Iskaz_Fra2 = Konv.ObjVoStr(.Item("Iskaz_Fra2")).Trim : acStavkiCen(wI).SmCenDobStaAktiven2 = Konv.ObjVoStr(.Item("SmCenDobStaAktiven2")).Trim
                    acStavkiCen(wI).RabatProc3 = Konv.ObjVoDec(.Item("RabatProc3")) : acStavkiCen(wI).Dod_HierRab3 = Konv.ObjVoStr(.Item("Dod_HierRab3")).Trim : acStavkiCen(wI).Dod_HierDob3 = Konv.ObjVoStr(.Item("Dod_HierDob3")).Trim : acStavkiCen(wI).Iskaz_Fra3 = Konv.ObjVoStr(.Item("Iskaz_Fra3")).Trim : acStavkiCen(wI).SmCenDobStaAktiven3 = Konv.ObjVoStr(.Item("SmCenDobStaAktiven3")).Trim
                    acStavkiCen(wI).RabatProc4 = Konv.ObjVoDec(.Item("RabatProc4")) : acStavkiCen(wI).Dod_HierRab4 = Konv.ObjVoStr(.Item("Dod_HierRab4")).Trim : acStavkiCen(wI).Dod_HierDob4 = Konv.ObjVoStr(.Item("Dod_HierDob4")).Trim : acStavkiCen(wI).Iskaz_Fra4 = Konv.ObjVoStr(.Item("Iskaz_Fra4")).Trim : acStavkiCen(wI).SmCenDobStaAktiven4 = Konv.ObjVoStr(.Item("SmCenDobStaAktiven4")).Trim
                    acStavkiCen(wI).RabatProc5 = Konv.ObjVoDec(.Item("RabatProc5")) : acStavkiCen(wI).Dod_HierRab5 = Konv.ObjVoStr(.Item("Dod_HierRab5")).Trim : acStavkiCen(wI).Dod_HierDob5 = Konv.ObjVoStr(.Item("Dod_HierDob5")).Trim : acStavkiCen(wI).Iskaz_Fra5 = Konv.ObjVoStr(.Item("Iskaz_Fra5")).Trim : acStavkiCen(wI).SmCenDobStaAktiven5 = Konv.ObjVoStr(.Item("SmCenDobStaAktiven5")).Trim

                    acStavkiCen(wI).Ime_PresmGrupa = Konv.ObjVoStr(.Item("Ime_PresmGrupa")).Trim
                    acStavkiCen(wI).ImaPodatok = True

                    wRezultat = True
                Loop : .Close()
                ReDim Preserve acStavkiCen(wI)
            End With
        Catch ex As Exception
            Try : OvojReader.Close() : Catch : End Try
            MsgBox(ex.Message)
        End Try
        Return wRezultat
    End Function

    ''' <summary>
    ''' Asks the procedure whether the header's period overlaps another record, returning that
    ''' record's id and the overlap count through ByRef outputs. The command has no transaction set.
    ''' If a local transaction is open on modPrv.cn at the time, SqlCommand throws, which lands in
    ''' the MsgBox path with a False result.
    ''' </summary>
    Public Shared Function ImaPreklopuvanje(cGlavaCen As SMCenDobGlava, ByRef wPreklopSoId As Integer, ByRef wKolkuPreklop As Integer) As Boolean
        Dim OvojSqlCom As New SqlCommand
        Dim wRezultat As Boolean = False
        ' Only the id is reset. wKolkuPreklop keeps the caller's value if the call fails.
        wPreklopSoId = 0
        Try
            With OvojSqlCom
                .Connection = modPrv.cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SM_ImaPreklop_CenDob"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@SmCenDobId", cGlavaCen.SmCenDobId))
                .Parameters.Add(New SqlParameter("@Sifra_Kup", cGlavaCen.Sifra_Kup))
                .Parameters.Add(New SqlParameter("@Vazi_Od", cGlavaCen.Vazi_Od))
                .Parameters.Add(New SqlParameter("@Vazi_Do", cGlavaCen.Vazi_Do))
                .Parameters.Add(New SqlParameter("@TipRedAkc", cGlavaCen.TipRedAkc))
                .Parameters.Add(New SqlParameter("@Aktiven", cGlavaCen.Aktiven))

                .Parameters.Add(New SqlParameter("@SMCenDobID_Preklop", SqlDbType.Int))
                .Parameters("@SmCenDobID_Preklop").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Kolku_Preklop", SqlDbType.Int))
                .Parameters("@Kolku_Preklop").Direction = ParameterDirection.Output

                .ExecuteNonQuery()
                wPreklopSoId = Konv.ObjVoInt(OvojSqlCom.Parameters("@SmCenDobId_Preklop").Value)
                wKolkuPreklop = Konv.ObjVoInt(OvojSqlCom.Parameters("@Kolku_Preklop").Value)
                wRezultat = True
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return wRezultat

    End Function

    ''' <summary>
    ''' Loads the overlapping header and sets wZatvori_ID to its id only when it starts strictly
    ''' earlier and ends no later than the new header. For example, an existing header running from
    ''' day 10 to day 40 against a new one from day 20 to day 40 gives its id. If the existing one
    ''' runs to day 50 instead, the result is 0. The function always returns True, so callers must
    ''' test wZatvori_ID.
    ''' </summary>
    Public Shared Function MozeDaSeZatvoriCenDat(cGlavaCen As SMCenDobGlava, wPreklopSoId As Integer, ByRef wZatvori_ID As Integer) As Boolean
        Dim cPomGlavaCen As SMCenDobGlava
        Dim wPoraka As String
        wZatvori_ID = 0
        ' A load error is shown by PodigniCenGlava_1's MsgBox and leaves wZatvori_ID at 0, and the
        ' local wPoraka is not read afterwards.
        If PodigniCenGlava_1(cGlavaCen.Sifra_Kup, wPreklopSoId, cPomGlavaCen, wPoraka) Then
            If cPomGlavaCen.ImaPodatok Then
                If cPomGlavaCen.Vazi_Od < cGlavaCen.Vazi_Od Then
                    If cPomGlavaCen.Vazi_Do <= cGlavaCen.Vazi_Do Then
                        wZatvori_ID = wPreklopSoId
                    End If
                End If
            End If


        End If
        Return True

    End Function
    ''' <summary>
    ''' Sets the given header's closing date to wStaviDatum inside the caller's transaction. The
    ''' header is typically the one MozeDaSeZatvoriCenDat selected.
    ''' </summary>
    Public Shared Function ZatvoriCenDoDatum(wSmCenDobID As Integer, wSifra_Kup As String, wStaviDatum As Date, sqlTrans As SqlTransaction, ByRef wPoraka As String) As Boolean
        'ogranicuvanje IFRS

        Dim OvojSqlCom As New SqlCommand
        Dim wRezultat As Boolean = False

        Try
            With OvojSqlCom
                .Transaction = sqlTrans
                .Connection = modPrv.cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_SM_Zatvori_Vaznost_CenDob"
                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@SMCenDobID", wSmCenDobID))
                .Parameters.Add(New SqlParameter("@Sifra_Kup", wSifra_Kup))
                .Parameters.Add(New SqlParameter("@StaviDatum", wStaviDatum))
                .ExecuteNonQuery()
                wRezultat = True
            End With
        Catch ex As Exception
            wPoraka = ex.Message
        End Try
        Return wRezultat

    End Function
    ''' <summary>
    ''' Asks the procedure whether the customer has dates not covered by any record. It returns a
    ''' one-character flag and the first problem date through ByRef outputs.
    ''' </summary>
    Public Shared Function PopolnetostSoCena(wSifKup As String, ByRef wPopolnet As String, ByRef wPrvDatProblem As Date) As Boolean
        Dim OvojSqlCom As New SqlCommand
        Dim wRezultat As Boolean = False
        ' Preset before the call, so on an exception the caller still gets this value together
        ' with a False result. wPrvDatProblem keeps whatever it held before.
        wPopolnet = "D"
        Try
            With OvojSqlCom
                .Connection = modPrv.cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SM_ImaLi_Datum_BezCenDob"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Kup", wSifKup))
                ' The Char(1) size must match the procedure's output parameter, or the returned
                ' value is truncated to the declared size.
                .Parameters.Add(New SqlParameter("@DobroPopolnet", SqlDbType.Char, 1))
                .Parameters("@DobroPopolnet").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Datum_PrvProblem", SqlDbType.SmallDateTime))
                .Parameters("@Datum_PrvProblem").Direction = ParameterDirection.Output

                .ExecuteNonQuery()
                wPopolnet = Konv.ObjVoStr(OvojSqlCom.Parameters("@DobroPopolnet").Value)
                wPrvDatProblem = Konv.ObjVoDate(OvojSqlCom.Parameters("@Datum_PrvProblem").Value)
                wRezultat = True
            End With
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return wRezultat

    End Function
    ''' <summary>
    ''' Loads, for one article code, flattened header and item rows into SMCenDobAktSta, using the
    ''' same grow-by-doubling and final trim as the other loaders.
    ''' </summary>
    Public Shared Function PodigniAktUslStavki(wSifra_Art As String, ByRef acStavkiCen() As SMCenDobAktSta, ByRef wPoraka As String) As Boolean
        Dim OvojReader As SqlDataReader
        Dim wI As Integer
        Dim wDim As Integer
        Dim wIzraz As String
        Dim wRezultat As Boolean = False

        wI = -1
        wDim = 100
        ReDim acStavkiCen(wDim)
        Try
            Dim OvojSqlComm As New SqlCommand
            wIzraz = "SP_SM_DajAktUsl_Sta"
            With OvojSqlComm
                .CommandType = CommandType.StoredProcedure
                .CommandText = wIzraz
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifra_Art))
                OvojReader = .ExecuteReader(CommandBehavior.Default)
            End With
            With OvojReader
                Do While .Read()
                    wI = wI + 1
                    If wI > wDim Then
                        wDim = wDim * 2 : ReDim Preserve acStavkiCen(wDim)
                    End If

                    ' Unlike the other loaders, these strings are not trimmed (only Kaskadno is).
                    ' Comparing them with trimmed values from PodigniCenGlava may not match when
                    ' the columns are padded.
                    acStavkiCen(wI).Sifra_Kup = Konv.ObjVoStr(.Item("Sifra_Kup"))
                    acStavkiCen(wI).SmCenDobId = Konv.ObjVoInt(.Item("SmCenDobId"))
                    acStavkiCen(wI).SmCenDob_Ime = Konv.ObjVoStr(.Item("SmCenDob_Ime"))
                    acStavkiCen(wI).Vazi_Od = Konv.ObjVoDate(.Item("Vazi_Od"))
                    acStavkiCen(wI).Vazi_Do = Konv.ObjVoDate(.Item("Vazi_Do"))
                    acStavkiCen(wI).Rok_Plak = Konv.ObjVoInt(.Item("Rok_Plak"))
                    acStavkiCen(wI).TipRedAkc = Konv.ObjVoStr(.Item("TipRedAkc"))
                    ' Here the status comes from a column named Aktiven, not SmCenDobAktiven as in
                    ' the header loaders.
                    acStavkiCen(wI).Aktiven = Konv.ObjVoStr(.Item("Aktiven"))

                    acStavkiCen(wI).Broj_PresmGrupa = Konv.ObjVoInt(.Item("Broj_PresmGrupa"))
                    acStavkiCen(wI).Sifra_Plak = Konv.ObjVoInt(.Item("Sifra_Plak"))

                    acStavkiCen(wI).RabatProc1 = Konv.ObjVoDec(.Item("RabatProc1"))
                    acStavkiCen(wI).RabatProc2 = Konv.ObjVoDec(.Item("RabatProc2"))
                    acStavkiCen(wI).RabatProc3 = Konv.ObjVoDec(.Item("RabatProc3"))
                    acStavkiCen(wI).RabatProc4 = Konv.ObjVoDec(.Item("RabatProc4"))
                    acStavkiCen(wI).RabatProc5 = Konv.ObjVoDec(.Item("RabatProc5"))

                    acStavkiCen(wI).Kaskadno = Konv.ObjVoStr(.Item("Kaskadno")).Trim

                    wRezultat = True
                Loop : .Close()
                ReDim Preserve acStavkiCen(wI)
            End With
        Catch ex As Exception
            Try : OvojReader.Close() : Catch : End Try
            MsgBox(ex.Message)
        End Try
        Return wRezultat
    End Function
End Class
