' Binds a five-field record to stored procedures, as a specialization of BazaOpstObj. Insert and
' update share ParamOpst and differ only in the procedure name. Load and delete go through the
' shared SP_PodigniMatic and SP_BrisiMatic procedures, which receive the table name "FormulaDef"
' as a parameter. Smesti copies a reader row back into the fields, setters report changes through
' ObrabCepnat, and VoRed checks the required fields before saving.
Imports System.Data.SqlClient
Public Class BazaFormulaDef
    Inherits BazaOpstObj

#Region " -=-=-= Nastani =-=-=- "

    ''' <summary>
    ''' Shadows the base event. It is raised after DrugoReset and from DodatnoRaise.
    ''' </summary>
    Public Shadows Event DodeliOdObj()
    Private bSifra_Formula, bIme_Formula, bFormula1, bDaliZaok As String
    Private bBrDecimali As Integer

#End Region

#Region " -=-=-= Inicijalizacija =-=-=- "

	Public Overrides Function InternoIme() As String
		Return "FormulaDef"
	End Function
#End Region

#Region " -=-=-= Resetiranje =-=-=- "

	' KlucReset treba da ja nultira profil na recordot
	Protected Overrides Sub KlucReset()
		bSifra_Formula = ""
	End Sub
	Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
		' The key is stored exactly as given, with no trim. Smesti does trim it when the key is
		' read from a reader.
		bSifra_Formula = Sifra
	End Sub

	''' <summary>
	''' Clears all the non-key fields, with BrDecimali set to 0, and then raises DodeliOdObj.
	''' </summary>
	Public Overrides Sub DrugoReset()
        ' Treba da gi nulira site ostanati properties
        bIme_Formula = ""
        bFormula1 = ""
        bDaliZaok = ""
        bBrDecimali = 0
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
            .CommandText = "SP_ZacuvajFormulaDef"
            ParamOpst(MojCmd)
        End With
	End Sub
	Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniFormulaDef"
            ParamOpst(MojCmd)
        End With
    End Sub
    ''' <summary>
    ''' Builds the parameter list in one place, so insert and update always send identical parameter
    ''' sets. The list is cleared first so that repeated calls on the same command do not duplicate
    ''' parameters.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Formula", bSifra_Formula))
            .Parameters.Add(New SqlParameter("@Ime_Formula", bIme_Formula))
            .Parameters.Add(New SqlParameter("@Formula1", bFormula1))
            .Parameters.Add(New SqlParameter("@DaliZaok", bDaliZaok))
            .Parameters.Add(New SqlParameter("@BrDecimali", bBrDecimali))
        End With
    End Sub
    ' Brisenje ........................................
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        ' The shared procedure is told which table to delete from through the literal
        ' "FormulaDef", and which row through @Sifra.
        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlParameter("@Sifra", bSifra_Formula))
            .Parameters.Add(New SqlParameter("@Tabela", "FormulaDef"))
        End With
    End Sub

    ''' <summary>
    ''' Checks the state first, then the name, then the key. When both the name and the key are
    ''' empty, the ElseIf means only the name is reported.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        ' VoRed tuka go koristime za proverka na polinjata:
        ' polinjata mora da bidat ispolneti
        Dim Rab As String = resTek.GetString("nevneseno")
        Dim Pole As String = resTek.GetString("pole")
        Dim Nevneseno As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If
        If bIme_Formula = "" Then
            Nevneseno = resTek.GetString("m-imeform")
        ElseIf bSifra_Formula = "" Then
            Nevneseno = resTek.GetStrRob("m-sifform")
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
        ' All text fields except DaliZaok are trimmed on load. Any exception is shown in a message
        ' box and swallowed, leaving earlier fields already assigned.
        Try
            With sqlRead
                If DaliSifra Then bSifra_Formula = Konv.ObjVoStr(.Item("Sifra_Formula")).Trim()
                bIme_Formula = Konv.ObjVoStr(.Item("Ime_Formula")).Trim()
                bFormula1 = Konv.ObjVoStr(.Item("Formula1")).Trim()
                bDaliZaok = Konv.ObjVoStr(.Item("DaliZaok"))
                bBrDecimali = Konv.ObjVoInt(.Item("BrDecimali"))
            End With
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The key is bound unchanged, so the ByRef argument comes back to the caller as it was passed.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pSifra_Formula As String)
        With MojCmd
            .CommandText = "SP_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", pSifra_Formula))
            .Parameters.Add(New SqlParameter("@Tabela", "FormulaDef"))
        End With
    End Sub
#End Region

#Region " -=-=-= Properties =-=-=- "
    Public ReadOnly Property Sifra_Formula() As String
        Get
            Return bSifra_Formula
        End Get
    End Property

    ''' <summary>
    ''' Each string setter here trims the input and calls ObrabCepnat(True) only when the trimmed
    ''' value differs. Assigning " x " over "x" therefore does nothing.
    ''' </summary>
    Public Property Ime_Formula() As String
        Get
            Return bIme_Formula
        End Get
        Set(ByVal Value As String)
            Dim NovaVrednost As String
            NovaVrednost = Trim(Value)
            If NovaVrednost <> bIme_Formula Then
                bIme_Formula = NovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Formula1() As String
        Get
            Return bFormula1
        End Get
        Set(ByVal Value As String)
            Dim NovaVrednost As String
            NovaVrednost = Trim(Value)
            If NovaVrednost <> bFormula1 Then
                bFormula1 = NovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property DaliZaok() As String
        Get
            Return bDaliZaok
        End Get
        Set(ByVal Value As String)
            Dim NovaVrednost As String
            NovaVrednost = Trim(Value)
            If NovaVrednost <> bDaliZaok Then
                bDaliZaok = NovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property BrDecimali() As Integer
        Get
            Return bBrDecimali
        End Get
        Set(ByVal Value As Integer)
            ' No trimming applies to the integer. Setting BrDecimali to its current value does
            ' nothing.
            Dim NovaVrednost As Integer
            NovaVrednost = Value
            If NovaVrednost <> bBrDecimali Then
                bBrDecimali = NovaVrednost
                ObrabCepnat(True)
            End If
        End Set
    End Property

#End Region
End Class
