' Maps a KatGAmb record, made of a key, a name and a Decimal SodrziAmb, onto stored procedures as
' a specialization of BazaOpstObj. Insert and update share ParamOpst and differ only in the
' procedure name. Load and delete use the shared sp_PodigniMatic and SP_BrisiMatic procedures with
' "KatGAmb" as the table parameter. Before loading, the key goes through TekProm.SrediSifra, and
' the resulting value reaches the caller through the ByRef argument.
Imports System.Data.SqlClient

Public Class BazaGAmbal
    Inherits BazaOpstObj

#Region " -=-=-= Nastani =-=-=- "

    Public Shadows Event DodeliOdObj()
    Private bSifra_GAmb, bImeGAmb As String
    Private bSodrziAmb As Decimal
#End Region

#Region " -=-=-= Inicijalizacija =-=-=- "

	Public Overrides Function InternoIme() As String
		Return "KatGAmb"
	End Function
#End Region

#Region " -=-=-= Resetiranje =-=-=- "

    ' KlucReset treba da ja nultira profil na recordot
	Protected Overrides Sub KlucReset()
        bSifra_GAmb = ""
	End Sub
	Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_GAmb = Sifra
	End Sub

	''' <summary>
	''' Resets the name to an empty string and SodrziAmb to 0, then raises DodeliOdObj.
	''' </summary>
	Public Overrides Sub DrugoReset()
		' Treba da gi nulira site ostanati properties
        bImeGAmb = ""
        bSodrziAmb = 0
        RaiseEvent DodeliOdObj()
	End Sub

	Protected Overrides Sub DodatnoRaise()
		RaiseEvent DodeliOdObj()
    End Sub
#End Region

#Region " -=-=-= Operacii =-=-=- "
    ' Zacuvaj i Izmeni ...............................
	Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
		With MojCmd
            .CommandText = "SP_ZacuvajKatGAmb"
            ParamOpst(MojCmd)
        End With
	End Sub
	Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniKatGAmb"
            ParamOpst(MojCmd)
        End With
    End Sub
    ''' <summary>
    ''' Shared by insert and update. The list is cleared first, then the key, name and amount are
    ''' added.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_GAmb", bSifra_GAmb))
            .Parameters.Add(New SqlParameter("@ImeGAmb", bImeGAmb))
            .Parameters.Add(New SqlParameter("@SodrziAmb", bSodrziAmb))
        End With
    End Sub

	' Brisenje ........................................
	Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
		With MojCmd
			.CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlParameter("@Sifra", bSifra_GAmb))
            .Parameters.Add(New SqlParameter("@Tabela", "KatGAmb"))
        End With
	End Sub

    ''' <summary>
    ''' Checks the state first, then the name, then the key. Because of the ElseIf, only the first
    ''' missing field is reported.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        ' VoRed tuka go koristime za proverka na polinjata:
        ' polinjata mora da bidat ispolneti
        Dim Rab As String = resTek.GetStrRob("nevneseno")
        Dim Pole As String = resTek.GetStrRob("pole")
        Dim Nevneseno As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        If bImeGAmb = "" Then
            Nevneseno = resTek.GetStrRob("m-ImeGAmb")
        ElseIf bSifra_GAmb = "" Then
            Nevneseno = resTek.GetStrRob("m-SifGAmb")
        End If

        If Nevneseno <> "" Then
            NasaGreska.Poraka = Rab & Pole & Nevneseno
            Return False
        End If

        ' Polinjata se ispolneti, zatoa
        ' proverkata za VoRed VRACA TRUE
        Return True
    End Function
    ' Podigni ........................................
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            With sqlRead
                If DaliSifra Then bSifra_GAmb = Convert.ToString(.Item("Sifra_GAmb")).Trim()
                bImeGAmb = Convert.ToString(.Item("ImeGAmb")).Trim()
                ' A NULL SodrziAmb becomes 0, matching DrugoReset, because Convert.ToDecimal would
                ' throw on DBNull.
                If IsDBNull(.Item("SodrziAmb")) Then bSodrziAmb = 0 Else bSodrziAmb = Convert.ToDecimal(.Item("SodrziAmb"))
            End With
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pSifra_GAmb As String)
        With MojCmd
            ' TekProm.SrediSifra(..., 6) replaces the key before it is bound. Because the
            ' parameter is ByRef, the caller sees the replaced key.
            pSifra_GAmb = TekProm.SrediSifra(pSifra_GAmb, 6)
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", pSifra_GAmb))
            .Parameters.Add(New SqlParameter("@Tabela", "KatGAmb"))
        End With
    End Sub
#End Region

#Region " -=-=-= Properties =-=-=- "
    Public ReadOnly Property Sifra_GAmb() As String
        Get
            Return bSifra_GAmb
        End Get
    End Property

    Public Property ImeGAmb() As String
        Get
            Return bImeGAmb
        End Get
        Set(ByVal Value As String)
            Dim NovaVrednost As String
            NovaVrednost = Trim(Value)
            If NovaVrednost <> bImeGAmb Then
                bImeGAmb = NovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property SodrziAmb() As Decimal
        Get
            Return bSodrziAmb
        End Get
        Set(ByVal Value As Decimal)
            Dim NovaVrednost As Decimal
            NovaVrednost = Value
            ' Decimal compares by value, so changing 1.0 to 1.00 is not treated as a change and
            ' ObrabCepnat is not called.
            If Not NovaVrednost = bSodrziAmb Then
                bSodrziAmb = NovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property
#End Region

End Class
