' Maps a UcesDenovi row onto stored procedures for BazaOpstObj; the row has an integer key Denovi
' and a single text value Uces. Insert and update share ParamOpst. Delete and load go through the
' generic SP_BrisiMatic and sp_PodigniMatic procedures, which receive the table name as a
' parameter. Smesti reads a row back into the fields, and every assignment to Uces marks the
' object through ObrabCepnat(True).
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient

Public Class BazaUcesDenovi
    Inherits BazaOpstObj
    Public Event DodeliOdObj()
#Region "Transakcii"
    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajUcesDenovi"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniUcesDenovi"
            ParamOpst(MojCmd)
        End With
    End Sub
    Private Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Denovi", bSifra))
            .Parameters.Add(New SqlParameter("@Uces", Konv.ObjVoDec(bUces)))

        End With
    End Sub
    Public Sub New()
        MyBase.New()
    End Sub
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiMatic" 'Kaj bidev samo 1 tabela go napravi toa vo procedurata
            .Parameters.Add(New SqlParameter("@Sifra", bSifra))
            .Parameters.Add(New SqlParameter("@Tabela", "UcesDenovi"))
        End With
    End Sub
    ''' <summary>
    ''' Fails only while the state is Nedefiniran; with no required-field checks, strGreski is
    ''' always empty by the final test.
    ''' </summary>
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As System.Data.SqlClient.SqlConnection) As Boolean
        Const csNev As String = "nevneseno"
        Const csPole As String = "pole"
        Dim strNevneseno As String
        Dim strPole As String
        Dim strGreski As String
        strNevneseno = modPrv.resTek.GetStrRob(csNev)
        strPole = modPrv.resTek.GetStrRob(csPole)

        strGreski = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        '------------------  zadolzitelni polinja -------------------------- 
        If strGreski <> "" Then
            NasaGreska.Poraka = strNevneseno & strPole & strGreski
            Return False
        End If
        Return True     'ako stignal do tuka, znaci nema greska
    End Function
    Protected Overrides Sub Smesti(ByVal sqlRead As System.Data.SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                ' Convert.ToInt32 throws on a DBNull column, which lands in the Catch and shows
                ' the message box, leaving bSifra unchanged.
                bSifra = Convert.ToInt32(sqlRead("Denovi"))
            End If
            bUces = Konv.ObjVoStr(sqlRead("Uces")).Trim

        Catch EX As Exception
            MsgBox(EX.Message & EX.Source & EX.GetBaseException.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' The key arrives as a string here, although it is stored as an integer in bSifra.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByRef pSifra As String)
        With MojCmd
            .CommandText = "sp_PodigniMatic" 'Kaj bidev samo 1 tabela go napravi toa vo procedurata
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", pSifra))
            .Parameters.Add(New SqlParameter("@Tabela", "UcesDenovi"))
        End With
    End Sub


#End Region

#Region "Kluc"
    Private bSifra As Integer
    Public Overrides Function InternoIme() As String
        Return "UcesDenovi"
    End Function
    Protected Overrides Sub KlucReset()
        bSifra = 0
    End Sub
    ''' <summary>
    ''' Convert.ToInt32 parses the text, so "12" becomes 12 and a non-numeric value throws
    ''' FormatException.
    ''' </summary>
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra = Convert.ToInt32(Sifra)
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
        bSifra = Sifra
    End Sub
    ReadOnly Property Sifra() As Integer
        Get
            Sifra = bSifra
        End Get
    End Property
#Region "Svojstva Kluc"
#End Region
#End Region
#Region "Od sostojba"
    ''' <summary>
    ''' Raises DodeliOdObj after clearing so that listeners can refresh their bound values.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bUces = ""
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
    Private bUces As String
    Public Property Uces() As String
        Get
            Uces = bUces
        End Get
        Set(ByVal Value As String)
            bUces = Value
            ' Marks the object on every assignment, even when the new value equals the old one.
            ObrabCepnat(True)
        End Set
    End Property
#End Region

End Class
