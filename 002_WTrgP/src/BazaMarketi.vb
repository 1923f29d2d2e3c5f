''' <summary>
''' Holds one row of the Marketi table in string fields and maps it to stored procedures through the
''' hooks it overrides from BazaOpstObj. Smesti fills the fields from a data reader. The Param*
''' methods load a SqlCommand with the procedure and parameters for insert, update, delete and load,
''' and VoRed checks the fields first. The two counts stay text until VoRed parses them and
''' ParamOpst converts them to Int16. Property setters trim input and call ObrabCepnat(True) only on
''' a real change, while the key has no setter.
''' </summary>
Public Class BazaMarketi
    Inherits BazaOpstObj

    Private bMarketi As String
    Private bImeMarketi As String
    Private bIDServer As String
    Private bImeBaza As String
    ''' <summary>
    ''' bBrVrab and bMKvadr hold counts as text; DrugoReset, and Smesti on a NULL column, fill them
    ''' with "0" so they still parse as Int16.
    ''' </summary>
    Private bBrVrab As String
    Private bMKvadr As String

    Public Sub New()

    End Sub

    Public Delegate Sub DodeliOdObjEventHandler()
    Public Event DodeliOdObj As DodeliOdObjEventHandler

    Public Overrides Function InternoIme() As String
        Return "Marketi"
    End Function

    Protected Overrides Sub KlucReset()
        bMarketi = ""
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bMarketi = Sifra
    End Sub
    ''' <summary>
    ''' Leaves the key to KlucReset and raises DodeliOdObj only after the other five fields are
    ''' blank or "0".
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bImeMarketi = ""
        bIDServer = ""
        bImeBaza = ""
        bBrVrab = "0"
        bMKvadr = "0"
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajMark"
            Call ParamOpst(MojCmd)
        End With

    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniMark"
            Call ParamOpst(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Insert and update both get these six parameters, after Clear drops any already on the
    ''' command. Convert.ToInt16 throws on text that is not a whole number in -32768..32767: "40000"
    ''' raises OverflowException and "" raises FormatException, the same values the TryParse checks
    ''' in VoRed reject.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Mark", bMarketi))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeMark", bImeMarketi))
            .Parameters.Add(New SqlClient.SqlParameter("@ID_Server", bIDServer))
            .Parameters.Add(New SqlClient.SqlParameter("@Ime_Baza", bImeBaza))
            .Parameters.Add(New SqlClient.SqlParameter("@Br_Vraboteni", Convert.ToInt16(bBrVrab)))
            .Parameters.Add(New SqlClient.SqlParameter("@Metri_Kvadr", Convert.ToInt16(bMKvadr)))
        End With
    End Sub
    ''' <summary>
    ''' Deletion goes through a generic procedure that takes the key plus the table name "Marketi".
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bMarketi))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "Marketi"))
        End With
    End Sub
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim sNema As String = resTek.GetStrRob("nevneseno")
        Dim sPole As String = resTek.GetStrRob("pole")
        Dim ImePole As String

        ImePole = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' Only the name is required. Server and database may stay empty; the two counts must be
        ' whole numbers in the Int16 range.
        Dim nBroj As Short
        ' Each failing check overwrites ImePole, so the last one wins: with an empty name and
        ' BrVrab "abc", the message names only the name field.
        If Not Short.TryParse(bBrVrab, nBroj) Then ImePole = resTek.GetStrRob("p-br_vrab")
        If Not Short.TryParse(bMKvadr, nBroj) Then ImePole = resTek.GetStrRob("p-m_kvadr")
        If bImeMarketi = "" Then ImePole = resTek.GetStrRob("m-ime_mark")
        If ImePole <> "" Then
            NasaGreska.Poraka = sNema & sPole & ImePole
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' DaliSifra decides whether the key column is read or the current key kept. NULL columns
    ''' become "" for text and "0" for counts, and Convert.ToString turns a NULL ImeMark into "". On
    ''' any error the message is shown in a box and the exception is rethrown.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)

        Try
            If DaliSifra Then bMarketi = Convert.ToString(sqlRead("Sifra_Mark")).Trim
            bImeMarketi = Convert.ToString(sqlRead("ImeMark")).Trim
            If sqlRead("ID_Server") Is System.DBNull.Value = False Then
                bIDServer = Convert.ToString(sqlRead("ID_Server")).Trim
            Else
                bIDServer = ""
            End If
            If sqlRead("Ime_Baza") Is System.DBNull.Value = False Then
                bImeBaza = Convert.ToString(sqlRead("Ime_Baza")).Trim
            Else
                bImeBaza = ""
            End If
            If sqlRead("Br_Vraboteni") Is System.DBNull.Value = False Then
                bBrVrab = Convert.ToString(sqlRead("Br_Vraboteni")).Trim
            Else
                bBrVrab = "0"
            End If
            If sqlRead("Metri_Kvadr") Is System.DBNull.Value = False Then
                bMKvadr = Convert.ToString(sqlRead("Metri_Kvadr")).Trim
            Else
                bMKvadr = "0"
            End If
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Loading uses the same table-name pattern as ParamBrisi; pSifra_market is ByRef but not
    ''' changed here.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByRef pSifra_market As String)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSifra_market))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "Marketi"))
        End With
    End Sub

#Region " Public Properties "
    Public ReadOnly Property Sifra_Market() As String
        Get
            Return bMarketi
        End Get
    End Property
    Public Property ImeMarketi() As String
        Get
            Return bImeMarketi
        End Get
        Set(ByVal Value As String)
            ' Trimmed before comparing, so retyping the same name with spaces does not call
            ' ObrabCepnat; every setter in this class does the same.
            Dim s As String = Trim(Value)
            If s <> bImeMarketi Then
                bImeMarketi = s
                Call ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property ID_Server() As String
        Get
            Return bIDServer
        End Get
        Set(ByVal Value As String)
            Dim s As String = Trim(Value)
            If s <> bIDServer Then
                bIDServer = s
                Call ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Ime_Baza() As String
        Get
            Return bImeBaza
        End Get
        Set(ByVal Value As String)
            Dim s As String = Trim(Value)
            If s <> bImeBaza Then
                bImeBaza = s
                Call ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property BrVrab() As String
        Get
            Return bBrVrab
        End Get
        Set(ByVal Value As String)
            Dim s As String = Trim(Value)
            If s <> bBrVrab Then
                bBrVrab = s
                Call ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property MKvadr() As String
        Get
            Return bMKvadr
        End Get
        Set(ByVal Value As String)
            Dim s As String = Trim(Value)
            If s <> bMKvadr Then
                bMKvadr = s
                Call ObrabCepnat(True)
            End If
        End Set
    End Property
#End Region
#Region "Shared Functions"
    ''' <summary>
    ''' Looks up a name with a fresh instance. A blank or whitespace-only code returns "" without a
    ''' database call, and a failed Podigni also returns "", so an unknown code and an empty name
    ''' look alike. A Nothing argument throws at Trim.
    ''' </summary>
    Public Shared Function DajIme(ByVal SifMarket As String) As String
        If SifMarket.Trim = "" Then
            Return ""
        Else
            Dim Pp As New BazaMarketi
            Dim Fg As Greski
            If Pp.Podigni(SifMarket, PodigniOpcii.Postoecki, Fg) Then
                Return Pp.ImeMarketi
            Else
                Return ""
            End If
        End If
    End Function
#End Region

End Class
