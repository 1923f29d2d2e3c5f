' Keeps one VelicSkala header, a text code and a name, together with an ordered list of
' StVelicSkalaStav lines. It supplies the hooks the inherited BazaOpstObj flow calls to load, save
' and delete both parts. A load runs ParamPodigni and Smesti for the header, then PodigniDodatno
' reads the lines into bStavki with a second procedure on the same connection. Saving writes the
' header through ParamNov or ParamIzm, then the lines through DodatnoNov or DodatnoIzm; an update
' first runs the line delete for the code and then reinserts the current lines. Every line
' statement uses bSifra_VelSkala as its key, so that field must hold the header code before they
' run.
Option Strict On
Option Explicit On
Imports System.Data.SqlClient


Public Class BazaVelicSkala
	Inherits WTrgP.BazaOpstObj

    'OVAA KLASA E PAANO SLINENA SO BazaKomintent
	'---------- EVENT -----------
	Event DodeliOdObj()
	Event SmenetBroj()

	'------- MemberVariables ----------------
    Private bSifra_VelSkala, pSifra_VelSkala As String, bIme_VelSkala As String
    ''' <summary>
    ''' After DrugoReset this is a zero-length array, and after a load its upper bound is exactly
    ''' the last row read.
    ''' </summary>
    Private bStavki() As StVelicSkalaStav
   
    Public Overrides Function InternoIme() As String
        Return "VelicSkala"
    End Function
	Protected Overrides Sub KlucReset()
		bSifra_VelSkala = ""
	End Sub
	
	Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
		bSifra_VelSkala = Sifra
	End Sub
	
	Public Overrides Sub DrugoReset()
        bIme_VelSkala = ""
        ' ReDim to -1 gives a zero-length array rather than Nothing, so UBound returns -1 and
        ' loops over it run zero times.
        ReDim bStavki(-1)
		RaiseEvent DodeliOdObj()
	End Sub
	
	Protected Overrides Sub DodatnoRaise()
		RaiseEvent DodeliOdObj()
	End Sub
	
	''' <summary>
	''' Edits made through the array returned by StavkiVelicSkala do not call ObrabCepnat. This lets
	''' a caller report such edits explicitly.
	''' </summary>
	Sub ForsCepnat()
		ObrabCepnat(True)
	End Sub
	
	Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
            .CommandText = "sp_ZacuvajVelicSkala"
			ParamOpst(MojCmd)
		End With
	End Sub
	Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
            .CommandText = "sp_IzmeniVelicSkala"
			ParamOpst(MojCmd)
		End With
	End Sub
	
	Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
            .CommandText = "sp_BrisiVelicSkala"
			.Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_VelSkala", bSifra_VelSkala))
		End With
    End Sub

	Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			.Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_VelSkala", bSifra_VelSkala))
            .Parameters.Add(New SqlParameter("@Ime_VelSkala", bIme_VelSkala))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
		
		Dim VoR As String
		Dim vo_red, pole As String
		
		vo_red = resTek.GetStrRob ("nevneseno")
		pole = resTek.GetStrRob ("pole")
		VoR = ""
		If eSostojba = SostDataObj.Nedefiniran Then
			NasaGreska.Poraka = "Nedefiniran"
			Return False
		
		Else
            ' The code is checked before the name, and only the first empty field is reported.
            If bSifra_VelSkala = "" Then
                VoR = resTek.GetStrRob("m-sifra")
		
            ElseIf bIme_VelSkala = "" Then 
                VoR = resTek.GetStrRob("m-ime")
		
            End If
        End If
		
		If VoR <> "" Then
			NasaGreska.Poraka = vo_red & pole & VoR
			VoRed = False
		
		Else
			VoRed = True
		End If
		
	End Function
	
	Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
		
		Try 
            ' DaliSifra is not checked here, so the key is always overwritten from the row.
            ' Exceptions are only shown and not rethrown, so a failed read leaves the fields
            ' partly filled and the load goes on.
            bSifra_VelSkala = Konv.ObjVoStr(sqlRead.Item("Sifra_VelSkala")).Trim
            bIme_VelSkala = Konv.ObjVoStr(sqlRead.Item("Ime_VelSkala")).Trim

        Catch E As Exception
			
            MsgBox(E.Message & E.Source & E.GetBaseException.ToString)
        End Try
    End Sub


    Protected Overrides Sub PodigniDodatno(ByVal Sifra_VelSkala As String, ByVal cnTek As SqlClient.SqlConnection)
        
        Dim MyCmd As New SqlClient.SqlCommand
        Dim MyRead As SqlClient.SqlDataReader
        Dim MaxPosVelicSkala, VelicSkalaPos, TekVelicSkala As Integer
        ' -1 means no rows have been read yet. This value becomes the final upper bound of the
        ' array.
        MaxPosVelicSkala = -1

        ' The array starts with room for 21 lines (indices 0 to 20) and grows by 100 each time
        ' that room is passed. For example, with 25 rows the 22nd row (index 21) exceeds 20, so
        ' the bound becomes 120; after the loop the array is cut back to bound 24.
        VelicSkalaPos = 20
        ReDim bStavki(VelicSkalaPos)
        With MyCmd
            .Connection = cnTek
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_PodigniVelicSkalaStav"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_VelSkala", Sifra_VelSkala))
        End With

        ' The reader runs on the connection passed in by the base flow. It is closed before
        ' returning so the connection can run further commands.
        MyRead = MyCmd.ExecuteReader
        Dim pomPocStav As Integer

        Do While MyRead.Read 'Read Line 
            'Create Details 
            MaxPosVelicSkala = MaxPosVelicSkala + 1
            If MaxPosVelicSkala > VelicSkalaPos Then
                VelicSkalaPos = VelicSkalaPos + 100
                ReDim Preserve bStavki(VelicSkalaPos)
            End If


            'Read field-values 
            pomPocStav = MaxPosVelicSkala
            bStavki(pomPocStav).RbrVoSkala = Konv.ObjVoInt(MyRead.Item("RbrVoSkala"))
            bStavki(pomPocStav).Sfra_Velic = Konv.ObjVoInt(MyRead.Item("Sifra_Velic"))
            bStavki(pomPocStav).ImeVelic = Konv.ObjVoStr(MyRead.Item("ImeVelic"))


        Loop
        ' Clean up 
        MyRead.Close()


        ' With no rows this is ReDim Preserve to -1, which gives an empty array, not Nothing.
        ReDim Preserve bStavki(MaxPosVelicSkala)

    End Sub


    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef Sifra_VelSkala As String)

        ' The key is stored before the header query runs, so the line statements have it even
        ' before Smesti reads the row.
        bSifra_VelSkala = Sifra_VelSkala
		
		With MojCmd
            .CommandText = "sp_PodigniVelicSkala"
			.Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_VelSkala", Sifra_VelSkala))
		End With
	End Sub

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Return DodatnoNovIzm(MojCmd)
    End Function

    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        ' An update runs the line delete for this code first and only then reinserts the current
        ' lines. If the delete fails, nothing is inserted and False is returned.
        If DodBrs(MojCmd) Then
            If Not DodatnoNovIzm(MojCmd) Then
                Return False
            End If
        Else
            Return False
        End If
        Return True
    End Function
    'SepNovIzm
    Protected Function DodatnoNovIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        If CistoDodatnoNov(MojCmd) = False Then Return False

        Return True
    End Function

    'SEPBrisi
    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        If DodBrs(MojCmd) = False Then Return False

        Return True
    End Function
    Private Function CistoDodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean

        Dim MyCmd As SqlClient.SqlCommand, i As Integer

        ' The caller's command, and with it its connection and transaction settings, is reused for
        ' every line. Its parameters are rebuilt on each pass.
        MyCmd = MojCmd

        ' Nothing means there are no lines to save, and that counts as success.
        If bStavki Is Nothing Then Return True
        For i = 0 To UBound(bStavki)
            ' Lines with RbrVoSkala of 0 or less are skipped. ImeVelic is never sent; only the
            ' position and the Sifra_Velic value are stored.
            If bStavki(i).RbrVoSkala > 0 Then

		With MyCmd
                    .CommandText = "sp_ZacuvajVelicSkalaStav"
			.Parameters.Clear()
                    .Parameters.Add(New SqlParameter("@Sifra_VelSkala", bSifra_VelSkala))
                    .Parameters.Add(New SqlParameter("@RbrVoSkala", bStavki(i).RbrVoSkala))
                    .Parameters.Add(New SqlParameter("@Sifra_Velic", bStavki(i).Sfra_Velic))
			.ExecuteNonQuery()
		End With
			
	End If
	Next i

        MyCmd = Nothing
        Return True
    End Function
    Protected Function DodBrs(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Dim Greska As Boolean = False

        Try
            With MojCmd
                .CommandText = "sp_BrisiVelicSkalaStav"
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Sifra_VelSkala", bSifra_VelSkala))
                .ExecuteNonQuery()
            End With
        Catch E As Exception
            MsgBox("DodBrs: " & E.Message)
            ' Nothing converted to Boolean is False, so callers see a failure after the message
            ' box.
            Return Nothing
        End Try
        Return True
    End Function

    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sifra_VelSkala", bSifra_VelSkala))
        End With
    End Sub

    '''' Kraj na dodatno...


    '-----------'Properties --------------'
	ReadOnly Property Sifra_VelSkala() As String
		Get
			Return bSifra_VelSkala
		End Get
	End Property
	Property Ime_VelSkala() As String
		Get
			Return bIme_VelSkala
		End Get
		Set(ByVal Value As String)
			' The value is stored as given, without trimming. ObrabCepnat(True) runs only when the
			' value differs.
			If Value <> bIme_VelSkala Then
				bIme_VelSkala = Value
				ObrabCepnat(True)
			End If
		End Set

    End Property

    ''' <summary>
    ''' Ideja na ova polinje:
    ''' Pravat listi vo koi sakame da grupirame bilo koi stavki koi se sobrani na nekoj 
    ''' site bi imale edna zaedjnicka kateogrija, i medjusebno se nekako povrzani.
    ''' </summary>
	Public Property StavkiVelicSkala() As StVelicSkalaStav()
		Get

            ' Returns the internal array itself, not a copy.
            Return bStavki
		End Get
		Set(ByVal Value As StVelicSkalaStav())
            If Value Is Nothing Then
                bStavki = Nothing
            Else


                Dim BrStav As Integer
                Dim i As Integer
                BrStav = UBound(Value)
                ' The existing array is reused when the lengths match and reallocated otherwise.
                ' Each element is a structure, so the assignment copies its fields, and later
                ' changes to Value's elements do not reach bStavki.
                If bStavki Is Nothing OrElse Value.Length <> bStavki.Length Then
                    ReDim bStavki(BrStav)
                End If
                For i = 0 To BrStav
                    bStavki(i) = Value(i)
                Next
            End If

        End Set
    End Property
    Public Structure StVelicSkalaStav
        Dim RbrVoSkala As Integer
        Dim Sfra_Velic As Integer
        Dim ImeVelic As String

    End Structure

    ''' <summary>
    ''' Loads a fresh object with PodigniOpcii.Postoecki and returns its name, or "" if the load
    ''' fails. Unlike BazaValuti.DajIme, there is no shortcut for a blank code.
    ''' </summary>
    Public Shared Function ImeDaj(ByVal wSifSkala As String) As String
        Dim b As New BazaVelicSkala
        Dim myGreska As Greski
        If b.Podigni(wSifSkala, PodigniOpcii.Postoecki, myGreska) Then
            Return b.Ime_VelSkala
        Else
            Return ""
        End If

    End Function

End Class
