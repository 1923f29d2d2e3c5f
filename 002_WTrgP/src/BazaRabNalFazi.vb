' Loads and saves the items of one work-order phase on top of the BazaOpstObj load/save framework.
' The phase is identified by organisational unit code, work-order number, phase, shift and
' document date. The work-order number is first resolved to a numeric RabNalID through BazaRabN;
' SP_PodigniRabNalFazi then returns one row per item, and those rows fill both the header fields
' and the RabNalFaziStavki array. Saving happens in the Dodatno overrides: a change deletes all
' rows for the key with sp_BrisiRabNalFazi and inserts every array item again with
' sp_ZacuvajRabNalFazi. Setting any key property reloads the object once the key is complete, and
' both public and property-triggered loads raise DodeliOdObj afterwards.
Imports System.Data.SqlClient
Imports WTrgP.Konv

Public Class BazaRabNalFazi
    Inherits BazaOpstObj
    ''' <summary>
    ''' Raised after the overloaded Podigni and after property-triggered reloads, whether or not the
    ''' load succeeded, so listeners can refresh from the object.
    ''' </summary>
    Public Event DodeliOdObj()

#Region " Deklarirani promenlivi "
    ''' <summary>
    ''' Key fields. bRabNalID is the numeric work-order id resolved from bSifraOe and bBrojRabN; it,
    ''' bSifra_Faza, bSifra_Smena and bDatum_Dok are what the stored procedures receive.
    ''' </summary>
    Private bSifraOe As String
    Private bBrojRabN As String
    Private bRabNalID As Int32
    Private bSifra_Faza As Int32
    Private bDatum_Dok As Date
    Private bSifra_Smena As Int32
    Private pSifra_oe As String
    Private pBrojRabN As String
    Private pRabNalID As Int32
    Private pSifra_Faza As Int32
    Private pDatum_Dok As Date
    Private pSifra_Smena As Int32
    ''' <summary>
    ''' Items of the phase, one per reader row. After a reset it is an empty array (UBound -1)
    ''' rather than Nothing, so loops over it run zero times.
    ''' </summary>
    Dim bRabNalFaziStavki() As RabNalFaziStavki
    Dim bDoBrojSleden As Integer = 0
#End Region

    Public Overrides Function InternoIme() As String
        Return "RabNalFazi"
    End Function
    ''' <summary>
    ''' Datum_Dok resets to today rather than to an empty date, so a fresh object already has a date
    ''' in its key.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifraOe = ""
        bBrojRabN = ""
        bRabNalID = 0
        bSifra_Faza = 0
        bDatum_Dok = Date.Today()
        bSifra_Smena = 0
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifraOe = Sifra
    End Sub
    Public Overrides Sub DrugoReset()
        ReDim bRabNalFaziStavki(-1)
    End Sub
    Protected Overrides Sub DodatnoRaise()

    End Sub
    ''' <summary>
    ''' Loads use only the numeric and date key parts; the unit code and work-order number reach the
    ''' database only through the RabNalID they resolve to.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal SebePodigni As Boolean)

        With MojCmd
            .CommandText = "SP_PodigniRabNalFazi"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@RabNalID", bRabNalID))
            .Parameters.Add(New SqlParameter("@Sifra_Faza", bSifra_Faza))
            .Parameters.Add(New SqlParameter("@Sifra_Smena", bSifra_Smena))
            .Parameters.Add(New SqlParameter("@Datum_Dok", bDatum_Dok))
        End With
    End Sub
    ''' <summary>
    ''' New, change and delete write nothing through these commands; the actual writes happen in
    ''' DodatnoNov, DodatnoIzm and DodatnoBrisi.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            .Parameters.Clear()

        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            .Parameters.Clear()

        End With
    End Sub
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            .Parameters.Clear()

        End With
    End Sub

#Region " Dodatni Overrides "
    ''' <summary>
    ''' A new record only inserts the items, with no delete first.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        Return DodatnoNovIzm(MojCmd)
    End Function
    ''' <summary>
    ''' A change replaces the items wholesale: all stored rows for the key are deleted, then every
    ''' item is inserted again. If the delete fails, nothing is inserted and False is returned.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
        If DodBrs(MojCmd) Then
            If Not DodatnoNovIzm(MojCmd) Then
                Return False
            End If
        Else
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Deletes all rows for the RabNalID, phase, shift and date. Errors are shown in a message box
    ''' and turned into False instead of being thrown, so callers only see the result flag.
    ''' </summary>
    Protected Function DodBrs(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Dim ex As Exception
        Dim DobraTransact As Boolean = False

        Try
            With MojCmd
                .CommandText = "sp_BrisiRabNalFazi"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@RabNalID", bRabNalID))
                .Parameters.Add(New SqlParameter("@Sifra_Faza", bSifra_Faza))
                .Parameters.Add(New SqlParameter("@Sifra_Smena", bSifra_Smena))
                .Parameters.Add(New SqlParameter("@Datum_Dok", bDatum_Dok))
                .ExecuteNonQuery()
                DobraTransact = True
            End With
        Catch ex
            MsgBox("DodBrs: " & ex.Message)
            DobraTransact = False
        End Try
        Return DobraTransact
    End Function
    Protected Function DodatnoNovIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Return CistoDodatnoNov(MojCmd)
    End Function
    ''' <summary>
    ''' Delete removes the stored rows of the current key; the in-memory items array is left as it
    ''' is.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
        If Not DodBrs(MojCmd) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Inserts one row per item, repeating the shared key on each. A Nothing array counts as
    ''' success with nothing written. Exceptions from ExecuteNonQuery are not caught here, so they
    ''' reach the caller.
    ''' </summary>
    Private Function CistoDodatnoNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        If bRabNalFaziStavki Is Nothing Then
            Return True
        End If
        Dim i As Integer
        With MojCmd

            ' Parameters are cleared on each pass because the same command is reused for every
            ' item. An empty array (UBound -1) skips the loop and returns True.
            For i = 0 To UBound(bRabNalFaziStavki)
                .Parameters.Clear()
                .CommandText = "sp_ZacuvajRabNalFazi"
                .Parameters.Add(New SqlParameter("@RabNalID", bRabNalID))
                .Parameters.Add(New SqlParameter("@Sifra_Faza", bSifra_Faza))
                .Parameters.Add(New SqlParameter("@Datum_Dok", bDatum_Dok))
                .Parameters.Add(New SqlParameter("@Sifra_Smena", bSifra_Smena))
                .Parameters.Add(New SqlParameter("@Sifra_Art", bRabNalFaziStavki(i).StSifra_Art))
                ' Empty colour or size codes are stored as NULL rather than as an empty string.
                ' IIf evaluates both branches, which does no harm here because both are plain
                ' values.
                .Parameters.Add(New SqlParameter("@Sifra_Boja", IIf(bRabNalFaziStavki(i).StSifra_Boja = "", DBNull.Value, bRabNalFaziStavki(i).StSifra_Boja)))
                .Parameters.Add(New SqlParameter("@Sifra_Velic", IIf(bRabNalFaziStavki(i).StSifra_Velic = "", DBNull.Value, bRabNalFaziStavki(i).StSifra_Velic)))
                ' The bale number is the 1-based position in the array, not a value kept on the
                ' item. Three items are saved as 1, 2 and 3, so reordering the array renumbers
                ' them.
                .Parameters.Add(New SqlParameter("@Broj_Bala", i + 1))
                .Parameters.Add(New SqlParameter("@Kolic", bRabNalFaziStavki(i).StKolic))

                .ExecuteNonQuery()
            Next
        End With
        Return True
    End Function
#End Region

    Protected Overrides Sub SmestiID(ByVal NovCmd As SqlCommand, ByVal ParalDok As Boolean)

    End Sub
    ''' <summary>
    ''' Validation only rejects an object whose state is Nedefiniran, or an error object that
    ''' already carries a message on entry; no key field is checked here.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim ProvBroj As String
        Dim NotNevneseno As String = resTek.GetStrRob("nevneseno")
        Dim Pole As String = resTek.GetStrRob("pole")


        ProvBroj = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran-RabNal"
            Return False
        End If

        If ProvBroj <> "" Then
            NasaGreska.Poraka = NotNevneseno & Pole & ProvBroj
            Return False
        End If
        If NasaGreska.Poraka <> "" Then Return False
        Return True

    End Function
    ''' <summary>
    ''' Only RabNalID is taken from the row, and only when DaliSifra is set; the items are filled
    ''' separately in PodigniDodatno.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                bRabNalID = Convert.ToInt32(sqlRead("RabNalID"))
            End If
        Catch ex As Exception
            MsgBox("Smesti: " & ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Uses its own command on cnTek, with the same key parameters as ParamPodigni plus a
    ''' return-value parameter, and fills the items from the rows it returns. Failures are only
    ''' reported by message; nothing is returned to the caller.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlConnection)
        Dim NovCmd As New SqlCommand
        Dim sqlRead As SqlDataReader

        Try
            With NovCmd
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "SP_PodigniRabNalFazi"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@RabNalID", bRabNalID))
                .Parameters.Add(New SqlParameter("@Sifra_Faza", bSifra_Faza))
                .Parameters.Add(New SqlParameter("@Sifra_Smena", bSifra_Smena))
                .Parameters.Add(New SqlParameter("@Datum_Dok", bDatum_Dok))
                ' @Greska receives the procedure's return code. A nonzero value only produces a
                ' message, and the items already read stay in place.
                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
            End With
            sqlRead = NovCmd.ExecuteReader
            DodeliStavkiOdReader(sqlRead)
            sqlRead.Close()
            ' The return code is only available once the reader is closed, so it is checked after
            ' the items are read.
            If Convert.ToInt32(NovCmd.Parameters("@Greska").Value) <> 0 Then
                MsgBox("Greska - Stavki")
                Exit Sub
            End If

        Catch ex As Exception
            Dim DobraTransakcija As Boolean = False
            MessageBox.Show(ex.GetBaseException.ToString() + " " + ex.Message)
            ' The reader is closed on error because an open SqlDataReader keeps its connection
            ' busy for other commands.
            If Not (sqlRead Is Nothing) Then
                If Not (sqlRead.IsClosed) Then
                    sqlRead.Close()
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the item array from scratch. Each row repeats the header columns, so after the loop
    ''' the header fields hold the values of the last row. With no rows, the array is empty and the
    ''' header fields keep their earlier values.
    ''' </summary>
    Private Sub DodeliStavkiOdReader(ByVal sqlRead As SqlDataReader)
        Dim BrojBala As Integer = -1
        ReDim bRabNalFaziStavki(-1)
        With sqlRead
            While .Read
                bRabNalID = ObjVoInt(sqlRead("RabNalID"))
                bSifra_Faza = ObjVoInt(sqlRead("Sifra_Faza"))
                bDatum_Dok = ObjVoDate(sqlRead("Datum_Dok"))
                bSifra_Smena = ObjVoInt(sqlRead("Sifra_Smena"))

                ' BrojBala starts at -1, so the first row lands at index 0 and the array grows by
                ' one element per row. For four rows the final UBound is 3.
                BrojBala += 1
                ReDim Preserve bRabNalFaziStavki(BrojBala)
                With bRabNalFaziStavki(BrojBala)
                    .StSifra_Art = ObjVoStr(sqlRead("Sifra_Art"))
                    .StImeArt = ObjVoStr(sqlRead("ImeArt"))
                    .StSifra_Boja = ObjVoStr(sqlRead("Sifra_Boja"))
                    .StImeBoja = ObjVoStr(sqlRead("ImeBoja"))
                    .StSifra_Velic = ObjVoStr(sqlRead("Sifra_Velic"))
                    .StImeVelic = ObjVoStr(sqlRead("ImeVelic"))
                    .StKolic = ObjVoDec(sqlRead("Kolic"))
                End With
            End While
        End With
    End Sub
    ''' <summary>
    ''' A key is complete when the unit code and work-order number are non-empty and the phase and
    ''' shift are nonzero. The date is not checked; after KlucReset it holds today's date.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifraOe = "" OrElse bBrojRabN = "" OrElse bSifra_Faza = 0 OrElse _
        bSifra_Smena = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Resolves the work-order number to RabNalID first. If it cannot be found, the id is forced to
    ''' 0 and the load still runs, so the stored procedure receives RabNalID 0.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Sifra_oe As String, ByVal Broj_RabN As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean

        bSifraOe = Sifra_oe
        bBrojRabN = Broj_RabN
        If Not NajdiRabNalId(bSifraOe, bBrojRabN, bRabNalID) Then
            bRabNalID = 0
        End If
        Dim PomBulean As Boolean = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
        Return PomBulean


    End Function
    ''' <summary>
    ''' Reload triggered by the property setters. Unlike the public Podigni, an unresolvable
    ''' work-order number stops here with False, without loading or raising DodeliOdObj.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        Dim PomBul As Boolean
        If NajdiRabNalId(bSifraOe, bBrojRabN, bRabNalID) = False Then
            Return False
        End If

        PomBul = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
        Return PomBul

    End Function


#Region " Public propertii "
    Public Property Sifra_Oe() As String
        Get
            Return bSifraOe
        End Get
        Set(ByVal Value As String)
            Dim PomTrim As String

            PomTrim = Trim(Value)

            ' The unit code is trimmed and only triggers a reload when the trimmed value differs.
            ' The other key setters reload on every assignment once the key is complete.
            If PomTrim <> bSifraOe Then
                bSifraOe = PomTrim
                If KompletenKluc(True) Then
                    SebePodigni()
                End If
            End If
        End Set
    End Property
    Public Property BrojRabN() As String
        Get
            Return bBrojRabN
        End Get
        Set(ByVal Value As String)
            bBrojRabN = Value.Trim
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property
    Public Property Sifra_Faza() As Int32
        Get
            Return bSifra_Faza
        End Get
        Set(ByVal Value As Int32)
            bSifra_Faza = Value
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property
    Public Property Datum_Dok() As Date
        Get
            Return bDatum_Dok
        End Get
        Set(ByVal Value As Date)
            bDatum_Dok = Value
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property
    Public Property Sifra_Smena() As Int32
        Get
            Return bSifra_Smena
        End Get
        Set(ByVal Value As Int32)
            bSifra_Smena = Value
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property
    Public ReadOnly Property RabNalId() As Int32
        Get
            Return bRabNalID
        End Get
    End Property
    ''' <summary>
    ''' The getter returns the internal array itself, so changing its elements changes the object's
    ''' items. The setter copies field by field into the object's own array; Nothing clears the
    ''' items.
    ''' </summary>
    Public Property RabNalFaziStav() As RabNalFaziStavki()
        Get
            Return bRabNalFaziStavki
        End Get
        Set(ByVal Value As RabNalFaziStavki())
            Dim i As Integer
            Dim Max As Integer
            If Value Is Nothing Then
                bRabNalFaziStavki = Nothing
                Exit Property
            End If
            Max = UBound(Value)
            ' The existing array is reused when the lengths match and replaced otherwise. For
            ' example, going from 5 items to 3 leaves exactly 3.
            If bRabNalFaziStavki Is Nothing OrElse Value.Length <> bRabNalFaziStavki.Length Then
                ReDim bRabNalFaziStavki(Max)
            End If
            For i = 0 To Max
                With bRabNalFaziStavki(i)
                    .StSifra_Art = Value(i).StSifra_Art
                    .StImeArt = Value(i).StImeArt
                    .StSifra_Boja = Value(i).StSifra_Boja
                    .StImeBoja = Value(i).StImeBoja
                    .StSifra_Velic = Value(i).StSifra_Velic
                    .StImeVelic = Value(i).StImeVelic
                    .StKolic = Value(i).StKolic
                End With
            Next
        End Set
    End Property
#End Region

#Region " Public procedures "
    ''' <summary>
    ''' One item line: article, colour and size codes with their display names, and a quantity. Only
    ''' the codes and the quantity are written by sp_ZacuvajRabNalFazi; the names are filled only
    ''' from the load procedure.
    ''' </summary>
    Public Structure RabNalFaziStavki
        Public StSifra_Art As String
        Public StImeArt As String
        Public StSifra_Boja As String
        Public StImeBoja As String
        Public StSifra_Velic As String
        Public StImeVelic As String
        Public StKolic As Decimal
    End Structure
    ''' <summary>
    ''' Looks up the numeric id of a work order by unit code and number through a temporary BazaRabN
    ''' loaded with the Postoecki option. wRabNalId is written only on success; on failure it keeps
    ''' whatever the caller passed in.
    ''' </summary>
    Public Shared Function NajdiRabNalId(ByVal wOe As String, ByVal wRabNal As String, ByRef wRabNalId As Int32) As Boolean
        Dim mRabN As New BazaRabN
        Dim NG As WTrgP.Greski
        If mRabN.Podigni(wOe, wRabNal, PodigniOpcii.Postoecki, NG) Then
            wRabNalId = mRabN.RabNalId
            Return True
        End If
        Return False
    End Function

#End Region


End Class
