' Reads the two rates valid on a given date through one stored procedure, and defines
' BazaCRRKodovi, a record with a key code and three text fields that fills the BazaOpstObj hooks.
' The hooks cover resetting, storing the key, building load, insert, update and delete commands,
' checking required fields, and copying columns from a reader. Loading goes through the generic
' "SP_PodigniMatic" procedure with the table name. Insert and update go through their own
' procedures with the same four parameters. The property setters trim their input and call
' ObrabCepnat(True) only when the stored value actually changes.
Option Strict On
Option Explicit On 
Imports System.Data
Imports System.Data.SqlClient

Public Class BazaDDVStapki
	''' <summary>
	''' Returns True only when the procedure yields a row, and then fills Stapka1 and Stapka2 from
	''' that first row. Any later rows are ignored. With no row, both ByRef arguments keep whatever
	''' the caller passed in.
	''' </summary>
	Shared Function VazeckiStapkiZaDatum(ByVal Datum As Date, ByRef Stapka1 As Decimal, ByRef Stapka2 As Decimal) As Boolean
		Dim cmdPom As SqlCommand, RezPom As SqlDataReader = Nothing, SS As String
		' The result starts as False, so every path that reads no row reports failure, and so does
		' the Catch path.
		VazeckiStapkiZaDatum = False
		cmdPom = New SqlCommand
		SS = "SP_NajdiDDVStapkiZaDatum"
		Try
			With cmdPom
				.CommandType = CommandType.StoredProcedure
				.CommandText = SS
				.Connection = cn
                .Parameters.Clear()
                .Parameters.Add(New SqlParameter("@Datum", Datum))
				RezPom = .ExecuteReader
			End With
			With RezPom
				If .Read Then
                    Stapka1 = Konv.ObjVoDec(RezPom("Stapka1"))
                    Stapka2 = Konv.ObjVoDec(RezPom("Stapka2"))
                    VazeckiStapkiZaDatum = True
				End If
				.Close()
			End With
		Catch ex As Exception
			' The close has its own Try because RezPom is still Nothing if ExecuteReader failed. A
			' failure while closing must not replace the exception shown below.
			Try
				RezPom.Close()
			Catch
			End Try
			' The exception is not rethrown, so the caller learns of the failure only through the
			' False result.
			MessageBox.Show(ex.GetBaseException.ToString & " " & ex.Message)
		End Try
	End Function
End Class

Public Class BazaCRRKodovi	'++
    Inherits BazaOpstObj
    'Действија
    Private bSifra_Crr As String
	''' <summary>
	''' These three fields hold the non-key data. DrugoReset clears them, Smesti loads them and
	''' ParamOpst sends them.
	''' </summary>
	Private bImeCrr As String
	Private bTip_Crr As String
	Private bNivo_Crr As String

	Public Event DodeliOdObj()
	Public Overrides Function InternoIme() As String
        InternoIme = "CRRKodovi"
	End Function
	Protected Overrides Sub KlucReset()
        bSifra_Crr = ""
	End Sub
	Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Crr = Sifra
    End Sub
	''' <summary>
	''' Only the non-key fields are cleared here; KlucReset clears the key on its own.
	''' </summary>
	Public Overrides Sub DrugoReset()
		bImeCrr = ""
		bTip_Crr = ""
		bNivo_Crr = ""
	End Sub
	Protected Overrides Sub DodatnoRaise()
		RaiseEvent DodeliOdObj()
	End Sub
	Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pSifra_Crr As String)
		With MojCmd
            pSifra_Crr = Convert.ToString(TekProm.SrediSifra(pSifra_Crr, 6))
            .CommandText = "SP_PodigniMatic"
			.Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", pSifra_Crr))
            .Parameters.Add(New SqlParameter("@Tabela", "CRRKodovi"))
		End With
	End Sub
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajCRRKodovi"
            ParamOpst(MojCmd)
        End With
    End Sub
	Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniCRRKodovi"
            ParamOpst(MojCmd)
        End With
    End Sub
    ''' <summary>
    ''' Insert and update share this method, so both procedures receive the same four values from
    ''' the current fields. Clearing first ensures that only these four are sent.
    ''' </summary>
    Protected Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Crr", bSifra_Crr))
            .Parameters.Add(New SqlParameter("@ImeCrr", bImeCrr))
            .Parameters.Add(New SqlParameter("@Tip_Crr", bTip_Crr))
            .Parameters.Add(New SqlParameter("@Nivo_Crr", bNivo_Crr))
        End With
    End Sub
	Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlParameter("@Sifra", bSifra_Crr))
            .Parameters.Add(New SqlParameter("@Tabela", "CRRKodovi"))
        End With
	End Sub
	''' <summary>
	''' Fails with "Nedefiniran" when the object state is undefined; otherwise the name is the only
	''' required field. Example: when bImeCrr is "", the message is the "nevneseno" text, then the
	''' "pole" text, then the "m-ImePodGr" label, and the result is False.
	''' </summary>
	Public Overrides Function VoRed(ByRef NasaGreska As WTrgP.Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
		Dim Nov, Poraka, NevPole As String

		Poraka = modPrv.resTek.GetString("nevneseno")
		NevPole = modPrv.resTek.GetString("pole")
		Nov = ""
		If eSostojba = SostDataObj.Nedefiniran Then
			NasaGreska.Poraka = "Nedefiniran"
			Return False
		End If
		If bImeCrr = "" Then Nov = modPrv.resTek.GetString("m-ImePodGr")

		' An empty Nov means no required field was missing.
		If Nov = "" Then
		Else
			NasaGreska.Poraka = Poraka & NevPole & Nov
			Return False
		End If
		Return True
	End Function
	''' <summary>
	''' DaliSifra decides whether the key column is read as well as the data columns, and every
	''' value is trimmed. Errors are shown and swallowed, so columns read before the failing one
	''' keep their new values while the rest keep their old ones.
	''' </summary>
	Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
		Try
			If DaliSifra = True Then
                bSifra_Crr = Konv.ObjVoStr(sqlRead("Sifra_Crr")).Trim()
            End If

            bImeCrr = Konv.ObjVoStr(sqlRead("ImeCrr")).Trim()
            bTip_Crr = Konv.ObjVoStr(sqlRead("Tip_Crr")).Trim()
            bNivo_Crr = Konv.ObjVoStr(sqlRead("Nivo_Crr")).Trim()
        Catch ex As Exception
			MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString())
		End Try
    End Sub

    ''' <summary>
    ''' The key has no setter; it changes only through SmestiKluc, KlucReset or Smesti.
    ''' </summary>
    Public ReadOnly Property SifCrr() As String
        Get
            Return bSifra_Crr
        End Get
    End Property

    Public Property ImeCrr() As String
        Get
            Return bImeCrr
        End Get
        Set(ByVal Value As String)
            ' The comparison is made after trimming. Example: assigning " A " when the field
            ' already holds "A" changes nothing and does not call ObrabCepnat.
            Dim Vrednost As String = Trim(Value)
            If Vrednost <> bImeCrr Then
                bImeCrr = Vrednost
            ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Tip_Crr() As String
        Get
            Return bTip_Crr
        End Get
        Set(ByVal Value As String)
            Dim Vrednost As String = Trim(Value)
            If Vrednost <> bTip_Crr Then
                bTip_Crr = Vrednost
            ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Nivo_Crr() As String
        Get
            Return bNivo_Crr
        End Get
        Set(ByVal Value As String)
            Dim Vrednost As String = Trim(Value)
            If Vrednost <> bNivo_Crr Then
                bNivo_Crr = Vrednost
            ObrabCepnat(True)
            End If
        End Set
    End Property
End Class
