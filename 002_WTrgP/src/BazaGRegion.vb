' Maps a region record, a code and a name, onto the generic data-object base. The overrides supply
' and reset the key, build stored-procedure parameters for insert, update, delete and load, read a
' row back and validate before saving. Insert and update share one parameter builder, while delete
' and load go through generic procedures that take the table name. Name changes go through a
' setter that trims and reports only real changes, and the shared ImeDaj helper loads a record
' just to return its name.
Option Explicit On
Option Strict On

Imports System.Data.SqlClient

Public Class BazaGRegion
	Inherits BazaOpstObj

    Public Event DodeliOdObj()

    Private bSifReg As String
    Private bImeReg As String

	Public Overrides Function InternoIme() As String
		Return "GRegion"
	End Function

	Protected Overrides Sub KlucReset()
		bSifReg = ""
	End Sub

	Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
		bSifReg = Sifra
	End Sub

	''' <summary>
	''' Clears only the name, since the code is handled by KlucReset; the event fires after clearing
	''' so handlers see the reset value.
	''' </summary>
	Public Overrides Sub DrugoReset()
		bImeReg = ""
		RaiseEvent DodeliOdObj()
	End Sub

	Protected Overrides Sub DodatnoRaise()

		RaiseEvent DodeliOdObj()
	End Sub

	Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)

		With MojCmd
			.CommandText = "SP_ZacuvajGRegion"
			ParamOpst(MojCmd)
		End With

	End Sub

	Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)

		With MojCmd
			.CommandText = "SP_IzmeniGRegion"
			ParamOpst(MojCmd)
		End With

	End Sub

	''' <summary>
	''' Clears existing parameters first so a reused command never carries the previous pair
	''' alongside the new one.
	''' </summary>
	Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)

		With MojCmd
			.Parameters.Clear()
			.Parameters.Add(New SqlParameter("@Sifra_Reg", bSifReg))
			.Parameters.Add(New SqlParameter("@ImeRegion", bImeReg))
		End With

	End Sub

	Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
		With MojCmd
			.CommandText = "SP_BrisiMatic"
			.Parameters.Add(New SqlParameter("@Sifra", bSifReg))
            .Parameters.Add(New SqlParameter("@Tabela", "GRegion"))
		End With
	End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim sPraznoIme As String
        Dim sPraznoPole As String
        Dim sPole As String

        sPraznoIme = modPrv.resTek.GetStrRob("nevneseno")
        sPole = modPrv.resTek.GetStrRob("pole")
        sPraznoPole = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' The name is checked before the code and only the first empty one is reported, e.g. both
        ' empty yields a message naming only the name field; the message is three resource strings
        ' joined without separators.
        If bImeReg = "" Then
            sPraznoPole = modPrv.resTek.GetStrRob("Ime")
        ElseIf bSifReg = "" Then
            sPraznoPole = modPrv.resTek.GetStrRob("Sifra")
        End If

        If sPraznoPole <> "" Then
            NasaGreska.Poraka = sPraznoIme & sPole & sPraznoPole
            Return False
        End If

        Return True

    End Function

	Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)

        Try
            ' The code column is read only when DaliSifra is set; both values are trimmed, and a
            ' DBNull column converts to an empty string.
            If DaliSifra = True Then bSifReg = Convert.ToString(sqlRead("Sifra_Reg")).Trim
            bImeReg = Convert.ToString(sqlRead("ImeRegion")).Trim
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
            Throw
        End Try
	End Sub

	Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra As String)

		With MojCmd
			.CommandText = "sp_PodigniMatic"
			.Parameters.Clear()
			.Parameters.Add(New SqlParameter("@Sifra", pSifra))
			.Parameters.Add(New SqlParameter("@Tabela", "GRegion"))
		End With

	End Sub

	Public ReadOnly Property Sifra_Reg() As String
		Get
			Return bSifReg
		End Get
	End Property

	Public Property ImeRegion() As String
		Get
			Return bImeReg
		End Get
		Set(ByVal Value As String)
            Dim pkImeReg As String

            ' Trimmed before comparing, so setting " North " over a stored "North" changes nothing
            ' and ObrabCepnat is not called.
            pkImeReg = Trim(Value)
            If pkImeReg <> bImeReg Then
                bImeReg = pkImeReg
                ObrabCepnat(True)
            End If

		End Set
	End Property

	''' <summary>
	''' Returns "" when the load fails, so to a caller an unknown code looks the same as a region
	''' with an empty name.
	''' </summary>
	Public Shared Function ImeDaj(ByVal wSifGRegion As String) As String
		Dim BazaReg As New BazaGRegion
		Dim Greska As Greski
		If BazaReg.Podigni(wSifGRegion, PodigniOpcii.Postoecki, Greska) Then
			Return BazaReg.ImeRegion
		End If
		Return ""
	End Function
End Class
