''' <summary>
''' Represents one collective brand record and supplies the brand-specific pieces that the
''' BazaOpstObj base class calls: key storage, SQL command setup for insert, update, delete and
''' load, row-to-field mapping and validation. The same table name, "DrgPodel1", is returned by
''' InternoIme and passed to the generic load and delete procedures. Rows read back use the columns
''' Sifra_Drg1 and Ima_drg1. The code and name live only in bSifra_Brand and bImeBrand, which every
''' parameter builder reads. DodeliOdObj is raised after a reset and from DodatnoRaise so that
''' listeners can refresh.
''' </summary>
Public Class BazaZbBrand : Inherits BazaOpstObj

    Public Delegate Sub DodeliOdObjEventHandler()
    Public Event DodeliOdObj As DodeliOdObjEventHandler

    Private bSifra_Brand As Integer
    Private bImeBrand As String

    Public Overrides Function InternoIme() As String
        Return "DrgPodel1"
    End Function

    Protected Overrides Sub KlucReset()
        ' Assigning Nothing to an Integer stores 0, so a reset key reads as 0.
        bSifra_Brand = Nothing
    End Sub

    ''' <summary>
    ''' This overload relies on implicit String-to-Integer conversion, so the text must hold a whole
    ''' number or the assignment throws.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Brand = Sifra
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
        bSifra_Brand = Sifra
    End Sub

    Public Overrides Sub DrugoReset()
        ' Only the name is cleared here; the key is reset separately through KlucReset.
        bImeBrand = ""
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajZbirenBrand"

            ' Insert and update differ only in the procedure name; both then share ParamOpst for
            ' the same two parameters.
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniZbirenBrand"

            ParamOpst(MojCmd)
        End With
    End Sub

    Private Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            ' Clearing first stops a reused command from carrying parameters over from an earlier
            ' call.
            .Parameters.Clear()

            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_ZBrand", bSifra_Brand))
            .Parameters.Add(New SqlClient.SqlParameter("@Ime_Brand", bImeBrand))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"

            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bSifra_Brand))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "DrgPodel1"))
        End With
    End Sub

    ''' <summary>
    ''' Only the undefined state and an empty name are checked, so any non-empty name passes.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        Dim poraka As String
        Dim pomosna As String = resTek.GetStrRob("nevneseno")
        Dim sTekPole As String = resTek.GetStrRob("pole")

        poraka = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If bImeBrand = "" Then
            poraka = resTek.GetStrRob("Ime")
        End If

        If poraka <> "" Then
            ' The message is assembled from two resource texts followed by the name of the missing
            ' field.
            NasaGreska.Poraka = pomosna & sTekPole & poraka
            Return False
        End If

        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, _
                                   ByVal DaliSifra As Boolean)
        Try
            ' The code column is read only when the caller asks for it, so a reload can keep the
            ' key already held.
            If DaliSifra = True Then bSifra_Brand = sqlRead("Sifra_Drg1")
            bImeBrand = CStr(sqlRead("Ime_drg1")).Trim
        Catch ex As Exception
            ' A read error is shown and swallowed, so the fields may be left partly filled.
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, _
                                         ByRef pSifra_Brand As String)
        ' A code that converts to zero or less is replaced by "9999" before lookup; for example
        ' "0" or "-3" becomes "9999". The parameter is ByRef, so the caller sees the replaced
        ' value.
        If Konv.TxtVoInt(pSifra_Brand) <= 0 Then pSifra_Brand = "9999"
        pSifra_Brand = pSifra_Brand.Trim

        With MojCmd
            .CommandText = "sp_PodigniMatic"

            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSifra_Brand))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "DrgPodel1"))
        End With
    End Sub

    Public ReadOnly Property Sifra_ZBrand() As Integer
        Get
            Return bSifra_Brand
        End Get
    End Property

    Public Property ImeBrend() As String
        Get
            Return bImeBrand
        End Get
        Set(ByVal Value As String)
            ' Compared after trimming, so setting " X " when the name is already "X" changes
            ' nothing and does not call ObrabCepnat.
            Dim IzmenetoIme As String = Trim(Value)
            If IzmenetoIme <> bImeBrand Then
                bImeBrand = IzmenetoIme
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Loads an existing record into a throwaway instance and returns its trimmed name, or an empty
    ''' string when the load fails.
    ''' </summary>
    Public Shared Function ImeDaj(ByVal wSifZbBrand As String) As String
        Dim bZbrBrand As New BazaZbBrand
        Dim wGr As Greski
        If bZbrBrand.Podigni(wSifZbBrand, PodigniOpcii.Postoecki, wGr) Then
            Return bZbrBrand.ImeBrend.Trim
        End If
        Return ""
    End Function
End Class
