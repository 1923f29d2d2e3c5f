' Wraps a set of stored procedures that read and write per-article records, each with a decimal
' amount (CenaProd), a validity range (Vazi_Od to Vazi_Do), a type code (TipRedAkc), an active
' flag and an optional group ID, plus per-organisation-group rows tied to one such record. Every
' method builds a fresh SqlCommand on the shared connection cn, sends named parameters and maps
' reader rows through Dodeli_1_Stavka or Dodeli_1_SMCenArtPr_Org into the two structures. Write
' methods join the caller's SqlTransaction and report failure through wPoraka, leaving commit or
' rollback to the caller. Read and check methods run without a transaction and show errors in a
' message box. ImaPreklopuvanje yields an ID that MozeDaSeZatvoriCenDat inspects, and the ID it
' returns has the shape ZatvoriCenDoDatum expects.
Option Explicit On
Imports System.Data.SqlClient

Public Class BazaTenokSMCenArtProd


    '==========================================================================================
    Structure SMCenArtProdGlava
        ''' <summary>
        ''' One record as moved between the database and callers; Sifra_Art plus SmCenArtProdId
        ''' identify it in every procedure call below.
        ''' </summary>
        Dim Sifra_Art As String
        Dim SmCenArtProdId As Integer
        Dim SmCenArtProd_Ime As String
        Dim Vazi_Od As Date
        Dim Vazi_Do As Date
        Dim TipRedAkc As String
        Dim CenaProd As Decimal
        Dim SMCenArtProdGrupenId As Integer
        Dim Aktiven As String
        Dim OpisCenArtProd As String
        Dim DatumNabC As Date
        ''' <summary>
        ''' Set True by Dodeli_1_Stavka whenever a row is mapped; the single-row loaders clear it
        ''' first so a miss leaves it False.
        ''' </summary>
        Dim ImaPodatok As Boolean
        Dim OdBaza As Boolean   '  - dali podatokot e od baza ili local
        ''' <summary>
        ''' SifrA_Art_Orig and Cen_Id_Zatvori_Do_Dat, like OdBaza, are never read or written in this
        ''' class; Dodeli_1_Stavka leaves them untouched, so they keep whatever value the caller had
        ''' put there.
        ''' </summary>
        Dim SifrA_Art_Orig As String
        Dim Cen_Id_Zatvori_Do_Dat As Integer
    End Structure
    ''' <summary>
    ''' Inserts a record inside the caller's transaction. cGlavaCen is ByRef only so the ID produced
    ''' by the procedure can be written back into it; on failure the message lands in wPoraka and
    ''' the result is False.
    ''' </summary>
    Public Shared Function ZacuvajCenGlava(ByRef cGlavaCen As SMCenArtProdGlava, ByVal sqlTrans As SqlTransaction,
                                      ByRef wPoraka As String) As Boolean
        Dim cmdAz As New SqlClient.SqlCommand
        Dim I_U As Boolean = False
        Try
            With cmdAz
                .Transaction = sqlTrans
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SM_ZacuvajSMCenArtProd"
                ' vo upit
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Art", cGlavaCen.Sifra_Art))
                ' Declared as an Int output with no input value, so the procedure supplies the new
                ' record's ID rather than receiving one.
                .Parameters.Add(New SqlParameter("@SMCenArtProdID", SqlDbType.Int))
                .Parameters("@SmCenArtProdID").Direction = ParameterDirection.Output
                ' The remaining columns come from ParamOpst, shared with IzmeniCenGlava and
                ' IstaLiECenGlava so all three calls send the same column set.
                ParamOpst(cmdAz, cGlavaCen)

                .ExecuteNonQuery()
                ' Reached only after ExecuteNonQuery succeeds, so on an exception the structure
                ' keeps its previous ID.
                cGlavaCen.SmCenArtProdId = Konv.ObjVoInt((cmdAz.Parameters("@SmCenArtProdId").Value))
            End With
            I_U = True
        Catch ex As Exception
            wPoraka = ex.Message
        End Try
        Return I_U
    End Function

    ''' <summary>
    ''' Updates an existing record identified by Sifra_Art and SmCenArtProdId, sending the same
    ''' columns as ZacuvajCenGlava through ParamOpst. The structure is ByVal, so nothing is written
    ''' back.
    ''' </summary>
    Public Shared Function IzmeniCenGlava(ByVal cGlavaCen As SMCenArtProdGlava, ByVal sqlTrans As SqlTransaction,
                                     ByRef wPoraka As String) As Boolean
        Dim cmdAz As New SqlClient.SqlCommand
        Dim I_U As Boolean = False
        Try
            With cmdAz
                .Transaction = sqlTrans
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SM_IzmeniSMCenArtProd"
                ' vo upit
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Art", cGlavaCen.Sifra_Art))
                .Parameters.Add(New SqlParameter("@SMCenArtProdID", cGlavaCen.SmCenArtProdId))
                ParamOpst(cmdAz, cGlavaCen)
                .ExecuteNonQuery()
            End With
            I_U = True
        Catch ex As Exception
            wPoraka = ex.Message
        End Try
        Return I_U
    End Function
    ''' <summary>
    ''' Deletes one record by article code and ID within the caller's transaction; the per-group
    ''' rows saved by ZacuvajSMCenArtPr_Org are handled separately by BrisiSMCenArtPr_Org.
    ''' </summary>
    Public Shared Function BrisiCenGlava(ByVal wSifArt As String, ByVal wIdCen As Integer, ByVal sqlTrans As SqlTransaction,
                                ByRef wPoraka As String) As Boolean
        Dim cmdAz As New SqlClient.SqlCommand
        Dim I_U As Boolean = False
        Try
            With cmdAz
                .Transaction = sqlTrans
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SM_Brisi_SMCenArtProd"
                ' vo upit
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
                .Parameters.Add(New SqlParameter("@SMCenArtProdID", wIdCen))

                .ExecuteNonQuery()
            End With
            I_U = True
        Catch ex As Exception
            wPoraka = ex.Message
        End Try
        Return I_U
    End Function

    Private Shared Sub ParamOpst(ByVal cmdAz As SqlClient.SqlCommand, ByVal cGlavaCen As SMCenArtProdGlava)
        With cmdAz
            .Parameters.Add(New SqlParameter("@SMCenArtProd_Ime", cGlavaCen.SmCenArtProd_Ime))
            .Parameters.Add(New SqlParameter("@CenaProd", cGlavaCen.CenaProd))
            .Parameters.Add(New SqlParameter("@Vazi_Od", cGlavaCen.Vazi_Od))
            .Parameters.Add(New SqlParameter("@Vazi_Do", cGlavaCen.Vazi_Do))
            .Parameters.Add(New SqlParameter("@TipRedAkc", cGlavaCen.TipRedAkc))
            .Parameters.Add(New SqlParameter("@Aktiven", cGlavaCen.Aktiven))
            ' A group ID of 0 means no group: the parameter is left out entirely, so the procedure
            ' uses its own default for @SMCenArtProdGrupenID.
            If cGlavaCen.SMCenArtProdGrupenId <> 0 Then
                .Parameters.Add(New SqlParameter("@SMCenArtProdGrupenID", cGlavaCen.SMCenArtProdGrupenId))
            End If
            ' Only the description is passed through Konv.ObjVoStr; the other string fields are
            ' sent exactly as stored in the structure.
            .Parameters.Add(New SqlParameter("@OpisCenArtProd", Konv.ObjVoStr(cGlavaCen.OpisCenArtProd)))
            .Parameters.Add(New SqlParameter("@DatumNabC", cGlavaCen.DatumNabC))
        End With
    End Sub

    ''' <summary>
    ''' Loads every record for one article into acGlavaCen, which is always reallocated first.
    ''' Returns True only when at least one row was read; errors go to a message box and wPoraka
    ''' stays unchanged.
    ''' </summary>
    Public Shared Function PodigniCenGlava(ByVal wSifra_Art As String, ByRef acGlavaCen() As SMCenArtProdGlava,
                                        ByRef wPoraka As String) As Boolean
        'momentalno oficijalna cena, momentalna tek naa akcija
        Dim I_U As Boolean = False
        Dim sqlRead As SqlDataReader
        Dim cmdAz As SqlClient.SqlCommand
        ' IB is the index of the last filled slot and UB the current upper bound. The array
        ' doubles when full: with 250 rows, row index 101 grows it to 200, row index 201 to 400,
        ' and the final trim leaves indexes 0 to 249.
        Dim IB As Integer = -1
        Dim UB As Integer = 100
        ReDim acGlavaCen(UB)
        Dim wSqlStr As String
        Try
            cmdAz = New SqlClient.SqlCommand   ' objekt
            wSqlStr = "SP_SM_Podigni_SMCenArtProd"
            With cmdAz
                .CommandType = CommandType.StoredProcedure
                .CommandText = wSqlStr
                .Connection = cn
                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifra_Art))
                sqlRead = .ExecuteReader
            End With
            With sqlRead
                Do While .Read
                    IB = IB + 1
                    If IB > UB Then
                        UB = UB * 2
                        ReDim Preserve acGlavaCen(UB)
                    End If
                    ' Passing the array element ByRef lets Dodeli_1_Stavka fill the slot in place
                    ' rather than a copy.
                    Dodeli_1_Stavka(acGlavaCen(IB), sqlRead)
                    I_U = True
                Loop
                .Close()
            End With
            ' Trims spare slots; with no rows IB is still -1 and ReDim to -1 leaves an empty,
            ' non-Nothing array with Length 0.
            ReDim Preserve acGlavaCen(IB)
        Catch ex As Exception
            Try
                sqlRead.Close()
            Catch
            End Try
            MsgBox(ex.Message)
        End Try
        Return I_U
    End Function
    ''' <summary>
    ''' Copies one reader row into a structure, trimming most strings (not the description) and
    ''' converting through Konv. Every caller ignores the Boolean result.
    ''' </summary>
    Private Shared Function Dodeli_1_Stavka(ByRef cGlavaCen As SMCenArtProdGlava, ByVal sqlRead As SqlDataReader) As Boolean
        With sqlRead
            cGlavaCen.Sifra_Art = Konv.ObjVoStr(.Item("Sifra_Art")).Trim
            cGlavaCen.SmCenArtProdId = Konv.ObjVoInt(.Item("SmCenArtProdId"))
            cGlavaCen.SmCenArtProd_Ime = Konv.ObjVoStr(.Item("SmCenArtProd_Ime")).Trim
            cGlavaCen.CenaProd = Konv.ObjVoDec(.Item("CenaProd"))
            cGlavaCen.Vazi_Od = Konv.ObjVoDate(.Item("Vazi_Od"))
            cGlavaCen.Vazi_Do = Konv.ObjVoDate(.Item("Vazi_Do"))
            cGlavaCen.TipRedAkc = Konv.ObjVoStr(.Item("TipRedAkc")).Trim
            ' The active flag is read from the column SmCenArtProdAktiven, not from a column named
            ' Aktiven.
            cGlavaCen.Aktiven = Konv.ObjVoStr(.Item("SmCenArtProdAktiven")).Trim
            cGlavaCen.SMCenArtProdGrupenId = Konv.ObjVoInt(.Item("SmCenArtProdGrupenID"))
            cGlavaCen.OpisCenArtProd = Konv.ObjVoStr(.Item("OpisCenArtProd"))
            cGlavaCen.DatumNabC = Konv.ObjVoDate(.Item("DatumNabC"))
            ' Marks the structure as filled for every mapped row, whatever the ID value.
            cGlavaCen.ImaPodatok = True
        End With
    End Function

    ''' <summary>
    ''' Loads a single record by article code and ID. Returns True when a row was found; ImaPodatok
    ''' tells the caller the same, and on a miss every other field keeps its previous value.
    ''' </summary>
    Public Shared Function PodigniCenGlava_1(ByVal wSifra_Art As String, ByVal wCenArtProdId As Integer,
                                        ByRef cGlavaCen As SMCenArtProdGlava, ByRef wPoraka As String) As Boolean
        Dim I_U As Boolean = False
        Dim sqlRead As SqlDataReader
        Dim cmdAz As SqlClient.SqlCommand
        Dim wSqlStr As String
        ' Cleared before the query so a miss or error is visible to callers that test ImaPodatok,
        ' as MozeDaSeZatvoriCenDat does.
        cGlavaCen.ImaPodatok = False
        Try
            cmdAz = New SqlClient.SqlCommand   ' objekt
            wSqlStr = "SP_SM_Podigni_SMCenArtProd_1"
            With cmdAz
                .CommandType = CommandType.StoredProcedure
                .CommandText = wSqlStr
                .Connection = cn
                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifra_Art))
                .Parameters.Add(New SqlParameter("@SmCenArtProdId", wCenArtProdId))
                sqlRead = .ExecuteReader
            End With
            With sqlRead
                ' Only the first row is used even if the procedure returns more.
                If .Read Then
                    Dodeli_1_Stavka(cGlavaCen, sqlRead)
                    If cGlavaCen.SmCenArtProdId > 0 Then cGlavaCen.ImaPodatok = True
                    I_U = True
                End If
                .Close()
            End With
        Catch ex As Exception
            Try
                sqlRead.Close()
            Catch
            End Try
            MsgBox(ex.Message)
        End Try
        Return I_U
    End Function
    ''' <summary>
    ''' Shortcut for the record of type "R" on the current server date, delegating all work to
    ''' PodigniCenGlava_Dat.
    ''' </summary>
    Public Shared Function Podigni_Tek_Red_Cen(ByVal wSifra_Art As String, ByRef cGlavaCen As SMCenArtProdGlava, ByRef wPoraka As String) As Boolean
        Dim wDatum As Date = DatVre.DatumNaServerot(True)
        Return PodigniCenGlava_Dat(wSifra_Art, wDatum, "R", cGlavaCen, wPoraka)
    End Function
    ''' <summary>
    ''' Loads the first record of type wRedAkc whose data the procedure matches for wNaDatum, with
    ''' the same found/not-found contract as PodigniCenGlava_1.
    ''' </summary>
    Public Shared Function PodigniCenGlava_Dat(ByVal wSifra_Art As String, ByVal wNaDatum As Date, ByVal wRedAkc As String,
                                      ByRef cGlavaCen As SMCenArtProdGlava, ByRef wPoraka As String) As Boolean
        Dim I_U As Boolean = False
        Dim sqlRead As SqlDataReader
        Dim cmdAz As SqlClient.SqlCommand
        Dim wSqlStr As String
        cGlavaCen.ImaPodatok = False
        Try
            cmdAz = New SqlClient.SqlCommand   ' objekt
            wSqlStr = "SP_SM_CenArtProd_NaDat"
            With cmdAz
                .CommandType = CommandType.StoredProcedure
                .CommandText = wSqlStr
                .Connection = cn
                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifra_Art))
                .Parameters.Add(New SqlParameter("@NaDatum", wNaDatum))
                .Parameters.Add(New SqlParameter("@TipRedAkc", wRedAkc))
                sqlRead = .ExecuteReader
            End With
            With sqlRead
                If .Read Then
                    Dodeli_1_Stavka(cGlavaCen, sqlRead)
                    If cGlavaCen.SmCenArtProdId > 0 Then cGlavaCen.ImaPodatok = True
                    I_U = True
                End If
                .Close()
            End With
        Catch ex As Exception
            Try
                sqlRead.Close()
            Catch
            End Try
            MsgBox(ex.Message)
        End Try
        Return I_U
    End Function
    ''' <summary>
    ''' Asks the database whether cGlavaCen's validity range collides with other records of the same
    ''' article and type. Returns True when the check ran, not when an overlap exists; the overlap
    ''' comes back through wPreklopSoId and wKolkuPreklop.
    ''' </summary>
    Public Shared Function ImaPreklopuvanje(ByVal cGlavaCen As SMCenArtProdGlava, ByRef wPreklopSoId As Integer,
                                          ByRef wKolkuPreklop As Integer) As Boolean
        Dim cmdAz As New SqlClient.SqlCommand
        Dim I_U As Boolean = False
        ' Only wPreklopSoId is reset; wKolkuPreklop keeps the caller's value if the call fails.
        wPreklopSoId = 0
        Try
            With cmdAz
                ' No transaction is attached, so this must run while cn has no pending local
                ' transaction; ADO.NET rejects a command without its Transaction set on such a
                ' connection. The same holds for every read and check method here.
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SM_ImaPreklop_CenArtProd"
                ' vo upit
                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@SmCenArtProdId", cGlavaCen.SmCenArtProdId))
                .Parameters.Add(New SqlParameter("@Sifra_Art", cGlavaCen.Sifra_Art))
                .Parameters.Add(New SqlParameter("@Vazi_Od", cGlavaCen.Vazi_Od))
                .Parameters.Add(New SqlParameter("@Vazi_Do", cGlavaCen.Vazi_Do))
                .Parameters.Add(New SqlParameter("@TipRedAkc", cGlavaCen.TipRedAkc))
                .Parameters.Add(New SqlParameter("@Aktiven", cGlavaCen.Aktiven))
                .Parameters.Add(New SqlParameter("@SMCenArtProdID_Preklop", SqlDbType.Int))
                .Parameters("@SmCenArtProdID_Preklop").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Kolku_Preklop", SqlDbType.Int))
                .Parameters("@Kolku_Preklop").Direction = ParameterDirection.Output

                .ExecuteNonQuery()
                wPreklopSoId = Konv.ObjVoInt((cmdAz.Parameters("@SmCenArtProdId_Preklop").Value))
                wKolkuPreklop = Konv.ObjVoInt((cmdAz.Parameters("@Kolku_Preklop").Value))
            End With
            I_U = True
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return I_U
    End Function

    ''' <summary>
    ''' Decides whether the overlapping record found by ImaPreklopuvanje can have its validity cut
    ''' short: it loads that record and, if it fits, puts its ID in wZatvori_ID, otherwise leaves 0
    ''' there.
    ''' </summary>
    Public Shared Function MozeDaSeZatvoriCenDat(ByVal cGlavaCen As SMCenArtProdGlava,
                                        ByVal wPreklopSoId As Integer, ByRef wZatvori_ID As Integer) As Boolean
        ' momentalno truc stavka pred preklopuvac # 24-05
        wZatvori_ID = 0
        Dim cCenPred As SMCenArtProdGlava
        Dim wporaka As String

        If PodigniCenGlava_1(cGlavaCen.Sifra_Art, wPreklopSoId, cCenPred, wporaka) Then
            If cCenPred.ImaPodatok Then
                ' The existing record must start strictly earlier and end no later than the new
                ' one. Example: existing day 1 to day 90, new day 60 to day 180 gives 1 < 60 and
                ' 90 <= 180, so its ID is returned; an existing record starting on day 60 would
                ' not qualify.
                If cCenPred.Vazi_Od < cGlavaCen.Vazi_Od And cCenPred.Vazi_Do <= cGlavaCen.Vazi_Do Then
                    wZatvori_ID = wPreklopSoId
                End If
            End If
        End If
        ' Returns True on every path, including a failed load; only wZatvori_ID carries the
        ' answer.
        Return True
    End Function

    ''' <summary>
    ''' Sends a new end date for one record to the database within the caller's transaction,
    ''' typically using the ID produced by MozeDaSeZatvoriCenDat.
    ''' </summary>
    Public Shared Function ZatvoriCenDoDatum(ByVal wSmCenArtProdID As Integer, ByVal wSifra_Art As String,
                                       ByVal wStaviDatum As Date,
                                            ByVal sqlTrans As SqlTransaction, ByRef wPoraka As String) As Boolean
        ' zatvora od baza pri sto treba taka da e
        Dim cmdAz As New SqlClient.SqlCommand
        Dim I_U As Boolean = False
        Try
            With cmdAz
                .Transaction = sqlTrans
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_SM_Zatvori_Vaznost_Cen"
                ' vo upit
                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@SMCenArtProdID", wSmCenArtProdID))
                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifra_Art))
                .Parameters.Add(New SqlParameter("@StaviDatum", wStaviDatum))
                .ExecuteNonQuery()
            End With
            I_U = True
        Catch ex As Exception
            wPoraka = ex.Message
        End Try
        Return I_U
    End Function


    ''' <summary>
    ''' Fills dsIdni with the records of one article and type that the procedure returns from
    ''' today's server date on. Returns False only on an exception, after showing it in a message
    ''' box.
    ''' </summary>
    Public Shared Function PodigniIdniCenovnici(ByVal wSifra_Art As String, ByVal wRedAkc As String,
                                           ByRef dsIdni As DataSet, ByRef wPoraka As String) As Boolean
        Dim cmdAz As SqlClient.SqlCommand
        Dim wNaziv As String = "SP_SM_Idni_Cenovnici"
        ' Taken from the server rather than the local clock, as in Podigni_Tek_Red_Cen, so all
        ' clients use the same reference date.
        Dim wDatum As Date = DatVre.DatumNaServerot(True)
        Dim sqlDAptr As New SqlClient.SqlDataAdapter
        Try
            cmdAz = New SqlClient.SqlCommand   ' objekt
            With cmdAz
                .CommandType = CommandType.StoredProcedure
                .CommandText = wNaziv
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifra_Art))
                .Parameters.Add(New SqlParameter("@OdDatum", wDatum))
                .Parameters.Add(New SqlParameter("@TipRedAkc", wRedAkc))
            End With
            dsIdni = New DataSet   ' definiraj per Objekt
            sqlDAptr.SelectCommand = cmdAz
            ' The table is named after the procedure, so callers must read
            ' dsIdni.Tables("SP_SM_Idni_Cenovnici"); renaming wNaziv breaks them. Fill opens and
            ' closes cn itself if it is closed.
            sqlDAptr.Fill(dsIdni, wNaziv)
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Same loading and array-growth pattern as PodigniCenGlava, but selects all records sharing
    ''' one group ID instead of one article.
    ''' </summary>
    Public Shared Function PodigniCenGrupenID(ByVal wGrupenID As Integer, ByRef acGlavaCen() As SMCenArtProdGlava,
                                        ByRef wPoraka As String) As Boolean
        Dim I_U As Boolean = False
        Dim sqlRead As SqlDataReader
        Dim cmdAz As SqlClient.SqlCommand
        Dim IB As Integer = -1
        Dim UB As Integer = 100
        ReDim acGlavaCen(UB)
        Dim wSqlStr As String
        Try
            cmdAz = New SqlClient.SqlCommand   ' objekt
            wSqlStr = "sp_SM_POdigniProd_GrupenID"
            With cmdAz
                .CommandType = CommandType.StoredProcedure
                .CommandText = wSqlStr
                .Connection = cn
                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@SmCenArtProdGrupenID", wGrupenID))
                sqlRead = .ExecuteReader
            End With
            With sqlRead
                Do While .Read
                    IB = IB + 1
                    If IB > UB Then
                        UB = UB * 2
                        ReDim Preserve acGlavaCen(UB)
                    End If
                    Dodeli_1_Stavka(acGlavaCen(IB), sqlRead)
                    I_U = True
                Loop
                .Close()
            End With
            ' As in PodigniCenGlava, zero rows leave an empty array and the result False.
            ReDim Preserve acGlavaCen(IB)
        Catch ex As Exception
            Try
                sqlRead.Close()
            Catch
            End Try
            MsgBox(ex.Message)
        End Try
        Return I_U
    End Function

    ''' <summary>
    ''' Reads the shared data of one group from the first returned row: the validity range, the
    ''' description (returned as wImeGrupen) and the type code. If no row exists the ByRef outputs
    ''' are left untouched and the result is False.
    ''' </summary>
    Public Shared Function NajdiGlavaPodatID(ByVal wGrupenId As Integer, ByRef wVaziOd As Date, ByRef wVaziDo As Date,
                                             ByRef wImeGrupen As String, ByRef wRedAkc As String) As Boolean
        Dim I_U As Boolean = False
        Dim sqlRead As SqlDataReader
        Dim cmdAz As SqlClient.SqlCommand
        Dim wSqlStr As String
        Try
            cmdAz = New SqlClient.SqlCommand   ' objekt
            wSqlStr = "sp_SM_Podigni_Opsti_SmProdGrupenId"
            With cmdAz
                .CommandType = CommandType.StoredProcedure
                .CommandText = wSqlStr
                .Connection = cn
                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@SmCenArtProdGrupenID", wGrupenId))
                sqlRead = .ExecuteReader
            End With
            With sqlRead
                If .Read Then
                    wVaziOd = Konv.ObjVoDate(.Item("Vazi_Od"))
                    wVaziDo = Konv.ObjVoDate(.Item("Vazi_Do"))
                    wImeGrupen = Konv.ObjVoStr(.Item("OpisCenArtProd"))
                    ' Unlike Dodeli_1_Stavka, these strings are not trimmed, so a fixed-width type
                    ' code may carry trailing spaces when compared.
                    wRedAkc = Konv.ObjVoStr(.Item("TipRedAkc"))
                    I_U = True
                End If
                .Close()
            End With
        Catch ex As Exception
            Try
                sqlRead.Close()
            Catch
            End Try
            MsgBox(ex.Message)
        End Try
        Return I_U
    End Function

    ''' <summary>
    ''' Asks the procedure whether cGlavaCen matches what is stored, sending the same columns as
    ''' IzmeniCenGlava. wIstaLiE starts as "N" and becomes the procedure's one-character answer; the
    ''' Boolean only says the call succeeded.
    ''' </summary>
    Public Shared Function IstaLiECenGlava(ByVal cGlavaCen As SMCenArtProdGlava, ByRef wIstaLiE As String) As Boolean
        Dim cmdAz As New SqlClient.SqlCommand
        Dim I_U As Boolean = False
        wIstaLiE = "N"
        Try
            With cmdAz
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SM_CenArtProd_Ist_Li_E"
                ' vo upit
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Art", cGlavaCen.Sifra_Art))
                .Parameters.Add(New SqlParameter("@SMCenArtProdID", cGlavaCen.SmCenArtProdId))
                ParamOpst(cmdAz, cGlavaCen)

                ' The answer is declared Char(1) and read without Trim.
                .Parameters.Add(New SqlParameter("@IstLiE", SqlDbType.Char, 1))
                .Parameters("@IstLiE").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                wIstaLiE = Konv.ObjVoStr(cmdAz.Parameters("@IstLiE").Value)
            End With
            I_U = True
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return I_U
    End Function

    ''' <summary>
    ''' Checks, through the procedure, whether an article has any date not covered by a record;
    ''' wPopolnet receives the one-character flag and wPrvDatProblem the date the procedure reports.
    ''' </summary>
    Public Shared Function PopolnetostSoCena(ByVal wSifArt As String, ByRef wPopolnet As String,
                                         ByRef wPrvDatProblem As Date) As Boolean
        Dim cmdAz As New SqlClient.SqlCommand
        Dim I_U As Boolean = False
        ' Preset to "D" so a failed call leaves that value; the result False is the only sign that
        ' the check did not run.
        wPopolnet = "D"
        Try
            With cmdAz
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SM_ImaLi_Datum_BezCenArtProd"
                ' vo upit
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))

                .Parameters.Add(New SqlParameter("@DobroPopolnet", SqlDbType.Char, 1))
                .Parameters("@DobroPopolnet").Direction = ParameterDirection.Output
                .Parameters.Add(New SqlParameter("@Datum_PrvProblem", SqlDbType.SmallDateTime))
                .Parameters("@Datum_PrvProblem").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                wPopolnet = Konv.ObjVoStr(cmdAz.Parameters("@DobroPopolnet").Value)
                wPrvDatProblem = Konv.ObjVoDate(cmdAz.Parameters("@Datum_PrvProblem").Value)
            End With
            I_U = True
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return I_U
    End Function

    ''' <summary>
    ''' Asks whether the article already belongs to the given group; wVekeE is preset to "N" and
    ''' then receives the procedure's trimmed one-character answer.
    ''' </summary>
    Public Shared Function Art_Dali_Veke_Vo_Akcijata(ByVal wSifArt As String, ByVal wGrupenID As Integer,
                                           ByRef wVekeE As String) As Boolean
        Dim cmdAz As New SqlClient.SqlCommand
        Dim I_U As Boolean = False
        wVekeE = "N"
        Try
            With cmdAz
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SM_Art_Dali_Vo_Akcijata"
                ' vo upit
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
                .Parameters.Add(New SqlParameter("@SmCenArtProdGrupenId", wGrupenID))

                .Parameters.Add(New SqlParameter("@VoAkcE", SqlDbType.Char, 1))
                .Parameters("@VoAkcE").Direction = ParameterDirection.Output
                .ExecuteNonQuery()
                wVekeE = Konv.ObjVoStr(cmdAz.Parameters("@VoAkcE").Value).Trim
            End With
            I_U = True
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return I_U
    End Function

    ''' <summary>
    ''' Passes a group ID and a validity range to the procedure and returns its trimmed
    ''' one-character flag in wVoRedE, preset to "D". Runs without a transaction, so any change it
    ''' makes is outside the caller's save.
    ''' </summary>
    Public Shared Function Obezbedi_Ista_Vaznost_Akcija(ByVal wGrupenID As Integer,
                                           ByVal wVaziOd As Date, ByVal wVaziDo As Date, ByRef wVoRedE As String) As Boolean
        ' pri importot se pravi slucajot da rowset na akcii koj e zavrsil, na momentalen datum
        '                               ima vaznost poka od taa da bidat poslednata
        'vo local vo akcijum grupi se poprsuva datum sbaza
        Dim cmdAz As New SqlClient.SqlCommand
        Dim I_U As Boolean = False
        wVoRedE = "D"
        Try
            With cmdAz
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SM_Obezb_Ista_Vaznost_Akcija"
                ' vo upit
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@SmCenArtProdGrupenId", wGrupenID))
                .Parameters.Add(New SqlParameter("@Vazi_Od", wVaziOd))
                .Parameters.Add(New SqlParameter("@Vazi_Do", wVaziDo))
                .Parameters.Add(New SqlParameter("@VoRedE", SqlDbType.Char, 1))
                .Parameters("@VoRedE").Direction = ParameterDirection.Output

                .ExecuteNonQuery()
                wVoRedE = Konv.ObjVoStr(cmdAz.Parameters("@VoRedE").Value).Trim
            End With
            I_U = True
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return I_U
    End Function


    '==========================================================================================
    Structure SmCenArtPr_Org
        ''' <summary>
        ''' One per-organisation-group row attached to a record: group code, amount, active flag,
        ''' description and group name. Ime_GrOrg is filled when reading but never sent when saving.
        ''' </summary>
        Dim Sif_GrOrg As String
        Dim CenaProdOrg As Decimal
        Dim AktivenOrg As String
        Dim OpisCenArtProdOrg As String
        Dim Ime_GrOrg As String
    End Structure

    ''' <summary>
    ''' Reads the group rows for one record and appends them to acSmCenArtPr_Org, which is not
    ''' cleared first, so callers must pass Nothing or an empty array to avoid mixing in old rows.
    ''' </summary>
    Public Shared Function PodigniSMCenArtPr_Org(ByVal wSifra_Art As String, ByVal wCenArtProdId As Integer,
                                     ByRef acSmCenArtPr_Org() As SmCenArtPr_Org, ByRef wPoraka As String) As Boolean
        Dim I_U As Boolean = False
        Dim sqlRead As SqlDataReader
        Dim cmdAz As SqlClient.SqlCommand
        Dim wSqlStr As String
        Try
            cmdAz = New SqlClient.SqlCommand   ' objekt
            wSqlStr = "sp_SM_Podigni_SMCenArtPr_Org_1"
            With cmdAz
                .CommandType = CommandType.StoredProcedure
                .CommandText = wSqlStr
                .Connection = cn
                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifra_Art))
                .Parameters.Add(New SqlParameter("@SmCenArtProdId", wCenArtProdId))
                sqlRead = .ExecuteReader
            End With
            With sqlRead
                Do While .Read
                    Dodeli_1_SMCenArtPr_Org(acSmCenArtPr_Org, sqlRead)
                Loop
                .Close()
            End With
            ' True whenever no exception occurred, including zero rows, in which case an array
            ' passed as Nothing stays Nothing.
            I_U = True
        Catch ex As Exception
            Try
                sqlRead.Close()
            Catch
            End Try
            MsgBox(ex.Message)
        End Try
        Return I_U
    End Function
    ''' <summary>
    ''' Grows the array by exactly one element per row and stores the mapped row at the new last
    ''' index. Example: an array of length 2 gives B1 = 3, a new upper bound of 2, and the row goes
    ''' into index 2; Nothing gives a one-element array.
    ''' </summary>
    Private Shared Function Dodeli_1_SMCenArtPr_Org(ByRef acSmCenArtPr_Org() As SmCenArtPr_Org,
                                              ByVal sqlRead As SqlDataReader) As Boolean
        Dim B1 As Int32                                          ' za moment
        Dim sGrOrg As New SmCenArtPr_Org()    ' definiraj i inicijaliziraj nova struktura
        If acSmCenArtPr_Org Is Nothing Then B1 = 0 Else B1 = acSmCenArtPr_Org.Length
        B1 = B1 + 1
        ReDim Preserve acSmCenArtPr_Org(B1 - 1)

        With sqlRead
            sGrOrg.Sif_GrOrg = Konv.ObjVoStr(.Item("Sif_GrOrg")).Trim
            sGrOrg.CenaProdOrg = Konv.ObjVoDec(.Item("CenaProdOrg"))
            sGrOrg.AktivenOrg = Konv.ObjVoStr(.Item("AktivenOrg")).Trim
            sGrOrg.OpisCenArtProdOrg = Konv.ObjVoStr(.Item("OpisCenArtProdOrg"))
            sGrOrg.Ime_GrOrg = Konv.ObjVoStr(.Item("Ime_GrOrg")).Trim
        End With
        acSmCenArtPr_Org(B1 - 1) = sGrOrg
    End Function

    ''' <summary>
    ''' Deletes the group rows of one record inside the caller's transaction, keyed by article code
    ''' and record ID.
    ''' </summary>
    Public Shared Function BrisiSMCenArtPr_Org(ByVal wSifArt As String, ByVal wIdCen As Integer,
                                 ByVal sqlTrans As SqlTransaction, ByRef wPoraka As String) As Boolean
        Dim cmdAz As New SqlClient.SqlCommand
        Dim I_U As Boolean = False
        Try
            With cmdAz
                .Transaction = sqlTrans
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SM_Brisi_SMCenArtPr_Org"
                ' vo upit
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
                .Parameters.Add(New SqlParameter("@SMCenArtProdID", wIdCen))

                .ExecuteNonQuery()
            End With
            I_U = True
        Catch ex As Exception
            wPoraka = ex.Message
        End Try
        Return I_U
    End Function

    ''' <summary>
    ''' Saves each group row in order inside the caller's transaction. Nothing means no rows and
    ''' returns True without touching the database.
    ''' </summary>
    Public Shared Function ZacuvajSMCenArtPr_Org(ByVal wSifArt As String, ByVal wIdCen As Integer,
                                  ByVal acSmCenArtPr_Org() As SmCenArtPr_Org,
                                  ByVal sqlTrans As SqlTransaction, ByRef wPoraka As String) As Boolean
        Dim I, S As Integer
        Dim B_O As Boolean = True
        If acSmCenArtPr_Org Is Nothing Then Return True
        S = acSmCenArtPr_Org.Length
        For I = 0 To S - 1
            ' Stops at the first failed row; wPoraka holds that row's error, and rows already
            ' saved stay in the transaction until the caller rolls it back.
            If Not ZacuvajSMCenArtPr_Org_1(wSifArt, wIdCen, acSmCenArtPr_Org(I), sqlTrans, wPoraka) Then
                B_O = False
                Exit For
            End If
        Next
        Return B_O
    End Function
    ''' <summary>
    ''' Sends one group row keyed by article code and record ID; Ime_GrOrg is not part of the call.
    ''' </summary>
    Private Shared Function ZacuvajSMCenArtPr_Org_1(ByVal wSifArt As String, ByVal wIdCen As Integer,
                                 ByVal cSmCenArtPr_Org As SmCenArtPr_Org,
                                   ByVal sqlTrans As SqlTransaction, ByRef wPoraka As String) As Boolean
        Dim cmdAz As New SqlClient.SqlCommand
        Dim I_U As Boolean = False
        Try
            With cmdAz
                .Transaction = sqlTrans
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_SM_ZacuvajSMCenArtPr_Org"
                ' vo upit
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifArt))
                .Parameters.Add(New SqlParameter("@SMCenArtProdId", wIdCen))

                .Parameters.Add(New SqlParameter("@Sif_GrOrg", cSmCenArtPr_Org.Sif_GrOrg))
                .Parameters.Add(New SqlParameter("@CenaProdOrg", cSmCenArtPr_Org.CenaProdOrg))
                .Parameters.Add(New SqlParameter("@AktivenOrg", cSmCenArtPr_Org.AktivenOrg))
                .Parameters.Add(New SqlParameter("@OpisCenArtProdOrg", cSmCenArtPr_Org.OpisCenArtProdOrg))

                .ExecuteNonQuery()
            End With
            I_U = True
        Catch ex As Exception
            wPoraka = ex.Message
        End Try
        Return I_U
    End Function

    ''' <summary>
    ''' Lists the organisation groups available for an article, filling only Sif_GrOrg and
    ''' Ime_GrOrg; the amount, flag and description stay at their defaults. Uses the same doubling
    ''' array growth as PodigniCenGlava.
    ''' </summary>
    Public Shared Function PodigniGrOrgZaArt(ByVal wSifra_Art As String, ByRef acGrOrg() As SmCenArtPr_Org,
                                             ByRef wPoraka As String) As Boolean
        Dim I_U As Boolean = False
        Dim sqlRead As SqlDataReader
        Dim cmdAz As SqlClient.SqlCommand
        Dim IB As Integer = -1
        Dim UB As Integer = 100
        ReDim acGrOrg(UB)
        Dim wSqlStr As String
        Try
            cmdAz = New SqlClient.SqlCommand   ' objekt
            wSqlStr = "SP_SM_Podigni_GrOrg_Za_Art"
            With cmdAz
                .CommandType = CommandType.StoredProcedure
                .CommandText = wSqlStr
                .Connection = cn
                .Parameters.Clear()

                .Parameters.Add(New SqlParameter("@Sifra_Art", wSifra_Art))
                sqlRead = .ExecuteReader

            End With

            With sqlRead
                Do While .Read
                    IB = IB + 1
                    If IB > UB Then
                        UB = UB * 2
                        ReDim Preserve acGrOrg(UB)
                    End If
                    acGrOrg(IB).Sif_GrOrg = Konv.ObjVoStr(.Item("Sif_GrOrg")).Trim
                    acGrOrg(IB).Ime_GrOrg = Konv.ObjVoStr(.Item("Ime_GrOrg")).Trim

                Loop
                .Close()
            End With
            ReDim Preserve acGrOrg(IB)
            ' Set True even when no rows came back, leaving an empty array, unlike PodigniCenGlava
            ' where zero rows give False.
            I_U = True
        Catch ex As Exception
            Try
                sqlRead.Close()
            Catch
            End Try
            MsgBox(ex.Message)
        End Try
        Return I_U
    End Function


End Class
