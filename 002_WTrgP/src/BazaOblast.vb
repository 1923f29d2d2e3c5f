' Maps one row of the Oblast data, keyed by Sifra_Oblast, onto fields and fills the
' stored-procedure commands that the BazaOpstObj base runs to load, insert, update and delete it.
' Smesti copies reader columns into the fields, and the parameter overrides read those fields back
' out. The property setters flag a change through ObrabCepnat(True) only when the trimmed value
' really differs. VoRed reports the first problem through NasaGreska, and ImeDaj wraps a whole
' load to return just the name for a code.
Option Explicit On 
Option Strict On

Imports System.Data.SqlClient


Public Class BazaOblast
    Inherits WTrgP.BazaOpstObj

    Private bSifra_Oblast As String
    Private bIme_Oblast As String
    Private bSifra_Asort As String
    ''' <summary>
    ''' Filled only from the reader in Smesti and exposed read-only, so it is never sent back in any
    ''' command here.
    ''' </summary>
    Private tIme_Asort As String 'Dvata argumenti gore se izbrisana tabela AsortOblast

    Public Event DodeliOdObj()

    Public Overrides Function InternoIme() As String
        Return "Oblast"
    End Function
    Protected Overrides Sub KlucReset()
        bSifra_Oblast = ""
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_Oblast = Sifra
    End Sub
    ''' <summary>
    ''' Clears every non-key field, including the display-only assortment name, and then notifies
    ''' listeners.
    ''' </summary>
    Public Overrides Sub DrugoReset()
        bIme_Oblast = ""
        bSifra_Asort = ""
        tIme_Asort = ""
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_ZacuvajOblast"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_IzmeniOblast"
            ParamOpst(MojCmd)
        End With
    End Sub
    Private Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Oblast", bSifra_Oblast))
            .Parameters.Add(New SqlParameter("@Ime_Oblast", bIme_Oblast))
            ' An empty assortment code is sent as NULL rather than as an empty string.
            .Parameters.Add(New SqlParameter("@Sifra_Asort", IIf(bSifra_Asort = "", DBNull.Value, bSifra_Asort)))
        End With
    End Sub
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "sp_BrisiOblast"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Oblast", bSifra_Oblast))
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
        ' Only the name is required; the assortment code may stay empty.
        If bIme_Oblast = "" Then
            imeProb = modPrv.resTek.GetStrRob("Ime")
        End If
        If imeProb <> "" Then
            ' The message joins three resource strings with no separators: the missing-value text,
            ' the field text and then the field name.
            NasaGreska.Poraka = temaPor & temaPole & imeProb
            Return False
        End If


        Return True 'vo redi e

    End Function
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra = True Then
                ' When DaliSifra is False, the key already held is kept and only the data columns
                ' are refreshed.
                bSifra_Oblast = Konv.ObjVoStr(sqlRead("Sifra_Oblast")).Trim
            End If
            bIme_Oblast = Konv.ObjVoStr(sqlRead("Ime_Oblast")).Trim
            bSifra_Asort = Konv.ObjVoStr(sqlRead("Sifra_Asort")).Trim
            tIme_Asort = Konv.ObjVoStr(sqlRead("Ime_Asort")).Trim
        Catch ex As Exception
            ' A failed column read shows the error and keeps any fields assigned before it.
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString) : Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' pSifra_Oblast is ByRef, so the normalised key goes back to the caller. A value that
    ''' Konv.TxtVoInt reads as zero or below is replaced with 99999 before the procedure runs.
    ''' </summary>
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pSifra_Oblast As String)
        pSifra_Oblast = Konv.ObjVoInt(pSifra_Oblast).ToString
        If Konv.TxtVoInt(pSifra_Oblast) <= 0 Then
            pSifra_Oblast = "99999"
        End If
        With MojCmd
            .CommandText = "sp_PodigniOblast"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_Oblast", pSifra_Oblast))
        End With
    End Sub
    Public ReadOnly Property Sifra_Oblast() As String
        Get
            Return bSifra_Oblast
        End Get
    End Property

    Public Property Ime_Oblast() As String
        Get
            Return bIme_Oblast
        End Get
        Set(ByVal Value As String)
            Dim pomstr As String = Trim(Value)
            ' The comparison is made after trimming, so setting "  Sever " over a stored "Sever"
            ' does not flag a change.
            If pomstr <> bIme_Oblast Then
                bIme_Oblast = pomstr
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public Property Sifra_Asort() As String
        Get
            Return bSifra_Asort
        End Get
        Set(ByVal Value As String)
            Dim pomstr As String = Trim(Value)
            If pomstr <> bSifra_Asort Then
                bSifra_Asort = pomstr
                ObrabCepnat(True)
            End If
        End Set
    End Property

    Public ReadOnly Property Ime_Asort() As String
        Get
            Return tIme_Asort
        End Get
    End Property

    '''''FUNKCII SO GRANICEN OBEM
    Public Shared Function ImeDaj(ByVal wSifOblast As String) As String
        Dim wBazaOblast As New BazaOblast
        Dim NasaGreska As Greski
        If wBazaOblast.Podigni(wSifOblast, PodigniOpcii.Postoecki, NasaGreska) Then
            ImeDaj = wBazaOblast.Ime_Oblast.Trim
        Else
            ImeDaj = ""
        End If
    End Function
End Class
