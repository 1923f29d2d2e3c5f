' Holds a list of article rows tied to one key, bKluc_Sodrz, and moves that list between the
' database and memory through the save and load hooks of BazaOpstObj. Setting Kluc_Sodrz trims the
' key and, if it is not empty, calls the base Podigni to load the list. PodigniDodatno is the hook
' that fills bStavki from sp_PreglArkaKatList. On save, the Dodatno hooks do the work: an update
' first calls sp_BrisiArkaKatList for the key and then writes each row through
' SP_ZacuvajArkaKatList, while a delete runs only the first step.
Imports System.Data.SqlClient

Public Class BazaArkaKatList
    Inherits BazaOpstObj

    Public Event DodeliOdObj()
    Public Event SmenetBroj()

    ''' <summary>
    ''' Key that selects the list; an empty value means no key, and both VoRed and KompletenKluc
    ''' reject it.
    ''' </summary>
    Private bKluc_Sodrz As String
    Private pKojCen As String

    ''' <summary>
    ''' Rows of the list. PodigniDodatno sizes it to exactly the rows read, DrugoReset empties it,
    ''' and StavkiCen copies rows into it.
    ''' </summary>
    Private bStavki() As StCenovnik

    Public Overrides Function InternoIme() As String
        InternoIme = "ArkaKatList"
    End Function

    Protected Overrides Sub KlucReset()
        bKluc_Sodrz = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bKluc_Sodrz = Sifra
    End Sub

    ''' <summary>
    ''' Leaves an empty array with upper bound -1 rather than Nothing, so later UBound loops run
    ''' zero times. It then notifies listeners through DodeliOdObj.
    ''' </summary>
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

#Region " Azidriranje "


    ''' <summary>
    ''' The three main commands all use SP_ZacuvajNisto with no parameters. The rows are written and
    ''' removed in DodatnoNov, DodatnoIzm and DodatnoBrisi.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            ParamOpst(MojCmd)
        End With
    End Sub


    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            ParamOpst(MojCmd)
        End With
    End Sub


    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            ParamOpst(MojCmd)
        End With
    End Sub


    Protected Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        MojCmd.Parameters.Clear()
    End Sub


    ''' <summary>
    ''' State is checked before the key. State Nedefiniran fails with a fixed message. Otherwise an
    ''' empty key fails with a message built from three resource strings, and every other case
    ''' passes.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim SetNasl As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim SetPole As String = modPrv.resTek.GetStrRob("pole")
        Dim Poraka As String
        Poraka = ""
        If eSostojba = WTrgP.SostDataObj.Nedefiniran Then NasaGreska.Poraka = "Nedefiniran" : Return False
        If bKluc_Sodrz = "" Then Poraka = modPrv.resTek.GetStrRob("m-kojcen")
        If Poraka <> "" Then
            NasaGreska.Poraka = SetNasl & SetPole & Poraka
            Return False
        Else
            Return True
        End If
    End Function


    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
        Catch E As Exception
            MsgBox(E.Message & E.Source & E.GetBaseException.ToString)
        End Try
    End Sub

#End Region

    Protected Overrides Sub PodigniDodatno(ByVal cnTek As System.Data.SqlClient.SqlConnection)
        Dim wBrojac As Integer
        Dim wMaxStav As Integer
        Dim sqlCmd2 As New SqlClient.SqlCommand

        ' wBrojac is the index of the last filled row, so -1 means none yet. The array starts with
        ' 21 slots, indexes 0 to 20.
        wBrojac = -1
        wMaxStav = 20
        ReDim bStavki(wMaxStav)

        Dim sqlRead As SqlClient.SqlDataReader

        With sqlCmd2
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PreglArkaKatList"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@kluc_Sodrz", bKluc_Sodrz))
        End With

        sqlRead = sqlCmd2.ExecuteReader
        While sqlRead.Read
            wBrojac += 1
            ' The array grows in steps of 100. With 25 rows, the 22nd row has index 21, which
            ' exceeds 20, so the array becomes 0 to 120 until the trim below.
            If wBrojac > wMaxStav Then
                wMaxStav += 100
                ReDim Preserve bStavki(wMaxStav)
            End If
            With bStavki(wBrojac)
                .SifArt = Convert.ToString(sqlRead.Item("Sifra_art"))
                .ImeArt = Convert.ToString(sqlRead.Item("ImeArt"))
                .dParam1 = Convert.ToDecimal(sqlRead.Item("dParam1"))
                .dParam2 = Convert.ToDecimal(sqlRead.Item("dParam2"))
                ' dParam3 and dParam4 are strings and come from the cParam3 and cParam4 columns.
                .dParam3 = Convert.ToString(sqlRead.Item("cParam3"))
                .dParam4 = Convert.ToString(sqlRead.Item("cParam4"))
                .Markiraj = Convert.ToString(sqlRead.Item("Markiraj"))
            End With
        End While
        sqlRead.Close()
        ' Trims the array to the rows actually read. With 25 rows the bound becomes 24, and with
        ' none it becomes -1, an empty array.
        ReDim Preserve bStavki(wBrojac)
    End Sub


    ''' <summary>
    ''' Both branches bind the same key, so the SebePodigni flag does not change the parameters.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PreglArkaKatList"
            .Parameters.Clear()
            If SebePodigni Then
                .Parameters.Add(New SqlClient.SqlParameter("@Kluc_Sodrz", bKluc_Sodrz))
            Else
                .Parameters.Add(New SqlClient.SqlParameter("@Kluc_Sodrz", bKluc_Sodrz))
            End If
        End With

    End Sub


    Protected Overrides Function DodatnoNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Return DodatnoNovIzm(MojCmd)
    End Function

    ''' <summary>
    ''' Runs DodBrs for the key and rewrites all rows only if DodBrs reports success. A failed
    ''' delete stops before any insert.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        If DodBrs(MojCmd) Then
            If Not DodatnoNovIzm(MojCmd) Then Return False
        Else
            Return False
        End If
        Return True
    End Function

    Protected Function DodatnoNovIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Return CistoDodatnoNov(MojCmd)
    End Function

    ''' <summary>
    ''' Removes the rows for the key and writes nothing.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        If Not DodBrs(MojCmd) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Reuses one command for every row and clears its parameters each time; rows with an empty
    ''' SifArt are skipped. Returns True once the loop finishes. Errors from ExecuteNonQuery are not
    ''' caught here and reach the caller.
    ''' </summary>
    Private Function CistoDodatnoNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Dim wBroj As Integer
        With MojCmd
            For wBroj = 0 To UBound(bStavki)
                If bStavki(wBroj).SifArt <> "" Then
                    .CommandText = "SP_ZacuvajArkaKatList"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Kluc_Sodrz", bKluc_Sodrz))

                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_art", bStavki(wBroj).SifArt))
                    .Parameters.Add(New SqlClient.SqlParameter("@dParam1", bStavki(wBroj).dParam1))
                    .Parameters.Add(New SqlClient.SqlParameter("@dParam2", bStavki(wBroj).dParam2))
                    .Parameters.Add(New SqlClient.SqlParameter("@cParam3", bStavki(wBroj).dParam3))
                    .Parameters.Add(New SqlClient.SqlParameter("@cParam4", bStavki(wBroj).dParam4))
                    .Parameters.Add(New SqlClient.SqlParameter("@markiraj", bStavki(wBroj).Markiraj))
                    .ExecuteNonQuery()

                End If
            Next
        End With
        Return True
    End Function

    ''' <summary>
    ''' Success means the procedure's return value is 0. Any other value leaves the result False,
    ''' and so does an exception, which is also shown in a message box.
    ''' </summary>
    Protected Function DodBrs(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Dim wRet As Integer
        DodBrs = False
        Try
            With MojCmd
                .CommandText = "sp_BrisiArkaKatList"
                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Kluc_Sodrz", bKluc_Sodrz))
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters.Item("@Greska").Direction = ParameterDirection.ReturnValue
                .ExecuteNonQuery()
                wRet = Convert.ToInt32(.Parameters.Item("@Greska").Value)
                If wRet = 0 Then DodBrs = True Else DodBrs = False
            End With
        Catch e As Exception
            MsgBox("DodBrs: " & e.Message)
        End Try
    End Function

#Region " Pristap "


    Private Sub ParamKluc(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Kluc_Sodrz", bKluc_Sodrz))
        End With
    End Sub

    ''' <summary>
    ''' GledajBroj is not used; the key counts as complete whenever it is not empty.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bKluc_Sodrz = "" Then Return False
        Return True
    End Function


    ''' <summary>
    ''' Keeps wKojCen in pKojCen and loads with SebePodigni set to False.
    ''' </summary>
    Public Overloads Function Podigni(ByRef wKojCen As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pKojCen = wKojCen
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
    End Function

    ''' <summary>
    ''' Called by the Kluc_Sodrz setter to reload with SebePodigni True, option PostoiNepostoi and
    ''' no error object.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, Nothing)
    End Function


    Public Property Kluc_Sodrz() As String
        Get
            Return bKluc_Sodrz
        End Get
        Set(ByVal Value As String)
            ' Trim is called on Value, so assigning Nothing throws. A key that is empty after
            ' trimming is stored but starts no load.
            bKluc_Sodrz = Value.Trim()
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property


    ''' <summary>
    ''' The getter returns the internal array itself, so changing its elements changes this object's
    ''' rows.
    ''' </summary>
    Public Property StavkiCen() As StCenovnik()
        Get
            Return bStavki
        End Get
        Set(ByVal Value As StCenovnik())
            Dim wBr, wI As Integer
            If Value Is Nothing Then
                bStavki = Nothing
            Else
                wBr = UBound(Value)
                ' Reallocates only when the lengths differ; with equal lengths the existing array
                ' is overwritten in place. StCenovnik is a structure, so each element is copied
                ' and shares nothing with Value.
                If bStavki Is Nothing OrElse Value.Length <> bStavki.Length Then
                    ReDim bStavki(wBr)
                End If
                For wI = 0 To wBr
                    bStavki(wI) = Value(wI)
                Next
            End If
        End Set
    End Property


    ''' <summary>
    ''' One row of the list. ImeArt is filled when loading but is not sent when saving.
    ''' </summary>
    Structure StCenovnik
        Public SifArt As String
        Public ImeArt As String
        Public dParam1 As Decimal
        Public dParam2 As Decimal
        Public dParam3 As String
        Public dParam4 As String
        Public Markiraj As String
    End Structure

#End Region

End Class
