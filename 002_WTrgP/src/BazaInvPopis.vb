' Keeps a header identified by the pair Sifra_Oe and BrojInvP, with a date, plus an array of
' InvPopis lines, and persists them through stored procedures. Setting either key property loads
' the record once both parts are non-zero, and PodigniDodatno then reads the lines into the array.
' DodatnoNov writes the lines one row per call, and an update deletes every line for the key
' before inserting the current ones again. Shared helpers return the next free number and the
' stored date for a key. The StavkiInvPopis setter copies the incoming lines and flags a change
' only where a line differs.
Option Strict On
Option Explicit On 
Public Class BazaInvPopis
    Inherits BazaOpstObj

    Public Event DodeliOdObj()
    Public Event SmenetBroj()
    '
    Public Structure InvPopis
        Public sifraKup As String
        Public imeKup As String
        Public sifraObj As String
        Public imeObj As String
        Public sifraMesto As Integer
        Public imeMesto As String
        Public popis As Decimal
    End Structure

    ''' <summary>
    ''' DrugoReset and the setter leave an empty list as an array with upper bound -1, which loops
    ''' from 0 to UBound skip.
    ''' </summary>
    Private bStavkiInvPopis() As InvPopis
    Private bSifra_Oe As Integer
    Private bDatum_InvP As Date
    Private bBrojInvP As Integer
    ''' <summary>
    ''' Holds the key captured by the Podigni overload, kept apart from bSifra_Oe and bBrojInvP so a
    ''' lookup key can be bound without overwriting the current key.
    ''' </summary>
    Private pSifra_Oe As Integer
    Private pBrojInvP As Integer

    Public Overrides Function InternoIme() As String
        Return "InvPopis"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra_Oe = 0
        bBrojInvP = 0
    End Sub

    ''' <summary>
    ''' The Integer key given here is ignored. The key is set only through Smesti and the two key
    ''' properties.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal ID As Integer)
        'IGNORIRAJ
    End Sub

    Public Overrides Sub DrugoReset()
        ' Resets the date to today and empties the lines, leaving the key to KlucReset.
        bDatum_InvP = Today
        ReDim bStavkiInvPopis(-1)
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Editing elements of the array returned by StavkiInvPopis changes the stored lines in place
    ''' without passing through the setter, so such edits need this call to be flagged as changed.
    ''' </summary>
    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub

#Region "Pristapuvanje do baza"
    ' NE EDITIRAJ RACNO! Spravaj se so genParGen da bidat generirani vo ist vid
    ' ------------------------------------------------------------------------------------
    ' Insert, Update, Delete
    ' ------------------------------------------------------------------------------------
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        ' Header insert and update send no parameters. The header fields reach the database only
        ' as columns of each line in DodatnoNov.
        With MojCmd
            .CommandText = "sp_ZacuvajNisto"
            .Parameters.Clear()
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajNisto"
            .Parameters.Clear()
        End With
    End Sub

    ''' <summary>
    ''' Binds the current key. It clears the parameters first, so it replaces whatever the command
    ''' already held.
    ''' </summary>
    Protected Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", bSifra_Oe))
            .Parameters.Add(New SqlClient.SqlParameter("@BrojInvP", bBrojInvP))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiInvPopis"
            ParamKluc(MojCmd)
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        Dim LoklPorTabela As String = resTek.GetStrRob("nevneseno")
        Dim LoklPorPole As String = resTek.GetStrRob("pole")
        Dim LoklPorNedost As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        If eSostojba = SostDataObj.DefiniranNov Then
        End If

        If LoklPorNedost <> "" Then
            NasaGreska.Poraka = LoklPorTabela & LoklPorPole & LoklPorNedost
            Return False
        End If

        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Dim iMinus As Integer = -1
        Try
            If DaliSifra Then
                ' The key fields are read only when DaliSifra is set, while the date is always
                ' read. A conversion error is shown in a message box and is not rethrown.
                bSifra_Oe = CInt(sqlRead("Sifra_Oe"))
                bBrojInvP = CInt(sqlRead("BrojInvP"))
            End If
            bDatum_InvP = CDate(sqlRead("Datum_InvP"))
        Catch Vc As Exception
            MsgBox(Vc.Message & Vc.Source & Vc.GetBaseException.ToString)
        End Try
    End Sub

    ' BAZNI VRSKI \\
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As System.Data.SqlClient.SqlConnection)
        Dim MojCmd As New System.Data.SqlClient.SqlCommand
        Dim sqlRead As SqlClient.SqlDataReader
        Dim iMinus As Integer = -1
        ' Example: the array starts with 101 slots (0..100). The 102nd row makes iMinus 101 and
        ' grows the array to 0..200. After the loop it is cut to iMinus, so 0 rows give an empty
        ' array with upper bound -1.
        Dim prevTo As Integer = 100
        ReDim bStavkiInvPopis(prevTo)

        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniInvPopis"
            ParamKluc(MojCmd)
        End With

        sqlRead = MojCmd.ExecuteReader
        While sqlRead.Read
            iMinus = iMinus + 1
            If (iMinus > prevTo) Then
                prevTo = prevTo + 100
                ReDim Preserve bStavkiInvPopis(prevTo)
            End If
            With bStavkiInvPopis(iMinus)
                ' Sifra_Kup and ImeKup go through CStr, so a NULL in either throws. The other
                ' columns go through the ObjVo helpers.
                .sifraKup = CStr(sqlRead("Sifra_Kup"))
                .imeKup = CStr(sqlRead("ImeKup"))
                .sifraObj = ObjVoStr(sqlRead("Sifra_Obj"))
                .imeObj = ObjVoStr(sqlRead("ImeObj"))
                .sifraMesto = ObjVoInt(sqlRead("Sifra_Mest"))
                .imeMesto = ObjVoStr(sqlRead("Opis"))
                .popis = ObjVoDec(sqlRead("Popis"))
            End With
        End While
        ReDim Preserve bStavkiInvPopis(iMinus)
        sqlRead.Close()
    End Sub

    ''' <summary>
    ''' With SebePodigni True the current key is bound; otherwise the key stored by the Podigni
    ''' overload is used. ParamKluc clears the parameters itself, so only the False branch clears
    ''' them here.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniInvPopis"
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                .Parameters.Clear()
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim iPlus As Integer
        With MojCmd
            For iPlus = 0 To UBound(bStavkiInvPopis)
                ' Lines with an empty Kup code are skipped. Each saved line carries the header key
                ' and date.
                If bStavkiInvPopis(iPlus).sifraKup <> "" Then
                    .CommandText = "sp_ZacuvajInvPopis"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", bSifra_Oe))
                    .Parameters.Add(New SqlClient.SqlParameter("@BrojInvP", bBrojInvP))
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_InvP", bDatum_InvP))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", bStavkiInvPopis(iPlus).sifraKup))
                    ' IIf returns Object, which lets a string or DBNull go into the same
                    ' parameter.
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Obj", IIf(bStavkiInvPopis(iPlus).sifraObj <> "", bStavkiInvPopis(iPlus).sifraObj, System.DBNull.Value)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Mest", bStavkiInvPopis(iPlus).sifraMesto))
                    .Parameters.Add(New SqlClient.SqlParameter("@Popis", bStavkiInvPopis(iPlus).popis))
                    '--
                    .ExecuteNonQuery()
                    '
                End If
            Next iPlus
        End With
        Return True
    End Function

    ''' <summary>
    ''' An update replaces all lines: it deletes every line for the key, then inserts the current
    ''' array. In the other order, the lines just written would be deleted.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function

    ''' <summary>
    ''' Runs the same procedure and key binding as ParamBrisi, but executes it here on the given
    ''' command.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        With MojCmd
            .CommandText = "sp_BrisiInvPopis"
            ParamKluc(MojCmd)
            .ExecuteNonQuery()
        End With
        Return True
    End Function ' DodatnoBrisi()

#End Region
    '
#Region "Podigni do razno"
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        '
        'OVA PROC E UNIFICIRAN NEKOJ SMZP
        '
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", pSifra_Oe))
            .Parameters.Add(New SqlClient.SqlParameter("@BrojInvP", pBrojInvP))
        End With
        '
    End Sub

    ''' <summary>
    ''' Returns True only when both key parts are non-zero. The GledajBroj argument does not change
    ''' the result.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_Oe <> 0 Then
            If bBrojInvP <> 0 Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Stores the requested key in pSifra_Oe and pBrojInvP, then loads with the False flag. That
    ''' flag matches the ParamPodigni branch that binds those two fields.
    ''' </summary>
    Public Overloads Function Podigni(ByVal wSifra_Oe As Integer, ByVal wBrojInvP As Integer, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        Dim BrProm As Boolean
        pSifra_Oe = wSifra_Oe
        pBrojInvP = wBrojInvP
        BrProm = Podigni(False, OpcPostoi, NasaGreska)
        Return BrProm
    End Function

    ''' <summary>
    ''' Loads the current key with PostoiNepostoi. Its error result is discarded.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim NePrav As New Greski
        Dim BrProm As Boolean
        BrProm = Podigni(True, PodigniOpcii.PostoiNepostoi, NePrav)
        Return BrProm
    End Function

#End Region
    '
#Region "Drugo Pomosni procedurite"
    '
    Public Shared Function SledenBroj(ByVal sifra_Oe As Integer, ByVal cnTek As System.Data.SqlClient.SqlConnection, ByVal OdScanpal As Boolean) As Integer
        ' Example: when the procedure returns 7 the result is 8. A NULL or no row gives 1, and a
        ' Sifra_Oe below 1 returns 0 without querying. OdScanpal is not read.
        If sifra_Oe < 1 Then Return 0
        Dim NovBroj As Integer = 0
        Dim MojCmd As New System.Data.SqlClient.SqlCommand
        Dim sqlRead As SqlClient.SqlDataReader
        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_DajSledenBrInvPopis"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@sifra_Oe", sifra_Oe))
            sqlRead = .ExecuteReader
            If sqlRead.Read Then
                If sqlRead(0) IsNot System.DBNull.Value Then
                    NovBroj = System.Convert.ToInt32(sqlRead(0)) + 1
                End If
            End If
            sqlRead.Close()
            If NovBroj = 0 Then
                NovBroj = 1
            End If
        End With
        Return NovBroj
    End Function
    '
    Public Shared Function NajdiDatum(ByVal sifra_Oe As Integer, ByVal brojInvP As Integer, ByVal cnTek As System.Data.SqlClient.SqlConnection, ByVal OdScanpal As Boolean) As Date
        Dim MojCmd As New System.Data.SqlClient.SqlCommand
        Dim sqlRead As SqlClient.SqlDataReader
        Dim Datum As Date
        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_DajDatumInvPopis"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@sifra_Oe", sifra_Oe))
            .Parameters.Add(New SqlClient.SqlParameter("@brojInvP", brojInvP))
            sqlRead = .ExecuteReader
            ' No row gives today's date. A row holding NULL leaves Datum at its default value.
            If sqlRead.Read Then
                If sqlRead(0) IsNot System.DBNull.Value Then
                    Datum = System.Convert.ToDateTime(sqlRead(0))
                End If
            Else
                Datum = Today
            End If
            sqlRead.Close()
        End With
        Return Datum
    End Function
#End Region
    '
#Region "WLASNOSTI"
    Public Property Sifra_OE() As Integer
        Get
            Return bSifra_Oe
        End Get
        Set(ByVal Vrednost As Integer)
            ' A load starts as soon as both parts are non-zero. If BrojInvP still holds an earlier
            ' number, setting Sifra_OE alone loads that combination. Key changes do not call
            ' ObrabCepnat.
            bSifra_Oe = Vrednost
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property BrojInvP() As Integer
        Get
            Return bBrojInvP
        End Get
        Set(ByVal Vrednost As Integer)
            bBrojInvP = Vrednost
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property Datum() As Date
        Get
            Return bDatum_InvP
        End Get
        Set(ByVal Vrednost As Date)
            ' Unlike the StavkiInvPopis setter, this does not call ObrabCepnat.
            bDatum_InvP = Vrednost
        End Set
    End Property

#Region "DetailView"
    Public Property StavkiInvPopis() As InvPopis()
        Get
            Return bStavkiInvPopis
        End Get
        Set(ByVal Velicina As InvPopis())
            Dim wTo As Integer
            Dim A As InvPopis()
            Dim iPlus As Integer
            ' Passing Nothing empties the lines without flagging a change.
            If Velicina Is Nothing Then
                ReDim bStavkiInvPopis(-1)
            Else
                wTo = UBound(Velicina)
                ReDim A(wTo)
                ' Works on a copy, so later changes to the caller's array do not reach the stored
                ' lines.
                Array.Copy(Velicina, A, wTo + 1)
                ' When the length differs, the stored array is recreated with default lines, so
                ' each incoming line that is not a default line counts as changed. ObrabCepnat
                ' runs once for every differing line.
                If (bStavkiInvPopis Is Nothing) OrElse (A.Length <> bStavkiInvPopis.Length) Then
                    ReDim bStavkiInvPopis(wTo)
                End If
                For iPlus = 0 To wTo
                    If Not (A(iPlus).Equals(bStavkiInvPopis(iPlus))) Then
                        bStavkiInvPopis(iPlus) = A(iPlus)
                        ObrabCepnat(True)
                    End If
                Next iPlus
            End If
        End Set
    End Property
#End Region
#End Region
    '
End Class
