' Holds one category-hierarchy node (its code, name, alternative name and parent code) and fits it
' into the load, validate and save cycle of BazaOpstObj. Loads go through the shared
' SP_PodigniMatic_MK with the table name KatHier. When ImeTugaSifra is set, the parent's name is
' also read into a read-only field. New and edited nodes go to SP_ZacuvajKatHier and
' SP_IzmeniKatHier with the same four parameters, and deletes go to SP_BrisiMatic_MK. The setters
' flag the object changed only when the value really differs.
Option Strict Off
Option Explicit On 
Imports System.Data.SqlClient
Public Class BazaKatHier
	Inherits BazaOpstObj

	Public Event DodeliOdObj()
	
    Private bSifra_KatHier As String
    Private bImeKatHier As String
    Private bAltImeKatHier As String
    Private bSifGru As String

    ''' <summary>
    ''' Parent name, filled only by a load with ImeTugaSifra set. It has no setter and is cleared on
    ''' reset.
    ''' </summary>
    Private tImeGrupa As String

	Public Overrides Function InternoIme() As String
		InternoIme = "KatHier"
	End Function
	Protected Overrides Sub KlucReset()
        bSifra_KatHier = ""
	End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_KatHier = Sifra
	End Sub
	Public Overrides Sub DrugoReset()
        bImeKatHier = ""
		bAltImeKatHier = ""
		bSifGru = ""
		PrazniTugiSifri()
		RaiseEvent DodeliOdObj()
	End Sub
	Private Sub PrazniTugiSifri()
        tImeGrupa = ""
	End Sub
	Protected Overrides Sub DodatnoRaise()
		RaiseEvent DodeliOdObj()
	End Sub
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra_KatHier As String)
        With MojCmd
            ' The trim is written back through ByRef, so the caller's code variable is trimmed as
            ' well.
            pSifra_KatHier = pSifra_KatHier.Trim
            .CommandText = "SP_PodigniMatic_MK"

            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@Sifra", pSifra_KatHier))
            .Parameters.Add(New SqlParameter("@Tabela", "KatHier"))
            ' Asks the procedure for the parent name too, which Smesti reads from Ime_KHier_Hier.
            If ImeTugaSifra = True Then
                .Parameters.Add(New SqlParameter("@ImeTugaSifra", "D"))
            End If

        End With
    End Sub
    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajKatHier"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniKatHier"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@Sifra_KHier", bSifra_KatHier))
            .Parameters.Add(New SqlParameter("@Ime_KHier", bImeKatHier))
            .Parameters.Add(New SqlParameter("@Alt_ImeKHier", bAltImeKatHier))
            ' A missing parent is stored as NULL. The setter and Smesti both trim, so a parent
            ' made only of spaces also ends up as NULL.
            .Parameters.Add(New SqlParameter("@Sifra_KHier_Hier", IIf(bSifGru = "", DBNull.Value, bSifGru)))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic_MK"
            .Parameters.Add(New SqlParameter("@Sifra", bSifra_KatHier))
            .Parameters.Add(New SqlParameter("@Tabela", "KatHier"))
        End With
    End Sub
	Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
		Dim sTmp As String
		Dim Msg As String
		Dim MsgPole As String
		Msg = resTek.GetStrRob("nevneseno")
		MsgPole = resTek.GetStrRob("pole")

		sTmp = ""
		If eSostojba = SostDataObj.Nedefiniran Then
			NasaGreska.Poraka = "Nedefiniran"
			VoRed = False
			Exit Function
        End If


        ' The name is the only required field. The code and the parent are not checked here.
        If Me.bImeKatHier = "" Then
            sTmp = resTek.GetStrRob("m-ImeKatHier")
		End If


		If sTmp <> "" Then
			NasaGreska.Poraka = Msg & MsgPole & sTmp
			VoRed = False
			Exit Function
		End If

		VoRed = True
	End Function

	Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
		Try
            If DaliSifra = True Then bSifra_KatHier = Convert.ToString(sqlRead.Item("Sifra_KHier")).Trim
            bImeKatHier = Convert.ToString(sqlRead.Item("Ime_KHier")).Trim
            bSifGru = Konv.ObjVoStr(sqlRead.Item("Sifra_KHier_Hier")).Trim
            bAltImeKatHier = Konv.ObjVoStr(sqlRead.Item("Alt_ImeKHier")).Trim

			' Without ImeTugaSifra the parent name is cleared, so it cannot be left over from a
			' node loaded earlier.
			If ImeTugaSifra = True Then
                tImeGrupa = Konv.ObjVoStr(sqlRead.Item("Ime_KHier_Hier"))
			Else
				PrazniTugiSifri()
			End If
		Catch ex As Exception
			MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString, MsgBoxStyle.OkOnly)
		End Try
	End Sub
    Public ReadOnly Property Sifra_KatHier() As String
        Get
            Sifra_KatHier = bSifra_KatHier
        End Get
    End Property
    Public Property ImeKatHier() As String
        Get
            ImeKatHier = bImeKatHier
        End Get
        Set(ByVal Value As String)
            Dim tmp As String
            tmp = Value.Trim
            If tmp <> bImeKatHier Then
                bImeKatHier = tmp
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property AltImeKatHier() As String
        Get
            AltImeKatHier = bAltImeKatHier
        End Get
        Set(ByVal Value As String)
            ' Unlike the name and parent setters, this one stores the value untrimmed.
            If Value <> bAltImeKatHier Then
                bAltImeKatHier = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_KatHier_Hier() As String
        Get
            Sifra_KatHier_Hier = bSifGru
        End Get
        Set(ByVal Value As String)
            Dim tmp As String
            tmp = Value.Trim
            If tmp <> bSifGru Then
                bSifGru = tmp
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public ReadOnly Property ImeHier_Hier() As String
        Get
            ImeHier_Hier = tImeGrupa
        End Get
    End Property

End Class
