' Holds one brand row, stored under the table name "DrgPodel". The row has an integer key, a name,
' an optional group code and two decimal amounts kept as text. ParamOpst turns the text fields
' into typed parameters for insert and update. Smesti reads them back, mapping nulls to empty
' strings, and when ImeTugaSifra is set it also reads the group's name into tImeZbBrand. The
' property setters report edits through ObrabCepnat(True). ImeDaj is a shared helper that loads a
' brand by key into a throwaway instance and returns its name.
Option Explicit On
Option Strict On

Imports system.data.sqlClient

Public Class BazaBrand
    Inherits BazaOpstObj

    Public Event DodeliOdObj()

    ''' <summary>
    ''' Read from TekParam.KojaFirma and trimmed once, when the instance is created.
    ''' </summary>
    Private KojaFirma As String = TekParam.KojaFirma.Trim

    Private bSifra_Brand As Integer
    Private bImeBrand As String
    Private bMinSuma As String
    Private bUces As String
    Private bSifZbBrand As String

    ''' <summary>
    ''' Name of the group brand, filled only by Smesti for display; ParamOpst never sends it.
    ''' </summary>
    Private tImeZbBrand As String

    Public Overrides Function InternoIme() As String
        InternoIme = "DrgPodel"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra_Brand = 0
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Brand = Convert.ToInt32(Sifra)
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
        bSifra_Brand = Sifra
    End Sub

    Public Overrides Sub DrugoReset()
        bImeBrand = ""
        bSifZbBrand = ""
        bMinSuma = ""
        bUces = ""
        ' tImeZbBrand is not cleared here; only PrazniTugiSifri empties it.
        RaiseEvent DodeliOdObj()
    End Sub

    Private Sub PrazniTugiSifri()
        tImeZbBrand = ""
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajBrand"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniBrand"
            ParamOpst(MojCmd)
        End With
    End Sub
    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Brand", bSifra_Brand))
            .Parameters.Add(New SqlClient.SqlParameter("@Ime_Brand", bImeBrand))
            ' IIf evaluates both arguments, so Konv.TxtVoInt runs even on an empty code; an empty
            ' code is sent as DBNull, so the column stays null.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_ZBrand", IIf(bSifZbBrand = "", DBNull.Value, Konv.TxtVoInt(bSifZbBrand))))
            ' The amounts are kept as text and are converted to decimals only here, through
            ' Konv.ObjVoDec.
            .Parameters.Add(New SqlClient.SqlParameter("@MinSuma", Konv.ObjVoDec(bMinSuma)))
            .Parameters.Add(New SqlClient.SqlParameter("@Uces", Konv.ObjVoDec(bUces)))
        End With
    End Sub
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bSifra_Brand))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "DrgPodel"))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim PorakaPole As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim PorakaZbor As String = modPrv.resTek.GetStrRob("pole")
        Dim Poraka As String = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            VoRed = False
            Exit Function
        End If
        If bImeBrand = "" Then
            Poraka = modPrv.resTek.GetStrRob("Ime")
        End If
        If Poraka <> "" Then
            NasaGreska.Poraka = PorakaPole + PorakaZbor + Poraka
            VoRed = False
            Exit Function
        End If
        VoRed = True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                ' Reading uses the table's column names (Sifra_Drg, Ime, Sifra_drg1), not the
                ' parameter names used when saving.
                bSifra_Brand = Convert.ToInt32(sqlRead("Sifra_Drg"))
            End If
            bImeBrand = Convert.ToString(sqlRead("Ime")).Trim
            ' A null group code becomes "", which ParamOpst turns back into DBNull on the next
            ' save, so nulls survive a load-and-save round trip.
            If Not (sqlRead("Sifra_drg1") Is DBNull.Value) Then
                bSifZbBrand = Convert.ToString(sqlRead("Sifra_drg1"))
            Else
                bSifZbBrand = ""
            End If
            If Not (sqlRead("MinSuma") Is DBNull.Value) Then
                bMinSuma = Konv.ObjVoStr(sqlRead("MinSuma"))
            Else
                bMinSuma = ""
            End If
            If Not (sqlRead("Uces") Is DBNull.Value) Then
                bUces = Konv.ObjVoStr(sqlRead("Uces"))
            Else
                bUces = ""
            End If
            ' The group name is read only when ImeTugaSifra is set; otherwise it is cleared, so it
            ' cannot carry over from an earlier row.
            If ImeTugaSifra Then
                tImeZbBrand = Konv.ObjVoStr(sqlRead("Ime_Drg1"))
            Else
                PrazniTugiSifri()
            End If
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
            ' Unlike the other loaders, this one rethrows after the message, so the caller sees
            ' the failure, possibly with fields half filled.
            Throw
        End Try
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra_Brand As String)
        ' A key that TxtVoInt reads as zero or less is replaced with the fixed code "9999".
        ' Because pSifra_Brand is ByRef, the caller gets back the replaced and trimmed value.
        If Konv.TxtVoInt(pSifra_Brand) <= 0 Then
            pSifra_Brand = "9999"
        End If
        pSifra_Brand = pSifra_Brand.Trim
        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", pSifra_Brand))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "DrgPodel"))
        End With
    End Sub

    Public ReadOnly Property Sifra_Brand() As Integer
        Get
            Return bSifra_Brand
        End Get
    End Property
    Public Property ImeBrend() As String
        Set(ByVal Value As String)
            Dim PomSi As String
            PomSi = Trim(Value)
            ' Only a real change after trimming counts as an edit: setting " X " when the name is
            ' already "X" does nothing.
            If PomSi <> bImeBrand Then
                bImeBrand = PomSi
                ObrabCepnat(True)
            End If
        End Set
        Get
            Return bImeBrand
        End Get
    End Property
    Public Property Sif_Zbiren() As String
        Set(ByVal Value As String)
            ' Unlike ImeBrend, this setter and the two below store the value untrimmed and report
            ' an edit even when the value is unchanged.
            bSifZbBrand = Value
            ObrabCepnat(True)
        End Set
        Get
            Return bSifZbBrand
        End Get
    End Property
    Public Property MinSuma() As String
        Set(ByVal Value As String)
            bMinSuma = Value
            ObrabCepnat(True)
        End Set
        Get
            Return bMinSuma
        End Get
    End Property
    Public Property Uces() As String
        Set(ByVal Value As String)
            bUces = Value
            ObrabCepnat(True)
        End Set
        Get
            Return bUces
        End Get
    End Property
    Public ReadOnly Property ImeZbBrand() As String
        Get
            Return tImeZbBrand
        End Get
    End Property

    Public Shared Function ImeDaj(ByVal wSifBrand As String) As String
        Dim pomB As New BazaBrand
        Dim Greska As Greski
        ' Uses the Postoecki option on a new instance, so the caller's own objects are never
        ' touched; any failure yields "".
        If pomB.Podigni(wSifBrand, PodigniOpcii.Postoecki, Greska) Then
            ImeDaj = pomB.ImeBrend.Trim
            Exit Function
        End If
        ImeDaj = ""
    End Function

End Class
