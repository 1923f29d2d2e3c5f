Imports System.Data.SqlClient
Imports Wtrg.DataBaseUtils
Imports Wtrg.Utils
Imports WTrgP.GlobModul

''' <summary>
''' Dated rate history of one calculation list (BrQualerexLista). Each item holds a start date and a
''' rate.
''' </summary>
Public Class BazaKStapki1
    Inherits BazaOpstObj

    Structure StKStapki1

        Public Datum_Od As Date
        Public Stapka As Decimal

    End Structure

    Event SmenetBroj()
    Event DodeliOdObj()

    'Kluc
    Private bBrQualerexLista As Int32 ' Integer

    'Atributi
    Private bStavki() As StKStapki1

    Public Overrides Function InternoIme() As String

        InternoIme = "KStapki1"

    End Function

#Region "PodDelUstvo"

    Protected Overrides Sub KlucReset()

        bBrQualerexLista = 0

    End Sub

    ''' <summary>
    ''' The passed value is ignored, so the key is set only through BrQualerexLista.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As Int32)

        'ne vraka nisto

    End Sub


    Public Overrides Sub DrugoReset()

        ReDim bStavki(-1)

        RaiseEvent DodeliOdObj()

    End Sub

    Protected Overrides Sub DodatnoRaise()

        RaiseEvent DodeliOdObj()

    End Sub

#End Region

    ''' <summary>
    ''' Lets callers mark the object changed even when the Stavki setter found no difference.
    ''' </summary>
    Public Sub ForsCepnat()

        ObrabCepnat(True)

    End Sub


#Region "ParamSnimi"

    ''' <summary>
    ''' The base insert runs sp_ZacuvajNisto. The rate rows themselves are written in
    ''' DodatnoNov.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd

            .CommandText = "SP_ZacuvajNisto"
            ParamOpst(MojCmd)

        End With


    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd

            .CommandText = "SP_ZacuvajNisto"
            ParamOpst(MojCmd)

        End With

    End Sub

    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd

            .Parameters.Clear()

        End With

    End Sub


#End Region

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd

            .CommandText = "sp_BrisiKStapki1"

            ParamKluc(MojCmd)

        End With

    End Sub

#Region "HelpRostil"

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean

        Dim stPorakaI, stPorakaII, stSuf As String

        stPorakaI = resTek.GetStrRob("nevneseno")
        stPorakaII = resTek.GetStrRob("pole")
        stSuf = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If stSuf <> "" Then
            NasaGreska.Poraka = stPorakaI & stPorakaII & stSuf
            Return False
        End If

        Return True
    End Function

#End Region

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)

        Dim i As Int32 = -1

        Try

            If DaliSifra Then

            End If

        Catch ex As Exception

            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)

        End Try

    End Sub

#Region "PodigniRostil"

    ''' <summary>
    ''' Capacity grows in steps of 100. For 250 rows the array goes from 101 to 201 to 301
    ''' slots, then is trimmed to 250. With no rows it ends up empty. Exceptions are not caught
    ''' here.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)

        Dim MojCmd As SqlCommand = New SqlCommand
        Dim sqlRead As SqlDataReader

        Dim i As Int32 = -1
        Dim x As Int32 = 100
        ReDim bStavki(x)

        With MojCmd

            .Connection = cnTek

            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniKStapki1"

            ParamKluc(MojCmd)

        End With

        sqlRead = MojCmd.ExecuteReader()

        While sqlRead.Read

            i = i + 1
            If i > x Then
                x = x + 100
                ReDim Preserve bStavki(x)

            End If

            With bStavki(i)

                ' The column God_Real_St maps to Stapka.
                .Stapka = ObjVoDec(sqlRead.Item("God_Real_St"))
                .Datum_Od = ObjVoDate(sqlRead.Item("Datum_Od"))

            End With

        End While

        ReDim Preserve bStavki(i)

        sqlRead.Close()

    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)

        With MojCmd

            .CommandText = "sp_PodigniKStapki1"
            ParamKluc(MojCmd)

        End With

    End Sub

#End Region


#Region "BrisiNovSnimi"

    ''' <summary>
    ''' Sends one insert per rate row. When BrQualerexLista is 0 every row is skipped, yet the result
    ''' is still True.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        Dim i As Int32

        With MojCmd

            ' bStavki must not be Nothing here, because UBound of Nothing throws.
            For i = 0 To UBound(bStavki)

                If bBrQualerexLista = 0 Then
                    Continue For
                End If

                .CommandText = "SP_ZacuvajKStapki1"
                .Parameters.Clear()


                .Parameters.Add(New SqlParameter("@BrQualerexLista", bBrQualerexLista))
                .Parameters.Add(New SqlParameter("@Datum_Od", bStavki(i).Datum_Od))
                .Parameters.Add(New SqlParameter("@God_Real_St", bStavki(i).Stapka))

                .ExecuteNonQuery()

            Next

        End With

        DodatnoNov = True

    End Function

    ''' <summary>
    ''' Change means delete every row of the list, then insert all current rows. Both results
    ''' are ignored and True is always returned.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)

        DodatnoIzm = True

    End Function


    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        With MojCmd

            .CommandText = "sp_BrisiKStapki1"
            .Parameters.Clear()
            ParamKluc(MojCmd)


            .ExecuteNonQuery()

        End With

        DodatnoBrisi = True
    End Function

#End Region

    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd
            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@BrQualerexLista", bBrQualerexLista))


        End With

    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd

        End With

    End Sub

#Region "Nasledeno-Podigni & Komplet Kluc"

    ''' <summary>
    ''' Always True, so any assignment to BrQualerexLista, even 0, triggers a load.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        'Taka i samo taka za parent-child odnos, kaj sto roditelot vo sebe nema
        'zapisi niti ima osnovna tabela( za vakvi ima KpkDataObj bez navrateno )

        Return True

    End Function

    Public Overloads Function Podigni(ByVal OpcPostoi As PodigniOpcii, _
                            ByRef NasaGreska As Greski) As Boolean

        Podigni = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()

    End Function

    Public Function SebePodigni() As Boolean

        Dim NasaGreska As Greski

        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
        RaiseEvent DodeliOdObj()

    End Function

#End Region

    'Kluc property(-s)

    Property BrQualerexLista() As Int32
        Get
            BrQualerexLista = bBrQualerexLista
        End Get
        Set(ByVal Value As Int32)

            ' Every assignment reloads from the database, and the reload replaces Stavki.
            bBrQualerexLista = Value
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set

    End Property

    'Stavki Property
    Property Stavki() As StKStapki1()
        Get
            Return bStavki
        End Get
        Set(ByVal Value As StKStapki1())

            If Value Is Nothing Then
                bStavki = Nothing
                Exit Property
            End If

            'presmetka na nova pozicija
            Dim NovPom As Int32

            ' An empty Value gives NovPom -1 and a zero-length copy.
            NovPom = UBound(Value)
            Dim Pom(NovPom) As StKStapki1
            Array.Copy(Value, Pom, NovPom + 1)
            ' A length change reallocates bStavki with default elements, which are then
            ' compared with the new values. The change of length itself marks the object
            ' changed, so dropping rows, even all of them, counts as a change.
            If bStavki Is Nothing OrElse Pom.Length <> bStavki.Length Then
                ReDim bStavki(NovPom)
                ObrabCepnat(True)
            End If

            Dim i As Int32

            For i = 0 To NovPom
                ' Otherwise the object is marked changed only when an element differs.
                ' Assigning the same values again marks nothing.
                If Not Pom(i).Equals(bStavki(i)) Then
                    bStavki(i) = Pom(i)
                    ObrabCepnat(True)
                End If
            Next

        End Set

    End Property

End Class
