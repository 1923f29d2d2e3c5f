' Holds the ordered list of phases for one production process, keyed by the process code, and
' stores it as child rows. The object's own insert and update commands are pointed at
' sp_ZacuvajNisto with no parameters. DodatnoNov writes each phase row, DodatnoBrisi removes every
' row for the key, and DodatnoIzm rewrites the list by deleting and then reinserting it.
' PodigniDodatno reads the rows into bStavki. Assigning a non-empty Sifra_PProces triggers a
' reload through SebePodigni. The Stavki setter copies the incoming array and calls
' ObrabCepnat(True) for each difference it finds.
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Public Class BazaProizProcesFazi
    Inherits BazaOpstObj

    Public Event DodeliOdObj()

    ''' <summary>
    ''' Every field is a string; in DodatnoNov an empty string in the four reference codes is sent
    ''' as DBNull.
    ''' </summary>
    Public Structure ProcesFazi
        Dim Sifra_PFaza As String
        Dim Ime_PFaza As String
        Dim RbrFaza As String
        Dim DodOpisFaza As String
        Dim Sifra_Faza_Kalo1 As String
        Dim ImeKalo1 As String
        Dim Sifra_Faza_Kalo2 As String
        Dim ImeKalo2 As String
        Dim Sifra_PFaza_Treb As String
        Dim Sifra_PFaza_Priem As String
    End Structure

    ''' <summary>
    ''' An empty list is kept as a zero-length array from ReDim (-1), so UBound returns -1 and the
    ''' For loops run zero times.
    ''' </summary>
    Private bStavki() As ProcesFazi
    Private bSifra_PProces As String

    ''' <summary>
    ''' Integer form of the key passed to Podigni; bSifra_PProces holds the same value as a string.
    ''' </summary>
    Private pSifra_PProces As Integer


    Public Sub BrisiStavki()
        ' Empties the list without calling ObrabCepnat or raising DodeliOdObj, unlike DrugoReset
        ' and assigning Nothing to Stavki.
        ReDim bStavki(-1)
    End Sub
    Public Overrides Function InternoIme() As String
        Return "ProizProcesFazi"
    End Function
    Protected Overrides Sub KlucReset()
        bSifra_PProces = ""
    End Sub
    ''' <summary>
    ''' Empty; the key is set through Podigni or the Sifra_PProces property instead.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal ID As Integer)
    End Sub
    Public Overrides Sub DrugoReset()
        ReDim bStavki(-1)
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
    ''' <summary>
    ''' The Stavki getter returns the stored array itself, so edits made to its elements bypass the
    ''' setter; this lets callers flag such edits as a change.
    ''' </summary>
    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub

    ''' <summary>
    ''' The phases have no header row of their own, so the main insert and update run
    ''' sp_ZacuvajNisto without parameters, and the rows are written in DodatnoNov.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        'nikogas
        With MojCmd
            .CommandText = "sp_ZacuvajNisto"
            .Parameters.Clear()
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajNisto"
            .Parameters.Clear()
        End With
    End Sub

    ''' <summary>
    ''' Clears the parameters and adds the key as a string, without integer conversion; every phase
    ''' command starts from this.
    ''' </summary>
    Protected Sub ParamKluc(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_PProces", bSifra_PProces))
        End With
    End Sub
    Private Sub ParamOpst(ByVal mojCmd As System.Data.SqlClient.SqlCommand, ByVal Nov As Boolean)
        With mojCmd
            Call ParamKluc(mojCmd)
        End With
    End Sub
    Protected Overrides Sub SmestiID(ByVal NovCmd As System.Data.SqlClient.SqlCommand, ByVal ParalDok As Boolean)
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiProizProcesFazi"
            Call ParamKluc(MojCmd)
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        Dim m2 As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim m3 As String = modPrv.resTek.GetStrRob("pole")
        Dim Ednas As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran" : Return False
        End If

        If eSostojba = SostDataObj.DefiniranNov Then
            'nikogas
        End If

        If Ednas <> "" Then
            NasaGreska.Poraka = m2 & m3 & Ednas : Return False
        End If

        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Dim Procent As Integer = -1
        Try

            If DaliSifra Then
                bSifra_PProces = Konv.ObjVoStr(sqlRead("Sifra_PProces"))
            End If

        Catch myException As Exception
            MsgBox(myException.Message & myException.Source & myException.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Starts with 101 slots, 0 to 100, and grows in blocks of 100 slots while rows arrive.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As System.Data.SqlClient.SqlConnection)
        Dim i As Integer
        Dim cmdTek As New SqlClient.SqlCommand
        Dim Procent As Integer = -1
        Dim MaxBroj As Integer = 100

        ReDim bStavki(MaxBroj)

        Dim sqlRead As SqlDataReader
        Dim pr As Integer

        Dim ttTmp As String
        Dim vacnt As Integer


        With cmdTek
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniProizProcesFazi"
            Call ParamKluc(cmdTek)
        End With

        sqlRead = cmdTek.ExecuteReader

        ' Procent starts at -1, so the first row goes to index 0. The 102nd row makes Procent 101,
        ' which is over 100, so MaxBroj becomes 200 and the array is grown to 201 slots, keeping
        ' its contents.
        Do While sqlRead.Read = True
            Procent = Procent + 1
            If Procent > MaxBroj Then
                MaxBroj = MaxBroj + 100
                ReDim Preserve bStavki(MaxBroj)
            End If
            pr = Procent

            bStavki(pr).RbrFaza = Konv.ObjVoStr(sqlRead("RbrFaza"))
            bStavki(pr).Sifra_PFaza = Konv.ObjVoStr(sqlRead("Sifra_PFaza"))

            bStavki(pr).Ime_PFaza = Konv.ObjVoStr(sqlRead("Ime_PFaza"))
            bStavki(pr).DodOpisFaza = Konv.ObjVoStr(sqlRead("DodOpisFaza"))

            bStavki(pr).Sifra_Faza_Kalo1 = Konv.ObjVoStr(sqlRead("Sifra_Faza_Kalo1"))
            bStavki(pr).ImeKalo1 = Konv.ObjVoStr(sqlRead("ImeKalo1"))

            bStavki(pr).Sifra_Faza_Kalo2 = Konv.ObjVoStr(sqlRead("Sifra_Faza_Kalo2"))
            bStavki(pr).ImeKalo2 = Konv.ObjVoStr(sqlRead("ImeKalo2"))

            bStavki(pr).Sifra_PFaza_Priem = Konv.ObjVoStr(sqlRead("Sifra_PFaza_Priem"))
            bStavki(pr).Sifra_PFaza_Treb = Konv.ObjVoStr(sqlRead("Sifra_PFaza_Treb"))
        Loop
        ' Trims the array to the rows actually read; with no rows Procent is still -1, which
        ' leaves an empty array.
        ReDim Preserve bStavki(Procent)
        sqlRead.Close()
    End Sub


    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniProizProcesFazi"
            .Parameters.Clear()
            Call ParamKluc(MojCmd)
        End With
    End Sub

    Protected Overrides Function DodatnoNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Dim mSql As String
        Dim i As Integer

        With MojCmd
            ' One insert per phase; rows are skipped when the key is empty or the phase code is
            ' blank. ParamKluc clears the parameters on each pass, so rows do not share
            ' parameters.
            For i = 0 To UBound(bStavki)
                If bSifra_PProces <> "" AndAlso bStavki(i).Sifra_PFaza.Trim <> "" Then
                    .CommandText = "sp_ZacuvajProizProcesFazi"
                    Call ParamKluc(MojCmd)
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_PFaza", bStavki(i).Sifra_PFaza))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@RbrFaza", bStavki(i).RbrFaza))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@DodOpisFaza", bStavki(i).DodOpisFaza))
                    ' IIf sends DBNull for an empty code so the column receives NULL instead of an
                    ' empty string; the name fields are passed as they are.
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Faza_Kalo1", IIf(bStavki(i).Sifra_Faza_Kalo1 = "", DBNull.Value, bStavki(i).Sifra_Faza_Kalo1)))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@ImeKalo1", bStavki(i).ImeKalo1))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_Faza_Kalo2", IIf(bStavki(i).Sifra_Faza_Kalo2 = "", DBNull.Value, bStavki(i).Sifra_Faza_Kalo2)))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@ImeKalo2", bStavki(i).ImeKalo2))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_PFaza_Priem", IIf(bStavki(i).Sifra_PFaza_Priem = "", DBNull.Value, bStavki(i).Sifra_PFaza_Priem)))
                    .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_PFaza_Treb", IIf(bStavki(i).Sifra_PFaza_Treb = "", DBNull.Value, bStavki(i).Sifra_PFaza_Treb)))
                    .ExecuteNonQuery()
                End If
            Next
        End With
        Return True
    End Function

    Protected Overrides Function DodatnoIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        ' Deletion must come first, or the rows just inserted would be removed. The results of
        ' both calls are ignored and True is returned.
        Call DodatnoBrisi(MojCmd)
        Call DodatnoNov(MojCmd)
        Return True
    End Function

    ''' <summary>
    ''' Removes every phase row for the current key in one call.
    ''' </summary>
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        With MojCmd
            .CommandText = "sp_BrisiProizProcesFazi"
            Call ParamKluc(MojCmd)
            .ExecuteNonQuery()
        End With
        Return True
    End Function
    Private Sub ParamKluc_OdParam(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New System.Data.SqlClient.SqlParameter("@Sifra_PProces", bSifra_PProces))
        End With
    End Sub

    ''' <summary>
    ''' GledajBroj is not used; the key counts as complete whenever its string is non-empty.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_PProces <> "" Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Stores both forms of the key, then loads through the base class with False; the event is
    ''' raised whether or not the load succeeded.
    ''' </summary>
    Public Overloads Function Podigni(ByVal wSifra_PProces As Integer, ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        pSifra_PProces = wSifra_PProces
        bSifra_PProces = CStr(wSifra_PProces)
        Podigni = MyBase.Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function

    ''' <summary>
    ''' Loads with True and PostoiNepostoi; the error object is local, so any error details are
    ''' discarded.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        SebePodigni = MyBase.Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
    End Function
    Public Property Sifra_PProces() As String
        Get
            Return bSifra_PProces
        End Get
        Set(ByVal Value As String)
            ' The value is stored untrimmed. Any non-empty value reloads and replaces bStavki,
            ' while assigning "" keeps the current phases.
            bSifra_PProces = Value
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property

    Public Property Stavki() As ProcesFazi()
        Get
            Return bStavki
        End Get
        Set(ByVal Value As ProcesFazi())
            Dim i As Integer
            ' Nothing clears the list and flags a change only if there were phases before.
            If Value Is Nothing Then
                If bStavki IsNot Nothing AndAlso bStavki.Length > 0 Then
                    ObrabCepnat(True)
                End If
                ReDim bStavki(-1)
            Else
                Dim UB As Integer
                UB = UBound(Value)
                Dim TmpValue(UB) As ProcesFazi
                ' Structures are value types, so Array.Copy gives TmpValue its own element copies,
                ' independent of the caller's array.
                Array.Copy(Value, TmpValue, UB + 1)
                ' A length change reallocates blank elements, so every element that differs from a
                ' default ProcesFazi then also calls ObrabCepnat in the loop.
                If bStavki Is Nothing OrElse TmpValue.Length <> bStavki.Length Then
                    ReDim bStavki(UB)
                    ObrabCepnat(True)
                End If
                For i = 0 To UB
                    ' Equals on the structure compares it field by field. Example: with equal
                    ' lengths of 3 where only index 1 differs, one element is replaced and
                    ' ObrabCepnat is called once.
                    If Not TmpValue(i).Equals(bStavki(i)) Then
                        bStavki(i) = TmpValue(i)
                        ObrabCepnat(True)
                    End If
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' Lets callers raise DodeliOdObj on demand, for example after changing the list.
    ''' </summary>
    Public Sub DodeliStavki()
        RaiseEvent DodeliOdObj()
    End Sub
End Class
