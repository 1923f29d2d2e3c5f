' Loads, saves and deletes a monthly plan for salesmen through stored procedures. The plan is a
' head row keyed by the plan code, year and month, plus one item row per salesman. The overrides
' are hooks for BazaOpstObj: the Param* methods select the head procedure, the Dodatno* methods
' write or delete the items under the same key, and Smesti and PodigniDodatno fill the fields
' after a load. Each key setter reloads through SebePodigni once all three parts are valid.
Imports System.Data.SqlClient
''' <summary>
''' Plan po patnici (komercijalisti) za mesec (MaskPlanPat): za sekoj patnik uspesni poseti, broj
''' na prodazni mesta i prodazba. Klucot e sifrata na planot, godinata i mesecot.
''' </summary>
Public Class BazaPlanPat
    Inherits BazaOpstObj

    Public Event DodeliOdObj()

    ''' <summary>
    ''' One salesman's row. ImePat comes only from a load and is not saved.
    ''' </summary>
    Public Structure PlanPat
        Dim Sifra_Pat As Integer
        Dim ImePat As String
        Dim UspesniPoseti As Integer
        Dim ProdMesta As Integer
        Dim Prodazba As Decimal
    End Structure

    ''' <summary>
    ''' Held as text for the mask but sent to every procedure as a number through Konv.TxtVoInt.
    ''' </summary>
    Private bSifra_Plan As String
    Private bGodina As Integer
    Private bMesec As Integer
    Private bStavkiPlan() As PlanPat

    Public Overrides Function InternoIme() As String
        Return "PlanPat"
    End Function

    ''' <summary>
    ''' All three key parts are cleared, so KompletenKluc stays False until each is set again.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifra_Plan = ""
        bGodina = 0
        bMesec = 0
    End Sub

    Public Overrides Sub DrugoReset()
        bStavkiPlan = Nothing
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Head and item procedures all receive the same three key values. The collection is not
    ''' cleared here, so callers clear it first.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_Plan", Konv.TxtVoInt(bSifra_Plan)))
            .Parameters.Add(New SqlParameter("@Godina", bGodina))
            .Parameters.Add(New SqlParameter("@Mesec", bMesec))
        End With
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniPlanPat"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajPlanPat"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
    End Sub

    ' Glavata ima samo kluc, pa pri izmena se menuvaat samo stavkite.
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajNisto"
            .Parameters.Clear()
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiPlanPat"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Sends one call per salesman on the shared command, rebuilding CommandText and the parameters
    ''' each pass. Nothing writes nothing, and so does an empty array. Exceptions are left to the
    ''' caller; otherwise the result is True.
    ''' </summary>
    Private Function ZacuvajStavki(ByVal MojCmd As SqlCommand) As Boolean
        If bStavkiPlan Is Nothing Then Return True
        With MojCmd
            For i As Integer = 0 To UBound(bStavkiPlan)
                .CommandText = "sp_ZacuvajPlanPatSta"
                .Parameters.Clear()
                ParamKluc(MojCmd)
                .Parameters.Add(New SqlParameter("@Sifra_Pat", bStavkiPlan(i).Sifra_Pat))
                .Parameters.Add(New SqlParameter("@UspesniPoseti", bStavkiPlan(i).UspesniPoseti))
                .Parameters.Add(New SqlParameter("@ProdMesta", bStavkiPlan(i).ProdMesta))
                .Parameters.Add(New SqlParameter("@Prodazba", bStavkiPlan(i).Prodazba))
                .ExecuteNonQuery()
            Next
        End With
        Return True
    End Function

    ''' <summary>
    ''' Removes all item rows of the plan in one call, whatever their count.
    ''' </summary>
    Private Function BrisiStavki(ByVal MojCmd As SqlCommand) As Boolean
        With MojCmd
            .CommandText = "sp_BrisiPlanPatSta"
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .ExecuteNonQuery()
        End With
        Return True
    End Function

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        Return ZacuvajStavki(MojCmd)
    End Function

    Protected Overrides Function StaroDodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
        Return BrisiStavki(MojCmd)
    End Function

    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
        Return ZacuvajStavki(MojCmd)
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
        Return BrisiStavki(MojCmd)
    End Function

    ''' <summary>
    ''' Only an undefined object is rejected. Incomplete keys are left to KompletenKluc.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                ' The code is trimmed here just as the setter trims it.
                bSifra_Plan = Konv.ObjVoStr(sqlRead("Sifra_Plan")).Trim
                bGodina = Konv.ObjVoInt(sqlRead("Godina"))
                bMesec = Konv.ObjVoInt(sqlRead("Mesec"))
            End If
        Catch ex As Exception
            ' A failed read is shown and swallowed, and the key keeps whatever parts were already
            ' set.
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlConnection)
        Dim pCmd As New SqlCommand
        Dim sqlRead As SqlDataReader = Nothing
        Dim Ind As Integer = -1
        ' An empty array rather than Nothing, so a plan with no salesmen reads as an empty list.
        ReDim bStavkiPlan(-1)
        Try
            With pCmd
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniPlanPatSta"
                ParamKluc(pCmd)
            End With
            sqlRead = pCmd.ExecuteReader
            Do While sqlRead.Read
                Ind += 1
                ' Grows by one slot per row, so n rows fill indices 0 to n-1.
                ReDim Preserve bStavkiPlan(Ind)
                With bStavkiPlan(Ind)
                    .Sifra_Pat = Konv.ObjVoInt(sqlRead("Sifra_Pat"))
                    .ImePat = Konv.ObjVoStr(sqlRead("ImePat"))
                    .UspesniPoseti = Konv.ObjVoInt(sqlRead("UspesniPoseti"))
                    .ProdMesta = Konv.ObjVoInt(sqlRead("ProdMesta"))
                    .Prodazba = Konv.ObjVoDec(sqlRead("Prodazba"))
                End With
            Loop
            sqlRead.Close()
        Catch ex As Exception
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
            ' On error the rows read so far stay in bStavkiPlan.
            If sqlRead IsNot Nothing AndAlso Not sqlRead.IsClosed Then sqlRead.Close()
        End Try
    End Sub

    ''' <summary>
    ''' All three parts must be present, with a positive year and month; GledajBroj is ignored. For
    ''' code "5", year 2024 and month 0 the result is False, so no load runs.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        Return bSifra_Plan <> "" AndAlso bGodina > 0 AndAlso bMesec > 0
    End Function

    ''' <summary>
    ''' Reloads the plan for the current key. The result and NasaGreska are not looked at.
    ''' </summary>
    Private Sub SebePodigni()
        Dim NasaGreska As Greski
        Me.Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
    End Sub

    Public Property Sifra_Plan() As String
        Get
            Return bSifra_Plan
        End Get
        Set(ByVal Value As String)
            bSifra_Plan = Konv.ObjVoStr(Value).Trim
            ' The parts can be set in any order, and the load runs when the last missing one
            ' arrives. For example, "5", then 2024, then 3 loads at the month. After that, every
            ' change to a part reloads again.
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property Godina() As Integer
        Get
            Return bGodina
        End Get
        Set(ByVal Value As Integer)
            bGodina = Value
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property Mesec() As Integer
        Get
            Return bMesec
        End Get
        Set(ByVal Value As Integer)
            bMesec = Value
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    ''' <summary>
    ''' Hands out and takes the array itself, so edits to its elements reach ZacuvajStavki.
    ''' </summary>
    Public Property StavkiPlan() As PlanPat()
        Get
            Return bStavkiPlan
        End Get
        Set(ByVal Value As PlanPat())
            bStavkiPlan = Value
        End Set
    End Property

End Class
