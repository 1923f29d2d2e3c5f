' Keeps the list of cost items for one line key, together with their norm, unit, quantity and
' variable share, and saves the list as a set of child rows keyed by that line. The main record's
' own save commands carry no parameters, so the work is done in the Dodatno overrides. DodatnoNov
' inserts every item that has a code, DodatnoBrisi deletes all rows for the line, and DodatnoIzm
' runs a delete followed by an insert. Setting Sifra_Linija to a non-empty value reloads the
' record at once. PodigniDodatno fills the item array from the database, and the Stavki setter
' calls ObrabCepnat(True) for each change it makes.
Imports System.Data.SqlClient

Public Class BazaArtTrosVid
    Inherits BazaOpstObj
    Public Event DodeliOdObj()
    Public Event SmenetBroj()

    ''' <summary>
    ''' One cost item row, and Equals on it compares all six fields when the Stavki setter looks for
    ''' changes.
    ''' </summary>
    Public Structure TrosokStr
        Public Sifra_TrosV As String
        Public ImeTrosV As String
        Public Normativ As Decimal
        Public Za_EdMera As Integer
        Public Za_Kolku As Decimal
        Public VarDel As Decimal
    End Structure

    Private bSifra_Art, bSifra_Linija As String
    ''' <summary>
    ''' The array is empty rather than Nothing after DrugoReset, a load or assigning Nothing, and
    ''' its upper bound is -1 when it holds no items.
    ''' </summary>
    Private bStavki() As TrosokStr


    Public Overrides Function InternoIme() As String
        Return "ArtTrosVid"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra_Art = "" : bSifra_Linija = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ID As Integer)
    End Sub

    Public Overrides Sub DrugoReset()
        ReDim bStavki(-1)

        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub

    Protected Overrides Sub ParamNov(MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajNisto"
            .Parameters.Clear()
        End With
    End Sub

    Protected Overrides Sub ParamIzm(MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajNisto"
            .Parameters.Clear()
        End With
    End Sub

    ''' <summary>
    ''' Ne ogrnicuva niti samo eden zapis, zatoa funkcijata za brisenje e drugacija.
    ''' </summary>
    Protected Sub ParamKluc(MojCmd As SqlClient.SqlCommand)
        With MojCmd
            ' Only @Sifra_Linija is sent, so every command built here acts on all item rows of the
            ' line at once.
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Linija", bSifra_Linija))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiArtTrosVid"
            ParamKluc(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Only the undefined state fails here; every other state returns True, because stGreska is
    ''' never filled.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        Dim stPraznP, stPraznV, stGreska As String
        stPraznP = modPrv.resTek.GetStrRob("nevneseno")
        stPraznV = modPrv.resTek.GetStrRob("pole")

        stGreska = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If eSostojba = SostDataObj.DefiniranNov Then
        End If

        If stGreska <> "" Then
            NasaGreska.Poraka = stPraznP & stPraznV & stGreska
            Return False
        End If

        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Dim i As Integer = -1
        Try
            If DaliSifra Then
                bSifra_Linija = Konv.ObjVoStr(sqlRead("Sifra_Linija"))
            End If
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub


    Protected Overrides Sub PodigniDodatno(cnTek As SqlConnection)
        Dim myCmd As New SqlClient.SqlCommand
        Dim sqlRead As SqlClient.SqlDataReader
        Dim i, ind, predi As Integer
        predi = -1
        ' The array starts with 101 slots and grows by 100 whenever the next row index passes the
        ' upper bound.
        ind = 100 : ReDim bStavki(ind)

        With myCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniArtTrosVid"

            ParamKluc(myCmd)

            sqlRead = myCmd.ExecuteReader

            While sqlRead.Read
                predi += 1
                ' For example, with 150 rows the array first holds indexes 0..100, grows to 0..200
                ' at row index 101, and is trimmed to 0..149 after the loop.
                If predi > ind Then
                    ind = ind + 100
                    ReDim Preserve bStavki(ind)
                End If
                With bStavki(predi)
                    .Sifra_TrosV = Konv.ObjVoStr(sqlRead("Sifra_TrosV"))
                    .ImeTrosV = Konv.ObjVoStr(sqlRead("ImeTrosV"))
                    .Normativ = Konv.ObjVoDec(sqlRead("Normativ"))
                    .Za_EdMera = Konv.ObjVoInt(sqlRead("Za_EdMera"))
                    .Za_Kolku = Konv.ObjVoDec(sqlRead("Za_Kolku"))
                    .VarDel = Konv.ObjVoDec(sqlRead("VarDel"))
                End With
            End While
            ' With no rows predi is still -1, so this leaves an empty array.
            ReDim Preserve bStavki(predi)
            sqlRead.Close()
        End With
    End Sub

    Protected Overrides Sub ParamPodigni(MojCmd As SqlClient.SqlCommand, SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniArtTrosVid"
            ParamKluc(MojCmd)
        End With
    End Sub


    Protected Overrides Function DodatnoNov(MojCmd As SqlClient.SqlCommand) As Boolean
        Dim i As Integer
        With MojCmd
            For i = 0 To UBound(bStavki)
                ' Rows with an empty item code are skipped, so blank lines in the list are never
                ' saved.
                If bStavki(i).Sifra_TrosV <> "" Then
                    .CommandText = "sp_ZacuvajArtTrosVid"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Linija", bSifra_Linija))
                    ' The item code is kept as text but sent as an integer through Konv.ObjVoInt.
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TrosV", Konv.ObjVoInt(bStavki(i).Sifra_TrosV)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Normativ", bStavki(i).Normativ))
                    .Parameters.Add(New SqlClient.SqlParameter("@Za_EdMera", bStavki(i).Za_EdMera))
                    .Parameters.Add(New SqlClient.SqlParameter("@Za_Kolku", bStavki(i).Za_Kolku))
                    .Parameters.Add(New SqlClient.SqlParameter("@VarDel", bStavki(i).VarDel))

                    .ExecuteNonQuery()
                End If
            Next
        End With
        Return True
    End Function

    ''' <summary>
    ''' An update replaces the whole list: every row for the line is deleted and the current items
    ''' are inserted again, and the results of both calls are ignored.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(MojCmd As SqlClient.SqlCommand) As Boolean
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function

    Protected Overrides Function DodatnoBrisi(MojCmd As SqlClient.SqlCommand) As Boolean
        With MojCmd
            .CommandText = "sp_BrisiArtTrosVid"
            ParamKluc(MojCmd)

            .ExecuteNonQuery()
        End With
        Return True
    End Function

    Private Sub ParamKluc_OdParam(MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Linija", bSifra_Linija))
        End With
    End Sub


    ''' <summary>
    ''' The line key alone makes the key complete, and GledajBroj plays no part in the result.
    ''' </summary>
    Public Overrides Function KompletenKluc(GledajBroj As Boolean) As Boolean
        If bSifra_Linija <> "" Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' wNisto is not used, and the line key is set before the load so that ParamKluc sends it.
    ''' </summary>
    Public Overloads Function Podigni(wSifra_Linija As String, wNisto As String,
              OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        bSifra_Linija = wSifra_Linija
        Return Podigni(False, OpcPostoi, NasaGreska)
    End Function
    ''' <summary>
    ''' The error details of this load are kept in a local variable and discarded, so a failed
    ''' reload from the Sifra_Linija setter is silent.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim GreskaVoPodigni As Greski
        Return Podigni(True, PodigniOpcii.PostoiNepostoi, GreskaVoPodigni)
    End Function

    Public Property Sifra_Art() As String
        Get
            Return bSifra_Art
        End Get
        Set(value As String)
            bSifra_Art = value
        End Set
    End Property
    Public Property Sifra_Linija() As String
        Get
            Return bSifra_Linija
        End Get
        Set(value As String)
            bSifra_Linija = value
            ' Assigning a non-empty line code triggers a load at once, replacing the items held in
            ' the object.
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property
    Public Property Stavki() As TrosokStr()
        Get
            If bStavki Is Nothing Then Return Nothing
            ' A copy is returned, so a caller editing the returned rows does not change the stored
            ' items or mark the object changed.
            Return CType(bStavki.Clone(), TrosokStr())
        End Get
        Set(value As TrosokStr())
            ' Assigning Nothing empties the list without calling ObrabCepnat.
            If value Is Nothing Then ReDim bStavki(-1) : Exit Property

            Dim i, u As Integer
            u = UBound(value)
            Dim novTrosok(u) As TrosokStr
            Array.Copy(value, novTrosok, u + 1)
            ' A length change reallocates the array with default rows, so the loop below then
            ' finds every non-default incoming row different and copies it.
            If bStavki Is Nothing OrElse novTrosok.Length <> bStavki.Length Then
                ReDim bStavki(u)
                ObrabCepnat(True)
            End If

            For i = 0 To u
                ' ObrabCepnat runs once for each differing row; for example, assigning three rows
                ' of which one changed, with the length the same, calls it once.
                If Not novTrosok(i).Equals(bStavki(i)) Then
                    bStavki(i) = novTrosok(i)
                    ObrabCepnat(True)
                End If
            Next
        End Set
    End Property

End Class
