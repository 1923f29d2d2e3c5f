''' <summary>
''' Holds one group record (key bGrupa_GrOrg, name bIme_GrupaGrOrg) together with its ordered list
''' of GrupiOrg rows, and persists it through the BazaOpstObj hooks it overrides. The header save
''' and delete commands from ParamNov, ParamIzm and ParamBrisi carry no parameters. All real writes
''' happen in DodatnoNov, DodatnoIzm and DodatnoBrisi, where every item row also carries the group
''' key and name. Loading fills the header through Smesti and the rows through PodigniDodatno and
''' SmestiGrupaGrOrg. Setting Grupa_GrOrg to a new non-empty key reloads the whole object through
''' SebePodigni.
''' </summary>
Public Class BazaGrpGrpOrg
    Inherits BazaOpstObj
#Region "Clenovi"
    Public Event DodeliOdObj()
    ''' <summary>
    ''' Group key and name; an empty key means the object has no usable key (see KompletenKluc).
    ''' </summary>
    Private bGrupa_GrOrg, bIme_GrupaGrOrg As String
    ''' <summary>
    ''' Nothing means no item rows; a loaded array is trimmed to exactly the rows read.
    ''' </summary>
    Private sGrupiOrg() As GrupiOrg
    ''' <summary>
    ''' One item row; only Sif_GrOrg and RbrGrOrg are sent on save, and Ime_GrOrg is filled only on
    ''' load.
    ''' </summary>
    Structure GrupiOrg
        Dim Sif_GrOrg, Ime_GrOrg As String
        Dim RbrGrOrg As Integer
    End Structure

#End Region
#Region "Sostojba"
    Public Overrides Function InternoIme() As String
        Return "GrpGrpOrg"
    End Function
#End Region

#Region "Reset"

    Protected Overrides Sub KlucReset()
        bGrupa_GrOrg = ""
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bGrupa_GrOrg = Sifra
    End Sub
    ''' <summary>
    ''' Clears everything except the key, then raises DodeliOdObj so listeners re-read the now empty
    ''' fields.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bIme_GrupaGrOrg = ""
        sGrupiOrg = Nothing
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
#End Region
#Region "Snimi"

    ''' <summary>
    ''' Writes one sp_ZacuvajGrpGrpOrg call per item row, repeating the header key and name on each.
    ''' It returns True without touching the database when there are no rows.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim nI, nIst, nBroj As Integer
        If sGrupiOrg Is Nothing Then Return True

        nIst = sGrupiOrg.Length

        With MojCmd
            .CommandType = CommandType.StoredProcedure
            For nI = 0 To nIst - 1
                ' Rows whose code is empty or only spaces are skipped, so a half-filled grid row
                ' is never stored.
                If Trim(sGrupiOrg(nI).Sif_GrOrg) <> "" Then
                    nBroj += 1
                    .CommandText = "sp_ZacuvajGrpGrpOrg"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Grupa_GrOrg", bGrupa_GrOrg))
                    .Parameters.Add(New SqlClient.SqlParameter("@Ime_GrupaGrOrg", bIme_GrupaGrOrg))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", sGrupiOrg(nI).Sif_GrOrg))
                    .Parameters.Add(New SqlClient.SqlParameter("@RbrGrOrg", sGrupiOrg(nI).RbrGrOrg))
                    .ExecuteNonQuery()

                End If
            Next
        End With
        Return True
    End Function

    ''' <summary>
    ''' Replaces the item rows by deleting them all and inserting the current ones. Reversing the
    ''' order would delete the fresh rows; dropping the delete would leave stale ones.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function

    ''' <summary>
    ''' Removes every item row for the current key with a single call.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_BrisiGrpGrpOrg"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Grupa_GrOrg", bGrupa_GrOrg))
            .ExecuteNonQuery()
        End With

        Return True
    End Function

#End Region
#Region "Podigni"

    ''' <summary>
    ''' Runs on the connection it is given and replaces sGrupiOrg with whatever the procedure
    ''' returns for the current key.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
        Dim MojCmd As New SqlClient.SqlCommand, sqlRead As SqlClient.SqlDataReader

        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniGrpGrpOrg"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Grupa_GrOrg", bGrupa_GrOrg))
        End With

        sqlRead = MojCmd.ExecuteReader

        SmestiGrupaGrOrg(sqlRead)

        sqlRead.Close()

    End Sub
    ''' <summary>
    ''' Prepares, but does not execute, the same load procedure on the field cn, keyed by
    ''' bGrupa_GrOrg.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniGrpGrpOrg"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Grupa_GrOrg", bGrupa_GrOrg))
        End With

    End Sub
#End Region
#Region "SpInosno"
#Region "Parameter Novi"
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        ParamOpst(MojCmd)
    End Sub
#End Region
#Region "Parameter Izmeni"
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)

        ParamOpst(MojCmd)
    End Sub
    ''' <summary>
    ''' Points the header save at SP_ZacuvajNisto with no parameters and leaves CommandType as it
    ''' was already set.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            .Parameters.Clear()
        End With
    End Sub
#End Region
#Region "Parameters Brisi"
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "SP_ZacuvajNisto"
            .Parameters.Clear()
        End With
    End Sub
#End Region
#End Region
#Region "Samouproven"

    ''' <summary>
    ''' Checks in order: an undefined state, then an empty key, then an empty name. It returns False
    ''' with a resource-based message in NasaGreska on the first failure.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim ImaGreska As String
        Dim Nevneseno As String
        Dim sPole As String

        Nevneseno = resTek.GetStrRob("nevneseno")
        sPole = resTek.GetStrRob("pole")

        ImaGreska = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If bGrupa_GrOrg = "" Then
            NasaGreska.Poraka = resTek.GetStrRob("neokpole") & " " & resTek.GetStrRob("m-grpgrporg")
            Return False
        Else
            If bIme_GrupaGrOrg = "" Then
                NasaGreska.Poraka = resTek.GetStrRob("neokpole") & " " & resTek.GetStrRob("Ime")
                Return False
            End If
        End If


        If ImaGreska <> "" Then
            NasaGreska.Poraka = Nevneseno & sPole & ImaGreska
            Return False
        End If

        Return True
    End Function
    ''' <summary>
    ''' The result depends only on whether the key is empty; GledajBroj does not affect it.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bGrupa_GrOrg = "" Then
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Loads by the key already held in bGrupa_GrOrg through the base Podigni with False.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Sifra_Art As String, ByVal DrNepotrebno As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        Dim bSezdadi As Boolean
        bSezdadi = Podigni(False, OpcPostoi, NasaGreska)
        Return bSezdadi
    End Function
    ''' <summary>
    ''' Reload triggered by the key setter; any error detail in FalsNas is discarded and only the
    ''' Boolean is returned.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim bSezdadi As Boolean
        Dim FalsNas As Greski
        bSezdadi = Podigni(True, PodigniOpcii.PostoiNepostoi, FalsNas)

        Return bSezdadi
    End Function

    ''' <summary>
    ''' DaliSifra decides whether the key column is also read. Any read error is shown in a message
    ''' box and not rethrown, which leaves fields partly updated.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra = True Then
                bGrupa_GrOrg = Konv.ObjVoStr(sqlRead("Grupa_GrOrg")).Trim
            End If
            bIme_GrupaGrOrg = Convert.ToString(sqlRead("Ime_GrupaGrOrg")).Trim

        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Starts with 501 slots and grows by 500 when full, then trims to the row count. Example: 600
    ''' rows trigger one growth at index 501 to 1001 slots, then a trim to 600. Zero rows give
    ''' Nothing.
    ''' </summary>
    Private Sub SmestiGrupaGrOrg(ByVal sqlReadMar As SqlClient.SqlDataReader)
        Dim nI As Integer = -1
        ReDim sGrupiOrg(500)
        While sqlReadMar.Read
            nI += 1
            If nI > UBound(sGrupiOrg) Then ReDim Preserve sGrupiOrg(nI + 500)
            sGrupiOrg(nI).Sif_GrOrg = Convert.ToString(sqlReadMar("Sif_GrOrg"))
            sGrupiOrg(nI).Ime_GrOrg = Convert.ToString(sqlReadMar("Ime_GrOrg"))
            sGrupiOrg(nI).RbrGrOrg = Konv.ObjVoInt(sqlReadMar("RbrGrOrg"))
        End While
        If nI < 0 Then
            sGrupiOrg = Nothing
        Else
            ReDim Preserve sGrupiOrg(nI)
        End If

    End Sub

#End Region

#Region "Properties"
    Property Grupa_GrOrg() As String
        Get
            Return bGrupa_GrOrg
        End Get
        Set(ByVal Value As String)
            ' The trimmed value is compared, so " A " equals a stored "A" and triggers no reload.
            ' Value must not be Nothing, or .Trim throws.
            If Value.Trim = bGrupa_GrOrg Then Exit Property

            bGrupa_GrOrg = Value.Trim

            ' Only a non-empty key reloads, so clearing the key keeps the old name and rows in
            ' memory.
            If KompletenKluc(True) = True Then
                SebePodigni()
            End If
        End Set
    End Property

    Property Ime_GrupaGrOrg() As String
        Get
            Return bIme_GrupaGrOrg
        End Get
        Set(ByVal Value As String)
            If Value = bIme_GrupaGrOrg Then Exit Property

            bIme_GrupaGrOrg = Value
            ' ObrabCepnat(True) runs only when the name actually changed, because equal values
            ' exit above.
            ObrabCepnat(True)
        End Set
    End Property

    Property StavkiGrOrg() As GrupiOrg()
        Get
            ' Returns the internal array itself, so a caller editing its elements changes this
            ' object directly.
            Return sGrupiOrg
        End Get
        Set(ByVal Value As GrupiOrg())
            If Value Is Nothing Then
                sGrupiOrg = Nothing
                Exit Property
            End If

            Dim nI, nIst As Integer

            nIst = UBound(Value)
            ' The storage is reallocated only when the lengths differ, then every element is
            ' overwritten with a copy of the incoming struct.
            If sGrupiOrg Is Nothing OrElse UBound(Value) <> UBound(sGrupiOrg) Then
                ReDim sGrupiOrg(nIst)
            End If

            For nI = 0 To nIst
                sGrupiOrg(nI) = Value(nI)
            Next
        End Set
    End Property
#End Region


End Class
