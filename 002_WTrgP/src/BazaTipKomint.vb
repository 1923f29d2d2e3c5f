' Binds the TipKomint table to the BazaOpstObj framework through its overridable hooks; each row
' is a code with a name and an alternative name. Parameter builders cover load, insert, update and
' delete, Smesti copies a reader row into the fields, and VoRed checks the fields before a save.
' The code is read-only from outside and is set only through SmestiKluc or a load. The two names
' are set through properties that trim the input and call ObrabCepnat only when the value changes.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Public Class BazaTipKomint
    Inherits BazaOpstObj
    Dim bSifra_Tip As String
    Dim bIme_Tip As String
    Dim bAlt_Ime_Tip As String

    Public Shadows Delegate Sub DodeliOdObjEventHandler()
    Public Shadows Event DodeliOdObj As DodeliOdObjEventHandler

    Sub New()
    End Sub

    Public Overrides Function InternoIme() As String
        Return "TipKomint"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra_Tip = ""
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Tip = Sifra
    End Sub
    ''' <summary>
    ''' The event is raised after the names are cleared, so listeners refresh from the now-empty
    ''' fields.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bIme_Tip = ""
        bAlt_Ime_Tip = ""

        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pSifra_Tip As String)
        With MojCmd
            ' The trimmed code is written back through ByRef, so a caller passing " A1 " ends up
            ' holding "A1", the code that was looked up.
            pSifra_Tip = pSifra_Tip.Trim()
            .CommandText = "SP_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", pSifra_Tip))
            .Parameters.Add(New SqlParameter("@Tabela", "TipKomint"))
        End With
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajTipKomint"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniTipKomint"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Tip", bSifra_Tip))
            .Parameters.Add(New SqlParameter("@ImeTip", bIme_Tip))
            .Parameters.Add(New SqlParameter("@Alt_ImeTip", bAlt_Ime_Tip))
        End With
    End Sub
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            ' The same generic delete procedure as for other tables; the target row is chosen by
            ' @Sifra together with the table name in @Tabela.
            .CommandText = "SP_BrisiMatic"
            .Parameters.Add(New SqlParameter("@Sifra", bSifra_Tip))
            .Parameters.Add(New SqlParameter("@Tabela", "TipKomint"))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim NevneseniResurs As String = resTek.GetStrRob("nevneseno")
        Dim ResPole As String = resTek.GetStrRob("pole")
        Dim NevnPole As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' Only the name is required; the alternative name may stay empty.
        If bIme_Tip = "" Then
            NevnPole = resTek.GetStrRob("m-opis")
        End If

        If NevnPole <> "" Then
            NasaGreska.Poraka = NevneseniResurs + ResPole + NevnPole
            Return False
        End If
        Return True
    End Function
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            ' Convert.ToString turns a DBNull column into "", so Trim always has a string to work
            ' on.
            If DaliSifra Then
                bSifra_Tip = Convert.ToString(sqlRead("Sifra_Tip")).Trim()
            End If
            bIme_Tip = Convert.ToString(sqlRead("ImeTip")).Trim()
            bAlt_Ime_Tip = Convert.ToString(sqlRead("Alt_ImeTip")).Trim()
        Catch exExc As Exception
            MsgBox(exExc.Message & exExc.Source & exExc.GetBaseException().ToString)
        End Try
    End Sub

    Public ReadOnly Property Sifra_Tip() As String
        Get
            Return bSifra_Tip
        End Get
    End Property
    Public Property Ime_Tip() As String
        Get
            Return bIme_Tip
        End Get
        Set(ByVal Value As String)
            Dim NovaVred As String
            ' Trimmed before the comparison, so re-entering the same text with surrounding spaces
            ' counts as no change and skips ObrabCepnat.
            NovaVred = Value.Trim()
            If NovaVred <> bIme_Tip Then
                bIme_Tip = NovaVred
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Alt_Ime_Tip() As String
        Get
            Return bAlt_Ime_Tip
        End Get
        Set(ByVal Value As String)
            Dim NovaVred As String
            NovaVred = Value.Trim()
            If NovaVred <> bAlt_Ime_Tip Then
                bAlt_Ime_Tip = NovaVred
                ObrabCepnat(True)
            End If
        End Set
    End Property
End Class
