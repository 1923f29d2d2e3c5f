''' <summary>
''' Holds one plan table keyed by Godina and RbrZetva, with an optional Sifra_Oe filter and an array
''' of rows in bStavki. The base insert, update and delete commands are set to sp_ZacuvajNisto with
''' no parameters, so the rows are handled in the extra steps. Loading fills bStavki from
''' sp_PodigniPlanTrosM. A new save inserts each row through sp_ZacuvajPlanTrosM. A change first
''' deletes the stored rows with sp_BrisiPlanTrosM and then inserts them all again. Setting Godina,
''' RbrZetva or Sifra_Oe reloads the table once both key fields are non-empty.
''' </summary>
Public Class BazaPlanTrosMTabela : Inherits BazaOpstObj

    Public Event DodeliOdObj()

#Region " Struktura "

    ''' <summary>
    ''' One row of bStavki; PodigniDodatno fills the first seven fields from reader columns of the
    ''' same names, and CistoDodatnoNov sends Sifra_TrosM, Sifra_Div, both quantities and Zabeleska.
    ''' </summary>
    Public Structure StaPlanTrosM
        Public Sifra_TrosM As String
        Public ImeTrosM As String
        Public Sifra_Div As String
        Public ImeDiv As String
        Public KolicKapac As Decimal
        Public KolicPrinos As Decimal
        Public Zabeleska As String
        Public RbrZetva As Integer
    End Structure

#End Region

#Region " Deklaracija Varijabli "

    ''' <summary>
    ''' Key values are kept as strings; ParamKluc converts them with Konv.ObjVoInt, and
    ''' KompletenKluc treats an empty string as not set.
    ''' </summary>
    Private bGodina As String
    Private bRbrZetva As String
    ''' <summary>
    ''' Optional filter for loading and deleting; an empty string is sent to the procedures as SQL
    ''' NULL.
    ''' </summary>
    Private bSifra_Oe As String
    ''' <summary>
    ''' Loaded rows; KlucReset leaves Nothing here, while DrugoReset leaves an empty array with
    ''' upper bound -1.
    ''' </summary>
    Private bStavki() As StaPlanTrosM

#End Region

#Region "Overrides"

#Region " TrgpReset "

    Public Overrides Function InternoIme() As String
        Return "PlanTrosM"
    End Function

    Protected Overrides Sub KlucReset()

        bGodina = ""
        bRbrZetva = ""
        bStavki = Nothing

    End Sub

    ''' <summary>
    ''' Does nothing; the key fields are set by the property setters, the Podigni overload and
    ''' Smesti.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal ID As Integer)
    End Sub

    Public Overrides Sub DrugoReset()
        bSifra_Oe = ""
        ReDim bStavki(-1)
    End Sub
#End Region

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

#Region " Debug "

    Public Sub ForsCepnat()

        ObrabCepnat(True)

    End Sub

#End Region

#Region " TrgpParam "

    ''' <summary>
    ''' Insert, update and delete all point the base command at sp_ZacuvajNisto with no parameters;
    ''' the rows themselves are written in DodatnoNov, DodatnoIzm and DodatnoBrisi.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)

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
    ''' Clears the command's parameters before adding the key, so callers must call it before adding
    ''' their own; CistoDodatnoNov relies on this to start each row with a fresh parameter list.
    ''' </summary>
    Protected Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Godina", Konv.ObjVoInt(bGodina)))
            .Parameters.Add(New SqlClient.SqlParameter("@RbrZetva", Konv.ObjVoInt(bRbrZetva)))
        End With

    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd
            .CommandText = "sp_ZacuvajNisto"
            .Parameters.Clear()
        End With

    End Sub

#End Region

#Region " TrgpProverka "

    ''' <summary>
    ''' Returns False with the message Nedefiniran when eSostojba is Nedefiniran, and True in every
    ''' other state.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean

        Dim GrPoraka As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim GrPole As String = modPrv.resTek.GetStrRob("pole")
        Dim GrText As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then NasaGreska.Poraka = "Nedefiniran" : Return False
        If eSostojba = SostDataObj.DefiniranNov Then
        End If
        If GrText <> "" Then NasaGreska.Poraka = GrPoraka & GrPole & GrText : Return False

        Return True


    End Function

#End Region

#Region " TrgpSmesti "

    ''' <summary>
    ''' Reads only the key columns, and only when DaliSifra is set; the rows are loaded separately
    ''' by PodigniDodatno. Errors are shown in a message box and not rethrown.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)

        Dim IntChek As Integer = -1

        Try

            If DaliSifra Then

                bGodina = Konv.ObjVoStr(sqlRead("Godina"))
                bRbrZetva = Konv.ObjVoStr(sqlRead("RbrZetva"))

            End If

        Catch ex As Exception
            MsgBox(ex.Message + ex.Source + ex.GetBaseException.ToString)
        End Try

    End Sub

    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)

        Dim Zapiri As Integer, DokKolku As Integer
        Dim MojCmd As New SqlClient.SqlCommand
        Dim sqlRead As SqlClient.SqlDataReader

        Zapiri = -1
        ' Zapiri is the last filled index and DokKolku the current upper bound; ReDim bStavki(20)
        ' gives 21 slots, indexes 0 to 20.
        DokKolku = 20

        ReDim bStavki(DokKolku)

        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniPlanTrosM"
            ParamKluc(MojCmd)
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", IIf(bSifra_Oe = "", DBNull.Value, bSifra_Oe)))
        End With
        sqlRead = MojCmd.ExecuteReader

        Do While sqlRead.Read

            Zapiri += 1

            ' When the index passes the bound, the array grows by 100. With 25 rows, row 22 (index
            ' 21) raises the bound from 20 to 120, and Preserve keeps rows 0 to 20.
            If Zapiri > DokKolku Then
                DokKolku += 100
                ReDim Preserve bStavki(DokKolku)
            End If

            With bStavki(Zapiri)

                .Sifra_TrosM = Konv.ObjVoStr(sqlRead("Sifra_TrosM"))
                .ImeTrosM = Konv.ObjVoStr(sqlRead("ImeTrosM"))
                .Sifra_Div = Konv.ObjVoStr(sqlRead("Sifra_Div"))
                .ImeDiv = Konv.ObjVoStr(sqlRead("ImeDiv"))
                .KolicKapac = Konv.ObjVoDec(sqlRead("KolicKapac"))
                .KolicPrinos = Konv.ObjVoDec(sqlRead("KolicPrinos"))
                .Zabeleska = Konv.ObjVoStr(sqlRead("Zabeleska"))

            End With
        Loop
        sqlRead.Close()

        ' Trims the array to the rows actually read: 25 rows leave bounds 0 to 24, and no rows
        ' leave Zapiri at -1, which gives an empty array.
        ReDim Preserve bStavki(Zapiri)

    End Sub

#End Region

#Region " PODIGNI "

    ''' <summary>
    ''' Sets the same procedure and parameters that PodigniDodatno uses.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)

        With MojCmd
            .CommandText = "sp_PodigniPlanTrosM"
            ParamKluc(MojCmd)
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", IIf(bSifra_Oe = "", DBNull.Value, bSifra_Oe)))
        End With

    End Sub

#End Region

#Region " ZACUVAJ "

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        Return DodatnoNovIzm(MojCmd)

    End Function

    ''' <summary>
    ''' A change deletes the stored rows for the key and filter, then inserts every row again; if
    ''' the delete reports failure, nothing is inserted and False is returned.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        If DodBrs(MojCmd) = True Then
            If DodatnoNovIzm(MojCmd) = False Then
                Return False
            End If
        Else
            Return False
        End If

        Return True

    End Function

    Protected Function DodatnoNovIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        Return CistoDodatnoNov(MojCmd)

    End Function

    ''' <summary>
    ''' Rows with an empty Sifra_TrosM or Sifra_Div are skipped. Each saved row resets the parameter
    ''' list through ParamKluc, so nothing from the previous row remains. Always returns True, and a
    ''' database error propagates to the caller.
    ''' </summary>
    Private Function CistoDodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        Dim BrStav As Integer
        With MojCmd

            For BrStav = 0 To UBound(bStavki)
                If bStavki(BrStav).Sifra_TrosM <> "" AndAlso bStavki(BrStav).Sifra_Div <> "" Then
                    .CommandText = "sp_ZacuvajPlanTrosM"
                    ParamKluc(MojCmd)
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TrosM", bStavki(BrStav).Sifra_TrosM))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", bStavki(BrStav).Sifra_Div))
                    .Parameters.Add(New SqlClient.SqlParameter("@KolicKapac", bStavki(BrStav).KolicKapac))
                    .Parameters.Add(New SqlClient.SqlParameter("@KolicPrinos", bStavki(BrStav).KolicPrinos))
                    .Parameters.Add(New SqlClient.SqlParameter("@Zabeleska", bStavki(BrStav).Zabeleska))

                    .ExecuteNonQuery()
                End If
            Next
        End With

        Return True

    End Function

#End Region

#Region " DSTasatelca "

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        If DodBrs(MojCmd) = False Then
            Return False
        End If

        Return True

    End Function

    Protected Function DodBrs(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        Dim Rezultat As Integer
        Dim DBres As Boolean = False
        Try
            With MojCmd
                .CommandText = "sp_BrisiPlanTrosM"
                ParamKluc(MojCmd)
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", IIf(bSifra_Oe = "", DBNull.Value, bSifra_Oe)))
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                Rezultat = Convert.ToInt32(.Parameters("@Greska").Value)
                If Rezultat = 0 Then DBres = True Else DBres = False
            End With
        Catch ex As Exception
            MsgBox("DodBrs: " + ex.Message)
        End Try
        Return DBres

    End Function

#End Region

#Region " KompletenKluc "

    ''' <summary>
    ''' The key counts as complete when both Godina and RbrZetva are non-empty.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean

        If bGodina <> "" AndAlso bRbrZetva <> "" Then Return True
        Return False

    End Function

    ''' <summary>
    ''' Sets the key from wGodina and wRbrZetva, then loads through the base Podigni with
    ''' SebePodigni False.
    ''' </summary>
    Public Overloads Function Podigni(ByVal wGodina As String, ByVal wSifra_TrosM As String, ByVal wSifra_Div As String, ByVal wRbrZetva As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean

        bGodina = wGodina
        bRbrZetva = wRbrZetva

        Podigni = Podigni(False, OpcPostoi, NasaGreska)

    End Function

    ''' <summary>
    ''' Loads with the option PostoiNepostoi and discards the error detail; the setters call it
    ''' whenever the key is complete.
    ''' </summary>
    Private Function SebePodigni() As Boolean

        Dim IzlNekJasnoKako As Greski

        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, IzlNekJasnoKako)

    End Function

#End Region

#End Region

#Region " VnesProp "

    Public Property Godina() As String
        Get
            Return bGodina
        End Get
        Set(ByVal Value As String)
            ' Each assignment reloads once both key fields are set. Setting Godina while RbrZetva
            ' is empty loads nothing, and a later RbrZetva assignment triggers the load.
            bGodina = Value
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property RbrZetva() As String
        Get
            Return bRbrZetva
        End Get
        Set(ByVal Value As String)
            bRbrZetva = Value
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public WriteOnly Property Sifra_Oe() As String
        Set(ByVal Value As String)
            ' Changing the filter reloads the rows for the current key when that key is complete.
            bSifra_Oe = Value
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property Stavki() As StaPlanTrosM()
        Get
            ' Returns the internal array itself, so edits to its elements change bStavki directly.
            Return bStavki
        End Get
        Set(ByVal Value As StaPlanTrosM())
            Dim jot As Integer
            If Value Is Nothing Then
                bStavki = Nothing
            Else
                Dim Maxim As Integer = UBound(Value)
                ' The existing array is reused when the upper bounds match; each element
                ' assignment copies the structure, so later changes to Value do not reach bStavki.
                If bStavki Is Nothing OrElse UBound(Value) <> UBound(bStavki) Then
                    ReDim bStavki(Maxim)
                End If

                For jot = 0 To Maxim
                    bStavki(jot) = Value(jot)
                Next

            End If
        End Set
    End Property

#End Region

End Class
