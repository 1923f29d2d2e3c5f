' Maps one operation-group record onto fields: the key Sif_OperGr and a single name. It also fills
' the stored-procedure commands that the BazaOpstObj base runs for this record. Insert and update
' share their parameters through ParamZaednicki. Load and delete pass the key with the table name
' "OperacGr", and delete goes through the shared SP_BrisiMatic procedure. Smesti reads a row into
' the fields, ImeOperGr flags changes through ObrabCepnat(True), and VoRed checks the state, the
' key and the name, in that order.
Option Explicit On 
Option Strict On

Imports System.Data.SqlClient

Public Class BazaOperacGr
    Inherits WTrgP.BazaOpstObj

    Private bSif_OperGr As String
    Private bImeOperGr As String

    Public Event DodeliOdObj()  'za context meni

    ''' METODI -------------------------------------------------------------
    Public Overrides Function InternoIme() As String
        Return "OperacGr"
    End Function
    Protected Overrides Sub KlucReset()
        bSif_OperGr = ""
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        ' The key is trimmed here, so a key given with blanks is stored without them.
        bSif_OperGr = Sifra.Trim
    End Sub
    Public Overrides Sub DrugoReset()
        bImeOperGr = ""
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pSif_OperGr As String)
        With MojCmd
            .CommandText = "sp_PodigniOperacGr"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", pSif_OperGr))
            .Parameters.Add(New SqlParameter("@Tabela", "OperacGr"))
        End With
    End Sub

    ''' <summary>
    ''' Does not clear the collection; each caller clears it before these two parameters are added.
    ''' </summary>
    Private Sub ParamZaednicki(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlParameter("@Sif_OperGr", bSif_OperGr))
            .Parameters.Add(New SqlParameter("@ImeOperGr", bImeOperGr))
        End With
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajOperacGr"
            .Parameters.Clear()
            ParamZaednicki(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniOperacGr"
            .Parameters.Clear()
            ParamZaednicki(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandType = CommandType.StoredProcedure
            ' The delete procedure gets the key in @Sifra and the table to act on in @Tabela.
            .CommandText = "SP_BrisiMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", bSif_OperGr))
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
        ' A missing key is reported first; the name is checked only once a key exists.
        If bSif_OperGr = "" Then
            NasaGreska.Poraka = modPrv.resTek.GetStrRob("neokpole") + " " + modPrv.resTek.GetStrRob("p-gr_orged")
            Return False
        End If
        If bImeOperGr = "" Then
            imeProb = modPrv.resTek.GetStrRob("Ime")
        End If
        'ako ima .length>0, pole nema ime, ispagja toj tekst vo ekran  - za sekoj slucaj
        If imeProb <> "" Then
            NasaGreska.Poraka = temaPor & temaPole & imeProb
            Return False
        End If
        Return True 'vo redi e
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra = True Then
                ' When DaliSifra is False, the current key is kept and only the name is refreshed;
                ' Convert.ToString gives "" for a DBNull column.
                Me.bSif_OperGr = Convert.ToString(sqlRead("Sif_OperGr")).Trim
            End If
            Me.bImeOperGr = Convert.ToString(sqlRead("ImeOperGr")).Trim
        Catch ex As Exception
            ' On a read error the message is shown, and a key already read stays in place.
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString) : Exit Sub
        End Try
    End Sub

    ''' ACCESSORI -------------------------------------------------------------
    ''' sifra - ReadOnly 
    Public ReadOnly Property Sif_OperGr() As String
        Get
            Return bSif_OperGr
        End Get
    End Property

    ''' Ime - * Na sekoj Set se napravlo nesto (INSERT ILI UPDATE) *
    Public Property ImeOperGr() As String
        Get
            Return bImeOperGr
        End Get
        Set(ByVal Value As String)
            Dim pomstr As String = Trim(Value)
            ' The comparison is made after trimming, so an edit that only adds whitespace around
            ' the same name does not flag a change.
            If pomstr <> bImeOperGr Then
                bImeOperGr = pomstr
                ObrabCepnat(True)
            End If
        End Set
    End Property
End Class
