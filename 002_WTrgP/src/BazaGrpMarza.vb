''' <summary>
''' Holds one margin group (key bGrupa_Marza, name bIme_GrpMarza) and a list of Marzi rows, each
''' pairing an org-group code with a Proc_Marza value, and persists it through the BazaOpstObj hooks
''' it overrides. The header commands from ParamNov, ParamIzm and ParamBrisi carry no parameters.
''' Rows are stored by DodatnoNov, replaced by DodatnoIzm as a delete followed by an insert, and
''' removed by DodatnoBrisi, always keyed by bGrupa_Marza. Loading reads the header via Smesti from
''' sp_PodigniGrpMarza and the rows via sp_Podigni_Polni_GrpMarza into SmestiMarzi. Assigning a new
''' key through Grupa_Marza reloads the object, and row or name changes are reported through
''' ObrabCepnat(True).
''' </summary>
Public Class BazaGrpMarza
    Inherits BazaOpstObj

#Region "Clenovi"
    Public Event DodeliOdObj()
    ''' <summary>
    ''' Group key and name; an empty key makes KompletenKluc return False.
    ''' </summary>
    Private bGrupa_Marza, bIme_GrpMarza As String
    ''' <summary>
    ''' Nothing means no margin rows.
    ''' </summary>
    Private sMarzi() As Marzi
    ''' <summary>
    ''' Holds the Sifra_Art passed to the Podigni overload.
    ''' </summary>
    Private pSifArt As String

#End Region
#Region "Sostojba"
    Public Overrides Function InternoIme() As String
        Return "GrpMarza"
    End Function
#End Region

#Region "Reset"

    Protected Overrides Sub KlucReset()
        bGrupa_Marza = ""
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bGrupa_Marza = Sifra
    End Sub
    ''' <summary>
    ''' Resets everything but the key and raises DodeliOdObj so bound listeners refresh.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bIme_GrpMarza = ""
        sMarzi = Nothing
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
#End Region
#Region "Snimi"

    ''' <summary>
    ''' Sends one sp_ZacuvajGrpMarza call per qualifying row, repeating the header key and name on
    ''' each. UBound of an empty array is -1, so an empty array writes nothing.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim nI As Integer
        If sMarzi Is Nothing = False Then
            With MojCmd
                .CommandType = CommandType.StoredProcedure
                For nI = 0 To UBound(sMarzi)
                    ' A row is stored only with a non-empty code and a margin above zero. Zero or
                    ' negative margins are dropped, so after DodatnoIzm they disappear from the
                    ' database. A Nothing code compares equal to "" and is skipped. The code is
                    ' not trimmed here, unlike BazaGrpGrpOrg.
                    If sMarzi(nI).Sif_GrOrg <> "" And sMarzi(nI).Proc_Marza > 0 Then
                        .CommandText = "sp_ZacuvajGrpMarza"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlClient.SqlParameter("@Grupa_Marza", bGrupa_Marza))
                        .Parameters.Add(New SqlClient.SqlParameter("@Ime_GrM", bIme_GrpMarza))
                        .Parameters.Add(New SqlClient.SqlParameter("@Sif_GrOrg", sMarzi(nI).Sif_GrOrg))
                        .Parameters.Add(New SqlClient.SqlParameter("@Proc_Marza", sMarzi(nI).Proc_Marza))
                        .ExecuteNonQuery()

                    End If
                Next
            End With
        End If
        Return True
    End Function

    ''' <summary>
    ''' The delete must run before the insert so that the saved rows are exactly the current sMarzi
    ''' rows that pass the filter.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function

    ''' <summary>
    ''' Removes all margin rows of the current key in one call.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_BrisiGrpMarza"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Grupa_Marza", bGrupa_Marza))
            .ExecuteNonQuery()
        End With

        Return True
    End Function

#End Region
#Region "Podigni"

    ''' <summary>
    ''' Uses the separate procedure sp_Podigni_Polni_GrpMarza for the rows, not the header load
    ''' procedure, and overwrites sMarzi with its result.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
        Dim MojCmd As New SqlClient.SqlCommand, sqlRead As SqlClient.SqlDataReader

        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_Podigni_Polni_GrpMarza"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Grupa_Marza", bGrupa_Marza))
        End With

        sqlRead = MojCmd.ExecuteReader

        SmestiMarzi(sqlRead)

        sqlRead.Close()

    End Sub
    ''' <summary>
    ''' Prepares the header load command on cn; the base class is expected to execute it and pass
    ''' the reader to Smesti.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniGrpMarza"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Grupa_Marza", bGrupa_Marza))
        End With

    End Sub
#End Region
#Region "Posebni Funkcionalnosti"
    Private Sub ParamZaednicki(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd

        End With
    End Sub
#End Region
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
    ''' Header save runs SP_ZacuvajNisto with no parameters, so only the Dodatno methods store real
    ''' data.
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
            ParamZaednicki(MojCmd)
            .CommandText = "SP_ZacuvajNisto"
            .Parameters.Clear()

        End With
    End Sub
#End Region
#Region "Samouproven"

    ''' <summary>
    ''' Fails first on an undefined state, then on an empty key, then on an empty name, and puts a
    ''' resource-based message into NasaGreska.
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

        If bGrupa_Marza = "" Then
            NasaGreska.Poraka = resTek.GetStrRob("neokpole") & " " & resTek.GetStrRob("m-grpmarza")
            Return False
        Else
            If bIme_GrpMarza = "" Then
                NasaGreska.Poraka = resTek.GetStrRob("neokpole") & " " & resTek.GetStrRob("m-imemarza")
                Return False
            End If
        End If


        If ImaGreska <> "" Then
            NasaGreska.Poraka = Nevneseno & sPole & ImaGreska
            Return False
        End If

        Return True
    End Function
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bGrupa_Marza = "" Then
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Stores Sifra_Art in pSifArt before loading by the key already held.
    ''' </summary>
    Public Overloads Function Podigni(ByVal Sifra_Art As String, ByVal DrNepotrebno As String, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        Dim bSezdadi As Boolean
        pSifArt = Sifra_Art
        bSezdadi = Podigni(False, OpcPostoi, NasaGreska)
        Return bSezdadi
    End Function
    ''' <summary>
    ''' Called from the Grupa_Marza setter; the error detail is discarded and only success is
    ''' returned.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim bSezdadi As Boolean
        Dim FalsNas As Greski
        bSezdadi = Podigni(True, PodigniOpcii.PostoiNepostoi, FalsNas)

        Return bSezdadi
    End Function

    ''' <summary>
    ''' Read errors are shown in a message box and swallowed, so the caller still sees a normal
    ''' return.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra = True Then
                bGrupa_Marza = Convert.ToString(sqlRead("Grupa_Marza")).Trim
            End If
            bIme_GrpMarza = Convert.ToString(sqlRead("Ime_GrM")).Trim

        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Starts with 51 slots and grows by 50 when full, then trims to the rows read. Example: 52
    ''' rows grow once at index 51 to 101 slots, then trim to 52. No rows give Nothing.
    ''' </summary>
    Private Sub SmestiMarzi(ByVal sqlReadMar As SqlClient.SqlDataReader)
        Dim nI As Integer = -1
        ReDim sMarzi(50)
        While sqlReadMar.Read
            nI += 1
            If nI > UBound(sMarzi) Then ReDim Preserve sMarzi(nI + 50)
            sMarzi(nI).Sif_GrOrg = Convert.ToString(sqlReadMar("Sif_GrOrg"))
            sMarzi(nI).Ime_GrOrg = Convert.ToString(sqlReadMar("Ime_GrOrg"))
            sMarzi(nI).Proc_Marza = Konv.ObjVoDec(sqlReadMar("Proc_Marza"))
        End While
        If nI < 0 Then
            sMarzi = Nothing
        Else
            ReDim Preserve sMarzi(nI)
        End If

    End Sub

#End Region

#Region "Properties"
    Property Grupa_Marza() As String
        Get
            Return bGrupa_Marza
        End Get
        Set(ByVal Value As String)
            ' No trimming here, so " A" and "A" count as different keys and each triggers a
            ' reload.
            If Value = bGrupa_Marza Then Exit Property

            bGrupa_Marza = Value

            ' A Nothing value equals "" in VB comparison, so KompletenKluc treats it as incomplete
            ' and no reload happens.
            If KompletenKluc(True) = True Then
                SebePodigni()
            End If
        End Set
    End Property

    Property Ime_GrpMarza() As String
        Get
            Return bIme_GrpMarza
        End Get
        Set(ByVal Value As String)
            If Value = bIme_GrpMarza Then Exit Property

            bIme_GrpMarza = Value
            ObrabCepnat(True)
        End Set
    End Property

    Property StavkiMarzi() As Marzi()
        Get
            Return sMarzi
        End Get
        Set(ByVal Value As Marzi())
            If Value Is Nothing Then
                sMarzi = Nothing
                Exit Property
            End If
            Dim nI As Integer, nIst As Integer
            nIst = UBound(Value)
            ' The input is first copied into sNov, so later edits to the caller's array do not
            ' leak into this object.
            Dim sNov(nIst) As Marzi
            Array.Copy(Value, sNov, nIst + 1)  '0 to nIst
            ' A length change reallocates sMarzi to default rows, so every non-default incoming
            ' row then counts as changed.
            If sMarzi Is Nothing OrElse sNov.Length <> sMarzi.Length Then ReDim sMarzi(nIst)
            For nI = 0 To nIst
                ' ValueType.Equals compares all three fields. ObrabCepnat(True) runs once per
                ' differing position, which can mean several calls per assignment.
                If Not sNov(nI).Equals(sMarzi(nI)) Then
                    sMarzi(nI) = sNov(nI)
                    ObrabCepnat(True)
                End If

            Next
        End Set
    End Property

#End Region
#Region "Slozeni Tipovi"
    ''' <summary>
    ''' One margin row per org-group code; Ime_GrOrg is filled on load but not sent by DodatnoNov.
    ''' </summary>
    Structure Marzi
        Dim Sif_GrOrg, Ime_GrOrg As String
        Dim Proc_Marza As Decimal
    End Structure

#End Region

End Class
