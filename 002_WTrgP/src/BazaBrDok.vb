' Holds a document-number row keyed by two text codes, bSifOE and bSifDok, with Broj_dok as its
' only data field. A lookup can use either the object's own key or a key staged in pSifOE/pSifDok
' by the public Podigni overload. ParamPodigni chooses between them by its flag and converts both
' codes to Int16. KompletenKluc and VoRed guard against missing key parts, and Smesti fills the
' fields from a reader row. The Sifra_OE, Sifra_Dok and Broj_Dok setters trim their input.
Option Strict On
Option Explicit On

Imports system.data.sqlClient

Public Class BazaBrDok
    Inherits BazaOpstObj

    Public Event DodeliOdObj()

    Private bSifOE As String
    Private bSifDok As String
    Private bBrDok As String

    ''' <summary>
    ''' Staged key used to look up another record, so the object's own key fields are not
    ''' overwritten before a row is found.
    ''' </summary>
    Private pSifOE As String
    Private pSifDok As String
    Private pBrDok As String

    Public Overrides Function InternoIme() As String
        InternoIme = "Brdok"
    End Function

    Protected Overrides Sub KlucReset()
        ' Clears both key parts; Broj_dok is cleared separately in DrugoReset.
        bSifOE = ""
        bSifDok = ""
    End Sub
    Protected Overrides Sub SmestiKluc(ByVal Sifra As String)
        bSifOE = Sifra_OE
        bSifDok = Sifra_Dok
    End Sub

    Public Overrides Sub DrugoReset()
        bBrDok = ""
    End Sub

    Protected Overrides Sub DodatnoRaise()
        RaiseEvent DodeliOdObj()
    End Sub

    Protected Overrides Sub ParamNov(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_Zacuvajbbbbb"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Overrides Sub ParamIzm(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .CommandText = "SP_IzmeniBrDok"
            ParamOpst(MojCmd)
        End With
    End Sub
    Protected Sub ParamOpst(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            ' Clearing first keeps parameters from a previous use of the same command from being
            ' sent again.
            .Parameters.Clear()
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_OE", bSifOE))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_dok", bSifDok))
            .Parameters.Add(New SqlClient.SqlParameter("@Broj_dok", bBrDok))
        End With
    End Sub
    Protected Overrides Sub ParamBrisi(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra", bSifOE))
            .Parameters.Add(New SqlClient.SqlParameter("@Tabela", ""))
        End With
    End Sub

    Public Overrides Function VoRed(ByRef NasaGreska As Greski, ByVal cnTek As SqlClient.SqlConnection) As Boolean
        Dim PorakaPole As String = modPrv.resTek.GetStrRob("nevneseno")
        Dim PorakaZbor As String = modPrv.resTek.GetStrRob("pole")
        Dim Poraka As String = ""
        If eSostojba = SostDataObj.Nedefiniran Then
            NasaGreska.Poraka = "Nedefiniran"
            VoRed = False
            Exit Function
        End If
        ' Only the first missing part is reported: with both codes empty, the message names only
        ' the "m-SifOE" text.
        If bSifOE = "" Then
            Poraka = modPrv.resTek.GetStrRob("m-SifOE")
        ElseIf bSifDok = "" Then
            Poraka = modPrv.resTek.GetStrRob("m-SifDok")
        End If
        If Poraka <> "" Then
            NasaGreska.Poraka = PorakaPole + PorakaZbor + Poraka
            VoRed = False
            Exit Function
        End If
        VoRed = True

    End Function

    Protected Overrides Sub Smesti(ByVal sqlRead As SqlClient.SqlDataReader, ByVal DaliSifra As Boolean)
        Try
            If DaliSifra Then
                ' Convert.ToString turns DBNull into "", so a null column leaves an empty code,
                ' which KompletenKluc and VoRed treat as missing.
                bSifOE = Convert.ToString(sqlRead("Sifra_OE"))
                bSifDok = Convert.ToString(sqlRead("Sifra_Dok"))
            End If
            ' Stored untrimmed here, unlike values that pass through the Broj_Dok setter.
            bBrDok = Convert.ToString(sqlRead("Broj_dok"))
        Catch ex As Exception
            ' The error is shown and swallowed, leaving any fields not yet read unchanged.
            MsgBox(ex.Message & ex.Source & ex.GetBaseException.ToString)
        End Try
    End Sub

    Protected Overrides Sub ParamPodigni(ByVal MojCmd As SqlClient.SqlCommand, ByVal SebePodigni As Boolean)
        With MojCmd
            .CommandText = "sp_PodigniBrDok"
            .Parameters.Clear()
            ' True binds the object's own key; False binds the staged pSifOE/pSifDok.
            If SebePodigni Then
                ParamKluc(MojCmd)
            Else
                ParamKluc_OdParam(MojCmd)
            End If
        End With
    End Sub
    Private Sub ParamKluc(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            ' Convert.ToInt16 throws for empty, non-numeric or out-of-range text (outside -32768
            ' to 32767); for example, "12" binds as 12.
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oe", Convert.ToInt16(bSifOE)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_dok", Convert.ToInt16(bSifDok)))
        End With
    End Sub
    Private Sub ParamKluc_OdParam(ByVal MojCmd As SqlClient.SqlCommand)
        With MojCmd
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_oe", Convert.ToInt16(pSifOE)))
            .Parameters.Add(New SqlClient.SqlParameter("@Sifra_dok", Convert.ToInt16(pSifDok)))
        End With
    End Sub

    Public Overrides Function KompletenKluc(ByVal GledajBroj As Boolean) As Boolean
        If bSifOE = "" Then
            Return False
        ElseIf GledajBroj AndAlso bSifDok = "" Then
            Return False
        End If
        Return True
    End Function

    Public Overloads Function Podigni(ByVal Sifra_oe As String, ByVal Sifra_dok As String _
                        , ByVal OpcPostoi As PodigniOpcii, ByRef NasaGreska As Greski) As Boolean

        ' The key is staged in the p-fields, which ParamPodigni reads when its flag is False; the
        ' own key fields stay untouched.
        pSifOE = Sifra_oe
        pSifDok = Sifra_dok
        Return Podigni(False, OpcPostoi, NasaGreska)

    End Function
    Private Function SebePodigni() As Boolean
        Dim Greska As Greski
        ' Reloads by the object's own key with the PostoiNepostoi option; Greska is passed ByRef
        ' without being set first.
        Return Podigni(True, PodigniOpcii.PostoiNepostoi, Greska)
    End Function

    Public Property Sifra_OE() As String
        Set(ByVal Value As String)
            Dim PomSi As String
            PomSi = Trim(Value)
            ' The Trim function returns "" for Nothing, so this setter accepts Nothing.
            If PomSi <> bSifOE Then
                bSifOE = PomSi
            End If
        End Set
        Get
            Return bSifOE
        End Get
    End Property
    Public Property Sifra_Dok() As String
        Set(ByVal Value As String)
            ' Value.Trim() throws on Nothing, whereas the Trim function used by Sifra_OE returns
            ' "".
            bSifDok = Value.Trim()
        End Set
        Get
            Return bSifDok
        End Get
    End Property
    Public Property Broj_Dok() As String
        Set(ByVal Value As String)
            bBrDok = Value.Trim()
        End Set
        Get
            Return bBrDok
        End Get
    End Property
End Class
