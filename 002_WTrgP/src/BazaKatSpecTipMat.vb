' Holds one special material type row, with an integer key, a name, a returnable flag, an active
' flag, a type code and two decimal parameters. It maps that row to stored procedures for insert,
' update, delete and load. BazaOpstObj drives the flow: the Param overrides fill a command before
' it runs, Smesti copies a read row into the fields, and DrugoReset restores the defaults.
' DrugoReset raises DodeliOdObj, as does DodatnoRaise whenever the base class calls it, so
' listeners can refresh their view.
Option Explicit On 

Imports System.Data.SqlClient
Public Class BazaKatSpecTipMat
    Inherits BazaOpstObj

    Public Event DodeliOdObj()

    ''' <summary>
    ''' Integer key. It is exposed only through the read-only Sifra property, so inside this class
    ''' it changes only through SmestiKluc, KlucReset or Smesti.
    ''' </summary>
    Private bSifra As Integer
    Private bIme As String
    Private bAktiven As String
    Private bTip As String
    Private bPovratna As String
    Private bParam1 As Decimal
    Private bParam2 As Decimal

    Public Overrides Function InternoIme() As String
        Return "KatSpecTipMat"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra = 0
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        ' Convert.ToInt32 throws FormatException for non-numeric text such as "12a" and returns 0
        ' for a Nothing string.
        bSifra = Convert.ToInt32(Sifra)
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As Int32)
        bSifra = Sifra
    End Sub

    ''' <summary>
    ''' A new record starts active ("D"), not returnable ("N"), with type "1" and both parameters at
    ''' 0; the event lets listeners show these defaults.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bIme = ""
        bAktiven = "D"
        bPovratna = "N"
        bParam1 = 0
        bParam2 = 0
        bTip = "1"
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajKatSpecTipMat"
            Call ParamOpst(MojCmd)
        End With
    End Sub

    Protected Overrides Sub ParamIzm(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniKatSpecTipMat"
            Call ParamOpst(MojCmd)
        End With
    End Sub


    ''' <summary>
    ''' Insert and update send the same seven parameters, key included, after clearing any earlier
    ''' list from the command.
    ''' </summary>
    Private Sub ParamOpst(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TipMat", bSifra))
            .Parameters.Add(New SqlClient.SqlParameter("@ImeTipMat", bIme))
            .Parameters.Add(New SqlClient.SqlParameter("@Povratna", bPovratna))
            .Parameters.Add(New SqlClient.SqlParameter("@Param1", bParam1))
            .Parameters.Add(New SqlClient.SqlParameter("@Param2", bParam2))
            .Parameters.Add(New SqlClient.SqlParameter("@Aktiven", bAktiven))
            .Parameters.Add(New SqlClient.SqlParameter("@Tip", bTip))
        End With
    End Sub

    Protected Overrides Sub ParamBrisi(ByVal MojCmd As System.Data.SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiKatSpecTipMat"
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TipMat", bSifra))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim NN As String = resTek.GetStrRob("nevneseno")
        Dim SNN As String = resTek.GetStrRob("pole")
        Dim Nesreken As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' Only the name is required, and it is compared without trimming, so a name made of spaces
        ' passes.
        If bIme = "" Then
            Nesreken = resTek.GetStrRob("Ime")
        End If
        If Nesreken <> "" Then
            NasaGreska.Poraka = NN + SNN + Nesreken
            Return False
        End If
        Return True
    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            ' The key column is read only when DaliSifra is True; otherwise the current key is
            ' left as it is.
            If DaliSifra Then
                bSifra = Convert.ToInt32(sqlRead.Item("Sifra_TipMat"))
            End If
            bIme = Convert.ToString(sqlRead.Item("ImeTipMat")).Trim
            ' The flag and type columns go through Konv.ObjVoStr and the two parameters through
            ' Konv.ObjVoDec, while the name uses Convert.ToString.
            bPovratna = Konv.ObjVoStr(sqlRead.Item("Povratna")).Trim
            bAktiven = Konv.ObjVoStr(sqlRead.Item("Aktiven")).Trim
            bTip = Konv.ObjVoStr(sqlRead.Item("Tip")).Trim
            bParam1 = Konv.ObjVoDec(sqlRead.Item("Param1"))
            bParam2 = Konv.ObjVoDec(sqlRead.Item("Param2"))
        Catch ex As Exception
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As System.Data.SqlClient.SqlCommand, ByRef pSifra As String)
        With MojCmd
            .CommandText = "sp_PodigniKatSpecTipMat"
            .Parameters.Clear()
            ' The key arrives here as text, although the class holds it as an integer in bSifra.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_TipMat", pSifra))
        End With
    End Sub

    Public ReadOnly Property Sifra() As Integer
        Get
            Return bSifra
        End Get
    End Property
    Public Property Ime() As String
        Get
            Return bIme
        End Get
        Set(ByVal value As String)
            bIme = value
        End Set
    End Property
    Public Property Povratna() As String
        Get
            Return bPovratna
        End Get
        Set(ByVal value As String)
            bPovratna = value
        End Set
    End Property
    Public Property Aktiven() As String
        Get
            Return bAktiven
        End Get
        Set(ByVal value As String)
            bAktiven = value
        End Set
    End Property
    Public Property Tip() As String
        Get
            Return bTip
        End Get
        Set(ByVal value As String)
            bTip = value
        End Set
    End Property
    Public Property Param1() As Decimal
        Get
            Return bParam1
        End Get
        Set(ByVal value As Decimal)
            bParam1 = value
        End Set
    End Property
    Public Property Param2() As Decimal
        Get
            Return bParam2
        End Get
        Set(ByVal value As Decimal)
            bParam2 = value
        End Set
    End Property

End Class
