''' <summary>
''' Holds one list entry keyed by a pair of values, a text position code plus an integer list
''' number, with names, an order number and an active flag. ParamKluc clears the command and adds
''' the two key parameters, and ParamOpst appends the four others afterwards, so insert and update
''' call them in that order. Setting either key property reloads the record through SebePodigni once
''' both parts are filled. Every public or self load raises DodeliOdObj afterwards.
''' </summary>
Public Class BazaMCLista
    Inherits BazaOpstObj
    Public Event DodeliOdObj()

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

#Region " Bazni Properties "
    ''' <summary>
    ''' Integer half of the composite key; 0 counts as unset in KompletenKluc.
    ''' </summary>
    Private bBr_MCLista As Integer
    Private bRbr As Integer
    ''' <summary>
    ''' Text half of the key; an empty string counts as unset.
    ''' </summary>
    Private bSif_MCPozicija As String
    Private bImeMCLista As String
    Private bSkrImeMCLista As String
    Private bAktiven As String
#End Region

    ''' <summary>
    ''' Clears the non-key fields, including the order number, then notifies listeners through
    ''' DodeliOdObj.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bImeMCLista = ""
        bSkrImeMCLista = ""
        bAktiven = ""
        bRbr = 0
        RaiseEvent DodeliOdObj()
    End Sub
    Public Overrides Function InternoIme() As String
        Return "MCLista"
    End Function

    ''' <summary>
    ''' Clearing both key parts makes KompletenKluc return False until both are set again.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSif_MCPozicija = ""
        bBr_MCLista = 0
    End Sub
    ''' <summary>
    ''' Appends parameters without clearing, so it must follow ParamKluc, which empties the
    ''' collection and adds the key.
    ''' </summary>
    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@ImeMCLista", bImeMCLista))
            .Parameters.Add(New SqlClient.SqlParameter("@SkrImeMCLista", bSkrImeMCLista))
            .Parameters.Add(New SqlClient.SqlParameter("@Rbr", bRbr))
            .Parameters.Add(New SqlClient.SqlParameter("@Aktiven", bAktiven))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiMCLista"
            ParamKluc(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_IzmeniMCLista"
            ParamKluc(MojCmd)
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajMCLista"
            ParamKluc(MojCmd)
            ParamOpst(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' The SebePodigni flag is not consulted; every load sends the key held in the fields.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniMCLista"
            ParamKluc(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Only the undefined state is rejected; key completeness is not checked here.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim Dali As Boolean = False
        Dim sPedic As String = modPrv.resTek.GetString("nevneseno")
        Dim sKraj As String = modPrv.resTek.GetString("pole")
        Dim sVnes As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        Return True

    End Function
    ''' <summary>
    ''' DaliSifra controls whether the two key columns are read from the row or the current key is
    ''' kept.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Dim IntTemp As Integer = -1
        Try
            With sqlRead
                If DaliSifra Then
                    bBr_MCLista = Konv.ObjVoInt(.Item("Br_MCLista"))
                    bSif_MCPozicija = Konv.ObjVoStr(.Item("Sif_MCPozicija"))
                End If

                bImeMCLista = Convert.ToString(.Item("ImeMCLista"))
                bSkrImeMCLista = Konv.ObjVoStr(.Item("SkrImeMCLista"))
                ' Konv.ObjVoInt handles the order column; an exception from any column is caught
                ' below and shown in a message box.
                bRbr = Konv.ObjVoInt(.Item("Rbr"))
                bAktiven = Konv.ObjVoStr(.Item("Aktiven"))

            End With

        Catch ex As Exception

            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)

        End Try
    End Sub

    ''' <summary>
    ''' Clears any earlier parameters, then adds the text code and the list number in that order.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_MCPozicija", bSif_MCPozicija))
            .Parameters.Add(New SqlClient.SqlParameter("@Br_MCLista", bBr_MCLista))
        End With
    End Sub

    ''' <summary>
    ''' GledajBroj is ignored. Example: Br_MCLista = 5 with Sif_MCPozicija = "" gives False, and
    ''' only both set gives True.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If (bBr_MCLista = 0 OrElse bSif_MCPozicija = "") Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Calls the base Podigni overload with False first and raises DodeliOdObj afterwards, whether
    ''' or not the load succeeded.
    ''' </summary>
    Public Overloads Function Podigni(ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        Dim Vratena As Boolean = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
        Return Vratena
    End Function
    ''' <summary>
    ''' Self-load used by the key setters: passes True and PostoiNepostoi, then raises DodeliOdObj;
    ''' the setters discard the returned result.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        Dim Vratena As Boolean = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
        Return Vratena
    End Function


#Region " Propetry function "


    Public Property Br_MCLista() As Integer
        Get
            Return bBr_MCLista
        End Get
        Set(ByVal Value As Integer)
            ' The field is assigned before the check so KompletenKluc sees the new value. Example:
            ' Sif_MCPozicija = "A1" with Br_MCLista = 0 does not load, and then setting Br_MCLista
            ' = 3 triggers SebePodigni.
            bBr_MCLista = Value
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property
    Public Property Sif_MCPozicija() As String
        Get
            Return bSif_MCPozicija
        End Get
        Set(ByVal Value As String)
            ' Unlike the name setters, this one neither trims nor compares, so each assignment
            ' that leaves the key complete reloads the record.
            bSif_MCPozicija = Value
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property ImeMCLista() As String
        Get
            Return bImeMCLista
        End Get
        Set(ByVal Value As String)
            Dim Nvar As String = Trim(Value)

            If Nvar <> bImeMCLista Then
                bImeMCLista = Nvar
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property SkrImeMCLista() As String
        Get
            Return bSkrImeMCLista
        End Get
        Set(ByVal Value As String)
            Dim Nvar As String = Trim(Value)

            If Nvar <> bSkrImeMCLista Then
                bSkrImeMCLista = Nvar
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Rbr() As Integer
        Get
            Return bRbr
        End Get
        Set(ByVal Value As Integer)
            ' The order number is stored without calling ObrabCepnat.
            bRbr = Value
        End Set
    End Property
    Public Property Aktiven() As String
        Get
            Return bAktiven
        End Get
        Set(ByVal Value As String)
            Dim Nvar As String = Trim(Value)

            If Nvar <> bAktiven Then
                bAktiven = Nvar
                ObrabCepnat(True)
            End If
        End Set
    End Property


#End Region

End Class
