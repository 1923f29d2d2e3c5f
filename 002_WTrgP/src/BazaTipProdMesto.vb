''' <summary>
''' Holds one row of the TipProdM table, an integer key and a trimmed name, and gives the base class
''' the stored-procedure commands and parameters it runs to insert, update, delete and load that
''' row. Insert and update share ParamOpst and differ only in procedure name. Delete and load go
''' through generic procedures that take the key plus a table name. Smesti copies a reader row into
''' the fields. VoRed is the check before saving, and it rejects only an undefined object or an
''' empty name.
''' </summary>
Public Class BazaTipProdMesto

    Inherits BazaOpstObj

    Public Event DodeliOdObj()

    ''' <summary>
    ''' Integer key; KlucReset sets it back to 0, and it can only be changed through SmestiKluc or
    ''' by loading.
    ''' </summary>
    Private bSif_TipProdM As Integer

    Private bImeTipProdM As String

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Sub KlucReset()
        bSif_TipProdM = 0
    End Sub

    Public Overrides Function InternoIme() As String
        Return "TipProdM"
    End Function

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSif_TipProdM = TxtVoInt(Sifra)
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
        bSif_TipProdM = Sifra
    End Sub

    ''' <summary>
    ''' Clears only the name and leaves the key as it is, then raises DodeliOdObj so that handlers
    ''' see the cleared value.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bImeTipProdM = ""
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajTipProdMesto"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniTipProdM"
            ParamOpst(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Clears the parameter list first, so a reused command carries only these two values; insert
    ''' and update both send the key alongside the name.
    ''' </summary>
    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sif_TipProdM", bSif_TipProdM))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeTipProdM", bImeTipProdM))

        End With
    End Sub

    ''' <summary>
    ''' Deletes through a generic procedure that identifies the row by the key value and the table
    ''' name "TipProdM".
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bSif_TipProdM))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "TipProdM"))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim sNeIsp, sPoleP, sGrPole, sPoraka As String

        sNeIsp = resTek.GetStrRob("nevneseno") : sPoleP = resTek.GetStrRob("pole")

        sGrPole = ""

        ' An undefined object fails at once with the fixed message "Nedefiniran", before the name
        ' is checked.
        If Me.eSostojba = SostDataObj.Nedefiniran Then NasaGreska.Poraka = "Nedefiniran" : Return False

        ' Only the name is required; the error message joins three resource strings, for example
        ' "not entered" + "field" + the name label.
        If bImeTipProdM = "" Then sGrPole = resTek.GetStrRob("m-ImeNal")

        If (sGrPole <> "") Then NasaGreska.Poraka = sNeIsp + sPoleP + sGrPole : Return False

        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                bSif_TipProdM = CInt(sqlRead("Sif_TipProdM"))
            End If
            ' The name is trimmed on load, like in the setter, so that a loaded value compares
            ' equal to the same text typed with surrounding spaces.
            bImeTipProdM = CStr(sqlRead("ImeTipProdM")).Trim
        Catch ex As Exception
            ' Shows the error and then rethrows it, so the caller still sees the failed load.
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
            Throw
        End Try
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSif_TipProdM As String)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSif_TipProdM))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "TipProdMesto"))
        End With
    End Sub


    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSif_TipProdM As Integer)
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSif_TipProdM))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "TipProdMesto"))
        End With
    End Sub

    Public ReadOnly Property Sif_TipProdM() As Integer
        Get
            Return bSif_TipProdM
        End Get
    End Property

    Public Property ImeTipProdM() As String
        Get
            Return bImeTipProdM
        End Get
        Set(ByVal Value As String)
            ' The value is trimmed before comparing, so assigning " Kasa " when the name is
            ' already "Kasa" changes nothing and does not call ObrabCepnat.
            Dim Vlez As String = Trim(Value)

            If (Vlez <> bImeTipProdM) Then
                bImeTipProdM = Vlez
                ObrabCepnat(True)
            End If
        End Set
    End Property

End Class
