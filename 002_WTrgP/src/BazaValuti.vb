' Keeps one KrsLista row in private fields and supplies the hooks that the inherited BazaOpstObj
' flow calls to load, insert, update and delete it. The row has a text code, a name, a bank code,
' a country and an integer factor. Loading goes through ParamPodigni, which builds the shared
' SP_PodigniMatic call, and then Smesti, which copies the returned row into the fields. Inserts
' and updates use ParamNov or ParamIzm, and both fill the same five parameters through ParamOpst.
' VoRed checks the required fields, the property setters trim input, and DajIme wraps a whole load
' just to fetch the name.
Option Strict On
Option Explicit On
Imports System.Data.SqlClient

Public Class BazaValuti
    Inherits BazaOpstObj
    Event DodeliOdObj()
    Dim bSifra_Valuti As String
    Dim bImeValuti As String
    Dim bBankKod As String
    Dim bZemja As String
    ''' <summary>
    ''' VoRed rejects the record while this is 0, and DrugoReset puts it back to 0.
    ''' </summary>
    Dim bFaktor As Integer


    Public Overrides Function InternoIme() As String
        Return "KrsLista" 'sifra i ime na valuta
    End Function
    Protected Overrides Sub KlucReset()
        bSifra_Valuti = ""
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Valuti = Sifra
    End Sub
    Public Overrides Sub DrugoReset()
        bImeValuti = ""
        bBankKod = ""
        bZemja = ""
        bFaktor = 0

    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra_pod As String)

        With MojCmd
            ' The code is normalized by TekProm.SrediSifra with argument 3. The parameter is
            ' ByRef, so the caller gets the normalized code back as well as the prepared command.
            pSifra_pod = Convert.ToString(TekProm.SrediSifra(pSifra_pod, 3))
            .CommandText = "SP_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", pSifra_pod))
            .Parameters.Add(New SqlParameter("@Tabela", "KrsLista"))
        End With

    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajKrsLista"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniKrsLista"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            ' Insert and update send identical parameter sets; only the procedure name set just
            ' before this call differs.
            .Parameters.Add(New SqlParameter("@SImeVal", bSifra_Valuti))
            .Parameters.Add(New SqlParameter("@ImeVal", bImeValuti))
            .Parameters.Add(New SqlParameter("@BankKod", bBankKod))
            ' The Zemja property getter returns bZemja, so this sends the same value as the field.
            .Parameters.Add(New SqlParameter("@Zemja", Zemja))
            .Parameters.Add(New SqlParameter("@Faktor", bFaktor))

        End With

    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)

        With MojCmd
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlParameter("@Sifra", bSifra_Valuti))
            .Parameters.Add(New SqlParameter("@Tabela", "KrsLista"))
            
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
            ' Only the first missing field is reported. For example, a record with an empty name
            ' and a factor of 0 gets only the m-ImeVal text, and the factor is reported on the
            ' next attempt.
            If bImeValuti = "" Then
                VoR = resTek.GetStrRob("m-ImeVal")
            ElseIf bFaktor = 0 Then
                VoR = resTek.GetStrRob("m-faktor")

            End If
        End If

        If VoR <> "" Then
            ' The message joins the "nevneseno" text, the "pole" text and the field's text with no
            ' separators.
            NasaGreska.Poraka = vo_red & pole & VoR
            Return False

        Else
            Return True
        End If


    End Function
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        ' When DaliSifra is False the current key is kept and only the data fields are refreshed
        ' from the row.
        Try

            ' Faktor is read last. A DBNull there makes Convert.ToInt32 throw after the text
            ' fields are already loaded; the exception is shown in the message box and passed on.
            If DaliSifra Then bSifra_Valuti = Convert.ToString(sqlRead.Item("SImeVal")).Trim
            bImeValuti = Convert.ToString(sqlRead.Item("ImeVal")).Trim
            bBankKod = Convert.ToString(sqlRead.Item("BankKod")).Trim
            bZemja = Convert.ToString(sqlRead.Item("Zemja")).Trim
            bFaktor = Convert.ToInt32(sqlRead.Item("Faktor"))

        Catch E As Exception
            ' After the message box the same exception is rethrown, so the caller's load still
            ' fails.
            MsgBox(E.Message & E.Source & E.GetBaseException.ToString)
            Throw
        End Try
	End Sub
	
	Public ReadOnly Property Sifra_Val() As String
	Get
		Sifra_Val = bSifra_Valuti
	End Get
	End Property
	
	Public Property ImeVal() As String
	Get
		ImeVal = bImeValuti
	End Get
        Set(ByVal Value As String)
            Dim dum As String
            dum = Trim(Value)
            ' The comparison uses the trimmed text. Assigning "ABC " over "ABC" changes nothing
            ' and does not call ObrabCepnat(True).
            If dum <> bImeValuti Then
                bImeValuti = dum
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property BankKod() As String
        Get
            Return bBankKod
        End Get
        Set(ByVal Value As String)
            Dim dum As String
            dum = Trim(Value)
            If dum <> bBankKod Then
                bBankKod = dum
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Zemja() As String
        Get
            Return bZemja
        End Get
        Set(ByVal Value As String)
            Dim dum As String
            dum = Trim(Value)
            If dum <> bZemja Then
                bZemja = dum
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Faktor() As Integer
        Get
            Faktor = bFaktor
        End Get
        Set(ByVal Value As Integer)
            Dim dum As Integer
            dum = Value
            If dum <> bFaktor Then
                bFaktor = dum
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Shared Function DajIme(ByVal SifVal As String) As String
        ' A blank or all-space code returns "" without touching the database.
        If SifVal.Trim = "" Then Return ""

        Dim b As New BazaValuti
        Dim myGreska As Greski
        ' A fresh object is loaded with PodigniOpcii.Postoecki. A failed load gives "" rather than
        ' an error.
        If b.Podigni(SifVal, PodigniOpcii.Postoecki, myGreska) Then
            DajIme = b.ImeVal
        Else
            DajIme = ""
        End If
    End Function
End Class
