' Holds one Rasa record, an integer key and a trimmed name, and maps it onto stored procedures
' through the BazaOpstObj overrides. Saves fill the command through ParamNov or ParamIzm, which
' share ParamOpst. Loads go through ParamPodigni and then Smesti, and deletes go through
' ParamBrisi. VoRed checks the name before a save. DodeliOdObj is raised on reset and from
' DodatnoRaise so that listeners can refresh from the fields.
Option Strict On
Option Explicit On 
Imports System.Data.SqlClient

Public Class BazaRasa
    Inherits BazaOpstObj

#Region " Npr podignataVo{Class}"
#Region " Eventi "
    Public Event DodeliOdObj()

#End Region

#Region "Belezenja"
    ''' <summary>
    ''' Key of the record; it is 0 after KlucReset.
    ''' </summary>
    Private bSif_Rasa As Integer

    Private bImeRasa As String

#End Region

#End Region

    Public Overrides Function InternoIme() As String
        Return "Rasa"
    End Function


    Protected Overrides Sub KlucReset()
        bSif_Rasa = 0
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        ' Convert.ToInt32 throws on text that is not a whole number within Int32 range, so callers
        ' must pass numeric keys only.
        bSif_Rasa = Convert.ToInt32(Sifra)
    End Sub

    Protected Overrides Sub SmestiKluc(ByVal Sifra As Integer)
        bSif_Rasa = Sifra
    End Sub

#Region "Specificni"

#Region "DrugoReset"
    Public Overrides Sub DrugoReset()
        bImeRasa = ""
        ' Raised after the name is cleared so that handlers read the emptied state.
        RaiseEvent DodeliOdObj()
    End Sub
#End Region

#Region " DodatnoRaise "
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub
#End Region

#Region " ParamNov "
    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajRasa"
            ParamOpst(MojCmd)
        End With
    End Sub
#End Region

#Region " ParamIzm "
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniRasa"
            ParamOpst(MojCmd)
        End With
    End Sub
#End Region

#Region " ParamOpst "
    Private Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            ' Clearing first lets the same command be reused for insert and update without
            ' duplicate parameter names.
            .Parameters.Clear()

            .Parameters.Add(New SqlParameter("@Sif_Rasa", bSif_Rasa))

            .Parameters.Add(New SqlParameter("@ImeRasa", bImeRasa))

        End With
    End Sub
#End Region

#Region " ParamBrisi "
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_BrisiRasa"
            .Parameters.Add(New SqlParameter("@Sif_Rasa", bSif_Rasa))
        End With
    End Sub
#End Region

#Region " VoRed "
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim NeVneseno As String
        Dim jojPole As String
        Dim Sostav As String

        NeVneseno = resTek.GetStrRob("nevneseno")
        jojPole = resTek.GetStrRob("pole")

        Sostav = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' Only an empty name makes an error. Sostav then holds the field's caption, and the
        ' message becomes nevneseno + pole + caption.
        If bImeRasa = "" Then Sostav = resTek.GetStrRob("ImeRasa")

        If Sostav <> "" Then
            NasaGreska.Poraka = NeVneseno & jojPole & Sostav
            Return False
        End If
        Return True
    End Function
#End Region

#Region " Smesti "

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                bSif_Rasa = Konv.ObjVoInt(sqlRead("Sif_Rasa"))
            End If
            ' The Try covers the reads: a missing column or a failed conversion shows a message
            ' box and leaves the fields set so far as they are.
            bImeRasa = Konv.ObjVoStr(sqlRead("ImeRasa")).Trim
        Catch e As Exception
            MsgBox(e.Message + e.Source + e.GetBaseException().ToString())
        End Try
    End Sub
#End Region

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pSif_Rasa As String)
        With MojCmd
            .CommandText = "sp_PodigniRasa"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sif_Rasa", pSif_Rasa))
        End With
    End Sub


#Region "Properties"

    Public ReadOnly Property Sif_Rasa() As Integer
        Get
            Return bSif_Rasa
        End Get

    End Property

    Public Property ImeRasa() As String
        Get

            Return bImeRasa
        End Get
        Set(ByVal Value As String)
            Dim newVal As String

            newVal = Trim(Value)

            ' The comparison is made after trimming, so " Ab " over a stored "Ab" changes nothing
            ' and ObrabCepnat is not called.
            If newVal <> bImeRasa Then
                bImeRasa = newVal
                ObrabCepnat(True)
            End If
        End Set
    End Property

#End Region

#End Region
End Class
