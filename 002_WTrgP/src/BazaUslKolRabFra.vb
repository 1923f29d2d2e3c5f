' Keeps a list of quantity-range rows in memory for a BazaOpstObj-derived record and moves it to
' and from the database through stored procedures. Each row has a from-quantity, a to-quantity, a
' rebate and three optional codes. PodigniDodatno fills bStavki from sp_PodigniUslKolRabFra. The
' Stavki property replaces rows one by one and calls ObrabCepnat(True) for each row that changed.
' DodatnoNov, DodatnoIzm and DodatnoBrisi write the list back, while the main save command is
' SP_ZacuvajNisto with no parameters. DodeliOdObj is raised after DrugoReset, DodatnoRaise and
' both public load methods.
Option Strict On
Option Explicit On 
Public Class BazaUslKolRabFra
    Inherits BazaOpstObj

    Public Event SmenetBroj()
    ''' <summary>
    ''' One row as loaded or set. Every field is held as text, including the quantities and the
    ''' rebate, so values reach the database in the form ObjVoStr produced or the caller set.
    ''' </summary>
    Public Structure StrUslKolRabFra
        Dim Od_Kolic As String
        Dim Do_Kolic As String
        Dim Rabat As String
        Dim Sifra_Tip As String
        Dim Sifra_Podelba As String
        Dim Tip_Podelba As String
    End Structure

    Public Overrides Function InternoIme() As String
        Return "Usl_KolRab_Fra"
    End Function
    Protected Overrides Sub KlucReset()
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)

    End Sub

    '*************************************************************************

    Private bStavki() As StrUslKolRabFra
    Public Event DodeliOdObj()
    Public Overrides Sub DrugoReset()
        ' An empty array rather than Nothing, so UBound in DodatnoNov gives -1 and its loop runs
        ' zero times.
        bStavki = New StrUslKolRabFra() {}
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub

    '*************************************************************************

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            ' The save command carries no row data. Each row is written separately by DodatnoNov
            ' with its own parameters.
            .CommandText = "SP_ZacuvajNisto"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            ' Clearing drops parameters left from an earlier use of the same command object.
            .Parameters.Clear()
        End With
    End Sub
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiUslKolRabFra"
            ' Here ParamKluc only clears the parameters, so the delete procedure is called with
            ' none.
            ParamKluc(MojCmd)
        End With
    End Sub
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim imaGreska As String
        Dim ocgreska As String
        Dim ocpole As String
        ocgreska = modPrv.resTek.GetStrRob("nevneseno")
        ocpole = modPrv.resTek.GetStrRob("pole")
        imaGreska = ""
        ' Only the Nedefiniran state fails. Any other state passes with no field checks.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        If imaGreska <> "" Then
            NasaGreska.Poraka = ocgreska & ocpole & imaGreska
            Return False
        End If
        Return True
    End Function
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Dim i As Integer
        i = -1
        Try
            ' No columns are read here; the rows are loaded by PodigniDodatno.
            If DaliSifra Then
            End If


        Catch ex As Exception
            MsgBox(ex.Message + ex.Source + ex.GetBaseException.ToString)
        End Try

    End Sub
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As SqlClient.SqlConnection)
        Dim sqlRead As SqlClient.SqlDataReader
        Dim MojCmd As New SqlClient.SqlCommand
        Dim bPosledno As Integer
        Dim bAlocirano As Integer

        bPosledno = -1
        ' Starts with 101 slots (0..100) and grows by 100. The 102nd row has index 101, which is
        ' greater than 100, so the bound becomes 200 and Preserve keeps the rows already read.
        bAlocirano = 100
        ReDim bStavki(bAlocirano)

        With MojCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniUslKolRabFra"

            ParamKluc(MojCmd)
        End With

        sqlRead = MojCmd.ExecuteReader
        While sqlRead.Read
            bPosledno = bPosledno + 1

            If bPosledno > bAlocirano Then
                bAlocirano = bAlocirano + 100
                ReDim Preserve bStavki(bAlocirano)
            End If
            With bStavki(bPosledno)
                .Od_Kolic = ObjVoStr(sqlRead("Od_Kolic"))
                .Do_Kolic = ObjVoStr(sqlRead("Do_Kolic"))
                .Rabat = ObjVoStr(sqlRead("Rabat"))
                .Sifra_Tip = ObjVoStr(sqlRead("Sifra_Tip"))
                .Sifra_Podelba = ObjVoStr(sqlRead("Sifra_Podelba"))
                .Tip_Podelba = ObjVoStr(sqlRead("Tip_Podelba"))
            End With
        End While
        ' Trims the array to the rows actually read. For example, 5 rows leave indices 0..4, and
        ' no rows gives bound -1, an empty array.
        ReDim Preserve bStavki(bPosledno)
        sqlRead.Close()
    End Sub
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)

        With MojCmd

            .CommandText = "sp_PodigniUslKolRabFra"

            ParamKluc(MojCmd)
        End With
    End Sub
    Protected Overrides Function DodatnoNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Dim i As Integer
        With MojCmd
            For i = 0 To UBound(bStavki)
                ' Rows with an empty from-quantity are skipped rather than saved.
                If bStavki(i).Od_Kolic <> "" Then
                    .CommandText = "SP_ZacuvajUslKolRabFra"
                    ' ParamKluc clears the parameters left by the previous row, since the same
                    ' command is reused inside the loop.
                    ParamKluc(MojCmd)
                    .Parameters.Add(New SqlClient.SqlParameter("@Od_Kolic", bStavki(i).Od_Kolic))
                    .Parameters.Add(New SqlClient.SqlParameter("@Do_Kolic", bStavki(i).Do_Kolic))
                    .Parameters.Add(New SqlClient.SqlParameter("@Rabat", bStavki(i).Rabat))
                    ' Empty codes become DBNull, so the columns are stored as NULL instead of
                    ' empty strings.
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Tip", IIf(bStavki(i).Sifra_Tip = "", System.DBNull.Value, bStavki(i).Sifra_Tip)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Sifra_Podelba", IIf(bStavki(i).Sifra_Podelba = "", System.DBNull.Value, bStavki(i).Sifra_Podelba)))
                    .Parameters.Add(New SqlClient.SqlParameter("@Tip_Podelba", IIf(bStavki(i).Tip_Podelba = "", System.DBNull.Value, bStavki(i).Tip_Podelba)))
                    .ExecuteNonQuery()
                End If
            Next
        End With
        Return True
    End Function
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        ' Replaces the stored rows by deleting first and then inserting the whole list, so rows
        ' removed from bStavki do not stay in the table.
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        With MojCmd
            .CommandText = "sp_BrisiUslKolRabFra"
            .Parameters.Clear()
            ParamKluc(MojCmd)
            .ExecuteNonQuery()
        End With
        Return True
    End Function

    '*************************************************************************

    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()

        End With
    End Sub
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
        End With
    End Sub
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        Return True
    End Function
    Public Overloads Function Podigni(ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean
        Dim Rezultat As Boolean
        ' False selects the plain load in the base overload. DodeliOdObj is raised whether or not
        ' the load succeeded.
        Rezultat = Podigni(False, OpcPostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
        Return Rezultat
    End Function

    Public Function SebePodigni() As Boolean
        Dim NasaGreska As Greski
        Dim bv As Boolean
        ' Error details filled into the local NasaGreska are dropped, and callers see only the
        ' Boolean.
        bv = Podigni(True, PodigniOpcii.PostoiNepostoi, NasaGreska)
        RaiseEvent DodeliOdObj()
        Return bv
    End Function


    Public Property Stavki() As StrUslKolRabFra()
        Get
            Return bStavki
        End Get
        Set(ByVal Value() As StrUslKolRabFra)
            ' Nothing clears the list without calling ObrabCepnat.
            If Value Is Nothing Then
                bStavki = Nothing
                Exit Property
            End If
            Dim i As Integer
            Dim j As Integer
            j = UBound(Value)

            ' Works on a copy, so later edits to the caller's array do not reach bStavki.
            Dim JSP(j) As StrUslKolRabFra
            Array.Copy(Value, JSP, j + 1)

            If bStavki Is Nothing OrElse JSP.Length <> bStavki.Length Then
                ' ReDim without Preserve resets every slot to Nothing fields. The loop below then
                ' treats each incoming row as changed unless that row is also all Nothing.
                ReDim bStavki(j)
            End If
            For i = 0 To j
                ' Equals on the boxed structure compares field by field. For example, rows that
                ' differ only in Rabat count as changed, and ObrabCepnat(True) is called once per
                ' changed row.
                If CType(JSP(i), ValueType).Equals(bStavki(i)) = False Then
                    bStavki(i) = JSP(i)
                    ObrabCepnat(True)
                End If
            Next
        End Set
    End Property


End Class
