' Keeps, for one article code, a list of stock limits per organisational unit (minimum, maximum,
' optimal, must-stock and a Dozvoleno value) and moves it between memory and the database through
' stored procedures. The overridden hooks put the key on each command through ParamKluc or
' ParamKluc_OdParam, fill the list in PodigniDodatno and write it back row by row in DodatnoNov. A
' change is saved by deleting every row for the article and inserting the list again. Setting
' Sifra_Art reloads at once when the trimmed key is non-empty, and replacing the list through
' OptZalOE1Art calls ObrabCepnat(True) only when the length or some element differs.
Imports System.Data.SqlClient
Imports System.Data.SqlDbType
Imports System.Data.DataTable
Imports System.Data.DataView
Imports System.Web
Imports System.Web.Mail

'Masterciitus grupaciite i site drugi zakoni vo vrska so trgovijata i so
'rabotata na pretpriemjata treba da se definiraat ovdeka


Public Class BazaOptZalOe
    Inherits BazaOpstObj
    Public Event DodeliOdObj As DodeliOdObjEventHandler
    ''' <summary>
    ''' Article code that keys every query here; an empty value makes KompletenKluc return False and
    ''' VoRed report the missing field.
    ''' </summary>
    Private bSifArt As String
    ''' <summary>
    ''' One row per organisational unit for the current article; Sifra_OE identifies the unit and
    ''' ImeOE is loaded for display only, as DodatnoNov never sends it.
    ''' </summary>
    Structure OptZalOE
        Dim Sifra_OE As String
        Dim ImeOE As String
        Dim Minimalna As Decimal
        Dim Maximalna As Decimal
        Dim Optimalna As Decimal
        Dim Dozvoleno As String
        Dim MustStock As Decimal
    End Structure

    ''' <summary>
    ''' Rows for the current article; after a reset or a load with no rows this is an empty array
    ''' with upper bound -1, not Nothing.
    ''' </summary>
    Dim bOptZalOE1Art() As OptZalOE
    ''' <summary>
    ''' Key given to the public Podigni overload; only ParamKluc_OdParam reads it, so it can differ
    ''' from bSifArt.
    ''' </summary>
    Private pSifArt As String


    Public Overrides Function InternoIme() As String
        Return "OptZalPoOe"
    End Function

    Protected Overrides Sub KlucReset()
        bSifArt = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifArt = Sifra
    End Sub

    Public Overrides Sub DrugoReset()
        ' An empty array keeps UBound valid, so the loop in DodatnoNov runs zero times instead of
        ' failing on Nothing.
        ReDim bOptZalOE1Art(-1)
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            ' The main insert and update commands carry no parameters; the rows themselves are
            ' written by DodatnoNov and DodatnoIzm.
            .CommandText = "SP_ZacuvajNisto"

            ParamOpst(MojCmd)

        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
        End With

    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiOptZalPoOe"
            ParamKluc(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Returns False with a message built from resource strings when the object is undefined or the
    ''' article code is empty; otherwise True.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean


        Dim PorNevLit As String = resTek.GetStrRob("nevneseno")
        Dim PorPole As String = resTek.GetStrRob("pole")
        Dim PorNevPolinja As String
        PorNevPolinja = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If bSifArt = "" Then
            PorNevPolinja = resTek.GetStrRob("m-sifart")
        End If

        If PorNevPolinja <> "" Then
            NasaGreska.Poraka = PorNevLit & PorPole & PorNevPolinja
            Return False
        End If
        Return True

    End Function
    ''' <summary>
    ''' Only the key is read from the main reader; the unit rows are loaded separately in
    ''' PodigniDodatno.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)

        Try

            If DaliSifra Then
                bSifArt = Convert.ToString(sqlRead("Sifra_Art"))
            End If

        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As System.Data.SqlClient.SqlConnection)

        Dim braRed As Integer, maxRed As Integer
        Dim MCmd As New SqlClient.SqlCommand
        ' The array starts with 21 slots and grows by 100 when full: with 25 rows, index 21 raises
        ' maxRed to 120, and the final ReDim trims it to 25 elements.
        braRed = -1
        maxRed = 20
        ReDim bOptZalOE1Art(maxRed)
        Dim MojRead As System.Data.SqlClient.SqlDataReader
        With MCmd
            .Connection = cnTek
            .CommandType = System.Data.CommandType.StoredProcedure
            .CommandText = "sp_PodigniOptZalPoOe"
            ParamKluc(MCmd)
        End With
        ' The reader must be closed before the connection runs another command, which happens
        ' right after the loop.
        MojRead = MCmd.ExecuteReader

        While MojRead.Read
            braRed += 1
            If braRed > maxRed Then
                maxRed += 100
                ReDim Preserve bOptZalOE1Art(maxRed)
            End If
            With bOptZalOE1Art(braRed)
                .Sifra_OE = Convert.ToString(MojRead("Sifra_OE"))
                .ImeOE = Convert.ToString(MojRead("ImeOrg"))
                .Dozvoleno = Konv.ObjVoStr(MojRead("Dozvoleno"))
                .Minimalna = Konv.ObjVoDec(MojRead("MinZal"))
                .Maximalna = Konv.ObjVoDec(MojRead("MaxZal"))
                .Optimalna = Konv.ObjVoDec(MojRead("OptZal"))
                .MustStock = Konv.ObjVoDec(MojRead("MustStock"))
            End With
        End While
        MojRead.Close()
        ' Trims unused slots; with no rows braRed stays -1 and the result is an empty array.
        ReDim Preserve bOptZalOE1Art(braRed)

    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniOptZalPoOe"
            ' True uses the object's own key bSifArt, False uses pSifArt set by the public Podigni
            ' overload.
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean

        Dim PMinZal As Decimal
        Dim PMaxZal As Decimal
        Dim POptZal As Decimal
        Dim PMustStkc As Decimal
        Dim pDozvo As String

        Dim braRed As Integer
        With MojCmd


            For braRed = 0 To UBound(bOptZalOE1Art)
                PMinZal = bOptZalOE1Art(braRed).Minimalna
                PMaxZal = bOptZalOE1Art(braRed).Maximalna
                POptZal = bOptZalOE1Art(braRed).Optimalna
                pDozvo = Trim(bOptZalOE1Art(braRed).Dozvoleno)
                PMustStkc = bOptZalOE1Art(braRed).MustStock

                ' A row is saved only if it has a unit code and carries some data: for example
                ' Dozvoleno "  " trims to "" and with all four numbers 0 the row is skipped, while
                ' MinZal 5 alone is enough to save it.
                If bOptZalOE1Art(braRed).Sifra_OE <> "" AndAlso _
                    (pDozvo <> "" OrElse (PMinZal <> 0 OrElse PMaxZal <> 0 OrElse POptZal <> 0 OrElse PMustStkc <> 0)) Then




                    .CommandText = "sp_ZacuvajOptZalPoOe"
                    ' ParamKluc clears the parameter list first, so each row's command holds only
                    ' the key and that row's six values.
                    ParamKluc(MojCmd)
                    .Parameters.Add(New SqlParameter("@Sifra_OE", bOptZalOE1Art(braRed).Sifra_OE))
                    .Parameters.Add(New SqlParameter("@Dozvoleno", pDozvo))
                    .Parameters.Add(New SqlParameter("@MinZal", PMinZal))
                    .Parameters.Add(New SqlParameter("@MaxZal", PMaxZal))
                    .Parameters.Add(New SqlParameter("@OptZal", POptZal))
                    .Parameters.Add(New SqlParameter("@MustStock", PMustStkc))
                    .ExecuteNonQuery()
                End If

            Next

        End With
        Return True
    End Function

    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean

        ' Delete comes first so that inserting the whole list again leaves no stale units behind.
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean

        With MojCmd
            .CommandText = "sp_BrisiOptZalPoOe"
            ParamKluc(MojCmd)
            .ExecuteNonQuery()
        End With
        Return True
    End Function

    Private Sub ParamKluc(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Art", bSifArt))
        End With
    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Art", pSifArt))
        End With
    End Sub

    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean

        ' GledajBroj is ignored; only a non-empty article code counts as a complete key.
        If bSifArt = "" Then KompletenKluc = False Else KompletenKluc = True
        Return KompletenKluc

    End Function
    Public Overloads Function Podigni(ByRef Sifra_Art As String, ByVal OpcPostoi As PodigniOpcii, _
    ByRef NasaGreska As Greski) As Boolean

        ' Stores the requested code for ParamKluc_OdParam and leaves bSifArt untouched before the
        ' inherited load runs with the False flag.
        pSifArt = Sifra_Art
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
        Return Podigni

    End Function

    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        Return Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
    End Function


    Delegate Sub DodeliOdObjEventHandler()

    Public Property Sifra_Art() As String
        Get
            Return bSifArt
        End Get
        Set(ByVal Sifra As String)
            ' The code is trimmed before the key check, so a value of only spaces counts as empty
            ' and no load is made.
            bSifArt = Sifra.Trim
            If KompletenKluc(True) Then
                SebePodigni()
            End If

        End Set

    End Property

    Public Property OptZalOE1Art() As OptZalOE()
        Get
            Return bOptZalOE1Art
        End Get
        Set(ByVal Vrednost As OptZalOE())

            If Vrednost Is Nothing Then
                bOptZalOE1Art = Nothing
            Else
                Dim uubVred As Integer, navR As Integer
                uubVred = UBound(Vrednost)
                ' Working on a copy keeps the caller's array separate from the stored one, as the
                ' existing note says.
                Dim pomVredOp(uubVred) As OptZalOE
                'da ne promeni nizata vo object
                Array.Copy(Vrednost, pomVredOp, uubVred + 1)
                ' When the length differs, the array is reallocated with default entries, the object
                ' is marked as changed, and each incoming element is then compared against those defaults.
                If bOptZalOE1Art Is Nothing OrElse pomVredOp.Length <> bOptZalOE1Art.Length Then
                    ReDim bOptZalOE1Art(uubVred)
                    ObrabCepnat(True)
                End If

                For navR = 0 To uubVred

                    ' Structure Equals compares all fields by value, so only elements that really
                    ' changed are assigned and flag the object.
                    If Not pomVredOp(navR).Equals(bOptZalOE1Art(navR)) Then
                        bOptZalOE1Art(navR) = pomVredOp(navR)
                        ObrabCepnat(True)
                    End If
                Next

            End If
        End Set
    End Property
End Class
