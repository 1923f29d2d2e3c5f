''' <summary>
''' Keeps a list of LstPoeniIznos rows, each pairing a Poeni_Od to Poeni_Do points range with a
''' voucher amount and a flag. The rows are loaded from sp_PodigniLstPoeniIznos and saved through
''' sp_ZacuvajLstPoeniIznos. PodigniDodatno fills bStavkiParic, StavkiLstPoeniIznos replaces it and
''' calls ObrabCepnat(True) on any difference, and the update hook clears the stored list before
''' writing each qualifying row. The base save and load hooks receive procedure names with no
''' parameters, while the list data moves in the Dodatno methods. Key hooks are empty and
''' KompletenKluc always returns True.
''' </summary>
Public Class BazaLstPoeniIznos
    Inherits BazaOpstObj

#Region " Events "
    Public Event DodeliOdObj()
#End Region

#Region " Strukturi "
    ''' <summary>
    ''' As a structure, copies made by Array.Copy or by assignment are independent values, and
    ''' Equals in the property setter compares all four fields.
    ''' </summary>
    Public Structure LstPoeniIznos
        Public Poeni_Od As Decimal
        Public Poeni_Do As Decimal
        Public Iznos_Vouch As Decimal
        Public DogFlag As String
    End Structure
#End Region

#Region " Vnatresni Atributi "
    ''' <summary>
    ''' Nothing until loaded or set; a load that returns no rows leaves a zero-length array.
    ''' </summary>
    Private bStavkiParic() As LstPoeniIznos
#End Region

    Public Overrides Function InternoIme() As String
        Return "LstPoeniIznos"
    End Function
    Protected Overrides Sub KlucReset()
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal ID As Integer)
    End Sub
    ''' <summary>
    ''' Drops the list and raises DodeliOdObj, just as DodatnoRaise does.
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
    ''' The base save hooks get a procedure name with no parameters; the points rows are written by
    ''' DodatnoNov.
    ''' </summary>
    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto_2"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajNisto_2"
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
            .CommandText = "sp_BrisiLstPoeniIznos"
            .Parameters.Clear()
        End With
    End Sub
#End Region

#Region " VoRed KompletenKluc "
    ''' <summary>
    ''' Fails with the literal message Nedefiniran when eSostojba is Nedefiniran, and otherwise
    ''' returns True.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        Dim strPorVoRed As String
        Dim strPoleVoRed, strNevneseno As String
        strNevneseno = resTek.GetStrRob("nevneseno")
        strPoleVoRed = resTek.GetStrRob("pole")

        strPorVoRed = ""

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

            If DaliSifra = True Then
            End If
        Catch Ex As Exception
            ' Exceptions are shown in a message box and not rethrown; sqlRead is never read here.
            MsgBox(Ex.Message & Ex.Source & Ex.GetBaseException.ToString)
        End Try
    End Sub

#Region " Podigni "
    Private Function SebePodigni() As Boolean
        Return Podigni(True, PodigniOpcii.PostoiNepostoi, Nothing)
    End Function


    ''' <summary>
    ''' Uses its own command on cnTek, grows the array in blocks of 100 and trims it to the rows
    ''' read. With 101 rows, Brojac reaches 100 without any growth. A 102nd row grows the array to
    ''' 0..200, and the trim then leaves 0..101.
    ''' </summary>
    Protected Overrides Sub PodigniDodatno(ByVal cnTek As System.Data.SqlClient.SqlConnection)

        Dim cmdPomosno As New SqlClient.SqlCommand
        Dim sqlRead As SqlClient.SqlDataReader
        Dim Brojac As Integer = -1
        Dim MaxNum As Integer = 100
        Dim TekBr As Integer

        ReDim bStavkiParic(MaxNum)

        With cmdPomosno
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniLstPoeniIznos"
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
            bStavkiParic(TekBr).Poeni_Od = Konv.ObjVoDec(sqlRead("Poeni_Od"))
            bStavkiParic(TekBr).Poeni_Do = Konv.ObjVoDec(sqlRead("Poeni_Do"))
            bStavkiParic(TekBr).Iznos_Vouch = Konv.ObjVoDec(sqlRead("Iznos_Vouch"))
            ' Konv.ObjVoStr converts the DodFlag column value into the DogFlag field.
            bStavkiParic(TekBr).DogFlag = Konv.ObjVoStr(sqlRead("DodFlag"))

        Loop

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
    ''' Writes each qualifying element with sp_ZacuvajLstPoeniIznos on the same MojCmd, clearing its
    ''' parameters for each row. With a Nothing list it exits at once and returns the default False.
    ''' </summary>
    Protected Overrides Function DodatnoNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean
        Dim Poeni_Od, Poeni_Do, Iznos_Vouch As Decimal
        Dim Dodfl As String

        Dim brojac As Integer
        If bStavkiParic Is Nothing Then
            Exit Function
        Else
            For brojac = 0 To UBound(bStavkiParic)
                Poeni_Od = bStavkiParic(brojac).Poeni_Od
                Poeni_Do = bStavkiParic(brojac).Poeni_Do
                Iznos_Vouch = bStavkiParic(brojac).Iznos_Vouch
                Dodfl = bStavkiParic(brojac).DogFlag

                ' A row needs non-negative points bounds, a non-negative voucher amount and a
                ' flag. In VB a Nothing string compares equal to an empty string, so a row whose
                ' flag is Nothing is skipped too.
                If Poeni_Od >= 0 And Poeni_Do >= 0 And Iznos_Vouch >= 0 And Dodfl <> "" Then

                    With MojCmd
                        .CommandText = "sp_ZacuvajLstPoeniIznos"
                        .Parameters.Clear()
                        .Parameters.Add(New SqlClient.SqlParameter("@Poeni_Od", Poeni_Od))
                        .Parameters.Add(New SqlClient.SqlParameter("@Poeni_Do", Poeni_Do))
                        .Parameters.Add(New SqlClient.SqlParameter("@Iznos_Vouch", Iznos_Vouch))
                        .Parameters.Add(New SqlClient.SqlParameter("@DodFlag", Dodfl))
                        .ExecuteNonQuery()

                    End With
                End If
            Next brojac
        End If

        Return True
    End Function

    ''' <summary>
    ''' Delete, then insert: the whole stored list is replaced, and running the insert first would
    ''' let the delete remove it. The inner results are ignored.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand) As Boolean

        ' Called with no parameters, so sp_BrisiLstPoeniIznos receives no key.
        With MojCmd
            .CommandText = "sp_BrisiLstPoeniIznos"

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
    ''' A different length reallocates the store and marks the object changed. Elements are then compared one by one, and only
    ''' differing ones are replaced, each marking the object changed.
    ''' </summary>
    Public Property StavkiLstPoeniIznos() As LstPoeniIznos()
        Get
            ' Returns the stored array itself, so editing its elements in place skips ObrabCepnat.
            Return bStavkiParic
        End Get
        Set(ByVal Value As LstPoeniIznos())
            ' Clearing calls ObrabCepnat only when a list was held, so setting Nothing twice in a
            ' row marks the change once.
            If Value Is Nothing Then
                If bStavkiParic IsNot Nothing Then
                    ObrabCepnat(True)
                End If
                bStavkiParic = Nothing
            Else
                Dim bound As Integer
                Dim brojac As Integer

                bound = UBound(Value)
                Dim ValMat(bound) As LstPoeniIznos
                ' ValMat holds copies of the caller's elements. Since they are structures, later
                ' edits to the caller's array do not reach bStavkiParic.
                Array.Copy(Value, ValMat, bound + 1)

                If bStavkiParic Is Nothing OrElse ValMat.Length <> bStavkiParic.Length _
                Then
                    ReDim bStavkiParic(bound)
                    ObrabCepnat(True)
                End If

                For brojac = 0 To bound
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
