' Reads and writes a plan whose rows are kept per article grouping and month instead of per
' article, by wiring stored-procedure names and parameters into the hooks of BazaOpstObj.
' ParamKluc gives every call the organizational unit, plan name, year, PlanGodMes and KojaPodel,
' so the grouping choice goes with the key even though KompletenKluc ignores it. Assigning the
' last missing key part through a setter reloads the object, and PodigniDodatno rebuilds bPlanStav
' from sp_PodigniPlanAzPodelSta. Create and update send the rows through ZacuvajStavki with one
' call per row, and deletion goes through BrisiStavki.
Imports System.Data.SqlClient
''' <summary>
''' Kako BazaPlanAz, no planot po meseci e po podelba na artiklite namesto po artikl
''' (MaskPlanAzPodel): KojaPodel ("D" Drugo1, inaku podgrupa, od parametarot PlanTipArt) ja
''' postavuva maskata i odi so klucot. Stavkite se cuvaat po edna za podelba i mesec.
''' </summary>
Public Class BazaPlanAzPodel
    Inherits BazaOpstObj

    ''' <summary>
    ''' Raised after the rows are cleared in DrugoReset and from DodatnoRaise, so bound views can
    ''' refresh from this object.
    ''' </summary>
    Public Event DodeliOdObj()

    ''' <summary>
    ''' One row per grouping and month; StImePodel comes only from loading and is not passed by
    ''' ZacuvajStavki.
    ''' </summary>
    Public Structure PlanStavkiStrukt
        Dim StRbr As Integer
        Dim StSifra_Podel As String
        Dim StImePodel As String
        Dim StMesec As Integer
        Dim StKolic As Decimal
        Dim StVred As Decimal
        Dim StProc As Decimal
        Dim StCena As Decimal
    End Structure

    Private bSifra_oe As String
    Private bImePlan As String
    Private bGodina As Integer
    ''' <summary>
    ''' Starts as "M"; it is sent with every call, but KlucReset leaves it unchanged and the
    ''' completeness test skips it.
    ''' </summary>
    Private bPlanGodMes As String = "M"
    ''' <summary>
    ''' Sent to every procedure through ParamKluc, yet neither KlucReset nor KompletenKluc touches
    ''' it, so it must be assigned separately and keeps its value across key resets.
    ''' </summary>
    Private bKojaPodel As String = ""

    ''' <summary>
    ''' Stays Nothing until a load or an assignment; a load that finds no rows leaves an empty
    ''' array, not Nothing.
    ''' </summary>
    Private bPlanStav() As PlanStavkiStrukt

    Public Overrides Function InternoIme() As String
        Return "PlanAzPodel"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra_oe = ""
        bImePlan = ""
        bGodina = 0
    End Sub

    Public Overrides Sub DrugoReset()
        bPlanStav = Nothing
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Five parameters are appended on each call, and the callers clear the collection before using
    ''' it; the OE code is converted from text to an integer here.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_OE", Konv.TxtVoInt(bSifra_oe)))
            .Parameters.Add(New SqlParameter("@ImePlan", bImePlan))
            .Parameters.Add(New SqlParameter("@Godina", bGodina))
            .Parameters.Add(New SqlParameter("@PlanGodMes", bPlanGodMes))
            .Parameters.Add(New SqlParameter("@KojaPodel", bKojaPodel))
        End With
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniPlanAzPodel"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajPlanAzPodel"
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
            .CommandText = "sp_BrisiPlanAzPodel"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Sends sp_ZacuvajPlanAzPodelSta once per element with the full key plus that row's values, so
    ''' five rows give five calls. A Nothing or empty array sends nothing, and an exception stops
    ''' the loop with the earlier calls already executed.
    ''' </summary>
    Private Function ZacuvajStavki(ByVal MojCmd As SqlCommand) As Boolean
        If bPlanStav Is Nothing Then Return True
        With MojCmd
            For i As Integer = 0 To UBound(bPlanStav)
                .CommandText = "sp_ZacuvajPlanAzPodelSta"
                .Parameters.Clear()
                ParamKluc(MojCmd)
                .Parameters.Add(New SqlParameter("@Rbr", bPlanStav(i).StRbr))
                .Parameters.Add(New SqlParameter("@Sifra_Podel", bPlanStav(i).StSifra_Podel))
                .Parameters.Add(New SqlParameter("@Mesec", bPlanStav(i).StMesec))
                .Parameters.Add(New SqlParameter("@Kolic", bPlanStav(i).StKolic))
                .Parameters.Add(New SqlParameter("@Vred", bPlanStav(i).StVred))
                .Parameters.Add(New SqlParameter("@Proc", bPlanStav(i).StProc))
                .Parameters.Add(New SqlParameter("@Cena", bPlanStav(i).StCena))
                .ExecuteNonQuery()
            Next
        End With
        Return True
    End Function

    ''' <summary>
    ''' Runs once with only the five key parameters and no per-row values.
    ''' </summary>
    Private Function BrisiStavki(ByVal MojCmd As SqlCommand) As Boolean
        With MojCmd
            .CommandText = "sp_BrisiPlanAzPodelSta"
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .ExecuteNonQuery()
        End With
        Return True
    End Function

    ''' <summary>
    ''' Both save paths write rows through ZacuvajStavki, and both delete paths go through
    ''' BrisiStavki.
    ''' </summary>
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
    ''' Later checks replace Poraka, so the message shows only the last missing field checked; for
    ''' example, with the plan name empty and the year 0, it reports the year.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        Dim Poraka As String = ""
        If bSifra_oe = "" Then Poraka = resTek.GetStrRob("p-OE")
        If bImePlan = "" Then Poraka = resTek.GetStrRob("p-ime_plan")
        If bGodina = 0 Then Poraka = resTek.GetStrRob("m-godina")
        If Poraka <> "" Then
            NasaGreska.Poraka = resTek.GetStrRob("nevneseno") & resTek.GetStrRob("pole") & Poraka
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Only the three key columns are read, and only when DaliSifra is true; KojaPodel and
    ''' PlanGodMes keep their assigned values. Exceptions are shown and swallowed.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                bSifra_oe = Konv.ObjVoStr(sqlRead("Sifra_OE")).Trim
                bImePlan = Konv.ObjVoStr(sqlRead("ImePlan")).Trim
                bGodina = Konv.ObjVoInt(sqlRead("Godina"))
            End If
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Starts from an empty array so that rows from an earlier key do not remain, then appends one
    ''' element per reader row with ReDim Preserve.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlConnection)
        Dim pCmd As New SqlCommand
        Dim sqlRead As SqlDataReader = Nothing
        Dim Ind As Integer = -1
        ReDim bPlanStav(-1)
        Try
            With pCmd
                .Connection = cnTek
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniPlanAzPodelSta"
                ParamKluc(pCmd)
            End With
            sqlRead = pCmd.ExecuteReader
            Do While sqlRead.Read
                Ind += 1
                ReDim Preserve bPlanStav(Ind)
                With bPlanStav(Ind)
                    .StRbr = Konv.ObjVoInt(sqlRead("Rbr"))
                    .StSifra_Podel = Konv.ObjVoStr(sqlRead("Sifra_Podel")).Trim
                    ' The grouping name is kept untrimmed, unlike the grouping code above.
                    .StImePodel = Konv.ObjVoStr(sqlRead("ImePodel"))
                    .StMesec = Konv.ObjVoInt(sqlRead("Mesec"))
                    .StKolic = Konv.ObjVoDec(sqlRead("Kolic"))
                    .StVred = Konv.ObjVoDec(sqlRead("Vred"))
                    .StProc = Konv.ObjVoDec(sqlRead("Proc"))
                    .StCena = Konv.ObjVoDec(sqlRead("Cena"))
                End With
            Loop
            sqlRead.Close()
        Catch ex As Exception
            MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
            If sqlRead IsNot Nothing AndAlso Not sqlRead.IsClosed Then sqlRead.Close()
        End Try
    End Sub

    ''' <summary>
    ''' GledajBroj has no effect; KojaPodel and PlanGodMes are not part of this test.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        Return bSifra_oe <> "" AndAlso bImePlan <> "" AndAlso bGodina <> 0
    End Function

    ''' <summary>
    ''' The error structure from Podigni is not inspected, so the setters that call this cannot tell
    ''' whether the load succeeded.
    ''' </summary>
    Private Sub SebePodigni()
        Dim NasaGreska As Greski
        Me.Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
    End Sub

    ''' <summary>
    ''' Each key setter reloads as soon as all three key parts are set, and again on any later
    ''' change to one of them; because KojaPodel and PlanGodMes are sent with that load, assign them
    ''' first.
    ''' </summary>
    Public Property Sifra_oe() As String
        Get
            Return bSifra_oe
        End Get
        Set(ByVal Value As String)
            bSifra_oe = Konv.ObjVoStr(Value).Trim
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property ImePlan() As String
        Get
            Return bImePlan
        End Get
        Set(ByVal Value As String)
            bImePlan = Konv.ObjVoStr(Value).Trim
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

    ''' <summary>
    ''' A plain assignment with no reload, unlike the key setters; assign it before the key becomes
    ''' complete, or reload afterwards, for the loaded rows to match it.
    ''' </summary>
    Public Property KojaPodel() As String
        Get
            Return bKojaPodel
        End Get
        Set(ByVal Value As String)
            bKojaPodel = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the stored array by reference, so a caller's changes to its elements are saved by
    ''' the next ZacuvajStavki.
    ''' </summary>
    Public Property PlanStav() As PlanStavkiStrukt()
        Get
            Return bPlanStav
        End Get
        Set(ByVal Value As PlanStavkiStrukt())
            bPlanStav = Value
        End Set
    End Property

End Class
