''' <summary>
''' Keeps one plan, its two header fields and an array of item rows, and fills the SqlCommand
''' objects passed into the BazaOpstObj overrides with stored-procedure names and parameters to
''' load, insert, update and delete it. Setting both key properties to non-zero values triggers
''' SebePodigni; Smesti reads the header row and PodigniDodatno reads the items. An update deletes
''' every item row for the key in DodBrs and then inserts the current array again through
''' CistoDodatnoNov. DodeliOdObj is raised after a reset and after each load. The shared functions
''' at the end are separate phase lookups and do not touch any instance field.
''' </summary>
Public Class BazaPlanRabPoOper
    Inherits BazaOpstObj


#Region "Edinecen plan po operacija"

#Region "Dek na kluc, opsti, stavki i Event"
    ''' <summary>
    ''' One item row of the plan. The Ime fields are only filled by PodigniDodatno and are never
    ''' sent on save; CistoDodatnoNov sends only the codes, the date, the position and the two
    ''' planned amounts.
    ''' </summary>
    Structure PlanRabPoOperStav
        Dim RbrPozic As Integer
        Dim Datum_ZaReal As Date
        Dim Sifra_TrosM As Integer
        Dim ImeTrosM As String
        Dim Sifra_Div As Integer
        Dim ImeDiv As String
        Dim Sif_Oper As String
        Dim ImeOper As String
        Dim Sifra_Rab As String
        Dim ImeRab As String
        Dim Sifra_Mas As String
        Dim ImeMas As String
        Dim Sifra_Mas_Prikl As String
        Dim ImeMas_Prikl As String
        Dim RabCasoviPlan As Decimal
        Dim KolicinaPlan As Decimal
    End Structure

    ''' <summary>
    ''' Key of the plan. Zero means "not set": KompletenKluc and VoRed both reject a zero in either
    ''' field.
    ''' </summary>
    Private bSifra_OE As Integer
    Private bBroj_Plan As Integer
    'opsti
    Private bDatum_Plan As Date
    ''' <summary>
    ''' A blank or whitespace value is sent to the database as NULL by ParamOpst.
    ''' </summary>
    Private bDelov_God As String
    'stavki
    Private bStavki() As PlanRabPoOperStav
#End Region

    ''' <summary>
    ''' Raised after DrugoReset, DodatnoRaise and both Podigni wrappers, so subscribers can refresh
    ''' themselves from the object's current state.
    ''' </summary>
    Public Event DodeliOdObj()

#Region "InternoIme, Reset"
    Public Overrides Function InternoIme() As String
        InternoIme = "PlanRabPoOper"
    End Function

    ''' <summary>
    ''' Zeroing the key makes KompletenKluc return False until both key properties are set again.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifra_OE = 0
        bBroj_Plan = 0
    End Sub

    ''' <summary>
    ''' ReDim to -1 leaves an empty array rather than Nothing, so UBound returns -1 and the save
    ''' loop in CistoDodatnoNov runs zero times.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bDatum_Plan = Today
        bDelov_God = ""
        ReDim bStavki(-1)
        RaiseEvent DodeliOdObj()
    End Sub
#End Region

#Region "Podigni"
    ''' <summary>
    ''' Both branches add the same two key parameters from the fields, because ParamKluc_OdParam
    ''' builds exactly what ParamKluc builds.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniPlanRabPoOper"
            .Parameters.Clear()
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    ''' <summary>
    ''' Makes the same ObrabCepnat(True) call that the header setters make when a value changes.
    ''' </summary>
    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub

#End Region

    ''' <summary>
    ''' ParamKluc clears the collection before adding the key, so the header parameters from
    ''' ParamOpst are appended to a fresh list.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajPlanRabPoOper"

            ParamKluc(MojCmd)
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_IzmeniPlanRabPoOper"
            .Parameters.Clear()

            ParamKluc(MojCmd)
            ParamOpst(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Only the key is sent; the item rows are removed separately by DodatnoBrisi.
    ''' </summary>
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiPlanRabPoOper"

            ParamKluc(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Inserts each item row with the same command. ParamKluc clears the parameters on every pass,
    ''' so one row's values never pile up onto the next. A row is skipped when its Sifra_Div or
    ''' Sifra_TrosM is zero. For example, rows with (Div 3, TrosM 5) and (Div 0, TrosM 5) give one
    ''' insert. Worker and machine codes that are blank after trimming are sent as DBNull. The
    ''' function always returns True, so a database error can only surface as an exception from
    ''' ExecuteNonQuery.
    ''' </summary>
    Protected Function CistoDodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim i As Integer
        With MojCmd
            For i = 0 To UBound(bStavki)
                'if previous row is deleted, then it dose not have workcenter idented, so it is not inserted 
                If CBool(bStavki(i).Sifra_Div <> 0) And CBool(bStavki(i).Sifra_TrosM <> 0) Then
                    .CommandText = "sp_ZacuvajPlanRabPoOperStav"
                    ParamKluc(MojCmd)

                    .Parameters.Add(New SqlClient.SqlParameter("@RbrPozic", bStavki(i).RbrPozic))
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_ZaReal", bStavki(i).Datum_ZaReal))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", bStavki(i).Sifra_Div))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TrosM", bStavki(i).Sifra_TrosM))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sif_Oper", bStavki(i).Sif_Oper))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Rab", IIf(bStavki(i).Sifra_Rab.Trim = "", DBNull.Value, bStavki(i).Sifra_Rab.Trim)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Mas", IIf(bStavki(i).Sifra_Mas.Trim = "", DBNull.Value, bStavki(i).Sifra_Mas.Trim)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Mas_Prikl", IIf(bStavki(i).Sifra_Mas_Prikl.Trim = "", DBNull.Value, bStavki(i).Sifra_Mas_Prikl.Trim)))
                    .Parameters.Add(New SqlClient.SqlParameter("@RabCasoviPlan", bStavki(i).RabCasoviPlan))
                    .Parameters.Add(New SqlClient.SqlParameter("@KolicinaPlan", bStavki(i).KolicinaPlan))

                    .ExecuteNonQuery()
                End If
            Next

        End With

        Return True
    End Function

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Return CistoDodatnoNov(MojCmd)
    End Function

    Protected Function DodBrs(ByVal MojCmd As SqlClient.SqlCommand, ByVal ParalDok As Boolean) As Boolean
        Dim GreskaBroj As Integer
        DodBrs = False
        Try
            With MojCmd
                .CommandText = "sp_BrisiPlanRabPoOperStav"

                ParamKluc(MojCmd)
                .Parameters.Add(New SqlClient.SqlParameter("@Greska", SqlDbType.Int))
                .Parameters("@Greska").Direction = ParameterDirection.InputOutput
                .ExecuteNonQuery()
                GreskaBroj = Convert.ToInt32(.Parameters("@Greska").Value)
                If GreskaBroj = 0 Then
                    DodBrs = True
                Else
                    DodBrs = False
                End If
            End With
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' An update replaces every item: the old rows are deleted, then the whole current array is
    ''' inserted. Because of AndAlso, no rows are inserted when the delete reports an error.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Return DodBrs(MojCmd, False) AndAlso DodatnoNov(MojCmd)
    End Function

    ''' <summary>
    ''' Deleting a plan removes its item rows through the same delete used by updates.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Return DodBrs(MojCmd, False)
    End Function

#Region "Parametri"
    ''' <summary>
    ''' Every caller relies on the Clear here; ParamNov, ParamBrisi and CistoDodatnoNov never clear
    ''' the collection themselves.
    ''' </summary>
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", bSifra_OE))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Plan", bBroj_Plan))
        End With
    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", bSifra_OE))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Plan", bBroj_Plan))
        End With
    End Sub

    ''' <summary>
    ''' Appends to the collection without clearing it, so it must run after ParamKluc. A non-blank
    ''' Delov_God is sent untrimmed; a blank one becomes DBNull.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Plan", bDatum_Plan))
            .Parameters.Add(New SqlClient.SqlParameter("@Delov_God", IIf(bDelov_God.Trim <> "", bDelov_God, DBNull.Value)))
        End With
    End Sub
#End Region

    ''' <summary>
    ''' An undefined object fails at once with a fixed message. Otherwise only the first missing key
    ''' part is reported, checking Sifra_OE before Broj_Plan. For example, with Sifra_OE = 0 the
    ''' message is the "nevneseno", "pole" and "p-OE" resource strings joined together.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim GPoraka As String = resTek.GetStrRob("nevneseno")
        Dim GPole As String = resTek.GetStrRob("pole")
        Dim GreskaTxt As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        Else
            If bSifra_OE = 0 Then
                GreskaTxt = resTek.GetStrRob("p-OE")
            ElseIf bBroj_Plan = 0 Then
                GreskaTxt = resTek.GetStrRob("p-br_plan")
            End If
        End If

        If GreskaTxt <> "" Then
            NasaGreska.Poraka = GPoraka & GPole & GreskaTxt
            Return False
        End If

        VoRed = True
    End Function

    ''' <summary>
    ''' True only when both key parts are non-zero; the GledajBroj argument does not change the
    ''' result.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_OE = 0 Then
            Return False
        End If
        If bBroj_Plan = 0 Then
            Return False
        End If

        KompletenKluc = True
    End Function

    ''' <summary>
    ''' The key columns are read only when DaliSifra is True. Any read or conversion error is shown
    ''' in a message box and swallowed, so fields assigned before the failing column keep their new
    ''' values.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Dim gr As Integer = -1
        Try
            If DaliSifra Then
                bSifra_OE = Konv.ObjVoInt(sqlRead("Sifra_OE"))
                bBroj_Plan = Konv.ObjVoInt(sqlRead("Broj_Plan"))
            End If
            'OPSTI
            bDatum_Plan = Konv.ObjVoDate(sqlRead("Datum_Plan"))
            bDelov_God = Konv.ObjVoStr(sqlRead("Delov_God"))
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' DodeliOdObj is raised whatever the load returned, so subscribers refresh even after a failed
    ''' load.
    ''' </summary>
    Public Overloads Function Podigni(ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function

    ''' <summary>
    ''' Called from the key setters. It loads with the PostoiNepostoi option and discards the error
    ''' details, so callers see only the Boolean result.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim NovaGreska As Greski
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, NovaGreska)
        RaiseEvent DodeliOdObj()
    End Function

    ''' <summary>
    ''' Reads the item rows on the connection it is given. The array starts with 101 slots and grows
    ''' by 100 whenever the row index passes the current bound. For example, 150 rows grow it to
    ''' index 200 at row 101, and the final ReDim trims it to 0..149. With no rows sStav stays -1
    ''' and the array ends up empty.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
        Dim cmdPomALocal As New SqlClient.SqlCommand
        Dim sStav As Integer = -1
        Dim Grobno As Integer = 100
        ReDim bStavki(Grobno)
        Dim MojRead As SqlClient.SqlDataReader
        Dim i As Integer

        With cmdPomALocal
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniPlanRabPoOperStav"

            ParamKluc(cmdPomALocal)

            MojRead = .ExecuteReader()
        End With

        While MojRead.Read
            sStav += 1
            If sStav > Grobno Then
                Grobno += 100
                ReDim Preserve bStavki(Grobno)
            End If

            i = sStav

            bStavki(i).RbrPozic = Konv.ObjVoInt(MojRead("RbrPozic"))
            bStavki(i).Datum_ZaReal = Konv.ObjVoDate(MojRead("Datum_ZaReal"))
            bStavki(i).Sifra_Div = Konv.ObjVoInt(MojRead("Sifra_Div"))
            bStavki(i).ImeDiv = Konv.ObjVoStr(MojRead("ImeDiv"))
            bStavki(i).Sifra_TrosM = Konv.ObjVoInt(MojRead("Sifra_TrosM"))
            bStavki(i).ImeTrosM = Konv.ObjVoStr(MojRead("ImeTrosM"))
            bStavki(i).Sif_Oper = Konv.ObjVoStr(MojRead("Sif_Oper"))
            bStavki(i).ImeOper = Konv.ObjVoStr(MojRead("ImeOper"))
            bStavki(i).Sifra_Rab = Konv.ObjVoStr(MojRead("Sifra_Rab"))
            bStavki(i).ImeRab = Konv.ObjVoStr(MojRead("ImeRab"))
            bStavki(i).Sifra_Mas = Konv.ObjVoStr(MojRead("Sifra_Mas"))
            bStavki(i).ImeMas = Konv.ObjVoStr(MojRead("ImeMas"))
            bStavki(i).Sifra_Mas_Prikl = Konv.ObjVoStr(MojRead("Sifra_Mas_Prikl"))
            bStavki(i).ImeMas_Prikl = Konv.ObjVoStr(MojRead("ImeMas_Prikl"))
            bStavki(i).RabCasoviPlan = Konv.ObjVoDec(MojRead("RabCasoviPlan"))
            bStavki(i).KolicinaPlan = Konv.ObjVoDec(MojRead("KolicinaPlan"))
        End While

        ReDim Preserve bStavki(sStav)

        MojRead.Close()
    End Sub

    ''' <summary>
    ''' Returns Sifra_Div from the first row the procedure returns for the given cost centre, or 0
    ''' when there is no row. The object's own fields are not changed.
    ''' </summary>
    Public Function DajDivZaTrosM(ByVal Sifra_TrosM As Integer) As Integer
        Dim cmdPom As New SqlClient.SqlCommand
        Dim PomRead As SqlClient.SqlDataReader
        DajDivZaTrosM = 0
        With cmdPom
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_DajDivZaTrosM"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TrosM", Sifra_TrosM))

            PomRead = .ExecuteReader()
        End With
        If PomRead.Read Then
            DajDivZaTrosM = Konv.ObjVoInt(PomRead("Sifra_Div"))
        End If

        PomRead.Close()
    End Function

    Public Function DajSledenBrPlan(ByVal SifOE As Integer) As Integer
        Dim cmdPom As New SqlClient.SqlCommand
        DajSledenBrPlan = 0
        With cmdPom
            .Connection = cn
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_RabPlanPoOper_SledenBrPlan"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", SifOE))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_Plan", SqlDbType.Int))
            .Parameters("@Broj_Plan").Direction = ParameterDirection.Output

            .ExecuteNonQuery()

            DajSledenBrPlan = Konv.ObjVoInt(.Parameters("@Broj_Plan").Value)
        End With
    End Function

#Region "Svojstva"
    ''' <summary>
    ''' Setting a key part reloads the plan whenever both parts are then non-zero. For example, from
    ''' (0, 0), setting Sifra_OE = 4 loads nothing and then setting Broj_Plan = 12 loads plan (4,
    ''' 12). If both parts are already non-zero, each assignment triggers another load.
    ''' </summary>
    Public Property Sifra_OE() As Integer
        Get
            Return bSifra_OE
        End Get
        Set(ByVal Value As Integer)
            bSifra_OE = Value
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property

    Public Property Broj_Plan() As Integer
        Get
            Return bBroj_Plan
        End Get
        Set(ByVal Value As Integer)
            bBroj_Plan = Value
            If KompletenKluc(True) Then SebePodigni()
        End Set
    End Property
    'OPSTI
    Public Property Datum_Plan() As Date
        Get
            Return bDatum_Plan
        End Get
        Set(ByVal Value As Date)
            ' Each assignment calls ObrabCepnat(True) even if the new date equals the old one.
            bDatum_Plan = Value
            ObrabCepnat(True)
        End Set
    End Property

    Public Property Delov_God() As String
        Get
            Return bDelov_God
        End Get
        Set(ByVal Value As String)
            bDelov_God = Value
            ObrabCepnat(True)
        End Set
    End Property
    'STAVKI
    Public Property Stavki() As PlanRabPoOperStav()
        Get
            ' Returns the internal array itself, so editing its elements changes the plan without
            ' any ObrabCepnat call.
            Return bStavki
        End Get
        Set(ByVal Value As PlanRabPoOperStav())
            ' Nothing is stored as is and is not reported through ObrabCepnat.
            If Value Is Nothing Then
                bStavki = Nothing
            Else
                ' Values are copied into a new array first, and because the elements are
                ' structures later edits to the caller's array do not reach the object. When the
                ' length differs, bStavki is recreated with default elements. Then
                ' ObrabCepnat(True) is called once for each element that differs by value. For
                ' example, three rows where only row 1 changed give one call. Assigning an empty
                ' array over a non-empty one empties bStavki without any call.
                Dim NovaGol As Integer = UBound(Value)
                Dim MojaPromena(NovaGol) As PlanRabPoOperStav
                Dim i As Integer
                Array.Copy(Value, MojaPromena, NovaGol + 1)
                If bStavki Is Nothing OrElse MojaPromena.Length <> bStavki.Length Then
                    ReDim bStavki(NovaGol)
                End If
                For i = 0 To NovaGol
                    If Not MojaPromena(i).Equals(bStavki(i)) Then
                        bStavki(i) = MojaPromena(i)
                        ObrabCepnat(True)
                    End If
                Next
            End If
        End Set
    End Property

#End Region
#End Region

    ''' <summary>
    ''' Runs the phase query with all four codes passed as strings. Each returned row overwrites the
    ''' ByRef outputs, so the last row's values win, and with no rows the outputs keep the caller's
    ''' values. It returns True on success; on an exception it closes an open reader and returns
    ''' False.
    ''' </summary>
    Public Shared Function ProveriProcesFazaNositel(ByVal wSifra_Oe As String, ByVal wDelov_God As String, _
    ByVal wSifra_Div As String, ByVal wSifra_Oper As String, ByRef Proces As String, ByRef TekFaza As Integer, _
    ByRef PoslFaza As Integer, ByRef MinFaza As Integer, ByRef MaxFaza As Integer) As Boolean

        Dim cmdPom As New SqlClient.SqlCommand
        Dim rsRead As SqlClient.SqlDataReader

        Try
            With cmdPom
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniFaziProcesNositel"

                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", wSifra_Oe))
                .Parameters.Add(New SqlClient.SqlParameter("@Delov_God", wDelov_God))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", wSifra_Div))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oper", wSifra_Oper))
                rsRead = .ExecuteReader
            End With

            With rsRead
                While .Read
                    Proces = Konv.ObjVoStr(.Item("Sifra_PProces"))
                    TekFaza = Konv.ObjVoInt(.Item("TekFaza"))
                    PoslFaza = Konv.ObjVoInt(.Item("PoslFaza"))
                    MinFaza = Konv.ObjVoInt(.Item("MinFaza"))
                    MaxFaza = Konv.ObjVoInt(.Item("MaxFaza"))
                End While
                .Close()
            End With

            ProveriProcesFazaNositel = True
        Catch ex As Exception
            If rsRead IsNot Nothing AndAlso Not rsRead.IsClosed Then
                rsRead.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' PoslFazaGrid is set to 0 before the query, so it stays 0 when the query throws. The
    ''' exception is swallowed and the function returns False.
    ''' </summary>
    Public Shared Function NajdiFaziProces(ByVal wSifra_Div As String, ByVal wSifra_Oper As String, ByRef PoslFazaGrid As Integer) As Boolean
        Dim cmdPom As New SqlClient.SqlCommand
        PoslFazaGrid = 0

        Try
            With cmdPom
                .Connection = cn
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_PodigniFaziProces"

                .Parameters.Clear()
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Div", wSifra_Div))
                .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oper", wSifra_Oper))
                PoslFazaGrid = Konv.ObjVoInt(.ExecuteScalar)
            End With

            NajdiFaziProces = True
        Catch ex As Exception
        End Try
    End Function

End Class
