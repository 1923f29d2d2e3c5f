''' <summary>
''' Holds a list of configuration rows in memory. Each row links optional Sifra_Pat, Sifra_Oe and
''' Sifra_Dok codes to a Sifra_TrosM code, together with their display names. The rows are loaded
''' and saved through stored procedures, plugged into the overridable steps of BazaOpstObj.
''' PodigniDodatno fills bStavki from sp_PodigniKonfAzurTros. DodatnoIzm clears the stored rows with
''' sp_BrisiKonfAzurTros, then DodatnoNov writes each qualifying row with SP_ZacuvajKonfAzurTros,
''' while the main new and edit commands only name SP_ZacuvajNisto with no parameters. The object
''' has no key, and DodeliOdObj is raised after loads and resets.
''' </summary>
Public Class BazaKonfAzurTros
    Inherits BazaOpstObj

    Public Event SmenetBroj()
    Public Event DodeliOdObj()

    Public Overrides Function InternoIme() As String
        Return "KonfAzurTros"
    End Function

    Protected Overrides Sub KlucReset()
        'nema kluc
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
    End Sub

    Public Overrides Sub DrugoReset()
        ' ReDim to -1 leaves an empty array whose UBound is -1, so the loop in DodatnoNov runs
        ' zero times instead of UBound failing on Nothing.
        ReDim bStavki(-1)
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Passes True to ObrabCepnat, the same call the Stavki setter makes when the rows differ.
    ''' </summary>
    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub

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
    ''' <summary>
    ''' Shared by ParamNov and ParamIzm; it only clears the parameters, so those commands carry
    ''' none.
    ''' </summary>
    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiKonfAzurTros"
            .Parameters.Clear()
        End With
    End Sub

    ''' <summary>
    ''' Returns False with "Nedefiniran" when eSostojba is Nedefiniran; the resource-string message
    ''' is used only when GStr is non-empty.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim _GStr, GStr2, GStr As String
        _GStr = resTek.GetStrRob("nevneseno")
        GStr2 = resTek.GetStrRob("pole")
        GStr = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If GStr <> "" Then
            NasaGreska.Poraka = _GStr & GStr2 & GStr
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Reads no columns from sqlRead; the rows are filled in PodigniDodatno.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Dim mIndex As Integer
        mIndex = -1
        Try

            If DaliSifra = True Then
            End If
        Catch myerror As System.Exception
            MsgBox(myerror.Message + myerror.Source + myerror.GetBaseException.ToString())
        End Try
    End Sub

    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
        Dim mIndex As Integer
        Dim MojCmd As New SqlClient.SqlCommand
        Dim brRedovi, I As Integer
        Dim sqlRead As SqlClient.SqlDataReader

        mIndex = -1
        ' The array starts with 101 slots (0 to 100) and grows by 100 at a time. For example, the
        ' 102nd row gives mIndex 101, which is more than 100, so the array grows to 0 to 200.
        brRedovi = 100

        ReDim bStavki(brRedovi)
        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniKonfAzurTros"
            .Parameters.Clear()
        End With
        sqlRead = MojCmd.ExecuteReader
        While sqlRead.Read
            mIndex = mIndex + 1
            If mIndex > brRedovi Then
                brRedovi = brRedovi + 100
                ReDim Preserve bStavki(brRedovi)
            End If
            I = mIndex

            ' Every column goes through Konv.ObjVoStr before it is stored in the row.
            bStavki(I).Sifra_Pat = Konv.ObjVoStr(sqlRead.Item("Sifra_Pat"))
            bStavki(I).ImePat = Konv.ObjVoStr(sqlRead.Item("ImePat"))
            bStavki(I).Sifra_Oe = Konv.ObjVoStr(sqlRead.Item("Sifra_Oe"))
            bStavki(I).ImeOrg = Konv.ObjVoStr(sqlRead.Item("ImeOrg"))
            bStavki(I).Sifra_Dok = Konv.ObjVoStr(sqlRead.Item("Sifra_Dok"))
            bStavki(I).ImeDok = Konv.ObjVoStr(sqlRead.Item("ImeDok"))
            bStavki(I).Sifra_TrosM = Konv.ObjVoStr(sqlRead.Item("Sifra_TrosM"))
            bStavki(I).ImeTrosM = Konv.ObjVoStr(sqlRead.Item("ImeTrosM"))

        End While
        ' Trims the array to the rows actually read; with zero rows, mIndex stays -1 and the array
        ' is left empty.
        ReDim Preserve bStavki(mIndex)

        sqlRead.Close()
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniKonfAzurTros"
            .Parameters.Clear()
        End With
    End Sub


    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim mIndex, JJ As Integer

        With MojCmd
            For mIndex = 0 To UBound(bStavki)
                ' A row is written only if Sifra_TrosM is non-empty and at least one of the other
                ' three codes is set. For example, Sifra_Dok plus Sifra_TrosM is saved, but
                ' Sifra_TrosM alone is skipped.
                If bStavki(mIndex).Sifra_TrosM <> "" Then
                    If bStavki(mIndex).Sifra_Pat <> "" OrElse bStavki(mIndex).Sifra_Oe <> "" OrElse bStavki(mIndex).Sifra_Dok <> "" Then
                        .CommandText = "SP_ZacuvajKonfAzurTros"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Pat", bStavki(mIndex).Sifra_Pat))
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", bStavki(mIndex).Sifra_Oe))
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Dok", bStavki(mIndex).Sifra_Dok))
                        ' Sifra_TrosM is already non-empty here, so the IIf passes the value
                        ' rather than DBNull.
                        .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TrosM", IIf(bStavki(mIndex).Sifra_TrosM = "", DBNull.Value, bStavki(mIndex).Sifra_TrosM)))

                        .ExecuteNonQuery()
                    End If
                End If
            Next
        End With

        Return True
    End Function

    ''' <summary>
    ''' The delete runs before the reinsert, so the stored rows end up matching bStavki and no
    ''' earlier rows are duplicated.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        'za sekoj slucaj
        DodatnoBrisi(MojCmd)

        DodatnoNov(MojCmd)
        Return True
    End Function

    ''' <summary>
    ''' The procedure is called with no parameters, so it cannot target a single row.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        With MojCmd
            .CommandText = "sp_BrisiKonfAzurTros"
            .Parameters.Clear()
            .ExecuteNonQuery()
        End With

        Return True
    End Function

    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        'nema kluc
        Return True
    End Function

    Public Structure StrKonfAzurTros
        Public Sifra_Pat As String
        Public ImePat As String
        Public Sifra_Oe As String
        Public ImeOrg As String
        Public Sifra_Dok As String
        Public ImeDok As String
        Public Sifra_TrosM As String
        Public ImeTrosM As String
    End Structure

    Private bStavki() As StrKonfAzurTros

    ''' <summary>
    ''' The result comes from the base Podigni with SebePodigni set to False; DodeliOdObj is raised
    ''' afterwards whatever that result is.
    ''' </summary>
    Public Overloads Function Podigni(ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function
    Public Function SebePodigni() As Boolean
        Dim SFO As Greski
        ' SFO is local, so any error filled in here is not returned to the caller.
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, SFO)
        RaiseEvent DodeliOdObj()
    End Function

    Public Property Stavki() As StrKonfAzurTros()
        Get
            Return bStavki
        End Get
        Set(ByVal Value As StrKonfAzurTros())
            Dim mIndex As Integer
            Dim ubStavki As Integer

            If Value Is Nothing Then
                ' Setting Nothing clears the list without calling ObrabCepnat.
                bStavki = Nothing
            Else
                ubStavki = UBound(Value)
                Dim temp(ubStavki) As StrKonfAzurTros
                ' Copying into temp first means later edits to the caller's array elements do not
                ' reach bStavki.
                System.Array.Copy(Value, temp, ubStavki + 1)
                ' When the length changes, bStavki is reallocated with empty rows. For example,
                ' going from 3 rows to 5 calls ObrabCepnat once here, then again for each new row
                ' that differs from an empty one.
                If bStavki Is Nothing OrElse temp.Length <> bStavki.Length Then
                    If bStavki IsNot Nothing Then ObrabCepnat(True)
                    ReDim bStavki(ubStavki)
                End If

                For mIndex = 0 To ubStavki
                    ' Structure Equals compares field by field, so unchanged rows are neither
                    ' rewritten nor flagged.
                    If Not temp(mIndex).Equals(bStavki(mIndex)) Then
                        bStavki(mIndex) = temp(mIndex)
                        ObrabCepnat(True)
                    End If
                Next
            End If
        End Set
    End Property

End Class
