''' <summary>
''' Holds one key in bSifKom and a list of StAltSifri rows tied to that key. PodigniDodatno loads
''' the rows with sp_PreglSifKupArt. On save, DodatnoIzm first deletes every row for the key through
''' sp_BrisiSifKupArt and then inserts the current rows one by one with SP_ZacuvajSifKupArt.
''' DodatnoNov only inserts. Assigning Sifra_Kup reloads the rows straight away whenever the trimmed
''' key is non-empty, and assigning StavkiSifArt copies the array in and calls ObrabCepnat(True).
''' </summary>
Public Class BazaAltSifArt

    Inherits BazaOpstObj

    Public Event DodeliOdObj()

    Public Event SmenetBroj()


    Private bSifKom As String

    ''' <summary>
    ''' Key taken from the public Podigni overload; ParamPodigni sends it instead of bSifKom when
    ''' SebePodigni is False.
    ''' </summary>
    Private pSifKom As String

    ''' <summary>
    ''' After a load this array holds exactly one element per returned row; an upper bound of -1
    ''' means an empty list.
    ''' </summary>
    Private bStavki() As StAltSifri

    Public Structure StAltSifri
        Public SifArt As String
        Public ImeArt As String
        Public AltSifra As String
        Public Prikazi As String
    End Structure

    'Da se vrati ime
    Public Overrides Function InternoIme() As String
        Return "SifKupArt"
    End Function

    Protected Overrides Sub KlucReset()
        bSifKom = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifKom = Sifra
    End Sub

    Public Overrides Sub DrugoReset()
        ' ReDim to -1 gives a zero-length array rather than Nothing, so UBound returns -1 and the
        ' insert loop in CistoDodatnoNov runs zero times.
        ReDim bStavki(-1)
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub

    'Sekoj BazaOpstObj izveduen klas MORA da gi realizira slednive procedury):
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        '* stored procedure-ata * Za nov zapis
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            ParamOpst(MojCmd)
        End With
    End Sub

    'Za postoetk zapis
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            ParamOpst(MojCmd)
        End With
    End Sub

    'Za brishenje
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        ' Only clears the parameters, so the main-record commands carry no values; the rows
        ' themselves are written by DodatnoNov and DodatnoIzm.
        MojCmd.Parameters.Clear()
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, _
                        ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim sNevneseno As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim sPole As String = modPrv.resTek.GetStrRob("pole")
        Dim sMoraBideVnesen As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        ' Only the key is checked; the rows in bStavki are not validated here.
        If bSifKom = "" Then
            sMoraBideVnesen = modPrv.resTek.GetStrRob("komint")
        End If
        If sMoraBideVnesen <> "" Then
            NasaGreska.Poraka = sNevneseno & sPole & sMoraBideVnesen
            Return False
        Else
            Return True
        End If
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try

        Catch ex As Exception
            MsgBox(ex.Message + ex.Source + ex.GetBaseException.ToString)
        End Try
    End Sub


    Protected Overrides Sub PodigniDodatno(ByVal cnTek As System.Data.SqlClient.SqlConnection)

        Dim MojCmd As New SqlClient.SqlCommand

        Dim dr As SqlClient.SqlDataReader

        Dim j As Integer
        ' Index of the last filled slot; starting at -1 makes the first Read put the row at index
        ' 0.
        Dim alphaCnt As Integer = -1

        Dim alloc As Integer = 20

        ' Starts with 21 slots (indexes 0 to 20).
        ReDim bStavki(alloc)

        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PreglSifKupArt"

            .Parameters.Clear()

            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", bSifKom))
        End With

        dr = MojCmd.ExecuteReader()

        While dr.Read()
            alphaCnt += 1
            ' The 21st row gives alphaCnt 20 and still fits; the 22nd row gives alphaCnt 21, which
            ' is over 20, so alloc becomes 120.
            If alphaCnt > alloc Then
                ' we have exceeded the currently allocated space in our array, make room for 100 more members
                alloc += 100
                ReDim Preserve bStavki(alloc)
            End If

            ' copy the new member into our array
            j = alphaCnt ' to avoid complexity issues within the statement below

            bStavki(j).SifArt = ObjVoStr(dr.Item("Sifra_art"))
            bStavki(j).ImeArt = ObjVoStr(dr.Item("ImeArt"))
            bStavki(j).AltSifra = ObjVoStr(dr.Item("Sifra_Art_Kup"))
            bStavki(j).Prikazi = ObjVoStr(dr.Item("Prik_Fakt"))

        End While

        ' The reader is closed before returning, so the connection is free for later commands.
        dr.Close()

        ' Trims spare slots: with 5 rows alphaCnt is 4 and the array keeps 5 elements; with no
        ' rows alphaCnt stays -1 and the array ends up empty.
        ReDim Preserve bStavki(alphaCnt)

    End Sub

    'Za zemanje
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, _
                        ByVal SebePodigni As Boolean)
        '* stored procedure-ata 3

        With MojCmd
            .CommandText = "sp_PreglSifKupArt"
            .Parameters.Clear()

            If SebePodigni Then
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", bSifKom))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", pSifKom))
            End If
        End With
    End Sub

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        'Dodatno zacuvuvanje
        Return DodatnoNovIzm(MojCmd)
    End Function

    ''' <summary>
    ''' Replaces the whole row set by deleting before inserting; if the delete throws or returns
    ''' non-zero, nothing is inserted and False is returned.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        'Dodatno zacuvuvanje
        If DodBrs(MojCmd) Then
            If DodatnoNovIzm(MojCmd) = False Then
                Return False
            End If
        Else
            Return False
        End If
        Return True
    End Function

    Protected Function DodatnoNovIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        'Dodatno zacuvuvanje
        Return CistoDodatnoNov(MojCmd)
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        If DodBrs(MojCmd) = False Then
            Return False
        End If
        Return True
    End Function

    Private Function CistoDodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        'Dodatno zacuvuvanje
        With MojCmd
            Dim i As Integer 'brojac

            ' Rows with an empty SifArt are skipped; each other row is one ExecuteNonQuery, and
            ' the function returns True unless a call throws.
            For i = 0 To UBound(bStavki)
                If bStavki(i).SifArt <> "" Then
                    .CommandType = CommandType.StoredProcedure
                    .CommandText = "SP_ZacuvajSifKupArt"
                    .Parameters.Clear()

                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", bSifKom))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art", bStavki(i).SifArt))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art_Kup", bStavki(i).AltSifra))
                    .Parameters.Add(New SqlClient.SqlParameter("@Prik_Fakt", bStavki(i).Prikazi))

                    .ExecuteNonQuery()

                End If
            Next
        End With
        Return True
    End Function
    Protected Function DodBrs(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim lGreska As Integer
        Dim bGreska As Boolean = False
        Try
            With MojCmd

                .CommandText = "sp_BrisiSifKupArt"
                .Parameters.Clear()

                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", bSifKom))
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                ' The value comes from the procedure's RETURN rather than a column; zero is taken
                ' as success and makes DodBrs return True.
                .Parameters("@Greska").Direction = ParameterDirection.ReturnValue

                .ExecuteNonQuery()

                lGreska = Convert.ToInt32(.Parameters("@Greska").Value)
                If lGreska = 0 Then
                    bGreska = True
                Else
                    bGreska = False
                End If
            End With
        Catch ex As Exception
            ' After the message, bGreska is still False, so the caller treats a thrown error like
            ' a failed delete.
            MsgBox("DodBrs: " & ex.Message)
        End Try

        Return bGreska
    End Function

    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Kup", bSifKom))
        End With
    End Sub


    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean

        If bSifKom = "" Then
            Return False
        End If
        Return True
    End Function

    Public Overloads Function Podigni(ByRef wSifra_Kup As String, _
                        ByVal OpcPostoi As PodigniOpcii, _
                        ByRef NasaGreska As Greski) As Boolean
        ' Stored before the call so ParamPodigni, reached with SebePodigni False, sends this key.
        pSifKom = wSifra_Kup

        Return Podigni(False, OpcPostoi, NasaGreska)

    End Function

    Private Overloads Function SebePodigni() As Boolean
        Dim NasaGreska As Greski

        ' Any error filled into NasaGreska is dropped; only the Boolean reaches the caller.
        Return Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)

    End Function


    'realizacija na properties()

    Public Property Sifra_Kup() As String
        Get
            Return bSifKom
        End Get
        Set(ByVal Value As String)
            ' After trimming, a non-empty key triggers an immediate reload that replaces bStavki
            ' with the rows stored for that key.
            bSifKom = Value.Trim

            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property StavkiSifArt() As StAltSifri()
        Get
            ' Returns the internal array itself, so changing elements of the returned array
            ' changes this object's rows without calling ObrabCepnat.
            Return bStavki
        End Get
        Set(ByVal Value() As StAltSifri)
            If Value Is Nothing Then
                bStavki = Nothing
                Return
            End If

            Dim i, UBValue As Integer
            UBValue = UBound(Value)

            ' A new array is allocated only when the lengths differ. Because StAltSifri is a
            ' structure, each element is copied by value, so later edits to the caller's array do
            ' not reach bStavki.
            If bStavki Is Nothing OrElse Value.Length <> bStavki.Length Then
                ReDim bStavki(UBValue)
            End If
            For i = 0 To UBValue
                bStavki(i) = Value(i)
            Next
            ' Runs on every assignment, even when the copied rows equal the old ones.
            ObrabCepnat(True)
        End Set
    End Property

End Class
