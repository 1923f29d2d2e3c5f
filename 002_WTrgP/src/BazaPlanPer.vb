' Loads and saves a plan of article rows, each with ten Den amounts, for one customer code and an
' optional object code, on top of the BazaOpstObj load and save framework. ParamNov, ParamIzm and
' ParamPodigni leave their commands with no parameters, so the key and the rows travel only
' through the Dodatno hooks. PodigniDodatno reads the rows through sp_PodigniPlanPer into
' bStavkiArt. DodatnoNov writes them back with one sp_ZacuvajPlanPer call per row, and DodatnoIzm
' first deletes every row for the key and then rewrites them. Every command takes its key from
' bSifra_Kup and bSifra_Obj through ParamKluc, so those fields must be set before any load, save
' or delete.
Imports System.Data.SqlClient 'za komunikacija so SQL Server

Public Class BazaPlanPer
    Inherits BazaOpstObj

    Public Event DodeliOdObj()
    ''' <summary>
    ''' ParamKluc sends this key with every command. An empty bSifra_Obj goes out as DBNull, while
    ''' an empty bSifra_Kup makes the key incomplete for KompletenKluc and VoRed.
    ''' </summary>
    Dim bSifra_Kup, bSifra_Obj As String
    ''' <summary>
    ''' Rows are indexed from 0. Nothing means no rows were loaded or assigned, and a load that
    ''' returns no rows leaves an empty array instead.
    ''' </summary>
    Dim bStavkiArt() As PlanPer
    ''' <summary>
    ''' Only the Podigni overload writes these fields, and only ParamKluc_OdParam reads them.
    ''' </summary>
    Dim pSifra_Kup, pSifra_Obj As String

    Public Overrides Function InternoIme() As String
        InternoIme = "PlanMes"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra_Kup = ""
        bSifra_Obj = ""
    End Sub

    ''' <summary>
    ''' The key here is two strings, so an integer ID has nothing to fill.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal ID As Integer)
        'nema nafaten smisleno 
    End Sub

    Public Overrides Sub DrugoReset()
        ' The rows are cleared before the event, so DodeliOdObj handlers already see StavkiArt as
        ' Nothing.
        bStavkiArt = Nothing

        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Public Sub ForsCepnat() 'dodadeno 04.05.2003
        ObrabCepnat(True)
    End Sub

    ''' <summary>
    ''' ParamOpst clears all parameters, so this procedure gets no key. New rows reach the database
    ''' only through DodatnoNov.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajNisto"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiPlanPer"
            .Parameters.Clear()
            ParamKluc(MojCmd)
        End With
    End Sub

    ''' <summary>
    ''' Fails with the literal "Nedefiniran" when the state is undefined. It also fails when the
    ''' customer code is empty, with the message built as nevneseno + pole + komint resource text.
    ''' The object code may be empty.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim PorNepol, PraznoPole As String
        Dim Poraka As String

        PorNepol = resTek.GetStrRob("nevneseno")
        PraznoPole = resTek.GetStrRob("pole")
        Poraka = ""

        'proverka za ogranicenija od T
        If eSostojba = SostDataObj.Nedefiniran Then
            'bez poraka 04.03.2003
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If bSifra_Kup = "" Then Poraka = resTek.GetStrRob("komint")

        If Poraka <> "" Then
            NasaGreska.Poraka = PorNepol & PraznoPole & Poraka
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Only the key columns are read here, and only when DaliSifra is set. Any error is shown in a
    ''' message box and swallowed, so the load goes on with whatever was stored before the error.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Dim IndMak As Integer = -1

        Try
            If DaliSifra Then
                bSifra_Kup = Convert.ToString(sqlRead.Item("sifra_Kup"))
                bSifra_Obj = Konv.ObjVoStr(sqlRead.Item("sifra_obj"))

            End If

        Catch ex As Exception
            ' The user sees the message, its source and the base exception text together.
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlConnection)
        Dim pCmd As New SqlCommand
        Dim sqlRead As SqlDataReader
        Dim IndPre, GorPre As Integer

        IndPre = -1
        GorPre = 100
        ' The array starts with 101 slots (0 to 100). The 102nd row makes IndPre 101, which
        ' exceeds GorPre, so the array grows to 201 slots (0 to 200).
        ReDim bStavkiArt(GorPre)
        Dim InCounter As Integer

        With pCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniPlanPer"
            .Parameters.Clear()
            ParamKluc(pCmd)

            ' ParamKluc has already filled the key from the b fields, so Sifra_Kup or Podigni must
            ' have set them before this runs.
            sqlRead = .ExecuteReader
            Do While sqlRead.Read

                IndPre = IndPre + 1
                If IndPre > GorPre Then
                    GorPre = GorPre + 100
                    ReDim Preserve bStavkiArt(GorPre)
                End If
                InCounter = IndPre
                bStavkiArt(InCounter).Sifra_Art = Convert.ToString(sqlRead.Item("Sifra_Art"))
                bStavkiArt(InCounter).ImeArt = Konv.ObjVoStr(sqlRead.Item("ImeArt"))
                bStavkiArt(InCounter).Den1 = Konv.ObjVoDec(sqlRead.Item("Den1"))
                bStavkiArt(InCounter).Den2 = Konv.ObjVoDec(sqlRead.Item("Den2"))
                bStavkiArt(InCounter).Den3 = Konv.ObjVoDec(sqlRead.Item("Den3"))
                bStavkiArt(InCounter).Den4 = Konv.ObjVoDec(sqlRead.Item("Den4"))
                bStavkiArt(InCounter).Den5 = Konv.ObjVoDec(sqlRead.Item("Den5"))
                bStavkiArt(InCounter).Den6 = Konv.ObjVoDec(sqlRead.Item("Den6"))
                bStavkiArt(InCounter).Den7 = Konv.ObjVoDec(sqlRead.Item("Den7"))
                bStavkiArt(InCounter).Den8 = Konv.ObjVoDec(sqlRead.Item("Den8"))
                bStavkiArt(InCounter).Den9 = Konv.ObjVoDec(sqlRead.Item("Den9"))
                bStavkiArt(InCounter).Den10 = Konv.ObjVoDec(sqlRead.Item("Den10"))
            Loop

            ' Trims the spare slots. With no rows, IndPre stays -1 and ReDim to -1 gives a
            ' zero-length array, so a later UBound loop in DodatnoNov runs zero times.
            ReDim Preserve bStavkiArt(IndPre)
            sqlRead.Close()
        End With
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniNisto"

            .Parameters.Clear()
        End With

    End Sub

    ''' <summary>
    ''' Writes only rows that have a Sifra_Art and at least one non-zero Den. When bStavkiArt is
    ''' Nothing, nothing is written and the function falls through with its default False.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        'ova treba da go raboti samo ako pominal true

        Dim IMak As Integer
        Dim dec1, dec2, dec3, dec4, dec5, dec6, dec7 As Decimal
        Dim sifra_art As String

        If Not bStavkiArt Is Nothing Then
            For IMak = 0 To UBound(bStavkiArt)
                sifra_art = bStavkiArt(IMak).Sifra_Art
                dec1 = bStavkiArt(IMak).Den1
                dec2 = bStavkiArt(IMak).Den2
                dec3 = bStavkiArt(IMak).Den3
                dec4 = bStavkiArt(IMak).Den4
                dec5 = bStavkiArt(IMak).Den5
                dec6 = bStavkiArt(IMak).Den6
                dec7 = bStavkiArt(IMak).Den7


                'ako ne raboti samo so prazen vo setnuvanje  dodadeno 04.05.2004
                If sifra_art <> "" Then
                    'ako ne zinten samo nulsi 
                    If dec1 <> 0 OrElse dec2 <> 0 OrElse dec3 <> 0 OrElse dec4 <> 0 OrElse dec5 <> 0 OrElse dec6 <> 0 OrElse dec7 <> 0 _
                        OrElse bStavkiArt(IMak).Den8 <> 0 OrElse bStavkiArt(IMak).Den9 <> 0 OrElse bStavkiArt(IMak).Den10 <> 0 Then '04.05.2003
                        With MojCmd
                            .CommandText = "sp_ZacuvajPlanPer"
                            ' Parameters are cleared on each pass because the same command is
                            ' reused for every row.
                            .Parameters.Clear()
                            ParamKluc(MojCmd)
                            .Parameters.Add(New SqlParameter("@Sifra_Art", sifra_art))
                            .Parameters.Add(New SqlParameter("@Den1", dec1))
                            .Parameters.Add(New SqlParameter("@Den2", dec2))
                            .Parameters.Add(New SqlParameter("@Den3", dec3))
                            .Parameters.Add(New SqlParameter("@Den4", dec4))
                            .Parameters.Add(New SqlParameter("@Den5", dec5))
                            .Parameters.Add(New SqlParameter("@Den6", dec6))
                            .Parameters.Add(New SqlParameter("@Den7", dec7))
                            .Parameters.Add(New SqlParameter("@Den8", bStavkiArt(IMak).Den8))
                            .Parameters.Add(New SqlParameter("@Den9", bStavkiArt(IMak).Den9))
                            .Parameters.Add(New SqlParameter("@Den10", bStavkiArt(IMak).Den10))
                            .ExecuteNonQuery()
                        End With
                    End If
                End If

            Next
            Return True
        End If
    End Function

    ''' <summary>
    ''' The delete must come first so that rows removed or zeroed since loading do not survive. The
    ''' results of both calls are ignored and True is returned.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        With MojCmd
            .CommandText = "sp_BrisiPlanPer"
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .ExecuteNonQuery()

            Return True
        End With
    End Function

    Private Sub ParamKluc(ByVal MojCmd As SqlCommand)
        'zemanje parametri prisposobeno so broj 03.02.2003
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_Kup", bSifra_Kup))
            ' An empty object code is sent as DBNull rather than as an empty string.
            .Parameters.Add(New SqlParameter("@Sifra_Obj", IIf(bSifra_Obj = "", DBNull.Value, bSifra_Obj)))
        End With
    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlCommand)
        'zemanje parametri prisposobeno so broj 03.02.2003
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_Kup", pSifra_Kup))
            .Parameters.Add(New SqlParameter("@Sifra_Obj", IIf(pSifra_Obj = "", DBNull.Value, pSifra_Obj)))
        End With
    End Sub

    ''' <summary>
    ''' Only the customer code is required, and GledajBroj has no effect.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_Kup = "" Then Return False
        Return True
    End Function

    Public Overloads Function Podigni(ByVal Sifra_Kup As String, ByVal Sifra_obj As String, ByVal OpcPostoi As PodigniOpcii, _
        ByRef NasaGreska As Greski) As Boolean
        ' The codes go into the p fields and the b key fields before the base load runs.
        pSifra_Kup = Sifra_Kup
        pSifra_Obj = Sifra_obj
        bSifra_Kup = Sifra_Kup
        bSifra_Obj = Sifra_obj

        ' Calls the base Podigni overload with False after both key pairs are set.
        Podigni = Podigni(False, OpcPostoi, NasaGreska)
    End Function

    Private Function SebePodigni() As Boolean
        Dim GGreska As Greski
        ' Any error from the load is discarded here, so property setters get no failure message.
        SebePodigni = Podigni(True, PodigniOpcii.PostoiNepostoi, GGreska)
    End Function

    Public Property Sifra_Kup() As String
        Get
            Sifra_Kup = bSifra_Kup
        End Get
        Set(ByVal Value As String)


            bSifra_Kup = Value
            ' Each assignment reloads as soon as the customer code is non-empty. Example: setting
            ' Sifra_Kup and then Sifra_Obj loads twice, first with the old object code and then
            ' with the new one.
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property

    Public Property Sifra_Obj() As String
        Get
            Sifra_Obj = bSifra_Obj
        End Get
        Set(ByVal Value As String)
            bSifra_Obj = Value

            ' Because only Sifra_Kup is checked, changing the object code reloads only when a
            ' customer code is already present.
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property

    Public Property StavkiArt() As PlanPer()
        Get
            ' Returns the stored array itself, so element edits made through it change bStavkiArt
            ' without going through the setter or calling ObrabCepnat. ForsCepnat makes that same
            ' ObrabCepnat(True) call without assigning rows.
            StavkiArt = bStavkiArt
        End Get
        Set(ByVal Value As PlanPer())
            Dim IMak, GorMak As Integer

            If Value Is Nothing Then 'dodadeno 03.02.2003
                bStavkiArt = Nothing
                Exit Property
            End If

            GorMak = UBound(Value)
            ReDim Preserve Value(GorMak)
            ' When the lengths differ, bStavkiArt is recreated at the new size, so the loop below
            ' compares every incoming row against fresh default elements.
            If bStavkiArt Is Nothing OrElse Value.Length <> bStavkiArt.Length Then
                ReDim bStavkiArt(GorMak)
            End If

            For IMak = 0 To GorMak
                ' Only elements that Equals reports as different are copied. ObrabCepnat(True)
                ' runs once per changed element, not once per assignment.
                If Not Value(IMak).Equals(bStavkiArt(IMak)) Then
                    bStavkiArt(IMak) = Value(IMak)
                    ObrabCepnat(True) 'dodadeno 04.05.2003
                End If
            Next
        End Set
    End Property
End Class
