''' <summary>
''' Holds a list of LstPartic rows, each with Iznos_Od and Iznos_Do bounds and Izn_Partic, Izn_Marza
''' and Preth_Marza amounts, and maps the list to stored procedures through the BazaOpstObj
''' overrides. PodigniDodatno reads every row from sp_PodigniLstPartic into bStavkiParic. The
''' StavkiLstPartic property replaces that array and calls ObrabCepnat(True) whenever something
''' differs. On save, the base parameter hooks receive a procedure name with no parameters, while
''' DodatnoNov writes the rows one by one, and DodatnoIzm deletes the stored list before writing it
''' again. No key fields are kept, so the key hooks are empty and KompletenKluc always returns True.
''' </summary>
Public Class BazaLstPartic
    Inherits BazaOpstObj

#Region " Events "
    Public Event DodeliOdObj()
#End Region

#Region " Vnatresni Atributi "
    ''' <summary>
    ''' Backing store for the list. It is Nothing until loaded or set, and after a load its upper
    ''' bound is exactly the index of the last row read.
    ''' </summary>
    Private bStavkiParic() As LstPartic
#End Region

    Public Overrides Function InternoIme() As String
        Return "LstPartic"
    End Function
    Protected Overrides Sub KlucReset()
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal ID As Integer)
    End Sub
    ''' <summary>
    ''' Drops the whole list and raises DodeliOdObj, so subscribers hear of a reset the same way
    ''' they hear of DodatnoRaise.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bStavkiParic = Nothing
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()

    End Sub

    'Imam metod koj go povikuva subclasata, za da go startuva processot na forsiranje
    Public Sub ForsCepnat()
        ObrabCepnat(True)
    End Sub

    'SHAREABLE CODE
#Region " Zacuvaj "
    ''' <summary>
    ''' Both the new and the changed paths give the base command a procedure with no parameters; the
    ''' list rows themselves are written by DodatnoNov.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()

        End With

    End Sub
#End Region

#Region " Brisi "
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiLstPartic"
            .Parameters.Clear()
        End With
    End Sub
#End Region

#Region " VoRed KompletenKluc "
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        Dim strPorVoRed As String
        Dim strPoleVoRed, strNevneseno As String
        strNevneseno = resTek.GetStrRob("nevneseno")
        strPoleVoRed = resTek.GetStrRob("pole")

        strPorVoRed = ""

        ' Validation fails with the literal message Nedefiniran when eSostojba is Nedefiniran.
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        If strPorVoRed <> "" Then
            NasaGreska.Poraka = strNevneseno & strPoleVoRed & strPorVoRed
            Return False
        End If

        Return True
    End Function
    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        Return True
    End Function
#End Region

    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Dim VrTip As Integer = -1
        Try

            ' Nothing is read from sqlRead here; the list rows come from PodigniDodatno.
            If DaliSifra = True Then
            End If
        Catch Ex As Exception
            ' Any exception is shown in a message box and is not rethrown, so the caller
            ' continues.
            MsgBox(Ex.Message & Ex.Source & Ex.GetBaseException.ToString)
        End Try
    End Sub

#Region " Podigni "
    Private Function SebePodigni() As Boolean
        Return Podigni(True, PodigniOpcii.PostoiNepostoi, Nothing)
    End Function


    ''' <summary>
    ''' Reads the list with its own command on the given connection.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As System.Data.SqlClient.SqlConnection)

        Dim cmdPomosno As New SqlClient.SqlCommand
        Dim sqlRead As SqlClient.SqlDataReader
        Dim Brojac As Integer = -1
        Dim MaxNum As Integer = 100
        Dim TekBr As Integer

        ' The array grows in blocks of 100 and is trimmed at the end. With 250 rows it starts as
        ' 0..100, grows to 0..200 when Brojac reaches 101, grows to 0..300 when Brojac reaches
        ' 201, and the final trim to Brojac 249 leaves 250 elements.
        ReDim bStavkiParic(MaxNum)

        With cmdPomosno
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniLstPartic"
            .Parameters.Clear()
        End With
        sqlRead = cmdPomosno.ExecuteReader()
        Do While sqlRead.Read()
            Brojac += 1
            If Brojac > MaxNum Then
                MaxNum = MaxNum + 100
                ReDim Preserve bStavkiParic(MaxNum)
            End If
            TekBr = Brojac
            bStavkiParic(TekBr).Iznos_Od = Konv.ObjVoDec(sqlRead("Iznos_Od"))
            bStavkiParic(TekBr).Iznos_Do = Konv.ObjVoDec(sqlRead("Iznos_Do"))
            bStavkiParic(TekBr).Izn_Partic = Konv.ObjVoDec(sqlRead("Izn_Partic"))
            bStavkiParic(TekBr).Izn_Marza = Konv.ObjVoDec(sqlRead("Izn_Marza"))
            bStavkiParic(TekBr).Preth_Marza = Konv.ObjVoDec(sqlRead("Preth_Marza"))


        Loop

        ' Trims the array to the rows read. With no rows Brojac is still -1, which gives a
        ' zero-length array rather than Nothing.
        ReDim Preserve bStavkiParic(Brojac)
        sqlRead.Close()
    End Sub
#End Region

#Region " Dodatno Zacuvaj, Izmeni, Brisi "
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniNisto"
            .Parameters.Clear()

        End With

    End Sub

    ''' <summary>
    ''' Inserts one row per element through sp_ZacuvajLstPartic, reusing MojCmd and clearing its
    ''' parameters each time. A Nothing list exits at once, so the function returns its default
    ''' False and nothing is written.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Dim Iznos_Od, Iznos_Do, Izn_Partic, Izn_Marza, Preth_Marza As Decimal

        Dim brojac As Integer
        If bStavkiParic Is Nothing Then
            Exit Function
        Else
            For brojac = 0 To UBound(bStavkiParic)
                Iznos_Od = bStavkiParic(brojac).Iznos_Od
                Iznos_Do = bStavkiParic(brojac).Iznos_Do
                Izn_Partic = bStavkiParic(brojac).Izn_Partic
                Izn_Marza = bStavkiParic(brojac).Izn_Marza
                Preth_Marza = bStavkiParic(brojac).Preth_Marza

                ' Only rows with non-negative Iznos_Od, Iznos_Do and Izn_Marza are written.
                ' Izn_Partic and Preth_Marza are not checked, and a row with Iznos_Od of -1 is
                ' skipped without notice.
                If Iznos_Od >= 0 And Iznos_Do >= 0 And Izn_Marza >= 0 Then

                    With MojCmd
                        .CommandText = "sp_ZacuvajLstPartic"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlClient.SqlParameter("@Iznos_Od", Iznos_Od))
                        .Parameters.Add(New SqlClient.SqlParameter("@Iznos_Do", Iznos_Do))
                        .Parameters.Add(New SqlClient.SqlParameter("@Izn_Partic", Izn_Partic))
                        .Parameters.Add(New SqlClient.SqlParameter("@Izn_Marza", Izn_Marza))
                        .Parameters.Add(New SqlClient.SqlParameter("@Preth_Marza", Preth_Marza))
                        .ExecuteNonQuery()

                    End With
                End If
            Next brojac
        End If

        Return True
    End Function

    ''' <summary>
    ''' Replaces the stored list as a whole. The delete must run first, or it would remove the rows
    ''' just inserted. The results of both calls are ignored and True is returned.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean

        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean

        ' sp_BrisiLstPartic is called with no parameters, so no row key or filter is passed to it.
        With MojCmd
            .CommandText = "sp_BrisiLstPartic"

            .Parameters.Clear()
            .ExecuteNonQuery()
        End With

        Return True

    End Function
#End Region

    'ENDOF SHAREABLE CODE

    'PRIVATE CODE
#Region " Parametri "
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd

        End With
    End Sub

    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd

        End With
    End Sub
#End Region

#Region " Properties "
    ''' <summary>
    ''' Get returns the stored array itself, so a caller who edits its elements in place changes the
    ''' list without ObrabCepnat being called.
    ''' </summary>
    Public Property StavkiLstPartic() As LstPartic()
        Get
            Return bStavkiParic
        End Get
        Set(ByVal Value As LstPartic())
            ' A Nothing value clears the list without calling ObrabCepnat.
            If Value Is Nothing Then
                bStavkiParic = Nothing
            Else
                Dim bound As Integer
                Dim brojac As Integer

                bound = UBound(Value)
                Dim ValMat(bound) As LstPartic
                ' Copying into ValMat keeps the stored array a separate object from the caller's
                ' array.
                Array.Copy(Value, ValMat, bound + 1)

                ' On a length change, ReDim without Preserve discards the old elements, and the
                ' loop below then replaces every element that differs from a default one. For
                ' example, with 3 held and 5 given, a fresh 0..4 array is filled from ValMat.
                If bStavkiParic Is Nothing OrElse ValMat.Length <> bStavkiParic.Length _
                Then
                    ReDim bStavkiParic(bound)
                    ObrabCepnat(True)
                End If

                For brojac = 0 To bound
                    ' Each differing element calls ObrabCepnat again, so one assignment can call
                    ' it several times.
                    If Not ValMat(brojac).Equals(bStavkiParic(brojac)) Then
                        bStavkiParic(brojac) = ValMat(brojac)
                        ObrabCepnat(True)
                    End If
                Next brojac
            End If
        End Set
    End Property
#End Region


End Class
