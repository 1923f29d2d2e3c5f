' Holds one Fazi row, made of an integer Sifra, an Ime and a Sifra_Oe that may be NULL, and
' supplies the parameters BazaOpstObj needs to load, insert, update and delete it. Insert and
' update call their own procedures with the same three parameters from ParamOpst. Load and delete
' use the shared sp_PodigniMatic and SP_BrisiMatic procedures, which take the table name "Fazi".
' There are no child rows, so the Dodatno hooks only return True.
Option Strict Off
Option Explicit On 

Imports System.Data.SqlClient

Public Class BazaFazi
    Inherits BazaOpstObj

    Public Event DodeliOdObj()

    '============================
    ' Klucni polinja
    '============================
    Private bSifra As Integer               'long

    '==========================================
    ' Ne-kluc vrednosti (atributi na slog vo tabela)
    '==========================================
    Private bIme As String
    Private bSifra_Oe As String
    '==========================================

    Public Overrides Function InternoIme() As String
        Return "Fazi"
    End Function

    'Sekoja klasa treba da go smeni ova (treba justo da resetira sto ima)
    Protected Overrides Sub KlucReset()
        bSifra = 0
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        ' Convert.ToInt32 gives 0 for Nothing and throws FormatException for text that is not a
        ' whole number.
        bSifra = Convert.ToInt32(Sifra)
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
        bSifra = Sifra
    End Sub


    Public Overrides Sub DrugoReset()
        bIme = ""
        bSifra_Oe = ""

        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Function DodatnoNov(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The results of both hooks are ignored; each returns True anyway.
    ''' </summary>
    Protected Overrides Function DodatnoIzm(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        DodatnoBrisi(MojCmd)
        DodatnoNov(MojCmd)
        Return True
    End Function

    Protected Overrides Function DodatnoBrisi(ByVal MojCmd As SqlClient.SqlCommand) As Boolean
        Return True
    End Function

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajFazi"
            ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniFazi"
            ParamOpst(MojCmd)
        End With
    End Sub

    Private Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Faza", bSifra))
            .Parameters.Add(New SqlParameter("@Ime_Faza", bIme))
            ' An empty Sifra_Oe is sent as DBNull, and Smesti turns a NULL back into "" through
            ' Convert.ToString, so the empty string and NULL map onto each other.
            .Parameters.Add(New SqlParameter("@Sifra_Oe", IIf(bSifra_Oe = "", DBNull.Value, bSifra_Oe)))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            ' The shared procedure identifies the row by the key plus the table name.
            .CommandText = "SP_BrisiMatic"
            .CommandType = CommandType.StoredProcedure
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", bSifra))
            .Parameters.Add(New SqlParameter("@Tabela", "Fazi"))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, _
                                    ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        '==========================
        Dim Nevnese As String
        Dim pole As String
        '==========================
        Dim PomPor As String

        Nevnese = resTek.GetStrRob("nevneseno")
        pole = resTek.GetStrRob("pole")

        PomPor = ""

        With Me
            If .eSostojba = SostDataObj.Nedefiniran Then
                NasaGreska.Poraka = "Nedefiniran"
                Return False
            End If

            ' Ime is the only required field; its resource label becomes the end of the message.
            If bIme = "" Then PomPor = resTek.GetStrRob("Ime")

            If PomPor <> "" Then
                NasaGreska.Poraka = Nevnese & pole & PomPor
                Return False
            End If
        End With

        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            '===============================
            ' Kluc
            '===============================
            If DaliSifra Then bSifra = Convert.ToInt32(sqlRead.Item("Sifra_Faza"))
            '===============================
            ' OpstoJ del
            '===============================
            bIme = Convert.ToString(sqlRead.Item("Ime_Faza")).Trim
            bSifra_Oe = Convert.ToString(sqlRead.Item("Sifra_Oe")).Trim

        Catch Ex As Exception
            ' The error is shown but not rethrown, so the caller sees no exception, and fields
            ' read before the failure keep their new values.
            MsgBox(Ex.Message & Ex.Source & Ex.GetBaseException.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The code comes in as text through pSifra, not from bSifra.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByRef pSifra As String)
        With MojCmd
            .CommandText = "sp_PodigniMatic"

            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", pSifra))
            .Parameters.Add(New SqlParameter("@Tabela", "Fazi"))
        End With
    End Sub

#Region " Public Properties "

#Region " Kluc Property's "
    Public ReadOnly Property Sifra() As Integer
        Get
            Return bSifra
        End Get
    End Property
#End Region

#Region " Pomosni Property's "
    ''' <summary>
    ''' The Ime and Sifra_Oe setters store the value as given, with no trimming and no ObrabCepnat
    ''' call.
    ''' </summary>
    Property Ime() As String
        Get
            Return bIme
        End Get
        Set(ByVal Value As String)
            bIme = Value
        End Set
    End Property

    Property Sifra_Oe() As String
        Get
            Return bSifra_Oe
        End Get
        Set(ByVal Value As String)
            bSifra_Oe = Value
        End Set
    End Property
#End Region

#End Region

End Class
