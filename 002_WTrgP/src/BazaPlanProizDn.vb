' Holds a day-by-day production plan (date, shift, article, quantity) for one unit code across a
' date range, and loads and saves it through stored procedures. The unit code and both dates form
' the key. Once all three are set, each key setter reloads through the base class, which calls
' ParamPodigni and PodigniDodatno to fill the row array. Saving runs a no-op main procedure, then
' DodatnoNov inserts rows one by one. DodatnoIzm first deletes the range and then re-inserts the
' rows.
Option Strict On

Imports WTrgP.Konv
Imports System.Data.SqlClient

Public Class BazaPlanProizDn
    Inherits BazaOpstObj

    ''' <summary>
    ''' One plan row. ParamPodigni and PodigniDodatno read all six fields, but only the date, shift,
    ''' article and quantity are sent back on save.
    ''' </summary>
    Public Structure PlanProizDn
        Dim Datum_Pl As Date
        Dim Sifra_Smena As Integer
        Dim Ime_Smena As String
        Dim Sifra_Art As String
        Dim ImeArt As String
        Dim Kolicina As Decimal
    End Structure

    Private bStavkiPlanProizDn() As PlanProizDn
    Private bSifra_Oe As Integer
    Private bDatum_Od As Date
    Private bDatum_Do As Date

    ''' <summary>
    ''' Raised whenever the held data is reset or the base class asks for extra notification, so
    ''' listeners can refresh from this object.
    ''' </summary>
    Public Event DodeliOdObj()

    Public Overrides Function InternoIme() As String
        Return "PlanProizDn"
    End Function

    Protected Overrides Sub SmestiKluc(ByVal ID As Int32)
        'do nothing
    End Sub

    ''' <summary>
    ''' Clears only the unit code; DrugoReset clears the dates and rows.
    ''' </summary>
    Protected Overrides Sub KlucReset()
        bSifra_Oe = 0
    End Sub

    ''' <summary>
    ''' Sets both dates back to DefDatum, so KompletenKluc is False until both are set again. Also
    ''' empties the row array.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bDatum_Od = DefDatum
        bDatum_Do = DefDatum
        ReDim bStavkiPlanProizDn(-1)
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub

    ''' <summary>
    ''' Clears any earlier parameters first, so the same command can be reused for load, delete and
    ''' insert.
    ''' </summary>
    Protected Sub ParamKluc(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", bSifra_Oe))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiPlanProizDn"
            ParamKluc(MojCmd)
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", bDatum_Od))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", bDatum_Do))
        End With
    End Sub

    ''' <summary>
    ''' The main save has nothing of its own to store, so it points at a procedure that does
    ''' nothing; the rows are written in DodatnoNov.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajNisto"
            'do nothing
            .Parameters.Clear()
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajNisto"
            'do nothing
            .Parameters.Clear()
        End With
    End Sub

    ''' <summary>
    ''' Only an undefined state fails; the rows themselves are not checked here.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As WTrgP.Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        Dim VoR As String
        Dim VoErr As String = resTek.GetStrRob("nevneseno")
        Dim VoPole As String = resTek.GetStrRob("pole")

        VoR = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If eSostojba = SostDataObj.DefiniranNov Then
            'do nothing
        End If

        If VoR <> "" Then
            NasaGreska.Poraka = VoErr & VoPole & VoR
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Row data does not come from this reader; PodigniDodatno fills it with its own query. A read
    ''' error is shown in a message box and not rethrown.
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, _
            ByVal DaliSifra As Boolean)
        Dim BrojSt As Integer = -1
        Try
            If DaliSifra Then bSifra_Oe = Convert.ToInt32(sqlRead("Sifra_Oe"))
            'do nothing
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Grows the array in blocks of 100 and trims it at the end. Example: the initial ReDim gives
    ''' indices 0..100. On the 102nd row BrojRed becomes 101, which exceeds 100, so the array grows
    ''' to 0..200. With no rows BrojRed stays -1 and the final ReDim leaves an empty array.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As System.Data.SqlClient.SqlConnection)
        Dim MojCmd As New SqlClient.SqlCommand
        Dim BrojRed As Integer = -1
        Dim MaxRed As Integer = 100
        Dim sqlRead As SqlClient.SqlDataReader
        Dim VoRed As Integer

        ReDim bStavkiPlanProizDn(MaxRed)

        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniPlanProizDn"

            ParamKluc(MojCmd)
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", bDatum_Od))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", bDatum_Do))
        End With

        sqlRead = MojCmd.ExecuteReader()

        Do While sqlRead.Read
            BrojRed = BrojRed + 1
            If BrojRed > MaxRed Then
                MaxRed = MaxRed + 100
                ReDim Preserve bStavkiPlanProizDn(MaxRed)
            End If

            VoRed = BrojRed
            bStavkiPlanProizDn(VoRed).Datum_Pl = ObjVoDate(sqlRead("Datum_Pl"))
            bStavkiPlanProizDn(VoRed).Sifra_Smena = ObjVoInt(sqlRead("Sifra_Smena"))
            bStavkiPlanProizDn(VoRed).Ime_Smena = ObjVoStr(sqlRead("Ime_Smena"))
            bStavkiPlanProizDn(VoRed).Sifra_Art = ObjVoStr(sqlRead("Sifra_Art"))
            bStavkiPlanProizDn(VoRed).ImeArt = ObjVoStr(sqlRead("ImeArt"))
            bStavkiPlanProizDn(VoRed).Kolicina = ObjVoDec(sqlRead("Kolicina"))
        Loop

        ReDim Preserve bStavkiPlanProizDn(BrojRed)
        sqlRead.Close()

    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniPlanProizDn"
            ParamKluc(MojCmd)
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", bDatum_Od))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", bDatum_Do))
        End With
    End Sub

    ''' <summary>
    ''' Sends each row whose shift code is nonzero to the insert procedure. Rows with shift 0 are
    ''' skipped, which lets blank rows stay in the array. An empty array gives UBound -1, so no
    ''' insert runs.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Dim inxStavka As Int32

        With MojCmd
            For inxStavka = 0 To UBound(bStavkiPlanProizDn)
                If bStavkiPlanProizDn(inxStavka).Sifra_Smena <> 0 Then
                    .CommandText = "sp_ZacuvajPlanProizDn"
                    .Parameters.Clear()
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", bSifra_Oe))
                    .Parameters.Add(New SqlClient.SqlParameter("@Datum_Pl", bStavkiPlanProizDn(inxStavka).Datum_Pl))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Smena", bStavkiPlanProizDn(inxStavka).Sifra_Smena))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Art", bStavkiPlanProizDn(inxStavka).Sifra_Art))
                    .Parameters.Add(New SqlClient.SqlParameter("@Kolicina", bStavkiPlanProizDn(inxStavka).Kolicina))
                    .ExecuteNonQuery()
                End If
            Next
        End With

        Return True
    End Function

    ''' <summary>
    ''' The delete must come first: run after the inserts, it would receive the same unit and date
    ''' range and could remove the new rows.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        With MojCmd
            .CommandText = "sp_BrisiPlanProizDn"
            ParamKluc(MojCmd)
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Od", bDatum_Od))
            .Parameters.Add(New SqlClient.SqlParameter("@Datum_Do", bDatum_Do))
            .ExecuteNonQuery()
        End With

        Return True
    End Function

    ''' <summary>
    ''' Unlike ParamKluc, does not clear the collection, so the parameter is added to any that are
    ''' already there.
    ''' </summary>
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Oe", bSifra_Oe))
        End With
    End Sub

    ''' <summary>
    ''' All three key parts must be set. Example: unit 5 with Datum_Do still DefDatum returns False,
    ''' so no load happens. GledajBroj does not affect the result.
    ''' </summary>
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifra_Oe <> 0 _
                AndAlso bDatum_Od <> DefDatum _
                AndAlso bDatum_Do <> DefDatum Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Sets the unit code directly, so no automatic load happens, then loads once with the dates
    ''' already held.
    ''' </summary>
    Public Overloads Function Podigni(ByVal wSifra_Oe As Integer, _
           ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean

        bSifra_Oe = wSifra_Oe

        Podigni = MyBase.Podigni(False, OpcPostoi, NasaGreska)
    End Function

    ''' <summary>
    ''' NasaGreska is a local that is never returned, and the setters ignore the Boolean, so a
    ''' failed automatic load is not reported to them.
    ''' </summary>
    Private Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        Return MyBase.Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
    End Function

    ''' <summary>
    ''' Setting the unit code, Datum_Od and Datum_Do in any order loads once, on whichever completes
    ''' the key. Each later change to any part reloads again.
    ''' </summary>
    Public Property Sifra_OE() As Integer
        Get
            Sifra_OE = bSifra_Oe
        End Get
        Set(ByVal Value As Integer)
            bSifra_Oe = Value
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property

    Public WriteOnly Property Datum_Od() As Date
        Set(ByVal Value As Date)
            bDatum_Od = Value
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property

    Public WriteOnly Property Datum_Do() As Date
        Set(ByVal Value As Date)
            bDatum_Do = Value
            If KompletenKluc(True) Then
                SebePodigni()
            End If
        End Set
    End Property

    Public Property StavkiPlanProizDn() As PlanProizDn()
        Get
            StavkiPlanProizDn = bStavkiPlanProizDn
        End Get
        Set(ByVal Value() As PlanProizDn)
            Dim inxstavka As Integer
            Dim StavkiHigh As Integer

            ' A Nothing value clears the rows and is not flagged as a change.
            If Value Is Nothing Then
                bStavkiPlanProizDn = Nothing
            Else
                StavkiHigh = UBound(Value)
                Dim LatestStavki(StavkiHigh) As PlanProizDn
                ' Works on a copy, so changes the caller makes to its own array afterwards do not
                ' reach this object.
                Array.Copy(Value, LatestStavki, (StavkiHigh + 1))

                ' If the row count differs, the array is reallocated with empty rows. After that
                ' every non-empty incoming row compares unequal in the loop below and is copied.
                If bStavkiPlanProizDn Is Nothing OrElse LatestStavki.Length <> bStavkiPlanProizDn.Length Then
                    ReDim bStavkiPlanProizDn(StavkiHigh)
                    Call ObrabCepnat(True)
                End If

                For inxstavka = 0 To StavkiHigh
                    ' Structure Equals compares field values. Example: with three stored rows and
                    ' only row 2's quantity changed, only row 2 is copied.
                    If Not LatestStavki(inxstavka).Equals(bStavkiPlanProizDn(inxstavka)) Then
                        With bStavkiPlanProizDn(inxstavka)
                            .Datum_Pl = LatestStavki(inxstavka).Datum_Pl
                            .Sifra_Smena = LatestStavki(inxstavka).Sifra_Smena
                            .Ime_Smena = LatestStavki(inxstavka).Ime_Smena
                            .Sifra_Art = LatestStavki(inxstavka).Sifra_Art
                            .ImeArt = LatestStavki(inxstavka).ImeArt
                            .Kolicina = LatestStavki(inxstavka).Kolicina
                            ' Flags a change for rows that differ from what is stored. A change
                            ' in the number of rows is flagged when the array is reallocated.
                            Call ObrabCepnat(True)
                        End With
                    End If
                Next

            End If

        End Set

    End Property

End Class
