' Maps one row of the TIPKATPAKUV table onto the BazaOpstObj persistence framework by overriding
' its hooks. Each row holds a string code, a name and an integer Sifra_Pak. KlucReset and
' DrugoReset clear the fields. ParamNov, ParamIzm, ParamBrisi and ParamPodigni fill a SqlCommand
' for insert, update, delete and load. Smesti copies a reader row back into the fields, and VoRed
' checks the fields before a save. The setters call ObrabCepnat only on a real change, and ImeDaj
' looks up a name from a code in one call.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Public Class BazaTipKatPakuv
    Inherits BazaOpstObj
    ''' <summary>
    ''' Key of the row as a string code: KlucReset clears it to "", and SmestiKluc sets it, as does
    ''' Smesti when asked to read the key column.
    ''' </summary>
    Dim bSifra_KatPak As String
    Dim bImeKatPak As String
    Dim bSifra_Pak As Integer

    Public Shadows Delegate Sub DodeliOdObjEventHandler()
    ''' <summary>
    ''' Shadows hides any base event of the same name, so only handlers attached through a
    ''' BazaTipKatPakuv reference receive what DodatnoRaise raises.
    ''' </summary>
    Public Shadows Event DodeliOdObj As DodeliOdObjEventHandler

    Sub New()
    End Sub

    Public Overrides Function InternoIme() As String
        Return "Tipovi Pakuvanja"
    End Function

    Protected Overrides Sub KlucReset()
        bSifra_KatPak = ""
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifra_KatPak = Sifra
    End Sub
    Public Overrides Sub DrugoReset()
        bImeKatPak = ""
        bSifra_Pak = 0
    End Sub
    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_ZacuvajTipKatPakuv"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniTipKatPakuv"
            ParamOpst(MojCmd)
        End With
    End Sub
    ''' <summary>
    ''' Insert and update share this builder, so both stored procedures get the same three
    ''' parameters. Clearing first stops parameters from an earlier use of the same command from
    ''' piling up.
    ''' </summary>
    Protected Sub ParamOpst(ByVal MojCmd As SqlCommand)
        With MojCmd
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra_KatPak", bSifra_KatPak))
            .Parameters.Add(New SqlParameter("@ImeKatPak", bImeKatPak))
            .Parameters.Add(New SqlParameter("@Sifra_Pak", bSifra_Pak))
        End With
    End Sub
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlCommand)
        With MojCmd
            ' One generic delete procedure serves several tables: the row is chosen by the @Sifra
            ' code together with the @Tabela name.
            .CommandText = "Sp_BrisiMatic"
            .Parameters.Add(New SqlParameter("@Sifra", bSifra_KatPak))
            .Parameters.Add(New SqlParameter("@Tabela", "TIPKATPAKUV"))
        End With
    End Sub
    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlConnection) As Boolean
        Dim Greska As Boolean = False
        Dim NevneseniResurs As String = resTek.GetStrRob("nevneseno")
        Dim ResPole As String = resTek.GetStrRob("pole")
        Dim NevnPole As String = ""

        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            Return False
        End If

        ' The checks run in order and stop at the first failure, so with both name and code empty
        ' only the name is reported. A Sifra_Pak of 0 passes; only negative values fail.
        If bImeKatPak = "" Then
            NevnPole = resTek.GetStrRob("m-ImeTar")
            Greska = True
        ElseIf bSifra_KatPak = "" Then
            NevnPole = resTek.GetStrRob("m-SifraTar")
            Greska = True
        ElseIf bSifra_Pak < 0 Then
            NevnPole = resTek.GetStrRob("m-ProcOsn")
            Greska = True
        End If

        If NevnPole <> "" OrElse Greska = True Then
            ' The message is the "nevneseno" and "pole" resource texts followed by the field text,
            ' joined with no separator.
            NasaGreska.Poraka = NevneseniResurs + ResPole + NevnPole
            Return False
        End If
        Return True
    End Function
    Protected Overrides Sub Smesti(ByVal sqlRead As SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            ' The key column is read only when asked, so a load can refresh the other fields while
            ' keeping the current code.
            If DaliSifra Then
                bSifra_KatPak = Convert.ToString(sqlRead("Sifra_KatPak")).Trim()
            End If

            bImeKatPak = Konv.ObjVoStr(sqlRead("ImeKatPak")).Trim()
            bSifra_Pak = Konv.ObjVoInt(sqlRead("Sifra_Pak"))
        Catch exExc As Exception
            MsgBox(exExc.Message & exExc.Source & exExc.GetBaseException().ToString)
        End Try
    End Sub
    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlCommand, ByRef pSifra_KatPak As String)
        With MojCmd
            ' The converted code is written back through ByRef, so the caller sees the value that
            ' was actually sent.
            pSifra_KatPak = Konv.ObjVoStr(pSifra_KatPak)
            .CommandText = "sp_PodigniMatic"
            .Parameters.Clear()
            .Parameters.Add(New SqlParameter("@Sifra", pSifra_KatPak))
            .Parameters.Add(New SqlParameter("@Tabela", "TIPKATPAKUV"))
        End With
    End Sub

    Public ReadOnly Property Sifra_KatPak() As String
        Get
            Return bSifra_KatPak
        End Get
    End Property
    Public Property ImeKatPak() As String
        Get
            Return bImeKatPak
        End Get
        Set(ByVal Value As String)
            Dim NovaVred As String
            NovaVred = Trim(Value)
            ' Input is trimmed before the comparison, so entering the same name again with extra
            ' spaces does not call ObrabCepnat.
            If NovaVred <> bImeKatPak Then
                bImeKatPak = NovaVred
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Public Property Sifra_Pak() As Integer
        Get
            Return bSifra_Pak
        End Get
        Set(ByVal Value As Integer)
            If Value <> bSifra_Pak Then
                bSifra_Pak = Value
                ObrabCepnat(True)
            End If
        End Set
    End Property
    Shared Function ImeDaj(ByVal wSifKatPak As String) As String
        Dim pomKatPak As New BazaTipKatPakuv
        Dim NasaGreska As Greski

        ' Works on a throwaway instance; any failure to load the existing row returns "" instead
        ' of raising an error.
        If pomKatPak.Podigni(wSifKatPak, PodigniOpcii.Postoecki, NasaGreska) Then
            Return pomKatPak.ImeKatPak.Trim
        Else
            Return ""
        End If

    End Function
End Class
