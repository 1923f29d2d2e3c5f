' Holds one passenger group (key code and name) together with the codes of its passengers, and
' supplies stored-procedure commands and parameters to the inherited data-object machinery. The
' main row goes through ParamNov, ParamIzm, ParamBrisi and ParamPodigni with Smesti. The passenger
' rows go through DodatnoNov, DodatnoIzm and DodatnoBrisi, and PodigniDodatno loads them through
' SmestiOrgEd. All of these share the key field bSif_GrPat and the array bSifraPat, where an empty
' string marks an unused slot. Property setters call ObrabCepnat(True) only when a value really
' changes.
Option Strict On
Option Explicit On 
Imports System.Data.SqlClient
Public Class BazaGrPat : Inherits BazaOpstObj
#Region "Nastani i svojstva"
    Private bSif_GrPat, bImeGrPat As String
    ''' <summary>
    ''' Codes of the passengers in the group; reset and an empty load both leave one empty element
    ''' rather than an empty array.
    ''' </summary>
    Private bSifraPat() As String
    Private pSif_GrPat As String 'Privremena
    '#####Nastani/events#####
    Public Event DodeliOdObj()


#End Region

    ''' <summary>
    ''' Ime na vnatresna tabela
    ''' </summary>
    Public Overrides Function InternoIme() As String
        Return "GrPat"
    End Function
    Protected Overrides Sub KlucReset()
        bSif_GrPat = ""
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSif_GrPat = Sifra.Trim
    End Sub

    Public Overrides Sub DrugoReset()
        bImeGrPat = ""
        ' Keeping one empty slot lets the UBound-based loops in DodatnoNov and DajNizaPatnici run
        ' without special handling for an empty group.
        ReDim bSifraPat(0)
        bSifraPat(0) = ""
        ' Listeners of DodeliOdObj are told to refresh only after the fields have been cleared.
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
#Region "Co"
    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlCommand) As Boolean
        Dim inti As Integer
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_ZacuvajSGrPat"
            ' One insert runs per non-empty code, and parameters are cleared each time because the
            ' same command is reused. Convert.ToInt16 throws on a non-numeric code or one outside
            ' Int16 range, such as "40000".
            For inti = 0 To UBound(bSifraPat)
                If bSifraPat(inti) <> "" Then
                    .Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sif_GrPat", bSif_GrPat))
                    .Parameters.Add(New SqlParameter("@Sifra_Pat", Convert.ToInt16(bSifraPat(inti))))
                    .ExecuteNonQuery()
                End If
            Next
        End With
        Return True
    End Function
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlCommand) As Boolean
        ' An update replaces the membership wholesale: every member row for the group key is
        ' deleted, then the current array is inserted again.
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlCommand) As Boolean
        'Zatoa sto edna GrupaPatnici moze da ima povek patnici
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            ' Removes all SGRPAT rows for the group key through a generic procedure that takes the
            ' key and a table name.
            .CommandText = "sp_BrisiMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", bSif_GrPat))
            .Parameters.Add(New SqlParameter("@Tabela", "SGRPAT"))
            .ExecuteNonQuery()
        End With
        Return True
    End Function
#Region "Podigni"
    Protected Overrides Sub PodigniDodatno(ByVal pSif_GrPat As String, ByVal cnTek As SqlConnection)
        'Podigni gi patnicite od grupata
        Dim MojCmd As New SqlClient.SqlCommand
        Dim SqlReadbark As SqlClient.SqlDataReader
        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_lkpSGrPat"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sif_GrPat", pSif_GrPat))
        End With
        ' The reader is closed and the command disposed in Finally, even if SmestiOrgEd throws
        ' while reading.
        SqlReadbark = MojCmd.ExecuteReader
        Try
            SmestiOrgEd(SqlReadbark)
        Finally
            SqlReadbark.Close()
            MojCmd.Dispose()
        End Try
    End Sub
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pSif_GrPat As String)
        'Overrided
        With MojCmd
            pSif_GrPat = pSif_GrPat
            ' Loads the GRPAT row by key through the same generic pattern used for deletes.
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", pSif_GrPat))
            .Parameters.Add(New SqlParameter("@Tabela", "GRPAT"))
        End With
    End Sub


#End Region


    ''' <summary>
    ''' Insert and update send the same two parameters; only the procedure name differs.
    ''' </summary>
    Private Sub ParamZaednicki(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sif_GrPat", bSif_GrPat))
            .Parameters.Add(New SqlParameter("@Ime_GrPat", bImeGrPat))
        End With
    End Sub
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajGrPat"
            .Parameters.Clear()
            ParamZaednicki(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniGrPat"
            .Parameters.Clear()
            ParamZaednicki(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            ' Deletes the main GRPAT row; the member rows are removed separately by DodatnoBrisi.
            .CommandText = "SP_BrisiMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", bSif_GrPat))
            .Parameters.Add(New SqlParameter("@Tabela", "GRPAT"))
        End With

    End Sub
#Region "Contrl"


#End Region
#End Region
    ''' <summary>
    ''' Dali redot vo data baza validen
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        ' All messages are built from resource strings looked up through resTek.
        Dim bPole As String = resTek.GetStrRob("nevneseno")
        Dim sPole As String = resTek.GetStrRob("pole")
        Dim sGreska As String = ""
        ' Checks run in order and stop at the first failure: undefined state, then an empty key,
        ' then an empty name.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        'Sifra
        If bSif_GrPat = "" Then
            NasaGreska.Poraka = resTek.GetStrRob("neokpole") & " " & resTek.GetStrRob("p-gr_orged")
            Return False
        End If
        'Pole
        If bImeGrPat = "" Then
            sGreska = resTek.GetStrRob("Ime")
        End If
        If sGreska <> "" Then
            ' For a group with key "5" and an empty name, the message is the "nevneseno" text,
            ' then the "pole" text, then the "Ime" text.
            NasaGreska.Poraka = bPole & sPole & sGreska
            Return False
        End If
        Return True
    End Function


#Region "POMOSNI"
    ''' <summary>
    ''' Smestuvanje na redot od bazata
    ''' </summary>
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        ' A read error is shown in a message box and not passed on, so a missing column can leave
        ' the fields partly filled.
        Try
            ' With DaliSifra False, the current key is kept and only the name is read.
            If DaliSifra Then
                bSif_GrPat = Convert.ToString(sqlRead("sif_grpat")).Trim
            End If
            bImeGrPat = Convert.ToString(sqlRead("ime_grpat")).Trim

        Catch vEx As Exception
            MsgBox(vEx.Message & vEx.Source & vEx.GetBaseException.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Smestuvanje na patnicite od grupata
    ''' </summary>
    Private Sub SmestiOrgEd(ByVal sqlReadbark As SqlClient.SqlDataReader)
        'Pocetna golemina na nizata za patnicite vo grupata
        Dim MAXORGED As Integer = 200
        Dim inti As Integer = -1
        ' The array starts with 201 slots and grows by 200 past the current index. With 250 rows,
        ' index 201 exceeds UBound 200, so the array becomes 402 slots, and it is then trimmed to
        ' 250.
        ReDim bSifraPat(MAXORGED)
        While sqlReadbark.Read
            inti = inti + 1
            If inti > UBound(bSifraPat) Then
                ReDim Preserve bSifraPat(inti + MAXORGED)
            End If
            bSifraPat(inti) = Convert.ToString(sqlReadbark("Sifra_Pat"))
        End While
        ' When no rows were read, inti stays -1, so the group returns to a single empty slot.
        If inti < 0 Then
            ReDim bSifraPat(0)
            bSifraPat(0) = ""
        Else
            ReDim Preserve bSifraPat(inti)
        End If
    End Sub


#End Region
#Region "Svojstva"

    Public ReadOnly Property Sif_GrPat() As String
        Get
            Return bSif_GrPat
        End Get
    End Property
    Public Property ImeGrPat() As String
        Get
            Return bImeGrPat
        End Get
        Set(ByVal Value As String)
            Dim pProm As String
            pProm = Trim(Value)
            ' The value is trimmed first, so assigning "Grupa " over "Grupa" is not a change.
            If Not pProm = bImeGrPat Then
                bImeGrPat = pProm
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Patnici() As String()
        Get
            ' Returns the field array itself, so callers changing its elements bypass ObrabCepnat.
            Return bSifraPat
        End Get
        Set(ByVal Value As String())
            Dim inti As Integer, Golemina As Integer
            Dim Nova() As String
            ' Works on a copy of the incoming array; values are compared untrimmed but stored
            ' trimmed.
            Golemina = UBound(Value)
            ReDim Nova(Golemina)
            Array.Copy(Value, Nova, Golemina + 1)
            ' On a size change the field is re-dimensioned blank and the object is marked
            ' changed; positions that differ are overwritten.
            If Nova.Length <> bSifraPat.Length Then
                ReDim bSifraPat(Golemina)
                ObrabCepnat(True)
            End If
            For inti = 0 To Golemina
                If Not Nova(inti) = bSifraPat(inti) Then
                    bSifraPat(inti) = Nova(inti).Trim
                    ObrabCepnat(True)
                End If
            Next
        End Set
    End Property
    Public ReadOnly Property DajNizaPatnici() As String
        Get
            ' Joins the non-empty codes with ", ". For example, {"3","","7"} gives "3, 7", and an
            ' empty group gives "".
            Dim pProm As String = ""
            Dim inti As Integer
            For inti = 0 To UBound(bSifraPat)
                If bSifraPat(inti) <> "" Then
                    If pProm <> "" Then
                        pProm = pProm & ", "
                    End If
                    pProm = pProm & bSifraPat(inti)
                End If
            Next
            Return pProm
        End Get
    End Property

#End Region



End Class
