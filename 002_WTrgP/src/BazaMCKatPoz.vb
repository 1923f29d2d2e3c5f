''' <summary>
''' Holds one record keyed by an integer code, with full and short names, a type, an allowed
''' character value and a numeric from/to range, and maps it to stored procedures. The insert and
''' update builders share ParamOpst and differ only in procedure name, while delete sends the key
''' alone. Smesti copies a data-reader row into the fields. The string setters trim their input and
''' call ObrabCepnat(True) only when the value changes. DrugoReset and DodatnoRaise both raise
''' DodeliOdObj so listeners can reread the fields.
''' </summary>
Public Class BazaMCKatPoz
    Inherits BazaOpstObj
    Public Event DodeliOdObj()

#Region " Bazni Properties "
    ''' <summary>
    ''' Integer key, read-only from outside; it is filled only by SmestiKluc, Smesti or KlucReset.
    ''' </summary>
    Private bSif_MCPozicija As Integer
    Private bImeMCPozicija As String
    Private bSkrImeMCPozicija As String
    Private bTip As String
    Private bDozvVredC As String
    ''' <summary>
    ''' Lower and upper bounds of the allowed numeric range; their setters store any value without
    ''' comparing it and without calling ObrabCepnat.
    ''' </summary>
    Private bDozvVredNOd As Decimal
    Private bDozvVredNDo As Decimal
#End Region

    Public Overrides Function InternoIme() As String
        Return "MCKatPozicija"
    End Function

    ''' <summary>
    ''' Clears only the key; the other fields are handled by DrugoReset.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSif_MCPozicija = 0
    End Sub
    ''' <summary>
    ''' The key arrives as text and is converted with Konv.ObjVoInt before it is stored.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSif_MCPozicija = Konv.ObjVoInt(Sifra)
    End Sub

    ''' <summary>
    ''' Empties every non-key field and zeroes both bounds, then raises DodeliOdObj so bound
    ''' controls show the blank values.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bImeMCPozicija = ""
        bSkrImeMCPozicija = ""
        bTip = ""
        bDozvVredC = ""
        bDozvVredNOd = 0D
        bDozvVredNDo = 0D
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Insert and update send the same seven parameters, key included, so the key must be set
    ''' before saving.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajMCKatPoz"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_IzmeniMCKatPoz"
            ParamOpst(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Delete needs only the key, so the parameter list is cleared and rebuilt with that one value.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiMCKatPoz"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_MCPozicija", bSif_MCPozicija))
        End With
    End Sub

    ''' <summary>
    ''' Clearing first matters because the same command object may be reused; without it, earlier
    ''' parameters would remain beside the new ones.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_MCPozicija", bSif_MCPozicija))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeMCPozicija", bImeMCPozicija))
            .Parameters.Add(New SqlClient.SqlParameter("@SkrImeMCPozicija", bSkrImeMCPozicija))
            .Parameters.Add(New SqlClient.SqlParameter("@Tip", bTip))
            .Parameters.Add(New SqlClient.SqlParameter("@DozvVredC", bDozvVredC))
            .Parameters.Add(New SqlClient.SqlParameter("@DozvVredNOd", bDozvVredNOd))
            .Parameters.Add(New SqlClient.SqlParameter("@DozvVredNDo", bDozvVredNDo))
        End With
    End Sub

    ''' <summary>
    ''' Returns False with "Nedefiniran" while the object state is undefined; otherwise the result
    ''' depends only on whether the passed NasaGreska already holds a message.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim Dali As Boolean = False
        Dim sPedic As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim sKraj As String = modPrv.resTek.GetStrRob("pole")
        Dim sVnes As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        'Proverka na klucot
        If NasaGreska.Poraka <> "" Then
            Return False
        End If
        Return True

    End Function

    ''' <summary>
    ''' DaliSifra decides whether the key column is read; with False the current key is kept and
    ''' only the detail columns are loaded. An exception is shown in a message box, and fields
    ''' assigned before it keep their new values.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            With sqlRead
                If DaliSifra Then
                    bSif_MCPozicija = Konv.ObjVoInt(.Item("Sif_MCPozicija"))
                End If

                ' Convert.ToString turns a DBNull column into an empty string, so text fields
                ' never hold Nothing after a load.
                bImeMCPozicija = Convert.ToString(.Item("ImeMCPozicija"))
                bSkrImeMCPozicija = Convert.ToString(.Item("SkrImeMCPozicija"))
                bTip = Convert.ToString(.Item("Tip"))
                bDozvVredC = Convert.ToString(.Item("DozvVredC"))
                bDozvVredNOd = Konv.ObjVoDec(.Item("DozvVredNOd"))
                bDozvVredNDo = Konv.ObjVoDec(.Item("DozvVredNDo"))
            End With
        Catch ex As Exception
            MsgBox("Smesti: " & ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The load uses the key passed in as text, not the bSif_MCPozicija field, so it can fetch a
    ''' row for a key this object does not hold yet.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSif_MCKatPozicija As String)
        With MojCmd
            .CommandText = "sp_PodigniMCKatPoz"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_MCPozicija", pSif_MCKatPozicija))
        End With
    End Sub

#Region " Propetry function "
    Public ReadOnly Property Sif_MCPozicija() As Integer
        Get
            Return bSif_MCPozicija
        End Get
    End Property
    Public Property ImeMCPozicija() As String
        Get
            Return bImeMCPozicija
        End Get
        Set(ByVal Value As String)
            ' Trimming before the comparison means " Abc " against a stored "Abc" counts as no
            ' change and does not call ObrabCepnat.
            Dim Nvar As String = Trim(Value)

            If Nvar <> bImeMCPozicija Then
                bImeMCPozicija = Nvar
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property SkrImeMCPozicija() As String
        Get
            Return bSkrImeMCPozicija
        End Get
        Set(ByVal Value As String)
            Dim Nvar As String = Trim(Value)

            If Nvar <> bSkrImeMCPozicija Then
                bSkrImeMCPozicija = Nvar
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Tip() As String
        Get
            Return bTip
        End Get
        Set(ByVal Value As String)
            Dim Nvar As String = Trim(Value)

            If Nvar <> bTip Then
                bTip = Nvar
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property DozvVredC() As String
        Get
            Return bDozvVredC
        End Get
        Set(ByVal Value As String)
            Dim Nvar As String = Trim(Value)

            If Nvar <> bDozvVredC Then
                bDozvVredC = Nvar
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property DozvVredNOd() As Decimal
        Get
            Return bDozvVredNOd
        End Get
        Set(ByVal Value As Decimal)
            bDozvVredNOd = Value
        End Set
    End Property
    Public Property DozvVredNDo() As Decimal
        Get
            Return bDozvVredNDo
        End Get
        Set(ByVal Value As Decimal)
            bDozvVredNDo = Value
        End Set
    End Property
#End Region

End Class
