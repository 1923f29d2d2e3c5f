' Keeps one Velicina row, keyed by an integer code, with a full name, a short name and OpcStandard
' text. It supplies the hooks the inherited BazaOpstObj flow calls. ParamPodigni and Smesti load
' the row through sp_PodigniMatic with @Tabela "Velicina", ParamNov and ParamIzm save its four
' fields through ParamOpst, and ParamBrisi deletes it through SP_BrisiMatic. The Dodatno hooks run
' no SQL and report success. VoRed requires both names, while the setters store values as given,
' with no trimming or change notification.
Option Strict On
Option Explicit On
Imports System.Data.SqlClient

Public Class BazaVelicina
    Inherits BazaOpstObj
    Event DodeliOdObj()
    Dim bSifra As Integer
    Dim bIme As String
    Dim bSkrIme As String
    Dim bOpcStandard As String
    Public Overrides Function InternoIme() As String
        Return "Velicina"
	End Function
	Protected Overrides Sub KlucReset()
        bSifra = 0
	End Sub
	
	Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        ' Convert.ToInt32 throws on text that is not a whole number, so a non-numeric key fails
        ' here. The Integer overload below skips the conversion.
        bSifra = Convert.ToInt32(Sifra)
	End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
        bSifra = Sifra
    End Sub
    Public Overrides Sub DrugoReset()
        bIme = ""
        bSkrIme = ""
        bOpcStandard = ""
        RaiseEvent DodeliOdObj()
    End Sub
	Protected Overrides Sub DodatnoRaise()
		RaiseEvent DodeliOdObj()
	End Sub

	Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
		Return True
	End Function
	
	Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        ' Both calls return True without doing anything and their results are ignored, so an
        ' update of extra data does nothing.
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function
	
	Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
		
        Return True
	End Function

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajVelicina"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniVelicina"
            ParamOpst(MojCmd)
        End With
    End Sub

    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Velic", bSifra))
            .Parameters.Add(New SqlParameter("@ImeVelic", bIme))
            .Parameters.Add(New SqlParameter("@SkrImeVelic", bSkrIme))
            .Parameters.Add(New SqlParameter("@OpcStandard", bOpcStandard))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            ' CommandType is set here explicitly; the other Param hooks in this class leave it as
            ' the command already has it.
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bSifra))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", "Velicina"))
        End With
    End Sub
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean

        Dim VoR As String
        Dim vo_red, pole As String

        vo_red = resTek.GetStrRob("nevneseno")
        pole = resTek.GetStrRob("pole")
        VoR = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False

        Else
            ' The full name is checked before the short name, and only the first empty one is
            ' reported, using the resource keys "Ime" and "ime-skr".
            If bIme = "" Then
                VoR = resTek.GetStrRob("Ime")
            ElseIf bSkrIme = "" Then
                VoR = resTek.GetStrRob("ime-skr")

            End If
        End If

        If VoR <> "" Then
            NasaGreska.Poraka = vo_red & pole & VoR
            Return False

        Else
            Return True
        End If


    End Function
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try

            If DaliSifra Then bSifra = Convert.ToInt32(sqlRead.Item("Sifra_Velic"))
            bIme = Convert.ToString(sqlRead.Item("ImeVelic")).Trim
            bSkrIme = Convert.ToString(sqlRead.Item("SkrImeVelic")).Trim

            bOpcStandard = Convert.ToString(sqlRead.Item("OpcStandard")).Trim


        Catch E As Exception
            ' Exceptions are shown but not rethrown, so a bad row leaves the earlier fields set
            ' and the load goes on.
            MsgBox(E.Message & E.Source & E.GetBaseException.ToString)
        End Try
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra As String)

        With MojCmd
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            ' The code is sent as text even though the key field is an Integer.
            .Parameters.Add(New SqlParameter("@Sifra", pSifra))
            .Parameters.Add(New SqlParameter("@Tabela", "Velicina"))
        End With

    End Sub

	ReadOnly Property Sifra() As Integer
		Get
            Return bSifra
		End Get
	End Property
	Property Ime() As String
		Get
			Return bIme
		End Get
		Set(ByVal Value As String)
			' The setter stores the value as given, with no trimming and no ObrabCepnat call;
			' OpcStandard and SkrIme behave the same.
			bIme = Value
		End Set
	End Property
	Property OpcStandard() As String
		Get
			Return bOpcStandard
		End Get
		Set(ByVal Value As String)
			bOpcStandard = Value
		End Set
	End Property
	Property SkrIme() As String
		Get
			Return bSkrIme
		End Get
		Set(ByVal Value As String)
			bSkrIme = Value
		End Set

	End Property
	
	Public Sub New()
		MyBase.New
	End Sub
End Class
