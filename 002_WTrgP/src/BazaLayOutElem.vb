' Holds the ordered list of units that belong to one layout key, and loads or rewrites that list
' as a whole. Setting Sifra_LayOut to a nonzero value reloads the rows at once, through
' SebePodigni and PodigniDodatno. The main save commands run a parameterless procedure, and the
' real row work is done in DodatnoNov, DodatnoIzm and DodatnoBrisi. An update deletes every row
' for the key and then inserts the current list again. The procedures report problems through an
' @Greska output parameter, where 0 means success.
Imports System.Data.SqlClient
Imports Wtrg.Gen
Imports Utl = Wtrg.Utils
Imports Wtrg.DataBaseUtils
Imports WTrgP.GlobModul


Public Class BazaLayOutElem
    Inherits BazaOpstObj

    ''' <summary>
    ''' One unit of the layout. Only Sifra_LayOutUnit and rbr_LayOutUnit are written back;
    ''' Sifra_LayOut and Ime_LayOutUnit are filled only on load.
    ''' </summary>
    Structure StaLayOutElem

        Public Sifra_LayOut As Integer
        Public Sifra_LayOutUnit As Int32
        Public Ime_LayOutUnit As String
        Public rbr_LayOutUnit As Integer

    End Structure

    Event DodeliOdObj()

    Overrides Function InternoIme() As String

        Return "LayOutElem"

    End Function

    'Kluc
    Private bSifra_LayOut As Integer   ' Int32

    'Stavki
    Private bStavki() As StaLayOutElem

    Protected Overrides Sub KlucReset()

        bSifra_LayOut = 0

    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)

        bSifra_LayOut = System.Convert.ToInt32(Sifra)

    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As Int32)

        bSifra_LayOut = Sifra

    End Sub

    Public Overrides Sub DrugoReset()

        ' ReDim to -1 leaves a zero-length array rather than Nothing, so UBound returns -1 and the
        ' loops over the rows run zero times.
        ReDim bStavki(-1)

        RaiseEvent DodeliOdObj()

    End Sub

    Protected Overrides Sub DodatnoRaise()

        RaiseEvent DodeliOdObj()

    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd

            ' Delete, update and insert all point the main command at the same parameterless
            ' procedure; the rows themselves are handled in the Dodatno methods.
            .CommandText = "sp_ZacuvajNisto" 'zatoa sto ja brisame povekje postoecka

            .Parameters.Clear()

        End With

    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd

            .CommandText = "sp_ZacuvajNisto" 'zatoa sto ja brisame povekje postoecka

            .Parameters.Clear()

        End With

    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd

            .CommandText = "sp_ZacuvajNisto" 'zatoa sto ja brisame povekje postoecka

            .Parameters.Clear()

        End With

    End Sub

    ''' <summary>
    ''' This clears the parameters first, so any caller that adds more must call it before adding
    ''' them, as CistoDodatnoNov and DodBrs do.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd

            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@Sifra_LayOut", bSifra_LayOut))

        End With

    End Sub

    Private Function CistoDodatnoNov(ByVal MojCmd As SqlCommand) As Boolean

        Dim i As Int32

        ' Nothing converts to False for a Boolean return, so with no list at all DodatnoNov, and
        ' with it DodatnoIzm, returns False.
        If bStavki Is Nothing Then

            Return Nothing

        End If

        With MojCmd

            ' Sends one insert per row with the layout key, the unit key and the order number;
            ' three rows mean three calls of sp_ZacuvajLayOutElem.
            For i = 0 To UBound(bStavki)

                If bStavki(i).Sifra_LayOutUnit.ToString = "" AndAlso bStavki(i).Sifra_LayOutUnit = 0 Then
                    Continue For
                End If

                .Parameters.Clear()
                .CommandText = "sp_ZacuvajLayOutElem"

                ParamOpst(MojCmd)

                .Parameters.Add(New SqlParameter("@Sifra_LayOutUnit", bStavki(i).Sifra_LayOutUnit))
                .Parameters.Add(New SqlParameter("@rbr_LayOutUnit", bStavki(i).rbr_LayOutUnit))


                .ExecuteNonQuery()

            Next

        End With

        Return True
    End Function

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        Return CistoDodatnoNov(MojCmd)

    End Function

    Protected Function DodBrs(ByVal MojCmd As SqlClient.SqlCommand, ByVal ParalDok As Boolean) As Boolean

        Dim i As Int32

        DodBrs = False
        Try
            With MojCmd

                .CommandText = "sp_BrisiLayOutElem"
                ParamOpst(MojCmd)

                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.Output
                .ExecuteNonQuery()

                i = System.Convert.ToInt32(.Parameters("@Greska").Value)
                If i = 0 Then
                    DodBrs = True
                Else
                    DodBrs = False
                End If

            End With
        Catch ex As Exception

            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)

        End Try

    End Function


    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        ' AndAlso runs the inserts only after a successful delete, so a failed delete skips the
        ' insert step entirely.
        Return (DodBrs(MojCmd, False) AndAlso (DodatnoNov(MojCmd)))

    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        Return DodBrs(MojCmd, False)
    End Function

    ''' <summary>
    ''' Apart from the undefined state there is nothing to check, so stSuf stays empty and any
    ''' defined object passes.
    ''' </summary>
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

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)

        Try

        Catch ex As Exception

            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)

        End Try

    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)

        With MojCmd

            .CommandText = "sp_PodigniLayOutElem"

            ParamOpst(MojCmd)

        End With

    End Sub

    ''' <summary>
    ''' Reads all rows for the key into bStavki. A zero key shows a message and leaves bStavki as it
    ''' was.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)

        Dim MojCmd As SqlCommand = New SqlCommand
        Dim sqlRead As SqlDataReader
        Dim Uspeh As Boolean

        Try

            If bSifra_LayOut.ToString = "" OrElse bSifra_LayOut = 0 Then
                MsgBox("Greska -- Sifra_LayOut")
                Exit Sub
            End If

            With MojCmd

                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniLayOutElem"

                ParamOpst(MojCmd)

                .Parameters.Add(New SqlParameter("@Greska", SqlDbType.Int))

                .Parameters("@Greska").Direction = ParameterDirection.Output

            End With

            sqlRead = MojCmd.ExecuteReader(CommandBehavior.Default)

            DodeliStavkiOdReader(sqlRead)

            ' The reader is closed before @Greska is read, because SqlClient fills output
            ' parameters only after the reader is closed.
            sqlRead.Close()

            ' A nonzero @Greska shows a message after bStavki has already been filled from the
            ' reader.
            If System.Convert.ToInt32(MojCmd.Parameters("@Greska").Value) <> 0 Then
                MsgBox("Greska - Dodaj ")
                Exit Sub
            End If

        Catch ex As Exception

            Uspeh = False
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)

            ' sqlRead is still Nothing if ExecuteReader itself threw, so it is checked before
            ' closing.
            If Not sqlRead Is Nothing Then
                If Not sqlRead.IsClosed Then
                    sqlRead.Close()
                End If
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Builds the list from scratch and grows the array by one for each row. With no rows i stays
    ''' -1, and bStavki ends as an empty array.
    ''' </summary>
    Private Sub DodeliStavkiOdReader(ByVal sqlRead As SqlClient.SqlDataReader)

        Dim i As Int32 = -1

        ReDim bStavki(-1)

        While sqlRead.Read

            i = i + 1
            ReDim Preserve bStavki(i)

            With bStavki(i)

                .Sifra_LayOut = ObjVoInt(sqlRead.Item("Sifra_LayOut"))
                .Sifra_LayOutUnit = ObjVoInt(sqlRead.Item("Sifra_LayOutUnit"))
                .Ime_LayOutUnit = ObjVoStr(sqlRead.Item("Ime_LayOutUnit"))
                .rbr_LayOutUnit = ObjVoInt(sqlRead.Item("rbr_LayOutUnit"))

            End With

        End While

        ReDim Preserve bStavki(i)

    End Sub

    ''' <summary>
    ''' Only a nonzero key counts as complete, so assigning 0 to Sifra_LayOut loads nothing.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_LayOut.ToString = "" OrElse bSifra_LayOut = 0 Then
            Return False
        End If

        Return True

    End Function

    'Podigni(): Public
    Public Overloads Function Podigni(ByVal OpcPostoi As PodigniOpcii, _
                             ByRef NasaGreska As Greski) As Boolean

        Podigni = Podigni(False, OpcPostoi, NasaGreska)

        RaiseEvent DodeliOdObj()

    End Function

    ''' <summary>
    ''' Loads with the PostoiNepostoi option and raises DodeliOdObj whatever the result; the error
    ''' detail is discarded.
    ''' </summary>
    Private Function SebePodigni() As Boolean

        Dim NasaGreska As Greski
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
        RaiseEvent DodeliOdObj()

    End Function

    Property Sifra_LayOut() As Integer
        Get
            Sifra_LayOut = bSifra_LayOut
        End Get
        Set(ByVal Value As Integer)
            bSifra_LayOut = Value
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property

    Property StavkiLayOutElem() As StaLayOutElem()

        Get
            Return bStavki
        End Get

        Set(ByVal Value As StaLayOutElem())

            Dim i, NovPom As Int32

            If Value Is Nothing Then
                bStavki = Nothing
                Exit Property
            End If

            NovPom = UBound(Value)

            ' The array is reallocated only when the length differs; at the same length the
            ' elements are overwritten in place. The structure is a value type, so each assignment
            ' copies the element, and later edits to the elements of Value don't reach bStavki.
            If bStavki Is Nothing OrElse UBound(Value) <> UBound(bStavki) Then
                ReDim bStavki(NovPom)
            End If

            For i = 0 To NovPom

                bStavki(i) = Value(i)

            Next

        End Set

    End Property


End Class
