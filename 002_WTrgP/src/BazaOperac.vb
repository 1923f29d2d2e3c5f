' Maps one operation record onto fields: the key Sif_Oper, a name and a Sif_OperGr value. It also
' fills the stored-procedure commands that the BazaOpstObj base runs for this record. Load and
' delete send the key together with a table name, while insert and update share one parameter set
' through ParamZaednicki. Smesti fills the fields from a reader. The setters flag a change through
' ObrabCepnat(True) only on a real trimmed difference. VoRed checks the state, the key and the
' name, in that order.
Option Explicit On 
Option Strict On

Imports System.Data.SqlClient

Public Class BazaOperac
    Inherits WTrgP.BazaOpstObj

    Private bSif_Oper As String
    Private bImeOper As String
    Private bSif_OperGr As String
    Public Event DodeliOdObj()  'za context meni

    ''' METODI -------------------------------------------------------------
    Public Overrides Function InternoIme() As String
        Return "Operac"
    End Function
    Protected Overrides Sub KlucReset()
        bSif_Oper = ""
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        ' The key is trimmed on the way in, so a key passed as " 12 " is held as "12".
        bSif_Oper = Sifra.Trim
    End Sub
    ''' <summary>
    ''' Resets the name and the group code but not the key, and then notifies listeners.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bImeOper = ""
        bSif_OperGr = ""
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    'SQL neki koadow
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pSif_Oper As String)
        With MojCmd
            .CommandText = "sp_PodigniOperac"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", pSif_Oper))
            .Parameters.Add(New SqlParameter("@Tabela", "Operac"))
        End With
    End Sub

    ''' <summary>
    ''' Adds the parameters without clearing; ParamNov and ParamIzm clear the collection first, so
    ''' nothing is added twice.
    ''' </summary>
    Private Sub ParamZaednicki(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sif_Oper", bSif_Oper))
            .Parameters.Add(New SqlParameter("@ImeOper", bImeOper))
            .Parameters.Add(New SqlParameter("@Sif_OperGr", bSif_OperGr))
        End With
    End Sub
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajOperac"
            .Parameters.Clear()
            ParamZaednicki(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniOperac"
            .Parameters.Clear()
            ParamZaednicki(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            ' Unlike the other commands here, delete sets CommandType itself.
            .CommandType = CommandType.StoredProcedure
            .CommandText = "sp_BrisiOperac"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", bSif_Oper))
            .Parameters.Add(New SqlParameter("@Tabela", "OperacGr"))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As WTrgP.Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim imeProb As String
        Dim temaPor As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim temaPole As String = modPrv.resTek.GetStrRob("pole")

        imeProb = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' An empty key is reported before the name is checked, so when both are missing only the
        ' key message is shown.
        If bSif_Oper = "" Then
            NasaGreska.Poraka = modPrv.resTek.GetStrRob("neokpole") + " " + modPrv.resTek.GetStrRob("p-gr_orged")
            Return False
        End If

        If bImeOper = "" Then
            imeProb = modPrv.resTek.GetStrRob("Ime")
        End If

        'ako ima .length>0, pole nema ime, ispagja toj tekst vo ekran  - za sekoj slucaj
        If imeProb <> "" Then
            ' Joined with no separators: the missing-value text, the field text and then the field
            ' name.
            NasaGreska.Poraka = temaPor & temaPole & imeProb
            Return False
        End If


        Return True 'vo redi e

    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra = True Then
                ' Convert.ToString turns a DBNull column into an empty string, so NULL columns
                ' load as "".
                Me.bSif_Oper = Convert.ToString(sqlRead("Sif_Oper")).Trim
            End If
            Me.bImeOper = Convert.ToString(sqlRead("ImeOper")).Trim
            Me.bSif_OperGr = Convert.ToString(sqlRead("Sif_OperGr")).Trim
        Catch ex As Exception
            ' A failed column read shows the full exception and keeps any fields already filled.
            MsgBox(ex.ToString) : Exit Sub
        End Try
    End Sub

    ''' ACCESSORI -------------------------------------------------------------

    ''' G L A V E N (k l u c en) a t r i b u t   /   Koj GO IMA VO CEL NASOK
    ''' Sif_Oper - ReadOnly  
    Public ReadOnly Property Sif_Oper() As String
        Get
            Return bSif_Oper
        End Get
    End Property

    ''' O s t a n a t i  a t r i b u t i
    ''' Ime - * Na sekoj Set se napravlo nesto (INSERT ILI UPDATE) *
    Public Property ImeOper() As String
        Get
            Return bImeOper
        End Get
        Set(ByVal Value As String)
            Dim pomstr As String = Trim(Value)
            ' The trimmed value is compared with the stored one, so "Rez " set over "Rez" is not
            ' flagged as a change.
            If pomstr <> bImeOper Then
                bImeOper = pomstr
                ObrabCepnat(True)
            End If
        End Set
    End Property

    ''' Sif_OperGr - * Na sekoj Set se napravlo nesto (INSERT ILI UPDATE) *
    Public Property Sif_OperGr() As String
        Get
            Return bSif_OperGr
        End Get
        Set(ByVal Value As String)
            Dim pomstr As String = Trim(Value)
            If pomstr <> bSif_OperGr Then
                bSif_OperGr = pomstr
                ObrabCepnat(True)
            End If
        End Set
    End Property
End Class
