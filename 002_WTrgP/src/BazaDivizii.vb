''' <summary>
''' Holds one division row as an editable record and maps it to and from the database through stored
''' procedures. Loading fills the private fields from a data reader in Smesti, and saving sends the
''' same fields through ParamOpst under an insert or an update procedure name. Optional values are
''' held as strings, where an empty string is sent as DBNull. Two shared helpers work without an
''' instance: one lists every division and one looks up a single name. After processing, NaknadniObr
''' can mirror the division into a project record when the parameter MapDivizProekt is "P".
''' </summary>
Public Class BazaDivizii
    Inherits BazaOpstObj

    ''' <summary>
    ''' Raised at the end of DrugoReset and from DodatnoRaise, so handlers read the field values as
    ''' they stand after a reset or load.
    ''' </summary>
    Public Event DodeliOdObj()
    Private bSifra As Integer
    Private bIme As String
    ''' <summary>
    ''' For this and the other optional string fields, an empty string means no value; ParamOpst
    ''' turns it into DBNull instead of sending "".
    ''' </summary>
    Private bSifPrik As String
    Private bImeStr As String
    Private bGrDiv As String
    Private bImeGrDiv As String
    Private bKojaSmetka As String
    Private bProces As String
    Private bSifra_Art As String
    Private bSledna_Div As String
    Private bPol As String
    Private bDenovi As String

    Public Overrides Function InternoIme() As String
        Return "Divizii"
    End Function
    Protected Overrides Sub KlucReset()
        bSifra = 0
    End Sub
    ''' <summary>
    ''' CInt throws on text that is not numeric, so a code such as "A1" fails here rather than
    ''' loading a wrong key.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra = CInt(Sifra)
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
        bSifra = Sifra
    End Sub
    ''' <summary>
    ''' Clears every non-key field to an empty string; bSifra is left alone because KlucReset
    ''' handles the key.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bIme = ""
        bSifPrik = ""
        bImeStr = ""
        bGrDiv = ""
        bImeGrDiv = ""
        bKojaSmetka = ""
        bProces = ""
        bSifra_Art = ""
        bSledna_Div = ""
        bPol = ""
        bDenovi = ""
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
    ''' <summary>
    ''' ParamNov and ParamIzm differ only in the procedure name, so both send an identical parameter
    ''' set built by ParamOpst.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajDivizii"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniDivizii"
            ParamOpst(MojCmd)
        End With
    End Sub
    ''' <summary>
    ''' Clearing first means a reused command never carries parameters from an earlier call. Name
    ''' and key are always sent as they are, while the other fields go as DBNull when empty.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", bSifra))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeDiv", bIme))
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_Prik", IIf(bSifPrik = "", DBNull.Value, bSifPrik)))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeStr", IIf(bImeStr = "", DBNull.Value, bImeStr)))
            .Parameters.Add(New SqlClient.SqlParameter("@Gr_Div", IIf(bGrDiv = "", DBNull.Value, bGrDiv)))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeGrDiv", IIf(bImeGrDiv = "", DBNull.Value, bImeGrDiv)))
            .Parameters.Add(New SqlClient.SqlParameter("@KojaSmetka", IIf(bKojaSmetka = "", DBNull.Value, bKojaSmetka)))
            ' Process, next division and days are stored as strings but sent as integers: bProces
            ' "12" goes through Konv.ObjVoInt, and "" becomes DBNull.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_PProces", IIf(bProces = "", DBNull.Value, Konv.ObjVoInt(bProces))))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", IIf(bSifra_Art = "", DBNull.Value, bSifra_Art)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sledna_Div", IIf(bSledna_Div = "", DBNull.Value, Konv.ObjVoInt(bSledna_Div))))
            .Parameters.Add(New SqlClient.SqlParameter("@Pol", IIf(bPol = "", DBNull.Value, bPol)))
            .Parameters.Add(New SqlClient.SqlParameter("@Denovi", IIf(bDenovi = "", DBNull.Value, Konv.ObjVoInt(bDenovi))))
        End With
    End Sub
    ''' <summary>
    ''' Deletion uses a shared procedure that takes the key and the table name "Divizii" rather than
    ''' a division-specific one.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bSifra))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "Divizii"))
        End With
    End Sub
    ''' <summary>
    ''' Fails with "Nedefiniran" when the record has no defined state; otherwise only the name is
    ''' required, and the message is built from the resource strings for "nevneseno", "pole" and the
    ''' field label.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim StrPorake As String = resTek.GetStrRob("nevneseno")
        Dim StrPole As String = resTek.GetStrRob("pole")
        Dim Greska As String = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        If bIme = "" Then
            Greska = resTek.GetStrRob("Ime")
        End If

        If Greska <> "" Then
            NasaGreska.Poraka = StrPorake & StrPole & Greska
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' DaliSifra decides whether the key is taken from the reader; when it is False, bSifra keeps
    ''' its current value and only the other columns are copied. Values are trimmed, so padded
    ''' columns compare equal to typed input.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                bSifra = sqlRead.Item("Sifra_Div")
            End If
            bIme = Convert.ToString(sqlRead.Item("ImeDiv")).Trim
            bSifPrik = Convert.ToString(sqlRead.Item("Sif_Prik")).Trim
            bImeStr = Convert.ToString(sqlRead.Item("ImeStr")).Trim
            bGrDiv = Convert.ToString(sqlRead.Item("Gr_Div")).Trim
            bImeGrDiv = Convert.ToString(sqlRead.Item("ImeGrDiv")).Trim
            bKojaSmetka = Convert.ToString(sqlRead.Item("KojaSmetka")).Trim
            bProces = Konv.ObjVoStr(sqlRead!Sifra_PProces).Trim

            ' The last four columns are read in their own block, so a failure here is swallowed
            ' and does not reach the outer message box; fields assigned before the failing column
            ' keep their new values.
            Try
                bSifra_Art = Konv.ObjVoStr(sqlRead!Sifra_Art)
                bSledna_Div = Konv.ObjVoStr(sqlRead!Sledna_Div)
                bPol = Konv.ObjVoStr(sqlRead!Pol)
                bDenovi = Konv.ObjVoStr(sqlRead!Denovi)
            Catch errs As Exception
            End Try

        Catch errs As Exception
            ' Any other read error is shown to the user, and the fields already assigned keep
            ' their values.
            MsgBox(errs.Message & errs.Source & errs.GetBaseException.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Loading uses the generic procedure with the table name, passing the key as a string.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByRef pSifra_Div As String)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSifra_Div))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "Divizii"))
        End With
    End Sub

    ''' <summary>
    ''' Overwrites only the key; no other field, state or event is touched.
    ''' </summary>
    Public Sub PostaviDivizijaAkoVekeMoras(ByVal wDivizija As Integer)
        bSifra = wDivizija
    End Sub

    Public ReadOnly Property Sifra() As Integer
        Get
            Return bSifra
        End Get
    End Property
    Public Property Ime() As String
        Get
            Return bIme
        End Get
        Set(ByVal Value As String)
            bIme = Value
        End Set
    End Property
    Public Property SifPrik() As String
        Get
            Return bSifPrik
        End Get
        Set(ByVal Value As String)
            bSifPrik = Value
        End Set
    End Property
    Public Property ImeStr() As String
        Get
            Return bImeStr
        End Get
        Set(ByVal Value As String)
            bImeStr = Value
        End Set
    End Property
    Public Property GrDiv() As String
        Get
            Return bGrDiv
        End Get
        Set(ByVal Value As String)
            bGrDiv = Value
        End Set
    End Property
    Public Property ImeGrDiv() As String
        Get
            Return bImeGrDiv
        End Get
        Set(ByVal Value As String)
            bImeGrDiv = Value
        End Set
    End Property
    Public Property KojaSmetka() As String
        Get
            Return bKojaSmetka
        End Get
        Set(ByVal Value As String)
            bKojaSmetka = Value
        End Set
    End Property
    Public Property Proces() As String
        Get
            Return bProces
        End Get
        Set(ByVal Value As String)
            bProces = Value
        End Set
    End Property
    Public Property Sifra_Art() As String
        Get
            Return bSifra_Art
        End Get
        Set(ByVal Value As String)
            bSifra_Art = Value
        End Set
    End Property
    Public Property Sledna_Div() As String
        Get
            Return bSledna_Div
        End Get
        Set(ByVal Value As String)
            bSledna_Div = Value
        End Set
    End Property
    Public Property Pol() As String
        Get
            Return bPol
        End Get
        Set(ByVal Value As String)
            bPol = Value
        End Set
    End Property
    Public Property Denovi() As String
        Get
            Return bDenovi
        End Get
        Set(ByVal Value As String)
            bDenovi = Value
        End Set
    End Property

    ''' <summary>
    ''' PodigniSiteDivizii fills only Sifra_Div and ImeDiv; the amount and the cost-related fields
    ''' stay at their defaults unless other code sets them.
    ''' </summary>
    Public Structure DivizStr
        Public Sifra_Div As String
        Public ImeDiv As String
        Public IznosDiv As Decimal
        Public Sifra_TrosM As String
        Public ImeTrosM As String
        Public Sifra_TrosV As String
        Public ImeTrosV As String
        Public Sifra_Drug As String
        Public ImeTrosDrug As String
    End Structure
    ''' <summary>
    ''' Starting DivB at -1 makes ReDim produce an empty array, so no rows, a failed call or a
    ''' nonzero return value all give a zero-length result rather than Nothing. It uses the shared
    ''' connection cn.
    ''' </summary>
    Public Shared Function PodigniSiteDivizii() As DivizStr()
        Dim DivStat As Boolean = False
        Dim DivB As Integer = -1
        Dim DivizS() As DivizStr
        ReDim DivizS(DivB)
        Dim sqlRead As SqlClient.SqlDataReader

        Try
            Dim sqlCmd As New SqlClient.SqlCommand
            Dim StrCmd As String
            StrCmd = "SP_PreglDivizii"
            With sqlCmd
                .CommandType = CommandType.StoredProcedure
                .CommandText = StrCmd
                .Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters.Item("@Greska").Direction = ParameterDirection.ReturnValue
                sqlRead = .ExecuteReader
                Dim i As Integer

                ' Each row grows the array by one: after three rows DivB is 2 and the array holds
                ' indices 0 to 2.
                While sqlRead.Read
                    DivB = DivB + 1
                    ReDim Preserve DivizS(DivB)
                    i = DivB
                    DivizS(i).Sifra_Div = Konv.ObjVoStr(sqlRead!Sifra_Div).Trim
                    DivizS(i).ImeDiv = Konv.ObjVoStr(sqlRead!ImeDiv).Trim
                End While
                sqlRead.Close()
                ' The return value is only available once the reader is closed.
                If CInt(.Parameters.Item("@Greska").Value) <> 0 Then
                    ' A nonzero return code discards every row already read.
                    ReDim DivizS(-1)
                End If
            End With
        Catch errs As Exception
            ' The reader may never have been opened if the error came earlier, so a failure to
            ' close it is ignored before the message is shown.
            Try
                sqlRead.Close()
            Catch
            End Try
            MsgBox(errs.Message)
        End Try
        Return DivizS
    End Function
    ''' <summary>
    ''' A blank or whitespace code returns "" without touching the database; otherwise a temporary
    ''' instance loads the existing division and returns its name, or "" if loading fails.
    ''' </summary>
    Public Shared Function DajIme(ByVal SifDiv As String) As String
        If SifDiv.Trim = "" Then Return ""
        Dim c As New BazaDivizii
        Dim G As Greski
        If c.Podigni(SifDiv, PodigniOpcii.Postoecki, G) Then
            Return c.Ime
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' When MapDivizProekt is "P", saves a project whose key equals this division's code and whose
    ''' name follows the division's name.
    ''' </summary>
    Public Overrides Sub NaknadniObr(ByVal BeseSostojba As SostDataObj)
        Dim G As Greski
        If TekParam.MapDivizProekt = "P" Then
            Dim Proek As New BazaProekt
            With Proek
                If .Podigni(bSifra.ToString, PodigniOpcii.PostoiNepostoi, G) Then
                    ' A project that does not exist yet loads as Nedefiniran, so it is switched to
                    ' a new record and given the division code as its key before saving.
                    If .SostObj = SostDataObj.Nedefiniran Then
                        .PostaviSostojbaKogaVekeMoras(SostDataObj.DefiniranNov)
                        .PostaviProektAkoVekeMoras(bSifra.ToString)
                    End If
                    .ImeProekt = Ime
                    ' A blank customer code is given the default "000001" before saving.
                    If .Sifra_Kup = "" Then
                        .Sifra_Kup = "000001"
                    End If
                    .Zacuvaj(G)
                End If
            End With
        End If
    End Sub

End Class
