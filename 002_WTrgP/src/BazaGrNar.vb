' Keeps one order group in memory: an Integer code, a name and two further text fields. It
' supplies the stored procedure names and parameters for loading, inserting, updating and deleting
' the group. There are no child rows, so PodigniDodatno does nothing. The setters trim their input
' and call ObrabCepnat(True) only on a real change. DodeliOdObj is raised after DrugoReset and
' whenever DodatnoRaise is called.
Option Strict Off
Option Explicit On 
Imports System.Data.SqlClient
Public Class BazaGrNar
	Inherits BazaOpstObj

    Public Event DodeliOdObj()
    Private bOstaviVrednosti As Boolean
    Private bEdnasResetiran As Boolean
	
	Private bSifra_GrNar As Integer

	Private bImeGrNar As String
	Private bVlIzlNar As String
	Private bSifNarZatv As String
	

	Public Overrides Function InternoIme() As String
		Return "GrNar"
	End Function

    Public WriteOnly Property OstaviVrednosti() As Boolean
        Set(ByVal Value As Boolean)
            bOstaviVrednosti = Value
        End Set
    End Property

	Protected Overrides Sub KlucReset()
		bSifra_GrNar = 0
	End Sub
	''' <summary>
	''' CInt throws on non-numeric text and rounds fractional text to even, so "2.5" gives 2.
	''' </summary>
	Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
		bSifra_GrNar = CInt(Sifra)
	End Sub
	Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
		bSifra_GrNar = Sifra
	End Sub
	''' <summary>
	''' Clears only the text fields. The key is reset separately by KlucReset, which sets it to 0.
	''' </summary>
	Public Overrides Sub DrugoReset()
		bImeGrNar = ""
		bVlIzlNar = ""
		bSifNarZatv = ""


        RaiseEvent DodeliOdObj()
	End Sub
	Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
	End Sub
	Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
		With MojCmd
			.CommandText = "SP_ZacuvajGrNar"
			ParamOpst(MojCmd)
		End With
	End Sub
	Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
		With MojCmd
			.CommandText = "SP_IzmeniGrNar"
			ParamOpst(MojCmd)
		End With
	End Sub
	''' <summary>
	''' Shared by insert and update. The collection is cleared and all four parameters are added
	''' again, with the key as an Integer.
	''' </summary>
	Protected Sub ParamOpst(ByVal MojCmd As SqlCommand)
		With MojCmd
			.Parameters.Clear()
			.Parameters.Add(New SqlParameter("@Sifra_GrNar", bSifra_GrNar))
			.Parameters.Add(New SqlParameter("@ImeGrNar", bImeGrNar))
			.Parameters.Add(New SqlParameter("@VlIzlNar", bVlIzlNar))
            .Parameters.Add(New SqlParameter("@SifNarZatv", bSifNarZatv))

		End With
	End Sub
	''' <summary>
	''' Deletes the record through the shared SP_BrisiMatic procedure, naming the table GrNar.
	''' </summary>
	Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
		With MojCmd
			.CommandText = "SP_BrisiMatic"
			.Parameters.Add(New SqlParameter("@Sifra", bSifra_GrNar))
			.Parameters.Add(New SqlParameter("@Tabela", "GrNar"))
		End With
	End Sub
	''' <summary>
	''' Fails on an undefined state or an empty name. Prazno makes an empty name fail even when the
	''' m-ImeOE text is empty. In that case the message holds only the prefix and suffix.
	''' </summary>
	Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
		Dim Prazno As Boolean
		Dim sMoze As String
		Dim sPoranaPrefix As String
		Dim sPoranaSufix As String

		sPoranaPrefix = resTek.GetStrRob("nevneseno")
		sPoranaSufix = resTek.GetStrRob("pole")


		sMoze = ""
		If eSostojba = SostDataObj.Nedefiniran Then
			NasaGreska.Poraka = "Nedefiniran"
			Return False
		End If

        If bImeGrNar = "" Then
            sMoze = resTek.GetStrRob("m-ImeOE")
            Prazno = True
        End If

        If sMoze <> "" Or Prazno Then
            NasaGreska.Poraka = sPoranaPrefix & sPoranaSufix & sMoze
            Return False
        End If

        Return True
	End Function
	Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
		'-----------------------------------------------------------------------------------
		' Smesti ja tekovnata sostojba
		'-----------------------------------------------------------------------------------
		Try
			If DaliSifra Then bSifra_GrNar = CInt(sqlRead.Item("Sifra_GrNar"))
			' A NULL column is read as an empty string. On other errors the catch shows a message
			' box, and fields read before the failure keep their new values.
			bImeGrNar = sqlRead.Item("ImeGrNar").ToString.Trim
			bVlIzlNar = sqlRead.Item("VlIzlNar").ToString.Trim
			bSifNarZatv = sqlRead.Item("SifNarZatv").ToString.Trim
		Catch ex As Exception
			MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
		End Try
	End Sub

    ''' <summary>
    ''' The Integer overload passes the key unchanged. The String overload below converts it first.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pSifra_GrNar As Integer)
		With MojCmd
			.CommandText = "sp_PodigniMatic"
			.Parameters.Clear()
			.Parameters.Add(New SqlParameter("@Sifra", pSifra_GrNar))
			.Parameters.Add(New SqlParameter("@Tabela", "GrNar"))
		End With
	End Sub
	Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pSifra_GrNar As String)
		With MojCmd
			.CommandText = "sp_PodigniMatic"
			.Parameters.Clear()
			' CInt accepts the full Integer key range, and non-numeric text raises
			' InvalidCastException.
			.Parameters.Add(New SqlParameter("@Sifra", CInt(pSifra_GrNar)))
			.Parameters.Add(New SqlParameter("@Tabela", "GrNar"))
		End With
	End Sub
	''' <summary>
	''' Order groups have no extra data to load, so this override does nothing.
	''' </summary>
	Protected Overrides Sub PodigniDodatno(ByVal pSifra As String, ByVal cnTek As SqlConnection)
	End Sub

    Public ReadOnly Property Sifra_GrNar() As Integer
        Get
            Sifra_GrNar = bSifra_GrNar
        End Get
    End Property
	''' <summary>
	''' Input is trimmed before the comparison, so setting " X " over a stored "X" is not a change
	''' and ObrabCepnat is not called.
	''' </summary>
	Public Property ImeGrNar() As String
		Get
			ImeGrNar = bImeGrNar
		End Get
		Set(ByVal Value As String)
			Dim pImeGrNar As String
			pImeGrNar = Trim(Value)
            If pImeGrNar <> bImeGrNar Then
                bImeGrNar = pImeGrNar
                ObrabCepnat(True)
            End If
		End Set
	End Property
	Public Property VlIzlNar() As String
		Get
			VlIzlNar = bVlIzlNar
		End Get
		Set(ByVal Value As String)
			Dim pbVlIzlNar As String
			pbVlIzlNar = Trim(Value)
			If Not pbVlIzlNar = bVlIzlNar Then
                bVlIzlNar = pbVlIzlNar
                ObrabCepnat(True)
            End If
		End Set
	End Property
	Public Property SifNarZatv() As String
		Get
			SifNarZatv = bSifNarZatv
		End Get
		Set(ByVal Value As String)
			Dim pbSifNarZatv As String
			pbSifNarZatv = Trim(Value)
			If Not pbSifNarZatv = bSifNarZatv Then
                bSifNarZatv = pbSifNarZatv
                ObrabCepnat(True)
            End If
		End Set
	End Property

End Class
